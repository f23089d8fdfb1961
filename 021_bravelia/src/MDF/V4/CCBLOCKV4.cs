/*
 * Parses, stores, writes back and evaluates an MDF 4 conversion block. The block turns raw channel
 * values into physical ones by a linear or rational formula or a numeric table, or maps values and
 * ranges to texts. The reading constructor takes the four fixed links, the data fields and the
 * type-specific table. It then loads the name, unit and comment text blocks and recursively builds
 * the inverse conversion block, sharing one set of visited offsets across that chain. writeBlock
 * reserves the block's size, writes text and inverse sub-blocks after it, and then goes back to
 * fill in links and data.
 */
namespace bravelia.MDF.V4 {

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using bravelia.ASAP2.Helpers;
    using bravelia.Helpers;
    using bravelia.MDF;

    public sealed class CCBLOCKV4 : BLOCKBASEV4, ICCBLOCK, IMDFComment, IMDFBlock {

        #region members
        /// <summary>
        /// Link offsets of the name, unit and comment text blocks and of the inverse conversion
        /// block. They are filled from the first four links on read and overwritten by writeBlock
        /// when the matching sub-block is written.
        /// </summary>
        long _nameTXBLOCK;
        long _unitTXBLOCK;
        long _commentTXBLOCK;
        long _invCCBLOCK;
        /// <summary>
        /// Coefficients derived from Params and used by toPhysical. They are set by readParams on
        /// read or by recalcCoeffs.
        /// </summary>
        RationalCoeffs _acq2phys;
        string _Name;
        readonly string _Comment;
        readonly string _Unit;
        readonly ConversionType _ConversionType;
        readonly byte _Precision;
        ConversionFlags _Flags;
        double _Min;
        double _Max;
        /// <summary>
        /// Count of doubles in the table section: the parameter count for linear and rational
        /// types, twice the pair count for Tab, TabInt and TextRange, and the entry count for
        /// TextTable.
        /// </summary>
        ushort _TabSize;
        double[] _Params;
        SortedList<object, object> _KeyValuePairs;
        string _DefaultText;
        string _Formula;
        readonly ushort _RefCount;
        readonly ICCBLOCK _invConvBlock;
        #endregion

        #region ctor

        /// <summary>
        /// Starts a fresh visited set, so cycle detection covers only the inverse chain that begins
        /// at this block.
        /// </summary>
        public CCBLOCKV4(BinaryReader br) : this(br, new HashSet<long>()) {
        }

