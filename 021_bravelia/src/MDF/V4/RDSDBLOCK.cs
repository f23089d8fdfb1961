/*
 * Holds the payload of a data-carrying MDF 4 block (TX, MD, RD or SD) as raw bytes and writes it
 * back out. The reader follows a link, reads the header and the bytes after it, and then restores
 * the stream position. That lets callers follow text and data links in the middle of parsing their
 * own block. TXBLOCKV4 adds the payload decoded as UTF-8 text.
 */
using System;
using System.IO;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    public partial class RDSDBLOCKV4 : BLOCKBASEV4
    {
        private readonly byte[] _data;
        internal RDSDBLOCKV4(BinaryReader br, long link)
        {
            // A zero link means no block: nothing is read, Data stays null and the stream position
            // is untouched.
            if (link == 0)
            {
                return;
            }

            var currP = br.BaseStream.Position;

            br.BaseStream.Position = link;
            readData(br, out _);

            // The payload is the block size minus the 24-byte header, so a 40-byte block gives 16
            // bytes. Sizes above int.MaxValue or beyond the end of the stream are rejected before
            // allocating.
            var blockDataSize = BlockSize - 24;
            if (blockDataSize > int.MaxValue || blockDataSize > br.BaseStream.Length - br.BaseStream.Position)
            {
                throw new InvalidDataException("MDF V4 block size out of range");
            }

            var size = (int)blockDataSize;
            if (size > 0)
            {
                _data = new byte[size];
                _ = br.Read(_data, 0, size);
            }

            br.BaseStream.Position = currP;
        }

        public byte[] Data => _data;

        // Arbitrary text and binary data (“random data”) can be stored in the file
        // as an MDBLOCK (“Metadata”) and/or a TXBLOCK (“text block”).
        public sealed override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // The header carries BlockSize as already set; this method does not recompute it from
            // Data.
            var currPos = base.writeBlock(bw);
            switch (Id)
            {
                case MD:
                case "TX": // NUL-terminated
                    {
                        if (Data != null)
                        {
                            bw.Write(Data);
                        }
                        bw.BaseStream.WriteByte(0x00);
                        break;
                    }
                case RD: {
                        if (Data != null)
                        {
                            bw.Write(Data);
                        }

                    } break;
                case SD: {
                        if (Data != null)
                        {
                            bw.Write(Data);
                        }
                    } break;
                // Any other id throws after the header has already been written.
                default: throw new NotSupportedException(Id);
            }

            // pad 0 up to next boundery of 8
            var p = bw.BaseStream.Position % (long)8;
            bw.BaseStream.Position += 8 - p;
            return currPos;
        }
    }

    internal sealed class TXBLOCKV4 : RDSDBLOCKV4
    {
        internal TXBLOCKV4(BinaryReader br, long link) : base(br, link) { }
        internal TXBLOCKV4(string text, bool isMultiLine = false) : base(text, isMultiLine) { }

        /// <summary>
        /// The text is decoded from Data on every access and is not cached.
        /// </summary>
        public string Text => Data.Bytes2String(Encoding.UTF8);
    }
}
