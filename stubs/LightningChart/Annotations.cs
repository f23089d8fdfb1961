// Stand-in for the LightningChart chart library (no registry serves it): text annotations pointing at axis values,
// and event markers on the X axis that the mouse drags; written from the callers' code.
using System;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Titles;
using Arction.WinForms.Charting.Views.ViewXY;

namespace Arction.WinForms.Charting.Annotations
{
    public class AnnotationAnchor
    {
        public float X = 0.5f;
        public float Y = 0.5f;
        public void SetValues(float x, float y) { X = x; Y = y; }
    }

    /// <summary>A text box placed at an offset from a target point given in axis values.</summary>
    public class AnnotationXY : MouseItemBase
    {
        string text = "";

        public AnnotationXY() { }

        public AnnotationXY(ViewXY owner, AxisX axisX, AxisY axisY)
        {
            Owner = owner;
            if (owner != null)
            {
                AssignXAxisIndex = Math.Max(0, owner.XAxes.IndexOf(axisX));
                AssignYAxisIndex = Math.Max(0, owner.YAxes.IndexOf(axisY));
            }
        }

        public int AssignXAxisIndex { get; set; }
        public int AssignYAxisIndex { get; set; }
        public string Text { get { return text; } set { text = value ?? ""; Changed(); } }
        public AnnotationStyle Style { get; set; } = AnnotationStyle.Rectangle;
        public CoordinateSystem LocationCoordinateSystem { get; set; } = CoordinateSystem.RelativeCoordinatesToTarget;
        public AnnotationXYSizing Sizing { get; set; } = AnnotationXYSizing.Automatic;
        public TextStyle TextStyle { get; } = new TextStyle { Color = Color.Black };
        public Fill Fill { get; } = new Fill { Color = Color.White, GradientColor = Color.White };
        public bool BorderVisible { get; set; } = true;
        public bool TargetMoveByMouse { get; set; } = true;
        public bool RotateByMouse { get; set; } = true;
        public double RotateAngle { get; set; }
        public int AutoSizePadding { get; set; } = 4;
        public AnnotationAnchor Anchor { get; } = new AnnotationAnchor();
        /// <summary>The point the annotation refers to, in axis values.</summary>
        public PointDoubleXY TargetAxisValues;
        /// <summary>Pixels from the target to the box.</summary>
        public PointDoubleXY LocationRelativeOffset;
    }
}

namespace Arction.WinForms.Charting.EventMarkers
{
    /// <summary>A marker at XValue along the top of the graph; the mouse drags it along the X axis.</summary>
    public class ChartEventMarker : MouseItemBase
    {
        double xValue;

        public event MouseEventHandler MovedByMouse;

        public ChartEventMarkerVerticalPosition VerticalPosition { get; set; } = ChartEventMarkerVerticalPosition.Upper;
        public PointShapeStyle Symbol { get; } = new PointShapeStyle { Shape = Shape.Triangle, Width = 10, Height = 12, Color1 = Color.Orange };
        public TitleBase Label { get; } = new TitleBase();
        /// <summary>Pixels the symbol is moved from its place.</summary>
        public PointIntXY Offset;
        public int AssignXAxisIndex { get; set; }

        public double XValue
        {
            get { return xValue; }
            set { xValue = value; Changed(); }
        }

        /// <summary>Puts the symbol back on its XValue, without the pixel offset.</summary>
        public void ResetLocation() { Offset = default(PointIntXY); Changed(); }

        internal void MoveTo(double x, MouseEventArgs e)
        {
            xValue = x;
            MovedByMouse?.Invoke(this, e);
            Changed();
        }
    }
}
