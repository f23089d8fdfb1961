using System.IO;
using System.Reflection;

namespace ElneTix
{
    /// <summary>
    /// Byte position of a StreamReader in its stream: the stream position less the bytes that the
    /// reader has buffered and not yet handed out.
    /// </summary>
    public static class StreamReaderExtensions
    {
        private static object Field(StreamReader sr, string name)
        {
            const BindingFlags flags = BindingFlags.NonPublic | BindingFlags.Instance;
            FieldInfo f = typeof(StreamReader).GetField("_" + name, flags) ?? typeof(StreamReader).GetField(name, flags);
            return f.GetValue(sr);
        }

        public static long GetPosition(this StreamReader sr)
        {
            int charPos = (int)Field(sr, "charPos");
            int charLen = (int)Field(sr, "charLen");
            char[] buffer = (char[])Field(sr, "charBuffer");
            return sr.BaseStream.Position - sr.CurrentEncoding.GetByteCount(buffer, charPos, charLen - charPos);
        }

        public static void SetPosition(this StreamReader sr, long position)
        {
            sr.BaseStream.Position = position;
            sr.DiscardBufferedData();
        }
    }
}
