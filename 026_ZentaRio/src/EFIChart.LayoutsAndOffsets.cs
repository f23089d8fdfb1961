/*
 * Keeps a catalog of channel layouts in two parallel lists: TemplateComboBox.Items holds the
 * display names and dataSources holds the DataSetSnapshot entries. Index 0 is the default entry,
 * backed by channelHistoryFilePath, and later indices are layout XML files listed in a plain-text
 * catalog file. Selecting a layout pushes its Channel table into the charts while cursor events
 * are switched off and chart updates are batched. OffsettaGrafico shifts everything tagged with
 * one file side along X and widens both X axes to cover FileA and FileC. The export methods
 * resample the visible managed FileA series onto the visible time points of the first such series.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Microsoft.VisualBasic;
using CalneZa;
using ElneTix;
using System.IO;
using DataSetWrappers;

namespace ZentaRio
{
    public partial class EFIChart : UserControl
    {
        #region CLAYOUTCATALOG

        /// <summary>
        /// Accepts the DataSet only if it is named "CTLayoutTemplate" and has a Channel table with
        /// Name, Enabled, Minimum, Maximum and Color columns. It then wraps it in a DataSetSnapshot
        /// labelled with the file path. When not modifying, it appends the snapshot and returns the
        /// new index through _r_Position. When modifying, it replaces the entry at _r_Position. On
        /// rejection it returns false, and sets _r_Position to -1 only when not silent, so a silent
        /// caller keeps its own position.
        /// </summary>
        private bool TryAddLayoutDataSet(bool _SilentMode, DataSet _DataSet, string _FileName, ref int _r_Position, bool _Modify)
        {
            if (_DataSet.DataSetName == "CTLayoutTemplate")
            {
                if (_DataSet.Tables.Contains("Channel"))
                {
                    // The single & evaluates all five column checks, and every one of them must
                    // hold.
                    if (_DataSet.Tables["Channel"].Columns.Contains("Name") & _DataSet.Tables["Channel"].Columns.Contains("Enabled") & _DataSet.Tables["Channel"].Columns.Contains("Minimum") & _DataSet.Tables["Channel"].Columns.Contains("Maximum") & _DataSet.Tables["Channel"].Columns.Contains("Color"))
                    {
                        var _CLayout = new DataSetSnapshot(_DataSet, _FileName);
                        if ((!_Modify))
                        {
                            // Items.Add returns the index of the new item, and dataSources is
                            // appended right after. The two lists therefore share indexes only as
                            // long as they had equal counts beforehand.
                            _r_Position = TemplateComboBox.Items.Add(Path.GetFileNameWithoutExtension(_FileName.ToUpper()));
                            dataSources.Add(_CLayout);
                        }
                        else
                        {
                            // Position 0 is the default entry: its combo text is the translated
                            // DefaultChannelList label rather than a file name.
                            if (_r_Position > 0)
                            {
                                TemplateComboBox.Items[_r_Position] = Path.GetFileNameWithoutExtension(_FileName.ToUpper());
                            }
                            else
                            {
                                TemplateComboBox.Items[0] = ElneTix.LanguageAndUIStaticClass.Tr("DefaultChannelList");
                            }

                            // Modify mode swaps the snapshot object in place, so the combo index
                            // and the dataSources index stay paired.
                            dataSources[_r_Position] = _CLayout;
                        }
                    }
                    else
                    {
                        if ((!_SilentMode))
                        {
                            _r_Position = -1;
                        }

                        return false;
                    }
                }
                else
                {
                    if ((!_SilentMode))
                    {
                        _r_Position = -1;
                    }

                    return false;
                }
            }
            else
            {
                if ((!_SilentMode))
                {
                    _r_Position = -1;
                }

                return false;
            }

            _DataSet.Dispose();
            return true;
        }

        /// <summary>
        /// Loads one layout XML file into the catalog. In non-silent mode it searches entries from
        /// index 1 (skipping the default) for a label equal to _LayoutPath, ignoring case. A
        /// duplicate when adding shows message 34 with the upper-cased file title and fails. When
        /// modifying, the found index becomes the position to overwrite. Silent mode skips the
        /// search and always overwrites at the caller's _r_Position; InitializeLayouts uses this
        /// for entry 0.
        /// </summary>
        private bool LoadLayoutFile(bool _SilentMode, string _LayoutPath, ref int _r_Position, bool _Modify)
        {
            bool _FileExists = false;
            string _Title = System.IO.Path.GetFileNameWithoutExtension(_LayoutPath).ToUpper();
            if (_SilentMode)
            {
                // In silent mode the load is always treated as a replacement, so
                // TryAddLayoutDataSet takes its modify branch at the given position.
                _FileExists = true;
            }
            else
            {
                for (int _I = 1, loopTo = dataSources.Count - 1; _I <= loopTo; _I++)
                {
                    if (_LayoutPath.ToUpper() == ((DataSetSnapshot)dataSources[_I]).Label.ToUpper())
                    {
                        if ((!_Modify))
                        {
                            string[] MessageParams = new string[1]{_Title.ToUpper()
                            };
                            LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 34, MessageParams);
                            return false;
                        }
                        else
                        {
                            _r_Position = _I;
                            // _FileExists really means "already in the catalog" and is passed on
                            // as _Modify. If modify mode finds no match, it stays false and the
                            // file is appended as a new entry.
                            _FileExists = true;
                            break;
                        }
                    }
                }
            }

            var _DataSet = new DataSet();
            if (File.Exists(_LayoutPath))
            {
                try
                {
                    // ReadSchema uses the schema stored inside the file. Any exception, such as
                    // bad XML or an unreadable file, falls into the catch and returns false.
                    _DataSet.ReadXml(_LayoutPath, XmlReadMode.ReadSchema);
                    return TryAddLayoutDataSet(_SilentMode, _DataSet, _LayoutPath, ref _r_Position, _FileExists);
                }
                catch
                {
                    if ((!_SilentMode))
                    {
                        _r_Position = -1;
                    }

                    return false;
                }
            }
            else
            {
                // A silent load of a missing file creates it. A template is built at _r_Position,
                // its Channel rows are emptied and it is written with its schema, so the next
                // silent load finds a readable file. True is returned, so InitializeLayouts then
                // selects entry 0 with data updates.
                if (_SilentMode)
                {
                    Set_CLayoutCatalog(_r_Position, _LayoutPath);

                    DataSetSnapshot layout_struct = (DataSetSnapshot)dataSources[_r_Position];
                    layout_struct.SnapshotData.Tables["Channel"].Rows.Clear();
                    layout_struct.SnapshotData.WriteXml(_LayoutPath, XmlWriteMode.WriteSchema);
                    return true;
                }
                else
                {
                    // A missing file in non-silent mode only returns false and leaves _r_Position
                    // as the caller set it.
                    return false;
                }
            }
        }

        /// <summary>
        /// Switches the active layout to _Position. A label equal to currentLayoutLabel returns at
        /// once, before the combo is touched. Otherwise the previously selected entry, when one
        /// exists and its label differs, gets a freshly built template DataSet through
        /// Set_CLayoutCatalog. When _UpdateData is set, the new Channel table is applied to the
        /// charts. Finally the combo selection follows _Position, and the catalog file is rewritten
        /// only when _SaveOldLayout is set.
        /// </summary>
        private void SelectLayout(int _Position, bool _UpdateData, bool _SaveOldLayout, bool _SilentMode)
        {
            string _NewLayout = "";
            if ((dataSources[_Position] != null))
            {
                try
                {
                    // A failed cast or a null entry leaves the label empty, so two unlabelled
                    // entries compare equal at the check below.
                    _NewLayout = ((DataSetSnapshot)dataSources[_Position]).Label;
                }
                catch
                {
                    _NewLayout = "";
                }
            }

            // Selecting the layout that is already active does nothing. currentLayoutLabel holds
            // the label of the current layout.
            if (currentLayoutLabel == _NewLayout)
            {
                return;
            }

            currentLayoutLabel = _NewLayout;
            // -1 means no layout has been selected yet, so there is no old entry to reset.
            if (selectedChannelIndex != -1)
            {
                string _OldLayout = "";
                try
                {
                    _OldLayout = ((DataSetSnapshot)dataSources[selectedChannelIndex]).Label;
                }
                catch
                {
                    _OldLayout = "";
                }

                if (_NewLayout != _OldLayout)
                {
                    // Set_CLayoutCatalog keeps the old entry's object and label and swaps only its
                    // SnapshotData, so the old entry stays listed under the same name.
                    Set_CLayoutCatalog(selectedChannelIndex, _OldLayout);
                }
            }

            // Set before loading, because the update block reads its DataSet through
            // selectedChannelIndex.
            selectedChannelIndex = _Position;
            if (_UpdateData)
            {
                try
                {
                    // Any exception while applying the layout is only printed through
                    // SuperDebugPrint. The selection still completes, and the finally block below
                    // still turns the cursor events back on.
                    DataSet _Catalog = ((DataSetSnapshot)dataSources[selectedChannelIndex]).SnapshotData;

                    // tolgo gli eventi dai cursori
                    SetPrimaryCursor0PositionEnabled(false);
                    SetPrimaryCursor0MouseDownEnabled(false);
                    SetPrimaryCursor0MouseUpEnabled(false);
                    SetPrimaryCursor1PositionEnabled(false);
                    SetPrimaryCursor1MouseDownEnabled(false);
                    SetPrimaryCursor1MouseUpEnabled(false);
                    SetSecondaryCursor0PositionEnabled(false);
                    SetSecondaryCursor0MouseClickEnabled(false);
                    SetSecondaryCursor1PositionEnabled(false);
                    SetSecondaryCursor1MouseClickEnabled(false);

                    // The inner finally ends both chart updates even if LoadChannelSettings,
                    // SetSeriesSegment or UpdateSeriesDataGrid throws, so neither chart is left
                    // inside an update.
                    BeginPrimaryChartUpdate();
                    BeginSecondaryChartUpdate();
                    try
                    {
                        LoadChannelSettings(_Catalog);
                        SetSeriesSegment();
                        UpdateSeriesDataGrid(_SilentMode);
                    }
                    finally
                    {
                        EndPrimaryChartUpdate();
                        EndSecondaryChartUpdate();
                    }

                    // Visibility is regenerated between the two batches. The constant line values
                    // below are then updated only after series and axis visibility are final.
                    RegenChartSeriesAndAxesVisibility_WithChartUpdate();

                    BeginPrimaryChartUpdate();
                    BeginSecondaryChartUpdate();
                    UpdateConstantLineValues();
                    EndPrimaryChartUpdate();
                    EndSecondaryChartUpdate();

                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                }
                finally
                {
                    // ri-abilito gli eventi dei cursori
                    SetSecondaryCursor0PositionEnabled(true);
                    SetSecondaryCursor0MouseClickEnabled(true);
                    SetSecondaryCursor1PositionEnabled(true);
                    SetSecondaryCursor1MouseClickEnabled(true);
                    SetPrimaryCursor0PositionEnabled(true);
                    SetPrimaryCursor0MouseDownEnabled(true);
                    SetPrimaryCursor0MouseUpEnabled(true);
                    SetPrimaryCursor1PositionEnabled(true);
                    SetPrimaryCursor1MouseDownEnabled(true);
                    SetPrimaryCursor1MouseUpEnabled(true);
                }
            }

            // The combo follows the new position only after loading. Because currentLayoutLabel
            // already holds the new label, any call back into SelectLayout for the same entry
            // stops at the label check.
            TemplateComboBox.SelectedIndex = _Position;
            if (_SaveOldLayout)
            {
                SaveLayoutCatalog();
            }
        }

        /// <summary>
        /// Writes the labels of entries 1 and up, one path per line, to the catalog file. When the
        /// "CommonLayout" setting text equals "True" or no chart file is loaded, the file is
        /// DefaultLayoutCatalog in the common directory. Otherwise it sits beside the chart with
        /// the chart's base name: a chart at folder\run1.ebl gives folder\run1 plus
        /// catalogFileExtension. InitializeLayouts reads the same path.
        /// </summary>
        private void SaveLayoutCatalog()
        {
            string _SessioneFile = "";
            // The setting is compared as text with true.ToString(), which is "True"; the
            // comparison is case-sensitive.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", false.ToString()).settingValue == true.ToString() || ChartName[0] == "")
            {
                _SessioneFile = CalneZa.EvneZa.Directory_Common_ECT() + "\\DefaultLayoutCatalog" + catalogFileExtension;
            }
            else
            {
                _SessioneFile = Path.GetDirectoryName(ChartName[0]) + "\\" + Path.GetFileNameWithoutExtension(ChartName[0]) + catalogFileExtension;
            }

            // Only the default entry remains, so no catalog is needed; any error while deleting is
            // swallowed.
            if (TemplateComboBox.Items.Count == 1)
            {
                // vedo se esiste il file e lo elimino solo se contiene il layout solo stati di base
                if (File.Exists(_SessioneFile))
                {
                    try
                    {
                        File.Delete(_SessioneFile);
                    }
                    catch
                    {
                    }
                }
            }
            else
            {
                var _OldCatalog = new List<string>();
                // Starts at 1 so the default entry, backed by channelHistoryFilePath, is never
                // written into the catalog.
                for (int _I = 1, loopTo = TemplateComboBox.Items.Count - 1; _I <= loopTo; _I++)
                {
                    string _LayoutPath = "";
                    try
                    {
                        _LayoutPath = ((DataSetSnapshot)dataSources[_I]).Label;
                    }
                    catch
                    {
                        _LayoutPath = "";
                    }

                    // Empty labels are skipped. If every label is empty, nothing is written and
                    // the existing file is neither overwritten nor deleted.
                    if (_LayoutPath != "")
                    {
                        _OldCatalog.Add(_LayoutPath);
                    }
                }

                if (_OldCatalog.Count > 0)
                {
                    try
                    {
                        // WriteAllLines replaces the whole file; IO errors are swallowed, so the
                        // previous catalog may remain.
                        File.WriteAllLines(_SessioneFile, _OldCatalog.ToArray());
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Puts a DataSet from BuildLayoutTemplateDataSet at _Position. A null entry, or one with
        /// an empty label, becomes a new snapshot labelled _LayoutPath. An existing labelled
        /// snapshot keeps its object and label and only gets the new data, so _LayoutPath is
        /// ignored in that case. _Position must already be a valid index of dataSources.
        /// </summary>
        private void Set_CLayoutCatalog(int _Position, string _LayoutPath)
        {
            var _DataSet = new DataSet();
            BuildLayoutTemplateDataSet(ref _DataSet);
            DataSetSnapshot _Catalog;
            if (dataSources[_Position] == null)
            {
                _Catalog = new DataSetSnapshot(_DataSet, _LayoutPath);
            }
            else if (((DataSetSnapshot)dataSources[_Position]).Label == "")
            {
                _Catalog = new DataSetSnapshot(_DataSet, _LayoutPath);
            }
            else
            {
                _Catalog = (DataSetSnapshot)dataSources[_Position];
                _Catalog.SnapshotData = _DataSet;
            }

            dataSources[_Position] = _Catalog;
        }

        #endregion

        /// <summary>
        /// Removes every entry except index 0 from both lists, working from the end so the
        /// remaining indexes stay paired. It then rebuilds the catalog from its file.
        /// </summary>
        public void StartLayouts(bool HideGridDuringUpdate)
        {
            while (TemplateComboBox.Items.Count > 1)
            {
                // The index comes from the combo count, so dataSources must hold the same number
                // of entries as the combo for the right item to go.
                dataSources.RemoveAt(TemplateComboBox.Items.Count - 1);
                TemplateComboBox.Items.RemoveAt(TemplateComboBox.Items.Count - 1);
            }

            InitializeLayouts(HideGridDuringUpdate);
        }

        /// <summary>
        /// Rebuilds the catalog entries from the catalog file, using the same path rule as
        /// SaveLayoutCatalog, then sets up the default entry 0. Each listed path is loaded
        /// non-silently as a new entry. Missing, malformed or duplicate files are skipped, and
        /// duplicates also show the message box. When applySavedChannelProperties is set,
        /// channelHistoryFilePath is loaded silently into entry 0 and selected. Otherwise entry 0
        /// gets a fresh template with its Channel rows cleared.
        /// </summary>
        private void InitializeLayouts(bool _HideGridDuringUpdate)
        {
            string _SessioneFile = "";
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", false.ToString()).settingValue == true.ToString() || ChartName[0] == "")
            {
                _SessioneFile = CalneZa.EvneZa.Directory_Common_ECT() + "\\DefaultLayoutCatalog" + catalogFileExtension;
            }
            else
            {
                _SessioneFile = Path.GetDirectoryName(ChartName[0]) + "\\" + Path.GetFileNameWithoutExtension(ChartName[0]) + catalogFileExtension;
            }

            int _ResultPosition;
            if (File.Exists(_SessioneFile))
            {
                var _LayoutPaths = new string[0];
                try
                {
                    _LayoutPaths = File.ReadAllLines(_SessioneFile);
                }
                catch
                {
                    // An unreadable catalog file returns here, which also skips the default entry
                    // setup and the combo selection below.
                    return;
                }

                for (int _I = 0, loopTo = _LayoutPaths.Length - 1; _I <= loopTo; _I++)
                {
                    string _LayoutPath = _LayoutPaths[_I];
                    _ResultPosition = -1;
                    // Each load starts at -1 and appends. Its result is ignored, so a bad line
                    // does not stop the lines after it.
                    LoadLayoutFile(false, _LayoutPath, ref _ResultPosition, false);
                }
            }

            _ResultPosition = 0;
            if (applySavedChannelProperties)
            {
                bool _Exists = LoadLayoutFile(true, channelHistoryFilePath, ref _ResultPosition, true);
                // _HideGridDuringUpdate is passed as SelectLayout's _SilentMode, and
                // _SaveOldLayout is false, so the catalog file is not rewritten while it is being
                // read.
                SelectLayout(_ResultPosition, _Exists, false, _HideGridDuringUpdate);
            }
            else
            {
                Set_CLayoutCatalog(_ResultPosition, channelHistoryFilePath);
                ((DataSetSnapshot)dataSources[_ResultPosition]).SnapshotData.Tables["Channel"].Rows.Clear();
            }

            // Entry 0 is selected in both branches. In the else branch SelectLayout is not called,
            // so selectedChannelIndex is set here directly.
            TemplateComboBox.SelectedItem = TemplateComboBox.Items[_ResultPosition];
            selectedChannelIndex = _ResultPosition;
        }

        /// <summary>
        /// Drops the comparison side (FileC): its series group is cleared, ChartCount becomes 1 and
        /// the SideC grid column is hidden. Both X axes, the cursor grid view and ZoomHandler are
        /// then reset to the FileA range, and XRangeChanged is raised.
        /// </summary>
        public void CloseComparisonFile()
        {
            ClearGroupWithSeriesChange(ElneTix.CommonEnums.SIDE.FileC, "");
            ChartCount = 1;
            ((DataGridView)seriesGrid).Columns["SideC"].Visible = false;

            // ripristino lo zoom iniziale
            double xmin = XMinimums[(int)ElneTix.CommonEnums.SIDE.FileA];
            double xmax = XMaximums[(int)ElneTix.CommonEnums.SIDE.FileA];
            ((AxisBase)mainChart.ViewXY.XAxes[0]).SetRange(xmin, xmax);
            ((AxisBase)overviewChart.ViewXY.XAxes[0]).SetRange(xmin, xmax);
            SetXViewForCursorGrid(xmin, xmax);
            ZoomHandler.Reset(xmin, xmax);
            RaiseXRangeChanged();
            UpdateSeriesDataGrid(true);
            ((Control)mainChart).Invalidate();
            ((Control)overviewChart).Invalidate();
        }

        /// <summary>
        /// Aligns the comparison file on the two cursors. The FileC shift is primaryCursor minus
        /// Cursor2, and Cursor2 is then moved onto primaryCursor. For example, primary at 12.0 and
        /// Cursor2 at 10.5 give an offset of 1.5, moving FileC right by 1.5.
        /// </summary>
        public void OffsetBetween2XValue()
        {
            double offset = primaryCursor.ValueAtXAxis - Cursor2.ValueAtXAxis;
            OffsetWithWaitCursor(offset);
            Cursor2.ValueAtXAxis = primaryCursor.ValueAtXAxis;
        }

        /// <summary>
        /// Asks the user for an X offset and applies it to FileC. A decimal point is allowed only
        /// when Duration[0] &gt; 0; otherwise only digits and minus are accepted. Cancelling, a
        /// failed conversion or any exception leaves the chart unchanged.
        /// </summary>
        public void OffsetComparedData()
        {
            bool lexxecancelled = false;
            var lexxeinputallowed = default(string);
            if (Duration[0] > 0d)
            {
                lexxeinputallowed = "0123456789.-";
            }
            else
            {
                lexxeinputallowed = "0123456789-";
            }

            string[] _MessageParams = null;
            string _offsetString = LanguageAndUIStaticClass.Filtered_Gestione_InputBox(ownerForm, 0, _MessageParams, "0", lexxeinputallowed, ref lexxecancelled, false);
            if ((!lexxecancelled))
            {
                try
                {
                    bool _Convert_OK = false;
                    // _Convert_OK reports whether the text converted; the offset is applied only
                    // when it did.
                    double _Offset = StringModule.ValVirgole(_offsetString, ref _Convert_OK);
                    if (_Convert_OK)
                        OffsetWithWaitCursor(_Offset);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Always shifts FileC. Exceptions from the shift are swallowed, so the wait cursor is
        /// reset afterwards in every case.
        /// </summary>
        private void OffsetWithWaitCursor(double _OffsetComparedData)
        {
            Cursor = Cursors.WaitCursor;
            try
            {
                OffsettaGrafico(_OffsetComparedData, ElneTix.CommonEnums.SIDE.FileC);
            }
            catch
            {
            }

            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Adds _OffsetAdded to the X position of everything tagged with _Side: series points,
        /// bands in both charts, line series cursors and main chart annotations. It then moves that
        /// side's stored X minimum and maximum and opens both X axes to the union of the FileA and
        /// FileC ranges. Example: FileA 0..100 and FileC 0..80 shifted by +30 gives FileC 30..110
        /// and axes 0..110.
        /// </summary>
        public void OffsettaGrafico(double _OffsetAdded, ElneTix.CommonEnums.SIDE _Side)
        {
            if (_Side == ElneTix.CommonEnums.SIDE.FileA)
            {
                // Shifting FileA also moves mainTimeOffset by the same amount.
                mainTimeOffset += _OffsetAdded;
            }

            BeginPrimaryChartUpdate();
            BeginSecondaryChartUpdate();
            // Iterates over a copy of the series dictionary, so the keys stay fixed while
            // ShiftSeriesXValues changes series data.
            foreach (string _GUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetSide(_GUID) == _Side)
                {
                    ShiftSeriesXValues(_GUID, _OffsetAdded);
                }
            }

            // Bands are matched by index between the two charts: overviewChart must have at least
            // as many bands as mainChart, in the same order. Each band's Tag must hold a boxed
            // SIDE, or the unboxing cast throws.
            for (int _I = 0, loopTo = mainChart.ViewXY.Bands.Count - 1; _I <= loopTo; _I++)
            {
                if ((ElneTix.CommonEnums.SIDE)(object)((MouseObject)mainChart.ViewXY.Bands[_I]).Tag == _Side)
                {
                    mainChart.ViewXY.Bands[_I].ValueBegin += _OffsetAdded;
                    mainChart.ViewXY.Bands[_I].ValueEnd += _OffsetAdded;
                    overviewChart.ViewXY.Bands[_I].ValueBegin += _OffsetAdded;
                    overviewChart.ViewXY.Bands[_I].ValueEnd += _OffsetAdded;
                }
            }

            // Starts at 2, so the first two line series cursors are never shifted.
            for (int _I = 2, loopTo1 = mainChart.ViewXY.LineSeriesCursors.Count - 1; _I <= loopTo1; _I++)
            {
                if ((ElneTix.CommonEnums.SIDE)(object)((MouseObject)mainChart.ViewXY.LineSeriesCursors[_I]).Tag == _Side)
                {
                    mainChart.ViewXY.LineSeriesCursors[_I].ValueAtXAxis += _OffsetAdded;
                    overviewChart.ViewXY.LineSeriesCursors[_I].ValueAtXAxis += _OffsetAdded;
                }
            }

            // Starts at 1, so the first annotation is never shifted. Only annotations in mainChart
            // are moved.
            for (int _I = 1, loopTo2 = mainChart.ViewXY.Annotations.Count - 1; _I <= loopTo2; _I++)
            {
                if ((ElneTix.CommonEnums.SIDE)(object)((MouseObject)mainChart.ViewXY.Annotations[_I]).Tag == _Side)
                {
                    mainChart.ViewXY.Annotations[_I].TargetAxisValues.X += _OffsetAdded;
                }
            }

            // XMinimums and XMaximums are indexed by the SIDE value cast to int.
            XMinimums[(int)_Side] = XMinimums[(int)_Side] + _OffsetAdded;
            XMaximums[(int)_Side] = XMaximums[(int)_Side] + _OffsetAdded;

            // apro lo zoom da tutti e 2 i lati in modo che SetXViewForCursorGrid
            // lavori sempre allo stesso modo
            double XMin = double.MaxValue;
            // Both starting values are overwritten by the comparisons below; the result is always
            // min(FileA, FileC) to max(FileA, FileC).
            double XMax = double.MinValue;
            if (XMinimums[(int)ElneTix.CommonEnums.SIDE.FileA] < XMinimums[(int)ElneTix.CommonEnums.SIDE.FileC])
            {
                XMin = XMinimums[(int)ElneTix.CommonEnums.SIDE.FileA];
            }
            else
            {
                XMin = XMinimums[(int)ElneTix.CommonEnums.SIDE.FileC];
            }

            if (XMaximums[(int)ElneTix.CommonEnums.SIDE.FileA] > XMaximums[(int)ElneTix.CommonEnums.SIDE.FileC])
            {
                XMax = XMaximums[(int)ElneTix.CommonEnums.SIDE.FileA];
            }
            else
            {
                XMax = XMaximums[(int)ElneTix.CommonEnums.SIDE.FileC];
            }

            ((AxisBase)mainChart.ViewXY.XAxes[0]).SetRange(XMin, XMax);
            ((AxisBase)overviewChart.ViewXY.XAxes[0]).SetRange(XMin, XMax);
            SetXViewForCursorGrid(XMin, XMax);
            ZoomHandler.Reset(XMin, XMax);
            RaiseXRangeChanged();
            EndPrimaryChartUpdate();
            EndSecondaryChartUpdate();
        }

        private void RaiseXRangeChanged()
        {
            if (zoomEventHandler != null)
            {
                zoomEventHandler.Invoke(this, EventArgs.Empty);
            }
        }

        private void RaiseSeriesChanged()
        {
            if (setMainFormMenuEventHandler != null)
            {
                setMainFormMenuEventHandler.Invoke(this, EventArgs.Empty);
            }
        }

        private void RaisePlayStopped()
        {
            if (playStoppedEventHandler != null)
            {
                playStoppedEventHandler.Invoke(this, EventArgs.Empty);
            }
        }

        private void RaiseSelectedSideChanged(int rowIndex)
        {
            // The SideC cell of the given row is stored in channelFileId before listeners are
            // notified. Convert.ToString turns a null cell into an empty string.
            channelFileId = Convert.ToString(((DataGridView)seriesGrid).Rows[rowIndex].Cells["SideC"].Value);
            if (currentFileChangedEventHandler != null)
            {
                currentFileChangedEventHandler.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Sets only the main chart's X range, inside its own update pair. It does not raise
        /// XRangeChanged or reset ZoomHandler.
        /// </summary>
        public void PerformProgrammaticMainChartXRange(double xmin, double xmax)
        {
            BeginPrimaryChartUpdate();
            ((AxisBase)mainChart.ViewXY.XAxes[0]).SetRange(xmin, xmax);
            EndPrimaryChartUpdate();
        }

        /// <summary>
        /// Overview chart counterpart of the method above, with the same limits.
        /// </summary>
        public void PerformProgrammaticZoomChartXRange(double xmin, double xmax)
        {
            BeginSecondaryChartUpdate();
            ((AxisBase)overviewChart.ViewXY.XAxes[0]).SetRange(xmin, xmax);
            EndSecondaryChartUpdate();
        }

        public int GetCursorsCount()
        {
            return ActiveCursorCount;
        }

        /// <summary>
        /// A value of 1 hides Cursor2 and FourthCursor, clears their labels and makes cursor 0 the
        /// last used. Any other value turns on two-cursor mode. Cursor2 and FourthCursor are placed
        /// a tenth of the visible X span after primaryCursor and secondaryCursor, clamped so
        /// Cursor2 does not pass the axis maximum. Example: axis 0..50 with primary at 48 gives an
        /// offset of 5, clamped to 2, so Cursor2 sits at 50.
        /// </summary>
        public void SetCursorsCount(int cc)
        {
            if (cc == 1)
            {
                ActiveCursorCount = 1;
                Cursor2.Visible = false;
                FourthCursor.Visible = false;
                CursorYLabel.Text = "";
                Cursor2ValueLabel.Text = "";
                SetLastUsedCursorIndex(0);
            }
            else
            {
                // The axis limits are captured first and written back after the cursors move, so
                // placing the cursors cannot leave the view changed.
                double minXValue = ((AxisBase)mainChart.ViewXY.XAxes[0]).Minimum;
                double maxXValue = ((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum;
                ActiveCursorCount = 2;

                // il cursore X1 (blu) deve passare qualche secondo dopo l'origine
                // questo in quanto se
                // in tanti file l'origine è attorno a 0 secondi diventa impossibile
                // metterci sopra il cursore e misurare l'inizio
                double _SecondsOffset = (((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum - ((AxisBase)mainChart.ViewXY.XAxes[0]).Minimum) / 10d;
                if (primaryCursor.ValueAtXAxis + _SecondsOffset > ((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum)
                {
                    _SecondsOffset = ((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum - primaryCursor.ValueAtXAxis;
                }

                Cursor2.ValueAtXAxis = primaryCursor.ValueAtXAxis + _SecondsOffset;
                Cursor2.Visible = true;
                // FourthCursor uses the offset already clamped for Cursor2; its own position is
                // not checked against the axis maximum.
                FourthCursor.ValueAtXAxis = secondaryCursor.ValueAtXAxis + _SecondsOffset;
                FourthCursor.Visible = true;
                ((AxisBase)mainChart.ViewXY.XAxes[0]).Minimum = minXValue;
                ((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum = maxXValue;
            }

            BeginPrimaryChartUpdate();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
            PositionCursorToolStrips();
        }

        public void PrintChart()
        {
            mainChart.PrintPreview("", "", true);
        }

        /// <summary>
        /// Darkens the highlight colour when the "WhiteBackground" setting text is "True" and
        /// lightens it otherwise. SerieIndice must be a valid index into highlightColors.
        /// </summary>
        private Color GetSeriesColor(int SerieIndice)
        {
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", true.ToString()).settingValue == true.ToString())
            {
                return ControlPaint.Dark(highlightColors[SerieIndice]);
            }
            else
            {
                return ControlPaint.Light(highlightColors[SerieIndice]);
            }
        }

        private Color GetEventLineColor()
        {
            return EventLineColor;
        }

        /// <summary>
        /// Returns black on a white background and white otherwise, matching the test in
        /// GetSeriesColor.
        /// </summary>
        private Color GetBackgroundInverseColor()
        {
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", true.ToString()).settingValue == true.ToString())
            {
                return Color.Black;
            }
            else
            {
                return Color.White;
            }
        }

        private void IgnoreEvent(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Exports the visible managed FileA series in the current X view to a 2D format.
        /// BuildExportParts fills a part with one row and one value channel per series, all on the
        /// same time points. manageMathOffline takes the variable sampling flag of the first
        /// matching series in dictionary order. Values are copied into a channels × records matrix,
        /// for example 3 channels of 200 points giving a 3×200 matrix, and passed on with the first
        /// time channel as timebase.
        /// </summary>
        public void ExportTo2DFormat()
        {
            string filename = Path.GetFileNameWithoutExtension(ChartName[0]).ToUpper();
            var _ExtractedChannelsByLayout = new ElneTix.PartClass(ElneTix.CommonEnums.dataFileTypeEnum.Stream);
            BuildExportParts(ref _ExtractedChannelsByLayout, Duration[0]);
            var manageMathOffline = false;
            foreach (string _GUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetManaged(_GUID) && SeriesData.GetSeriesVisible(_GUID) && SeriesData.GetSide(_GUID) == CommonEnums.SIDE.FileA)
                {
                    manageMathOffline = SeriesData.GetSamplingRateIsVariable(_GUID);
                    break;
                }
            }

            var TwoDClassObj = new ECTChartLibrary.TwoDClass(LanguageAndUIStaticClass.GetSelectedLanguage(), LanguageAndUIStaticClass.GetLinguaSel(), LanguageAndUIStaticClass.GetApplicationMenu(), LanguageAndUIStaticClass.GetCommonMenu());
            int channelCount = _ExtractedChannelsByLayout.Channels.Rows.Count;
            if (channelCount == 0)
                return;
            // The record count is read from the first channel row; with no visible managed FileA
            // series there is none and nothing is exported.
            int recordCount = Convert.ToInt32(_ExtractedChannelsByLayout.Channels.Rows[0]["DataRecordCount"]);
            var matrix = new double[channelCount, recordCount];
            for (int i = 0, loopTo = channelCount - 1; i <= loopTo; i++)
            {
                var tmptimes = new double[0];
                // A channel whose GetValues returns false keeps a row of zeros in the matrix.
                if (_ExtractedChannelsByLayout.CoordinatePuntiCanale[i].GetValues(ref tmptimes))
                {
                    for (int j = 0, loopTo1 = recordCount - 1; j <= loopTo1; j++)
                        matrix[i, j] = tmptimes[j];
                }
            }

            var timebase = new double[0];
            _ExtractedChannelsByLayout.CanaleTempi[0].GetValues(ref timebase);
            TwoDClassObj.TwoDConvertion(ownerForm, filename, _ExtractedChannelsByLayout.Channels, _ExtractedChannelsByLayout.Duration, _ExtractedChannelsByLayout.DataInizioParte, _ExtractedChannelsByLayout.IntestazioneMiaSessione, timebase, matrix, manageMathOffline);
        }

        /// <summary>
        /// Scans arrayOfX for samples inside the main X axis range, recording the first and last
        /// in-range index and their count. Each gap between consecutive in-range samples that is at
        /// least GetTolleranzaTempi gives a rate of 1/gap, and the smallest and largest rates are
        /// tracked. Example: 0, 0.1, 0.2 and 0.4 give rates 10, 10 and 5, so lower is 5 and higher
        /// is 10. Callers pass -1 indexes, a zero count and rates starting at MaxValue and
        /// MinValue.
        /// </summary>
        private void ComputeSamplingRates(double[] arrayOfX, ref int minimumCommonTimeIndex, ref int maximumCommonTimeIndex, ref int commonTimePoints, ref double lower_SamplingRate, ref double higher_SamplingRate)
        {
            double previousCommonTime = 0d;
            bool thereAreEqualTimes = false;
            for (int commonTimeIndex = 0, loopTo = arrayOfX.Length - 1; commonTimeIndex <= loopTo; commonTimeIndex++)
            {
                double commonTimeValue = arrayOfX[commonTimeIndex];
                if (commonTimeValue >= ((AxisBase)mainChart.ViewXY.XAxes[0]).Minimum && commonTimeValue <= ((AxisBase)mainChart.ViewXY.XAxes[0]).Maximum)
                {
                    if (minimumCommonTimeIndex < 0)
                    {
                        minimumCommonTimeIndex = commonTimeIndex;
                    }

                    maximumCommonTimeIndex = commonTimeIndex;
                    commonTimePoints = commonTimePoints + 1;
                    if (commonTimePoints > 1)
                    {
                        // previousCommonTime is only compared from the second in-range sample on,
                        // so its initial 0 is never used in a gap.
                        if (commonTimeValue - previousCommonTime >= ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                        {
                            double localDistance = 1d / (commonTimeValue - previousCommonTime);
                            if (lower_SamplingRate > localDistance)
                            {
                                lower_SamplingRate = localDistance;
                            }

                            if (higher_SamplingRate < localDistance)
                            {
                                higher_SamplingRate = localDistance;
                            }
                        }
                        else
                        {
                            thereAreEqualTimes = true;
                        }
                    }

                    previousCommonTime = commonTimeValue;
                }
            }

            // Any gap below the tolerance replaces both rates with one average over the whole
            // array, not just the visible part. Example: 0 to 0.4 over 4 samples gives 0.4/3 and
            // 7.5 Hz for both.
            if (thereAreEqualTimes)
            {
                // facciamo un calcolo rozzo
                double rozzo = (arrayOfX[arrayOfX.Length - 1] - arrayOfX[0]) / (arrayOfX.Length - 1);
                double rozzoHz = 1d / rozzo;
                lower_SamplingRate = rozzoHz;
                higher_SamplingRate = rozzoHz;
            }
        }

        /// <summary>
        /// When the "DateAxis" setting is on, the parts are converted from dates to seconds before
        /// filling and back afterwards, so FillExportParts always works on times in seconds.
        /// </summary>
        private void BuildExportParts(ref ElneTix.PartClass Contenitore, double _FullDuration)
        {
            bool dateAxis = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == true.ToString();
            if (dateAxis)
                OffsetTimeFromDateToSecondsForAllParts();

            FillExportParts(ref Contenitore, _FullDuration);
            if (dateAxis)
                OffsetTimeFromSecondsToDateForAllParts();
        }

        /// <summary>
        /// Fills Contenitore from the managed, visible FileA series. The first such series supplies
        /// the time points inside the current X view. Every series is then sampled at those times
        /// with TrySolveYValueAtX, and points without a value become NaN. Each series gets a
        /// Channel row built from seriesDataCache. Start and end dates come from PartStartDate[0]
        /// plus the first visible time, at 1e7 ticks per second: a first visible time of 2.5 s adds
        /// 25,000,000 ticks.
        /// </summary>
        private void FillExportParts(ref ElneTix.PartClass Contenitore, double FullDuration)
        {
            // seriesDataCache is replaced on each call and holds only the series exported this
            // time.
            seriesDataCache = new SeriesDataClass();
            seriesDataCache.Clear();
            int selectedSeries = -1;
            string firstGUID = "";
            Dictionary<string, SimpleSeriesDataClass> seriesCopy = SeriesData.GetACopyOfPrivateDictionary();
            foreach (string _GUID in seriesCopy.Keys)
            {
                if (SeriesData.GetManaged(_GUID) && SeriesData.GetSeriesVisible(_GUID) && SeriesData.GetSide(_GUID) == ElneTix.CommonEnums.SIDE.FileA)
                {
                    if (firstGUID == "")
                    {
                        firstGUID = _GUID;
                    }

                    // selectedSeries ends as the match count minus one, so -1 means none matched,
                    // and +1 sizes the channel arrays below.
                    selectedSeries = selectedSeries + 1;
                    SimpleSeriesDataClass ssdc = SeriesData.GetItem(_GUID);
                    seriesDataCache.Add(ssdc, _GUID);
                }
            }

            if (selectedSeries == -1)
            {
                // There are not selected series, then exit from method
                return;
            }

            int min = -1;
            int max = -1;
            int numberOfTimePoints = 0;
            double minimumSamplingRate = double.MaxValue;
            double maximumSamplingRate = double.MinValue;
            var selectedTimes = GetXValuesFromGUID(mainChart, firstGUID);
            // trovo il tempo massimo e minimo delle X comuni
            // e tutti i punti X
            ComputeSamplingRates(selectedTimes, ref min, ref max, ref numberOfTimePoints, ref minimumSamplingRate, ref maximumSamplingRate);
            if (min < 0)
                return;
            // Duration spans only the samples of the first FileA series that fall inside the
            // visible X range, so the export covers the current view and not the whole log. If no
            // sample is in view, min and max stay -1 and nothing is filled.
            double duration = selectedTimes[max] - selectedTimes[min];
            // The average rate is intervals over time: 101 points over 10 s give 10 Hz.
            double averageSamplingRate = (numberOfTimePoints - 1) / duration;
            Contenitore.Duration = duration;
            // A FullDuration of 0 forces every rate to 1 and the duration to 0, and the start and
            // end dates below are not set.
            if (FullDuration == 0d)
            {
                minimumSamplingRate = 1d;
                maximumSamplingRate = 1d;
                averageSamplingRate = 1d;
                Contenitore.Duration = 0d;
            }

            var commonTimes = new double[max - min + 1];
            for (int i = min; i <= max; i++)
            {
                commonTimes[i - min] = selectedTimes[i];
            }

            int position = -1;
            // The second pass uses the same seriesCopy and filter as the first, so positions
            // follow the same order as the seriesDataCache entries.
            Array.Resize(ref Contenitore.CanaleTempi, selectedSeries + 1);
            Array.Resize(ref Contenitore.CoordinatePuntiCanale, selectedSeries + 1);
            foreach (string _GUID in seriesCopy.Keys)
            {
                if (SeriesData.GetManaged(_GUID) && SeriesData.GetSeriesVisible(_GUID) && SeriesData.GetSide(_GUID) == ElneTix.CommonEnums.SIDE.FileA)
                {
                    position = position + 1;
                    // Each exported series gets its own time channel, all filled with the same
                    // commonTimes.
                    Contenitore.CanaleTempi[position] = new ElneTix.MemoryBasedChannel(numberOfTimePoints);
                    Contenitore.CanaleTempi[position].SetValues(commonTimes);
                    Contenitore.CoordinatePuntiCanale[position] = new ElneTix.MemoryBasedChannel(numberOfTimePoints);
                    var yValues = new double[0];
                    // yValues is written at indexes 0 to max − min, so ResizeArray must return it
                    // at least that long.
                    Contenitore.CoordinatePuntiCanale[position].ResizeArray(ref yValues);
                    for (int h = min; h <= max; h++)
                    {
                        double _YValue;
                        TrySolveYValueAtX(_GUID, selectedTimes[h], out _YValue);
                        if (ElneTix.MDFUtility.HasValue(_YValue))
                        {
                            yValues[h - min] = _YValue;
                        }
                        else
                        {
                            yValues[h - min] = double.NaN;
                        }
                    }

                    Contenitore.CoordinatePuntiCanale[position].SetValues(yValues);
                    Contenitore.CoordinatePuntiCanale[position].SetEnabled(true);
                    var r = Contenitore.Channels.NewRow();
                    r["GUID"] = _GUID;
                    r["Name"] = seriesDataCache.GetChannelFactoryName(_GUID);
                    r["DisplayName"] = seriesDataCache.GetChannelDisplayName(_GUID);
                    r["DeviceName"] = seriesDataCache.GetDeviceName(_GUID);
                    r["IDSymbolBase64"] = ProjectLibrary.ToBase64(seriesDataCache.GetIDSymbol(_GUID));
                    r["Unit"] = seriesDataCache.GetUnit(_GUID);
                    r["Format"] = seriesDataCache.GetFormat(_GUID);
                    r["G1"] = seriesDataCache.GetG1(_GUID);
                    r["O1"] = seriesDataCache.GetO1(_GUID);
                    r["G2"] = seriesDataCache.GetG2(_GUID);
                    r["O2"] = seriesDataCache.GetO2(_GUID);
                    r["G3"] = seriesDataCache.GetG3(_GUID);
                    r["O3"] = seriesDataCache.GetO3(_GUID);
                    r["Signed"] = seriesDataCache.GetSigned(_GUID);
                    r["Size"] = seriesDataCache.GetSize(_GUID);
                    r["Minimum"] = seriesDataCache.GetMinimum(_GUID);
                    r["Maximum"] = seriesDataCache.GetMaximum(_GUID);
                    r["EFIID"] = seriesDataCache.GetEFIID(_GUID);
                    r["IsNumeric"] = true;
                    r["IsFloat"] = seriesDataCache.GetIsFloat(_GUID);
                    r["DataRecordCount"] = numberOfTimePoints;
                    // Every exported channel is marked as having a variable sampling rate, with
                    // the rates measured on the first series' times.
                    r["VariableSamplingRate"] = true;
                    r["AverageSamplingRate"] = averageSamplingRate;
                    r["MinimumSamplingRate"] = minimumSamplingRate;
                    r["MaximumSamplingRate"] = maximumSamplingRate;
                    r["Managed"] = true;
                    r["LinePenWidth"] = seriesDataCache.GetThickness(_GUID);
                    r["LineType"] = seriesDataCache.GetLineType(_GUID);
                    r["Formula"] = seriesDataCache.GetFormula(_GUID);
                    r["Segment"] = seriesDataCache.GetSegment(_GUID);
                    Contenitore.Channels.Rows.Add(r);
                }
            }

            if (FullDuration > 0d)
            {
                Contenitore.DataInizioParte = new DateTime((long)(selectedTimes[min] * 1e+07 + PartStartDate[0].Ticks));
                Contenitore.UTCTimeOffsetInMinutes = mainLogPart.UTCTimeOffsetInMinutes;
                // The end date is counted from the first visible sample plus the view duration.
                Contenitore.DataFineParte = new DateTime((long)(selectedTimes[min] * 1e+07 + PartStartDate[0].Ticks + duration * 1e+07));
            }

            Contenitore.AverageSamplingRate = averageSamplingRate;
            Contenitore.IntestazioneMiaSessione = SessionHeader[0];
        }

        /// <summary>
        /// When the last opened log type is MDF, MF4 or DAT, message 40 is shown first, and the
        /// export then runs anyway. A result of Ok shows message 1 and No shows message 10; any
        /// other result shows nothing.
        /// </summary>
        public void ExportToEBLfile()
        {
            string[] _MessageParams = null;
            string _FileType = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("LastOpenedLogFileType", "EBL").settingValue;
            if (_FileType == "MDF" || _FileType == "MF4" || _FileType == "DAT")
            {
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 40, _MessageParams);
            }

            switch (ExportToEBLFile())
            {
                case MsgBoxResult.Ok:
                    {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 1, _MessageParams);
                        break;
                    }

                case MsgBoxResult.No:
                    {
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 10, _MessageParams);
                        break;
                    }
            }
        }
    }
}
