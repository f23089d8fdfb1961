/*
 * Loads a whole measurement file into memory and parses it in order: the 64-byte file header, the
 * header block right after it, the optional file comment, then the chain of data groups, each of
 * which reads its own channel groups and records. One MDFReadError field is passed by reference to
 * every block reader, so a block that fails stops the walk and Read returns false; GetErrorString
 * turns the field into text. DataGroupList, Duration and NumberOfChannelsOfAllDataGroups summarize
 * what was read.
 */
using CalneZa;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace ElneTix
{
    public class MDFReader34
    {
        public enum MDFReadError
        {
            ok,
            fileDoesNotExist,
            fileReadError,
            generalReadError,
            unsupportedVersion,
            mdfIsUnfinalized,
            unsupportedConversionFormula,
            dataReading,
            noDataGroupBlock,
            noTimeChannel
        };

        /// <summary>
        /// Keeps the version as separate digits. ToNumber and FromNumber convert to and from the
        /// three-digit form used in comparisons such as HDBLOCK3's check against 320.
        /// </summary>
        public struct VersionType
        {
            public int major, minor, revision;

            public void Init()
            {
                major = 0;
                minor = 0;
                revision = 0;
            }

            public override string ToString()
            {
                return string.Format("{0}.{1}.{2}", this.major, this.minor, this.revision);
            }

            /// <summary>
            /// E.g. 3.3.0 gives 330; each part is expected to be a single digit.
            /// </summary>
            public int ToNumber()
            {
                return (major * 100) + (minor * 10) + (revision);
            }

            /// <summary>
            /// Splits by hundreds and tens: 330 gives major 3, minor 3, revision 0.
            /// </summary>
            public void FromNumber(int number)
            {
                major = (int)(number / 100);
                minor = (number - (major * 100)) / 10;
                revision = (number - (major * 100) - (minor * 10));
            }
        }

        public MDFReader34()
        {
            _mdfIdentifier = "";
            _fileIdentifier = "";
            _programIdentifierString = "";
            _DefaultByteOrder = 0;
            _defaultFloatingPointFormat = 0;
            _versionNumber.Init();
            _UnfinalizedFlags = 0;
            _CodePageNumber = 0;
            _Comment = "";
            _dataGroupList = new List<DGBLOCK3>();
            Duration = 0.0;
            NumberOfChannelsOfAllDataGroups = 0;
        }

        /// <summary>
        /// Returns true only when every step leaves _error at ok; on false, Error and
        /// GetErrorString tell which step failed.
        /// </summary>
        public bool Read(string fileName)
        {
            _error = MDFReadError.ok;

            if (!File.Exists(fileName))
            {
                _error = MDFReadError.fileDoesNotExist;
                return false;
            }

            byte[] contentsOfFile = new byte[0];

            try
            {
                // The whole file is copied into a byte array so that all later seeking happens in
                // memory.
                using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    contentsOfFile = new byte[fs.Length];
                    fs.Read(contentsOfFile, 0, (int)fs.Length);
                }
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                _error = MDFReadError.fileReadError;
                return false;
            }

            System.IO.BinaryReader br = null;

            try
            {
                MemoryStream aStream = new MemoryStream();
                aStream.Write(contentsOfFile, 0, contentsOfFile.Length);
                br = new System.IO.BinaryReader(aStream);
                // Writing left the MemoryStream at its end, so it is rewound before the header is
                // read.
                br.BaseStream.Position = 0;
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                _error = MDFReadError.generalReadError;
                return false;
            }

            // HeaderRead leaves the stream just past the 64-byte file header, which is where
            // HDBLOCK3.Read expects the header block to begin.
            if (!HeaderRead(br))
                return (false);

            if (_versionNumber.major == 3)
            {
                _hdb = new HDBLOCK3();
                if (!_hdb.Read(br, _versionNumber, _CodePageNumber, ref _error))
                    return (false);

                if (_hdb.LinkToFileCommentText != 0)
                {
                    TXBLOCK3 commentBlock = new TXBLOCK3();
                    if (!commentBlock.Read(br, _hdb.LinkToFileCommentText, _CodePageNumber, ref _error))
                        return (false);
                    _Comment = commentBlock.Text;
                }

                if (this._hdb.LinkToFirstDataGroupBlock != 0)
                {
                    uint nextLink = this._hdb.LinkToFirstDataGroupBlock;
                    // Visited offsets end the chain, so a data group link pointing back to an
                    // earlier group cannot loop forever.
                    HashSet<uint> visitedDataGroupLinks = new HashSet<uint>();
                    do
                    {
                        if (!visitedDataGroupLinks.Add(nextLink))
                            break;

                        DGBLOCK3 dg = new DGBLOCK3();
                        if (!dg.Read(br, _versionNumber, _CodePageNumber, _DefaultByteOrder, this._hdb.StartTimeInNanoSeconds, nextLink, ref _error))
                            break;

                        // Channel counts add up over the groups, while Duration keeps the longest
                        // one; e.g. groups lasting 8.0 and 12.0 give 12.0.
                        this.NumberOfChannelsOfAllDataGroups += dg.NumberOfChannelsOfAllChannelGroups;
                        if (dg.Duration > Duration)
                            Duration = dg.Duration;
                        DataGroupList.Add(dg);
                        nextLink = dg.LinkToNextDataGroup;
                    }
                    while (nextLink > 0);
                    // A failed data group only breaks the loop, so the shared error is checked
                    // here; groups read before the failure stay in DataGroupList.
                    if (_error != MDFReadError.ok)
                        return (false);
                }
            }
            return _error == MDFReadError.ok;
        }

        /// <summary>
        /// Reads the 64-byte file header from position 0: identifier, version text, program
        /// identifier, byte order, floating-point format, the field kept in _UnfinalizedFlags, code
        /// page and 32 reserved bytes.
        /// </summary>
        private bool HeaderRead(System.IO.BinaryReader br)
        {
            try
            {
                _mdfIdentifier = (System.Text.Encoding.ASCII.GetString(br.ReadBytes(8))).clean0();

                // The error is set, but the rest of the header is still read, and HeaderRead then
                // returns false.
                if (_mdfIdentifier.TrimEnd() == "UnFinMF")
                {
                    _error = MDFReadError.mdfIsUnfinalized;
                }

                _fileIdentifier = (System.Text.Encoding.ASCII.GetString(br.ReadBytes(8))).clean0();
                // Padding to four characters keeps the Substring calls below from throwing on a
                // short identifier; e.g. "3.3" becomes "3.30".
                _fileIdentifier = _fileIdentifier.PadRight(4, '0');

                // Digits come from positions 0, 2 and 3, skipping the separator: "3.30" gives 3, 3
                // and 0. A non-digit makes TryParse yield 0.
                try
                { int.TryParse(_fileIdentifier.Substring(0, 1), out _versionNumber.major); }
                catch (Exception ex)
                {
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    _versionNumber.major = 0;
                }

                try
                { int.TryParse(_fileIdentifier.Substring(2, 1), out _versionNumber.minor); }
                catch (Exception ex)
                {
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    _versionNumber.minor = 0;
                }
                try
                { int.TryParse(_fileIdentifier.Substring(3, 1), out _versionNumber.revision); }
                catch (Exception ex)
                {
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    _versionNumber.revision = 0;
                }

                this._programIdentifierString = (System.Text.Encoding.ASCII.GetString(br.ReadBytes(8))).clean0();
                this._DefaultByteOrder = br.ReadUInt16();
                this._defaultFloatingPointFormat = br.ReadUInt16();
                this._UnfinalizedFlags = br.ReadUInt16();

                // When the numeric field differs from the version parsed from the text, the
                // numeric field wins; e.g. text 3.00 with a field of 330 becomes version 3.3.0.
                if (_versionNumber.ToNumber() != _UnfinalizedFlags)
                {
                    _versionNumber.FromNumber(_UnfinalizedFlags);
                }

                _CodePageNumber = br.ReadUInt16();
                byte[] reserved = br.ReadBytes(32);
                // Only major version 3 is accepted; for any other major version this also replaces
                // an unfinalized error set above.
                if (!(_versionNumber.major >= 3 && _versionNumber.major < 4))
                { _error = MDFReadError.unsupportedVersion; }
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                _error = MDFReadError.generalReadError;
            }
            return (this._error == MDFReadError.ok);
        }

        /// <summary>
        /// Maps the current error to a fixed message, with a fallback for values outside the enum.
        /// </summary>
        public string GetErrorString()
        {
            switch (_error)
            {
                case MDFReadError.ok:
                    return ("Ok!");
                case MDFReadError.fileDoesNotExist:
                    return ("File does not exist");
                case MDFReadError.fileReadError:
                    return ("File reading error");
                case MDFReadError.generalReadError:
                    return ("General reading error");
                case MDFReadError.unsupportedVersion:
                    return ("Unsupported MDF version");
                case MDFReadError.mdfIsUnfinalized:
                    return ("MDF is unfinalized");
                case MDFReadError.unsupportedConversionFormula:
                    return ("Unsupported conversion formula");
                case MDFReadError.dataReading:
                    return ("Error while trying to extract and convert data");
                case MDFReadError.noDataGroupBlock:
                    return ("No data group block");
                case MDFReadError.noTimeChannel:
                    return ("No time channel");
                default:
                    return ("Unhandled error");
            }
        }

        internal VersionType VersionNumber { get { return this._versionNumber; } }

        public string ProgramIdentifier { get { return this._programIdentifierString; } }

        /// <summary>
        /// The setter lets callers overwrite the shared error, and GetErrorString reports whatever
        /// value it holds.
        /// </summary>
        public MDFReadError Error { get { return this._error; } set { this._error = value; } }

        public string Comment { get { return this._Comment; } }

        public HDBLOCK3 Hdblock { get { return this._hdb; } }

        public double Duration { get; private set; }

        public ushort CodePageNumber { get { return this._CodePageNumber; } }

        public ushort DefaultFloatingPointFormat { get { return this._defaultFloatingPointFormat; } }

        public ushort DefaultByteOrder { get { return this._DefaultByteOrder; } }

        public List<DGBLOCK3> DataGroupList
        { get { return this._dataGroupList; } }

        public int NumberOfChannelsOfAllDataGroups
        { get; private set; }

        private MDFReadError _error;
        private string _mdfIdentifier, _fileIdentifier, _programIdentifierString;
        VersionType _versionNumber;
        ushort _DefaultByteOrder;  //0: little, 1:big endian
        ushort _defaultFloatingPointFormat;  //0:IEEE754, 1: G_FLOAT VAX Binary, 2: D_FLOAT VAX Binary 
        ushort _UnfinalizedFlags;
        ushort _CodePageNumber; //e.g. 1200 for UTF16, 1252 for ANSI Codepage for Windows latin 1, example table: http://msdn.microsoft.com/en-gb/goglobal/cc305145.aspx
        string _Comment;
        HDBLOCK3 _hdb;
        private List<DGBLOCK3> _dataGroupList;
    }
}
