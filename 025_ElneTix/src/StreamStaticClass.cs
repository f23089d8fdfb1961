/*
 * Reads one trimmed line from a StreamReader and reports the position where it began; near the
 * stream start it also strips a byte order mark or zero-width space.
 */
using System;
using System.IO;

namespace ElneTix
{
    public static class StreamStaticClass
    {
        public static string superReadLine(StreamReader sr, ref long pointerBefore)
        {
            pointerBefore = StreamReaderExtensions.GetPosition(sr);
            var line = sr.ReadLine().Trim();

            //TRIMMING BOMs
            if (pointerBefore < 10)
            {
                line = line.Trim(new Char[] { '\uFEFF', '\u200B' }).Trim();
            }



            return line;
        }

    }
}
