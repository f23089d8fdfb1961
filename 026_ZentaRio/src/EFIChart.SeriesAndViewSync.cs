/*
 * Keeps the main chart, the overview chart and their cursors in step while series are added,
 * removed or shifted in time. Adding a series registers its parameters in SeriesData, builds a Y
 * axis and line series on the main chart, fills the points, then clones the series into the
 * overview chart, removing whatever earlier steps created when a later one fails. Series edits sit
 * between SuperPreSeriesChange and SuperPostSeriesChange, which suspend and then restore cursor
 * handlers, the background updater flag, X-range events and chart updates, so callers must pair
 * them. The overview band and its two event markers mirror the main chart's X range in both
 * directions, and cursor events on either chart refresh readouts and sync positions.
 */
namespace ZentaRio
{
    using Arction.WinForms.Charting;
    using Arction.WinForms.Charting.Axes;
    using Arction.WinForms.Charting.EventMarkers;
    using Arction.WinForms.Charting.SeriesXY;
    using Arction.WinForms.Charting.Views.ViewXY;
    using ElneTix;
    using CalneZa;
    using ECTSCLibrary2;
    using Microsoft.VisualBasic;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class EFIChart : UserControl
    {
        /// <summary>
        /// Shifts both log parts so the main part's start date becomes X zero, switches both X axes
        /// to time values, and moves the cursors by the same amount so they stay on the same
        /// samples.
        /// </summary>
        public void OffsetTimeFromDateToSecondsForAllParts()
        {
            // Charts and all four cursors stay hidden while the data is shifted; visibility comes
            // back at the end, and Cursor2 and FourthCursor return only when ActiveCursorCount is
            // 2.
            base.Cursor = Cursors.WaitCursor;
            this.mainChart.Visible = false;
            this.overviewChart.Visible = false;
            this.BeginPrimaryChartUpdate();
            this.BeginSecondaryChartUpdate();
            this.primaryCursor.Visible = false;
            this.secondaryCursor.Visible = false;
            this.Cursor2.Visible = false;
            this.FourthCursor.Visible = false;
            // Both X axes switch to time values, but automatic label formatting is turned on only
            // in oscilloscope mode.
            this.mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.Time;
            if (this.chartControlMode == ChartMode.OSCILLOSCOPEMODE)
            {
                this.mainChart.ViewXY.XAxes[0].AutoFormatLabels = true;
            }
            this.overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.Time;
            if (this.chartControlMode == ChartMode.OSCILLOSCOPEMODE)
            {
                this.overviewChart.ViewXY.XAxes[0].AutoFormatLabels = true;
            }
            // The offset is the negated axis value of the main part's start date, so adding it
            // moves that start to zero. If the start maps to 1000, offset is -1000 and a sample at
            // 1005 lands at 5.
            double offset = -this.overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(this.mainLogPart.DataInizioParte);
            try
            {
                // The BACK part is always shifted, and the FRONT part only when two charts are
                // loaded.
                this.OffsettaGrafico(offset, CommonEnums.SIDE.BACK);
                if (this.ChartCount == 2)
                {
                    this.OffsettaGrafico(offset, CommonEnums.SIDE.FRONT);
                }
            }
            catch (Exception ex1)
            {
                // After any failure the offset drops to zero, so the cursor adjustments below
                // leave cursor positions as they were.
                CommonModuleAC.SuperDebugPrint(ex1.Message);
                offset = 0.0;
            }
            // The view is reset to the recorded X extents before the cursors are moved.
            this.ResetFullView(this.ChartCount == 2);
            // Cursors keep their position relative to the data by moving with the same offset. A
            // cursor at 1005 with offset -1000 ends at 5.
            this.primaryCursor.ValueAtXAxis += offset;
            this.Cursor2.ValueAtXAxis += offset;
            // The secondary cursors are not offset on their own; they copy the primary positions,
            // so each pair always ends at the same X.
            this.secondaryCursor.ValueAtXAxis = this.primaryCursor.ValueAtXAxis;
            this.FourthCursor.ValueAtXAxis = this.Cursor2.ValueAtXAxis;
            this.primaryCursor.Visible = true;
            this.secondaryCursor.Visible = true;
            if (this.ActiveCursorCount == 2)
            {
                this.Cursor2.Visible = true;
                this.FourthCursor.Visible = true;
            }
            // Readouts are refreshed before the End update calls that pair with the Begin calls at
            // the top.
            this.RefreshCursorValues(-1);
            this.EndPrimaryChartUpdate();
            this.mainChart.Visible = true;
            this.EndSecondaryChartUpdate();
            this.overviewChart.Visible = true;
            base.Cursor = Cursors.Default;
            // A second reset runs once the charts are visible again, this time picking the
            // two-part range from GetSideCount rather than ChartCount.
            this.ResetFullView(this.GetSideCount() == 2);
        }

        private void ReservedHook()
        {
        }

        /// <summary>
        /// Packs every per-channel setting into one SimpleSeriesDataClass record, together with the
        /// X extents and point count derived from xValues, then hands the record and the raw arrays
        /// to AddSeriesToCharts. Returns false after showing a message if anything throws.
        /// </summary>
        private bool AddSeries(string seriesGuid, double[] xValues, double[] yValues, double xOffset,
            int channelIndex, CommonEnums.SIDE side, int yAxisPosition, string axisTitle, string displayName,
            string deviceName, string idSymbol, string axisUnit, string format, int efiId,
            int size, double gain1, double offset1, double gain2, double offset2,
            double gain3, double offset3, bool signed, bool isFloat, double axisMinimum,
            double axisMaximum, double minimumValue, double maximumValue, bool variableSamplingRate, double averageSamplingRate,
            double minimumSamplingRate, double frequency, int lineWidth, int lineType, bool managed,
            bool seriesVisible, bool axisVisible, Color seriesColor, string formula = "", double currentValue1 = 0,
            int currentValue1XIndex = 0, double currentValue2 = 0, int currentValue2XIndex = 0, double minimumBetweenCursors = 0, int minimumBetweenCursorsIndex = 0,
            double maximumBetweenCursors = 0, int maximumBetweenCursorsIndex = 0, double averageBetweenCursors = 0, double differenceBetweenCursors = 0)
        {
            // MaxFrequency is a shared static high-water mark: it is only ever raised here, never
            // lowered, so it holds the highest frequency of any series added so far.
            if (frequency > TimeAndFrequencyStaticClass.MaxFrequency)
            {
                TimeAndFrequencyStaticClass.MaxFrequency = frequency;
            }
            try
            {
                // firstX and lastX are the first and last X entries plus xOffset, not the minimum
                // and maximum; both stay 0 for an empty array. With xValues {2, 4, 9} and xOffset
                // 10 they become 12 and 19.
                double firstX = 0.0;
                double lastX = 0.0;
                if (xValues.Length > 0)
                {
                    firstX = xValues[0] + xOffset;
                }
                if (xValues.Length > 0)
                {
                    lastX = xValues[xValues.Length - 1] + xOffset;
                }
                // The record stores xValues.Length as the point count, next to the offset extents
                // computed above.
                SimpleSeriesDataClass seriesParams = new SimpleSeriesDataClass(channelIndex,
                                                                               side,
                                                                               yAxisPosition,
                                                                               axisTitle,
                                                                               displayName,
                                                                               deviceName,
                                                                               idSymbol,
                                                                               axisUnit,
                                                                               format,
                                                                               efiId,
                                                                               size,
                                                                               gain1,
                                                                               offset1,
                                                                               gain2,
                                                                               offset2,
                                                                               gain3,
                                                                               offset3,
                                                                               signed,
                                                                               isFloat,
                                                                               axisMinimum,
                                                                               axisMaximum,
                                                                               minimumValue,
                                                                               maximumValue,
                                                                               variableSamplingRate,
                                                                               averageSamplingRate,
                                                                               minimumSamplingRate,
                                                                               frequency,
                                                                               firstX,
                                                                               lastX,
                                                                               xValues.Length,
                                                                               lineWidth,
                                                                               lineType,
                                                                               managed,
                                                                               seriesVisible,
                                                                               axisVisible,
                                                                               seriesColor,
                                                                               formula,
                                                                               currentValue1,
                                                                               currentValue1XIndex,
                                                                               currentValue2,
                                                                               currentValue2XIndex,
                                                                               minimumBetweenCursors,
                                                                               minimumBetweenCursorsIndex,
                                                                               maximumBetweenCursors,
                                                                               maximumBetweenCursorsIndex,
                                                                               averageBetweenCursors,
                                                                               differenceBetweenCursors);
                return this.AddSeriesToCharts(side, seriesGuid, xValues, yValues, xOffset, seriesParams, axisTitle, axisUnit, axisMinimum, axisMaximum, seriesColor, lineWidth, yAxisPosition); 
            }
            catch (Exception ex1)
            {
                // A null xValues throws at its Length check and ends up here as well, so the
                // caller sees false instead of an exception.
                CommonModuleAC.SuperDebugPrint(ex1.Message);
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                return false;
            }
        }

        /// <summary>
        /// Adds one series in a fixed order: register its data, create the main Y axis, create the
        /// main line series, load the points, style it, create the overview Y axis, then clone into
        /// the overview. When a step fails, everything the earlier steps created is removed in
        /// reverse order and false is returned, so a failed add leaves no partial series behind.
        /// </summary>
        private bool AddSeriesToCharts(CommonEnums.SIDE side, string seriesGuid, double[] DataBase, double[] DataVert, double xOffset, SimpleSeriesDataClass seriesParams, string axisTitle, string axisUnit, double axisMinimum, double axisMaximum, Color seriesColor, int lineWidth, int yAxisPosition)
        {
            AxisY axisOnPositionY;
            AxisY yAxis;
            try
            {
                // When registering fails, nothing else has been created yet, so this branch only
                // reports the error and returns.
                this.SeriesData.Add(seriesParams, seriesGuid);
            }
            catch (Exception)
            {
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                return false;
            }
            try
            {
                // The main chart's axis goes at yAxisPosition, while the overview axis further
                // down always uses position 0.
                axisOnPositionY = this.CreateStyledAxisY(this.mainChart, axisMinimum, axisMaximum, axisTitle, axisUnit, seriesColor, yAxisPosition, false, true);
            }
            catch (Exception)
            {
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                this.SeriesData.Remove(seriesGuid);
                return false;
            }
            try
            {
                // The line type is read back from the stored record by GUID, so it matches what
                // SeriesData holds for this series.
                int lineType = Convert.ToInt32(this.SeriesData.GetLineType(seriesGuid));
                this.CreateSeries(seriesGuid, axisOnPositionY, lineType);
            }
            catch (Exception)
            {
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                this.RemoveSeriesFromChart(mainChart, seriesGuid);
                this.mainChart.ViewXY.YAxes.Remove(axisOnPositionY);
                this.SeriesData.Remove(seriesGuid);
                return false;
            }
            // Y values are passed before X values here. A false result gets the same rollback as
            // the exceptions around it, but without a message box.
            if (!this.SetFilteredSeriesPoints(seriesGuid, DataVert, DataBase, xOffset, side))
            {
                this.RemoveSeriesFromChart(mainChart, seriesGuid);
                this.mainChart.ViewXY.YAxes.Remove(axisOnPositionY);
                this.SeriesData.Remove(seriesGuid);
                return false;
            }
            // Styling runs only after the points are loaded, and it sits outside the try blocks.
            this.ApplySeriesStyle(seriesGuid, axisTitle, seriesColor, lineWidth, false);
            try
            {
                // The overview axis is built from the same limits, title, unit and colour as the
                // main axis.
                yAxis = this.CreateStyledAxisY(this.overviewChart, axisMinimum, axisMaximum, axisTitle, axisUnit, seriesColor, 0, false, false);
            }
            catch (Exception)
            {
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                this.RemoveSeriesFromChart(mainChart, seriesGuid);
                this.mainChart.ViewXY.YAxes.Remove(axisOnPositionY);
                this.SeriesData.Remove(seriesGuid);
                return false;
            }
            try
            {
                // This is the only failure path that also cleans up the overview chart, because
                // only here has an overview axis already been created.
                this.ClonedSeriesToZoomChartOnCurrentZoomXAxis(seriesGuid, yAxis, false);
            }
            catch (Exception ex1)
            {
                CommonModuleAC.SuperDebugPrint(ex1.Message);
                string[] arrayFilterValues = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 0x33, arrayFilterValues);
                this.RemoveSeriesFromChart(overviewChart, seriesGuid);
                this.overviewChart.ViewXY.YAxes.Remove(yAxis);
                this.RemoveSeriesFromChart(mainChart, seriesGuid);
                this.mainChart.ViewXY.YAxes.Remove(axisOnPositionY);
                this.SeriesData.Remove(seriesGuid);
                return false;
            }
            return true;
        }


