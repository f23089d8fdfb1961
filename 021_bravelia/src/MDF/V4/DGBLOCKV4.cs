/*
 * Models one MDF4 data group: it reads the group from a file, writes it back, and can split it
 * into one group per record id. Deserialization first lets the base class collect the group's data
 * blocks, then follows the chain of channel groups and the comment link. writeBlock reserves the
 * group's own space first, then writes the comment, channel groups and optional raw data, and
 * finally returns to fill in the links. expand reads the shared record stream and sorts each
 * record into a per-id DGExpander, then builds one new data group from each expander that reports
 * success.
 */
using bravelia.ASAP2.Properties;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;

namespace bravelia.MDF.V4
{
    public sealed class DGBLOCKV4 : DataContainerV4, IDGBLOCK
    {
        /// <summary>
        /// Raised by writeBlock after all channel groups are written; handlers write record bytes
        /// through the writer they are given, and the position at that moment is stored as the data
        /// link.
        /// </summary>
        private event EventHandler<WriteRawDataEventArgs> onWriteRawData;
        private readonly RecordIDType recordIDType;
        private readonly string comment;
        private readonly List<ICGBLOCK> cgBlocks;

        /// <summary>
        /// Create instance by deserialization
        /// </summary>
        internal DGBLOCKV4(IMDFBlock parent, BinaryReader br, IDictionary<long, IMDFBlock> references)
            : base()
        {
            cgBlocks = new List<ICGBLOCK>();

            Parent = parent;
            mBr = br;

            long[] linkList;
            // Link 2 is the data link; the base call also reads link 0 as next and restores the
            // stream to just after the links, so the record-id byte can be read directly below.
            readDataContainer(br, out linkList, 2);
            long dgCommentPos = 0, cgFirstPos = 0;
            // Starts at 1 because link 0, the next group, was already taken by readDataContainer.
            for (int i = 1; i < linkList.Length; i++)
            {
                long offset = linkList[i];
                switch (i)
                {
                    case 1: // CGFirst
                        cgFirstPos = offset;
                        break;
                    case 3: // DGCommentPos
                        dgCommentPos = offset;
                        break;
                    default:
                        break;
                }
            }

            recordIDType = (RecordIDType)br.ReadByte();

            long pos = cgFirstPos;
            HashSet<long> visited = new HashSet<long>();
            // The visited set ends the walk if an offset repeats, so a cyclic chain cannot loop
            // forever.
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                CGBLOCKV4 cgBlock = new CGBLOCKV4(this, br, references);
                // Registered by file offset so other blocks that link to this channel group can
                // resolve it.
                references[pos] = cgBlock;
                CGBlocks.Add(cgBlock);
                pos = cgBlock.next;
            }

            TXBLOCKV4 dgComment = new TXBLOCKV4(br, dgCommentPos);
            comment = dgComment.Text;
        }

        /// <summary>
        /// New empty group whose block occupies 64 bytes and holds four links.
        /// </summary>
        public DGBLOCKV4()
            : base("DG", 64, 4)
        {
            cgBlocks = new List<ICGBLOCK>();
        }

        // for exiusting rec IDs
        private DGBLOCKV4(DGBLOCKV4 src, DGExpander expander)
            : base(expander)
        {
            // The split-off group owns exactly one channel group, repointed to it, and reads its
            // data from the expander's memory through the base constructor.
            cgBlocks = new List<ICGBLOCK>();
            this.recordIDType = src.RecordIDType;
            this.CGBlocks.Add(expander.cgBlock); // add 1 cgblock
            ((CGBLOCKV4)expander.cgBlock).DGBlock = this;
            this.comment = string.Format(Resources.strMDFResortMsg, expander.cgBlock.RecordID);
        }

        /// <summary>
        /// If no IDBlocks can be defined this will allow raw byte data to be written to a data block
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData { add { onWriteRawData += value; } remove { onWriteRawData -= value; } }

        [Category("Data")]
        public RecordIDType RecordIDType { get { return recordIDType; } }

        [Category("Data")]
        public string Comment { get { return comment; } }

        public override string Name { get { return "Data group"; } }

        [Browsable(false)]
        public List<ICGBLOCK> CGBlocks { get { return cgBlocks; } }

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long blockStart = bw.BaseStream.Position;
            // Skips this block's space so children can be written first; their positions are known
            // only after they are written.
            bw.BaseStream.Position += BlockSize;

