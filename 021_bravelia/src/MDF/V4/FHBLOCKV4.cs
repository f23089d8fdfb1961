/*
 * Models a file history block, either read from an MDF 4 stream or built new with a comment
 * generated from the author and application details, and writes it back. writeBlock first reserves
 * the fixed block and writes the comment text block after it. It then returns to fill in the
 * header, links and time fields, so the comment address and next link are known before they are
 * written. The stream is left past the comment.
 */
using System;
using System.ComponentModel;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    public sealed class FHBLOCKV4 : BLOCKBASEV4, IMDFComment, IMDFBlock
    {
        /// mandatory
        internal long _fhNext;
        private readonly ulong _timestamp;
        private readonly short _utcOffset;
        private readonly short _dstOffset;
        private readonly TimeFlagsType _flags;
        /// optional
        private string _comment;

        internal FHBLOCKV4(BinaryReader br)
        {
            _comment = string.Empty;
            readData(br, out long[] linkList);
            long commentAddr = 0L;
            for (int i = 0; i < linkList.Length; i++)
            {
                var link = linkList[i];
                switch (i)
                {
                    case 0: _fhNext = link; break;
                    case 1: commentAddr = link; break;
                }
            }

            _timestamp = br.ReadUInt64();
            _utcOffset = br.ReadInt16();
            _dstOffset = br.ReadInt16();
            _flags = (TimeFlagsType)br.ReadByte();

            // Three reserved bytes, read as one 16-bit and one 8-bit value.
            _ = br.ReadUInt16(); _ = br.ReadByte(); // reserved
            var c = new TXBLOCKV4(br, commentAddr);
            Comment = c.Text;
        }

        /// <summary>
        /// Size 56 = 24 header + two 8-byte links + 8-byte time + two 2-byte offsets + one flag
        /// byte + three reserved bytes.
        /// </summary>
        internal FHBLOCKV4(string author, ulong _timestamp, short utcOffset = 0, short dstOffset = 0, TimeFlagsType flags = TimeFlagsType.LocalTime) 
            : base("FH", 56, 2)
        {
            _comment = string.Empty;
            // The comment is built as a structured object and serialised to text, which writeBlock
            // later stores as a TX block.
            var d = new FHcomment()
            {
                TX = "File created",
                user_name = author,
                tool_id = Extensions.AppName,
                tool_vendor = "https://vendor.example",
                tool_version = Extensions.AppVersion?.ToString()
            };
            Comment = d.serialize();
            // The constructor parameter named _timestamp hides the field, hence the this.
            // qualifier.
            this._timestamp = _timestamp;
            _utcOffset = utcOffset;
            _dstOffset = dstOffset;
            _flags = flags;
        }

        /// <summary>
        /// The raw value is divided by 100 to get 100-nanosecond ticks, so 1,000,000,000 gives
        /// 10,000,000 ticks, one second after V4Data.OriginTime; any remainder below 100 is
        /// dropped.
        /// </summary>
        public DateTime TimeStamp => V4Data.OriginTime.AddTicks((long)(_timestamp / 100));
        [Category("Data")] public short UTCOffset => _utcOffset;
        [Category("Data")] public short DstOffset => _dstOffset;
        [Category("Data")] public TimeFlagsType Flags => _flags;
        [Category("Data")] public string Comment { get => _comment; set => _comment = value; }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            var currPos = bw.BaseStream.Position;
            // Skips over the space for this block so the comment text lands directly after it.
            bw.BaseStream.Position += BlockSize;
            var commentAddr = 0L;
            if (!string.IsNullOrEmpty(Comment))
            {
                var t = new TXBLOCKV4(Comment, true);
                commentAddr = t.writeBlock(bw);
            }

            var pos = bw.BaseStream.Position;
            // The next link points just past the comment, where the caller is expected to write
            // the next FH block; the last block links to nothing.
            _fhNext = isLast ? 0 : pos;
            bw.BaseStream.Position = currPos;

            _ = base.writeBlock(bw, isLast);
            // A block read from a file may carry more than two links; any beyond the first two are
            // written as zero.
            for (ulong i = 0; i < mNoLinks; i++)
            {
                switch (i)
                {
                    case 0: bw.Write(_fhNext); break;
                    case 1: bw.Write(commentAddr); break;
                    default: bw.Write(0UL); break;
                }
            }

            bw.Write(_timestamp);
            bw.Write(UTCOffset);
            bw.Write(DstOffset);
            bw.Write((byte)Flags);
            bw.Write((ushort)0); bw.Write((byte)0); // reserved

            // Leaves the stream after the comment rather than after this block's fixed data.
            bw.BaseStream.Position = pos;
            return currPos;
        }
    }
}
