/*
 * Holds the record-layout side of a calibration object in an A2L model: the layout name and its
 * lazily resolved A2LRECORD_LAYOUT, limits and step data, read-only detection through the module's
 * memory description, and conversion of raw values to text with limit checks. A static helper sums
 * the byte size of layout entries that come before a given position, and subclasses supply
 * getSize, which also serves as the memory size. For variant-coded objects, getAddress turns a
 * list of criterion values into a position in the VAR_ADDRESS list. It encodes the value indices
 * as a mixed-radix number and skips forbidden combinations.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public abstract class A2LRECORD_LAYOUT_REF : A2LCONVERSION_REF
    {
        /// <summary>
        /// Tri-state cache for isReadOnly; UNDEF is the default value and means the state has not
        /// been computed yet.
        /// </summary>
        private enum ReadOnlyState
        {
            UNDEF,
            READONLY,
            NONE,
        }

        protected string mRecordLayout;
        private ReadOnlyState mReadOnlyState;
        /// <summary>
        /// Cached lookup result for RecordLayout; the setter clears it and RefRecordLayout fills it
        /// on demand.
        /// </summary>
        private A2LRECORD_LAYOUT mRefRecordLayout;

        internal A2LRECORD_LAYOUT_REF(int startLine) : base(startLine) { }

        /// <summary>
        /// Builds the object from a typedef reference for an instance: copies the layout name, max
        /// diff, extended limits and step size, then lets OVERWRITE children of the instance
        /// replace the extended limits.
        /// </summary>
        protected A2LRECORD_LAYOUT_REF(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_RECORDLAYOUT_REF tdRecLayout)
            : base(module, instance, tdRecLayout)
        {
            mRecordLayout = tdRecLayout.RecordLayout;
            MaxDiff = tdRecLayout.MaxDiff;
            LowerLimitEx = tdRecLayout.LowerLimitEx;
            UpperLimitEx = tdRecLayout.UpperLimitEx;
            StepSize = tdRecLayout.StepSize;
            foreach (var overwrite in instance.getNodeList<A2LOVERWRITE>(false))
            {
                // Only overwrites with AxisNo zero or below and both extended limits set take
                // effect; with several matches, the last one in list order wins.
                if (overwrite.AxisNo <= 0 && !double.IsNaN(overwrite.LowerLimitEx) && !double.IsNaN(overwrite.UpperLimitEx))
                {
                    LowerLimitEx = overwrite.LowerLimitEx;
                    UpperLimitEx = overwrite.UpperLimitEx;
                }
            }
        }

        //> data

        [XmlAttribute]
        [Category("Data")]
        public string RecordLayout
        {
            get { return mRecordLayout; }
            set
            {
                // Clearing the cached layout makes the next RefRecordLayout read resolve the new
                // name.
                mRefRecordLayout = null;
                mRecordLayout = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(0d)]
        public double MaxDiff { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(false)]
        public bool ReadOnly { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(false)]
        public bool GuardRails { get; set; }

        [XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimitEx { get; set; }

        [XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimitEx { get; set; }

        [XmlIgnore]
        [Category("Data")]
        [ReadOnly(true)]
        public A2LRECORD_LAYOUT RefRecordLayout
        {
            get
            {
                // Resolved by name from the project's RecLayDict; an unknown name leaves the field
                // null, so the lookup runs again on each read, and a null or empty name returns
                // null without any lookup.
                if (mRefRecordLayout == null && !string.IsNullOrEmpty(mRecordLayout))
                    getParent<A2LPROJECT>().RecLayDict.TryGetValue(mRecordLayout, out mRefRecordLayout);
                return mRefRecordLayout;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        public double StepSize { get; set; } = double.NaN;

        public bool isReadOnly()
        {
            // Computed once and then cached: true when the ReadOnly flag is set, otherwise when
            // the memory entry containing Address reports IsReadOnly; changes made after the first
            // call are not picked up.
            if (mReadOnlyState == ReadOnlyState.UNDEF)
            {
                mReadOnlyState = ReadOnly ? ReadOnlyState.READONLY : ReadOnlyState.NONE;
                if (mReadOnlyState == ReadOnlyState.NONE)
                {
                    // memory is readyonly too
                    var c = getMemorySegment();
                    if ((c != null) && c.IsReadOnly)
                        mReadOnlyState = ReadOnlyState.READONLY;
                }
            }
            return mReadOnlyState == ReadOnlyState.READONLY;
        }

        public IA2LMemory getMemorySegment()
        {
            // Returns null when there is no parent module or no MOD_PAR.
            var module = getParent<A2LMODULE>();
            if (module == null)
                return null;

            var mod_par = module.getNode<A2LMOD_PAR>(false);
            if (mod_par == null)
                return null;

            //search segment of characteristic
            var memArr = new List<IA2LMemory>(mod_par.getNodeList<A2LMEMORY_SEGMENT>(false).ToArray());
            // Segments are listed first and layouts appended after them. The list is searched from
            // the end, so a matching MEMORY_LAYOUT wins over a MEMORY_SEGMENT, and later entries
            // win over earlier ones.
            memArr.AddRange(mod_par.getNodeList<A2LMEMORY_LAYOUT>(false).ToArray());

            for (int i = memArr.Count - 1; i >= 0; i--)
            {
                var mem = memArr[i];
                if (mem.contains(Address))
                    return mem;
            }

            return null;
        }



        public A2LFUNCTION getDefCharacteristicFunction()
        {
            // Returns the first function in RefFunctions whose DEF_CHARACTERISTIC lists this
            // object; entries that are not A2LFUNCTION or lack that block are skipped, and null is
            // returned when nothing matches.
            foreach (A2LREFBASE refName in RefFunctions)
            {
                var s = refName as A2LFUNCTION;
                if (s != null)
                {
                    var l_def_charact = s.getNode<A2LDEF_CHARACTERISTIC>(false);
                    if (l_def_charact == null)
                        continue;

                    if (l_def_charact.ReferencedNodes.Contains(this))
                        return s;
                }
            }
            return null;
        }

        /// <summary>
        /// Checks the extended limits first. The plain limits are checked only when the extended
        /// ones pass and differ from them, so a value outside the plain limits but inside the
        /// extended ones is flagged by the second call. The data type comes from the layout's
        /// function values; the dt argument is used only when no layout is found.
        /// </summary>
        public string toStringValue(double rawValue, ValueObjectFormat format, DATA_TYPE dt,
            out bool lowerLimitViolated, out bool upperLimitViolated, out bool lowerLimitExViolated, out bool upperLimitExViolated)
        {
            var numberOfDecimals = DecimalCount;
            var compuMethod = RefCompuMethod;
            var layout = RefRecordLayout;
            var dataType = layout != null ? layout.FncValues.DataType : dt;
            var res = toStringValue(rawValue, format, dataType, compuMethod, numberOfDecimals,
                LowerLimitEx, UpperLimitEx, out lowerLimitExViolated, out upperLimitExViolated);
            // Seeds the plain-limit flags with the extended results, so they are already correct
            // when the method returns early.
            lowerLimitViolated = lowerLimitExViolated;
            upperLimitViolated = upperLimitExViolated;
            if (lowerLimitExViolated || upperLimitExViolated || ((LowerLimitEx == LowerLimit) && (UpperLimitEx == UpperLimit)))
                return res;

            return toStringValue(rawValue, format, dataType, compuMethod, numberOfDecimals,
                LowerLimit, UpperLimit, out lowerLimitViolated, out upperLimitViolated);
        }

        //< data



        //> [STATIC] helpers ==========================================
        static internal int findMaxLayoutItemSize(int firstPos, A2LRECORD_LAYOUT layout, IList<A2LAXIS_DESCR> refAxisPts, int noAxisPts)
        {
            // Adds up the bytes of layout entries in list order until it reaches one whose
            // Position is not below firstPos. Most items start at an offset aligned with alignUp
            // to the layout's alignment for their type. Axis points and function values use the
            // maximum counts from refAxisPts, or noAxisPts for axis points when refAxisPts is
            // null. Pointer-addressed items add only the pointer width.
            int s = 0;
            int idx = 0;
            var read_values = layout.LayoutEntries;
            A2LRECORD_LAYOUT.ItemLayoutDesc itemLayoutDesc;
            // idx is incremented before the body runs, so the current entry is read at idx - 1;
            // the assignment inside the condition fetches it for the body.
            while (idx++ < read_values.Count && firstPos > (itemLayoutDesc = read_values[idx - 1]).Position)
            {
                var dataType = itemLayoutDesc.DataType;
                var align = layout.GetAlignment(dataType);
                // >>> AxisRescaleLayoutDesc
                var axisRescaleLayoutDesc = itemLayoutDesc as A2LRECORD_LAYOUT.AxisRescaleLayoutDesc;
                if (axisRescaleLayoutDesc != null && axisRescaleLayoutDesc.AdressType == ADDR_TYPE.DIRECT)
                {
                    s = s.alignUp(align);
                    // Each rescale pair is two values of the item's data type; for example, 3
                    // pairs of UWORD add 2*2*3 = 12 bytes.
                    s += dataType.getSizeInByte() * 2 * axisRescaleLayoutDesc.MaxNoRescalePairs;
                    continue;
                }

                // >>> AxisPtsLayoutDesc
                var axisPtsLayoutDesc = itemLayoutDesc as A2LRECORD_LAYOUT.AxisPtsLayoutDesc;
                if (axisPtsLayoutDesc != null)
                {
                    switch (axisPtsLayoutDesc.AdressType)
                    {
                        case ADDR_TYPE.DIRECT:
                            s = s.alignUp(align);
                            s += dataType.getSizeInByte() * (refAxisPts != null ? refAxisPts[axisPtsLayoutDesc.AxisIdx].MaxAxisPoints : noAxisPts);
                            break;
                        case ADDR_TYPE.PBYTE:
                            // A byte pointer adds one byte with no alignment, while the wider
                            // pointers below align to UWORD, ULONG or A_INT64.
                            s += 1;
                            break;
                        case ADDR_TYPE.PWORD:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.UWORD));
                            s += 2;
                            break;
                        case ADDR_TYPE.PLONG:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.ULONG));
                            s += 4;
                            break;
                        case ADDR_TYPE.PLONGLONG:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.A_INT64));
                            s += 8;
                            break;
                    }
                    continue;
                }
                // >>> NoAxisPtsLayoutDesc
                if (itemLayoutDesc is A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc)
                {
                    s = s.alignUp(align);
                    s += dataType.getSizeInByte();
                    continue;
                }

                // >>> FncValuesLayoutDesc
                var fncValuesLayoutDesc = itemLayoutDesc as A2LRECORD_LAYOUT.FncValuesLayoutDesc;
                if (fncValuesLayoutDesc != null)
                {
                    switch (fncValuesLayoutDesc.AdressType)
                    {
                        case ADDR_TYPE.DIRECT:
                            s = s.alignUp(align);
                            // Function values take the element size times the product of all axis
                            // lengths. For example, UWORD with axes of 8 and 4 points gives 2*4*8
                            // = 64 bytes. Without refAxisPts, only one element is counted.
                            int groupSize = dataType.getSizeInByte();
                            if (refAxisPts != null)
                            {
                                for (int i = refAxisPts.Count - 1; i >= 0; i--)
                                {
                                    int axis_pts = refAxisPts[i].MaxAxisPoints;
                                    switch (fncValuesLayoutDesc.IndexMode)
                                    {
                                        // In alternating modes the named axis counts twice; with
                                        // ALTERNATE_WITH_X, the example above becomes 2*16*4 = 128
                                        // bytes.
                                        case INDEX_MODE.ALTERNATE_WITH_X:
                                            if (i == 0) axis_pts *= 2;
                                            break;
                                        case INDEX_MODE.ALTERNATE_WITH_Y:
                                            if (i == 1) axis_pts *= 2;
                                            break;
                                    }
                                    groupSize *= axis_pts;
                                }
                            }
                            s += groupSize;
                            break;
                        case ADDR_TYPE.PBYTE:
                            s += 1;
                            break;
                        case ADDR_TYPE.PWORD:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.UWORD));
                            s += 2;
                            break;
                        case ADDR_TYPE.PLONG:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.ULONG));
                            s += 4;
                            break;
                        case ADDR_TYPE.PLONGLONG:
                            s = s.alignUp(layout.GetAlignment(DATA_TYPE.A_INT64));
                            s += 8;
                            break;
                    }
                }
            }
            return s;
        }

        public sealed override int getMemorySize()
        {
            // Sealed, so every subclass reports its memory size through getSize.
            return getSize();
        }

        public abstract int getSize();

        //< data
        #region data EcuAddress

        #region static helpers
        private static void addForbiddenIndices(A2LNODE n, IList<Tuple<A2LVAR_CRITERION, int>> criterionValuesAndIndices, IList<bool> values)
        {
            // Clears the flags in values that belong to forbidden combinations. Each
            // VAR_FORBIDDEN_COMB of n that names the same criteria is handled in turn. The
            // forbidden value of each criterion is turned into its value index, and the indices
            // are combined in the same mixed-radix order as getAddress, with the last criterion
            // varying fastest.
            foreach (var combNode in n.getNodeList<A2LVAR_FORBIDDEN_COMB>(false))
            {
                if (!matchesForbidden(combNode, criterionValuesAndIndices))
                    continue;

                int factor = 1;
                int index = 0;

                for (int i = criterionValuesAndIndices.Count - 1; i >= 0; i--)
                {
                    var crit = criterionValuesAndIndices[i];
                    string forbidden;
                    if (!combNode.ForbiddenDict.TryGetValue(crit.Item1.Name, out forbidden))
                        continue;
                    var criterionValueIndex = crit.Item1.CriterionValues.IndexOf(forbidden);
                    // A forbidden value that the criterion does not define raises an exception.
                    if (criterionValueIndex < 0)
                        throw new ArgumentException("unknown forbidden value " + forbidden + " specified for " + crit.Item1.Name);

                    if (i == criterionValuesAndIndices.Count - 1)
                        index = criterionValueIndex;
                    else
                        index += factor * criterionValueIndex;
                    factor *= crit.Item1.CriterionValues.Count;
                }

                values[index] = false;
            }
        }

        private static IList<Tuple<A2LVAR_CRITERION, int>> find(IList<string> criterionValues, A2LVAR_CHARACTERISTIC vc, out IList<bool> allowedCombinations)
        {
            // Checks criterionValues against the VAR_CHARACTERISTIC's criterion list: one value
            // per criterion, in the same order. Returns each criterion with the index of its
            // chosen value, and sets allowedCombinations to one flag per combination, all true
            // except those forbidden under vc.Parent.
            if (criterionValues.Count != vc.CriterionValues.Count)
                throw new ArgumentException(string.Format("A set of {0} criterion values is required", vc.CriterionValues.Count));

            var criterionValuesAndIndices = new List<Tuple<A2LVAR_CRITERION, int>>();

            int totalCount = 1;

            for (int i = 0; i < vc.CriterionValues.Count; i++)
            {
                var criterionName = vc.CriterionValues[i];

                // Criteria are looked up by name in the VAR_CHARACTERISTIC's parent; an unknown
                // criterion name or value throws.
                var criterion = vc.Parent.findNode<A2LVAR_CRITERION>(criterionName);
                if (criterion == null)
                    throw new ArgumentException("Criterion " + criterionName + " undefined!");

                // check if index exists in criterion values of todo list
                var index = criterion.CriterionValues.IndexOf(criterionValues[i]);
                if (index < 0)
                    throw new ArgumentException("Criterion " + criterionName + " doesn't define Value " + criterionValues[i]);

                totalCount *= criterion.CriterionValues.Count;

                var criterionValue = criterionValues[i];
                if (!criterion.CriterionValues.Contains(criterionValue))
                    throw new ArgumentException("unknwon criterion value " + criterionValue + " specified");

                criterionValuesAndIndices.Add(new Tuple<A2LVAR_CRITERION, int>(criterion, index));
            }

            // The flag count is the product of all value counts; for example, criteria with 3 and
            // 2 values give 6 flags.
            allowedCombinations = Enumerable.Repeat<bool>(true, totalCount).ToList();
            addForbiddenIndices(vc.Parent, criterionValuesAndIndices, allowedCombinations);

            return criterionValuesAndIndices;
        }
        #endregion
        uint getAddress(IList<Tuple<A2LVAR_CRITERION, int>> criterionAndIndices, A2LVAR_CHARACTERISTIC vc, A2LVAR_ADDRESS addr, IList<bool> allowedCombinations)
        {
            // Encodes the chosen indices as a mixed-radix number with the last criterion as the
            // lowest digit. It then counts the allowed combinations before that number to get a
            // position in VAR_ADDRESS, whose list holds addresses only for allowed combinations.
            // Example: value counts 3 and 2 with indices 2 and 1 give i = 1 + 2*2 = 5; if one of
            // combinations 0 to 4 is forbidden, Addresses[4] is returned.
            int i = 0;
            int factor = 1;

            for (int x = criterionAndIndices.Count - 1; x >= 0; x--)
            {
                var pair = criterionAndIndices[x];
                if (x == criterionAndIndices.Count - 1)
                    i = pair.Item2;
                else
                    i += factor * pair.Item2;
                factor *= pair.Item1.CriterionValues.Count;
            }

            // A forbidden combination has no address, so it throws.
            if (!allowedCombinations[i])
                throw new ArgumentException("forbidden criterion combination for " + vc.Name + " specified");

            var index = allowedCombinations.Take(i).Count(x => x);

            // Too few addresses for the computed position throws, naming the count required.
            if (index >= addr.Addresses.Count)
                throw new ArgumentException(string.Format("Count of addresses in VAR_ADDRESS of {0} too small ({1} required)", vc.Name, (index + 1)));
            return addr.Addresses[index];
        }

        public uint getAddress(IList<string> criterionValues = null)
        {
            // With no criterion values, the plain Address is returned. Otherwise it finds the
            // VAR_CHARACTERISTIC of the same Name under the parent's VARIANT_CODING and requires
            // its VAR_ADDRESS. It then resolves the address through find and the private
            // getAddress; a missing part raises ArgumentException.
            if (criterionValues == null || criterionValues.Count == 0)
                return Address;

            var varCoding = Parent.getNode<A2LVARIANT_CODING>(false);
            var varCharacteristic = varCoding?.findNode<A2LVAR_CHARACTERISTIC>(Name);
            if (varCharacteristic == null)
                throw new ArgumentException("Required VAR_CHARACTERISTIC " + Name + " not defined");

            var varAddress = varCharacteristic.getNode<A2LVAR_ADDRESS>(false);
            if (varAddress == null)
                throw new ArgumentException("Address definition not found for " + varCharacteristic.Name);

            IList<Tuple<A2LVAR_CRITERION, int>> criterionAndIndices = find(criterionValues, varCharacteristic, out IList<bool> combinations);

            return getAddress(criterionAndIndices, varCharacteristic, varAddress, combinations);
        }
        private static bool matchesForbidden(A2LVAR_FORBIDDEN_COMB combNode, IList<Tuple<A2LVAR_CRITERION, int>> criterionValuesAndIndices)
        {
            // A forbidden combination applies only when it names exactly the criteria in use: the
            // same count, with every criterion name present as a key.
            if (combNode.ForbiddenDict.Count != criterionValuesAndIndices.Count)
                return false;
            bool matched = true;
            foreach (var item in criterionValuesAndIndices)
            {
                if (!combNode.ForbiddenDict.ContainsKey(item.Item1.Name))
                {
                    matched = false;
                    break;
                }
            }
            return matched;
        }
        #endregion
    }
}
