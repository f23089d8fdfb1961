using System;
using System.ComponentModel;
using System.Globalization;

namespace bravelia.Helpers
{
    /// <summary>
    /// How a value is shown: physical, or the stored value in decimal, hexadecimal or binary.
    /// </summary>
    public enum ValueObjectFormat { PHYS, RAW_DEC, RAW_HEX, RAW_BIN, PhyValues = PHYS }

    public enum MessageType { Information, Warning, Error, INFORMATION = Information, Info = Information }

    /// <summary>
    /// A message of the A2L parser about a node (null for the file itself).
    /// </summary>
    public sealed class ParserEventArgs : EventArgs
    {
        public ParserEventArgs(bravelia.ASAP2.A2LNODE node, MessageType type, string message)
        {
            Node = node;
            Type = type;
            Message = message;
        }

        public bravelia.ASAP2.A2LNODE Node { get; }
        public MessageType Type { get; }
        public string Message { get; }

        public override string ToString() => Type + ": " + Message;
    }

    /// <summary>
    /// A range of values from Min to Max.
    /// </summary>
    public struct sRange
    {
        public double Min;
        public double Max;
    }

    /// <summary>
    /// The ASAP2 rational conversion: raw = (a p² + b p + c) / (d p² + e p + f) of the physical
    /// value p; COEFFS_LINEAR a b (p = a raw + b) is kept in the same form.
    /// </summary>
    public sealed class RationalCoeffs
    {
        private double a, b = 1, c, d, e, f = 1;

        public RationalCoeffs() { }

        public RationalCoeffs(double a, double b, double c, double d, double e, double f)
        {
            this.a = a; this.b = b; this.c = c; this.d = d; this.e = e; this.f = f;
        }

        internal RationalCoeffs(bravelia.ASAP2.A2LParser parser, bravelia.ASAP2.A2LNODE node, System.Collections.Generic.List<string> parameterList, int start, int count)
        {
            double[] p = new double[count];
            for (int i = 0; i < count; i++)
                p[i] = parameterList[start + i].parse2DoubleVal();
            if (count == 2) { a = 0; b = 1; c = -p[1]; d = 0; e = 0; f = p[0]; }
            else { a = p[0]; b = p[1]; c = p[2]; d = p[3]; e = p[4]; f = p[5]; }
        }

        public double toRaw(double physical) => (a * physical * physical + b * physical + c) / (d * physical * physical + e * physical + f);

        public double toRaw(double physical, bravelia.ASAP2.DATA_TYPE dataType)
        {
            double raw = toRaw(physical);
            return dataType == bravelia.ASAP2.DATA_TYPE.FLOAT32_IEEE || dataType == bravelia.ASAP2.DATA_TYPE.FLOAT64_IEEE || dataType == bravelia.ASAP2.DATA_TYPE.FLOAT16_IEEE
                || dataType == bravelia.ASAP2.DATA_TYPE.UNKNOWN ? raw : Math.Round(raw);
        }

        /// <summary>
        /// The physical value of a raw one; solved where the formula is linear in p (a = d = 0).
        /// </summary>
        public double toPhysical(double raw) => (c - f * raw) / (e * raw - b);
    }

    /// <summary>
    /// Shows whole numbers in the property grid as hexadecimal (0x...) and takes them back in
    /// either form.
    /// </summary>
    public class TCHexType : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string s && context?.PropertyDescriptor != null)
            {
                s = s.Trim();
                ulong v = s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? ulong.Parse(s.Substring(2), NumberStyles.HexNumber) : ulong.Parse(s);
                return Convert.ChangeType(v, Nullable.GetUnderlyingType(context.PropertyDescriptor.PropertyType) ?? context.PropertyDescriptor.PropertyType);
            }
            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null && value.GetType().IsPrimitive)
                return string.Format("0x{0:X}", value);
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>
    /// Byte order in the property grid with the not-set entry.
    /// </summary>
    public class TCByteOrderWithNotSet : TCByteOrder { }
}
