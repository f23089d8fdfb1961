/*
 * Reads and writes a data group block: a header with links to the next data group, its channel
 * groups, an optional trigger and the raw record data. The reading constructor walks the
 * channel-group chain and the trigger from the shared reader, which it keeps for later access to
 * record data. splitByRecordID takes a group whose records carry IDs and routes each record to a
 * DGExpander per ID, giving one new single-group block per expander. writeBlock writes the
 * dependent blocks first, then seeks back to fill in the header with their offsets.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.MDF.V3;
using bravelia.MDF.V4;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// DGBLOCK   - Block containing a reference to the next DGBLOCK (pointer), a reference (pointer) to one of the following DABLOCK/ DZBLOCK/ HLBLOCK, a reference (pointer) to an optional trigger block and some information.  The DGBLOCK holds the Record ID.
    /// </summary>
    public sealed class DGBLOCK : BLOCKBASE, IDGBLOCK, IDataContainer, IDisposable
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DGBLOCK" /> class.
        /// </summary>
        internal DGBLOCK(IMDFBlock parent, BinaryReader br, IDictionary<long, IMDFBlock> references, BYTEORDER_TYPE byteOrder)
        {
            Parent = parent;
            // The reader is kept so that readData can later seek to dataLink in the same stream;
            // blocks built by the other constructors keep it null.
            reader = br;
            readData(br);
            nextDGBlockLink = br.ReadUInt32();
            firstCGBlockLink = br.ReadUInt32();
            trBlockLink = br.ReadUInt32();
            dataLink = br.ReadUInt32();
            // The stored count is skipped; on write it is recomputed from CGBlocks.Count.
            br.ReadUInt16();    // counter of channel groups
            UInt16 recordidtype = br.ReadUInt16();
            // Only codes 0, 1 and 2 are mapped here; any other code leaves the field at its
            // default.
            switch(recordidtype)
            {
                case 0: recordIDType = RecordIDType.None; break;
                case 1: recordIDType = RecordIDType.Before8Bit; break;
                case 2: recordIDType = RecordIDType.BeforeAndAfter8Bit; break;
            }
            // block cluster, normally there exists only one per group
            UInt32 next = firstCGBlockLink;
            // Visited offsets stop the walk if a link points back into the chain, which would
            // otherwise loop forever.
            HashSet<long> visitedCGLinks = new HashSet<long>();
            while (next > 0 && visitedCGLinks.Add(next))
            {
                br.BaseStream.Position = next;
                CGBLOCK cgblock = new(this, br, references, byteOrder);
                // Each group is registered by its file offset so other blocks can resolve links to
                // it.
                references[next] = cgblock;
                CGBlocks.Add(cgblock);
                next = cgblock.nextCGBlockLink;
            }

            // reading trigger
            if (trBlockLink > 0)
            {
                br.BaseStream.Position = trBlockLink;
                trBlock = new TRBLOCK(br);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DGBLOCK" /> class.
        /// </summary>
        public DGBLOCK()
            : base("DG", 28)
        { }

        /// <summary>
        /// Builds a block that holds only the expander's channel group, re-parents that group to it
        /// and labels it with the record ID.
        /// </summary>
        private DGBLOCK(IDGBLOCK src, DGExpander expander)
            : base("DG", 28)
        {
            this.recordIDType = src.RecordIDType;
            this.expander = expander;
            this.CGBlocks.Add(expander.cgBlock);
            ((CGBLOCK)expander.cgBlock).DGBlock = this;
            this.comment = string.Format(bravelia.ASAP2.Properties.Resources.strMDFResortMsg, expander.cgBlock.RecordID);
        }

        #endregion

        #region Properties

        internal uint dataLink;
        private uint trBlockLink;
        private uint firstCGBlockLink;
        internal uint nextDGBlockLink;
        private readonly BinaryReader reader;
        private readonly DGExpander expander;
        private readonly string comment = string.Empty;

        /// <summary>
        /// Gets the type of the record IDs.
        /// </summary>
        /// <value>The type of the record IDs.</value>
        [Category("Data")]
        public RecordIDType RecordIDType
        {
            get { return recordIDType; }
        }
        private readonly RecordIDType recordIDType;

        private readonly List<ICGBLOCK> cgBlocks = new();

        /// <summary>
        /// Gets the channel groups.
        /// </summary>
        /// <value>The channel groups.</value>
        [Browsable(false)]
        public List<ICGBLOCK> CGBlocks
        {
            get { return cgBlocks; }
        }

        private readonly TRBLOCK trBlock;

        /// <summary>
        /// Gets the trigger block.
        /// </summary>
        /// <value>The trigger block.</value>
        [Category("Data.Link")]
        public TRBLOCK TRBlock
        {
            get { return trBlock; }
        }

        /// <summary>
        /// Gets the comment.
        /// </summary>
        [Category("Data")]
        public string Comment
        {
            get { return comment; }
        }
        #endregion

        #region IMDFComment

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        [Category("Data")]
        public override string Name
        {
            get
            {
                return "Data group";
            }
        }

        #endregion

        public override Int64 writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long lstart = bw.BaseStream.Position;
            // Reserves room for the header, so that the trigger, groups and data are written
            // behind it and their offsets are known when the header is filled in.
            bw.BaseStream.Position += BlockSize;

            // write trigger
            if (TRBlock != null)
            {
                trBlockLink = (UInt32)TRBlock.writeBlock(bw);
            }

            // write CGBLOCKS
            firstCGBlockLink = (UInt32)(CGBlocks.Count > 0 ? bw.BaseStream.Position : 0);
            for (int i = 0; i < CGBlocks.Count; i++)
            {
                CGBlocks[i].writeBlock(bw, i == CGBlocks.Count - 1);
            }

            // Copying the delegate to a local before the null check keeps the check and the call
            // on the same set of subscribers.
            EventHandler<WriteRawDataEventArgs> handler = OnWriteRawData;
            if (handler != null)
            {
                // The raw data starts at the current position, so this becomes the data link
                // before subscribers write.
                dataLink = (uint)bw.BaseStream.Position;
                handler.Invoke(this, new WriteRawDataEventArgs(this, bw));
            }

            // Everything owned by this block ends here, so this is also where the next data group
            // begins.
            long lend = bw.BaseStream.Position;
            if (!isLast)
            {
                nextDGBlockLink = (uint)lend;
            }

            // Seeks back to the reserved space; the final seek to lend leaves the stream after the
            // data for the next writer.
            bw.BaseStream.Position = lstart;
            base.writeBlock(bw);
            bw.Write(isLast ? 0u : nextDGBlockLink);
            bw.Write(firstCGBlockLink);
            bw.Write(trBlockLink);
            bw.Write(dataLink);
            // Header layout is the 4 bytes written by the base, four 4-byte links (16), the group
            // count and ID type (2 + 2) and four zero bytes, giving the 28 bytes passed to the
            // base constructor.
            bw.Write((UInt16)CGBlocks.Count);
            UInt16 recordidtype = 0;
            switch(this.RecordIDType)
            {
                case RecordIDType.Before8Bit: recordidtype = 1; break;
                case RecordIDType.BeforeAndAfter8Bit: recordidtype = 2; break;
            }
            bw.Write(recordidtype);
            bw.Write((UInt32)0);
            bw.BaseStream.Position = lend;
            return lstart;
        }

        /// <summary>
        /// Offsets are relative to the start of this block's records: in a read block they are
        /// added to dataLink, in a block made by splitByRecordID the expander's stream holds only
        /// its own records, so the offset is used directly.
        /// </summary>
        void IDataContainer.readData(Int64 offset, byte[] buffer)
        {
            BinaryReader br;
            if (reader != null)
            {
                br = reader;
                br.BaseStream.Position = dataLink + offset;
            }
            else
            {
                br = expander.getReader().getReader();
                br.BaseStream.Position = offset;
            }
            br.Read(buffer, 0, buffer.Length);
        }

        private int getRecordIDLength()
        {
            // A leading and trailing ID still needs only the 1-byte leading ID to tell records
            // apart; other types are taken by their numeric value.
            return RecordIDType == RecordIDType.BeforeAndAfter8Bit ? 1 : (int)RecordIDType;
        }

        internal IEnumerable<DGBLOCK> splitByRecordID()
        {
            List<DGBLOCK> dgBlocks = new List<DGBLOCK>();
            int record_id_len = getRecordIDLength();
            // Splitting is only needed when several groups share the data; with one group or no
            // IDs the block itself is returned.
            if (CGBlocks.Count < 2 || record_id_len == 0)
            {
                dgBlocks.Add(this);
                return dgBlocks;
            }

            Dictionary<UInt64, DGExpander> expanders = new Dictionary<UInt64, DGExpander>();
            try
            {
                foreach (ICGBLOCK cgBlock in CGBlocks)
                {
                    // A later group with the same record ID replaces the earlier expander.
                    expanders[cgBlock.RecordID] = new DGExpander(cgBlock);
                    cgBlock.RecordCount = 0;
                }
                reader.BaseStream.Position = dataLink;
                // Without a next data group, the loop ends only by a break or an IOException such
                // as reading past the end; otherwise it stops before the next group's header, e.g.
                // with the next block at 5000 and a 1-byte ID, reading goes on while the position
                // is below 4999.
                while (nextDGBlockLink == 0 || nextDGBlockLink - record_id_len > reader.BaseStream.Position)
                {
                    UInt64 recordID = 0;
                    long readerPos = reader.BaseStream.Position;
                    switch (record_id_len)
                    {
                        case 1:
                            recordID = reader.ReadByte();
                            break;
                        case 2:
                            recordID = reader.ReadUInt16();
                            break;
                        case 4:
                            recordID = reader.ReadUInt32();
                            break;
                        case 8:
                            recordID = reader.ReadUInt64();
                            break;
                    }
                    // An ID that matches no group means the record layout can no longer be
                    // followed, so scanning stops.
                    if (!expanders.TryGetValue(recordID, out DGExpander target))
                    {
                        break;
                    }
                    else
                    {
                        // Rewinds over the ID so the whole record, ID included, is handed to the
                        // expander.
                        reader.BaseStream.Position = readerPos;
                    }
                    // getRecordSize adds the ID bytes, e.g. a 10-byte record with an 8-bit leading
                    // ID moves 11 bytes.
                    if (!target.move(reader, target.cgBlock.getRecordSize()))
                    {
                        break;
                    }
                }
            }
            catch (IOException) { }
            foreach (DGExpander item in expanders.Values)
            {
                // Only expanders whose read returns true yield a new data group.
                if(item.read())
                {
                    dgBlocks.Add(new DGBLOCK(this, item));
                }
            }
            return dgBlocks;
        }

        /// <summary>
        /// Subscribers write the raw records during writeBlock; with none, the data link keeps its
        /// previous value.
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData;

        void IDisposable.Dispose()
        {
            // Only blocks made by splitByRecordID hold an expander to release.
            expander?.Dispose();
        }
    }
}