        /// <summary>
        /// Expects the reader to be at the block's start; that offset is recorded in visitedBlocks
        /// before anything is read.
        /// </summary>
        CCBLOCKV4(BinaryReader br, HashSet<long> visitedBlocks) {

            visitedBlocks.Add(br.BaseStream.Position);

            _Name = string.Empty;
            _Comment = string.Empty;
            _Unit = string.Empty;
            _Min = double.NaN;
            _Max = double.NaN;
            _KeyValuePairs = new SortedList<object, object>();
            _DefaultText = string.Empty;
            _Formula = string.Empty;

            // readData fills link with the block's link offsets. Indices 0–3 are the fixed links,
            // and any further ones point to text blocks of the table or formula.
            readData(br, out long[] link);

            for (int i = 0; i < link.Length; i++) {
                switch (i) {
                    case 0: _nameTXBLOCK = link[i]; break;
                    case 1: _unitTXBLOCK = link[i]; break;
                    case 2: _commentTXBLOCK = link[i]; break;
                    case 3: _invCCBLOCK = link[i]; break;
                }
            }

            // Codes 0–10 map to types; any other code leaves the field at the enum's default
            // value. TabRange, TextToValue and TextToText are recognised here but rejected by the
            // switch below with NotSupportedException.
            byte convCode = br.ReadByte();

            switch (convCode) {
                case 0: _ConversionType = ConversionType.None; break;
                case 1: _ConversionType = ConversionType.ParametricLinear; break;
                case 2: _ConversionType = ConversionType.Rational; break;
                case 3: _ConversionType = ConversionType.TextFormula; break;
                case 4: _ConversionType = ConversionType.TabInt; break;
                case 5: _ConversionType = ConversionType.Tab; break;
                case 6: _ConversionType = ConversionType.TabRange; break;
                case 7: _ConversionType = ConversionType.TextTable; break;
                case 8: _ConversionType = ConversionType.TextRange; break;
                case 9: _ConversionType = ConversionType.TextToValue; break;
                case 10: _ConversionType = ConversionType.TextToText; break;
            }

            _Precision = br.ReadByte();
            _Flags = (ConversionFlags)br.ReadUInt16();
            // RefCount is read between Flags and TabSize, which is the same position where
            // writeBlock writes its sub-block count.
            _RefCount = br.ReadUInt16();
            _TabSize = br.ReadUInt16();

            // Flag value 2 marks the limits as valid. When it is clear, the 16 limit bytes are
            // skipped so that the table which follows is read from the right offset.
            if (((int)_Flags & 2) > 0) {
                _Min = br.ReadDouble();
                _Max = br.ReadDouble();
            }
            else {
                br.BaseStream.Position += 2 * sizeof(double);
            }

            //local function

            void readTextTable() {

                // Needs at least TabSize text links, and at least one, after the four fixed links.
                // The keys are read first, straight from the current position, before any text
                // block is loaded by its own offset.
                if (link.Length - 4 < Math.Max((int)_TabSize, 1))
                    throw new InvalidDataException("CC block text table has fewer links than entries.");
                double[] keys = new double[_TabSize];
                for (int i = 0; i < _TabSize; i++) {
                    keys[i] = br.ReadDouble();
                }
                string[] values = new string[link.Length - 4];
                for (int i = 0; i < values.Length; i++) {
                    values[i] = new TXBLOCKV4(br, link[i + 4]).Text;
                }
                // Key i maps to text i, and the last text link becomes the default. For example,
                // TabSize 3 with 8 links gives 4 texts: the keys map to texts 0–2 and text 3 is
                // the default. With only 7 links, text 2 is both an entry and the default.
                for (int i = 0; i < _TabSize; i++) {
                    KeyValuePairs[keys[i]] = values[i];
                }
                DefaultText = values[values.Length - 1];
            }

            // end local function

            int noParams = 0;

            // Bitfield, Algebraic and BitfieldTextTable are never produced by the code mapping
            // above, so they pass through with no table. TabRange, TextToValue and TextToText
            // reach the exception.
            switch(ConversionType) {
                case ConversionType.None:
                case ConversionType.Bitfield:
                case ConversionType.Algebraic:
                case ConversionType.BitfieldTextTable:
                    break;
                case ConversionType.ParametricLinear: noParams = _TabSize; break;
                case ConversionType.Rational: noParams = _TabSize; break;
                case ConversionType.TabInt: ReadTabValues(); break;
                case ConversionType.Tab: ReadTabValues(); break;
                // The formula comes from the first extra link; without one, Formula stays empty.
                case ConversionType.TextFormula: if (link.Length > 4) Formula = new TXBLOCKV4(br, link[4]).Text; break;
                case ConversionType.TextTable: readTextTable(); break;
                case ConversionType.TextRange: ReadRangeValues(); break;

                default: throw new NotSupportedException(ConversionType.ToString());
            }

            // readParams is given the parameter count and fills both Params and, through the out
            // argument, _acq2phys, which toPhysical needs for these types.
            if (noParams > 0) 
                Params = CoeffsHelper.readParams(br, noParams, out _acq2phys);

            // Text blocks are loaded only after the data section has been read, since each is
            // fetched by its own offset.
            Name = new TXBLOCKV4(br, _nameTXBLOCK).Text;
            _Unit = new TXBLOCKV4(br, _unitTXBLOCK).Text;
            _Comment = new TXBLOCKV4(br, _commentTXBLOCK).Text;

            // A zero link means there is no inverse. The recursive read shares visitedBlocks, and
            // the stream is placed at the link first, so the child records that offset. A link
            // back to any block already in the chain therefore throws instead of recursing
            // forever.
            if (_invCCBLOCK > 0) {
                if (visitedBlocks.Contains(_invCCBLOCK))
                    throw new InvalidDataException("CC block inverse conversion chain is cyclic.");
                br.BaseStream.Position = _invCCBLOCK;
                _invConvBlock = new CCBLOCKV4(br, visitedBlocks);
            }

            void ReadTabValues() {
                // TabSize counts doubles, so the table holds TabSize / 2 key/value pairs; an odd
                // final double is not read. A repeated key keeps the last value.
                for (int i = 0; i < _TabSize / 2; i++) {
                    double key = br.ReadDouble();
                    double val = br.ReadDouble();
                    KeyValuePairs[key] = val;
                }
            }

            void ReadRangeValues() {
                // Holds TabSize / 2 min/max pairs. The check requires at least one text link, and
                // no more texts than one per range plus the default.
                sRange[] ranges = new sRange[_TabSize / 2];
                if (link.Length - 4 < 1 || link.Length - 5 > ranges.Length)
                    throw new InvalidDataException("CC block range table does not match its link count.");
                for (int i = 0, j = 0; i + 1 < _TabSize; i += 2, j++) {
                    double min = br.ReadDouble();
                    double max = br.ReadDouble();
                    ranges[j] = new sRange { Min = min, Max = max };
                }
                string[] texts = new string[link.Length - 4];

                for (int i = 0; i < texts.Length; i++) 
                    texts[i] = new TXBLOCKV4(br, link[i + 4]).Text;

                // Text i is the key for range i, and the last text is the default. For example,
                // TabSize 4 with 7 links gives ranges 0–1 and texts 0–2: texts 0 and 1 map to the
                // ranges, and text 2 becomes DefaultText. A repeated text overwrites the earlier
                // range.
                for (int i = 0; i < texts.Length - 1; i++) 
                    KeyValuePairs[texts[i]] = ranges[i];

                DefaultText = texts[texts.Length - 1];
            }

        }