        /// <summary>
        /// Sets every view to the full X extent of the loaded data. With TwoCharts it takes the
        /// union of both parts: XMinimums {0, -2} and XMaximums {10, 8} give -2 to 10. Otherwise it
        /// uses part 0 only. The range goes to the main chart, the zoom chart, the overview band
        /// and the zoom history, and then the range-changed event is raised.
        /// </summary>
        public void ResetFullView(bool TwoCharts)
        {
            // These starting values are always overwritten by one of the branches below.
            double minimum = double.MaxValue;
            double maximum = double.MinValue;
            if (TwoCharts)
            {
                if (this.XMinimums[0] < this.XMinimums[1])
                {
                    minimum = this.XMinimums[0];
                }
                else
                {
                    minimum = this.XMinimums[1];
                }
                if (this.XMaximums[0] > this.XMaximums[1])
                {
                    maximum = this.XMaximums[0];
                }
                else
                {
                    maximum = this.XMaximums[1];
                }
            }
            else
            {
                minimum = this.XMinimums[0];
                maximum = this.XMaximums[0];
            }
            this.PerformProgrammaticMainChartXRange(minimum, maximum);
            this.PerformProgrammaticZoomChartXRange(minimum, maximum);
            this.SyncOverviewBand(minimum, maximum);
            this.ZoomHandler.Reset(minimum, maximum);
            this.RaiseXRangeChanged();
        }

