using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// Block containing general information about a channel group and specification of the record layout.
    /// </summary>
    public sealed class CGBLOCK : BLOCKBASE, ICGBLOCK
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CGBLOCK" /> class.
        /// </summary>
        internal CGBLOCK(IDGBLOCK dgBlock, BinaryReader br, IDictionary<long, IMDFBlock> references, BYTEORDER_TYPE byteOrder)
        {
            // The reading constructor leaves the stream wherever the last followed link (channel,
            // comment or sync block) ends, so callers must reposition before reading anything
            // else.
            Parent = dgBlock;
            long start = br.BaseStream.Position;

            readData(br);

            nextCGBlockLink = br.ReadUInt32();
            firstCNBlockLink = br.ReadUInt32();
            commentLink = br.ReadUInt32();

            recordID = br.ReadUInt16();
            br.ReadUInt16();    // counter of channels
            RecordSize = br.ReadUInt16();
            RecordCount = br.ReadUInt32();
            // The sync link exists only when the stored block size is larger than the fields read
            // so far; older files end the block here, so the link stays 0 and no sync blocks are
            // read.
            if ((br.BaseStream.Position - start) < BlockSize)
            {
                firstSRBlockLink = br.ReadUInt32();  // Since 3.1.0
            }

            // read channel blocks from file
            UInt32 next = firstCNBlockLink;
            // Visited links stop the walk on a chain that points back to an earlier block, which
            // would otherwise loop forever; a repeated link ends the list silently.
            HashSet<long> visitedCNLinks = new HashSet<long>();

            while (next > 0 && visitedCNLinks.Add(next))
            {
                br.BaseStream.Position = next;
                CNBLOCK cnblock = new(this, br, byteOrder);
                // Each channel is registered by its file offset so other blocks can resolve links
                // to it.
                references[next] = cnblock;
                CNBlocks.Add(cnblock);
                next = cnblock._nextBlockLink;
            }
            // Channels are ordered by their byte position in the record, additional offset plus
            // bit offset in whole bytes; a channel at bit 20 with no additional offset sorts as
            // byte 2.
            CNBlocks.Sort(delegate (ICNBLOCK x, ICNBLOCK y) { return (x.AddOffset + (x.BitOffset / 8)).CompareTo(y.AddOffset + (y.BitOffset / 8)); });

            // read comment
            Comment = new TXBLOCK(br, commentLink).Text;

            // events
            next = firstSRBlockLink;
            // The same cycle guard applies to the sync block chain.
            HashSet<long> visitedSRLinks = new HashSet<long>();
            while (next > 0 && visitedSRLinks.Add(next))
            {
                br.BaseStream.Position = next;
                SRBLOCK srblock = new(br);
                SRBlocks.Add(srblock);
                next = srblock._nextBlockLink;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CGBLOCK"/> class.
        /// </summary>
        /// <param name="dgBlock">The dg block.</param>
        /// <param name="comment">The comment.</param>
        public CGBLOCK(IDGBLOCK dgBlock, string comment = null)
            : base("CG", 30)
        {
            Parent = dgBlock;
            Comment = comment;
        }

        #endregion

        #region Properties

        private uint commentLink;
        private uint firstSRBlockLink;
        private uint firstCNBlockLink;
        internal uint nextCGBlockLink;
        private readonly ulong recordID;
        private uint recordSize;
        private ulong recordCount;
        private string commentText;
        private readonly List<ISRBLOCK> srBlocks = new List<ISRBLOCK>();
        private readonly List<ICNBLOCK> cnBlocks = new List<ICNBLOCK>();

        /// <summary>
        /// Gets the record Id.
        /// </summary>
        /// <value>Identifies this or the next record in the data block.</value>
        [ReadOnly(true)]
        [DisplayName("Record Id")]
        [Category("Data")]
        public ulong RecordID
        {
            get { return recordID; }
        }

        /// <summary>
        /// Gets or sets the record size.
        /// </summary>
        /// <value />
        [Category("Data")]
        [ReadOnly(true)]
        [DisplayName("Record size")]
        public uint RecordSize
        {
            get { return recordSize; }
            set { recordSize = value; }
        }

        /// <summary>
        /// Gets or sets the record count.
        /// </summary>
        /// <value>Contains the record count of one recording (number of data records for this channel group).</value>
        [DisplayName("Record count")]
        [ReadOnly(true)]
        [Category("Data")]
        public ulong RecordCount
        {
            get { return recordCount; }
            set { recordCount = value; }
        }

        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        /// <value>Comment about this channel group.</value>
        [Category("Data")]
        public string Comment
        {
            get { return commentText; }
            set => commentText = value;
        }

        /// <summary>
        /// Gets or sets the DG block.
        /// </summary>
        /// <value>The DG block in which this CG block is contained.</value>
        [Category("Navigation")]
        public IDGBLOCK DGBlock
        {
            get
            {
                return (IDGBLOCK)Parent;
            }
            internal set { Parent = value; }
        }

        /// <summary>
        /// Gets  the sync blocks.
        /// </summary>
        /// <value>The sync blocks.</value>
        [Category("Data.Link")]
        public List<ISRBLOCK> SRBlocks
        {
            get { return srBlocks; }
        }

        /// <summary>
        /// Gets the channel blocks.
        /// </summary>
        /// <value>The channel blocks.</value>
        [Browsable(false)]
        public List<ICNBLOCK> CNBlocks
        {
            get { return cnBlocks; }
        }

        #endregion

        #region IMDFComment

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        [Browsable(false)]
        public override string Name
        {
            get
            {
                return "Channel group";
            }
        }

        #endregion

        /// <summary>
        /// The header is written last: space for it is skipped first so that the channel, sync and
        /// comment links are known once their blocks are placed after it. Returns the start offset
        /// of this block.
        /// </summary>
        public override Int64 writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long lstart = bw.BaseStream.Position;

            bw.BaseStream.Position += BlockSize;
            // A group without channels stores link 0.
            firstCNBlockLink = (CNBlocks.Count > 0 ? (uint)bw.BaseStream.Position : 0);
            for (int i = 0; i < CNBlocks.Count; i++)
            {
                CNBlocks[i].writeBlock(bw, i == CNBlocks.Count - 1);
            }

            firstSRBlockLink = (SRBlocks.Count > 0 ? (uint)bw.BaseStream.Position : 0);
            for (int i = 0; i < SRBlocks.Count; i++)
            {
                SRBlocks[i].writeBlock(bw, i == SRBlocks.Count - 1);
            }

            // write comment
            if (!string.IsNullOrEmpty(Comment))
            {
                // Without a comment the link is 0.
                commentLink = (UInt32)(new TXBLOCK(Comment)).writeBlock(bw);
            }
            else
            {
                commentLink = 0;
            }
            long lend = bw.BaseStream.Position;
            if (!isLast)
            {
                // The next group starts right after this block and everything it owns; for the
                // last group the link is 0.
                nextCGBlockLink = (uint)lend;
            }
            else
            {
                nextCGBlockLink = 0;
            }

            bw.BaseStream.Position = lstart;
            base.writeBlock(bw);
            bw.Write(nextCGBlockLink);
            bw.Write(firstCNBlockLink);
            bw.Write(commentLink);
            bw.Write((UInt16)RecordID);
            // The channel counter is taken from the list, not from the file value skipped when
            // reading; more than 65535 channels would be truncated.
            bw.Write((UInt16)CNBlocks.Count);
            bw.Write((UInt16)RecordSize);
            bw.Write((UInt32)RecordCount);
            if ((bw.BaseStream.Position - lstart) < BlockSize)
            {
                bw.Write(firstSRBlockLink);
            }
            bw.BaseStream.Position = lend;

            return lstart;
        }

        /// <summary>
        /// Size of one record as stored in the data block, including record ids: one byte before,
        /// or one before and one after for BeforeAndAfter8Bit. A 12 byte record with
        /// BeforeAndAfter8Bit takes 14 bytes.
        /// </summary>
        long ICGBLOCK.getRecordSize()
        {
            uint recordSize = RecordSize;
            switch (DGBlock.RecordIDType)
            {
                case RecordIDType.Before8Bit: recordSize++; break;
                case RecordIDType.Before16Bit: recordSize += 2; break;
                case RecordIDType.Before32Bit: recordSize += 4; break;
                case RecordIDType.Before64Bit: recordSize += 8; break;
                case RecordIDType.BeforeAndAfter8Bit: recordSize += 2; break;
            }
            return recordSize;
        }
    }
}
