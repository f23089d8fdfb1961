// Stand-in for DevComponents DotNetBar: buttons, labels, panels, bars, tabs, ribbon and forms on their Windows Forms counterparts.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class ButtonX : Button
    {
        public ButtonX() { }
        /// <summary>
        /// The colour table is only stored here and nothing reads it, so the button keeps the plain
        /// Windows Forms colours; in DotNetBar, ColorTable picks the colour scheme that ButtonX
        /// draws with.
        /// </summary>
        public eButtonColor ColorTable { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public Color TextColor { get { return ForeColor; } set { ForeColor = value; } }
        public List<eShortcut> Shortcuts { get; } = new List<eShortcut>();
        static readonly ToolTip tips = new ToolTip();
        string tooltip;
        public string Tooltip { get { return tooltip; } set { tooltip = value; tips.SetToolTip(this, value); } }
        /// <summary>
        /// Checked is only toggled and stored here, and the button never draws it; in DotNetBar, a
        /// checked ButtonX is drawn in its pressed, checked state.
        /// </summary>
        public bool Checked { get; set; }
        public bool AutoCheckOnClick { get; set; }
        protected override void OnClick(EventArgs e) { if (AutoCheckOnClick) Checked = !Checked; base.OnClick(e); }
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); ShortcutFilter.Buttons.Add(this); }
        protected override void OnHandleDestroyed(EventArgs e) { ShortcutFilter.Buttons.Remove(this); base.OnHandleDestroyed(e); }

        /// <summary>Clicks a visible, enabled button of the active form when one of its Shortcuts is pressed.</summary>
        sealed class ShortcutFilter : IMessageFilter
        {
            internal static readonly HashSet<ButtonX> Buttons = new HashSet<ButtonX>();
            static ShortcutFilter() { Application.AddMessageFilter(new ShortcutFilter()); }
            public bool PreFilterMessage(ref Message m)
            {
                if (m.Msg != 0x100 && m.Msg != 0x104) return false;
                Keys key = (Keys)(int)m.WParam.ToInt64() | Control.ModifierKeys;
                foreach (var b in Buttons.ToList())
                {
                    if (!b.Visible || !b.Enabled || b.FindForm() != Form.ActiveForm) continue;
                    if (b.Shortcuts.Any(s => ToKeys(s) == key)) { b.PerformClick(); return true; }
                }
                return false;
            }
            static Keys ToKeys(eShortcut s)
            {
                string n = s.ToString();
                Keys k;
                if (n.StartsWith("Ctrl") && Enum.TryParse(n.Substring(4), out k)) return Keys.Control | k;
                return Enum.TryParse(n, out k) ? k : Keys.None;
            }
        }
    }

    public class LabelX : Label
    {
        public LabelX() { }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public StringAlignment TextAlignment { get { return Align(TextAlign, true); } set { TextAlign = Compose(value, Align(TextAlign, false)); } }
        public StringAlignment TextLineAlignment { get { return Align(TextAlign, false); } set { TextAlign = Compose(Align(TextAlign, true), value); } }
        /// <summary>
        /// WordWrap is stored here but never read, so the text lays out as a plain Windows Forms
        /// Label lays it out whatever its value; in DotNetBar, LabelX keeps its text on one line
        /// unless WordWrap is true.
        /// </summary>
        public bool WordWrap { get; set; }
        public int PaddingLeft { get { return Padding.Left; } set { Padding = new Padding(value, Padding.Top, Padding.Right, Padding.Bottom); } }
        public int PaddingRight { get { return Padding.Right; } set { Padding = new Padding(Padding.Left, Padding.Top, value, Padding.Bottom); } }
        public int PaddingTop { get { return Padding.Top; } set { Padding = new Padding(Padding.Left, value, Padding.Right, Padding.Bottom); } }
        public int PaddingBottom { get { return Padding.Bottom; } set { Padding = new Padding(Padding.Left, Padding.Top, Padding.Right, value); } }
        /// <summary>
        /// The symbol is only stored here and no glyph is drawn; in DotNetBar, LabelX draws the
        /// symbol beside its text.
        /// </summary>
        public string Symbol { get; set; }
        public float SymbolSize { get; set; }
        public eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// The border colour and side are stored here, but no border is painted; in DotNetBar,
        /// LabelX draws a border on the chosen sides in this colour.
        /// </summary>
        public Color BorderColor { get; set; }
        public eBorderSide BorderSide { get; set; }
        public bool AntiAlias { get; set; }
        static StringAlignment Align(ContentAlignment a, bool horizontal)
        {
            int v = (int)a, row = v >= 256 ? 2 : v >= 16 ? 1 : 0, bits = v >> (row * 4);
            return (StringAlignment)(horizontal ? (bits == 1 ? 0 : bits == 2 ? 1 : 2) : row);
        }
        static ContentAlignment Compose(StringAlignment h, StringAlignment v)
        {
            int shift = v == StringAlignment.Near ? 0 : v == StringAlignment.Center ? 4 : 8;
            return (ContentAlignment)((h == StringAlignment.Near ? 1 : h == StringAlignment.Center ? 2 : 4) << shift);
        }
    }

    /// <summary>A panel painted with its Style colours and text.</summary>
    public class PanelEx : Panel
    {
        public PanelEx() { SetStyle(ControlStyles.ResizeRedraw, true); Style.Changed = Invalidate; }
        public ItemStyle Style { get; } = new ItemStyle();
        public ItemStyle StyleMouseDown { get; } = new ItemStyle();
        public ItemStyle StyleMouseOver { get; } = new ItemStyle();
        public ColorScheme ColorScheme { get; set; } = new ColorScheme();
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color CanvasColor { get; set; }
        public Color DisabledBackColor { get; set; }
        public bool AntiAlias { get; set; }
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text { get { return base.Text; } set { base.Text = value; Invalidate(); } }
        public void RecalcLayout() { PerformLayout(); }
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            Color c = Style.BackColor1.Color;
            if (!c.IsEmpty) using (var b = new SolidBrush(c)) e.Graphics.FillRectangle(b, ClientRectangle);
            if (Style.Border != eBorderType.None) ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Style.BorderColor.Color.IsEmpty ? SystemColors.ControlDark : Style.BorderColor.Color, ButtonBorderStyle.Solid);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (string.IsNullOrEmpty(Text)) return;
            using (var f = new StringFormat { Alignment = Style.Alignment, LineAlignment = StringAlignment.Center })
            using (var b = new SolidBrush(Style.ForeColor.Color.IsEmpty ? ForeColor : Style.ForeColor.Color))
                e.Graphics.DrawString(Text, Style.Font ?? Font, b, ClientRectangle, f);
        }
    }

    public class ExpandedChangeEventArgs : EventArgs
    {
        public ExpandedChangeEventArgs(eEventSource source, bool newExpandedState) { EventSource = source; NewExpandedValue = newExpandedState; }
        public eEventSource EventSource { get; }
        public bool NewExpandedValue { get; }
    }
    public enum eEventSource { Code, Mouse, Keyboard }
    public delegate void ExpandChangeEventHandler(object sender, ExpandedChangeEventArgs e);

    /// <summary>A splitter that collapses and restores its ExpandableControl on double click.</summary>
    public class ExpandableSplitter : Splitter
    {
        bool expanded = true;
        public bool Expandable { get; set; } = true;
        public Control ExpandableControl { get; set; }
        public bool Expanded
        {
            get { return expanded; }
            set
            {
                if (expanded == value) return;
                expanded = value;
                if (ExpandableControl != null) ExpandableControl.Visible = value;
                ExpandedChanged?.Invoke(this, new ExpandedChangeEventArgs(eEventSource.Code, value));
            }
        }
        public event ExpandChangeEventHandler ExpandedChanged;
        protected override void OnDoubleClick(EventArgs e) { base.OnDoubleClick(e); if (Expandable) Expanded = !Expanded; }
        public eSplitterStyle Style { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public Color ExpandFillColor { get; set; }
        public eColorSchemePart ExpandFillColorSchemePart { get; set; }
        public Color ExpandLineColor { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public Color GripDarkColor { get; set; }
        public eColorSchemePart GripDarkColorSchemePart { get; set; }
        public Color GripLightColor { get; set; }
        public eColorSchemePart GripLightColorSchemePart { get; set; }
        public Color HotBackColor { get; set; }
        public Color HotBackColor2 { get; set; }
        public eColorSchemePart HotBackColorSchemePart { get; set; }
        public eColorSchemePart HotBackColor2SchemePart { get; set; }
        public Color HotExpandFillColor { get; set; }
        public eColorSchemePart HotExpandFillColorSchemePart { get; set; }
        public Color HotExpandLineColor { get; set; }
        public eColorSchemePart HotExpandLineColorSchemePart { get; set; }
        public Color HotGripDarkColor { get; set; }
        public eColorSchemePart HotGripDarkColorSchemePart { get; set; }
        public Color HotGripLightColor { get; set; }
        public eColorSchemePart HotGripLightColorSchemePart { get; set; }
    }

    public class RibbonForm : Form
    {
        /// <summary>
        /// EnableGlass is stored here and has no effect on the window frame; in DotNetBar, it
        /// controls whether the ribbon form may use the Windows glass frame.
        /// </summary>
        public bool EnableGlass { get; set; }
        public string TitleText { get { return Text; } set { Text = value; } }
    }

    public class RibbonPanel : PanelEx
    {
        public RibbonPanel() { Dock = DockStyle.Fill; }
    }

    /// <summary>Tab items and any other items sit in a header strip; the selected tab's panel fills the rest.</summary>
    public abstract class TabHost : Control, ISupportInitialize
    {
        protected readonly ToolStrip Header = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top, CanOverflow = true };
        BaseItem selected;
        bool building;

        protected TabHost()
        {
            // Forms set a tab control's background to Transparent, as the library's controls allow.
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            Controls.Add(Header);
        }
        protected abstract SubItemsCollection HostItems { get; }
        /// <summary>The panel a tab item shows, or null for a plain item.</summary>
        protected virtual Control PanelOf(BaseItem item) { return null; }
        protected virtual void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source) { }
        /// <summary>Adds buttons of the host's own (after the items) to the header.</summary>
        protected virtual void AddHeaderButtons() { }

        protected void Hook(SubItemsCollection items) { items.Changed = Rebuild; }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (e.Control != Header) { Header.SendToBack(); if (PanelOf(selected) != e.Control && TabItems.Any(t => PanelOf(t) == e.Control)) e.Control.Visible = false; } }

        internal IEnumerable<BaseItem> TabItems { get { return HostItems.Where(i => PanelOf(i) != null || i is TabItem || i is SuperTabItem || i is RibbonTabItem || i is DockContainerItem); } }

        internal void Rebuild()
        {
            if (building) return;
            building = true;
            try
            {
                // Removed one by one: after Mono's Clear a box put back keeps no window in the strip.
                while (Header.Items.Count > 0) Header.Items.RemoveAt(0);
                SubItemsCollection.Fill(Header.Items, HostItems);
                AddHeaderButtons();
                foreach (var t in TabItems)
                {
                    t.ToolItem.Click -= TabClicked; t.ToolItem.Click += TabClicked;
                    var p = PanelOf(t);
                    if (p != null && p.Parent != this) { p.Dock = DockStyle.Fill; Controls.Add(p); }
                }
                if (selected == null || !HostItems.Contains(selected)) selected = null;
                var first = selected ?? TabItems.FirstOrDefault(t => t.Visible);
                if (first != null) Select(first, eEventSource.Code, selected == null);
                Header.SendToBack();
            }
            finally { building = false; }
        }

        void TabClicked(object sender, EventArgs e)
        {
            var t = TabItems.FirstOrDefault(i => i.ToolItem == sender);
            if (t != null) Select(t, eEventSource.Mouse, true);
        }

        internal BaseItem SelectedItem { get { return selected; } set { if (value != null) Select(value, eEventSource.Code, true); } }

        internal void Select(BaseItem item, eEventSource source, bool notify)
        {
            var old = selected;
            selected = item;
            foreach (var t in TabItems)
            {
                var b = t.ToolItem as ToolStripButton;
                if (b != null) b.Checked = t == item;
                var p = PanelOf(t);
                if (p != null) p.Visible = t == item;
            }
            var sp = PanelOf(item);
            if (sp != null) sp.BringToFront();
            Header.SendToBack();
            if (notify && old != item) OnSelectedItemChanged(old, item, source);
        }

        public void BeginInit() { }
        public void EndInit() { Rebuild(); }
        public void RecalcLayout() { PerformLayout(); Invalidate(); }
        public override void Refresh() { base.Refresh(); }
        /// <summary>
        /// TabFont and SelectedTabFont are kept on the host here but never given to the header
        /// buttons, so tabs keep the strip's font; in DotNetBar, they set the font of the tab
        /// texts.
        /// </summary>
        public Font TabFont { get; set; }
        public Font SelectedTabFont { get; set; }
        public bool CloseButtonOnTabsVisible { get; set; }
        public bool CloseButtonOnTabsAlwaysDisplayed { get; set; }
        /// <summary>
        /// The reorder flags are only stored here, and tabs cannot be dragged to a new place; in
        /// DotNetBar, they let the user drag tabs into another order.
        /// </summary>
        public bool ReorderTabsEnabled { get; set; }
        public bool CanReorderTabs { get; set; }
        public bool AntiAlias { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public bool ContainerControlProcessDialogKey { get; set; }
        public string LicenseKey { get; set; }
    }

    public class TabStripTabChangedEventArgs : EventArgs
    {
        public TabStripTabChangedEventArgs(TabItem oldTab, TabItem newTab, eEventSource source) { OldTab = oldTab; NewTab = newTab; EventSource = source; }
        public TabItem OldTab { get; }
        public TabItem NewTab { get; }
        public eEventSource EventSource { get; }
    }
    public delegate void TabStripTabChangedEventHandler(object sender, TabStripTabChangedEventArgs e);

    /// <summary>A tab of a TabControl; its AttachedControl is a TabControlPanel.</summary>
    public class TabItem : BaseItem
    {
        public TabItem() { }
        public TabItem(IContainer container) { container?.Add(this); }
        internal override ToolStripItem CreateToolItem() { return new ToolStripButton(); }
        public Control AttachedControl { get; set; }
        public eTabItemColor PredefinedColor { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Icon Icon { get; set; }
        public int ImageIndex { get; set; }
    }

    public class TabsCollection : SubItemsCollection
    {
        public new TabItem this[int index] { get { return (TabItem)base[index]; } }
        public new TabItem this[string name] { get { return (TabItem)base[name]; } }
    }

    public class TabControlPanel : PanelEx
    {
        public TabControlPanel() { Dock = DockStyle.Fill; }
        public TabItem TabItem { get; set; }
    }

    public class TabControl : TabHost
    {
        readonly TabsCollection tabs = new TabsCollection();
        public TabControl() { Hook(tabs); }
        protected override SubItemsCollection HostItems { get { return tabs; } }
        protected override Control PanelOf(BaseItem item) { var t = item as TabItem; return t == null ? null : t.AttachedControl; }
        public TabsCollection Tabs { get { return tabs; } }
        public TabItem SelectedTab { get { return SelectedItem as TabItem; } set { SelectedItem = value; } }
        public int SelectedTabIndex { get { return SelectedItem == null ? -1 : tabs.IndexOf(SelectedItem); } set { if (value >= 0 && value < tabs.Count) SelectedItem = tabs[value]; } }
        public eTabLayoutType TabLayoutType { get; set; }
        public ColorScheme ColorScheme { get; set; } = new ColorScheme();
        public ImageList ImageList { get; set; }
        public event TabStripTabChangedEventHandler SelectedTabChanged;
        protected override void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source)
        { SelectedTabChanged?.Invoke(this, new TabStripTabChangedEventArgs(oldItem as TabItem, newItem as TabItem, source)); }
    }

    public class SuperTabStripSelectedTabChangedEventArgs : EventArgs
    {
        public SuperTabStripSelectedTabChangedEventArgs(BaseItem oldValue, BaseItem newValue, eEventSource source) { OldValue = oldValue; NewValue = newValue; EventSource = source; }
        public BaseItem OldValue { get; }
        public BaseItem NewValue { get; }
        public eEventSource EventSource { get; }
    }
    public class ItemRemovedEventArgs : EventArgs
    {
        public ItemRemovedEventArgs(BaseItem parent, BaseItem item) { Parent = parent; Item = item; }
        public BaseItem Parent { get; }
        public BaseItem Item { get; }
    }

    public class SuperTabItem : BaseItem
    {
        public SuperTabItem() { ToolItem.DoubleClickEnabled = true; ToolItem.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e); }
        internal override ToolStripItem CreateToolItem() { return new ToolStripButton(); }
        public Control AttachedControl { get; set; }
        public eTabItemColor PredefinedColor { get; set; }
        public Font TabFont { get { return ToolItem.Font; } set { if (value != null) ToolItem.Font = value; } }
        public Font SelectedTabFont { get; set; }
        public Icon Icon { get; set; }
        public event EventHandler DoubleClick;
        public bool IsSelected { get { return ((ToolStripButton)ToolItem).Checked; } }
    }

    public class SuperTabControlPanel : PanelEx
    {
        public SuperTabControlPanel() { Dock = DockStyle.Fill; }
        public SuperTabItem TabItem { get; set; }
    }

    /// <summary>The close and menu boxes of a tab strip: plain settings.</summary>
    public class SuperTabControlBox : BaseItem
    {
        internal override ToolStripItem CreateToolItem() { return null; }
        public SuperTabControlBoxItem CloseBox { get; } = new SuperTabControlBoxItem();
        public SuperTabControlBoxItem MenuBox { get; } = new SuperTabControlBoxItem();
    }
    public class SuperTabControlBoxItem : BaseItem
    {
        internal override ToolStripItem CreateToolItem() { return null; }
        public bool AutoHide { get; set; }
    }

    public class SuperTabStrip : TabHost
    {
        readonly SubItemsCollection tabs = new SubItemsCollection();
        public SuperTabStrip() { Hook(tabs); Height = Header.Height; }
        protected override SubItemsCollection HostItems { get { return tabs; } }
        protected override Control PanelOf(BaseItem item) { var t = item as SuperTabItem; return t == null || !AutoSelectAttachedControl ? null : t.AttachedControl; }
        public SubItemsCollection Tabs { get { return tabs; } }
        public BaseItem SelectedTab { get { return SelectedItem; } set { SelectedItem = value; } }
        public int SelectedTabIndex { get { return SelectedItem == null ? -1 : tabs.IndexOf(SelectedItem); } set { if (value >= 0 && value < tabs.Count) SelectedItem = tabs[value]; } }
        public bool AutoSelectAttachedControl { get; set; }
        public Image TabCloseButtonHot { get; set; }
        /// <summary>With CloseButtonOnTabsVisible, a close button at the end of the strip closes the selected tab.</summary>
        protected override void AddHeaderButtons()
        {
            if (!CloseButtonOnTabsVisible) return;
            var close = new ToolStripButton("\u00D7") { Alignment = ToolStripItemAlignment.Right, ToolTipText = "Close" };
            close.Click += (s, e) => { if (SelectedTab != null) CloseTab(SelectedTab); };
            Header.Items.Add(close);
        }
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public event EventHandler<SuperTabStripSelectedTabChangedEventArgs> SelectedTabChanged;
        public event EventHandler<ItemRemovedEventArgs> ItemRemoved;
        public event EventHandler ItemClick;
        protected override void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source)
        {
            if (source != eEventSource.Code) ItemClick?.Invoke(newItem, EventArgs.Empty);
            SelectedTabChanged?.Invoke(this, new SuperTabStripSelectedTabChangedEventArgs(oldItem, newItem, source));
        }
        public bool SelectNextTab() { int i = SelectedTabIndex + 1; if (i >= tabs.Count) return false; SelectedTabIndex = i; return true; }
        public void CloseTab(BaseItem tab)
        {
            tabs.Remove(tab);
            ItemRemoved?.Invoke(this, new ItemRemovedEventArgs(null, tab));
        }
    }

    public class SuperTabControl : TabHost
    {
        readonly SubItemsCollection tabs = new SubItemsCollection();
        public SuperTabControl() { Hook(tabs); }
        protected override SubItemsCollection HostItems { get { return tabs; } }
        protected override Control PanelOf(BaseItem item) { var t = item as SuperTabItem; return t == null ? null : t.AttachedControl; }
        public SubItemsCollection Tabs { get { return tabs; } }
        public SuperTabItem SelectedTab { get { return SelectedItem as SuperTabItem; } set { SelectedItem = value; } }
        public int SelectedTabIndex { get { return SelectedItem == null ? -1 : tabs.IndexOf(SelectedItem); } set { if (value >= 0 && value < tabs.Count) SelectedItem = tabs[value]; } }
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public event EventHandler<SuperTabStripSelectedTabChangedEventArgs> SelectedTabChanged;
        protected override void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source)
        { SelectedTabChanged?.Invoke(this, new SuperTabStripSelectedTabChangedEventArgs(oldItem, newItem, source)); }
    }

    /// <summary>Texts of the ribbon's own commands: plain strings.</summary>
    public class RibbonSystemText
    {
        public string QatRemoveItemText { get; set; }
        public string QatPlaceBelowRibbonText { get; set; }
        public string QatPlaceAboveRibbonText { get; set; }
        public string QatDialogRemoveButton { get; set; }
        public string QatDialogPlacementCheckbox { get; set; }
        public string QatDialogOkButton { get; set; }
        public string QatDialogCategoriesLabel { get; set; }
        public string QatDialogCaption { get; set; }
        public string QatDialogCancelButton { get; set; }
        public string QatDialogAddButton { get; set; }
        public string QatCustomizeText { get; set; }
        public string QatCustomizeMenuLabel { get; set; }
        public string QatAddItemText { get; set; }
        public string MinimizeRibbonText { get; set; }
        public string MaximizeRibbonText { get; set; }
    }

    public class RibbonTabItem : BaseItem
    {
        public RibbonTabItem() { }
        internal override ToolStripItem CreateToolItem() { return new ToolStripButton(); }
        public RibbonPanel Panel { get; set; }
        public bool Checked
        {
            get { return ((ToolStripButton)ToolItem).Checked; }
            set { var host = ContainerControl as Control; var r = host == null ? null : host.Parent as RibbonControl; if (value && r != null) r.SelectedRibbonTabItem = this; else ((ToolStripButton)ToolItem).Checked = value; }
        }
    }

    public class RibbonControl : TabHost
    {
        readonly SubItemsCollection items = new SubItemsCollection();
        public RibbonControl() { Hook(items); }
        protected override SubItemsCollection HostItems { get { return items; } }
        protected override Control PanelOf(BaseItem item) { var t = item as RibbonTabItem; return t == null ? null : t.Panel; }
        public SubItemsCollection Items { get { return items; } }
        public List<BaseItem> QatFrequentCommands { get; } = new List<BaseItem>();
        public RibbonTabItem SelectedRibbonTabItem { get { return SelectedItem as RibbonTabItem; } set { SelectedItem = value; } }
        public RibbonSystemText SystemText { get; } = new RibbonSystemText();
        public bool AllowMerge { get; set; }
        public bool CanCustomize { get; set; }
        public Font KeyTipsFont { get; set; }
        public int TabGroupHeight { get; set; }
        /// <summary>
        /// Expanded is only stored here, and the ribbon always shows its selected panel; in
        /// DotNetBar, setting it to false collapses the ribbon to its tab row.
        /// </summary>
        public bool Expanded { get; set; } = true;
    }

    /// <summary>A ribbon group: its items on a tool strip, titled by Text.</summary>
    public class RibbonBar : Bar
    {
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyleMouseOver { get; } = new ElementStyle();
        public ElementStyle BackgroundMouseOverStyle { get; } = new ElementStyle();
        public bool TitleVisible { get; set; } = true;
        public bool AutoOverflowEnabled { get; set; }
        public bool DragDropSupport { get; set; }
    }

    public class DockTabChangeEventArgs : EventArgs
    {
        public DockTabChangeEventArgs(BaseItem oldTab, BaseItem newTab) { OldTab = oldTab; NewTab = newTab; }
        public BaseItem OldTab { get; }
        public BaseItem NewTab { get; }
    }
    public class DockTabClosingEventArgs : EventArgs
    {
        public DockTabClosingEventArgs(DockContainerItem item) { DockContainerItem = item; }
        public DockContainerItem DockContainerItem { get; }
        public bool Cancel { get; set; }
    }
    public delegate void DockTabChangeEventHandler(object sender, DockTabChangeEventArgs e);

    /// <summary>A document tab of a Bar: its Control fills the bar when the tab is selected.</summary>
    public class DockContainerItem : BaseItem
    {
        public DockContainerItem() { }
        public DockContainerItem(string name) : base(name) { }
        public DockContainerItem(string name, string text) : base(name, text) { }
        internal override ToolStripItem CreateToolItem() { return new ToolStripButton(); }
        public Control Control { get; set; }
        public Icon Icon { get; set; }
        public Size MinimumSize { get; set; }
        public bool Selected { get { return ((ToolStripButton)ToolItem).Checked; } set { var bar = ContainerControl?.Parent as Bar; if (value && bar != null) bar.SelectedDockTab = ParentCollection?.IndexOf(this) ?? -1; } }
    }


    /// <summary>A tool bar; when it holds DockContainerItems it works as a tabbed document bar.</summary>
    public class Bar : TabHost
    {
        readonly SubItemsCollection items = new SubItemsCollection();
        public Bar() { Hook(items); Height = Header.Height; }
        public Bar(string text) : this() { Text = text; }
        protected override SubItemsCollection HostItems { get { return items; } }
        protected override Control PanelOf(BaseItem item) { var d = item as DockContainerItem; return d == null ? null : d.Control; }
        public SubItemsCollection Items { get { return items; } }
        public event DockTabChangeEventHandler DockTabChange;
        protected override void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source) { DockTabChange?.Invoke(this, new DockTabChangeEventArgs(oldItem, newItem)); }
        public int SelectedDockTab { get { return SelectedItem == null ? -1 : items.IndexOf(SelectedItem); } set { if (value >= 0 && value < items.Count) SelectedItem = items[value]; } }
        public void CloseDockTab(DockContainerItem item)
        {
            if (item == null) return;
            if (item.Control != null && item.Control.Parent == this) Controls.Remove(item.Control);
            items.Remove(item);
        }
        public void CloseDockTab(BaseItem item) { CloseDockTab(item as DockContainerItem); }
        /// <summary>
        /// AutoHide and the docking flags below are only stored here, and the bar never hides,
        /// moves, floats or re-docks; in DotNetBar, these settings drive the bar's docking
        /// behaviour.
        /// </summary>
        public bool AutoHide { get; set; }
        public bool CanAutoHide { get; set; }
        public bool CanCustomize { get; set; }
        public bool CanDockBottom { get; set; }
        public bool CanDockLeft { get; set; }
        public bool CanDockRight { get; set; }
        public bool CanDockTab { get; set; }
        public bool CanDockTop { get; set; }
        public bool CanMaximizeFloating { get; set; }
        public bool CanMove { get; set; }
        public bool CanUndock { get; set; }
        public ColorScheme ColorScheme { get; set; } = new ColorScheme();
        public eDockSide DockSide { get; set; }
        public eDoubleClickBarBehavior DoubleClickBehavior { get; set; }
        public bool IsMaximized { get; set; }
        public bool Stretch { get; set; }
        public int ItemSpacing { get; set; }
        public bool MenuBar { get; set; }
        public int DockLine { get; set; }
        public bool PaddingLeft { get; set; }
    }


    /// <summary>Keeps the bars of a form or user control.</summary>
    public class DotNetBarManager : Component
    {
        public DotNetBarManager() { }
        public DotNetBarManager(IContainer container) { container?.Add(this); }
        public List<Bar> Bars { get; } = new List<Bar>();
    }

    /// <summary>A docking area: a panel that its bars dock into.</summary>
    public class DockSite : Panel
    {
        public void RecalcLayout() { PerformLayout(); }
    }

    public class NavigationPanePanel : PanelEx
    {
        public NavigationPanePanel() { Dock = DockStyle.Fill; }
        public BaseItem ParentItem { get; set; }
    }

    /// <summary>Buttons at the foot select which NavigationPanePanel fills the pane.</summary>
    public class NavigationPane : TabHost
    {
        readonly SubItemsCollection items = new SubItemsCollection();
        public NavigationPane()
        {
            Hook(items);
            Header.Dock = DockStyle.Bottom;
            Header.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow;
            TitlePanel = new PanelEx { Dock = DockStyle.Top, Height = 24 };
            Controls.Add(TitlePanel);
        }
        protected override SubItemsCollection HostItems { get { return items; } }
        protected override Control PanelOf(BaseItem item) { return item == null ? null : Controls.OfType<NavigationPanePanel>().FirstOrDefault(p => p.ParentItem == item); }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (TitlePanel != null) TitlePanel.SendToBack(); Header.SendToBack(); }
        public SubItemsCollection Items { get { return items; } }
        public PanelEx TitlePanel { get; private set; }
        public bool CanCollapse { get; set; }
        /// <summary>
        /// Expanded and CanCollapse are only stored here, and the pane never collapses; in
        /// DotNetBar, a collapsed NavigationPane shrinks to a narrow strip.
        /// </summary>
        public bool Expanded { get; set; } = true;
        public bool ConfigureAddRemoveVisible { get; set; }
        public bool ConfigureItemVisible { get; set; }
        public bool ConfigureNavOptionsVisible { get; set; }
        public bool ConfigureShowHideVisible { get; set; }
        public int ItemPaddingBottom { get; set; }
        public int ItemPaddingTop { get; set; }
        /// <summary>
        /// The setter ignores its value, and the getter reports the header strip's own height; in
        /// DotNetBar, NavigationBarHeight sets the height of the button area at the foot of the
        /// pane.
        /// </summary>
        public int NavigationBarHeight { get { return Header.Height; } set { } }
        protected override void OnSelectedItemChanged(BaseItem oldItem, BaseItem newItem, eEventSource source) { if (TitlePanel != null && newItem != null) TitlePanel.Text = newItem.Text; }
    }

    public class VScrollBarAdv : VScrollBar
    {
        /// <summary>
        /// Style and Appearance are only stored here, and the scroll bar draws as the standard
        /// Windows scroll bar; in DotNetBar, they choose how VScrollBarAdv is styled.
        /// </summary>
        public eDotNetBarStyle Style { get; set; }
        public bool Appearance { get; set; }
    }

    public class CancelIntValueEventArgs : CancelEventArgs
    {
        public CancelIntValueEventArgs(int newValue, eEventSource source) { NewValue = newValue; EventSource = source; }
        public int NewValue { get; set; }
        public eEventSource EventSource { get; }
    }
    public delegate void CancelIntValueEventHandler(object sender, CancelIntValueEventArgs e);
}

namespace DevComponents.DotNetBar.Metro
{
    public class MetroForm : Form
    {
        public string TitleText { get { return Text; } set { Text = value; } }
    }
}