        /// <summary>
        /// Opens a series edit: marks the background updater inactive, detaches every primary and
        /// secondary cursor handler, hides the charts unless chartsRemainVisible is true, begins
        /// updates on both charts and disables X-range events. Every call must be matched by
        /// SuperPostSeriesChange, which undoes all of this.
        /// </summary>
        public void SuperPreSeriesChange(bool chartsRemainVisible)
        {
            this.backgroundValuesUpdater_is_active = false;
            this.SetPrimaryCursor0PositionEnabled(false);
            this.SetPrimaryCursor0MouseDownEnabled(false);
            this.SetPrimaryCursor0MouseUpEnabled(false);
            this.SetPrimaryCursor1PositionEnabled(false);
            this.SetPrimaryCursor1MouseDownEnabled(false);
            this.SetPrimaryCursor1MouseUpEnabled(false);
            this.SetSecondaryCursor0PositionEnabled(false);
            this.SetSecondaryCursor0MouseClickEnabled(false);
            this.SetSecondaryCursor1PositionEnabled(false);
            this.SetSecondaryCursor1MouseClickEnabled(false);
            this.mainChart.Visible = chartsRemainVisible;
            this.overviewChart.Visible = chartsRemainVisible;
            this.ResetPendingIndices();
            this.BeginSecondaryChartUpdate();
            this.BeginPrimaryChartUpdate();
            // X-range events stay off while series are edited, so range changes during the edit do
            // not reach the range handlers.
            this.SetXAxisRangeChangedEnabled(false);
        }

