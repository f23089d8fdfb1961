/*
 * Loads a log file into a list of SessionClass objects, picking a reader by the file's extension.
 * The public entry point opens a file dialog when no existing path is given, listing the last used
 * type first, and saves the chosen type and folder for next time. LoadGenericDataFile then hands
 * the path to a loader for that format. Each loader rebuilds the private Sessioni_Apertura list,
 * which all methods here share. Only when a loader reports success is the caller's list cleared
 * and replaced by that list; on failure the caller keeps what it had.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using CalneZa;
using System.Windows.Forms;

using Microsoft.VisualBasic;
namespace ElneTix
{
    /// <summary>
    /// Each instance keeps its own working session list, so a load on one instance does not touch
    /// another's list.
    /// </summary>
    public class LogLoader
    {
        /// <summary>
        /// Settings store used to read and save "LastOpenedLogFileType" between dialog openings.
        /// </summary>
        private ECTGPSettings ApplicationLevelSettingsObj;
        /// <summary>
        /// Working list that each loader replaces and fills. After a successful load the caller is
        /// handed this same list object, not a copy.
        /// </summary>
        private List<SessionClass> Sessioni_Apertura;

        #region COSTRUTTORE

        public LogLoader(ECTGPSettings ApplicationLevelSettingsObj_in)
        {
            ApplicationLevelSettingsObj = ApplicationLevelSettingsObj_in;
        }

        #endregion




        /// <summary>
        /// Returns false when the dialog is cancelled (filename is then "" and errorCode 0) or when
        /// the loader fails. On success filename holds the loaded path and Sessioni_Apertura_inout
        /// points to the new sessions.
        /// </summary>
        public bool LoadGenericDataFileWithOrWithoutFileName(Form ownerform, ProgressBar ProgressBarX1, bool interactionflag, ref string filename, ref List<SessionClass> Sessioni_Apertura_inout, out int errorCode, out string errorString)
        {
            errorCode = 0;
            errorString = "";
            // A fresh list is used while loading, so the caller's sessions stay untouched until
            // loading succeeds.
            Sessioni_Apertura = new List<SessionClass>();

            //Puliamo le strutture dati
            EliminaSessioniEPartiCollegate();

            // An empty path or a path to a missing file both lead to the dialog. filename is reset
            // first so a cancel leaves it empty.
            if ((filename == "") || (!System.IO.File.Exists(filename)))
            {
                //se filename è vuoto il path del file viene richiesto attraverso un OpenFileDialog
                filename = "";
                var dlg = new OpenFileDialog();

                // "EBL" is passed as the fallback value for the stored setting, so with nothing
                // saved the EBL-first order below is used.
                JalroTec pippo = ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", ("EBL")); //in base all'ultimo file di log aperto, procede alla ricerca in cascata
                string ext_primo = pippo.settingValue;

                // Fixed to true here, so auxvet always ends up with 7 entries and every order
                // below includes TDMS.
                bool enabletdms = true;

                // Starts empty, is sized to 6, then to 7 when TDMS is enabled. The extra slot
                // holds TDMS at the end unless TDMS itself comes first.
                string[] auxvet = new string[] { };
                Array.Resize(ref auxvet, 6);
                if (enabletdms)
                    Array.Resize(ref auxvet, 7);

                // Orders the extensions so the last used type comes first, followed by related
                // types. For example "ETL" gives ETL, EBL, MDF, MF4, DAT, CSV, TDMS. Any unknown
                // stored value falls to the default MDF-first order.
                switch (ext_primo)
                {
                    case "MDF":
                        auxvet[0] = "MDF";
                        auxvet[1] = "MF4";
                        auxvet[2] = "DAT";
                        auxvet[3] = "EBL";
                        auxvet[4] = "ETL";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                    case "MF4":
                        auxvet[0] = "MF4";
                        auxvet[1] = "MDF";
                        auxvet[2] = "DAT";
                        auxvet[3] = "EBL";
                        auxvet[4] = "ETL";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                    case "DAT":
                        auxvet[0] = "DAT";
                        auxvet[1] = "MDF";
                        auxvet[2] = "MF4";
                        auxvet[3] = "EBL";
                        auxvet[4] = "ETL";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                    case "EBL":
                        auxvet[0] = "EBL";
                        auxvet[1] = "ETL";
                        auxvet[2] = "MDF";
                        auxvet[3] = "MF4";
                        auxvet[4] = "DAT";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                    case "ETL":
                        auxvet[0] = "ETL";
                        auxvet[1] = "EBL";
                        auxvet[2] = "MDF";
                        auxvet[3] = "MF4";
                        auxvet[4] = "DAT";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                    case "CSV":
                        auxvet[0] = "CSV";
                        auxvet[1] = "EBL";
                        auxvet[2] = "ETL";
                        auxvet[3] = "MDF";
                        auxvet[4] = "MF4";
                        auxvet[5] = "DAT";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;

                    // With TDMS disabled the array has only 6 slots, so this branch fills them
                    // without TDMS.
                    case "TDMS":
                        if (enabletdms)
                        {
                            auxvet[0] = "TDMS";
                            auxvet[1] = "MDF";
                            auxvet[2] = "MF4";
                            auxvet[3] = "DAT";
                            auxvet[4] = "EBL";
                            auxvet[5] = "ETL";
                            auxvet[6] = "CSV";
                        }
                        else
                        {
                            auxvet[0] = "MDF";
                            auxvet[1] = "MF4";
                            auxvet[2] = "DAT";
                            auxvet[3] = "EBL";
                            auxvet[4] = "ETL";
                            auxvet[5] = "CSV";
                        }

                        break;
                    default:
                        auxvet[0] = "MDF";
                        auxvet[1] = "MF4";
                        auxvet[2] = "DAT";
                        auxvet[3] = "EBL";
                        auxvet[4] = "ETL";
                        auxvet[5] = "CSV";
                        if (enabletdms)
                            auxvet[6] = "TDMS";
                        break;
                }

                string strfilter = ""; //  file patterns for the filter
                if (strfilter == "")
                {
                    String strFull = "";
                    // Each extension adds a "description|pattern" pair, with pairs joined by '|'.
                    // For "EBL" the pair is "EBL File EBL (*.EBL)|*.EBL". Because the dialog
                    // preselects the first pair by default, the last used type is the initial
                    // filter.
                    for (int i = 0; i < auxvet.Length; i++)
                    {
                        if (i > 0)
                            strFull += "|";
                        // Build up a file pattern search string...
                        strFull += (auxvet[i] + " File " + auxvet[i]) + " (*." + auxvet[i] + ")|*." + auxvet[i];
                    }

                    // Tag the complete search on the end with an All Types search...
                    strFull += "|All Types|";
                    // The combined entry lists every pattern with a ';' after each one, for
                    // example "*.EBL;*.ETL;*.MDF;*.MF4;*.DAT;*.CSV;*.TDMS;".
                    foreach (string ext in auxvet)
                        strFull += "*." + ext + ";";
                    dlg.Filter = strFull;
                }
                else
                {
                    dlg.Filter = strfilter;
                }

                dlg.RestoreDirectory = true;
                dlg.Title = LanguageAndUIStaticClass.Tr("OPEN_TITLE");
                // Reads the same setting again, so the default extension matches the first filter
                // entry.
                dlg.DefaultExt = ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", ("EBL")).settingValue;

                // The starting folder comes from the registry value "LogDirectory", with "" passed
                // as the fallback.
                dlg.InitialDirectory = Convert.ToString(RegistryUtilityModule.GetJalriRiaSettingRegistryValue(false, "LogDirectory", ""));

                if (dlg.ShowDialog(ownerform) == DialogResult.OK)
                {
                    filename = dlg.FileName;
                    // Stores the picked type upper-cased without the dot, for example "run.mf4"
                    // gives "MF4". This sets which type leads the filter list next time.
                    ApplicationLevelSettingsObj.SetGeneralSetting("LastOpenedLogFileType", new JalroTec(System.IO.Path.GetExtension(filename).ToUpper().Replace(".", "")));
                    // Saves the folder so the next dialog opens where the last file was picked.
                    RegistryUtilityModule.SetJalriRiaSettingRegistryValue("LogDirectory", System.IO.Path.GetDirectoryName(filename));
                }
                else
                    return false;
            }

            // Fills Sessioni_Apertura through the loader that matches the extension. errorCode and
            // errorString come from that loader.
            bool ret = LoadGenericDataFile(ownerform, ProgressBarX1, interactionflag, filename, out errorCode, out errorString);
            if (ret)
            {
                // The caller's old sessions are cleared only after a successful load. The ref
                // parameter is then pointed at the new list.
                SessionAndPartStaticClass.ClearSessions(Sessioni_Apertura_inout);
                Sessioni_Apertura_inout = Sessioni_Apertura;
            }
            return ret;
        }


        /// <summary>
        /// Chooses the reader from the upper-cased extension. An unsupported extension returns
        /// false with errorCode 0 and an empty errorString. Only the EBL, TDMS and ETL paths can
        /// set an error code. The others leave 0 and "".
        /// </summary>
        private bool LoadGenericDataFile(Form ownerform, ProgressBar ProgressBarX1, bool interactionflag, String filename, out int errorCode, out string errorString)
        {
            bool ret = false;
            errorCode = 0;
            errorString = "";
            // The progress bar is optional. When it is given, its range is set to 0–100 before any
            // loader reports progress.
            if(ProgressBarX1 != null)
                ProgressBarX1.Maximum = 100;

            //========================
            //verifica estensione file
            //========================
            String extFile = FileModule.GetFileExtWithoutDot(filename).ToUpper();//prelevo estensione file
            switch (extFile)
            {
                case "EBL":  //file EBL
                    ret = LeggiFileEBL(ownerform, interactionflag, filename, out errorCode); //chiamata a procedura di legge e riempe database in memoria                                                                               
                    break;
                case "DAT":  //file DAT: non di tipo elt (def. Delphi) ma di tipo dat generico (e.g. MTS)
                case "MDF":  //file MDF: non di tipo elt (def. Delphi) ma di tipo mdf generico (e.g. MTS)
                case "MF4":  //file MF4: non di tipo elt (def. Delphi) ma di tipo mdf generico (e.g. MTS)
                    ret = RicercaSessioniMDF(ownerform, interactionflag, filename);
                    break;
                case "TDMS":  //file TDMS: non di tipo elt (def. Delphi) ma di tipo TDMS generico (e.g. LabVIEW)
                    // A fixed segment count of 1 is passed to the TDMS loader.
                    int maxSegmentCount = 1;
                    ret = RicercaSessioniTDMS(ownerform, interactionflag, filename, maxSegmentCount, out errorCode, out errorString);
                    break;
                case "ETL":  //file ETL
                    ret = LoadAllETLParts(ownerform, ProgressBarX1, interactionflag, filename, ref errorCode);
                    break;
                case "CSV":
                    ret = LoadCSVFile2(ownerform,ProgressBarX1, interactionflag, filename);
                    break;

                default:
                    ret = false;
                    break;
            }

            return ret;
        }



        /// <summary>
        /// Builds a single session from the whole CSV file. On failure the working list is cleared
        /// and false is returned. The dialog's interactionflag arrives here as FlagSilentMode.
        /// </summary>
        private bool LoadCSVFile2(Form ownerform, ProgressBar m_ProgressBarIndex, bool FlagSilentMode, String FileToOpen)
        {
            bool ret = false;
            ret = false;
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();
            SessionClass mysession = new SessionClass();
            mysession.intestazione = "";
            if (mysession.SessionLevelLoadCSVPart(ownerform, m_ProgressBarIndex, FlagSilentMode, FileToOpen))
            {
                //assegnamenti supplementari
                mysession.FileName = FileToOpen;

                Sessioni_Apertura.Add(mysession);
                ret = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return ret;
        }



        /// <summary>
        /// Scans the text file line by line for "First Acquisition Time :" headers. Each header
        /// starts a session that SessionClass reads from the same reader. Lines seen before a
        /// header are gathered in buffer_generale and passed to that session. Returns true whenever
        /// the file can be opened, even if no header is found and the list stays empty. Returns
        /// false with errorCode 21 when it can't be opened.
        /// </summary>
        private bool LoadAllETLParts(Form ownerform, ProgressBar m_ProgressBarIndex, bool FlagSilentMode, String FileToOpen, ref int errorCode)
        {
            bool ret = false;
            ret = false;

            //cancella sessioni già presenti in memoria:
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();

            //===============================================================
            //ricerca delle linee con il testo First Acquisition Time
            //===============================================================
            //INIZIO LETTURA GROSSO FILE
            long file_start_pos = 0;
            long file_stop_pos = 0;
            String buffer_generale = "";
            // Session counter held as dynamic, so the call that receives it is bound at run time.
            dynamic contatore_sessioni = 0;
            bool sessione_trovata = false;
            // Both dates are passed by reference to each session. lastday is never reset here, so
            // its value carries from one session into the next.
            DateTime StatusScadutoyear_currentday = default(DateTime);
            DateTime StatusScadutoyear_lastday = default(DateTime);

            StreamReader SR2;
            try
            {
                // Read as Windows-1252 text with byte-order-mark detection turned off and an
                // 8192-byte buffer. Any exception while opening leaves SR2 null.
                SR2 = new StreamReader(FileToOpen, Encoding.GetEncoding(1252), false, 8192);//dimensione in byte del buffer
            }

            catch
            {
                SR2 = null;
            }


            if (SR2 != null)
            {
                StreamReaderExtensions.SetPosition(SR2, 0);

                // The loop runs until the reader's position, as reported by
                // StreamReaderExtensions, reaches the length of the underlying stream.
                while (StreamReaderExtensions.GetPosition(SR2) < SR2.BaseStream.Length)
                {
                    long posizione_linea = 0;
                    // posizione_linea receives a position from superReadLine, which becomes the
                    // start position handed to the session.
                    string currline = StreamStaticClass.superReadLine(SR2, ref posizione_linea);
                    if (!sessione_trovata)
                    {
                        if (currline.StartsWith("First Acquisition Time :"))
                        {
                            // Normalises the timestamp text. It trims, turns commas into spaces,
                            // collapses double spaces and turns every '.' into ':'. For example
                            // "16/12/2014 19.49.34" becomes "16/12/2014 19:49:34".
                            string stringaestratta = currline.Substring("First Acquisition Time :".Length);
                            stringaestratta = stringaestratta.Trim();
                            stringaestratta = stringaestratta.Replace(',', ' ');
                            stringaestratta = stringaestratta.Replace("  ", " ");
                            stringaestratta = stringaestratta.Replace(".", ":");
                            if (!CalcolaTempo(stringaestratta, out StatusScadutoyear_currentday))
                            {
                                //proviamo il formato francese:

                                try
                                {
                                    // Fallback that moves characters 4–5 to the front, then
                                    // characters 0–2, then everything from index 7. For example
                                    // "Dec 16 2014 19:49:34" becomes "16 Dec 2014 19:49:34". It is
                                    // parsed with invariant-culture month abbreviations. On any
                                    // exception the time stays DateTime.MinValue, as set by
                                    // CalcolaTempo.
                                    stringaestratta = stringaestratta.Substring(4, 2) + " " + stringaestratta.Substring(0, 3) + " " + stringaestratta.Substring(7);
                                    //ed ora? 16 déc  2014 19:49:34 diventa 16 déc  2014 19:49:34: estraiamo i dati
                                    StatusScadutoyear_currentday = DateTime.ParseExact(stringaestratta, "dd MMM yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                                }
                                catch
                                {
                                }

                            }

                            sessione_trovata = true;
                            file_start_pos = posizione_linea;
                            file_stop_pos = SR2.BaseStream.Length;

                            //caricamento del Part. Qui va prima caricata la Sessione
                            SessionClass mysession = new SessionClass();
                            // The session reads from the shared SR2 between the header position
                            // and the file end. The outer loop then continues from wherever that
                            // call leaves the reader.
                            mysession.LoadAllETLParts(ownerform, m_ProgressBarIndex, SR2, file_start_pos, file_stop_pos, buffer_generale, ref StatusScadutoyear_currentday, ref StatusScadutoyear_lastday, contatore_sessioni, false);
                            mysession.FileName = FileToOpen;
                            Sessioni_Apertura.Add(mysession);

                            contatore_sessioni++;

                            sessione_trovata = false;
                            // The collected preamble goes only to the session that follows it. It
                            // is emptied so the next header starts with a fresh buffer.
                            buffer_generale = "";
                            file_start_pos = 0;
                            file_stop_pos = 0;
                        }
                        else
                        {
                            buffer_generale = buffer_generale + "\r\n" + currline;
                        }
                    }

                }
                SR2.Close();
                // Reached whenever the file opened, regardless of how many sessions were found.
                return true;
            }
            errorCode = 21;
            return ret;
        }



        //apre verso una nuova scheda grafico un file di LOG DAT, MDF, TDMS dividendolo in parti, possibilmente suddivisi per sessioni
        public bool RicercaSessioniTDMS(Form ownerform, bool interactionflag, String NOMEFILETDMS, int maxSegmentCount, out int errorCode, out string errorString)
        {
            // Loads the whole TDMS file as one session. errorCode and errorString come straight
            // from SessionLevelLoadTDMSPart, and failure empties the working list.
            bool ret = false;
            //cancella sessioni già presenti in memoria:
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();

            SessionClass mysession = new SessionClass();
            mysession.intestazione = "";
            if (mysession.SessionLevelLoadTDMSPart(ownerform, interactionflag, NOMEFILETDMS, maxSegmentCount, out errorCode, out errorString))
            {
                //assegnamenti supplementari
                mysession.FileName = NOMEFILETDMS;

                Sessioni_Apertura.Add(mysession);
                ret = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return ret;
        }


        //apre verso una nuova scheda grafico un file di LOG DAT, MDF, TDMS dividendolo in parti, possibilmente suddivisi per sessioni
        public bool RicercaSessioniMDF(Form ownerform, bool interactionflag, String NOMEFILEMDF)
        {
            // Same single-session pattern for DAT, MDF and MF4 files. No error code is produced,
            // so a failure reaches the caller with errorCode 0.
            bool ret = false;
            ret = false;
            //cancella sessioni già presenti in memoria:
            EliminaSessioniEPartiCollegate();
            Sessioni_Apertura = new List<SessionClass>();

            SessionClass mysession = new SessionClass();
            mysession.intestazione = "";
            if (mysession.SessionLevelLoadMDFPart(ownerform, interactionflag, NOMEFILEMDF))
            {
                //assegnamenti supplementari
                mysession.FileName = NOMEFILEMDF;

                Sessioni_Apertura.Add(mysession);
                ret = true;
            }
            else
            {
                EliminaSessioniEPartiCollegate();
            }
            return ret;
        }


        //procede alla liberazione della memoria
        public void EliminaSessioniEPartiCollegate()
        {
            // Clears whichever list Sessioni_Apertura points to at the moment of the call.
            SessionAndPartStaticClass.ClearSessions(Sessioni_Apertura);
        }





        //lettura file EBL
        public bool LeggiFileEBL(Form ownerform, bool interactionflag, String nomefileOriginale, out int errorCode)
        {
            // ret starts true. If the .EBL file does not exist the method returns true and leaves
            // the list unchanged.
            bool ret = true;

            errorCode = 0;

            //imposta il path del file e ne inizia la lettura
            string myfit = Path.GetDirectoryName(nomefileOriginale) + "\\" + Path.GetFileNameWithoutExtension(nomefileOriginale) + ".EBL";

            if (File.Exists(myfit))
            {
                // The file starts with a 32-bit little-endian version number, then a session
                // count. Each session then reads its own data in sequence from the same reader, so
                // the order in which they are read matters.
                BinaryReader reader = new BinaryReader(new FileStream(myfit, FileMode.Open, FileAccess.Read));

                int myversion = 0;
                myversion = reader.ReadInt32();

                // Only versions 1 to 3 are accepted. Any other version closes the file and returns
                // false with errorCode 11.
                if (myversion == 1 || myversion == 2 || myversion == 3)//version del file compatibile
                {
                    //qui va prelevato il primo int che dovrebbe dire quante sessioni (silos) vi sono dentro
                    int numberOfSessions = reader.ReadInt32();

                    Sessioni_Apertura = new List<SessionClass>();
                    // A count of zero or less skips the loop and leaves an empty list with a true
                    // result.
                    for (int cont_sessioni = 1; cont_sessioni <= numberOfSessions; cont_sessioni++)
                    {
                        SessionClass mysessioncharged = new SessionClass();
                        if (mysessioncharged.ReadEBLFromFile(ownerform, reader, myversion))
                        {
                            //assegnamenti supplementari
                            mysessioncharged.FileName = nomefileOriginale;
                            Sessioni_Apertura.Add(mysessioncharged);
                        }
                        else
                        {
                            // Stops at the first session that fails to read. The sessions read so
                            // far stay in the working list, but the false result keeps the
                            // caller's list from being replaced.
                            ret = false;
                            break;
                        }
                    }

                    reader.Close();
                }
                else
                {
                    reader.Close();
                    errorCode = 11;
                    ret = false;
                    return ret;
                }
            }

            return ret;
        }




        /// <summary>
        /// Tries to parse the text with every culture from CultureInfo.GetCultures(AllCultures), in
        /// that order. It returns true at the first culture that parses it. When no culture parses
        /// it, it returns false with dt equal to DateTime.MinValue.
        /// </summary>
        private bool CalcolaTempo(string stringa_in, out DateTime dt)
        {
            string stringa = stringa_in;
            // Collapses each pair of spaces once, so three spaces become two.
            stringa = stringa.Replace("  ", " ");
            dt = DateTime.MinValue;
            CultureInfo[] cultures;
            cultures = System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.AllCultures);

            foreach (CultureInfo cultura in cultures)
            {

                // For French cultures the date token (split on '/') is rewritten first. A
                // non-numeric first part is treated as the month and swapped with the day, for
                // example "déc/18/2014 10:00:00" becomes "18/déc/2014 10:00:00". Abbreviations
                // starting with "avr" or "juil" become "avril" or "juillet". The rewritten text
                // stays in use for every culture tried after this one.
                if (cultura.ThreeLetterISOLanguageName == "fra")
                {
                    try
                    {
                        // Any exception here, such as a missing time part when there is no space,
                        // is swallowed and leaves the text as it was.
                        string[] strsplitted = stringa.Split(' ');
                        string strinit = strsplitted[0]; //in francese ho 18/déc/2014 questi parametri diventano 

                        string[] strtemporanea = strinit.Split('/');
                        if (strtemporanea.Length == 3)
                        {
                            if (!CalneZa.StringModule.IsInt(strtemporanea[0]))
                            {
                                if (strtemporanea[0].ToLower().StartsWith("avr"))
                                    strtemporanea[0] = "avril";
                                else if (strtemporanea[0].ToLower().StartsWith("juil"))
                                    strtemporanea[0] = "juillet";
                                stringa = strtemporanea[1] + "/" + strtemporanea[0] + "/" + strtemporanea[2] + " " + strsplitted[1];
                            }
                            else
                            {
                                if (strtemporanea[1].ToLower().StartsWith("avr"))
                                    strtemporanea[1] = "avril";
                                else if (strtemporanea[1].ToLower().StartsWith("juil"))
                                    strtemporanea[1] = "juillet";

                                stringa = strtemporanea[0] + "/" + strtemporanea[1] + "/" + strtemporanea[2] + " " + strsplitted[1];

                            }


                        }
                    }
                    catch
                    {
                    }
                }

                if (DateTime.TryParse(stringa, cultura, DateTimeStyles.None, out dt)) //gestione tutte le lingue
                {
                    return true;
                }
            }

            return false;
        }


    }
}
