/*
 * Manages the channel grid beside the charts and the channel layouts behind it. A click on a grid
 * cell either opens the series manager dialog or moves the last used cursor to the point of a
 * series' minimum or maximum. Hovering a grid row or a series title highlights the same series in
 * the grid, the main chart and its title. Layouts live in TemplateComboBox and dataSources, which
 * are kept parallel by index, with index 0 as the default layout; they can be saved, removed or
 * applied to the series. The rest restyles event cursors and annotations, starts and stops
 * playback, and stores the grid column order in user settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Titles;
using Arction.WinForms.Charting.Views.ViewXY;
using ElneTix;
using CalneZa;
using ECTSCLibrary2;
using Microsoft.VisualBasic;
using DataSetWrappers;
using Form = System.Windows.Forms.Form;

namespace ZentaRio
{
    /// <summary>Used for displaying data as graphs.</summary>
    public partial class EFIChart : UserControl
    {

        /// <summary>
        /// Dispatches a grid cell click by column; the row's GUIDC cell identifies the series each
        /// branch works on.
        /// </summary>
        private void HandleGridCellAction(int rowIndex, int columnIndex)
        {
            // A negative row index is the column header row, which has no series.
            if (rowIndex < 0)
            {
                return;
            }


            // Either name column opens the series manager for the clicked series.
            if ((columnIndex == seriesGrid.Columns["ChannelNameC"].Index) | (columnIndex == seriesGrid.Columns["ChannelDisplayNameC"].Index))
            {
                //Azioni sulla cella channelname
                string g = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);

                //Effettua il salvataggio del layout 
                SaveAllLayoutIfChanged();
                // The dialog gets the log parts, the series data, the channel counts and the row's
                // GUID; the layouts are saved just before, so stored layouts hold the state from
                // before any dialog change.
                SeriesManager ssf = new SeriesManager(mainLogPart, comparedLogPart, SeriesData, ChartCount, MainLogFilePartActiveChanellCount, MainLogFilePartChanellCount, ComparedLogFilePartActiveChanellCount, ComparedLogFilePartChanellCount, g);
                ssf.AcceptedChangesEvent += OnAcceptedChanges;
                ssf.DiscardedChangesEvent += OnDiscardedChanges;
                // ShowDialog is modal, so the dialog is disposed and the change is raised only
                // after it has closed.
                ssf.ShowDialog(this);
                ssf.Dispose();

                // Raised whether the user accepted or discarded the changes.
                RaiseSeriesChanged();

            }
            else if (columnIndex == seriesGrid.Columns["MinimumBetweenCursorsC"].Index)
            {
                //Azioni sulla cella min
                string g = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // SeriesData keeps the index of the minimum between cursors; -1 means there is
                // none and nothing moves.
                int index = SeriesData.GetMinimumBetweenCursorsIndex(g);

                if (index > -1)
                {
                    // IsSyncing stays true only while the cursor is moved and is reset right after
                    // the switch.
                    IsSyncing = true;

                    // 0 selects primaryCursor and 1 selects Cursor2; any other value moves no
                    // cursor.
                    switch (lastUsedCursorIndex)
                    {
                        case 0:

                            // The cursor is moved only when the stored current value differs from
                            // the value at the found point.
                            if (SeriesData.GetCurrentValues1(g) != GetYValueFromGUID(mainChart, g, index))
                            {
                                // The X of the minimum is taken from the series' X array at the
                                // stored index.
                                primaryCursor.ValueAtXAxis = GetXValuesFromGUID(mainChart, g)[index];
                            }

                            break;
                        case 1:

                            if (SeriesData.GetCurrentValues2(g) != GetXValueFromGUID(mainChart, g, index))
                            {
                                Cursor2.ValueAtXAxis = GetXValuesFromGUID(mainChart, g)[index];
                            }

                            break;
                    }
                    IsSyncing = false;
                }
            }
            else if (columnIndex == seriesGrid.Columns["MaximumBetweenCursorsC"].Index)
            {
                //Azioni sulla cella max
                string g = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // Same flow as the minimum branch, using the stored index of the maximum between
                // cursors.
                int indX = SeriesData.GetMaximumBetweenCursorsIndex(g);

                if (indX > -1)
                {
                    IsSyncing = true;

                    switch (lastUsedCursorIndex)
                    {
                        case 0:

                            // The cursor is set to the X value at that index only when it differs
                            // from the stored current value.
                            if (SeriesData.GetCurrentValues1(g) != GetXValueFromGUID(mainChart, g, indX))
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, g, indX);
                            }

                            break;
                        case 1:

                            if (SeriesData.GetCurrentValues2(g) != GetXValueFromGUID(mainChart, g, indX))
                            {
                                Cursor2.ValueAtXAxis = GetXValueFromGUID(mainChart, g, indX);
                            }

                            break;
                    }
                    IsSyncing = false;
                }
            }
            else if (columnIndex == seriesGrid.Columns["MinimumValueC"].Index)
            {
                //Azioni sulla cella min
                string g = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // The index of the overall minimum is not stored, so it is searched for in the
                // series' Y values.
                int index = -1;
                double[] ys = GetYValuesFromGUID(mainChart, g);
                double miny = SeriesData.GetMinimumValue(g);

                for (int i = 0; i < ys.Length; i++)
                {
                    // The first Y within 0.000001 of the minimum wins; for ys = {3.2, 1.5, 1.5}
                    // and a minimum of 1.5 the index is 1. With no match the index stays -1 and no
                    // cursor moves.
                    if (MathModule.uguaglianzaTollerante(ys[i], miny, 0.000001))
                    {
                        index = i;
                        break;
                    }
                }

                if (index > -1)
                {
                    IsSyncing = true;

                    switch (lastUsedCursorIndex)
                    {
                        case 0:

                            // The stored current value is compared with the X value at the found
                            // index before moving the cursor.
                            if ( SeriesData.GetCurrentValues1(g) != GetXValueFromGUID(mainChart, g, index))
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, g, index);
                            }

                            break;
                        case 1:

                            if (SeriesData.GetCurrentValues2(g) != GetXValueFromGUID(mainChart, g, index))
                            {
                                Cursor2.ValueAtXAxis = GetXValueFromGUID(mainChart, g, index);
                            }

                            break;
                    }
                    IsSyncing = false;
                }
            }
            else if (columnIndex == seriesGrid.Columns["MaximumValueC"].Index)
            {
                //Azioni sulla cella max
                string g = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                // Same search as for the minimum, on the overall maximum.
                int index = -1;
                double[] ys = GetYValuesFromGUID(mainChart, g);
                // Despite its name, miny holds the maximum here.
                double miny = SeriesData.GetMaximumValue(g);

                for (int i = 0; i < ys.Length; i++)
                {
                    if (MathModule.uguaglianzaTollerante(ys[i], miny, 0.000001))
                    {
                        index = i;
                        break;
                    }
                }

                if (index > -1)
                {
                    IsSyncing = true;

                    switch (lastUsedCursorIndex)
                    {
                        case 0:

                            // In this branch the current value is compared with the Y value at the
                            // found point.
                            if (SeriesData.GetCurrentValues1(g) != ys[index])
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, g, index);
                            }

                            break;
                        case 1:

                            if (SeriesData.GetCurrentValues2(g) != ys[index])
                            {
                                Cursor2.ValueAtXAxis = GetXValueFromGUID(mainChart, g, index);
                            }

                            break;
                    }
                    IsSyncing = false;
                }
            }
        }

        /// <summary>
        /// Deletes the layout selected in TemplateComboBox; with no selection, or with the default
        /// layout at index 0 selected, nothing happens.
        /// </summary>
        private void RemoveSelectedChannel()
        {
            if (TemplateComboBox.SelectedItem == null)
            {
                return;
            }

            if (TemplateComboBox.SelectedIndex == 0)
            {
                return;
            }

            try
            {
                // The layout is saved before removal, so its file is written one last time.
                int suspectedindex = TemplateComboBox.SelectedIndex;
                SaveChannelLayout(false, suspectedindex);



                // When the active layout is the one being removed, the default layout is applied
                // first so the charts never show a removed layout.
                if (selectedChannelIndex == suspectedindex)
                {
                    SelectLayout(0, true, false, true);

                }

                // Combo items and dataSources must be removed at the same index to stay parallel.
                TemplateComboBox.Items.RemoveAt(suspectedindex);
                dataSources.RemoveAt(suspectedindex);
                // The active index shifts down when an earlier entry goes; with layout 3 active
                // and layout 1 removed, selectedChannelIndex becomes 2.
                if (selectedChannelIndex > suspectedindex)
                {
                    selectedChannelIndex--;
                }
                // The catalog is written only after both lists are updated.
                SaveLayoutCatalog();
            }
            catch
            {
            }
        }

        /// The function <c>SaveChannelLayout</c> save layout data.
        /// <param name="saveAsDefault">Determines whether the current layout should be saved as the default one ot not.</param>
        /// <param name="selindex">Index of the layout to save.</param>
        private void SaveChannelLayout(bool saveAsDefault, int selindex)
        {
            //Se l'index era nullo non c'è nessun layout caricato, non c'è nulla da salvare
            if (selindex == -1)
            {
                // Both this and the null check below end without writing anything.
                return;
            }

            if (dataSources[selindex] == null)
            {
                return;
            }



            // The snapshot's Label serves as the layout's file path.
            DataSetSnapshot thelayout = (DataSetSnapshot)dataSources[selindex];
            string xmlpath = thelayout.Label;
            if (saveAsDefault)
            {
                // The default layout is written only while applySavedChannelProperties is true,
                // and then to channelHistoryFilePath instead of its own label.
                if (!applySavedChannelProperties)
                {
                    return;
                }

                xmlpath = channelHistoryFilePath;
            }
            // MergeTemplateFile receives the snapshot data, the target path and the layout index.
            MergeTemplateFile(thelayout.SnapshotData, xmlpath, selindex);
        }

        /// <summary>
        /// Refreshes the active layout from the current chart state, then saves every layout,
        /// treating index 0 as the default.
        /// </summary>
        public void SaveAllLayoutIfChanged()
        {
            if (selectedChannelIndex != -1)
            {
                string layoutPath = "";
                try
                {
                    // If the entry is not a DataSetSnapshot or the index is out of range, an empty
                    // path is passed on instead of an exception.
                    layoutPath = ((DataSetSnapshot)dataSources[selectedChannelIndex]).Label;
                }
                catch
                {
                    layoutPath = "";
                }
                UpdateLayout(selectedChannelIndex, layoutPath);
            }

            // Null entries in dataSources are skipped inside SaveChannelLayout.
            for (int i = 0; i < TemplateComboBox.Items.Count; i++)
            {
                SaveChannelLayout(i == 0, i);
            }
        }

        /// <summary>Applies the channel settings stored in a layout to the series of the charts.</summary>
        private void LoadChannelSettings(DataSet ds)
        {
            ResetPendingIndices();

            // A layout counts as legacy unless its Version table reaches 1.0.0.0.
            bool legacyFormat = true;
            if (ds.Tables.Contains("Version"))
            {
                VersionModule.MyVersion fileVersion = new VersionModule.MyVersion();
                fileVersion.Major = 0;
                fileVersion.Minor = 0;
                fileVersion.Build = 0;
                fileVersion.Revision = 0;
                try
                {
                    fileVersion.Major = (int)ds.Tables["Version"].Rows[0]["Major"];
                    fileVersion.Minor = (int)ds.Tables["Version"].Rows[0]["Minor"];
                    fileVersion.Build = (int)ds.Tables["Version"].Rows[0]["Build"];
                    fileVersion.Revision = (int)ds.Tables["Version"].Rows[0]["Revision"];
                }
                catch
                {
                }

                VersionModule.MyVersion firstVersion = new VersionModule.MyVersion();
                firstVersion.Major = 1;
                firstVersion.Minor = 0;
                firstVersion.Build = 0;
                firstVersion.Revision = 0;

                if (VersionModule.VersioneMaggioreOUguale_Main(fileVersion, firstVersion))
                {
                    legacyFormat = false;
                }
            }

            Dictionary<string, string> uniqueIdToGuid = new Dictionary<string, string>();
            DataTable channels = ds.Tables["Channel"];

            // Each series known to SeriesData is matched against the Channel rows; a series left
            // unmatched is hidden at the end.
            foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                string formula = SeriesData.GetFormula(guid).Trim();
                bool matched = false;

                // Series with a formula are never matched against layout rows, so loading a layout
                // always hides them.
                if (formula == "")
                {
                    foreach (DataRow row in channels.Rows)
                    {
                        string uniqueId = "";
                        string displayName = "";
                        string name = "";
                        string deviceName = "";
                        string rowFormula = "";

                        // Every text column is optional; a missing one leaves its value empty, and
                        // DisplayName falls back to Name.
                        if (channels.Columns.Contains("Formula"))
                        {
                            rowFormula = row["Formula"].ToString().Trim();
                        }
                        if (channels.Columns.Contains("UniqueID"))
                        {
                            uniqueId = row["UniqueID"].ToString();
                        }
                        if (channels.Columns.Contains("Name"))
                        {
                            name = row["Name"].ToString();
                        }
                        if (channels.Columns.Contains("DisplayName"))
                        {
                            displayName = row["DisplayName"].ToString();
                        }
                        else if (channels.Columns.Contains("Name"))
                        {
                            displayName = row["Name"].ToString();
                        }
                        if (channels.Columns.Contains("DeviceName"))
                        {
                            deviceName = row["DeviceName"].ToString();
                        }

                        // Rows that carry a formula never match a series.
                        if (rowFormula == "")
                        {
                            // Legacy layouts match on display name alone, comparing it with
                            // DesNormalizzaNomeC of the series' display name, or of its factory
                            // name when that is empty.
                            if (legacyFormat)
                            {
                                if (SeriesData.GetChannelDisplayName(guid) == "")
                                {
                                    matched = ProjectLibrary.DesNormalizzaNomeC(SeriesData.GetChannelFactoryName(guid)) == displayName;
                                }
                                else
                                {
                                    matched = ProjectLibrary.DesNormalizzaNomeC(SeriesData.GetChannelDisplayName(guid)) == displayName;
                                }
                            }
                            else
                            {
                                // Newer layouts need display name, factory name and device name to
                                // all be equal.
                                matched = SeriesData.GetChannelDisplayName(guid) == displayName
                                    && SeriesData.GetChannelFactoryName(guid) == name
                                    && SeriesData.GetDeviceName(guid) == deviceName;
                            }
                        }

                        if (matched)
                        {
                            if (uniqueId != "")
                            {
                                // Add throws when a second matched row has the same UniqueID.
                                uniqueIdToGuid.Add(uniqueId, guid);
                            }

                            // Enabled, Minimum, Maximum and Color are read without a column check,
                            // so the table must contain them; a series is shown only if it is
                            // managed and its row is enabled.
                            bool visible = SeriesData.GetManaged(guid) & (bool)row["Enabled"];
                            SeriesData.SetSeriesVisible(guid, visible);
                            if (IsSeriesVisible(mainChart, guid) != visible)
                            {
                                SetSeriesVisible(mainChart, guid, visible);
                                SetSeriesVisible(overviewChart, guid, visible);
                            }

                            double minimum = (double)row["Minimum"];
                            double maximum = (double)row["Maximum"];
                            // Minimum and maximum go into SeriesData only when they differ by more
                            // than 0.000001, while the axis ranges below are set either way.
                            if (Math.Abs(minimum - maximum) > 0.000001)
                            {
                                SeriesData.SetMinimum(guid, minimum);
                                SeriesData.SetMaximum(guid, maximum);
                            }

                            int axisIndex = GetAssignedYAxisIndex(mainChart, guid);
                            // The handler is detached so that setting the range here does not run
                            // OnYAxisRangeChanged; only the main chart's axis has it toggled.
                            mainChart.ViewXY.YAxes[axisIndex].RangeChanged -= OnYAxisRangeChanged;
                            if (mainChart.ViewXY.YAxes[axisIndex].Minimum != minimum)
                            {
                                mainChart.ViewXY.YAxes[axisIndex].Minimum = minimum;
                            }
                            if (mainChart.ViewXY.YAxes[axisIndex].Maximum != maximum)
                            {
                                mainChart.ViewXY.YAxes[axisIndex].Maximum = maximum;
                            }
                            if (overviewChart.ViewXY.YAxes[axisIndex].Minimum != minimum)
                            {
                                overviewChart.ViewXY.YAxes[axisIndex].Minimum = minimum;
                            }
                            if (overviewChart.ViewXY.YAxes[axisIndex].Maximum != maximum)
                            {
                                overviewChart.ViewXY.YAxes[axisIndex].Maximum = maximum;
                            }
                            mainChart.ViewXY.YAxes[axisIndex].RangeChanged += OnYAxisRangeChanged;

                            if (channels.Columns.Contains("AxisIsVisible"))
                            {
                                // The saved axis visibility is stored as is, but the axis is shown
                                // only when its series is visible too.
                                bool axisVisible = (bool)row["AxisIsVisible"];
                                SeriesData.SetAxisVisible(guid, axisVisible);
                                axisVisible &= visible;
                                if (mainChart.ViewXY.YAxes[axisIndex].Visible != axisVisible)
                                {
                                    mainChart.ViewXY.YAxes[axisIndex].Visible = axisVisible;
                                }
                            }

                            int oleColor = (int)row["Color"];
                            // With the WhiteBackground setting on, which is the default when it is
                            // absent, a saved white becomes black.
                            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString && oleColor == ColorTranslator.ToOle(Color.White))
                            {
                                oleColor = ColorTranslator.ToOle(Color.Black);
                            }
                            Color color = ColorTranslator.FromOle(oleColor);
                            if (SeriesData.GetSide(guid) == CommonEnums.SIDE.Right)
                            {
                                // Right-side series are stored darkened by 50, and the line is
                                // drawn with that colour adjusted for the background.
                                color = ControlPaint.Dark(color, 50f);
                            }
                            SeriesData.SetColor(guid, color);
                            SetSeriesLineColor(guid, AdjustColorForBackground(color));

                            if (channels.Columns.Contains("Format"))
                            {
                                SeriesData.SetFormat(guid, (string)row["Format"]);
                            }

                            if (channels.Columns.Contains("Thickness"))
                            {
                                int thickness = (int)row["Thickness"];
                                SeriesData.SetThickness(guid, thickness);
                                SetSeriesLineWidth(guid, thickness);
                            }

                            if (channels.Columns.Contains("LineType"))
                            {
                                ApplySeriesLineType(guid, SeriesData.GetLineType(guid), (int)row["LineType"]);
                            }

                            // Without a SegmentIndex column the segment is left unchanged; either
                            // way the loop ends, so only the first matching row applies.
                            if (!channels.Columns.Contains("SegmentIndex"))
                            {
                                break;
                            }

                            int segment = (int)row["SegmentIndex"];
                            // Negative segment indices are clamped to 0.
                            if (segment < 0)
                            {
                                segment = 0;
                            }
                            SeriesData.SetSegment(guid, segment);
                            break;
                        }
                    }
                }

                if (!matched)
                {
                    // An unmatched series is hidden in both charts and in SeriesData, but only if
                    // the main chart shows it now.
                    if (IsSeriesVisible(mainChart, guid))
                    {
                        SetSeriesVisible(mainChart, guid, false);
                        SetSeriesVisible(overviewChart, guid, false);
                        SeriesData.SetSeriesVisible(guid, false);
                    }

                    // The axis assigned to the hidden series is hidden as well.
                    int hiddenAxisIndex = GetAssignedYAxisIndex(mainChart, guid);
                    if (mainChart.ViewXY.YAxes[hiddenAxisIndex].Visible)
                    {
                        mainChart.ViewXY.YAxes[hiddenAxisIndex].Visible = false;
                        SeriesData.SetAxisVisible(guid, false);
                    }
                }
            }

            // The grid is rebuilt from SeriesData and the splitter refitted to the new columns.
            RefreshSeriesGrid();
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
        }

        private void OnSeriesTitleMouseMove(object sender, MouseEventArgs e)
        {
        }

        private void OnSeriesTitleMouseEnter(object sender, MouseEventArgs e)
        {
            // The title's Tag holds the series GUID; an empty tag only changes the title's style.
            SeriesTitle title = (SeriesTitle)sender;
            EmphasizeSeriesTitle(title);
            string guid = (string)title.Tag;
            if (guid != "")
            {
                SetSeriesHighlight(mainChart, guid);
                // A negative row index means the series has no row in the grid.
                int rowIndex = GetDataGridRowIndexFromGUID(guid);
                if (rowIndex >= 0)
                {
                    HighlightGridRow(rowIndex);
                }
            }
        }

        private void HighlightGridRow(int rowIndex)
        {
            // Only one highlighted row is tracked, in highlightedRowIndex, so the previous one is
            // cleared first.
            if (highlightedRowIndex >= 0)
            {
                ClearGridRowHighlight(highlightedRowIndex);
            }
            // Orange marks the row that matches the hovered title or cell.
            seriesGrid.Rows[rowIndex].DefaultCellStyle.BackColor = Color.Orange;
            highlightedRowIndex = rowIndex;
            // Also raises the selected side change for the row.
            ShowSelectedRow(rowIndex);
        }

        private void ClearGridRowHighlight(int rowIndex)
        {
            // An index past the row count leaves both the colour and highlightedRowIndex untouched.
            if (rowIndex < seriesGrid.Rows.Count)
            {
                // highlightedRowIndex is reset to -1 whichever row is cleared.
                seriesGrid.Rows[rowIndex].DefaultCellStyle.BackColor = Color.Empty;
                highlightedRowIndex = -1;
            }
        }

        /// <summary>
        /// Undoes OnSeriesTitleMouseEnter: restores the title, removes the chart highlight and
        /// clears the row.
        /// </summary>
        private void OnSeriesTitleMouseLeave(object sender, MouseEventArgs e)
        {
            SeriesTitle title = (SeriesTitle)sender;
            RestoreSeriesTitle(title);
            string guid = (string)title.Tag;
            if (guid != "")
            {
                RemoveSeriesHighlight(mainChart, guid);
                int rowIndex = GetDataGridRowIndexFromGUID(guid);
                if (rowIndex >= 0)
                {
                    ClearGridRowHighlight(rowIndex);
                }
            }
        }

        private void EmphasizeSeriesTitle(SeriesTitle title)
        {
            // A new bold Font of the same family and size replaces the title font, and the title
            // turns gold.
            title.Font = new Font(title.Font.FontFamily.Name, title.Font.Size, FontStyle.Bold);
            title.Color = Color.Gold;
        }

        private void RestoreSeriesTitle(SeriesTitle title)
        {
            // Back to a regular font and white, the look this code gives an unemphasized title.
            title.Font = new Font(title.Font.FontFamily.Name, title.Font.Size, FontStyle.Regular);
            title.Color = Color.White;
        }

        private void OnSeriesGridCellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Header cells give a negative row index, which SelectSeriesRow ignores.
            SelectSeriesRow(e.RowIndex);
        }

        /// <summary>
        /// Highlights the series from the grid side: row, chart line and title together.
        /// </summary>
        private void SelectSeriesRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                string guid = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                HighlightGridRow(rowIndex);
                SetSeriesHighlight(mainChart, guid);
                EmphasizeSeriesTitle(GetSeriesTitle(guid));
            }
        }

        private void OnSeriesGridCellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            DeselectSeriesRow(e.RowIndex);
        }

        /// <summary>
        /// Reverses SelectSeriesRow for the row the mouse leaves.
        /// </summary>
        private void DeselectSeriesRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                string guid = Convert.ToString(seriesGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                ClearGridRowHighlight(rowIndex);
                RemoveSeriesHighlight(mainChart, guid);
                RestoreSeriesTitle(GetSeriesTitle(guid));
            }
        }

        private void ShowSelectedRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                // Passes only valid row indices on to RaiseSelectedSideChanged.
                RaiseSelectedSideChanged(rowIndex);
            }
        }

        /// <summary>The function <c>ClickDefaultChannelButton</c> restores the default layout.</summary>
        public void ClickDefaultChannelButton()
        {
            // Index 0 is the default layout, the same one RemoveSelectedChannel falls back to.
            SelectLayout(0, true, false, true);
        }

        /// The function <c>ResolveFormulaChannelNames</c> replaces the channel identifiers written between braces in a formula with the channel names.
        /// <param name="user_formula">String, source code of user's formula.</param>
        /// <returns>The formula with the display name, or else the factory name, of each referenced channel.</returns>
        private string ResolveFormulaChannelNames(string user_formula)
        {
            // An empty formula is returned as is.
            if (user_formula == "")
            {
                return "";
            }


            string userFormula_DisplayName = user_formula;
            //making-up String Formula.


            int startcharindex = 0;
            int endex = 0;
            // Loops while a '{' remains from startcharindex and the first '}' from there comes
            // after it; for "{a}+{b}" both pairs are handled.
            while (user_formula.IndexOf("{", startcharindex) >= 0 && user_formula.IndexOf("}", startcharindex) > user_formula.IndexOf("{", startcharindex))
            {
                string channelGuid = "";
                // The text between the braces is taken as the channel GUID, and endex is updated
                // by the call.
                StringModule.EstrapolaStringaFraDelimitatori(startcharindex + 1, user_formula, "{", "}", ref channelGuid, ref startcharindex, ref endex, true);

                string displ = SeriesData.GetChannelDisplayName(channelGuid);

                if (displ == "")
                {
                    displ = SeriesData.GetChannelFactoryName(channelGuid);
                }
                // Replace changes every occurrence of this GUID in the result, while the search
                // keeps reading the unchanged input.
                userFormula_DisplayName = userFormula_DisplayName.Replace("{" + channelGuid + "}", "{" + displ + "}");

                // The search goes on after endex, past the pair just handled.
                startcharindex = endex + 1;
            }
            return userFormula_DisplayName;

        }

        private void OnSplitterMoved(object sender, EventArgs e)
        {
            // Refits using the current auto-position setting.
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
        }

        public void RegenEvents()
        {
            // Begin and End update calls batch the restyling of each chart.
            BeginPrimaryChartUpdate();

            //Aggiorna lo stile dei cursori di evento
            for (int i = mainChart.ViewXY.LineSeriesCursors.Count - 1; i > 1; i--)
            {
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Width = eventLineWidth;
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Pattern = EventLinePattern;
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = EventLineColor;
            }

            // Annotations are numbered per line, in the order they appear in the annotation list.
            for (int lineIndex = 0; lineIndex < ChartCount; lineIndex++)
            {
                int wheretogoindex = 0;

                // Index 0 is skipped; each other annotation's Tag must be a boxed int naming its
                // line, or the cast throws.
                for (int anno = 1; anno < mainChart.ViewXY.Annotations.Count; anno++)
                {
                    if ((int)mainChart.ViewXY.Annotations[anno].Tag == lineIndex)
                    {
                        wheretogoindex = wheretogoindex + 1;
                        // An annotation is shown when the index or the offset is to be displayed.
                        mainChart.ViewXY.Annotations[anno].Visible = EventOffsetOnAnnotation || EventIndexOnAnnotation;
                        double tempoffset = 0;

                        if (wheretogoindex > 1)
                        {
                            // Later events measure their offset from the annotation just before
                            // them in the list.
                            tempoffset = mainChart.ViewXY.Annotations[anno].TargetAxisValues.X - mainChart.ViewXY.Annotations[anno - 1].TargetAxisValues.X;
                        }
                        else
                        {
                            // The first event of a line measures from that line's X minimum; with
                            // XMinimums 0.5 and events at 2.0 and 5.5, the texts are " 1) 1.5" and
                            // " 2) 3.5".
                            tempoffset = mainChart.ViewXY.Annotations[anno].TargetAxisValues.X - XMinimums[lineIndex];
                        }

                        string formattedannot = "";
                        if (EventIndexOnAnnotation)
                        {
                            formattedannot = formattedannot + " " + wheretogoindex.ToString() + ")";
                        }


                        if (EventOffsetOnAnnotation)
                        {
                            // "0.####" prints up to four decimals, with no trailing zeros.
                            formattedannot = formattedannot + " " + tempoffset.ToString("0.####");
                        }

                        mainChart.ViewXY.Annotations[anno].Text = formattedannot;
                    }
                }
            }



            EndPrimaryChartUpdate();
            BeginSecondaryChartUpdate();
            // The overview chart gets the same cursor styling; its annotations are not changed
            // here.
            for (int i = overviewChart.ViewXY.LineSeriesCursors.Count - 1; i > 1; i--)
            {
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Width = eventLineWidth;
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Pattern = EventLinePattern;
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = EventLineColor;
            }

            EndSecondaryChartUpdate();
        }
        #region Player
        /// <summary>
        /// Setting true starts playback from the last used cursor, and setting false gives mouse
        /// control back to all four cursors.
        /// </summary>
        public bool PlayTask
        {
            get { return isPlaying; }
            set
            {
                if (value == true)
                {
                    // The start tick count and start X let playback measure elapsed time and
                    // position from this moment.
                    playingStartTicks = Environment.TickCount;

                    // Start X comes from primaryCursor when the last used index is 0, otherwise
                    // from Cursor2; in both cases all four cursors stop reacting to the mouse.
                    if (lastUsedCursorIndex == 0)
                    {
                        playingStartX = primaryCursor.ValueAtXAxis;
                        primaryCursor.MouseInteraction = false;
                        Cursor2.MouseInteraction = false;
                        secondaryCursor.MouseInteraction = false;
                        FourthCursor.MouseInteraction = false;
                    }
                    else
                    {
                        playingStartX = Cursor2.ValueAtXAxis;
                        primaryCursor.MouseInteraction = false;
                        Cursor2.MouseInteraction = false;
                        secondaryCursor.MouseInteraction = false;
                        FourthCursor.MouseInteraction = false;
                    }

                    // The worker is started before isPlaying becomes true.
                    StartWorker("PLAYTASK");
                }
                else
                {

                    primaryCursor.MouseInteraction = true;
                    Cursor2.MouseInteraction = true;
                    secondaryCursor.MouseInteraction = true;
                    FourthCursor.MouseInteraction = true;
                }

                // isPlaying is stored for both true and false.
                isPlaying = value;
            }
        }

        public long PlayingStartTime
        {
            get { return playingStartTicks; }
        }

        public double PlayingStartX
        {
            get { return playingStartX; }
        }

        #endregion

        /// <summary></summary>
        private void OnAutoPositionRequested(object sender, EventArgs e)
        {
            // Forces auto positioning whatever ChannelGridAndChartSplitAutoPosition holds.
            FitSplitterToGridColumns(true);
        }

        /// The function <c>ClearChannelHistoy</c> deletes the channel history file after the user's confirmation.
        public void ClearChannelHistoy()
        {
            string[] arr = null;
            // Only a Yes answer to message 37 deletes the file; No is the default button.
            if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.YesNo | MsgBoxStyle.DefaultButton2, 37, arr) == MsgBoxResult.Yes)
            {
                try
                {
                    // Delete failures are reported, and the file may then remain.
                    File.Delete(channelHistoryFilePath);
                }
                catch (Exception ex)
                {
                    // File.Delete does not throw for a missing file, so this shows errors such as
                    // a locked file or denied access.
                    MessageBox.Show(ex.Message);
                }
            }
        }

        public void SetApplySavedChannelProperties(bool _ApplySavedChannelProperties)
        {
            // This flag decides whether the default layout is written to the channel history file
            // when layouts are saved.
            applySavedChannelProperties = _ApplySavedChannelProperties;
        }

        /// The function <c>OnColumnDisplayIndexChanged</c> stores the display order of the grid columns.
        /// <param name="sender">Object of <see cref="System.Object"/> class, sets the event's sender.</param>
        /// <param name="e">Object of <see cref="System.Windows.Forms.DataGridViewColumnEventArgs"/> class, sets the event's arguments.</param>
        private void OnColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
        {
            // Stores the whole order on each change, not just the moved column.
            DataGridViewColumnCollection cols = seriesGrid.Columns;
            string colsorder = "";

            for (int i = 0; i < cols.Count; i++)
            {
                // Display indices are joined in column order with a trailing comma; three columns
                // with the first two swapped give "1,0,2,".
                colsorder += cols[i].DisplayIndex.ToString() + ",";
            }


            SaveColumnOrder(colsorder);
        }

        /// The function <c>SaveColumnOrder</c> saves the column customization.
        /// <param name="colorder">
        /// Set a string looking like this
        /// "0,1,2,3,4,5,6,7,8"
        /// Where "0, 1, 2 .." stands for the display indexes of the columns, in column order.
        /// </param>
        private void SaveColumnOrder(string colorder)
        {
            // The order is kept in user settings and saved at once.
            ZentaRio.Properties.Settings.Default.SeriesColumnOrder = colorder;
            ZentaRio.Properties.Settings.Default.Save();
        }

        /// The function applies the saved display order to the columns of the grid.
        /// <param name="dgv">Object of <see cref="System.Windows.Forms.DataGridView"/> class.</param>
        public void RestoreColumnOrder(DataGridView dgv)
        {
            string colfilename = ZentaRio.Properties.Settings.Default.SeriesColumnOrder;
            // An empty setting leaves the designer's column order.
            if (colfilename == "")
            {
                return;
            }

            // Detached while indices are set, so each assignment does not save a half-applied
            // order.
            dgv.ColumnDisplayIndexChanged -= OnColumnDisplayIndexChanged;


            // The trailing comma gives one extra empty element, which is never read while the
            // string has one entry per column.
            string[] sdisplayindexes = colfilename.Split(new char[] { ',' });

            DataGridViewColumnCollection cols = dgv.Columns;
            for (int i = 0; i < cols.Count; i++)
            {
                try
                {
                    // Columns beyond the saved list keep their position.
                    if (sdisplayindexes.Length > i)
                    {
                        // A bad number or an out-of-range index throws, is logged, and only that
                        // column is skipped.
                        cols[i].DisplayIndex = Convert.ToInt32(sdisplayindexes[i]);
                    }
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                }
            }

            // Reattached so that later user moves are saved again.
            dgv.ColumnDisplayIndexChanged += OnColumnDisplayIndexChanged;

        }
    }
}
