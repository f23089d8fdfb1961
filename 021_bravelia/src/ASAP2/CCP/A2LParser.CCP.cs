/*
 * Models the CCP sections of an A2L description as nodes. Each class reads its values from a token
 * list in parseInternal, moving one index first through fixed positional fields and then through
 * optional keyword-value pairs. The transport blob holds the connection settings. Once the parser
 * invokes its callback, the blob also pairs each source's DAQ number with a raster from the same
 * parent. It maps a calibration address to the matching address on a RAM or flash page by keeping
 * the offset within the page and switching to a page of the requested kind. Page, CAN and checksum
 * nodes clamp or decode their numeric fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Xml.Serialization;
using bravelia.Comm.CAN;
using bravelia.Helpers;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// Common base for CCP nodes. It hides Name from XML serialization, makes Name read-only in
    /// property editors, and supplies cycle-time text.
    /// </summary>
    public abstract class A2LCCP_NODE : A2LNODE
    {
        internal A2LCCP_NODE(Int32 startLine) : base(startLine)
        { }
        protected internal A2LCCP_NODE(A2LCCP_NODE node, A2LNODE parent) : base(node, parent)
        { }

        [XmlIgnore, ReadOnly(true)]
        public override String Name { get => base.Name; set => base.Name = value; }

        /// <summary>
        /// Builds readable cycle-time text from a rate and a scaling unit. Rate 0 yields the
        /// non-cyclic resource text. Units whose numeric value is 100 or more are written as the
        /// unit name with a rate prefix. Smaller units are scaled numerically from their name.
        /// </summary>
        public static String getCycleTime(CCP_SCALING_UNIT scalingUnits, uint rate)
        {
            if (rate == 0) { return Properties.Resources.strNonCyclic; }
            if ((ushort)scalingUnits >= 100U)
            {
                // Rate 1 prints only the unit name; rate 3 prints "3*" followed by the name.
                if (rate <= 1) { return scalingUnits.ToString(); }
                return string.Format("{0}*{1}", rate, scalingUnits.ToString());
            }
            // The enum name minus its first character is matched against RESOLUTION_MATCH. Group 1
            // is parsed as an integer and multiplied by the rate, and group 2 is appended in lower
            // case, so groups 10 and MS with rate 5 give "50ms". A name that does not match leaves
            // group 1 empty, and int.Parse then throws.
            Match m = Regex.Match(scalingUnits.ToString().Substring(1), RESOLUTION_MATCH);
            return String.Format("{0}{1}", int.Parse(m.Groups[1].Value) * rate, m.Groups[2].Value.ToLower());
        }
    }

    /// <summary>
    /// Base for IF_DATA nodes whose displayed name is derived from the sub-type rather than stored.
    /// </summary>
    public abstract class A2LCCP_NAMEDNODE : A2LCCP_NODE
    {
        A2LType subType;

        /// <summary>
        /// Parent and end line are set here directly instead of coming from a token list, and Type
        /// is fixed to IF_DATA for every subclass.
        /// </summary>
        protected A2LCCP_NAMEDNODE(A2LNODE parent, Int32 startLine, Int32 endLine, A2LType subType) :
            base(startLine)
        {
            Parent = parent;
            Type = A2LType.IF_DATA;
            EndLine = endLine;
            SubType = subType;
        }

        [ReadOnly(true), XmlAttribute, Category("Data"), Description("The unique name of the A2LCCP_NAMEDNODE.")]
        public sealed override String Name
        {
            // The getter ignores whatever the setter stored, so assigning Name does not change
            // what this property returns.
            get => "ASAP1B_CCP " + SubType.ToString();
            set => base.Name = value;
        }

        [Category("Data"), XmlAttribute]
        public A2LType SubType { get => subType; set => subType = value; }
    }

    /// <summary>
    /// Pairs a source with the raster chosen for it; the transport blob stores these under the
    /// source's DAQ number.
    /// </summary>
    public struct SourceAndRaster
    {
        public A2LCCP_SOURCE Source;
        public A2LCCP_RASTER Raster;

        public SourceAndRaster(A2LCCP_SOURCE source, A2LCCP_RASTER raster)
        {
            Source = source; Raster = raster;
        }
    }

    /// <summary>
    /// Holds the CCP transport settings and, as a parser callback, builds the map from DAQ number
    /// to source and raster.
    /// </summary>
    public sealed class A2LCCP_TP_BLOB : A2LCCP_NODE, IParserCallback
    {
        ushort version;
        ushort blobVersion;
        uint canIDCmd;
        uint canIDResp;
        ushort stationAddress;
        bravelia.Helpers.BYTEORDER_TYPE byteOrder;
        CCP_DAQ_MODE daqMode;
        CCP_ADDRESS_MODE consistency;
        CCP_ADDRESS_MODE addressExt;
        /// <summary>
        /// Being a set, a command code listed more than once is kept only once.
        /// </summary>
        HashSet<byte> optionalCmds;
        UInt32 baudrate;
        /// <summary>
        /// Keyed by DAQ number and enumerated in ascending order; it stays empty until the parser
        /// callback runs.
        /// </summary>
        SortedDictionary<ushort, SourceAndRaster> sourceAndRasterMap;

        internal A2LCCP_TP_BLOB(Int32 startLine) : base(startLine)
        {
            optionalCmds = new HashSet<byte>();
            sourceAndRasterMap = new SortedDictionary<ushort, SourceAndRaster>();
        }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public UInt16 Version { get => version; set => version = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public UInt16 BlobVersion { get => blobVersion; set => blobVersion = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint CANIDCmd { get => canIDCmd; set => canIDCmd = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint CANIDResp { get => canIDResp; set => canIDResp = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public ushort StationAddress { get => stationAddress; set => stationAddress = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCByteOrder))]
        public bravelia.Helpers.BYTEORDER_TYPE ByteOrder { get => byteOrder; set => byteOrder = value; }
        [Category("Data"), XmlAttribute, DefaultValue(CCP_DAQ_MODE.NotSet)]
        public CCP_DAQ_MODE DAQMode { get => daqMode; set => daqMode = value; }
        [Category("Data"), XmlAttribute, DefaultValue(CCP_ADDRESS_MODE.NotSet)]
        public CCP_ADDRESS_MODE Consistency { get => consistency; set => consistency = value; }
        [Category("Data"), XmlAttribute, DefaultValue(CCP_ADDRESS_MODE.NotSet)]
        public CCP_ADDRESS_MODE AddressExt { get => addressExt; set => addressExt = value; }
        [Category("Data")]
        public HashSet<byte> OptionalCmds { get => optionalCmds; set => optionalCmds = value; }
        [Category("Data"), XmlAttribute, DefaultValue(typeof(uint), "0")]
        public uint Baudrate { get => baudrate; set => baudrate = value; }
        [Browsable(false), XmlIgnore]
        public SortedDictionary<ushort, SourceAndRaster> SourceAndRasterMap { get => sourceAndRasterMap; private set => sourceAndRasterMap = value; }

        /// <summary>
        /// The first six tokens are read strictly in order, with no check on the token count. The
        /// rest is scanned as keyword tokens, each followed by one value. A token that matches no
        /// keyword is consumed on its own, so the scan carries on with the next token. The method
        /// always returns true.
        /// </summary>
        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            // /begin A2ML
            //  block "PROTOCOL_LAYER" struct {
            //    uint;	/* VERSION */
            //    uint;	/* BLOB_VERSION */
            //    uint;	/* CAN-ID MASTER */
            //    uint;	/* CAN-ID SLAVE */
            //    uint;	/* STATION_ADDR */
            //    enum {
            //      "MSB_FIRST" = 0,
            //      "MSB_LAST" = 1
            //    };	/* BYTE_ORDER */
            //    taggedstruct {
            //      block "IF_DATA" struct {
            //        enum {
            //          "CCP" = 0x0202,
            //          "ASAP1B_CCP" = 0x0203
            //        };	/* PROTOCOL */
            //        taggedstruct {
            //          block "DAQ" struct {
            //            enum {
            //              "STATIC" = 0,
            //              "DYNAMIC" = 64
            //            };	/* DAQ_MODE */
            //          } "DAQ_EVENT";
            //          block "DAQ" struct {
            //            enum {
            //              "STATIC" = 0,
            //              "DYNAMIC" = 64
            //            };	/* DAQ_MODE */
            //          } "DAQ_EVENT_INFO";
            //          block "DATA" struct {
            //            enum {
            //              "NOT_ALLOWED" = 0,
            //              "ONLY_WITHIN_BLOCK" = 16,
            //              "WRITE" = 32
            //            };	/* CONSISTENCY */
            //          } "CONSISTENCY";
            //          block "CONTROL" struct {
            //            enum {
            //              "OPCODE" = 0,
            //              "EXTENSION" = 1
            //            };	/* ADRExt */
            //          } "ADR_EXT";
            //          taggedstruct {
            //            "OPTIONAL_CMD" uchar;	/* COMMAND_CODE */
            //          } "CMD" ;
            //          uint "BAUDRATE"	/* Baudrate */
            //        } "TP_BLOB";
            //      } "IF_DATA" ;
            //    }
            // }

            Version = (ushort)parameterList[i++].parse2IntVal();
            BlobVersion = (ushort)parameterList[i++].parse2IntVal();
            CANIDCmd = (uint)parameterList[i++].parse2IntVal();
            CANIDResp = (uint)parameterList[i++].parse2IntVal();
            StationAddress = (ushort)parameterList[i++].parse2IntVal();
            ByteOrder = (bravelia.Helpers.BYTEORDER_TYPE)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count)
            {
                string param = parameterList[i++];
                switch (param)
                {
                    case A2LC_DAQ_MODE:
                        DAQMode = this.parse2Enum<CCP_DAQ_MODE>(parameterList[i++], parser, false);
                        break;
                    case A2LC_CONSISTENCY:
                        Consistency = this.parse2Enum<CCP_ADDRESS_MODE>(parameterList[i++], parser, false);
                        break;
                    case A2LC_AdrExt:
                        AddressExt = this.parse2Enum<CCP_ADDRESS_MODE>(parameterList[i++], parser, false);
                        break;
                    case A2LC_OPTIONAL_CMD:
                        // Each occurrence adds one code, so several OPTIONAL_CMD entries
                        // accumulate.
                        OptionalCmds.Add((byte)parameterList[i++].parse2IntVal());
                        break;
                    case A2LC_BAUDRATE:
                        Baudrate = (uint)parameterList[i++].parse2IntVal();
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Handles every source in the parent that has a QP blob and skips the others. For each, it
        /// picks the raster whose event channel equals the blob's raster number, or a raster chosen
        /// by position if none matches. A later source with the same DAQ number overwrites the
        /// earlier entry.
        /// </summary>
        private void setSourceAndRasterMap(A2LParser parser)
        {
            // map sources and raster
            List<A2LCCP_SOURCE> sources = Parent.getNodeList<A2LCCP_SOURCE>(false);
            List<A2LCCP_RASTER> raster = Parent.getNodeList<A2LCCP_RASTER>(false);
            foreach (A2LCCP_SOURCE source in sources)
            {
                A2LCCP_QP_BLOB qpBlob = source.getNode<A2LCCP_QP_BLOB>(false);
                if (qpBlob == null) { continue; }
                bool found = false;
                foreach (A2LCCP_RASTER item in raster)
                {
                    if (item.EvtChnNo == qpBlob.Raster)
                    {
                        SourceAndRasterMap[qpBlob.DAQNo] = new SourceAndRaster(source, item);
                        found = true;
                        break;
                    }
                }
                // When no channel matches, the DAQ number is used as the raster index, capped at
                // the last raster: DAQ 5 with two rasters takes raster[1]. With no rasters at all,
                // nothing is stored for that source.
                if (!found && (raster.Count > 0))
                {// only one event/raster for all num daqs
                    SourceAndRasterMap[qpBlob.DAQNo] = new SourceAndRaster(source, raster[Math.Min((int)qpBlob.DAQNo, raster.Count - 1)]);
                }
            }
        }

        /// <summary>
        /// Returns the child pages that share at least one type flag with pageType. The list is
        /// walked backwards so that RemoveAt does not shift entries still to be checked.
        /// </summary>
        public List<A2LCCP_DEFINED_PAGES> getPages(CCP_MEMORY_PAGE_TYPE pageType)
        {
            List<A2LCCP_DEFINED_PAGES> list = getNodeList<A2LCCP_DEFINED_PAGES>(false);
            for (int i = list.Count - 1; i >= 0; i--)
            {
                A2LCCP_DEFINED_PAGES page = list[i];
                if ((pageType & page.PageType) <= 0)
                {
                    list.RemoveAt(i);
                }
            }
            return list;
        }
        /// <summary>
        /// Returns the first child page with the same address extension whose range covers the
        /// address, or null.
        /// </summary>
        public A2LCCP_DEFINED_PAGES findPage(byte addressExtension, uint address)
        {
            foreach (A2LCCP_DEFINED_PAGES item in enumChildNodes<A2LCCP_DEFINED_PAGES>())
            {
                if ((item.AddressExt == addressExtension) && item.contains(address))
                { return item; }
            }
            return null;
        }
        /// <summary>
        /// Finds a page of the requested kind: for Flash, any page without the RAM flag; for RAM, a
        /// page with it. Because the address tested is the page's own start plus offset, the page
        /// must be at least offset+1 bytes long. Returns null when no page matches. Other target
        /// values throw, but only if a child page exists.
        /// </summary>
        private A2LCCP_DEFINED_PAGES findTargetEcuPage(uint offset, ECUPage targetPage)
        {
            foreach (A2LCCP_DEFINED_PAGES item in enumChildNodes<A2LCCP_DEFINED_PAGES>())
            {
                switch (targetPage)
                {
                    case ECUPage.Flash:
                        if (((item.PageType & CCP_MEMORY_PAGE_TYPE.RAM) == 0) && item.contains(item.Address + offset))
                        {
                            return item;
                        }
                        break;
                    case ECUPage.RAM:
                        if (((item.PageType & CCP_MEMORY_PAGE_TYPE.RAM) > 0) && item.contains(item.Address + offset))
                        {
                            return item;
                        }
                        break;
                    default:
                        throw new NotSupportedException(item.ToString());
                }
            }
            return null;
        }

        /// <summary>
        /// Locates the page holding the address and reports the offset within it, e.g. 0x10000120
        /// in a page starting at 0x10000000 gives 0x120. If that page is not of the requested kind,
        /// the first page of that kind long enough for the same offset is returned instead, which
        /// may be null. The offset stays 0 when no page holds the address.
        /// </summary>
        public A2LCCP_DEFINED_PAGES findCALPage(byte addressExtension, uint address, ECUPage targetPage, out uint offset)
        {
            offset = 0;
            A2LCCP_DEFINED_PAGES calPage = findPage(addressExtension, address);
            if (calPage == null) { return null; }
            offset = address - calPage.Address;
            switch (targetPage)
            {
                case ECUPage.Flash:
                    // For Flash, the found page is kept only when it carries ROM or FLASH. The
                    // replacement search, however, accepts any page lacking RAM.
                    if ((calPage.PageType & (CCP_MEMORY_PAGE_TYPE.ROM | CCP_MEMORY_PAGE_TYPE.FLASH)) == 0)
                    {
                        calPage = findTargetEcuPage(offset, targetPage);
                    }
                    break;
                case ECUPage.RAM:
                    if ((calPage.PageType & CCP_MEMORY_PAGE_TYPE.RAM) == 0)
                    {
                        calPage = findTargetEcuPage(offset, targetPage);
                    }
                    break;
                default:
                    throw new NotSupportedException(targetPage.ToString());
            }
            return calPage;
        }
        /// <summary>
        /// compute effective address from temporary calibration RAM page to ECU page
        /// </summary>
        public uint computeAddress(byte addressExtension, uint address, ECUPage targetPage)
        {
            // uint.MaxValue is the no-address marker: it passes through unchanged and is also
            // returned when no page is found. Otherwise the offset is re-based, e.g. offset 0x120
            // on a flash page at 0x80000000 yields 0x80000120.
            if (address == uint.MaxValue) { return address; }
            uint offset;
            var page = findCALPage(addressExtension, address, targetPage, out offset);
            if (page == null) { return uint.MaxValue; }
            return page.Address + offset;
        }

        public override String ToString()
        {
            // The baud rate is appended only when it is non-zero.
            string baudrate = Baudrate > 0 ? string.Format(", {0} Bit/s", Baudrate) : string.Empty;
            return string.Format("CCP Station {0:X4}, IDs[{1}]{2}", StationAddress, CANProvider.toCANIDPairString(CANIDCmd,CANIDResp), baudrate);
        }

        /// <summary>
        /// The parser calls this entry point; it is the only place where the source-and-raster map
        /// gets filled.
        /// </summary>
        void IParserCallback.execute(A2LParser parser)
        {
            setSourceAndRasterMap(parser);
        }
    }

    /// <summary>
    /// One memory page: its number, name, address extension, start address, length and combined
    /// page-type flags.
    /// </summary>
    public sealed class A2LCCP_DEFINED_PAGES : A2LCCP_NODE
    {
        ushort number;
        string name;
        uint address;
        byte addressExt;
        uint length;
        CCP_MEMORY_PAGE_TYPE pageType;

        internal A2LCCP_DEFINED_PAGES(Int32 startLine) : base(startLine)
        { }

        [Category("Data"), XmlAttribute]
        public ushort No { get => number; set => number= value; }
        [Category("Data"), XmlAttribute]
        public String PageName { get => name; set => name = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Address { get => address; set => address= value; }
        [Category("Data"), XmlAttribute]
        public byte AddressExt { get => addressExt; set => addressExt = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Length { get => length; set => length = value; }
        [Category("Data"), XmlAttribute]
        public CCP_MEMORY_PAGE_TYPE PageType { get => pageType; set => pageType = value; }

        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            // MOTOLA_HW_CCP_v2_2.a2l
            // /begin PAGE 0x103 ; PAGE_Sec1: PAGE_NUM PAGE_NAME ADDR_EXT ADDR LEN 
            //  RAM ; MEMORY_PAGE_TYPE_Sec6
            //  /end PAGE

            long n = parameterList[i++].parse2IntVal();
            // The page number and the extension are clamped to their type's maximum, so 0x10000
            // becomes 0xFFFF and 300 becomes 255. Address and length follow in that order.
            No = (ushort)Math.Min(n, ushort.MaxValue);
            PageName = parameterList[i++];
            n = (int)parameterList[i++].parse2IntVal();
            AddressExt = (byte)Math.Min(n, byte.MaxValue);
            Address = (uint)parameterList[i++].parse2IntVal();
            Length = (uint)parameterList[i++].parse2IntVal();
            // Every remaining token is a page-type keyword OR'd into PageType, so several flags
            // can combine. PageType is not cleared first, so any flags it already held remain.
            while (i < parameterList.Count)
            {
                PageType |= this.parse2Enum<CCP_MEMORY_PAGE_TYPE>(parameterList[i++], parser, false);
            }
            return true;
        }

        public bool contains(uint address)
        {
            // The range is half-open: Address is inside and Address+Length is not, so a zero
            // length contains nothing.
            return (address >= Address) && (address < Address + Length);
        }

        public override String ToString()
        {
            return string.Format("{0}: {1:X8}({2:X8})", PageType, Address, Length);
        }
    }

    public sealed class A2LCCP_CAN_PARAM : A2LCCP_NODE
    {
        UInt16 frequency;
        byte btr0;
        byte btr1;

        internal A2LCCP_CAN_PARAM(Int32 startLine) : base(startLine)
        { }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public ushort Frequency { get => frequency; set => frequency= value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public byte BTR0 { get => btr0; set => btr0 = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public byte BTR1 { get => btr1; set => btr1= value; }

        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            // MOTOLA_HW_CCP_v2_2.a2l
            // /begin CAN_PARAM 0x6C 0x6D 0x6D 0x00 ; CAN_Sec1: FREQUENCY BTR0 BTR1 CAN_NUMBER
            // /end CAN_PARAM
            long n = parameterList[i++].parse2IntVal();
            // Frequency and both bit-timing register bytes are clamped, e.g. 0x1FF becomes 0xFF
            // for a BTR. The fourth token, the CAN number, is not read.
            Frequency = (ushort)Math.Min(n, ushort.MaxValue);
            n = parameterList[i++].parse2IntVal();
            BTR0 = (byte)Math.Min(n, byte.MaxValue);
            n = parameterList[i++].parse2IntVal();
            BTR1 = (byte)Math.Min(n, byte.MaxValue);
            //CAN_Sec4: NUMBER (Not supported!)
            return true;
        }
    }

    public sealed class A2LCCP_CHECKSUM_PARAM : A2LCCP_NODE
    {
        UInt16 procedure;
        uint limit;
        CCP_CHECKSUM_CALC_TYPE calcType;

        internal A2LCCP_CHECKSUM_PARAM(Int32 startLine) : base(startLine)
        { }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public ushort Procedure { get => procedure; set => procedure = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Limit { get => limit; set => limit= value; }
        [Category("Data"), XmlAttribute, DefaultValue(CCP_CHECKSUM_CALC_TYPE.NotSet)]
        public CCP_CHECKSUM_CALC_TYPE CalcType { get => calcType; set => calcType = value; }
        [Category("Data"), XmlAttribute, DefaultValue(ChecksumType.NotSet)]
        public ChecksumType ChecksumType
        {
            get
            {
                // Only procedure 0x9001 maps to CRC_16_CITT; every other value, including 0,
                // reports ADD_12.
                var res = ChecksumType.ADD_12;
                if (Procedure == 0x9001)
                {
                    res = ChecksumType.CRC_16_CITT;
                }
                return res;
            }
        }

        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {// PCP_SUM_CDC_ADD12_TI_600us_33600rpm_Ti_BASE_MR_SA.a2l
            //  /begin CHECKSUM_PARAMETERS 0x9001 0x22BB ;                      CHKSUM_PARAMS_Sec1: CHECKSUM_CALCULATION LIMIT
            //    0x0000 0x0900 0x00E0 0x4000 0x4000 0x00 0x00                   CHKSUM_PARAMS_Sec2: AL AH EL EH RL RH START_ADDRESS
            //  /end CHECKSUM_PARAMETERS

            // MOTOLA_HW_CCP_v2_2.a2l
            //  /begin CHECKSUM_PARAMETERS 0x8000 0x1388 0                          CHKSUM_PARAMS_Sec1: CHECKSUM_CALCULATION LIMIT uint
            //    /begin EXCLUDE_CHECKSUM_RANGES
            //      0x00001000 0x000132FF /* B526 CAL RAM */
            //    /end EXCLUDE_CHECKSUM_RANGES
            //  /end CHECKSUM_PARAMETERS
            // 
            int i = startIndex;
            Procedure = (UInt16)parameterList[i++].parse2IntVal();
            Limit = (uint)parameterList[i++].parse2IntVal();
            // CalcType is parsed only when at least two tokens follow Limit; the first of them is
            // skipped and the second is read as the calculation type. With exactly one trailing
            // token, as in the three-value form above, CalcType is left unchanged.
            if ((parameterList.Count - 1) > i)
            {
                i++;
                CalcType = this.parse2Enum<CCP_CHECKSUM_CALC_TYPE>(parameterList[i++], parser, false);
            }
            return true;
        }
    }
}
