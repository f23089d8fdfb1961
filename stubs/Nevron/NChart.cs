// Stand-in for the chart panel of the Nevron chart library (Nevron.Chart.NChart, NCartesianChart), written from
// the calls of 024 and 027: it holds series and axes and draws them plainly with GDI+, in 2D on its axes or, with
// a grid surface or Enable3D, as a projected 3D wireframe turned by its projection's rotation and elevation.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using Nevron.GraphicsCore;

namespace Nevron.Chart
{
    public class NChart : NDockPanel
    {
        public NChart()
        {
            Series = new NSeriesCollection { Chart = this };
            Axes = new NAxisCollection { Chart = this };
            Axes.Add(new NCartesianAxis(this, (int)StandardAxis.PrimaryX, AxisOrientation.Horizontal, AxisDockZone.FrontBottom));
            Axes.Add(new NCartesianAxis(this, (int)StandardAxis.PrimaryY, AxisOrientation.Vertical, AxisDockZone.FrontLeft));
            Axes.Add(new NCartesianAxis(this, (int)StandardAxis.SecondaryY, AxisOrientation.Vertical, AxisDockZone.FrontRight) { Visible = false });
            Axes.Add(new NCartesianAxis(this, (int)StandardAxis.SecondaryX, AxisOrientation.Horizontal, AxisDockZone.FrontTop) { Visible = false });
            Axes.Add(new NCartesianAxis(this, (int)StandardAxis.Depth, AxisOrientation.Depth, AxisDockZone.FrontBottom));
            Projection = new NProjection(this);
            // The light model is created but nothing in this stub's painting reads it, so 3D cells
            // are never lit or shaded by it, unlike the library, which lights 3D charts through
            // their light model.
            LightModel = new NLightModel();
            walls = Enum.GetValues(typeof(ChartWallType)).Cast<ChartWallType>().ToDictionary(w => w, w => new NChartWall());
            Width = 100; Height = 60; Depth = 100;
            DockMode = PanelDockMode.Fill;
        }

        private readonly Dictionary<ChartWallType, NChartWall> walls;

        /// <summary>Docked to a side, a chart still takes all the room left.</summary>
        internal override SizeF Measure(Graphics g, SizeF available) { return available; }

        public NSeriesCollection Series { get; private set; }
        public NAxisCollection Axes { get; private set; }
        public NProjection Projection { get; private set; }
        public NLightModel LightModel { get; private set; }
        public bool Enable3D { get; set; }
        /// <summary>Size of the 3D model box along X, Y and Z.</summary>
        public float Width { get; set; }
        public float Height { get; set; }
        public float Depth { get; set; }

        public NAxis Axis(StandardAxis axis) { return Axes.ById((int)axis); }
        public NChartWall Wall(ChartWallType wall) { return walls[wall]; }

        internal bool Is3D { get { return Enable3D || Series.OfType<NGridSurfaceSeries>().Any(); } }

        /// <summary>Where the series are drawn (inside the room taken by the axes' labels).</summary>
        internal RectangleF PlotArea
        {
            get
            {
                RectangleF r = ContentBounds;
                if (r.Width <= 0 || r.Height <= 0) r = new RectangleF(0, 0, 400, 300);
                if (Is3D) return RectangleF.Inflate(r, -10, -10);
                int left = VisibleVertical(AxisDockZone.FrontLeft).Count(), right = VisibleVertical(AxisDockZone.FrontRight).Count();
                float l = 10 + 55 * left, rr = 20 + 55 * right, t = 10, b = Axis(StandardAxis.PrimaryX).Visible ? 35 : 10;
                return new RectangleF(r.X + l, r.Y + t, Math.Max(10, r.Width - l - rr), Math.Max(10, r.Height - t - b));
            }
        }

        private IEnumerable<NAxis> VisibleVertical(AxisDockZone zone)
        {
            return Axes.Cast<NAxis>().Where(a => a.Visible && a.Orientation == AxisOrientation.Vertical && ((a.Anchor as NDockAxisAnchor)?.Zone ?? AxisDockZone.FrontLeft) == zone);
        }

