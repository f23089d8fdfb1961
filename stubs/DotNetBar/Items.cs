// Stand-in for DevComponents DotNetBar: bar items (buttons, labels, boxes, containers) shown through ToolStrip items.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>Items of a bar, menu or container; tells its owner when it changes.</summary>
    public class SubItemsCollection : Collection<BaseItem>
    {
        internal readonly BaseItem OwnerItem;
        internal Action Changed;
        public SubItemsCollection() { }
        internal SubItemsCollection(BaseItem owner) { OwnerItem = owner; }
        public BaseItem this[string name] { get { return this.FirstOrDefault(i => i.Name == name); } }
        public bool Contains(string name) { return this[name] != null; }
        public int IndexOf(string name) { var i = this[name]; return i == null ? -1 : IndexOf(i); }
        public void Remove(string name) { var i = this[name]; if (i != null) Remove(i); }
        public void AddRange(BaseItem[] items) { foreach (var i in items) Items.Add(Attach(i)); Changed?.Invoke(); }
        public new int Add(BaseItem item) { base.Add(item); return Count - 1; }
        public void Add(BaseItem item, int position) { Insert(Math.Max(0, Math.Min(position, Count)), item); }
        BaseItem Attach(BaseItem item) { item.Parent = OwnerItem; item.ParentCollection = this; return item; }
        protected override void InsertItem(int index, BaseItem item) { base.InsertItem(index, Attach(item)); Changed?.Invoke(); }
        protected override void SetItem(int index, BaseItem item) { base.SetItem(index, Attach(item)); Changed?.Invoke(); }
        protected override void RemoveItem(int index) { this[index].ParentCollection = null; this[index].Parent = null; base.RemoveItem(index); Changed?.Invoke(); }
        protected override void ClearItems() { foreach (var i in this) { i.ParentCollection = null; i.Parent = null; } base.ClearItems(); Changed?.Invoke(); }

        /// <summary>Puts the tool items of <paramref name="items"/> into <paramref name="target"/>, containers flattened.</summary>
        internal static void Fill(ToolStripItemCollection target, IEnumerable<BaseItem> items)
        {
            foreach (var item in items.ToList())
            {
                if (item.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                if (item.ToolItem == null) Fill(target, item.SubItems);
                else target.Add(item.ToolItem);
            }
        }
    }

    /// <summary>Base of all bar items; each shows through one ToolStripItem (containers through their children).</summary>
    [ToolboxItem(false), DesignTimeVisible(false)]
    public class BaseItem : Component
    {
        internal readonly ToolStripItem ToolItem;
        internal SubItemsCollection ParentCollection;
        readonly SubItemsCollection subItems;
        string tooltip;
        bool visible = true;

        public BaseItem() : this(null, null) { }
        public BaseItem(string name) : this(name, null) { }
        public BaseItem(string name, string text)
        {
            ToolItem = CreateToolItem();
            subItems = new SubItemsCollection(this);
            subItems.Changed = OnSubItemsChanged;
            if (ToolItem != null) ToolItem.Click += (s, e) => OnClick(e);
            Name = name; Text = text;
        }

        internal virtual ToolStripItem CreateToolItem() { return new ToolStripMenuItem(); }

        /// <summary>Children changed: a container asks its own owner to lay out again.</summary>
        internal virtual void OnSubItemsChanged()
        {
            var dd = ToolItem as ToolStripDropDownItem;
            if (dd != null) { dd.DropDownItems.Clear(); SubItemsCollection.Fill(dd.DropDownItems, subItems); }
            else ParentCollection?.Changed?.Invoke();
        }

        public string Name { get; set; }
        public virtual string Text { get { return ToolItem == null ? text : ToolItem.Text; } set { text = value; if (ToolItem != null) ToolItem.Text = value; } }
        string text;
        public virtual bool Visible { get { return visible; } set { visible = value; if (ToolItem != null) ToolItem.Visible = value; } }
        public virtual bool Enabled { get { return ToolItem == null || ToolItem.Enabled; } set { if (ToolItem != null) ToolItem.Enabled = value; } }
        public object Tag { get; set; }
        public string Tooltip { get { return tooltip; } set { tooltip = value; if (ToolItem != null) ToolItem.ToolTipText = value; } }
        public SubItemsCollection SubItems { get { return subItems; } }
        public BaseItem Parent { get; internal set; }
        public bool BeginGroup { get; set; }
        public bool GlobalItem { get; set; }
        public bool Stretch { get; set; }
        public bool CanCustomize { get; set; } = true;
        public bool Displayed { get { return ToolItem != null && ToolItem.Visible; } set { if (!value) (ToolItem as ToolStripDropDownItem)?.HideDropDown(); } }
        public virtual bool Expanded { get; set; }
        public eItemAlignment ItemAlignment { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public string Category { get; set; }
        public string Description { get; set; }
        public string AccessibleName { get; set; }
        public AccessibleRole AccessibleRole { get; set; }
        public Control ContainerControl { get { return ToolItem == null ? null : ToolItem.Owner; } }
        public Rectangle Bounds { get { return ToolItem == null ? Rectangle.Empty : ToolItem.Bounds; } }
        public virtual Image Image { get { return ToolItem == null ? null : ToolItem.Image; } set { if (ToolItem != null) ToolItem.Image = value; } }

        public event EventHandler Click;
        protected virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }
        internal void RaiseClick() { OnClick(EventArgs.Empty); }
        public virtual void Refresh() { ToolItem?.Invalidate(); }
        public override string ToString() { return Text ?? Name ?? base.ToString(); }
        protected override void Dispose(bool disposing) { if (disposing) ToolItem?.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A pressable item, shown as a menu item (with its sub items as drop-down).</summary>
    public class ButtonItem : BaseItem
    {
        Command command;
        public ButtonItem() : base() { }
        public ButtonItem(string name) : base(name) { }
        public ButtonItem(string name, string text) : base(name, text) { }
        ToolStripMenuItem Menu { get { return (ToolStripMenuItem)ToolItem; } }
        public bool Checked { get { return Menu.Checked; } set { Menu.Checked = value; if (value) UncheckGroup(); } }
        public bool AutoCheckOnClick { get; set; }
        public string OptionGroup { get; set; }
        public eButtonStyle ButtonStyle { get; set; }
        public List<eShortcut> Shortcuts { get; } = new List<eShortcut>();
        public Size ImageFixedSize { get; set; }
        public int SubItemsExpandWidth { get; set; }
        public string Symbol { get; set; }
        public float SymbolSize { get; set; }
        public Control PopupContainerControl { get; set; }
        public object CommandParameter { get; set; }
        public Command Command
        {
            get { return command; }
            set { command = value; if (value != null) { if (!string.IsNullOrEmpty(value.Text) && string.IsNullOrEmpty(Text)) Text = value.Text; value.Attach(this); } }
        }
        public bool Selected { get { return Menu.Selected; } }
        public Color ForeColor { get { return Menu.ForeColor; } set { Menu.ForeColor = value; } }
        public eButtonColor ColorTable { get; set; }
        public void PerformClick() { RaiseClick(); }
        public void Expand() { Menu.ShowDropDown(); }
        /// <summary>Shows the sub items as a context menu at the given screen point.</summary>
        public void PopupMenu(Point location)
        {
            var strip = new ContextMenuStrip();
            SubItemsCollection.Fill(strip.Items, SubItems);
            strip.Closed += (s, e) => { OnSubItemsChanged(); strip.BeginInvoke((MethodInvoker)strip.Dispose); };
            strip.Show(location);
        }
        /// <summary>The glow that draws the eye to the button is not shown.</summary>
        public void Pulse(int count) { }
        protected override void OnClick(EventArgs e)
        {
            if (AutoCheckOnClick) Checked = string.IsNullOrEmpty(OptionGroup) ? !Checked : true;
            base.OnClick(e);
            command?.Execute(this);
        }
        void UncheckGroup()
        {
            if (string.IsNullOrEmpty(OptionGroup) || ParentCollection == null) return;
            foreach (var b in ParentCollection.OfType<ButtonItem>())
                if (b != this && b.OptionGroup == OptionGroup && b.Checked) b.Menu.Checked = false;
        }
    }


    /// <summary>Colour-picking button: its click opens a ColorDialog.</summary>
    public class ColorPickerDropDown : ButtonItem
    {
        public Color SelectedColor { get; set; }
        /// <summary>
        /// DotNetBar's ColorPickerDropDown opens a drop-down palette of theme and standard colours
        /// with a More Colors entry; this stub goes straight to the system ColorDialog, and
        /// cancelling the dialog keeps SelectedColor unchanged but still raises Click and runs the
        /// command.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            using (var dlg = new ColorDialog { Color = SelectedColor })
                if (dlg.ShowDialog() == DialogResult.OK) { SelectedColor = dlg.Color; }
            base.OnClick(e);
        }
    }

    /// <summary>An action that buttons carry out.</summary>
    public class Command : Component
    {
        readonly List<ButtonItem> items = new List<ButtonItem>();
        bool enabled = true, isChecked;
        public Command() { }
        public Command(IContainer container) { container?.Add(this); }
        public Command(IContainer container, EventHandler executed) : this(container) { Executed += executed; }
        public string Name { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public object CommandParameter { get; set; }
        public bool Enabled { get { return enabled; } set { enabled = value; foreach (var i in items) i.Enabled = value; } }
        public bool Checked { get { return isChecked; } set { isChecked = value; foreach (var i in items) i.Checked = value; } }
        public event EventHandler Executed;
        internal void Attach(ButtonItem item) { if (!items.Contains(item)) items.Add(item); item.Enabled = enabled; }
        public void Execute(object source) { if (enabled) Executed?.Invoke(source, EventArgs.Empty); }
        public void Execute() { Execute(this); }
    }

    public class LabelItem : BaseItem
    {
        public LabelItem() : base() { }
        public LabelItem(string name) : base(name) { }
        public LabelItem(string name, string text) : base(name, text) { }
        internal override ToolStripItem CreateToolItem() { return new ToolStripLabel(); }
        public Color ForeColor { get { return ToolItem.ForeColor; } set { ToolItem.ForeColor = value; } }
        public Color BackColor { get { return ToolItem.BackColor; } set { ToolItem.BackColor = value; } }
        public Font Font { get { return ToolItem.Font; } set { ToolItem.Font = value; } }
        public int Width { get { return ToolItem.Width; } set { ToolItem.AutoSize = false; ToolItem.Width = value; } }
        /// <summary>
        /// Setting Height does nothing in this stub, unlike DotNetBar, whose LabelItem takes the
        /// given height; the getter reports the ToolStripLabel's own height.
        /// </summary>
        public int Height { get { return ToolItem.Height; } set { } }
        /// <summary>
        /// These alignment, border, wrap and padding settings are only stored and never reach the
        /// ToolStripLabel, so, unlike in DotNetBar, they do not change how the label looks.
        /// </summary>
        public StringAlignment TextAlignment { get; set; }
        public StringAlignment TextLineAlignment { get; set; }
        public eBorderSide BorderSide { get; set; }
        public Color BorderColor { get; set; }
        public bool WordWrap { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
    }

    public class TextBoxItem : BaseItem
    {
        public TextBoxItem() : base() { Box.TextChanged += (s, e) => TextChanged?.Invoke(this, e); Box.KeyDown += (s, e) => KeyDown?.Invoke(this, e); }
        public TextBoxItem(string name) : this() { Name = name; }
        public TextBoxItem(string name, string text) : this() { Name = name; Text = text; }
        internal override ToolStripItem CreateToolItem() { return new WidthKeepingTextBox(); }
        /// <summary>Keeps its width in the strip: Mono lays a text box out at its text's width.</summary>
        sealed class WidthKeepingTextBox : ToolStripTextBox { public override Size GetPreferredSize(Size constrainingSize) { return new Size(Width, base.GetPreferredSize(constrainingSize).Height); } }
        ToolStripTextBox Box { get { return (ToolStripTextBox)ToolItem; } }
        public TextBox TextBox { get { return Box.TextBox; } }
        public int TextBoxWidth { get { return Box.Width; } set { Box.AutoSize = false; Box.Width = value; } }
        public Color WatermarkColor { get; set; }
        public string Caption { get; set; }
        public int MaxLength { get { return Box.MaxLength; } set { Box.MaxLength = value; } }
        public event EventHandler TextChanged;
        public event KeyEventHandler KeyDown;
        public void Focus() { Box.Focus(); }
        public int SelectionStart { get { return Box.TextBox.SelectionStart; } set { Box.TextBox.SelectionStart = value; } }
    }

    public class ComboBoxItem : BaseItem
    {
        public ComboBoxItem() : base() { Combo.SelectedIndexChanged += (s, e) => SelectedIndexChanged?.Invoke(this, e); }
        public ComboBoxItem(string name) : this() { Name = name; }
        public ComboBoxItem(string name, string text) : this() { Name = name; Text = text; }
        internal override ToolStripItem CreateToolItem() { return new ToolStripComboBox(); }
        ToolStripComboBox Combo { get { return (ToolStripComboBox)ToolItem; } }
        public ComboBox ComboBoxEx { get { return Combo.ComboBox; } }
        public ComboBox.ObjectCollection Items { get { return Combo.Items; } }
        public int SelectedIndex { get { return Combo.SelectedIndex; } set { Combo.SelectedIndex = value; } }
        public object SelectedItem { get { return Combo.SelectedItem; } set { Combo.SelectedItem = value; } }
        public int ComboWidth { get { return Combo.Width; } set { Combo.AutoSize = false; Combo.Width = value; } }
        public ComboBoxStyle DropDownStyle { get { return Combo.DropDownStyle; } set { Combo.DropDownStyle = value; } }
        public int DropDownHeight { get { return Combo.DropDownHeight; } set { Combo.DropDownHeight = value; } }
        public int DropDownWidth { get { return Combo.DropDownWidth; } set { Combo.DropDownWidth = value; } }
        public int ItemHeight { get; set; }
        public string Caption { get; set; }
        public event EventHandler SelectedIndexChanged;
    }


    /// <summary>Spinning progress shown as a marquee progress bar.</summary>
    public class CircularProgressItem : BaseItem
    {
        public CircularProgressItem() : base() { Bar.Style = ProgressBarStyle.Marquee; Bar.MarqueeAnimationSpeed = 0; }
        public CircularProgressItem(string name) : this() { Name = name; }
        internal override ToolStripItem CreateToolItem() { return new ToolStripProgressBar(); }
        ToolStripProgressBar Bar { get { return (ToolStripProgressBar)ToolItem; } }
        bool running;
        public bool IsRunning { get { return running; } set { running = value; Bar.MarqueeAnimationSpeed = value ? 30 : 0; } }
        /// <summary>
        /// ProgressBarType, Diameter, AnimationSpeed, Value, Minimum, Maximum and PieBorderDark are
        /// only stored; the bar stays a marquee whatever they hold, while DotNetBar uses them when
        /// drawing its circular progress.
        /// </summary>
        public eCircularProgressType ProgressBarType { get; set; }
        public Color ProgressColor { get { return Bar.ForeColor; } set { Bar.ForeColor = value; } }
        public int Diameter { get; set; }
        public int AnimationSpeed { get; set; }
        public int Value { get; set; }
        public int Maximum { get; set; } = 100;
        public int Minimum { get; set; }
        public Color PieBorderDark { get; set; }
        public void Start() { IsRunning = true; }
        public void Stop() { IsRunning = false; }
    }

    /// <summary>Groups items; in a bar its children are shown in its place.</summary>
    public class ItemContainer : BaseItem
    {
        public ItemContainer() : base() { }
        internal override ToolStripItem CreateToolItem() { return null; }
        /// <summary>
        /// LayoutOrientation, MultiLine, ItemSpacing, MinimumSize and the styles are only stored;
        /// DotNetBar lays a container's children out by them, while here the children go straight
        /// into the owner's strip.
        /// </summary>
        public eOrientation LayoutOrientation { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleMouseOverStyle { get; } = new ElementStyle();
        public bool MultiLine { get; set; }
        public int ItemSpacing { get; set; }
        public Size MinimumSize { get; set; }
        public string TitleText { get; set; }
    }

    public class GalleryContainer : ItemContainer
    {
        public Size DefaultSize { get; set; }
        public bool StretchGallery { get; set; }
    }

    public class LocalizeEventArgs : EventArgs
    {
        public string Key { get; set; }
        public string LocalizedValue { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void DotNetBarManager_LocalizeStringEventHandler(object sender, LocalizeEventArgs e);

    /// <summary>Keys of the built-in texts; a handler of LocalizeString may translate them.</summary>
    public static class LocalizationKeys
    {
        public static event DotNetBarManager_LocalizeStringEventHandler LocalizeString;
        internal static string Localize(string key, string value)
        {
            var e = new LocalizeEventArgs { Key = key, LocalizedValue = value };
            LocalizeString?.Invoke(null, e);
            return e.LocalizedValue;
        }
        public const string ColorPickerThemeColorsLabel = "clrpThemeColorsLabel";
        public const string ColorPickerStandardColorsLabel = "clrpStandardColorsLabel";
        public const string ColorPickerMoreColorsMenuItem = "clrpMoreColorsMenuItem";
        public const string ColorPickerCaption = "clrpCaption";
        public const string ColorPickerDialogBlueLabel = "clrpDialogBlueLabel";
        public const string ColorPickerDialogCancelButton = "clrpDialogCancelButton";
        public const string ColorPickerDialogColorModelLabel = "clrpDialogColorModelLabel";
        public const string ColorPickerDialogCurrentColorLabel = "clrpDialogCurrentColorLabel";
        public const string ColorPickerDialogCustomColorsLabel = "clrpDialogCustomColorsLabel";
        public const string ColorPickerDialogGreenLabel = "clrpDialogGreenLabel";
        public const string ColorPickerDialogNewColorLabel = "clrpDialogNewColorLabel";
        public const string ColorPickerDialogOKButton = "clrpDialogOKButton";
        public const string ColorPickerDialogRedLabel = "clrpDialogRedLabel";
        public const string ColorPickerDialogRgbLabel = "clrpDialogRgbLabel";
        public const string ColorPickerDialogStandardColorsLabel = "clrpDialogStandardColorsLabel";
        public const string ColorPickerTabCustom = "clrpTabCustom";
        public const string ColorPickerTabStandard = "clrpTabStandard";
    }

    /// <summary>A search balloon: held by the form; closing it hides nothing more.</summary>
    public class BalloonSearch : Component
    {
        public void Close() { }
    }

    /// <summary>A grid of standard colours; a click picks SelectedColor.</summary>
    public class ColorPicker : UserControl
    {
        static readonly Color[] Colors = { Color.White, Color.Black, Color.Gray, Color.Silver, Color.Red, Color.DarkRed, Color.Orange, Color.Yellow, Color.Green, Color.DarkGreen, Color.Cyan, Color.Blue, Color.DarkBlue, Color.Purple, Color.Magenta, Color.Brown };
        public ColorPicker()
        {
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill };
            foreach (var c in Colors)
            {
                var b = new Button { BackColor = c, Size = new Size(18, 18), FlatStyle = FlatStyle.Flat, Margin = new Padding(1) };
                b.Click += (s, e) => SelectedColor = c;
                flow.Controls.Add(b);
            }
            Controls.Add(flow);
            Size = new Size(80, 80);
        }
        public Color SelectedColor { get; set; }
    }

    public class RadialMenuItem : ButtonItem
    {
    }

    /// <summary>Radial menu colours: plain settings.</summary>
    public class RadialMenuColorTable
    {
        public Color RadialMenuItemDisabledForeground { get; set; }
    }

    /// <summary>Its sub items pop up as a context menu at MenuLocation while Expanded; Closed follows, after a clicked item's Click (Mono closes the menu first).</summary>
    public class RadialMenuContainer : BaseItem
    {
        ContextMenuStrip strip;
        internal override ToolStripItem CreateToolItem() { return null; }
        public int Diameter { get; set; }
        public Point MenuLocation { get; set; }
        public Font Font { get; set; }
        public RadialMenuColorTable Colors { get; } = new RadialMenuColorTable();
        public event EventHandler Closed;
        public override bool Expanded
        {
            get { return strip != null && strip.Visible; }
            set
            {
                if (value == Expanded) return;
                if (!value) { strip?.Close(); return; }
                strip = new ContextMenuStrip();
                if (Font != null) strip.Font = Font;
                SubItemsCollection.Fill(strip.Items, SubItems);
                strip.Closed += (s, e) => { var st = strip; strip = null; st.BeginInvoke((MethodInvoker)(() => { st.Dispose(); Closed?.Invoke(this, EventArgs.Empty); })); };
                strip.Show(MenuLocation);
            }
        }
    }

    /// <summary>A round menu button: a click pops its items up as a context menu.</summary>
    public class RadialMenu : Control
    {
        readonly RadialMenuContainer container = new RadialMenuContainer();
        public RadialMenu() { SetStyle(ControlStyles.ResizeRedraw, true); }
        public SubItemsCollection Items { get { return container.SubItems; } }
        public RadialMenuColorTable Colors { get { return container.Colors; } }
        /// <summary>
        /// Symbol, SymbolSize, Diameter, Image placement and Colors do not shape the popup:
        /// DotNetBar draws the open radial menu as a ring of items around the button, while this
        /// stub opens a plain context menu below the control and paints only a circle and the
        /// centred Image.
        /// </summary>
        public string Symbol { get; set; }
        public float SymbolSize { get; set; }
        public int Diameter { get { return container.Diameter; } set { container.Diameter = value; } }
        public Image Image { get; set; }
        public bool IsOpen { get { return container.Expanded; } set { if (value) container.MenuLocation = PointToScreen(new Point(0, Height)); container.Expanded = value; } }
        protected override void OnClick(EventArgs e) { base.OnClick(e); IsOpen = true; }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            using (var p = new Pen(ForeColor)) e.Graphics.DrawEllipse(p, 1, 1, Width - 3, Height - 3);
            if (Image != null) e.Graphics.DrawImage(Image, (Width - Image.Width) / 2, (Height - Image.Height) / 2);
        }
    }
}
