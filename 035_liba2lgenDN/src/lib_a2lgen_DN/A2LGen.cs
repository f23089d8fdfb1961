/*
 * Generates an ASAP2 (A2L) description as text from an XML device export and a set of text
 * fragment files listed in an INI file. ImportXMLDevice loads the XML into a DataSet, checks for
 * the required tables and builds the scaling, group, channel, value, curve, map and shared-axis
 * loaders. SetParINIFile records the INI folder and the SOURCE file list of each section.
 * WriteHeader then writes the project and module frame, copies the fragment files into the output
 * with automatic indentation, scans MOD_PAR for calibration memory segments and COMPU_VTAB files
 * for table names, and calls WriteSections for the generated blocks. The A2L text and the log go
 * to two StringBuilders that callers can replace, while errorCount and indentLevel are shared by
 * all these steps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using System.IO;
using System.Data;
using System.Diagnostics;
using System.Xml;
using IniParser;
using IniParser.Model;
using System.Text.RegularExpressions;
using CurveLoading;
using GroupLoading;
using MapLoading;
using NByte;
using Calibration.SharedAxes;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Calibration memory segments gathered by ParseMemorySegments from the MOD_PAR files;
        /// IsInAddressRange tests an address and length against these entries.
        /// </summary>
        private readonly List<AddressRange> addressRanges;
        /// <summary>
        /// COMPU_VTAB names collected by ParseCompuVtabs; WriteHeader copies the text-table files
        /// into the output only when at least one name was found.
        /// </summary>
        private readonly List<string> tableNames;

        private CalibrationScalingList scalingList;
        private GroupLoader calibrationGroups;
        private Calibration.Channels.ChannelList Measurements;
        private Calibration.Values.AxisCollection Groups;
        private CurveLoader calibrationCurves;
        private MapLoader calibrationMaps;
        private MapCollection sharedAxes;

        /// <summary>
        /// Receives the A2L text; SetOutStringBuilder can swap in a caller-owned builder, which has
        /// to happen before WriteHeader for that builder to get the whole file.
        /// </summary>
        private StringBuilder output;

        /// <summary>
        /// Log of missing tables, INI problems and import progress; ImportXMLDevice passes it into
        /// every loader it builds, so a replacement from SetErrorStringBuilder should be set before
        /// importing to collect those messages too.
        /// </summary>
        private StringBuilder warnings;

        /// <summary>
        /// Chooses the description column: 0 uses Descrizione, n uses Descrizione plus n; the
        /// loaders receive the value at construction.
        /// </summary>
        private int languageCode;

        private string deviceFilename;

        /// <summary>
        /// Holds every table read from the device XML; readonly, so the same DataSet instance
        /// receives the data on each ImportXMLDevice call.
        /// </summary>
        private readonly DataSet deviceData;

        /// <summary>
        /// Base folder of the INI file; every SOURCE file name is combined with it before reading.
        /// </summary>
        private string iniDirectory;

        private IniData iniData = null;

        /// <summary>
        /// Incremented for missing INI keys or sections, empty or unreadable fragment lists and a
        /// missing CalibrationSharedAxes table; read through GetErrCount.
        /// </summary>
        private int errorCount;

        /// <summary>
        /// Like the other source fields below, a semicolon-separated list of file names relative to
        /// iniDirectory.
        /// </summary>
        private string modParSource;

        private string modCommonSource;

        private string ifDataSource;

        private string a2mlSource;

        /// <summary>
        /// Not set by the constructor, so it stays null until SetParINIFile finds a COMPU_VTAB
        /// SOURCE key; ParseCompuVtabs treats null like an empty list.
        /// </summary>
        private string compuVtabSource;

        /// <summary>
        /// Current tab depth shared by ChangeIndent, ImportTextFiles and WriteHeader; ChangeIndent
        /// keeps it from going below zero.
        /// </summary>
        private int indentLevel;

        /// <summary>
        /// Filled by LoadElfData: Value becomes the MODULE name, Key the HEADER VERSION string and
        /// the MODULE description.
        /// </summary>
        private ElfInfo elfInfo;

        /// <summary>
        /// Text is filled from the TabCan Descrizione column and written as the PROJECT
        /// description.
        /// </summary>
        private ProjectInfo projectInfo;

        /// <summary>
        /// Constructor
        /// </summary>
        public A2LGen()
        {
            addressRanges = new List<AddressRange>();
            tableNames = new List<string>();

            output = new StringBuilder();
            warnings = new StringBuilder();
            languageCode = 0;
            deviceFilename = "";
            deviceData = new DataSet();
            iniData = null;
            errorCount = 0;
            modParSource = "";
            modCommonSource = "";
            ifDataSource = "";
            a2mlSource = "";
            // compuVtabSource, scalingList and all loaders are left unset here; the loaders are
            // created only by ImportXMLDevice.
            indentLevel = 0;
        }

        /// <summary>
        /// Set the StringBuilder used to save the string containg the A2L file
        /// </summary>
        /// <param name="_a2lsb">StringBuillder object</param>
        public void SetOutStringBuilder(StringBuilder _a2lsb)
        {
            // Replaces the builder outright; text already appended to the previous builder is not
            // carried over.
            output = _a2lsb;
        }

        /// <summary>
        /// Set the StringBuilder used to save the string log information
        /// </summary>
        /// <param name="_errorsb">StringBuillder object</param>
        public void SetErrorStringBuilder(StringBuilder _errorsb)
        {
            warnings = _errorsb;
        }

        /// <summary>
        /// Define the description language used in the A2L file. Zero is the default language
        /// </summary>
        /// <param name="_languageCode">Language code to use. Zero -> default language (column Descrizione) n -> (column Descrizione+n)</param>
        public void SetLangDescr(int _languageCode)
        {
            // Loaders built by ImportXMLDevice take the value current at that moment, so this call
            // has to come before the import to change their descriptions.
            languageCode = _languageCode;
        }

        /// <summary>
        /// Read the XML file created with A2LStudio start application
        /// </summary>
        /// <param name="_deviceFilename">File containg ECU data</param>
        /// <returns>
        /// 0) Success.
        /// 1) File не существует.
        /// 2) Поврежден ли файл xml...
        /// -1) Таблица не найдена...
        /// </returns>
        public int ImportXMLDevice(string _deviceFilename)
        {
            // Return codes: 0 success, 1 file missing, 2 XML could not be read, -1 a required
            // table is absent, with the table named in warnings.
            int result = 0;

            deviceFilename = _deviceFilename;

            if (System.IO.File.Exists(deviceFilename))
            {
                try
                {
                    // DTD processing is prohibited and no resolver is set, so the reader does not
                    // fetch external resources while parsing.
                    XmlReaderSettings settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                    using (XmlReader reader = XmlReader.Create(deviceFilename, settings))
                    {
                        deviceData.ReadXml(reader);
                    }
                }
                catch
                {
                    // Any exception from reading collapses into code 2; the exception text itself
                    // is not logged.
                    result = 2;//файл поврежден
                }
            }
            else
            {
                result = 1;//файл doenst существует
            }

            // The checks below run in a fixed order and each loader is built right after its table
            // is confirmed; the first missing table ends the method with -1, leaving every later
            // loader null.
            if (result == 0)
            {
                if (!deviceData.Tables.Contains("TabCan"))
                {
                    warnings.Append("Missing table : TabCan").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }
                else
                {
                    // TabCan is read first so projectInfo.Text is ready for the PROJECT line that
                    // WriteHeader writes.
                    LoadProjectInfo();
                }

                if (!deviceData.Tables.Contains("ELFData"))
                {
                    warnings.Append("Missing table : ELFData").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }
                else
                {
                    LoadElfData();
                }

                if (!deviceData.Tables.Contains("CalibrationScalings"))
                {
                    warnings.Append("Missing table : CalibrationScalings").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode;
                // The scaling list reads its table from deviceData and reports problems into
                // warnings.
                scalingList = new CalibrationScalingList(deviceData, warnings, out errCode);

                // Either table name is accepted; the warning names only CalibrationGroups.
                if (!deviceData.Tables.Contains("Groups") && !deviceData.Tables.Contains("CalibrationGroups"))
                {
                    warnings.Append("Missing table : CalibrationGroups").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode2;
                // The group loader gets languageCode, so its descriptions come from the selected
                // language column.
                calibrationGroups = new GroupLoader(deviceData, languageCode, warnings, out errCode2);

                if (!deviceData.Tables.Contains("Channels"))
                {
                    warnings.Append("Missing table : Channels").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode3;
                Measurements = new Calibration.Channels.ChannelList(deviceData, languageCode, warnings, out errCode3);

                if (!deviceData.Tables.Contains("CalibrationValues"))
                {
                    warnings.Append("Missing table : CalibrationValues").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode4;
                Groups = new Calibration.Values.AxisCollection(deviceData, languageCode, warnings, out errCode4);

                if (!deviceData.Tables.Contains("CalibrationCurves"))
                {
                    warnings.Append("Missing table : CalibrationCurves").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode5;
                calibrationCurves = new CurveLoader(deviceData, languageCode, warnings, out errCode5);

                if (!deviceData.Tables.Contains("CalibrationMaps"))
                {
                    warnings.Append("Missing table : CalibrationMaps").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    return -1;
                }

                bool errCode6;
                calibrationMaps = new MapLoader(deviceData, languageCode, warnings, out errCode6);

                if (!deviceData.Tables.Contains("CalibrationSharedAxes"))
                {
                    // Although the message calls it a warning, this case also increments
                    // errorCount and returns -1 like the required tables.
                    warnings.Append("Missing table : CalibrationSharedAxes (warning)").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    errorCount++;
                    return -1;
                }

                bool errCode7;
                sharedAxes = new MapCollection(deviceData, languageCode, warnings, out errCode7);
            }

            return result;
        }

        /// <summary>
        /// Get ELF information
        /// </summary>
        private void LoadElfData()
        {
            // Only the first row is used; an empty table leaves elfInfo at its default values.
            if (deviceData.Tables["ELFData"].Rows.Count > 0)
            {
                DataRow row = deviceData.Tables["ELFData"].Rows[0];
                foreach (DataColumn column in deviceData.Tables["ELFData"].Columns)
                {
                    // The string casts throw if a cell holds DBNull or a non-string value, and
                    // since this call is outside the try block in ImportXMLDevice, the exception
                    // propagates to its caller.
                    if (column.ColumnName == "ELFName") elfInfo.Value = (string)row[column];
                    else if (column.ColumnName == "ELFIDStringValue") elfInfo.Key = (string)row[column];
                }
            }
        }

        /// <summary>
        /// Get generic project information
        /// </summary>
        private void LoadProjectInfo()
        {
            // Same first-row rule as LoadElfData; with no rows or no Descrizione column the
            // project description stays at its default.
            if (deviceData.Tables["TabCan"].Rows.Count > 0)
            {
                DataRow row = deviceData.Tables["TabCan"].Rows[0];
                foreach (DataColumn column in deviceData.Tables["TabCan"].Columns)
                {
                    if (column.ColumnName == "Descrizione") projectInfo.Text = (string)row[column];
                }
            }
        }

        /// <summary>
        /// Set the INI file used to generate the ASAP2 A2L file
        /// </summary>
        /// <param name="_inidata">INI object returned by the parser</param>
        public void SetParINIFile(string inifilename, IniData _inidata)
        {
            // All SOURCE file names from the sections below are later resolved against this
            // folder.
            iniDirectory = Path.GetDirectoryName(inifilename);
            iniData = _inidata;

            // MOD_PAR and MOD_COMMON SOURCE keys are required; each missing key logs a warning and
            // counts one error, and parsing continues.
            if (iniData["MOD_PAR"].ContainsKey("SOURCE"))
            {
                modParSource = iniData["MOD_PAR"]["SOURCE"];
            }
            else
            {
                warnings.Append("Missing SOURCE key in MOD_PAR section in INI file!!!").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                errorCount++;
            }

            if (iniData["MOD_COMMON"].ContainsKey("SOURCE"))
            {
                modCommonSource = iniData["MOD_COMMON"]["SOURCE"];
            }
            else
            {
                warnings.Append("Missing SOURCE key in MOD_COMMON section in INI file!!!").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                errorCount++;
            }

            // IF_DATA, the newer INI layout, takes priority; ASAP1B_CCP is read only when IF_DATA
            // has no keys.
            if (iniData["IF_DATA"].Count > 0)
            {
                if (iniData["IF_DATA"].ContainsKey("SOURCE"))
                {
                    ifDataSource = iniData["IF_DATA"]["SOURCE"];
                }
            }
            else if (iniData["ASAP1B_CCP"].Count > 0)
            {
                if (iniData["ASAP1B_CCP"].ContainsKey("SOURCE"))
                {
                    ifDataSource = iniData["ASAP1B_CCP"]["SOURCE"];
                }
            }
            else
            {
                warnings.Append("Missing ASAP1B_CCP (old INI file) or IF_DATA(new INI file) section in the ini file!!!").Append(StaticClass.LongSep);
                errorCount++;
            }

            // Also fires when no section was found above, so a missing IF_DATA and ASAP1B_CCP pair
            // counts two errors.
            if (ifDataSource == "")
            {
                warnings.Append("Missing SOURCE key in ASAP1B_CCP section or ASAP1B_CCP section in INI file!!!").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                errorCount++;
            }

            // A present A2ML section without SOURCE leaves a2mlSource empty with no error here;
            // ImportTextFiles reports the empty name later.
            if (iniData["A2ML"].Count > 0)
            {
                if (iniData["A2ML"].ContainsKey("SOURCE"))
                {
                    a2mlSource = iniData["A2ML"]["SOURCE"];
                }
            }
            else
            {
                warnings.Append("Missing A2ML section in the ini file!!!").Append(StaticClass.LongSep);
                errorCount++;
            }

            // COMPU_VTAB is optional and produces no warning when its SOURCE key is absent.
            if (iniData["COMPU_VTAB"].ContainsKey("SOURCE"))
            {
                compuVtabSource = iniData["COMPU_VTAB"]["SOURCE"];
            }
        }

        /// <summary>
        /// Get the error count
        /// </summary>
        /// <returns>the errors count</returns>
        public int GetErrCount()
        {
            // Total of the increments made by the INI checks, the fragment imports and the
            // shared-axes table check.
            return errorCount;
        }

        /// <summary>
        /// Set a string for the level of tabulation in the A2L file
        /// </summary>
        /// <param name="i">Actually modify the internal counter according the value 
        /// 0 = leave as is
        /// 1 = increase counter
        /// -1 = decrease counter
        /// or calculate tabulation
        /// 1 = increase counter and calculate tabulation
        /// 0 = leave counter as is and calculate tabulation
        /// -1 = caculate tabulation and decrease counter
        /// </param>
        /// <returns>String with the required tabulation after increment or decremet operation</returns>
        private string ChangeIndent(int i)
        {
            // The counter changes before the tabs are built, so the string matches the new level:
            // level 2 with i = 1 returns three tabs, and level 1 with i = -3 clamps to 0 and
            // returns "".
            string s = "";

            if (i != 0)
            {
                if ((indentLevel + i) >= 0)
                {
                    indentLevel += i;
                }
                else
                {
                    indentLevel = 0;
                }
            }

            for (int x = 0; x < indentLevel; x++)
            {
                s += "\t";
            }
            return s;
        }

        /// <summary>
        /// Get the Conversion (Format) value from a scale values
        /// </summary>
        /// <param name="formatString">First scale value</param>
        /// <returns>Format string</returns>
        private string Format(string formatString)
        {
            // Width is the full text length including sign and point, precision the digits after
            // the first dot: "12.345" gives "%6.3" and "-5" gives "%2.0".
            int decimals = 0;
            string[] spl = formatString.Split('.');
            if (spl.Length > 1)
                decimals = spl[1].Length;
            return "\"%" + formatString.Length.ToString() + "." + decimals.ToString() + "\"";
        }

        /// <summary>
        /// Get string for hex value with the closer to 8bit value from size
        /// </summary>
        /// <param name="size">Byte lentgh 1/2/4</param>
        /// <param name="signedFlag">true = signed, false = unsigned</param>
        /// <returns>Hex string in the A2LFormat</returns>
        public string HexCode(int size, bool signedFlag)
        {
            // (size - 1) is placed at bit 3 and the signed flag at bit 6 on top of the fixed 135:
            // size 2 signed gives 135 | 8 | 64 = 207, "0xCF"; size 4 unsigned gives 135 | 24 =
            // 159, "0x9F".
            int v = 135; //10000111
            v |= (size - 1) << 3;
            if (signedFlag == true) v |= (1 << 6); //set signed flag
            return "0x" + v.ToString("X");
        }

        /// <summary>
        /// Get the text string from the value for A2L scale
        /// </summary>
        /// <param name="num">Double value</param>
        /// <param name="i">'f' for 6 digits after the dot</param>
        /// <returns>String with 6 digits after the dot</returns>
        private string FormatDouble(double num, char i)
        {
            if (i == 'f')
            {
                // Fixed six decimals; the comma replacement turns a culture-specific decimal comma
                // into a point, so 1.5 gives "1.500000" under any culture.
                return String.Format("{0:0.000000}", num).Replace(",", ".");
            }
            else
            {
                // Any other char uses the current culture's default ToString, so the decimal
                // separator may be a comma here.
                return num.ToString();
            }
        }

        /// <summary>
        /// Same culture-dependent text as FormatDouble with a char other than 'f'.
        /// </summary>
        private string FormatPlain(double num)
        {
            return num.ToString();
        }

        /// <summary>
        /// Get the A2L data type name from size, sign and float flags
        /// </summary>
        /// <param name="size">Byte length 1/2/4/8</param>
        /// <param name="signedFlag">true = signed, false = unsigned</param>
        /// <param name="floatFlag">true = floating point</param>
        /// <returns>Data type name or empty string</returns>
        private string GetDataTypeName(int size, bool signedFlag, bool floatFlag)
        {
            string s = "";

            // Floats support 4 and 8 bytes only; any other float size, and integer sizes other
            // than 1, 2, 4 or 8, return "" for the caller to handle.
            if (floatFlag)
            {
                switch (size)
                {
                    case 4:
                        s = "FLOAT32_IEEE";
                        break;
                    case 8:
                        s = "FLOAT64_IEEE";
                        break;
                    default:
                        s = "";
                        break;
                }
            }
            else
            {
                switch (size)
                {
                    case 1:
                        // Example: size 1 unsigned gives UBYTE, size 2 signed gives SWORD.
                        s = signedFlag ? "SBYTE" : "UBYTE";
                        break;
                    case 2:
                        s = signedFlag ? "SWORD" : "UWORD";
                        break;
                    case 4:
                        s = signedFlag ? "SLONG" : "ULONG";
                        break;
                    case 8:
                        s = signedFlag ? "A_INT64" : "A_UINT64";
                        break;
                }
            }
            return s;
        }

        /// <summary>
        /// Copy all files into the output
        /// </summary>
        /// <param name="_dirName"> directory</param>
        /// <param name="_file"> files</param>
        private bool ImportTextFiles(string _dirName, string _file)
        {
            // Starts from the shared indentLevel, so a block left open at the end of one file
            // keeps later imports indented one level deeper.
            string mTab = ChangeIndent(0);
            string[] ctlfiles;

            // A null or empty list counts as an error; this is where a missing SOURCE key from the
            // INI shows up at write time.
            if (string.IsNullOrEmpty(_file))
            {
                warnings.Append("Empty filename!!!").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                errorCount++;
                return false;
            }

            // Files in the semicolon-separated list are appended in the order given.
            ctlfiles = _file.Split(';').ToList().ToArray();

            foreach (string s in ctlfiles)
            {
                string[] filelines = { };

                try
                {
                    filelines = File.ReadAllLines(Path.Combine(_dirName, s));
                }
                catch
                {
                    // Stops at the first unreadable file and returns false; lines from earlier
                    // files in the list stay in output.
                    warnings.Append("Error while opening file : ").Append(s).Append(StaticClass.LongSep).Append(StaticClass.LongSep);
                    errorCount++;
                    return false;
                }

                foreach (string fl in filelines)
                {
                    string fll = fl.Trim();

                    // keep empty lines
                    if (string.IsNullOrEmpty(fll))
                    {
                        // Blank lines are kept without indentation so the fragment layout
                        // survives.
                        output.Append(StaticClass.LongSep);
                    }
                    else
                    {
                        // automatic indentation for start / end
                        if ((fll.StartsWith("/begin") || (fll.Contains("{"))) && (!(fll.Contains("/end") || fll.Contains("}"))))
                        {
                            output.Append(mTab).Append(fll).Append(StaticClass.LongSep);
                            mTab = ChangeIndent(1);
                        }
                        else if (fll.StartsWith("/end") || (fll.Contains("}") && !fll.Contains("{")))
                        {
                            mTab = ChangeIndent(-1);
                            output.Append(mTab).Append(fll).Append(StaticClass.LongSep);
                        }
                        else output.Append(mTab).Append(fll).Append(StaticClass.LongSep);
                    }
                }
            }

            // Logged once per call, after every listed file has been copied.
            warnings.Append("Import ok!!!").Append(StaticClass.LongSep).Append(StaticClass.LongSep);
            return true;
        }

        /// <summary>
        /// Check if the Measurements used a defined MemorySegment
        /// </summary>
        /// <param name="adr">Address</param>
        /// <param name="l">Lenght</param>
        /// <returns>True if the address is inside one of the defined memory segment addresses</returns>
        private bool IsInAddressRange(uint adr, uint l)
        {
            // Verify if the address and length are used in the MemorySegment list
            foreach (AddressRange m in this.addressRanges)
            {
                // Returns on the first range that accepts the address and length according to
                // AddressRange.Contains; with no ranges the result is false.
                if (m.Contains(adr, l))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Get COMPU_VTAB names
        /// </summary>
        /// <param name="_dirName">Filename folder</param>
        /// <param name="_file">Filename list to parse separeted by ;</param>
        /// <returns>List of compu vtab names</returns>
        private bool ParseCompuVtabs(string _dirName, string _file)
        {
            // A null or empty COMPU_VTAB list returns false without logging or counting an error.
            if (string.IsNullOrEmpty(_file))
            {
                return false;
            }

            string[] compuvtabfiles = _file.Split(';').ToList().ToArray();

            foreach (string s in compuvtabfiles)
            {
                string[] filelines = { };
                try
                {
                    filelines = File.ReadAllLines(Path.Combine(_dirName, s));
                }
                catch
                {
                    // An unreadable file ends parsing without a log entry; names from earlier
                    // files stay in tableNames.
                    return false;
                }

                bool cvtFlag = false;
                string mergedString = "";

                foreach (string fl in filelines)
                {
                    string fll = fl.Trim();

                    // ignore new lines
                    if (!string.IsNullOrEmpty(fll))
                    {
                        // get compu vtab names
                        if ((fll.StartsWith("/begin") || (fll.Contains("{"))) && (!(fll.Contains("/end") || fll.Contains("}"))) && fll.Contains("COMPU_VTAB"))
                        {
                            cvtFlag = true;
                            string[] splitcvt = fll.Split(new string[] { "COMPU_VTAB" }, StringSplitOptions.None);
                            if (splitcvt.Length > 1)
                            {
                                mergedString = splitcvt[1];
                            }
                            else mergedString = "";
                        }
                        else if ((fll.StartsWith("/end") || (fll.Contains("}") && !fll.Contains("{"))) && fll.Contains("COMPU_VTAB"))
                        {
                            // Get compu vtab name
                            string[] splitcvtstop = fll.Split(new string[] { "/end" }, StringSplitOptions.None);
                            if (splitcvtstop.Length > 1)
                            {
                                mergedString += " " + splitcvtstop[0];
                            }
                            // The first token of the merged text is the table name, and at least
                            // two tokens are required; in the example above the name is Gear.
                            string[] vtabparam = SplitTokens(mergedString);
                            if (vtabparam.Length > 1)
                            {
                                tableNames.Add(vtabparam[0]);
                            }
                            cvtFlag = false;
                        }
                        else if (cvtFlag)
                        {
                            // Lines between the opening and closing lines are joined with spaces,
                            // so a definition spread over many lines tokenizes like a single line.
                            mergedString += " " + fll;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Get MemorySegment list with all addresses used from PARAM/EEPROM
        /// </summary>
        /// <param name="_dirName">Filename folder</param>
        /// <param name="_file">Filename list to parse separeted by ;</param>
        /// <returns>List of Memory Segment Addresses</returns>
        private bool ParseMemorySegments(string _dirName, string _file)
        {
            // A null or empty MOD_PAR list returns false without logging, leaving addressRanges
            // unchanged.
            if (string.IsNullOrEmpty(_file))
            {
                return false;
            }

            string[] ctlfiles = _file.Split(';').ToList().ToArray();

            foreach (string s in ctlfiles)
            {
                string[] filelines = { };

                try
                {
                    filelines = File.ReadAllLines(Path.Combine(_dirName, s));
                }
                catch
                {
                    return false;
                }

                bool msFlag = false;
                string mergedString = "";

                foreach (string fl in filelines)
                {
                    string fll = fl.Trim();

                    // ignore new lines
                    if (!string.IsNullOrEmpty(fll))
                    {
                        // get address bloks e.g. eeprom lists of all addresses used
                        if ((fll.StartsWith("/begin") || (fll.Contains("{"))) && (!(fll.Contains("/end") || fll.Contains("}"))) && fll.Contains("MEMORY_SEGMENT"))
                        {
                            msFlag = true;
                            string[] split = fll.Split(new string[] { "MEMORY_SEGMENT" }, StringSplitOptions.None);
                            if (split.Length > 1)
                            {
                                // Comments are removed per line before joining, so a // comment
                                // cannot swallow the lines that are appended after it.
                                mergedString = StripComments(split[1]);
                            }
                            else mergedString = "";
                        }
                        else if ((fll.StartsWith("/end") || (fll.Contains("}") && !fll.Contains("{"))) && fll.Contains("MEMORY_SEGMENT"))
                        {
                            // Get Measurement MemorySegment list of addresses
                            string[] splitstop = fll.Split(new string[] { "/end" }, StringSplitOptions.None);
                            if (splitstop.Length > 1)
                            {
                                mergedString += splitstop[0] + " ";
                            }
                            string[] msparam = SplitTokens(mergedString);
                            // Only segments whose third token is CALIBRATION_VARIABLES and that
                            // have at least seven tokens are kept, with tokens 6 and 7 as start
                            // and length: Cal "" CALIBRATION_VARIABLES FLASH INTERN 0x8000 0x400
                            // adds a range starting at 32768 with length 1024.
                            if ((msparam.Length >= 3) && (msparam[2] == "CALIBRATION_VARIABLES"))
                            {
                                uint adr = 0;
                                uint len = 0;
                                if (msparam.Length >= 7)
                                {
                                    if (msparam[5].Trim().ToLower().StartsWith("0x"))
                                    {
                                        // Base-16 conversion accepts the 0x prefix; a token that
                                        // is not a valid number throws a FormatException out of
                                        // this method and out of WriteHeader.
                                        adr = Convert.ToUInt32(msparam[5], 16);
                                    }
                                    else
                                    {
                                        adr = Convert.ToUInt32(msparam[5]);
                                    }
                                    if (msparam[6].Trim().ToLower().StartsWith("0x"))
                                    {
                                        len = Convert.ToUInt32(msparam[6], 16);
                                    }
                                    else
                                    {
                                        len = Convert.ToUInt32(msparam[6]);
                                    }
                                    AddressRange o_MS_Addr = new AddressRange(adr, len);
                                    addressRanges.Add(o_MS_Addr);
                                }
                            }
                            msFlag = false;
                        }
                        else if (msFlag)
                        {
                            // Continuation lines of an open segment are appended with a trailing
                            // space so tokens from adjacent lines stay apart.
                            mergedString += StripComments(fll) + " ";
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Remove comments started by // and block comments
        /// </summary>
        /// <param name="input">String to parse</param>
        /// <returns>String without comments</returns>
        private static string StripComments(string input)
        {
            // The lazy match ends each block comment at its first closing marker, and (?s) lets it
            // span newlines.
            string blockComments = @"/\*(?s:.*?)\*/";
            // Verbatim, double-quoted and single-quoted constants are matched first and captured
            // in group 1, so comment markers inside quotes are not treated as comments.
            string stringConstants = "(@(?:\"[^\"]*\")+|\"(?:[^\"\\n\\\\]+|\\\\.)*\"|'(?:[^'\\n\\\\]+|\\\\.)*')";
            string lineComments = @"//.*";
            string pattern = stringConstants + "|" + lineComments + "|" + blockComments;

            // Replacing with $1 keeps captured string constants and removes comment matches, which
            // have no group 1; A "x//y" // note becomes A "x//y" followed by a space.
            return Regex.Replace(input, pattern, "$1");
        }

        /// <summary>
        /// Parse a string and get parameters deleiniter by space
        /// </summary>
        /// <param name="inputStr">String to parse</param>
        /// <returns>Params found</returns>
        private string[] SplitTokens(string inputStr)
        {
            // Comments are stripped and tabs turned into spaces first, so only the space character
            // has to be treated as a separator.
            inputStr = StripComments(inputStr);
            inputStr = inputStr.Replace('\t', ' ');
            List<string> allMatches = new List<string>();
            if (string.IsNullOrWhiteSpace(inputStr)) return allMatches.ToArray();

            int i = 0;
            string currentMatch = "";
            bool insideQuotes = false;
            bool insideSingleQuotes = false;

            while (i < inputStr.Length)
            {
                // Spaces split tokens only outside quotes, so a quoted description with spaces
                // stays one token with its quotes kept.
                if ((inputStr[i] == ' ') && (!insideQuotes) && (!insideSingleQuotes))
                {
                    if (!string.IsNullOrWhiteSpace(currentMatch.Trim()))
                    {
                        allMatches.Add(currentMatch.Trim());
                    }
                    currentMatch = "";
                }

                // track quoted sections
                if (inputStr[i] == '\"') insideQuotes = !insideQuotes;
                // Quote characters are added to the token like any other character; only the flags
                // change.
                if (inputStr[i] == '\'') insideSingleQuotes = !insideSingleQuotes;

                // The separating space is also appended to the new token and removed by Trim when
                // it is stored: Gear "low gear" 2 yields Gear, "low gear" and 2.
                currentMatch += inputStr[i].ToString();
                i++;
            }

            // The last token has no trailing space, so it is added after the loop.
            if (!string.IsNullOrWhiteSpace(currentMatch.Trim()))
            {
                allMatches.Add(currentMatch.Trim());
            }

            return allMatches.ToArray();
        }

        /// <summary>
        /// Create the A2L file
        /// Output : output string builder containig the content of A2L file
        /// </summary>
        internal void WriteHeader()
        {
            // Get version file
            FileVersionInfo fv = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);

            string hdr1 = $"{String.Format("/* ASAP2 file created with {0} V. {1}", fv.FileDescription, fv.FileVersion).PadRight(58)} */";
            string hdr2 = $"{String.Format("/* {0}", fv.LegalCopyright).PadRight(58)} */";
            string hdr3 = $"{String.Format("/* {0}", "www.calibration-tools.example").PadRight(58)} */";

            output.Append("/* --------------------------------------------------------*/").Append(StaticClass.LongSep);
            output.Append(hdr1).Append(StaticClass.LongSep);
            // Local time stamp of generation in a fixed pattern, padded with spaces to close the
            // comment box.
            output.Append("/* Date : ").Append(DateTime.Now.ToString("yyyy.MM.dd  -  HH:mm:ss")).Append("                          */").Append(StaticClass.LongSep);
            output.Append(hdr2).Append(StaticClass.LongSep);
            output.Append(hdr3).Append(StaticClass.LongSep);
            output.Append("/* --------------------------------------------------------*/").Append(StaticClass.LongSep);
            output.Append(StaticClass.LongSep);

            output.Append("ASAP2_VERSION 1 60").Append(StaticClass.LongSep);

            // The project name is the device file name without its extension, cut at its first
            // dot: "Ecu.v2.xml" gives "Ecu".
            string prjname = Path.GetFileNameWithoutExtension(deviceFilename);
            string[] a = prjname.Split('.');
            if (a.Length > 1) prjname = a[0];

            output.Append("/begin PROJECT ").Append(prjname).Append(" \"").Append(projectInfo.Text).Append("\"").Append(StaticClass.LongSep);
            output.Append("\t").Append("/begin HEADER \"\"").Append(StaticClass.LongSep);
            output.Append("\t").Append("\t").Append("VERSION \"").Append(elfInfo.Key).Append("\"").Append(StaticClass.LongSep);
            output.Append("\t").Append("/end HEADER").Append(StaticClass.LongSep);

            output.Append("\t").Append("/begin MODULE ").Append(elfInfo.Value).Append(" \"").Append(elfInfo.Key).Append("\"").Append(StaticClass.LongSep);
            output.Append(StaticClass.LongSep);
            // Two levels for content inside PROJECT and MODULE, so imported fragment lines start
            // with two tabs; ChangeIndent(-2) below undoes it.
            ChangeIndent(2);

            warnings.Append("Import A2ML file : ");
            // Return values are ignored: a failed import only logs and counts an error while
            // writing continues.
            ImportTextFiles(iniDirectory, a2mlSource);
            output.Append(StaticClass.LongSep);

            warnings.Append("Import MOD_PAR file : ");
            ImportTextFiles(iniDirectory, modParSource);
            output.Append(StaticClass.LongSep);

            // MOD_PAR is read a second time to fill addressRanges, which happens before
            // WriteSections runs.
            ParseMemorySegments(iniDirectory, modParSource);
            warnings.Append("Import MOD_COMMON file : ");

            ImportTextFiles(iniDirectory, modCommonSource);
            output.Append(StaticClass.LongSep);

            warnings.Append("Import IF_DATA file : ");
            ImportTextFiles(iniDirectory, ifDataSource);
            output.Append(StaticClass.LongSep);

            // tableNames has to be filled before WriteSections and before the count check below.
            ParseCompuVtabs(iniDirectory, compuVtabSource);

            WriteSections();

            // The text-table files are copied only when at least one COMPU_VTAB name was parsed,
            // placed after all generated sections.
            if (tableNames.Count > 0)
            {
                warnings.Append("Import COMPU_VTAB file : ");
                output.Append("/* Start Text Tables */");
                output.Append(StaticClass.LongSep);
                output.Append(StaticClass.LongSep);

                ImportTextFiles(iniDirectory, compuVtabSource);

                output.Append(StaticClass.LongSep);
                output.Append("/* End Text Tables */");
                output.Append(StaticClass.LongSep);
                output.Append(StaticClass.LongSep);
            }

            // Returns to module depth, matching the two-level increase above, when the imported
            // fragments leave their blocks balanced.
            ChangeIndent(-2);
            output.Append("\t").Append("/end MODULE ").Append(StaticClass.LongSep);
            output.Append("/end PROJECT").Append(StaticClass.LongSep);
        }

        /// <summary>
        /// Create the blocks of measurements
        /// Output : output string builder containig the content of A2L file
        /// </summary>
        private void WriteSections()
        {
            // Sections are written in a fixed order, each after a marker comment; the curve and
            // map writers run twice, first with false and then with true, matching the plain and
            // shared-axes markers.
            output.Append("/* Start Measurements */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteMeasurements();
            output.Append("/* Start Values */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteGroups();
            output.Append("/* Start Curves - VAL_BLK */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteValueCharacteristics();
            output.Append("/* Start Maps - VAL_BLK */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteValueBlocks();
            output.Append("/* Start Curves */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteAllEntries(false);
            output.Append("/* Start Maps */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteAll(false);
            output.Append("/* Start Curves - Shared Axes*/").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteAllEntries(true);
            output.Append("/* Start Maps - Shared Axes*/").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteAll(true);
            output.Append("/* Start Calibration Groups */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteMeasurementGroups();
            output.Append("/* Start Records Layouts */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            WriteRecordLayouts();
            output.Append("/* Start Shared Axes */").Append(StaticClass.LongSep).Append(StaticClass.LongSep);

            // Shared axes come last, after the record layouts.
            WriteSharedAxes();
        }
    }
}