        /// <summary>
        /// Builds an empty block for writing; base receives the CC id, the 80-byte base size and
        /// four links. Limits are kept and flagged valid only when both min and max are numbers.
        /// </summary>
        public CCBLOCKV4(ConversionType conversionType, string unit, double min = double.NaN, double max = double.NaN)
            : base("CC", 80, 4) {

            _Name = string.Empty;
            _Comment = string.Empty;
            _Unit = string.Empty;
            _Min = double.NaN;
            _Max = double.NaN;
            _KeyValuePairs = new SortedList<object, object>();
            _DefaultText = string.Empty;
            _Formula = string.Empty;

            _ConversionType = conversionType;
            _Unit = unit;

            if (!(double.IsNaN(min) || double.IsNaN(max))) {
                Flags |= ConversionFlags.LimitRangeValid;
                Min = min;
                Max = max;
            }
        }

        /// <summary>
        /// Leaves the conversion type, flags and precision at their default values.
        /// </summary>
        public CCBLOCKV4() {

            _Name = string.Empty;
            _Comment = string.Empty;
            _Unit = string.Empty;
            _Min = double.NaN;
            _Max = double.NaN;
            _KeyValuePairs = new SortedList<object, object>();
            _DefaultText = string.Empty;
            _Formula = string.Empty;

        }

        #endregion

