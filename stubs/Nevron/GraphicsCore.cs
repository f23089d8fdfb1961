// Stand-in for Nevron.GraphicsCore (lengths, points, styles of the Nevron chart library), written from the
// calls of 024 (calibration editor) and 027 (MelriZa displays); only what they use.
using System;
using System.Drawing;

namespace Nevron
{
    public enum HorzAlign { Left, Center, Right }

    /// <summary>The chart library's own licence: the stand-in takes it and checks nothing.</summary>
    public class NLicense
    {
        public NLicense(string key) { Key = key; }
        public string Key { get; private set; }
    }

    public class NLicenseManager
    {
        public static readonly NLicenseManager Instance = new NLicenseManager();
        public NLicense License { get; private set; }
        public bool LockLicense { get; set; }
        /// <summary>
        /// SetLicense here only stores the licence, and LockLicense is a plain flag that nothing in
        /// this stub reads, unlike the library, which checks the key it is given.
        /// </summary>
        public void SetLicense(NLicense license) { License = license; }
    }
}

namespace Nevron.GraphicsCore
{
    public enum NGraphicsUnit { Pixel, Point }
    public enum NRelativeUnit { ParentPercentage }
    public enum BoundsMode { None, Auto, Fit, Stretch }
    public enum LinePattern { Solid, Dash, Dot }

    /// <summary>A length in pixels, points or percent of the parent.</summary>
    public struct NLength
    {
        public NLength(float value) : this(value, NGraphicsUnit.Point) { }
        public NLength(float value, NGraphicsUnit unit) { Value = value; Unit = unit; Relative = false; }
        public NLength(float value, NRelativeUnit unit) { Value = value; Unit = NGraphicsUnit.Pixel; Relative = true; }
        public float Value;
        public NGraphicsUnit Unit;
        public bool Relative;

        /// <summary>The length in pixels, percentages taken of parentSize.</summary>
        public float ToPixels(float parentSize)
        {
            if (Relative) return Value * parentSize / 100f;
            return Unit == NGraphicsUnit.Point ? Value * 96f / 72f : Value;
        }
    }

    public class NMarginsL
    {
        public NMarginsL(NLength left, NLength top, NLength right, NLength bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public NMarginsL(float left, float top, float right, float bottom)
            : this(new NLength(left, NGraphicsUnit.Pixel), new NLength(top, NGraphicsUnit.Pixel), new NLength(right, NGraphicsUnit.Pixel), new NLength(bottom, NGraphicsUnit.Pixel)) { }
        public NLength Left, Top, Right, Bottom;

        public RectangleF Deflate(RectangleF r)
        {
            float l = Left.ToPixels(r.Width), t = Top.ToPixels(r.Height), ri = Right.ToPixels(r.Width), b = Bottom.ToPixels(r.Height);
            return new RectangleF(r.X + l, r.Y + t, Math.Max(0, r.Width - l - ri), Math.Max(0, r.Height - t - b));
        }
    }

    public struct NPointF
    {
        public NPointF(float x, float y) { X = x; Y = y; }
        public float X, Y;
    }

    public class NPointL
    {
        public NPointL(NLength x, NLength y) { X = x; Y = y; }
        public NLength X, Y;
    }

    public struct NVector3DF
    {
        public NVector3DF(float x, float y, float z) { X = x; Y = y; Z = z; }
        public float X, Y, Z;
    }

    public struct NRange1DD
    {
        public NRange1DD(double begin, double end) { Begin = begin; End = end; }
        public double Begin, End;
    }

    public struct NArgbColor
    {
        public NArgbColor(byte alpha, Color color) { Color = Color.FromArgb(alpha, color); }
        public NArgbColor(int alpha, Color color) : this((byte)alpha, color) { }
        public Color Color;
    }

    public abstract class NFillStyle
    {
        /// <summary>A brush for the area, or null where nothing is filled.</summary>
        public abstract Brush CreateBrush();
    }

    public class NColorFillStyle : NFillStyle
    {
        public NColorFillStyle(Color color) { Color = color; }
        public NColorFillStyle(NArgbColor color) { Color = color.Color; }
        public Color Color { get; set; }
        public override Brush CreateBrush() { return new SolidBrush(Color); }
    }

    public class NImageFillStyle : NFillStyle
    {
        public NImageFillStyle(Image image) { Image = image; }
        public Image Image { get; set; }
        public override Brush CreateBrush() { return new TextureBrush(Image); }
    }

    public class NStrokeStyle
    {
        public NStrokeStyle() { Color = Color.Black; Width = new NLength(1, NGraphicsUnit.Pixel); }
        public NStrokeStyle(float width, Color color) { Color = color; Width = new NLength(width, NGraphicsUnit.Pixel); }
        public Color Color { get; set; }
        public NLength Width { get; set; }
        public LinePattern Pattern { get; set; }

        public Pen CreatePen()
        {
            var pen = new Pen(Color, Math.Max(Width.ToPixels(0), 0.1f));
            if (Pattern == LinePattern.Dash) pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
            else if (Pattern == LinePattern.Dot) pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
            return pen;
        }
    }

    public class NFontStyle
    {
        public NFontStyle(string name, float emSize) : this(name, emSize, FontStyle.Regular) { }
        public NFontStyle(string name, float emSize, FontStyle style) { Name = name; EmSize = new NLength(emSize, NGraphicsUnit.Point); Style = style; }
        public string Name { get; set; }
        public NLength EmSize { get; set; }
        public FontStyle Style { get; set; }

        public Font CreateFont() { return new Font(Name, Math.Max(EmSize.Value, 1f), Style); }
    }

    public class NTextStyle
    {
        public NTextStyle() : this(new Font("Microsoft Sans Serif", 9f), Color.Black) { }
        public NTextStyle(Font font) : this(font, Color.Black) { }
        public NTextStyle(Font font, Color color)
        {
            FontStyle = new NFontStyle(font.Name, font.SizeInPoints, font.Style);
            FillStyle = new NColorFillStyle(color);
        }
        public NFontStyle FontStyle { get; set; }
        public NFillStyle FillStyle { get; set; }

        public Brush CreateBrush() { return FillStyle?.CreateBrush() ?? new SolidBrush(Color.Black); }
    }
}