        /// <summary>The range of the values shown on an axis.</summary>
        internal NRange1DD DataRange(NAxis axis)
        {
            var values = new List<double>();
            foreach (NSeriesBase s in Series)
            {
                if (!s.Visible) continue;
                var xy = s as NXYSeries;
                var surface = s as NGridSurfaceSeries;
                if (axis.Orientation == AxisOrientation.Horizontal && axis.AxisId == (int)StandardAxis.PrimaryX)
                {
                    if (xy != null) for (int i = 0; i < xy.GetDataPointCount(); i++) values.Add(xy.X(i));
                    if (surface != null) for (int i = 0; i < surface.Data.GridSizeX; i++) values.Add(surface.X(i));
                }
                else if (axis.Orientation == AxisOrientation.Depth)
                {
                    if (surface != null) for (int i = 0; i < surface.Data.GridSizeZ; i++) values.Add(surface.Z(i));
                }
                else if (axis.Orientation == AxisOrientation.Vertical)
                {
                    if (xy != null && s.YAxis(this) == axis) values.AddRange(xy.Values.Cast<double>());
                    if (surface != null && axis.AxisId == (int)StandardAxis.PrimaryY)
                        for (int x = 0; x < surface.Data.GridSizeX; x++)
                            for (int z = 0; z < surface.Data.GridSizeZ; z++) values.Add(surface.Data.GetDoubleValue(x, z));
                }
            }
            values = values.Where(v => !double.IsNaN(v) && !double.IsInfinity(v)).ToList();
            if (values.Count == 0) return new NRange1DD(0, 1);
            return new NRange1DD(values.Min(), values.Max());
        }

        /// <summary>The model length of an axis: pixels of the plot in 2D, the model box in 3D.</summary>
        internal double ModelLength(NAxis axis)
        {
            if (Is3D)
                return axis.Orientation == AxisOrientation.Horizontal ? Width : axis.Orientation == AxisOrientation.Vertical ? Height : Depth;
            RectangleF p = PlotArea;
            if (axis.Orientation == AxisOrientation.Horizontal) return p.Width;
            return p.Height * Math.Max(1, axis.Anchor.EndPercent - axis.Anchor.BeginPercent) / 100.0;
        }

        /// <summary>A model point as a pixel of the control; in 2D its Y is taken on the primary Y axis.</summary>
        public bool TransformModelToClient(NContext context, NVector3DF modelPoint, ref NVector3DF clientPoint)
        {
            if (Is3D)
            {
                PointF p = Project(modelPoint);
                clientPoint = new NVector3DF(p.X, p.Y, 0);
                return true;
            }
            PointF q = Point2D(modelPoint.X, modelPoint.Y, Axis(StandardAxis.PrimaryY));
            clientPoint = new NVector3DF(q.X, q.Y, 0);
            return true;
        }

        /// <summary>A pixel of the control as a point of the 2D model (its Y taken on the primary Y axis).</summary>
        public bool TransformClientToModel(NContext context, NVector3DF clientPoint, ref NVector3DF modelPoint)
        {
            RectangleF p = PlotArea;
            float bottom = p.Bottom - p.Height * Axis(StandardAxis.PrimaryY).Anchor.BeginPercent / 100f;
            modelPoint = new NVector3DF(clientPoint.X - p.Left, bottom - clientPoint.Y, 0);
            return !Is3D;
        }

        private PointF Point2D(double modelX, double modelY, NAxis yAxis)
        {
            RectangleF p = PlotArea;
            float bottom = p.Bottom - p.Height * yAxis.Anchor.BeginPercent / 100f;
            return new PointF((float)(p.Left + modelX), (float)(bottom - modelY));
        }

        private PointF Point2D(double x, double y, NAxis xAxis, NAxis yAxis)
        {
            return Point2D(xAxis.TransformScaleToModel(false, x), yAxis.TransformScaleToModel(false, y), yAxis);
        }

        // ------------------------------------------------------------ 3D projection

        private double[] Rotate(NVector3DF m)
        {
            double x = m.X - Width / 2.0, y = m.Y - Height / 2.0, z = m.Z - Depth / 2.0;
            double rot = Projection.Rotation * Math.PI / 180, ele = Projection.Elevation * Math.PI / 180;
            double x1 = x * Math.Cos(rot) + z * Math.Sin(rot);
            double z1 = -x * Math.Sin(rot) + z * Math.Cos(rot);
            // Seen from above: the far side (large z) rises on the screen; z2 grows away from the viewer.
            double y2 = y * Math.Cos(ele) + z1 * Math.Sin(ele);
            double z2 = -y * Math.Sin(ele) + z1 * Math.Cos(ele);
            return new[] { x1, y2, z2 };
        }

