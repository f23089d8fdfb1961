// Stand-in for DevComponents DotNetBar: check, text, combo, slider and numeric editors on their Windows Forms counterparts.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.Controls
{

    public class CheckBoxX : CheckBox
    {
        public CheckBoxX() { }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public object CheckValue { get { return Checked ? CheckValueChecked : CheckValueUnchecked; } set { Checked = Equals(value, CheckValueChecked) || (value is bool && (bool)value); } }
        public object CheckValueChecked { get; set; } = "Y";
        public object CheckValueUnchecked { get; set; } = "N";
        public Color TextColor { get { return ForeColor; } set { ForeColor = value; } }
        public void RecalcLayout() { PerformLayout(); }
    }

    public class TextBoxX : TextBox
    {
        public TextBoxX() { }
        public ElementStyle Border { get; } = new ElementStyle();
        public ElementStyle BackgroundStyle { get { return Border; } }
        public bool PreventEnterBeep { get; set; }
        /// <summary>
        /// Only the colour is kept; this stub draws no watermark, unlike DotNetBar's TextBoxX,
        /// which paints watermark text while the box is empty.
        /// </summary>
        public Color WatermarkColor { get; set; }
        protected override void OnKeyPress(KeyPressEventArgs e) { if (PreventEnterBeep && e.KeyChar == '\r') e.Handled = true; base.OnKeyPress(e); }
    }

    public class ComboBoxEx : ComboBox
    {
        public ComboBoxEx() { }
        public eDotNetBarStyle Style { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
            if (e.Index < 0) return;
            e.DrawBackground();
            var item = Items[e.Index];
            var ci = item as DevComponents.Editors.ComboItem;
            int x = e.Bounds.X + 1;
            if (ci != null && ci.Image != null) { e.Graphics.DrawImage(ci.Image, x, e.Bounds.Y, e.Bounds.Height * ci.Image.Width / Math.Max(1, ci.Image.Height), e.Bounds.Height); x += e.Bounds.Height * ci.Image.Width / Math.Max(1, ci.Image.Height) + 2; }
            // The item's ForeColor, BackColor, FontStyle and alignments are ignored here, so every
            // item is drawn left-aligned in the combo's font and colour, while DotNetBar's
            // ComboItem applies them.
            TextRenderer.DrawText(e.Graphics, GetItemText(item), e.Font, new Point(x, e.Bounds.Y), (e.State & DrawItemState.Selected) != 0 ? SystemColors.HighlightText : ForeColor);
            e.DrawFocusRectangle();
        }
    }

    /// <summary>A titled panel (group box look) that keeps the Panel behaviour (AutoScroll).</summary>
    public class GroupPanel : Panel
    {
        public GroupPanel() { SetStyle(ControlStyles.ResizeRedraw, true); Padding = new Padding(3, 18, 3, 3); }
        public ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color CanvasColor { get; set; }
        public Color DisabledBackColor { get; set; }
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text { get { return base.Text; } set { base.Text = value; Invalidate(); } }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = new Rectangle(0, 7, Width - 1, Height - 8);
            ControlPaint.DrawBorder(e.Graphics, r, Style.BorderColor.IsEmpty ? SystemColors.ControlDark : Style.BorderColor, ButtonBorderStyle.Solid);
            if (string.IsNullOrEmpty(Text)) return;
            var size = TextRenderer.MeasureText(Text, Font);
            using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, 6, 0, size.Width, size.Height);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Point(6, 0), Style.TextColor.IsEmpty ? ForeColor : Style.TextColor);
        }
    }

    public class DataGridViewX : DataGridView
    {
        public DataGridViewX() { }
        public eDotNetBarStyle Style { get; set; }
    }

    /// <summary>A slider on a TrackBar; ValueChanging may cancel a move.</summary>
    public class Slider : Control
    {
        readonly TrackBar bar = new TrackBar { Dock = DockStyle.Fill, TickStyle = TickStyle.None, AutoSize = false };
        int last;
        public Slider()
        {
            Controls.Add(bar);
            bar.ValueChanged += (s, e) =>
            {
                if (bar.Value == last) return;
                var c = new CancelIntValueEventArgs(bar.Value, eEventSource.Mouse);
                ValueChanging?.Invoke(this, c);
                if (c.Cancel) { bar.Value = last; return; }
                last = bar.Value;
                ValueChanged?.Invoke(this, EventArgs.Empty);
            };
            bar.KeyDown += (s, e) => OnKeyDown(e);
            bar.KeyPress += (s, e) => OnKeyPress(e);
            bar.MouseDown += (s, e) => OnMouseDown(e);
            bar.MouseWheel += (s, e) => OnMouseWheel(e);
            bar.GotFocus += (s, e) => OnGotFocus(e);
        }
        public int Value { get { return bar.Value; } set { last = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value)); bar.Value = last; } }
        public int Minimum { get { return bar.Minimum; } set { bar.Minimum = value; } }
        public int Maximum { get { return bar.Maximum; } set { bar.Maximum = value; } }
        public int Step { get { return bar.SmallChange; } set { bar.SmallChange = value; } }
        public bool LabelVisible { get; set; }
        public int LabelWidth { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public event EventHandler ValueChanged;
        public event CancelIntValueEventHandler ValueChanging;
    }

    public class ProgressBarX : ProgressBar
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
    }
}

