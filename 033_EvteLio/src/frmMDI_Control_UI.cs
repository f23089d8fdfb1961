/*
 * Restores the chart view from application-level settings and keeps the measure tools in step with
 * the chart's data. refreshUI reads each key with a default, sets the matching menu check mark and
 * passes the value to myChart. It regenerates grid lines and series segments only at the end,
 * after every flag and the colour are in place. UpdateMeasures enables the measure controls from
 * the chart's series, sides and sampling checks, and writes tooltips that list each check. The
 * background and layout setters check their menu item and also write the setting back.
 */
using ElneTix;
using ZentaRio;
using CalneZa;
using System;
using System.Windows.Forms;

namespace EvteLio
{
    //#####################################################################
    public partial class MainForm : Form
    {
        //-----------------------------------------------------------
        private void refreshUI()
        {
            #region SETUP2
            // A missing WhiteBackground key defaults to white. The comparison is exact, so any
            // other stored text, including lower-case "true", selects black. The chosen setter
            // then writes the setting back again.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString)
            {
                setupWhiteBackground();
            }
            else
            {
                setupBlackBackground();
            }

            //#######################################################
            // 2) Layout Refresh
            //#######################################################
            setupCommonLayout();
            #endregion SETUP2

            cursorWidth = 0;
            int savedCursorWidth;
            // TryParse leaves 0 for a missing or non-numeric value, which falls into the default
            // case below.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out savedCursorWidth);
            switch (savedCursorWidth)
            {
                case 1:
                    cursor3Item.Checked = false;
                    cursor5Item.Checked = false;
                    cursor1Item.Checked = true;
                    break;
                case 3:
                    cursor1Item.Checked = false;
                    cursor5Item.Checked = false;
                    cursor3Item.Checked = true;
                    break;
                case 5:
                    cursor1Item.Checked = false;
                    cursor3Item.Checked = false;
                    cursor5Item.Checked = true;
                    break;
                // Any width other than 1, 3 or 5, for example 2 or unparsable text, is rewritten
                // as "1" in the settings, and item 1 is checked.
                default:
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new JalroTec("1"));
                    cursor3Item.Checked = false;
                    cursor5Item.Checked = false;
                    cursor1Item.Checked = true;
                    break;
            }

            // The width is read again because the default case may have just rewritten the
            // setting.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out cursorWidth);
            myChart.rigeneraCursori(cursorWidth);

            innerCursorsCount = 0;
            
            // Only a stored 2 gives two cursors; 1, a parse failure or any other number gives one.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorcount", "1").settingValue, out innerCursorsCount);
            if (innerCursorsCount == 2)
            {
                cursor1CountItem.Checked = false;
                cursor2CountItem.Checked = true;
                myChart.SetCursorsCount(2);
            }
            else
            {
                cursor1CountItem.Checked = true;
                cursor2CountItem.Checked = false;
                myChart.SetCursorsCount(1);
            }

            #region SETUP3
            toolTipPerformanceEnabled = false;
            // bool.TryParse ignores case but yields false for any other text. An unreadable value
            // therefore turns an option off even when its default is True, as it is for tooltips,
            // auto split, saved channel properties and both grid-line keys.
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ChartToolTip", bool.TrueString).settingValue, out toolTipPerformanceEnabled);
            toolTipPerformance.Checked = toolTipPerformanceEnabled;
            myChart.SetToolTips(toolTipPerformanceEnabled);
            #endregion SETUP3
            currentValuesOnChartBackground = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnChartBackground", bool.FalseString).settingValue, out currentValuesOnChartBackground);
            currentValuesOnChartBackgroundItem.Checked = currentValuesOnChartBackground;
            myChart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);

