/*
 * Helpers for the A2L and MDF code. Fixed-size text fields are reached through Tools, Validator
 * and Utilities.Helper, and all of these forward to MdfUtil. A2L numbers are parsed by parse2
 * methods that each call their tryParse2 partner and throw FormatException when it fails. A
 * value's stored bits are written in hex or binary at the width getSizeInByte gives for its
 * DATA_TYPE, and unmanaged memory is copied or filled through a managed buffer. The rest resolves
 * A2L string escapes, reads XML while ignoring namespaces, names the running program and keeps a
 * clock.
 */
using System;
using System.Text;
using MdfHelpers;

namespace bravelia.Helpers
{
    /// <summary>
    /// Fixed-size text fields of the MDF blocks; all go through MdfUtil.
    /// </summary>
    public static class Tools
    {
        public static string MyString(byte[] a) => MdfUtil.BytesToString(ref a);

        public static void MyString(out byte[] a, int size, string value, bool set_0) => MdfUtil.StringToFixedBytes(out a, size, value, set_0);

        /// <summary>
        /// A null encoding falls back to Encoding.Default here, while TextConversion.ToText passes
        /// its encoding on as given.
        /// </summary>
        public static string Bytes2String(this byte[] a, Encoding encoding = null) => MdfUtil.GetString(ref a, encoding ?? Encoding.Default);

        public static void String2Bytes(this string value, int size, out byte[] a) => MdfUtil.StringToFixedBytes(out a, size, value, false);

        /// <summary>
        /// Reverses the four bytes: each byte is shifted to its mirrored place and masked, so
        /// 0x11223344 gives 0x44332211.
        /// </summary>
        public static uint changeEndianess(this uint value) => (value >> 24) | ((value >> 8) & 0xFF00) | ((value << 8) & 0xFF0000) | (value << 24);
    }

    public static class Validator
    {
        public static string convertByteArray2Str(byte[] a) => Tools.MyString(a);

        public static void convertStr2ByteArray(out byte[] a, int size, string value, bool set_0) => Tools.MyString(out a, size, value, set_0);
    }

    public static class Utilities
    {
        public static class Helper
        {
            /// <summary>
            /// Time stamps of MDF files count nanoseconds from here.
            /// </summary>
            public static readonly DateTime ASAM_REF_TIME = MdfUtil.UnixEpoch;

            public static void FixedSizeAnsiString(out byte[] a, int size, string value, bool set_0) => Tools.MyString(out a, size, value, set_0);

            public static string TrimAnsiString(byte[] a) => Tools.MyString(a);
        }
    }
}

namespace Storage.Blocks.Helpers
{
    internal static class TextConversion
    {
        internal static string ToText(byte[] data, Encoding encoding) => MdfUtil.GetString(ref data, encoding);
    }
}

namespace bravelia.Helpers
{
    /// <summary>
    /// The program that writes a file, as its file history names it.
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// GetEntryAssembly returns null when there is no managed entry point, as when the call
        /// comes from unmanaged code, and then the library's own assembly names the program.
        /// </summary>
        private static readonly System.Reflection.Assembly program = System.Reflection.Assembly.GetEntryAssembly() ?? typeof(Extensions).Assembly;

        public static string AppName => program.GetName().Name;

        public static Version AppVersion => program.GetName().Version;

        /// <summary>
        /// A whole number of an A2L file: decimal, or hexadecimal with 0x.
        /// </summary>
        public static bool tryParse2IntVal(this string text, ref long value)
        {
            text = text?.Trim() ?? string.Empty;
            if (text.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
            {
                // Hex text goes through ulong and a cast, so 0xFF gives 255, and in an unchecked
                // context 0xFFFFFFFFFFFFFFFF gives -1. A failed hex parse leaves value as it was.
                bool ok = ulong.TryParse(text.Substring(2), System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture, out ulong hex);
                if (ok) value = (long)hex;
                return ok;
            }
            // Unlike the hex branch, a failure here sets value to 0, as the out argument of
            // long.TryParse does. A null text was turned into an empty string above and fails
            // here. "-0x10" does not start with 0x, so it reaches this line and fails.
            return long.TryParse(text, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out value);
        }

        public static long parse2IntVal(this string text)
        {
            long value = 0;
            if (!tryParse2IntVal(text, ref value))
                throw new FormatException(string.Format("'{0}' is not a whole number", text));
            return value;
        }

        /// <summary>
        /// A number of an A2L file; hexAllowed also takes a whole number in 0x form.
        /// </summary>
        public static bool tryParse2DoubleVal(this string text, ref double value, bool hexAllowed = true)
        {
            long l = 0;
            if (hexAllowed && text != null && text.Trim().StartsWith("0x", StringComparison.OrdinalIgnoreCase) && tryParse2IntVal(text, ref l))
            {
                value = l;
                return true;
            }
            // NumberStyles.Float accepts a sign, a decimal point and an exponent but no thousands
            // separator, so "1e3" gives 1000 and "1,000" gives false. With hexAllowed false,
            // "0x10" also fails here.
            return double.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out value);
        }

