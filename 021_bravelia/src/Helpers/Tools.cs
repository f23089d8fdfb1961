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

        public static string Bytes2String(this byte[] a, Encoding encoding = null) => MdfUtil.GetString(ref a, encoding ?? Encoding.Default);

        public static void String2Bytes(this string value, int size, out byte[] a) => MdfUtil.StringToFixedBytes(out a, size, value, false);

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
        private static readonly System.Reflection.Assembly program = System.Reflection.Assembly.GetEntryAssembly() ?? typeof(Extensions).Assembly;

        public static string AppName => program.GetName().Name;

        public static Version AppVersion => program.GetName().Version;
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

        public override string NamespaceURI => string.Empty;
    }
}
