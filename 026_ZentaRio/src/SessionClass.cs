/*
 * Holds one session (a header string, start and end times and an ordered list of PartClass parts)
 * and fills it from an EBL binary stream, a channel DataTable, a byte range of an ETL text file, a
 * CSV file or an MDF file. Each loader replaces parti with a new list, lets a PartClass parse its
 * own data, then calls FixChannelFields with the part's index before adding it. WriteToEBLFile and
 * ReadEBLFromFile use the same field order, so a stream written by one reads back with the other.
 * The ETL loader scans lines with a small state machine and splits each part's header line with
 * the two separator helpers.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Collections.Generic;
using DevComponents.DotNetBar;
using AlsaVo;

namespace ZentaRio
{
    /// <summary>
    /// Classe Sessione
    /// </summary>
    public class SessionClass
    {
        /// <summary>
        /// States of the ETL scanner in LoadAllETLParts: 0 waits for a "Scaling:" … "End scaling:"
        /// block, 1 expects the part's header line, and 2 collects data lines until the part ends.
        /// </summary>
        private const int STATO_ATTESA_INIZIO_PARTE = 0;
        private const int STATO_INIZIO_PARTE = 1;
        private const int STATO_ATTESA_INIZIO_PARTE_SUCCESSIVA = 2;
        private const int STATO_LEGGO_PARTE_NON_INTEGER = 3;
        /// <summary>
        /// Buffer size in bytes for the CSV StreamReader.
        /// </summary>
        private const int MYBUFFERCSVREADER = 8192;

        public string FileName;
        public string intestazione;
        public string descrizione;
        public DateTime dataInizioSessione;
        /// <summary>
        /// Passed by ref to every PartClass loader; LoadAllETLParts clears it before scanning.
        /// </summary>
        private bool caricamentoInCorso = false;
        public DateTime dataFineSessione;
        public List<PartClass> parti;
        /// <summary>
        /// Layout: Int32 byte length, header bytes in code page 1252, start and end as Int64 from
        /// DateTime.ToBinary, Int32 part count, then each part's own record in list order.
        /// </summary>
        public void WriteToEBLFile(Form ownerform, BinaryWriter MyBinaryWriter)
        {
            byte[] StringByteArray1;
            System.Text.Encoding WindowsCodePage;
            // scrivo l'intestazione
            WindowsCodePage = Encoding.GetEncoding(1252);
            StringByteArray1 = WindowsCodePage.GetBytes(this.intestazione);
            // The prefix counts encoded bytes, not characters; a null intestazione makes GetBytes
            // throw before anything is written.
            MyBinaryWriter.Write(StringByteArray1.Length);
            MyBinaryWriter.Write(StringByteArray1);
            // scrivo la data di inizio della sessione
            MyBinaryWriter.Write(this.dataInizioSessione.ToBinary());
            MyBinaryWriter.Write(this.dataFineSessione.ToBinary());
            // scrivo il numero di parti di cui è composta la sessione
            MyBinaryWriter.Write(parti.Count);
            // scrivo i dati di ogni parte della sessione
            int loopTo = parti.Count - 1;
            for (int i = 0; i <= loopTo; i++)
                parti[i].WriteToEBLFile(ownerform, MyBinaryWriter);
        }
        /// <summary>
        /// Reads fields in exactly the order WriteToEBLFile wrote them; versione is only passed on
        /// to each part.
        /// </summary>
        public bool ReadEBLFromFile(Form ownerform, BinaryReader MyBinaryReader, int versione)
        {
            // leggo l'intestazione
            var intestazioneLenght = MyBinaryReader.ReadInt32();
            var StringByteArray = MyBinaryReader.ReadBytes(intestazioneLenght);
            this.intestazione = Encoding.GetEncoding(1252).GetString(StringByteArray);
            // descrizione is not stored in the stream, so it is rebuilt from the header.
            this.descrizione = this.intestazione;
            // leggo la data di inizio della sessione
            this.dataInizioSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            this.dataFineSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            this.parti = new List<PartClass>();
            // leggo il numero delle parti contenute dentro la sessione
            var PartsQuantity = MyBinaryReader.ReadInt32();
            // leggo le parti
            int loopTo = PartsQuantity - 1;
            for (int i = 0; i <= loopTo; i++)
            {
                var MyPart = new PartClass();
                // On the first part that fails, returns false at once: parts read so far stay in
                // parti and the reader is left partway through the failed record.
                if (MyPart.ReadEBLFromFile(ownerform, MyBinaryReader, versione, i))
                {
                    MyPart.IntestazioneMiaSessione = this.intestazione;
                    // The third argument tells the part whether the session has more than one
                    // part.
                    MyPart.FixChannelFields(ownerform, i, PartsQuantity > 1);
                    this.parti.Add(MyPart);
                }
                else
                {
                    return false;
                } // end if
            }
            return true;
        }
        public bool ReadEmptyPartFromChannelTable(Form ownerform, DataTable channelTable)
        {
            // Builds a session with an empty header, both times set to now and a single part at
            // index 0 taken from the channel table.
            this.intestazione = "";
            this.descrizione = this.intestazione;
            this.dataInizioSessione = DateTime.Now;
            this.dataFineSessione = DateTime.Now;
            this.parti = new List<PartClass>();
            PartClass MyPart = new PartClass();
            if (MyPart.ReadEmptyPartFromChannelTable(ownerform, channelTable, 0))
            {
                MyPart.IntestazioneMiaSessione = this.intestazione;
                MyPart.FixChannelFields(ownerform, 0, false);
                this.parti.Add(MyPart);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Legge tutte le parti da file ETL 
        /// </summary>
        public bool LoadAllETLParts(Form ownerform, StreamReader ETLStreamReader, long puntatoreInizioSessione, long puntatoreFineSessione, string intestazioneIN, ref DateTime datainiziosessioneINOUT, ref DateTime datafinesessioneINOUT, int IndiceDiSessione, Controls.ProgressBarX progressoParte, bool SoloDivisione)
        {
            // The session dates are seeded from the ref arguments, overwritten by LoadFromETL
            // through ref during the scan, then restored from the same arguments at the end; the
            // ref arguments themselves are never written and the method always returns true.
            this.intestazione = intestazioneIN;
            this.descrizione = this.intestazione;
            this.dataInizioSessione = datainiziosessioneINOUT;
            this.caricamentoInCorso = false;
            this.dataFineSessione = datafinesessioneINOUT;
            long puntatoreInizioParte = 0L;
            long puntatoreFineParte = 0L;
            int PartIndice = 0;
            bool isIngegneria = false;
            int state = STATO_ATTESA_INIZIO_PARTE;
            StreamReaderExtensions.SetPosition(ETLStreamReader, puntatoreInizioSessione);
            // Parsa il file ETL che deve essere su una riga vuota
            this.parti = new List<PartClass>();
            int NumRighePartePlus1 = 0;
            string[] StringArray = null;
            // superReadLine advances RigaVecchiaPosFinale to the position after the line it
            // returns; RigaVecchiaPosFinale1 keeps the value from before this iteration's first
            // read.
            long RigaVecchiaPosFinale = 0L;
            long RigaVecchiaPosFinale1 = 0L;
            while (StreamReaderExtensions.GetPosition(ETLStreamReader) < puntatoreFineSessione)
            {
                RigaVecchiaPosFinale1 = RigaVecchiaPosFinale;
                var Riga = ProjectLibrary.superReadLine(ETLStreamReader, ref RigaVecchiaPosFinale);
                // In state 1 the first non-blank line is the part header; blank lines are skipped
                // while waiting.
                if (state == STATO_INIZIO_PARTE && !string.IsNullOrEmpty(Riga.Trim()))
                {
                    int ArrayDimension = RicavaNumeroPartiArrayDaSeparatore(Riga, Convert.ToChar(";"));
                    StringArray = new string[ArrayDimension];
                    RicavaArrayDaSeparatore(Riga, Convert.ToChar(";"), ArrayDimension, ref StringArray);
                    // controlla che i parametri siano interi (una parte come ingegneria, x, y, attiva)
                    bool IsAllInteger = true;
                    int loopTo = StringArray.Length - 1;
                    // Field 0 is not checked; fields 1 onward must be integers or empty, e.g.
                    // "x;1;0;;1" passes while "x;1;abc" does not.
                    for (int c = 1; c <= loopTo; c++)
                    {
                        if (!(CalneZa.StringModule.IsInt(StringArray[c].Trim()) | string.IsNullOrEmpty(StringArray[c].Trim())))
                        {
                            IsAllInteger = false;
                            break;
                        }
                    }
                    // An all-integer header is followed by two lines to skip, any other header by
                    // one.
                    if (IsAllInteger)
                    {
                        Riga = ProjectLibrary.superReadLine(ETLStreamReader, ref RigaVecchiaPosFinale);
                        Riga = ProjectLibrary.superReadLine(ETLStreamReader, ref RigaVecchiaPosFinale);
                    }
                    else
                    {
                        Riga = ProjectLibrary.superReadLine(ETLStreamReader, ref RigaVecchiaPosFinale);
                    } // end if
                    state = STATO_ATTESA_INIZIO_PARTE_SUCCESSIVA;
                    // This extra read makes the first data line reach the state 2 test below in
                    // the same iteration.
                    Riga = ProjectLibrary.superReadLine(ETLStreamReader, ref RigaVecchiaPosFinale);
                }
                if (state == STATO_ATTESA_INIZIO_PARTE_SUCCESSIVA)
                {
                    // A part ends on a blank line, on a "Scaling:" line (case-sensitive here) or
                    // when the line ends exactly at the session end.
                    if (string.IsNullOrEmpty(Riga.Trim()) | Riga.StartsWith("Scaling:") | RigaVecchiaPosFinale == puntatoreFineSessione)
                    {
                        if (Riga.ToUpper().StartsWith("Scaling:".ToUpper()))
                        {
                            // On "Scaling:" the part ends at RigaVecchiaPosFinale1, so the new
                            // scaling line is kept out of the finished part.
                            puntatoreFineParte = RigaVecchiaPosFinale1;
                        }
                        else
                        {
                            puntatoreFineParte = RigaVecchiaPosFinale;
                        }
                        // end if
                        state = STATO_LEGGO_PARTE_NON_INTEGER;
                        // With SoloDivisione set, boundaries are still walked and PartIndice
                        // counted, but no part is parsed.
                        if (!SoloDivisione)
                        {
                            var MyPart = new PartClass();
                            int start = System.Environment.TickCount;
                            // The progress bar is shown only for spans larger than 500000
                            // positions.
                            if (puntatoreFineParte - puntatoreInizioParte > 500000L)
                            {
                                progressoParte.Visible = true;
                            } // end if
                            if (MyPart.LoadFromETL(ownerform, ETLStreamReader, puntatoreInizioParte, puntatoreFineParte, NumRighePartePlus1, intestazioneIN, ref this.caricamentoInCorso, ref this.dataInizioSessione, ref this.dataFineSessione, progressoParte))
                            {
                                // Index is parti.Count, not PartIndice, so parts that fail to load
                                // leave no gap in numbering.
                                MyPart.FixChannelFields(ownerform, this.parti.Count, true);
                                this.parti.Add(MyPart);
                            } // end if
                            progressoParte.Visible = false;
                        } // end if
                        PartIndice += 1;
                        puntatoreInizioParte = 0L;
                        puntatoreFineParte = 0L;
                        state = STATO_ATTESA_INIZIO_PARTE;
                        // The state 0 branch below does not run for this line, so a "Scaling:"
                        // that closed the previous part must open the next block here, with its
                        // start just after this line and the line count reset.
                        if (Riga.ToUpper().StartsWith("Scaling:".ToUpper()))
                        {
                            isIngegneria = true;
                            puntatoreInizioParte = RigaVecchiaPosFinale;
                            NumRighePartePlus1 = 0;
                        } // end if
                    }
                    else
                    {
                        // Each non-terminating line extends the part: the count goes up and the
                        // end moves past this line.
                        NumRighePartePlus1 += 1;
                        puntatoreFineParte = RigaVecchiaPosFinale;
                    } // end if
                }
                else
                {
                    // se la stringa inizia per scaling: parte di elaborazione matematica, non utile
                    if (Riga.ToUpper().StartsWith("Scaling:".ToUpper()))
                    {
                        // The part's byte range starts just after the "Scaling:" line, so the
                        // scaling block and header lines belong to the part passed to LoadFromETL.
                        isIngegneria = true;
                        puntatoreInizioParte = RigaVecchiaPosFinale;
                    } // end if
                      // se la stringa corrisponde a end scaling, viene riabilitato il conteggio delle parti
                    if (isIngegneria)
                    {
                        // Only an "End scaling:" inside a scaling block moves the scanner to the
                        // header state; the match ignores case.
                        if (Riga.ToUpper().StartsWith("End scaling:".ToUpper()))
                        {
                            state = STATO_INIZIO_PARTE;
                            isIngegneria = false;
                        }
                    }
                }
            }
            // If the range ended while data lines were still being collected, the last part runs
            // to puntatoreFineSessione and is loaded the same way.
            if (state == STATO_ATTESA_INIZIO_PARTE_SUCCESSIVA)
            {
                puntatoreFineParte = puntatoreFineSessione;
                if (!SoloDivisione)
                {
                    var MyPart = new PartClass();
                    int start = System.Environment.TickCount;
                    if (puntatoreFineParte - puntatoreInizioParte > 500000L)
                    {
                        progressoParte.Visible = true;
                    } // end if
                    if (MyPart.LoadFromETL(ownerform, ETLStreamReader, puntatoreInizioParte, puntatoreFineParte, NumRighePartePlus1, intestazioneIN, ref this.caricamentoInCorso, ref this.dataInizioSessione, ref this.dataFineSessione, progressoParte))
                    {
                        MyPart.FixChannelFields(ownerform, this.parti.Count, true);
                        this.parti.Add(MyPart);
                    } // end if
                    progressoParte.Visible = false;
                    state = STATO_LEGGO_PARTE_NON_INTEGER;
                } // end if
            } // end if
            bool retval = true;
            this.dataInizioSessione = datainiziosessioneINOUT;
            this.dataFineSessione = datafinesessioneINOUT;
            return retval;
        }
        /// <summary>
        /// Carica il file CSV in un oggetto part 
        /// </summary>
        public bool SessionLevelLoadCSVPart(Form ownerform, string nomeFileCSV, Controls.ProgressBarX progressoParte)
        {
            this.parti = new List<PartClass>();
            PartClass MyPart = new PartClass();
            int csvHeadersRowIndex = 0;
            // A '\0' separator or a header row index of 0 means the file layout could not be
            // detected, and nothing is loaded.
            var SeparatorChar = CsvAnalysis.CsvFormatDetector.DetectSeparatorAndHeaderRow(nomeFileCSV, ref csvHeadersRowIndex);
            if (SeparatorChar == '\0')// separatore non trovato.
                return false;
            if (csvHeadersRowIndex == 0)// ordine delle colonne non trovato.
                return false;
            // Falls back to Encoding.Default when detection gives no result.
            System.Text.Encoding csvEncoding = TorriRix.TextFileEncodingDetector.DetectTextFileEncoding(nomeFileCSV);
            if (csvEncoding == null)
            {
                csvEncoding = System.Text.Encoding.Default;
            }
            StreamReader csvfilereader;
            try
            {
                // Byte-order-mark detection is off, so the detected encoding is the only one used.
                csvfilereader = new StreamReader(nomeFileCSV, csvEncoding, false, MYBUFFERCSVREADER);
            }
            catch
            {
                csvfilereader = null;
                return false;
            }
            progressoParte.Visible = true;
            // LoadFromCSV writes the session start and end through ref; the end is then recomputed
            // from Duration below.
            var retvalPart = MyPart.LoadFromCSV(ownerform, csvfilereader, SeparatorChar, csvHeadersRowIndex, ref this.caricamentoInCorso, ref this.dataInizioSessione, ref this.dataFineSessione, progressoParte);
            progressoParte.Visible = false;
            csvfilereader.Close();
            csvfilereader = null;
            if (retvalPart)
            {
                try
                {
                    // Duration is treated as seconds: 10000 ticks per millisecond times 1000, so
                    // 2.5 becomes 25,000,000 ticks added to the start.
                    var xD = new DateTime(Convert.ToInt64(MyPart.Duration * 10000.0d * 1000.0d + this.dataInizioSessione.Ticks));
                    this.dataFineSessione = xD;
                    this.intestazione = "";
                    this.descrizione = this.intestazione;
                    MyPart.IntestazioneMiaSessione = this.intestazione;
                    MyPart.DataInizioParte = this.dataInizioSessione;
                    MyPart.DataFineParte = this.dataFineSessione;
                    MyPart.FixChannelFields(ownerform, this.parti.Count, false);
                    this.parti.Add(MyPart);
                }
                catch (Exception ex)
                {
                    // Any failure here, such as a date out of range, returns false with parti
                    // still empty.
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    var parametriErrore = new string[] { nomeFileCSV, ex.Message };
                    return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Carica il file MDF in un oggetto part
        /// </summary>
        public bool SessionLevelLoadMDFPart(Form ownerform, string nomefilemdf)
        {
            this.parti = new List<PartClass>();
            PartClass MyPart = new PartClass();
            // LoadFromMDF fills MDFInfoParte, Duration and the header that the session copies
            // below.
            if (MyPart.LoadFromMDF(ownerform, nomefilemdf))
            {
                try
                {
                    try
                    {
                        // datev is read as day at 0-1, month at 3-4, year at 6-9; timev as hour at
                        // 0-1, minute at 3-4, second at 6-7. If parsing fails the start time keeps
                        // its previous value.
                        this.dataInizioSessione = new DateTime(Convert.ToInt32(MyPart.MDFInfoParte.datev.Substring(6, 4)), Convert.ToInt32(MyPart.MDFInfoParte.datev.Substring(3, 2)), Convert.ToInt32(MyPart.MDFInfoParte.datev.Substring(0, 2)), Convert.ToInt32(MyPart.MDFInfoParte.timev.Substring(0, 2)), Convert.ToInt32(MyPart.MDFInfoParte.timev.Substring(3, 2)), Convert.ToInt32(MyPart.MDFInfoParte.timev.Substring(6, 2)));
                    }
                    catch (Exception)
                    {
                    }
                    // Same seconds-to-ticks conversion as the CSV loader.
                    var xD = new DateTime(Convert.ToInt64(MyPart.Duration * 10000.0d * 1000.0d + this.dataInizioSessione.Ticks));
                    this.dataFineSessione = xD;
                    // Unlike the other loaders, the header comes from the part.
                    this.intestazione = MyPart.IntestazioneMiaSessione;
                    this.descrizione = this.intestazione;
                    MyPart.MDFInfoParteIsFilled = true;
                    MyPart.IntestazioneMiaSessione = this.intestazione;
                    MyPart.DataInizioParte = this.dataInizioSessione;
                    MyPart.DataFineParte = this.dataFineSessione;
                    MyPart.FixChannelFields(ownerform, this.parti.Count, false);
                    this.parti.Add(MyPart);
                }
                catch (Exception ex)
                {
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    var parametriErrore = new string[] { nomefilemdf, ex.Message };
                    return false;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns separator count plus one: "a;b;;c" gives 4, and a string with no separator, even
        /// an empty one, gives 1.
        /// </summary>
        public int RicavaNumeroPartiArrayDaSeparatore(string contenuto, char separatore)
        {
            int NumeroParti = 1;
            int ind = 0;
            while (true)
            {
                ind = contenuto.IndexOf(separatore, ind);
                if (ind == -1)
                    break;
                ind += 1;
                NumeroParti += 1;
            }
            return NumeroParti;
        }

        /// <summary>
        /// Stringarray must already hold at least NumeroParti slots; fields past NumeroParti are
        /// dropped and slots past the last field are left as they were.
        /// </summary>
        public void RicavaArrayDaSeparatore(string contenuto, char separatore, int NumeroParti, ref string[] Stringarray)
        {
            // The appended separator terminates the last field so it is stored by the same branch
            // as the others.
            contenuto += separatore.ToString();
            int sInd = -1;
            int ssInd = 0;
            int NumeroPartiMeno1 = NumeroParti - 1;
            var loopTo = contenuto.Length;
            for (int i = 0; i < loopTo; i++)
            {
                if (contenuto[i] == separatore)
                {
                    sInd += 1;
                    // Each separator closes the field that began after the previous one, trimmed:
                    // "a; b;c" becomes "a", "b", "c".
                    Stringarray[sInd] = contenuto.Substring(ssInd, i - ssInd).Trim();
                    ssInd = i + 1;
                    if (sInd == NumeroPartiMeno1)
                        break;
                }
            }
        }
        /// <summary>
        /// parti starts non-null, so WriteToEBLFile can run on a new instance and write zero parts.
        /// </summary>
        public SessionClass()
        {
            parti = new List<PartClass>();
        }
    }
}