        public static double parse2DoubleVal(this string text, bool hexAllowed = true)
        {
            double value = 0;
            if (!tryParse2DoubleVal(text, ref value, hexAllowed))
                throw new FormatException(string.Format("'{0}' is not a number", text));
            return value;
        }

        public static float parse2SingleVal(this string text) => (float)parse2DoubleVal(text);

        /// <summary>
        /// size rounded up to a multiple of align (align 0 or 1 leaves it).
        /// </summary>
        public static int alignUp(this int size, int align) => align > 1 ? (size + align - 1) / align * align : size;

        public static int getSizeInByte(this bravelia.ASAP2.DATA_TYPE dataType)
        {
            switch (dataType)
            {
                case bravelia.ASAP2.DATA_TYPE.UBYTE: case bravelia.ASAP2.DATA_TYPE.SBYTE: return 1;
                case bravelia.ASAP2.DATA_TYPE.UWORD: case bravelia.ASAP2.DATA_TYPE.SWORD: case bravelia.ASAP2.DATA_TYPE.FLOAT16_IEEE: return 2;
                case bravelia.ASAP2.DATA_TYPE.ULONG: case bravelia.ASAP2.DATA_TYPE.SLONG: case bravelia.ASAP2.DATA_TYPE.FLOAT32_IEEE: return 4;
                case bravelia.ASAP2.DATA_TYPE.UINT64: case bravelia.ASAP2.DATA_TYPE.SINT64: case bravelia.ASAP2.DATA_TYPE.FLOAT64_IEEE: return 8;
                default: throw new NotSupportedException(dataType.ToString());
            }
        }

        /// <summary>
        /// Gives the stored bit pattern. Floats are reinterpreted, so 1.0 as FLOAT32_IEEE gives
        /// 0x3F800000. Integers are truncated toward zero and masked to their width, so -1 as SWORD
        /// gives 0xFFFF.
        /// </summary>
        private static ulong bits(double value, bravelia.ASAP2.DATA_TYPE dataType)
        {
            switch (dataType)
            {
                case bravelia.ASAP2.DATA_TYPE.FLOAT32_IEEE: return BitConverter.ToUInt32(BitConverter.GetBytes((float)value), 0);
                case bravelia.ASAP2.DATA_TYPE.FLOAT64_IEEE: return (ulong)BitConverter.DoubleToInt64Bits(value);
                case bravelia.ASAP2.DATA_TYPE.UNKNOWN: return (ulong)(long)value;
                default:
                    int size = getSizeInByte(dataType);
                    // An 8-byte type skips the mask because a C# shift of a 64-bit value uses only
                    // the low six bits of the count, so 1UL << 64 would be 1 and the mask would be
                    // 0.
                    return size == 8 ? (ulong)(long)value : (ulong)(long)value & ((1UL << (size * 8)) - 1);
            }
        }

        /// <summary>
        /// dataType is not used here: the value is truncated toward zero, so 2.7 gives "2" and -2.7
        /// gives "-2".
        /// </summary>
        public static string toDecimalString(this double value, bravelia.ASAP2.DATA_TYPE dataType) => ((long)value).ToString(System.Globalization.CultureInfo.InvariantCulture);