        /// <summary>A point of the 3D model as a pixel of the control (orthographic, fitted to the plot).</summary>
        internal PointF Project(NVector3DF m)
        {
            RectangleF p = PlotArea;
            double half = Math.Sqrt(Width * Width + Height * Height + Depth * Depth) / 2;
            double scale = Math.Min(p.Width, p.Height) / (2 * half);
            double[] r = Rotate(m);
            return new PointF((float)(p.X + p.Width / 2 + r[0] * scale), (float)(p.Y + p.Height / 2 - r[1] * scale));
        }

        internal double ViewDepth(NVector3DF m) { return Rotate(m)[2]; }

        private NVector3DF SurfaceModel(NGridSurfaceSeries s, int x, int z)
        {
            return new NVector3DF(
                (float)Axis(StandardAxis.PrimaryX).TransformScaleToModel(false, s.X(x)),
                (float)Axis(StandardAxis.PrimaryY).TransformScaleToModel(false, s.Data.GetDoubleValue(x, z)),
                (float)Axis(StandardAxis.Depth).TransformScaleToModel(false, s.Z(z)));
        }

        /// <summary>The cells of the grid surfaces, far ones first.</summary>
        private IEnumerable<Tuple<NGridSurfaceSeries, int, int, PointF[], double>> Cells()
        {
            var cells = new List<Tuple<NGridSurfaceSeries, int, int, PointF[], double>>();
            foreach (NGridSurfaceSeries s in Series.OfType<NGridSurfaceSeries>().Where(s => s.Visible))
                for (int x = 0; x + 1 < s.Data.GridSizeX; x++)
                    for (int z = 0; z + 1 < s.Data.GridSizeZ; z++)
                    {
                        NVector3DF[] c = { SurfaceModel(s, x, z), SurfaceModel(s, x + 1, z), SurfaceModel(s, x + 1, z + 1), SurfaceModel(s, x, z + 1) };
                        cells.Add(Tuple.Create(s, x, z, c.Select(Project).ToArray(), c.Average(v => ViewDepth(v))));
                    }
            return cells.OrderByDescending(c => c.Item5);
        }

        // ------------------------------------------------------------ painting

        internal override void Paint(Graphics g)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            if (Is3D) Paint3D(g); else Paint2D(g);
        }

        private static string Format(double v)
        {
            return Math.Abs(v) >= 1e5 || (Math.Abs(v) < 1e-3 && v != 0) ? v.ToString("0.###E+0") : Math.Round(v, 4).ToString();
        }

        private static IEnumerable<double> Ticks(NRange1DD r, int count)
        {
            double lo = Math.Min(r.Begin, r.End), hi = Math.Max(r.Begin, r.End);
            double raw = (hi - lo) / Math.Max(count, 1);
            if (raw <= 0 || double.IsNaN(raw)) yield break;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double step = new[] { 1, 2, 5, 10 }.Select(k => k * mag).First(k => k >= raw);
            for (double v = Math.Ceiling(lo / step) * step; v <= hi + step * 1e-9; v += step) yield return Math.Abs(v) < step * 1e-9 ? 0 : v;
        }

        private static Font AxisFont(NScaleConfigurator c) { return c.LabelStyle.TextStyle.FontStyle.CreateFont(); }

