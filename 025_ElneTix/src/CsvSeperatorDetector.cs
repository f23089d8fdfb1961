using System.IO;
using System.Linq;

namespace ElneTix
{
    /// <summary>
    /// Finds the field separator of a CSV file from its first line: the most frequent of ';', ','
    /// and tab. count gets how often it stands in that line; (char)0 when none does.
    /// </summary>
    public static class CsvSeperatorDetector
    {
        public static char DetectSeparator(string fileName, ref int count)
        {
            string line;
            using (var reader = new StreamReader(fileName, true))
                line = reader.ReadLine() ?? "";
            char best = (char)0;
            count = 0;
            foreach (char c in new[] { ';', ',', '\t' })
            {
                int n = line.Count(x => x == c);
                if (n > count) { count = n; best = c; }
            }
            return best;
        }
    }
}
