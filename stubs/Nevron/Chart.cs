// Stand-in for the charts, axes and series of the Nevron chart library, written from the calls of 024 (calibration
// editor) and 027 (MelriZa curve, map and strip-chart displays); only what they use. A chart holds the series and
// axis data the callers set and draws it plainly: 2D lines and areas on their axes, a 3D grid surface as a
// projected wireframe.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using Nevron.GraphicsCore;

namespace Nevron.Chart
{
    /// <summary>The chart's own axes, in the order of its Axes list (027 takes Axes(0) as the X axis, 024 Axis(2) as the
    /// secondary Y axis); custom axes follow them.</summary>
    public enum StandardAxis { PrimaryX, PrimaryY, SecondaryY, SecondaryX, Depth }
    public enum AxisOrientation { Horizontal, Vertical, Depth }
    public enum AxisDockZone { FrontLeft, FrontRight, FrontBottom, FrontTop }
    public enum ChartWallType { Back, Floor, Left, Right }
    public enum PredefinedProjection { Orthogonal, Dimetric, Perspective }
    public enum PredefinedLightModel { None, Headlights }
    public enum SeriesType { Line, Area, GridSurface }
    public enum MultiLineMode { Series, Overlapped, Stacked }
    public enum LineSegmentShape { Line, Tape, Tube }
    /// <summary>What a hit test found; a data point of a series is a hit on the series (024 asks for Series, 027 for
    /// DataPoint), a cell of a surface a hit on the surface (024: Surface, 027: SurfaceDataPoint).</summary>
    public enum ChartElement { Nothing, Series, DataPoint = Series, Surface, SurfaceDataPoint = Surface, Axis, Chart, Panel }

    /// <summary>How the 3D model is turned towards the viewer, in degrees.</summary>
    public class NProjection
    {
        internal NProjection(NChart chart) { Chart = chart; SetPredefinedProjection(PredefinedProjection.Orthogonal); }
        internal readonly NChart Chart;
        public float Rotation { get; set; }
        public float Elevation { get; set; }

        public void SetPredefinedProjection(PredefinedProjection projection)
        {
            if (projection == PredefinedProjection.Orthogonal) { Rotation = 0; Elevation = 0; }
            else { Rotation = -30; Elevation = 25; }
        }
    }

    public class NLightModel
    {
        public PredefinedLightModel LightModel { get; private set; }
        public void SetPredefinedLightModel(PredefinedLightModel model) { LightModel = model; }
    }

    public class NChartWall
    {
        public NChartWall() { Visible = true; }
        public bool Visible { get; set; }
        public NFillStyle FillStyle { get; set; }
    }

    /// <summary>A list the callers count, clear and index (axes, constant lines, series).</summary>
    public class NChartElementCollection : IEnumerable
    {
        protected readonly List<object> Items = new List<object>();
        internal NChart Chart;
        public int Count { get { return Items.Count; } }
        public void Clear() { Items.Clear(); }
        public void RemoveAt(int index) { Items.RemoveAt(index); }
        public IEnumerator GetEnumerator() { return Items.ToList().GetEnumerator(); }
    }

    // ---------------------------------------------------------------- data

