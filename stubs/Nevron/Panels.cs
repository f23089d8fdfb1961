// Stand-in for the panels of the Nevron chart library (the chart control's docked labels, legends, watermarks and
// charts), written from the calls of 024 (calibration editor) and 027 (MelriZa displays); only what they use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Nevron.GraphicsCore;
using Nevron.Chart.WinForm;

namespace Nevron.Chart
{
    public enum PanelDockMode { None, Left, Top, Right, Bottom, Fill }
    public enum LegendMode { Automatic, Manual, Disabled }
    public enum LegendExpandMode { RowsOnly, ColsOnly, HorzWrap, VertWrap }
    public enum LegendMarkShape { Rectangle, Ellipse, Line }

    /// <summary>The drawing context of a chart control's view (its size).</summary>
    public class NContext
    {
        internal RectangleF Bounds;
    }

    /// <summary>Called by the control around the painting of a panel.</summary>
    public abstract class NPaintCallback
    {
        /// <summary>
        /// This stub calls only this after-paint hook, once the panel and its child panels are
        /// drawn. The library's paint callback also has a hook that runs before the panel is
        /// painted.
        /// </summary>
        public virtual void OnAfterPaint(NPanel panel, NPanelPaintEventArgs eventArgs) { }
    }

    public class NPanelPaintEventArgs : EventArgs
    {
        public NPanelPaintEventArgs(Graphics graphics) { Graphics = graphics; }
        public Graphics Graphics { get; private set; }
    }

    public class NStandardFrameStyle
    {
        /// <summary>
        /// Stored only: the stub draws no frame, so this width never changes the picture. The
        /// library's frame style draws the border.
        /// </summary>
        public NLength InnerBorderWidth { get; set; }
    }

    /// <summary>A rectangle of the chart control, laid out by its dock mode inside its parent.</summary>
    public class NPanel
    {
        public NPanel()
        {
            Visible = true;
            ChildPanels = new NPanelCollection(this);
            Padding = new NMarginsL(0, 0, 0, 0);
            Margins = new NMarginsL(0, 0, 0, 0);
            DockMargins = new NMarginsL(0, 0, 0, 0);
            ContentAlignment = ContentAlignment.TopLeft;
        }

        public bool Visible { get; set; }
        public PanelDockMode DockMode { get; set; }
        public NMarginsL Padding { get; set; }
        public NMarginsL Margins { get; set; }
        public NMarginsL DockMargins { get; set; }
        public NPointL Location { get; set; }
        public ContentAlignment ContentAlignment { get; set; }
        /// <summary>
        /// Stored only: the stub's layout never reads it, so a panel always fills the whole area
        /// its dock mode gives it. In the library, the bounds mode decides how a chart fits that
        /// area, for example stretched or kept in proportion.
        /// </summary>
        public BoundsMode BoundsMode { get; set; }
        public NPaintCallback PaintCallback { get; set; }
        public NPanelCollection ChildPanels { get; private set; }
        public bool PositionChildPanelsInContentBounds { get; set; }

        /// <summary>The collection this panel is in.</summary>
        internal NPanelCollection Owner;
        /// <summary>Where the last layout put the panel, in the control's pixels.</summary>
        public RectangleF Bounds { get; internal set; }

        /// <summary>Moves the panel to the end of its collection, so it is drawn over the others.</summary>
        public void BringToFront()
        {
            if (Owner == null) return;
            NPanelCollection owner = Owner;
            owner.Remove(this);
            owner.Add(this);
        }

        public virtual void RecalcLayout(NContext context)
        {
            Layout(context.Bounds);
        }

        /// <summary>View points are the control's pixels, as are the parent's: the point stays as it is.</summary>
        public void TransformViewPointToParent(ref NPointF point) { }

        /// <summary>The size the panel asks for when docked to a side.</summary>
        internal virtual SizeF Measure(Graphics g, SizeF available) { return new SizeF(available.Width / 4, available.Height / 4); }