            long dgCommentPos = 0, dataStart = 0;
            if (!string.IsNullOrEmpty(Comment)) dgCommentPos = new TXBLOCKV4(Comment, false).writeBlock(bw, true);
            // save cgBlocks and retrieve first block position
            long cgFirstPos = CGBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < CGBlocks.Count; i++) CGBlocks[i].writeBlock(bw, i == CGBlocks.Count - 1);

            if (onWriteRawData != null)
            {
                dataStart = bw.BaseStream.Position;
                onWriteRawData(this, new WriteRawDataEventArgs(this, bw));
            }

            long continuePos = bw.BaseStream.Position;
            // The last group has no next group, so its next link is 0.
            next = isLast ? 0 : continuePos;
            
            // set to first position
            bw.BaseStream.Position = blockStart;
            base.writeBlock(bw, true);
            bw.Write(next);
            bw.Write(cgFirstPos);
            bw.Write(dataStart);
            bw.Write(dgCommentPos);
            bw.Write((byte)RecordIDType);

            // put back to continue position
            bw.BaseStream.Position = continuePos;
            return blockStart;
        }

        /// <summary>
        /// Splits a sorted group into one group per channel group, keyed by record id; a plain
        /// group comes back as the only item.
        /// </summary>
        internal IEnumerable<DGBLOCKV4> expand()
        {
            // if no record id is giv, no expansion is necessary
            List<DGBLOCKV4> tmp = new List<DGBLOCKV4>();
            int recIdSize = (int)this.RecordIDType;
            // With a single channel group, or record-id size 0, every record belongs to that
            // group, so no split is needed.
            if (CGBlocks.Count < 2 || recIdSize == 0)
            {
                tmp.Add(this);
                return tmp;
            }

            // index all the recordSets
            Dictionary<UInt64, DGExpander> idxRecordSet = new Dictionary<UInt64, DGExpander>();
            try
            {
                foreach (var cg in CGBlocks.Cast<CGBLOCKV4>())
                {
                    idxRecordSet[cg.RecordID] = new DGExpander(cg);
                    cg.RecordCount = 0; // reset counter, otheriwse incremented 2x
                }

                // read ids and fill recordsets
                BinaryReader br = getReader(0, out long size);
                // Removing one id width makes the loop stop before a trailing fragment too short
                // to hold an id.
                size -= recIdSize; // size without records ids
                long totalRead = 0;
                while (size > totalRead)
                {
                    UInt64 id = 0;
                    long idStart = br.BaseStream.Position;
                    // The record-id type's numeric value is taken as the id width in bytes, so 1,
                    // 2, 4 and 8 select the matching unsigned read.
                    switch (recIdSize)
                    {
                        case 1:
                            id = br.ReadByte();
                            break;
                        case 2:
                            id = br.ReadUInt16();
                            break;
                        case 4:
                            id = br.ReadUInt32();
                            break;
                        case 8:
                            id = br.ReadUInt64();
                            break;
                        default:
                            break;
                    }
                    // An id with no matching channel group ends the scan; records already sorted
                    // are kept.
                    if (!idxRecordSet.TryGetValue(id, out DGExpander exp))
                        break;

                    if ((((CGBLOCKV4)exp.cgBlock).Flags & MDFHelper.CGRecordFlag.VariableLength) > 0)
                    {
                        // For variable-length records, the 4-byte length prefix is read and the
                        // record body is skipped; e.g. length 12 advances the position and
                        // totalRead by 12 past the prefix.
                        uint length = br.ReadUInt32();
                        totalRead += 4;
                        if (!BitConverter.IsLittleEndian)
                            length = length.changeEndianess();
                        br.BaseStream.Position += length;
                        totalRead += length;
                    }
                    else
                    {
                        long recSize = exp.cgBlock.getRecordSize();
                        // Rewinds to the record's id so the expander receives the record from its
                        // start; totalRead then advances by the record size.
                        br.BaseStream.Position = idStart;
                        if (!exp.move(br, recSize)) break;
                        totalRead += recSize;
                    }
                }
            }
            catch (IOException)
            {
            }

            // Only expanders whose read() returns true become new groups, one per record id.
            foreach (var exp in idxRecordSet.Values)
                if (exp.read()) tmp.Add(new DGBLOCKV4(this, exp)); // use data from newly crreated tmp stream

            return tmp;
        }
    }
}
