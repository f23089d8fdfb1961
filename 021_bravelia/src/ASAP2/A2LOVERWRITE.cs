/*
 * Represents an overwrite entry that replaces conversion, format, unit, input quantity, monotony
 * or limits for one axis number of a named object. The four limits start as NaN so that any limit
 * not supplied stays distinguishable from a real value. Parsing reads the name and axis number by
 * position, then any number of optional keywords, each followed by its values. Limit pairs are
 * stored in sorted order regardless of the order they appear in the input.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Comm;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    public sealed class A2LOVERWRITE : A2LNAMEDNODE
    {
        private ushort axisNo;
        private string conversion;
        private string format;
        private string inputQuantity;
        private double lowerLimit;
        private double upperLimit;
        private double lowerLimitEx;
        private double upperLimitEx;
        private string physUnit;
        private MONOTONY_TYPE monotony;

        internal A2LOVERWRITE(int startLine)
          : base(startLine)
        {
            // NaN is the "not given" marker for all four limits. Because NaN compares unequal even
            // to itself, callers must test it with double.IsNaN rather than ==.
            this.lowerLimit = double.NaN;
            this.upperLimit = double.NaN;
            this.lowerLimitEx = double.NaN;
            this.upperLimitEx = double.NaN;
        }

        /// <summary>
        /// With a DefaultValue of 0, XmlSerializer leaves the AxisNo attribute out when the value
        /// is 0.
        /// </summary>
        [DefaultValue(typeof(ushort), "0")]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public ushort AxisNo
        {
            get => this.axisNo;
            set => this.axisNo = value;
        }

        [TypeConverter(typeof(TCConversionRef))]
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string Conversion
        {
            get => this.conversion;
            set => this.conversion = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string Format
        {
            get => this.format;
            set => this.format = value;
        }

        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public string InputQuantity
        {
            get => this.inputQuantity;
            set => this.inputQuantity = value;
        }
        [System.Xml.Serialization.XmlAttribute]
        [Category("Data.Limit")]
        public double LowerLimit
        {
            get => this.lowerLimit;
            set => this.lowerLimit = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimit
        {
            get => this.upperLimit;
            set => this.upperLimit = value;
        }

        [Category("Data.Limit")]
        [System.Xml.Serialization.XmlAttribute]
        public double LowerLimitEx
        {
            get => this.lowerLimitEx;
            set => this.lowerLimitEx = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data.Limit")]
        public double UpperLimitEx
        {
            get => this.upperLimitEx;
            set => this.upperLimitEx = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCUnitRef))]
        public string PhysUnit
        {
            get => this.physUnit;
            set => this.physUnit = value;
        }

        [System.Xml.Serialization.XmlAttribute]
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        [Category("Data")]
        public MONOTONY_TYPE Monotony
        {
            get => this.monotony;
            set => this.monotony = value;
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.Name = parameterList[index++];
            // The axis number is the second positional value and is narrowed to ushort.
            this.AxisNo = (ushort)parameterList[index++].parse2IntVal();
            // The loop reads keywords until the list ends. Each keyword consumes its own values,
            // and unknown tokens are passed over one entry at a time.
            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case "CONVERSION":
                        this.Conversion = parameterList[index++];
                        continue;
                    case "FORMAT":
                        this.Format = parameterList[index++];
                        continue;
                    case "PHYS_UNIT":
                        this.PhysUnit = parameterList[index++];
                        continue;
                    case "INPUT_QUANTITY":
                        this.InputQuantity = parameterList[index++];
                        continue;
                    case "MONOTONY":
                        this.Monotony = this.parse2Enum<MONOTONY_TYPE>(parameterList[index++], parser, false);
                        continue;
                    case "LIMITS":
                        double firstLimit = parameterList[index++].parse2DoubleVal(false);
                        double secondLimit = parameterList[index++].parse2DoubleVal(false);
                        // Min and Max make the order of the input pair irrelevant. For example,
                        // "LIMITS 10 -5" yields LowerLimit -5 and UpperLimit 10. If either value
                        // parses to NaN, both results are NaN.
                        this.LowerLimit = Math.Min(firstLimit, secondLimit);
                        this.UpperLimit = Math.Max(firstLimit, secondLimit);
                        continue;
                    case "EX_LIMITS":
                        double firstExLimit = parameterList[index++].parse2DoubleVal(false);
                        double secondExLimit = parameterList[index++].parse2DoubleVal(false);
                        // The extended limits are ordered the same way as LIMITS, so "EX_LIMITS
                        // 100 0" gives LowerLimitEx 0 and UpperLimitEx 100.
                        this.LowerLimitEx = Math.Min(firstExLimit, secondExLimit);
                        this.UpperLimitEx = Math.Max(firstExLimit, secondExLimit);
                        continue;
                    default:
                        continue;
                }
            }
            return true;
        }
    }

}
