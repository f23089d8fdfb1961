using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Header block of an MDF 4 file; it always sits at file offset 64 and owns every data group,
    /// history, hierarchy, attachment and event chain plus the file comment.
    /// </summary>
    public sealed class HDBLOCKV4 : BLOCKBASEV4, IHDBLOCK
    {
        private readonly UInt64 recordingTime;
        private readonly Int16 timezoneOffset;
        private readonly Int16 daylightOffset;
        private readonly TimeFlagsType timeFlags;
        private readonly TimeQualityType timeQuality;
        private readonly double startAngle;
        private readonly double startDistance;
        private readonly List<IDGBLOCK> dgBlocks;
        private readonly List<FHBLOCKV4> fhBlocks;
        private readonly List<CHBLOCKV4> chBlocks;
        private readonly List<ATBLOCKV4> atBlocks;
        private readonly List<EVBLOCKV4> evBlocks;
        private string comment;

        /// <summary>
        /// Create instance by deserialization
        /// </summary>
        internal HDBLOCKV4(IIDBLOCK parent, BinaryReader br, IDictionary<long, IMDFBlock> references)
        {
            dgBlocks = new List<IDGBLOCK>();
            fhBlocks = new List<FHBLOCKV4>();
            chBlocks = new List<CHBLOCKV4>();
            atBlocks = new List<ATBLOCKV4>();
            evBlocks = new List<EVBLOCKV4>();
            comment = string.Empty;
            // NaN marks "not valid"; on write it clears the matching timestamp flag bit and the
            // field is stored as 0.
            startAngle = startDistance = double.NaN;

            Parent = parent;

            long[] linkList;
            // The base reads the block header and its link list, leaving the reader at the start
            // of the data section.
            readData(br, out linkList);

            long dgFirst = 0, fhFirst = 0, chFirst = 0, atFirst = 0, evFirst = 0, commentPos = 0;
            // Links are matched by position, so fewer links just leave the later ones at 0 and
            // extra links are ignored.
            for (int i = 0; i < linkList.Length; i++)
            {
                long offset = linkList[i];
                switch (i)
                {
                    case 0: // DGFirst
                        dgFirst = offset;
                        break;
                    case 1: // FHFirst
                        fhFirst = offset;
                        break;
                    case 2: // CHFirst
                        chFirst = offset;
                        break;
                    case 3: // ATFirst
                        atFirst = offset;
                        break;
                    case 4: // EVFirst
                        evFirst = offset;
                        break;
                    case 5: // CommentPos
                        commentPos = offset;
                        break;
                    default:
                        break;
                }

            }
            // Fields must be read in this exact order because the reader moves forward through the
            // fixed data section.
            recordingTime = br.ReadUInt64(); // UTC-time in ns since 01/01/1970
            timezoneOffset = br.ReadInt16();
            daylightOffset = br.ReadInt16();
            timeFlags = (TimeFlagsType)br.ReadByte();
            timeQuality = (TimeQualityType)br.ReadByte();

            byte tsFlags = br.ReadByte();
            br.ReadByte(); // reserved
            // Both doubles are always consumed, even when the flag is clear, so the reader stays
            // aligned with the fixed layout.
            if ((tsFlags & (byte)TimestampFlags.StartAngleValid) > 0)
                startAngle = br.ReadDouble();
            else br.ReadDouble();
            if ((tsFlags & (byte)TimestampFlags.StartDistanceValid) > 0)
                startDistance = br.ReadDouble();
            else br.ReadDouble();

            // One shared visited set guards every chain below; a looping or cross-linked offset
            // ends the walk rather than repeating forever.
            HashSet<long> visited = new HashSet<long>();
            long pos = dgFirst;
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                DGBLOCKV4 dgBlock = new DGBLOCKV4(this, br, references);
                // Recorded by offset so that other blocks which link to this position can resolve
                // it.
                references[pos] = dgBlock;
                // A data group with several record ids is split, so DGBlocks may hold more groups
                // than the file chain has.
                DGBlocks.AddRange(dgBlock.expand());
                pos = dgBlock.next;
            }

            pos = fhFirst;
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                FHBLOCKV4 fhBlock = new FHBLOCKV4(br);
                FHBlocks.Add(fhBlock);
                pos = fhBlock._fhNext;
            }

            pos = chFirst;
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                CHBLOCKV4 chBlock = new CHBLOCKV4(br);
                CHBlocks.Add(chBlock);
                pos = chBlock._chNext;
            }

            pos = atFirst;
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                ATBLOCKV4 atBlock = new ATBLOCKV4(br);
                references[pos] = atBlock;
                ATBlocks.Add(atBlock);
                pos = atBlock.nextATBlockPos;
            }

            pos = evFirst;
            while (pos > 0 && visited.Add(pos))
            {
                br.BaseStream.Position = pos;
                EVBLOCKV4 evBlock = new EVBLOCKV4(br);
                references[pos] = evBlock;
                EVBlocks.Add(evBlock);
                pos = evBlock._evNext;
            }

            // Comment is read last; the TX block is built from commentPos, which stays 0 when the
            // file has no comment link.
            TXBLOCKV4 block = new TXBLOCKV4(br, commentPos);
            Comment = block.Text;
        }

        /// <summary>
        /// Create new instance
        /// </summary>
        /// <param name="dateTime"></param>
        /// <param name="timeQuality"></param>
        /// <param name="author"></param>
        /// <param name="organization"></param>
        /// <param name="project"></param>
        /// <param name="subject"></param>
        /// <param name="comment"></param>
        internal HDBLOCKV4(DateTime dateTime, TimeQualityType timeQuality,
            string author, string organization, string project, string subject, string comment)
            : base("HD", 104, 6)
        {
            dgBlocks = new List<IDGBLOCK>();
            fhBlocks = new List<FHBLOCKV4>();
            chBlocks = new List<CHBLOCKV4>();
            atBlocks = new List<ATBLOCKV4>();
            evBlocks = new List<EVBLOCKV4>();
            this.comment = string.Empty;
            startAngle = startDistance = double.NaN;

            // Example: one second after the epoch is 10,000,000 ticks of 100 ns, stored as
            // 1,000,000,000 ns. A date before the epoch gives negative ticks and the unsigned cast
            // wraps.
            TimeSpan ticksSinceBegining = dateTime.Subtract(MDFHelper.EpochDateTime);
            recordingTime = (ulong)ticksSinceBegining.Ticks * 100; // convert 100 ns ticks to nanoseconds
            // The base offset and the daylight offset in effect at dateTime are both taken, as the
            // flags claim that both offsets are valid.
            timezoneOffset = Convert.ToInt16(TimeZoneInfo.Local.BaseUtcOffset.TotalMinutes);
            daylightOffset = Convert.ToInt16((TimeZoneInfo.Local.GetUtcOffset(dateTime) - TimeZoneInfo.Local.BaseUtcOffset).TotalMinutes);
            timeFlags = TimeFlagsType.OffsetsValid;
            this.timeQuality = timeQuality;

            // add user informations
            HDcomment hdcomment = new HDcomment()
            {
                TX = comment,
                common_properties = new List<EBase>()
                {
                    new EType() { name = "author", Text = author },
                    new EType() { name = "organization", Text = organization },
                    new EType() { name = "project", Text = project },
                    new EType() { name = "subject", Text = subject }
                }
            };
            // The user fields are stored as XML in the comment, not as separate fields.
            Comment = hdcomment.serialize();

            // add basic infos about MDF4 creation
            FHBlocks.Add(new FHBLOCKV4(author, recordingTime, UTCOffset, DstOffset, Flags));
        }

        /// <summary>
        /// Local recording date and time (ns since 1/1/1970) or identifier SI (ns since midnight)
        /// </summary>
        [Category("Data")]
        public DateTime RecordingTime 
        {
            get 
            { 
                // Integer division drops any nanoseconds below a 100 ns tick.
                TimeSpan ticks = TimeSpan.FromTicks((long)(recordingTime / 100)); // convert nanoseconds to 100 ns ticks
                return MDFHelper.EpochDateTime.Add(ticks); 
            }
        }

        /// <summary>
        /// Time offset in min (update after daylight saving time)
        /// </summary>
        [Category("Data")]
        public Int16 UTCOffset { get { return timezoneOffset; } }

        /// <summary>
        /// Daylight saing time offset in min
        /// </summary>
        [Category("Data")]
        public Int16 DstOffset { get { return daylightOffset; } }

        /// <summary>
        /// Time flags for local time zone offsets, 8 bit
        /// </summary>
        [Category("Data")]
        public TimeFlagsType Flags { get { return timeFlags; } }

        /// <summary>
        /// Time quality class, 8 bit see DT_LOCAL_PC)
        /// </summary>
        [Category("Data")]
        [DisplayName("Time quality")]
        public TimeQualityType TimeQuality { get { return timeQuality; } }

        /// <summary>
        /// Start angle (rad) for angle synchr. data
        /// </summary>
        [Category("Data")]
        [DefaultValue(double.NaN)]
        public double StartAngle { get { return startAngle; } }

        /// <summary>
        /// Start distance (m) for distance synchr. data
        /// </summary>
        [Category("Data")]
        [DefaultValue(double.NaN)]
        public double StartDistance { get { return startDistance; } }
        
        /// <summary>
        /// Data group blocks
        /// </summary>
        [Browsable(false)]
        public List<IDGBLOCK> DGBlocks { get { return dgBlocks; } }

        /// <summary>
        /// History blocks
        /// </summary>
        [Category("Data.Link")]
        public List<FHBLOCKV4> FHBlocks { get { return fhBlocks; } }

        /// <summary>
        /// Channel hierarchy blocks
        /// </summary>
        [Category("Data.Link")]
        public List<CHBLOCKV4> CHBlocks { get { return chBlocks; } }

        /// <summary>
        /// Attachment blocks
        /// </summary>
        [Category("Data.Link")]
        public List<ATBLOCKV4> ATBlocks { get { return atBlocks; } }

        /// <summary>
        /// Event blocks
        /// </summary>
        [Category("Data.Link")]
        public List<EVBLOCKV4> EVBlocks { get { return evBlocks; } }

        /// <summary>
        /// Measurement file comment, e.g. sequence of recorded files
        /// </summary>
        [Category("Data")]
        public string Comment { get { return comment; } set { comment = value; } }

        public override string Name { get { return "Header"; } }

        /// <summary>
        /// The header is written last but placed at offset 64. All child blocks are first written
        /// behind its reserved space so their start offsets are known for the link list.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // write temporarily at end of file
            bw.BaseStream.Position = 64 + BlockSize;

            long fhFirstPos = 0, chFirstPos = 0, atFirstPos = 0, evFirstPos = 0, commentPos = 0;

            // comment blocks
            if (!string.IsNullOrEmpty(Comment)) commentPos = new TXBLOCKV4(Comment, false).writeBlock(bw, true);
            // data group blocks
            long dgFirstPos = DGBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < DGBlocks.Count; i++)
                DGBlocks[i].writeBlock(bw, i == DGBlocks.Count - 1);
            // file history blocks
            fhFirstPos = FHBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < FHBlocks.Count; i++)
                FHBlocks[i].writeBlock(bw, i == FHBlocks.Count - 1);
            // channel hierarchy blocks
            chFirstPos = CHBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < CHBlocks.Count; i++)
                CHBlocks[i].writeBlock(bw, i == CHBlocks.Count - 1);
            // attachment blocks
            atFirstPos = ATBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < ATBlocks.Count; i++)
                ATBlocks[i].writeBlock(bw, i == ATBlocks.Count - 1);
            // event blocks
            evFirstPos = EVBlocks.Count > 0 ? bw.BaseStream.Position : 0;
            for (int i = 0; i < EVBlocks.Count; i++)
                EVBlocks[i].writeBlock(bw, i == EVBlocks.Count - 1);

            // write at first position
            // header block
            bw.BaseStream.Position = 64;
            // block base
            base.writeBlock(bw, true);
            // links to dgFirst...commentPos
            bw.Write(dgFirstPos);
            bw.Write(fhFirstPos);
            bw.Write(chFirstPos);
            bw.Write(atFirstPos);
            bw.Write(evFirstPos);
            bw.Write(commentPos);
            // recording time massured in nanoseconds since 1.1.1970
            bw.Write(recordingTime);
            // timezone offset
            bw.Write(UTCOffset);
            // daylight savings time offset (for recorded time)
            bw.Write(DstOffset);
            // timeflags: is record time local/DST time or UTC?
            bw.Write((byte)Flags);
            // timeflags: accuracy of time determination
            bw.Write((byte)TimeQuality);

            // check if start distance or angle is valid
            byte tsFlags = 0;
            if (!double.IsNaN(StartAngle)) tsFlags |= (byte)TimestampFlags.StartAngleValid;
            if (!double.IsNaN(StartDistance)) tsFlags |= (byte)TimestampFlags.StartDistanceValid;
            bw.Write(tsFlags);
            // reserved
            bw.Write((byte)0);
            // recording angle in rad
            bw.Write(double.IsNaN(StartAngle) ? 0d : StartAngle); 
            // recording distance in m
            bw.Write(double.IsNaN(StartDistance) ? 0d : StartDistance); 

            // The header position is fixed, and callers use it as the link from the identification
            // block.
            return 64;
        }

        /// <summary>
        /// Data groups own the memory readers or temp streams, so they are released here.
        /// </summary>
        void IDisposable.Dispose()
        {
            foreach (IDGBLOCK dgBlock in DGBlocks)
                dgBlock.Dispose();
        }
    }
}
