// Stand-in for DevComponents Instrumentation: gauges with scales, pointers, ranges and texts, drawn plainly; linear pointers can be dragged.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevComponents.Instrumentation
{
    public enum Orientation { Horizontal, Vertical }

    public class GradientFillColor
    {
        public GradientFillColor() { }
        public GradientFillColor(Color color1) { Color1 = color1; }
        public GradientFillColor(Color color1, Color color2) { Color1 = color1; Color2 = color2; }
        public GradientFillColor(Color color1, Color color2, float angle) : this(color1, color2) { GradientAngle = (int)angle; }
        public Color Color1 { get; set; }
        public Color Color2 { get; set; }
        public Color BorderColor { get; set; }
        public int BorderWidth { get; set; }
        public int GradientAngle { get; set; }
        public GradientFillType GradientFillType { get; set; }
    }
    public enum GradientFillType { Auto, Angle, StartToEnd, Center, HorizontalCenter, VerticalCenter, None }

    public class NamedCollection<T> : Collection<T> where T : GaugeItem
    {
        internal GaugeControl Owner;
        public T this[string name] { get { return this.FirstOrDefault(i => i.Name == name); } }
        protected override void InsertItem(int index, T item) { item.Gauge = Owner; base.InsertItem(index, item); Owner?.Invalidate(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Owner?.Invalidate(); }
        protected override void ClearItems() { base.ClearItems(); Owner?.Invalidate(); }
        public void AddRange(T[] items) { foreach (var i in items) Add(i); }
    }

    public class GaugeItem
    {
        internal GaugeControl Gauge;
        bool visible = true;
        public string Name { get; set; }
        public object Tag { get; set; }
        public bool Visible { get { return visible; } set { visible = value; Gauge?.Invalidate(); } }
        public string Tooltip { get; set; }
    }

    public class GaugeText : GaugeItem
    {
        string text;
        public string Text { get { return text; } set { text = value; Gauge?.Invalidate(); } }
        public GradientFillColor BackColor { get; set; } = new GradientFillColor();
        public Color ForeColor { get; set; } = Color.Black;
        public PointF Location { get; set; } = new PointF(0.5f, 0.7f);
        public SizeF Size { get; set; }
        public Font Font { get; set; }
        public bool AutoSize { get; set; } = true;
    }

    public class StateIndicator : GaugeText
    {
        public float Angle { get; set; }
    }

    public class GaugeTickMark { public double Interval { get; set; } = 10; public bool Visible { get; set; } = true; public GradientFillColor FillColor { get; set; } = new GradientFillColor(); }
    public class GaugeLabels
    {
        public string FormatString { get; set; }
        public bool Visible { get; set; } = true;
        public Font Font { get; set; }
        public Color ForeColor { get; set; } = Color.Black;
    }

    public class GaugePointer : GaugeItem
    {
        internal GaugeScale Scale;
        double value;
        public double Value
        {
            get { return value; }
            set { double v = Scale == null ? value : Math.Max(Scale.MinValue, Math.Min(Scale.MaxValue, value)); if (v == this.value) return; this.value = v; Gauge?.Invalidate(); }
        }
        public double SnapInterval { get; set; }
        public bool AllowUserChange { get; set; }
        public GradientFillColor FillColor { get; set; } = new GradientFillColor(Color.Red);
        /// <summary>
        /// The sweep time is ignored in this stub: a new Value is drawn at once, whereas DotNetBar
        /// animates the pointer over that time.
        /// </summary>
        public double DampeningSweepTime { get; set; }
        public float Width { get; set; } = 0.1f;
        public float Length { get; set; } = 0.5f;
    }

    public class GaugeRange : GaugeItem
    {
        public GaugeRange() { }
        public GaugeRange(GaugeScale scale) { Scale = scale; Gauge = scale?.Gauge; }
        public GaugeScale Scale { get; set; }
        public double StartValue { get; set; }
        public double EndValue { get; set; }
        public GradientFillColor FillColor { get; set; } = new GradientFillColor(Color.LightGray);
        public float StartWidth { get; set; } = 0.1f;
        public float EndWidth { get; set; } = 0.1f;
        public float ScaleOffset { get; set; }
    }

    public class GaugePointerCollection : NamedCollection<GaugePointer>
    {
        internal GaugeScale Scale;
        protected override void InsertItem(int index, GaugePointer item) { item.Scale = Scale; base.InsertItem(index, item); }
    }
    public class GaugeRangeCollection : NamedCollection<GaugeRange>
    {
        internal GaugeScale Scale;
        protected override void InsertItem(int index, GaugeRange item) { item.Scale = item.Scale ?? Scale; base.InsertItem(index, item); }
    }

    public abstract class GaugeScale : GaugeItem
    {
        protected GaugeScale() { Pointers.Scale = this; Ranges.Scale = this; }
        public double MinValue { get; set; }
        public double MaxValue { get; set; } = 100;
        public GaugePointerCollection Pointers { get; } = new GaugePointerCollection();
        public GaugeRangeCollection Ranges { get; } = new GaugeRangeCollection();
        /// <summary>
        /// Tick marks are kept but never drawn in this stub, unlike DotNetBar's gauges, which draw
        /// major and minor ticks at their Interval.
        /// </summary>
        public GaugeTickMark MajorTickMarks { get; } = new GaugeTickMark();
        public GaugeTickMark MinorTickMarks { get; } = new GaugeTickMark { Interval = 2 };
        public GaugeLabels Labels { get; } = new GaugeLabels();
        public float Width { get; set; } = 0.1f;
        public GradientFillColor BorderColor { get; set; } = new GradientFillColor();
        internal double Fraction(double v) { return MaxValue == MinValue ? 0 : (v - MinValue) / (MaxValue - MinValue); }
        internal void Attach(GaugeControl g) { Gauge = g; Pointers.Owner = g; Ranges.Owner = g; foreach (var p in Pointers) p.Gauge = g; foreach (var r in Ranges) r.Gauge = g; }
    }
    public class GaugeLinearScale : GaugeScale
    {
        public GaugeLinearScale() { }
        public GaugeLinearScale(GaugeControl gauge) { Attach(gauge); }
        public Orientation Orientation { get; set; }
        /// <summary>
        /// Location is ignored here. OnPaint always centres the bar in the control with an 8-pixel
        /// margin and draws none of its ranges, unlike DotNetBar, which places the scale at this
        /// fraction of the control.
        /// </summary>
        public PointF Location { get; set; } = new PointF(0.5f, 0.5f);
    }
    public class GaugeCircularScale : GaugeScale
    {
        public GaugeCircularScale() { }
        public GaugeCircularScale(GaugeControl gauge) { Attach(gauge); }
        public float StartAngle { get; set; } = 135;
        public float SweepAngle { get; set; } = 270;
        public float Radius { get; set; } = 0.38f;
        public PointF PivotPoint { get; set; } = new PointF(0.5f, 0.5f);
    }

    public class GaugeScaleCollection<T> : NamedCollection<T> where T : GaugeScale
    {
        protected override void InsertItem(int index, T item) { item.Attach(Owner); base.InsertItem(index, item); }
    }

    public class GaugeFrame
    {
        public GradientFillColor BackColor { get; set; } = new GradientFillColor(Color.WhiteSmoke);
    }

    /// <summary>A gauge: circular scales as dials with needles, linear scales as bars with markers.</summary>
    public class GaugeControl : Control, ISupportInitialize
    {
        GaugePointer dragging;
        public GaugeControl()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            LinearScales.Owner = this; CircularScales.Owner = this; GaugeItems.Owner = this;
        }
        public GaugeScaleCollection<GaugeLinearScale> LinearScales { get; } = new GaugeScaleCollection<GaugeLinearScale>();
        public GaugeScaleCollection<GaugeCircularScale> CircularScales { get; } = new GaugeScaleCollection<GaugeCircularScale>();
        public NamedCollection<GaugeItem> GaugeItems { get; } = new NamedCollection<GaugeItem>();
        public GaugeFrame Frame { get; } = new GaugeFrame();
        public string LicenseKey { get; set; }
        public bool AntiAlias { get; set; }
        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        Rectangle BarBounds(GaugeLinearScale s)
        {
            var r = ClientRectangle;
            return s.Orientation == Orientation.Horizontal
                ? new Rectangle(r.X + 8, r.Y + r.Height / 2 - 6, Math.Max(1, r.Width - 16), 12)
                : new Rectangle(r.X + r.Width / 2 - 6, r.Y + 8, 12, Math.Max(1, r.Height - 16));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            // Only Color1 of the frame is used, so a gradient or border set on it is not drawn,
            // unlike DotNetBar.
            using (var b = new SolidBrush(Frame.BackColor.Color1.IsEmpty ? BackColor : Frame.BackColor.Color1)) g.FillRectangle(b, ClientRectangle);
            foreach (var s in CircularScales.Where(x => x.Visible))
            {
                float size = Math.Min(Width, Height) * s.Radius * 2, cx = Width * s.PivotPoint.X, cy = Height * s.PivotPoint.Y;
                var rect = new RectangleF(cx - size / 2, cy - size / 2, Math.Max(1, size), Math.Max(1, size));
                foreach (var r in s.Ranges.Where(x => x.Visible))
                    using (var p = new Pen(r.FillColor.Color1, 6)) g.DrawArc(p, rect, s.StartAngle + (float)(s.SweepAngle * s.Fraction(r.StartValue)), (float)(s.SweepAngle * (s.Fraction(r.EndValue) - s.Fraction(r.StartValue))));
                g.DrawArc(Pens.Black, rect, s.StartAngle, s.SweepAngle);
                if (s.Labels.Visible)
                {
                    // Only the minimum and maximum are labelled, at the lower corners of the dial,
                    // while DotNetBar labels each major tick.
                    string lo = s.MinValue.ToString(s.Labels.FormatString), hi = s.MaxValue.ToString(s.Labels.FormatString);
                    TextRenderer.DrawText(g, lo, Font, new Point((int)rect.Left, (int)rect.Bottom - 4), s.Labels.ForeColor);
                    TextRenderer.DrawText(g, hi, Font, new Point((int)rect.Right - TextRenderer.MeasureText(hi, Font).Width, (int)rect.Bottom - 4), s.Labels.ForeColor);
                }
                foreach (var p in s.Pointers.Where(x => x.Visible))
                {
                    double a = (s.StartAngle + s.SweepAngle * s.Fraction(p.Value)) * Math.PI / 180;
                    using (var pen = new Pen(p.FillColor.Color1.IsEmpty ? Color.Red : p.FillColor.Color1, 3))
                        g.DrawLine(pen, cx, cy, cx + (float)(Math.Cos(a) * size / 2), cy + (float)(Math.Sin(a) * size / 2));
                }
            }
            foreach (var s in LinearScales.Where(x => x.Visible))
            {
                var bar = BarBounds(s);
                g.DrawRectangle(Pens.Black, bar);
                foreach (var p in s.Pointers.Where(x => x.Visible))
                {
                    double f = s.Fraction(p.Value);
                    var m = s.Orientation == Orientation.Horizontal
                        ? new Rectangle(bar.X + (int)(f * bar.Width) - 4, bar.Y - 4, 8, bar.Height + 8)
                        : new Rectangle(bar.X - 4, bar.Bottom - (int)(f * bar.Height) - 4, bar.Width + 8, 8);
                    using (var b = new SolidBrush(p.FillColor.Color1.IsEmpty ? Color.Red : p.FillColor.Color1)) g.FillRectangle(b, m);
                }
            }
            foreach (var t in GaugeItems.OfType<GaugeText>().Where(x => x.Visible && !string.IsNullOrEmpty(x.Text)))
            {
                var size = TextRenderer.MeasureText(t.Text, t.Font ?? Font);
                var pt = new Point((int)(Width * t.Location.X) - size.Width / 2, (int)(Height * t.Location.Y) - size.Height / 2);
                if (!t.BackColor.Color1.IsEmpty) using (var b = new SolidBrush(t.BackColor.Color1)) g.FillRectangle(b, new Rectangle(pt, size));
                TextRenderer.DrawText(g, t.Text, t.Font ?? Font, pt, t.ForeColor);
            }
        }

        GaugePointer PointerFor(Point pt, out GaugeLinearScale scale)
        {
            // Only pointers on linear scales can be dragged in this stub, and only the first
            // visible one with AllowUserChange on the first visible scale near the click, whereas
            // DotNetBar also lets circular pointers be dragged.
            scale = LinearScales.FirstOrDefault(s => s.Visible && Rectangle.Inflate(BarBounds(s), 8, 8).Contains(pt));
            return scale == null ? null : scale.Pointers.FirstOrDefault(p => p.AllowUserChange && p.Visible);
        }
        void MoveTo(GaugePointer p, GaugeLinearScale s, Point pt)
        {
            var bar = BarBounds(s);
            double f = s.Orientation == Orientation.Horizontal ? (pt.X - bar.X) / (double)bar.Width : (bar.Bottom - pt.Y) / (double)bar.Height;
            double v = s.MinValue + Math.Max(0, Math.Min(1, f)) * (s.MaxValue - s.MinValue);
            if (p.SnapInterval > 0) v = s.MinValue + Math.Round((v - s.MinValue) / p.SnapInterval) * p.SnapInterval;
            p.Value = v;
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            GaugeLinearScale s = null;
            dragging = e.Button == MouseButtons.Left ? PointerFor(e.Location, out s) : null;
            if (dragging != null) MoveTo(dragging, s, e.Location);
        }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); if (dragging != null) MoveTo(dragging, (GaugeLinearScale)dragging.Scale, e.Location); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); dragging = null; }
    }
}
