/*
 * Shared base for blocks that own record data. readDataContainer follows a block's data link and
 * collects DT, DL, HL, DZ or RD blocks. Compressed or in-memory data goes into a MemoryManager
 * held in mReader. getReader turns a byte offset into the record data into a positioned reader,
 * chosen by the kind of the first collected block. IDataContainer.readData uses it to fill a
 * buffer, continuing in the next piece when the buffer runs past the first. Dispose releases the
 * MemoryManager.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;

namespace bravelia.MDF.V4
{
    public abstract class DataContainerV4 : BLOCKBASEV4, IDataContainer, IDisposable
    {
        /// <summary>
        /// Offset of the next sibling block, read from link 0; derived writeBlock methods overwrite
        /// it.
        /// </summary>
        internal long next;
        protected internal BinaryReader mBr;
        /// <summary>
        /// Non-null once data is held in memory, from DZ blocks, from DL/HL blocks that fill it
        /// through a ref, or from a DGExpander; getReader then reads only from it.
        /// </summary>
        internal MemoryManager mReader;
        private readonly List<BLOCKBASEV4> blocks;

        protected internal DataContainerV4(string id, long structSize, int noLinks)
            : base(id, structSize, noLinks)
        {
            blocks = new List<BLOCKBASEV4>();
        }

        /// <summary>
        /// Create instance by deserialization
        /// </summary>
        protected internal DataContainerV4()
        {
            blocks = new List<BLOCKBASEV4>();
        }

        internal DataContainerV4(DGExpander expander)
        {
            blocks = new List<BLOCKBASEV4>();
            mReader = expander.getReader();
        }

        protected void readDataContainer(BinaryReader br, out long[] linkList, int dataLinkIdx)
        {
            mBr = br;
            base.readData(br, out linkList);
            next = linkList[0]; // pointer for next data block, only used for writing data asfter all channel deserialized

            long blockOffset = linkList[dataLinkIdx];
            // Saved and restored in finally, so the caller can keep reading its own fields right
            // after the links.
            long currPos = br.BaseStream.Position;
            HashSet<long> visited = new HashSet<long>();
            try
            {
                while (blockOffset > 0 && visited.Add(blockOffset))
                {
                    br.BaseStream.Position = blockOffset;
                    // Only the generic header is read to learn the block id, then the stream
                    // rewinds so the specific block type parses the whole block itself.
                    BLOCKBASEV4 blockBase = new BLOCKBASEV4(br);
                    br.BaseStream.Position = blockOffset;
                    switch (blockBase.Id)
                    {
                        case RD:
                            Blocks.Add(new RDSDBLOCKV4(br, blockOffset));
                            // Every case except DL sets blockOffset to 0, so only DL blocks
                            // continue the loop, through nextPos.
                            blockOffset = 0;
                            break;
                        case HL:
                            blockOffset = 0;
                            Blocks.Add(new HLBLOCKV4(br, ref mReader));
                            break;
                        case DT:
                            blockOffset = 0;
                            Blocks.Add(new DTBLOCKV4(br));
                            break;
                        case DL:
                            {
                                // The DL blocks already collected are passed in so the new list
                                // can work with them while filling the shared reader.
                                DLBLOCKV4 dl = new DLBLOCKV4(br, ref mReader, Blocks.OfType<DLBLOCKV4>());
                                Blocks.Add(dl);
                                blockOffset = dl.nextPos;
                            }
                            break;
                        case DZ:
                            {
                                blockOffset = 0;
                                byte[] ba;
                                DZBLOCKV4 dz = new DZBLOCKV4(br, out ba);
                                Blocks.Add(dz);
                                // Created lazily on the first DZ block, then given its
                                // decompressed bytes.
                                mReader = mReader ?? new MemoryManager();
                                mReader.set(dz, ba);
                            }
                            break;
                        default: // unknown / not implemented data blocks
                            blockOffset = 0;
                            break;
                    }
                };

                // Called once after the whole chain is collected.
                if (mReader != null) mReader.validate(true);
            }
            finally
            {
                br.BaseStream.Position = currPos;
            }
        }

        [Category("Data.Link")]
        public List<BLOCKBASEV4> Blocks { get { return blocks; } }

        /// <summary>
        /// masSize gets the length of the readable piece the reader points into; null comes back
        /// when the in-memory offset lies beyond the stream length, though an offset equal to it is
        /// accepted.
        /// </summary>
        protected internal BinaryReader getReader(long offset, out long masSize)
        {
            masSize = 0;
            if (mReader != null) // are masters saved in memory? (ZIPPED blocks)
            {
                masSize = mReader.getReader().BaseStream.Length;
                if (offset > mReader.getReader().BaseStream.Length)
                {
                    return null;
                }
                mReader.setReaderPosition(offset);
                return mReader.getReader();
            }
            else
            {
                string blockType = Blocks[0].Id;
                if (blockType == DT) // e.g. Fri SAE 2012 MDF-4.1 RX 60 (8).mf4
                {
                    DTBLOCKV4 dt = (DTBLOCKV4)Blocks[0];
                    mBr.BaseStream.Position = dt.BasePosition + offset;
                    // A DT size of 0 or less is treated as unbounded, so readData never splits a
                    // read across DT pieces.
                    masSize = dt.Size <= 0 ? long.MaxValue : dt.Size;
                    return mBr;
                }
                else if (blockType == DL) // e.g. asamMDF collection_2011_009_ABE_Recording_Datafile_021.mdf
                {
                    return getReader(Blocks.Cast<DLBLOCKV4>(), offset, out masSize);
                }
                else if (blockType == HL) // e.g. matlab
                {
                    return getReader(((HLBLOCKV4)Blocks[0]).DLBlocks, offset, out masSize);
                }
                else // unknown
                {
                    throw new NotSupportedException(blockType);
                }
            }
        }

        /// <summary>
        /// The data goes on through every DL block of a chain, one after the other.
        /// </summary>
        private static BinaryReader getReader(IEnumerable<DLBLOCKV4> chain, long offset, out long masSize)
        {
            masSize = 0;
            foreach (DLBLOCKV4 dl in chain)
            {
                BinaryReader reader = dl.getReader(offset, out masSize);
                if (reader != null)
                    return reader;
                // The offset is shifted past this DL's DT payloads; e.g. DTs of 100 and 50 bytes
                // turn offset 180 into 30 for the next DL.
                offset -= dl.DataBlocks.OfType<DTBLOCKV4>().Sum(dt => dt.Size);
            }
            return null;
        }

        void IDataContainer.readData(long offset, byte[] buffer)
        {
            long masSize;
            BinaryReader br = getReader(offset, out masSize);

            // When the buffer fits in the current piece it is read in one call; otherwise the
            // first masSize bytes come from this piece and the rest from the piece found at offset
            // plus masSize, e.g. a 16-byte buffer with masSize 10 reads 10 bytes then 6.
            if (buffer.Length <= masSize) // should always be the case
            {
                if (br != null) br.Read(buffer, 0, buffer.Length);
            }
            else if (masSize > 0)
            {
                if (br != null) br.Read(buffer, 0, (int)masSize);
                offset += masSize;
                long nextSize;
                br = getReader(offset, out nextSize);
                if (br != null) br.Read(buffer, (int)masSize, buffer.Length - (int)masSize);
            }
        }

        void IDisposable.Dispose()
        {
            if (mReader != null) mReader.Dispose();
            // Clearing the field makes a second Dispose call do nothing.
            mReader = null;
        }
    }
}
