using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    ///3.12.4 VIRTUAL_CHARACTERISTICS
    ///3.12.4.1 Sample and keyword definition
    /// <summary>
    /// See an example description. The list of the VIRTUAL_CHARACTERISTICS is described through:Name, Formula, and a list of referenced Characteristics.This keyword defines a list of "referred characteristics" to be considered in a computational function. The syntax is:VIRTUAL_CHARACTERISTIC ONLY - the list of the VIRTUAL_CHARACTERISTICS
    /// </summary>
    public sealed class A2LVIRTUAL_CHARACTERISTIC : A2LDEPENDENT_CHARACTERISTIC
    {
        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LVIRTUAL_CHARACTERISTIC(int startLine) : base(startLine) { }
    }

    ///3.8 COMPU_METHOD
    /// <summary>
    /// 3.8.1 Sample and keyword definition (conversion from internal value to physical)
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class A2LCOMPU_METHOD : A2LNAMEDNODE, IA2LDescription
    {
        ///3.8.1 Sample and keyword definition (format description)
        public static readonly Regex FormatMatcher = new Regex(@"%(?:\d+.\d+|.\d+)", RegexOptions.CultureInvariant);

        /// <summary>
        /// Shared placeholder instances; the negative start lines mark them as not taken from a
        /// file.
        /// </summary>
        public static readonly A2LCOMPU_METHOD mDefaultCompuMethod = new A2LCOMPU_METHOD(-2) { Name = NoCompuMethod };
        internal static readonly A2LCOMPU_METHOD mErrorCompuMethod = new A2LCOMPU_METHOD(-1);

        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LCOMPU_METHOD(int startLine) : base(startLine)
        {
            mUnit = string.Empty;
            // Used when no format is parsed; the parser overwrites it with the file's format.
            mFormat = "%8.3";
            mCoeffs = new RationalCoeffs();
        }

        #region IA2LDescription

        /// <summary>
        /// A string containing descriptive information about the object
        /// </summary>
        [DefaultValue(null)]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Data")]
        [XmlAttribute]
        public string Description
        {
            get { return mDescr; }
            set { mDescr = value; }
        }

        #endregion

        string mFormat;

        /// <summary>
        /// Controls the display of Measurement objects. Output string format is like in the C language format statement (e.g.%6.2).
        /// %d is also allowed for integer values
        /// </summary>
        [TypeConverter(typeof(TCFormatRef))]
        [Category("Data")]
        [XmlAttribute]
        public string Format
        {
            get { return mFormat; }
            set { mFormat = value; }
        }

        string mUnit;
        string mRefUnit;
        string mUnitCache;

        /// <summary>
        /// String ‐> print representation (unit) for the phys unit of a Measurement object or the physical values of a computational function or a axisdescr; length limit = 20characters; used in MEASUREMENT, AXIS_DESCR, or COMPU_METHOD.
        /// </summary>
        [TypeConverter(typeof(TCUnitRef))]
        [Category("Data")]
        public string Unit
        {
            get
            {
                // The resolved unit text is cached; the setter clears the cache, but a change to
                // mRefUnit or to the project unit table is not seen until then.
                if (mUnitCache != null)
                    return mUnitCache;

                // A REF_UNIT that names a known unit wins over the plain unit string; an unknown
                // reference falls back to the plain string.
                if (!string.IsNullOrEmpty(mRefUnit))
                {
                    if (this.getParent<A2LPROJECT>().UnitDict.TryGetValue(mRefUnit, out A2LUNIT unit))
                        mUnitCache = unit.Display;
                    else
                        mUnitCache = mUnit;
                }
                else
                    mUnitCache = mUnit;
                return mUnitCache;
            }
            set
            {
                mUnitCache = null;
                mUnit = value;
            }
        }

        CONVERSION_TYPE mConvType;

        /// <summary>
        /// the given conversion type
        /// </summary>
        [Category("Data")]
        [ReadOnly(true)]
        [XmlAttribute]
        public CONVERSION_TYPE ConversionType
        {
            get { return mConvType; }
            set { mConvType = value; }
        }

        RationalCoeffs mCoeffs;

        /// <summary>
        /// Rational Conversion
        /// The relation between physical and hexadecimal value is
        /// phys = f(hex) = ( a * hex² + b * hex + c ) / ( d * hex² + e * hex + f …) and
        /// hex = g(phys) = ( a * phys² + b * phys + c ) / ( d * phys² + e * phys + f …)
        /// </summary>
        [ReadOnly(true)]
        [Category("Data")]
        public RationalCoeffs Coeffs
        {
            get { return mCoeffs; }
            set { mCoeffs = value; }
        }

        string mCompuTabRef;

        /// <summary>
        /// Reference to a conversion table
        /// </summary>
        [ReadOnly(true)]
        [Category("Data")]
        [XmlAttribute]
        public string CompuTabRef
        {
            get { return mCompuTabRef; }
            set
            {
                mCompuTabRef = value;
                mRefCompuTab = null;
            }
        }

        #region Function definition

        A2LCOMPU_TAB_BASE mRefCompuTab;

        [ReadOnly(true)]
        [Category("Data")]
        [XmlIgnore]
        public A2LCOMPU_TAB_BASE RefCompuTab
        {
            get
            {
                // A lookup that finds nothing leaves the field null, so the dictionaries are
                // searched again on every read until a table is found. Setting CompuTabRef clears
                // this field.
                if (mRefCompuTab == null)
                {
                    A2LPROJECT project = this.getParent<A2LPROJECT>();
                    switch (ConversionType)
                    {
                        case CONVERSION_TYPE.TAB_INTP:
                        case CONVERSION_TYPE.TAB_NOINTP:
                            if (project.CompTabDict.TryGetValue(CompuTabRef, out A2LCOMPU_TAB compTab))
                                mRefCompuTab = compTab;
                            break;
                        case CONVERSION_TYPE.TAB_VERB:
                            if (project.CompVTabDict.TryGetValue(CompuTabRef, out A2LCOMPU_VTAB compVTab))
                                mRefCompuTab = compVTab;
                            // For verbal tables a range table with the same name overrides a plain
                            // verbal table, since it is assigned second.
                            if (project.CompVTabRangeDict.TryGetValue(CompuTabRef, out A2LCOMPU_VTAB_RANGE compVTabRange))
                                mRefCompuTab = compVTabRange;
                            break;
                    }
                }
                return mRefCompuTab;
            }
        } 
        #endregion

        string mStatusString;

        /// <summary>
        /// VARIANT_CODING Reference to a Status String (conversion). This status string may for example be used as a Message Box to give information about a function
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public string StatusStringRef
        {
            get { return mStatusString; }
            set { mStatusString = value; }
        }

        string mDescr;
        Formulas.A2LFormula mFormula;

        [Browsable(false)]
        [XmlIgnore]
        public bool IsString
        {
            get
            {
                // A null reference or an unresolved table yields false, so unresolved verbal
                // methods are treated as numeric.
                return !string.IsNullOrEmpty(CompuTabRef) &&
                    (RefCompuTab?.Type == A2LType.COMPU_VTAB || RefCompuTab?.Type == A2LType.COMPU_VTAB_RANGE);
            }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int counter = startIndex;

            // The five leading parameters are positional: name, description, conversion type,
            // format, unit. Optional keywords follow in any order.
            Name = parameterList[counter++];
            Description = parameterList[counter++].unescapeStr();
            ConversionType = this.parse2Enum<CONVERSION_TYPE>(parameterList[counter++], parser, false);
            Format = parameterList[counter++];
            mUnit = parameterList[counter++];
            
            while (counter < parameterList.Count)
            {
                switch (parameterList[counter++])
                {
                    case A2LC_Coeffs:
                        Coeffs = new RationalCoeffs(parser, this, parameterList, counter, 6);
                        // COEFFS carries six coefficients and COEFFS_LINEAR two; the counter must
                        // skip exactly that many or the next keyword is misread.
                        counter += 6;
                        break;
                    case A2LC_CoeffsLinear:
                        Coeffs = new RationalCoeffs(parser, this, parameterList, counter, 2);
                        counter += 2;
                        break;
                    case A2LC_CompuTabRef:
                        CompuTabRef = parameterList[counter++];
                        break;
                    case A2LC_StatStrRef:
                        StatusStringRef = parameterList[counter++];
                        break;
                    case A2LC_RefUnit:
                        mRefUnit = parameterList[counter++];
                        break;
                    // FORMULA is accepted only when strict parsing is off; in strict mode the
                    // keyword is skipped but its argument is not, so it is then read as a keyword
                    // and ignored by the switch.
                    case "FORMULA":
                        if (Properties.Settings.Default.StrictParsing)
                            break;
                        if (Childs == null)
                            Childs = new System.Collections.Generic.List<A2LNODE>();
                        A2LFORMULA formula = new A2LFORMULA(StartLine, parameterList[counter++]);
                        Childs.Add(formula);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// converts the <see cref="A2LCOMPU_METHOD"/> to a physical value
        /// </summary>
        /// <param name="rawValue"></param>
        /// <returns></returns>
        public double ToPhysical(double rawValue)
        {
            switch (ConversionType)
            {    
                case CONVERSION_TYPE.IDENTICAL:
                    return rawValue;
                case CONVERSION_TYPE.LINEAR:
                case CONVERSION_TYPE.RAT_FUNC:
                    return Coeffs.toPhysical(rawValue);
                // Verbal tables keep the numeric raw value here; the text mapping is done by the
                // table's own string conversions.
                case CONVERSION_TYPE.TAB_VERB:
                    return rawValue;
                case CONVERSION_TYPE.TAB_INTP:
                case CONVERSION_TYPE.TAB_NOINTP:
                    return TabCoeffs.toPhysical(ConversionType, RefCompuTab as A2LCOMPU_TAB, rawValue);
                case CONVERSION_TYPE.FORM:
                    // The formula is looked up by this method's name and cached on the first
                    // successful lookup; if none exists the value passes through unchanged.
                    if (mFormula == null)
                        this.getParent<A2LPROJECT>().FormulaDict.TryGetValue(Name, out mFormula);

                    // if no formula found return raw value (needed for virtual characteristics?)
                    if (mFormula == null)
                        return rawValue;

                    return mFormula.toPhysical(rawValue);
            }
            // Reached for conversion types with no case above.
            throw new NotSupportedException(ConversionType.ToString());
        }

        /// <summary>
        /// converts the <see cref="A2LCOMPU_METHOD"/> to a physical value
        /// </summary>
        /// <param name="rawValue"></param>
        /// <param name="decimalCount">value to specify the rounding</param>
        /// <returns></returns>
        public double ToPhysical(double rawValue, int decimalCount)
        {
            return Math.Round(ToPhysical(rawValue), decimalCount);
        }

        /// <summary>
        /// converts the <see cref="A2LCOMPU_METHOD"/> to a raw value
        /// </summary>
        /// <param name="dataType"></param>
        /// <param name="physicalValue"></param>
        /// <returns></returns>
        public double ToRaw(DATA_TYPE dataType, double physicalValue)
        {
            switch (ConversionType)
            {
                case CONVERSION_TYPE.IDENTICAL:
                    return physicalValue;
                case CONVERSION_TYPE.LINEAR:
                case CONVERSION_TYPE.RAT_FUNC:
                    return Coeffs.toRaw(physicalValue, dataType);
                case CONVERSION_TYPE.TAB_VERB:
                    return physicalValue;
                case CONVERSION_TYPE.TAB_INTP:
                case CONVERSION_TYPE.TAB_NOINTP:
                    return TabCoeffs.toRaw(ConversionType, RefCompuTab as A2LCOMPU_TAB, dataType, physicalValue);
                case CONVERSION_TYPE.FORM:
                    if (mFormula == null)
                        this.getParent<A2LPROJECT>().FormulaDict.TryGetValue(Name, out mFormula);

                    // if no formula found return raw value (needed for virtual characteristics?)
                    if (mFormula == null)
                        return physicalValue;

                    return mFormula.toRaw(dataType, physicalValue);
            }
            throw new NotSupportedException(ConversionType.ToString());
        }

        /// <summary>
        /// returns the minimum increment between two cell values
        /// </summary>
        /// <param name="dataType"></param>
        /// <param name="physLower"></param>
        /// <param name="physUpper"></param>
        /// <param name="decimalCount"></param>
        /// <returns></returns>
        public double GetMinIncrement(double physLower, double physUpper, int decimalCount, DATA_TYPE dataType)
        {        
            switch (ConversionType)
            {    
                // These types have no continuous step, so a minimum increment is meaningless for
                // them.
                case CONVERSION_TYPE.TAB_VERB:
                case CONVERSION_TYPE.TAB_NOINTP:
                    throw new ArgumentException("Wrong method called for this conversion type", "compuMethod");
            }
            double minIncrement = 1;
            

            // decimalCount 3 gives 1/10/10/10 = 0.001; zero or negative counts leave 1.
            for (int i = decimalCount - 1; i >= 0; i--)
                minIncrement /= 10;

            //In case of 32bit floats where decimal count doeseen fit to range
            if (dataType != DATA_TYPE.FLOAT32_IEEE && dataType != DATA_TYPE.FLOAT64_IEEE && dataType != DATA_TYPE.FLOAT16_IEEE)
                minIncrement = Math.Abs(ToPhysical(1) - ToPhysical(0));

            return minIncrement;
        }

        /// <inheritdoc/>
        public override A2LNODE[] getRefNodes()
        {
            var project = this.getParent<A2LPROJECT>();
            var nodes = new System.Collections.Generic.List<A2LNODE>();

            // Axis points are matched on their own conversion only; characteristics with axes are
            // added once if any axis uses this method, otherwise their own conversion is checked.
            foreach (A2LRECORD_LAYOUT_REF recordLayout in project.CharDict.Values)
            {
                var axisPts = recordLayout as A2LAXIS_PTS;
                if (axisPts != null)
                {
                    if (axisPts.RefCompuMethod == this)
                        nodes.Add(axisPts);
                    continue;
                }

                var characteristic = recordLayout as A2LCHARACTERISTIC;
                switch (characteristic.CharType)
                {
                    case CHAR_TYPE.CURVE:
                    case CHAR_TYPE.MAP:
                    case CHAR_TYPE.CUBOID:
                    case CHAR_TYPE.CUBE_4:
                    case CHAR_TYPE.CUBE_5:
                        bool found = false;
                        foreach (A2LAXIS_DESCR axisDescr in characteristic.enumChildNodes<A2LAXIS_DESCR>())
                        {
                            if (axisDescr.RefCompuMethod == this)
                            {
                                nodes.Add(characteristic);
                                found = true;
                                break;
                            }
                        }
                        if (found)
                            continue;
                        break;
                }

                if (characteristic.RefCompuMethod == this)
                    nodes.Add(characteristic);
            }

            foreach (A2LMEASUREMENT meas in project.MeasDict.Values)
                if (meas.RefCompuMethod == this)
                    nodes.Add(meas);

            return nodes.ToArray();
        }

        /// <summary>
        /// returns the concatenated <see cref="Description"/> and all annotations as string
        /// </summary>
        /// <param name="addUserObjects"></param>
        /// <param name="maxLines">maximum number of lines returned</param>
        /// <returns></returns>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }
    }

    ///3.8.4 COMPU_TAB
    ///3.8.4.1 Sample and keyword definition
    /// <summary>
    /// See an example description
    /// </summary>
    public sealed class A2LCOMPU_TAB : A2LCOMPU_TAB_BASE
    {
        System.Collections.Generic.SortedList<float, double> mValues;
        double mDefValue;

        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LCOMPU_TAB(int startLine) : base(startLine)
        {
            mValues = new System.Collections.Generic.SortedList<float, double>();
            mDefValue = double.NaN;
        }

        [XmlIgnore]
        [Category("Data")]
        public System.Collections.Generic.SortedList<float, double> Values
        {
            get { return mValues; }
            set { mValues = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public double DefaultValueNumeric
        {
            get { return mDefValue; }
            set { mDefValue = value; }
        }

        [Browsable(false)]
        public DictionaryProxy<float, double> Values_
        {
            get { return new DictionaryProxy<float, double>(Values); }
            set { value.getDict(Values); }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            // Parameter indices relative to startIndex: 0 name, 1 description, 2 conversion type,
            // 3 pair count. Skipping three lands on the count, so any change to the base parse
            // order shifts every index read here.
            int counter = startIndex + 3; // Skip name, display_identifier and num-value-pair

            long pairCount = parameterList[counter++].parse2IntVal();
            while (counter < parameterList.Count)
            {
                var val = parameterList[counter++];
                switch (val)
                {
                    case A2LC_DefaultValue:
                        DefaultValue = parameterList[counter++];
                        continue;
                    case A2LC_DefaultValueNum:
                        DefaultValueNumeric = parameterList[counter++].parse2DoubleVal(false);
                        continue;
                }

                // Keys are parsed as integers and stored as float, so fractional raw values in the
                // table are truncated or rejected by parse2IntVal rather than kept.
                long x = val.parse2IntVal();
                double y = parameterList[counter++].parse2DoubleVal(false);
                // A repeated raw key keeps the first value and only raises a STRICT message; the
                // later pair is dropped, which is why Values.Count can fall short of pairCount.
                if (Values.ContainsKey(x))
                {
                    parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Properties.Resources.strVerbAlreadyExisting, x)));
                    continue;
                }
                Values[x] = y;
            }
            // The pair count is checked only after all pairs are read, so a mismatch still leaves
            // a usable table and is reported instead of aborting the parse.
            if (Values.Count != pairCount)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, string.Format(Properties.Resources.strNumberValuePairsInvalid, pairCount, Values.Count)));
            return true;
        }

        /// <summary>
        /// Converts a raw value into a physical value
        /// </summary>
        /// <param name="rawValue"></param>
        /// <returns></returns>
        public double ToPhysical(double rawValue)
        {
            // Raw values are rounded to the nearest integer key (Convert.ToInt64 rounds half to
            // even, 2.5 becomes 2); any miss, including an untabled key, yields
            // DefaultValueNumeric, which is NaN unless DEFAULT_VALUE_NUMERIC was parsed.
            if (!Values.TryGetValue(Convert.ToInt64(rawValue), out double value))
                return DefaultValueNumeric;
            return value;
        }

        /// <summary>
        /// Converts a string value into a raw value
        /// </summary>
        /// <param name="strValue"></param>
        /// <returns></returns>
        public double ToRaw(string strValue)
        {
            return Values.Keys[Values.IndexOfValue(strValue.parse2DoubleVal(false))];
        }

        /// <summary>
        /// Converts a physical value into a raw value
        /// </summary>
        /// <param name="physicalValue"></param>
        /// <returns></returns>
        public double ToRaw(double physicalValue)
        {
            // IndexOfValue matches the exact double, so a physical value that is not in the table
            // gives -1 and the key lookup throws; the first matching key wins when values repeat.
            return Values.Keys[Values.IndexOfValue(physicalValue)];
        }
    }

    ///3.8.5 COMPU_VTAB
    ///3.8.5.1 Sample and keyword definition
    /// <summary>
    /// COMPU_VTAB is to convert value to a symbolic string (verbal translation).
    /// </summary>
    public sealed class A2LCOMPU_VTAB : A2LCOMPU_TAB_BASE
    {
        System.Collections.Generic.SortedList<long, string> mVerbs;

        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LCOMPU_VTAB(int startLine) : base(startLine)
        {
            mVerbs = new System.Collections.Generic.SortedList<long, string>();
        }

        [Category("Data")]
        [XmlIgnore]
        public System.Collections.Generic.SortedList<long, string> Verbs
        {
            get { return mVerbs; }
            set { mVerbs = value; }
        }

        [Browsable(false)]
        public DictionaryProxy<long, string> Verbs_
        {
            get { return new DictionaryProxy<long, string>(Verbs); }
            set { value.getDict(Verbs); }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            int counter = startIndex + 3; // Skip name, display_identifier and num-value-pair

            long pairCount = parameterList[counter++].parse2IntVal();
            while (counter < parameterList.Count)
            {
                var val = parameterList[counter++];
                if (val == A2LC_DefaultValue)
                {
                    DefaultValue = parameterList[counter++].unescapeStr();
                    continue;
                }

                // Keys may be written as decimals; they are rounded away from zero (2.5 becomes 3,
                // -2.5 becomes -3) before use as integer keys.
                long x = Convert.ToInt64(Math.Round(val.parse2DoubleVal(false), 0, MidpointRounding.AwayFromZero));
                string y = parameterList[counter++].unescapeStr();
                if (Verbs.ContainsKey(x))
                {
                    parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Properties.Resources.strVerbAlreadyExisting, x)));
                    continue;
                }
                Verbs[x] = y;
            }
            if (Verbs.Count != pairCount)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, string.Format(Properties.Resources.strNumberValuePairsInvalid, pairCount, Verbs.Count)));
            return true;
        }

        /// <summary>
        /// Converts a raw value into a corresponding verbal representation
        /// </summary>
        /// <param name="rawValue"></param>
        /// <returns></returns>
        public string ToPhysical(double rawValue)
        {
            // NaN is tested first because Convert.ToInt64 throws on NaN; a missing key falls back
            // to DefaultValue, then to the number's own text.
            if (!double.IsNaN(rawValue) && Verbs.TryGetValue(Convert.ToInt64(rawValue), out string val))
                return val;
            if (!string.IsNullOrEmpty(DefaultValue))
                return DefaultValue;
            return rawValue.ToString();
        }

        /// <summary>
        /// Converts a verbal representation into a raw value
        /// </summary>
        /// <param name="strValue"></param>
        /// <returns></returns>
        public double ToRaw(string strValue)
        {
            // Empty, null or unknown text maps to raw 0, so 0 is ambiguous when 0 is also a real
            // key.
            if (string.IsNullOrEmpty(strValue))
                return 0;
            int index = Verbs.IndexOfValue(strValue);
            if (index < 0)
                return 0;
            return Verbs.Keys[index];
        }
    }

    ///3.8.6 COMPU_VTAB_RANGE
    ///
    ///This conversion table allows the evaluation of values which are situated in one of the n defined ranges.
    /// <summary>
    /// using intervall
    /// </summary>
    public sealed class A2LCOMPU_VTAB_RANGE : A2LCOMPU_TAB_BASE
    {
        readonly System.Collections.Generic.Dictionary<string, System.Collections.Generic.List<sRange>> m_verbs;

        internal A2LCOMPU_VTAB_RANGE(int startLine) : base(startLine)
        {
            m_verbs = new System.Collections.Generic.Dictionary<string, System.Collections.Generic.List<sRange>>();
        }

        [XmlIgnore]
        [Category("Data")]
        public System.Collections.Generic.Dictionary<string, System.Collections.Generic.List<sRange>> Verbs
        {
            get { return m_verbs; }
        }

        [Browsable(false)]
        public DictionaryProxyComplex<string, System.Collections.Generic.List<sRange>> Verbs_
        {
            get { return new DictionaryProxyComplex<string, System.Collections.Generic.List<sRange>>(Verbs); }
            set { value.getDict(Verbs); }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int counter = startIndex;
            Name = parameterList[counter++];
            Description = parameterList[counter++].unescapeStr();
            long pairCount = parameterList[counter++].parse2IntVal();
            while (counter < parameterList.Count)
            {
                var val = parameterList[counter++];
                if (val == A2LC_DefaultValue)
                    DefaultValue = parameterList[counter++].unescapeStr();
                else
                {
                    var x1 = val.parse2DoubleVal(false);
                    var x2 = parameterList[counter++].parse2DoubleVal(false);
                    var y = parameterList[counter++].unescapeStr();
                    // Entries are grouped by text, so several ranges may share one label;
                    // Verbs.Count therefore counts distinct labels, not ranges, and the pairCount
                    // check can report a mismatch for valid input that reuses a label.
                    if (!Verbs.TryGetValue(y, out System.Collections.Generic.List<sRange> ranges))
                        Verbs[y] = ranges = new System.Collections.Generic.List<sRange>();
                    ranges.Add(new sRange { Min = x1, Max = x2 });
                }
            }
            if (Verbs.Count != pairCount)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, string.Format(Properties.Resources.strNumberValuePairsInvalid, pairCount, Verbs.Count)));
            return true;
        }

        /// <summary>
        /// Converts a raw value into a corresponding verbal representation
        /// </summary>
        /// <param name="rawValue"></param>
        /// <returns></returns>
        public string ToPhysical(double rawValue)
        {
            // Dictionary enumeration order is used, so when ranges overlap the label found first
            // wins; bounds are inclusive on both ends.
            foreach (var arr in Verbs)
                foreach (sRange range in arr.Value)
                    if (rawValue >= range.Min && rawValue <= range.Max)
                        return arr.Key;
            return DefaultValue;
        }

        /// <summary>
        /// Converts a verbal representation into a raw value
        /// </summary>
        /// <param name="physValue"></param>
        /// <returns></returns>
        public double ToRaw(string physValue)
        {
            // The lower bound of the first range parsed for the label is returned; an unknown
            // label returns 0.
            if (Verbs.TryGetValue(physValue, out System.Collections.Generic.List<sRange> ranges))
                return ranges[0].Min;
            return 0;
        }
    }

    ///3.15 CALIBRATION_METHOD
    /// <summary>
    /// 3.15.1 Sample and keyword definition
    /// </summary>
    public sealed class A2LCALIBRATION_METHOD : A2LNODE
    {
        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LCALIBRATION_METHOD(int startLine) : base(startLine) { }

        string mMethod;
        int mVersion;

        /// <summary>
        /// name of the calibration method
        /// </summary>
        [Category("Data")]
        public string Method
        {
            get { return mMethod; }
            set { mMethod = value; }
        }

        /// <summary>
        /// the calibration method specific version (counter)
        /// </summary>
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public int Version
        {
            get { return mVersion; }
            set { mVersion = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int counter = startIndex;
            Method = parameterList[counter++];
            // The version is parsed as a long and cast, so values above int range wrap.
            Version = (int)parameterList[counter++].parse2IntVal();            
            return true;
        }
    }

    ///3.16 CALIBRATION_HANDLE
    /// <summary>
    /// 3.16.1 Sample and keyword definition
    /// </summary>
    public sealed class A2LCALIBRATION_HANDLE : A2LNODE
    {
        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LCALIBRATION_HANDLE(int startLine) : base(startLine) { }

        System.Collections.Generic.List<uint> mHandles;
        string mText;

        /// <summary>
        /// Handle for reserving calibration or paging memory on the ECU.
        /// Multiple enumerated Handle parameters mean: handle parameters belong to the calibration handle text address space.
        /// </summary>
        [Category("Data")]
        public System.Collections.Generic.List<uint> Handles
        {
            get { return mHandles; }
            set { mHandles = value; }
        }

        /// <summary>
        /// Text referencing a sub tree in an XML file, containing text
        /// additionally describing the calibration handle.
        /// This may be e.g. information for a VFB developer where to position a calibration
        /// in a memory segment.
        /// </summary>
        [Category("Data")]
        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int counter = startIndex;
            while (counter < parameterList.Count)
            {
                // CALIBRATION_HANDLE_TEXT takes the next parameter as text; every other parameter
                // is read as a numeric handle, so an unknown keyword would fail to parse as a
                // number.
                if (parameterList[counter] == "CALIBRATION_HANDLE_TEXT")
                {
                    Text = parameterList[++counter];
                    ++counter;
                }
                else
                {
                    if (Handles == null)
                        Handles = new System.Collections.Generic.List<uint>();
                    // The cast to uint keeps the low 32 bits, so negative or oversized values
                    // wrap.
                    Handles.Add((uint)parameterList[counter++].parse2IntVal());
                }
            }
            return true;
        }
    }

    ///3.17 ANNOTATION
    /// <summary>
    /// 3.17.1 Sample and keyword definition (the ANNOTATION is defined as particular stuff for a given (AML) project.)
    /// </summary>
    public sealed class A2LANNOTATION : A2LNODE
    {
        /// <summary>
        /// standard constructor
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LANNOTATION(int startLine) : base(startLine) { }

        string mLabel;
        string mOrigin;

        /// <summary>
        /// annotation text
        /// </summary>
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Data")]
        public string Label
        {
            get { return mLabel; }
            set { mLabel = value; }
        }

        /// <summary>
        /// tool specific origin of comment, allows multiple comments per object,
        /// e.g. “CAL/31.03.95/USER”
        /// </summary>
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Data")]
        public string Origin
        {
            get { return mOrigin; }
            set { mOrigin = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            // An annotation with no parameters is reported as not parsed.
            if (startIndex == parameterList.Count)
                return false;

            int counter = startIndex;
            while (counter < parameterList.Count)
            {
                // Unknown keywords are skipped without consuming an argument.
                switch (parameterList[counter++])
                {
                    case "ANNOTATION_LABEL":
                        Label = parameterList[counter++].unescapeStr();
                        break;
                    case "ANNOTATION_ORIGIN":
                        Origin = parameterList[counter++].unescapeStr();
                        break;
                }
            }
            return true;
        }

        #region Function
        /// <summary>
        /// returns the annotation label
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        { return Label; }
        #endregion
    }
}
