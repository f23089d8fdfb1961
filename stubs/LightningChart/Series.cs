// Stand-in for the LightningChart chart library (no registry serves it): the XY series (lines, free-form point lines,
// areas), the X bands and the constant Y lines its callers add; written from the callers' code.
using System;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Titles;
using Arction.WinForms.Charting.Views.ViewXY;

namespace Arction.WinForms.Charting.SeriesXY
{
    /// <summary>An item drawn against an X axis and a Y axis of its view, named by their indexes.</summary>
    public class SeriesBaseXY : MouseItemBase
    {
        public int AssignXAxisIndex { get; set; }
        public int AssignYAxisIndex { get; set; }
        public bool IncludeInAutoFit { get; set; } = true;
        public bool ShowInLegendBox { get; set; } = true;
        public SeriesTitle Title { get; } = new SeriesTitle();
        internal bool Highlighted;

        protected SeriesBaseXY() { }

        protected SeriesBaseXY(ViewXY owner, AxisX axisX, AxisY axisY)
        {
            Owner = owner;
            Title.Owner = owner;
            if (owner != null)
            {
                AssignXAxisIndex = Math.Max(0, owner.XAxes.IndexOf(axisX));
                AssignYAxisIndex = Math.Max(0, owner.YAxes.IndexOf(axisY));
            }
        }

        public void SetHighlight() { Highlighted = true; Changed(); }
        public void RemoveHighlight() { Highlighted = false; Changed(); }
    }

    /// <summary>A series of X/Y points drawn as a line and/or point marks.</summary>
    public class PointLineSeriesBase : SeriesBaseXY
    {
        public LineStyle LineStyle { get; } = new LineStyle();
        public PointShapeStyle PointStyle { get; } = new PointShapeStyle();
        public bool LineVisible { get; set; } = true;
        public bool PointsVisible { get; set; }

        protected PointLineSeriesBase() { }
        protected PointLineSeriesBase(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }

        internal virtual int PointCount => 0;
        internal virtual double XAt(int i) => 0;
        internal virtual double YAt(int i) => 0;

        public void GetXMinMax(out double min, out double max)
        {
            min = max = 0;
            int n = PointCount;
            if (n == 0) return;
            min = double.MaxValue;
            max = double.MinValue;
            for (int i = 0; i < n; i++)
            {
                double x = XAt(i);
                if (x < min) min = x;
                if (x > max) max = x;
            }
        }

        /// <summary>Y at x, by linear interpolation between the two points around it (X ascending).</summary>
        public LineSeriesValueSolveResult SolveYValueAtXValue(double x)
        {
            LineSeriesValueSolveResult r = new LineSeriesValueSolveResult { SolveStatus = LineSeriesSolveStatus.InvalidData, NearestDataPointIndex = -1 };
            int n = PointCount;
            if (n == 0 || double.IsNaN(x)) return r;
            if (x < XAt(0) || x > XAt(n - 1))
            {
                r.SolveStatus = LineSeriesSolveStatus.OutOfRange;
                return r;
            }
            int lo = 0, hi = n - 1;
            while (hi - lo > 1)
            {
                int mid = (lo + hi) / 2;
                if (XAt(mid) <= x) lo = mid; else hi = mid;
            }
            double x0 = XAt(lo), x1 = XAt(hi), y0 = YAt(lo), y1 = YAt(hi);
            double y = x1 == x0 ? y0 : y0 + (y1 - y0) * (x - x0) / (x1 - x0);
            int nearest = Math.Abs(x - x0) <= Math.Abs(x1 - x) ? lo : hi;
            r.SolveStatus = LineSeriesSolveStatus.OK;
            r.YMin = r.YMax = y;
            r.NearestDataPointIndex = nearest;
            r.NearestX = XAt(nearest);
            return r;
        }

        /// <summary>The data point nearest to (x, y) in pixels on this series's axes.</summary>
        public bool SolveNearestDataPointByValue(double x, double y, out double nearestX, out double nearestY, out int nearestIndex)
        {
            nearestX = nearestY = 0;
            nearestIndex = -1;
            int n = PointCount;
            if (n == 0 || Owner == null) return false;
            AxisX ax = Owner.XAxes[Math.Min(AssignXAxisIndex, Owner.XAxes.Count - 1)];
            AxisY ay = Owner.YAxes.Count > AssignYAxisIndex ? Owner.YAxes[AssignYAxisIndex] : null;
            float px = ax.ValueToCoord(x), py = ay == null ? 0 : ay.ValueToCoord(y);
            double best = double.MaxValue;
            for (int i = 0; i < n; i++)
            {
                float dx = ax.ValueToCoord(XAt(i)) - px, dy = ay == null ? 0 : ay.ValueToCoord(YAt(i)) - py;
                double d = dx * dx + dy * dy;
                if (d < best) { best = d; nearestIndex = i; }
            }
            nearestX = XAt(nearestIndex);
            nearestY = YAt(nearestIndex);
            return true;
        }

        public void InvalidateData() { Changed(); }
    }

    public class PointLineSeries : PointLineSeriesBase
    {
        SeriesPoint[] points = new SeriesPoint[0];

        public PointLineSeries() { }
        public PointLineSeries(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }

