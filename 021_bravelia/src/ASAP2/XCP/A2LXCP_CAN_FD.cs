/*
 * Holds the CAN FD settings of an XCP transport layer node and fills them from a parsed A2L
 * parameter list. parseInternal walks the tokens from a start index, matches each keyword and
 * reads the value that follows it into a property. The properties are the only state, and XML
 * serialization reads them through the attributes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_CAN_FD : A2LXCP_NODE
    {
        #region Private members

        private ushort maxDlc;
        private uint dataTransferBaudrate;
        private byte samplePoint;
        private byte secondarySamplePoint;
        private byte btlCycles;
        private byte sjw;
        private XCP_SYNCEDGE syncEdge;
        private XCP_TRANSCEIVER_DELAY_COMPENSATION transceiverDelayCompensation;
        private bool maxDlcRequired;

        #endregion

        #region Constructors

        /// <summary>
        /// MaxDLC starts at 8 to match its DefaultValue attribute, so a node without MAX_DLC still
        /// reports 8 and XML output leaves the attribute out.
        /// </summary>
        internal A2LXCP_CAN_FD(int startLine) : base(startLine) => maxDlc = 8;

        #endregion  // Constructors

        #region Properties

        [DefaultValue(typeof(ushort), "8")]
        [Category("Data")]
        [XmlAttribute]
        public ushort MaxDLC { get => maxDlc; set => maxDlc = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("Data transfer BAUDRATE [Hz]")]
        public uint DataTransferBaudrate { get => dataTransferBaudrate; set => dataTransferBaudrate = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("Sample point receiver [% complete bit time].")]
        public byte SamplePoint { get => samplePoint; set => samplePoint = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("Sender sample point [% complete bit time].")]
        public byte SecondarySamplePoint { get => secondarySamplePoint; set => secondarySamplePoint = value; }

        [DefaultValue(typeof(byte), "0")]
        [Category("Data")]
        [XmlAttribute]
        [Description("BTL_CYCLES [slots per bit time].")]
        public byte BTLCycles { get => btlCycles; set => btlCycles = value; }

        /// <summary>
        /// Resynchronisation jump width
        /// </summary>
        [DefaultValue(typeof(byte), "0")]
        [Category("Data")]
        [XmlAttribute]
        [Description("length synchr. segment [BTL_CYCLES].")]
        public byte SJW { get => sjw; set => sjw = value; }

        [DefaultValue(XCP_SYNCEDGE.NotSet)]
        [Category("Data")]
        [XmlAttribute]
        public XCP_SYNCEDGE SyncEdge { get => syncEdge; set => syncEdge = value; }

        [DefaultValue(XCP_TRANSCEIVER_DELAY_COMPENSATION.NotSet)]
        [Category("Data")]
        [XmlAttribute]
        public XCP_TRANSCEIVER_DELAY_COMPENSATION TransceiverDelayCompensation { get => transceiverDelayCompensation; set => transceiverDelayCompensation = value; }
        
        [DefaultValue(false)]
        [Category("Data")]
        [XmlAttribute]
        [Description("Requires Master to slave frames always to have DLC = MAX_DLC for CAN FD.")]
        public bool MaxDLCRequired { get => maxDlcRequired; set => maxDlcRequired = value; }

        #endregion  // Properties

        #region Methods

        /// <summary>
        /// The keywords may come in any order. A keyword that takes a value must be followed by
        /// one, because the value is read with no bounds check. The method always returns true.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pIdx = startIndex;
            // pIdx moves one token for a flag, and two tokens for a keyword with its value.
            // Unknown tokens are skipped one at a time.
            while (pIdx < parameterList.Count)
            {
                string item = parameterList[pIdx++];

                switch (item)
                {
                    case A2LC_MAX_DLC:
                        // The value is cast to ushort, then raised to at least 8. For example,
                        // "64" gives 64 and "4" gives 8.
                        MaxDLC = (ushort)Math.Max((ushort)8, (ushort)parameterList[pIdx++].parse2IntVal());
                        break;

                    case A2LC_CAN_FD_DATA_TRANSFER_BAUDRATE:
                        DataTransferBaudrate = (uint)parameterList[pIdx++].parse2IntVal();
                        break;

                    case A2LC_SAMPLE_POINT:
                        // Values above 255 are cut to 255 before the byte cast, so "300" gives
                        // 255. BTL_CYCLES and SJW below are handled the same way.
                        SamplePoint = (byte)Math.Min(parameterList[pIdx++].parse2IntVal(), 255);
                        break;

                    case A2LC_SECONDARY_SAMPLE_POINT:
                        SecondarySamplePoint = (byte)Math.Min(parameterList[pIdx++].parse2IntVal(), 255);
                        break;

                    case A2LC_BTL_CYCLES:
                        BTLCycles = (byte)Math.Min(parameterList[pIdx++].parse2IntVal(), 255);
                        break;

                    case A2LC_SJW:
                        SJW = (byte)Math.Min(parameterList[pIdx++].parse2IntVal(), 255);
                        break;

                    case A2LC_SYNC_EDGE:
                        SyncEdge = this.parse2Enum<XCP_SYNCEDGE>(parameterList[pIdx++], parser, false);
                        break;

                    case A2LC_TRANSCEIVER_DELAY_COMPENSATION:
                        TransceiverDelayCompensation = this.parse2Enum<XCP_TRANSCEIVER_DELAY_COMPENSATION>(parameterList[pIdx++], parser, false);
                        break;

                    case A2LC_MAX_DLC_REQUIRED:
                        // MAX_DLC_REQUIRED is a bare flag, so no value token is used up.
                        MaxDLCRequired = true;
                        break;
                }
            }

            return true;
        }

        #endregion  // Methods
    }
}
