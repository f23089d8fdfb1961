/*
 * Describes a shared characteristic definition parsed from a token list. Characteristic type,
 * record layout, maximum difference, conversion and two limits come in that order, and the
 * remaining tokens are keyword/argument groups. The limits are sorted ascending and copied into
 * the extended limits, which an extended-limits keyword can later replace. The bitmask starts with
 * all bits set, and the matrix dimensions stay null unless the matching keyword appears.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LTYPEDEF_CHARACTERISTIC : A2LTYPEDEF_RECORDLAYOUT_REF
    {
        #region fields

        CHAR_TYPE mCharType;
        /// <summary>
        /// All 64 bits set means no masking; this matches the DefaultValue attribute, so XML
        /// serialization leaves the attribute out while it is unchanged.
        /// </summary>
        ulong mBitmask = ulong.MaxValue;
        int mNumber;
        bool mDiscrete;
        EncodingType mEncoding;
        int[] mMatrixDim;

        #endregion

        #region construct./destr.

        internal A2LTYPEDEF_CHARACTERISTIC(int startLine) : base(startLine) 
        {
        }

        #endregion

        #region properties

        [XmlAttribute, Category("Data")]
        public CHAR_TYPE CharType { get => mCharType; set => mCharType = value; }

        [XmlAttribute, Category("Data"), DefaultValue(typeof(ulong), "0xFFFFFFFFFFFFFFFF"),
            TypeConverter(typeof(TCHexType))]
        public ulong Bitmask { get => mBitmask; set => mBitmask = value; }

        [XmlAttribute, Category("Data"), DefaultValue(0)]
        public int Number { get => mNumber; set => mNumber = value; }

        [XmlAttribute, Category("Data"), DefaultValue(false)]
        public bool Discrete { get => mDiscrete; set => mDiscrete = value; }

        [Category("Data"), DefaultValue(EncodingType.ASCII),
            Description("Encoding to use for ASCII-typed characteristics.")]
        public EncodingType Encoding
        {
            get => mEncoding;
            set => mEncoding = value;
        }

        [Category("Data")]
        public int[] MatrixDim
        {
            get => mMatrixDim;
            set => mMatrixDim = value;
        }

        #endregion

        #region methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            int serCount = startIndex + 2;
            // Unlike the axis definition, the type comes first and there is no maximum-axis-points
            // field.
            CharType = parse2Enum<CHAR_TYPE>(parameterList[serCount++], parser);
            RecordLayout = parameterList[serCount++];
            MaxDiff = parameterList[serCount++].parse2DoubleVal();
            Conversion = parameterList[serCount++];
            var lower = parameterList[serCount++].parse2DoubleVal();
            var upper = parameterList[serCount++].parse2DoubleVal();
            // For example, a lower limit of 5 and an upper limit of -5 give LowerLimit -5 and
            // UpperLimit 5, and the same pair for the extended limits.
            LowerLimitEx = LowerLimit = Math.Min(lower, upper);
            UpperLimitEx = UpperLimit = Math.Max(lower, upper);
            // Each pass reads one keyword and then as many arguments as that keyword takes; a
            // token that matches no case is passed over on its own.
            while (serCount < parameterList.Count)
            {
                switch (parameterList[serCount++])
                {
                    case A2LC_Format: Format = parameterList[serCount++]; break;
                    case A2LC_PhysUnit: PhysUnit = parameterList[serCount++]; break;
                    case A2LC_ByteOrder: ByteOrder = parse2Enum<BYTEORDER_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_StepSize: StepSize = parameterList[serCount++].parse2DoubleVal(); break;
                    // This is a flag keyword with no argument, so serCount is not advanced any
                    // further.
                    case A2LC_Discrete: Discrete = true; break;
                    case A2LC_ExLimits:
                        lower = parameterList[serCount++].parse2DoubleVal();
                        upper = parameterList[serCount++].parse2DoubleVal();
                        LowerLimitEx = Math.Min(lower, upper);
                        UpperLimitEx = Math.Max(lower, upper);
                        break;
                    case A2LC_ENCODING: Encoding = parse2Enum<EncodingType>(parameterList[serCount++], parser); break;
                    case A2LC_Number: Number = (int)parameterList[serCount++].parse2IntVal(); break;
                    case A2LC_BitMask: Bitmask = (ulong)parameterList[serCount++].parse2IntVal(); break;
                    case A2LC_DisplayId: DisplayName = parameterList[serCount++]; break;
                    // parseIntArray takes serCount by reference and moves it past the values it
                    // reads, so the loop continues after the array.
                    case A2LC_MatrixDim: MatrixDim = A2LParser.parseIntArray(ref serCount, ref parameterList); break;
                }
            }
            return true;
        }

        #endregion
    }
}
