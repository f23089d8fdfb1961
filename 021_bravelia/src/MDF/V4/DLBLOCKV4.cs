/*
 * Models a data list block that links to a sequence of data blocks. The reading constructor takes
 * the next-list link, flags, count and equal length, then peeks at each data link's block id and
 * builds either a plain or a compressed data block. Plain blocks are registered with the
 * MemoryManager if one exists, and the first compressed block creates one from the data blocks of
 * earlier lists plus this list before handing it its compressed bytes. getReader translates an
 * offset within the concatenated plain block data into a file position on the shared reader.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace bravelia.MDF.V4
{
    public sealed class DLBLOCKV4 : BLOCKBASEV4
    {
        /// <summary>
        /// A byte range, inclusive at both ends, within the concatenated data. CompareTo returns 0
        /// whenever two ranges overlap, so a binary search with a one-byte range finds the block
        /// holding that byte: with ranges [0,99] and [100,199], byte 150 gives -1 against the first
        /// and 0 against the second.
        /// </summary>
        private struct Position : IComparable<Position>
        {
            internal long offsetStart, offsetEnd;
            internal DTBLOCKV4 block;

            int IComparable<Position>.CompareTo(Position other)
            {
                if (offsetEnd < other.offsetStart)
                    return -1;
                return offsetStart <= other.offsetEnd ? 0 : 1;
            }
        }

        #region Private fields

        private readonly BinaryReader br;
        /// <summary>
        /// Link values written after the next-list link; they are filled only through setChildInfo.
        /// </summary>
        private readonly List<long> offsets;
        /// <summary>
        /// Offset ranges of the data blocks, built lazily by the first getReader call.
        /// </summary>
        private readonly List<Position> positions;
        private readonly DataBlockFlags flags;
        private readonly uint count;
        private ulong equalLength;
        private readonly List<BLOCKBASEV4> dataBlocks;
        internal long nextPos;

        #endregion

        #region Properties

        public DataBlockFlags Flags => flags;

        public uint Count => count;

        public ulong EqualLength
        {
            get => equalLength;
            private set => equalLength = value;
        }

        public List<BLOCKBASEV4> DataBlocks => dataBlocks;

        #endregion

        #region Reader

        /// <summary>
        /// Appends to any offsets already stored, so calling this twice writes both sets.
        /// </summary>
        internal void setChildInfo(ulong length, ref long[] offsets)
        {
            EqualLength = length;
            this.offsets.AddRange(offsets);
        }

        /// <summary>
        /// reader is passed by ref so that a MemoryManager created here reaches the caller and can
        /// be reused for later lists.
        /// </summary>
        internal DLBLOCKV4(BinaryReader br, ref MemoryManager reader, IEnumerable<DLBLOCKV4> listsBefore = null)
        {
            positions = new List<Position>();
            dataBlocks = new List<BLOCKBASEV4>();
            offsets = new List<long>();
            this.br = br;
            readData(br, out long[] refs);
            // Link 0 is the next list; links from index 1 on point to data blocks.
            nextPos = refs[0];   // position of next DL block
            flags = (DataBlockFlags)br.ReadByte();   // flags used for the data blocks that are referenced by offset list. 
            // Three reserved bytes follow the flags.
            br.ReadUInt16();
            br.ReadByte();
            count = br.ReadUInt32();
            EqualLength = br.ReadUInt64();

            for (int p = 1; p < refs.Length; p++)
            {
                long pointer = refs[p];
                if (pointer <= 0) continue;

                br.BaseStream.Position = pointer;
                // Only the common header is read to learn the block id; the stream is then rewound
                // so the full constructor reads from the block start.
                BLOCKBASEV4 blockBase = new BLOCKBASEV4(br);
                br.BaseStream.Position = pointer;
                // Blocks with any id other than DT or DZ are skipped.
                switch (blockBase.Id)
                {
                    case DT:
                        {
                            DTBLOCKV4 dt = new DTBLOCKV4(br);
                            DataBlocks.Add(dt);
                            reader?.set(dt, br);
                        }
                        break;
                    case DZ:
                        {
                            DZBLOCKV4 dz = new DZBLOCKV4(br, out byte[] compressedData);
                            DataBlocks.Add(dz);
                            // The manager is created only when none exists, over the data blocks
                            // of the earlier lists followed by this list's blocks.
                            reader = reader ?? new MemoryManager((listsBefore ?? Enumerable.Empty<DLBLOCKV4>()).SelectMany(dl => dl.DataBlocks).Concat(DataBlocks), br);
                            reader.set(dz, compressedData);
                        }
                        break;
                }
            }
        }

        #endregion

        #region Creation

        /// <summary>
        /// The block size and link count grow with count: count 3 gives 48 + 24 = 72 bytes and 4
        /// links.
        /// </summary>
        public DLBLOCKV4(DataBlockFlags flags, int count) : base("DL", (long)(48 + 8 * count), 1 + (int)count)
        {
            positions = new List<Position>();
            dataBlocks = new List<BLOCKBASEV4>();
            this.count = (uint)count;
            this.flags = flags;
            offsets = new List<long>();
        }

        #endregion

        #region Write

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long SavedPosition = bw.BaseStream.Position;
            // When more lists follow, the next one is placed right after this block.
            if (!isLast)
            {
                // at this point, this DL block is not written to file, therefore set pointer to next block
                nextPos = bw.BaseStream.Position + BlockSize;
            }
            base.writeBlock(bw, true);
            bw.Write(nextPos);
            // These fill the link slots after the next-list link, of which the base header
            // declared count.
            foreach (long offset in offsets)
            {
                bw.Write(offset);
            }
            bw.Write((byte)Flags);
            bw.Write((ushort)0);
            bw.Write((byte)0);
            bw.Write(Count);
            bw.Write(EqualLength);
            return SavedPosition;
        }

        #endregion

        /// <summary>
        /// Returns null when there are no data blocks or no block covers pointer; otherwise it
        /// positions the shared br and sets length to the bytes left in that block. For example, a
        /// block covering [100,199] with BasePosition 5000 and pointer 150 gives length 50 and
        /// stream position 5050.
        /// </summary>
        internal BinaryReader getReader(long pointer, out long length)
        {
            length = 0;
            if (DataBlocks.Count == 0)
                return null;
            if (DataBlocks.Count > 0 && positions.Count == 0)
            {
                long offs = 0;
                int i = 0;
                while (i < DataBlocks.Count)
                {
                    DTBLOCKV4 dataBlock = (DTBLOCKV4)DataBlocks[i++];
                    long end = offs + dataBlock.Size - 1;
                    positions.Add(new Position()
                    {
                        offsetStart = offs,
                        offsetEnd = end,
                        block = dataBlock
                    });
                    offs = offs + dataBlock.Size;
                }
                // The ranges are built in ascending order already; sorting keeps BinarySearch
                // valid.
                positions.Sort();
            }
            int index = positions.BinarySearch(new Position() { offsetStart = pointer, offsetEnd = pointer });
            if (index < 0)
                return null;
            Position p = positions[index];
            length = p.offsetEnd + 1 - pointer;
            br.BaseStream.Position = p.block.BasePosition + pointer - p.offsetStart;
            return br;
        }
    }
}
