// Stand-in for DevComponents DotNetBar: style, colour-table and tooltip settings kept as plain properties.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A colour that may follow a colour-scheme part.</summary>
    public class ColorEx
    {
        public ColorEx() { }
        public ColorEx(Color color) { Color = color; }
        public Color Color { get; set; }
        public int Alpha { get; set; } = 255;
        public eColorSchemePart ColorSchemePart { get; set; }
        public static implicit operator ColorEx(Color c) { return new ColorEx(c); }
        public static implicit operator Color(ColorEx c) { return c == null ? Color.Empty : c.Color; }
    }

    /// <summary>The look of a panel (PanelEx.Style); the owner repaints with BackColor/ForeColor when they are set.</summary>
    public class ItemStyle
    {
        internal Action Changed;
        ColorEx back1 = new ColorEx(), fore = new ColorEx();
        public ColorEx BackColor1 { get { return back1; } set { back1 = value ?? new ColorEx(); Changed?.Invoke(); } }
        public ColorEx BackColor2 { get; set; } = new ColorEx();
        public ColorEx ForeColor { get { return fore; } set { fore = value ?? new ColorEx(); Changed?.Invoke(); } }
        public ColorEx BorderColor { get; set; } = new ColorEx();
        public Color BackColor { get { return back1.Color; } set { back1 = new ColorEx(value); Changed?.Invoke(); } }
        public eColorSchemePart BackColorSchemePart { get { return back1.ColorSchemePart; } set { back1.ColorSchemePart = value; } }
        public eColorSchemePart BackColor2SchemePart { get { return BackColor2.ColorSchemePart; } set { BackColor2.ColorSchemePart = value; } }
        public eColorSchemePart BorderColorSchemePart { get { return BorderColor.ColorSchemePart; } set { BorderColor.ColorSchemePart = value; } }
        public eColorSchemePart TextColorSchemePart { get { return fore.ColorSchemePart; } set { fore.ColorSchemePart = value; } }
        public eBorderType Border { get; set; }
        public eBorderSide BorderSide { get; set; } = eBorderSide.All;
        public int BorderWidth { get; set; } = 1;
        public int GradientAngle { get; set; }
        public int BackColorGradientAngle { get { return GradientAngle; } set { GradientAngle = value; } }
        public StringAlignment Alignment { get; set; }
        public StringAlignment LineAlignment { get; set; }
        public StringAlignment TextLineAlignment { get { return LineAlignment; } set { LineAlignment = value; } }
        public StringAlignment TextAlignment { get { return Alignment; } set { Alignment = value; } }
        public int CornerDiameter { get; set; }
        public eCornerType CornerType { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public bool WordWrap { get; set; }
        public Font Font { get; set; }
        public Image BackgroundImage { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
    }

    /// <summary>Element look (BackgroundStyle and the like): plain settings.</summary>
    public class ElementStyle : Component
    {
        public ElementStyle() { }
        public ElementStyle(string name) { Name = name; }
        public string Name { get; set; }
        public string Class { get; set; } = "";
        public string Description { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public int BackColorGradientAngle { get; set; }
        public Color TextColor { get; set; }
        public eColorSchemePart TextColorSchemePart { get; set; }
        public Color BorderColor { get; set; }
        public eColorSchemePart BorderColorSchemePart { get; set; }
        public eStyleBorderType Border { get; set; }
        public int BorderWidth { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public eStyleTextAlignment TextAlignment { get; set; }
        public eStyleTextAlignment TextLineAlignment { get; set; }
        public bool WordWrap { get; set; }
        public Font Font { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public Image BackgroundImage { get; set; }
        public Color ForeColor { get { return TextColor; } set { TextColor = value; } }
    }

    /// <summary>Colour table of a bar or panel: plain colours.</summary>
    public class ColorScheme
    {
        public ColorScheme() { }
        public ColorScheme(eDotNetBarStyle style) { Style = style; }
        public eDotNetBarStyle Style { get; set; }
        public Color BarBackground { get; set; }
        public Color BarBackground2 { get; set; }
        public Color BarDockedBorder { get; set; }
        public Color ItemText { get; set; }
        public Color ItemExpandedBackground { get; set; }
        public Color ItemHotBackground2 { get; set; }
        public Color ItemPressedBackground { get; set; }
        public Color ItemPressedBackground2 { get; set; }
        public Color MenuSide { get; set; }
        public Color MenuUnusedSide { get; set; }
        public Color PanelBackground { get; set; }
        public Color PanelBackground2 { get; set; }
        public Color PanelBorder { get; set; }
        public Color PanelText { get; set; }
        public Color TabBackground { get; set; }
        public Color TabBackground2 { get; set; }
    }

    /// <summary>The application-wide theme: kept as plain settings.</summary>
    public class StyleManager : Component
    {
        public StyleManager() { }
        public StyleManager(IContainer container) { container?.Add(this); }
        /// <summary>
        /// ManagerStyle, MetroColorParameters, Enabled and the static Style only keep their values
        /// in this stub. In the library, setting the style or the Metro colours restyles the
        /// application's DotNetBar controls.
        /// </summary>
        public eStyle ManagerStyle { get; set; }
        public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
        public bool Enabled { get; set; } = true;
        public static eStyle Style { get; set; }
    }

    /// <summary>Text of a rich tooltip.</summary>
    public class SuperTooltipInfo
    {
        public SuperTooltipInfo() { }
        /// <summary>
        /// The bodyImage and footerImage arguments are dropped in this stub. The library keeps them
        /// as the tooltip's body and footer images and shows them.
        /// </summary>
        public SuperTooltipInfo(string headerText, string footerText, string bodyText, Image bodyImage, Image footerImage, eTooltipColor color)
        { HeaderText = headerText; FooterText = footerText; BodyText = bodyText; Color = color; }
        public string HeaderText { get; set; }
        public string FooterText { get; set; }
        public string BodyText { get; set; }
        public eTooltipColor Color { get; set; }
        public Size CustomSize { get; set; }
        /// <summary>
        /// The library draws the tooltip text with its markup. This stub flattens it for a plain
        /// ToolTip: each &lt;br&gt; (with or without a slash) becomes a line break, &lt;b&gt; and
        /// &lt;/b&gt; are removed, and any other tag stays as literal text. A null or empty part is
        /// skipped, so header "Save", a null body and footer "Ctrl+S" give two lines.
        /// </summary>
        internal string Plain()
        {
            var parts = new List<string>();
            if (!string.IsNullOrEmpty(HeaderText)) parts.Add(HeaderText);
            if (!string.IsNullOrEmpty(BodyText)) parts.Add(BodyText);
            if (!string.IsNullOrEmpty(FooterText)) parts.Add(FooterText);
            return System.Text.RegularExpressions.Regex.Replace(string.Join(Environment.NewLine, parts), "<br\\s*/?>", Environment.NewLine).Replace("<b>", "").Replace("</b>", "");
        }
    }

    /// <summary>Rich tooltips shown as plain ToolTip text.</summary>
    public class SuperTooltip : Component
    {
        readonly ToolTip tip = new ToolTip();
        readonly Dictionary<object, SuperTooltipInfo> infos = new Dictionary<object, SuperTooltipInfo>();
        public SuperTooltip() { }
        public SuperTooltip(IContainer container) : this() { container?.Add(this); }
        public bool Enabled { get { return tip.Active; } set { tip.Active = value; } }
        /// <summary>
        /// DefaultTooltipSettings, DefaultFont and PositionBelowControl are only stored here. In
        /// the library the tooltip takes its font from DefaultFont and opens under the control when
        /// PositionBelowControl is set.
        /// </summary>
        public SuperTooltipInfo DefaultTooltipSettings { get; set; }
        public Font DefaultFont { get; set; }
        public bool PositionBelowControl { get; set; }
        public string LicenseKey { get; set; }
        public SuperTooltipInfo GetSuperTooltip(object item) { SuperTooltipInfo i; infos.TryGetValue(item, out i); return i; }
        public void SetSuperTooltip(object item, SuperTooltipInfo info)
        {
            if (info == null) infos.Remove(item); else infos[item] = info;
            var c = item as Control;
            if (c != null) tip.SetToolTip(c, info == null ? null : info.Plain());
            var b = item as BaseItem;
            if (b != null) b.Tooltip = info == null ? null : info.Plain();
        }
        protected override void Dispose(bool disposing) { if (disposing) tip.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A button of an input control (free text, clear, drop-down): plain settings.</summary>
    public class InputButtonSettings
    {
        public bool Visible { get; set; }
        public bool Enabled { get; set; } = true;
        public eShortcut Shortcut { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public bool Checked { get; set; }
        public string Tooltip { get; set; }
    }
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
    public class MetroColorGeneratorParameters
    {
        public MetroColorGeneratorParameters() { }
        public MetroColorGeneratorParameters(Color canvasColor, Color baseColor) { CanvasColor = canvasColor; BaseColor = baseColor; }
        public Color CanvasColor { get; set; }
        public Color BaseColor { get; set; }
    }
}

namespace DevComponents.DotNetBar.Data
{
    /// <summary>Gives the namespace that the parts import (C# needs a type in it); nothing else lives here.</summary>
    internal static class NamespaceDoc { }
}

namespace DevComponents.DotNetBar.Menus
{
    /// <summary>Gives the namespace that the parts import (C# needs a type in it); nothing else lives here.</summary>
    internal static class NamespaceDoc { }
}