namespace DevComponents.Editors
{
    /// <summary>An entry of a ComboBoxEx: text and image.</summary>
    public class ComboItem : Component
    {
        public ComboItem() { }
        public ComboItem(string text) { Text = text; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public object Tag { get; set; }
        public object Value { get; set; }
        public Font FontStyle { get; set; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public StringAlignment TextLineAlignment { get; set; }
        public override string ToString() { return Text ?? ""; }
    }

    /// <summary>An integer box on NumericUpDown; the value is kept within MinValue..MaxValue.</summary>
    public class IntegerInput : NumericUpDown
    {
        public IntegerInput() { Minimum = int.MinValue; Maximum = int.MaxValue; }
        public new int Value { get { return (int)base.Value; } set { base.Value = Math.Max(Minimum, Math.Min(Maximum, value)); } }
        public int MinValue { get { return (int)Minimum; } set { Minimum = value; } }
        public int MaxValue { get { return (int)Maximum; } set { Maximum = value; } }
        public new int Increment { get { return (int)base.Increment; } set { base.Increment = value; } }
        /// <summary>
        /// ShowUpDown and DisplayFormat are stored but change nothing here: the spin buttons always
        /// show and the value is drawn as a plain integer, while DotNetBar's IntegerInput hides the
        /// buttons unless ShowUpDown is set and formats the value by DisplayFormat.
        /// </summary>
        public bool ShowUpDown { get; set; }
        public string DisplayFormat { get; set; }
        public bool FreeTextEntryMode { get; set; }
        public bool AutoOverwrite { get; set; }
        public eTriggerType ValueChangedTrigger { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.InputButtonSettings ButtonFreeText { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.InputButtonSettings ButtonClear { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.eDotNetBarStyle Style { get; set; }
    }

    /// <summary>A decimal number box on NumericUpDown; DisplayFormat sets the decimals shown.</summary>
    public class DoubleInput : NumericUpDown
    {
        string format;
        public DoubleInput() { Minimum = decimal.MinValue; Maximum = decimal.MaxValue; DecimalPlaces = 2; }
        public new double Value { get { return (double)base.Value; } set { base.Value = Math.Max(Minimum, Math.Min(Maximum, ToDecimal(value))); } }
        public double MinValue { get { return (double)Minimum; } set { Minimum = ToDecimal(value); } }
        public double MaxValue { get { return (double)Maximum; } set { Maximum = ToDecimal(value); } }
        public new double Increment { get { return (double)base.Increment; } set { base.Increment = ToDecimal(value); } }
        public string DisplayFormat
        {
            get { return format; }
            // Only the count of characters after the first dot is used, capped at 15: "0.00" gives
            // 2 decimals, "#,##0.0" gives 1, and a format with no dot gives 0. Grouping, percent
            // and the other parts of the format are ignored, unlike DotNetBar, which formats the
            // value with the whole string.
            set { format = value; int dot = (value ?? "").IndexOf('.'); DecimalPlaces = dot < 0 ? 0 : Math.Min(15, value.Length - dot - 1); }
        }
        public bool ShowUpDown { get; set; }
        public bool FreeTextEntryMode { get; set; }
        public bool AutoOverwrite { get; set; }
        public eTriggerType ValueChangedTrigger { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.InputButtonSettings ButtonFreeText { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.InputButtonSettings ButtonClear { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.eDotNetBarStyle Style { get; set; }
        static decimal ToDecimal(double v) { return v >= (double)decimal.MaxValue ? decimal.MaxValue : v <= (double)decimal.MinValue ? decimal.MinValue : (decimal)v; }
    }

    /// <summary>An IP address box on a TextBox: Value is the address text.</summary>
    public class IpAddressInput : TextBox, ISupportInitialize
    {
        /// <summary>
        /// ValueChanged is raised here only when Value is set in code, because typing changes Text
        /// without raising it, unlike DotNetBar's IpAddressInput, which raises it on user edits as
        /// well.
        /// </summary>
        public string Value { get { return Text; } set { Text = value ?? ""; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        public bool AutoOverwrite { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.InputButtonSettings ButtonFreeText { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.InputButtonSettings ButtonClear { get; } = new DevComponents.DotNetBar.InputButtonSettings();
        public DevComponents.DotNetBar.eDotNetBarStyle Style { get; set; }
        public event EventHandler ValueChanged;
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevComponents.Editors.DateTimeAdv
{
    /// <summary>Gives the namespace that the parts import (C# needs a type in it); nothing else lives here.</summary>
    internal static class NamespaceDoc { }
}
