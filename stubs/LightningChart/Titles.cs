// Stand-in for the LightningChart chart library (no registry serves it): the chart, axis and series titles its callers
// set; written from the callers' code.
using System.Drawing;

namespace Arction.WinForms.Charting.Titles
{
    public class TitleBase : MouseItemBase
    {
        string text = "";
        public string Text { get { return text; } set { text = value ?? ""; Changed(); } }
        public Color Color { get; set; } = Color.White;
        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 9f);
        public AlignmentHorizontal HorizontalAlign { get; set; } = AlignmentHorizontal.Center;
        public AlignmentVertical VerticalAlign { get; set; } = AlignmentVertical.Top;
        public bool MoveByMouse { get; set; }
        public TextShadow Shadow { get; } = new TextShadow();
        /// <summary>Pixels from the place the alignment gives.</summary>
        public PointIntXY Offset;
    }

    public class BorderedFilledTitle : TitleBase
    {
        public Fill Fill { get; } = new Fill { Style = RectFillStyle.None };
    }

    /// <summary>The text a series shows over the graph (the EFIChart writes the cursor values into it).</summary>
    public class SeriesTitle : BorderedFilledTitle
    {
        public SeriesTitle() { Visible = false; }
    }

    public class ChartTitle : TitleBase { }

    public class AxisTitle : TitleBase
    {
        public double Angle { get; set; }
        public int DistanceToAxis { get; set; }
        public new YAxisTitleAlignmentVertical VerticalAlign { get; set; } = YAxisTitleAlignmentVertical.Center;
    }

    public class AxisUnits : TitleBase
    {
        public AxisUnits() { Visible = false; }
    }
}
