// Stand-in for the LightningChart chart library (no registry serves it): the base of the chart's items (tag, visibility,
// mouse events) and the line, point, fill and text styles its callers set; written from the callers' code.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Arction.WinForms.Charting
{
    /// <summary>A chart item: holds a tag and tells its chart to draw again when it changes.</summary>
    public class MouseObject
    {
        internal Views.ViewXY.ViewXY Owner;
        bool visible = true;

        public object Tag { get; set; }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Changed(); }
        }

        internal void Changed() { if (Owner != null) Owner.Changed(); }
    }

    /// <summary>A chart item the mouse can reach: raises the mouse events the chart finds over it.</summary>
    public class MouseItemBase : MouseObject
    {
        public bool MouseInteraction { get; set; } = true;
        public MouseOverHighlight MouseHighlight { get; set; } = MouseOverHighlight.Color;

        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseClick;
        public event MouseEventHandler MouseOverOn;
        public event MouseEventHandler MouseOverOff;

        internal bool MouseOver;

        internal void RaiseMouseDown(MouseEventArgs e) { MouseDown?.Invoke(this, e); }
        internal void RaiseMouseUp(MouseEventArgs e) { MouseUp?.Invoke(this, e); }
        internal void RaiseMouseClick(MouseEventArgs e) { MouseClick?.Invoke(this, e); }
        internal void RaiseMouseOverOn(MouseEventArgs e) { MouseOver = true; MouseOverOn?.Invoke(this, e); }
        internal void RaiseMouseOverOff(MouseEventArgs e) { MouseOver = false; MouseOverOff?.Invoke(this, e); }
    }

    public class LineStyle
    {
        public Color Color { get; set; } = Color.White;
        public float Width { get; set; } = 1;
        public LinePattern Pattern { get; set; } = LinePattern.Solid;
        public LineAntialias AntiAliasing { get; set; } = LineAntialias.Normal;

        internal Pen CreatePen()
        {
            Pen pen = new Pen(Color, Math.Max(1f, Width));
            switch (Pattern)
            {
                case LinePattern.Dash: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash; break;
                case LinePattern.Dot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot; break;
                case LinePattern.DashDot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot; break;
                case LinePattern.SmallDot: pen.DashPattern = new float[] { 1, 1 }; break;
            }
            return pen;
        }
    }

    public class PointShapeStyle
    {
        public Shape Shape { get; set; } = Shape.Circle;
        public Color Color1 { get; set; } = Color.White;
        public Color Color2 { get; set; } = Color.White;
        public Color Color3 { get; set; } = Color.White;
        public Color BorderColor { get; set; } = Color.Transparent;
        public float BorderWidth { get; set; }
        public float Width { get; set; } = 5;
        public float Height { get; set; } = 5;
        public double Angle { get; set; }
        public Bitmap BitmapImage { get; set; }
        public int BitmapAlphaLevel { get; set; } = 255;
        public Color BitmapImageTintColor { get; set; } = Color.White;

        internal void Draw(Graphics g, float x, float y)
        {
            // Diamond, Cross and Star are filled as plain rectangles in this stub, and Color2 and
            // Color3 are never read, unlike the library, which draws each Shape value as its own
            // figure.
            RectangleF r = new RectangleF(x - Width / 2, y - Height / 2, Width, Height);
            if ((Shape == Shape.Bitmap || Shape == Shape.CustomBitmap) && BitmapImage != null)
            {
                var state = g.Save();
                g.TranslateTransform(x, y);
                g.RotateTransform((float)Angle);
                g.DrawImage(BitmapImage, -Width / 2, -Height / 2, Width, Height);
                g.Restore(state);
                return;
            }
            using (Brush b = new SolidBrush(Color1))
            {
                if (Shape == Shape.Circle) g.FillEllipse(b, r);
                else if (Shape == Shape.Triangle)
                    g.FillPolygon(b, new[] { new PointF(x, r.Top), new PointF(r.Right, r.Bottom), new PointF(r.Left, r.Bottom) });
                else g.FillRectangle(b, r);
            }
            if (BorderWidth > 0 && BorderColor.A > 0)
                using (Pen p = new Pen(BorderColor, BorderWidth))
                {
                    if (Shape == Shape.Circle) g.DrawEllipse(p, r); else g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
                }
        }
    }

    public class Fill
    {
        public Color Color { get; set; } = Color.Gray;
        public Color GradientColor { get; set; } = Color.Gray;
        public GradientFill GradientFill { get; set; } = GradientFill.Linear;
        public double GradientDirection { get; set; }
        public RectFillStyle Style { get; set; } = RectFillStyle.ColorOnly;

        internal void FillRectangle(Graphics g, RectangleF r)
        {
            // GradientDirection is not read here: the gradient always runs at 90 degrees from
            // Color to GradientColor, unlike the library, which turns the gradient by that
            // direction.
            if (Style == RectFillStyle.None || !(r.Width > 0) || !(r.Height > 0)) return;
            if (GradientFill == GradientFill.Solid || Color == GradientColor)
                using (Brush b = new SolidBrush(Color)) g.FillRectangle(b, r);
            else
                using (Brush b = new System.Drawing.Drawing2D.LinearGradientBrush(r, Color, GradientColor, 90f)) g.FillRectangle(b, r);
        }
    }

    public class TextShadow
    {
        public TextShadowStyle Style { get; set; } = TextShadowStyle.Off;
        public Color Color { get; set; } = Color.Black;
    }

    public class TextStyle
    {
        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 8f);
        public Color Color { get; set; } = Color.White;
        public TextShadow Shadow { get; } = new TextShadow();
    }

    /// <summary>Axis grid lines and tick marks.</summary>
    public class GridOptions
    {
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.FromArgb(60, 128, 128, 128);
        public LinePattern Pattern { get; set; } = LinePattern.Dot;
        public float Width { get; set; } = 1;
    }

    public class AxisTickStyle
    {
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.White;
        public int Length { get; set; } = 5;
    }

    public class RenderOptions
    {
        public uint AntiAliasLevel { get; set; }
        public LineAntiAliasingType LineAAType2D { get; set; } = LineAntiAliasingType.Normal;
    }
}
