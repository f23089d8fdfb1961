/*
 * Keeps the chart's series grid in step with SeriesData and fits the surrounding splitters to it.
 * UpdateSeriesDataGrid adds rows for new series and refreshes each row's cells from SeriesData. It
 * flags out-of-range limits through HighlightOutOfRangeValues and sets column visibility through
 * ApplyColumnVisibility, which then refits the channel splitter through FitSplitterToGridColumns.
 * While the update runs, the background updater flag is paused and grid events are locked.
 * PaintSeriesGridCell draws text cells itself and keeps each data row at a computed height, and
 * ApplyHorizontalFormLayout uses those row heights to size the top panel. Apply_CurrentFormLayout
 * picks the horizontal layout or RestoreSplitterLayout from the saved orientation setting.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.LineSeries;
using Arction.WinForms.Charting.SeriesXY;
using ValnoTix;
using ElneTix;
using CalneZa;
using RemotableChartValueGetSetInterface;

namespace ZentaRio
{
    public partial class EFIChart
    {
        /// <summary>
        /// Rebuilds or refreshes the series grid from SeriesData; with hideGridDuringGridUpdate
        /// true the grid is hidden for the whole update and shown again near the end.
        /// </summary>
        public void UpdateSeriesDataGrid(bool hideGridDuringGridUpdate)
        {
            System.Diagnostics.Stopwatch esecuzioneProgramma = new System.Diagnostics.Stopwatch();
            esecuzioneProgramma.Start();

            // The background updater flag is off for the length of the update and then put back to
            // its saved value, not forced to true, so a caller that had it off keeps it off.
            bool initialValue_backgroundValuesUpdater_is_active = backgroundValuesUpdater_is_active;
            backgroundValuesUpdater_is_active = false;

            // Automatic column sizing is off while cells change, and columns are sized once with
            // AutoResizeColumns near the end; the mode stays None afterwards.
            seriesGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None;

            if (hideGridDuringGridUpdate)
            {
                seriesGrid.Visible = false;
            }

            seriesGrid.ClearSelection();

            // Locked before any cell write and released only after RestoreGridSortOrder, so every
            // grid change between those two calls happens under the lock.
            LockSeriesDataGridEvents(true);

            ApplyColumnVisibility();

            long message_very_bad = esecuzioneProgramma.ElapsedMilliseconds;

            // The eight translated line-type names, in the order that GetLineType indexes them: 0
            // to 3 are line kinds and 4 to 7 are area kinds. The combo box of each new row is
            // filled from this array.
            string[] lineTypeComboBoxRange = new string[8] { LanguageAndUIStaticClass.Tr("LineType_Line"), LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_OV"), LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_VO"), LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_Midpoint"), LanguageAndUIStaticClass.Tr("LineType_Area"), LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_OV"), LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_VO"), LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_Midpoint") };

            // Holds the side of the series being processed, so the catch block below clears the
            // group of the last series reached before the error.
            CommonEnums.SIDE s = CommonEnums.SIDE.NONE;

            try
            {
                bool newChannelAdded = false;
                bool somethingOptionallyVisibleHappened = false;
                int freeRow = 0;

                // When SeriesData holds more series than the grid has rows, the difference is
                // added in one call and freeRow points at the first added row; for example, 5
                // series and 3 rows add 2 rows and set freeRow to 3.
                if ((SeriesData.Count() - seriesGrid.Rows.Count) > 0)
                {
                    freeRow = seriesGrid.Rows.Count;
                    seriesGrid.Rows.Add(SeriesData.Count() - seriesGrid.Rows.Count);
                }

                // update right in body loop DataGridView rows
                foreach (string GUIDKEY in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    // A series with an empty factory name counts as newly added; after the loop
                    // this makes the display-name column visible and saves that choice.
                    if (SeriesData.GetChannelFactoryName(GUIDKEY) == "")
                    {
                        newChannelAdded = true;
                    }

                    s = SeriesData.GetSide(GUIDKEY);

                    // A negative index means no row carries this GUID yet; the series then takes
                    // the next free row and has it filled in full, including the fixed cells
                    // (names, device, symbol, combo items) that the else branch never touches.
                    int rowIndex = GetDataGridRowIndexFromGUID(GUIDKEY);

                    DataGridViewRow aRow;

                    if (rowIndex < 0)
                    {
                        rowIndex = freeRow;
                        freeRow++;

                        aRow = seriesGrid.Rows[rowIndex];

                        // Each new row gets the grid font divided by fontScale; for example, a 12
                        // pt grid font with fontScale 1.5 gives 8 pt.
                        aRow.DefaultCellStyle.Font = new Font(seriesGrid.Font.FontFamily, seriesGrid.Font.Size / fontScale);

                        aRow.Cells["GUIDC"].Value = GUIDKEY;
                        aRow.Cells["SideC"].Value = s.ToString().Trim();
                        aRow.Cells["ChannelNameC"].Value = SeriesData.GetChannelFactoryName(GUIDKEY);
                        // The display-name cell falls back to the factory name when no display
                        // name is set.
                        if (SeriesData.GetChannelDisplayName(GUIDKEY) != "") { aRow.Cells["ChannelDisplayNameC"].Value = SeriesData.GetChannelDisplayName(GUIDKEY); }
                        else { aRow.Cells["ChannelDisplayNameC"].Value = SeriesData.GetChannelFactoryName(GUIDKEY); }
                        aRow.Cells["DeviceNameC"].Value = SeriesData.GetDeviceName(GUIDKEY);
                        aRow.Cells["IDSymbolC"].Value = SeriesData.GetIDSymbol(GUIDKEY);
                        // Measured limits use the series' own format string under the invariant
                        // culture, so the decimal separator is a period whatever the system
                        // locale.
                        aRow.Cells["MinimumValueC"].Value = SeriesData.GetMinimumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                        aRow.Cells["MaximumValueC"].Value = SeriesData.GetMaximumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                        aRow.Cells["SamplingRateC"].Value = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(GUIDKEY), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");

                        ((DataGridViewComboBoxCell)aRow.Cells["LineTypeC"]).Items.Clear();
                        ((DataGridViewComboBoxCell)aRow.Cells["LineTypeC"]).Items.AddRange(lineTypeComboBoxRange);
                    }
                    else
                    {
                        // Existing rows rewrite the measured minimum, maximum and sampling rate
                        // only when the formatted text differs, which spares the grid a value
                        // change for equal text.
                        aRow = seriesGrid.Rows[rowIndex];

                        string minimumValueString = SeriesData.GetMinimumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                        if (Convert.ToString(aRow.Cells["MinimumValueC"].Value) != minimumValueString) { aRow.Cells["MinimumValueC"].Value = minimumValueString; }

                        string maximumValueString = SeriesData.GetMaximumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                        if (Convert.ToString(aRow.Cells["MaximumValueC"].Value) != maximumValueString) { aRow.Cells["MaximumValueC"].Value = maximumValueString; }

                        string samplingRateString = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(GUIDKEY), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                        if (Convert.ToString(aRow.Cells["SamplingRateC"].Value) != samplingRateString) { aRow.Cells["SamplingRateC"].Value = samplingRateString; }
                    }

                    // The colour cell shows the series' line colour from mainChart after
                    // AdjustColorForBackground, and it is written only when it differs from the
                    // current back colour.
                    Color backColor = GetSeriesLineColor(mainChart, GUIDKEY);

                    if (aRow.Cells["ColorC"].Style.BackColor != AdjustColorForBackground(backColor))
                    {
                        aRow.Cells["ColorC"].Style.BackColor = AdjustColorForBackground(backColor);
                    }

                    // These cells are written on every pass, for new and existing rows alike, so
                    // they follow later changes in SeriesData.
                    aRow.Cells["ManagedC"].Value = SeriesData.GetManaged(GUIDKEY);
                    aRow.Cells["VisibleC"].Value = SeriesData.GetSeriesVisible(GUIDKEY);
                    aRow.Cells["UnitC"].Value = SeriesData.GetUnit(GUIDKEY);
                    aRow.Cells["AxisIsVisibleC"].Value = SeriesData.GetAxisVisible(GUIDKEY);
                    aRow.Cells["MinimumC"].Value = SeriesData.GetMinimum(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                    aRow.Cells["MaximumC"].Value = SeriesData.GetMaximum(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture);
                    aRow.Cells["SamplingRateC"].Value = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(GUIDKEY), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                    string formatCheckString = SeriesData.GetFormat(GUIDKEY);
                    // FormatC is compared as a string and written only on change.
                    if ((string)aRow.Cells["FormatC"].Value != formatCheckString) { aRow.Cells["FormatC"].Value = formatCheckString; }
                    aRow.Cells["FormulaC"].Value = ResolveFormulaChannelNames(SeriesData.GetFormula(GUIDKEY));
                    aRow.Cells["SegmentC"].Value = (SeriesData.GetSegment(GUIDKEY) + 1).ToString().Trim(); // 1 TO N
                    aRow.Cells["ThicknessC"].Value = SeriesData.GetThickness(GUIDKEY).ToString().Trim();
                    // The combo value is the item at the series' line-type index, so that index
                    // must lie in 0 to 7; any other index throws, and the catch below reports it.
                    aRow.Cells["LineTypeC"].Value = ((DataGridViewComboBoxCell)aRow.Cells["LineTypeC"]).Items[SeriesData.GetLineType(GUIDKEY)];

                    // Runs after MinimumC and MaximumC are written, so it colours cells that
                    // already hold this pass's limits.
                    HighlightOutOfRangeValues(rowIndex, GUIDKEY);

                    // visibility check
                    if (ListaCanaliCompattata)
                    {
                        // With the compact channel list, rows of hidden series are hidden as well;
                        // otherwise every row is shown.
                        aRow.Visible = SeriesData.GetSeriesVisible(GUIDKEY);
                    }
                    else
                    {
                        aRow.Visible = true;
                    }
                }

                // The choice is saved as well as applied, because ApplyColumnVisibility reads this
                // setting again at the start of every update.
                if (newChannelAdded && (seriesGrid.Columns["ChannelDisplayNameC"].Visible == false))
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Column_Visibility_ChannelDisplayNameC", new JalroTec(true));
                    seriesGrid.Columns["ChannelDisplayNameC"].Visible = true;
                }

                if (somethingOptionallyVisibleHappened && (seriesGrid.Columns["ChannelNameC"].Visible == false))
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Column_Visibility_ChannelNameC", new JalroTec(true));
                    seriesGrid.Columns["ChannelNameC"].Visible = true;
                }
            }
            catch (Exception tablerowex)
            {
                // Any failure inside the row loop stops it, shows the message and clears the group
                // on side s with an empty second argument. The steps after the catch still run, so
                // events are unlocked, the grid is shown and the updater flag is restored.
                MessageBox.Show(tablerowex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                ClearGroupWithSeriesChange(s, "");
            }

            // Sort order is put back while events are still locked.
            RestoreGridSortOrder();

            LockSeriesDataGridEvents(false);

            // Column order is restored after unlocking, and then columns are sized once to fit all
            // cells.
            RestoreColumnOrder(seriesGrid);

            seriesGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);

            if (hideGridDuringGridUpdate)
            {
                seriesGrid.Visible = true;
            }

            backgroundValuesUpdater_is_active = initialValue_backgroundValuesUpdater_is_active;

            esecuzioneProgramma.Stop();
            long elapsed_time = esecuzioneProgramma.ElapsedMilliseconds;
        }

        /// <summary>
        /// Custom painting for data cells of the series grid; header cells, whose row or column
        /// index is -1, keep default painting.
        /// </summary>
        private void PaintSeriesGridCell(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex != -1 && e.ColumnIndex != -1)
            {
                // text in read mode
                if (((DataGridView)sender).Columns[e.ColumnIndex] is DataGridViewTextBoxColumn)
                {
                    // Text colour follows row selection: the default fore colour, or the selection
                    // fore colour when the row is selected. The first brush is disposed before it
                    // is replaced.
                    Brush textBrush = new SolidBrush(((DataGridView)sender).DefaultCellStyle.ForeColor);
                    if (((DataGridView)sender).Rows[e.RowIndex].Selected) { textBrush.Dispose(); textBrush = new SolidBrush(((DataGridView)sender).DefaultCellStyle.SelectionForeColor); }

                    // Paints the background with selection colours and then the text at the cell's
                    // top-left corner; setting Handled stops the grid from painting the cell again
                    // over it.
                    e.PaintBackground(e.ClipBounds, true);
                    e.Graphics.DrawString(Convert.ToString(e.FormattedValue), e.CellStyle.Font, textBrush, e.CellBounds.X, e.CellBounds.Y, StringFormat.GenericDefault);
                    textBrush.Dispose();
                    e.Handled = true;
                }
                // height
                int correctRowHeight = (int)(e.CellStyle.Font.Height * rowHeightFactor);
                // Height is the font height times rowHeightFactor, with a floor of 19 times
                // screenBasedMultiplier. For example, font height 15 and factor 1.2 give 18, which
                // the floor raises to 19 at multiplier 1.
                if (correctRowHeight < (int)(19 * ProjectLibrary.screenBasedMultiplier)) { correctRowHeight = (int)(19 * ProjectLibrary.screenBasedMultiplier); }
                // Applied to every data cell that is painted, not only text cells; the height is
                // assigned only when it differs, because changing a row height makes the grid lay
                // out again.
                if (((DataGridView)sender).Rows[e.RowIndex].Height != correctRowHeight) { ((DataGridView)sender).Rows[e.RowIndex].Height = correctRowHeight; }
            }
        }

        /// <summary>
        /// Paints MinimumC red when the set minimum lies above the smallest data value, and
        /// MaximumC red when the set maximum lies below the largest data value; otherwise each cell
        /// takes the back colour of the same row's GUIDC cell.
        /// </summary>
        private void HighlightOutOfRangeValues(int rowIndex, string GUIDKEY)
        {
            Color minColor = seriesGrid.Rows[rowIndex].Cells["GUIDC"].Style.BackColor;

            if (SeriesData.GetMinimum(GUIDKEY) > SeriesData.GetMinimumValue(GUIDKEY))
            {
                // The formatted strings must also differ, so gaps below the display precision are
                // ignored; for example, with format 0.0 a minimum of 1.04 and a data minimum of
                // 1.01 both read 1.0, and the cell stays uncoloured.
                if (SeriesData.GetMinimum(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture) != SeriesData.GetMinimumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture))
                {
                    minColor = Color.Red;
                }
            }

            // The style is written only when the colour changes.
            if (seriesGrid.Rows[rowIndex].Cells["MinimumC"].Style.BackColor != minColor)
            {
                seriesGrid.Rows[rowIndex].Cells["MinimumC"].Style.BackColor = minColor;
            }

            Color maxColor = seriesGrid.Rows[rowIndex].Cells["GUIDC"].Style.BackColor;

            if (SeriesData.GetMaximum(GUIDKEY) < SeriesData.GetMaximumValue(GUIDKEY))
            {
                if (SeriesData.GetMaximum(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture) != SeriesData.GetMaximumValue(GUIDKEY).ToString(SeriesData.GetFormat(GUIDKEY), CultureInfo.InvariantCulture))
                {
                    maxColor = Color.Red;
                }
            }

            if (seriesGrid.Rows[rowIndex].Cells["MaximumC"].Style.BackColor != maxColor)
            {
                seriesGrid.Rows[rowIndex].Cells["MaximumC"].Style.BackColor = maxColor;
            }
        }

        /// <summary>
        /// Sets each column's visibility from its saved general setting, and only the exact text of
        /// bool.TrueString, "True", turns a column on; the default passed in decides for a column
        /// with no saved value. ListaDettagliCompattata hides most detail columns, but
        /// ChannelDisplayNameC, ColorC, SideC and Value2C ignore it.
        /// </summary>
        private void ApplyColumnVisibility()
        {
            // The side column shows only with two charts, and ManagedC is always hidden.
            seriesGrid.Columns["SideC"].Visible = (ChartCount == 2);
            seriesGrid.Columns["ManagedC"].Visible = false;
            seriesGrid.Columns["ChannelDisplayNameC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ChannelDisplayNameC", bool.TrueString).settingValue == bool.TrueString);
            seriesGrid.Columns["ChannelNameC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ChannelNameC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            // Device and ID symbol columns also need file mode, besides their setting and the full
            // detail list.
            seriesGrid.Columns["DeviceNameC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_DeviceNameC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false) && (chartControlMode == ChartMode.FILEMODE);
            seriesGrid.Columns["IDSymbolC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_IDSymbolC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false) && (chartControlMode == ChartMode.FILEMODE);
            seriesGrid.Columns["MinimumC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["MaximumC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["MinimumValueC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumValueC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["MaximumValueC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumValueC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["UnitC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_UnitC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["ColorC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ColorC", bool.TrueString).settingValue == bool.TrueString);
            seriesGrid.Columns["ThicknessC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ThicknessC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["LineTypeC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_LineTypeC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            // The four between-cursor columns, and Value2C below, need exactly two active cursors.
            seriesGrid.Columns["AverageBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_AverageBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && (ActiveCursorCount == 2) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["MinimumBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && (ActiveCursorCount == 2) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["MaximumBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && (ActiveCursorCount == 2) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["DifferenceC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_DifferenceC", bool.TrueString).settingValue == bool.TrueString) && (ActiveCursorCount == 2) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["Value2C"].Visible = (ActiveCursorCount == 2);
            // VisibleC is always shown when the channel list is not compacted, whatever its
            // setting says; with the compact list it follows the setting and the detail-list flag.
            seriesGrid.Columns["VisibleC"].Visible = ((SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_VisibleC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false)) || (ListaCanaliCompattata == false);
            seriesGrid.Columns["AxisIsVisibleC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_AxisIsVisibleC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["SegmentC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_SegmentC", bool.TrueString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["FormulaC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_FormulaC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["FormatC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_FormatC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);
            seriesGrid.Columns["SamplingRateC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_SamplingRateC", bool.FalseString).settingValue == bool.TrueString) && (ListaDettagliCompattata == false);

            // Each visibility pass ends by refitting the channel splitter to the new total column
            // width, and ChannelGridAndChartSplitAutoPosition decides whether the splitter moves.
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
        }

        /// <summary>
        /// Moves the channel splitter so that the grid shows all of its visible columns. It acts
        /// only with an owner form that isn't minimized, orientation setting 1, the splitter
        /// expanded and centerSplitter true; an orientation that doesn't parse reads as 0 and does
        /// nothing.
        /// </summary>
        private void FitSplitterToGridColumns(bool centerSplitter)
        {
            if (ownerForm == null)
            {
                return;
            }

            // Check if the form is minimized
            if (ownerForm.WindowState == FormWindowState.Minimized)
            {
                return;
            }

            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out int orientation);
            if (orientation == 1)
            {
                if (ChannelSplitter.Expanded == true)
                {
                    if (centerSplitter)
                    {
                        // The width is the row header plus each visible column.
                        int gridWidth = seriesGrid.RowHeadersWidth;
                        foreach (DataGridViewColumn col in seriesGrid.Columns)
                        {
                            if (col.Visible)
                            {
                                gridWidth += col.Width;
                            }
                        }

                        // Caps the width so that 200 pixels plus the splitter's own width stay in
                        // the control; for example, control width 1000, splitter width 6 and a
                        // grid width of 900 give a cap and split position of 794.
                        int maxPoint = this.Width - ChannelSplitter.Width - 200;
                        if (gridWidth > maxPoint)
                        {
                            gridWidth = maxPoint;
                        }

                        // A negative cap, which happens in a control narrower than the splitter
                        // plus 200, leaves the splitter where it is.
                        if (gridWidth < 0)
                        {
                            return;
                        }

                        // ResetPendingIndices runs just before the move, and neither call happens
                        // when the position already matches.
                        if (ChannelSplitter.SplitPosition != gridWidth)
                        {
                            ResetPendingIndices();
                            ChannelSplitter.SplitPosition = gridWidth;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Picks the layout from the saved orientation: 0, or any text that doesn't parse as an
        /// integer, gives the horizontal layout, and every other value goes to
        /// RestoreSplitterLayout. Nothing changes while the owner form is minimized.
        /// </summary>
        public void Apply_CurrentFormLayout()
        {
            // Check if the form is minimized
            if (ownerForm.WindowState == FormWindowState.Minimized)
            {
                return;
            }

            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out int orientation);
            if (orientation == 0)
            {
                ApplyHorizontalFormLayout();
            }
            else
            {
                RestoreSplitterLayout();
            }
        }

        /// <summary>
        /// Docks the channel panel and its splitter to the top and the details panel to the right,
        /// and sizes the top panel from the grid's content height, which is kept in the
        /// HSplitterDistance setting.
        /// </summary>
        private void ApplyHorizontalFormLayout()
        {
            int availableHeight = this.Height;

            OrientationButton.Image = Properties.Resources.upright_18;

            // Pairs with the += at the end. detailsSplitterHandlerAttached is set true at the end of this method, so on
            // later calls the handler is removed first and is never attached twice. On those calls
            // the Expanded and SplitPosition changes below are made while
            // ApplyDetailsSplitterLimits is detached.
            if (detailsSplitterHandlerAttached)
            {
                DetailsSplitter.ExpandedChanged -= ApplyDetailsSplitterLimits;
            }

            // Estimated content height: the column header, each visible row, the details group's
            // top offset, both fixed rows of detailsLayoutPanel and two 30-pixel margins.
            int idealHeight = seriesGrid.ColumnHeadersHeight;
            for (int idx = 0; idx <= seriesGrid.Rows.Count - 1; idx++)
            {
                if (seriesGrid.Rows[idx].Visible == true)
                {
                    idealHeight += seriesGrid.Rows[idx].Height;
                }
            }

            idealHeight += detailsGroupBox.Location.Y;
            idealHeight += 30;

            idealHeight += (int)detailsLayoutPanel.RowStyles[0].Height;
            idealHeight += (int)detailsLayoutPanel.RowStyles[1].Height;
            idealHeight += 30;

            // Clamps the saved distance: above the ideal it drops to the ideal; below it rises to
            // the ideal but no further than half the control height; an equal value is left alone.
            // For example, with height 800 and a saved 200, an ideal of 300 gives 300 and an ideal
            // of 500 gives 400; a saved 600 with an ideal of 500 becomes 500, above half the
            // height.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_HSplitterDistance", "0").settingValue, out int savedDistance);
            if (savedDistance > idealHeight)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new JalroTec(idealHeight.ToString()));
            }
            else if (savedDistance < idealHeight)
            {
                if (idealHeight < (availableHeight / 2))
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new JalroTec(idealHeight.ToString()));
                }
                else
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new JalroTec((availableHeight / 2).ToString()));
                }
            }

            // Read back after the clamp, so the splitter uses the stored value.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_HSplitterDistance", "0").settingValue, out int splitterDistance);

            channelPanel.Dock = DockStyle.Top;
            ChannelSplitter.Dock = DockStyle.Top;
            ChannelSplitter.SplitPosition = splitterDistance;
            ChannelSplitter.Expanded = true;

            DetailsSplitter.Dock = DockStyle.Right;
            channelProperties.Dock = DockStyle.Right;

            // MinSize and SplitPosition scale defaultPanelWidth / 11 by the custom font size for
            // the screen multiplier. They are set again after Expanded and Refresh, so these
            // values are the ones left once the expand state has changed.
            DetailsSplitter.MinSize = (int)((defaultPanelWidth / 11) * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            DetailsSplitter.SplitPosition = (int)((defaultPanelWidth / 11) * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            // The expand state comes from CommonPropertiesSplitterIsExpanded, and the panel is
            // collapsed when nothing is saved.
            DetailsSplitter.Expanded = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", bool.FalseString).settingValue == bool.TrueString);
            DetailsSplitter.Refresh();
            DetailsSplitter.MinSize = (int)((defaultPanelWidth / 11) * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            DetailsSplitter.SplitPosition = (int)((defaultPanelWidth / 11) * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            DetailsSplitter.ExpandedChanged += ApplyDetailsSplitterLimits;

            detailsSplitterHandlerAttached = true;
        }
    }
}