        #region propertis
        [Category("Data")]
        public override string Name { get => _Name; protected set => _Name = value; }
        [Category("Data")]
        public string Comment => _Comment;
        [Category("Data")]
        public string Unit => _Unit;
        [Category("Data")]
        public ConversionType ConversionType => _ConversionType;
        [Category("Data")]
        public byte Precision => _Precision;
        [Category("Data")]
        public ConversionFlags Flags { get => _Flags; private set => _Flags = value; }
        [Category("Data.Limit")]
        public double Min { get => _Min; set => _Min = value; }
        [Category("Data.Limit")]
        public double Max { get => _Max; set => _Max = value; }
        [Category("Data"), ReadOnly(true)]
        public ushort TabSize { get => _TabSize; internal set => _TabSize = value; }
        /// <summary>
        /// After replacing Params, call ICCBLOCK.recalcCoeffs so that toPhysical uses coefficients
        /// that match them.
        /// </summary>
        [Category("Data")]
        public double[] Params { get => _Params; set => _Params = value; }
        /// <summary>
        /// Key and value types follow the conversion type: double to double for Tab and TabInt,
        /// double to text for TextTable, and text to sRange for TextRange. Keys of mixed types
        /// cannot be compared by the sorted list.
        /// </summary>
        [Category("Data")]
        public SortedList<object, object> KeyValuePairs { get => _KeyValuePairs; set => _KeyValuePairs = value; }
        [Category("Data"), ReadOnly(true)]
        public string DefaultText { get => _DefaultText; set => _DefaultText = value; }
        [Category("Data"), ReadOnly(true)]
        public string Formula { get => _Formula; set => _Formula = value; }
        /// <summary>
        /// Holds the value read from the file; writeBlock writes the number of extra text links in
        /// this position instead.
        /// </summary>
        [Category("Data")]
        public ushort RefCount => _RefCount;
        [Category("Data.Link")]
        public ICCBLOCK InvCCBlock => _invConvBlock;

        #endregion

        #region override methods

        /// <summary>
        /// Returns this block's offset, which the caller stores as a link. The stream is left after
        /// any sub-blocks written here.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true) {

            // TabSize is cleared first, so the branch below always runs and recomputes TabSize and
            // BlockSize from the current contents.
            TabSize = 0;
            // 80 bytes cover the 24-byte block header, four 8-byte links, 8 bytes of fixed fields
            // and the two limit doubles.
            BlockSize = 80;
            mNoLinks = 4;
            var subBlocks = new List<long>();
            long pos = bw.BaseStream.Position;
            // Space for the block is skipped and sub-blocks are written after it. Each case below
            // moves the stream again once BlockSize has grown.
            bw.BaseStream.Position = pos + BlockSize;

            if (TabSize == 0) {  // values not set?
                switch (ConversionType) {
                    case ConversionType.None:
                    case ConversionType.Bitfield:
                    case ConversionType.Algebraic:
                    case ConversionType.BitfieldTextTable:
                        break;
                    case ConversionType.ParametricLinear:
                    case ConversionType.Rational:
                        // Each parameter takes one double.
                        TabSize = (ushort)Params.Length;
                        BlockSize += TabSize * sizeof(double);
                        bw.BaseStream.Position = pos + BlockSize;
                        break;
                    case ConversionType.TextFormula:
                        BlockSize += sizeof(double);
                        bw.BaseStream.Position = pos + BlockSize;
                        // The formula needs one extra link, which is the 8 bytes added above.
                        subBlocks.Add(new TXBLOCKV4(Formula, false).writeBlock(bw, true));
                        break;
                    case ConversionType.TabInt:
                    case ConversionType.Tab:
                        TabSize = (ushort)(KeyValuePairs.Count * 2);
                        BlockSize += TabSize * sizeof(double);
                        bw.BaseStream.Position = pos + BlockSize;
                        break;
                    case ConversionType.TextTable:
                        TabSize = (ushort)KeyValuePairs.Count;
                        // Each entry needs a key double and a text link, plus one link for the
                        // default text; 3 entries give 80 + 48 + 8 = 136.
                        BlockSize += TabSize * 2 * sizeof(double) + sizeof(double);
                        bw.BaseStream.Position = pos + BlockSize;
                        // Texts are written in sorted-list order and then the default, so link i
                        // matches the key written at position i in the data section.
                        foreach (string txt in KeyValuePairs.Values)
                            subBlocks.Add(new TXBLOCKV4(txt, false).writeBlock(bw, true));
                        subBlocks.Add(new TXBLOCKV4(DefaultText, false).writeBlock(bw, true));
                        break;
                    case ConversionType.TextRange:
                        TabSize = (ushort)(KeyValuePairs.Count * 2);
                        // The range table has a min and a max double per entry, and one text
                        // link per entry plus one for the default. For example, 2 entries give
                        // 80 + 32 + 24 = 136.
                        BlockSize += TabSize * sizeof(double) + (KeyValuePairs.Count + 1) * sizeof(double);
                        bw.BaseStream.Position = pos + BlockSize;
                        // Keys and Values of the sorted list share one order, so the text link
                        // written for each key lines up with its range written in the data section
                        // below.
                        foreach (string txt in KeyValuePairs.Keys)
                            subBlocks.Add(new TXBLOCKV4(txt, false).writeBlock(bw, true));
                        subBlocks.Add(new TXBLOCKV4(DefaultText, false).writeBlock(bw, true));
                        break;
                    default: throw new NotSupportedException(ConversionType.ToString());
                }
            }