        private void Paint2D(Graphics g)
        {
            RectangleF p = PlotArea;
            NAxis xAxis = Axis(StandardAxis.PrimaryX), yAxis = Axis(StandardAxis.PrimaryY);

            using (var grid = new Pen(Color.Gainsboro))
            {
                // Grid lines and tick labels come from fixed tick counts (8 along X, 6 for the Y
                // grid) worked out by Ticks. The scale configurators are read here only for label
                // style, title and ruler, whereas in the library they decide ticks and grid lines.
                foreach (double t in Ticks(xAxis.ViewRange, 8)) { PointF a = Point2D(t, 0, xAxis, yAxis); g.DrawLine(grid, a.X, p.Top, a.X, p.Bottom); }
                foreach (double t in Ticks(yAxis.ViewRange, 6)) { PointF a = Point2D(0, t, xAxis, yAxis); g.DrawLine(grid, p.Left, a.Y, p.Right, a.Y); }
            }

            GraphicsState clip = g.Save();
            g.SetClip(p);
            // Areas first, behind the lines (027 adds a background-coloured area under its curves to catch clicks).
            foreach (NSeriesBase s in Series.OfType<NAreaSeries>().Concat(Series.Cast<NSeriesBase>().Where(x => !(x is NAreaSeries))))
            {
                var xy = s as NXYSeries;
                if (xy == null || !s.Visible || xy.GetDataPointCount() == 0) continue;
                NAxis ya = s.YAxis(this);
                PointF[] pts = Enumerable.Range(0, xy.GetDataPointCount()).Select(i => Point2D(xy.X(i), xy.Values[i], xAxis, ya)).ToArray();
                if (s is NAreaSeries)
                {
                    float baseY = Point2D(0, ya.ViewRange.Begin, xAxis, ya).Y;
                    var poly = new List<PointF> { new PointF(pts[0].X, baseY) };
                    poly.AddRange(pts);
                    poly.Add(new PointF(pts[pts.Length - 1].X, baseY));
                    using (Brush b = s.FillStyle?.CreateBrush()) if (b != null) g.FillPolygon(b, poly.ToArray());
                }
                if (pts.Length > 1) using (Pen pen = s.BorderStyle.CreatePen()) g.DrawLines(pen, pts);
                else using (Pen pen = s.BorderStyle.CreatePen()) g.DrawEllipse(pen, pts[0].X - 2, pts[0].Y - 2, 4, 4);
            }
            foreach (NAxis axis in Axes)
                foreach (NAxisConstLine line in axis.ConstLines)
                {
                    if (!line.Visible || line.StrokeStyle.Width.Value <= 0 || line.StrokeStyle.Color.A == 0) continue;
                    using (Pen pen = line.StrokeStyle.CreatePen())
                        if (axis.Orientation == AxisOrientation.Horizontal) { float x = Point2D(line.Value, 0, axis, yAxis).X; g.DrawLine(pen, x, p.Top, x, p.Bottom); }
                        else { float y = Point2D(0, line.Value, xAxis, axis).Y; g.DrawLine(pen, p.Left, y, p.Right, y); }
                }
            g.Restore(clip);
            g.DrawRectangle(Pens.Gray, p.X, p.Y, p.Width, p.Height);

            // Scales: X below the plot, vertical axes stacked outwards on their side.
            if (xAxis.Visible) PaintHorizontalScale(g, xAxis, yAxis, p);
            foreach (AxisDockZone zone in new[] { AxisDockZone.FrontLeft, AxisDockZone.FrontRight })
            {
                int n = 0;
                foreach (NAxis a in VisibleVertical(zone).ToList()) PaintVerticalScale(g, a, zone, n++, xAxis);
            }
        }

        private void PaintHorizontalScale(Graphics g, NAxis xAxis, NAxis yAxis, RectangleF p)
        {
            NScaleConfigurator c = xAxis.ScaleConfigurator;
            using (Font f = AxisFont(c))
            using (Brush b = c.LabelStyle.TextStyle.CreateBrush())
            {
                foreach (double t in Ticks(xAxis.ViewRange, 8))
                {
                    float x = Point2D(t, 0, xAxis, yAxis).X;
                    g.DrawLine(Pens.Gray, x, p.Bottom, x, p.Bottom + 4);
                    string s = Format(t);
                    g.DrawString(s, f, b, x - g.MeasureString(s, f).Width / 2, p.Bottom + 5);
                }
                if (!string.IsNullOrEmpty(c.Title.Text)) g.DrawString(c.Title.Text, f, b, p.Right - g.MeasureString(c.Title.Text, f).Width, p.Bottom + 18);
            }
        }

