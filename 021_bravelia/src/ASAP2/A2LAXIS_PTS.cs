/*
 * Represents one axis-points object, built either by parsing its token list or from a typedef axis
 * plus an instance. The typedef constructor also registers the object in the project's CharDict.
 * Deposit falls back to the module's common settings when unset, and the input measurement is
 * looked up lazily through the project's MeasDict. getRefNodes scans CharDict for
 * multi-dimensional characteristics whose axis descriptors point at this object. getSize and the
 * description text both read the referenced record layout.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LAXIS_PTS : A2LRECORD_LAYOUT_REF
    {
        #region Fields

        /// <summary>
        /// Starts as ABSOLUTE. If it holds NotSet, the Deposit getter substitutes the module-wide
        /// value on every read instead of storing it.
        /// </summary>
        private DEPOSIT_TYPE mDeposit = DEPOSIT_TYPE.ABSOLUTE;
        /// <summary>
        /// Cache for RefMeasurement. It is only filled by a successful dictionary lookup, so while
        /// it is null each read of RefMeasurement looks the name up again.
        /// </summary>
        private A2LMEASUREMENT mRefMeasurement;
        private string mInputQuantity;
        private int mMaxAxisPoints;
        private MONOTONY_TYPE mMonotony;

        #endregion


        #region Constructors

        internal A2LAXIS_PTS(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Copies monotony, point count, deposit and input quantity from the typedef axis, then
        /// lets the instance's OVERWRITE entries replace input quantity and monotony.
        /// </summary>
        internal A2LAXIS_PTS(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_AXIS tdAxis)
            : base(module, instance, tdAxis)
        {
            Monotony = tdAxis.Monotony;
            MaxAxisPoints = tdAxis.MaxAxisPoints;
            Deposit = tdAxis.Deposit;
            InputQuantity = tdAxis.InputQuantity; // A2L213: Typedef can have no inputquantity
            foreach (A2LOVERWRITE ow in instance.getNodeList<A2LOVERWRITE>(false))
            {
                // Only entries with AxisNo zero or below are applied. If several match, each
                // assignment replaces the previous one, so the last listed entry wins for each
                // field it sets.
                if (ow.AxisNo <= 0)
                {
                    // An empty or null overwrite input quantity keeps the typedef value rather
                    // than clearing it.
                    if (!string.IsNullOrEmpty(ow.InputQuantity))
                        InputQuantity = ow.InputQuantity; // Overwrite
                    if (ow.Monotony != MONOTONY_TYPE.NotSet)
                        Monotony = ow.Monotony;
                }
            }

            // Runs after the overrides are applied. The dictionary key on the next lines is
            // whatever Name holds once this call returns.
            addFromInstance(module, A2LType.AXIS_PTS, tdAxis);

            var gp = module.getParent<A2LPROJECT>();
            // The indexer replaces any existing entry with the same name instead of throwing on a
            // duplicate.
            gp.CharDict[Name] = this;
        }
        #endregion


        #region Public Properties

        /// <summary>
        /// Reference to INPUT_QUANTITY Measurement
        /// </summary>
        [XmlAttribute]
        [Category("Data"), TypeConverter(typeof(TCMeasurementRef))]
        public string InputQuantity
        {
            get { return mInputQuantity; }
            set { mInputQuantity = value; }
        }

        /// <summary>
        /// Maximum number of axis points
        /// </summary>
        [Category("Data")]
        public int MaxAxisPoints
        {
            get { return mMaxAxisPoints; }
            set { mMaxAxisPoints = value; }
        }

        /// <summary>
        /// Axis points deposit mode
        /// </summary>
        [DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        [ReadOnly(true)]
        [Category("Data")]
        public DEPOSIT_TYPE Deposit
        {
            get
            {
                // The fallback is read from the parent module's MOD_COMMON node each time. The
                // stored field itself stays NotSet.
                if (mDeposit == DEPOSIT_TYPE.NotSet)
                    return getParent<A2LMODULE>().getNode<A2LMOD_COMMON>(false).DEPOSIT;

                return mDeposit;
            }
            set { mDeposit = value; }
        }

        /// <summary>
        /// Monotony property of axis points
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        public MONOTONY_TYPE Monotony
        {
            get { return mMonotony; }
            set { mMonotony = value; }
        }

        /// <summary>
        /// Reference to Measurement
        /// </summary>
        [XmlIgnore]
        [ReadOnly(true)]
        [Category("Data")]
        public A2LMEASUREMENT RefMeasurement
        {
            get
            {
                // An empty name or the literal NO_INPUT_QUANTITY means there is no input
                // measurement. It returns null without touching the cache.
                if (string.IsNullOrEmpty(InputQuantity) || InputQuantity == "NO_INPUT_QUANTITY")
                    return null;

                if (mRefMeasurement == null)
                    getParent<A2LPROJECT>().MeasDict.TryGetValue(InputQuantity, out mRefMeasurement);

                return mRefMeasurement;
            }
        }
        #endregion


        #region Overrides

        /// <summary>
        /// Does a linear scan over every entry in CharDict. A characteristic is added once per
        /// matching axis descriptor, so a map whose two axes both use this object appears twice in
        /// the result.
        /// </summary>
        public override A2LNODE[] getRefNodes()
        {
            var gp = getParent<A2LPROJECT>();
            List<A2LNODE> list = new List<A2LNODE>();

            foreach (A2LRECORD_LAYOUT_REF cht in gp.CharDict.Values)
            {
                if (cht is A2LCHARACTERISTIC cwe)
                {
                    switch(cwe.CharType)
                    {
                        case CHAR_TYPE.MAP:
                        case CHAR_TYPE.CURVE:
                        case CHAR_TYPE.CUBOID:
                        case CHAR_TYPE.CUBE_4:
                        case CHAR_TYPE.CUBE_5:
                            // Only these five characteristic types carry axis descriptors that are
                            // checked. Any other type is skipped by the switch.
                            foreach (var ad in cwe.enumChildNodes<A2LAXIS_DESCR>())
                            {
                                // Compares by reference, so only descriptors resolved to this
                                // exact instance match.
                                if (ad.RefAxisPtsRef == this)
                                    list.Add(cwe);
                            }
                            break;
                    }
                }
            }
            return list.ToArray();
        }
        public override int getSize()
        {
            // The size comes from the record layout, with MaxAxisPoints as the element count and
            // int.MaxValue passed as the first argument.
            return findMaxLayoutItemSize(int.MaxValue, RefRecordLayout, null, MaxAxisPoints);
        }

        /// <summary>
        /// Parse data from options
        /// </summary>
        /// <param name="parameterList"></param>
        /// <param name="startIndex"></param>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The base class consumes the leading tokens. Fixed positional fields here start two
            // tokens after startIndex.
            base.parseInternal(parser, ref parameterList, startIndex);

            // The eight fixed fields are read in this order: address, input quantity, record
            // layout, max diff, conversion, point count, lower limit, upper limit.
            int ptr = startIndex + 2;

            // Main params
            Address = (uint)parameterList[ptr++].parse2IntVal();
            InputQuantity = parameterList[ptr++];
            mRecordLayout = parameterList[ptr++];
            MaxDiff = parameterList[ptr++].parse2DoubleVal();
            mConversion = parameterList[ptr++];
            MaxAxisPoints = (int)parameterList[ptr++].parse2IntVal();
            double low = parameterList[ptr++].parse2DoubleVal();
            double up = parameterList[ptr++].parse2DoubleVal();
            // Limits are normalised so lower never exceeds upper. For example, tokens 100 and -5
            // give LowerLimit -5 and UpperLimit 100. The extended limits start as copies of these.
            LowerLimitEx = LowerLimit = Math.Min(low, up);
            UpperLimitEx = UpperLimit = Math.Max(low, up);

            // Optional keywords follow. An unknown token is skipped one at a time, while a known
            // keyword also consumes its arguments. A keyword at the end of the list without its
            // argument makes the index run past Count.
            while (ptr < parameterList.Count)
            {
                string opt = parameterList[ptr++];
                switch (opt)
                {
                    case A2LC_ReadOnly:
                        ReadOnly = true;
                        break;
                    case A2LC_GuardRails:
                        GuardRails = true;
                        break;
                    case A2LC_Format:
                        mFormat = parameterList[ptr++];
                        break;
                    case A2LC_PhysUnit:
                        mPhysUnit = parameterList[ptr++];
                        break;
                    case A2LC_Deposit:
                        mDeposit = this.parse2Enum<DEPOSIT_TYPE>(parameterList[ptr++], parser);
                        break;
                    case A2LC_Monotony:
                        Monotony = this.parse2Enum<MONOTONY_TYPE>(parameterList[ptr++], parser);
                        break;
                    case A2LC_ByteOrder:
                        mByteOrder = this.parse2Enum<BYTEORDER_TYPE>(parameterList[ptr++], parser);
                        break;
                    case A2LC_EcuAdrExt:
                        AddressExtension = (int)parameterList[ptr++].parse2IntVal();
                        break;
                    case A2LC_DisplayId:
                        mDisplayName = parameterList[ptr++];
                        break;
                    case A2LC_StepSize:
                        StepSize = parameterList[ptr++].parse2DoubleVal();
                        break;
                    case A2LC_MaxRefresh:
                        // MAX_REFRESH takes two tokens: the scaling unit first, then the rate.
                        MaxRefreshUnit = (ScalingUnits)parameterList[ptr++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[ptr++].parse2IntVal();
                        break;
                    // Uses the same min/max normalisation as the main limits and replaces the
                    // copies set above.
                    case A2LC_ExLimits:
                        low = parameterList[ptr++].parse2DoubleVal();
                        up = parameterList[ptr++].parse2DoubleVal();
                        LowerLimitEx = Math.Min(low, up);
                        UpperLimitEx = Math.Max(low, up);                        
                        break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[ptr++];
                        SymbolOffset = (int)parameterList[ptr++].parse2IntVal();
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[ptr++];
                        break;
                    case A2LC_RefMemSeg:
                        mMemorySegmentRef = parameterList[ptr++];
                        break;
                    case A2LC_CalAccess:
                        CalibAccess = this.parse2Enum<CALIBRATION_ACCESS>(parameterList[ptr++], parser);
                        break;
                }
            }
            return true;
        }

        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            var sb = new StringBuilder();
            // Any exception, such as a missing record layout or an empty AxisPts list, stops the
            // text at whatever was appended so far instead of propagating.
            try
            {
                addMaxText(sb, Description);
                // The display name is put in front of the description, and only when it differs
                // from Name.
                if (!string.IsNullOrEmpty(mDisplayName) && mDisplayName != Name)
                    sb.Insert(0, "Displayname:\t" + DisplayName + "\n");
                var rlo = RefRecordLayout;
                var rmt = RefMeasurement;

                sb.Append('\n');
                sb.Append(
                    $"Address:\t\t0x{Address:X}\nElements:\t{MaxAxisPoints}\n");
                // The data type shown is that of the layout's first axis-points entry.
                var dt = rlo.AxisPts[0].DataType;
                var unit = (rmt != null) ? RefMeasurement.Unit : string.Empty;
                sb.Append($"Data type:\t{dt}\n");
                var inc = RefCompuMethod.GetMinIncrement(LowerLimit, UpperLimit, A2LCONVERSION_REF.getDecimalCount(Format), dt);
                sb.Append($"Increment:\t{inc} {unit}\n");
                sb.Append($"Limits:\t\t{LowerLimit}..{UpperLimit} {unit}\n");
                // Extended limits are listed only when they differ from the normal ones and are
                // not a single point. For example, limits 0..100 with extended 0..0 print nothing
                // extra.
                if ((LowerLimitEx != LowerLimit || UpperLimitEx != UpperLimit) && LowerLimitEx != UpperLimitEx)
                    sb.Append($"Limits(ext):\t{LowerLimitEx}..{UpperLimitEx} {unit}\n");
            }
            catch { }
            // The text collected so far, possibly partial, is handed to the base overload along
            // with the user-object and line-limit options.
            return getDescriptionAndAnnotation(sb.ToString(), addUserObjects, maxLines);
        }
        #endregion
    }
}