        /// <summary>
        /// Clears one group between a Pre call that hides the charts and the matching Post call.
        /// </summary>
        private void ClearGroupWithSeriesChange(CommonEnums.SIDE side, string GUID)
        {
            this.SuperPreSeriesChange(false);
            this.ClearSeriesGroup(side, GUID);
            this.SuperPostSeriesChange();
        }

        /// <summary>
        /// Closes a series edit. The charts always become visible again, whatever was passed to the
        /// Pre call. Secondary cursor handlers are re-enabled only outside oscilloscope mode, so in
        /// that mode they stay off after the edit. SeriesCount is recounted from SeriesData, and
        /// the active series goes back to index 0.
        /// </summary>
        public void SuperPostSeriesChange()
        {
            this.SeriesData.ResetTemporarySeriesIndexes();
            this.SetSegmentCount_WithoutUpdate(true);
            this.SizeChanged_Code();
            this.RefreshCursorValues(-1);
            this.SetXAxisRangeChangedEnabled(true);
            this.overviewChart.Visible = true;
            this.mainChart.Visible = true;
            this.EndSecondaryChartUpdate();
            this.EndPrimaryChartUpdate();
            this.backgroundValuesUpdater_is_active = true;
            this.SetPrimaryCursor0PositionEnabled(true);
            this.SetPrimaryCursor0MouseDownEnabled(true);
            this.SetPrimaryCursor0MouseUpEnabled(true);
            this.SetPrimaryCursor1PositionEnabled(true);
            this.SetPrimaryCursor1MouseDownEnabled(true);
            this.SetPrimaryCursor1MouseUpEnabled(true);
            if (this.chartControlMode != ChartMode.OSCILLOSCOPEMODE)
            {
                this.SetSecondaryCursor0PositionEnabled(true);
                this.SetSecondaryCursor0MouseClickEnabled(true);
                this.SetSecondaryCursor1PositionEnabled(true);
                this.SetSecondaryCursor1MouseClickEnabled(true);
            }
            this.SeriesCount = this.SeriesData.Count();
            this.ActiveSeriesIndex = 0;
        }