        private void PaintVerticalScale(Graphics g, NAxis a, AxisDockZone zone, int slot, NAxis xAxis)
        {
            RectangleF p = PlotArea;
            NScaleConfigurator c = a.ScaleConfigurator;
            bool left = zone == AxisDockZone.FrontLeft;
            float x = left ? p.Left - 55 * slot : p.Right + 55 * slot;
            PointF top = Point2D(0, a.ViewRange.End, xAxis, a), bottom = Point2D(0, a.ViewRange.Begin, xAxis, a);
            using (Pen ruler = c.RulerStyle.BorderStyle.CreatePen())
                g.DrawLine(ruler, x, top.Y, x, bottom.Y);
            using (Font f = AxisFont(c))
            using (Brush b = c.LabelStyle.TextStyle.CreateBrush())
            {
                foreach (double t in Ticks(a.ViewRange, Math.Max(2, (int)((bottom.Y - top.Y) / 40))))
                {
                    float y = Point2D(0, t, xAxis, a).Y;
                    string s = Format(t);
                    SizeF size = g.MeasureString(s, f);
                    g.DrawLine(Pens.Gray, x, y, left ? x - 4 : x + 4, y);
                    g.DrawString(s, f, b, left ? x - 5 - size.Width : x + 5, y - size.Height / 2);
                }
                if (!string.IsNullOrEmpty(c.Title.Text))
                {
                    GraphicsState st = g.Save();
                    g.TranslateTransform(left ? x - 52 : x + 40, (top.Y + bottom.Y) / 2);
                    g.RotateTransform(-90);
                    SizeF size = g.MeasureString(c.Title.Text, f);
                    g.DrawString(c.Title.Text, f, b, -size.Width / 2, 0);
                    g.Restore(st);
                }
            }
        }

        private void Paint3D(Graphics g)
        {
            // The model box: back, floor and left walls as outlines.
            float W = Width, H = Height, D = Depth;
            Func<float, float, float, PointF> P = (x, y, z) => Project(new NVector3DF(x, y, z));
            using (var wall = new Pen(Color.Silver))
            {
                if (Wall(ChartWallType.Back).Visible) g.DrawPolygon(wall, new[] { P(0, 0, D), P(W, 0, D), P(W, H, D), P(0, H, D) });
                if (Wall(ChartWallType.Floor).Visible) g.DrawPolygon(wall, new[] { P(0, 0, 0), P(W, 0, 0), P(W, 0, D), P(0, 0, D) });
                if (Wall(ChartWallType.Left).Visible) g.DrawPolygon(wall, new[] { P(0, 0, 0), P(0, 0, D), P(0, H, D), P(0, H, 0) });
                g.DrawLine(Pens.Gray, P(0, 0, 0), P(W, 0, 0));
                g.DrawLine(Pens.Gray, P(0, 0, 0), P(0, 0, D));
                g.DrawLine(Pens.Gray, P(0, 0, D), P(0, H, D));
            }
            NRange1DD yr = Axis(StandardAxis.PrimaryY).ViewRange;
            foreach (var cell in Cells())
            {
                NGridSurfaceSeries s = cell.Item1;
                double h = (s.Data.GetDoubleValue(cell.Item2, cell.Item3) + s.Data.GetDoubleValue(cell.Item2 + 1, cell.Item3 + 1)) / 2;
                double f = Math.Max(0, Math.Min(1, (h - yr.Begin) / (yr.End - yr.Begin)));
                // With no solid fill, a cell gets a blue-to-red ramp. It is set by the mean of two
                // opposite corner heights placed within the Y view range; for example, a range of
                // 0 to 10 and a mean of 5 give f = 0.5 and the colour (157, 200, 157). The library
                // colours surfaces through its fill styles and light model instead.
                Color color = s.FillStyle is NColorFillStyle cf ? cf.Color : Color.FromArgb(255, (int)(60 + 195 * f), (int)(200 - 120 * Math.Abs(f - 0.5)), (int)(255 - 195 * f));
                using (var b = new SolidBrush(color)) g.FillPolygon(b, cell.Item4);
                using (Pen pen = s.BorderStyle.CreatePen()) g.DrawPolygon(pen, cell.Item4);
            }
            // Scale labels over the surface: X along the front, heights on the back-left edge, Z along the right.
            using (var f = new Font("Microsoft Sans Serif", 7f))
            {
                NAxis ax = Axis(StandardAxis.PrimaryX), ay = Axis(StandardAxis.PrimaryY), az = Axis(StandardAxis.Depth);
                foreach (double t in Ticks(ax.ViewRange, 5)) g.DrawString(Format(t), f, Brushes.Black, P((float)ax.TransformScaleToModel(false, t), 0, 0));
                foreach (double t in Ticks(ay.ViewRange, 5)) { PointF q = P(0, (float)ay.TransformScaleToModel(false, t), D); g.DrawString(Format(t), f, Brushes.Black, q.X - 35, q.Y - 6); }
                if (az.Visible) foreach (double t in Ticks(az.ViewRange, 5)) g.DrawString(Format(t), f, Brushes.Black, P(W, 0, (float)az.TransformScaleToModel(false, t)));
            }

        }

