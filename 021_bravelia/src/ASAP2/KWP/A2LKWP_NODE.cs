/*
 * Models the KWP2000 interface data of an A2L description as a family of nodes, each filling its
 * properties from a flat token list in parseInternal. A2LKWP_NODE is the shared base, and
 * A2LKWP_NAMEDNODE adds a sub type that forms its displayed name while fixing the node type to
 * IF_DATA. Each sealed node reads any fixed leading values by position from startIndex, and some
 * then scan the remaining tokens, where a keyword token chooses the collection that the following
 * numbers go to. Numbers are narrowed by casting to the property width, and arrays are assigned
 * only when at least one value was collected. Every parser returns true, but running out of tokens
 * during a read throws from the list indexer.
 */
using bravelia.Helpers;
using System.ComponentModel;

namespace bravelia.ASAP2.KWP
{
    public abstract class A2LKWP_NODE : A2LNODE
    {
        protected const string mV10XXValid = "Only valid if version is smaller v2000";
        protected const string mV20XXValid = "Only valid if version is equal or greater v2000";

        /// <summary>
        /// Internal constructor, so only code in this assembly creates KWP nodes; it passes the
        /// source line where the node starts on to A2LNODE.
        /// </summary>
        internal A2LKWP_NODE(int startLine) : base(startLine)
        {
        }
    }