        /// <summary>
        /// The stored value in hexadecimal with as many digits as its type has (prefix: with 0x).
        /// </summary>
        public static string toHexString(this double value, bravelia.ASAP2.DATA_TYPE dataType, bool prefix)
        {
            // Two digits per byte. UNKNOWN uses format X1, which adds no padding, so 255 as UWORD
            // gives 0x00FF and 255 as UNKNOWN gives 0xFF.
            int digits = dataType == bravelia.ASAP2.DATA_TYPE.UNKNOWN ? 1 : getSizeInByte(dataType) * 2;
            return (prefix ? "0x" : string.Empty) + bits(value, dataType).ToString("X" + digits);
        }

        public static string toBinaryString(this double value, bravelia.ASAP2.DATA_TYPE dataType, bool prefix)
        {
            int digits = dataType == bravelia.ASAP2.DATA_TYPE.UNKNOWN ? 1 : getSizeInByte(dataType) * 8;
            // The bits go back through long so that Convert.ToString can print them in base 2. -1
            // as UBYTE gives 11111111, and a negative 8-byte value prints all 64 digits.
            return (prefix ? "0b" : string.Empty) + Convert.ToString((long)bits(value, dataType), 2).PadLeft(digits, '0');
        }

        /// <summary>
        /// The text trimmed, cut to at most length characters with "..." where it was longer.
        /// </summary>
        public static string getTrimmedText(this string text, int length)
        {
            text = text?.Trim() ?? string.Empty;
            // The suffix comes on top of length, so the result can be length + 3 characters long:
            // "abcdef" with length 3 gives "abc...".
            return text.Length <= length ? text : text.Substring(0, length) + "...";
        }

        public static void copyMemory(this IntPtr destination, IntPtr source, uint length)
        {
            // The whole source is read into the buffer before any byte is written, so overlapping
            // ranges still copy correctly.
            byte[] buffer = new byte[length];
            System.Runtime.InteropServices.Marshal.Copy(source, buffer, 0, (int)length);
            System.Runtime.InteropServices.Marshal.Copy(buffer, 0, destination, (int)length);
        }

        public static void copyMemory(this IntPtr destination, byte[] source, uint length) => System.Runtime.InteropServices.Marshal.Copy(source, 0, destination, (int)length);

        public static void fillMemory(this IntPtr destination, int length, byte value)
        {
            byte[] buffer = new byte[length];
            for (int i = 0; i < length; i++) buffer[i] = value;
            System.Runtime.InteropServices.Marshal.Copy(buffer, 0, destination, length);
        }

    }
}

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Reads XML comments whatever namespace their elements carry.
    /// </summary>
    internal sealed class IgnoreNSXmlTextReader : System.Xml.XmlTextReader
    {
        public IgnoreNSXmlTextReader(System.IO.TextReader reader) : base(reader) { }

        /// <summary>
        /// Every node reports an empty namespace URI, so code built on this reader sees each
        /// element and attribute without a namespace.
        /// </summary>
        public override string NamespaceURI => string.Empty;
    }
}

namespace bravelia.ASAP2
{
    /// <summary>
    /// unescapeStr replaces a backslash and the character after it. n and t become newline and tab,
    /// and any other character stands for itself, so two backslashes give one. A trailing lone
    /// backslash stays, and so does a backslash before a line break, because the pattern's dot does
    /// not match a newline.
    /// </summary>
    public static class A2LTextExtensions
    {
        /// <summary>
        /// The text of an A2L string with its escapes (\n, \t, \\) resolved.
        /// </summary>
        public static string unescapeStr(this string text) => text == null ? null : System.Text.RegularExpressions.Regex.Replace(text, @"\\(.)", m => m.Groups[1].Value == "n" ? "\n" : m.Groups[1].Value == "t" ? "\t" : m.Groups[1].Value);
    }
}

namespace bravelia.Helpers
{
    /// <summary>
    /// Time since the library was loaded, for the parser's timings.
    /// </summary>
    public static class TimeBase
    {
        /// <summary>
        /// The stopwatch starts when the type is initialized, no later than the first read of
        /// Elapsed, and it is never stopped or reset.
        /// </summary>
        private static readonly System.Diagnostics.Stopwatch watch = System.Diagnostics.Stopwatch.StartNew();

        public static TimeSpan Elapsed => watch.Elapsed;
    }
}
