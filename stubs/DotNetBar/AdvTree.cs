// Stand-in for DevComponents AdvTree and TreeGX: nodes with cells kept in a model and shown on a Windows Forms TreeView.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.AdvTree
{
    public class ElementStyleCollection : List<DevComponents.DotNetBar.ElementStyle> { }

    public class ColumnHeader : Component
    {
        public ColumnHeader() { }
        public ColumnHeader(string text) { Text = text; }
        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public ColumnWidth Width { get; } = new ColumnWidth();
        public int Index { get { return Owner == null ? -1 : Owner.IndexOf(this); } }
        public int DisplayIndex { get; set; } = -1;
        public bool StretchToFill { get; set; }
        public bool Editable { get; set; } = true;
        public System.Collections.IComparer SortComparer { get; set; }
        public System.Collections.IComparer SortComparerReverse { get; set; }
        internal ColumnHeaderCollection Owner;
    }
    public class SortCellsEventArgs : EventArgs
    {
        public SortCellsEventArgs(ColumnHeader column, Cell cell1, Cell cell2) { ColumnHeader = column; Cell1 = cell1; Cell2 = cell2; }
        public ColumnHeader ColumnHeader { get; }
        public Cell Cell1 { get; }
        public Cell Cell2 { get; }
        public int Result { get; set; }
    }
    public class ColumnWidth { public int Absolute { get; set; } public int Relative { get; set; } public bool AutoSize { get; set; } }

    public class ColumnHeaderCollection : Collection<ColumnHeader>
    {
        public ColumnHeader this[string name] { get { return this.FirstOrDefault(c => c.Name == name); } }
        public void AddRange(ColumnHeader[] columns) { foreach (var c in columns) Add(c); }
        public event EventHandler<SortCellsEventArgs> SortCells;
        protected override void InsertItem(int index, ColumnHeader item) { item.Owner = this; base.InsertItem(index, item); }
    }

    public class Cell
    {
        string text;
        public Cell() { }
        public Cell(string text) { this.text = text; }
        public Cell(string text, DevComponents.DotNetBar.ElementStyle style) { this.text = text; StyleNormal = style; }
        public string Text { get { return text; } set { text = value; Parent?.UpdateView(); } }
        public string Name { get; set; }
        public object Tag { get; set; }
        public object DataKey { get; set; }
        public string Tooltip { get; set; }
        public bool Checked { get; set; }
        public bool Editable { get; set; } = true;
        public Image Image { get; set; }
        public DevComponents.DotNetBar.ElementStyle StyleNormal { get; set; }
        public DevComponents.DotNetBar.ElementStyle StyleMouseOver { get; set; }
        public Node Parent { get; internal set; }
        public override string ToString() { return text; }
            /// <summary>Where the cell is drawn: the first cell is its node's text.</summary>
        public Rectangle Bounds { get { return Parent != null ? Parent.Bounds : Rectangle.Empty; } }
    }

    public class CellCollection : Collection<Cell>
    {
        internal Node Owner;
        public Cell this[string name] { get { return this.FirstOrDefault(c => c.Name == name); } }
        public void AddRange(Cell[] cells) { foreach (var c in cells) Add(c); }
        protected override void InsertItem(int index, Cell item) { item.Parent = Owner; base.InsertItem(index, item); Owner.UpdateView(); }
        protected override void SetItem(int index, Cell item) { item.Parent = Owner; base.SetItem(index, item); Owner.UpdateView(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Owner.UpdateView(); }
        protected override void ClearItems() { base.ClearItems(); Owner.UpdateView(); }
    }

    /// <summary>Child nodes; each change is copied onto the TreeNodeCollection that shows them.</summary>
    public class NodeCollection : Collection<Node>
    {
        internal Node OwnerNode;
        internal Func<TreeNodeCollection> View;
        public NodeCollection() { }
        public new int Add(Node node) { base.Add(node); return Count - 1; }
        public void AddRange(Node[] nodes) { foreach (var n in nodes) Add(n); }
        public Node this[string name] { get { return this.FirstOrDefault(n => n.Name == name); } }
        public Node Find(string name) { return this[name]; }
        protected override void InsertItem(int index, Node item)
        {
            item.Detach();
            item.Parent = OwnerNode; item.Collection = this;
            base.InsertItem(index, item);
            View?.Invoke()?.Insert(index, item.View);
        }
        protected override void SetItem(int index, Node item) { RemoveItem(index); InsertItem(index, item); }
        protected override void RemoveItem(int index)
        {
            var n = this[index];
            base.RemoveItem(index);
            n.Parent = null; n.Collection = null;
            n.View.Remove();
        }
        protected override void ClearItems()
        {
            foreach (var n in this) { n.Parent = null; n.Collection = null; }
            base.ClearItems();
            View?.Invoke()?.Clear();
        }
    }

    public class Node : Component
    {
        internal readonly TreeNode View = new TreeNode();
        internal NodeCollection Collection;
        DevComponents.DotNetBar.ElementStyle style;
        public Node() : this(null) { }
        public Node(string text)
        {
            View.Tag = this;
            Cells = new CellCollection { Owner = this };
            Nodes = new NodeCollection { OwnerNode = this, View = () => View.Nodes };
            Cells.Add(new Cell(text));
        }
        public Node(string text, DevComponents.DotNetBar.ElementStyle style) : this(text) { Style = style; }
        public CellCollection Cells { get; }
        public NodeCollection Nodes { get; }
        public ColumnHeaderCollection NodesColumns { get; } = new ColumnHeaderCollection();
        public string Text { get { return Cells.Count > 0 ? Cells[0].Text : null; } set { if (Cells.Count == 0) Cells.Add(new Cell(value)); else Cells[0].Text = value; } }
        public string Name { get { return View.Name; } set { View.Name = value; } }
        public object Tag { get; set; }
        public object DataKey { get; set; }
        public string Tooltip { get { return View.ToolTipText; } set { View.ToolTipText = value; } }
        public Node Parent { get; internal set; }
        public bool Expanded { get { return View.IsExpanded; } set { if (value) View.Expand(); else View.Collapse(); } }
        /// <summary>
        /// Visible is only stored here and never reaches the shown TreeNode, so a node set
        /// invisible still appears. AdvTree hides a node whose Visible is false. Enabled,
        /// Selectable, Editable and DragDropEnabled are likewise stored without effect in this
        /// stub.
        /// </summary>
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool Selectable { get; set; } = true;
        public bool Editable { get; set; } = true;
        public bool DragDropEnabled { get; set; } = true;
        public bool Checked { get { return View.Checked; } set { View.Checked = value; } }
        public Image Image { get; set; }
        public int ImageIndex { get { return View.ImageIndex; } set { View.ImageIndex = value; } }
        public DevComponents.DotNetBar.ElementStyle Style { get { return style; } set { style = value; UpdateView(); } }
        public DevComponents.DotNetBar.ElementStyle StyleMouseOver { get; set; }
        public string FullPath { get { var tree = TreeControl; string sep = tree == null ? "\\" : tree.PathSeparator; return Parent == null ? Text : Parent.FullPath + sep + Text; } }
        public int Index { get { return Collection == null ? -1 : Collection.IndexOf(this); } }
        public int Level { get { return Parent == null ? 0 : Parent.Level + 1; } }
        public bool IsSelected { get { var t = TreeControl; return t != null && (t.SelectedNode == this || t.SelectedNodes.Contains(this)); } }
        public AdvTree TreeControl { get { return View.TreeView as AdvTree; } }
        public void Expand() { View.Expand(); }
        public void ExpandAll() { View.ExpandAll(); }
        public void Collapse() { View.Collapse(); }
        public void Toggle() { View.Toggle(); }
        public void EnsureVisible() { View.EnsureVisible(); }
        public void Remove() { Collection?.Remove(this); }
        internal void Detach() { if (Collection != null) Collection.Remove(this); }
        /// <summary>Shows the cells' text (separated when there are columns) and the style's colours.</summary>
        internal virtual void UpdateView()
        {
            // This stub joins all cells into one line of text, whatever Columns or ColumnsVisible
            // say. AdvTree draws each cell in its own column.
            View.Text = string.Join("  |  ", Cells.Select(c => c.Text ?? ""));
            if (style != null)
            {
                View.BackColor = style.BackColor;
                View.ForeColor = style.TextColor;
                if (style.Font != null) View.NodeFont = style.Font;
            }
        }
        public override string ToString() { return Text; }
            /// <summary>Where the node is drawn in its tree.</summary>
        public Rectangle Bounds { get { return View.Bounds; } }
    }

    public enum eTreeAction { Code, Mouse, Keyboard }

    public class AdvTreeNodeEventArgs : EventArgs
    {
        public AdvTreeNodeEventArgs(eTreeAction action, Node node) { Action = action; Node = node; }
        public eTreeAction Action { get; }
        public Node Node { get; }
    }
    public delegate void AdvTreeNodeEventHandler(object sender, AdvTreeNodeEventArgs e);

    /// <summary>The tree control: its Nodes hold Node objects, each shown by a TreeNode.</summary>
    public class AdvTree : TreeView, ISupportInitialize
    {
        readonly NodeCollection nodes;
        public AdvTree()
        {
            HideSelection = false;
            nodes = new NodeCollection { View = () => base.Nodes };
            NodeMouseDoubleClick += (s, e) => AfterNodeDoubleClick?.Invoke(this, new AdvTreeNodeEventArgs(eTreeAction.Mouse, e.Node?.Tag as Node));
        }
        public new NodeCollection Nodes { get { return nodes; } }
        public new Node SelectedNode { get { return base.SelectedNode?.Tag as Node; } set { base.SelectedNode = value?.View; } }
        /// <summary>
        /// This stub's SelectedNodes holds at most the single SelectedNode, and MultiSelect is
        /// stored but never applied. In AdvTree with MultiSelect set, several nodes can be selected
        /// at once and SelectedNodes lists them all.
        /// </summary>
        public List<Node> SelectedNodes { get { var c = new List<Node>(); var n = SelectedNode; if (n != null) c.Add(n); return c; } }
        public ColumnHeaderCollection Columns { get; } = new ColumnHeaderCollection();
        public ElementStyleCollection Styles { get; } = new ElementStyleCollection();
        public DevComponents.DotNetBar.ElementStyle NodeStyle { get; set; }
        public DevComponents.DotNetBar.ElementStyle NodeStyleSelected { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public bool ColumnsVisible { get; set; }
        public bool DragDropEnabled { get; set; }
        public bool DragDropNodeCopyEnabled { get; set; }
        public eExpandButtonType ExpandButtonType { get; set; }
        public bool GridColumnLines { get; set; }
        public bool MultiSelect { get; set; }
        public bool AllowUserToResizeColumns { get; set; }
        public string LicenseKey { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        public void ClearAndDisposeAllNodes() { var all = nodes.ToList(); nodes.Clear(); foreach (var n in all) n.Dispose(); }
        static IEnumerable<Node> All(IEnumerable<Node> list) { foreach (var n in list) { yield return n; foreach (var c in All(n.Nodes)) yield return c; } }
        public event AdvTreeNodeEventHandler AfterNodeDoubleClick;
    }
}

namespace DevComponents.Tree
{
    /// <summary>Node look of the TreeGX tree: plain settings, colours shown on the node.</summary>
    public class ElementStyle : Component
    {
        public ElementStyle() { }
        public ElementStyle(Color backColor) { BackColor = backColor; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Class { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public int BackColorGradientAngle { get; set; }
        public Color BorderColor { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eStyleBorderType Border { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderWidth { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        private Font font;
        /// <summary>The style's font; one that is not set is the default font of the controls.</summary>
        public Font Font { get { return font ?? System.Windows.Forms.Control.DefaultFont; } set { font = value; } }
        public Color TextColor { get; set; }
        public eColorSchemePart TextColorSchemePart { get; set; }
        public eStyleTextAlignment TextAlignment { get; set; }
        public eStyleTextAlignment TextLineAlignment { get; set; }
        public bool WordWrap { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
    }

    public class NodeConnector : Component
    {
        public NodeConnector() { }
        public int LineWidth { get; set; }
        public Color LineColor { get; set; }
    }

    public class Cell : DevComponents.AdvTree.Cell
    {
        public Cell() { }
        public Cell(string text) : base(text) { }
        public new ElementStyle StyleNormal { get; set; }
    }

    public class Node : DevComponents.AdvTree.Node
    {
        ElementStyle style;
        public Node() { }
        public Node(string text) : base(text) { }
        public new ElementStyle Style { get { return style; } set { style = value; UpdateView(); } }
        public new ElementStyle StyleMouseOver { get; set; }
        public new TreeGX TreeControl { get { return View.TreeView as TreeGX; } }
        internal override void UpdateView()
        {
            base.UpdateView();
            if (style == null) return;
            View.BackColor = style.BackColor;
            View.ForeColor = style.TextColor;
            if (style.Font != null) View.NodeFont = style.Font;
        }
    }

    public class ElementStyleCollection : List<ElementStyle> { }

    /// <summary>The map-style tree, shown as a plain tree.</summary>
    public class TreeGX : DevComponents.AdvTree.AdvTree
    {
        public new ElementStyleCollection Styles { get; } = new ElementStyleCollection();
        public new ElementStyle NodeStyle { get; set; }
        public new ElementStyle NodeStyleSelected { get; set; }
        public NodeConnector NodesConnector { get; set; }
        public NodeConnector RootConnector { get; set; }
        public bool SuspendPaint { get; set; }
        public Size AutoScrollMinSize { get; set; }
        public int CommandBackColorGradientAngle { get; set; }
        public eColorSchemePart CommandMouseOverBackColor2SchemePart { get; set; }
        public int CommandMouseOverBackColorGradientAngle { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public new Node SelectedNode { get { return base.SelectedNode as Node; } set { base.SelectedNode = value; } }
        float zoom = 1f;
        Font unzoomedFont;
        /// <summary>Scale of the drawing (1 = 100%): the tree's text is drawn at that scale.</summary>
        public float Zoom
        {
            get { return zoom; }
            set
            {
                if (value <= 0) return;
                if (unzoomedFont == null) unzoomedFont = Font;
                zoom = value;
                Font = new Font(unzoomedFont.FontFamily, unzoomedFont.Size * value, unzoomedFont.Style);
            }
        }
    }
}