        /// <summary>
        /// True only when every loaded part has its time flag set. With one chart the compared part
        /// is not read, and any ChartCount other than 1 or 2, such as 0, gives false.
        /// </summary>
        public bool ChartControlTimeFlag()
        {
            if (this.ChartCount == 1)
            {
                return this.mainLogPart.timeFlag;
            }
            return ((this.ChartCount == 2) && (this.mainLogPart.timeFlag && this.comparedLogPart.timeFlag));
        }

        /// <summary>
        /// Removes every series that belongs to the given side or has the given GUID, along with
        /// its axes, grid row and data record. It then removes the side's bands, extra line-series
        /// cursors and annotations from both charts, and resets the duration, series count and
        /// selection indexes.
        /// </summary>
        public void ClearSeriesGroup(CommonEnums.SIDE side, string GUID)
        {
            bool bandRemoved;
            // The loop walks a copy of the keys, so removing entries from SeriesData inside it
            // does not break the enumeration.
            foreach (string seriesGuid in this.SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if ((SeriesData.GetSide(seriesGuid) == side) || (seriesGuid == GUID))
                {
                    // The range handler is detached before a main-chart axis is removed; overview
                    // axes are removed without this step.
                    int axisIndex = this.GetAssignedYAxisIndex(mainChart, seriesGuid);
                    if (axisIndex >= 0)
                    {
                        ((AxisBase)this.mainChart.ViewXY.YAxes[axisIndex]).RangeChanged -= new AxisBase.RangeChangedEventHandler(this.OnYAxisRangeChanged);
                        this.mainChart.ViewXY.YAxes.RemoveAt(axisIndex);
                    }
                    this.RemoveSeriesFromChart(mainChart, seriesGuid);
                    int overviewAxisIndex = this.GetAssignedYAxisIndex(this.overviewChart, seriesGuid);
                    if (overviewAxisIndex >= 0)
                    {
                        this.overviewChart.ViewXY.YAxes.RemoveAt(overviewAxisIndex);
                    }
                    this.RemoveSeriesFromChart(this.overviewChart, seriesGuid);
                    // A missing grid row gives -1 and is skipped.
                    int rowIndex = this.GetDataGridRowIndexFromGUID(seriesGuid);
                    if (rowIndex > -1)
                    {
                        this.seriesGrid.Rows.RemoveAt(rowIndex);
                    }
                    this.SeriesData.Remove(seriesGuid);
                }
            }
            // After each RemoveAt the scan starts over from index 0, so shifted indexes never skip
            // a band; the loop ends once a full pass removes nothing. Every band's Tag must unbox
            // to a SIDE value for the cast to work.
            do
            {
                bandRemoved = false;
                for (int i = 0; i < this.mainChart.ViewXY.Bands.Count; i++)
                {
                    if (((CommonEnums.SIDE)((MouseObject)this.mainChart.ViewXY.Bands[i]).Tag) == side)
                    {
                        this.mainChart.ViewXY.Bands.RemoveAt(i);
                        bandRemoved = true;
                        break;
                    }
                }
            } while (bandRemoved);
            do
            {
                bandRemoved = false;
                for (int j = 0; j < this.overviewChart.ViewXY.Bands.Count; j++)
                {
                    if (((CommonEnums.SIDE)((MouseObject)this.overviewChart.ViewXY.Bands[j]).Tag) == side)
                    {
                        this.overviewChart.ViewXY.Bands.RemoveAt(j);
                        bandRemoved = true;
                        break;
                    }
                }
            } while (bandRemoved);
            this.SeriesCount = this.SeriesData.Count();
            // Duration is indexed by side only for BACK and FRONT; any other side leaves it alone.
            if ((side == CommonEnums.SIDE.BACK) || (side == CommonEnums.SIDE.FRONT))
            {
                this.Duration[(int)side] = 0.0;
            }
            this.ActiveSeriesIndex = 0;
            this.highlightedRowIndex = 0;
            // The loop runs backwards and stops at index 2, so the first two line-series cursors
            // are never removed, and removals do not shift the indexes still to be visited.
            for (int k = this.mainChart.ViewXY.LineSeriesCursors.Count - 1; k >= 2; k--)
            {
                if (((CommonEnums.SIDE)((MouseObject)this.mainChart.ViewXY.LineSeriesCursors[k]).Tag) == side)
                {
                    this.mainChart.ViewXY.LineSeriesCursors.RemoveAt(k);
                }
            }
            for (int m = this.overviewChart.ViewXY.LineSeriesCursors.Count - 1; m >= 2; m--)
            {
                if (((CommonEnums.SIDE)((MouseObject)this.overviewChart.ViewXY.LineSeriesCursors[m]).Tag) == side)
                {
                    this.overviewChart.ViewXY.LineSeriesCursors.RemoveAt(m);
                }
            }
            // Annotations are checked down to index 1, so the annotation at index 0 is always
            // kept.
            for (int n = this.mainChart.ViewXY.Annotations.Count - 1; n >= 1; n--)
            {
                if (((CommonEnums.SIDE)((MouseObject)this.mainChart.ViewXY.Annotations[n]).Tag) == side)
                {
                    this.mainChart.ViewXY.Annotations.RemoveAt(n);
                }
            }
            // Both charts are fully repainted once, after all removals are done.
            this.mainChart.FullRepaint();
            this.overviewChart.FullRepaint();
        }