    public abstract class A2LKWP_NAMEDNODE : A2LKWP_NODE
    {
        /// <summary>
        /// Backing field for SubType, set once by the constructor and read by the Name getter.
        /// </summary>
        private A2LType mSubType;
        /// <summary>
        /// ReadOnly keeps property editors from changing the name, since the shown name follows
        /// SubType.
        /// </summary>
        [Category(mCategoryData)]
        [ReadOnly(true)]
        [Description("The unique name of the A2LKWP_NAMEDNODE.")]
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public sealed override string Name
        {
            // The getter ignores any stored name and builds it from SubType alone, e.g. SubType
            // IF_DATA yields "ASAP1B_KWP2000 IF_DATA"; the setter still hands the value to the
            // base implementation.
            get { return "ASAP1B_KWP2000 " + SubType.ToString(); }
            set { base.Name = value; }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public A2LType SubType { get { return mSubType; } set { mSubType = value; } }

        /// <summary>
        /// Unlike the other KWP nodes, this one receives its parent, its line range and its sub
        /// type in one step; Type is fixed to IF_DATA whatever subType is, so SubType is what tells
        /// named nodes apart.
        /// </summary>
        protected A2LKWP_NAMEDNODE(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(startLine)
        {
            this.Parent = parent;
            this.Type = A2LType.IF_DATA;
            EndLine = endLine;
            this.SubType = subType;
        }
    }

    /// <summary>
    /// Defines K-Line based connection to a generic KWP2000 ECU Device.
    /// </summary>
    public sealed class A2LKWP_K_LINE : A2LKWP_NODE
    {
        // members
        private KWP_STIMULATION_MODE mStimulationMode;
        private ushort mECUAddress;
        private ushort mTesterAddress;

        internal A2LKWP_K_LINE(int startLine) : base(startLine)
        {
        }

        // properties

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.DefaultValue(KWP_STIMULATION_MODE._WuP)]
        public KWP_STIMULATION_MODE StimulationMode
        {
            get => mStimulationMode;
            set => mStimulationMode = value;
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public ushort ECUAddress
        {
            get => mECUAddress;
            set => mECUAddress = value;
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public ushort TesterAddress
        {
            get => mTesterAddress;
            set => mTesterAddress = value;
        }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The token gets an underscore prefix before the enum lookup, so a bare token such as
            // WuP matches the member _WuP.
            StimulationMode = parse2Enum<KWP_STIMULATION_MODE>("_" + parameterList[i++], parser);
            // After the mode come the ECU address and then the tester address; the cast to ushort
            // keeps only the low 16 bits, so 0x12345 becomes 0x2345.
            ECUAddress = (ushort)parameterList[i++].parse2IntVal();
            TesterAddress = (ushort)parameterList[i++].parse2IntVal();
            return true;
        }
    }

    /// <summary>
    /// Defines KWP specific diagnosis baudrates as such choices are not
    /// possible in the generic module definition.
    /// </summary>
    public sealed class A2LKWP_DIAG_BAUD : A2LKWP_NODE
    {
        private uint mBaudrate;
        private ushort mDiagMode;
        private byte[] mBD_PARA;

        internal A2LKWP_DIAG_BAUD(int startLine) : base(startLine)
        {
        }

        // properties

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public uint Baudrate
        {
            get => mBaudrate;
            set => mBaudrate = value;
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public ushort DiagMode
        {
            get => mDiagMode;
            set => mDiagMode = value;
        }

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public byte[] BD_PARA
        {
            get => mBD_PARA;
            set => mBD_PARA = value;
        }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Baud rate and diagnosis mode are the two positional values; everything after them is
            // scanned for the BD_PARA keyword.
            Baudrate = (uint)parameterList[i++].parse2IntVal();
            DiagMode = (ushort)parameterList[i++].parse2IntVal();
            System.Collections.Generic.List<byte> param = new System.Collections.Generic.List<byte>();
            // list stays null until the BD_PARA keyword appears, so numeric tokens before it are
            // skipped rather than stored.
            System.Collections.Generic.List<byte> list = null;
            while (i < parameterList.Count)
            {
                string element = parameterList[i++];
                switch (element)
                {
                    case A2LC_BD_PARA:
                        list = param;
                        break;
                    default:
                        // Each value is cast to byte, keeping its low 8 bits (0x1FF becomes 0xFF);
                        // a repeated BD_PARA keyword just continues the same list.
                        if (list is not null)
                            list.Add((byte)element.parse2IntVal());
                        break;
                }
            }
            // When no byte followed the keyword, BD_PARA keeps its previous value, which is null
            // for a new node.
            if (param.Count > 0)
                BD_PARA = param.ToArray();
            return true;
        }
    }

    /// <summary>
    /// Defines KWP2000 Page Switching specific coding bytes.
    /// </summary>
    public sealed class A2LKWP_PAGE_SWITCH : A2LKWP_NODE
    {
        private KWP_PAGE_SWITCH_MODE mMode;
        private byte[] mESCAPE_CODE_PARA_SET;
        private byte[] mESCAPE_CODE_PARA_GET;
        private byte[] mPAGE_CODE;

        internal A2LKWP_PAGE_SWITCH(int startLine) : base(startLine)
        {
        }

        // properties

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public KWP_PAGE_SWITCH_MODE Mode
        {
            get => mMode;
            set => mMode = value;
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public byte[] ESCAPE_CODE_PARA_SET
        {
            get => mESCAPE_CODE_PARA_SET;
            set => mESCAPE_CODE_PARA_SET = value;
        }

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public byte[] ESCAPE_CODE_PARA_GET
        {
            get => mESCAPE_CODE_PARA_GET;
            set => mESCAPE_CODE_PARA_GET = value;
        }

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public byte[] PAGE_CODE
        {
            get => mPAGE_CODE;
            set => mPAGE_CODE = value;
        }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The mode token is looked up as it stands, without the underscore prefix that the
            // K-line node adds.
            Mode = parse2Enum<KWP_PAGE_SWITCH_MODE>(parameterList[i++], parser);
            System.Collections.Generic.List<byte> paramGet = new System.Collections.Generic.List<byte>();
            System.Collections.Generic.List<byte> paramSet = new System.Collections.Generic.List<byte>();
            System.Collections.Generic.List<byte> pageCode = new System.Collections.Generic.List<byte>();
            // Whichever of the three keywords came last decides where the next numbers go, and
            // numbers before the first keyword are dropped while list is still null. Example:
            // A2LC_PAGE_CODE 1 2 A2LC_ESCAPE_CODE_PARA_GET 3 gives PAGE_CODE [1, 2] and
            // ESCAPE_CODE_PARA_GET [3].
            System.Collections.Generic.List<byte> list = null;
            while (i < parameterList.Count)
            {
                string element = parameterList[i++];
                switch (element)
                {
                    case A2LC_ESCAPE_CODE_PARA_GET:
                        list = paramGet;
                        break;
                    case A2LC_ESCAPE_CODE_PARA_SET:
                        list = paramSet;
                        break;
                    case A2LC_PAGE_CODE:
                        list = pageCode;
                        break;
                    default:
                        if (list is not null)
                            list.Add((byte)element.parse2IntVal());
                        break;
                }
            }
            // Each array is assigned only when its list received bytes, so a section that is
            // absent leaves its property unchanged.
            if (paramGet.Count > 0)
                ESCAPE_CODE_PARA_GET = paramGet.ToArray();
            if (paramSet.Count > 0)
                ESCAPE_CODE_PARA_SET = paramSet.ToArray();
            if (pageCode.Count > 0)
                PAGE_CODE = pageCode.ToArray();
            return true;
        }
    }

    public sealed class A2LKWP_ROUTINE_PARA : A2LKWP_NODE
    {
        private KWP_FLASH_RESULT mResult;
        private ushort mLocalRoutineNo;
        private byte[] mRNC_RESULT;

        internal A2LKWP_ROUTINE_PARA(int startLine) : base(startLine)
        {
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        public KWP_FLASH_RESULT Result { get => mResult; set => mResult = value; }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public ushort LocalRoutineNo { get => mLocalRoutineNo; set => mLocalRoutineNo = value; }

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public byte[] RNC_RESULT { get => mRNC_RESULT; set => mRNC_RESULT = value; }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Result is the first positional token and LocalRoutineNo the second, narrowed to 16
            // bits.
            Result = parse2Enum<KWP_FLASH_RESULT>(parameterList[i++], parser);
            LocalRoutineNo = (ushort)parameterList[i++].parse2IntVal();
            System.Collections.Generic.List<byte> nodeRAMSegment = new System.Collections.Generic.List<byte>();
            // list starts as a separate empty list rather than null, so numbers before the
            // RNC_RESULT keyword are collected there and then discarded; only bytes after the
            // keyword reach nodeRAMSegment and from there RNC_RESULT.
            System.Collections.Generic.List<byte> list = new System.Collections.Generic.List<byte>();
            while (i < parameterList.Count)
            {
                string element = parameterList[i++];
                switch (element)
                {
                    case A2LC_RNC_RESULT:
                        list = nodeRAMSegment;
                        break;
                    default:
                        if (list is not null)
                            list.Add((byte)element.parse2IntVal());
                        break;
                }
            }
            if (nodeRAMSegment.Count > 0)
                RNC_RESULT = nodeRAMSegment.ToArray();
            return true;
        }
    }

    public sealed class A2LKWP_ADDRESS : A2LKWP_NODE
    {
        private uint mCANIdECU;
        private uint mCANIdTester;

        internal A2LKWP_ADDRESS(int startLine) : base(startLine)
        {
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public uint CANIdECU { get => mCANIdECU; set => mCANIdECU = value; }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public uint CANIdTester { get => mCANIdTester; set => mCANIdTester = value; }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Both CAN identifiers are positional, ECU first and tester second; no further tokens
            // are read, so anything after them is ignored.
            CANIdECU = (uint)parameterList[i++].parse2IntVal();
            CANIdTester = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }

    /// <summary>
    /// Defines Named KWP2000 Timing elements via A2L
    /// </summary>
    public sealed class A2LKWP_TIME_DEF : A2LKWP_NODE
    {
        private KWP_TIME_DEF[] mTimeDefs;
        private KWP_USDTP_TIMING[] mUSDTPTimings;

        internal A2LKWP_TIME_DEF(int startLine) : base(startLine)
        {
        }

        // properties

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public KWP_TIME_DEF[] TimeDefs
        {
            get => mTimeDefs;
            set => mTimeDefs = value;
        }

        /// <remarks/>
        [System.ComponentModel.Category(mCategoryData)]
        public KWP_USDTP_TIMING[] USDTPTimings
        {
            get => mUSDTPTimings;
            set => mUSDTPTimings = value;
        }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            // There are no positional values here: the whole list from startIndex is scanned, and
            // any token that is not one of the two block keywords is skipped.
            int i = startIndex;
            System.Collections.Generic.List<KWP_TIME_DEF> tdList = new System.Collections.Generic.List<KWP_TIME_DEF>();
            System.Collections.Generic.List<KWP_USDTP_TIMING> uTList = new System.Collections.Generic.List<KWP_USDTP_TIMING>();

            while (i < parameterList.Count)
            {
                string element = parameterList[i++];
                switch (element)
                {
                    case "KWP_TIMING":
                        // Object initializers run in the written order, so the six tokens after
                        // KWP_TIMING fill p1Max, p2Min, p2Max, p3Min, p3Max and p4Min in sequence;
                        // KWP_TIMING 1 2 3 4 5 6 gives p1Max 1 through p4Min 6.
                        tdList.Add(new KWP_TIME_DEF()
                        {
                            p1Max = (ushort)parameterList[i++].parse2IntVal(),
                            p2Min = (ushort)parameterList[i++].parse2IntVal(),
                            p2Max = (ushort)parameterList[i++].parse2IntVal(),
                            p3Min = (ushort)parameterList[i++].parse2IntVal(),
                            p3Max = (ushort)parameterList[i++].parse2IntVal(),
                            p4Min = (ushort)parameterList[i++].parse2IntVal(),
                        });
                        break;
                    case "USDTP_TIMING":
                        // USDTP_TIMING takes the next three tokens as AS, BS and CD, and a block
                        // cut short by the end of the list throws from the indexer.
                        uTList.Add(new KWP_USDTP_TIMING()
                        {
                            AS = (ushort)parameterList[i++].parse2IntVal(),
                            BS = (ushort)parameterList[i++].parse2IntVal(),
                            CD = (ushort)parameterList[i++].parse2IntVal()
                        });
                        break;
                    default: break;
                }
            }
            // Each block adds one entry, so several KWP_TIMING blocks yield several TimeDefs in
            // file order; with no blocks found, the arrays are left untouched.
            if (tdList.Count > 0)
                TimeDefs = tdList.ToArray();
            if (uTList.Count > 0)
                USDTPTimings = uTList.ToArray();
            return true;
        }
    }
}