    /// <summary>The values of a series along one dimension.</summary>
    public class NDataSeries<T> : IEnumerable
    {
        private readonly List<T> items = new List<T>();
        public int Count { get { return items.Count; } }
        public int Capacity { get { return items.Capacity; } set { items.Capacity = Math.Max(value, items.Count); } }
        public T this[int index] { get { return items[index]; } set { items[index] = value; } }
        public void Add(T value) { items.Add(value); }
        public void Clear() { items.Clear(); }
        public void RemoveAt(int index) { items.RemoveAt(index); }
        public double GetDoubleValue(int index) { return Convert.ToDouble(items[index]); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class NDataPoint
    {
        public NDataPoint(double x, double y) { X = x; Y = y; }
        public double X, Y;
    }

    /// <summary>The heights of a grid surface, GridSizeX by GridSizeZ.</summary>
    public class NGridSurfaceData
    {
        private double[,] values = new double[0, 0];
        public int GridSizeX { get { return values.GetLength(0); } }
        public int GridSizeZ { get { return values.GetLength(1); } }
        public void SetGridSize(int sizeX, int sizeZ) { values = new double[sizeX, sizeZ]; }
        public void SetValue(int x, int z, double value) { values[x, z] = value; }
        public double GetDoubleValue(int x, int z) { return values[x, z]; }
    }

    public class NDataLabelStyle
    {
        public bool Visible { get; set; }
    }

    // ---------------------------------------------------------------- series

    public abstract class NSeriesBase
    {
        protected NSeriesBase()
        {
            Visible = true;
            DataLabelStyle = new NDataLabelStyle();
            BorderStyle = new NStrokeStyle();
            DisplayAxes = new HashSet<int> { (int)StandardAxis.PrimaryX, (int)StandardAxis.PrimaryY, (int)StandardAxis.Depth };
        }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public NDataLabelStyle DataLabelStyle { get; private set; }
        /// <summary>Styles of single data points' labels.</summary>
        public List<NDataLabelStyle> DataLabelStyles { get; } = new List<NDataLabelStyle>();
        public NStrokeStyle BorderStyle { get; set; }
        public NFillStyle FillStyle { get; set; }
        internal readonly HashSet<int> DisplayAxes;

        /// <summary>Shows the series on the axis with that id, or takes it off.</summary>
        public void DisplayOnAxis(int axisId, bool display)
        {
            if (display) DisplayAxes.Add(axisId); else DisplayAxes.Remove(axisId);
        }

        internal Color LegendColor
        {
            get { return (FillStyle as NColorFillStyle)?.Color ?? BorderStyle.Color; }
        }

        /// <summary>The vertical axis the series is drawn on.</summary>
        internal NAxis YAxis(NChart chart)
        {
            foreach (NAxis a in chart.Axes)
                if (a.Orientation == AxisOrientation.Vertical && DisplayAxes.Contains(a.AxisId)) return a;
            return chart.Axis(StandardAxis.PrimaryY);
        }
    }

    /// <summary>A series of points with a value each and, if UseXValues, an X value each.</summary>
    public abstract class NXYSeries : NSeriesBase
    {
        protected NXYSeries()
        {
            Values = new NDataSeries<double>();
            XValues = new NDataSeries<double>();
        }
        public NDataSeries<double> Values { get; private set; }
        public NDataSeries<double> XValues { get; private set; }
        public bool UseXValues { get; set; }

        public void AddDataPoint(NDataPoint point)
        {
            Values.Add(point.Y);
            XValues.Add(point.X);
        }

        public int GetDataPointCount() { return Values.Count; }

        /// <summary>Puts the point at index, replacing the one there or, at the end, adding it.</summary>
        public void StoreDataPoint(int index, NDataPoint point)
        {
            if (index >= Values.Count) { AddDataPoint(point); return; }
            Values[index] = point.Y;
            XValues[index] = point.X;
        }

        public void RemoveDataPointAt(int index)
        {
            Values.RemoveAt(index);
            if (index < XValues.Count) XValues.RemoveAt(index);
        }

        /// <summary>The values where the line between the points crosses x.</summary>
        public List<double> IntersectWithXValue(double x)
        {
            var result = new List<double>();
            for (int i = 0; i + 1 < GetDataPointCount(); i++)
            {
                double x0 = X(i), x1 = X(i + 1);
                if ((x < Math.Min(x0, x1)) || (x > Math.Max(x0, x1))) continue;
                result.Add(x1 == x0 ? Values[i] : Values[i] + (Values[i + 1] - Values[i]) * (x - x0) / (x1 - x0));
            }
            return result;
        }

        internal double X(int i) { return UseXValues && i < XValues.Count ? XValues[i] : i; }
    }

    public class NLineSeries : NXYSeries
    {
        public MultiLineMode MultiLineMode { get; set; }
        public LineSegmentShape LineSegmentShape { get; set; }
    }

    public class NAreaSeries : NXYSeries
    {
        public NAreaSeries() { FillStyle = new NColorFillStyle(Color.FromArgb(80, Color.SteelBlue)); }
    }

    /// <summary>A surface over a grid of X and Z values.</summary>
    public class NGridSurfaceSeries : NSeriesBase
    {
        public NGridSurfaceSeries()
        {
            Data = new NGridSurfaceData();
            XValues = new NDataSeries<double>();
            ZValues = new NDataSeries<double>();
        }
        public NGridSurfaceData Data { get; private set; }
        public NDataSeries<double> XValues { get; private set; }
        public NDataSeries<double> ZValues { get; private set; }

        internal double X(int i) { return i < XValues.Count ? XValues[i] : i; }
        internal double Z(int i) { return i < ZValues.Count ? ZValues[i] : i; }
    }

    public class NSeriesCollection : NChartElementCollection
    {
        public NSeriesBase this[int index] { get { return (NSeriesBase)Items[index]; } }

        public NSeriesBase Add(SeriesType type)
        {
            NSeriesBase s;
            switch (type)
            {
                case SeriesType.Area: s = new NAreaSeries(); break;
                case SeriesType.GridSurface: s = new NGridSurfaceSeries(); break;
                default: s = new NLineSeries(); break;
            }
            return Add(s);
        }

        public NSeriesBase Add(NSeriesBase series)
        {
            Items.Add(series);
            return series;
        }
    }

    // ---------------------------------------------------------------- axes

    /// <summary>The part of the scale an axis shows.</summary>
    public abstract class NAxisView
    {
        /// <summary>The range shown when the series span dataRange.</summary>
        public abstract NRange1DD GetViewRange(NRange1DD dataRange, bool inflate);
    }

    /// <summary>Shows the range the series span.</summary>
    public class NContentAxisView : NAxisView
    {
        public override NRange1DD GetViewRange(NRange1DD dataRange, bool inflate) { return dataRange; }
    }

    /// <summary>Shows a given range; an end that is not fixed follows the series (027 passes Not automatic).</summary>
    public class NRangeAxisView : NAxisView
    {
        private readonly NRange1DD range;
        private readonly bool fixedBegin, fixedEnd;
        public NRangeAxisView(NRange1DD range, bool fixedBegin, bool fixedEnd) { this.range = range; this.fixedBegin = fixedBegin; this.fixedEnd = fixedEnd; }
        public override NRange1DD GetViewRange(NRange1DD dataRange, bool inflate)
        {
            return new NRange1DD(fixedBegin ? range.Begin : dataRange.Begin, fixedEnd ? range.End : dataRange.End);
        }
    }

    public class NScaleLabelAngle
    {
        public NScaleLabelAngle(float angle) { Angle = angle; }
        public float Angle { get; private set; }
    }

    public class NScaleLabelStyle
    {
        public NScaleLabelStyle() { TextStyle = new NTextStyle(); }
        public NTextStyle TextStyle { get; set; }
        public NScaleLabelAngle Angle { get; set; }
        public NLength Offset { get; set; }
    }

    public class NScaleTitle : NScaleLabelStyle
    {
        public string Text { get; set; }
        public HorzAlign RulerAlignment { get; set; }
        public NLength RulerOffset { get; set; }
    }

    public class NScaleGridStyle
    {
        internal readonly HashSet<ChartWallType> Walls = new HashSet<ChartWallType>();
        public void SetShowAtWall(ChartWallType wall, bool show) { if (show) Walls.Add(wall); else Walls.Remove(wall); }
    }

    public class NRulerStyle
    {
        public NRulerStyle() { BorderStyle = new NStrokeStyle(); }
        public NStrokeStyle BorderStyle { get; set; }
    }

    public class NTickStyle
    {
        public NTickStyle() { LineStyle = new NStrokeStyle(); }
        public NStrokeStyle LineStyle { get; set; }
    }

    /// <summary>How an axis draws its scale: ruler, ticks, labels and title.</summary>
    public abstract class NScaleConfigurator
    {
        protected NScaleConfigurator()
        {
            LabelStyle = new NScaleLabelStyle();
            Title = new NScaleTitle();
            MajorGridStyle = new NScaleGridStyle();
            RulerStyle = new NRulerStyle();
            OuterMajorTickStyle = new NTickStyle();
            InnerMajorTickStyle = new NTickStyle();
        }
        public NScaleLabelStyle LabelStyle { get; set; }
        public NScaleTitle Title { get; set; }
        public NScaleGridStyle MajorGridStyle { get; set; }
        public NRulerStyle RulerStyle { get; set; }
        public NTickStyle OuterMajorTickStyle { get; set; }
        public NTickStyle InnerMajorTickStyle { get; set; }
    }

    public class NLinearScaleConfigurator : NScaleConfigurator { }

    /// <summary>Where an axis sits: its side and the part of the side, in percent.</summary>
    public class NAxisAnchor
    {
        public float BeginPercent { get; set; }
        public float EndPercent { get; set; }
    }

    public class NDockAxisAnchor : NAxisAnchor
    {
        public NDockAxisAnchor(AxisDockZone zone) : this(zone, false) { }
        public NDockAxisAnchor(AxisDockZone zone, bool allowLabelsToExceedAxis) { Zone = zone; BeginPercent = 0; EndPercent = 100; }
        public AxisDockZone Zone { get; private set; }
        public NLength BeforeSpace { get; set; }
        public NLength AfterSpace { get; set; }
    }

    public class NAxisScrollBar
    {
        public bool Visible { get; set; }
    }

    /// <summary>A line across the chart at a value of an axis.</summary>
    public class NAxisMarker
    {
        public NAxisMarker() { Visible = true; StrokeStyle = new NStrokeStyle(); }
        public bool Visible { get; set; }
        public NStrokeStyle StrokeStyle { get; set; }
        public NFillStyle FillStyle { get; set; }
    }

    public class NValueAxisMarker : NAxisMarker
    {
        public double Value { get; set; }
    }

    public class NAxisConstLine : NValueAxisMarker { }

    public class NAxisConstLineCollection : NChartElementCollection
    {
        public NAxisConstLine this[int index] { get { return (NAxisConstLine)Items[index]; } }
        public NAxisConstLine Add()
        {
            var line = new NAxisConstLine();
            Items.Add(line);
            return line;
        }
    }

    public class NAxis
    {
        internal NAxis(NChart chart, int id, AxisOrientation orientation, AxisDockZone zone)
        {
            Chart = chart;
            AxisId = id;
            Orientation = orientation;
            Visible = true;
            View = new NContentAxisView();
            ConstLines = new NAxisConstLineCollection();
            ScrollBar = new NAxisScrollBar();
            ScaleConfigurator = new NLinearScaleConfigurator();
            Anchor = new NDockAxisAnchor(zone);
        }
        internal readonly NChart Chart;
        public int AxisId { get; private set; }
        public AxisOrientation Orientation { get; private set; }
        public bool Visible { get; set; }
        public NAxisView View { get; set; }
        public NAxisConstLineCollection ConstLines { get; private set; }
        public NAxisScrollBar ScrollBar { get; private set; }
        public NScaleConfigurator ScaleConfigurator { get; set; }
        public NAxisAnchor Anchor { get; set; }

        /// <summary>The range the axis shows now.</summary>
        public NRange1DD ViewRange
        {
            get
            {
                NRange1DD r = View.GetViewRange(Chart.DataRange(this), false);
                if (r.End == r.Begin) r = new NRange1DD(r.Begin - 1, r.End + 1);
                return r;
            }
        }

        /// <summary>A scale value as a distance along the axis in the chart's model (0 at the start of the view).</summary>
        public double TransformScaleToModel(bool clampToRuler, double value)
        {
            NRange1DD r = ViewRange;
            double f = (value - r.Begin) / (r.End - r.Begin);
            if (clampToRuler) f = Math.Max(0, Math.Min(1, f));
            return f * Chart.ModelLength(this);
        }

        /// <summary>The other way round.</summary>
        public double TransformModelToScale(double model, bool clampToRuler)
        {
            NRange1DD r = ViewRange;
            return r.Begin + model / Chart.ModelLength(this) * (r.End - r.Begin);
        }
    }

    public class NCartesianAxis : NAxis
    {
        internal NCartesianAxis(NChart chart, int id, AxisOrientation orientation, AxisDockZone zone) : base(chart, id, orientation, zone) { }
    }

    public class NAxisCollection : NChartElementCollection
    {
        public NAxis this[int index] { get { return (NAxis)Items[index]; } }
        internal void Add(NAxis axis) { Items.Add(axis); }

        public NAxis AddCustomAxis(AxisOrientation orientation, AxisDockZone zone)
        {
            int id = Items.Cast<NAxis>().Max(a => a.AxisId) + 1;
            var axis = new NCartesianAxis(Chart, id, orientation, zone);
            Items.Add(axis);
            return axis;
        }

        internal NAxis ById(int id) { return Items.Cast<NAxis>().FirstOrDefault(a => a.AxisId == id); }
    }
}
