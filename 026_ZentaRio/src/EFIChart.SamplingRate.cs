/*
 * Lays out the chart control's splitters, puts translated text on its buttons and grid headers,
 * and checks or unifies the sampling rates of its channels. The rate checks read a copy of the
 * series dictionary, and most of them only look at channels that are managed, visible and on side
 * A. ConvertToConstantSamplingRate takes the X values of the fastest such channel as the reference
 * time axis and copies each channel's Y values. It passes these, together with the band limits of
 * both charts, to ResampleChannels, which builds a uniform time grid and fills every channel onto
 * it. On success the old series are cleared, the resampled points are written back with the single
 * new rate, and the bands are moved to their snapped positions.
 */
using DevComponents.DotNetBar;
using ElneTix;
using Microsoft.VisualBasic;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZentaRio {
    public partial class EFIChart : UserControl {

        /// <summary>
        /// Docks the channel panel on the left and the details area at the bottom. It restores the
        /// channel splitter width from settings unless automatic positioning is on. It sets the
        /// details splitter's minimum size and expanded state, then attaches the handler that keeps
        /// its limits when it is expanded or collapsed.
        /// </summary>
        private void RestoreSplitterLayout() {
            channelPanel.Dock = DockStyle.Left;
            ChannelSplitter.Dock = DockStyle.Left;
            // On any call after the first, the handler added below is removed first so it is never
            // attached twice. detailsSplitterHandlerAttached is set below.
            if ((detailsSplitterHandlerAttached))
                DetailsSplitter.ExpandedChanged -= new ExpandChangeEventHandler(ApplyDetailsSplitterLimits);
            // Bar height of the properties strip plus a 10 pixel margin; it is used as both the
            // minimum size and the split position of the details splitter.
            int minimalProperHeight;
            if (!ChannelGridAndChartSplitAutoPosition)
            {
                // If the stored setting does not parse as an integer, TryParse leaves sizerWidth
                // at 0.
                int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_VSplitterDistance", "0").settingValue, out int sizerWidth);
                if (ownerForm.WindowState != FormWindowState.Minimized) {
                    // The stored width is capped at two thirds of the control width, and the cap
                    // is saved back to settings. For example, with Width 900 the limit is 600, so
                    // a stored 750 is saved as 600 and read back. The check is skipped while the
                    // owner form is minimized, because the control's width then says nothing about
                    // the real layout.
                    if (sizerWidth > (this.Width / 3.0) * 2) {
                        SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_VSplitterDistance", new CalneZa.JalroTec(((int)((this.Width / 3.0) * 2)).ToString()));
                        int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_VSplitterDistance", "0").settingValue, out sizerWidth);
                    }
                }
                // The width is applied only while the channel splitter is expanded. Any exception
                // from setting SplitPosition is swallowed, so a bad stored value leaves the
                // current position unchanged.
                try {
                    if (ChannelSplitter.Expanded)
                        ChannelSplitter.SplitPosition = sizerWidth;
                }
                catch { }
            }

            DetailsSplitter.Dock = DockStyle.Bottom;
            channelProperties.Dock = DockStyle.Bottom;

            minimalProperHeight = channelProperties.BarOverallHeight() + 10;

            DetailsSplitter.MinSize = minimalProperHeight;
            DetailsSplitter.SplitPosition = minimalProperHeight;

            // The stored string must equal bool.TrueString exactly to expand the splitter; a
            // missing setting defaults to FalseString and leaves it collapsed.
            DetailsSplitter.Expanded = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", (bool.FalseString)).settingValue == (bool.TrueString));

            DetailsSplitter.Refresh();
            // Minimum size and position are set again after the expanded state is changed and the
            // splitter is refreshed, so the final state of the splitter carries these values.
            DetailsSplitter.MinSize = minimalProperHeight;
            DetailsSplitter.SplitPosition = minimalProperHeight;

            // Attached only after the layout values are set, so the handler does not run for the
            // Expanded assignment made above. The flag lets the next call detach this handler
            // before adding it again.
            DetailsSplitter.ExpandedChanged += new ExpandChangeEventHandler(ApplyDetailsSplitterLimits);
            detailsSplitterHandlerAttached = true;

            OrientationButton.Image = ZentaRio.Properties.Resources.downleft_18;
        }

        /// <summary>
        /// Suppresses only constraint violations raised by the grid's data binding; every other
        /// data error keeps the grid's default ThrowException setting.
        /// </summary>
        private void ChannelGrid_DataError(object sender, DataGridViewDataErrorEventArgs e) {
            if (e.Exception is System.Data.ConstraintException) {
                e.ThrowException = false;
            }
        }

        /// <summary>
        /// Replaces the default template entry, button texts, tooltips and grid column headers with
        /// strings from the translation table. It can be called again whenever the language
        /// changes.
        /// </summary>
        private void ApplyLocalizedTexts() {
            TemplateComboBox.Items[0] = ElneTix.LanguageAndUIStaticClass.Tr("DefaultChannelList");
            PlayButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("Properties");
            detailsGroupBox.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutGroup");
            OpenFileButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Hide_all");
            SaveButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Show_all");
            ExportButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Manage");
            PrintButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Compact");
            compactButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("CompactDetails");
            ExpandButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ColumnConfiguration");
            ExportTemplateButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ExportCTT");
            CursorButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ImportCTT");
            RemoveTemplateButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("RemoveLayout");

            // Each header is set only when the column exists, so a grid built without some columns
            // is left as it is and raises no lookup error.
            if ((seriesGrid.Columns.Contains("SideC")))
                seriesGrid.Columns["SideC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("FileIndex");
            if ((seriesGrid.Columns.Contains("ChannelDisplayNameC")))
                seriesGrid.Columns["ChannelDisplayNameC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("ChName");
            if ((seriesGrid.Columns.Contains("ChannelNameC")))
                seriesGrid.Columns["ChannelNameC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("ChFactoryName");
            if ((seriesGrid.Columns.Contains("DeviceNameC")))
                seriesGrid.Columns["DeviceNameC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("ChDeviceName");
            if ((seriesGrid.Columns.Contains("IDSymbolC")))
                seriesGrid.Columns["IDSymbolC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("ChIDSymbol");
            if ((seriesGrid.Columns.Contains("ManagedC")))
                seriesGrid.Columns["ManagedC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Managed");
            if ((seriesGrid.Columns.Contains("VisibleC")))
                seriesGrid.Columns["VisibleC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Visible");
            if ((seriesGrid.Columns.Contains("AxisIsVisibleC")))
                seriesGrid.Columns["AxisIsVisibleC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("AxisIsVisible");
            if ((seriesGrid.Columns.Contains("MinimumC")))
                seriesGrid.Columns["MinimumC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Minimum_YAxis");
            if ((seriesGrid.Columns.Contains("MaximumC")))
                seriesGrid.Columns["MaximumC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Maximum_YAxis");
            if ((seriesGrid.Columns.Contains("MinimumValueC")))
                seriesGrid.Columns["MinimumValueC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Minimum_Value");
            if ((seriesGrid.Columns.Contains("MaximumValueC")))
                seriesGrid.Columns["MaximumValueC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Maximum_Value");
            // The color column gets an empty header rather than a translated one.
            if ((seriesGrid.Columns.Contains("ColorC")))
                seriesGrid.Columns["ColorC"].HeaderText = "";
            if ((seriesGrid.Columns.Contains("FormatC")))
                seriesGrid.Columns["FormatC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Format");
            if ((seriesGrid.Columns.Contains("FormulaC")))
                seriesGrid.Columns["FormulaC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Formula");
            if ((seriesGrid.Columns.Contains("SamplingRateC")))
                seriesGrid.Columns["SamplingRateC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("SamplingRate");
            if ((seriesGrid.Columns.Contains("SegmentC")))
                seriesGrid.Columns["SegmentC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Segment");
            if ((seriesGrid.Columns.Contains("ThicknessC")))
                seriesGrid.Columns["ThicknessC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Thickness");
            if ((seriesGrid.Columns.Contains("LineTypeC")))
                seriesGrid.Columns["LineTypeC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("LineType");
            if ((seriesGrid.Columns.Contains("UnitC")))
                seriesGrid.Columns["UnitC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Unit");
            if ((seriesGrid.Columns.Contains("Value1C")))
                seriesGrid.Columns["Value1C"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Value_s1");
            if ((seriesGrid.Columns.Contains("DifferenceC")))
                seriesGrid.Columns["DifferenceC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Difference_C1V_C2V");
            if ((seriesGrid.Columns.Contains("AverageBetweenCursorsC")))
                seriesGrid.Columns["AverageBetweenCursorsC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Average_C1V_C2V");
            if ((seriesGrid.Columns.Contains("MinimumBetweenCursorsC")))
                seriesGrid.Columns["MinimumBetweenCursorsC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Minimum_C1V_C2V");
            if ((seriesGrid.Columns.Contains("MaximumBetweenCursorsC")))
                seriesGrid.Columns["MaximumBetweenCursorsC"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Maximum_C1V_C2V");
            if ((seriesGrid.Columns.Contains("Value2C")))
                seriesGrid.Columns["Value2C"].HeaderText = ElneTix.LanguageAndUIStaticClass.Tr("Value_s2");
        }

        /// <summary>
        /// Returns true when every managed, visible side-A channel has a maximum sampling rate
        /// within the time tolerance of the first such channel's rate. It stops at the first
        /// mismatch. If no channel qualifies, it returns true.
        /// </summary>
        public bool AllChannelsHaveTheSameSamplingRate() {
            bool NumeriCampiUguali = true;
            double SamplingRateTemp = 0;
            System.Collections.Generic.Dictionary<string, SimpleSeriesDataClass> MyDictionaryTemp;
            MyDictionaryTemp = SeriesData.GetACopyOfPrivateDictionary();

            foreach (string Key in MyDictionaryTemp.Keys) {
                if ((SeriesData.GetManaged(Key)) && (SeriesData.GetSeriesVisible(Key)) && (SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.SIDE_A)) {
                    // The reference rate is taken from the first qualifying channel whose rate is
                    // not zero. While the reference is still 0, each following channel is taken as
                    // the reference instead of being compared.
                    if (SamplingRateTemp == 0) {
                        SamplingRateTemp = SeriesData.GetMaximumSamplingRate(Key);
                    }
                    else {
                        // For example, with a reference of 100 and a channel at 100.0004, the
                        // channel counts as equal when the tolerance is larger than 0.0004.
                        if (Math.Abs(SamplingRateTemp - SeriesData.GetMaximumSamplingRate(Key)) > ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()) {
                            NumeriCampiUguali = false;
                            break;
                        }
                    }
                }
            }
            return NumeriCampiUguali;
        }

        /// <summary>
        /// Returns false as soon as any channel in the copy is flagged as float, whether or not it
        /// is managed or visible. Returns true when none is flagged or the dictionary is empty.
        /// </summary>
        public bool NoFloatChannel() {
            bool NoVariableTime;

            System.Collections.Generic.Dictionary<string, SimpleSeriesDataClass> MyDictionaryTemp;
            MyDictionaryTemp = SeriesData.GetACopyOfPrivateDictionary();
            foreach (string Key in MyDictionaryTemp.Keys) {
                NoVariableTime = !(SeriesData.GetIsFloat(Key));
                if (NoVariableTime == false) {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Reports the variable-rate flag of whichever channel comes first in the dictionary's
        /// enumeration. Other channels are not checked.
        /// </summary>
        public bool IsSamplingRateVariable() {
            bool SVariabile;

            // An empty series set counts as variable, so callers treat it as unsuitable for
            // constant-rate work.
            if (SeriesData.Count() == 0) {
                return true;
            }

            System.Collections.Generic.Dictionary<string, SimpleSeriesDataClass> MyDictionaryTemp;
            MyDictionaryTemp = SeriesData.GetACopyOfPrivateDictionary();
            foreach (string Key in MyDictionaryTemp.Keys) {
                SVariabile = SeriesData.GetSamplingRateIsVariable(Key);
                return SVariabile;
            }
            return true;
        }

        /// <summary>
        /// Resamples every managed, visible side-A channel onto one uniform time axis at a single
        /// new rate. It returns false only when no such channel has a positive rate. Otherwise it
        /// always refreshes the grid and chart, clears the cursor values and returns true, even if
        /// the resampling step fails.
        /// </summary>
        public bool ConvertToConstantSamplingRate() {
            System.Collections.Generic.Dictionary<string, SimpleSeriesDataClass> MyDictionaryTemp;
            System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel> NewYValues = new System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel>();
            double NewSamplingRate = 1;
            double currentSamplingRate = 0;
            string currentKey = "";
            ElneTix.MemoryBasedChannel NewXValues;
            int XValuesCountTemp;
            System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel> YValues;
            System.Collections.Generic.List<ElneTix.BandClass> MainChartBands;
            System.Collections.Generic.List<ElneTix.BandClass> FurtherChartBands;
            MyDictionaryTemp = SeriesData.GetACopyOfPrivateDictionary();
            // Picks the qualifying channel with the highest maximum sampling rate. Its X values
            // become the reference time axis. A tie keeps the first channel found, because only a
            // strictly greater rate replaces it.
            foreach (string Key in MyDictionaryTemp.Keys) {
                if ((SeriesData.GetManaged(Key)) && (SeriesData.GetSeriesVisible(Key)) && (SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.SIDE_A)) {
                    double helpingVariable = SeriesData.GetMaximumSamplingRate(Key);
                    if (helpingVariable > currentSamplingRate) {
                        currentSamplingRate = helpingVariable;
                        currentKey = Key;
                    }
                }
            }
            // A rate of 0 here means no qualifying channel has a positive rate, so nothing is
            // changed.
            if (currentSamplingRate == 0) {
                return false;
            }

            // The reference channel's X values are copied into a channel sized to that channel's
            // own sample count.
            NewXValues = new ElneTix.MemoryBasedChannel(SeriesData.GetXValuesCount(currentKey));
            NewXValues.SetValues(GetXValuesFromGUID(mainChart, currentKey));

            XValuesCountTemp = SeriesData.GetXValuesCount(currentKey);

            YValues = new System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel>();
            foreach (string key in MyDictionaryTemp.Keys) {
                if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == ElneTix.CommonEnums.SIDE.SIDE_A)) {
                    // Each Y copy is sized to the reference channel's sample count, not its own.
                    // ResampleChannels later reads that many samples from every channel.
                    ElneTix.MemoryBasedChannel yValueItem = new ElneTix.MemoryBasedChannel(XValuesCountTemp);
                    yValueItem.SetValues(GetYValuesFromGUID(mainChart, key));
                    yValueItem.SetEnabled(SeriesData.GetManaged(key));
                    YValues.Add(key, yValueItem);
                    ElneTix.MemoryBasedChannel newYvalues = new ElneTix.MemoryBasedChannel(XValuesCountTemp);
                    NewYValues.Add(key, newYvalues);
                }
            }

            // Band limits of the main chart and the overview chart are copied, with their index,
            // so ResampleChannels can snap them to the new grid. They are written back to the
            // charts afterwards.
            MainChartBands = new System.Collections.Generic.List<ElneTix.BandClass>();
            MainChartBands.Clear();
            for (int i = 0; i <= mainChart.ViewXY.Bands.Count - 1; i++) {
                ElneTix.BandClass b = new ElneTix.BandClass(mainChart.ViewXY.Bands[i].ValueBegin, mainChart.ViewXY.Bands[i].ValueEnd, i);
                MainChartBands.Add(b);
            }
            FurtherChartBands = new System.Collections.Generic.List<ElneTix.BandClass>();
            FurtherChartBands.Clear();
            for (int i = 0; i <= mainChart.ViewXY.Bands.Count - 1; i++) {
                ElneTix.BandClass b = new ElneTix.BandClass(overviewChart.ViewXY.Bands[i].ValueBegin, overviewChart.ViewXY.Bands[i].ValueEnd, i);
                FurtherChartBands.Add(b);
            }

            ElneTix.MemoryBasedChannel DecimatedXValuesTemp = null;
            // A true value of historicallyDefinedPossibleSamplingRate makes ResampleChannels
            // derive the rate from 1000 divided by a whole number, instead of offering the fixed
            // list. Duration[0] gives the time span of the new grid.
            if (ResampleChannels(XValuesCountTemp, Duration[0], currentSamplingRate, true, ref NewSamplingRate, NewXValues, ref DecimatedXValuesTemp, YValues, ref NewYValues, ref MainChartBands, ref FurtherChartBands)) {
                // All qualifying series are cleared before any are rewritten. Once this pass has
                // run, a failure in the next pass leaves the channels that were not yet rewritten
                // empty.
                foreach (string key in MyDictionaryTemp.Keys) {
                    if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == ElneTix.CommonEnums.SIDE.SIDE_A)) {
                        ClearSeriesData(key);
                    }
                }
                foreach (string key in MyDictionaryTemp.Keys) {
                    if ((SeriesData.GetManaged(key)) && (SeriesData.GetSeriesVisible(key)) && (SeriesData.GetSide(key) == ElneTix.CommonEnums.SIDE.SIDE_A)) {
                        // ridefinisco
                        double[] xxvalues = new double[0];
                        // The new time axis is shared by all channels. If either array cannot be
                        // read, a message is shown and the rewrite loop stops, which skips every
                        // remaining channel.
                        if (DecimatedXValuesTemp.GetValues(ref xxvalues) == false) {
                            string[] theValuesTemp = null;
                            ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                            break;
                        }
                        double[] yyvalues = new double[0];
                        if (NewYValues[key].GetValues(ref yyvalues) == false) {
                            string[] theValuesTemp = null;
                            ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                            break;
                        }

                        AddSeriesPoints(key, xxvalues, yyvalues);
                        // After resampling, the minimum, average and maximum rate of each
                        // rewritten channel are all the new rate, and the channel is marked as
                        // constant-rate.
                        SeriesData.SetSamplingRateIsVariable(key, false);
                        SeriesData.SetAverageSamplingRate(key, NewSamplingRate);
                        SeriesData.SetMinimumSamplingRate(key, NewSamplingRate);
                        SeriesData.SetMaximumSamplingRate(key, NewSamplingRate);

                        // riaggiusto le aree
                        if (MainChartBands != null) {
                            for (int i = 0; i < MainChartBands.Count; i++) {
                                ElneTix.BandClass b = MainChartBands[i];
                                mainChart.ViewXY.Bands[b.BandIndex].ValueBegin = b.StartValue;
                                mainChart.ViewXY.Bands[b.BandIndex].ValueEnd = b.EndValue;
                            }
                        }
                        if (FurtherChartBands != null) {
                            for (int i = 0; i < FurtherChartBands.Count; i++) {
                                ElneTix.BandClass b = FurtherChartBands[i];
                                overviewChart.ViewXY.Bands[b.BandIndex].ValueBegin = b.StartValue;
                                overviewChart.ViewXY.Bands[b.BandIndex].ValueEnd = b.EndValue;
                            }
                        }
                    }
                }
            }

            // Runs whether or not the resampling succeeded. It refreshes the grid and regenerates
            // the chart series and axes, then empties the cursor values because they refer to the
            // old sample positions.
            UpdateSeriesDataGrid(true);

            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            Array.Resize(ref cursorValues, 0);
            return true;
        }

        /// <summary>
        /// Builds a uniform time grid from the first reference time for the given duration, and
        /// fills it into DecimatedYValues. For each channel, a grid point takes the original sample
        /// that lies within half a step of it. Grid points with no such sample are filled by
        /// straight-line interpolation between the nearest filled neighbours. YValues carries the
        /// reference times and OldYValues the channel values. Band limits are snapped to the grid
        /// in place. Returns false when the duration is 0, there are no values, or an array step
        /// fails.
        /// </summary>
        private bool ResampleChannels(int nValues, double duration, double currentSamplingRate, bool historicallyDefinedPossibleSamplingRate, ref double NewSamplingRate, ElneTix.MemoryBasedChannel YValues, 
            ref ElneTix.MemoryBasedChannel DecimatedYValues, System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel> OldYValues, ref System.Collections.Generic.Dictionary<string, ElneTix.MemoryBasedChannel> NewYValues, 
            ref System.Collections.Generic.List<ElneTix.BandClass> originalMainChartBands, ref System.Collections.Generic.List<ElneTix.BandClass> originalFurtherChartBands) {

            // verifica correttezza parametri
            if (duration == 0) {
                return false;
            }

            // variabili locali
            double newStepTime;
            double toleranceHalfStepTime;
            int nValuesModified;
            double[] YValuesArray;
            double[,] OldYValuesArray;
            double[,] NewYValuesArray;
            double[] DecimatedYValuesArray;
            double I1V;
            double m;
            int I;
            int I_N;
            bool DecYyNpIndicatoPuntoValido = false;
            int I_S = 0;
            int II_S;

            // si determina il nuovo sample rate
            if (nValues > 0) {
                // Without the historical flag, the rate is chosen from a fixed table: halvings
                // from 200 down to 1.5625, listed from highest to lowest as a semicolon-separated
                // string.
                NewSamplingRate = currentSamplingRate;
                if (!historicallyDefinedPossibleSamplingRate) {
                    double[] SRate = null;
                    System.Array.Resize(ref SRate, 8);
                    SRate[0] = 1.5625;
                    SRate[1] = 3.125;
                    SRate[2] = 6.25;
                    SRate[3] = 12.5;
                    SRate[4] = 25;
                    SRate[5] = 50;
                    SRate[6] = 100;
                    SRate[7] = 200;
                    string miaTerzaStringa = "";
                    for (int i = 7; i >= 0; i = i - 1) {
                        miaTerzaStringa = miaTerzaStringa + CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(SRate[i], ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "; ";
                    }
                    miaTerzaStringa = miaTerzaStringa.Trim();
                    // PickSamplingRate returns the smallest listed rate that is still at least the
                    // current rate.
                    NewSamplingRate = PickSamplingRate(NewSamplingRate, miaTerzaStringa);
                }
                else {
                    // The period in milliseconds is rounded to a whole number, at least 1, and the
                    // rate is rebuilt from it. For example, 300 gives 1000/300 ≈ 3.33, which
                    // rounds to 3, so the new rate is about 333.33. A rate of 3000 gives 0.33,
                    // which rounds to 0 and is raised to 1, so the new rate is 1000.
                    // Convert.ToInt32 rounds halves to even, so 2.5 becomes 2.
                    int tempVariable = Math.Max(1, System.Convert.ToInt32(1000d / currentSamplingRate));
                    NewSamplingRate = 1000d / (double)tempVariable;
                }
            }
            else {
                return false;
            }

            // calcolo valori temporali
            newStepTime = 1d / NewSamplingRate;
            toleranceHalfStepTime = 1d / (NewSamplingRate*2);
            nValuesModified = (int)(duration / newStepTime) + 1;
            double tempoA_Modified_Max = newStepTime * (double)(nValuesModified-1);
            // Floating-point error can push the last grid time just past the duration. Points are
            // dropped until the last grid time is within the duration again.
            while (tempoA_Modified_Max > duration) {
                nValuesModified--;
                tempoA_Modified_Max = newStepTime * (double)(nValuesModified-1);
            }

            // determino i valori del nuovo array delle y e delle x
            YValuesArray = new double[0];
            // The reference times are read as a flat array. Its first element becomes the origin
            // of the new grid.
            if (YValues.GetValues(ref YValuesArray) == false) {
                string[] theValuesTemp = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                return false;
            }

            // The channel values are copied into a matrix of channels by samples, so the
            // resampling loop can handle every channel at the same time index.
            OldYValuesArray = new double[0, 0];
            if (ProjectLibrary.ResizeArray<double>(ref OldYValuesArray, OldYValues.Count, nValues) == false) {
                string[] theValuesTemp = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                return false;
            }
            
            // Each channel must hold at least nValues samples. Row iCanali follows the dictionary's
            // enumeration order, which 511 relies on to write the rows back under the same keys.
            for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                double[] MTemp = new double[0];
                OldYValues.ElementAt(iCanali).Value.GetValues(ref MTemp);
                for (int i = 0; i < nValues; i++) {
                    OldYValuesArray[iCanali, i] = MTemp[i];
                }
            }
            // One row per channel, with one column per new grid point.
            NewYValuesArray = new double[0, 0];
            if (ProjectLibrary.ResizeArray<double>(ref NewYValuesArray, OldYValues.Count, nValuesModified) == false) {
                string[] theValuesTemp = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                return false;
            }

            // Each output channel is replaced with one sized to the new grid. This overwrites what
            // the caller had put in the dictionary for that key.
            foreach (string key in OldYValues.Keys) {
                NewYValues[key] = new ElneTix.MemoryBasedChannel(nValuesModified);
            }
            // The new time axis is returned through DecimatedYValues: grid point i is the first
            // reference time plus i times the step.
            DecimatedYValues = new ElneTix.MemoryBasedChannel(nValuesModified);
            DecimatedYValuesArray = new double[0];
            if (DecimatedYValues.ResizeArray(ref DecimatedYValuesArray) == false) {
                string[] theValuesTemp = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                return false;
            }

            I1V = YValuesArray[0];
            for (int i = 0; i < nValuesModified; i++) {
                DecimatedYValuesArray[i] = I1V + newStepTime * i;
            }

            // Each band limit is snapped to the nearest grid time and capped at the last grid
            // time. For example, with origin 0 and step 0.003, a start of 0.0047 gives 1.57, which
            // rounds to 2, so the start becomes 0.006.
            if (originalMainChartBands != null) {
                for (int iCursore = 0; iCursore < originalMainChartBands.Count; iCursore++) {
                    ElneTix.BandClass myCursor = originalMainChartBands[iCursore];
                    myCursor.StartValue = I1V + Math.Round((myCursor.StartValue - I1V) / newStepTime) * newStepTime;
                    if (myCursor.StartValue > I1V + tempoA_Modified_Max) {
                        myCursor.StartValue = I1V + tempoA_Modified_Max;
                    }
                    myCursor.EndValue = I1V + Math.Round((myCursor.EndValue - I1V) / newStepTime) * newStepTime;
                    if (myCursor.EndValue > I1V + tempoA_Modified_Max) {
                        myCursor.EndValue = I1V + tempoA_Modified_Max;
                    }
                    originalMainChartBands[iCursore] = myCursor;
                }
            }
            if (originalFurtherChartBands != null) {
                for (int iCursore = 0; iCursore < originalFurtherChartBands.Count; iCursore++) {
                    ElneTix.BandClass myCursor = originalFurtherChartBands[iCursore];
                    myCursor.StartValue = I1V + Math.Round((myCursor.StartValue - I1V) / newStepTime) * newStepTime;
                    if (myCursor.StartValue > I1V + tempoA_Modified_Max) {
                        myCursor.StartValue = I1V + tempoA_Modified_Max;
                    }
                    myCursor.EndValue = I1V + Math.Round((myCursor.EndValue - I1V) / newStepTime) * newStepTime;
                    if (myCursor.EndValue > I1V + tempoA_Modified_Max) {
                        myCursor.EndValue = I1V + tempoA_Modified_Max;
                    }
                    originalFurtherChartBands[iCursore] = myCursor;
                }
            }

            // Grid point 0 coincides with the first reference time, so it takes each channel's
            // first original sample unchanged.
            for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                NewYValuesArray[iCanali, 0] = OldYValuesArray[iCanali, 0];
            }

            I_N = 1;
            I = 1;
            II_S = I_N;
            while (true) {
                double yTemp = 0;
                double xTemp = 0;

                // Advances the original index until its time is no more than half a step, plus a
                // 0.00001 slack, before the current grid time. The loop never moves past the last
                // original sample.
                while (I + 1 < YValues.GetArrayLength() && DecimatedYValuesArray[II_S] - toleranceHalfStepTime > YValuesArray[I] + 0.00001) {
                    I++;
                }
                // come prima cosa controllo se il punto successivo di Y possa diventare un punto da considerare già presente in quelli da restituire
                if (YValuesArray[I] < DecimatedYValuesArray[II_S] + toleranceHalfStepTime && DecimatedYValuesArray[II_S] - toleranceHalfStepTime <= YValuesArray[I] + 0.00001) {
                    // Reached when the original sample lies within half a step of the grid time.
                    // Its values are copied to this grid point directly, not interpolated.
                    for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                        NewYValuesArray[iCanali, II_S] = OldYValuesArray[iCanali, I];
                    }

                    // Now that this grid point has a value, the run of empty points before it is
                    // filled by a straight line from grid point I_S-1 to this one.
                    if (DecYyNpIndicatoPuntoValido == true) {
                        DecYyNpIndicatoPuntoValido = false;
                        for (int jj = I_S; jj <= II_S - 1; jj++) {
                            for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                                xTemp = DecimatedYValuesArray[II_S];
                                double x0Temp = DecimatedYValuesArray[I_S - 1];

                                double y1 = NewYValuesArray[iCanali, II_S];
                                double y0 = NewYValuesArray[iCanali, I_S - 1];
                                // Slope and intercept of the line through both filled neighbours.
                                // For example, y0=2 at 0.003 and y1=5 at 0.009 give m=500 and an
                                // intercept of 0.5, so the point at 0.006 gets 3.5.
                                m = (y1 - y0) / (xTemp - x0Temp);
                                yTemp = y0 - x0Temp * m;

                                NewYValuesArray[iCanali, jj] = m * DecimatedYValuesArray[jj] + yTemp; ; // nel mezzo del nuovoIndicatoPunto e del nuovoIndicatoMenosUno
                            }
                        }
                    }

                    // ne riprendo il contatore
                    if (I + 1 < YValues.GetArrayLength()) {
                        // The matched sample is used up, so the next grid point starts looking at
                        // the following original sample, unless this is the last one.
                        I++;
                    }
                }
                else if (DecYyNpIndicatoPuntoValido == false) {
                    // non ho aggiunto un punto 
                    I_S = II_S;
                    // No original sample is near this grid point, so it opens a run of points to
                    // interpolate later. Only the first unmatched point sets I_S, so a run can
                    // cover several grid points.
                    DecYyNpIndicatoPuntoValido = true;
                }

                // Ends once the grid time is within the time tolerance of the last original time,
                // or the next step would pass it.
                if (Math.Abs(DecimatedYValuesArray[II_S] - YValuesArray[YValues.GetArrayLength() - 1]) < ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi() ||
                    DecimatedYValuesArray[II_S] + newStepTime > YValuesArray[YValues.GetArrayLength() - 1]) {
                    if (DecYyNpIndicatoPuntoValido == true) {
                        DecYyNpIndicatoPuntoValido = false;
                        // A run still open at the end is interpolated towards the last original
                        // sample at its own time, not at a grid time. The current grid point then
                        // takes the values of original sample I.
                        for (int jj = I_S; jj <= II_S - 1; jj++) {
                            for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                                xTemp = YValuesArray[YValues.GetArrayLength() - 1];
                                double x0Temp = DecimatedYValuesArray[I_S - 1];

                                double y1 = OldYValuesArray[iCanali, YValues.GetArrayLength() - 1];
                                double y0 = NewYValuesArray[iCanali, I_S - 1];
                                m = (y1 - y0) / (xTemp - x0Temp);
                                yTemp = y0 - x0Temp * m;

                                NewYValuesArray[iCanali, jj] = m * DecimatedYValuesArray[jj] + yTemp; ; // nel mezzo del nuovoIndicatoPunto e del nuovoIndicatoMenosUno
                            }
                        }
                        for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                            NewYValuesArray[iCanali, II_S] = OldYValuesArray[iCanali, I];
                        }
                    }
                    break;
                }
                // The loop has no other bound on II_S, so it relies on the end test above to stop.
                II_S++;
            }
            // alla fine assegno

            if (DecimatedYValues.SetValues(DecimatedYValuesArray) == false) {
                string[] theValuesTemp = null;
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                return false;
            }
            // Each matrix row is written back under the key at the same enumeration position it
            // was read from, into an array sized to the new grid.
            for (int iCanali = 0; iCanali < OldYValues.Count; iCanali++) {
                string key = OldYValues.ElementAt(iCanali).Key;
                double[] myVect = new double[0];
                NewYValues[key].ResizeArray(ref myVect);
                for (int jj = 0; jj < nValuesModified; jj++) {
                    myVect[jj] = NewYValuesArray[iCanali, jj];
                }
                if (NewYValues[key].SetValues(myVect) == false) {
                    string[] theValuesTemp = null;
                    ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, theValuesTemp);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Splits the semicolon-separated rates, which are expected in descending order, and stops
        /// at the first one below campionamentoPlausibile. It returns the entry just before that
        /// one. For example, with the list 200; 100; 50; … and 60, it stops at 50 and returns 100.
        /// </summary>
        private double PickSamplingRate (double campionamentoPlausibile, string stringaSRate) {
            string[] SRatesSTR = null;
            int nSRates = 0;
            // The pattern keeps digits, dots and spaces between separators. The rates are written
            // with "." as the decimal mark.
            MatchRegexValues("[0-9\\. ]*", ";", stringaSRate, ref SRatesSTR, false);
            if (SRatesSTR != null) {
                nSRates = 0;
                for (; nSRates < SRatesSTR.Length; nSRates++) {
                    // Each entry is parsed with the current culture's number format.
                    if ((double.Parse(SRatesSTR[nSRates]) - campionamentoPlausibile) < 0) {
                        break;
                    }
                }
            }
            return double.Parse(SRatesSTR[nSRates - 1]);
        }
    }

}
