/*
 * Shows every item of a SeriesDataClass as one grid row and lets the user edit them in a dialog.
 * The constructor clones each item into a private dictionary, so edits never touch the items the
 * caller passed in. When the form closes with OK, ReadGrid copies the cells back into those clones
 * and drops unchecked rows before AcceptedChangesEvent is raised. The handler then fetches the
 * result with GetModifiedSeriesDataList; any other close raises DiscardedChangesEvent and leaves
 * the clones as they were.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// The channel manager: lists the chart's series, lets the user drop them from the chart or
    /// change whether they and their axes show, their name, unit, range, segment and format. OK
    /// raises AcceptedChangesEvent with the edited list (GetModifiedSeriesDataList), Cancel
    /// DiscardedChangesEvent. Opened on one channel, that channel's row is selected.
    /// </summary>
    public class SeriesManager : Form
    {
        public event EventHandler AcceptedChangesEvent;
        public event EventHandler DiscardedChangesEvent;

        /// <summary>
        /// Working copies under the same keys as the source collection; ReadGrid edits and prunes
        /// this dictionary only.
        /// </summary>
        private readonly Dictionary<string, SimpleSeriesDataClass> series = new Dictionary<string, SimpleSeriesDataClass>();
        private readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };

        public SeriesManager(PartClass mainPart, PartClass comparedPart, SeriesDataClass seriesData, int chartCount, int mainActiveCount, int mainCount, int comparedActiveCount, int comparedCount, string selectedGuid)
        {
            Text = LanguageAndUIStaticClass.Tr("Manage");
            StartPosition = FormStartPosition.CenterParent;
            Size = new Size(760, 480);
            grid.Columns.Add(new DataGridViewCheckBoxColumn { Name = "Keep", HeaderText = LanguageAndUIStaticClass.Tr("Column_Managed"), FillWeight = 30 });
            grid.Columns.Add(new DataGridViewCheckBoxColumn { Name = "Visible", HeaderText = LanguageAndUIStaticClass.Tr("Column_Visible"), FillWeight = 30 });
            grid.Columns.Add(new DataGridViewCheckBoxColumn { Name = "AxisVisible", HeaderText = LanguageAndUIStaticClass.Tr("AxisIsVisible"), FillWeight = 30 });
            // Each name serves both as the column name that ReadGrid looks cells up by and as the
            // translation key for its header.
            foreach (string name in new[] { "ChName", "Unit", "Minimum_YAxis", "Maximum_YAxis", "Segment", "Format" })
                grid.Columns.Add(name, LanguageAndUIStaticClass.Tr(name));
            grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "GUID", Visible = false });
            foreach (KeyValuePair<string, SimpleSeriesDataClass> pair in seriesData.GetACopyOfPrivateDictionary())
            {
                // Calls the protected MemberwiseClone through reflection to get a shallow copy, so
                // value fields can change without affecting the source item, while any reference
                // fields stay shared.
                SimpleSeriesDataClass s = (SimpleSeriesDataClass)pair.Value.GetType().GetMethod("MemberwiseClone", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(pair.Value, null);
                series[pair.Key] = s;
                // Keep starts checked for every row; the name falls back to the factory name when
                // the display name is empty; the segment is shown one-based, so a stored 0 appears
                // as 1.
                int row = grid.Rows.Add(true, s.SeriesVisible, s.AxisVisible, s.ChannelDisplayName != "" ? s.ChannelDisplayName : s.ChannelFactoryName, s.Unit, s.Minimum, s.Maximum, s.Segment + 1, s.Format, pair.Key);
                // Cell 3 is the ChName column; a selectedGuid that matches no key leaves the
                // grid's default selection.
                if (pair.Key == selectedGuid) grid.CurrentCell = grid.Rows[row].Cells[3];
            }
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            var cancel = new Button { Text = LanguageAndUIStaticClass.Tr("Cancel"), DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            var buttons = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            buttons.Controls.Add(ok);
            buttons.Controls.Add(cancel);
            Controls.Add(grid);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            // ReadGrid runs before AcceptedChangesEvent so handlers calling
            // GetModifiedSeriesDataList already see the edits.
            FormClosed += (o, e) =>
            {
                if (DialogResult == DialogResult.OK) { ReadGrid(); AcceptedChangesEvent?.Invoke(this, EventArgs.Empty); }
                else DiscardedChangesEvent?.Invoke(this, EventArgs.Empty);
            };
        }

        private void ReadGrid()
        {
            // Commits a cell still being edited, so its last typed value is read instead of the
            // old one.
            grid.EndEdit();
            foreach (DataGridViewRow row in grid.Rows)
            {
                string key = (string)row.Cells["GUID"].Value;
                // An unchecked Keep box removes the series from the result dictionary entirely.
                if (!Convert.ToBoolean(row.Cells["Keep"].Value)) { series.Remove(key); continue; }
                SimpleSeriesDataClass s = series[key];
                s.SeriesVisible = Convert.ToBoolean(row.Cells["Visible"].Value);
                s.AxisVisible = Convert.ToBoolean(row.Cells["AxisVisible"].Value);
                // Whatever the name cell holds becomes the display name, including a factory name
                // that was shown only as a fallback.
                s.ChannelDisplayName = Convert.ToString(row.Cells["ChName"].Value);
                s.Unit = Convert.ToString(row.Cells["Unit"].Value);
                // TryParse writes 0 on failure, so text such as "abc" sets Minimum, and on the
                // next line Maximum, to 0 rather than keeping the old value.
                double.TryParse(Convert.ToString(row.Cells["Minimum_YAxis"].Value), out s.Minimum);
                double.TryParse(Convert.ToString(row.Cells["Maximum_YAxis"].Value), out s.Maximum);
                // Converts back to zero-based: "3" stores 2, while "0", a negative number or
                // non-numeric text keeps the previous segment.
                if (int.TryParse(Convert.ToString(row.Cells["Segment"].Value), out int segment) && segment >= 1) s.Segment = segment - 1;
                s.Format = Convert.ToString(row.Cells["Format"].Value);
            }
        }

        public Dictionary<string, SimpleSeriesDataClass> GetModifiedSeriesDataList()
        {
            // Returns the dictionary itself rather than a copy; after OK it holds only the kept
            // rows, with their edits applied.
            return series;
        }
    }
}
