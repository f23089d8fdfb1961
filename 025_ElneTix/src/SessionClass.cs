/*
 * Represents one loaded recording session: a header text, start and end times, and the list of
 * parts read from a data file. Each loader starts a fresh part list and asks a new PartClass of
 * the matching file type to read itself (EBL binary, ETL text, CSV, TDMS, MDF or a channel table).
 * It then copies the session header and times into the part, calls FixChannelFields with the
 * part's index, and appends it. WriteToEBLFile and ReadEBLFromFile use the same field order, so a
 * change to one needs the same change in the other. The ETL loader is a line-driven state machine
 * that cuts one session range of a stream into several parts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using CalneZa;
using ECTSCLibrary2;

namespace ElneTix
{
    public class SessionClass
    {
        public string FileName;
        /// <summary>
        /// Header text; every loader here copies it into descrizione and into each part's
        /// IntestazioneMiaSessione.
        /// </summary>
        public string intestazione;
        public string descrizione;
        public DateTime dataInizioSessione;
        /// <summary>
        /// Passed by reference to every part loader of this session, so a value set while loading
        /// one part is seen by the next; the ETL loader resets it to false before scanning.
        /// </summary>
        private bool IsForZeroTimestampRecalc = false;
        public DateTime dataFineSessione;
        /// <summary>
        /// Created empty by the constructor and replaced with a new list by each load method;
        /// cleanup of earlier parts is done through ClearSessions.
        /// </summary>
        public List<PartClass> parti;


        public SessionClass()
        {
            parti = new List<PartClass>();
        }


        /// <summary>
        /// Layout: Int32 byte count, the header encoded as Windows-1252, start and end times as
        /// DateTime.ToBinary Int64 values, Int32 part count, then each part's own block in list
        /// order. Only the header and the two times are stored here; descrizione and FileName are
        /// not.
        /// </summary>
        public void WriteToEBLFile(Form ownerform, BinaryWriter MyBinaryWriter)
        {

            var em = Encoding.GetEncoding(1252);
            var bytes = em.GetBytes(intestazione);
            MyBinaryWriter.Write(bytes.Length);
            MyBinaryWriter.Write(bytes);
            MyBinaryWriter.Write(dataInizioSessione.ToBinary());
            MyBinaryWriter.Write(dataFineSessione.ToBinary());
            MyBinaryWriter.Write(parti.Count);

            //una sessione gestisce un numero qualsiasi di parti
            for (int ii = 0; ii < parti.Count; ii++)
            {
                parti[ii].SaveToBinary(ownerform, MyBinaryWriter);
            }
        }








        /// <summary>
        /// Reads back the layout written by WriteToEBLFile in the same order; versione is passed
        /// through to each part's LoadFromBinary together with the part's index.
        /// </summary>
        public bool ReadEBLFromFile(Form ownerform, BinaryReader MyBinaryReader, int versione)
        {
            bool esito;
            byte[] testo;
            int leggointegro = 0;

            int bytelenghtintestazione = 0;

            bytelenghtintestazione = MyBinaryReader.ReadInt32();

            testo = MyBinaryReader.ReadBytes(bytelenghtintestazione);
            var em = Encoding.GetEncoding(1252);
            intestazione = em.GetString(testo);

            // Nothing separate is stored for the description, so it mirrors the header.
            descrizione = intestazione;

            dataInizioSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            dataFineSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            int vpart = MyBinaryReader.ReadInt32();

            parti = new List<PartClass>();
            //una sessione gestisce un numero qualsiasi di parti
            for (int jj = 0; jj < vpart; jj++)
            {
                PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.EBL);

                if (pp.LoadFromBinary(ownerform, MyBinaryReader, versione, jj) == true)
                { //carica la parte
                    pp.IntestazioneMiaSessione = intestazione;
                    // The last argument is true only when the file holds more than one part: vpart
                    // 3 gives true for every part, vpart 1 gives false.
                    pp.FixChannelFields(ownerform, jj, (vpart > 1));
                    parti.Add(pp);  //la aggiunge alla sessione
                }
                else
                {
                    // Stops at the first part that fails to load. Parts read before it stay in
                    // parti and the reader is left partway through the part data.
                    return false;
                }
            }


            return true;

        }



        /// <summary>
        /// Builds a session holding exactly one part described only by a channel table, with an
        /// empty header and both times set to the current local time.
        /// </summary>
        public bool ReadEmptyPartFromChannelTable(Form ownerform, DataTable channelTable)
        {
            intestazione = "";
            descrizione = intestazione;

            dataInizioSessione = DateTime.Now;
            dataFineSessione = DateTime.Now;

            parti = new List<PartClass>();
            PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.none);

            if (pp.LoadFromChannelTable(ownerform, channelTable, 0) == true)//carica la parte
            {
                pp.IntestazioneMiaSessione = intestazione;
                pp.FixChannelFields(ownerform, 0, false);
                parti.Add(pp);  //la aggiunge alla sessione
                return true;
            }
            else
            {
                return false;
            }
        }



        //LEGGE UN INTERO FILE ETL E LO TRANSFORMA IN N PARTI ETL-->BIPARTIZE
        public bool LoadAllETLParts(Form ownerform, ProgressBar progressoParte, StreamReader ETLStreamReader,
                                    long puntatoreInizioSessione,
                                    long puntatoreFineSessione,
                                    String intestazioneIN,
                                    ref DateTime datainiziosessioneINOUT,
                                    ref DateTime datafinesessioneINOUT,
                                    int IndiceDiSessione,
                                    bool SoloDivisione)
        {
            // Scans the stream between the two session pointers. Each block that starts at a
            // "Scaling:" line, passes an "End scaling:" line, then a settings line and data lines,
            // becomes one part.
            intestazione = intestazioneIN;
            descrizione = intestazione;

            dataInizioSessione = datainiziosessioneINOUT;
            IsForZeroTimestampRecalc = false;
            dataFineSessione = datafinesessioneINOUT;

            // flagsettings: 0 looks for a "Scaling:" line and then its "End scaling:" line, 1
            // expects the settings line, 2 counts data lines until the part ends, 3 marks a part
            // just closed before going back to 0.
            int numeroparte = 0;
            bool reset = false;
            int flagsettings = 0;

            // Stream positions bounding the current part: primariga is the start of its "Scaling:"
            // line, ultimariga the start of the line where it ends.
            long primariga_ETLPart = 0;
            long ultimariga_ETLPart = 0;

            parti = new List<PartClass>();

            int nr = 0;
            string[] vals = null;

            // pos receives from superReadLine the position where the line just read began; oldpos
            // keeps the value from the previous pass.
            long pos = 0;
            long oldpos = 0;
            //-----------------------------------------------
            //LEGGE IL MULTIPART creando le singole parti
            //-----------------------------------------------


            //-------------------------------------------------
            //muove lo stream al punto di inizio sessione
            //-------------------------------------------------

            StreamReaderExtensions.SetPosition(ETLStreamReader, puntatoreInizioSessione);


            while (StreamReaderExtensions.GetPosition(ETLStreamReader) < puntatoreFineSessione)
            {
                oldpos = pos; //a differenza dalla funzione readline qui prendo la posizione prima della lettura
                String currentline = StreamStaticClass.superReadLine(ETLStreamReader, ref pos);

                // Blank lines while waiting for settings are skipped and leave the state at 1.
                if ((flagsettings == 1) && (currentline.Trim() != ""))
                {
                    int count;
                    // Example: "name1;12;" gives 3 fields, "name1", "12" and an empty one. Every
                    // field after the first is an integer or empty, so ok stays true and two more
                    // lines are skipped.
                    count = CountSeparatedFields(currentline, Convert.ToChar(";"));
                    vals = new string[count];
                    Split(currentline, Convert.ToChar(";"), count, ref vals);

                    bool ok = true;
                    for (int jj = 1; jj <= vals.Length - 1; jj++)
                    {
                        ok = StringModule.IsInt(vals[jj].Trim()) | string.IsNullOrEmpty(vals[jj].Trim());
                        if (ok == false) break;
                    }

                    if (ok) //caso -->   name1;name2; per prendere prima riga e riga vuota
                    {
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pos);
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pos);
                    }
                    else
                    {//caso --> name1;name2;[fine] con [fine] uguale riga vuota
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pos);
                    }
                    // The line read here is the first candidate data line and is handled by the
                    // state-2 block in this same pass.
                    flagsettings = 2;

                    currentline = StreamStaticClass.superReadLine(ETLStreamReader, ref pos);
                }

                //**************************************
                if (flagsettings == 2)
                {
                    // A part ends at a blank line, at a line starting with "Scaling:", or at a
                    // line that began exactly at the session end pointer.
                    if ((currentline.Trim() == "") | (currentline.StartsWith("Scaling:")) | (pos == puntatoreFineSessione))
                    {
                        if (currentline.ToUpper().StartsWith("Scaling:".ToUpper())) //caso last line con fine settings multiple
                        {
                            // The "Scaling:" line belongs to the next part, so this part ends at
                            // the start of the line read before it.
                            ultimariga_ETLPart = oldpos;
                        }
                        else //caso last line con solo una fine settings all'inizio del file.
                        {
                            ultimariga_ETLPart = pos;
                        }

                        flagsettings = 3; //E' finita la lettura del settings

                        // With SoloDivisione true, the part boundaries are found but nothing is
                        // loaded, so parti stays empty.
                        if (SoloDivisione == false)
                        {
                            PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.ETL);
                            int startticks = Environment.TickCount;
                            // The progress bar is shown only for parts spanning more than 500,000
                            // stream positions; a span of 400,000 leaves it hidden.
                            if (((ultimariga_ETLPart - primariga_ETLPart) > (500 * 1000))) progressoParte.Visible = true;

                            // Passes nr, the data lines counted for this part, and the session
                            // dates by reference, so the part loader can change them.
                            if (pp.LoadFromETL(ownerform, ETLStreamReader, primariga_ETLPart, ultimariga_ETLPart, nr, intestazioneIN, ref IsForZeroTimestampRecalc, ref dataInizioSessione, ref dataFineSessione, progressoParte) == true)
                            {
                                // A part that fails to load is not added and scanning goes on; the
                                // index passed is the position the part will take in parti.
                                pp.FixChannelFields(ownerform, parti.Count, (true));
                                parti.Add(pp);  //la aggiunge alla sessione
                            }
                            progressoParte.Visible = false;
                        }


                        numeroparte++;

                        primariga_ETLPart = 0;
                        ultimariga_ETLPart = 0;
                        flagsettings = 0;

                        // The "Scaling:" line that closed this part opens the next one: it becomes
                        // the next start, and the scan waits for its "End scaling:" line.
                        if (currentline.ToUpper().StartsWith("Scaling:".ToUpper()))//ha letto 1 line che fanno parte di una nuova scaling
                        {
                            reset = true;
                            primariga_ETLPart = pos;
                            nr = 0;
                            continue;
                        }
                    }
                    else
                    {
                        // A data line: count it and move the part's end to the start of this line.
                        nr++;
                        ultimariga_ETLPart = pos;
                    }
                    continue;
                }
                else
                {
                    if (currentline.ToUpper().StartsWith("Scaling:".ToUpper()))//ha letto 1 line che fanno parte di una nuova scaling
                    {
                        reset = true;
                        primariga_ETLPart = pos;
                    }
                    if ((reset == true) && (currentline.ToUpper().StartsWith("End scaling:".ToUpper())))
                    {
                        flagsettings = 1; //passa ai settings della scaling (per trovare di ogni variabile il parametro SAMPLING TIME)
                        reset = false;
                    }
                }
            }

            // The session range ran out while data was still being read, so the last part extends
            // to the session end pointer.
            if (flagsettings == 2)//ultima parte
            {
                ultimariga_ETLPart = puntatoreFineSessione;
                if (SoloDivisione == false)
                {
                    PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.ETL);

                    int startticks = Environment.TickCount;
                    if (((ultimariga_ETLPart - primariga_ETLPart) > (500 * 1000))) progressoParte.Visible = true;

                    if (pp.LoadFromETL(ownerform, ETLStreamReader, primariga_ETLPart, ultimariga_ETLPart, nr, intestazioneIN, ref IsForZeroTimestampRecalc, ref dataInizioSessione, ref dataFineSessione, progressoParte) == true)
                    {
                        pp.FixChannelFields(ownerform, parti.Count, (true));
                        parti.Add(pp);  //la aggiunge alla sessione
                    }
                    progressoParte.Visible = false;

                    flagsettings = 3;
                }
            }

            bool esito = true;



            // Restores the session dates to the values passed in, discarding any change the part
            // loaders made through their ref arguments; the ref parameters themselves are never
            // written.
            dataInizioSessione = datainiziosessioneINOUT;
            dataFineSessione = datafinesessioneINOUT;

            // Returns true whatever number of parts was loaded, including none.
            return esito;


        }













        /// <summary>
        /// Loads the whole CSV file as one part. Returns false before opening the file when no
        /// separator is detected ((char)0) or the reported semicolon count is zero.
        /// </summary>
        public bool SessionLevelLoadCSVPart(Form ownerform, ProgressBar progressoParte, bool interactionflag, string nomeFileCSV)
        {
            parti = new List<PartClass>();
            PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.CSV);

            char separatorChar;
            int numberOfSemicolon = 0;

            separatorChar = CsvSeperatorDetector.DetectSeparator(nomeFileCSV, ref numberOfSemicolon);
            if (separatorChar == (char)0)
            {
                return false;
            }

            if (numberOfSemicolon == 0)
            {
                return false;
            }

              // Falls back to Encoding.Default when the detector returns null.
              Encoding encoding = TextFileEncodingDetector.DetectTextFileEncoding(nomeFileCSV);
            if(encoding == null)
            {
                encoding = Encoding.Default;
            }

            FileStream CSVMyFileStream;
            StreamReader CSVStreamReader;
            //leggo il file per ottenere le dimensioni necessarie alla parte
            try
            {
                // FileShare.ReadWrite allows opening a file that another process still has open
                // for writing; a failure to open returns false.
                CSVMyFileStream = new FileStream(nomeFileCSV, FileMode.Open, FileAccess.Read, System.IO.FileShare.ReadWrite);
                CSVStreamReader = new StreamReader(CSVMyFileStream, encoding, false, 8192);
            }
            catch
            {
                CSVStreamReader = null;
                return false;
            }

            progressoParte.Visible = true;

            bool loadCSVresult = pp.LoadFromCSV(ownerform, CSVStreamReader, separatorChar, numberOfSemicolon, ref IsForZeroTimestampRecalc, ref dataInizioSessione, ref dataFineSessione, progressoParte);

            progressoParte.Visible = false;

            // Reader and stream are closed before the result is checked, so they are released
            // whether LoadFromCSV returned true or false.
            CSVStreamReader.Close();
            CSVStreamReader = null;
            CSVMyFileStream.Close();
            CSVMyFileStream = null;

            if (loadCSVresult == true)//carica la parte
            {
                try
                {
                    // End time is start plus Duration seconds, at 10,000 ticks per millisecond
                    // times 1000: a Duration of 2.5 adds 25,000,000 ticks.
                    DateTime ef = new DateTime(Convert.ToInt64(
                                                            (pp.Duration * 10000 * 1000) +
                                                             dataInizioSessione.Ticks));
                    dataFineSessione = ef;

                    // The header is set empty, and the start and end times are copied into the
                    // part.
                    intestazione = "";
                    descrizione = intestazione;

                    pp.IntestazioneMiaSessione = intestazione;
                    pp.DataInizioParte = dataInizioSessione;
                    pp.DataFineParte = dataFineSessione;
                    pp.FixChannelFields(ownerform, parti.Count, false);
                    parti.Add(pp);  //la aggiunge alla sessione
                }
                catch (Exception ex)
                {
                    // A failure here, such as start plus duration going beyond DateTime's range,
                    // is only written to debug output and reported as false.
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    string[] ss = { nomeFileCSV, ex.Message };
                    return false;
                }
                return true;

            }
            else
            {
                return false;
            }
        }







        /// <summary>
        /// Loads a TDMS file as one part; errorCode and errorString come straight from
        /// LoadFromTDMS, so they keep its values when it fails.
        /// </summary>
        public bool SessionLevelLoadTDMSPart(Form ownerform, bool interactionflag, string nomefileTDMS, int maxSegmentCount, out int errorCode, out string errorString)
        {
            bool esito = false;
            errorCode = 0;
            errorString = "";

            parti = new List<PartClass>();
            PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.TDMS);

            if (pp.LoadFromTDMS(ownerform, interactionflag, nomefileTDMS, maxSegmentCount, out DateTime datastart, out errorCode, out errorString) == true) //carica la parte
            {
                try
                {
                    try
                    {
                        // The start time is the one returned by the part loader.
                        dataInizioSessione = datastart;
                    }
                    catch
                    {

                    }


                    DateTime ef = new DateTime(Convert.ToInt64(
                                                    (pp.Duration * 10000 * 1000) +
                                                    dataInizioSessione.Ticks));
                    dataFineSessione = ef;

                    // Unlike the CSV path, the header is taken from the part's
                    // IntestazioneMiaSessione after loading and written back unchanged.
                    intestazione = pp.IntestazioneMiaSessione;
                    descrizione = intestazione;

                    pp.IntestazioneMiaSessione = intestazione;
                    pp.DataInizioParte = dataInizioSessione;
                    pp.DataFineParte = dataFineSessione;
                    pp.FixChannelFields(ownerform, parti.Count, false);
                    parti.Add(pp);  //la aggiunge alla sessione
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    string[] ss = { nomefileTDMS, ex.Message };
                    return false;
                }
                esito = true;

            }
            else
            {
                return false;
            }


            return esito;


        }








        /// <summary>
        /// Loads an MDF file as one part and takes the session start from the part's MDF date and
        /// time strings.
        /// </summary>
        public bool SessionLevelLoadMDFPart(Form ownerform, bool interactionflag, string nomefilemdf)
        {
            parti = new List<PartClass>();
            PartClass pp = new PartClass(CommonEnums.dataFileTypeEnum.MDF);

            if (pp.LoadFromMDF(ownerform, interactionflag, nomefilemdf) == true)//carica la parte
            {
                try
                {
                    // "06.09.2006";   //"09:28:26"


                    try
                    {
                        // datev is read as day at characters 0-1, month at 3-4 and year at 6-9;
                        // timev as hours 0-1, minutes 3-4 and seconds 6-7. If parsing fails, the
                        // exception is swallowed and the earlier start value is kept.
                        dataInizioSessione = new DateTime(
                            Convert.ToInt32(pp.MDFInfoParte.datev.Substring(6, 4)),
                            Convert.ToInt32(pp.MDFInfoParte.datev.Substring(3, 2)),
                            Convert.ToInt32(pp.MDFInfoParte.datev.Substring(0, 2)),
                            Convert.ToInt32(pp.MDFInfoParte.timev.Substring(0, 2)),
                            Convert.ToInt32(pp.MDFInfoParte.timev.Substring(3, 2)),
                            Convert.ToInt32(pp.MDFInfoParte.timev.Substring(6, 2)));
                    }
                    catch
                    { }


                    DateTime ef = new DateTime(Convert.ToInt64(
                                                    (pp.Duration * 10000 * 1000) +
                                                    dataInizioSessione.Ticks));
                    dataFineSessione = ef;

                    intestazione = pp.IntestazioneMiaSessione;
                    descrizione = intestazione;
                    // Marks the MDF info as filled before FixChannelFields runs.
                    pp.MDFInfoParteIsFilled = true;
                    pp.IntestazioneMiaSessione = intestazione;
                    pp.DataInizioParte = dataInizioSessione;
                    pp.DataFineParte = dataFineSessione;
                    pp.FixChannelFields(ownerform, parti.Count, false);
                    parti.Add(pp);  //la aggiunge alla sessione
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    string[] ss = { nomefilemdf, ex.Message };
                    return false;
                }
                return true;

            }
            else
            {
                return false;
            }
        }


        /// <summary>
        /// Field count is separators plus one: "a;b;" gives 3, and an empty string gives 1.
        /// </summary>
        private int CountSeparatedFields(string mystring, char sepchar)
        {
            int start = 0;
            int count = 1;
            while (true)
            {
                start = mystring.IndexOf(sepchar, start);
                if (start == -1) break;
                start++;
                count++;
            }
            return count;
        }

        /// <summary>
        /// Appending one separator lets the last field end like the others. Each field is trimmed,
        /// and at most count fields are written into stringa, which must hold that many.
        /// </summary>
        private void Split(string source, char sepchar, Int32 count, ref string[] stringa)
        {
            source += sepchar;

            int oldindex = -1;
            int start = 0;

            int len = source.Length;
            int lenghtminusdue = count - 1;
            for (int ii = 0; ii < len; ii++)
            {
                if (source[ii] == sepchar)
                {
                    oldindex += 1;
                    stringa[oldindex] = source.Substring(start, ii - start).Trim();
                    start = ii + 1;

                    if (oldindex == lenghtminusdue) break;
                }
            }

        }




    }
}
