/*
 * Models a channel group block: the internal constructor reads its links and fixed fields, then
 * follows the chain of channel blocks, the optional source block, the chain of sample reduction
 * blocks and the text blocks for name and comment. Each channel is stored in the shared references
 * dictionary under its file offset, so other blocks can resolve it later. writeBlock first writes
 * every child after a gap left for this block's header, then seeks back and fills in the header
 * with their offsets. getRecordSize adds the parent data group's record ID bytes to the data and
 * invalidation bytes, and Dispose releases and clears both child lists.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class CGBLOCKV4 : BLOCKBASEV4, ICGBLOCK, IMDFComment, IDisposable
    {
        #region Properties

        [DisplayName("Record Id")]
        [ReadOnly(true)]
        [Category("Data")]
        public ulong RecordID => recordID;

        [DisplayName("Record size")]
        [ReadOnly(true)]
        [Category("Data")]
        public uint RecordSize
        {
            get => recordSize;
            set => recordSize = value;
        }

        [Category("Data")]
        [ReadOnly(true)]
        [DisplayName("Record count")]
        public ulong RecordCount
        {
            get => recordCount;
            set => recordCount = value;
        }

        [Browsable(false)]
        public override string Name => "Channel group";

        [Category("Data")]
        public string AcquisitionName
        {
            get => acqName;
            set => acqName = value;
        }

        [Category("Data")]
        public string Comment 
        { 
            get => comment;
            set => comment = value;
        }

        [Category("Data")]
        public ChannelGroupFlags Flags => flags;

        [Category("Data")]
        public uint InvalSize => invalBytes;

        [Category("Data")]
        public char PathSeparator => pathSeparator;

        [Category("Navigation")]
        public IDGBLOCK DGBlock
        {
            // The data group is kept in the base Parent property; both constructors set it, and
            // getRecordSize relies on it being an IDGBLOCK.
            get => (IDGBLOCK)Parent;
            internal set => Parent = value;
        }

        [Category("Data.Link")]
        public SIBLOCKV4 AcquisitionSource { get; set; }

        [Browsable(false)]
        public List<ICNBLOCK> CNBlocks => cnBlocks;

        [Category("Data.Link")]
        public List<ISRBLOCK> SRBlocks => srBlocks;
        #endregion

        #region Private data

        /// <summary>
        /// File offset of the next channel group block, taken from link 0 on read and set to the
        /// end of this group's children on write when more groups follow.
        /// </summary>
        internal long next;
        private readonly ulong recordID;
        private uint recordSize;
        private string acqName;
        private string comment;
        private ulong recordCount;
        private readonly ChannelGroupFlags flags;
        private readonly uint invalBytes;
        private readonly char pathSeparator;
        private readonly List<ICNBLOCK> cnBlocks;
        private readonly List<ISRBLOCK> srBlocks;

        #endregion

        #region Constructors

        /// <summary>
        /// Expects br to sit at the start of this block; references maps file offsets to blocks
        /// already built and is shared across the whole read.
        /// </summary>
        internal CGBLOCKV4(IDGBLOCK dgBlock, BinaryReader br, IDictionary<long, IMDFBlock> references)
        {
            cnBlocks = new List<ICNBLOCK>();
            srBlocks = new List<ISRBLOCK>();

            this.Parent = dgBlock;
            readData(br, out long[] refs);
            long cnPtr = 0, nameRef = 0, sourceRef = 0, srPtr = 0, commentRef = 0;
            // Links are matched by position; any link past the sixth is ignored, and a link absent
            // from refs stays 0, which the code below treats as no block.
            for (int i = 0; i < refs.Length; i++)
            {
                long link = refs[i];
                switch (i)
                {
                    case 0: next = link; break;
                    case 1: cnPtr = link; break;
                    case 2: nameRef = link; break;
                    case 3: sourceRef = link; break;
                    case 4: srPtr = link; break;
                    case 5: commentRef = link; break;
                }
            }
            // The fixed fields follow the links in this exact order (record ID, record count,
            // flags, separator, 4 reserved bytes, data bytes, invalidation bytes), since each read
            // advances the stream.
            recordID = br.ReadUInt64();
            RecordCount = br.ReadUInt64();
            flags = (ChannelGroupFlags)br.ReadUInt16(); // channel group flags
            // The separator is stored as a 16-bit code unit and converted directly to a char.
            pathSeparator = System.Convert.ToChar(br.ReadUInt16());	// path separator character. As UTF-16 character
            br.ReadUInt32(); // Reserved
            RecordSize = br.ReadUInt32();
            invalBytes = br.ReadUInt32();

            // CN blocks
            long pointer = cnPtr;
            // A zero link ends the chain; the position is set explicitly each time because
            // building a channel block moves the stream.
            while (pointer > 0)
            {
                br.BaseStream.Position = pointer;
                var cn = new CNBLOCKV4(this, br, references);
                // The channel is registered under its own offset before the next one is read, so
                // later lookups by offset find this instance.
                references[pointer] = cn;
                CNBlocks.Add(cn);
                pointer = cn.nextCNBlockAdress;
            }
            // Channels are ordered by the byte they start at in a record; for example AddOffset 4
            // and BitOffset 17 give 4 + 17 / 8 = 6. Integer division makes channels in the same
            // byte compare equal, and List.Sort does not keep their previous order.
            CNBlocks.Sort((x, y) => ((x.AddOffset + x.BitOffset / 8).CompareTo(y.AddOffset + y.BitOffset / 8)));

            AcquisitionName = new TXBLOCKV4(br, nameRef).Text;

            // Data Link
            pointer = sourceRef;
            // The source link is optional; AcquisitionSource stays null when it is 0.
            if (pointer > 0)
            {
                br.BaseStream.Position = pointer;
                AcquisitionSource = new SIBLOCKV4(br);
            }

            // SR blocks
            pointer = srPtr;
            // The sample reduction blocks form their own chain, followed through each block's next
            // link until it is 0.
            while (pointer > 0)
            {
                br.BaseStream.Position = pointer;
                var sr = new SRBLOCKV4(br);
                SRBlocks.Add(sr);
                pointer = sr.next;
            }

            Comment = new TXBLOCKV4(br, commentRef).Text;
        }

        /// <summary>
        /// Builds an empty group for writing: the base gets id "CG", a 104-byte block and 6 links,
        /// while record ID, count, flags and sizes keep their default zero values.
        /// </summary>
        public CGBLOCKV4(IDGBLOCK dgBlock, string comment = null) : base("CG", 104, 6)
        {
            cnBlocks = new List<ICNBLOCK>();
            srBlocks = new List<ISRBLOCK>();

            this.DGBlock = dgBlock;
            this.Comment = comment;
        }
    
        #endregion

        #region Write

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long SavedPosition = bw.BaseStream.Position;
            // Space for this header is skipped so the children can be written right after it,
            // before their offsets are known.
            bw.BaseStream.Position += BlockSize;
            long nameRef = 0, sourceRef = 0, commentRef = 0, commentPtr = 0, cnPtr = 0;
            // The first channel will start at the current position; 0 means no channel chain.
            cnPtr = CNBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < CNBlocks.Count; i++)
            {
                // The isLast argument is true only for the final channel, so only that one is told
                // it ends the chain.
                CNBlocks[i].writeBlock(bw, i == CNBlocks.Count - 1);
            }

            if (!string.IsNullOrEmpty(AcquisitionName))
            {
                nameRef = new TXBLOCKV4(AcquisitionName).writeBlock(bw);
            }
            if (AcquisitionSource != null)
            {
                sourceRef = AcquisitionSource.writeBlock(bw);
            }
            // This holds the start of the first sample reduction block, written into the fifth
            // link where the reader expects the sample reduction chain.
            commentPtr = SRBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < SRBlocks.Count; i++)
            {
                SRBlocks[i].writeBlock(bw, i == SRBlocks.Count - 1);
            }
            if (!string.IsNullOrEmpty(Comment))
            {
                commentRef = new TXBLOCKV4(Comment).writeBlock(bw);
            }

            long tmpPos = bw.BaseStream.Position;

            // tmpPos is the end of everything written for this group, so a following group is
            // placed directly after it; for the last group the next link is written as 0.
            if (!isLast)
            {
                next = tmpPos;
            }

            bw.BaseStream.Position = SavedPosition;

            // write block data
            base.writeBlock(bw);
            // The links go out in the same order the reading constructor assigns them.
            bw.Write(isLast ? 0L : next);
            bw.Write(cnPtr);
            bw.Write(nameRef);
            bw.Write(sourceRef);
            bw.Write(commentPtr);
            bw.Write(commentRef);
            bw.Write(RecordID);
            bw.Write(RecordCount);
            bw.Write((ushort)Flags);
            bw.Write((ushort)PathSeparator);
            bw.Write(0U);  //reserved
            bw.Write(RecordSize);
            bw.Write(InvalSize);

            // The stream is left at the end of the children so the caller keeps appending after
            // them.
            bw.BaseStream.Position = tmpPos;

            // Returns this block's start offset, which the caller stores as a link.
            return SavedPosition;
        }

        #endregion

        #region Helper methods

        /// <summary>
        /// Total bytes per record: for example RecordSize 10, InvalSize 1 and Before16Bit give 10 +
        /// 1 + 2 = 13; BeforeAndAfter8Bit adds one byte before and one after, and any other ID type
        /// adds nothing.
        /// </summary>
        long ICGBLOCK.getRecordSize()
        {
            uint size = RecordSize + InvalSize;
            switch (DGBlock.RecordIDType)
            {
                case RecordIDType.BeforeAndAfter8Bit: size += 2; break;
                case RecordIDType.Before8Bit: size++; break;
                case RecordIDType.Before16Bit: size += 2; break;
                case RecordIDType.Before32Bit: size += 4; break;
                case RecordIDType.Before64Bit: size += 8; break;
            }
            return size;
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Only children that implement IDisposable are disposed; clearing both lists means a
        /// second call finds nothing left to dispose.
        /// </summary>
        public void Dispose() // not virtual
        {
            foreach (var srBlock in SRBlocks)
            {
                if (srBlock is IDisposable)
                    ((IDisposable)srBlock).Dispose();
            }
            SRBlocks.Clear();

            foreach (var cnBlock in CNBlocks)
            {
                if (cnBlock is IDisposable)
                    ((IDisposable)cnBlock).Dispose();
            }
            CNBlocks.Clear();
        }

        #endregion
    }
}
