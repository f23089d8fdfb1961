// Stand-in for DevComponents DotNetBar SuperGrid: a grid model (panel, rows, cells, columns) shown through a DataGridView.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid.Style;

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ColumnAutoSizeMode { NotSet, None, AllCells, AllCellsExceptHeader, DisplayedCells, DisplayedCellsExceptHeader, ColumnHeader, Fill, All }
    public enum SortIndicator { None, Ascending, Descending, Auto }
    public enum ColumnSortMode { None, Single, Multiple }
    public enum TabSelection { Cell, CellSameRow, Row, Control }
    public enum RowDragBehavior { None, Move, GroupMove }
    public enum RowDoubleClickBehavior { Activate, ExpandCollapse }
    public enum RelativeSelection { None, FirstVisibleCell, FirstVisibleRow, LastVisibleCell, LastVisibleRow, Cell, Row }
    public enum SelectionGranularity { Cell, Row, RowWithCellHighlight }
    public enum KeyboardEditMode { None, EditOnEntry, EditOnKeystroke, EditOnKeystrokeOrF2, EditOnF2 }
    public enum ImageVisibility { NotSet, Auto, Always, Never, True, False }
    public enum CellMergeMode { None, Horizontal, Vertical, Column, Row }

    /// <summary>A list the grid watches.</summary>
    public class CustomCollection<T> : Collection<T>
    {
        internal Action Changed;
        internal Action<T> Attached;
        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); Attached?.Invoke(item); Changed?.Invoke(); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); Attached?.Invoke(item); Changed?.Invoke(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Changed?.Invoke(); }
        protected override void ClearItems() { base.ClearItems(); Changed?.Invoke(); }
        public void AddRange(T[] items) { foreach (var i in items) { Items.Add(i); Attached?.Invoke(i); } Changed?.Invoke(); }
    }

    public abstract class GridElement
    {
        public GridElement Parent { get; internal set; }
        public object Tag { get; set; }
        public virtual bool Visible { get; set; } = true;
        public GridPanel GridPanel { get { for (var e = this; e != null; e = e.Parent) { var p = e as GridPanel; if (p != null) return p; } return null; } }
        public SuperGridControl SuperGrid { get { var p = GridPanel; while (p != null && p.Parent != null) p = p.Parent.GridPanel; return p == null ? null : p.Owner; } }
        internal void Touch() { SuperGrid?.MarkDirty(); }
    }

    /// <summary>Rows of a panel or row (rows or nested panels); the indexer hands back the element untyped, as callers use either.</summary>
    public class GridItemsCollection : CustomCollection<GridElement>
    {
        public new object this[int index] { get { return base[index]; } set { base[index] = (GridElement)value; } }
    }

    public abstract class GridContainer : GridElement
    {
        bool expanded;
        protected GridContainer()
        {
            Rows = new GridItemsCollection();
            Rows.Attached = e => e.Parent = this;
            Rows.Changed = Touch;
        }
        public GridItemsCollection Rows { get; }
        public bool Expanded
        {
            get { return expanded; }
            set
            {
                if (expanded == value) return;
                var grid = SuperGrid;
                if (value && grid != null && !grid.RaiseBeforeExpand(this)) return;
                expanded = value; Touch();
            }
        }
        public void ExpandAll() { foreach (var r in Rows.OfType<GridContainer>()) { r.Expanded = true; r.ExpandAll(); } }
        public void CollapseAll() { foreach (var r in Rows.OfType<GridContainer>()) { r.Expanded = false; r.CollapseAll(); } }
    }

    public class GridColumnHeader
    {
        public bool Visible { get; set; } = true;
        /// <summary>
        /// The grid here reads only Visible, for the view's column headers and a nested panel's
        /// header row. RowHeight and the filter settings are only stored, though the library uses
        /// RowHeight for the header's height.
        /// </summary>
        public int RowHeight { get; set; }
        public bool ShowFilterToolTips { get; set; }
        public ImageVisibility FilterImageVisibility { get; set; }
    }
    /// <summary>
    /// A panel's Header and Filter settings are only stored. The grid here shows no caption row and
    /// no filter row, both of which the library draws when they are visible.
    /// </summary>
    public class GridHeader { public string Text { get; set; } public bool Visible { get; set; } public int RowHeight { get; set; } }
    public class GridFilter { public bool Visible { get; set; } public bool ShowToolTips { get; set; } public bool ShowPanelFilterExpr { get; set; } public int RowHeight { get; set; } }

    public class GridColumnCollection : CustomCollection<GridColumn>
    {
        public GridColumn this[string name] { get { return this.FirstOrDefault(c => c.Name == name); } }
        public bool Contains(string name) { return this[name] != null; }
        public int IndexOf(string name) { var c = this[name]; return c == null ? -1 : IndexOf(c); }
        public void Remove(string name) { var c = this[name]; if (c != null) Remove(c); }
    }

    /// <summary>The grid's content: columns and rows, their settings, selection and the active cell.</summary>
    public class GridPanel : GridContainer
    {
        bool readOnly, allowEdit = true;
        internal SuperGridControl Owner;
        public GridPanel()
        {
            Columns = new GridColumnCollection();
            Columns.Attached = c => c.Parent = this;
            Columns.Changed = () => { Owner?.MarkColumnsDirty(); Touch(); };
            Expanded = true;
        }
        public GridColumnCollection Columns { get; }
        public string Name { get; set; }
        public GridColumnHeader ColumnHeader { get; } = new GridColumnHeader();
        public GridHeader Header { get; } = new GridHeader();
        public GridFilter Filter { get; } = new GridFilter();
        /// <summary>
        /// The grid here paints a cell from that cell's own CellStyles only. The panel's, a row's
        /// and a column's CellStyles, and a column's HeaderStyles, are only stored; the library
        /// merges them into the look of each cell and header.
        /// </summary>
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; Owner?.ApplySettings(); } }
        public bool AllowEdit { get { return allowEdit; } set { allowEdit = value; Owner?.ApplySettings(); } }
        public bool MultiSelect { get; set; } = true;
        public bool ShowRowHeaders { get; set; } = true;
        public bool ShowColumnHeader { get { return ColumnHeader.Visible; } set { ColumnHeader.Visible = value; } }
        public bool ShowTreeLines { get; set; }
        public bool ShowTreeButtons { get; set; }
        public bool AllowRowHeaderResize { get; set; }
        public bool AllowRowResize { get; set; }
        public bool AllowNullCellMerge { get; set; }
        public bool AutoGenerateColumns { get; set; }
        public bool AutoHideDeletedRows { get; set; }
        public bool EnableCellMerging { get; set; }
        /// <summary>
        /// EnableFiltering, EnableColumnFiltering and EnableRowFiltering are only stored. Unlike
        /// the library, no filter row or filter menu is shown and no rows are filtered.
        /// </summary>
        public bool EnableColumnFiltering { get; set; }
        public bool EnableFiltering { get; set; }
        public bool EnableRowFiltering { get; set; }
        public bool EnableSelectionBuffering { get; set; }
        public bool EnterKeySelectsNextRow { get; set; }
        /// <summary>
        /// UseAlternateColumnStyle and UseAlternateRowStyle are only stored. The library shades
        /// every other column or row with them.
        /// </summary>
        public bool UseAlternateColumnStyle { get; set; }
        public bool UseAlternateRowStyle { get; set; }
        public int DefaultRowHeight { get; set; }
        /// <summary>
        /// CellMergeMode is not read. With EnableCellMerging on, ShowMerges merges only runs of
        /// equal values down a column, whatever mode is set.
        /// </summary>
        public CellMergeMode CellMergeMode { get; set; }
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        /// <summary>
        /// InitialSelection, KeyboardEditMode, RowDragBehavior and EnterKeySelectsNextRow (above)
        /// are only stored in this stub. The view's own keyboard, editing and selection handling
        /// applies instead.
        /// </summary>
        public RelativeSelection InitialSelection { get; set; }
        public KeyboardEditMode KeyboardEditMode { get; set; }
        public RowDragBehavior RowDragBehavior { get; set; }
        public RowDoubleClickBehavior RowDoubleClickBehavior { get; set; }
        public SelectionGranularity SelectionGranularity { get; set; }
        /// <summary>
        /// DataSource is only stored in this stub, so rows come from Rows alone. The library builds
        /// rows from the bound data, and columns too when AutoGenerateColumns is set.
        /// </summary>
        public object DataSource { get; set; }

        /// <summary>A new row with one empty cell per column, not yet added.</summary>
        public GridRow NewRow() { var r = new GridRow { PendingPanel = this }; foreach (var c in Columns) r.Cells.Add(new GridCell(null)); return r; }
        public GridRow NewRow(bool insert) { var r = NewRow(); if (insert) Rows.Add(r); return r; }
        public GridRow ActiveRow { get { return Owner == null ? null : Owner.CurrentGridRow(); } set { value?.SetActive(); } }
        public GridCell ActiveCell { get { return Owner == null ? null : Owner.CurrentGridCell(); } set { value?.SetActive(); } }
        public int SelectedRowCount { get { return GetSelectedRows().Count; } }
        public SelectedElementCollection GetSelectedRows() { var s = new SelectedElementCollection(); if (Owner != null) foreach (var r in Owner.SelectedGridRows()) s.Add(r); return s; }
        public SelectedElementCollection GetSelectedCells() { var s = new SelectedElementCollection(); if (Owner != null) foreach (var c in Owner.SelectedGridCells()) s.Add(c); return s; }
        public void SetSelectedRows(int startIndex, int count, bool selected) { Owner?.SelectRows(startIndex, count, selected); }
        public void ClearSelectedRows() { Owner?.ClearSelection(); }
        public void ClearSelectedCells() { Owner?.ClearSelection(); }
        public void ClearAll() { Rows.Clear(); Columns.Clear(); }
        /// <summary>
        /// Sort does nothing in this stub. The library orders the rows by the columns' sort
        /// settings.
        /// </summary>
        public void Sort() { }
    }

    public class SelectedElementCollection : List<GridElement>
    {
    }

    public class GridCellCollection : CustomCollection<GridCell>
    {
        internal GridRow Row;
        public GridCell this[string name]
        {
            get
            {
                var p = Row.GridPanel ?? Row.PendingPanel;
                int i = p == null ? -1 : p.Columns.IndexOf(name);
                return i >= 0 && i < Count ? this[i] : null;
            }
        }
        public new GridCell this[int index] { get { return base[index]; } set { base[index] = value; } }
        public GridCell this[GridColumn column] { get { return column == null ? null : this[column.ColumnIndex]; } }
    }

    public class GridRow : GridContainer
    {
        internal GridPanel PendingPanel;
        internal DataGridViewRow ViewRow;
        public GridRow()
        {
            Cells = new GridCellCollection { Row = this };
            Cells.Attached = c => c.Parent = this;
            Cells.Changed = Touch;
        }
        public GridRow(params object[] values) : this() { if (values != null) foreach (var v in values) Cells.Add(v as GridCell ?? new GridCell(v)); }
        public GridCellCollection Cells { get; }
        public GridCell this[int index] { get { return Cells[index]; } }
        public GridCell this[string name] { get { return Cells[name]; } }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public int RowHeight { get; set; }
        public bool ReadOnly { get; set; }
        public bool Checked { get; set; }
        public bool IsDeleted { get; set; }
        public int Index { get { var p = Parent as GridContainer; return p == null ? -1 : p.Rows.IndexOf(this); } }
        public int RowIndex { get { return Index; } }
        public int GridIndex { get { return ViewRow == null ? -1 : ViewRow.Index; } }
        public bool IsSelected { get { return ViewRow != null && ViewRow.Selected; } set { SuperGrid?.SelectRow(this, value); } }
        public bool IsActive { get { return GridPanel != null && GridPanel.ActiveRow == this; } }
        public void EnsureVisible() { SuperGrid?.ShowRow(this); }
        /// <summary>
        /// center is ignored here: the row is scrolled only as far as needed to show it, whereas
        /// the library can centre it.
        /// </summary>
        public void EnsureVisible(bool center) { EnsureVisible(); }
        /// <summary>
        /// Returns true even when the row has no grid or is not shown, in which case nothing is
        /// activated. The library reports whether the row became active.
        /// </summary>
        public bool SetActive() { SuperGrid?.Activate(this, -1); return true; }
        /// <summary>
        /// select is ignored. Activate selects the row in any case whenever the row is shown.
        /// </summary>
        public void SetActive(bool select) { SetActive(); }
    }

    public class GridCell : GridElement
    {
        object value;
        bool readOnly;
        public GridCell() { CellStyles.Changed = Refresh; }
        public GridCell(object value) : this() { this.value = value; }
        public object Value
        {
            get { return value; }
            set { this.value = value; var g = SuperGrid; if (g != null) g.ShowValue(this); }
        }
        public string FormattedValue { get { return Convert.ToString(value); } }
        public GridRow GridRow { get { return Parent as GridRow; } }
        public int ColumnIndex { get { var r = GridRow; return r == null ? -1 : r.Cells.IndexOf(this); } }
        public int RowIndex { get { var r = GridRow; return r == null ? -1 : r.RowIndex; } }
        public GridColumn GridColumn { get { var p = GridPanel; int i = ColumnIndex; return p == null || i < 0 || i >= p.Columns.Count ? null : p.Columns[i]; } }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; Refresh(); } }
        public bool AllowEdit { get; set; } = true;
        public bool Merged { get; set; }
        public bool IsSelected { get { var v = View; return v != null && v.Selected; } set { var v = View; if (v != null) v.Selected = value; } }
        public bool IsActive { get { return GridPanel != null && GridPanel.ActiveCell == this; } }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        /// <summary>
        /// A cell's EditorType is only stored. The kind of view column, and the button run on a
        /// click, come from the column's EditorType, whereas the library lets a cell use its own
        /// editor.
        /// </summary>
        public Type EditorType { get; set; }
        /// <summary>
        /// InfoText is only stored, though the library shows it with an info image in the cell.
        /// ToolTip, by contrast, becomes the view cell's tooltip text in Paint.
        /// </summary>
        public string InfoText { get; set; }
        public string ToolTip { get; set; }
        public bool SetActive() { var r = GridRow; SuperGrid?.Activate(r, ColumnIndex); return true; }
        public void EnsureVisible() { GridRow?.EnsureVisible(); }
        internal DataGridViewCell View { get { var r = GridRow; int i = ColumnIndex; return r == null || r.ViewRow == null || r.ViewRow.DataGridView == null || i < 0 || i >= r.ViewRow.Cells.Count ? null : r.ViewRow.Cells[i]; } }
        void Refresh() { SuperGrid?.ShowValue(this); }
        public override string ToString() { return FormattedValue; }
    }

    public class GridColumn : GridElement
    {
        string headerText;
        int width = 100;
        bool visible = true, readOnly, allowEdit = true;
        Type editorType;
        public GridColumn() { }
        public GridColumn(string name) { Name = name; }
        public string Name { get; set; }
        public string HeaderText { get { return headerText ?? Name; } set { headerText = value; Owner?.MarkColumnsDirty(); } }
        public int Width { get { return width; } set { width = value; Owner?.MarkColumnsDirty(); } }
        public override bool Visible { get { return visible; } set { visible = value; Owner?.MarkColumnsDirty(); } }
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; Owner?.MarkColumnsDirty(); } }
        public bool AllowEdit { get { return allowEdit; } set { allowEdit = value; Owner?.MarkColumnsDirty(); } }
        public Type EditorType { get { return editorType; } set { editorType = value; Owner?.MarkColumnsDirty(); } }
        /// <summary>
        /// MinimumWidth, DisplayIndex, DataPropertyName, ColumnSortMode, SortIndicator and Selected
        /// are only stored. View columns keep the collection's order, take no minimum width or
        /// binding from here, and are made not sortable in Sync.
        /// </summary>
        public int MinimumWidth { get; set; }
        public int FillWeight { get; set; } = 100;
        public ColumnAutoSizeMode AutoSizeMode { get; set; }
        public ColumnSortMode ColumnSortMode { get; set; }
        public SortIndicator SortIndicator { get; set; }
        public bool Selected { get; set; }
        public bool IsSelected { get { return Selected; } set { Selected = value; } }
        public string DataPropertyName { get; set; }
        public int DisplayIndex { get; set; }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public ColumnHeaderVisualStyles HeaderStyles { get; } = new ColumnHeaderVisualStyles();
        public int ColumnIndex { get { var p = Parent as GridPanel; return p == null ? -1 : p.Columns.IndexOf(this); } }
        SuperGridControl Owner { get { return SuperGrid; } }
        public override string ToString() { return Name; }
    }

    public class CellRange
    {
        public CellRange() { }
        public CellRange(int rowStart, int rowEnd, int columnStart, int columnEnd) { RowStart = rowStart; RowEnd = rowEnd; ColumnStart = columnStart; ColumnEnd = columnEnd; }
        public int RowStart { get; set; }
        public int RowEnd { get; set; }
        public int ColumnStart { get; set; }
        public int ColumnEnd { get; set; }
    }

    public class GridEventArgs : EventArgs
    {
        public GridEventArgs(GridPanel gridPanel) { GridPanel = gridPanel; }
        public GridPanel GridPanel { get; }
    }
    public class GridCellEventArgs : GridEventArgs
    {
        public GridCellEventArgs(GridPanel gridPanel, GridCell gridCell) : base(gridPanel) { GridCell = gridCell; }
        public GridCell GridCell { get; }
    }
    public class GridCellDoubleClickEventArgs : GridCellEventArgs
    {
        public GridCellDoubleClickEventArgs(GridPanel gridPanel, GridCell gridCell, MouseEventArgs e) : base(gridPanel, gridCell) { MouseEventArgs = e; }
        public MouseEventArgs MouseEventArgs { get; }
    }
    public class GridCellValidatedEventArgs : GridCellEventArgs
    {
        public GridCellValidatedEventArgs(GridPanel gridPanel, GridCell gridCell) : base(gridPanel, gridCell) { }
    }
    public class GridCellValueChangedEventArgs : GridCellEventArgs
    {
        public GridCellValueChangedEventArgs(GridPanel gridPanel, GridCell gridCell, object oldValue, object newValue) : base(gridPanel, gridCell) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; }
    }
    public class GridCellActivatedEventArgs : GridEventArgs
    {
        public GridCellActivatedEventArgs(GridPanel gridPanel, GridCell oldActiveCell, GridCell newActiveCell) : base(gridPanel) { OldActiveCell = oldActiveCell; NewActiveCell = newActiveCell; }
        public GridCell OldActiveCell { get; }
        public GridCell NewActiveCell { get; }
    }
    public class GridBeforeExpandEventArgs : GridEventArgs
    {
        public GridBeforeExpandEventArgs(GridPanel gridPanel, GridContainer container) : base(gridPanel) { GridContainer = container; }
        public bool Cancel { get; set; }
        public GridContainer GridContainer { get; }
    }
    public class GridScrollEventArgs : GridEventArgs
    {
        public GridScrollEventArgs(GridPanel gridPanel, ScrollEventArgs e) : base(gridPanel) { ScrollEventArgs = e; }
        public ScrollEventArgs ScrollEventArgs { get; }
        public ScrollEventType Type { get { return ScrollEventArgs.Type; } }
        public int NewValue { get { return ScrollEventArgs.NewValue; } }
        public int OldValue { get { return ScrollEventArgs.OldValue; } }
    }
    public class GridUpdateCellDisplayRangesEventArgs : GridEventArgs
    {
        public GridUpdateCellDisplayRangesEventArgs(GridPanel gridPanel, List<CellRange> ranges) : base(gridPanel) { CellRanges = ranges; }
        public List<CellRange> CellRanges { get; }
    }

    /// <summary>The grid control: PrimaryGrid holds the data, a DataGridView shows it and reports edits, clicks and selection.</summary>
    public class SuperGridControl : Control, ISupportInitialize
    {
        /// <summary>The DataGridView that shows the grid: the current cell it takes when it binds again (its window made, its binding context set: its first row) is no activation.</summary>
        sealed class ShownGrid : DataGridView
        {
            internal bool Rebinding;
            /// <summary>A scroll bar that Mono's view shows or hides (at a scroll, or as it paints once its columns or rows changed) is placed
            /// only by the view's layout, which Mono leaves to its next resize: the bar stood at its own default place, over the column headers.</summary>
            internal ShownGrid() { HorizontalScrollBar.VisibleChanged += (s, e) => PerformLayout(); VerticalScrollBar.VisibleChanged += (s, e) => PerformLayout(); }
            protected override void OnHandleCreated(EventArgs e) { Rebinding = true; try { base.OnHandleCreated(e); } finally { Rebinding = false; } }
            protected override void OnBindingContextChanged(EventArgs e) { Rebinding = true; try { base.OnBindingContextChanged(e); } finally { Rebinding = false; } }
            /// <summary>A press on a tree row's toggle expands or collapses it; the press, its click and double click choose nothing.</summary>
            internal Func<Point, bool> Toggle;
            bool toggled;
            protected override void OnMouseDown(MouseEventArgs e) { toggled = e.Button == MouseButtons.Left && Toggle != null && Toggle(e.Location); if (!toggled) base.OnMouseDown(e); }
            protected override void OnMouseUp(MouseEventArgs e) { if (!toggled) base.OnMouseUp(e); }
            protected override void OnClick(EventArgs e) { if (!toggled) base.OnClick(e); }
            protected override void OnMouseClick(MouseEventArgs e) { if (!toggled) base.OnMouseClick(e); }
            protected override void OnDoubleClick(EventArgs e) { if (!toggled) base.OnDoubleClick(e); }
            protected override void OnMouseDoubleClick(MouseEventArgs e) { if (!toggled) base.OnMouseDoubleClick(e); }
            /// <summary>Makes cell the current one. Mono's move scrolls to the cell first and, where the view is too short to show a whole row, reads
            /// the row before the first for a row below the top that is not the last: there the cell is made current without that scroll.</summary>
            internal void MakeCurrent(DataGridViewCell cell)
            {
                var move = DisplayedRowCount(false) > 0 ? null : typeof(DataGridView).GetMethod("MoveCurrentCell", BindingFlags.NonPublic | BindingFlags.Instance);
                if (move == null) CurrentCell = cell;
                else move.Invoke(this, new object[] { cell.ColumnIndex, cell.RowIndex, true, false, false, false });
            }
            /// <summary>Scrolls the rows offset pixels down, no further than the last row at the bottom. Mono's view draws from a first row of its own,
            /// which follows its scroll bar only through the bar's handler (FirstDisplayedScrollingRowIndex just keeps the number), goes back to the top
            /// when the rows are cleared and keeps the offset and the bar's range of before until it is painted: both are set here.</summary>
            internal void ScrollTo(int offset)
            {
                const BindingFlags inner = BindingFlags.NonPublic | BindingFlags.Instance;
                var follow = typeof(DataGridView).GetMethod("OnVScrollBarScroll", inner);
                if (follow == null) return;
                typeof(DataGridView).GetMethod("RefreshScrollBars", inner)?.Invoke(this, null);
                var bar = VerticalScrollBar;
                offset = Math.Max(0, Math.Min(offset, Top(Rows.Count) - RowsHeight));
                bar.Value = Math.Max(bar.Minimum, Math.Min(offset, bar.Maximum));
                Scrolling = true;
                try { follow.Invoke(this, new object[] { bar, new ScrollEventArgs(ScrollEventType.ThumbPosition, offset) }); }
                finally { Scrolling = false; }
            }
            internal bool Scrolling;
            /// <summary>The top of row index in the rows laid out one under the other; the height they take for Rows.Count.</summary>
            internal int Top(int index) { return Rows.Cast<DataGridViewRow>().Take(index).Where(r => r.Visible).Sum(r => r.Height); }
            /// <summary>The height the rows are shown in.</summary>
            internal int RowsHeight { get { return ClientSize.Height - (ColumnHeadersVisible ? ColumnHeadersHeight : 0) - (HorizontalScrollBar.Visible ? HorizontalScrollBar.Height : 0); } }
        }
        const int TreeIndent = 16;
        readonly ShownGrid view = new ShownGrid
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AllowUserToResizeRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersWidth = 24, BackgroundColor = SystemColors.Window
        };
        GridPanel primary;
        bool dirty = true, columnsDirty = true, pending, syncing, activating, moving;
        GridCell lastActive;
        /// <summary>The row last brought into view: it stays in view as the view is laid out, until the grid is scrolled otherwise.</summary>
        GridRow ensured;

        public SuperGridControl()
        {
            PrimaryGrid = new GridPanel();
            Controls.Add(view);
            view.HandleCreated += (s, e) => Sync();
            view.CellValueChanged += OnViewValueChanged;
            view.CurrentCellDirtyStateChanged += (s, e) => { if (view.IsCurrentCellDirty && view.CurrentCell is DataGridViewCheckBoxCell) view.CommitEdit(DataGridViewDataErrorContexts.Commit); };
            // Mono's check box toggles on click without marking the cell dirty: the click ends the edit, taking the tick in.
            view.CellContentClick += (s, e) => { if (view.CurrentCell is DataGridViewCheckBoxCell) view.EndEdit(); };
            view.CurrentCellChanged += (s, e) =>
            {
                if (syncing || view.Rebinding || view.CurrentCell == null) return;
                Activated(CellAt(view.CurrentCell.RowIndex, view.CurrentCell.ColumnIndex));
            };
            view.SelectionChanged += (s, e) => { if (!syncing && !activating) SelectionChanged?.Invoke(this, new GridEventArgs(primary)); };
            view.CellClick += (s, e) => { var c = CellAt(e.RowIndex, e.ColumnIndex); if (c != null) RunEditor(c); };
            view.CellDoubleClick += (s, e) =>
            {
                var c = CellAt(e.RowIndex, e.ColumnIndex);
                // The mouse arguments are made up here (left button, two clicks, at 0,0) and do
                // not carry the position of the actual double click.
                if (c != null) CellDoubleClick?.Invoke(this, new GridCellDoubleClickEventArgs(primary, c, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)));
                var r = RowAt(e.RowIndex);
                if (r != null && r.Rows.Count > 0 && primary.RowDoubleClickBehavior == RowDoubleClickBehavior.ExpandCollapse) r.Expanded = !r.Expanded;
            };
            view.CellValidated += (s, e) => { var c = CellAt(e.RowIndex, e.ColumnIndex); if (c != null && !syncing) CellValidated?.Invoke(this, new GridCellValidatedEventArgs(primary, c)); };
            view.Scroll += (s, e) => { if (syncing) return; if (!view.Scrolling) ensured = null; Scroll?.Invoke(this, new GridScrollEventArgs(primary, e)); };
            view.Resize += (s, e) => { if (ensured != null) ShowRow(ensured); };
            view.DataError += (s, e) => e.ThrowException = false;
            view.KeyDown += (s, e) => OnKeyDown(e);
            view.KeyUp += (s, e) => OnKeyUp(e);
            view.KeyPress += (s, e) => OnKeyPress(e);
            view.MouseDown += (s, e) => OnMouseDown(e);
            view.MouseUp += (s, e) => OnMouseUp(e);
            view.MouseClick += (s, e) => { OnMouseClick(e); OnClick(e); };
            view.MouseDoubleClick += (s, e) => { OnMouseDoubleClick(e); OnDoubleClick(e); };
            view.MouseMove += (s, e) => OnMouseMove(e);
            view.CellPainting += (s, e) =>
            {
                var r = RowAt(e.RowIndex);
                if (r == null || r.Rows.Count == 0 || e.ColumnIndex != TreeColumn()) return;
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                e.Handled = true;
                var b = new Rectangle(e.CellBounds.X + Level(r) * TreeIndent + 4, e.CellBounds.Y + (e.CellBounds.Height - 9) / 2, 8, 8);
                e.Graphics.FillRectangle(Brushes.White, b);
                e.Graphics.DrawRectangle(Pens.Gray, b);
                e.Graphics.DrawLine(Pens.Black, b.X + 2, b.Y + 4, b.X + 6, b.Y + 4);
                if (!r.Expanded) e.Graphics.DrawLine(Pens.Black, b.X + 4, b.Y + 2, b.X + 4, b.Y + 6);
            };
            view.Toggle = p =>
            {
                var hit = view.HitTest(p.X, p.Y);
                var r = RowAt(hit.RowIndex);
                if (r == null || r.Rows.Count == 0 || hit.ColumnIndex != TreeColumn()) return false;
                int x = p.X - view.GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, false).X - Level(r) * TreeIndent;
                if (x < 0 || x >= TreeIndent) return false;
                r.Expanded = !r.Expanded;
                Sync();
                return true;
            };
        }

        /// <summary>The first shown column of a tree (ShowTreeButtons, and a row that holds rows), where each row is indented by its level
        /// and a row that holds rows has its toggle; -1 for no tree.</summary>
        int TreeColumn()
        {
            if (!primary.ShowTreeButtons || !primary.Rows.OfType<GridRow>().Any(r => r.Rows.Count > 0)) return -1;
            return Enumerable.Range(0, view.Columns.Count).FirstOrDefault(i => view.Columns[i].Visible);
        }
        static int Level(GridElement r) { int n = 0; for (var p = r.Parent; p != null; p = p.Parent) if (p is GridRow) n++; return n; }

        public GridPanel PrimaryGrid { get { return primary; } set { primary = value ?? new GridPanel(); primary.Owner = this; MarkColumnsDirty(); } }
        public DataGridView GridView { get { return view; } }
        public GridCell ActiveCell { get { return CurrentGridCell(); } }
        public GridRow ActiveRow { get { return CurrentGridRow(); } }
        public string LicenseKey { get; set; }
        public TabSelection TabSelection { get; set; }
        /// <summary>
        /// FilterExprColors, ShowCustomFilterHelp and TabSelection are only stored: the grid here
        /// has no filter expressions, and the view handles Tab by itself.
        /// </summary>
        public FilterColorTable FilterExprColors { get; } = new FilterColorTable();
        public bool ShowCustomFilterHelp { get; set; }
        /// <summary>
        /// BeginInit and BeginUpdate do nothing in this stub. Changes made before EndUpdate still
        /// mark the grid dirty and queue one Sync at a time on the message loop once the view's
        /// handle exists. The library instead holds layout and painting until EndUpdate.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { MarkColumnsDirty(); }
        public void BeginUpdate() { }
        public void EndUpdate() { Sync(); }
        public new void Refresh() { Sync(); base.Refresh(); }

        public event EventHandler<GridCellActivatedEventArgs> CellActivated;
        public event EventHandler<GridCellDoubleClickEventArgs> CellDoubleClick;
        public event EventHandler<GridCellValidatedEventArgs> CellValidated;
        public event EventHandler<GridCellValueChangedEventArgs> CellValueChanged;
        public event EventHandler<GridBeforeExpandEventArgs> BeforeExpand;
        public event EventHandler<GridEventArgs> SelectionChanged;
        public event EventHandler<GridScrollEventArgs> Scroll;
        public event EventHandler<GridUpdateCellDisplayRangesEventArgs> UpdateCellDisplayRanges;

        internal bool RaiseBeforeExpand(GridContainer c)
        {
            var e = new GridBeforeExpandEventArgs(primary, c);
            BeforeExpand?.Invoke(this, e);
            return !e.Cancel;
        }

        internal void MarkColumnsDirty() { columnsDirty = true; MarkDirty(); }
        internal void MarkDirty()
        {
            dirty = true;
            if (pending || !view.IsHandleCreated) return;
            pending = true;
            view.BeginInvoke((MethodInvoker)(() => { pending = false; Sync(); }));
        }

        internal void ApplySettings()
        {
            view.ReadOnly = primary.ReadOnly || !primary.AllowEdit;
            view.MultiSelect = primary.MultiSelect;
            view.RowHeadersVisible = primary.ShowRowHeaders;
            view.ColumnHeadersVisible = primary.ColumnHeader.Visible;
            view.SelectionMode = primary.SelectionGranularity == SelectionGranularity.Cell ? DataGridViewSelectionMode.CellSelect : DataGridViewSelectionMode.FullRowSelect;
            if (primary.DefaultRowHeight > 0) view.RowTemplate.Height = primary.DefaultRowHeight;
        }

        /// <summary>Brings the DataGridView in line with the model: columns, then the visible rows (children of expanded rows follow their parent).</summary>
        internal void Sync()
        {
            if (!dirty || syncing || moving) return;
            syncing = true;
            try
            {
                dirty = false;
                ApplySettings();
                var current = CurrentGridCell();
                var selected = SelectedGridRows().ToList();
                var top = TopRow();
                var rows = VisibleRows(primary, 0).ToList();
                // A nested panel's rows show all their cells: the view has as many columns as the widest panel shown.
                int width = Math.Max(primary.Columns.Count, rows.Select(e => e.GridPanel.Columns.Count).DefaultIfEmpty(0).Max());
                if (columnsDirty || view.Columns.Count != width)
                {
                    columnsDirty = false;
                    view.Rows.Clear();
                    view.Columns.Clear();
                    foreach (var c in primary.Columns)
                    {
                        DataGridViewColumn col;
                        var t = c.EditorType;
                        // An EditorType other than these three, including
                        // GridColorPickerEditControl, gives a text box column. The view then shows
                        // the value as text rather than in the library's editor.
                        if (t != null && typeof(GridCheckBoxXEditControl).IsAssignableFrom(t)) col = new DataGridViewCheckBoxColumn();
                        else if (t != null && typeof(GridButtonXEditControl).IsAssignableFrom(t)) col = new DataGridViewButtonColumn();
                        else if (t != null && typeof(GridImageEditControl).IsAssignableFrom(t)) col = new DataGridViewImageColumn();
                        else col = new DataGridViewTextBoxColumn();
                        col.Name = c.Name; col.HeaderText = c.HeaderText; col.Width = Math.Max(5, c.Width); col.Visible = c.Visible;
                        // Every view column is made not sortable, so clicking a header sorts
                        // nothing, whatever the column's ColumnSortMode says.
                        col.ReadOnly = c.ReadOnly || !c.AllowEdit; col.SortMode = DataGridViewColumnSortMode.NotSortable;
                        if (c.AutoSizeMode == ColumnAutoSizeMode.Fill) { col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill; col.FillWeight = Math.Max(1, c.FillWeight); }
                        else if (c.AutoSizeMode == ColumnAutoSizeMode.AllCells || c.AutoSizeMode == ColumnAutoSizeMode.All) col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
                        else if (c.AutoSizeMode == ColumnAutoSizeMode.AllCellsExceptHeader) col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
                        else if (c.AutoSizeMode == ColumnAutoSizeMode.DisplayedCells) col.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                        view.Columns.Add(col);
                    }
                    while (view.Columns.Count < width) view.Columns.Add(new DataGridViewTextBoxColumn { SortMode = DataGridViewColumnSortMode.NotSortable, AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells });
                    // A header of several lines (a strip chart's "Automatic" / "minimum") shows them all.
                    view.ColumnHeadersHeight = Math.Max(view.ColumnHeadersHeight, primary.Columns.Select(c => TextRenderer.MeasureText(c.HeaderText ?? "", view.Font).Height + 8).DefaultIfEmpty(0).Max());
                }
                int tree = TreeColumn();
                view.Rows.Clear();
                if (view.Columns.Count == 0) return;
                foreach (var e in rows)
                {
                    var v = view.Rows[view.Rows.Add()];
                    v.Tag = e;
                    var r = e as GridRow;
                    if (r != null)
                    {
                        r.ViewRow = v;
                        if (r.RowHeight > 0) r.ViewRow.Height = r.RowHeight;
                        if (r.ReadOnly) r.ViewRow.ReadOnly = true;
                        for (int i = 0; i < r.Cells.Count && i < view.Columns.Count; i++) Paint(r.Cells[i], r.ViewRow.Cells[i]);
                    }
                    else
                    {
                        // A nested panel's own column headers.
                        v.ReadOnly = true; v.DefaultCellStyle.BackColor = SystemColors.Control;
                        for (int i = 0; i < e.GridPanel.Columns.Count; i++) v.Cells[i].Value = e.GridPanel.Columns[i].HeaderText;
                    }
                    if (tree >= 0) v.Cells[tree].Style.Padding = new Padding((Level(e) + 1) * TreeIndent, 0, 0, 0);
                }
                // Wide enough for the indented names, up to the view's width: a horizontal bar could leave no whole row shown,
                // where Mono's current-cell move reads a row before the first. Mono's view widens the column only at its next layout.
                if (tree >= 0 && view.Rows.Count > 0)
                {
                    var column = view.Columns[tree];
                    column.MinimumWidth = Math.Max(2, Math.Min(view.ClientSize.Width - SystemInformation.VerticalScrollBarWidth, view.Rows.Cast<DataGridViewRow>().Max(v => v.Cells[tree].Style.Padding.Left + TextRenderer.MeasureText(Convert.ToString(v.Cells[tree].Value), view.Font).Width + 6)));
                    column.Width = Math.Max(column.Width, column.MinimumWidth);
                }
                if (primary.EnableCellMerging) ShowMerges();
                view.ClearSelection();
                foreach (var r in selected) if (r.ViewRow != null && r.ViewRow.DataGridView == view) r.ViewRow.Selected = true;
                if (current != null && current.View != null && current.View.Visible) view.MakeCurrent(current.View);
                // The row that was at the top stays there (or the nearest row shown above it, where it was hidden).
                while (top != null && !((top as GridRow)?.ViewRow?.DataGridView == view)) top = top.Parent;
                view.ScrollTo(top == null ? 0 : view.Top(((GridRow)top).ViewRow.Index));
            }
            finally { syncing = false; }
        }

        /// <summary>Runs of equal values down a column of the panel's rows merge: the handler of UpdateCellDisplayRanges may drop some,
        /// and each kept run shows its value in its first row only.</summary>
        void ShowMerges()
        {
            var rows = primary.Rows.OfType<GridRow>().ToList();
            foreach (var cell in rows.SelectMany(r => r.Cells)) cell.Merged = false;
            var ranges = new List<CellRange>();
            for (int c = 0; c < primary.Columns.Count; c++)
                for (int start = 0, end; start < rows.Count; start = end + 1)
                {
                    string v = Value(rows[start], c);
                    for (end = start; end + 1 < rows.Count && Value(rows[end + 1], c) == v; end++) { }
                    if (end > start && (v != "" || primary.AllowNullCellMerge)) ranges.Add(new CellRange(start, end, c, c));
                }
            UpdateCellDisplayRanges?.Invoke(this, new GridUpdateCellDisplayRangesEventArgs(primary, ranges));
            foreach (var range in ranges)
                for (int r = range.RowStart; r <= range.RowEnd; r++)
                {
                    var cell = rows[r].Cells[range.ColumnStart];
                    cell.Merged = true;
                    if (r > range.RowStart && cell.View != null) cell.View.Value = null;
                }
        }
        static string Value(GridRow r, int column) { return column < r.Cells.Count ? Convert.ToString(r.Cells[column].Value) : ""; }

        /// <summary>The rows shown, in order; a nested panel whose column header is shown comes before its rows.</summary>
        static IEnumerable<GridElement> VisibleRows(GridContainer c, int depth)
        {
            foreach (var e in c.Rows)
            {
                var nested = e as GridPanel;
                if (nested != null)
                {
                    if (!nested.Visible || !nested.Expanded) { Detach(nested); continue; }
                    if (nested.ColumnHeader.Visible) yield return nested;
                    foreach (var child in VisibleRows(nested, depth + 1)) yield return child;
                    continue;
                }
                var r = e as GridRow;
                if (r == null || !r.Visible || r.IsDeleted) { if (r != null) r.ViewRow = null; continue; }
                yield return r;
                if (r.Expanded) foreach (var child in VisibleRows(r, depth + 1)) yield return child;
                else Detach(r);
            }
        }
        static void Detach(GridContainer c) { foreach (var r in c.Rows.OfType<GridRow>()) { r.ViewRow = null; Detach(r); } }

        void Paint(GridCell cell, DataGridViewCell target)
        {
            object v = cell.Value;
            if (target is DataGridViewCheckBoxCell) v = v is bool ? v : (object)(v != null && Convert.ToString(v).Trim().ToLowerInvariant() is string s && (s == "true" || s == "1" || s == "y"));
            else if (target is DataGridViewImageCell) { if (!(v is Image)) v = null; }
            target.Value = v;
            target.ReadOnly = cell.ReadOnly || !cell.AllowEdit || target.OwningColumn.ReadOnly || (target.OwningRow != null && target.OwningRow.ReadOnly);
            var bg = cell.CellStyles.Default.Background.Color1;
            target.Style.BackColor = bg.IsEmpty ? Color.Empty : bg;
            var fg = cell.CellStyles.Default.TextColor;
            target.Style.ForeColor = fg.IsEmpty ? Color.Empty : fg;
            if (cell.CellStyles.Default.Font != null) target.Style.Font = cell.CellStyles.Default.Font;
            target.ToolTipText = cell.ToolTip ?? "";
        }

        internal void ShowValue(GridCell cell)
        {
            if (dirty) return;
            var v = cell.View;
            if (v == null) return;
            bool was = syncing; syncing = true;
            try { Paint(cell, v); } finally { syncing = was; }
        }

        void OnViewValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (syncing) return;
            var cell = CellAt(e.RowIndex, e.ColumnIndex);
            if (cell == null) return;
            var old = cell.Value;
            var nv = view.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            syncing = true;
            try { cell.Value = nv; } finally { syncing = false; }
            CellValueChanged?.Invoke(this, new GridCellValueChangedEventArgs(primary, cell, old, nv));
        }

        void RunEditor(GridCell cell)
        {
            var t = cell.GridColumn?.EditorType;
            if (t == null || !typeof(GridButtonXEditControl).IsAssignableFrom(t)) return;
            using (var editor = (GridButtonXEditControl)Activator.CreateInstance(t, true))
            {
                editor.InitializeContext(cell, cell.CellStyles.Default);
                editor.PerformClick();
            }
        }

        GridRow RowAt(int index) { return index >= 0 && index < view.Rows.Count ? view.Rows[index].Tag as GridRow : null; }
        GridCell CellAt(int row, int column) { var r = RowAt(row); return r == null || column < 0 || column >= r.Cells.Count ? null : r.Cells[column]; }
        internal GridRow CurrentGridRow() { Sync(); return KeptActive()?.GridRow ?? (view.CurrentCell == null ? null : RowAt(view.CurrentCell.RowIndex)); }
        internal GridCell CurrentGridCell() { if (!syncing) Sync(); return KeptActive() ?? (view.CurrentCell == null ? null : CellAt(view.CurrentCell.RowIndex, view.CurrentCell.ColumnIndex)); }
        /// <summary>The cell last activated, while its row is in the grid: it stays active when a collapse hides its row or the view moves its own current cell.</summary>
        GridCell KeptActive()
        {
            var r = lastActive?.GridRow;
            if (r == null || r.IsDeleted) return null;
            GridElement e = r;
            for (; e.Parent != null; e = e.Parent) if (!((GridContainer)e.Parent).Rows.Contains(e)) return null;
            return e == primary ? lastActive : null;
        }
        internal IEnumerable<GridRow> SelectedGridRows()
        {
            if (!syncing) Sync();
            var rows = view.SelectedRows.Cast<DataGridViewRow>().Concat(view.SelectedCells.Cast<DataGridViewCell>().Select(c => c.OwningRow)).Distinct();
            return rows.OrderBy(r => r.Index).Select(r => r.Tag as GridRow).Where(r => r != null).ToList();
        }
        internal IEnumerable<GridCell> SelectedGridCells() { Sync(); return view.SelectedCells.Cast<DataGridViewCell>().OrderBy(c => c.RowIndex).ThenBy(c => c.ColumnIndex).Select(c => CellAt(c.RowIndex, c.ColumnIndex)).Where(c => c != null).ToList(); }
        internal void SelectRows(int start, int count, bool selected)
        {
            Sync();
            for (int i = start; i < start + count && i < primary.Rows.Count; i++) { var r = primary.Rows[i] as GridRow; if (r != null && r.ViewRow != null) r.ViewRow.Selected = selected; }
        }
        internal void SelectRow(GridRow r, bool selected) { Sync(); if (r.ViewRow != null && r.ViewRow.DataGridView == view) r.ViewRow.Selected = selected; }
        internal void ClearSelection() { Sync(); view.ClearSelection(); }
        /// <summary>Scrolls the least that shows the whole row.</summary>
        internal void ShowRow(GridRow r)
        {
            Sync();
            if (r.ViewRow == null || r.ViewRow.DataGridView != view || !r.ViewRow.Visible) return;
            int y = view.Top(r.ViewRow.Index), offset = view.VerticalScrollingOffset;
            view.ScrollTo(y < offset ? y : Math.Max(offset, y + r.ViewRow.Height - view.RowsHeight));
            ensured = r;
        }
        /// <summary>The row (or nested panel's header) at the top of the rows shown.</summary>
        GridElement TopRow() { int y = 0; foreach (DataGridViewRow v in view.Rows) if (v.Visible && (y += v.Height) > view.VerticalScrollingOffset) return v.Tag as GridElement; return null; }
        /// <summary>cell is the active one (a click, a key or Activate); CellActivated is raised while the view may still be moving its
        /// current cell, so rows a handler changes (a tree collapsed) are shown after the move.</summary>
        void Activated(GridCell cell)
        {
            if (cell == null || cell == lastActive) return;
            var old = lastActive; lastActive = cell;
            moving = true;
            try { CellActivated?.Invoke(this, new GridCellActivatedEventArgs(primary, old, cell)); }
            finally { moving = false; }
            if (dirty) MarkDirty();
        }

        internal void Activate(GridRow r, int column)
        {
            Sync();
            if (r == null || r.ViewRow == null || r.ViewRow.DataGridView != view) return;
            int c = column >= 0 ? column : Enumerable.Range(0, view.Columns.Count).FirstOrDefault(i => view.Columns[i].Visible);
            // Activating a cell of the selected row leaves the selection as it is: no SelectionChanged.
            bool wasSelected = r.ViewRow.Selected;
            activating = true;
            try
            {
                if (c < view.Columns.Count && view.Columns[c].Visible) view.MakeCurrent(r.ViewRow.Cells[c]);
                Activated(c < r.Cells.Count ? r.Cells[c] : null);
                r.ViewRow.Selected = true;
            }
            finally { activating = false; }
            if (!wasSelected) SelectionChanged?.Invoke(this, new GridEventArgs(primary));
        }
    }

    /// <summary>Cell editors named by GridColumn.EditorType; a button editor is run when its cell is clicked.</summary>
    public class GridButtonXEditControl : ButtonX
    {
        public GridCell EditorCell { get; private set; }
        public virtual void InitializeContext(GridCell cell, CellVisualStyle style) { EditorCell = cell; Text = Convert.ToString(cell?.Value); }
    }
    public class GridCheckBoxXEditControl : DevComponents.DotNetBar.Controls.CheckBoxX
    {
        public GridCell EditorCell { get; private set; }
        public virtual void InitializeContext(GridCell cell, CellVisualStyle style) { EditorCell = cell; }
    }
    /// <summary>
    /// Nothing in the grid here creates this editor. RunEditor runs only GridButtonXEditControl
    /// types, so a colour column shows its value as text and no picker opens.
    /// </summary>
    public class GridColorPickerEditControl : ButtonX
    {
        public GridCell EditorCell { get; private set; }
        public virtual void InitializeContext(GridCell cell, CellVisualStyle style) { EditorCell = cell; }
    }
    public class GridImageEditControl : PictureBox
    {
        public GridCell EditorCell { get; private set; }
        public virtual void InitializeContext(GridCell cell, CellVisualStyle style) { EditorCell = cell; }
    }

    public class FilterColorTable
    {
        public Color SysFunction { get; set; }
        public Color Function { get; set; }
        public Color Operator { get; set; }
        public Color Number { get; set; }
        public Color String { get; set; }
    }
}