        internal void Layout(RectangleF area)
        {
            RectangleF r = DockMargins.Deflate(area);
            Bounds = r;
            RectangleF content = Padding.Deflate(r);
            content = Margins.Deflate(content);
            ContentBounds = content;
            NPanelCollection.LayOut(ChildPanels, PositionChildPanelsInContentBounds ? content : r, null);
        }

        internal RectangleF ContentBounds;

        internal virtual void Paint(Graphics g) { }

        internal void PaintAll(Graphics g, NChartControl control)
        {
            if (!Visible) return;
            var args = new NPanelPaintEventArgs(g);
            Paint(g);
            foreach (NPanel child in ChildPanels.ToArray()) child.PaintAll(g, control);
            PaintCallback?.OnAfterPaint(this, args);
        }

        internal NChartControl Control
        {
            get { return Owner?.Control ?? Owner?.Parent?.Control; }
        }
    }

    public class NContentPanel : NPanel { }

    public class NDockPanel : NContentPanel { }

    /// <summary>A text panel.</summary>
    public class NLabel : NDockPanel
    {
        public NLabel() : this("") { }
        public NLabel(string text) { Text = text; TextStyle = new NTextStyle(); }
        public string Text { get; set; }
        public NTextStyle TextStyle { get; set; }

        internal override SizeF Measure(Graphics g, SizeF available)
        {
            using (Font f = TextStyle.FontStyle.CreateFont())
            {
                SizeF s = g.MeasureString(Text ?? "", f, (int)Math.Max(available.Width, 1));
                return new SizeF(s.Width + 4, s.Height + 4);
            }
        }

        internal override void Paint(Graphics g)
        {
            if (string.IsNullOrEmpty(Text)) return;
            using (Font f = TextStyle.FontStyle.CreateFont())
            using (Brush b = TextStyle.CreateBrush())
            {
                RectangleF r = ContentBounds;
                // Only a label with no dock mode and a Location moves, and its text starts at that
                // point whatever its ContentAlignment is. The library aligns the label to its
                // Location by its ContentAlignment.
                if (DockMode == PanelDockMode.None && Location != null)
                    r = new RectangleF(Location.X.ToPixels(Bounds.Width), Location.Y.ToPixels(Bounds.Height), Bounds.Width, Bounds.Height);
                g.DrawString(Text, f, b, r);
            }
        }
    }

    /// <summary>An image (or colour) placed at a location of the control.</summary>
    public class NWatermark : NDockPanel
    {
        public NWatermark() { StandardFrameStyle = new NStandardFrameStyle(); }
        public NFillStyle FillStyle { get; set; }
        public NStandardFrameStyle StandardFrameStyle { get; private set; }

        internal override void Paint(Graphics g)
        {
            var image = FillStyle as NImageFillStyle;
            if (image == null || image.Image == null || Location == null) return;
            float x = Location.X.ToPixels(0), y = Location.Y.ToPixels(0);
            SizeF s = image.Image.Size;
            // MiddleCenter is the only alignment that shifts the image. Every other alignment puts
            // the image's top-left corner at the Location, while the library places a watermark by
            // any ContentAlignment.
            if (ContentAlignment == ContentAlignment.MiddleCenter) { x -= s.Width / 2; y -= s.Height / 2; }
            g.DrawImage(image.Image, x, y, s.Width, s.Height);
        }
    }

    public class NLegendCellData
    {
        public NLegendCellData() { TextStyle = new NTextStyle(); }
        public string Text { get; set; }
        public NTextStyle TextStyle { get; set; }
    }

    public class NLegendTextCellData : NLegendCellData { }

    public class NLegendItemCellData : NLegendTextCellData
    {
        public LegendMarkShape MarkShape { get; set; }
        public NFillStyle MarkFillStyle { get; set; }
    }

    public class NLegendData
    {
        public NLegendData() { Items = new NLegendItemCellDataCollection(); }
        public NLegendItemCellDataCollection Items { get; private set; }
        public LegendExpandMode ExpandMode { get; set; }
    }

    public class NLegendItemCellDataCollection : CollectionBase
    {
        public NLegendCellData this[int index] { get { return (NLegendCellData)List[index]; } }
        public int Add(NLegendCellData item) { return List.Add(item); }
    }

