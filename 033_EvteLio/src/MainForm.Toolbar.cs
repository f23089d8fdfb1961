/*
 * Keeps the main form's toolbar, menus and chart in step with the oscilloscope state and with
 * stored application settings. LoadUserSettings reads each general setting once, sets the matching
 * menu check marks and form fields, and pushes the value to the chart. Each toggle handler later
 * flips or reads that field, writes it back through SetGeneralSetting and reapplies it to the
 * chart, so field, menu and stored setting stay aligned. UpdateToolbarEnabledState and
 * UpdateChartStatusItems work out which acquisition, export and zoom controls are usable from
 * device, channel-selection and chart state. Starting an acquisition goes through
 * SendConfigurationToDevice, which opens communication and sends trigger, period and channel
 * settings in order, stopping at the first failure.
 */
using DevComponents.Editors;
using DevComponents.Editors.DateTimeAdv;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using ZentaRio;
using CalneZa;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace EvteLio
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Enables the acquisition and trigger controls only when a device is set and its
        /// oscilloscope configuration is loaded; otherwise it disables all eight of them.
        /// </summary>
        private void UpdateToolbarEnabledState()
        {
            if (ProjectLibrary.deviceIsSet && ProjectLibrary.oscilloscopeConfigurationIsLoaded)
            {
                this.BasePeriodMultiplier.Enabled = true;
                this.DataPercentage.Enabled = true;
                this.DataPercentageAfterTrigger.Enabled = true;
                // SingleRunButton and StartStopButton need between 1 and MaximumChannelCount
                // selected channels, inclusive. With a maximum of 4, counts 1 to 4 enable both
                // buttons, while 0 or 5 disables them.
                this.SingleRunButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && !(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount);
                this.StartStopButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && !(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount);
                // Over the limit, the translated message gets the selected count and the maximum
                // as its two arguments, for example "6" and "4". The Refresh calls repaint the
                // label and activation bar at once instead of waiting for the next paint.
                if (ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount)
                {
                    this.InfoMessage.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TooManyChannelsSelected", new string[] { ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count.ToString(), ProjectLibrary.MyOscilloscope.MaximumChannelCount.ToString() });
                    this.InfoMessage.Visible = true;
                    this.InfoMessage.Refresh();
                    this.activationBar.Refresh();
                }
                else
                {
                    // Within the limit the message is cleared and hidden, so a warning left from
                    // an earlier selection does not stay on screen.
                    this.InfoMessage.Text = "";
                    this.InfoMessage.Visible = false;
                    this.InfoMessage.Refresh();
                    this.activationBar.Refresh();
                }
                // The trigger controls are enabled even when too many channels are selected; only
                // the run buttons depend on the channel count.
                this.TriggerType.Enabled = true;
                this.TriggerChannelNameList.Enabled = true;
                this.TriggerChannelValue.Enabled = true;
            }
            else
            {
                // Without a device or a loaded configuration the run buttons are disabled whatever
                // the channel selection is. InfoMessage keeps whatever text and visibility it
                // already had.
                this.BasePeriodMultiplier.Enabled = false;
                this.DataPercentage.Enabled = false;
                this.DataPercentageAfterTrigger.Enabled = false;
                this.SingleRunButton.Enabled = false;
                this.StartStopButton.Enabled = false;
                this.TriggerType.Enabled = false;
                this.TriggerChannelNameList.Enabled = false;
                this.TriggerChannelValue.Enabled = false;
            }
        }
        /// <summary>
        /// Restores the stored display preferences, mirrors each one into its menu item and form
        /// field, and applies it to the chart. Each read passes the setting key plus a second
        /// string alongside it.
        /// </summary>
        private void LoadUserSettings()
        {
            // Only the exact text of Boolean.TrueString ("True") selects the white background. Any
            // other stored text, including "true" in lower case, selects the dark one, because
            // string == is ordinal and case-sensitive.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", Boolean.TrueString).settingValue == Boolean.TrueString)
            {
                this.SetWhiteBackground();
            }
            else
            {
                this.SetDarkBackground();
            }
            // SetCommonLayout runs on every load, so the common layout menu item is checked and
            // CommonLayout is rewritten as True each time.
            this.SetCommonLayout();
            Int32 cursorCount = 0;
            // If the text does not parse, TryParse leaves cursorCount at 0, which falls through to
            // the default case below.
            Int32.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out cursorCount);
            switch (cursorCount)
            {
                case 1:
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
                case 3:
                    CursorWidth1.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth3.Checked = true;
                    break;
                case 5:
                    CursorWidth1.Checked = false;
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = true;
                    break;
                // Any value other than 1, 3 or 5, such as "2" or unparsable text, is written back
                // as "1" to match the width-1 menu item that is checked next.
                default:
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec("1"));
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
            }

            // The setting is read again after the switch rather than reusing cursorCount. If this
            // parse fails, TryParse sets mLineThickness to 0, and that 0 is what RigeneraCursori
            // receives.
            Int32.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out this.mLineThickness);
            this.chart.RigeneraCursori(this.mLineThickness);

            // Only an exact 2 selects dual cursors; 1, any other number and unparsable text
            // (parsed as 0) all give a single cursor. Unlike SetDualCursorMode, this path leaves
            // offsetBetween2XValuesToolStripMenuItem alone and does not rewrite the setting.
            Int32.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorcount", "1").settingValue, out this.mCursorCount);
            if (this.mCursorCount == 2)
            {
                cursor1ToolStripMenuItem.Checked = false;
                cursor2ToolStripMenuItem.Checked = true;
                this.chart.SetCursorsCount(2);
            }
            else
            {
                cursor1ToolStripMenuItem.Checked = true;
                cursor2ToolStripMenuItem.Checked = false;
                this.chart.SetCursorsCount(1);
            }
            // bool.TryParse accepts "True" or "False" in any letter case, unlike the exact
            // comparison used for WhiteBackground. Unparsable text sets the field to false.
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ChartToolTip", Boolean.TrueString).settingValue, out this.mEnableTooltips);
            TTHelpMenu.Checked = this.mEnableTooltips;
            this.chart.SetToolTips(this.mEnableTooltips);

            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnChartBackground", Boolean.FalseString).settingValue, out this.mEnableCurrentValuesOnChartBackground);
            ValuesOnChartBackgroundMenu.Checked = this.mEnableCurrentValuesOnChartBackground;
            this.chart.SetCurrentValuesOnChartBackground(this.mEnableCurrentValuesOnChartBackground);

            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnBalloon", Boolean.FalseString).settingValue, out this.mEnableCurrentValuesOnBalloon);
            ValuesOnBalloonMenu.Checked = this.mEnableCurrentValuesOnBalloon;
            this.chart.SetCurrentValuesOnBalloon(this.mEnableCurrentValuesOnBalloon);

            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutoSplitPosition", Boolean.TrueString).settingValue, out this.mEnableAutoSplitPosition);
            AutoSplitPositionMenu.Checked = this.mEnableAutoSplitPosition;
            this.chart.SetAutoSplitPosition(this.mEnableAutoSplitPosition);

            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ApplySavedChannelProperties", Boolean.TrueString).settingValue, out this.mEnableSavedChannelProperties);
            ApplySavedChannelPropertiesMenu.Checked = this.mEnableSavedChannelProperties;
            this.chart.SetApplySavedChannelProperties(this.mEnableSavedChannelProperties);

            // The colour is stored as the decimal text of its OLE colour value, the same form
            // OnAxisGridLineColorClicked writes. Light gray's OLE value is passed as the second
            // argument.
            String grid = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AxisGridLineColor", ColorTranslator.ToOle(Color.LightGray).ToString()).settingValue;
            // If the stored text is not a valid Int32, Convert.ToInt32 throws. The empty catch
            // then keeps whatever mAxisGridLineColor already held, and that colour is still
            // applied to the chart below.
            try
            {
                this.mAxisGridLineColor = ColorTranslator.FromOle(Convert.ToInt32(grid));
            }
            catch
            { }
            this.chart.AxisGridLineColor = this.mAxisGridLineColor;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowXAxisGridLines", Boolean.TrueString).settingValue, out this.mShowXAxisGridLines);
            showXAxisGridLinesMenu.Checked = this.mShowXAxisGridLines;
            this.chart.ShowXAxisGridLines = this.mShowXAxisGridLines;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowYAxesGridLines", Boolean.TrueString).settingValue, out this.mShowYAxesGridLines);
            showYAxesGridLinesMenu.Checked = this.mShowYAxesGridLines;
            this.chart.ShowYAxesGridLines = this.mShowYAxesGridLines;
            // Both grids are regenerated only after colour and both visibility flags are set, so
            // one regeneration per axis applies all three values.
            this.chart.RegenXAxisGridLines();
            this.chart.RegenYAxesGridLines();

            this.chart.SetSeriesSegment();
        }
        /// <summary>
        /// Recomputes chart-dependent menu states. Printing and the cursors menu need at least one
        /// series, and Export also needs exactly one side. CSV and MDF export need a positive first
        /// duration, a common sampling rate on all channels and aligned sampling times.
        /// </summary>
        private void UpdateChartStatusItems()
        {
            Boolean willBeVisible = (this.chart.GetSeriesCount() > 0);
            this.CursorsMenuItem.Visible = willBeVisible;
            this.PrintToolStripMenuItem.Enabled = willBeVisible;
            this.ExportToolStripMenuItem.Enabled = willBeVisible && (this.chart.GetSideCount() == 1);
            // Duration[0] > 0 is the test behind the "sampling times are defined" line in the
            // tooltips below. The CSV and MDF tooltips therefore list exactly the conditions that
            // decide those items' enabled state here.
            this.ExportToCsvFileToolStripMenuItem.Enabled = (this.chart.Duration[0] > 0) && (this.chart.AllChannelsHaveTheSameSamplingRate()) && (this.chart.SamplignTimesAreAlignedCode());
            this.ExportToMDFFileToolStripMenuItem.Enabled = (this.chart.Duration[0] > 0) && (this.chart.AllChannelsHaveTheSameSamplingRate()) && (this.chart.SamplignTimesAreAlignedCode());
            if (this.chart != null)
            {
                // Each tooltip is a numbered checklist with one line per condition, each ending in
                // checkSymbol of that condition's result, so the user can see which requirement is
                // not met.
                this.ExportToCsvFileToolStripMenuItem.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol((this.chart.Duration[0] > 0)) + Environment.NewLine +
                                                     "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(this.chart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine +
                                                     "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(this.chart.SamplignTimesAreAlignedCode());
            }
            if (this.chart != null)
            {
                // The EBL item's tooltip repeats the same three checks, although this method does
                // not set that item's enabled state.
                this.ExportToEBLfileToolStripMenuItem.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol((this.chart.Duration[0] > 0)) + Environment.NewLine +
                                                       "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(this.chart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine +
                                                       "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(this.chart.SamplignTimesAreAlignedCode());
            }
            if (this.chart != null)
            {
                this.ExportToMDFFileToolStripMenuItem.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol((this.chart.Duration[0] > 0)) + Environment.NewLine +
                                                       "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(this.chart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine +
                                                       "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(this.chart.SamplignTimesAreAlignedCode());
            }
            if (this.chart != null)
            {
                // The 2D export tooltip adds a fourth check, NoFloatChannel, after the three
                // shared ones.
                this.ExportTo2DFormatToolStripMenuItem.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol((this.chart.Duration[0] > 0)) + Environment.NewLine +
                                                   "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(this.chart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine +
                                                   "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(this.chart.SamplignTimesAreAlignedCode()) + Environment.NewLine +
                                                   "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("nofloatchannel") + " : " + ProjectLibrary.checkSymbol(this.chart.NoFloatChannel());
            }
            // A zoom count of 1 is the starting view, so pz appears only once at least one further
            // zoom exists. Its label shows the count minus one; a count of 3 reads "(2)".
            // UndoLastZoom and OnChartZoomChanged repeat these three lines.
            this.pz.Visible = this.chart.ZoomHandler.GetZoomCount() > 1;
            this.pz.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (this.chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            this.ZoomOutToolStripMenuItem.Visible = this.chart.ZoomHandler.GetZoomCount() > 1;
        }
        /// <summary>
        /// Click handler only; the work is in SetWhiteBackground, which LoadUserSettings also calls
        /// without an event.
        /// </summary>
        private void OnWhiteBackgroundClicked(Object sender, System.EventArgs e)
        {
            this.SetWhiteBackground();
        }
        /// <summary>
        /// Because LoadUserSettings calls this too, loading writes WhiteBackground back with the
        /// value it has just read.
        /// </summary>
        private void SetWhiteBackground()
        {
            this.WhiteBackgroundMenu.Checked = true;
            this.BlackBackgroundMenu.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new JalroTec(Boolean.TrueString));
            this.chart.SetBackgroundColor();
        }
        private void OnDarkBackgroundClicked(Object sender, System.EventArgs e)
        {
            this.SetDarkBackground();
        }
        /// <summary>
        /// Mirror of SetWhiteBackground that checks the dark item and stores False before
        /// recolouring the chart.
        /// </summary>
        private void SetDarkBackground()
        {
            this.BlackBackgroundMenu.Checked = true;
            this.WhiteBackgroundMenu.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new JalroTec(Boolean.FalseString));
            this.chart.SetBackgroundColor();
        }
        private void OnCommonLayoutClicked(System.Object sender, System.EventArgs e)
        {
            this.SetCommonLayout();
        }
        /// <summary>
        /// Sets only the two menu check marks and the CommonLayout setting; no chart call follows.
        /// </summary>
        private void SetCommonLayout()
        {
            this.FileBasedLayoutListMenu.Checked = false;
            this.CommonLayoutListMenu.Checked = true;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new JalroTec(Boolean.TrueString));
        }

        private void OnPlaceholderClicked(System.Object sender, System.EventArgs e)
        { }
        /// <summary>
        /// Does nothing while DeviceList is disabled; otherwise it hands over to
        /// HandleDeviceSelection.
        /// </summary>
        private void OnRunRequested(System.Object sender, System.EventArgs e)
        {
            if (this.DeviceList.Enabled == false)
            {
                return;
            }
            this.HandleDeviceSelection();
        }
        /// <summary>
        /// Reacts to channel grid edits by column name. EnabledChannel and AutoScale edits reload
        /// the channel configuration with the grid disabled during the reload. Only EnabledChannel
        /// edits also recheck the toolbar's run buttons and channel-limit message.
        /// </summary>
        private void OnChannelGridCellValueChanged(System.Object sender, GridCellValueChangedEventArgs e)
        {
            if (this.channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel" || this.channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "AutoScale")
            {
                this.channelEnablingGrid.Enabled = false;
                this.LoadChannelConfiguration();
                this.channelEnablingGrid.Enabled = true;
            }
            if (this.channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel")
            {
                this.UpdateToolbarEnabledState();
            }
            // Edits in any column, including ones not matched above, clear the history grid and
            // disable ExportItem.
            this.history.PrimaryGrid.Rows.Clear();
            this.ExportItem.Enabled = false;
        }
        /// <summary>
        /// Resets the run counter and repeat flag, then sends the configuration. A failed send
        /// returns before BeginAcquisitionUi. If the timer was already running, the call only sets
        /// stopRequested, and this check still sees the timer running, so the button keeps showing
        /// Stop.
        /// </summary>
        private void OnStartAcquisitionClicked(object sender, System.EventArgs e)
        {
            runCount = 0UL;
            this.isRepeatMode = false;
            this.SendConfigurationToDevice();
            if (this.reloadOperationTimer.Enabled)
            {
                this.SingleRunButton.Enabled = false;
                this.StartStopButton.Symbol = "\uF04D";
                this.StartStopButton.Text = "Stop";
            }
        }

        /// <summary>
        /// Works as a toggle: a call while reloadOperationTimer runs only raises stopRequested.
        /// Otherwise it opens communication, reads the base period, then sends the trigger, period
        /// and buffer usage, and finally the channel list. Each failing send or open shows the
        /// errors and returns before BeginAcquisitionUi.
        /// </summary>
        private void SendConfigurationToDevice()
        {
            if (this.reloadOperationTimer.Enabled)
            {
                this.stopRequested = true;
                return;
            }
            // A new list is created for each start, so errors from an earlier start are not
            // carried into this one.
            ProjectLibrary.OscilloscopeErrorList = new List<ProjectLibrary.OscilloscopeError>();
            this.stopRequested = false;
            if (!ProjectLibrary.ApriComunicazione())
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            String XA_PeriodeChVal = "";
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref XA_PeriodeChVal);
            // A "#" result records a communication error and shows "#" as the base period, but the
            // sequence does not stop; the trigger send below still runs.
            if (XA_PeriodeChVal == "#")
            {
                ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice);
                this.BasePeriod.Text = "#";
            }
            else
            {
                this.BasePeriod.Text = StringModule.NUM_to_STRINGA_decimali_significativi((Convert.ToDouble(XA_PeriodeChVal) / 1000.0), 2, ".");
            }
            // The trigger type is sent as TriggerType's SelectedIndex cast to byte, so the order
            // of its items defines the codes sent. An index of -1 (no selection) would become 255
            // in the default unchecked context.
            if (!ProjectLibrary.MyOscilloscope.SendTrigger(this.TriggerChannelNameList.Text, (byte)this.TriggerType.SelectedIndex, this.TriggerChannelValue.Text))
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            // Any of these three texts that is empty or not a whole number stops the start here,
            // as a send that the device refuses does.
            if (!Int32.TryParse(this.BasePeriodMultiplier.Text, out int basePeriodMultiplier) || !Int32.TryParse(this.DataPercentage.Text, out int dataPercentage) || !Int32.TryParse(this.DataPercentageAfterTrigger.Text, out int dataPercentageAfterTrigger)
                || !ProjectLibrary.MyOscilloscope.SendPeriodAndDataBufferUsage(basePeriodMultiplier, dataPercentage, dataPercentageAfterTrigger))
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            // The channel list is sent last, and BeginAcquisitionUi runs only after this send
            // succeeds.
            if (!ProjectLibrary.MyOscilloscope.SendAcquiredChannelsList())
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }

            this.BeginAcquisitionUi();
        }

        private void OnUndoZoomClicked(System.Object sender, System.EventArgs e)
        {
            this.UndoLastZoom();
        }
        /// <summary>
        /// Calls RemoveLastZoom, which fills startXView and stopXView through its ref parameters,
        /// applies that range to the main chart's X axis, and then refreshes the previous-zoom
        /// controls.
        /// </summary>
        private void UndoLastZoom()
        {
            //Se sono già sulla prima finestra di zoom (quella di default alla partenza dell Oscilloscopio) interrompo immediatamente la procedura
            if (this.chart.ZoomHandler.GetZoomCount() <= 1)
            {
                return;
            }
            double startXView = 0;
            double stopXView = 0;
            //estraggo queste due grandezze 
            this.chart.ZoomHandler.RemoveLastZoom(ref startXView, ref stopXView);
            this.chart.PerformProgrammaticMainChartXRange(startXView, stopXView);
            // After the removal, a count of 2 leaves pz visible with "(1)", while a count of 1
            // hides both pz and ZoomOutToolStripMenuItem.
            this.pz.Visible = this.chart.ZoomHandler.GetZoomCount() > 1;
            this.pz.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (this.chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            this.ZoomOutToolStripMenuItem.Visible = this.chart.ZoomHandler.GetZoomCount() > 1;
        }
        /// <summary>
        /// Passes whether the chart currently has two sides as ResetFullView's flag.
        /// </summary>
        private void OnResetViewClicked(System.Object sender, System.EventArgs e)
        {
            this.chart.ResetFullView(this.chart.GetSideCount() == 2);
        }
        /// <summary>
        /// Reads the zoom count from the sender cast to EFIChart rather than from this.chart. The
        /// handler therefore throws InvalidCastException if it is attached to any other type of
        /// control.
        /// </summary>
        private void OnChartZoomChanged(System.Object sender, System.EventArgs e)
        {
            this.pz.Visible = ((EFIChart)sender).ZoomHandler.GetZoomCount() > 1;
            this.pz.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (((EFIChart)sender).ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            this.ZoomOutToolStripMenuItem.Visible = ((EFIChart)sender).ZoomHandler.GetZoomCount() > 1;
        }
        /// <summary>
        /// Applies the current form layout on the chart that raised the event; the sender must be
        /// an EFIChart.
        /// </summary>
        private void OnApplyLayoutClicked(System.Object sender, System.EventArgs e)
        {
            ((EFIChart)sender).Apply_CurrentFormLayout();
        }

        /// <summary>
        /// Event hook that reruns UpdateChartStatusItems.
        /// </summary>
        private void OnChartStatusRefresh(System.Object sender, System.EventArgs e)
        {
            this.UpdateChartStatusItems();
        }
        /// <summary>
        /// Flips the field first, then stores it as the text True or False and applies it to the
        /// chart. The grid is regenerated so the change shows at once.
        /// </summary>
        private void OnShowXAxisGridLinesToggled(System.Object sender, System.EventArgs e)
        {
            this.mShowXAxisGridLines = !this.mShowXAxisGridLines;
            String value;
            if (this.mShowXAxisGridLines)
            {
                value = Boolean.TrueString;
            }
            else
            {
                value = Boolean.FalseString;
            }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowXAxisGridLines", new JalroTec(value));
            this.chart.ShowXAxisGridLines = this.mShowXAxisGridLines;
            this.chart.RegenXAxisGridLines();
        }
        /// <summary>
        /// Same sequence for the Y-axes grid lines, stored under ShowYAxesGridLines.
        /// </summary>
        private void OnShowYAxesGridLinesToggled(System.Object sender, System.EventArgs e)
        {
            this.mShowYAxesGridLines = !this.mShowYAxesGridLines;
            String value;
            if (this.mShowYAxesGridLines)
            {
                value = Boolean.TrueString;
            }
            else
            {
                value = Boolean.FalseString;
            }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowYAxesGridLines", new JalroTec(value));
            this.chart.ShowYAxesGridLines = this.mShowYAxesGridLines;
            this.chart.RegenYAxesGridLines();
        }
        //gridLinesColor
        private void OnAxisGridLineColorClicked(System.Object sender, System.EventArgs e)
        {
            // The dialog opens on the current colour, and its Color is used whatever ShowDialog
            // returns. Cancelling therefore stores and reapplies the colour it opened with. The
            // dialog's owner is OscilloscopeLauncher.Program.MainForm, not this form.
            ColorDialog colorDialog1 = new ColorDialog();
            colorDialog1.Color = this.mAxisGridLineColor;
            colorDialog1.ShowDialog(OscilloscopeLauncher.Program.MainForm);
            this.mAxisGridLineColor = colorDialog1.Color;
            String param;
            // Saved as the decimal text of the OLE colour value, the form LoadUserSettings
            // converts back with Convert.ToInt32 and FromOle.
            param = ColorTranslator.ToOle(this.mAxisGridLineColor).ToString();
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AxisGridLineColor", new JalroTec(param));
            this.chart.AxisGridLineColor = this.mAxisGridLineColor;
            this.chart.RegenXAxisGridLines();
            this.chart.RegenYAxesGridLines();
        }
        /// <summary>
        /// Flips the field, writes True or False under CurrentValuesOnChartBackground and applies
        /// the value to the chart. The balloon, auto-split and saved-properties handlers below
        /// follow the same pattern with their own keys.
        /// </summary>
        private void OnCurrentValuesOnChartToggled(System.Object sender, System.EventArgs e)
        {
            this.mEnableCurrentValuesOnChartBackground = !this.mEnableCurrentValuesOnChartBackground;
            if (this.mEnableCurrentValuesOnChartBackground == true)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new JalroTec(Boolean.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new JalroTec(Boolean.FalseString));
            }
            this.chart.SetCurrentValuesOnChartBackground(this.mEnableCurrentValuesOnChartBackground);
        }
        /// <summary>
        /// Same toggle for showing current values on the balloon.
        /// </summary>
        private void OnCurrentValuesOnBalloonToggled(System.Object sender, System.EventArgs e)
        {
            this.mEnableCurrentValuesOnBalloon = !this.mEnableCurrentValuesOnBalloon;
            if (this.mEnableCurrentValuesOnBalloon == true)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new JalroTec(Boolean.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new JalroTec(Boolean.FalseString));
            }
            this.chart.SetCurrentValuesOnBalloon(this.mEnableCurrentValuesOnBalloon);
        }
        /// <summary>
        /// Same toggle for automatic split positioning, stored under AutoSplitPosition.
        /// </summary>
        private void OnAutoSplitToggled(System.Object sender, System.EventArgs e)
        {
            this.mEnableAutoSplitPosition = !this.mEnableAutoSplitPosition;
            if (this.mEnableAutoSplitPosition)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new JalroTec(Boolean.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new JalroTec(Boolean.FalseString));
            }
            this.chart.SetAutoSplitPosition(this.mEnableAutoSplitPosition);
        }
        /// <summary>
        /// Same toggle for applying saved channel properties.
        /// </summary>
        private void OnApplySavedChannelPropertiesToggled(System.Object sender, System.EventArgs e)
        {
            this.mEnableSavedChannelProperties = !this.mEnableSavedChannelProperties;
            if (this.mEnableSavedChannelProperties == true)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new JalroTec(Boolean.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new JalroTec(Boolean.FalseString));
            }
            this.chart.SetApplySavedChannelProperties(this.mEnableSavedChannelProperties);
        }
        /// <summary>
        /// Delegates to the chart's ClearChannelHistoy; the form's own history grid is not touched.
        /// </summary>
        private void OnClearHistoryClicked(System.Object sender, System.EventArgs e)
        {
            this.chart.ClearChannelHistoy();
        }
        /// <summary>
        /// Unlike the other toggles, this one reads TTHelpMenu.Checked instead of flipping
        /// mEnableTooltips, so the field follows the menu's state at the moment the handler runs.
        /// </summary>
        private void OnChartToolTipToggled(System.Object sender, System.EventArgs e)
        {
            if (this.TTHelpMenu.Checked == true)
            {
                this.mEnableTooltips = true;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new JalroTec(Boolean.TrueString));
            }
            else
            {
                this.mEnableTooltips = false;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new JalroTec(Boolean.FalseString));
            }
            this.chart.SetToolTips(this.mEnableTooltips);
        }

        /// <summary>
        /// Each width handler unchecks the other two items, sets mLineThickness, stores it as
        /// Cursorwidth and rebuilds the cursors. The values 1, 3 and 5 are the only ones
        /// LoadUserSettings keeps without resetting to 1.
        /// </summary>
        private void OnCursorWidth1Clicked(System.Object sender, System.EventArgs e)
        {
            this.CursorWidth3.Checked = false;
            this.CursorWidth5.Checked = false;
            this.CursorWidth1.Checked = true;
            this.mLineThickness = 1;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(this.mLineThickness));
            this.chart.RigeneraCursori(this.mLineThickness);
        }
        /// <summary>
        /// Same as the width-1 handler, with a width of 3.
        /// </summary>
        private void OnCursorWidth3Clicked(System.Object sender, System.EventArgs e)
        {
            this.CursorWidth1.Checked = false;
            this.CursorWidth5.Checked = false;
            this.CursorWidth3.Checked = true;
            this.mLineThickness = 3;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(this.mLineThickness));
            this.chart.RigeneraCursori(this.mLineThickness);
        }
        /// <summary>
        /// Same as the width-1 handler, with a width of 5.
        /// </summary>
        private void OnCursorWidth5Clicked(System.Object sender, System.EventArgs e)
        {
            this.CursorWidth1.Checked = false;
            this.CursorWidth3.Checked = false;
            this.CursorWidth5.Checked = true;
            this.mLineThickness = 5;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(this.mLineThickness));
            this.chart.RigeneraCursori(this.mLineThickness);
        }

        private void OnSingleCursorClicked(System.Object sender, System.EventArgs e)
        {
            this.SetSingleCursorMode();
        }
        /// <summary>
        /// Single-cursor mode also disables the offset-between-two-X-values item and stores 1 as
        /// Cursorcount.
        /// </summary>
        private void SetSingleCursorMode()
        {
            this.cursor2ToolStripMenuItem.Checked = false;
            this.cursor1ToolStripMenuItem.Checked = true;
            this.chart.SetCursorsCount(1);
            this.offsetBetween2XValuesToolStripMenuItem.Enabled = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new JalroTec(1));
        }

        private void OnDualCursorClicked(System.Object sender, System.EventArgs e)
        {
            this.SetDualCursorMode();
        }
        /// <summary>
        /// Enables the offset item and stores 2, the only Cursorcount value LoadUserSettings treats
        /// as dual mode.
        /// </summary>
        private void SetDualCursorMode()
        {
            this.cursor2ToolStripMenuItem.Checked = true;
            this.cursor1ToolStripMenuItem.Checked = false;
            this.chart.SetCursorsCount(2);
            this.offsetBetween2XValuesToolStripMenuItem.Enabled = true;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new JalroTec(2));
        }
        /// <summary>
        /// Printing is delegated to the chart; UpdateChartStatusItems enables this item only while
        /// at least one series exists.
        /// </summary>
        private void OnPrintClicked(System.Object sender, System.EventArgs e)
        {
            this.chart.PrintChart();
        }
    }

}
