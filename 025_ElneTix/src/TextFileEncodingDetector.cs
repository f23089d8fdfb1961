using System.IO;
using System.Text;

namespace ElneTix
{
    /// <summary>
    /// The encoding a text file names by its byte-order mark (UTF-8, UTF-16 LE/BE, UTF-32 LE);
    /// null when it has none.
    /// </summary>
    public static class TextFileEncodingDetector
    {
        public static Encoding DetectTextFileEncoding(string fileName)
        {
            byte[] b = new byte[4];
            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                fs.Read(b, 0, 4);
            if (b[0] == 0xEF && b[1] == 0xBB && b[2] == 0xBF) return Encoding.UTF8;
            if (b[0] == 0xFF && b[1] == 0xFE) return (b[2] == 0 && b[3] == 0) ? Encoding.UTF32 : Encoding.Unicode;
            if (b[0] == 0xFE && b[1] == 0xFF) return Encoding.BigEndianUnicode;
            return null;
        }
    }
}