            // An empty name, unit or comment writes no text block and leaves that link field as it
            // was.
            if (!String.IsNullOrEmpty(Name))
                _nameTXBLOCK = new TXBLOCKV4(Name, false).writeBlock(bw, true);
            if (!String.IsNullOrEmpty(Unit))
                _unitTXBLOCK = new TXBLOCKV4(Unit, false).writeBlock(bw, true);
            if (!String.IsNullOrEmpty(Comment))
                _commentTXBLOCK = new TXBLOCKV4(Comment, false).writeBlock(bw, true);
            if (InvCCBlock != null)
                _invCCBLOCK = ((IMDFBlock)InvCCBlock).writeBlock(bw, true);

            // retPos marks the end of all sub-blocks; the stream goes back to pos to fill in the
            // reserved space.
            long retPos = bw.BaseStream.Position;
            bw.BaseStream.Position = pos;

            // The link count becomes the four fixed links plus one per text sub-block, written in
            // the order they were added.
            mNoLinks += (ulong)subBlocks.Count;
            base.writeBlock(bw, true);
            for (ulong l = 0; l < mNoLinks; l++) {
                switch (l) {
                    case 0: bw.Write(_nameTXBLOCK); break;
                    case 1: bw.Write(_unitTXBLOCK); break;
                    case 2: bw.Write(_commentTXBLOCK); break;
                    case 3: bw.Write(_invCCBLOCK); break;
                    default: bw.Write(subBlocks[(int)(l - 4)]); break;
                }
            }

            //data
            byte code = 0;
            // This is the reverse of the mapping in the reading constructor; types with no code
            // there write 0.
            switch (ConversionType) {
                case ConversionType.None: code = 0; break;
                case ConversionType.ParametricLinear: code = 1; break;
                case ConversionType.Rational: code = 2; break;
                case ConversionType.TextFormula: code = 3; break;
                case ConversionType.TabInt: code = 4; break;
                case ConversionType.Tab: code = 5; break;
                case ConversionType.TabRange: code = 6; break;
                case ConversionType.TextTable: code = 7; break;
                case ConversionType.TextRange: code = 8; break;
                case ConversionType.TextToValue: code = 9; break;
                case ConversionType.TextToText: code = 10; break;
                default: break;
            }
            bw.Write(code);
            bw.Write(Precision);
            // Setting finite Min and Max through the properties is enough to turn the limit flag
            // on here.
            if (!(double.IsNaN(Min) || double.IsNaN(Max))) Flags |= ConversionFlags.LimitRangeValid;
            bw.Write((ushort)Flags);
            // This field, read back as RefCount, holds the number of extra text links.
            bw.Write((ushort)subBlocks.Count);
            bw.Write(TabSize);
            if (((int)Flags & 2) > 0) {
                bw.Write(Min);
                bw.Write(Max);
            }
            else {
                bw.BaseStream.Position += 2 * sizeof(double);
            }

