/*
 * Handles the main form's toolbar, grid and menu events for the oscilloscope acquisition view.
 * Most menu handlers follow one pattern: flip or set a form field, write it to the
 * application-level settings as text or a number, pass it to myChart, then redraw the affected
 * part; refreshUI in the companion file reads the same keys back. The start path runs from
 * startBtn_Click into startCommand. startCommand opens communication, then sends the trigger, the
 * period and buffer usage, and the channel list to ProjectLibrary.MyOscilloscope in that order,
 * stopping at the first failure and calling ProjectLibrary.ShowErrors. The zoom buttons are kept
 * in step with myChart.ZoomHandler's zoom count.
 */
using ElneTix;
using CalneZa;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace EvteLio
{
    //#####################################################################
    public partial class MainForm : Form
    {
        //-----------------------------------------------------------
        private void UpdateToolbarEnabledState()
        {
            // Acquisition controls are usable only when a device is set and an oscilloscope
            // configuration is loaded. Otherwise every control touched here is disabled, and the
            // too-many-channels label is left as it was.
            if (ProjectLibrary.deviceIsSet && ProjectLibrary.oscilloscopeConfigurationIsLoaded)
            {
                BasePeriodMultiplier.Enabled = true;
                DataPercentage.Enabled = true;
                DataPercentageAfterTrigger.Enabled = true;

                // Start needs at least one and at most MaximumChannelCount selected channels. With
                // a maximum of 4: 0 selected disables it, 1 to 4 enable it, and 5 disables it and
                // shows the warning below.
                startBtn.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;
                startStopButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;

                if (ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount)
                {
                    // The translated message receives the selected count and the maximum as its
                    // two arguments, for example "5" and "4".
                    tooManyChannelsLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TooManyChannelsSelected", new string[] { ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count.ToString(), ProjectLibrary.MyOscilloscope.MaximumChannelCount.ToString() });
                    tooManyChannelsLabel.Visible = true;
                    // Refresh repaints the label and the activation bar at once instead of waiting
                    // for the next paint cycle.
                    tooManyChannelsLabel.Refresh();
                    activationBar.Refresh();
                }
                else
                {
                    tooManyChannelsLabel.Text = "";
                    tooManyChannelsLabel.Visible = false;
                    tooManyChannelsLabel.Refresh();
                    activationBar.Refresh();
                }
                TriggerType.Enabled = true;
                TriggerChannelNameList.Enabled = true;
                TriggerChannelValue.Enabled = true;
            }
            else
            {
                BasePeriodMultiplier.Enabled = false;
                DataPercentage.Enabled = false;
                DataPercentageAfterTrigger.Enabled = false;
                startBtn.Enabled = false;
                startStopButton.Enabled = false;
                TriggerType.Enabled = false;
                TriggerChannelNameList.Enabled = false;
                TriggerChannelValue.Enabled = false;
            }
        }
        //-----------------------------------------------------------
        private void btnApplyConfiguration_Click(object sender, EventArgs e)
        {
            // The click is ignored while the button is disabled, so loadOscilloscopeConfiguration
            // runs only from an enabled button.
            if (!btnApplyConfiguration.Enabled)
            {
                return;
            }
            loadOscilloscopeConfiguration();
        }
        //-----------------------------------------------------------
        private void superGrid1_CellValueChanged(object sender, DevComponents.DotNetBar.SuperGrid.GridCellValueChangedEventArgs e)
        {
            // Columns are matched by name, so only edits in EnabledChannel or AutoScale rebuild
            // the oscilloscope list. Renaming those grid columns would silently skip this update.
            if (channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel" || channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "AutoScale")
            {
                this.channelEnablingGrid.Enabled = false;
                updateOscilloscopeXAList();
                this.channelEnablingGrid.Enabled = true;
            }
            if (channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel")
            {
                // Only an enabled-channel change runs this second step, and it runs after the list
                // rebuild above.
                updateGridXLAfterEnableChannel();
            }
            // An edit in any column clears the history rows and disables btnUpdateConfiguration2.
            history.PrimaryGrid.Rows.Clear();
            btnUpdateConfiguration2.Enabled = false;
        }
        //---------------------------------------------------------
        private void startBtn_Click(object sender, System.EventArgs e)
        {
            // Both values are cleared before every start attempt, whether or not startCommand then
            // succeeds.
            oscMDFSequencePeriod = 0;
            stopRequested = false;

            startCommand();

            // startCommand returns no result, so success is read from the acquisition timer. Only
            // when the timer is running afterwards does the button pair switch to its stop state.
            if (acquisitionTimer.Enabled)
            {
                startBtn.Enabled = false;
                startStopButton.Symbol = "\uF04D";
                startStopButton.Text = "Stop";
            }
        }
        //-----------------------------------------------------------
        private void startCommand()
        {
            // While acquisition is already running, nothing is sent to the device; only isStarted
            // is set to true.
            if (acquisitionTimer.Enabled)
            {
                isStarted = true;
                return;
            }

            // The error list is replaced on every attempt that reaches this point, so errors from
            // earlier attempts are dropped.
            ProjectLibrary.OscilloscopeErrorList = new List<ProjectLibrary.OscilloscopeError>();
            isStarted = false;
            // If communication cannot be opened, the errors are shown and no setting is sent.
            if (!ProjectLibrary.ApriComunicazione())
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }

            string currentPeriodString = "";
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref currentPeriodString);
            // A reply of "#" is treated as a communication failure: the error is recorded and "#"
            // is displayed, but the sequence still goes on to the trigger send.
            if (currentPeriodString == "#")
            {
                ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice);
                oscilloscopeGETPeriod.Text = "#";
            }
            else
            {
                // The raw period is divided by 1000 and formatted with 2 significant decimals and
                // a dot separator; for example, a reply of 12500 becomes 12.5 before formatting.
                oscilloscopeGETPeriod.Text = StringModule.NUM_to_STRINGA_decimali_significativi(Convert.ToDouble(currentPeriodString) / 1000d, 2, ".");
            }
            // The trigger is sent with the channel name as typed, the trigger-type combo index
            // narrowed to a byte, and the value text. A refusal stops the start here.
            if (!ProjectLibrary.MyOscilloscope.SendTrigger(TriggerChannelNameList.Text, (byte)TriggerType.SelectedIndex, TriggerChannelValue.Text))
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            // Empty or non-integer text in any of the three combos, or a send that the device
            // refuses, stops the start here.
            if (!Int32.TryParse(BasePeriodMultiplier.Text, out int basePeriodMultiplier) || !Int32.TryParse(DataPercentage.Text, out int dataPercentage) || !Int32.TryParse(DataPercentageAfterTrigger.Text, out int dataPercentageAfterTrigger)
                || !ProjectLibrary.MyOscilloscope.SendPeriodAndDataBufferUsage(basePeriodMultiplier, dataPercentage, dataPercentageAfterTrigger))
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            
            // The channel list is sent last, and reportOperatioExeqution runs only when the device
            // accepts it.
            if (ProjectLibrary.MyOscilloscope.SendAcquiredChannelsList())
            {
                reportOperatioExeqution();
            }
            else
            {
                ProjectLibrary.ShowErrors(this);
            }
        }
        //-----------------------------------------------------------
        private void nofZeroomBtn_Click(object sender, System.EventArgs e)
        {
            removeLastZoom();
        }
        //-----------------------------------------------------------
        private void removeLastZoom()
        {
            // Nothing is removed while the zoom count is 1 or less, and the chart range stays as
            // it is.
            if (myChart.ZoomHandler.GetZoomCount() <= 1)
            {
                return;
            }
            double minX = 0; double maxX = 0;
            // RemoveLastZoom fills minX and maxX through the ref parameters, and that range is
            // then applied to the main chart's X axis.
            myChart.ZoomHandler.RemoveLastZoom(ref minX, ref maxX);
            myChart.PerformProgrammaticMainChartXRange(minX, maxX);

            zoomOutButton.Visible = myChart.ZoomHandler.GetZoomCount() > 1;
            // The label shows the count minus one. For example, 3 zoom levels before removal leave
            // 2, so the button stays visible with "(1)".
            zoomOutButton.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (myChart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            removeLastRightHandZoomBtn.Visible = myChart.ZoomHandler.GetZoomCount() > 1;
        }
        //-----------------------------------------------------------
        private void initialMeasureBtn_Click(object sender, System.EventArgs e)
        {
            // The argument is true only when the chart has exactly two sides.
            myChart.ResetFullView(myChart.GetSideCount() == 2);
        }
        //-----------------------------------------------------------
        private void ECTChart1_ZoomHandlerChanged(object sender, System.EventArgs e)
        {
            // Performs the same button updates as the end of removeLastZoom, but reads the chart
            // from sender. A sender that is not an EFIChart throws InvalidCastException.
            zoomOutButton.Visible = ((ZentaRio.EFIChart)(sender)).ZoomHandler.GetZoomCount() > 1;
            zoomOutButton.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (((ZentaRio.EFIChart)(sender)).ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            removeLastRightHandZoomBtn.Visible = ((ZentaRio.EFIChart)(sender)).ZoomHandler.GetZoomCount() > 1;
        }
        //-----------------------------------------------------------
        private void ECTChart1_LayoutChanged(object sender, EventArgs e)
        {
            ((ZentaRio.EFIChart)(sender)).Apply_CurrentFormLayout();
        }
        //-----------------------------------------------------------
        private void highlightMeasureBtn_Click(object sender, System.EventArgs e)
        {
            // UpdateMeasures also recomputes this button's own enabled state and tooltip.
            UpdateMeasures();
        }
        //-----------------------------------------------------------
        private void showGridLineXAxisMI_Click(object sender, System.EventArgs e)
        {
            // The field is flipped rather than read from the menu item. It is stored as
            // bool.TrueString or bool.FalseString, which refreshUI parses back with bool.TryParse.
            showXAxisGridLines = !showXAxisGridLines;
            string showXAxisGridLinesValue;
            if (showXAxisGridLines)
            {
                showXAxisGridLinesValue = bool.TrueString;
            }
            else
            {
                showXAxisGridLinesValue = bool.FalseString;
            }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowXAxisGridLines", new JalroTec(showXAxisGridLinesValue));
            myChart.ShowXAxisGridLines = showXAxisGridLines;
            myChart.regenXAxisGridLines();
        }
        //-----------------------------------------------------------
        private void showyAxesGridLineMI_Click(object sender, System.EventArgs e)
        {
            // Mirrors the X-axis handler for the Y axes, using the ShowYAxesGridLines key and
            // regenYAxesGridLines.
            showYAxesGridLines = !showYAxesGridLines;

            string showYAxesGridLinesValue;
            if (showYAxesGridLines)
            {
                showYAxesGridLinesValue = bool.TrueString;
            }
            else
            {
                showYAxesGridLinesValue = bool.FalseString;
            }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowYAxesGridLines", new JalroTec(showYAxesGridLinesValue));
            myChart.ShowYAxesGridLines = showYAxesGridLines;
            myChart.regenYAxesGridLines();
        }
        //-----------------------------------------------------------
        private void setACGridLineColorMI_Click(object sender, System.EventArgs e)
        {
            ColorDialog colorDialog1 = new ColorDialog();
            colorDialog1.Color = axisGridLineColor;
            // The dialog result is not checked. On Cancel the dialog's Color keeps the preset
            // value, so the current colour is saved and redrawn unchanged.
            colorDialog1.ShowDialog(this);
            axisGridLineColor = colorDialog1.Color;
            // The colour is stored as its OLE integer in text form; refreshUI converts it back
            // with ColorTranslator.FromOle.
            string axisGridLineColorValue = Convert.ToString(ColorTranslator.ToOle(axisGridLineColor)); 
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AxisGridLineColor", new JalroTec(axisGridLineColorValue));
            myChart.AxisGridLineColor = axisGridLineColor;
            // Both sets of grid lines use this colour, so both are regenerated.
            myChart.regenXAxisGridLines();
            myChart.regenYAxesGridLines();
        }
        //-----------------------------------------------------------
        private void showCurrentValuesOnChartBackgroundMI_Click(object sender, System.EventArgs e)
        {
            // This handler and the three after it each toggle a field, persist it as True or False
            // under its own key, and pass it to the matching chart setter.
            currentValuesOnChartBackground = !currentValuesOnChartBackground;
            if (currentValuesOnChartBackground)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new JalroTec(bool.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new JalroTec(bool.FalseString));
            }
            myChart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);
        }
        //-----------------------------------------------------------
        private void linkItemCurrentValuesOnBalloon_Click(object sender, System.EventArgs e)
        {
            currentValuesOnBalloon = !currentValuesOnBalloon;
            if (currentValuesOnBalloon)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new JalroTec(bool.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new JalroTec(bool.FalseString));
            }
            myChart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);
        }
        //-----------------------------------------------------------
        private void autoSplitPosition_Click(object sender, System.EventArgs e)
        {
            autoSplitPosition = !autoSplitPosition;
            if (autoSplitPosition)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new JalroTec(bool.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new JalroTec(bool.FalseString));
            }
            myChart.SetAutoSplitPosition(autoSplitPosition);
        }
        //-----------------------------------------------------------
        private void applySavedChannelPropertiesItem_Click(object sender, System.EventArgs e)
        {
            applySavedChannelProperties = !applySavedChannelProperties;
            if (applySavedChannelProperties)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new JalroTec(bool.TrueString));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new JalroTec(bool.FalseString));
            }
            myChart.SetApplySavedChannelProperties(applySavedChannelProperties);
        }
        //-----------------------------------------------------------
        private void showHistoryItem_Click(object sender, System.EventArgs e)
        {
            {
                // Calls ClearChannelHistoy on the chart and does nothing else.
                myChart.ClearChannelHistoy();
            }
        }
        //-----------------------------------------------------------
        private void toolTipPerformanceMI_Click(object sender, System.EventArgs e)
        {
            // Unlike the toggles above, the new state comes from the menu item's Checked value, so
            // the field follows whatever the item shows at click time.
            if (toolTipPerformance.Checked)
            {
                toolTipPerformanceEnabled = true;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new JalroTec(bool.TrueString));
            }
            else
            {
                toolTipPerformanceEnabled = false;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new JalroTec(bool.FalseString));
            }
            myChart.SetToolTips(toolTipPerformanceEnabled);
        }
        //-----------------------------------------------------------
        private void cursor1Btn_Click(object sender, System.EventArgs e)
        {
            // The three width items act as a radio group: the chosen one is checked and the other
            // two cleared before the width is saved and the cursors are rebuilt.
            cursor3Item.Checked = false;
            cursor5Item.Checked = false;
            cursor1Item.Checked = true;

            cursorWidth = 1;
            // Saved under Cursorwidth; on refresh only 1, 3 or 5 are accepted from this key, and
            // anything else is reset to 1.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(cursorWidth));
            myChart.rigeneraCursori(cursorWidth);
        }
        //-----------------------------------------------------------
        private void cursor3Btn_Click(object sender, System.EventArgs e)
        {
            cursor5Item.Checked = false;
            cursor1Item.Checked = false;
            cursor3Item.Checked = true;
            cursorWidth = 3;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(cursorWidth));
            myChart.rigeneraCursori(cursorWidth);
        }
        //-----------------------------------------------------------
        private void cursor5Btn_Click(object sender, System.EventArgs e)
        {
            cursor3Item.Checked = false;
            cursor1Item.Checked = false;
            cursor5Item.Checked = true;
            cursorWidth = 5;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec(cursorWidth));
            myChart.rigeneraCursori(cursorWidth);
        }
        //-----------------------------------------------------------
        private void cursor1countBtn_Click(object sender, System.EventArgs e)
        {
            setupCursorCountE1();
        }
        //-----------------------------------------------------------
        private void setupCursorCountE1()
        {
            // With one cursor the second-cursor position item is disabled; setupCursorCountE2
            // enables it again.
            cursor2CountItem.Checked = false;
            cursor1CountItem.Checked = true;
            myChart.SetCursorsCount(1);

            cursor2PositionItem.Enabled = false;
            // refreshUI treats any stored value other than 2 as one cursor.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new JalroTec(1));
        }
        //-----------------------------------------------------------
        private void cursor2CountBtn_Click(object sender, System.EventArgs e)
        {
            setupCursorCountE2();
        }
        //-----------------------------------------------------------
        private void setupCursorCountE2()
        {
            cursor1CountItem.Checked = false;
            cursor2CountItem.Checked = true;
            myChart.SetCursorsCount(2);

            cursor2PositionItem.Enabled = true;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new JalroTec(2));
        }
        //-----------------------------------------------------------
        private void printMI_Click(object sender, System.EventArgs e)
        {
            myChart.PrintChart();
        }
        //-----------------------------------------------------------
        private void saveAcquisition_Click(object sender, System.EventArgs e)
        {
            // Export is left entirely to the chart, called with an empty string and false.
            myChart.ExportToMDFFile("", false);
        }
        //-----------------------------------------------------------
    }
    //#####################################################################
}
