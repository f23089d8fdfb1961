/*
 * Saves and restores the oscilloscope form's trigger, buffer and channel settings, decides whether
 * a recorded oscillogram can be shown, exports every history row to MDF or CSV files, and handles
 * external window messages. SaveConfiguration writes the controls into the
 * "OscilloscopeConfiguration" settings section. It packs the channel list into an XML string that
 * LoadConfiguration parses back into the channel grid. CheckOscillogramAvailable compares the
 * on-screen values with the ECU's and reads its recording status, and each trigger or buffer edit
 * reruns it to keep ReloadDataButton in step. WndProc only records incoming requests as shared
 * flags in ProjectLibrary, and TimerExternalControl_Tick acts on notify, quit, window-state and
 * reload requests on a later tick.
 */
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using CalneZa;
using EvteLio.Properties;
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace EvteLio
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Writes each trigger and buffer control into the "OscilloscopeConfiguration" section: the
        /// trigger type as its selected index and the others as their text. The channel list is
        /// saved last, as one XML string built by concatenation.
        /// </summary>
        private void SaveConfiguration()
        {
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "BasePeriodMultiplier", new JalroTec
            (
                BasePeriodMultiplier.Text
            )
            );
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentage", new JalroTec
            (
                DataPercentage.Text
            )
            );
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", new JalroTec
            (
                DataPercentageAfterTrigger.Text
            )
            );
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerType", new JalroTec
            (
                TriggerType.SelectedIndex
            )
            );
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelName", new JalroTec
            (
                TriggerChannelNameList.Text
            )
            );
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelValue", new JalroTec
            (
                TriggerChannelValue.Text
            )
            );
            // For two channels A (autoscaled) and B, the string becomes
            // "<channellist><channel><name>A</name><autoscale>True</autoscale></channel><channel><name>B</name><autoscale>False</autoscale></channel></channellist>".
            // With no table or no rows it stays empty, and LoadConfiguration then skips the
            // channel restore.
            string text = "";
            if (ProjectLibrary.ActiveConfigurationChannelTable != null && ProjectLibrary.ActiveConfigurationChannelTable.Rows.Count > 0)
            {
                text += "<channellist>";
                foreach (DataRow dataRow in ProjectLibrary.ActiveConfigurationChannelTable.Rows)
                {
                    // TryGetValue leaves autoScale false for a channel missing from autoMinMaxByChannel, so
                    // that channel is saved with autoscale False.
                    string channelName = (string)dataRow["Name"];
                    bool autoScale;
                    autoMinMaxByChannel.TryGetValue(channelName, out autoScale);
                    text += "<channel>";
                    text += "<name>";
                    text += channelName;
                    text += "</name>";
                    text += "<autoscale>";
                    // bool.ToString writes "True" or "False". LoadConfiguration lowercases the
                    // text before comparing it with "true", so the capital letter does no harm.
                    text += autoScale.ToString();
                    text += "</autoscale>";
                    text += "</channel>";
                }
                text += "</channellist>";
            }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "EnabledChannels", new JalroTec
            (
                text
            )
            );
        }
        /// <summary>
        /// Restores the saved controls for the current device. It relies on DeviceList.Text,
        /// TriggerChannelNameList.Items and the channel grid rows, so those must be filled before
        /// it runs, as the reload in TimerExternalControl_Tick does.
        /// </summary>
        private void LoadConfiguration()
        {
            // Settings are restored only when the stored DeviceBaseName matches DeviceList.Text,
            // ignoring case. Otherwise every control keeps its current value.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", "").settingValue.ToUpper() == DeviceList.Text.ToUpper())
            {
                // An empty stored value keeps the control's current text, so a missing setting
                // never blanks DataPercentage, DataPercentageAfterTrigger or TriggerChannelValue.
                string text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentage", "").settingValue;
                DataPercentage.Text = ( string.IsNullOrEmpty(text) ? DataPercentage.Text : text );
                text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", "").settingValue;
                DataPercentageAfterTrigger.Text = ( string.IsNullOrEmpty(text) ? DataPercentageAfterTrigger.Text : text );
                // A stored negative index, such as the -1 that SelectedIndex holds with nothing
                // selected, is clamped to 0. A missing value also selects index 0.
                text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerType", "").settingValue;
                if (!string.IsNullOrEmpty(text))
                {
                    int triggerType = Convert.ToInt32(text);
                    if (triggerType < 0)
                    {
                        triggerType = 0;
                    }
                    TriggerType.SelectedIndex = triggerType;
                }
                else
                {
                    TriggerType.SelectedIndex = 0;
                }
                // The saved trigger channel is used only if it is still in the list. Otherwise the
                // first list entry is chosen, and an empty list leaves the text as it is.
                text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelName", "").settingValue;
                if (TriggerChannelNameList.Items.Contains(text))
                {
                    TriggerChannelNameList.Text = text;
                }
                else if (TriggerChannelNameList.Items.Count > 0)
                {
                    TriggerChannelNameList.Text=TriggerChannelNameList.Items[0].ToString();
                }
                text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelValue", "").settingValue;
                TriggerChannelValue.Text = ( string.IsNullOrEmpty(text) ? TriggerChannelValue.Text : text );
                text = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "EnabledChannels", "").settingValue;
                // The prefix and "<channel>" checks skip the XML parse for an empty string or for
                // a list with no channels.
                if (!string.IsNullOrEmpty(text) && text.StartsWith("<channellist>") && text.Contains("<channel>"))
                {
                    try
                    {
                        DataSet dataSet = new DataSet();
                        // ReadXml infers a "channel" table from the repeated channel elements,
                        // with "name" and "autoscale" columns taken from their child elements.
                        dataSet.ReadXml(XmlReader.Create(new StringReader(text)));
                        foreach (DataRow dataRow in dataSet.Tables["channel"].Rows)
                        {
                            string channelName = Convert.ToString(dataRow["name"]);
                            bool autoScale = Convert.ToString(dataRow["autoscale"]).ToLower() == "true";
                            // Matching is an exact, case-sensitive comparison with each grid row's
                            // ChannelName. A saved channel only turns its row on and sets
                            // AutoScale. Rows not in the saved list keep their current
                            // EnabledChannel value, and saved names with no matching row are
                            // ignored.
                            foreach (GridRow gridRow in channelEnablingGrid.PrimaryGrid.Rows)
                            {
                                if (Convert.ToString(gridRow.Cells["ChannelName"].Value) == channelName)
                                {
                                    gridRow.Cells["EnabledChannel"].Value = true;
                                    gridRow.Cells["AutoScale"].Value = autoScale;
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // A parse failure is only logged. Rows updated before the failure keep
                        // their new values.
                        CommonModuleAC.SuperDebugPrint(ex.Message);
                    }
                }
            }
        }
        /// <summary>
        /// Advances the progress circle by one per call and wraps after 100, so the values cycle 0,
        /// 1, ..., 100, 0. Refresh repaints it immediately instead of waiting for the next paint
        /// message.
        /// </summary>
        private void StepProcessingProgress()
        {
            if (showingProgressCircle.Value == 100)
            {
                showingProgressCircle.Value = 0;
            }
            else
            {
                showingProgressCircle.Value += 1;
            }
            showingProgressCircle.Refresh();
        }
        /// <summary>
        /// Returns true and enables ReloadDataButton only when the form's trigger, period, buffer
        /// and channel selections match the ECU and the ECU's recording status is above 3.
        /// TriggerType.SelectedIndex is cast to byte, so no selection (-1) is passed as 255.
        /// </summary>
        private bool CheckOscillogramAvailable()
        {
            // All three comparisons must pass before the recording status is read. The &&
            // operators short-circuit, so the status channel is never read while the on-screen
            // trigger, period, buffer or channel settings differ from the ECU's; a period or
            // buffer text that is empty or not a whole number differs too.
            if (ProjectLibrary.MyOscilloscope.UITriggerDataMatchECUTriggerData(TriggerChannelNameList.Text, (byte)TriggerType.SelectedIndex, TriggerChannelValue.Text) && Int32.TryParse(BasePeriodMultiplier.Text, out int basePeriodMultiplier) && Int32.TryParse(DataPercentage.Text, out int dataPercentage) && Int32.TryParse(DataPercentageAfterTrigger.Text, out int dataPercentageAfterTrigger) && ProjectLibrary.MyOscilloscope.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(basePeriodMultiplier, dataPercentage, dataPercentageAfterTrigger) && ProjectLibrary.MyOscilloscope.UIAcquiredChannelsListMatchesECUAcquiredChannelsList())
            {
                string recordingStatus = "";
                // Reads the device's recording-status channel by name into recordingStatus as
                // text, which is converted below.
                ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name, ref recordingStatus);
                // If the read leaves recordingStatus empty or non-numeric, the conversion throws, status stays 0,
                // and the recording counts as not ready.
                int status = 0;
                try
                {
                    status = Convert.ToInt32(recordingStatus);
                }
                catch
                {
                }
                // Only a status greater than 3 counts as available. Values 0 through 3, including
                // the 0 left by a failed conversion, fall through to the disabling path below.
                if (status > 3)
                {
                    ReloadDataButton.Enabled = true;
                    return true;
                }
            }
            // Every failing path ends here, so ReloadDataButton is enabled only while the last check
            // passed.
            ReloadDataButton.Enabled = false;
            return false;
        }
        /// <summary>
        /// Starts a fresh Stopwatch before ReadAcquiredRecord, so elapsedTimer measures from the
        /// start of this read and any earlier timer is replaced.
        /// </summary>
        private void StartRedraw()
        {
            elapsedTimer = new Stopwatch();
            elapsedTimer.Start();
            ReadAcquiredRecord();
        }
        /// <summary>
        /// The check is repeated at click time because the ECU state may have changed since the
        /// last edit that ran it. The redraw starts only if the check still passes.
        /// </summary>
        private void ShowOscillogram_Click(object sender, EventArgs e)
        {
            if (CheckOscillogramAvailable())
            {
                StartRedraw();
            }
        }
        /// <summary>
        /// Each edit of a trigger or buffer control reruns the check, which keeps ReloadDataButton
        /// in step with the values now on screen. The returned result is not needed in these
        /// handlers.
        /// </summary>
        private void BasePeriodMultiplier_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        private void DataPercentage_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        private void DataPercentageAfterTrigger_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        private void TriggerType_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        private void TriggerChannelName_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        private void TriggerChannelValue_Changed(object sender, EventArgs e)
        {
            CheckOscillogramAvailable();
        }
        /// <summary>
        /// Opens the folder dialog at the last MDF folder, stores the chosen folder for next time,
        /// then exports every history row there. Cancelling returns before any export.
        /// </summary>
        private void SaveToMDFFile_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog
            {
                SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MDFDirectory", "").settingValue
            };
            if (folderBrowserDialog.ShowDialog(this) == DialogResult.OK)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new JalroTec(folderBrowserDialog.SelectedPath));

            }
            else return;

            SaveDataToFile("MDF", folderBrowserDialog.SelectedPath);
        }
        /// <summary>
        /// Works like the MDF handler but uses its own CSVDirectory setting, so the two formats
        /// remember separate folders.
        /// </summary>
        private void SaveToCSVFile_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog
            {
                SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVDirectory", "").settingValue
            };
            if (folderBrowserDialog.ShowDialog(this) == DialogResult.OK)
            {

                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVDirectory", new JalroTec(folderBrowserDialog.SelectedPath));
            }
            else return;

            SaveDataToFile("CSV", folderBrowserDialog.SelectedPath);

        }


        /// <summary>
        /// Shows each row of the history grid in turn and writes the chart to one file per row in
        /// directory, then reshows the row that was active before. type selects the format, "MDF"
        /// or "CSV"; any other value still cycles through the rows but writes nothing.
        /// </summary>
        private void SaveDataToFile(string type,string directory)
        {

            // Export runs only while reloadOperationTimer is disabled. Otherwise the call does nothing.
            if (!reloadOperationTimer.Enabled)
            {

                // Disabling the form blocks user input while rows are switched and exported. The
                // matching re-enable comes after the loop and the reload, and their catches let
                // it be reached.
                this.Enabled = false;

                // Remembers the active row so that its AcquisitionRecord can be reapplied after the
                // loop. The loop applies every row's container in turn.
                int gridIndex = -1;
                // The active row takes precedence over the active cell. With neither, gridIndex
                // stays -1 and no row is reshown after the export.
                if (history.PrimaryGrid.ActiveRow != null)
                {
                    gridIndex = history.PrimaryGrid.ActiveRow.Index;
                }
                else if (history.PrimaryGrid.ActiveCell != null)
                {
                    gridIndex = history.PrimaryGrid.ActiveCell.RowIndex;
                }

                for (int i = 0; i < history.PrimaryGrid.Rows.Count; i++)
                {

                    try
                    {

                        // records is indexed by grid row, so it must hold at least one entry
                        // per row. A missing entry throws and is logged by the catch below.
                        AcquisitionRecord sizeContainer = records[i];
                        // ShowRecord puts row i's record into the chart before the export call, so
                        // each file holds that row's data rather than the data last displayed.
                        ShowRecord(sizeContainer);

                        // The name is the saved prefix plus the row's DateAndTime cell text. A
                        // cell that is not a string makes the cast throw, and the catch skips that
                        // row.
                        string fileName = Settings.Default.filePrefix + (string)((GridRow)history.PrimaryGrid.Rows[i]).Cells[DateAndTime].Value;


                        switch (type)
                        {

                            case "MDF":
                                {
                                    // Slashes, dots and colons become underscores. For example, a
                                    // cell "10:30.5" with prefix "rec" gives "rec10_30_5.MDF". The
                                    // prefix has its invalid file-name characters stripped when it
                                    // is edited in PrefixBox.
                                    fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_");
                                    fileName = fileName + ".MDF";
                                    string pathTosave = Path.Combine(directory, fileName);
                                    chart.ExportToMDFFile(pathTosave, true);
                                    break;
                                }
                            case "CSV":
                                {
                                    fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_");
                                    fileName = fileName + ".CSV";
                                    string pathTosave = Path.Combine(directory, fileName);
                                    // Passes the menu item's current check state to the CSV export
                                    // for every file written in this run.
                                    chart.ExportToCSVFile(ExportToCsvFileToolStripMenuItem.Checked, pathTosave, true);
                                    break;
                                }
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failure on one row is logged and the loop continues, so one bad row
                        // does not stop the other rows from being exported.
                        CommonModuleAC.SuperDebugPrint(ex.Message);
                    }

                }
                if (gridIndex > -1)
                {
                    try
                    {
                        // Reshows the row that was active before the loop, because the loop left
                        // the chart on the last row.
                        AcquisitionRecord sizeContainer = records[gridIndex];

                        ShowRecord(sizeContainer);
                    }
                    catch (Exception ex)
                    {
                        CommonModuleAC.SuperDebugPrint(ex.Message);
                    }
                }
                this.Enabled = true;
            }
        }
        private void SelectVisibleRange_Click(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Strips invalid file-name characters on each edit and saves the cleaned text at once as
        /// the file prefix that SaveDataToFile uses. The caret index is saved first and put back
        /// because assigning Text moves the caret.
        /// </summary>
        private void FileNamePrefix_TextChanged(object sender, EventArgs e)
        {
            int selectionStart = PrefixBox.SelectionStart;
            PrefixBox.Text = RemoveInvalidChars(PrefixBox.Text);
            PrefixBox.SelectionStart = selectionStart;
            Settings.Default.filePrefix = PrefixBox.Text;
            Settings.Default.Save();
        }
        /// <summary>
        /// Removes invalid characters from the name.
        /// </summary>
        /// <param name="name">The name.</param>
        private string RemoveInvalidChars(string name)
        {
            // Splitting on each invalid character and joining the pieces drops those characters.
            // For example, "a:b?c" becomes "abc" on Windows, where ':' and '?' are invalid in file
            // names.
            return string.Concat(name.Split(Path.GetInvalidFileNameChars()));
        }
        /// <summary>
        /// Carries out the pending requests that WndProc recorded. The steps are checked in order:
        /// presence notification, quit, window state, fit to screen, then device reload. The quit
        /// and window-state steps return, which leaves the later steps for a later tick.
        /// </summary>
        private void TimerExternalControl_Tick(object sender, EventArgs e)
        {
            // The notification is sent only when the flag is in its state 2. Moving the flag to
            // state 3 means it is sent once per request.
            if (ProjectLibrary.extern_pending_notify_flag == StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE)
            {
                Send_Message_To_ECTDN_MAINMENU_MSG_MANAGER(1);
                ProjectLibrary.extern_pending_notify_flag = StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_3_EFFETTUATA;
            }
            // Quit is carried out only while this is the only open form. With other forms open the
            // flag stays set and is checked again on each tick.
            if ((ProjectLibrary.extern_pending_quit) && (Application.OpenForms.Count == 1))
            {
                startupTimer.Enabled = false;
                // startupTimer is stopped while Close runs and is switched back on if Close
                // throws, so the form stays open with that timer running.
                try
                {
                    Close();
                }
                catch
                {

                    startupTimer.Enabled = true;
                }
                return;
            }


            // isPainted is set by the first Paint, so window commands wait until the form has
            // been drawn. The received flag is cleared even when other forms are open, so such a
            // command is dropped.
            if (ProjectLibrary.extern_pending_windowstate_received && isPainted)
            {
                ProjectLibrary.extern_pending_windowstate_received = false;
                if (Application.OpenForms.Count == 1)
                {
                    try
                    {
                        // A state change is applied only when it crosses between minimized and not
                        // minimized. A minimized form is set to the requested state and a shown
                        // form is minimized, but Normal to Maximized or the reverse is ignored.
                        if ((WindowState == FormWindowState.Minimized) && (ProcessAndWindowModule.NumeroInWindowState
                            ((short)ProjectLibrary.extern_pending_windowstate_val) != FormWindowState.Minimized) ||
                            (WindowState != FormWindowState.Minimized) && (ProcessAndWindowModule.NumeroInWindowState
                            ((short)ProjectLibrary.extern_pending_windowstate_val) == FormWindowState.Minimized))
                        {
                            WindowState = ProcessAndWindowModule.NumeroInWindowState
                                 ((short)ProjectLibrary.extern_pending_windowstate_val);
                        }
                    }
                    catch
                    {
                    }

                }
                // This return means that, once a window-state request is handled, fit-to-screen
                // and reload wait for a later tick.
                return;
            }


            // Fit-to-screen also waits for the first paint. It runs once, because the pending flag
            // is cleared first.
            if (isFitToScreenPending && isPainted)
            {
                isFitToScreenPending = false;
                /*------------------------------*/
                // Fit the form inside its screen
                /*------------------------------*/
                FormAndControlModule.maximizeForm(Screen.FromControl(this), this);

            }


            // A reload waits while reloadOperationTimer is enabled. The flag stays set until then, so the
            // reload runs on the first tick after it is disabled.
            if (ProjectLibrary.extern_Pending_reload_DEVICE && !this.reloadOperationTimer.Enabled)
            {
                ProjectLibrary.extern_Pending_reload_DEVICE = false;
                // LoadConfiguration relies on DeviceList.Text, TriggerChannelNameList.Items and
                // the channel grid rows, so the device list, device settings and channel grid are
                // reloaded before it runs.
                LoadDeviceList();
                ReadDeviceSettings();
                PopulateChannelGrid();
                LoadConfiguration();
            }

        }
        /// <summary>
        /// Looks up the message-manager window by name and sends it WM_ECTDN_NOTIFY with 9 and the
        /// given id. A zero handle means no such window, and then nothing is sent. Exceptions are
        /// swallowed, so a missing receiver does not disturb the caller.
        /// </summary>
        void Send_Message_To_ECTDN_MAINMENU_MSG_MANAGER(int program_function_id)
        {
            try
            {

                IntPtr ECT_daemon_mainmenu_window_handler = ProcessAndWindowModule.GetWindowHandleFromWindowName(null, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER");

                if (ECT_daemon_mainmenu_window_handler.ToInt32() != 0) MessageModule.SuperSendMessage
                   (ECT_daemon_mainmenu_window_handler, CommonModuleAC.WM_ECTDN_NOTIFY, 9, program_function_id);

            }
            catch
            {
            }
        }
        /// <summary>
        /// Each custom message only sets flags and values in ProjectLibrary, so no window or device
        /// work runs inside message dispatch. base.WndProc is called for every message, including
        /// these, so normal processing continues.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // The message numbers come from method calls evaluated for each message and compared
            // in order, so the first match wins.
            if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST())
            {
                MessageModule.SendDebugMessage(9, "WM notify request");
                // Sets the notification flag to state 1. TimerExternalControl_Tick sends the
                // notification only once the flag reaches state 2.
                ProjectLibrary.extern_pending_notify_flag = StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA;

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_LANGUAGE())
            {

                // The language request is only logged; nothing on the form changes here.
                MessageModule.SendDebugMessage(9, "WM set language");

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CLOSE())
            {
                MessageModule.SendDebugMessage(9, "WM close");

                // Only sets the quit flag. The close happens on a later tick, and only when no
                // other form is open.
                ProjectLibrary.extern_pending_quit = true;

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE())
            {
                MessageModule.SendDebugMessage(9, "WM set window state");

                // The received flag is set before the value is read.
                ProjectLibrary.extern_pending_windowstate_received = true;

                try
                {
                    // WParam.ToInt32 throws OverflowException for a pointer value outside the int
                    // range in a 64-bit process. The received flag is then already set and the
                    // previous value stays, so the tick applies that older value.
                    ProjectLibrary.extern_pending_windowstate_val = m.WParam.ToInt32();
                }
                catch (Exception ex)
                {

                    MessageModule.SendDebugMessage(9, "Error while trying to get window state value : " + ex.Message + " " + m.WParam.ToString());
                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CEILING())
            {
                MessageModule.SendDebugMessage(9, "WM set ceiling");

                // As with window state, the flag is set before the value is read, so a failed read
                // leaves the flag on with the previous ceiling value.
                ProjectLibrary.extern_pending_Ceiling_received = true;

                try
                {
                    ProjectLibrary.extern_Pending_Ceiling_value = m.WParam.ToInt32();

                }
                catch (Exception ex)
                {
                    MessageModule.SendDebugMessage(9, "Error while trying to get ceiling value : " + ex.Message + " " + m.WParam.ToString());

                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP())
            {
                MessageModule.SendDebugMessage(9, "WM set top");

                // The top, left, height and width messages follow the same pattern: set the flag,
                // then read WParam, and keep the old value if the read fails.
                ProjectLibrary.extern_Pending_Top_alignment = true;

                try
                {
                    ProjectLibrary.extern_Pending_Top_value = m.WParam.ToInt32();

                }
                catch (Exception ex)
                {
                    MessageModule.SendDebugMessage(9, "Error while trying to get top value : " + ex.Message + " " + m.WParam.ToString());

                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT())
            {
                MessageModule.SendDebugMessage(9, "WM set left");

                ProjectLibrary.extern_Pending_Left_alignment = true;

                try
                {
                    ProjectLibrary.extern_Pending_Left_value = m.WParam.ToInt32();

                }
                catch (Exception ex)
                {
                    MessageModule.SendDebugMessage(9, "Error while trying to get left value : " + ex.Message + " " + m.WParam.ToString());

                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT())
            {
                MessageModule.SendDebugMessage(9, "WM set height");

                ProjectLibrary.extern_Pending_Height_alignment = true;

                try
                {
                    ProjectLibrary.extern_Pending_Height_value = m.WParam.ToInt32();

                }
                catch (Exception ex)
                {
                    MessageModule.SendDebugMessage(9, "Error while trying to get height value : " + ex.Message + " " + m.WParam.ToString());

                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH())
            {
                MessageModule.SendDebugMessage(9, "WM set width");

                ProjectLibrary.extern_Pending_Width_alignment = true;

                try
                {
                    ProjectLibrary.extern_Pending_Width_value = m.WParam.ToInt32();

                }
                catch (Exception ex)
                {
                    MessageModule.SendDebugMessage(9, "Error while trying to get width value : " + ex.Message + " " + m.WParam.ToString());

                }

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE())
            {
                MessageModule.SendDebugMessage(9, "RELOAD DEVICE");

                // Only flags the reload. The tick performs it once reloadOperationTimer is
                // disabled.
                ProjectLibrary.extern_Pending_reload_DEVICE = true;

            }


            base.WndProc(ref m);
        }
        private void FrmMDI_Paint(object sender, PaintEventArgs e)
        {
            // Marks the form as drawn. The tick waits for this before applying window-state and
            // fit-to-screen requests.
            isPainted = true;
        }
        private void FrmMDI_Closed(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// 
        /// <param name="disposing"><b>true</b> to release both managed and unmanaged resources; <b>false</b> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // components is released only on an explicit Dispose, not when called from a
            // finalizer.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            // base.Dispose is called on every path, including a call from a finalizer, so the base
            // form always releases its own resources.
            base.Dispose(disposing);
        }
    }
}