            // Only numeric table contents go here; texts appear only through the links written
            // above.
            switch (ConversionType) {

                case ConversionType.ParametricLinear:
                case ConversionType.Rational:
                    foreach (var c in Params) bw.Write(c);
                    break;

                case ConversionType.TabInt:
                case ConversionType.Tab:
                    foreach (var kv in KeyValuePairs) {
                        bw.Write((double)kv.Key);
                        bw.Write((double)kv.Value);
                    }
                    break;

                case ConversionType.TextTable:
                    foreach (var k in KeyValuePairs.Keys) {
                        bw.Write((double)k);
                    }
                    break;

                case ConversionType.TextRange:
                    foreach (var rv in KeyValuePairs.Values) {
                        var r = (sRange)rv;
                        bw.Write((double)r.Min);
                        bw.Write((double)r.Max);
                    }
                    break;

                default: break;
            }

            // Leaves the stream after the last sub-block, so the next block does not overwrite
            // them.
            bw.BaseStream.Position = retPos;

            return pos;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Rebuilds the coefficients from Params. Blocks made with the non-reading constructors
        /// have none until this is called.
        /// </summary>
        void ICCBLOCK.recalcCoeffs() {
            _acq2phys = CoeffsHelper.getCoeffs(Params);
        }

        /// <summary>
        /// Because the catch is empty, any exception returns rawValue, including
        /// NotSupportedException for unhandled types or a failed cast of table contents. Text-based
        /// types also return rawValue unchanged.
        /// </summary>
        public double toPhysical(double rawValue, bool useInversed = false) {
            double value = rawValue;
            try {
                switch (ConversionType) {
                    case ConversionType.None:
                    case ConversionType.Bitfield:
                    case ConversionType.Algebraic:
                    case ConversionType.BitfieldTextTable:
                    case ConversionType.TextFormula:
                    case ConversionType.TextTable:
                    case ConversionType.TextRange:
                        break;
                    case ConversionType.ParametricLinear:
                        value = CoeffsHelper.calcValue(rawValue, _acq2phys, useInversed);
                        break;
                    case ConversionType.Rational:
                        // Rational passes the inverse flag negated, unlike ParametricLinear.
                        value = CoeffsHelper.calcValue(rawValue, _acq2phys, !useInversed);
                        break;
                    case ConversionType.TabInt:
                        // Performs linear interpolation over the sorted keys. Inputs below the
                        // first key return the first value, and inputs above the last key return
                        // the last value. For example, with 0→0 and 10→100, input 5 gives
                        // (5-0)/(10-0)·(100-0)+0 = 50, -1 gives 0 and 20 gives 100. A single entry
                        // returns its value for every input.
                        double retVal = value;
                        if (KeyValuePairs.Count > 0) {
                            double ptVal = rawValue;
                            double xBack = (double)KeyValuePairs.Keys[0];
                            retVal = (double)KeyValuePairs.Values[0];
                            for (int i = 1; i < KeyValuePairs.Values.Count; i++) {
                                if (ptVal < xBack) {
                                    return retVal;
                                }
                                double xInter = (double)KeyValuePairs.Keys[i];
                                double yInter = (double)KeyValuePairs.Values[i];
                                if (ptVal <= xInter) {
                                    return ((ptVal - xBack) / (xInter - xBack)) * (yInter - retVal) + retVal;
                                }
                                else {
                                    xBack = xInter;
                                    retVal = yInter;
                                }
                            }
                        }
                        value = retVal;
                        break;
                    case ConversionType.Tab:
                        // Only an exact key match converts; any other input is returned unchanged.
                        if (KeyValuePairs.TryGetValue(rawValue, out object v))
                            value = (double)v;
                        break;
                    default: throw new NotSupportedException(ConversionType.ToString());
                }
            }
            catch {
            }
            return value;
        }

        #endregion

    }
}