    /// <summary>A list of coloured marks with their texts.</summary>
    public class NLegend : NDockPanel
    {
        public NLegend() { Header = new NLabel(""); Data = new NLegendData(); Mode = LegendMode.Automatic; }
        public NLabel Header { get; private set; }
        public LegendMode Mode { get; set; }
        public NLegendData Data { get; private set; }

        private IEnumerable<NLegendItemCellData> Items()
        {
            if (Mode != LegendMode.Automatic) return Data.Items.OfType<NLegendItemCellData>();
            // Automatic: one item per series of the control's charts.
            var list = new List<NLegendItemCellData>();
            NChartControl c = Control;
            if (c != null)
                foreach (NChart chart in c.Charts)
                    foreach (NSeriesBase s in chart.Series)
                        list.Add(new NLegendItemCellData { Text = s.Name, MarkFillStyle = new NColorFillStyle(s.LegendColor) });
            return list;
        }

        internal override SizeF Measure(Graphics g, SizeF available)
        {
            float w = 0, h = 0;
            foreach (var item in Items())
                using (Font f = item.TextStyle.FontStyle.CreateFont())
                {
                    SizeF s = g.MeasureString(item.Text ?? "", f);
                    if (DockMode == PanelDockMode.Top || DockMode == PanelDockMode.Bottom) { w += s.Width + 20; h = Math.Max(h, s.Height + 4); }
                    else { w = Math.Max(w, s.Width + 20); h += s.Height + 2; }
                }
            return new SizeF(w + 4, h + 4);
        }

        internal override void Paint(Graphics g)
        {
            RectangleF r = ContentBounds;
            float x = r.X + 2, y = r.Y + 2;
            bool across = DockMode == PanelDockMode.Top || DockMode == PanelDockMode.Bottom;
            foreach (var item in Items())
                using (Font f = item.TextStyle.FontStyle.CreateFont())
                using (Brush text = item.TextStyle.CreateBrush())
                {
                    SizeF s = g.MeasureString(item.Text ?? "", f);
                    if (across && x + s.Width + 20 > r.Right && x > r.X + 2) { x = r.X + 2; y += s.Height + 2; }
                    using (Brush mark = item.MarkFillStyle?.CreateBrush() ?? new SolidBrush(Color.Gray))
                        g.FillRectangle(mark, x, y + s.Height / 2 - 5, 10, 10);
                    g.DrawString(item.Text ?? "", f, text, x + 14, y);
                    if (across) x += s.Width + 20; else y += s.Height + 2;
                }
        }
    }

    /// <summary>The panels of a control or of a panel, in drawing order.</summary>
    public class NPanelCollection : IEnumerable
    {
        private readonly List<NPanel> items = new List<NPanel>();
        internal readonly NChartControl Control;
        internal readonly NPanel Parent;

        internal NPanelCollection(NChartControl control) { Control = control; }
        internal NPanelCollection(NPanel parent) { Parent = parent; }

        public int Count { get { return items.Count; } }
        public NPanel this[int index] { get { return items[index]; } }

        public int Add(NPanel panel)
        {
            panel.Owner?.Remove(panel);
            panel.Owner = this;
            items.Add(panel);
            Changed();
            return items.Count - 1;
        }

        public void Remove(NPanel panel)
        {
            if (items.Remove(panel)) { panel.Owner = null; Changed(); }
        }

        public void RemoveAt(int index) { Remove(items[index]); }

        public void Clear()
        {
            foreach (NPanel p in items) p.Owner = null;
            items.Clear();
            Changed();
        }

        public IEnumerator GetEnumerator() { return items.ToList().GetEnumerator(); }
        internal NPanel[] ToArray() { return items.ToArray(); }

        private void Changed() { (Control ?? Parent?.Control)?.Invalidate(); }

        /// <summary>Every panel here and below, depth first.</summary>
        internal IEnumerable<NPanel> All()
        {
            foreach (NPanel p in items.ToArray())
            {
                yield return p;
                foreach (NPanel c in p.ChildPanels.All()) yield return c;
            }
        }