        // ------------------------------------------------------------ hit testing

        internal NHitTestResult HitTest(PointF point)
        {
            if (Is3D)
            {
                foreach (var cell in Cells().Reverse())
                    using (var path = new GraphicsPath())
                    {
                        path.AddPolygon(cell.Item4);
                        if (path.IsVisible(point))
                            return new NHitTestResult(ChartElement.Surface, this, cell.Item1, -1) { SurfaceDataPointX = cell.Item2, SurfaceDataPointZ = cell.Item3 };
                    }
                return new NHitTestResult(ChartElement.Chart, this, null, -1);
            }
            NAxis xAxis = Axis(StandardAxis.PrimaryX);
            NHitTestResult best = null;
            double bestDistance = 6;
            foreach (NSeriesBase s in Series)
            {
                var xy = s as NXYSeries;
                if (xy == null || xy is NAreaSeries || !s.Visible) continue;
                NAxis ya = s.YAxis(this);
                for (int i = 0; i < xy.GetDataPointCount(); i++)
                {
                    PointF a = Point2D(xy.X(i), xy.Values[i], xAxis, ya);
                    PointF b = i + 1 < xy.GetDataPointCount() ? Point2D(xy.X(i + 1), xy.Values[i + 1], xAxis, ya) : a;
                    double d = DistanceToSegment(point, a, b);
                    if (d < bestDistance) { bestDistance = d; best = new NHitTestResult(ChartElement.Series, this, s, i); }
                }
            }
            if (best != null) return best;
            // Inside an area: the segment under the point.
            foreach (NAreaSeries s in Series.OfType<NAreaSeries>().Where(x => x.Visible))
            {
                NAxis ya = s.YAxis(this);
                float baseY = Point2D(0, ya.ViewRange.Begin, xAxis, ya).Y;
                for (int i = 0; i + 1 < s.GetDataPointCount(); i++)
                {
                    PointF a = Point2D(s.X(i), s.Values[i], xAxis, ya), b = Point2D(s.X(i + 1), s.Values[i + 1], xAxis, ya);
                    using (var path = new GraphicsPath())
                    {
                        path.AddPolygon(new[] { new PointF(a.X, baseY), a, b, new PointF(b.X, baseY) });
                        if (path.IsVisible(point)) return new NHitTestResult(ChartElement.Series, this, s, i);
                    }
                }
            }
            return new NHitTestResult(PlotArea.Contains(point) ? ChartElement.Chart : ChartElement.Nothing, this, null, -1);
        }

        private static double DistanceToSegment(PointF p, PointF a, PointF b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, len = dx * dx + dy * dy;
            double t = len == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len));
            double x = a.X + t * dx - p.X, y = a.Y + t * dy - p.Y;
            return Math.Sqrt(x * x + y * y);
        }
    }

    public class NCartesianChart : NChart { }

    /// <summary>What is under a point of the control.</summary>
    public class NHitTestResult
    {
        internal NHitTestResult(ChartElement element, NChart chart, NSeriesBase series, int dataPointIndex)
        {
            ChartElement = element; Chart = chart; Series = series; DataPointIndex = dataPointIndex;
        }
        public ChartElement ChartElement { get; private set; }
        public NChart Chart { get; private set; }
        public NSeriesBase Series { get; private set; }
        public int DataPointIndex { get; private set; }
        public int SurfaceDataPointX { get; internal set; }
        public int SurfaceDataPointZ { get; internal set; }
    }

    /// <summary>Turns points of a chart's 3D model into pixels of the control, as the chart draws them.</summary>
    public class NModel3DToViewTransformation
    {
        private readonly NChart chart;
        public NModel3DToViewTransformation(NContext context, NProjection projection) { chart = projection.Chart; }

        public bool Transform(NVector3DF modelPoint, ref NPointF viewPoint)
        {
            if (chart == null) return false;
            PointF p = chart.Project(modelPoint);
            viewPoint = new NPointF(p.X, p.Y);
            return true;
        }
    }
}
