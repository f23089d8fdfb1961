/*
 * Exports the chart's data to EBL, MDF and CSV files, and drives the text search and the
 * quick-properties bar of the series grid. The EBL and MDF exports both fill a PartClass through
 * BuildExportParts with Duration[0]. EBL then wraps that part in one SessionClass and writes it
 * with GeneraEBL, while MDF hands it to MDFUtility.GeneraMDF2. CSV export takes the X values of
 * the first managed, visible, left-side series and writes one row per X value inside the first X
 * axis range, solving every qualifying series' Y at that X. When no target path is given, each
 * export opens a save dialog and stores the chosen directory in application settings; the grid
 * handlers search cells from the current one and summarise the selected rows with change events
 * detached.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar;
using CalneZa;
using ElneTix;
using Microsoft.VisualBasic;
using System.Data.Common;
using Microsoft.Win32;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting;
using System.Globalization;

namespace ZentaRio {
    public partial class EFIChart : UserControl {

        /// <summary>
        /// Returns Cancel when the dialog is dismissed or the built part has no time channel,
        /// otherwise GeneraEBL's Ok or No.
        /// </summary>
        private MsgBoxResult ExportToEBLFile() {
            string DefaultDir = Path.GetDirectoryName(this.ChartName[0]);
            // GetDirectoryName gives an empty string when ChartName[0] has no directory part, and
            // then the last directory used for EBL export is offered instead.
            if (DefaultDir == "")
                DefaultDir = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EBLDirectory", "").settingValue;
            string targetfile = "";
            if (DialogModule.SalvaFile(ownerForm, ref targetfile, LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_EBL_TITLE", ""), targetfile, "EBL", "EBL (*.EBL)|*.EBL", DefaultDir, true)) {
                // The directory is saved as soon as the dialog succeeds, before any data is
                // written, so it is kept even if the export later fails.
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EBLDirectory", new JalroTec(FileModule.GetPath(targetfile)));
                PartClass NuovaParte = new PartClass(CommonEnums.dataFileTypeEnum.ebl);
                // BuildExportParts fills the new part by reference from the chart over
                // Duration[0].
                BuildExportParts(ref NuovaParte, Duration[0]);
                // An empty time channel means there is nothing to write, so message 55 is shown
                // (the same one GeneraCSV uses when no series qualifies) and no file is created.
                if (NuovaParte.CanaleTempi.Length == 0) {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 55, null);
                    return MsgBoxResult.Cancel;
                }
                SessionClass Sessione = new SessionClass();
                Sessione.parti.Add(NuovaParte);
                Sessione.intestazione = NuovaParte.IntestazioneMiaSessione;
                // A null header from the part is replaced by an empty string, so the session never
                // carries a null header into WriteToEBLFile.
                if (Sessione.intestazione == null) {
                    Sessione.intestazione = "";
                }
                // The session spans exactly the dates of its single part.
                Sessione.dataInizioSessione = NuovaParte.DataInizioParte;
                Sessione.dataFineSessione = NuovaParte.DataFineParte;
                // GeneraEBL takes a list of sessions; this path always passes exactly one.
                List<SessionClass> LogSession = new List<SessionClass>() { Sessione };
                return GeneraEBL(targetfile, LogSession);
            }
            return MsgBoxResult.Cancel;
        }

        /// <summary>
        /// Returns the path written, or an empty string when the user cancels the dialog. With a
        /// non-empty targetfile no dialog is shown and the file is written directly, so silent
        /// callers can pass a path.
        /// </summary>
        public string ExportToMDFFile(string targetfile, bool silent) {
            if (targetfile == "") {
                string LogFileType = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;
                // When the last opened log was already an MDF, MF4 or DAT file, message 40 is
                // shown before the save dialog opens.
                if (LogFileType == "MDF" || LogFileType == "MF4" || LogFileType == "DAT") {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 40, null);
                }
                // The chart name is uppercased, so both the suggested file name and the
                // fallback-tested directory are in upper case.
                string nomefile = FileModule.GetFileWithoutExt(this.ChartName[0].ToUpper());
                string DefaultDir = FileModule.GetPath(this.ChartName[0].ToUpper());
                if (DefaultDir == "")
                    DefaultDir = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MDFDirectory", "").settingValue;
                string filters;
                string lastlogfileext = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastSavedMDFLogFileExt", "MDF").settingValue;
                string secondfilter = lastlogfileext;
                string secondfiltertodisplay = lastlogfileext;
                // The last saved extension becomes the first filter and the other format the
                // second. Examples: "MDF" gives "MDF (*.MDF)|*.MDF|DAT (*.DAT)|*.DAT", "DAT" gives
                // "DAT (*.DAT)|*.DAT|MDF (*.MDF)|*.MDF", and any other value such as "MF4" gives
                // "MF4 (*.MF4)|*.MF4|DAT (*.DAT)|*.DAT".
                switch (lastlogfileext) {
                    case "MDF":
                        secondfiltertodisplay = "DAT";
                        filters = lastlogfileext + " (*." + lastlogfileext + ")|" + "*." + lastlogfileext + "|" + secondfiltertodisplay + " (*." + secondfiltertodisplay + ")|" + "*." + secondfiltertodisplay;
                        break;
                    case "DAT":
                        secondfilter = "MDF";
                        filters = lastlogfileext + " (*." + lastlogfileext + ")|" + "*." + lastlogfileext + "|" + secondfilter + " (*." + secondfilter + ")|" + "*." + secondfilter;
                        break;
                    default:
                        secondfiltertodisplay = "DAT";
                        filters = lastlogfileext + " (*." + lastlogfileext + ")|" + "*." + lastlogfileext + "|" + secondfiltertodisplay + " (*." + secondfiltertodisplay + ")|" + "*." + secondfiltertodisplay;
                        break;
                }
                if (DialogModule.SalvaFile(ownerForm, ref targetfile, LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_MDF_TITLE", ""), nomefile, lastlogfileext, filters, DefaultDir, true)) {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new JalroTec(FileModule.GetPath(targetfile)));
                } else {
                    return "";
                }
            }
            // The part is always built as mf4, whichever extension the user chose.
            PartClass NuovaParte = new PartClass(CommonEnums.dataFileTypeEnum.mf4);
            BuildExportParts(ref NuovaParte, Duration[0]);
            MDFUtility.GeneraMDF2(ownerForm, mainChart, targetfile, NuovaParte, silent);
            // The extension is saved without its dot, e.g. "run.DAT" stores "DAT", and it orders
            // the filters the next time the dialog opens.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("LastSavedMDFLogFileExt", new JalroTec(Path.GetExtension(targetfile).Replace(".", "")));

            return targetfile;
        }

        /// <summary>
        /// File layout: a 4-byte integer version (2), a 4-byte session count, then each session's
        /// own serialisation in list order. FileMode.Create replaces any existing file. Any
        /// exception closes the writer and returns No; success returns Ok.
        /// </summary>
        private MsgBoxResult GeneraEBL(string targetfile, List<SessionClass> LogSession) {
            BinaryWriter swf = null;
            try {
                swf = new BinaryWriter(new FileStream(targetfile, FileMode.Create, FileAccess.ReadWrite));
                int EBLversion = 2;
                swf.Write(EBLversion);
                swf.Write(LogSession.Count);
                for (Int32 k = 0; k < LogSession.Count; k++) {
                    LogSession[k].WriteToEBLFile(ownerForm, swf);
                }
                swf.Close();
                return MsgBoxResult.Ok;
            }
            catch {
                // Closing is wrapped again so a failure while closing cannot escape the outer
                // catch.
                try { swf?.Close(); } catch { }
                return MsgBoxResult.No;
            }
        }

        /// <summary>
        /// Maps GeneraCSV's result to a bool: Ok shows message 1 and returns true, No shows message
        /// 10 and returns false, both messages only when not silent. Cancel returns false with no
        /// message here; GeneraCSV may already have shown message 55.
        /// </summary>
        public bool ExportToCSVFile(bool Xaxisisdate, string targetfile, bool silent) {
            bool ret = false;
            switch (GeneraCSV(Xaxisisdate, targetfile, silent)) {
                case MsgBoxResult.Ok:
                    if (silent == false) {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 1, null);
                    }
                    ret = true;
                    break;
                case MsgBoxResult.No:
                    if (silent == false) {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 10, null);
                    }
                    ret = false;
                    break;
            }
            return ret;
        }

        /// <summary>
        /// The first key that is managed, visible and on the left side becomes the time reference.
        /// Its X values define the rows, and the same three-part test is repeated in the header and
        /// row loops so every data column lines up with its header.
        /// </summary>
        private MsgBoxResult GeneraCSV(bool Xaxisisdate, string targetfile, bool silent) {
            string RiferimentoPerCercaAsseTempi = "";
            double[] XvalueOfSeries = new double[] { };
            // Work runs on a copy of the series dictionary; the copy's key order fixes both the
            // reference series and the column order.
            Dictionary<string, SimpleSeriesDataClass> Keys = SeriesData.GetACopyOfPrivateDictionary();
            foreach (var key in Keys.Keys) {
                if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == CommonEnums.SIDE.LEFT)) {
                    RiferimentoPerCercaAsseTempi = key;
                    XvalueOfSeries = GetXValuesFromGUID(mainChart, key);
                    break;
                }
            }

            // No qualifying series means no X values to export, so the method returns Cancel
            // before any dialog or file.
            if (RiferimentoPerCercaAsseTempi == "") {
                if (silent == false) {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 55, null);
                }
                return MsgBoxResult.Cancel;
            }

            string nomefile;
            if (targetfile == "") {
                // The dialog suggests the chart's file name in upper case without its extension.
                nomefile = FileModule.GetFileWithoutExt(this.ChartName[0]).ToUpper();
                targetfile = nomefile;
                string DefaultDir = FileModule.GetPath(this.ChartName[0].ToUpper());
                if (DefaultDir == "")
                    DefaultDir = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVDirectory", "").settingValue;
                if (DialogModule.SalvaFile(ownerForm, ref targetfile, LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_CSV_TITLE", ""), nomefile, "CSV", "CSV (*.CSV)|*.CSV", DefaultDir, true)) {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVDirectory", new JalroTec(FileModule.GetPath(targetfile)));
                }
                else {
                    return MsgBoxResult.Cancel;
                }
            }

            // *** BAR DI CARICAMENTO


            BarForm Spud = null;


            // The progress form exists only when not silent; Spud stays null otherwise, and every
            // later use is guarded by the same check.
            if (silent == false) {
                // BAR DI CARICAMENTO
                Spud = new BarForm("");
                Spud.Show();
            }

            // *** INAZIO Try

            try {
                // 1.2 is formatted with the current culture, so character 1 is that culture's
                // decimal separator, e.g. "." under en-US or "," under it-IT. It is passed as b1
                // to every numeric conversion below, while the field separator stays ';'.
                string vers = 1.2.ToString();
                string b1 = vers.Substring(1, 1);

                char sep = ';';
                char spaceifextendeddata = ' ';
                int totaleighdaemettere = 0;

                // With extended properties, each post-increment hands out the next row: publisher
                // 0, date 1, displayname 2, factoryname 3, devicename 4, devicedescription 5, unit
                // 6, and the Time header row 7, leaving an overhead of 7. Without them every index
                // stays 0 and the Time header is row 0.
                int CSVheaderoverhead = 0;
                int indiceRigaIntestazionePublisher = 0;
                int indiceRigaIntestazioneData = 0;
                int indiceRigaIntestazioneDisplayName = 0;
                int indiceRigaIntestazioneFactoryName = 0;
                int indiceRigaIntestazioneDeviceName = 0;
                int indiceRigaIntestazioneDeviceDescription = 0;
                int indiceRigaIntestazioneUnit = 0;
                // CSV splitted headers
                int indiceRigaIntestazioneTime = 0;
                bool extendedchannelprops;
                bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVExtendedChannelProperties", "False").settingValue, out extendedchannelprops);
                if (extendedchannelprops == true) {
                    indiceRigaIntestazionePublisher = CSVheaderoverhead++;
                    indiceRigaIntestazioneData = CSVheaderoverhead++;
                    indiceRigaIntestazioneDisplayName = CSVheaderoverhead++;
                    indiceRigaIntestazioneFactoryName = CSVheaderoverhead++;
                    indiceRigaIntestazioneDeviceName = CSVheaderoverhead++;
                    indiceRigaIntestazioneDeviceDescription = CSVheaderoverhead++;
                    indiceRigaIntestazioneUnit = CSVheaderoverhead++;
                    indiceRigaIntestazioneTime = CSVheaderoverhead;
                }

                // Sized for every X value, the header rows and the Time row; rows for X values
                // outside the axis range stay unused and are cut off before writing.
                string[] lines = new string[XvalueOfSeries.Length + 1 + CSVheaderoverhead];
                if (extendedchannelprops == true) {

                    string date = "";
                    // Time header
                    for (int k = 0; k < XvalueOfSeries.Length; k++) {
                        double valtoset = XvalueOfSeries[k];
                        if (valtoset >= mainChart.ViewXY.XAxes[0].Minimum && valtoset <= mainChart.ViewXY.XAxes[0].Maximum) {
                            if (Xaxisisdate == true) {
                                // In date mode the axis value of the part start is subtracted to
                                // get seconds since the start, which are added to the start date.
                                // Otherwise the X value itself is taken as seconds since the
                                // start.
                                TimeSpan t = TimeSpan.FromSeconds(valtoset);
                                double diffinseconds = t.TotalSeconds - mainChart.ViewXY.XAxes[0].DateTimeToAxisValue(mainLogPart.DataInizioParte);
                                date = this.mainLogPart.DataInizioParte.AddSeconds(diffinseconds).ToString("yyyy/MM/dd HH:mm:ss.ffffff", System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            }
                            else {
                                date = mainLogPart.DataInizioParte.AddSeconds(valtoset).ToString("yyyy/MM/dd HH:mm:ss.ffffff", System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            }
                        }
                    }
                    spaceifextendeddata = ' ';

                    // The counter tracks the index of the last filled row: after these seven
                    // header rows it is 6, one below the Time header row at 7. Without extended
                    // headers it stays 0, the Time header row, so in both cases the first data row
                    // lands just after the Time header.
                    lines[indiceRigaIntestazionePublisher] = "#publisher " + sep.ToString() + "Examplesoft"; totaleighdaemettere++;
                    lines[indiceRigaIntestazioneData] = "#date " + sep.ToString() + date; totaleighdaemettere++;
                    lines[indiceRigaIntestazioneDisplayName] = "#displayname" + spaceifextendeddata.ToString(); totaleighdaemettere++;
                    lines[indiceRigaIntestazioneFactoryName] = "#factoryname" + spaceifextendeddata.ToString(); totaleighdaemettere++;
                    lines[indiceRigaIntestazioneDeviceName] = "#devicename" + spaceifextendeddata.ToString(); totaleighdaemettere++;
                    lines[indiceRigaIntestazioneDeviceDescription] = "#devicedescription" + spaceifextendeddata.ToString(); totaleighdaemettere++;
                    lines[indiceRigaIntestazioneUnit] = "#unit" + spaceifextendeddata.ToString(); totaleighdaemettere++;
                }
                else {
                    spaceifextendeddata = ' ';
                }

                // Extended header rows receive a blank first field so their values sit under the
                // Time column.
                lines[indiceRigaIntestazioneTime] = "Time" + sep.ToString();
                if (extendedchannelprops == true) {
                    lines[indiceRigaIntestazioneDisplayName] += " " + sep.ToString();
                    lines[indiceRigaIntestazioneFactoryName] += " " + sep.ToString();
                    lines[indiceRigaIntestazioneDeviceName] += " " + sep.ToString();
                    lines[indiceRigaIntestazioneDeviceDescription] += " " + sep.ToString();
                    lines[indiceRigaIntestazioneUnit] += " " + sep.ToString();
                }
                // Any setting value other than "FactoryName" puts the display name first; either
                // name falls back to the other when empty.
                string DisplayName_Or_FactoryName = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVHeaderFieldName", "DisplayName").settingValue;
                foreach (var key in Keys.Keys) {
                    if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == CommonEnums.SIDE.LEFT)) {
                        string headerfield = "";
                        if (DisplayName_Or_FactoryName == "FactoryName") {
                            headerfield = SeriesData.GetChannelFactoryName(key);
                            if (headerfield == "") {
                                headerfield = SeriesData.GetChannelDisplayName(key);
                            }
                        }
                        else {
                            headerfield = SeriesData.GetChannelDisplayName(key);
                            if (headerfield == "") {
                                headerfield = SeriesData.GetChannelFactoryName(key);
                            }
                        }
                        lines[indiceRigaIntestazioneTime] += headerfield + sep.ToString();
                        if (extendedchannelprops == true) {
                            lines[indiceRigaIntestazioneDisplayName] += " " + SeriesData.GetChannelDisplayName(key) + sep.ToString();
                            lines[indiceRigaIntestazioneFactoryName] += " " + SeriesData.GetChannelFactoryName(key) + sep.ToString();
                            // The ';' in device name, symbol and unit is replaced by a space so
                            // those values cannot split into extra columns.
                            lines[indiceRigaIntestazioneDeviceName] += " " + SeriesData.GetDeviceName(key).Replace(sep, ' ') + sep.ToString();
                            lines[indiceRigaIntestazioneDeviceDescription] += " " + SeriesData.GetIDSymbol(key).Replace(sep, ' ') + sep.ToString();
                            lines[indiceRigaIntestazioneUnit] += " " + SeriesData.GetUnit(key).Replace(sep, ' ') + sep.ToString();
                        }
                    }
                }

                // Trim removes the leading and trailing separators, then a space is prefixed; the
                // variable holds ' ' in both branches, so every row begins with a space. Example:
                // "Time;RPM;TPS;" becomes " Time;RPM;TPS".
                lines[indiceRigaIntestazioneTime] = spaceifextendeddata.ToString() + lines[indiceRigaIntestazioneTime].Trim(sep);
                if (extendedchannelprops == true) {
                    lines[indiceRigaIntestazioneDisplayName] = lines[indiceRigaIntestazioneDisplayName].Trim(sep);
                    lines[indiceRigaIntestazioneFactoryName] = lines[indiceRigaIntestazioneFactoryName].Trim(sep);
                    lines[indiceRigaIntestazioneDeviceName] = lines[indiceRigaIntestazioneDeviceName].Trim(sep);
                    lines[indiceRigaIntestazioneDeviceDescription] = lines[indiceRigaIntestazioneDeviceDescription].Trim(sep);
                    lines[indiceRigaIntestazioneUnit] = lines[indiceRigaIntestazioneUnit].Trim(sep);
                }
                if (silent == false) {
                    // The maximum is the count of all X values, including those outside the axis
                    // range that will be skipped.
                    Spud.SetMax(XvalueOfSeries.Length, false);
                    Spud.UpdateNumber(0, -1);
                    Spud.Refresh();
                    Application.DoEvents();
                }
                for (int k = 0; k < XvalueOfSeries.Length; k++) {
                    double valtoset = XvalueOfSeries[k];
                    // Only X values within the first X axis Minimum and Maximum become rows, so
                    // the export covers the range currently shown.
                    if (valtoset >= mainChart.ViewXY.XAxes[0].Minimum && valtoset <= mainChart.ViewXY.XAxes[0].Maximum) {
                        totaleighdaemettere++;
                        if (Xaxisisdate == true) {
                            // Seconds since the start are split into whole and fractional parts.
                            // Example: 12.345 s gives the start time plus 12 s as "yyyy/MM/dd
                            // HH:mm:ss", then the fraction "0.345" loses its "0." (or "0," under a
                            // comma culture) and is appended as ".345".
                            double diffinseconds = valtoset - mainChart.ViewXY.XAxes[0].DateTimeToAxisValue(mainLogPart.DataInizioParte);
                            double tokeep = diffinseconds % 1;
                            TimeSpan t = TimeSpan.FromSeconds(diffinseconds - tokeep);
                            DateTime newDT = mainLogPart.DataInizioParte.AddSeconds(t.TotalSeconds);
                            string adatetime = newDT.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                            string mildec = "";
                            if (tokeep > 0) {
                                mildec = tokeep.ToString().Replace("0.", "").Replace("0,", "");
                                // A fraction longer than tolleranzaTempiCifre digits is cut to its
                                // first six characters.
                                if (mildec.Length > TimeAndFrequencyStaticClass.tolleranzaTempiCifre) {
                                    mildec = mildec.Substring(0, 6);
                                }
                                adatetime = adatetime + "." + mildec;
                            }
                            lines[totaleighdaemettere] += adatetime + sep.ToString();
                        }
                        else {
                            // Without date mode the raw X value is written with
                            // tolleranzaTempiCifre significant decimals and the culture's decimal
                            // separator.
                            lines[totaleighdaemettere] += StringModule.NUM_to_STRINGA_decimali_significativi(valtoset, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, b1) + sep.ToString();
                        }
                        foreach (var key in Keys.Keys) {
                            if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == CommonEnums.SIDE.LEFT)) {
                                double yvalue;
                                // Every series is sampled at the reference series' exact X; a
                                // value without HasValue is written as 0, so gaps appear as zeros
                                // and not as empty fields.
                                TrySolveYValueAtX(key, XvalueOfSeries[k], out yvalue);
                                if (!MDFUtility.HasValue(yvalue)) {
                                    yvalue = 0.0;
                                }
                                lines[totaleighdaemettere] += StringModule.NUM_to_STRINGA_decimali_significativi(yvalue, 6, b1) + sep.ToString();
                            }
                        }
                        lines[totaleighdaemettere] = spaceifextendeddata.ToString() + lines[totaleighdaemettere].Trim(sep);
                        // The progress bar moves only on in-range rows whose index k is a multiple
                        // of 1000, keeping UI updates rare on long logs.
                        if ((silent == false) && (k % 1000 == 0)) {
                            Spud.UpdateNumber(k, -1);
                        }
                    }
                }


                if (silent == false) {
                    Spud.UpdateNumber(XvalueOfSeries.Length, -1);
                }
                // The counter is the last filled index, so +1 is the row count. Example: 7
                // extended headers, the Time row and 500 in-range samples leave the counter at 507
                // and 508 lines.
                Array.Resize(ref lines, totaleighdaemettere + 1);
                // Encoding.UTF8 makes WriteAllLines start the file with a UTF-8 byte order mark.
                System.IO.File.WriteAllLines(targetfile, lines, Encoding.UTF8);

                //********** CONCLUSIONE
                if (silent == false) {
                    Spud.Close();
                    Spud.Dispose();
                }
                return MsgBoxResult.Ok;
            }
            catch (Exception err) {
                // The error is logged and, when not silent, the progress form is closed and the
                // message shown; No then makes ExportToCSVFile show message 10 as well.
                CommonModuleAC.SuperDebugPrint(err.Message);
                if (silent == false) {
                    Spud.Close();
                    Spud.Dispose();
                }
                if (silent == false) {
                    System.Windows.Forms.MessageBox.Show(err.Message);
                }
                return MsgBoxResult.No;
            }
        }

        /// <summary>
        /// Starts a search when Return is pressed; other keys are ignored.
        /// </summary>
        private void ScanaTesto(object sender, KeyEventArgs e) {
            if (e.KeyCode == System.Windows.Forms.Keys.Return) {
                CercaTesto();
            }
        }
        /// <summary>
        /// Case-insensitive search through the grid's visible text cells, starting just after the
        /// current cell, or after the last match when there is no current cell, and wrapping from
        /// the last row to the first. A match becomes the current cell, is scrolled into view and
        /// is stored as the new start, so repeated calls step through the matches.
        /// </summary>
        public void CercaTesto() {

            // An empty grid has nothing to scan, and the index arithmetic below needs at least one
            // row.
            if (seriesGrid.Rows.Count == 0) {
                return;
            }

            if (seriesGrid.CurrentCell != null) {
                searchRowIndex = seriesGrid.CurrentCell.RowIndex;
                searchColumnIndex = seriesGrid.CurrentCell.ColumnIndex;
            }
            string value = SearchTextBox.Text;
            bool trovato = false;
            int row = searchRowIndex - 1;
            // One pass more than the row count lets the scan wrap past the last row and come back
            // through the rows before the start.
            for (int k = 0; k <= seriesGrid.Rows.Count; k++) {
                row = row + 1;
                if (row == seriesGrid.Rows.Count) {
                    row = 0;
                    searchColumnIndex = 0;
                }
                // Only the first row scanned resumes after the starting column. Every later row
                // starts at column 0, because searchColumnIndex is reset after each row.
                int col = searchColumnIndex - 1;
                for (int j = 0; j < seriesGrid.Columns.Count; j++) {
                    col = col + 1;
                    if (col == seriesGrid.Columns.Count) {
                        col = 0;
                        row = row + 1;
                        if (row == seriesGrid.Rows.Count) {
                            row = 0;
                        }
                    }
                    // The start cell itself is skipped, so searching again after a match moves on
                    // instead of finding the same cell.
                    if (row != searchRowIndex || col != searchColumnIndex) {
                        if (seriesGrid.Rows[row].Visible && seriesGrid.Columns[col].Visible) {
                            string colName = seriesGrid.Columns[col].Name;
                            // Only plain text-box cells are compared; check-box and combo-box
                            // cells are passed over.
                            if (seriesGrid.Rows[row].Cells[col].GetType() == typeof(DataGridViewTextBoxCell)) {
                                string cstring = seriesGrid.Rows[row].Cells[col].Value?.ToString();
                                if (cstring != null) {
                                    // Both strings are uppercased before StringModule.Likely
                                    // compares them, which makes the match case-insensitive.
                                    if (StringModule.Likely(cstring.ToUpper(), value.ToUpper()) == true) {
                                        trovato = true;
                                        seriesGrid.CurrentCell = seriesGrid.Rows[row].Cells[colName];
                                        seriesGrid.FirstDisplayedScrollingRowIndex = row;
                                        searchRowIndex = row;
                                        searchColumnIndex = col;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    // A row's scan ends at its last column, leaving the outer loop to move on to
                    // the next row.
                    if (col == seriesGrid.Columns.Count - 1) {
                        break;
                    }
                }
                if (trovato == true) {
                    break;
                }
                searchColumnIndex = 0;
            }

        }
        // Quick properties



        private void SelChAndAxStack_Changed_ForQuickGrid(object sender, EventArgs e) {
            // Forwards selection and axis-stack changes to the shared summary code.
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }
        /// <summary>
        /// Handlers are detached before values are set and re-attached at the end, so filling the
        /// control does not fire OnChannelVisibilityChanged and the other change handlers. Each
        /// property goes into a set over the visible selected rows: exactly one distinct value is
        /// shown, and several clear the field.
        /// </summary>
        public void SeriesDataGrid_SelectionChanged_ForQuickGrid_Code() {
            DisableQuickPropertiesEvents();
            // Enable the QuickProperties only if at least one channel/axis is selected
            List<int> selectedRows = GetSelectedRowIndices().ToList();
            if (selectedRows.Count > 0) {
                int yvis = 0, nvis = 0, yaxvis = 0, naxvis = 0;

                HashSet<double> riduzione_min = new HashSet<double>();
                HashSet<double> riduzione_max = new HashSet<double>();
                HashSet<int> segmentovisibile = new HashSet<int>();
                HashSet<string> format = new HashSet<string>();
                HashSet<int> grossezza = new HashSet<int>();
                HashSet<int> tipolinea = new HashSet<int>();
                for (int k = 0; k < selectedRows.Count; k++) {
                    DataGridViewRow row = seriesGrid.Rows[selectedRows[k]];
                    // Hidden selected rows are ignored; if every selected row is hidden, all sets
                    // stay empty, both visibilities become Unchecked, the value fields are cleared
                    // and the bar is still shown.
                    if (row.Visible) {

                        // The visibility cells must hold bool values; the casts throw on anything
                        // else, including null.
                        if ((bool)row.Cells["VisibleC"].Value) {
                            yvis++;
                        }
                        else {
                            nvis++;
                        }
                        if ((bool)row.Cells["AxisIsVisibleC"].Value) {
                            yaxvis++;
                        }
                        else {
                            naxvis++;
                        }
                        riduzione_min.Add(ToDoubleValue(row.Cells["MinimumC"].Value));
                        riduzione_max.Add(ToDoubleValue(row.Cells["MaximumC"].Value));

                        segmentovisibile.Add(Convert.ToInt32(row.Cells["SegmentC"].Value));
                        format.Add(Convert.ToString(row.Cells["FormatC"].Value));
                        grossezza.Add(Convert.ToInt32(row.Cells["ThicknessC"].Value));
                        // The line type is stored as the index of the combo item whose text
                        // matches the cell value, or -1 when none matches.
                        string line = Convert.ToString(row.Cells["LineTypeC"].Value);
                        int itemindex = -1;
                        var linetypecell = (DataGridViewComboBoxCell)row.Cells["LineTypeC"];
                        for (int i = 0; i < linetypecell.Items.Count; i++) {
                            if (linetypecell.Items[i].ToString() == line) {
                                itemindex = i;
                                break;
                            }
                        }
                        tipolinea.Add(itemindex);
                    }
                }



                // Tri-state summary. Example: three rows, two visible and one hidden, give yvis 2
                // and nvis 1, so the box shows Indeterminate.
                if (yvis > 0 && nvis > 0) {
                    channelProperties.ChannelVisibility = CheckState.Indeterminate;
                }
                else if (yvis > 0) {
                    channelProperties.ChannelVisibility = CheckState.Checked;
                }
                else {
                    channelProperties.ChannelVisibility = CheckState.Unchecked;
                }
                if (yaxvis > 0 && naxvis > 0) {
                    channelProperties.AxisVisibility = CheckState.Indeterminate;
                }
                else if (yaxvis > 0) {
                    channelProperties.AxisVisibility = CheckState.Checked;
                }
                else {
                    channelProperties.AxisVisibility = CheckState.Unchecked;
                }
                if (format.Count == 1) {
                    channelProperties.Format = format.ElementAt(0);
                }
                else {
                    channelProperties.FormatClear();
                }
                // DisplayFormat still receives a format when several differ; which one
                // ElementAt(0) returns then depends on the set's enumeration order.
                if (format.Count > 0) {
                    channelProperties.DisplayFormat(format.ElementAt(0));
                }
                if (riduzione_min.Count == 1) {
                    // Minimum and maximum are shown with 6 significant decimals and a fixed "."
                    // separator, regardless of culture.
                    channelProperties.MinimumString = StringModule.NUM_to_STRINGA_decimali_significativi(riduzione_min.ElementAt(0), 6, ".");
                }
                else {
                    channelProperties.MinimumClear();
                }
                if (riduzione_max.Count == 1) {
                    channelProperties.MaximumString = StringModule.NUM_to_STRINGA_decimali_significativi(riduzione_max.ElementAt(0), 6, ".");
                }
                else {
                    channelProperties.MaximumClear();
                }
                if (segmentovisibile.Count == 1) {
                    channelProperties.SegmentValue = segmentovisibile.ElementAt(0);
                }
                else {
                    channelProperties.SegmentClear();
                }
                if (grossezza.Count == 1) {
                    channelProperties.LineThicknessValue = grossezza.ElementAt(0);
                }
                else {
                    channelProperties.LineThicknessClear();
                }
                if (tipolinea.Count == 1) {
                    channelProperties.LineTypeIndex = tipolinea.ElementAt(0);
                }
                else {
                    channelProperties.LineTypeClear();
                }
                channelProperties.SetBarVisibility(true);
            }
            else {
                channelProperties.SetBarVisibility(false);
            }
            EnableQuickPropertiesEvents();
        }


        /// <summary>
        /// Disables the control and removes each handler; removing a new delegate works because
        /// delegates compare equal by target and method. Calls must pair with
        /// EnableQuickPropertiesEvents, since two Enables without a Disable attach each handler
        /// twice.
        /// </summary>
        public void DisableQuickPropertiesEvents() {
            channelProperties.Enabled = false;
            channelProperties.Public_ChannelVisibilityValue_CheckedChanged -= new System.EventHandler(this.OnChannelVisibilityChanged);
            channelProperties.Public_AxisVisibilityValue_CheckedChanged -= new System.EventHandler(this.OnAxisVisibilityChanged);
            channelProperties.Public_MinimumValue_ValueChanged -= new System.EventHandler(this.OnMinimumChanged);
            channelProperties.Public_MaximumValue_ValueChanged -= new System.EventHandler(this.OnMaximumChanged);
            channelProperties.Public_FormatValue_TextChanged -= new System.EventHandler(this.OnFormatChanged);
            channelProperties.Public_SegmentValue_SelectedIndexChanged -= new System.EventHandler(this.SegmentComboBox_SelectedValueChanged);
            channelProperties.Public_LineThicknessValue_SelectedIndexChanged -= new System.EventHandler(this.OnLineThicknessChanged);
            channelProperties.Public_LineTypeValue_SelectedIndexChanged -= new System.EventHandler(this.OnLineTypeChanged);

        }
        public void EnableQuickPropertiesEvents() {
            channelProperties.Public_ChannelVisibilityValue_CheckedChanged += new System.EventHandler(this.OnChannelVisibilityChanged);
            channelProperties.Public_AxisVisibilityValue_CheckedChanged += new System.EventHandler(this.OnAxisVisibilityChanged);
            channelProperties.Public_MinimumValue_ValueChanged += new System.EventHandler(this.OnMinimumChanged);
            channelProperties.Public_MaximumValue_ValueChanged += new System.EventHandler(this.OnMaximumChanged);
            channelProperties.Public_FormatValue_TextChanged += new System.EventHandler(this.OnFormatChanged);
            channelProperties.Public_SegmentValue_SelectedIndexChanged += new System.EventHandler(this.SegmentComboBox_SelectedValueChanged);
            channelProperties.Public_LineThicknessValue_SelectedIndexChanged += new System.EventHandler(this.OnLineThicknessChanged);
            channelProperties.Public_LineTypeValue_SelectedIndexChanged += new System.EventHandler(this.OnLineTypeChanged);
            // The control is enabled again only when the grid has selected rows.
            channelProperties.Enabled = (seriesGrid.SelectedRows.Count > 0);
        }
    }


}
