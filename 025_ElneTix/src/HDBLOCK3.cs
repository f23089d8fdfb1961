/*
 * Reads the header block from the stream's current position. It takes the links to the first data
 * group, the file comment and the program block, the data group count, and fixed-width date, time
 * and text fields decoded with the file's code page. From the date and time it derives a start
 * time in nanoseconds since the Unix epoch, which later versions may replace with a stored
 * timestamp. clean0 strips NUL padding from the text fields.
 */
using CalneZa;
using System;
using System.IO;
using System.Text;

namespace ElneTix
{
    public class HDBLOCK3
    {
        public uint LinkToFirstDataGroupBlock { get; private set; }
        public uint LinkToFileCommentText { get; private set; }
        public uint LinkToProgramBlock { get; private set; }
        public ushort NumberOfDataGroup { get; private set; }
        public string Author
        { get { return this._Author; } }

        public string Organization
        { get { return this._Organization; } }

        public string Project
        { get { return this._project; } }

        public string Subject
        { get { return this._subject; } }

        public string DateString
        { get { return this._dateString; } }

        public string TimeString
        { get { return this._timeString; } }

        public ulong StartTimeInNanoSeconds
        { get { return this._StartTimeInNanoSeconds; } }

        public int UtcTimeOffsetInMinutes
        { get { return _UtcTimeOffsetInMinutes; } }

        public HDBLOCK3()
        {
            LinkToFirstDataGroupBlock = 0;
            LinkToFileCommentText = 0;
            LinkToProgramBlock = 0;
            NumberOfDataGroup = 0;
            this._dateString = "";
            this._timeString = "";
            this._Author = "";
            this._Organization = "";
            this._project = "";
            this._subject = "";
            this._StartTimeInNanoSeconds = 0;
            this._UtcTimeOffsetInMinutes = 0;
            this.reserved1 = 0;
            this._Comment = "";
        }

        public HDBLOCK3(ulong timeStamp)
        {
            _StartTimeInNanoSeconds = timeStamp;
        }

        /// <summary>
        /// Does not seek: the stream must already be at the header block, which MDFReader34.Read
        /// arranges by calling it right after the file header. Any exception, such as a malformed
        /// date, sets generalReadError.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, ref MDFReader34.MDFReadError error)
        {
            try
            {
                long startLoc = br.BaseStream.Position;
                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bsiBytes = br.ReadUInt16();
                LinkToFirstDataGroupBlock = br.ReadUInt32();
                LinkToFileCommentText = br.ReadUInt32();
                LinkToProgramBlock = br.ReadUInt32();
                NumberOfDataGroup = br.ReadUInt16();

                Encoding encoding = System.Text.Encoding.GetEncoding(codePageNumber);

                this._dateString = encoding.GetString(br.ReadBytes(10));
                this._timeString = encoding.GetString(br.ReadBytes(8));
                // Each text field fills a fixed 32 bytes; removing NULs turns an all-padding field
                // into an empty string.
                this._Author = (encoding.GetString(br.ReadBytes(32))).clean0();
                this._Organization = (encoding.GetString(br.ReadBytes(32))).clean0();
                this._project = (encoding.GetString(br.ReadBytes(32))).clean0();
                this._subject = (encoding.GetString(br.ReadBytes(32))).clean0();

                // The date is stored as DD:MM:YYYY and the time as HH:MM:SS.
                DateTime dateAndTime = DateTime.ParseExact(this._dateString + " " + this._timeString, "dd:MM:yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                DateTime unixEra = new DateTime(1970, 1, 1);
                DateTime date = dateAndTime;
                // DateTime ticks are 100 ns, so the tick difference from the Unix epoch times 100
                // gives nanoseconds; e.g. 10,000,000 ticks after the epoch give 1,000,000,000 ns.
                // A date before the epoch yields a negative value, which Convert.ToUInt64 rejects
                // with an exception.
                this._StartTimeInNanoSeconds = Convert.ToUInt64((date.Ticks - unixEra.Ticks) * 100);

                if (version.ToNumber() >= 320)
                {
                    // The extended fields are read only when the block size exceeds the 164 bytes
                    // consumed so far (2+2+4+4+4+2+10+8+4×32), so a block without them still
                    // parses.
                    if (bsiBytes > br.BaseStream.Position - startLoc)
                    {
                        this._StartTimeInNanoSeconds = br.ReadUInt64();
                        // The stored offset is in whole hours; e.g. 2 becomes 120 minutes.
                        this._UtcTimeOffsetInMinutes = br.ReadInt16() * 60;
                        this.reserved1 = br.ReadUInt16();
                        this._Comment = (encoding.GetString(br.ReadBytes(32))).clean0();
                    }
                }
                // A stored timestamp of zero falls back to the value derived from the date and
                // time strings.
                if (this._StartTimeInNanoSeconds == 0)
                    this._StartTimeInNanoSeconds = Convert.ToUInt64((date.Ticks - unixEra.Ticks) * 100);
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }
            return (error == MDFReader34.MDFReadError.ok);
        }

        private string _subject, _project, _Organization, _Author, _dateString, _timeString, _Comment;
        private ulong _StartTimeInNanoSeconds;
        private int _UtcTimeOffsetInMinutes;
        private ushort reserved1;
    }

    public static class StringExtensions
    {
        /// <summary>
        /// Removes every NUL character, not only trailing ones; e.g. "Ab" followed by two NULs
        /// becomes "Ab".
        /// </summary>
        public static string clean0(this string str)
        {
            return str.Replace("\0", String.Empty);

        }
    }
}
