/*
 * Models a compressed data block header. The reading constructor reads the original block type,
 * compression type, parameter and both sizes, then returns the compressed bytes that follow for
 * Deflate and transposition-plus-Deflate, throwing NotSupportedException for any other type. The
 * public constructor and writeBlock produce the header fields, with the block length given to the
 * base covering the header plus the compressed size.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Text;

namespace bravelia.MDF.V4
{
    public sealed class DZBLOCKV4 : BLOCKBASEV4
    {
        #region Properties

        [Category("Data")]
        private string BlockType => blockType;

        [Category("Data")]
        public ZipType ZipType => zipType;

        [Category("Data")]
        public uint ZipParameter => zipParameter;

        /// <summary>
        /// Size is the uncompressed byte count and Length the compressed one.
        /// </summary>
        public long Size => uncompressedSize;

        [Category("Data")]
        public ulong Length => compressedSize;

        #endregion

        #region Private fields

        private readonly string blockType;
        private readonly ZipType zipType; //0 = Deflate, 1 = Transposition + Deflate
        private readonly uint zipParameter;
        private readonly long uncompressedSize;
        private readonly ulong compressedSize;

        #endregion

        internal DZBLOCKV4(BinaryReader br, out byte[] compressedData) : base()
        {
            // The links are read and discarded.
            readData(br, out _);
            blockType = Encoding.ASCII.GetString(br.ReadBytes(2));
            zipType = (ZipType)br.ReadByte();
            br.ReadByte();
            zipParameter = br.ReadUInt32();
            uncompressedSize = br.ReadInt64();
            compressedSize = br.ReadUInt64();
            switch (ZipType)
            {
                case ZipType.Deflate:
                case ZipType.TranspositionDeflate:
                    // Math.Max keeps remaining non-negative. Both checks happen before the int
                    // cast, so a Length of 1000 with only 600 bytes left raises
                    // InvalidDataException instead of returning a short array.
                    long remaining = Math.Max(0L, br.BaseStream.Length - br.BaseStream.Position);
                    if (Length > (ulong)remaining || Length > int.MaxValue)
                        throw new InvalidDataException("DZ block compressed size exceeds available data.");
                    compressedData = br.ReadBytes((int)Length);
                    break;
                default:
                    throw new NotSupportedException(ZipType.ToString());
            }
        }

        /// <summary>
        /// The block holds no links, and its length is 48 header bytes plus the compressed payload.
        /// </summary>
        public DZBLOCKV4(ulong compressedSize, long uncompressedSize, ZipType zipType, uint zipParameter, string blockType = "DT") 
            : base("DZ", 48 + (long)compressedSize, 0)
        {
            this.uncompressedSize = uncompressedSize;
            this.compressedSize = compressedSize;
            this.blockType = blockType;
            this.zipType = zipType;
            this.zipParameter = zipParameter;
        }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long SavedPosition = bw.BaseStream.Position;
            base.writeBlock(bw, isLast);

            // write link data
            bw.Write(Encoding.ASCII.GetBytes(BlockType));
            bw.Write((byte)ZipType);
            // The reserved byte is skipped by moving the position, not written.
            bw.BaseStream.Position++;   // reserved
            bw.Write(ZipParameter);
            bw.Write(Size);
            bw.Write(Length);
            return SavedPosition;
        }
    }
}
