/*
 * Connects the series grid to the per-series settings in SeriesData and to the two charts,
 * mainChart and overviewChart. Single cell edits arrive through OnSeriesGridCellValueChanged and
 * ApplyGridCellEdit. Multi-row edits go through ApplyGridChangesToSeries, which first writes the
 * value into every visible row and then pushes that column's setting into SeriesData. Each row is
 * keyed by the string in its GUIDC cell, and chart visibility, Y ranges, segments, thickness, line
 * types and formats are then regenerated from SeriesData. Batch and menu actions bracket their
 * work with LockSeriesDataGridEvents and Begin/End chart update pairs, and close by restoring the
 * sort order and the quick-grid selection. Constant lines sit between axis segments: dragging one
 * resizes the two segments it separates, and their values are recomputed after a layout change or
 * a Y range change.
 */
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Views.ViewXY;
using ElneTix;
using CalneZa;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
namespace ZentaRio
{
    public partial class EFIChart : UserControl
    {
        /// <summary>
        /// Applies one value to one column across several rows. An empty list returns before
        /// anything is locked. Rows hidden in the grid are skipped, both when the cell is written
        /// and when the setting is applied. Grid events stay locked for the whole call, so writing
        /// the cells does not run ApplyGridCellEdit once per row; each case reads the values back
        /// from the cells instead. If the column name matches no case, only the cells are written
        /// and the common refresh at the end runs.
        /// </summary>
        private void ApplyGridChangesToSeries(List<int> rowIndices, string columnName, object value)
        {
            if (rowIndices.Count == 0)
            {
                return;
            }
            LockSeriesDataGridEvents(true);
            BeginPrimaryChartUpdate();
            foreach (int rowIndex in rowIndices)
            {
                // value is typed as object, so != compares references. A boxed value that is equal
                // in content but is a different instance is still written.
                if (this.seriesGrid.Rows[rowIndex].Visible && this.seriesGrid.Rows[rowIndex].Cells[columnName].Value != value)
                {
                    this.seriesGrid.Rows[rowIndex].Cells[columnName].Value = value;
                }
            }
            double rangeValue;
            switch (columnName)
            {
                // For each visible row this stores the visibility. Hiding a series while
                // ListaCanaliCompattata is set also hides and deselects its row. Showing a series
                // that is not managed marks it managed.
                case "VisibleC":
                    ResetPendingIndices();
                    foreach (int visibleRowIndex in rowIndices)
                    {
                        DataGridViewRow visibleRow = this.seriesGrid.Rows[visibleRowIndex];
                        if (visibleRow.Visible)
                        {
                            string gUID = Convert.ToString(visibleRow.Cells["GUIDC"].Value);
                            bool seriesVisible = Convert.ToBoolean(visibleRow.Cells["VisibleC"].Value);
                            SeriesData.SetSeriesVisible(gUID, seriesVisible);
                            if (!seriesVisible)
                            {
                                if (ListaCanaliCompattata)
                                {
                                    visibleRow.Visible = false;
                                    visibleRow.Selected = false;
                                }
                            }
                            else if (!SeriesData.GetManaged(gUID))
                            {
                                SeriesData.SetManaged(gUID, true);
                            }
                        }
                    }
                    // The order matters: the list visibility is refreshed first, then the series
                    // and axes on both charts are rebuilt from SeriesData, and only then are the
                    // segments reassigned.
                    RefreshSeriesListVisibility();
                    RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                    SetSeriesSegment();
                    break;
                case "AxisIsVisibleC":
                    ResetPendingIndices();
                    foreach (int axisRowIndex in rowIndices)
                    {
                        DataGridViewRow axisRow = this.seriesGrid.Rows[axisRowIndex];
                        if (axisRow.Visible)
                        {
                            string gUID2 = Convert.ToString(axisRow.Cells["GUIDC"].Value);
                            bool axisVisible = Convert.ToBoolean(axisRow.Cells["AxisIsVisibleC"].Value);
                            SeriesData.SetAxisVisible(gUID2, axisVisible);
                        }
                    }
                    RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                    SetSeriesSegment();
                    break;
                // The value is parsed once. Each visible row's cell is then rewritten using that
                // row's own FormatC in the current culture. ApplyGridCellEdit is called directly
                // because the grid events are locked, and it rewrites the text in invariant
                // culture whenever the stored value differs.
                case "MinimumC":
                case "MaximumC":
                    rangeValue = ToDoubleValue(value);
                    foreach (int rangeRowIndex in rowIndices)
                    {
                        DataGridViewRow rangeRow = this.seriesGrid.Rows[rangeRowIndex];
                        if (rangeRow.Visible)
                        {
                            rangeRow.Cells[columnName].Value = rangeValue.ToString(Convert.ToString(rangeRow.Cells["FormatC"].Value));
                            ApplyGridCellEdit(rangeRow.Cells[columnName].RowIndex, rangeRow.Cells[columnName].ColumnIndex);
                        }
                    }
                    break;
                case "SegmentC":
                    ResetPendingIndices();
                    foreach (int segmentRowIndex in rowIndices)
                    {
                        DataGridViewRow segmentRow = this.seriesGrid.Rows[segmentRowIndex];
                        if (segmentRow.Visible)
                        {
                            // The grid shows segment numbers from 1, while SeriesData stores them
                            // from 0. For example, a cell value of 2 is stored as segment 1.
                            int segment = Convert.ToInt32(segmentRow.Cells["SegmentC"].Value) - 1;
                            string gUID3 = Convert.ToString(segmentRow.Cells["GUIDC"].Value);
                            ResetPendingIndices();
                            if (SeriesData.GetSegment(gUID3) != segment)
                            {
                                SeriesData.SetSegment(gUID3, segment);
                            }
                        }
                    }
                    // Segments are reassigned once for all rows, and the main chart is then
                    // invalidated so it redraws with the new layout.
                    SetSeriesSegment();
                    mainChart.Invalidate();
                    break;
                // Only changed thicknesses are stored. SetSeriesThickness then runs once after the
                // loop, whether or not any row changed.
                case "ThicknessC":
                    foreach (int thicknessRowIndex in rowIndices)
                    {
                        if (this.seriesGrid.Rows[thicknessRowIndex].Visible)
                        {
                            string gUID4 = Convert.ToString(this.seriesGrid.Rows[thicknessRowIndex].Cells["GUIDC"].Value);
                            int thickness = Convert.ToInt32(this.seriesGrid.Rows[thicknessRowIndex].Cells["ThicknessC"].Value);
                            if (SeriesData.GetThickness(gUID4) != thickness)
                            {
                                SeriesData.SetThickness(gUID4, thickness);
                            }
                        }
                    }
                    SetSeriesThickness();
                    break;
                // The line type index is the position of the cell's text in the combo cell's
                // Items. With Items "A", "B", "C" and the text "B", the index is 1. Text that
                // matches no item leaves -1, and the row is skipped. ApplySeriesLineType receives
                // both the old and the new index.
                case "LineTypeC":
                    foreach (int lineTypeRowIndex in rowIndices)
                    {
                        if (this.seriesGrid.Rows[lineTypeRowIndex].Visible)
                        {
                            string gUID5 = Convert.ToString(this.seriesGrid.Rows[lineTypeRowIndex].Cells["GUIDC"].Value);
                            string lineTypeName = Convert.ToString(this.seriesGrid.Rows[lineTypeRowIndex].Cells["LineTypeC"].Value);
                            int newLineType = -1;
                            DataGridViewComboBoxCell dataGridViewComboBoxCell = (DataGridViewComboBoxCell)this.seriesGrid.Rows[lineTypeRowIndex].Cells["LineTypeC"];
                            for (int i = 0; i < dataGridViewComboBoxCell.Items.Count; i++)
                            {
                                if (dataGridViewComboBoxCell.Items[i].ToString() == lineTypeName)
                                {
                                    newLineType = i;
                                    break;
                                }
                            }
                            if (newLineType >= 0 && SeriesData.GetLineType(gUID5) != newLineType)
                            {
                                int lineType = SeriesData.GetLineType(gUID5);
                                ApplySeriesLineType(gUID5, lineType, newLineType);
                            }
                        }
                    }
                    break;
                // RefreshAfterFormatChange runs once for each row whose format actually changed,
                // not once per batch.
                case "FormatC":
                    foreach (int formatRowIndex in rowIndices)
                    {
                        if (this.seriesGrid.Rows[formatRowIndex].Visible)
                        {
                            string gUID6 = Convert.ToString(this.seriesGrid.Rows[formatRowIndex].Cells["GUIDC"].Value);
                            string format = Convert.ToString(this.seriesGrid.Rows[formatRowIndex].Cells["FormatC"].Value);
                            if (SeriesData.GetFormat(gUID6) != format)
                            {
                                SeriesData.SetFormat(gUID6, format);
                                RefreshAfterFormatChange();
                            }
                        }
                    }
                    break;
            }
            // This common tail runs for every column. The cursor values are refreshed inside the
            // chart update, the sort order and quick-grid selection are restored, listeners are
            // notified, and only then are the grid events unlocked.
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
            RestoreGridSortOrder();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            RaiseSeriesChanged();
            LockSeriesDataGridEvents(false);
        }
        /// <summary>
        /// Menu handler that fits the Y range of each selected series to its data. Rows with an
        /// empty GUIDC are skipped. Both charts stay in update mode for the whole loop. An
        /// exception for one series is swallowed, so the remaining series are still processed.
        /// </summary>
        private void AutoMinMax(object Sender, EventArgs e)
        {
            List<int> selectedRows = GetSelectedRowIndices().ToList();
            if (selectedRows.Count == 0)
            {
                return;
            }
            LockSeriesDataGridEvents(true);
            BeginPrimaryChartUpdate();
            BeginSecondaryChartUpdate();
            foreach (string GUIDs in from int row in selectedRows
                                     select Convert.ToString(this.seriesGrid.Rows[row].Cells["GUIDC"].Value) into gUID
                                     where gUID != ""
                                     select gUID)
            {
                try
                {
                    AutoMinMaxGuids(GUIDs, false);
                }
                catch
                {
                }
            }
            EndPrimaryChartUpdate();
            EndSecondaryChartUpdate();
            RestoreGridSortOrder();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            LockSeriesDataGridEvents(false);
        }
        /// <summary>
        /// Sets a series' stored minimum and maximum to its data extremes. A nearly flat series is
        /// widened: min 5 and max 5 differ by less than 0.0001, so they become 4 and 6. The range
        /// is then applied to the assigned Y axis on both charts and written into the series' grid
        /// row.
        /// </summary>
        public void AutoMinMaxGuids(string GUIDs, bool noYAxisRangeChangeEvent)
        {
            double minimumValue = SeriesData.GetMinimumValue(GUIDs);
            double maximumValue = SeriesData.GetMaximumValue(GUIDs);
            if (Math.Abs(minimumValue - maximumValue) < 0.0001)
            {
                minimumValue -= 1.0;
                maximumValue += 1.0;
            }
            SeriesData.SetMinimum(GUIDs, minimumValue);
            SeriesData.SetMaximum(GUIDs, maximumValue);
            // The Y axis index is looked up on the main chart and used for the overview chart as
            // well, so both charts must keep their Y axes in the same order.
            int yAxisIndexFromGuid = GetAssignedYAxisIndex(mainChart, GUIDs);
            if (noYAxisRangeChangeEvent)
            {
                // When noYAxisRangeChangeEvent is true, OnYAxisRangeChanged is detached around
                // SetRange, so the constant lines are not recomputed for this change. It is
                // reattached right after. When the flag is false, the handler runs as usual.
                mainChart.ViewXY.YAxes[yAxisIndexFromGuid].RangeChanged -= OnYAxisRangeChanged;
            }
            mainChart.ViewXY.YAxes[yAxisIndexFromGuid].SetRange(SeriesData.GetMinimum(GUIDs), SeriesData.GetMaximum(GUIDs));
            if (noYAxisRangeChangeEvent)
            {
                mainChart.ViewXY.YAxes[yAxisIndexFromGuid].RangeChanged += OnYAxisRangeChanged;
            }
            overviewChart.ViewXY.YAxes[yAxisIndexFromGuid].SetRange(SeriesData.GetMinimum(GUIDs), SeriesData.GetMaximum(GUIDs));
            int dataGridRowIndexFromGUID = GetDataGridRowIndexFromGUID(GUIDs);
            // The range cells are written with the series format in invariant culture, the same
            // form that ApplyGridCellEdit writes.
            this.seriesGrid.Rows[dataGridRowIndexFromGUID].Cells["MinimumC"].Value = SeriesData.GetMinimum(GUIDs).ToString(SeriesData.GetFormat(GUIDs), CultureInfo.InvariantCulture);
            this.seriesGrid.Rows[dataGridRowIndexFromGUID].Cells["MaximumC"].Value = SeriesData.GetMaximum(GUIDs).ToString(SeriesData.GetFormat(GUIDs), CultureInfo.InvariantCulture);
            UpdateRowRangeCells(dataGridRowIndexFromGUID, GUIDs);
        }
        /// <summary>
        /// Builds one text report covering the selected series and shows it. Each block lists
        /// names, device, symbol and unit. The file index appears only when ChartCount is 2.
        /// Sampling rate and value extremes appear only when the series has samples and the
        /// Duration for its side is above zero. An exception partway through keeps the text already
        /// appended for that series.
        /// </summary>
        private void ShowSeriesInfo(object sender, EventArgs e)
        {
            List<int> list = GetSelectedRowIndices().ToList();
            if (list.Count == 0)
            {
                return;
            }
            string text = "";
            foreach (int index in list)
            {
                string gUID = Convert.ToString(this.seriesGrid.Rows[index].Cells["GUIDC"].Value);
                if (gUID != "")
                {
                    try
                    {
                        int xValuesCount = SeriesData.GetXValuesCount(gUID);
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("ChName") + ": " + SeriesData.GetChannelDisplayName(gUID) + "\r\n";
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("ChFactoryName") + ": " + SeriesData.GetChannelFactoryName(gUID) + "\r\n";
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("ChDeviceName") + ": " + SeriesData.GetDeviceName(gUID) + "\r\n";
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("ChIDSymbol") + ": " + SeriesData.GetIDSymbol(gUID) + "\r\n";
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("Unit") + ": " + SeriesData.GetUnit(gUID) + "\r\n";
                        text += "\r\n";
                        if (ChartCount == 2)
                        {
                            text = text + ElneTix.LanguageAndUIStaticClass.Tr("FileIndex") + ": " + SeriesData.GetSide(gUID).ToString().Trim() + "\r\n";
                            text += "\r\n";
                        }
                        text = text + ElneTix.LanguageAndUIStaticClass.Tr("Sample_Count") + ": " + xValuesCount.ToString() + "\r\n";
                        ElneTix.CommonEnums.SIDE side = SeriesData.GetSide(gUID);
                        // Duration is indexed by the series' SIDE value cast to int.
                        if (xValuesCount > 0 && Duration[(int)side] > 0.0)
                        {
                            // A variable rate reports its average, minimum and maximum. A constant
                            // rate is reported using GetMaximumSamplingRate.
                            if (SeriesData.GetSamplingRateIsVariable(gUID))
                            {
                                text = text + ElneTix.LanguageAndUIStaticClass.Tr("Average_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetAverageSamplingRate(gUID), ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n" + ElneTix.LanguageAndUIStaticClass.Tr("Minimum_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMinimumSamplingRate(gUID), ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n" + ElneTix.LanguageAndUIStaticClass.Tr("Maximum_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(gUID), ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n";
                            }
                            else
                            {
                                text = text + ElneTix.LanguageAndUIStaticClass.Tr("Constant_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(gUID), ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n";
                            }
                            text += "\r\n";
                            text = text + ElneTix.LanguageAndUIStaticClass.Tr("Minimum_Value") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMinimumValue(gUID), 6, ".") + "\r\n" + ElneTix.LanguageAndUIStaticClass.Tr("Maximum_Value") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumValue(gUID), 6, ".") + "\r\n";
                            text += "\r\n";
                        }
                    }
                    catch
                    {
                    }
                }
                text += "\r\n";
            }
            // The owner form is disabled while the text is shown, so it takes no input during that
            // time.
            ownerForm.Enabled = false;
            ElneTix.LanguageAndUIStaticClass.MostraStringaInApplicazioneTxtDiDefault(text);
            ownerForm.Enabled = true;
        }
        private void OnSeriesGridCellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            PickSeriesColor(e.RowIndex, e.ColumnIndex);
        }
        /// <summary>
        /// Acts only on real rows (rowIndex &gt;= 0) in the ColorC column. The dialog opens on the
        /// current color. On OK, the new color goes to SeriesData, the series line, its Y axis and
        /// the cell background, the last two adjusted for the background. The cursor refresh at the
        /// end runs for every call, including clicks on other columns.
        /// </summary>
        private void PickSeriesColor(int rowIndex, int columnIndex)
        {
            if (rowIndex >= 0 && columnIndex == this.seriesGrid.Columns["ColorC"].Index)
            {
                string gUID = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                Color color = SeriesData.GetColor(gUID);
                ColorDialog colorDialog = new ColorDialog
                {
                    Color = color
                };
                if (colorDialog.ShowDialog(this) == DialogResult.OK)
                {
                    color = colorDialog.Color;
                    SeriesData.SetColor(gUID, color);
                    SetSeriesLineColor(gUID, color);
                    int axisIndex = GetAssignedYAxisIndex(mainChart, gUID);
                    if (axisIndex >= 0)
                    {
                        mainChart.ViewXY.YAxes[axisIndex].AxisColor = AdjustColorForBackground(color);
                    }
                    // The background is assigned only when it differs, so an unchanged color does
                    // not touch the cell style.
                    if (this.seriesGrid.Rows[rowIndex].Cells["ColorC"].Style.BackColor != AdjustColorForBackground(color))
                    {
                        this.seriesGrid.Rows[rowIndex].Cells["ColorC"].Style.BackColor = AdjustColorForBackground(color);
                    }
                }
                colorDialog.Dispose();
            }
            BeginPrimaryChartUpdate();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
        }
        /// <summary>
        /// Swaps exact white and black depending on the WhiteBackground setting. With a white
        /// background, Color.White becomes Black; otherwise Color.Black becomes White. Other colors
        /// pass through unchanged. Color equality in .NET also compares the known-color identity,
        /// so Color.FromArgb(255, 255, 255) is not equal to Color.White and is left as it is.
        /// </summary>
        private Color AdjustColorForBackground(Color color)
        {
            Color result = color;
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString)
            {
                if (result == Color.White)
                {
                    result = Color.Black;
                }
            }
            else if (result == Color.Black)
            {
                result = Color.White;
            }
            return result;
        }
        /// <summary>
        /// Brings both charts in line with SeriesData inside one update pair. The order is: sync
        /// visibility, reposition the main chart's Y axes, then refresh the cursor values.
        /// </summary>
        public void RegenChartSeriesAndAxesVisibility_WithChartUpdate()
        {
            BeginPrimaryChartUpdate();
            BeginSecondaryChartUpdate();
            SyncSeriesAxisVisibility();
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
            EndSecondaryChartUpdate();
        }
        /// <summary>
        /// Walks every grid row, hidden ones included, skipping empty GUIDs. Series visibility is
        /// set on both charts only when the main chart disagrees with SeriesData. A Y axis is shown
        /// only when both its axis flag and its series are visible, so hiding a series also hides
        /// its axis on the main chart. A series without an assigned axis (index &lt; 0) is skipped.
        /// ResetPendingIndices runs only when something actually changes.
        /// </summary>
        private void SyncSeriesAxisVisibility()
        {
            for (int i = 0; i < this.seriesGrid.Rows.Count; i++)
            {
                string gUID = Convert.ToString(this.seriesGrid.Rows[i].Cells["GUIDC"].Value);
                if (gUID != "")
                {
                    if (IsSeriesVisible(mainChart, gUID) != SeriesData.GetSeriesVisible(gUID))
                    {
                        ResetPendingIndices();
                        SetSeriesVisible(mainChart, gUID, SeriesData.GetSeriesVisible(gUID));
                        SetSeriesVisible(overviewChart, gUID, SeriesData.GetSeriesVisible(gUID));
                    }
                    int axisIndex = GetAssignedYAxisIndex(mainChart, gUID);
                    if (axisIndex >= 0 && mainChart.ViewXY.YAxes[axisIndex].Visible != (SeriesData.GetAxisVisible(gUID) && SeriesData.GetSeriesVisible(gUID)))
                    {
                        ResetPendingIndices();
                        mainChart.ViewXY.YAxes[axisIndex].Visible = (SeriesData.GetAxisVisible(gUID) && SeriesData.GetSeriesVisible(gUID));
                    }
                }
            }
        }
        private void OnSeriesGridCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            ApplyGridCellEdit(e.RowIndex, e.ColumnIndex);
        }
        /// <summary>
        /// Dispatches on the edited column's name. Each branch compares the cell with SeriesData
        /// and does nothing when they are equal, so writing back an unchanged value has no effect.
        /// Unlike ApplyGridChangesToSeries, this method does not check row visibility.
        /// </summary>
        private void ApplyGridCellEdit(int rowIndex, int columnIndex)
        {
            if (this.seriesGrid.Columns[columnIndex].Name == "VisibleC")
            {
                string gUID = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                bool managed = Convert.ToBoolean(this.seriesGrid.Rows[rowIndex].Cells["ManagedC"].Value);
                bool seriesVisible = Convert.ToBoolean(this.seriesGrid.Rows[rowIndex].Cells["VisibleC"].Value);
                if (SeriesData.GetSeriesVisible(gUID) != seriesVisible)
                {
                    SeriesData.SetSeriesVisible(gUID, seriesVisible);
                    if (!seriesVisible)
                    {
                        // Only in ListaCanaliCompattata mode does hiding a series also hide and
                        // deselect its row. After that the list, charts and segments are rebuilt,
                        // as in the batch path.
                        if (ListaCanaliCompattata)
                        {
                            this.seriesGrid.Rows[rowIndex].Visible = false;
                        }
                        if (ListaCanaliCompattata)
                        {
                            this.seriesGrid.Rows[rowIndex].Selected = false;
                        }
                    }
                    RefreshSeriesListVisibility();
                    RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                    SetSeriesSegment();
                    RaiseSeriesChanged();
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "AxisIsVisibleC")
            {
                string gUID2 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                bool axisVisible = Convert.ToBoolean(this.seriesGrid.Rows[rowIndex].Cells["AxisIsVisibleC"].Value);
                // ResetPendingIndices runs here even when the axis flag turns out to be unchanged.
                ResetPendingIndices();
                if (SeriesData.GetAxisVisible(gUID2) != axisVisible)
                {
                    SeriesData.SetAxisVisible(gUID2, axisVisible);
                    RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "MinimumC")
            {
                string gUID3 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                double minimum = ToDoubleValue(this.seriesGrid.Rows[rowIndex].Cells["MinimumC"].Value);
                // The cell text is rewritten in the series format before it is stored, so what the
                // grid shows matches the stored value. The grid's events are kept off while it is
                // written (unless a caller keeps them off already: the lock does not nest), as Mono
                // raises CellValueChanged again for an equal text, which would bring this edit back.
                if (SeriesData.GetMinimum(gUID3) != minimum)
                {
                    bool unlocked = GridEventLockCount == 0;
                    LockSeriesDataGridEvents(true);
                    this.seriesGrid.Rows[rowIndex].Cells["MinimumC"].Value = minimum.ToString(SeriesData.GetFormat(gUID3), CultureInfo.InvariantCulture);
                    if (unlocked) LockSeriesDataGridEvents(false);
                    SeriesData.SetMinimum(gUID3, minimum);
                    // The same axis index is used on both charts. The bound is written directly to
                    // Minimum, not through SetRange, and both charts' series data for this GUID is
                    // invalidated.
                    int index = GetAssignedYAxisIndex(mainChart, gUID3);
                    mainChart.ViewXY.YAxes[index].Minimum = minimum;
                    InvalidateSeriesData(mainChart, gUID3);
                    overviewChart.ViewXY.YAxes[index].Minimum = minimum;
                    InvalidateSeriesData(overviewChart, gUID3);
                    UpdateRowRangeCells(rowIndex, gUID3);
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "MaximumC")
            {
                string gUID4 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // This mirrors the MinimumC branch for the upper bound, including the temporary
                // event lock around the reformatted cell text.
                double maximum = ToDoubleValue(this.seriesGrid.Rows[rowIndex].Cells["MaximumC"].Value);
                if (SeriesData.GetMaximum(gUID4) != maximum)
                {
                    bool unlocked = GridEventLockCount == 0;
                    LockSeriesDataGridEvents(true);
                    this.seriesGrid.Rows[rowIndex].Cells["MaximumC"].Value = maximum.ToString(SeriesData.GetFormat(gUID4), CultureInfo.InvariantCulture);
                    if (unlocked) LockSeriesDataGridEvents(false);
                    SeriesData.SetMaximum(gUID4, maximum);
                    int index2 = GetAssignedYAxisIndex(mainChart, gUID4);
                    mainChart.ViewXY.YAxes[index2].Maximum = maximum;
                    InvalidateSeriesData(mainChart, gUID4);
                    overviewChart.ViewXY.YAxes[index2].Maximum = maximum;
                    InvalidateSeriesData(overviewChart, gUID4);
                    UpdateRowRangeCells(rowIndex, gUID4);
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "SegmentC")
            {
                string gUID5 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // The 1-based grid segment number is converted to the 0-based stored value, as in
                // the batch path.
                int segment = Convert.ToInt32(this.seriesGrid.Rows[rowIndex].Cells["SegmentC"].Value) - 1;
                ResetPendingIndices();
                if (SeriesData.GetSegment(gUID5) != segment)
                {
                    SeriesData.SetSegment(gUID5, segment);
                    SetSeriesSegment();
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "ThicknessC")
            {
                string gUID6 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                int thickness = Convert.ToInt32(this.seriesGrid.Rows[rowIndex].Cells["ThicknessC"].Value);
                if (SeriesData.GetThickness(gUID6) != thickness)
                {
                    SeriesData.SetThickness(gUID6, thickness);
                    SetSeriesThickness();
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "LineTypeC")
            {
                string gUID7 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                string lineTypeName = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["LineTypeC"].Value);
                int newLineType = -1;
                DataGridViewComboBoxCell dataGridViewComboBoxCell = (DataGridViewComboBoxCell)this.seriesGrid.Rows[rowIndex].Cells["LineTypeC"];
                // The index lookup works the same way as in the batch path: the position of the
                // cell text in Items, or -1 if nothing matches.
                for (int i = 0; i < dataGridViewComboBoxCell.Items.Count; i++)
                {
                    if (dataGridViewComboBoxCell.Items[i].ToString() == lineTypeName)
                    {
                        newLineType = i;
                        break;
                    }
                }
                if (newLineType >= 0 && SeriesData.GetLineType(gUID7) != newLineType)
                {
                    int lineType = SeriesData.GetLineType(gUID7);
                    ApplySeriesLineType(gUID7, lineType, newLineType);
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return;
                }
            }
            else if (this.seriesGrid.Columns[columnIndex].Name == "FormatC")
            {
                string gUID8 = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                string format = Convert.ToString(this.seriesGrid.Rows[rowIndex].Cells["FormatC"].Value);
                // This is the last branch, so it has no return. An unknown column name or an
                // unchanged value falls through with no effect.
                if (SeriesData.GetFormat(gUID8) != format)
                {
                    SeriesData.SetFormat(gUID8, format);
                    RefreshAfterFormatChange();
                    SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                }
            }
        }
        /// <summary>
        /// Only the cursor values are refreshed when a format changes, wrapped in a primary chart
        /// update.
        /// </summary>
        private void RefreshAfterFormatChange()
        {
            BeginPrimaryChartUpdate();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
        }
        /// <summary>
        /// The line's Tag holds the index of the segment above it. Dragging redistributes the
        /// heights of that segment and the next one and keeps their sum. The line's pixel position,
        /// measured from the upper segment's top, is taken as a fraction of the pixel span of both
        /// segments. For example: heights 1 and 1, top 100, lower bottom 300, line at 150 gives
        /// span 200 and new heights 50/200*2 = 0.5 and 1.5.
        /// </summary>
        private void OnConstantLineDragged(object sender, MouseEventArgs e)
        {
            BeginPrimaryChartUpdate();
            ViewXY viewXY = mainChart.ViewXY;
            ConstantLine constantLine = (ConstantLine)sender;
            int segmentIndex = (int)constantLine.Tag;
            int nextSegmentIndex = segmentIndex + 1;
            double height = viewXY.AxisLayout.Segments[segmentIndex].Height;
            double nextHeight = viewXY.AxisLayout.Segments[nextSegmentIndex].Height;
            float lineCoord = viewXY.YAxes[constantLine.AssignYAxisIndex].ValueToCoord(constantLine.Value, true);
            GraphSegmentInfo graphSegmentInfo = viewXY.GetGraphSegmentInfo();
            float span = graphSegmentInfo.SegmentBottoms[nextSegmentIndex] - graphSegmentInfo.SegmentTops[segmentIndex];
            double newHeight = (lineCoord - graphSegmentInfo.SegmentTops[segmentIndex]) / span * (height + nextHeight);
            double newNextHeight = height + nextHeight - newHeight;
            viewXY.AxisLayout.Segments[segmentIndex].Height = newHeight;
            viewXY.AxisLayout.Segments[nextSegmentIndex].Height = newNextHeight;
            // The first update is ended before UpdateConstantLineValues runs, so that the segment
            // positions it reads come after the new heights are applied.
            EndPrimaryChartUpdate();
            BeginPrimaryChartUpdate();
            UpdateConstantLineValues();
            EndPrimaryChartUpdate();
        }
        /// <summary>
        /// Sets yAxesAreaWidth to -1 and maxVisibleYAxisCount to 0. It is called on the visibility,
        /// axis and segment paths before they change what the chart shows.
        /// </summary>
        private void ResetPendingIndices()
        {
            yAxesAreaWidth = -1;
            maxVisibleYAxisCount = 0;
        }
        /// <summary>
        /// Centers each constant line in the gap between its segment's bottom and the next
        /// segment's top, then converts that pixel position to a value on the line's assigned Y
        /// axis. For example, bottom 200 and next top 210 give 205. A line whose index has no
        /// following segment is left as it is. The segment pixel heights and cursor values are
        /// refreshed even when there are no constant lines.
        /// </summary>
        private void UpdateConstantLineValues()
        {
            if (mainChart.ViewXY.ConstantLines.Count > 0)
            {
                ViewXY viewXY = mainChart.ViewXY;
                GraphSegmentInfo graphSegmentInfo = viewXY.GetGraphSegmentInfo();
                foreach (ConstantLine constantLine in viewXY.ConstantLines)
                {
                    int segmentIndex = (int)constantLine.Tag;
                    AxisY axisY = viewXY.YAxes[constantLine.AssignYAxisIndex];
                    if (graphSegmentInfo.SegmentBottoms.Length > segmentIndex && graphSegmentInfo.SegmentTops.Length > segmentIndex + 1)
                    {
                        float constVal = (graphSegmentInfo.SegmentBottoms[segmentIndex] + graphSegmentInfo.SegmentTops[segmentIndex + 1]) / 2f;
                        axisY.CoordToValue(constVal, out double value, true);
                        constantLine.Value = value;
                    }
                }
            }
            UpdateSegmentPixelHeights();
            RefreshCursorValues(-1);
        }
        /// <summary>
        /// After a Y range change the same pixel position maps to a different value, so the
        /// constant lines are recomputed to stay in their gaps. Rendering for the event itself is
        /// cancelled, and the update pair around UpdateConstantLineValues follows.
        /// </summary>
        private void OnYAxisRangeChanged(object sender, RangeChangedEventArgs e)
        {
            e.CancelRendering = true;
            BeginPrimaryChartUpdate();
            UpdateConstantLineValues();
            EndPrimaryChartUpdate();
        }
    }
}
