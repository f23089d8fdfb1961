/*
 * Describes a shared measurement definition. Parsing reads data type, conversion, resolution,
 * accuracy and a limit pair in that fixed order and sorts the limits ascending. It then handles
 * optional keyword groups: format, unit, byte order, masks, the discrete flag, matrix dimensions,
 * layout and address type. It derives directly from the conversion-reference base, so it has no
 * record layout or extended limits. The defaults are a resolution of 1, an all-ones bit mask and a
 * zero error mask.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Xml.Serialization;
using bravelia.Helpers;
using System;

namespace bravelia.ASAP2
{
    public sealed class A2LTYPEDEF_MEASUREMENT : A2LTYPEDEF_CONVERSION_REF
    {
        #region fields

        DATA_TYPE mDataType;
        int mResolution = 1;
        double mAccuracy = default(double);
        ulong mBitMask = default(ulong);
        ulong mErrorMask = default(ulong);
        bool mDiscrete = default;
        int[] mMatrixDim;
        INDEX_MODE mLayout = default(INDEX_MODE);
        ADDR_TYPE mAddrType;

        #endregion

        #region constr/destr

        internal A2LTYPEDEF_MEASUREMENT(int startLine) : base(startLine) 
        {
            // Field initializers run before this body, so these assignments set the final
            // defaults: mBitMask ends as ulong.MaxValue rather than the zero from its initializer,
            // matching the BitMask DefaultValue.
            mResolution = 1;
            mBitMask = ulong.MaxValue;
        }

        #endregion

        #region properties

        /// <summary>
        /// ReadOnly only affects property-grid editing; the parser still assigns the value through
        /// the setter.
        /// </summary>
        [XmlAttribute, Category("Data"), ReadOnly(true)]
        public DATA_TYPE DataType
        {
            get => mDataType;
            set => mDataType = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(1)]
        public int Resolution
        {
            get => mResolution;
            set => mResolution = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(0.0)]
        public double Accuracy
        {
            get => mAccuracy;
            set => mAccuracy = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(typeof(ulong), "0xFFFFFFFFFFFFFFFF"),
            TypeConverter(typeof(TCHexType))]
        public ulong BitMask
        {
            get => mBitMask;
            set => mBitMask = value;
        }


        /// <summary>
        /// Zero is the default, so XML serialization omits the attribute when no error mask was
        /// parsed.
        /// </summary>
        [XmlAttribute, Category("Data"), DefaultValue(typeof(ulong), "0x0000000000000000"),
            TypeConverter(typeof(TCHexType))]
        public ulong ErrorMask
        {
            get => mErrorMask;
            set => mErrorMask = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(false)]
        public bool Discrete
        {
            get => mDiscrete;
            set => mDiscrete = value;
        }

        /// <summary>
        /// Stays null unless a matrix-dimension keyword is parsed.
        /// </summary>
        [Category("Data")]
        public int[] MatrixDim
        {
            get => mMatrixDim;
            set => mMatrixDim = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(INDEX_MODE.NotSet)]
        public INDEX_MODE Layout
        {
            get => mLayout;
            set => mLayout = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(ADDR_TYPE.DIRECT)]
        public ADDR_TYPE AddrType
        {
            get => mAddrType;
            set => mAddrType = value;
        }


        #endregion

        #region methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            // The fixed fields begin two entries past startIndex; the entries before them are not
            // read here.
            int serCount = startIndex + 2;
            DataType = parse2Enum<DATA_TYPE>(parameterList[serCount++], parser);
            Conversion = parameterList[serCount++];
            Resolution = (int)parameterList[serCount++].parse2IntVal();
            Accuracy = parameterList[serCount++].parse2DoubleVal();
            var lower = parameterList[serCount++].parse2DoubleVal();
            var upper = parameterList[serCount++].parse2DoubleVal();
            // Only normal limits exist here; for example, 10 and -10 give LowerLimit -10 and
            // UpperLimit 10.
            LowerLimit = Math.Min(lower, upper);
            UpperLimit = Math.Max(lower, upper);
            while (serCount < parameterList.Count)
            {
                string keyword = parameterList[serCount++];
                switch (keyword)
                {
                    case A2LC_Format: Format = parameterList[serCount++]; break;
                    case A2LC_PhysUnit: PhysUnit = parameterList[serCount++]; break;
                    case A2LC_ByteOrder: ByteOrder = parse2Enum<BYTEORDER_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_BitMask: BitMask = (ulong)parameterList[serCount++].parse2IntVal(); break;
                    case A2LC_ErrorMask: ErrorMask = (ulong)parameterList[serCount++].parse2IntVal(); break;
                    // A flag keyword without an argument, so only the keyword token is consumed.
                    case A2LC_Discrete: Discrete = true; break;
                    // serCount is passed by reference and advanced past the parsed integers.
                    case A2LC_MatrixDim: MatrixDim = A2LParser.parseIntArray(ref serCount, ref parameterList); break;
                    case A2LC_Layout: Layout = parse2Enum<INDEX_MODE>(parameterList[serCount++], parser); break;
                    case A2LC_ADDRESS_TYPE: AddrType = parse2Enum<ADDR_TYPE>(parameterList[serCount++], parser); break;
                }
            }
            return true;
        }

        #endregion
    }
}
