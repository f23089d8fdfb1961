using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_SOURCE : A2LCCP_NODE {
        // Keyword Generic
        // Description Defines a source of events for CONFIGURABLE DAQ list types
        // Has Parameters Yes
        // Subblocks false

        // Associated events are triggered to store the data into the queues of the DAQ lists.
        // This data may have their origin from the origin from the data area of the ECU or from the ECU itself.

        #region Properties

        [XmlAttribute]
        [Category("Data")]
        public string NameLong { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public CCP_SCALING_UNIT ScalingUnit { get; set; }

        /// <summary>
        /// Sampling repetition rate [msec] (ODT Entry Timestamp)
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public uint Rate { get; set; }

        // not used by interface, but used to show used/unused sources
        /// <summary>
        /// Used from the CCPMaster to mark as available for online measuring.
        /// </summary>
        [XmlIgnore]
        [DefaultValue(true)]
        [Category("Data"), Description("Used from the CCPMaster to mark as available for online measuring.")]
        public bool Active { get; set; } = true;

        #endregion

        /// <summary>
        /// Active is copied even though it is never serialized, so the flag only survives in-memory
        /// copies.
        /// </summary>
        public A2LCCP_SOURCE(A2LCCP_SOURCE node, A2LNODE parent) : base(node, parent) {
            NameLong = node.NameLong;
            ScalingUnit = node.ScalingUnit;
            Rate = node.Rate;
            Active = node.Active;
        }

        internal A2LCCP_SOURCE(int startLine) : base(startLine) { }

        /// <summary>
        /// Three fixed positional parameters are required: long name, scaling unit code, rate. The
        /// list indexer throws if any is missing.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            NameLong = parameterList[i++];
            // The unit code is narrowed to ushort before the enum cast. A code with no named
            // member still yields an enum value.
            ScalingUnit = (CCP_SCALING_UNIT)(ushort)parameterList[i++].parse2IntVal();
            Rate = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