        private void OnBandResized(object sender, BandResizedByMouseEventArgs e)
        {
        }

        private void OnChartMouseEvent(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Applies a band drag on the overview to the main chart's X axis. The ends are ordered
        /// first, because the begin value can be past the end: begin 40 and end 10 give a range of
        /// 10 to 40. Nothing happens when the range already matches. X-range events are off during
        /// the change so the update does not trigger the range handlers.
        /// </summary>
        private void OnBandValuesChanged(object sender, ValuesChangedEventArgs e)
        {
            LightningChartUltimate main = this.mainChart;
            LightningChartUltimate overview = this.overviewChart;
            double NewBeginValue = e.NewBeginValue;
            double NewEndValue = e.NewEndValue;
            if (main != null)
            {
                if ((main.ViewXY.XAxes[0].Minimum != Math.Min(NewBeginValue, NewEndValue)) || (main.ViewXY.XAxes[0].Maximum != Math.Max(NewBeginValue, NewEndValue)))
                {
                    this.SetXAxisRangeChangedEnabled(false);
                    main.BeginUpdate();
                    main.ViewXY.XAxes[0].SetRange(Math.Min(NewBeginValue, NewEndValue), Math.Max(NewBeginValue, NewEndValue));
                    // When any marker exists, the first two are assumed to be the begin and end
                    // markers. They take the raw, unordered band values, and their labels are
                    // rounded to whole numbers, so 12.4 shows as 12.
                    if (overview.ViewXY.ChartEventMarkers.Count > 0)
                    {
                        overview.ViewXY.ChartEventMarkers[0].XValue = NewBeginValue;
                        overview.ViewXY.ChartEventMarkers[1].XValue = NewEndValue;
                        overview.ViewXY.ChartEventMarkers[0].Label.Text = NewBeginValue.ToString("0");
                        overview.ViewXY.ChartEventMarkers[1].Label.Text = NewEndValue.ToString("0");
                    }
                    main.EndUpdate();
                    this.SetXAxisRangeChangedEnabled(true);
                }
            }
        }

        /// <summary>
        /// Moves the overview band to a new zoom-chart range. CancelRendering is set on the event,
        /// and X-range events are off while the band moves.
        /// </summary>
        private void OnZoomRangeChanged(object sender, RangeChangedEventArgs e)
        {
            e.CancelRendering = true;
            if (this.overviewChart != null)
            {
                this.SetXAxisRangeChangedEnabled(false);
                this.SyncOverviewBand(e.NewMin, e.NewMax);
                this.SetXAxisRangeChangedEnabled(true);
            }
        }

        /// <summary>
        /// Moves the overview band and its two markers to NewMin and NewMax. The band's
        /// ValuesChanged handler is detached during the write and attached again afterwards, so
        /// this programmatic move does not run OnBandValuesChanged and push the range back to the
        /// main chart. Once a band exists, markers 0 and 1 are assumed to exist too.
        /// </summary>
        private void SyncOverviewBand(double NewMin, double NewMax)
        {
            LightningChartUltimate overview = this.overviewChart;
            if ((overview != null) && (overview.ViewXY.Bands.Count > 0))
            {
                this.overviewChart.ViewXY.Bands[0].ValuesChanged -= new Band.ValuesChangedEventHandler(this.OnBandValuesChanged);
                overview.BeginUpdate();
                overview.ViewXY.Bands[0].ValueBegin = NewMin;
                overview.ViewXY.Bands[0].ValueEnd = NewMax;
                overview.ViewXY.ChartEventMarkers[0].XValue = NewMin;
                overview.ViewXY.ChartEventMarkers[0].Label.Text = NewMin.ToString("0");
                overview.ViewXY.ChartEventMarkers[1].XValue = NewMax;
                overview.ViewXY.ChartEventMarkers[1].Label.Text = NewMax.ToString("0");
                overview.EndUpdate();
                this.overviewChart.ViewXY.Bands[0].ValuesChanged += new Band.ValuesChangedEventHandler(this.OnBandValuesChanged);
            }
        }

        /// <summary>
        /// When a marker is released, the matching band edge moves to it: marker 0 sets the band's
        /// begin, marker 1 sets its end. ResetLocation is then called on the marker that was
        /// released.
        /// </summary>
        private void OnOverviewMarkerMouseUp(object sender, MouseEventArgs e)
        {
            LightningChartUltimate overview = this.overviewChart;
            if ((overview != null) && (overview.ViewXY.Bands.Count > 0))
            {
                overview.BeginUpdate();
                if (object.ReferenceEquals(sender, overview.ViewXY.ChartEventMarkers[0]))
                {
                    overview.ViewXY.Bands[0].ValueBegin = ((ChartEventMarker)sender).XValue;
                }
                else if (object.ReferenceEquals(sender, overview.ViewXY.ChartEventMarkers[1]))
                {
                    overview.ViewXY.Bands[0].ValueEnd = ((ChartEventMarker)sender).XValue;
                }
                ((ChartEventMarker)sender).ResetLocation();
                overview.EndUpdate();
            }
        }

        /// <summary>
        /// Skipped while IsChangingCursor is set. Otherwise rendering of this event is cancelled,
        /// and the refresh and sync below run instead.
        /// </summary>
        private void OnMainPositionChanged(object sender, PositionChangedEventArgs e)
        {
            if (!this.IsChangingCursor)
            {
                e.CancelRendering = true;
                this.ApplyMainViewSync();
            }
        }

        /// <summary>
        /// Refreshes readouts for cursor index 0 between update calls, then syncs the cursor
        /// positions.
        /// </summary>
        private void ApplyMainViewSync()
        {
            this.BeginPrimaryChartUpdate();
            this.RefreshCursorValues(0);
            this.EndPrimaryChartUpdate();
            this.SyncCursorPositions();
        }

        /// <summary>
        /// Mouse down and mouse up on the first cursor both record index 0 as the last cursor used.
        /// </summary>
        private void OnMainChartMouseDownFirst(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(0);
        }

        private void OnMainChartMouseUpFirst(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(0);
        }

        private void OnZoomPositionChanged(object sender, PositionChangedEventArgs e)
        {
            if (!this.IsChangingCursor)
            {
                e.CancelRendering = true;
                this.ApplyZoomViewSync();
            }
        }

        /// <summary>
        /// Same as the main-view sync, but it refreshes readouts for cursor index 1.
        /// </summary>
        private void ApplyZoomViewSync()
        {
            this.BeginPrimaryChartUpdate();
            this.RefreshCursorValues(1);
            this.EndPrimaryChartUpdate();
            this.SyncCursorPositions();
        }

        /// <summary>
        /// Mouse down and mouse up on the second cursor both record index 1 as the last cursor
        /// used.
        /// </summary>
        private void OnMainChartMouseDownSecond(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(1);
        }

        private void OnMainChartMouseUpSecond(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(1);
        }

        /// <summary>
        /// Cancels rendering of this event and pulls positions from the secondary cursors for index
        /// 0; the handler for the second cursor does the same with index 1.
        /// </summary>
        private void OnPrimaryCursorMovedFirst(object sender, PositionChangedEventArgs e)
        {
            e.CancelRendering = true;
            this.PullCursorsFromSecondary(0);
        }

        private void OnSecondaryMouseClickFirst(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(0);
        }

        private void OnPrimaryCursorMovedSecond(object sender, PositionChangedEventArgs e)
        {
            e.CancelRendering = true;
            this.PullCursorsFromSecondary(1);
        }

        private void OnSecondaryMouseClickSecond(object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(1);
        }

        /// <summary>
        /// Turns the stored CursorPixelX pixel coordinate into a main-chart X axis value by passing
        /// a one-element array to CoordsToValues.
        /// </summary>
        private double GetCursorXValue()
        {
            int[] CoordListX = new int[] { this.CursorPixelX };
            double[] output;
            this.mainChart.ViewXY.XAxes[0].CoordsToValues(CoordListX, out output, true);
            return output[0];
        }

        /// <summary>
        /// Pans the main X axis just far enough to bring value to the nearest edge, keeping the
        /// width the same. With a range of 10 to 20, a value of 5 gives a shift of -5 and a range
        /// of 5 to 15, and a value of 25 gives 15 to 25. The pan is saved as a zoom step and
        /// announced only when the zoom history holds exactly one entry. Returns true only if the
        /// axis moved.
        /// </summary>
        private bool ScrollXAxisToValue(double value)
        {
            if (value < this.mainChart.ViewXY.XAxes[0].Minimum)
            {
                double shift = value - this.mainChart.ViewXY.XAxes[0].Minimum;
                this.mainChart.ViewXY.XAxes[0].Minimum += shift;
                this.mainChart.ViewXY.XAxes[0].Maximum += shift;
                if (this.ZoomHandler.GetZoomCount() == 1)
                {
                    this.ZoomHandler.AddZoom(this.mainChart.ViewXY.XAxes[0].Minimum, this.mainChart.ViewXY.XAxes[0].Maximum);
                    this.RaiseXRangeChanged();
                }
                return true;
            }
            if (value > this.mainChart.ViewXY.XAxes[0].Maximum)
            {
                double shift = value - this.mainChart.ViewXY.XAxes[0].Maximum;
                this.mainChart.ViewXY.XAxes[0].Minimum += shift;
                this.mainChart.ViewXY.XAxes[0].Maximum += shift;
                if (this.ZoomHandler.GetZoomCount() == 1)
                {
                    this.ZoomHandler.AddZoom(this.mainChart.ViewXY.XAxes[0].Minimum, this.mainChart.ViewXY.XAxes[0].Maximum); 
                    this.RaiseXRangeChanged();
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Finds the longest name and the longest unit among visible series; hidden series are
        /// ignored, and both stay 0 when none are visible. Names "RPM" and "Throttle" give a
        /// MaxNameLength of 8.
        /// </summary>
        private void UpdateMaxLabelLengths()
        {
            this.MaxNameLength = 0;
            this.MaxUnitLength = 0;
            foreach (string seriesGuid in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetSeriesVisible(seriesGuid))
                {
                    string displayName = this.SeriesData.GetChannelDisplayName(seriesGuid);
                    // An empty display name falls back to the factory name for the length count.
                    if (displayName == "")
                    {
                        displayName = this.SeriesData.GetChannelFactoryName(seriesGuid);
                    }
                    int length = displayName.Length;
                    if (length > this.MaxNameLength)
                    {
                        this.MaxNameLength = length;
                    }
                    int unitLength = this.SeriesData.GetUnit(seriesGuid).Length;
                    if (unitLength > this.MaxUnitLength)
                    {
                        this.MaxUnitLength = unitLength;
                    }
                }
            }
            // The cursor value array is shrunk to length zero once the lengths are recalculated.
            Array.Resize<double>(ref this.cursorValues, 0);
        }
    }
}
