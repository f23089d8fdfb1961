/*
 * Abstract base for ASAP2 address nodes that carry a conversion reference. It holds the conversion
 * name, byte order, format, physical unit and limits, which are either parsed or copied from a
 * typedef with the instance's overwrites applied. Derived values are resolved lazily and cached,
 * and setters clear the caches that depend on them: the compu method, unit, decimal count,
 * effective byte order and referencing functions or groups. The toStringValue overloads pass the
 * cached compu method, decimal count and limits to one static formatter. RefCompuMethod and
 * RefFunctions read the dictionaries of the enclosing A2LPROJECT.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public abstract class A2LCONVERSION_REF : A2LADDRESS
    {
        /// <summary>
        /// The first format character is dropped before splitting, so "%5.2f" becomes "5.2f" and
        /// splits into "5", "2" and "" on these characters.
        /// </summary>
        internal static readonly char[] FormatSeparators = new[] { '.', 'd', 'f' };

        protected string mConversion;
        protected BYTEORDER_TYPE mByteOrder;
        protected string mFormat;
        protected string mPhysUnit;

        private A2LCOMPU_METHOD mRefCompuMethod;
        private List<A2LREFBASE> mRefFunctions;
        protected string mMemorySegmentRef;
        /// <summary>
        /// -1 marks the decimal count as not yet computed from Format.
        /// </summary>
        private int mDecimalCount;
        private string mUnit;
        /// <summary>
        /// NOT_SET marks the resolved byte order as not yet cached; the ByteOrder getter fills it.
        /// </summary>
        private BYTEORDER_TYPE mEffectiveByteOrder;

        internal A2LCONVERSION_REF(int startLine)
            : base(startLine)
        {
            mFormat = string.Empty;
            mDecimalCount = -1;
        }

        /// <summary>
        /// Copies the typedef's conversion data first, then lets the instance's overwrites replace
        /// single fields.
        /// </summary>
        protected A2LCONVERSION_REF(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_CONVERSION_REF tdConv) : base(module, instance)
        {
            mFormat = string.Empty;
            mDecimalCount = -1;
            mConversion = tdConv.Conversion;
            mByteOrder = tdConv.ByteOrder;
            mFormat = tdConv.Format;
            mPhysUnit = tdConv.PhysUnit;
            LowerLimit = tdConv.LowerLimit;
            UpperLimit = tdConv.UpperLimit;

            foreach (var ow in instance.getNodeList<A2LOVERWRITE>(false))
            {
                // Only overwrites with AxisNo of zero or less apply to the value itself. They are
                // applied in list order, so a later one replaces an earlier one.
                if (ow.AxisNo <= 0)
                {
                    if (!string.IsNullOrEmpty(ow.Conversion)) mConversion = ow.Conversion;
                    if (!string.IsNullOrEmpty(ow.PhysUnit)) mPhysUnit = ow.PhysUnit;
                    if (!string.IsNullOrEmpty(ow.Format)) mFormat = ow.Format;
                    // NaN means a limit was not given, and the limits are replaced only as a pair.
                    if (!double.IsNaN(ow.LowerLimit) && !double.IsNaN(ow.UpperLimit))
                    {
                        LowerLimit = ow.LowerLimit;
                        UpperLimit = ow.UpperLimit;
                    }
                }
            }
        }

        [TypeConverter(typeof(TCConversionRef))]
        [XmlAttribute]
        [Category("Data")]
        public string Conversion
        {
            get { return mConversion; }
            set
            {
                // The compu method, unit and decimal count can all come from the conversion, so
                // their caches are cleared and rebuilt on the next read.
                mRefCompuMethod = null;
                mUnit = null;
                mDecimalCount = -1;
                mConversion = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public string MemorySegmentRef { get { return mMemorySegmentRef; } }

        [Browsable(false), XmlIgnore]
        public int DecimalCount
        {
            get
            {
                // Format may fall back to the compu method's format, so the count reflects
                // whichever format is in effect on first read.
                if (mDecimalCount == -1) mDecimalCount = getDecimalCount(Format);
                return mDecimalCount;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCByteOrderWithNotSet))]
        [Description("If not explicitly set, the value from A2LMOD_COMMON is taken.")]
        public BYTEORDER_TYPE ByteOrder
        {
            get
            {
                // The node's own byte order is used first, then the module's MOD_COMMON
                // BYTE_ORDER. If both are NOT_SET, nothing is cached and the lookup repeats on the
                // next read.
                if (this.mEffectiveByteOrder == BYTEORDER_TYPE.NOT_SET)
                {
                    this.mEffectiveByteOrder = this.mByteOrder;
                    if (this.mEffectiveByteOrder == BYTEORDER_TYPE.NOT_SET)
                    {
                        A2LMOD_COMMON commonData = this.getParent<A2LMODULE>()?.getNode<A2LMOD_COMMON>(false);
                        if (commonData != null) this.mEffectiveByteOrder = commonData.BYTE_ORDER;
                    }
                }
                return this.mEffectiveByteOrder;
            }
            set
            {
                var commonData = this.getParent<A2LMODULE>()?.getNode<A2LMOD_COMMON>(false);
                // A value equal to the module default is stored as NOT_SET, so the node keeps
                // following the module setting if that changes later.
                this.mByteOrder = (commonData == null || commonData.BYTE_ORDER != value) ? value : BYTEORDER_TYPE.NOT_SET;
                this.mEffectiveByteOrder = BYTEORDER_TYPE.NOT_SET;
            }
        }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double LowerLimit { get; set; }

        [Category("Data.Limit")]
        [XmlAttribute]
        public double UpperLimit { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCFormatRef))]
        public string Format
        {
            // When no format is set, the compu method's format is returned without storing it, so a
            // changed conversion is seen on the next read.
            get { return (mFormat?.Length > 0) ? mFormat : RefCompuMethod?.Format; }
            set { mFormat = value; mDecimalCount = -1; }
        }

        /// <summary>
        /// True only when mFormat is null, not merely empty, and the compu method is the shared
        /// default or error instance.
        /// </summary>
        [Browsable(false)]
        public bool IsFormatNotSet { get { return mFormat == null && (RefCompuMethod == A2LCOMPU_METHOD.mDefaultCompuMethod || RefCompuMethod == A2LCOMPU_METHOD.mErrorCompuMethod); } }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCUnitRef))]
        public string Unit
        {
            get
            {
                // The node's own PHYS_UNIT wins over the compu method's unit. A null result is not
                // cached, so the lookup repeats on every read.
                if (mUnit != null) return mUnit; // already initalized
                if (mPhysUnit != null)
                {
                    this.mUnit = mPhysUnit;
                }
                else
                {
                    A2LCOMPU_METHOD cm = RefCompuMethod;
                    this.mUnit = cm?.Unit;
                }
                return this.mUnit;
            }
            set
            {
                this.mPhysUnit = value;
                this.mUnit = null;
            }
        }

        [XmlIgnore]
        [ReadOnly(true)]
        [Category("Data")]
        public A2LCOMPU_METHOD RefCompuMethod
        {
            get
            {
                if (mRefCompuMethod == null && !string.IsNullOrEmpty(mConversion))
                {
                    // The compu method is looked up by name in the project's CompDict and cached.
                    // If the lookup leaves it null, it is tried again on the next read.
                    getCompuMethod(this.getParent<A2LPROJECT>().CompDict, mConversion, out mRefCompuMethod);
                }
                return mRefCompuMethod;
            }
        }

        [XmlIgnore]
        [Category("Data")]
        public List<A2LREFBASE> RefFunctions
        {
            get
            {
                // Built once by scanning every function and group whose ReferencedNodes include
                // this node, skipping duplicates. Later changes to those references are not picked
                // up, because the list is never rebuilt.
                if (mRefFunctions == null)
                {
                    mRefFunctions = new List<A2LREFBASE>();

                    A2LPROJECT project = this.getParent<A2LPROJECT>();
                    foreach (KeyValuePair<string, A2LREFBASE> kvp in project.FuncDict)
                    {
                        A2LREFBASE element = kvp.Value;
                        if (element.ReferencedNodes.Contains(this))
                        {
                            if (!mRefFunctions.Contains(element))
                                this.mRefFunctions.Add(element);
                        }
                    }

                    foreach (KeyValuePair<string, A2LREFBASE> kvp in project.GroupDict)
                    {
                        A2LREFBASE element = kvp.Value;
                        if (element.ReferencedNodes.Contains(this))
                        {
                            if (!mRefFunctions.Contains(element))
                                this.mRefFunctions.Add(element);
                        }

                    }

                }

                return this.mRefFunctions;
            }
        }

        public override A2LREFBASE[] getRefFunctions() { return RefFunctions?.ToArray(); }

        /// <summary>
        /// Without limits, double.MinValue and double.MaxValue are passed, so both violation flags
        /// stay false.
        /// </summary>
        public static string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, A2LCOMPU_METHOD compuMethod, int decimalCount) { return toStringValue(value, format, dataType, compuMethod, decimalCount, double.MinValue, double.MaxValue, out _, out _); }
        public string toStringValue(double physValue) { return toStringValue(physValue, ValueObjectFormat.PHYS, DATA_TYPE.UNKNOWN, RefCompuMethod, DecimalCount, LowerLimit, UpperLimit, out _, out _); }
        public string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType) { return toStringValue(value, format, dataType, RefCompuMethod, DecimalCount, LowerLimit, UpperLimit, out _, out _); }
        public string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, out bool lowerLimitViolated, out bool upperLimitViolated) { return toStringValue(value, format, dataType, RefCompuMethod, DecimalCount, LowerLimit, UpperLimit, out lowerLimitViolated, out upperLimitViolated); }

        public static string toStringValue(double value, ValueObjectFormat format, DATA_TYPE dataType, A2LCOMPU_METHOD compuMethod, int decimalCount, double lowerLimit, double upperLimit, out bool lowerLimitViolated, out bool upperLimitViolated)
        {
            // Math.Round accepts at most 15 digits, so larger decimal counts are capped.
            decimalCount = Math.Min(15, decimalCount);
            lowerLimitViolated = upperLimitViolated = false;

            // Verbal tables return their text for the raw value, which skips rounding and the
            // limit check. Any other table falls through to numeric formatting.
            if ((compuMethod.ConversionType == CONVERSION_TYPE.TAB_VERB) && (format == ValueObjectFormat.PHYS))
            {
                switch (compuMethod.RefCompuTab)
                {
                    case A2LCOMPU_VTAB vtab: return vtab.ToPhysical(value);
                    case A2LCOMPU_VTAB_RANGE vtr: return vtr.ToPhysical(value);
                }
            }

            switch (format)
            {
                case ValueObjectFormat.PHYS:
                    // The limits are rounded to the same precision as the value, so only a visible
                    // difference is flagged. For example, 12.3456 with 2 decimals becomes 12.35;
                    // against an upper limit of 12.34 this sets upperLimitViolated and returns
                    // "12.35".
                    double physValue = Math.Round(value, decimalCount);
                    lowerLimitViolated = physValue < Math.Round(lowerLimit, decimalCount);
                    upperLimitViolated = physValue > Math.Round(upperLimit, decimalCount);
                    return physValue.ToString(string.Format("f{0}", decimalCount), CultureInfo.InvariantCulture);
                // Raw formats ignore the decimal count and limits and format by the data type.
                case ValueObjectFormat.RAW_DEC: return value.toDecimalString(dataType);
                case ValueObjectFormat.RAW_HEX: return value.toHexString(dataType, false);
                case ValueObjectFormat.RAW_BIN: return value.toBinaryString(dataType, false);

                // Any other ValueObjectFormat value throws.
                default: throw new NotSupportedException(format.ToString());
            }
        }

        public static int getDecimalCount(string format)
        {
            // With "%5.2f", the second part "2" is parsed and 2 is returned. A format with no
            // separator, such as "%8", gives one part and returns 0.
            if (string.IsNullOrEmpty(format) || format.Length < 2) return 0;
            var fmts = format.Substring(1)
                             .ToLower()
                             .Split(FormatSeparators);
            return (fmts.Length >= 2) ? int.Parse(fmts[1]) : 0;
        }

        internal void resetByteOrder()
        {
            // Clears only the cache, so the next ByteOrder read resolves it again, for example
            // after the module's MOD_COMMON byte order changes.
            mEffectiveByteOrder = BYTEORDER_TYPE.NOT_SET;
        }

        public sealed override string ToString()
        {
            // The display name is preferred when it is set; otherwise the node's Name is shown.
            return !string.IsNullOrEmpty(mDisplayName) ? mDisplayName : Name;
        }
    }
}