        public SeriesPoint[] Points
        {
            get { return points; }
            set { points = value ?? new SeriesPoint[0]; Changed(); }
        }

        internal override int PointCount => points.Length;
        internal override double XAt(int i) => points[i].X;
        internal override double YAt(int i) => points[i].Y;

        /// <summary>
        /// The invalidateChart argument is ignored in this stub, since assigning Points always
        /// calls Changed; in LightningChart, passing false adds the points without refreshing the
        /// chart.
        /// </summary>
        public void AddPoints(SeriesPoint[] newPoints, bool invalidateChart)
        {
            if (newPoints == null || newPoints.Length == 0) return;
            SeriesPoint[] all = new SeriesPoint[points.Length + newPoints.Length];
            points.CopyTo(all, 0);
            newPoints.CopyTo(all, points.Length);
            Points = all;
        }

        public void AddPoints(double[] xValues, double[] yValues, bool invalidateChart)
        {
            int n = Math.Min(xValues == null ? 0 : xValues.Length, yValues == null ? 0 : yValues.Length);
            SeriesPoint[] add = new SeriesPoint[n];
            for (int i = 0; i < n; i++) add[i] = new SeriesPoint(xValues[i], yValues[i]);
            AddPoints(add, invalidateChart);
        }

        public void Clear() { Points = new SeriesPoint[0]; }

        public void SetXValue(int index, double x) { points[index].X = x; Changed(); }

        public double[] GetXValues()
        {
            double[] r = new double[points.Length];
            for (int i = 0; i < r.Length; i++) r[i] = points[i].X;
            return r;
        }

        public double[] GetYValues()
        {
            double[] r = new double[points.Length];
            for (int i = 0; i < r.Length; i++) r[i] = points[i].Y;
            return r;
        }
    }

    /// <summary>Points joined in the order given, X not necessarily ascending.</summary>
    public class FreeformPointLineSeries : PointLineSeries
    {
        public FreeformPointLineSeries() { }
        public FreeformPointLineSeries(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }
    }

    /// <summary>A series whose area down to a base value is filled.</summary>
    public class HighLowSeriesBase : PointLineSeriesBase
    {
        public Fill Fill { get; } = new Fill();

        protected HighLowSeriesBase() { }
        protected HighLowSeriesBase(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }
    }

    public class AreaSeries : HighLowSeriesBase
    {
        AreaSeriesPoint[] points = new AreaSeriesPoint[0];

        public AreaSeries() { }
        public AreaSeries(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }

        /// <summary>The Y value the area is filled down (or up) to.</summary>
        public double BaseValue { get; set; }

        public AreaSeriesPoint[] Points
        {
            get { return points; }
            set { points = value ?? new AreaSeriesPoint[0]; Changed(); }
        }

        internal override int PointCount => points.Length;
        internal override double XAt(int i) => points[i].X;
        internal override double YAt(int i) => points[i].Y;

        public void AddValues(AreaSeriesPoint[] newPoints)
        {
            if (newPoints == null || newPoints.Length == 0) return;
            AreaSeriesPoint[] all = new AreaSeriesPoint[points.Length + newPoints.Length];
            points.CopyTo(all, 0);
            newPoints.CopyTo(all, points.Length);
            Points = all;
        }

        public void Clear() { Points = new AreaSeriesPoint[0]; }
    }

    public class ValuesChangedEventArgs : EventArgs
    {
        public double NewBeginValue { get; }
        public double NewEndValue { get; }
        public ValuesChangedEventArgs(double begin, double end) { NewBeginValue = begin; NewEndValue = end; }
    }

    /// <summary>The argument type of a band-resize handler the EFIChart holds (and does not attach).</summary>
    public class BandResizedByMouseEventArgs : EventArgs { }

    /// <summary>A vertical band from ValueBegin to ValueEnd on the X axis; the mouse moves it or drags its edges.</summary>
    public class Band : SeriesBaseXY
    {
        double begin, end;

        public delegate void ValuesChangedEventHandler(object sender, ValuesChangedEventArgs e);
        public event ValuesChangedEventHandler ValuesChanged;

        public Fill Fill { get; } = new Fill { Color = Color.FromArgb(80, 128, 128, 255), GradientColor = Color.FromArgb(80, 128, 128, 255) };
        public Color BorderColor { get; set; } = Color.Transparent;
        public float BorderWidth { get; set; }

        public Band() { }
        public Band(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }

        public double ValueBegin { get { return begin; } set { SetValues(value, end); } }
        public double ValueEnd { get { return end; } set { SetValues(begin, value); } }

        internal void SetValues(double newBegin, double newEnd)
        {
            if (newBegin == begin && newEnd == end) return;
            begin = newBegin;
            end = newEnd;
            ValuesChanged?.Invoke(this, new ValuesChangedEventArgs(begin, end));
            Changed();
        }
    }

    /// <summary>A horizontal line at Value on its Y axis; the mouse drags it up and down.</summary>
    public class ConstantLine : SeriesBaseXY
    {
        double value;

        public LineStyle LineStyle { get; } = new LineStyle();

        public ConstantLine() { }
        public ConstantLine(ViewXY owner, AxisX axisX, AxisY axisY) : base(owner, axisX, axisY) { }

        public double Value { get { return value; } set { this.value = value; Changed(); } }
    }
}
