/*
 * Provides the abstract base for every node of a parsed ASAP2 tree, together with the keyword
 * strings, limits and lookup tables its subclasses share. Each node keeps a parent link, a lazily
 * created child list, an optional source line range and a change state. The static create factory
 * turns a keyword into a concrete node, choosing the XCP, CCP or KWP2000 node family from the
 * enclosing IF_DATA name when parsing partially, and appends it to its parent without marking a
 * change. Query helpers walk the tree by line, name or type, and static comparers order nodes by
 * address, type and name. Edits made through addChild, ChangedType or deleteFromModel are reported
 * to the nearest A2LPROJECT ancestor, and deleteFromModel also clears the project's lookups and
 * references to the removed node.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.KWP;
using bravelia.ASAP2.XCP;
using System.Text;
using bravelia.Helpers;
using System.Linq;

namespace bravelia.ASAP2
{
    /// <summary>
    /// Concrete nodes must implement parseInternal. When a tree is copied, every concrete child
    /// type also needs a constructor that Activator.CreateInstance can call with the child and the
    /// new parent; a type without one is dropped from the copy. Most navigation members tolerate a
    /// null child list, so a leaf node costs no list.
    /// </summary>
    public abstract class A2LNODE
    {
        #region private data

        /// <summary>
        /// Group 1 takes the leading digits and group 2 the word characters after them, so "10ms"
        /// yields "10" and "ms". Because \w also matches digits, a purely numeric "25" still
        /// matches, splitting into "2" and "5".
        /// </summary>
        protected internal const string RESOLUTION_MATCH = @"(\d+)(\w+)";
        /// <summary>
        /// Holds the same text as the literal used in the Category attributes on Type and Name, so
        /// both group under one heading in a property grid.
        /// </summary>
        protected internal const string mCategoryData = "Data";
        /// <summary>
        /// Five entries, each -1. A static readonly array only fixes the reference: its elements
        /// can still be written, and any write would be seen by every node that reads this table.
        /// </summary>
        protected internal static readonly int[] DEFAULT_OFFSETS = { -1, -1, -1, -1, -1 };

        /// <summary>
        /// Keyword spellings as they appear in the file. Checks such as the IF_DATA name tests in
        /// create compare them with ==, which is ordinal and case-sensitive, so "xcp" does not
        /// match A2LC_XCP.
        /// </summary>
        protected internal const string A2LC_ByteOrder = "BYTE_ORDER";
        protected internal const string A2LC_Deposit = "DEPOSIT";
        protected internal const string A2LC_DataSize = "DATA_SIZE";
        protected internal const string A2LC_Format = "FORMAT";
        protected internal const string A2LC_DisplayId = "DISPLAY_IDENTIFIER";
        protected internal const string A2LC_ReadOnly = "READ_ONLY";
        protected internal const string A2LC_PhysUnit = "PHYS_UNIT";
        protected internal const string A2LC_StepSize = "STEP_SIZE";
        protected internal const string A2LC_Monotony = "MONOTONY";
        protected internal const string A2LC_GuardRails = "GUARD_RAILS";
        protected internal const string A2LC_AdrExt = "ADDRESS_EXTENSION";
        protected internal const string A2LC_EcuAdrExt = "ECU_ADDRESS_EXTENSION";
        protected internal const string A2LC_BitMask = "BIT_MASK";
        protected internal const string A2LC_MatrixDim = "MATRIX_DIM";
        protected internal const string A2LC_RefMemSeg = "REF_MEMORY_SEGMENT";
        protected internal const string A2LC_SymbolLink = "SYMBOL_LINK";
        protected internal const string A2LC_SymbolTypeLink = "SYMBOL_TYPE_LINK";
        protected internal const string A2LC_ModelLink = "MODEL_LINK";
        protected internal const string A2LC_ExLimits = "EXTENDED_LIMITS";
        protected internal const string A2LC_MaxRefresh = "MAX_REFRESH";
        protected internal const string A2LC_Discrete = "DISCRETE";
        protected internal const string A2LC_AlByte = "ALIGNMENT_BYTE";
        protected internal const string A2LC_AlWord = "ALIGNMENT_WORD";
        protected internal const string A2LC_AlLong = "ALIGNMENT_LONG";
        protected internal const string A2LC_AlFloat16 = "ALIGNMENT_FLOAT16_IEEE";
        protected internal const string A2LC_AlFloat32 = "ALIGNMENT_FLOAT32_IEEE";
        protected internal const string A2LC_AlFloat64 = "ALIGNMENT_FLOAT64_IEEE";
        protected internal const string A2LC_AlInt64 = "ALIGNMENT_INT64";
        protected internal const string A2LC_RefUnit = "REF_UNIT";
        protected internal const string A2LC_UnitConv = "UNIT_CONVERSION";
        protected internal const string A2LC_SIExponents = "SI_EXPONENTS";
        protected internal const string A2LC_MaxGrad = "MAX_GRAD";
        protected internal const string A2LC_AxisPtsRef = "AXIS_PTS_REF";
        protected internal const string A2LC_CurveAxisRef = "CURVE_AXIS_REF";
        protected internal const string A2LC_FixAxisPar = "FIX_AXIS_PAR";
        protected internal const string A2LC_FixAxisParDist = "FIX_AXIS_PAR_DIST";
        protected internal const string A2LC_Number = "NUMBER";
        protected internal const string A2LC_CalAccess = "CALIBRATION_ACCESS";
        protected internal const string A2LC_CoeffsLinear = "COEFFS_LINEAR";
        protected internal const string A2LC_CompuTabRef = "COMPU_TAB_REF";
        protected internal const string A2LC_Coeffs = "COEFFS";
        protected internal const string A2LC_StatStrRef = "STATUS_STRING_REF";
        protected internal const string A2LC_Layout = "LAYOUT";
        protected internal const string A2LC_EcuAdr = "ECU_ADDRESS";
        protected internal const string A2LC_ErrorMask = "ERROR_MASK";
        protected internal const string A2LC_ReadWrite = "READ_WRITE";
        protected internal const string A2LC_SignExtend = "SIGN_EXTEND";

        protected internal const string A2LC_Version = "VERSION";
        protected internal const string A2LC_Supplier = "SUPPLIER";
        protected internal const string A2LC_Customer = "CUSTOMER";
        protected internal const string A2LC_CustomerNo = "CUSTOMER_NO";
        protected internal const string A2LC_User = "USER";
        protected internal const string A2LC_PhoneNo = "PHONE_NO";
        protected internal const string A2LC_Ecu = "ECU";
        protected internal const string A2LC_CpuType = "CPU_TYPE";
        protected internal const string A2LC_NoOfIFs = "NO_OF_INTERFACES";
        protected internal const string A2LC_Epk = "EPK";
        protected internal const string A2LC_AddrEpk = "ADDR_EPK";
        protected internal const string A2LC_EcuCalOffs = "ECU_CALIBRATION_OFFSET";
        protected internal const string A2LC_SysConst = "SYSTEM_CONSTANT";
        protected internal const string A2LC_FormulaInv = "FORMULA_INV";
        protected internal const string A2LC_DefaultValue = "DEFAULT_VALUE";
        protected internal const string A2LC_DefaultValueNum = "DEFAULT_VALUE_NUMERIC";
        protected internal const string A2LC_ProjectNo = "PROJECT_NO";

        protected internal const string A2LC_PAGE_CODE = "PAGE_CODE";
        protected internal const string A2LC_ESCAPE_CODE_PARA_SET = "ESCAPE_CODE_PARA_SET";
        protected internal const string A2LC_ESCAPE_CODE_PARA_GET = "ESCAPE_CODE_PARA_GET";
        protected internal const string A2LC_RNC_RESULT = "RNC_RESULT";
        protected internal const string A2LC_COPY_FRAME = "COPY_FRAME";
        protected internal const string A2LC_COPY_PARA = "COPY_PARA";
        protected internal const string A2LC_SECURITY_ACCESS = "SECURITY_ACCESS";
        protected internal const string A2LC_DATA_ACCESS = "DATA_ACCESS";

        protected internal const string A2LC_KLINE = "K_LINE";
        protected internal const string A2LC_STIMULATION5BAUD = "Stimulation_5Baud";
        protected internal const string A2LC_DATA_SERAM = "SERAM";
        protected internal const string A2LC_BAUD_DEF = "BAUD_DEF";
        protected internal const string A2LC_TIME_DEF = "TIME_DEF";
        protected internal const string A2LC_QP_BLOB = "QP_BLOB";

        protected internal const string A2LC_NETWORK_LIMITS = "NETWORK_LIMITS";
        protected internal const string A2LC_START_STOP = "START_STOP";
        protected internal const string A2LC_COMM_MODE_SUPPORTED = "COMMUNICATION_MODE_SUPPORTED";
        protected internal const string A2LC_MAX_BUS_LOAD = "MAX_BUS_LOAD";
        protected internal const string A2LC_MAX_BIT_RATE = "MAX_BIT_RATE";
        protected internal const string A2LC_MEASUREMENT_SPLIT_ALLOWED = "MEASUREMENT_SPLIT_ALLOWED";
        protected internal const string A2LC_IPV6 = "IPV6";
        protected internal const string A2LC_ADDRESS = "ADDRESS";
        protected internal const string A2LC_FIXED = "FIXED";
        protected internal const string A2LC_EVENT = "EVENT";
        protected internal const string A2LC_ODT_ENTRY = "ODT_ENTRY";
        protected internal const string A2LC_FIXED_EVENT_LIST = "FIXED_EVENT_LIST";
        protected internal const string A2LC_VARIABLE = "VARIABLE";
        protected internal const string A2LC_HOST_NAME = "HOST_NAME";
        protected internal const string A2LC_TRANSPORT_LAYER_INSTANCE = "TRANSPORT_LAYER_INSTANCE";

        protected internal const string A2LC_PGMMODE_ABS = "PGM_MODE_ABSOLUTE";
        protected internal const string A2LC_PGMMODE_FUNC = "PGM_MODE_FUNCTIONAL";
        protected internal const string A2LC_PGMMODE_ABS_FUNC = "PGM_MODE_ABSOLUTE_AND_FUNCTIONAL";
        protected internal const string A2LC_MTA_BLOCK_SIZE_ALIGN = "MTA_BLOCK_SIZE_ALIGN";
        protected internal const string A2LC_EXTERNAL_FUNCTION = "EXTERNAL_FUNCTION";
        protected internal const string A2LC_SK_EXT_FUNC = "SEED_AND_KEY_EXTERNAL_FUNCTION";

        protected internal const string A2LC_MSB_FIRST = "BYTE_ORDER_MSB_FIRST";
        protected internal const string A2LC_MSB_LAST = "BYTE_ORDER_MSB_LAST";
        protected internal const string A2LC_ADR_GRAN_WORD = "ADDRESS_GRANULARITY_WORD";
        protected internal const string A2LC_ADR_GRAN_DWORD = "ADDRESS_GRANULARITY_DWORD";
        protected internal const string A2LC_ADR_GRAN_BYTE = "ADDRESS_GRANULARITY_BYTE";
        protected internal const string A2LC_OPTIONAL_CMD = "OPTIONAL_CMD";
        protected internal const string A2LC_OPTIONAL_TL_SUBCMD = "OPTIONAL_TL_SUBCMD";
        protected internal const string A2LC_CAN_ID_MASTER = "CAN_ID_MASTER";
        protected internal const string A2LC_CAN_ID_MASTER_INCREMENTAL = "CAN_ID_MASTER_INCREMENTAL";
        protected internal const string A2LC_CAN_ID_SLAVE = "CAN_ID_SLAVE";
        protected internal const string A2LC_CAN_ID_BROADCAST = "CAN_ID_BROADCAST";
        protected internal const string A2LC_CAN_ID_GET_DAQ_CLOCK_MULTICAST = "CAN_ID_GET_DAQ_CLOCK_MULTICAST";
        protected internal const string A2LC_BAUDRATE = "BAUDRATE";
        protected internal const string A2LC_CAN_FD_DATA_TRANSFER_BAUDRATE = "CAN_FD_DATA_TRANSFER_BAUDRATE";
        protected internal const string A2LC_SAMPLE_POINT = "SAMPLE_POINT";
        protected internal const string A2LC_SAMPLE_RATE = "SAMPLE_RATE";
        protected internal const string A2LC_SECONDARY_SAMPLE_POINT = "SECONDARY_SAMPLE_POINT";
        protected internal const string A2LC_MAX_DLC = "MAX_DLC";
        protected internal const string A2LC_BTL_CYCLES = "BTL_CYCLES";
        protected internal const string A2LC_SJW = "SJW";
        protected internal const string A2LC_SYNC_EDGE = "SYNC_EDGE";
        protected internal const string A2LC_MAX_DLC_REQUIRED = "MAX_DLC_REQUIRED";
        protected internal const string A2LC_TRANSCEIVER_DELAY_COMPENSATION = "TRANSCEIVER_DELAY_COMPENSATION";

        protected internal const string A2LC_MAX_DTO_STIM = "MAX_DTO_STIM";
        protected internal const string A2LC_DAQ_ALTERNATING_SUPPORTED = "DAQ_ALTERNATING_SUPPORTED";
        protected internal const string A2LC_PRESCALER_SUPPORTED = "PRESCALER_SUPPORTED";
        protected internal const string A2LC_RESUME_SUPPORTED = "RESUME_SUPPORTED";
        protected internal const string A2LC_STORE_DAQ_SUPPORTED = "STORE_DAQ_SUPPORTED";
        protected internal const string A2LC_DTO_CTR_FIELD_SUPPORTED = "DTO_CTR_FIELD_SUPPORTED";
        protected internal const string A2LC_PID_OFF_SUPPORTED = "PID_OFF_SUPPORTED";
        protected internal const string A2LC_MAX_DAQ_TOTAL = "MAX_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_TOTAL = "MAX_ODT_TOTAL";
        protected internal const string A2LC_MAX_ODT_DAQ_TOTAL = "MAX_ODT_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_STIM_TOTAL = "MAX_ODT_STIM_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_TOTAL = "MAX_ODT_ENTRIES_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_DAQ_TOTAL = "MAX_ODT_ENTRIES_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_STIM_TOTAL = "MAX_ODT_ENTRIES_STIM_TOTAL";
        protected internal const string A2LC_CPU_LOAD_MAX_TOTAL = "CPU_LOAD_MAX_TOTAL";
        protected internal const string A2LC_CORE_LOAD_MAX_TOTAL = "CORE_LOAD_MAX_TOTAL";

        protected internal const string A2LC_VAR_SEPARATOR = "VAR_SEPARATOR";
        protected internal const string A2LC_VAR_NAMING = "VAR_NAMING";
        protected internal const string A2LC_ADDRESS_TYPE = "ADDRESS_TYPE";
        protected internal const string A2LC_CONSISTENT_EXCHANGE = "CONSISTENT_EXCHANGE";
        protected internal const string A2LC_ENCODING = "ENCODING";

        protected internal const string A2LC_VAR_MEASUREMENT = "VAR_MEASUREMENT";
        protected internal const string A2LC_VAR_SELECTION_CHARACTERISTIC = "VAR_SELECTION_CHARACTERISTIC";
        protected internal const string A2LC_CONVERSION = "CONVERSION";
        protected internal const string A2LC_LIMITS = "LIMITS";
        protected internal const string A2LC_INPUT_QUANTITY = "INPUT_QUANTITY";

        protected internal const string A2LC_STATIC_RECORD_LAYOUT = "STATIC_RECORD_LAYOUT";
        protected internal const string A2LC_STATIC_ADDRESS_OFFSETS = "STATIC_ADDRESS_OFFSETS";

        protected internal const string A2LC_PGM_VERIFY = "PGM_VERIFY";
        protected internal const string A2LC_MAX_ODT = "MAX_ODT";
        protected internal const string A2LC_MAX_ODT_ENTRIES = "MAX_ODT_ENTRIES";
        protected internal const string A2LC_DAQ_LIST_TYPE = "DAQ_LIST_TYPE";
        protected internal const string A2LC_EVENT_FIXED = "EVENT_FIXED";
        protected internal const string A2LC_FIRST_PID = "FIRST_PID";
        protected internal const string A2LC_PACKED_MODE_SUPPORTED = "DAQ_PACKED_MODE_SUPPORTED";
        protected internal const string A2LC_CAN_ID_VARIABLE = "CAN_ID_VARIABLE";
        protected internal const string A2LC_CAN_ID_FIXED = "CAN_ID_FIXED";
        protected internal const string A2LC_INTERFACE_STRING_DESCRIPTOR = "INTERFACE_STRING_DESCRIPTOR";
        protected internal const string A2LC_ALTERNATE_SETTING_NO = "ALTERNATE_SETTING_NO";
        protected internal const string A2LC_ALT_SAMPLE_COUNT = "ALT_SAMPLE_COUNT";
        protected internal const string A2LC_COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = "COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER";
        protected internal const string A2LC_DAQ_MODE = "DAQ_MODE";
        protected internal const string A2LC_CONSISTENCY = "CONSISTENCY";
        protected internal const string A2LC_EVENT_COUNTER_PRESENT = "EVENT_COUNTER_PRESENT";
        protected internal const string A2LC_RELATED_EVENT_CHANNEL_NUMBER = "RELATED_EVENT_CHANNEL_NUMBER";
        protected internal const string A2LC_RELATED_EVENT_CHANNEL_NUMBER_FIXED = "RELATED_EVENT_CHANNEL_NUMBER_FIXED";
        protected internal const string A2LC_DTO_CTR_DAQ_MODE = "DTO_CTR_DAQ_MODE";
        protected internal const string A2LC_DTO_CTR_DAQ_MODE_FIXED = "DTO_CTR_DAQ_MODE_FIXED";
        protected internal const string A2LC_DTO_CTR_STIM_MODE = "DTO_CTR_STIM_MODE";
        protected internal const string A2LC_DTO_CTR_STIM_MODE_FIXED = "DTO_CTR_STIM_MODE_FIXED";
        protected internal const string A2LC_STIM_DTO_CTR_COPY_PRESENT = "STIM_DTO_CTR_COPY_PRESENT";
        protected internal const string A2LC_CPU_LOAD_MAX = "CPU_LOAD_MAX";
        protected internal const string A2LC_DEFAULT_PAGE_NUMBER = "DEFAULT_PAGE_NUMBER";
        protected internal const string A2LC_BIT_STIM_SUPPORTED = "BIT_STIM_SUPPORTED";
        protected internal const string A2LC_MIN_ST_STIM = "MIN_ST_STIM";
        protected internal const string A2LC_DAQ_TIMESTAMPS_RELATE_TO = "DAQ_TIMESTAMPS_RELATE_TO";
        protected internal const string A2LC_RECOMMENDED_HOST_BUFSIZE = "RECOMMENDED_HOST_BUFSIZE";
        protected internal const string A2LC_TIMESTAMP_FIXED = "TIMESTAMP_FIXED";
        protected internal const string A2LC_FREEZE_SUPPORTED = "FREEZE_SUPPORTED";
        protected internal const string A2LC_RASTER = "RASTER";
        protected internal const string A2LC_LENGTH = "LENGTH";

        protected internal const string A2LC_BD_PARA = "BD_PARA";

        protected internal const string A2LC_ASAP1B_CCP = "ASAP1B_CCP";
        protected internal const string A2LC_ASAP1B_KWP2000 = "ASAP1B_KWP2000";
        protected internal const string A2LC_CANAPE_EXT = "CANAPE_EXT";

        /// <summary>
        /// Both spellings select the XCP branch of create, so a block named XCPplus gets the same
        /// node classes as one named XCP.
        /// </summary>
        protected internal const string A2LC_XCP = "XCP";
        protected internal const string A2LC_XCPPLUS = "XCPplus";

        protected internal const string A2LC_AR_PROTOTYPE_OF = "AR_PROTOTYPE_OF";

        protected internal const string A2LC_ASYNCH_FULL_DUPLEX_MODE = "ASYNCH_FULL_DUPLEX_MODE";

        protected internal const string A2LC_PARITY_ = "PARITY_";
        protected internal const string A2LC_SYNCH_FULL_DUPLEX_MODE_ = "SYNCH_FULL_DUPLEX_MODE_";

        protected internal const string A2LC_SYNCH_MASTER_SLAVE_MODE_ = "SYNCH_MASTER_SLAVE_MODE_";
        protected internal const string A2LC_HEADER_LEN_ = "HEADER_LEN_";

        /// <summary>
        /// String forms of unsigned maxima: 0xFF is 255, 0xFFFF is 65535 (mStrWordMax gives the
        /// same value in decimal), 0xFFFFFFFF is 4294967295, and the QWord pair spans the full
        /// 64-bit range from zero.
        /// </summary>
        protected const string mStrHexByteMax = "0xFF";
        protected const string mStrHexWordMax = "0xFFFF";
        protected const string mStrWordMax = "65535";
        protected const string mStrHexDWordMax = "0xFFFFFFFF";
        protected const string mStrHexQWordMax = "0xFFFFFFFFFFFFFFFF";
        protected const string mStrHexQWordMin = "0x0000000000000000";

        /// <summary>
        /// Appended by addMaxText and getDescriptionAndAnnotation wherever text is cut short, so a
        /// reader can see that content was dropped.
        /// </summary>
        protected const string mTrimStr = "...";

        public const int mFilterLine = int.MaxValue - 10;

        /// <summary>
        /// getCompuMethod treats this name exactly like a null or empty name and returns the
        /// default compu method instead of doing a dictionary lookup.
        /// </summary>
        public const string NoCompuMethod = "NO_COMPU_METHOD";

        protected internal const string mMappedAlignDesc = "The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5."; 

        /// <summary>
        /// Written only through the ChangedType setter, so every change of this value is also
        /// reported to the owning project.
        /// </summary>
        private A2LChangedType mChangedType;
        private A2LType mType;
        /// <summary>
        /// Readonly, so it is fixed by the constructor; -1 means the node has no position in a
        /// source file, and findNode(int) skips such nodes.
        /// </summary>
        private readonly int mStartLine;
        /// <summary>
        /// Starts at -1 and is set later through the EndLine setter; until then findNode(int)
        /// cannot match this node.
        /// </summary>
        private int mEndLine;
        private object mTag;
        private A2LNODE mParent;
        /// <summary>
        /// Stays null until the first child arrives; the navigation methods in this class test for
        /// null before reading it.
        /// </summary>
        private List<A2LNODE> mChilds;

        /// <summary>
        /// Another shared, writable table of five -1 entries; the same caveat about element writes
        /// applies as for DEFAULT_OFFSETS.
        /// </summary>
        internal static readonly int[] mMaskHex = new int[] { -1, -1, -1, -1, -1 };
        /// <summary>
        /// Shared byte sizes; as with the other static arrays, its elements can be overwritten by
        /// any caller with internal access.
        /// </summary>
        internal static readonly int[] mMappedByteSize = new int[] { 1, 2, 4, 4, 8, 8, 2 };

        #endregion

        /// <summary>
        /// Each concrete node reads its own parameters from the parser's parameter list starting at
        /// startIndex. create only instantiates and attaches a node; it never calls this method
        /// itself.
        /// </summary>
        internal abstract bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex);

        #region constructor

        /// <summary>
        /// Both lines start at -1, so a node built this way has no source position and is never
        /// returned by findNode(int).
        /// </summary>
        protected internal A2LNODE()
        {
            mStartLine = -1;
            mEndLine = -1;
        }

        /// <summary>
        /// Copy constructor used by reflection for each child. The child list is rebuilt at every
        /// level, so the copy shares no nodes with the original. Start and end lines are not
        /// copied and stay -1, so findNode(int) never finds a copy.
        /// </summary>
        protected internal A2LNODE(A2LNODE node, A2LNODE parent)
        {
            mStartLine = -1;
            mEndLine = -1;
            Type = node.Type;
            // With a null parent the copy points at the original's parent, but it is not added to
            // that parent's Childs list, so it is a detached subtree whose Parent link still leads
            // into the original tree.
            Parent = parent ?? node.Parent;
            if (node.Childs == null)
                return;

            // A fresh list is created at every level, so adding or removing children of the copy
            // never touches the original's lists. Only Type, Parent and Childs are set here; Tag
            // and ChangedType are left at their defaults.
            Childs = new List<A2LNODE>();
            foreach (A2LNODE child in node.Childs)
            {
                try
                {
                    // The runtime type of each child picks the constructor, so each copied child
                    // is rebuilt by its own class's copy constructor, which in turn copies its own
                    // subtree recursively. If construction throws, the empty catch skips that
                    // child and the loop continues with the next one.
                    A2LNODE childNode = Activator.CreateInstance(child.GetType(), child, this) as A2LNODE;
                    if (child != null)
                        Childs.Add(childNode);
                }
                catch { }
            }
        }

        /// <summary>
        /// For nodes read from a file. StartLine is fixed for the node's lifetime, while EndLine
        /// stays -1 until the EndLine setter is used, which keeps findNode(int) from matching a
        /// half-read node.
        /// </summary>
        protected A2LNODE(int startLine)
        {
            mStartLine = -1;
            mEndLine = -1;
            mStartLine = startLine;
        }

        #endregion

        #region IA2LNode impl

        /// <summary>
        /// Marked XmlAttribute, so XML serialization writes the node type as an attribute rather
        /// than as a child element.
        /// </summary>
        [Description("The type of the ASAP2 node.")]
        [XmlAttribute]
        [Category("Data")]
        [ReadOnly(true)]
        public A2LType Type
        {
            get { return mType; }
            set { mType = value; }
        }

        [Category("Navigation")]
        [XmlIgnore]
        [Description("The first line in the original file.")]
        [DisplayName("First line")]
        public int StartLine
        {
            get { return mStartLine; }
        }

        [Category("Navigation")]
        [DisplayName("Last line")]
        [ReadOnly(true)]
        [Description("The last line in the original file.")]
        [XmlIgnore]
        public int EndLine
        {
            get { return mEndLine; }
            protected internal set { mEndLine = value; }
        }

        [Category("Data")]
        [ReadOnly(true)]
        [XmlIgnore]
        public virtual string Name
        {
            // The base name is just the enum text of Type; named subclasses are expected to
            // override it.
            get { return Type.ToString(); }
            // The setter discards the value, so assigning Name on a node that does not override it
            // has no effect.
            set {  }
        }

        [Description("This property may be used to bind any user reference to this instance.")]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        [Category("Navigation")]
        [XmlIgnore]
        public object Tag
        {
            // Excluded from XML and not carried over by the copy constructor, so user data bound
            // here stays with this one instance.
            get { return mTag; }
            set { mTag = value; }
        }

        [DefaultValue(A2LChangedType.None)]
        [XmlIgnore]
        [Description("Indicates if the node is created or changed in the object model.")]
        [Category("Navigation")]
        [ReadOnly(false)]
        public virtual A2LChangedType ChangedType
        {
            get { return mChangedType; }
            set
            {
                mChangedType = value;
                // The project is told the node Changed whatever value was assigned, even None.
                // getParent starts at Parent, so a node with no A2LPROJECT ancestor updates its
                // state silently.
                getParent<A2LPROJECT>()?.onModifiedUpward(A2LChangedType.Changed, this);
            }
        }

        [Description("The direct parent node within the ASAP2 hierarchy.")]
        [XmlIgnore]
        [Category("Navigation")]
        public A2LNODE Parent
        {
            get { return mParent; }
            // Only code inside this assembly or a subclass can re-parent a node; addChild and the
            // copy constructor are the paths shown here.
            protected internal set { mParent = value; }
        }

        [Description("The list of direct child node's within the ASAP2 hierarchy.")]
        [Category("Navigation")]
        [DefaultValue(null)]
        public List<A2LNODE> Childs
        {
            // The list is public and serialized. Replacing it wholesale does not update each
            // child's Parent and sends no change notification, unlike addChild.
            get { return mChilds; }
            set { mChilds = value; }
        }

        [Category("Navigation")]
        [XmlIgnore]
        public virtual bool IsInstanced
        {
            // The base reports false; subclasses that represent instances override it.
            get { return false; }
        }

        #endregion

        #region protected helper

        /// <summary>
        /// Returns the parsed value of T from text, using default(T), the zero value, when parsing
        /// fails. Relaxed settings accept any letter case, and Enum.TryParse also accepts numeric
        /// strings, so "3" gives the value 3 even when no member of T has that value.
        /// </summary>
        protected internal T parse2Enum<T>(string par, A2LParser parser, bool preventMsg = false) where T : struct
        {
            // StrictParsing on means ignoreCase is false; for example "Byte" then fails where a
            // member is spelled "BYTE". With StrictParsing off the same text parses.
            if (!Enum.TryParse(par, !Properties.Settings.Default.StrictParsing, out T t))
            {
                // preventMsg lets callers probe several enums or fall back quietly without
                // producing an error message per attempt; the returned value is still default(T).
                if (!preventMsg)
                    parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, string.Format(Properties.Resources.strInvalidEnum, par, typeof(T).Name)));
            }
            return t;
        }

        /// <summary>
        /// Appends childNode and sets its Parent. Neither duplicates nor the child's presence in
        /// another parent's list are checked, so adding the same node twice puts it in the list
        /// twice, and moving a node needs a prior removal from its old parent.
        /// </summary>
        public void addChild(A2LNODE childNode, bool setState = true)
        {
            // Creates the list on first use, matching the null-means-no-children rule the
            // navigation methods rely on.
            Childs = Childs ?? new List<A2LNODE>();
            Childs.Add(childNode);
            childNode.Parent = this;
            // create passes false, so nodes built while reading a file are neither marked Added
            // nor reported to the project.
            if (!setState) return;
            // This assignment already triggers one project notification, of kind Changed, through
            // the ChangedType setter; the next line then sends a second one of kind Added for the
            // same child.
            childNode.ChangedType = A2LChangedType.Added;
            // getParent starts at this node's Parent, so if this node is itself the A2LPROJECT,
            // this Added call finds no project (unless another project is above it). The Changed
            // notification above still reaches it, because it searches upward from the child.
            getParent<A2LPROJECT>()?.onModifiedUpward(A2LChangedType.Added, childNode);
        }

        /// <summary>
        /// Wraps an unknown keyword in an A2LUNSUPPORTEDNODE so the tree keeps it; attaching it to
        /// a parent is left to the caller.
        /// </summary>
        private static A2LNODE handleUnsupportedNode(A2LParser parser, A2LNODE parent, int line, string param)
        {
            var ret = new A2LUNSUPPORTEDNODE(line, param);
            // Directly under a ROOT node the fallback is returned without a message; anywhere else
            // an Info message names the parent's path, or "root" when there is no parent.
            if (parent != null && parent.Type == A2LType.ROOT)
                return ret;
            parser.onParserMessage(new
                ParserEventArgs(ret, MessageType.Info, string.Format(Properties.Resources.strCreateUnsupportedNode, parent == null ? "root" : parent.getContext('/'))));
            return ret;
        } 

        /// <summary>
        /// Builds the node for one keyword and appends it to parent without change marking. Partial
        /// mode maps keywords inside an IF_DATA block to protocol-specific classes; the normal path
        /// maps top-level ASAP2 keywords. Keywords that are unknown or have no matching class
        /// become unsupported nodes, so the result is never null.
        /// </summary>
        internal static A2LNODE create(A2LParser parser, A2LNODE parent, string param, int line, bool partialParser)
        {
            A2LNODE ret = null;
            // In partial mode parent must be an A2LIF_DATA or lie below one; when the keyword
            // parses as an A2LType and no such block exists, reading ifData.Name throws.
            if (partialParser)
            {
                var ifData = parent is A2LIF_DATA ? parent as A2LIF_DATA : parent.getParent<A2LIF_DATA>();
                // Uses the same relaxed-case rule as parse2Enum, unlike the normal path below,
                // which always matches case exactly.
                if (Enum.TryParse(param, !Properties.Settings.Default.StrictParsing, out A2LType t))
                {
                    // The IF_DATA name picks one of three families, and the same keyword can map
                    // to different classes. For example, CHECKSUM becomes A2LXCP_CHECKSUM under
                    // XCP, A2LCCP_CHECKSUM under ASAP1B_CCP and A2LKWP_CHECKSUM under
                    // ASAP1B_KWP2000.
                    bool isXcp = ifData.Name == A2LC_XCP || ifData.Name == A2LC_XCPPLUS;
                    bool isAsap1b_ccp = ifData.Name == A2LC_ASAP1B_CCP;
                    bool isAsap1b_kwp2000 = ifData.Name == A2LC_ASAP1B_KWP2000;
                    if (isXcp)
                        switch (t)
                        {
                            case A2LType.SEGMENT:
                                ret = new A2LXCP_SEGMENT(line) { Type = t };
                                break;
                            case A2LType.CHECKSUM:
                                ret = new A2LXCP_CHECKSUM(line) { Type = t };
                                break;
                            case A2LType.PAGE:
                                ret = new A2LXCP_PAGE(line) { Type = t };
                                break;
                            case A2LType.ADDRESS_MAPPING:
                                ret = new A2LXCP_ADDRESS_MAPPING(line) { Type = t };
                                break;
                            case A2LType.PAG:
                                ret = new A2LXCP_PAG(line) { Type = t };
                                break;
                            case A2LType.DAQ:
                                ret = new A2LXCP_DAQ(line) { Type = t };
                                break;
                            case A2LType.DAQ_LIST:
                                ret = new A2LXCP_DAQ_LIST(line) { Type = t };
                                break;
                            case A2LType.EVENT:
                                ret = new A2LXCP_EVENT(line) { Type = t };
                                break;
                            case A2LType.DAQ_EVENT:
                                ret = new A2LXCP_DAQ_EVENT(line) { Type = t };
                                break;
                            case A2LType.AVAILABLE_EVENT_LIST:
                            case A2LType.DEFAULT_EVENT_LIST:
                            case A2LType.CONSISTENCY_EVENT_LIST:
                                ret = new A2LXCP_EVENT_LIST(line) { Type = t };
                                break;
                            case A2LType.STIM:
                                ret = new A2LXCP_STIM(line) { Type = t };
                                break;
                            case A2LType.XCP_ON_TCP_IP:
                                ret = new A2LXCP_ON_TCP_IP(line) { Type = t };
                                break;
                            case A2LType.XCP_ON_UDP_IP:
                                ret = new A2LXCP_ON_UDP_IP(line) { Type = t };
                                break;
                            case A2LType.XCP_ON_CAN:
                                ret = new A2LXCP_ON_CAN(line) { Type = t };
                                break;
                            case A2LType.DAQ_LIST_CAN_ID:
                                ret = new A2LXCP_DAQ_LIST_CAN_ID(line) { Type = t };
                                break;
                            case A2LType.PROTOCOL_LAYER:
                                ret = new A2LXCP_PROTOCOL_LAYER(line) { Type = t };
                                break;
                            case A2LType.TIMESTAMP_SUPPORTED:
                                ret = new A2LXCP_TIMESTAMP_SUPPORTED(line) { Type = t };
                                break;
                            case A2LType.PGM:
                                ret = new A2LXCP_PGM(line) { Type = t };
                                break;
                            case A2LType.SECTOR:
                                ret = new A2LXCP_SECTOR(line) { Type = t };
                                break;
                            case A2LType.EVENT_CAN_ID_LIST:
                                ret = new A2LXCP_EVENT_CAN_ID_LIST(line) { Type = t };
                                break;
                            case A2LType.CAN_FD:
                                ret = new A2LXCP_CAN_FD(line) { Type = t };
                                break;

                            case A2LType.TIME_CORRELATION:
                                ret = new A2LXCP_TIME_CORRELATION(line) { Type = t };
                                break;
                            case A2LType.CLOCK:
                                ret = new A2LXCP_CLOCK(line) { Type = t };
                                break;
                            case A2LType.TIMESTAMP_CHARACTERIZATION:
                                ret = new A2LXCP_TIMESTAMP_CHARACTERIZATION(line) { Type = t };
                                break;
                            case A2LType.PREDEFINED:
                            case A2LType.ECU_STATES:
                                ret = new A2LXCP_NODE(line) { Type = t };
                                break;
                            case A2LType.ODT:
                                ret = new A2LXCP_ODT(line) { Type = t };
                                break;
                            case A2LType.STATE:
                                ret = new A2LXCP_ECU_STATES_STATE(line) { Type = t };
                                break;
                            case A2LType.MEMORY_ACCESS:
                                ret = new A2LXCP_ECU_STATES_MEMORY_ACCESS(line) { Type = t };
                                break;
                            case A2LType.ODT_ENTRY_SIZE_FACTOR_TABLE:
                                ret = new A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE(line) { Type = t };
                                break;
                            case A2LType.MIN_CYCLE_TIME:
                            case A2LType.CORE_LOAD_MAX:
                                ret = new A2LXCP_EVENT_MIN_CYCLE_TIME(line) { Type = t };
                                break;
                            case A2LType.BUFFER_RESERVE:
                            case A2LType.BUFFER_RESERVE_EVENT:
                                ret = new A2LXCP_BUFFER_RESERVE(line) { Type = t };
                                break;
                            case A2LType.DAQ_MEMORY_CONSUMPTION:
                                ret = new A2LXCP_DAQ_MEMORY_CONSUMPTION(line) { Type = t };
                                break;
                            case A2LType.DAQ_PACKED_MODE:
                                ret = new A2LXCP_EVENT_DAQ_PACKED_MODE(line) { Type = t };
                                break;
                            case A2LType.CPU_LOAD_CONSUMPTION_DAQ:
                            case A2LType.CPU_LOAD_CONSUMPTION_STIM:
                                ret = new A2LXCP_EVENT_CPU_LOAD_CONSUMPTION(line) { Type = t };
                                break;
                            case A2LType.CPU_LOAD_CONSUMPTION_QUEUE:
                            case A2LType.CPU_LOAD_CONSUMPTION_QUEUE_STIM:
                                ret = new A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE(line) { Type = t };
                                break;
                            case A2LType.CORE_LOAD_EP:
                                ret = new A2LXCP_CORE_LOAD(line) { Type = t };
                                break;

                            case A2LType.XCP_ON_USB:
                                ret = new A2LXCP_ON_USB(line) { Type = t };
                                break;
                            case A2LType.DAQ_LIST_USB_ENDPOINT:
                                ret = new A2LXCP_DAQ_LIST_USB_ENDPOINT(line) { Type = t };
                                break;
                            case A2LType.OUT_EP_CMD_STIM:
                                ret = new A2LXCP_OUT_EP_CMD_STIM(line) { Type = t };
                                break;
                            case A2LType.OUT_EP_ONLY_STIM:
                                ret = new A2LXCP_OUT_EP_ONLY_STIM(line) { Type = t };
                                break;
                            case A2LType.IN_EP_ONLY_DAQ:
                                ret = new A2LXCP_IN_EP_ONLY_DAQ(line) { Type = t };
                                break;
                            case A2LType.IN_EP_ONLY_EVSERV:
                                ret = new A2LXCP_IN_EP_ONLY_EVSERV(line) { Type = t };
                                break;
                            case A2LType.IN_EP_RESERR_DAQ_EVSERV:
                                ret = new A2LXCP_IN_EP_RESERR_DAQ_EVSERV(line) { Type = t };
                                break;

                            case A2LType.XCP_ON_SxI:
                                ret = new A2LXCP_ON_SxI(line) { Type = t };
                                break;
                            case A2LType.FRAMING:
                                ret = new A2LXCP_FRAMING(line) { Type = t };
                                break;

                            // A valid A2LType with no XCP class, such as TP_BLOB, falls back to an
                            // unsupported node; the same applies in the CCP and KWP2000 branches.
                            default:
                                ret = handleUnsupportedNode(parser, parent, line, param);
                                break;
                        }
                    else
                    if (isAsap1b_ccp)
                        switch (t)
                        {
                            case A2LType.TP_BLOB:
                                ret = new A2LCCP_TP_BLOB(line) { Type = t };
                                break;
                            case A2LType.DEFINED_PAGES:
                                ret = new A2LCCP_DEFINED_PAGES(line) { Type = t };
                                break;
                            case A2LType.CAN_PARAM:
                                ret = new A2LCCP_CAN_PARAM(line) { Type = t };
                                break;
                            case A2LType.CHECKSUM:
                                ret = new A2LCCP_CHECKSUM(line) { Type = t };
                                break;
                            case A2LType.CHECKSUM_PARAM:
                                ret = new A2LCCP_CHECKSUM_PARAM(line) { Type = t };
                                break;
                            case A2LType.SEED_KEY:
                                ret = new A2LCCP_SEED_KEY(line) { Type = t };
                                break;
                            case A2LType.SOURCE:
                                ret = new A2LCCP_SOURCE(line) { Type = t };
                                break;
                            case A2LType.RASTER:
                                ret = new A2LCCP_RASTER(line) { Type = t };
                                break;
                            case A2LType.EVENT_GROUP:
                                ret = new A2LCCP_EVENT_GROUP(line) { Type = t };
                                break;
                            case A2LType.QP_BLOB:
                                ret = new A2LCCP_QP_BLOB(line) { Type = t };
                                break;
                            default:
                                ret = handleUnsupportedNode(parser, parent, line, param);
                                break;
                        }
                    else
                    if (isAsap1b_kwp2000)
                        switch (t)
                        {
                            case A2LType.ROUTINE_PARA:
                                ret = new A2LKWP_ROUTINE_PARA(line) { Type = t };
                                break;
                            case A2LType.PAGE_SWITCH:
                                ret = new A2LKWP_PAGE_SWITCH(line) { Type = t };
                                break;
                            case A2LType.DIAG_BAUD:
                                ret = new A2LKWP_DIAG_BAUD(line) { Type = t };
                                break;
                            case A2LType.CHECKSUM:
                                ret = new A2LKWP_CHECKSUM(line) { Type = t };
                                break;
                            case A2LType.FLASH_COPY:
                                ret = new A2LKWP_FLASH_COPY(line) { Type = t };
                                break;
                            case A2LType.FLASH:
                                ret = new A2LKWP_FLASH(line) { Type = t };
                                break;
                            case A2LType.COPY:
                                ret = new A2LKWP_COPY(line) { Type = t };
                                break;
                            case A2LType.TIME_DEF:
                                ret = new A2LKWP_TIME_DEF(line) { Type = t };
                                break;
                            case A2LType.ADDRESS:
                                ret = new A2LKWP_ADDRESS(line) { Type = t };
                                break;
                            case A2LType.CAN:
                                ret = new A2LKWP_CAN(line) { Type = t };
                                break;
                            case A2LType.K_LINE:
                                ret = new A2LKWP_K_LINE(line) { Type = t };
                                break;
                            case A2LType.SOURCE:
                                ret = new A2LKWP_SOURCE(line) { Type = t };
                                break;
                            case A2LType.TP_BLOB:
                                ret = new A2LKWP_TP_BLOB(line) { Type = t };
                                break;
                            default:
                                ret = handleUnsupportedNode(parser, parent, line, param);
                                break;
                        }
                    else
                        ret = handleUnsupportedNode(parser, parent, line, param);
                }
                else
                    ret = handleUnsupportedNode(parser, parent, line, param);

                // The switches and fallbacks above always assign ret, so this second fallback is
                // only a guard.
                if (ret == null)
                    ret = handleUnsupportedNode(parser, parent, line, param);
                // Attached without state so that loading a file does not count as an edit. Nodes
                // from this path get Type only through the initializers above, not through the
                // assignment made in the normal path.
                parent.addChild(ret, false);
                return ret;
            }

            // Without the ignoreCase overload this match is case-sensitive whatever StrictParsing
            // says. As with every Enum.TryParse, numeric text also parses.
            if (Enum.TryParse(param, out A2LType type))
            {
                // Only the keywords listed here get dedicated classes. Any other valid A2LType
                // leaves ret null and becomes an unsupported node below.
                switch (type)
                {
                    case A2LType.MEASUREMENT:
                        ret = new A2LMEASUREMENT(line);
                        break;
                    case A2LType.CHARACTERISTIC:
                        ret = new A2LCHARACTERISTIC(line);
                        break;
                    case A2LType.ANNOTATION:
                        ret = new A2LANNOTATION(line);
                        break;
                    case A2LType.ANNOTATION_TEXT:
                        ret = new A2LANNOTATION_TEXT(line);
                        break;
                    case A2LType.AXIS_PTS:
                        ret = new A2LAXIS_PTS(line);
                        break;
                    case A2LType.AXIS_DESCR:
                        ret = new A2LAXIS_DESCR(line);
                        break;
                    case A2LType.RECORD_LAYOUT:
                        ret = new A2LRECORD_LAYOUT(line);
                        break;
                    case A2LType.FUNCTION:
                        ret = new A2LFUNCTION(line);
                        break;
                    case A2LType.UNIT:
                        ret = new A2LUNIT(line);
                        break;
                    case A2LType.DEF_CHARACTERISTIC:
                        ret = new A2LDEF_CHARACTERISTIC(line);
                        break;
                    case A2LType.REF_CHARACTERISTIC:
                        ret = new A2LREF_CHARACTERISTIC(line);
                        break;
                    case A2LType.REF_MEASUREMENT:
                        ret = new A2LREF_MEASUREMENT(line);
                        break;
                    case A2LType.REF_GROUP:
                        ret = new A2LREF_GROUP(line);
                        break;
                    case A2LType.IN_MEASUREMENT:
                        ret = new A2LIN_MEASUREMENT(line);
                        break;
                    case A2LType.OUT_MEASUREMENT:
                        ret = new A2LOUT_MEASUREMENT(line);
                        break;
                    case A2LType.LOC_MEASUREMENT:
                        ret = new A2LLOC_MEASUREMENT(line);
                        break;
                    case A2LType.SUB_FUNCTION:
                        ret = new A2LSUB_FUNCTION(line);
                        break;
                    case A2LType.COMPU_METHOD:
                        ret = new A2LCOMPU_METHOD(line);
                        break;
                    case A2LType.COMPU_VTAB:
                        ret = new A2LCOMPU_VTAB(line);
                        break;
                    case A2LType.COMPU_VTAB_RANGE:
                        ret = new A2LCOMPU_VTAB_RANGE(line);
                        break;
                    case A2LType.COMPU_TAB:
                        ret = new A2LCOMPU_TAB(line);
                        break;
                    case A2LType.MEMORY_LAYOUT:
                        ret = new A2LMEMORY_LAYOUT(line);
                        break;
                    case A2LType.CALIBRATION_METHOD:
                        ret = new A2LCALIBRATION_METHOD(line);
                        break;
                    case A2LType.CALIBRATION_HANDLE:
                        ret = new A2LCALIBRATION_HANDLE(line);
                        break;
                    case A2LType.MEMORY_SEGMENT:
                        ret = new A2LMEMORY_SEGMENT(line);
                        break;
                    case A2LType.PROJECT:
                        ret = new A2LPROJECT(line);
                        break;
                    case A2LType.HEADER:
                        ret = new A2LHEADER(line);
                        break;
                    case A2LType.MODULE:
                        ret = new A2LMODULE(line);
                        break;
                    case A2LType.A2ML:
                        ret = new A2LA2ML(line);
                        break;
                    case A2LType.MOD_PAR:
                        ret = new A2LMOD_PAR(line);
                        break;
                    case A2LType.MOD_COMMON:
                        ret = new A2LMOD_COMMON(line);
                        break;
                    case A2LType.DEPENDENT_CHARACTERISTIC:
                        ret = new A2LDEPENDENT_CHARACTERISTIC(line);
                        break;
                    case A2LType.VIRTUAL_CHARACTERISTIC:
                        ret = new A2LVIRTUAL_CHARACTERISTIC(line);
                        break;
                    case A2LType.VIRTUAL:
                        ret = new A2LVIRTUAL(line);
                        break;
                    case A2LType.VAR_CRITERION:
                        ret = new A2LVAR_CRITERION(line);
                        break;
                    case A2LType.VAR_CHARACTERISTIC:
                        ret = new A2LVAR_CHARACTERISTIC(line);
                        break;
                    case A2LType.VAR_ADDRESS:
                        ret = new A2LVAR_ADDRESS(line);
                        break;
                    case A2LType.VAR_FORBIDDEN_COMB:
                        ret = new A2LVAR_FORBIDDEN_COMB(line);
                        break;
                    case A2LType.USER_RIGHTS:
                        ret = new A2LUSER_RIGHTS(line);
                        break;
                    case A2LType.GROUP:
                        ret = new A2LGROUP(line);
                        break;
                    case A2LType.SUB_GROUP:
                        ret = new A2LSUB_GROUP(line);
                        break;
                    case A2LType.FUNCTION_LIST:
                        ret = new A2LFUNCTION_LIST(line);
                        break;
                    case A2LType.FORMULA:
                        ret = new A2LFORMULA(line);
                        break;
                    case A2LType.FIX_AXIS_PAR_LIST:
                        ret = new A2LFIX_AXIS_PAR_LIST(line);
                        break;
                    case A2LType.FRAME:
                        ret = new A2LFRAME(line);
                        break;
                    case A2LType.BIT_OPERATION:
                        ret = new A2LBIT_OPERATION(line);
                        break;
                    case A2LType.VARIANT_CODING:
                        ret = new A2LVARIANT_CODING(line);
                        break;
                    case A2LType.IF_DATA:
                        ret = new A2LIF_DATA(line);
                        break;
                    case A2LType.TYPEDEF_STRUCTURE:
                        ret = new A2LTYPEDEF_STRUCTURE(line);
                        break;
                    case A2LType.STRUCTURE_COMPONENT:
                        ret = new A2LSTRUCTURE_COMPONENT(line);
                        break;
                    case A2LType.TYPEDEF_BLOB:
                        ret = new A2LTYPEDEF_BLOB(line);
                        break;
                    case A2LType.TYPEDEF_MEASUREMENT:
                        ret = new A2LTYPEDEF_MEASUREMENT(line);
                        break;
                    case A2LType.TYPEDEF_AXIS:
                        ret = new A2LTYPEDEF_AXIS(line);
                        break;
                    case A2LType.TYPEDEF_CHARACTERISTIC:
                        ret = new A2LTYPEDEF_CHARACTERISTIC(line);
                        break;
                    case A2LType.BLOB:
                        ret = new A2LBLOB(line);
                        break;
                    case A2LType.INSTANCE:
                        ret = new A2LINSTANCE(line);
                        break;
                    case A2LType.OVERWRITE:
                        ret = new A2LOVERWRITE(line);
                        break;
                    case A2LType.TRANSFORMER:
                        ret = new A2LTRANSFORMER(line);
                        break;
                    case A2LType.TRANSFORMER_IN_OBJECTS:
                        ret = new A2LTRANSFORMER_IN_OBJECTS(line);
                        break;
                    case A2LType.TRANSFORMER_OUT_OBJECTS:
                        ret = new A2LTRANSFORMER_OUT_OBJECTS(line);
                        break;
                    case A2LType.AR_COMPONENT:
                        ret = new A2LAR_COMPONENT(line);
                        break;
                }
            }

            if (ret == null)
                ret = handleUnsupportedNode(parser, parent, line, param);
            // Runs for every node of this path, including unsupported ones. When TryParse failed,
            // type holds A2LType's zero value.
            ret.Type = type;

            // Unlike partial mode, a null parent is allowed here, and the node is then returned
            // unattached.
            if (parent != null)
                parent.addChild(ret, false);
            return ret;
        }

        #endregion

        #region children functions and properties

        /// <summary>
        /// Shorthand for the overload below with an ordinal, case-sensitive comparison.
        /// </summary>
        public T findNode<T>(string name) where T : A2LNODE
        {
            return findNode<T>(name, StringComparison.Ordinal);
        }

        /// <summary>
        /// Returns the deepest node whose inclusive line range [StartLine, EndLine] contains line.
        /// A node that contains the line but has children returns null, not itself, when none of
        /// its children covers that line, such as the node's own opening line.
        /// </summary>
        public A2LNODE findNode(int line)
        {
            // A node with no source position (-1) or an unset EndLine never matches, so nodes
            // added or copied after parsing are invisible to this search.
            if (StartLine < 0 || line < StartLine
                || line > EndLine) return null;
            // A leaf whose range contains the line is the answer.
            if (Childs == null) return this;
            foreach (A2LNODE n in Childs)
            {
                A2LNODE node = n.findNode(line);
                if (node != null)
                    return node;
            }
            return null;
        }

        /// <summary>
        /// Checks this node first, then all descendants in depth-first pre-order, and returns the
        /// first node of type T whose Name equals name under the given comparison.
        /// </summary>
        public T findNode<T>(string name, StringComparison comparison) where T : A2LNODE
        {
            if (this is T && Name.Equals(name, comparison))
                return this as T;
            // enumChildNodes already descends through the whole subtree, so no recursive call is
            // needed here.
            foreach (T n in enumChildNodes<T>())
                if (n.Name.Equals(name, comparison))
                    return n;
            return null;
        }

        /// <summary>
        /// Returns the first child of type T. With recursive set, the search is depth-first: a
        /// child's whole subtree is searched before its next sibling is looked at.
        /// </summary>
        public T getNode<T>(bool recursive = false) where T : A2LNODE
        {
            if (Childs == null)
                return null;
            for (int i = 0; i < Childs.Count; i++)
            {
                A2LNODE child = Childs[i];
                if (child is T)
                    return (T)child;
                // The subtree of a child is searched only when the child itself is not a T.
                if (recursive)
                {
                    T childNode = child.getNode<T>(recursive);
                    if (childNode != null)
                        return childNode;
                }
            }
            return null;
        }

        /// <summary>
        /// Collects matching nodes in pre-order. Without recursive, only direct children are
        /// checked.
        /// </summary>
        public List<T> getNodeList<T>(bool recursive = false) where T : A2LNODE
        {
            var childList = new List<T>();
            if (Childs == null) return childList;
            for (int i = 0; i < Childs.Count; i++)
            {
                A2LNODE child = Childs[i];
                if (child is T)
                    childList.Add((T)child);
                // Descends into every child, including ones that matched, so nested T nodes all
                // appear, each parent before its descendants.
                if (recursive)
                    childList.AddRange(child.getNodeList<T>(recursive));
            }
            return childList;
        }

        /// <summary>
        /// Lazily yields every descendant of type T in depth-first pre-order, always recursively
        /// and never including this node. Because it enumerates the live child lists, adding or
        /// removing children during enumeration makes the List enumerator throw.
        /// </summary>
        public IEnumerable<T> enumChildNodes<T>() where T : A2LNODE
        {
            if (Childs == null) yield break;
            foreach (var node in Childs)
            {
                if (node is T)
                    yield return node as T;

                // Recurses into each child whether or not it matched T.
                foreach (var child in node.enumChildNodes<T>())
                    yield return child;
            }
        }

        /// <summary>
        /// Walks up from Parent, so this node itself is never returned even when it is a T. The
        /// result is null when no ancestor matches.
        /// </summary>
        public T getParent<T>() where T : A2LNODE
        {
            A2LNODE node = Parent;
            while (node != null && !(node is T))
                node = node.Parent;
            return node as T;
        } 

        #endregion

        #region calculated properties

        /// <summary>
        /// Orders nodes by the Address of A2LCONVERSION_REF nodes in ascending unsigned order. For
        /// example, a node at address 0x1000 sorts before one at 0x2000, and both sort before any
        /// other kind of node.
        /// </summary>
        public static int sortByAddress(A2LNODE x, A2LNODE y)
        {
            if (x == y) return 0;
            // Nodes without an address get uint.MaxValue, which places them last; two such nodes
            // compare as equal.
            uint xa = uint.MaxValue;
            uint ya = uint.MaxValue;
            if (x is A2LCONVERSION_REF)
                xa = ((A2LCONVERSION_REF)x).Address;
            if (y is A2LCONVERSION_REF)
                ya = ((A2LCONVERSION_REF)y).Address;
            return xa.CompareTo(ya);
        }

        /// <summary>
        /// Compares names ignoring case, so "abc" and "ABC" are equal and "abc" sorts before "ABD".
        /// </summary>
        public static int sortByName(A2LNODE x, A2LNODE y)
        {
            // AXIS_DESCR nodes compare equal to every node, so this comparer imposes no order on
            // them.
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;//do not sort
            return string.Compare(x.Name, y.Name, ignoreCase: true);
        }

        /// <summary>
        /// Orders first by the numeric value of the A2LType enum, then by CharType among
        /// characteristics, then by name via sortByName.
        /// </summary>
        public static int sortByTypeAndName(A2LNODE x, A2LNODE y)
        {
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;//do not sort
            // For example, if MEASUREMENT has a lower enum value than CHARACTERISTIC, every
            // measurement sorts before every characteristic whatever their names.
            int comp = x.Type.CompareTo(y.Type);
            if (comp != 0)
                return comp;
            if (x.Type == A2LType.CHARACTERISTIC && x.Type == A2LType.CHARACTERISTIC)
            {
                A2LCHARACTERISTIC xt = (A2LCHARACTERISTIC)x;
                A2LCHARACTERISTIC yt = (A2LCHARACTERISTIC)y;
                comp = xt.CharType.CompareTo(yt.CharType);
                if (comp != 0)
                    return comp;
            }
            // The AXIS_DESCR check inside sortByName cannot fire here, because such pairs already
            // returned 0 above.
            return sortByName(x, y);
        }

        /// <summary>
        /// Orders by address as in sortByAddress, breaking ties and ordering all address-less nodes
        /// by name.
        /// </summary>
        public static int sortByAddressAndName(A2LNODE x, A2LNODE y)
        {
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;//do not sort
            int comp = sortByAddress(x, y);
            if (comp != 0)
                return comp;
            return sortByName(x, y);
        }

        /// <summary>
        /// Resolves a conversion name to a compu method and never yields null. A missing name gives
        /// the default method, and a name that is not in the dictionary gives the error method, so
        /// callers can tell "no conversion" apart from "unknown conversion".
        /// </summary>
        protected static void getCompuMethod(IDictionary<string, A2LCOMPU_METHOD> compuMethodDict, string conversionName, out A2LCOMPU_METHOD compuMethod)
        {
            // No dictionary lookup happens on this path, so compuMethodDict may be null only when
            // conversionName is empty or NO_COMPU_METHOD.
            if (string.IsNullOrEmpty(conversionName) || conversionName == NoCompuMethod)
            {
                compuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
                return;
            }
            // Matching follows the dictionary's own key comparer, so its case rules depend on how
            // the caller built it.
            compuMethodDict.TryGetValue(conversionName, out compuMethod);
            if (compuMethod == null)
                compuMethod = A2LCOMPU_METHOD.mErrorCompuMethod;
        } 

        /// <summary>
        /// Appends at most 1024 characters of text and adds the trim marker when more existed. For
        /// example, 1500 characters become 1024 plus "...", 1027 in total; exactly 1024 characters
        /// are appended with no marker. Null or empty text appends nothing.
        /// </summary>
        protected static void addMaxText(StringBuilder sb, string text)
        {
            if (string.IsNullOrEmpty(text)) return;
            string trimmed = text;
            sb.Append(text.Substring(0, Math.Min(trimmed.Length, 1024)));
            if (trimmed.Length > 1024)
                sb.Append(mTrimStr);
        }

        /// <summary>
        /// Builds tooltip-style text from the description, the project's additive description, the
        /// first annotation's label and text, the containing memory segment and, optionally, the
        /// Tag. Each section starts with one or two newlines. The result is then cut after maxLines
        /// newline characters.
        /// </summary>
        protected string getDescriptionAndAnnotation(string description, bool addUserObjects, int maxLines)
        {
            var sb = new StringBuilder();
            try
            {
                // The description is trimmed before use, so whitespace-only text adds nothing.
                string trimDesc = string.IsNullOrEmpty(description) ? string.Empty : description.Trim();
                if (!string.IsNullOrEmpty(trimDesc))
                    sb.Append("\n" + trimDesc);
                // The additive description is only available for nodes placed under an A2LPROJECT.
                A2LPROJECT project = getParent<A2LPROJECT>();
                if (project != null)
                {
                    string text = project.getAdditiveDescription(this);
                    if (!string.IsNullOrEmpty(text))
                        sb.Append("\n\n" + text);
                }
                // Only the first ANNOTATION among the direct children and the first
                // ANNOTATION_TEXT inside it contribute; any further annotations are ignored.
                A2LANNOTATION annotation = getNode<A2LANNOTATION>(false);
                if (annotation != null)
                {
                    if (!string.IsNullOrEmpty(annotation.Label))
                    {
                        string trimLabel = annotation.Label;
                        sb.Append("\n\n" + Properties.Resources.strAnnotationLabel + "\n");
                        addMaxText(sb, trimLabel);
                    }
                    A2LANNOTATION_TEXT annotationText = annotation.getNode<A2LANNOTATION_TEXT>(false);
                    if (annotationText != null)
                    {
                        // The text is passed through getTrimmedText with 80 before addMaxText
                        // applies its own 1024-character cap.
                        string trimText = annotationText.Text.getTrimmedText(80);
                        if (!string.IsNullOrEmpty(trimText))
                        {
                            sb.Append("\n\n" + Properties.Resources.strAnnotationText + "\n");
                            addMaxText(sb, trimText);
                        }
                    }
                }

                // Only record-layout references have a memory segment; the section is skipped when
                // getMemorySegment gives null.
                if (this is A2LRECORD_LAYOUT_REF rlreference)
                {
                    IA2LMemory mem = rlreference.getMemorySegment();
                    if (mem != null)
                        sb.Append("\n\nContained in:\n" + mem.toUserDescriptrion());
                }

                // Without a Tag there is no Userdata section at all. A Tag whose ToString is empty
                // prints "not available" instead.
                if (addUserObjects && Tag != null)
                {
                    string userTag = Tag.ToString();
                    if (string.IsNullOrEmpty(userTag))
                        sb.Append("\n\nUserdata: not available");
                    else
                    {
                        sb.Append("\n\nUserdata:\n");
                        addMaxText(sb, userTag);
                    }
                }

                // Counts newline characters: if fewer than maxLines exist, the whole text is
                // returned. For example, with maxLines 3 and "\nA\n\nB\nC" (newlines at 0, 2, 3
                // and 5), the third newline is at 3, so the text becomes "\nA\n\n..." Because most
                // sections start with a newline, the lines counted include empty ones.
                string result = sb.ToString();
                int lastIndex = -1;
                int i = 0;
                for (; i < maxLines; i++)
                {
                    int index = result.IndexOf('\n', lastIndex + 1);
                    if (index == -1)
                        break;
                    lastIndex = index;
                }
                // With maxLines 0 the loop never runs, i equals maxLines, and the text is cut to
                // length 0, so only "..." comes back.
                if (i < maxLines)
                    return result;
                // Keeps everything up to and including the last counted newline, so the marker
                // starts a new line.
                sb.Length = lastIndex + 1;
                sb.Append(mTrimStr);
            }
            catch { }
            // If any step above throws, the empty catch returns whatever had been appended up to
            // that point, which may be a partial text.
            return sb.ToString();
        }

        #endregion

        #region root functions and properties

        /// <summary>
        /// Counts ancestors: a parentless node has depth 0, its children 1, and so on.
        /// getWriteIndentation relies on this count.
        /// </summary>
        public int getNodeDepth()
        {
            A2LNODE parent = Parent;
            int depth = 0;
            while (parent != null)
            {
                parent = parent.Parent;
                ++depth;
            }
            return depth;
        }

        /// <summary>
        /// The base has no referenced nodes and returns null rather than an empty array, so callers
        /// must check for null.
        /// </summary>
        public virtual A2LNODE[] getRefNodes()
        {
            return null;
        }

        /// <summary>
        /// Also null in the base; subclasses that take part in function references override it.
        /// </summary>
        public virtual A2LREFBASE[] getRefFunctions()
        {
            return null;
        }

        /// <summary>
        /// Joins the names from the root down to this node with the given delimiter.
        /// </summary>
        public string getContext(char delimiter)
        {
            var sb = new StringBuilder();
            A2LNODE node = this;
            while (node != null)
            {
                // Prepending each name while walking up puts the root first, for example
                // "PROJ/MOD/rpm/" for a three-level path.
                sb.Insert(0, node.Name + delimiter);
                node = node.Parent;
            }
            // Removes the single trailing delimiter left by the loop; the builder always holds at
            // least this node's name and delimiter.
            if (sb.Length > 0)
                sb.Remove(sb.Length - 1, 1);
            return sb.ToString();
        }

        #endregion

        /// <summary>
        /// Returns each distinct runtime type found anywhere below this node, not counting this
        /// node itself. The order follows HashSet enumeration, which is not specified.
        /// </summary>
        internal Type[] getChildrenTypes()
        {
            var types = new HashSet<Type>();
            foreach (var node in enumChildNodes<A2LNODE>())
                types.Add(node.GetType());
            var ret = new Type[types.Count];
            types.CopyTo(ret, 0);
            return ret;
        }

        /// <summary>
        /// Emits one indent unit per level below the top (depth minus one), plus one more when
        /// indentAtStart is set. For example, depth 3 with spaces and indentAtStart gives 3 units,
        /// 6 spaces; depth 0 and depth 1 give none without the extra unit.
        /// </summary>
        internal static string getWriteIndentation(A2LNODE node, bool indentAtStart)
        {
            var ret = new StringBuilder();
            // The WriterIndent setting chooses between two spaces and a tab per indent unit.
            var indentString = Properties.Settings.Default.WriterIndent == WriterIndents.Space ? "  " : "\t";
            if (indentAtStart)
                ret.Append(indentString);

            for (var i = node.getNodeDepth() - 1; i >= 0; i--)
                ret.Append(indentString);

            return ret.ToString();
        }

        /// <summary>
        /// Detaches node from its parent and, for named nodes directly under an A2LMODULE, removes
        /// it from the project lookups and from every function and group reference list. It returns
        /// whether the parent's list actually contained the node.
        /// </summary>
        public static bool deleteFromModel(A2LNODE node)
        {
            // A null node or a node without a parent gives false; the checks below then return
            // false without touching the project.
            bool removed = node?.Parent?.Childs.Remove(node) == true;
            // List.Remove leaves Parent set, so the node can still find its project to report the
            // removal.
            if (removed)
                node.getParent<A2LPROJECT>()?.onModifiedUpward(A2LChangedType.Removed, node);

            // The cleanup below runs only for named nodes whose Parent is a module, and it runs
            // even when Remove returned false.
            if (!(node is A2LNAMEDNODE named) || !(node.Parent is A2LMODULE module))
                return removed;
            // The module must lie under an A2LPROJECT, because project is dereferenced without a
            // null check below.
            A2LPROJECT project = module.getParent<A2LPROJECT>();

            switch (named.Type)
            {
                // Removing a measurement clears the input quantity of every axis description that
                // points to it, whether in a characteristic or on an AXIS_PTS, so no reference to
                // the deleted object remains.
                case A2LType.MEASUREMENT:
                    project.MeasDict.Remove(named.Name);
                    foreach (var node2 in project.CharDict.Values)
                    {
                        if (node2 is A2LCHARACTERISTIC ch)
                        {
                            // Only axis descriptions that are direct children of a characteristic
                            // are checked here.
                            foreach (A2LAXIS_DESCR child in ch.getNodeList<A2LAXIS_DESCR>(false))
                                if (child.RefMeasurement == node)
                                    child.InputQuantity = null;
                        }
                        else
                        if (node2 is A2LAXIS_PTS ap)
                        {
                            if (ap.RefMeasurement == node)
                                ap.InputQuantity = null;
                        }
                    }
                    break;
                // Deleting axis points also deletes every characteristic, among those picked by
                // the CharType filter, that has an axis description naming these axis points in
                // AxisPtsRef, through a recursive call.
                case A2LType.AXIS_PTS:
                    project.CharDict.Remove(named.Name);
                    // ToList takes a snapshot because the recursive delete removes entries from
                    // CharDict, which would otherwise break the enumeration of the dictionary's
                    // values.
                    foreach (A2LRECORD_LAYOUT_REF n2 in project.CharDict.Values.Where(x => x is A2LCHARACTERISTIC cx && (int)cx.CharType >= 8).ToList())
                    {
                        foreach (A2LAXIS_DESCR child in n2.enumChildNodes<A2LAXIS_DESCR>())
                        {
                            if (child.AxisPtsRef == node.Name)
                            {
                                // The recursive call runs the full cleanup for the dependent
                                // characteristic, including its removal from function and group
                                // reference lists.
                                deleteFromModel(n2);
                                // Stops scanning this characteristic's axis descriptions at once,
                                // since it has just been deleted and one match is enough.
                                break;
                            }
                        }
                    }
                    break;
                // Every characteristic is removed from CharDict, but only a CURVE can be the
                // target of a CurveAxisRef, so only then are such references cleared.
                case A2LType.CHARACTERISTIC:
                    project.CharDict.Remove(named.Name);
                    if (((A2LCHARACTERISTIC)node).CharType == CHAR_TYPE.CURVE)
                    {
                        foreach (A2LRECORD_LAYOUT_REF n2 in project.CharDict.Values)
                        {
                            if (n2 is A2LCHARACTERISTIC ch)
                                foreach (A2LAXIS_DESCR child in ch.getNodeList<A2LAXIS_DESCR>(false))
                                {
                                    if (child.RefCurveAxisRef == node)
                                        child.CurveAxisRef = null;
                                }
                        }
                    }
                    break;
            }

            // Function and group reference lists are cleaned for every named module-level node
            // type, not only the three cases handled above.
            foreach (A2LREFBASE ref1 in project.FuncDict.Values)
                foreach (A2LREFERENCE n2 in ref1.enumChildNodes<A2LREFERENCE>())
                    n2.deleteNode(named);

            foreach (A2LREFBASE ref1 in project.GroupDict.Values)
                foreach (A2LREFERENCE n2 in ref1.enumChildNodes<A2LREFERENCE>())
                    n2.deleteNode(named);

            // The result reflects only the removal from the parent's list; the dictionary and
            // reference cleanup has no effect on it.
            return removed;
        }

    }
}
