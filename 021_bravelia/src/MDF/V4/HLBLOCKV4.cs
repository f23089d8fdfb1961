/*
 * Models an HL block, which heads a list of DL blocks for compressed data. When read, it takes its
 * flags and zip type, then walks the DL chain from its single link; each DL gets the shared
 * MemoryManager by reference plus the DLs found so far. When written, it emits only its own 40
 * bytes, pointing its link at the position right after itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// used to compress (zip) data
    /// </summary>
    public sealed class HLBLOCKV4 : BLOCKBASEV4
    {
        private readonly DataBlockFlags flags;
        private readonly ZipType zipType;
        private readonly List<DLBLOCKV4> dlBlocks;

        internal HLBLOCKV4(BinaryReader br, ref MemoryManager mReader)
        {
            dlBlocks = new List<DLBLOCKV4>();

            long[] linkList;
            readData(br, out linkList);

            this.flags = (DataBlockFlags)br.ReadUInt16();
            this.zipType = (ZipType)br.ReadByte();
            
            long offset = linkList[0];
            HashSet<long> visited = new HashSet<long>();
            while (offset > 0 && visited.Add(offset))
            {
                br.BaseStream.Position = offset;

                // Passing the list collected so far lets each DL relate to the earlier ones, while
                // they share one MemoryManager through the ref.
                DLBLOCKV4 dlBlock = new DLBLOCKV4(br, ref mReader, DLBlocks);
                DLBlocks.Add(dlBlock);
                offset = dlBlock.nextPos;
            };
        }

        /// <summary>
        /// Block size 40 is the 24-byte header, one 8-byte link, 2 bytes of flags, 1 zip-type byte
        /// and 5 reserved bytes, matching the writes below.
        /// </summary>
        public HLBLOCKV4(ZipType zipType, DataBlockFlags flags = DataBlockFlags.EqualLength)
            : base("HL", 40, 1)
        {
            dlBlocks = new List<DLBLOCKV4>();
            this.zipType = zipType;
            this.flags = flags;
        }

        [Category("Data")]
        public DataBlockFlags Flags { get { return flags; } }

        [Category("Data")]
        public ZipType ZipType { get { return zipType; } }

        [Category("Data.Link")]
        public List<DLBLOCKV4> DLBlocks { get { return dlBlocks; } }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = bw.BaseStream.Position;
            base.writeBlock(bw, isLast);
            // The first-DL link points directly after this block, so the first DL must be written
            // immediately after it.
            bw.Write(start + BlockSize);
            bw.Write((ushort)Flags); // not used
            bw.Write((byte)this.ZipType);
            bw.Write((byte)0); // reserved
            bw.Write((uint)0); // reserved
            return start;
        }
    }
}
