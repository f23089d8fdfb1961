/*
 * Describes a shared axis definition read from a token list. Input quantity, record layout,
 * maximum difference, conversion, maximum axis points and a lower/upper limit pair come in that
 * fixed order, followed by optional keyword groups. Normal and extended limits are always stored
 * in ascending order. The deposit mode comes from the file when given; otherwise the first read of
 * Deposit falls back to the module's common settings and caches that value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using System.ComponentModel.Design;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LTYPEDEF_AXIS : A2LTYPEDEF_RECORDLAYOUT_REF
    {
        #region fields

        DEPOSIT_TYPE mDeposit;
        string mInputQuantity;
        int mMaxAxisPoints;
        MONOTONY_TYPE mMonotony;

        #endregion

        #region constr/destr

        internal A2LTYPEDEF_AXIS(int startLine) : base(startLine) 
        {
        }

        #endregion

        #region properties

        [XmlAttribute, Category("Data"), DefaultValue(null),
            TypeConverter(typeof(TCMeasurementRef))]
        public string InputQuantity
        {
            get => mInputQuantity;
            set => mInputQuantity = value;
        }

        [XmlAttribute, Category("Data")]
        public int MaxAxisPoints
        {
            get => mMaxAxisPoints;
            set => mMaxAxisPoints = value;
        }

        [XmlAttribute, ReadOnly(true), Category("Data"), DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        public DEPOSIT_TYPE Deposit
        {
            get
            {
                // Takes the deposit from the module's common node on first use and stores it, so
                // later changes to that node are not seen; if there is no common node, the value
                // stays NotSet.
                if (mDeposit == DEPOSIT_TYPE.NotSet)
                {
                    A2LMOD_COMMON common = getParent<A2LMODULE>().getNode<A2LMOD_COMMON>(false);
                    if(common!=null)
                        mDeposit = common.DEPOSIT;
                }
                return mDeposit;
            }
            set => mDeposit = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(MONOTONY_TYPE.NotSet)]
        public MONOTONY_TYPE Monotony
        {
            get => mMonotony;
            set => mMonotony = value;
        }

        #endregion

        #region methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            int serCount = startIndex + 2;
            InputQuantity = parameterList[serCount++];
            RecordLayout = parameterList[serCount++];
            MaxDiff = parameterList[serCount++].parse2DoubleVal();
            Conversion = parameterList[serCount++];
            MaxAxisPoints = (int)parameterList[serCount++].parse2IntVal();
            var lower = parameterList[serCount++].parse2DoubleVal();
            var upper = parameterList[serCount++].parse2DoubleVal();
            // Min/Max make the pair order-independent: limits of 100 and 0 give LowerLimit 0 and
            // UpperLimit 100. The extended limits start equal to these until an extended-limits
            // keyword replaces them.
            LowerLimitEx = LowerLimit = Math.Min(lower, upper);
            UpperLimitEx = UpperLimit = Math.Max(lower, upper);
            while (serCount < parameterList.Count)
            {
                string keyword = parameterList[serCount++];
                switch (keyword)
                {
                    case A2LC_Format: Format = parameterList[serCount++]; break;
                    case A2LC_PhysUnit: PhysUnit = parameterList[serCount++]; break;
                    // Writing the field directly means a deposit given here stops the Deposit
                    // getter from falling back to the module default.
                    case A2LC_Deposit: mDeposit = parse2Enum<DEPOSIT_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_Monotony: Monotony = parse2Enum<MONOTONY_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_ByteOrder: ByteOrder = parse2Enum<BYTEORDER_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_StepSize: StepSize = parameterList[serCount++].parse2DoubleVal(); break;
                    // Only the extended limits change here; the normal limits keep their
                    // positional values.
                    case A2LC_ExLimits:
                        lower = parameterList[serCount++].parse2DoubleVal();
                        upper = parameterList[serCount++].parse2DoubleVal();
                        LowerLimitEx = Math.Min(lower, upper);
                        UpperLimitEx = Math.Max(lower, upper);
                        break;
                }
            }
            return true;
        }

        #endregion
    }
}
