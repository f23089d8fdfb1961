/*
 * Models an XCP_ON_CAN transport block and a DAQ_LIST_CAN_ID block. A2LXCP_ON_CAN starts its five
 * CAN IDs at UInt32.MaxValue to mark them as not given. Its parseInternal reads the version, then
 * keywords in any order, filling IDs, bit timing, CAN-FD flags and transport-layer settings. It
 * ends by warning through the parser when neither a full command/response pair nor a broadcast ID
 * is known. RequestIDsByBroadcast and ToString reuse that sentinel test to describe the node.
 * A2LXCP_DAQ_LIST_CAN_ID records a DAQ list number with either a variable or a fixed CAN ID.
 */
namespace bravelia.ASAP2.XCP
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Drawing.Design;
    using System.Linq;
    using System.Xml.Serialization;
    using bravelia.Helpers;
    using bravelia.ASAP2.Properties;
    using bravelia.Comm.CAN;

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/XCP_ON_CAN
    /// </summary>
    public sealed class A2LXCP_ON_CAN : A2LXCP_MEDIA
    {
        // mandatory
        uint canIDResp = UInt32.MaxValue;
        /// <summary>
        /// Every CAN ID field starts at UInt32.MaxValue, the marker for an ID the block did not
        /// give. The warning in parseInternal and RequestIDsByBroadcast both compare against it.
        /// </summary>
        uint canIDCmd = UInt32.MaxValue;
        uint canIDMasterIncremental = UInt32.MaxValue;
        uint canIDBroadcast = UInt32.MaxValue;
        uint canIDGetDAQClockMulticast = UInt32.MaxValue;
        /// <summary>
        /// No sentinel here: Baudrate stays 0 until a BAUDRATE keyword is parsed.
        /// </summary>
        uint baudrate;
        // optional
        byte samplePoint; // 0-100 in %
        /// <summary>
        /// Set only by a SAMPLE_RATE keyword; otherwise it keeps the enum's zero value.
        /// </summary>
        XCP_DAQ_LIST_CAN_SAMPLE_RATE sampleRate;
        byte btlCycles; // CAN-FD only
        byte sjw; // CAN-FD only
        bool maxDLCRequired; // CAN-FD only
        XCP_SYNCEDGE syncEdge;
        bool measurementSplitAllowed; // CAN-FD only

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_ON_CAN(int startLine)
            : base(startLine) { }
        #endregion

        /// <summary>
        /// Copy C'TOR
        /// </summary>
        /// <param name="src">Source</param>
        public A2LXCP_ON_CAN(A2LXCP_ON_CAN src)
            : base(src)
        {
            // Assigns every property from src through its setter, including the version, the
            // transport-layer settings, the bus load and the child node list.
            Version = src.Version;
            CANIDCmd = src.CANIDCmd;
            CANIDResp = src.CANIDResp;
            CANIDBroadcast = src.CANIDBroadcast;
            CANIDMasterIncremental = src.CANIDMasterIncremental;
            CANIDGetDAQClockMulticast = src.CANIDGetDAQClockMulticast;
            Baudrate = src.Baudrate;
            SamplePoint = src.SamplePoint;
            SampleRate = src.SampleRate;
            BTLCycles = src.BTLCycles;
            SJW = src.SJW;
            MaxDLCRequired = src.MaxDLCRequired;
            SyncEdge = src.SyncEdge;
            MeasurementSplitAllowed = src.MeasurementSplitAllowed;
            TransportLayerInstance = src.TransportLayerInstance;
            MaxBusLoad = src.MaxBusLoad;
            Childs = src.Childs;
        }

        #region Properties
        /// <summary>
        /// CAN ID Response. UInt32.MaxValue if not defined.
        /// </summary>
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDResp
        {
            // Because DefaultValue equals the UInt32.MaxValue sentinel, XmlSerializer writes no
            // attribute while the ID is unset. The other CAN ID properties follow the same
            // pattern.
            get { return this.canIDResp; }
            set { this.canIDResp = value; }
        }

        /// <summary>
        /// CAN ID Command. UInt32.MaxValue if not defined.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDCmd
        {
            get { return canIDCmd; }
            set { canIDCmd = value; }
        }

        /// <summary>
        /// CAN-ID Master incremental. UInt32.MaxValue if not defined.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDMasterIncremental
        {
            get { return canIDMasterIncremental; }
            set { canIDMasterIncremental = value; }
        }

        /// <summary>
        /// CAN-ID Broadcast. UInt32.MaxValue if not defined.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDBroadcast
        {
            get { return canIDBroadcast; }
            set { canIDBroadcast = value; }
        }

        /// <summary>
        /// CAN-ID GET_DAQ_CLOCK multicast. UInt32.MaxValue if not defined.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANIDGetDAQClockMulticast
        {
            get { return canIDGetDAQClockMulticast; }
            set { canIDGetDAQClockMulticast = value; }
        }

        /// <summary>
        /// XCP bus baudrate as defined in CAN_DRIVER_INFO.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public uint Baudrate
        {
            get { return baudrate; }
            set { baudrate = value; }
        }

        /// <summary>
        /// Sample point receiver for CAN [% complete bit time].
        /// </summary>
        [Description("Sample point receiver [% complete bit time].")]
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(byte), "0")]
        public byte SamplePoint
        {
            get { return samplePoint; }
            set { samplePoint = value; }
        }

        /// <summary>
        /// Sample rate for CAN.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_DAQ_LIST_CAN_SAMPLE_RATE.NotSet)]
        public XCP_DAQ_LIST_CAN_SAMPLE_RATE SampleRate
        {
            get { return sampleRate; }
            set { sampleRate = value; }
        }

        /// <summary>
        /// BTL_CYCLES [slots per bit time]
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(byte), "0")]
        [Description("BTL_CYCLES [slots per bit time].")]
        public byte BTLCycles
        {
            get { return this.btlCycles; }
            set { this.btlCycles = value; }
        }

        /// <summary>
        /// Length sychronisation segment [BTL_CYCLES].
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(byte), "0")]
        [Description("length synchr. segment [BTL_CYCLES].")]
        public byte SJW
        {
            get { return this.sjw; }
            set { this.sjw = value; }
        }

        /// <summary>
        /// Master to slave frames always to have DLC = MAX_DLC fof CAN-FD.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(false)]
        [Description("Master to slave frames always to have DLC = MAX_DLC_for CAN - FD.")]
        public bool MaxDLCRequired
        {
            get { return this.maxDLCRequired; }
            set { this.maxDLCRequired = value; }
        }

        /// <summary>
        /// Edge to be used for CAN synchronisation.
        /// </summary>
        [Category("Data")]
        [DefaultValue(XCP_SYNCEDGE.NotSet)]
        [XmlAttribute]
        public XCP_SYNCEDGE SyncEdge
        {
            get { return this.syncEdge; }
            set { this.syncEdge = value; }
        }

        /// <summary>
        /// Indicates that splitting of ODTs across CAN-FD frames is allowed
        /// </summary>
        [DefaultValue(false)]
        [Category("Data")]
        [XmlAttribute]
        public bool MeasurementSplitAllowed
        {
            get { return this.measurementSplitAllowed; }
            set { this.measurementSplitAllowed = value; }
        }

        [Browsable(false)]
        public bool RequestIDsByBroadcast // if only broadcast is set for request
        {
            // True when the command or response ID is missing but a broadcast ID is given. For
            // example, command 0x7E0 with response unset and broadcast 0x100 gives true, while all
            // three unset gives false.
            get { return (CANIDCmd == UInt32.MaxValue || CANIDResp == UInt32.MaxValue) 
                                            && CANIDBroadcast != UInt32.MaxValue; }
        }
        #endregion

        #region AMethods
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            // The first token is always the transport version; every later token is checked as a
            // keyword.
            this.Version = (ushort)parameterList[pP++].parse2IntVal();
            while (pP < parameterList.Count)
            {
                #region Mandatory
                // Keywords with a value consume the next token, so such a keyword must not be the
                // last token or the indexer throws. MAX_DLC_REQUIRED and MEASUREMENT_SPLIT_ALLOWED
                // are bare flags that consume nothing. Unknown tokens are skipped, and a repeated
                // keyword overwrites the earlier value.
                String s = parameterList[pP++];
                switch (s)
                {
                    case A2LC_CAN_ID_MASTER:
                        // The master ID is stored as the command ID and the slave ID as the
                        // response ID. This is the pair the warning below and ToString use.
                        CANIDCmd = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_CAN_ID_SLAVE:
                        CANIDResp = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_CAN_ID_BROADCAST:
                        CANIDBroadcast = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_CAN_ID_MASTER_INCREMENTAL:
                        CANIDMasterIncremental = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_CAN_ID_GET_DAQ_CLOCK_MULTICAST:
                        CANIDGetDAQClockMulticast = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    #endregion
                    #region Optional
                    case A2LC_BAUDRATE:
                        Baudrate = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_SAMPLE_POINT:
                        // Clamped to 255 before the byte cast, so 300 is stored as 255. BTL_CYCLES
                        // and SJW below are handled the same way.
                        this.SamplePoint = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
                        break;
                    case A2LC_SAMPLE_RATE:
                        // Converts the token to the enum value through the base parse2Enum,
                        // passing the parser along.
                        this.SampleRate = parse2Enum<XCP_DAQ_LIST_CAN_SAMPLE_RATE>(parameterList[pP++], parser, false);
                        break;
                    case A2LC_BTL_CYCLES:
                        this.BTLCycles = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF); 
                        break;
                    case A2LC_SJW:
                        this.SJW = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
                        break;
                    case A2LC_MAX_DLC_REQUIRED:
                        // The keyword's presence alone sets the flag; nothing in the block can set
                        // it back to false.
                        this.MaxDLCRequired = true;
                        break;
                    case A2LC_SYNC_EDGE:
                        this.SyncEdge = parse2Enum<XCP_SYNCEDGE>(parameterList[pP++], parser, false);
                        break;
                    case A2LC_MEASUREMENT_SPLIT_ALLOWED:
                        this.MeasurementSplitAllowed = true;
                        break;
                    case A2LC_OPTIONAL_TL_SUBCMD:
                        #region TransportLayerCmd
                        // Each OPTIONAL_TL_SUBCMD adds one more entry, so repeated keywords
                        // accumulate instead of overwriting.
                        this.OptionalTLCmds.Add(parameterList[pP++]);
                        break;
                    case A2LC_MAX_BUS_LOAD:
                        this.MaxBusLoad = (uint)(parameterList[pP++].parse2IntVal());
                        break;
                    case A2LC_TRANSPORT_LAYER_INSTANCE:
                        this.TransportLayerInstance = parameterList[pP++];
                        break;
                        #endregion
                        #endregion
                }
            }
            // Warns when the command or response ID is still UInt32.MaxValue, meaning it was not
            // given, and there is no broadcast fallback.
            // Parsing still succeeds.
            if ((CANIDCmd == UInt32.MaxValue || CANIDResp == UInt32.MaxValue) && CANIDBroadcast == UInt32.MaxValue)
            {
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, Resources.strMissingCmdRspID));
            }
            return true;
        }

        public override string ToString()
        {
            // The CAN-FD form is recognised only by an A2LXCP_CAN_FD child node. Without one, the
            // text shows a single baudrate.
            A2LXCP_CAN_FD fd = getNode<A2LXCP_CAN_FD>(false);
            // Shows the broadcast note when RequestIDsByBroadcast holds; otherwise shows the
            // command/response pair as formatted by CANProvider.
            String strID = RequestIDsByBroadcast ? "Request by broadcast" :
                            "IDs[" + CANProvider.toCANIDPairString(CANIDCmd, CANIDResp) + "]";
            String strTL = getTsStr();
            if (fd == null)
            {
                return $"XCPonCAN{strTL}, {strID}, {Baudrate} Bit/s";
            }
            else
            {
                // For example, a 500000 Bit/s node with a CAN-FD child at 2000000 ends in
                // "500000/2000000 Bit/s".
                return $"XCPonCANFD{strTL}, {strID}, {Baudrate}/{fd.DataTransferBaudrate} Bit/s";
            }
        }
        #endregion
    }

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/DAQ_LIST_CAN_ID.
    /// </summary>
    public sealed class A2LXCP_DAQ_LIST_CAN_ID : A2LXCP_NODE
    {
        #region Members
        /// <summary>
        /// DAQ list number, always read from the first token of the block.
        /// </summary>
        ushort daqNo;
        XCP_DAQ_LIST_CAN_TYPE daqListType;
        /// <summary>
        /// Backs CANId and stays 0 unless a FIXED keyword supplies an ID.
        /// </summary>
        uint canIDCmd;
        #endregion

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_DAQ_LIST_CAN_ID(int startLine) : base(startLine) { }
        #endregion

        [XmlAttribute]
        [Category("Data")]
        public ushort DAQNo
        {
            get { return daqNo; }
            set { daqNo = value; }
        }

        [DefaultValue(XCP_DAQ_LIST_CAN_TYPE.NotSet)]
        [XmlAttribute]
        [Category("Data")]
        public XCP_DAQ_LIST_CAN_TYPE DAQListType
        {
            get { return daqListType; }
            set { daqListType = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint CANId
        {
            get { return canIDCmd; }
            set { canIDCmd = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            this.DAQNo = (ushort)parameterList[pP++].parse2IntVal();
            // VARIABLE sets only the type, while FIXED also consumes the next token as the CAN ID.
            // Other tokens are skipped, and a later type keyword overwrites an earlier one.
            while (pP < parameterList.Count)
            {
                String type = parameterList[pP++];
                switch (type)
                {
                    case A2LC_VARIABLE:
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.VARIABLE;
                        break;
                    case A2LC_FIXED:
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.FIXED;
                        // With FIXED 0x321 the ID 0x321 is stored. A later VARIABLE changes only
                        // the type, so CANId keeps that value.
                        CANId = (uint)parameterList[pP++].parse2IntVal();
                        break;
                }
            }
            return true;
        }
    }
}
