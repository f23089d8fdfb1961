// Stand-in for the LightningChart chart library (no registry serves it): the XY view with its axes, Y-axis segments,
// series, bands, constant lines, cursors, annotations and event markers; written from the callers' code.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.EventMarkers;
using Arction.WinForms.Charting.Titles;

namespace Arction.WinForms.Charting.Views.ViewXY
{
    /// <summary>A list of chart items: what is added belongs to the view and is drawn with it.</summary>
    public class ItemList<T> : Collection<T> where T : class
    {
        readonly ViewXY owner;
        internal ItemList(ViewXY owner) { this.owner = owner; }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            if (item is MouseObject m) m.Owner = owner;
            if (item is SeriesBaseXY s) s.Title.Owner = owner;
            owner.Changed();
        }

        protected override void SetItem(int index, T item)
        {
            base.SetItem(index, item);
            if (item is MouseObject m) m.Owner = owner;
            owner.Changed();
        }

        protected override void RemoveItem(int index) { base.RemoveItem(index); if (this == (object)owner.YAxes) owner.YAxisRemoved(index); owner.Changed(); }
        protected override void ClearItems() { base.ClearItems(); owner.Changed(); }
    }

    public class PositionChangedEventArgs : EventArgs
    {
        public double NewValue { get; }
        public bool CancelRendering { get; set; }
        public PositionChangedEventArgs(double newValue) { NewValue = newValue; }
    }

    public class ZoomedXYEventArgs : EventArgs
    {
        public IList<AxisX> XAxes { get; }
        public IList<AxisY> YAxes { get; }
        public ZoomedXYEventArgs(IList<AxisX> xAxes, IList<AxisY> yAxes) { XAxes = xAxes; YAxes = yAxes; }
    }

    /// <summary>A vertical cursor at ValueAtXAxis; the mouse drags it and it marks where it crosses the series.</summary>
    public class LineSeriesCursor : MouseItemBase
    {
        double value;

        public delegate void PositionChangedEventHandler(object sender, PositionChangedEventArgs e);
        public event PositionChangedEventHandler PositionChanged;

        public LineStyle LineStyle { get; } = new LineStyle { Color = Color.Red, Width = 1 };
        public PointShapeStyle TrackPoint { get; } = new PointShapeStyle { Shape = Shape.Circle, Width = 7, Height = 7 };
        public bool SnapToPoints { get; set; }
        public bool MoveByMouse { get; set; } = true;
        public int AssignXAxisIndex { get; set; }

        public LineSeriesCursor() { }

        public LineSeriesCursor(ViewXY owner, AxisX axisX)
        {
            Owner = owner;
            if (owner != null) AssignXAxisIndex = Math.Max(0, owner.XAxes.IndexOf(axisX));
        }

        /// <summary>The cursor's X; a new value, from code or from the mouse, is told to PositionChanged.</summary>
        public double ValueAtXAxis
        {
            get { return value; }
            set
            {
                if (this.value == value) return;
                this.value = value;
                PositionChanged?.Invoke(this, new PositionChangedEventArgs(value));
                Changed();
            }
        }
    }

    /// <summary>One band of the graph's height that holds the Y axes whose SegmentIndex names it.</summary>
    public class YAxisSegment
    {
        public YAxisSegment() { }
        public YAxisSegment(AxisLayout owner) { }
        /// <summary>The segment's share of the graph height, relative to the other segments.</summary>
        public double Height { get; set; } = 1;
    }

    public class AxisLayout
    {
        readonly ViewXY owner;
        internal AxisLayout(ViewXY owner) { this.owner = owner; Segments = new List<YAxisSegment>(); }

        public bool AutoAdjustMargins { get; set; } = true;
        public YAxesLayout YAxesLayout { get; set; } = YAxesLayout.Layered;
        public int SegmentsGap { get; set; } = 10;
        public YAxisAutoPlacement YAxisAutoPlacement { get; set; } = YAxisAutoPlacement.AllLeft;
        public XAxisAutoPlacement XAxisAutoPlacement { get; set; } = XAxisAutoPlacement.AllBottom;
        public List<YAxisSegment> Segments { get; }
    }

    public class ZoomPanOptions
    {
        public MouseButtonAction LeftMouseButtonAction { get; set; } = MouseButtonAction.Zoom;
        public MouseButtonAction RightMouseButtonAction { get; set; } = MouseButtonAction.Pan;
        public RightToLeftZoomActionXY RightToLeftZoomAction { get; set; } = RightToLeftZoomActionXY.ZoomOut;
        public MouseWheelZooming MouseWheelZooming { get; set; } = MouseWheelZooming.Horizontal;
        public RectangleZoomDirection RectangleZoomDirection { get; set; } = RectangleZoomDirection.Both;
    }

    public class LegendBoxXY : MouseObject { }

    /// <summary>Pixel tops and bottoms of the Y-axis segments, as last laid out.</summary>
    public class GraphSegmentInfo
    {
        public float[] SegmentTops;
        public float[] SegmentBottoms;
    }

    public class ViewXY
    {
        internal readonly LightningChartUltimate Chart;
        Padding margins = new Padding(70, 30, 20, 40);

        public delegate void ZoomedEventHandler(object sender, ZoomedXYEventArgs e);
        public event ZoomedEventHandler Zoomed;

        internal ViewXY(LightningChartUltimate chart)
        {
            Chart = chart;
            XAxes = new ItemList<AxisX>(this);
            YAxes = new ItemList<AxisY>(this);
            PointLineSeries = new ItemList<PointLineSeries>(this);
            FreeformPointLineSeries = new ItemList<FreeformPointLineSeries>(this);
            AreaSeries = new ItemList<AreaSeries>(this);
            Bands = new ItemList<Band>(this);
            ConstantLines = new ItemList<ConstantLine>(this);
            LineSeriesCursors = new ItemList<LineSeriesCursor>(this);
            Annotations = new ItemList<AnnotationXY>(this);
            ChartEventMarkers = new ItemList<ChartEventMarker>(this);
            LegendBoxes = new ItemList<LegendBoxXY>(this);
            SampleDataSeries = new ItemList<PointLineSeries>(this);
            AxisLayout = new AxisLayout(this);
            XAxes.Add(new AxisX(this));
            YAxes.Add(new AxisY(this));
            LegendBoxes.Add(new LegendBoxXY());
        }

        public ItemList<AxisX> XAxes { get; }
        public ItemList<AxisY> YAxes { get; }
        public ItemList<PointLineSeries> PointLineSeries { get; }
        public ItemList<FreeformPointLineSeries> FreeformPointLineSeries { get; }
        public ItemList<AreaSeries> AreaSeries { get; }
        public ItemList<Band> Bands { get; }
        public ItemList<ConstantLine> ConstantLines { get; }
        public ItemList<LineSeriesCursor> LineSeriesCursors { get; }
        public ItemList<AnnotationXY> Annotations { get; }
        public ItemList<ChartEventMarker> ChartEventMarkers { get; }
        public ItemList<LegendBoxXY> LegendBoxes { get; }
        public ItemList<PointLineSeries> SampleDataSeries { get; }
        public AxisLayout AxisLayout { get; }
        public ZoomPanOptions ZoomPanOptions { get; } = new ZoomPanOptions();
        public Fill GraphBackground { get; } = new Fill { Color = Color.FromArgb(20, 20, 30), GradientColor = Color.FromArgb(20, 20, 30) };
        public bool DropOldEventMarkers { get; set; }
        public bool DropOldSeriesData { get; set; }

        /// <summary>Space between the control's edges and the graph area.</summary>
        public Padding Margins
        {
            get { return margins; }
            set { margins = value; Changed(); }
        }

        internal void Changed() { if (Chart != null) Chart.ItemChanged(); }

        /// <summary>The items on the Y axes after a removed one keep their axis: their indexes move down by one.</summary>
        internal void YAxisRemoved(int index)
        {
            foreach (IEnumerable<SeriesBaseXY> list in new IEnumerable<SeriesBaseXY>[] { PointLineSeries, FreeformPointLineSeries, AreaSeries, Bands, ConstantLines, SampleDataSeries })
                foreach (SeriesBaseXY s in list) if (s.AssignYAxisIndex > index) s.AssignYAxisIndex--;
            foreach (AnnotationXY a in Annotations) if (a.AssignYAxisIndex > index) a.AssignYAxisIndex--;
        }

        public List<AxisY> GetYAxesInSegment(int segmentIndex)
        {
            List<AxisY> list = new List<AxisY>();
            foreach (AxisY y in YAxes) if (y.SegmentIndex == segmentIndex) list.Add(y);
            return list;
        }

        /// <summary>The graph area (the control less its margins).</summary>
        public Rectangle GetMarginsRect()
        {
            return Chart == null ? Rectangle.Empty : Chart.GraphRectangle();
        }

        public GraphSegmentInfo GetGraphSegmentInfo()
        {
            RectangleF[] seg = SegmentRectangles(GetMarginsRect());
            GraphSegmentInfo info = new GraphSegmentInfo { SegmentTops = new float[seg.Length], SegmentBottoms = new float[seg.Length] };
            for (int i = 0; i < seg.Length; i++)
            {
                info.SegmentTops[i] = seg[i].Top;
                info.SegmentBottoms[i] = seg[i].Bottom;
            }
            return info;
        }

        /// <summary>The pixel band of each Y-axis segment: shares of the graph height, SegmentsGap apart.</summary>
        internal RectangleF[] SegmentRectangles(Rectangle graph)
        {
            List<YAxisSegment> segs = AxisLayout.Segments;
            if (AxisLayout.YAxesLayout != YAxesLayout.Segmented || segs.Count == 0) return new RectangleF[] { graph };
            double total = 0;
            foreach (YAxisSegment s in segs) total += Math.Max(0, s.Height);
            if (total <= 0) total = 1;
            float usable = Math.Max(0, graph.Height - AxisLayout.SegmentsGap * (segs.Count - 1));
            RectangleF[] r = new RectangleF[segs.Count];
            float top = graph.Top;
            for (int i = 0; i < segs.Count; i++)
            {
                float h = (float)(usable * Math.Max(0, segs[i].Height) / total);
                r[i] = new RectangleF(graph.Left, top, graph.Width, h);
                top += h + AxisLayout.SegmentsGap;
            }
            return r;
        }

        internal void RaiseZoomed() { Zoomed?.Invoke(this, new ZoomedXYEventArgs(XAxes, YAxes)); }
    }
}