namespace DevComponents.DotNetBar.SuperGrid.Primitives
{
    /// <summary>Gives the namespace that the parts import (C# needs a type in it); nothing else lives here.</summary>
    internal static class NamespaceDoc { }
}

namespace DevComponents.DotNetBar.SuperGrid.Style
{
    public enum Tbool { NotSet, True, False }
    public enum Alignment { NotSet, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }

    public class Background
    {
        internal Action Changed;
        Color color1, color2;
        public Background() { }
        public Background(Color color) { color1 = color; }
        public Background(Color color1, Color color2) { this.color1 = color1; this.color2 = color2; }
        public Color Color1 { get { return color1; } set { color1 = value; Changed?.Invoke(); } }
        /// <summary>
        /// Color2 and GradientAngle are only stored. Paint fills a cell with Color1 alone, with no
        /// gradient.
        /// </summary>
        public Color Color2 { get { return color2; } set { color2 = value; Changed?.Invoke(); } }
        public int GradientAngle { get; set; }
    }

    public class CellVisualStyle
    {
        internal Action Changed;
        Background background = new Background();
        Color textColor;
        Font font;
        public CellVisualStyle() { background.Changed = () => Changed?.Invoke(); }
        public Background Background { get { return background; } set { background = value ?? new Background(); background.Changed = () => Changed?.Invoke(); Changed?.Invoke(); } }
        public Color TextColor { get { return textColor; } set { textColor = value; Changed?.Invoke(); } }
        public Font Font { get { return font; } set { font = value; Changed?.Invoke(); } }
        /// <summary>
        /// Alignment, AllowWrap, AllowMultiLine and Image are only stored. The view cell keeps its
        /// own alignment and wrapping and shows no image from here.
        /// </summary>
        public Alignment Alignment { get; set; }
        public Tbool AllowWrap { get; set; }
        public Tbool AllowMultiLine { get; set; }
        public Image Image { get; set; }
    }
    public class ColumnHeaderVisualStyle : CellVisualStyle { }

    public class CellVisualStyles
    {
        internal Action Changed { set { Default.Changed = value; } }
        public CellVisualStyle Default { get; } = new CellVisualStyle();
        /// <summary>
        /// Only Default reaches the view, and only Default's changes repaint the cell, because the
        /// Changed setter hooks Default alone. Selected, ReadOnly and Empty are only stored,
        /// whereas the library draws selected, read-only and empty cells with them.
        /// </summary>
        public CellVisualStyle Selected { get; } = new CellVisualStyle();
        public CellVisualStyle ReadOnly { get; } = new CellVisualStyle();
        public CellVisualStyle Empty { get; } = new CellVisualStyle();
    }
    public class ColumnHeaderVisualStyles
    {
        public ColumnHeaderVisualStyle Default { get; } = new ColumnHeaderVisualStyle();
        public ColumnHeaderVisualStyle Selected { get; } = new ColumnHeaderVisualStyle();
    }
}
