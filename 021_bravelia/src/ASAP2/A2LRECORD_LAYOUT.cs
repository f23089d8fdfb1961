/*
 * Parses one ASAP2 RECORD_LAYOUT block into typed layout descriptors and serves them to the rest
 * of the model. parseInternal walks the token list, dispatches on each keyword's first six
 * characters, and stores one descriptor per keyword, either in per-axis arrays indexed X=0 to _5=4
 * by paramToInt or in single slots, while parseLayoutPos checks that positions keep rising.
 * LayoutEntries later flattens every filled slot into one list sorted by position and caches it on
 * first read. Alignments resolve lazily from a local override or from the module's MOD_COMMON
 * node, and GetAlignment maps a data type onto that array. getRefNodes and getRefFunctions search
 * the project dictionaries for nodes that point at this layout.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Windows.Forms.Design;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class A2LRECORD_LAYOUT : A2LNAMEDNODE
    {
        #region ItemLayoutDesc

        /// <summary>
        /// Common base of all layout entries: every entry has a keyword name, a position inside the
        /// record, a data type and an optional axis index. Subclasses add the keyword-specific
        /// parameters and supply ToString, which the property grid shows when the entry is
        /// collapsed.
        /// </summary>
        public abstract class ItemLayoutDesc
        {
            #region Members

            private string _name;
            private int _position;
            private DATA_TYPE _dataType;
            /// <summary>
            /// Stays -1 for entries that belong to no axis, such as FNC_VALUES, IDENTIFICATION or
            /// RESERVED; otherwise it is 0 to 4 as returned by paramToInt.
            /// </summary>
            private int _axisIdx = -1;

            #endregion

            #region Con-/Destructors

            /// <summary>
            /// Protected internal, so only subclasses and this assembly construct entries; every
            /// public subclass constructor ends up here.
            /// </summary>
            protected internal ItemLayoutDesc(string name, int position, DATA_TYPE dataType, int axisIdx = -1)
            {
                Name = name;
                Position = position;
                DataType = dataType;
                AxisIdx = axisIdx;
            }

            #endregion

            #region Properties

            [XmlAttribute]
            public string Name { get => _name; set => _name = value; }
            [XmlAttribute]
            public int Position { get => _position; set => _position = value; }
            [XmlAttribute]
            public DATA_TYPE DataType { get => _dataType; set => _dataType = value; }
            /// <summary>
            /// With DefaultValue(-1) the XmlSerializer leaves the attribute out for entries without
            /// an axis, and a missing attribute reads back as -1.
            /// </summary>
            [XmlAttribute, DefaultValue(-1)]
            public int AxisIdx { get => _axisIdx; set => _axisIdx = value; }

            #endregion

            #region Methods

            public abstract override string ToString();

            /// <summary>
            /// Compares name, position and data type only; AxisIdx is not part of the comparison. A
            /// null argument returns false, which lets the subclass overloads call this first
            /// without a separate null check.
            /// </summary>
            protected internal bool Equals(ItemLayoutDesc y)
            {
                return y != null && Name == y.Name && Position == y.Position && DataType == y.DataType;
            }

            #endregion
        }

        /// <summary>
        /// Entry for the FNC_VALUES keyword; its name is fixed to "FNC_VALUES" and it never carries
        /// an axis index.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class FncValuesLayoutDesc : ItemLayoutDesc
        {
            #region Members

            private INDEX_MODE indexMode;
            private ADDR_TYPE adressType;

            #endregion

            #region Con-/Destructors

            public FncValuesLayoutDesc(int position, DATA_TYPE dataType, INDEX_MODE indexMode, ADDR_TYPE adressType)
                : base("FNC_VALUES", position, dataType, -1)
            {
                IndexMode = indexMode;
                AdressType = adressType;
            }

            #endregion

            #region Properties

            [XmlAttribute]
            public INDEX_MODE IndexMode { get => indexMode; set => indexMode = value; }
            [XmlAttribute]
            public ADDR_TYPE AdressType { get => adressType; set => adressType = value; }

            #endregion

            #region Methods

            /// <summary>
            /// Casting y to the base type picks the base overload instead of recursing into this
            /// one; if that check fails, including for null, the subclass fields are never read.
            /// </summary>
            internal bool Equals(FncValuesLayoutDesc y)
            {
                if (!Equals((ItemLayoutDesc)y))
                    return false;
                return IndexMode == y.IndexMode && AdressType == y.AdressType;
            }

            public override string ToString()
            {
                return $"{Name} {Position} {DataType} {IndexMode} {AdressType}";
            }

            #endregion

        }

        /// <summary>
        /// Entry for the AXIS_PTS_x keywords; it is left unsealed because AxisRescaleLayoutDesc
        /// extends it with the maximum number of rescale pairs.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public class AxisPtsLayoutDesc : ItemLayoutDesc
        {
            #region Members

            private INDEX_ORDER indexOrder;
            private ADDR_TYPE adressType;

            #endregion

            #region Con-/Destructors

            /// <summary>
            /// name is the full keyword (for example "AXIS_PTS_Y") and axisIdx the slot paramToInt
            /// derived from its last character (1 for Y).
            /// </summary>
            public AxisPtsLayoutDesc(string name, int position, DATA_TYPE dataType, INDEX_ORDER indexOrder, ADDR_TYPE adressType, int axisIdx)
                : base(name, position, dataType, axisIdx)
            {
                IndexOrder = indexOrder;
                AdressType = adressType;
            }

            #endregion

            #region Properties

            [XmlAttribute]
            public INDEX_ORDER IndexOrder { get => indexOrder; set => indexOrder = value; }
            [XmlAttribute]
            public ADDR_TYPE AdressType { get => adressType; set => adressType = value; }

            #endregion

            #region Methods

            /// <summary>
            /// Base fields are checked first through the ItemLayoutDesc overload, then index order
            /// and address type.
            /// </summary>
            internal bool Equals(AxisPtsLayoutDesc y)
            {
                if (!Equals((ItemLayoutDesc)y))
                    return false;
                return IndexOrder == y.IndexOrder && AdressType == y.AdressType;
            }

            public override string ToString()
            {
                return $"{Name} {Position} {DataType} {IndexOrder} {AdressType}";
            }

            #endregion
        }

        [TypeConverter(typeof(ExpandableObjectConverter)), DefaultValue(null)]
        public sealed class AxisRescaleLayoutDesc : AxisPtsLayoutDesc
        {
            private int maxNoRescalePairs;

            /// <summary>
            /// The name is always "AXIS_RESCALE_X", whatever axisIdx the parser passes in.
            /// </summary>
            public AxisRescaleLayoutDesc(int position, DATA_TYPE dataType, int maxNoRescalePairs, INDEX_ORDER indexOrder, ADDR_TYPE adressType, int axisIdx)
                : base("AXIS_RESCALE_X", position, dataType, indexOrder, adressType, axisIdx)
            {
                MaxNoRescalePairs = maxNoRescalePairs;
            }
            [XmlAttribute]
            public int MaxNoRescalePairs { get => maxNoRescalePairs; set => maxNoRescalePairs = value; }

            /// <summary>
            /// Chains to the AxisPtsLayoutDesc overload, so name, position, type, index order and
            /// address type must all match before the pair count is compared.
            /// </summary>
            internal bool Equals(AxisRescaleLayoutDesc y)
            {
                if (!Equals((AxisPtsLayoutDesc)y))
                    return false;
                return MaxNoRescalePairs == y.MaxNoRescalePairs;
            }

            public override string ToString()
            {
                return $"{Name} {Position} {DataType} {MaxNoRescalePairs} {IndexOrder} {AdressType}";
            }
        }

        /// <summary>
        /// Entry type for every keyword that carries only a position and a data type (NO_AXIS_PTS,
        /// SRC_ADDR, OFFSET, DIST_OP, RIP_ADDR, SHIFT_OP, NO_RESCALE, IDENTIFICATION) and, through
        /// the second constructor, for RESERVED.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter)), DefaultValue(null)]
        public sealed class NoAxisPtsLayoutDesc : ItemLayoutDesc
        {
            /// <summary>
            /// axisIdx defaults to -1 for the keywords that are not tied to an axis, such as
            /// IDENTIFICATION and RIP_ADDR_W.
            /// </summary>
            public NoAxisPtsLayoutDesc(string name, int position, DATA_TYPE dataType, int axisIdx = -1)
                : base(name, position, dataType, axisIdx)
            {
            }

            // constructor for reserved
            public NoAxisPtsLayoutDesc(int position, DATA_SIZE dataSize)
                : base("RESERVED", position, DATA_TYPE.UBYTE, -1)
            {

                // A RESERVED entry only knows a size, so it is stored as the matching unsigned
                // type: WORD becomes UWORD, LONG becomes ULONG, and BYTE or any other size keeps
                // the UBYTE set by the base call.
                switch (dataSize)
                {
                    case DATA_SIZE.BYTE:
                        DataType = DATA_TYPE.UBYTE;
                        break;
                    case DATA_SIZE.WORD:
                        DataType = DATA_TYPE.UWORD;
                        break;
                    case DATA_SIZE.LONG:
                        DataType = DATA_TYPE.ULONG;
                        break;
                }
            }

            /// <summary>
            /// Derived back from DataType rather than stored; FLOAT32_IEEE counts as LONG because
            /// it is four bytes wide. A type with no mapping, for example a 64-bit one, throws
            /// NotSupportedException when the getter runs.
            /// </summary>
            [XmlAttribute]
            public DATA_SIZE DataSize
            {
                get
                {
                    switch (DataType)
                    {
                        case DATA_TYPE.UBYTE:
                        case DATA_TYPE.SBYTE:
                            return DATA_SIZE.BYTE;
                        case DATA_TYPE.UWORD:
                        case DATA_TYPE.SWORD:
                            return DATA_SIZE.WORD;
                        case DATA_TYPE.ULONG:
                        case DATA_TYPE.SLONG:
                        case DATA_TYPE.FLOAT32_IEEE:
                            return DATA_SIZE.LONG;
                        default:
                            throw new NotSupportedException(DataType.ToString());
                    }
                }
            }

            public override string ToString()
            {
                // RESERVED entries print their size, which is how the keyword states them, while
                // all other entries print the data type.
                if (Name != "RESERVED")
                    return $"{Name} {Position} {DataType}";
                else
                    return $"{Name} {Position} {DataSize}";
            }
        }

        #endregion

        #region Members

        /// <summary>
        /// Cache for the Alignments getter; null means it has not been resolved yet or the setter
        /// has just cleared it.
        /// </summary>
        private int[] _alignments;
        /// <summary>
        /// Shared empty fallback used when no MOD_COMMON node supplies alignments; it has no
        /// elements, so GetAlignment cannot index it.
        /// </summary>
        private static readonly int[] emptyInts = new int[0];
        /// <summary>
        /// Cache for LayoutEntries, built on first read and not rebuilt afterwards.
        /// </summary>
        private List<ItemLayoutDesc> _entries;
        /// <summary>
        /// Local alignment override read from ALIGNMENT keywords of this layout; null while the
        /// layout inherits the module defaults.
        /// </summary>
        private int[] _alignments_;
        private FncValuesLayoutDesc _fncValues;
        /// <summary>
        /// The per-axis arrays here and below have five slots indexed by paramToInt (X=0, Y=1, Z=2,
        /// _4=3, _5=4); a null slot means the keyword did not occur.
        /// </summary>
        private AxisPtsLayoutDesc[] _axisPts = new AxisPtsLayoutDesc[5];
        private NoAxisPtsLayoutDesc[] _noAxisPts = new NoAxisPtsLayoutDesc[5];
        /// <summary>
        /// -1 in a slot means no FIX_NO keyword set a fixed point count for that axis.
        /// </summary>
        private int[] _fixNoAxisPts = new int[] { -1, -1, -1, -1, -1 };
        private NoAxisPtsLayoutDesc[] _srcAddress = new NoAxisPtsLayoutDesc[5];
        private AxisRescaleLayoutDesc _axisRescaleX;
        private NoAxisPtsLayoutDesc _noRescaleX;
        private NoAxisPtsLayoutDesc[] _offset = new NoAxisPtsLayoutDesc[5];
        private NoAxisPtsLayoutDesc[] _distOp = new NoAxisPtsLayoutDesc[5];
        private NoAxisPtsLayoutDesc[] _ripAddr = new NoAxisPtsLayoutDesc[5];
        private NoAxisPtsLayoutDesc[] _shiftOp = new NoAxisPtsLayoutDesc[5];
        /// <summary>
        /// RESERVED may occur several times, so these entries go into a list instead of a slot.
        /// </summary>
        private List<NoAxisPtsLayoutDesc> _reserved = new List<NoAxisPtsLayoutDesc>();
        private NoAxisPtsLayoutDesc _identification;
        private NoAxisPtsLayoutDesc _ripAddrW;
        private bool _staticRecordLayout;
        private bool _staticAddressOffsets;

        #endregion

        #region Con-/Destructors

        internal A2LRECORD_LAYOUT(int startLine) : base(startLine)
        {
        }

        #endregion

        #region Properties

        [Category("Data"), ReadOnly(true), XmlIgnore, Description("The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5.")]
        public int[] Alignments
        {
            get
            {
                // Resolution order: the local override first, then the MOD_COMMON node of the
                // parent module, then the empty array. The result is cached, so a MOD_COMMON node
                // read once is not looked at again unless the setter clears the cache.
                if (_alignments == null)
                {
                    if (Alignments_ != null)
                        _alignments = Alignments_;
                    else
                    {
                        A2LMOD_COMMON mod_common = getParent<A2LMODULE>().getNode<A2LMOD_COMMON>(false);
                        _alignments = mod_common != null ? mod_common.Alignments : emptyInts;
                    }
                }
                return _alignments;
            }
            set
            {
                // Clearing the cache makes the next get return the new override instead of a
                // previously resolved array.
                _alignments = null;
                Alignments_ = value;
            }
        }

        [DefaultValue(null), Browsable(false)]
        public int[] Alignments_
        {
            get => _alignments_;
            set => _alignments_ = value;
        }

        [ReadOnly(true), Category("Data"), DefaultValue(null)]
        public FncValuesLayoutDesc FncValues { get => _fncValues; set => _fncValues = value; }
        [ReadOnly(true), Category("Data"), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public AxisPtsLayoutDesc[] AxisPts { get => _axisPts; set => _axisPts = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] NoAxisPts { get => _noAxisPts; set => _noAxisPts = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public int[] FixNoAxisPts { get => _fixNoAxisPts; set => _fixNoAxisPts = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] SrcAddress { get => _srcAddress; set => _srcAddress = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4."), DefaultValue(null)]
        public AxisRescaleLayoutDesc AxisRescaleX { get => _axisRescaleX; set => _axisRescaleX = value; }
        [Category("Data"), ReadOnly(true), DefaultValue(null), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc NoRescaleX { get => _noRescaleX; set => _noRescaleX = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] Offset { get => _offset; set => _offset = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] DistOp { get => _distOp; set => _distOp = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] RipAddr { get => _ripAddr; set => _ripAddr = value; }
        [Category("Data"), ReadOnly(true), Description("Indizes mapped to: X=0, Y=1, Z=2, _4=3, _5=4.")]
        public NoAxisPtsLayoutDesc[] ShiftOp { get => _shiftOp; set => _shiftOp = value; }
        [Category("Data"), ReadOnly(true)]
        public List<NoAxisPtsLayoutDesc> Reserved { get => _reserved; set => _reserved = value; }
        [Category("Data"), ReadOnly(true), DefaultValue(null)]
        public NoAxisPtsLayoutDesc Identification { get => _identification; set => _identification = value; }
        [Category("Data"), ReadOnly(true), DefaultValue(null)]
        public NoAxisPtsLayoutDesc RipAddrW { get => _ripAddrW; set => _ripAddrW = value; }
        [Category("Data"), DefaultValue(false)]
        public bool StaticRecordLayout
        { 
            get => _staticRecordLayout;
            set => _staticRecordLayout = value;
        }
        [Category("Data"), DefaultValue(false)]
        public bool StaticAddressOffsets
        { 
            get => _staticAddressOffsets;
            set => _staticAddressOffsets = value;
        }
        [XmlIgnore, Browsable(false)]
        public IList<ItemLayoutDesc> LayoutEntries
        {
            get
            {
                // All filled slots are gathered once and sorted by Position. Entries assigned
                // after the first read do not appear unless _entries is reset, and List.Sort is
                // not stable, so entries with equal positions may come out in any order.
                if (_entries == null)
                {
                    _entries = new List<ItemLayoutDesc>();

                    foreach (NoAxisPtsLayoutDesc item in NoAxisPts)
                        if (item != null)
                            _entries.Add(item);
                    foreach (AxisPtsLayoutDesc item in AxisPts)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in SrcAddress)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in Offset)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in DistOp)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in RipAddr)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in ShiftOp)
                        if (item != null)
                            _entries.Add(item);
                    foreach (var item in Reserved)
                        _entries.Add(item);
                    if (AxisRescaleX != null)
                        _entries.Add(AxisRescaleX);
                    if (NoRescaleX != null)
                        _entries.Add(NoRescaleX);
                    if (Identification != null)
                        _entries.Add(Identification);
                    if (RipAddrW != null)
                        _entries.Add(RipAddrW);
                    if(FncValues != null)
                        _entries.Add(FncValues);

                    _entries.Sort((x,y) => x.Position.CompareTo(y.Position));
                }
                return _entries;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads a position token and checks it only against the position read just before:
        /// positions must strictly increase. Example: after 1 and 2, a 2 is reported as an error
        /// because 2 &gt;= 2. The error is only reported; the value is still added and returned so
        /// parsing goes on.
        /// </summary>
        private int parseLayoutPos(A2LParser parser, List<int> layoutPositions, string value)
        {
            int pos = (int)value.parse2IntVal();
            if ((layoutPositions.Count > 0) && (layoutPositions[layoutPositions.Count - 1] >= pos))
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Error,
                    string.Format(Properties.Resources.strInvalidLayoutPos, pos, layoutPositions[layoutPositions.Count - 1])));
            layoutPositions.Add(pos);
            return pos;
        }

        /// <summary>
        /// The first token is the layout name; after it each keyword is followed by its parameters,
        /// and each case below advances idx by exactly the number of parameters it reads. Tokens
        /// whose six-character prefix matches no case are passed over without consuming anything
        /// after them.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            Name = parameterList[idx++];
            int pos;
            List<int> layoutPositions = new List<int>();

            while (idx < parameterList.Count)
            {
                string i1 = parameterList[idx++];
                // Keywords sharing a six-character prefix land in one case: for example RIP_ADDR_X
                // and RIP_ADDR_W both reach "RIP_AD" and are then told apart by their last
                // character.
                string m1 = i1.Substring(0, 6);
                int idx2;
                switch (m1)
                {
                    case "ALIGNM":
                        // On the first ALIGNMENT keyword the inherited array is cloned into the
                        // override, so changing one entry does not alter the MOD_COMMON array that
                        // other layouts share. Example: inherited {1,2,4,4,8,8,2} plus a WORD
                        // alignment of 1 yields a local {1,1,4,4,8,8,2}.
                        if (Alignments_ == null)
                            Alignments = (int[])Alignments.Clone();
                        switch (i1)
                        {
                            case A2LC_AlByte: Alignments_[0] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlWord: Alignments_[1] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlLong: Alignments_[2] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlFloat32: Alignments_[3] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlFloat64: Alignments_[4] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlInt64: Alignments_[5] = (int)parameterList[idx++].parse2IntVal(); break;
                            case A2LC_AlFloat16: Alignments_[6] = (int)parameterList[idx++].parse2IntVal(); break;
                        }
                        break;
                    case "AXIS_P":
                        // The axis slot comes from the keyword's last character, so "AXIS_PTS_Z"
                        // fills AxisPts[2] and keeps the full keyword as its name.
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        DATA_TYPE axisType = parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false);
                        INDEX_ORDER order = parse2Enum<INDEX_ORDER>(parameterList[idx++], parser, false);
                        ADDR_TYPE addrType = parse2Enum<ADDR_TYPE>(parameterList[idx++], parser, false);
                        AxisPts[idx2] = new AxisPtsLayoutDesc(i1, pos, axisType, order, addrType, idx2);
                        break;
                    case "NO_AXI":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        NoAxisPts[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "FIX_NO":
                        // FIX_NO carries only a count, not a position, so parseLayoutPos is not
                        // called and the ordering check does not apply.
                        FixNoAxisPts[paramToInt(i1)] = (int)parameterList[idx++].parse2IntVal();
                        break;
                    case "SRC_AD":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        SrcAddress[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "AXIS_R":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        DATA_TYPE dataType = parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false);
                        int maxNoResalePoints = (int)parameterList[idx++].parse2IntVal();
                        INDEX_ORDER indexOrder = parse2Enum<INDEX_ORDER>(parameterList[idx++], parser, false);
                        ADDR_TYPE adressType = parse2Enum<ADDR_TYPE>(parameterList[idx++], parser, false);
                        // A second AXIS_RESCALE keyword replaces the first, since there is only
                        // one slot; idx2 is kept as the entry's axis index.
                        AxisRescaleX = new AxisRescaleLayoutDesc(pos, dataType, maxNoResalePoints, indexOrder, adressType, idx2);
                        break;
                    case "NO_RES":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        NoRescaleX = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "OFFSET":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        Offset[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "DIST_O":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        DistOp[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "RIP_AD":
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        // RIP_ADDR_W has no axis, so it gets its own slot and keeps AxisIdx -1;
                        // every other RIP_ADDR keyword goes through paramToInt into the per-axis
                        // array.
                        if (i1[i1.Length - 1] == 'W')
                            RipAddrW = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false));
                        else
                        {
                            idx2 = paramToInt(i1);
                            RipAddr[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        }
                        break;
                    case "SHIFT_":
                        idx2 = paramToInt(i1);
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        ShiftOp[idx2] = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false), idx2);
                        break;
                    case "RESERV":
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        // The size token is parsed as DATA_SIZE, and the reserved constructor
                        // turns it into an unsigned data type.
                        Reserved.Add(new NoAxisPtsLayoutDesc(pos, parse2Enum<DATA_SIZE>(parameterList[idx++], parser, false)));
                        break;
                    case "IDENTI":
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        Identification = new NoAxisPtsLayoutDesc(i1, pos, parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false));
                        break;
                    case "STATIC":
                        switch (i1)
                        {
                            // STATIC keywords carry no parameters; each one only sets its flag,
                            // and an unmatched STATIC keyword changes nothing.
                            case A2LC_STATIC_RECORD_LAYOUT: StaticRecordLayout = true;break;
                            case A2LC_STATIC_ADDRESS_OFFSETS: StaticAddressOffsets = true;break;
                        }
                        break;
                    case "FNC_VA":
                        pos = parseLayoutPos(parser, layoutPositions, parameterList[idx++]);
                        DATA_TYPE type = parse2Enum<DATA_TYPE>(parameterList[idx++], parser, false);
                        INDEX_MODE indexMode = parse2Enum<INDEX_MODE>(parameterList[idx++], parser, false);
                        // When strict parsing is off, an invalid index mode is replaced by
                        // COLUMN_DIR so the FNC_VALUES entry stays usable; when it is on, INVALID
                        // is kept.
                        if (indexMode == INDEX_MODE.INVALID && !Properties.Settings.Default.StrictParsing)
                            indexMode = INDEX_MODE.COLUMN_DIR;
                        ADDR_TYPE adrType = parse2Enum<ADDR_TYPE>(parameterList[idx++], parser, false);
                        FncValues = new FncValuesLayoutDesc(pos, type, indexMode, adrType);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Maps the last character of an axis keyword to its slot: "SRC_ADDR_Y" gives 1 and
        /// "OFFSET_5" gives 4. Any other ending throws ArgumentException, which stops the parse of
        /// this layout.
        /// </summary>
        private static int paramToInt(string format) =>
            format[format.Length - 1] switch //pointer on end of string must point to this var
            {
                'X' => 0,
                'Y' => 1,
                'Z' => 2,
                '4' => 3,
                '5' => 4,
                _ => throw new ArgumentException($"wrong axis parameter: {format}"),
            };

        /// <summary>
        /// Looks up the alignment for a data type through the resolved Alignments array: signed and
        /// unsigned types of one width share an index, and the two 64-bit integer types share index
        /// 5. Types not listed throw NotSupportedException, and an array shorter than the index
        /// needed throws IndexOutOfRangeException.
        /// </summary>
        public int GetAlignment(DATA_TYPE dataType)
        {
            int[] aligns = Alignments;
            switch (dataType)
            {
                case DATA_TYPE.UBYTE: return aligns[0];
                case DATA_TYPE.SBYTE: return aligns[0];
                case DATA_TYPE.UWORD: return aligns[1];
                case DATA_TYPE.SWORD: return aligns[1];
                case DATA_TYPE.ULONG: return aligns[2];
                case DATA_TYPE.SLONG: return aligns[2];
                case DATA_TYPE.FLOAT32_IEEE: return aligns[3];
                case DATA_TYPE.FLOAT64_IEEE: return aligns[4];
                case DATA_TYPE.UINT64: return aligns[5];
                case DATA_TYPE.SINT64: return aligns[5];
                case DATA_TYPE.FLOAT16_IEEE: return aligns[6];
                default: throw new NotSupportedException(dataType.ToString());
            }
        }

        public override A2LNODE[] getRefNodes()
        {
            // Every value in the project's CharDict is treated as a record-layout reference, and
            // those whose RefRecordLayout is this very instance are collected.
            A2LPROJECT prj = getParent<A2LPROJECT>();
            List<A2LNODE> result = new List<A2LNODE>();
            foreach (A2LRECORD_LAYOUT_REF rlref in prj.CharDict.Values)
            {
                if (rlref.RefRecordLayout == this)
                    result.Add(rlref);
            }
            return result.ToArray();
        }

        public sealed override A2LREFBASE[] getRefFunctions()
        {
            // Collects each function in the project's FuncDict whose ReferencedNodes list contains
            // this layout.
            A2LPROJECT prj = getParent<A2LPROJECT>();
            List<A2LREFBASE> result = new List<A2LREFBASE>();
            foreach (A2LREFBASE node in prj.FuncDict.Values)
            {
                if (node.ReferencedNodes.Contains(this))
                    result.Add(node);
            }
            return result.ToArray();
        }
        #endregion
    }
}
