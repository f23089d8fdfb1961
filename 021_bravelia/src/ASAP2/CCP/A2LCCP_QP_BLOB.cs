using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_QP_BLOB : A2LCCP_NODE {
        // Keyword Generic
        // Description Defines the content and features of a DAQ list for CONFIGURABLE DAQ list types
        // Has Parameters Yes
        // Subblocks false

        // e.g. C DAQ_LIST 0 LENGTH 20 RASTER 50
        // e.g. C DAQ_LIST 1 LENGTH 6  RASTER 10 CAN_ID_VARIABLE 0x70
        // e.g. C DAQ_LIST 2 LENGTH 20 RASTER 25 CAN_ID_FIXED 0x10

        #region Properties

        /// <summary>
        /// Sequence number of the DAQ list. In the DAQ_LIST_MAPPING is the reference DAQ_LIST to this identifier established.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public ushort DAQNo { get; set; }

        /// <summary>
        /// Length of data on the CCP-BLOCK. Length - 4 is to be equal to the IMPLEMENTATION_VALUE entry of the DAQ list type.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public ushort Length { get; set; } // S_LIST_LEN

        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        [Category("Data")]
        public byte FirstPID { get; set; } // S_LIST_PID

        [Category("Data")]
        [XmlAttribute]
        public byte Raster { get; set; } // S_LIST_RASTER

        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        [XmlAttribute]
        public uint CANId { get; set; } // S_LIST_CANID

        [Category("Data")]
        [XmlAttribute]
        public XCP_DAQ_LIST_CAN_TYPE DAQListType { get; set; } // E_LIST_TYPE

        #endregion

        /// <summary>
        /// Copies every parsed field, so a copied list keeps its CAN id and type.
        /// </summary>
        public A2LCCP_QP_BLOB(A2LCCP_QP_BLOB node, A2LNODE parent) : base(node, parent) {
            DAQNo = node.DAQNo;
            Length = node.Length;
            FirstPID = node.FirstPID;
            Raster = node.Raster;
            CANId = node.CANId;
            DAQListType = node.DAQListType;
        }

        internal A2LCCP_QP_BLOB(int startLine) : base(startLine) { }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            // DAQNo is the one required positional parameter. Everything after it is read as
            // keyword/value pairs in any order.
            DAQNo = (ushort)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count) {
                // A token matching no case consumes only itself, so the next token is tested as a
                // keyword.
                switch (parameterList[i++]) {
                    case A2LC_LENGTH: Length = (ushort)parameterList[i++].parse2IntVal(); break;
                    // The value is clamped rather than truncated, so 300 becomes 255 instead of
                    // wrapping to 44.
                    case A2LC_RASTER: Raster = (byte)Math.Min(parameterList[i++].parse2IntVal(), 255); break;
                    // Both CAN id keywords set the list type and the id together. If both appear,
                    // the later one wins for both fields.
                    case A2LC_CAN_ID_VARIABLE: DAQListType = XCP_DAQ_LIST_CAN_TYPE.VARIABLE; CANId = (uint)parameterList[i++].parse2IntVal(); break;
                    case A2LC_CAN_ID_FIXED: DAQListType = XCP_DAQ_LIST_CAN_TYPE.FIXED; CANId = (uint)parameterList[i++].parse2IntVal(); break;
                    case A2LC_FIRST_PID: FirstPID = (byte)Math.Min(parameterList[i++].parse2IntVal(), 255); break;
                }
            }
            return true;
        }
    }
}
