/*
 * Provides the shared 24-byte header that the block subclasses in this namespace read and write: a
 * "##" marker, a two-character ASCII id, four reserved bytes, the block length and the link count.
 * A subclass calls readData with the stream positioned at a block and gets back the raw link
 * array. It then reads its own fixed data from where readData leaves the stream. On writing, a
 * subclass calls writeBlock first and appends its links and data after the header that call emits.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    public class BLOCKBASEV4 : IMDFBlock
    {
        protected internal const string DT = "DT";
        protected internal const string DZ = "DZ";
        protected internal const string DL = "DL";
        protected internal const string HL = "HL";
        protected internal const string RD = "RD";
        protected internal const string SD = "SD";
        protected internal const string MD = "MD";
        protected internal const string SYNC_TYPE = "Sync type";
        protected internal const long EMPTY_LINK = 0;
        /// <summary>
        /// Link count taken from the header or from the constructor; subclasses that write links
        /// loop over this value.
        /// </summary>
        protected internal ulong mNoLinks;

        protected internal BLOCKBASEV4()
        {
        }

        /// <summary>
        /// Reads only the header and discards the links, leaving the stream just past them.
        /// </summary>
        protected internal BLOCKBASEV4(BinaryReader br)
        {
            readData(br, out _);
        }

        protected BLOCKBASEV4(string id, long structSize, int noLinks)
        {
            Id = id;
            BlockSize = structSize;
            mNoLinks = (ulong)noLinks;
        }

        [Browsable(false)] public IMDFBlock Parent { get; protected internal set; }
        public virtual string Name { get => Id; protected set { } }
        [Browsable(false)] public long BlockSize { get; protected set; }
        [Browsable(false)] public string Id { get; private set; }
        [Browsable(false)] public object Tag { get; set; }

        /// <summary>
        /// Consumes the 24-byte header (2 + 2 + 4 + 8 + 8) followed by one 8-byte link per counted
        /// link.
        /// </summary>
        protected void readData(BinaryReader br, out long[] linkList)
        {
            var d = br.ReadByte();
            var s = br.ReadByte();
            if (d != '#' || s != '#')
            {
                throw new NotSupportedException("MDF V4 format not recognized");
            }

            Id = Encoding.ASCII.GetString(br.ReadBytes(2));
            _ = br.ReadUInt32(); // reserved
            BlockSize = br.ReadInt64();
            mNoLinks = br.ReadUInt64();
            var remaining = br.BaseStream.Length - br.BaseStream.Position;
            // The checks run before allocating: the size must cover the header, and the links must
            // fit both inside the block and in the bytes left in the stream. For BlockSize 56, at
            // most (56 - 24) / 8 = 4 links are accepted. BlockSize < 24 is tested first, so the
            // subtraction is never negative when cast to ulong.
            if (BlockSize < 24 || remaining < 0
                || mNoLinks > (ulong)(BlockSize - 24) / 8
                || mNoLinks > (ulong)remaining / 8)
            {
                throw new InvalidDataException("MDF V4 block link count out of range");
            }

            linkList = new long[mNoLinks];
            for (var i = 0ul; i < mNoLinks; i++)
            {
                linkList[i] = br.ReadInt64();
            }
        }

        /// <summary>
        /// Writes only the header, using the stored BlockSize and link count, and returns the
        /// position where it began; the overriding class writes the links and data.
        /// </summary>
        public virtual long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            var currPos = bw.BaseStream.Position;
            bw.Write((byte)'#');
            bw.Write((byte)'#');
            bw.Write(Encoding.ASCII.GetBytes(Id));
            bw.Write(0u); // reserved
            bw.Write(BlockSize);
            bw.Write(mNoLinks);
            return currPos;
        }

        public override string ToString() => Id;
    }
}
