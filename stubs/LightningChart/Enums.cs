// Stand-in for the LightningChart chart library (no registry serves it): the enums, points and small value types
// its callers use, written from the callers' code.
using System;
using System.Drawing;

namespace Arction.WinForms.Charting
{
    // Number is 1: the scaling editor of 014 sets the type as CType(1, AxisValueType) for a plain number axis.
    public enum AxisValueType { DateTime, Number, Time, DateTimeGregorian }
    public enum MouseButtonAction { None, Zoom, Pan }
    public enum RightToLeftZoomActionXY { None, ZoomOut }
    public enum MouseWheelZooming { Off, Horizontal, Vertical, HorizontalAndVertical }
    public enum RectangleZoomDirection { Horizontal, Vertical, Both }
    public enum GradientFill { Solid, Linear }
    public enum MouseOverHighlight { None, Color, Size }
    public enum YAxisAutoPlacement { AllLeft }
    public enum XAxisAutoPlacement { Off, AllTop, AllBottom }
    public enum YAxesLayout { Layered, Segmented }
    public enum XAxisScrollMode { None }
    public enum LineSeriesSolveStatus { InvalidData, OK, OutOfRange }
    public enum LineAntiAliasingType { None, Normal, QLAA }
    public enum LineAntialias { None, Normal }
    public enum TextShadowStyle { Off, Drop, DropShadow }
    // The parts name some values by number: 7 is the circle the scaling editor of 014 draws its points with, 2 puts
    // the X axis at the bottom, AlignmentHorizontal 3 is Right, AlignmentVertical 2 Center, RectFillStyle 1 a coloured fill.
    public enum Shape { Rectangle, Triangle, Diamond, Cross, Star, Bitmap, CustomBitmap, Circle }
    public enum CoordinateSystem { RelativeCoordinatesToTarget }
    public enum ChartEventMarkerVerticalPosition { Upper, AxisValue, Lower }
    public enum AnnotationXYSizing { Automatic }
    public enum AnnotationStyle { Rectangle, RoundedRectangle }
    public enum YAxisTitleAlignmentVertical { Top, Center, Bottom }
    public enum AlignmentHorizontal { None, Left, Center, Right }
    public enum AlignmentVertical { None, Top, Center, Bottom }
    public enum LinePattern { Solid, Dash, Dot, DashDot, SmallDot }
    public enum RectFillStyle { None, ColorOnly }

    public struct SeriesPoint
    {
        public double X;
        public double Y;
        public SeriesPoint(double x, double y) { X = x; Y = y; }
    }

    public struct AreaSeriesPoint
    {
        public double X;
        public double Y;
        public AreaSeriesPoint(double x, double y) { X = x; Y = y; }
    }

    public struct PointIntXY
    {
        public int X;
        public int Y;
        public PointIntXY(int x, int y) { X = x; Y = y; }
    }

    public struct PointDoubleXY
    {
        public double X;
        public double Y;
        public PointDoubleXY(double x, double y) { X = x; Y = y; }
    }

    public struct LineSeriesValueSolveResult
    {
        public LineSeriesSolveStatus SolveStatus;
        public double YMin;
        public double YMax;
        public double NearestX;
        public int NearestDataPointIndex;
    }

    /// <summary>Colours handed to series on a dark background, in turn.</summary>
    public static class DefaultColors
    {
        public static readonly Color[] SeriesForBlackBackground =
        {
            Color.Yellow, Color.Lime, Color.Cyan, Color.Orange, Color.Magenta, Color.White, Color.Red, Color.DeepSkyBlue,
            Color.GreenYellow, Color.Pink, Color.Gold, Color.Violet, Color.Aquamarine, Color.Coral, Color.LightSkyBlue, Color.Khaki
        };
    }

    public class BeforeRenderingEventArgs : EventArgs
    {
        public int Width;
        public int Height;
        public BeforeRenderingEventArgs(int width, int height) { Width = width; Height = height; }
    }
}
