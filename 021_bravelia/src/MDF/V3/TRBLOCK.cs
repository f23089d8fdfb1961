using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// Block containing a list of trigger events and reference to its comment as block.
    /// </summary>
    public sealed class TRBLOCK : BLOCKBASE, IMDFComment
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TRBLOCK"/> class.
        /// </summary>
        /// <param name="br">The br.</param>
        internal TRBLOCK(BinaryReader br)
        {
            readData(br);
            commentLink = br.ReadUInt32();
            // The event count is a 16-bit value, so at most 65535 events; each event is three
            // doubles of 8 bytes.
            ushort num = br.ReadUInt16();
            for (int i = 0; i < num; i++)
            {
                TriggerEvents.Add(new TRBLOCK.TriggerEvent(br.ReadDouble(), br.ReadDouble(), br.ReadDouble()));
            }
            // The comment is read after the events, which moves the stream to the comment block.
            Comment = new TXBLOCK(br, commentLink).Text;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TRBLOCK"/> class.
        /// </summary>
        /// <param name="triggerEvents">The trigger events.</param>
        internal TRBLOCK(TRBLOCK.TriggerEvent[] triggerEvents)
            : base("TR", 10)
        {
            TriggerEvents.AddRange(triggerEvents);
            // Fixed part of 10 bytes plus 24 bytes per event; 2 events give 58. The ushort cast
            // wraps above 2730 events.
            BlockSize += (ushort)(TriggerEvents.Count * 3 * 8);
        }

        #endregion

        #region Properties

        private uint commentLink;
        private readonly List<TRBLOCK.TriggerEvent> triggerEvents = new List<TRBLOCK.TriggerEvent>();

        /// <summary>
        /// Gets the trigger events.
        /// </summary>
        /// <value>The trigger events.</value>
        [ReadOnly(true)]
        [Category("Data")]
        public List<TRBLOCK.TriggerEvent> TriggerEvents
        {
            get { return triggerEvents; }
        }

        private string commentText;

        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        [Category("Data")]
        public string Comment
        {
            get { return commentText; }
            set { commentText = value; }
        }

        #endregion

        #region IMDFComment

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public override string Name
        {
            get
            {
                return "Trigger";
            }
        }

        #endregion

        /// <summary>
        /// Space for the header and events is skipped, the comment is written behind it, then the
        /// stream returns to fill in the block itself and ends after the comment.
        /// </summary>
        public override Int64 writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long start = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;

            // write comment
            commentLink = 0;
            if (!string.IsNullOrEmpty(Comment))
            {
                commentLink = (UInt32)(new TXBLOCK(Comment)).writeBlock(bw);
            }
            long end = bw.BaseStream.Position;

            bw.BaseStream.Position = start;
            base.writeBlock(bw);
            bw.Write(commentLink);
            bw.Write((UInt16)TriggerEvents.Count);
            foreach (TriggerEvent te in TriggerEvents)
            {
                bw.Write(te.Time);
                bw.Write(te.PreTime);
                bw.Write(te.PostTime);
            }
            bw.BaseStream.Position = end;
            return start;
        }

        /// <summary>
        /// TriggerEvents.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class TriggerEvent
        {
            private readonly double time;
            private readonly double preTime;
            private readonly double postTime;

            /// <summary>
            /// Gets the time.
            /// </summary>
            /// <value>The time.</value>
            public double Time
            {
                get { return time; }
            }

            /// <summary>
            /// Gets the pre time.
            /// </summary>
            /// <value>The pre time.</value>
            public double PreTime
            {
                get { return preTime; }
            }

            /// <summary>
            /// Gets the post time.
            /// </summary>
            /// <value>The post time.</value>
            public double PostTime
            {
                get { return postTime; }
            }

            /// <summary>
            /// Initializes a new instance of the <see cref="TriggerEvent"/> class.
            /// </summary>
            /// <param name="time">The time.</param>
            /// <param name="preTime">The pre time.</param>
            /// <param name="postTime">The post time.</param>
            public TriggerEvent(double time, double preTime, double postTime)
            {
                this.time = time;
                this.preTime = preTime;
                this.postTime = postTime;
            }
        }
    }
}