        /// <summary>Docks the panels inside area in order: sides take what they measure, Fill the rest.</summary>
        internal static void LayOut(NPanelCollection panels, RectangleF area, Graphics g)
        {
            Graphics own = null;
            if (g == null) g = own = Graphics.FromImage(new Bitmap(1, 1));
            RectangleF rest = area;
            foreach (NPanel p in panels.ToArray())
            {
                if (!p.Visible) continue;
                SizeF s;
                switch (p.DockMode)
                {
                    case PanelDockMode.Top:
                        s = p.Measure(g, rest.Size);
                        p.Layout(new RectangleF(rest.X, rest.Y, rest.Width, s.Height));
                        rest = new RectangleF(rest.X, rest.Y + s.Height, rest.Width, Math.Max(0, rest.Height - s.Height));
                        break;
                    case PanelDockMode.Bottom:
                        s = p.Measure(g, rest.Size);
                        p.Layout(new RectangleF(rest.X, rest.Bottom - s.Height, rest.Width, s.Height));
                        rest = new RectangleF(rest.X, rest.Y, rest.Width, Math.Max(0, rest.Height - s.Height));
                        break;
                    case PanelDockMode.Left:
                        s = p.Measure(g, rest.Size);
                        p.Layout(new RectangleF(rest.X, rest.Y, s.Width, rest.Height));
                        rest = new RectangleF(rest.X + s.Width, rest.Y, Math.Max(0, rest.Width - s.Width), rest.Height);
                        break;
                    case PanelDockMode.Right:
                        s = p.Measure(g, rest.Size);
                        p.Layout(new RectangleF(rest.Right - s.Width, rest.Y, s.Width, rest.Height));
                        rest = new RectangleF(rest.X, rest.Y, Math.Max(0, rest.Width - s.Width), rest.Height);
                        break;
                    default:
                        // Fill and None panels share what the sides leave; a label with no dock mode sits at its Location.
                        p.Layout(rest);
                        break;
                }
            }
            if (own != null) own.Dispose();
        }
    }

    /// <summary>The panels of one kind among a control's panels (its charts, labels, legends or watermarks).</summary>
    public class NPanelDeck : IEnumerable
    {
        private readonly NPanelCollection panels;
        private readonly Type kind;

        internal NPanelDeck(NPanelCollection panels, Type kind) { this.panels = panels; this.kind = kind; }

        private List<NPanel> Items() { return panels.All().Where(p => kind.IsInstanceOfType(p)).ToList(); }

        public int Count { get { return Items().Count; } }
        public NPanel this[int index] { get { return Items()[index]; } }
        public void RemoveAt(int index) { NPanel p = Items()[index]; p.Owner?.Remove(p); }
        public void Clear() { foreach (NPanel p in Items()) p.Owner?.Remove(p); }
        public IEnumerator GetEnumerator() { return Items().GetEnumerator(); }
    }

    public class NChartCollection : NPanelDeck
    {
        internal NChartCollection(NPanelCollection panels) : base(panels, typeof(NChart)) { }
        public new NChart this[int index] { get { return (NChart)base[index]; } }
    }

    public class NLabelCollection : NPanelDeck
    {
        private readonly NPanelCollection panels;
        internal NLabelCollection(NPanelCollection panels) : base(panels, typeof(NLabel)) { this.panels = panels; }
        public new NLabel this[int index] { get { return (NLabel)base[index]; } }

        /// <summary>A new label docked at the top of the control.</summary>
        public NLabel AddHeader(string text)
        {
            var label = new NLabel(text) { DockMode = PanelDockMode.Top };
            panels.Add(label);
            return label;
        }
    }

    public class NLegendCollection : NPanelDeck
    {
        internal NLegendCollection(NPanelCollection panels) : base(panels, typeof(NLegend)) { }
        public new NLegend this[int index] { get { return (NLegend)base[index]; } }
    }

    public class NWatermarkCollection : NPanelDeck
    {
        internal NWatermarkCollection(NPanelCollection panels) : base(panels, typeof(NWatermark)) { }
        public new NWatermark this[int index] { get { return (NWatermark)base[index]; } }
    }
}
