using System;
using System.Globalization;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Views.ViewXY;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// The members of EFIChart that its files use and no file holds:
    /// the search position in the series grid, and the grid and layout refreshes.
    /// </summary>
    public partial class EFIChart
    {
        private bool secondaryMarkerMouseClickAttached;
        /// <summary>Row and column of the last match of the search box in the series grid.</summary>
        private int searchRowIndex, searchColumnIndex;

        /// <summary>Shows the series' axis range in its grid row, in the series' format.</summary>
        private void UpdateRowRangeCells(int rowIndex, string guid)
        {
            if (rowIndex < 0) return;
            seriesGrid.Rows[rowIndex].Cells["MinimumC"].Value = SeriesData.GetMinimum(guid).ToString(SeriesData.GetFormat(guid), CultureInfo.InvariantCulture);
            seriesGrid.Rows[rowIndex].Cells["MaximumC"].Value = SeriesData.GetMaximum(guid).ToString(SeriesData.GetFormat(guid), CultureInfo.InvariantCulture);
        }

        private void RealignChartAndGridRow(int rowIndex, string guid)
        {
            UpdateRowRangeCells(rowIndex, guid);
        }

        /// <summary>Brings the cursors into a new X view and reads their values again.</summary>
        private void SetXViewForCursorGrid(double xmin, double xmax)
        {
            foreach (LineSeriesCursor cursor in new[] { primaryCursor, Cursor2 })
            {
                if (cursor != null && (cursor.ValueAtXAxis < xmin || cursor.ValueAtXAxis > xmax))
                    cursor.ValueAtXAxis = xmin + (xmax - xmin) * (cursor == primaryCursor ? 0.25 : 0.75);
            }
            RefreshCursorValues(-1);
        }

        private void RefreshSeriesListVisibility()
        {
            ApplySeriesRowVisibility();
        }

        /// <summary>The GUID that a series, or its title, carries in its Tag; "" for anything else.</summary>
        private string GetGUIDFromObject(object sender)
        {
            return (sender as MouseObject)?.Tag as string ?? "";
        }

        /// <summary>Shows the chosen layout template as the combo's current entry.</summary>
        private void UpdateLayout(int index, string layoutPath)
        {
            if (index >= 0 && index < TemplateComboBox.Items.Count && TemplateComboBox.SelectedIndex != index)
                TemplateComboBox.SelectedIndex = index;
            RemoveTemplateButton.Enabled = TemplateComboBox.SelectedIndex > 0;
        }

        private void UpdateChartAfterLoad()
        {
            UpdateSeriesDataGrid(false);
            RefreshCursorValues(-1);
        }

        /// <summary>Puts the cursor readings back while the grid rows are shown or hidden again.</summary>
        private void ResetSpottingVisibility()
        {
            seriesGrid.ClearSelection();
        }

        private void RefreshSeriesGrid()
        {
            seriesGrid.Refresh();
        }

        private void RefreshLayoutControls()
        {
            RemoveTemplateButton.Enabled = TemplateComboBox.SelectedIndex > 0;
            OnToolStripResized(this, EventArgs.Empty);
        }

        /// <summary>Shows the second cursor's reading only while two cursors are active.</summary>
        private void PositionCursorToolStrips()
        {
            Cursor2ValueLabel.Visible = ActiveCursorCount == 2;
            CursorLayoutPanel.PerformLayout();
        }

        /// <summary>Applies the column choices made in the configuration dialog.</summary>
        private void ApplyGraphicalModes()
        {
            ApplyColumnVisibility();
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
        }
    

        /// <summary>
        /// The channel panel's Hide all and Show all: every series hidden, or shown with its axis
        /// (a series shown the first time becomes managed, as when its row is ticked).
        /// </summary>
        public void SetAllSeriesVisible(bool visible)
        {
            LockSeriesDataGridEvents(true);
            BeginPrimaryChartUpdate();
            foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                SeriesData.SetSeriesVisible(guid, visible);
                if (visible)
                {
                    SeriesData.SetManaged(guid, true);
                    SeriesData.SetAxisVisible(guid, true);
                }
            }
            UpdateMaxLabelLengths();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            SetSeriesSegment();
            RaiseSeriesChanged();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
            LockSeriesDataGridEvents(false);
            UpdateSeriesDataGrid(false);
            ApplySeriesRowVisibility();
        }
    }
}