            currentValuesOnBalloon = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnBalloon", bool.FalseString).settingValue, out currentValuesOnBalloon);
            linkItemCurrentValuesOnBalloon.Checked = currentValuesOnBalloon;
            myChart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);

            autoSplitPosition = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutoSplitPosition", bool.TrueString).settingValue, out autoSplitPosition);
            autoSplitPositionItem.Checked = autoSplitPosition;
            myChart.SetAutoSplitPosition(autoSplitPosition);

            applySavedChannelProperties = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ApplySavedChannelProperties", bool.TrueString).settingValue, out applySavedChannelProperties);
            applySavedChannelPropertiesItem.Checked = applySavedChannelProperties;
            myChart.SetApplySavedChannelProperties(applySavedChannelProperties);
            // The default is LightGray in OLE integer form, matching how
            // setACGridLineColorMI_Click stores the colour.
            string axisGridLineColorString = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AxisGridLineColor", Convert.ToString(System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray)).ToString()).settingValue;
            try
            {
                // If the text is not a valid integer, the exception is swallowed.
                // axisGridLineColor then keeps its previous value, and that value is still passed
                // to the chart below.
                axisGridLineColor = System.Drawing.ColorTranslator.FromOle(Convert.ToInt32(axisGridLineColorString));
            }
            catch
            {

            }
            myChart.AxisGridLineColor = axisGridLineColor;

            //#######################################################
            // 0.2.2 Show or not X Axis Grid Lines
            //#######################################################
            showXAxisGridLines = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowXAxisGridLines", bool.TrueString).settingValue, out showXAxisGridLines);
            showGridLineXAxisMI.Checked = showXAxisGridLines;
            myChart.ShowXAxisGridLines = showXAxisGridLines;

            //#######################################################
            // 0.2.3 Show or not Y Axes Grid Lines
            //#######################################################
            showYAxesGridLines = false;
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowYAxesGridLines", bool.TrueString).settingValue, out showYAxesGridLines);
            showyAxesGridLineMI.Checked = showYAxesGridLines;
            myChart.ShowYAxesGridLines = showYAxesGridLines;

            //#######################################################
            // 3) Refresh Chart
            //#######################################################
            myChart.regenXAxisGridLines();
            // Regeneration runs after every flag and the colour have been set on the chart, so
            // each set of lines is rebuilt once here with the final values.
            myChart.regenYAxesGridLines();
            myChart.SetSeriesSegment();
        }
        //--------------------------------------------------------
        private void UpdateMeasures()
        {
            //##########################################
            //1) Turn ON or OFF Measure Button
            //##########################################
            // Turn OFF the Measure Button when there is no configured Channels
            bool isSeriesHere = myChart.GetSeriesCount() > 0;
            // The measure window and control depend only on the chart having at least one series.
            // Removing a measure also requires a single-sided chart.
            measureDockableWindow1.Visible = isSeriesHere;

            measureControl1.Enabled = isSeriesHere;
            RemoveCurrentMeasureControl1.Enabled = isSeriesHere && myChart.GetSideCount() == 1;

            //##########################################
            //2) Setup STEP
            //##########################################
            MeasureTool.Enabled = (myChart.Duration[0] > 0 && myChart.AllChannelsHaveTheSameSamplingRate() && myChart.SamplignTimesAreAlignedCode());
            // The measure tool and this button need all three conditions: Duration[0] above zero,
            // one sampling rate for all channels, and aligned sampling times.
            highlightMeasureBtn.Enabled = (myChart.Duration[0] > 0 && myChart.AllChannelsHaveTheSameSamplingRate() && myChart.SamplignTimesAreAlignedCode());
            if (myChart != null)
            {
                // Each tooltip lists the same three conditions in order, and
                // ProjectLibrary.checkSymbol marks whether each one holds, so the user can see
                // which one disables the tool.
                MeasureTool.ToolTipText = "1) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol(myChart.Duration[0] > 0) + Environment.NewLine + "2) " + LanguageAndUIStaticClass.tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(myChart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine + "3) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(myChart.SamplignTimesAreAlignedCode());
            }

            if (myChart != null)
            {
                showMeasureToolLinkItem.ToolTipText = "1) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol(myChart.Duration[0] > 0) + Environment.NewLine + "2) " + LanguageAndUIStaticClass.tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(myChart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine + "3) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(myChart.SamplignTimesAreAlignedCode());
            }

            if (myChart != null)
            {
                highlightMeasureBtn.ToolTipText = "1) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol(myChart.Duration[0] > 0) + Environment.NewLine + "2) " + LanguageAndUIStaticClass.tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(myChart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine + "3) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(myChart.SamplignTimesAreAlignedCode());
            }

            if (myChart != null)
            {
                // This tooltip adds a fourth condition, NoFloatChannel. This method sets only the
                // tooltip of integerChannelToolItem, not its enabled state.
                integerChannelToolItem.ToolTipText = "1) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesaredefined") + " : " + ProjectLibrary.checkSymbol(myChart.Duration[0] > 0) + Environment.NewLine + "2) " + LanguageAndUIStaticClass.tooltip_tr("allchannelshavethesamesamplingrate") + " : " + ProjectLibrary.checkSymbol(myChart.AllChannelsHaveTheSameSamplingRate()) + Environment.NewLine + "3) " + LanguageAndUIStaticClass.tooltip_tr("samplingtimesarealigned") + " : " + ProjectLibrary.checkSymbol(myChart.SamplignTimesAreAlignedCode()) + Environment.NewLine + "4) " + LanguageAndUIStaticClass.tooltip_tr("nofloatchannel") + " : " + ProjectLibrary.checkSymbol(myChart.NoFloatChannel());
            }

            //##########################################
            //9) Zoom indicator
            //##########################################
            zoomOutButton.Visible = myChart.ZoomHandler.GetZoomCount() > 1;
            // Follows the same count rule as removeLastZoom: the button is visible above one zoom,
            // and the label shows the count minus one.
            zoomOutButton.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom") + "(" + (myChart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            removeLastRightHandZoomBtn.Visible = myChart.ZoomHandler.GetZoomCount() > 1;
        }
        //-----------------------------------------------------------
        private void whiteBackgroundTool_Click(object sender, System.EventArgs e)
        {
            setupWhiteBackground();
        }
        //-----------------------------------------------------------
        private void setupWhiteBackground()
        {
            // The white and black items form a pair: one is checked and the other cleared. The
            // choice is stored under WhiteBackground as True or False before the chart recolours.
            whiteBackgroundItem.Checked = true;
            blackBackgroundItem.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new JalroTec(bool.TrueString));
            myChart.SetBackgroundColor();
        }
        //-----------------------------------------------------------
        private void blackBackgroundTool_Click(object sender, System.EventArgs e)
        {
            setupBlackBackground();
        }
        //-----------------------------------------------------------
        private void setupBlackBackground()
        {
            // Mirror of setupWhiteBackground, storing False so that refreshUI selects black next
            // time.
            blackBackgroundItem.Checked = true;
            whiteBackgroundItem.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new JalroTec(bool.FalseString));
            myChart.SetBackgroundColor();
        }
        //-----------------------------------------------------------
        private void commonLayoutItem_Click(object sender, System.EventArgs e)
        {
            setupCommonLayout();
        }
        //------------------------------------------------------
        private void setupCommonLayout()
        {
            // refreshUI calls this on every refresh, so CommonLayout is always stored as True
            // afterwards.
            separatedLayoutItem.Checked = false;
            commonLayoutItem.Checked = true;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new JalroTec(bool.TrueString));
        }
        //-----------------------------------------------------------
        private void separatedLayoutItem_Click(object sender, System.EventArgs e)
        {
        }
        //-----------------------------------------------------------
    }
    //#####################################################################
}
