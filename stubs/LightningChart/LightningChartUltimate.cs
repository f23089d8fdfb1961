// Stand-in for the LightningChart chart library (no registry serves it): the chart control. It draws with GDI+ what its
// callers add to its XY view (axes with ranges and titles, Y-axis segments, line and area series, bands, constant lines,
// cursors, event markers, titles and annotations) and turns the mouse into cursor, band, marker and constant-line drags,
// rectangle and wheel zoom and panning, raising the events its callers handle. Written from the callers' code.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.EventMarkers;
using Arction.WinForms.Charting.Titles;
using Arction.WinForms.Charting.Views.ViewXY;

namespace Arction.WinForms.Charting
{
    public class LightningChartUltimate : Control
    {
        enum DragKind { None, Cursor, BandMove, BandBegin, BandEnd, Marker, ConstantLine, ZoomRectangle, Pan }

        int updateDepth;
        DragKind drag;
        MouseItemBase dragItem;
        Point dragStart, dragLast;
        MouseButtons dragButton;
        bool dragMoved;
        readonly List<MouseItemBase> hovered = new List<MouseItemBase>();
        readonly Dictionary<TitleBase, RectangleF> titleBounds = new Dictionary<TitleBase, RectangleF>();

        public delegate void BeforeRenderingEventHandler(object sender, BeforeRenderingEventArgs e);
        public event BeforeRenderingEventHandler BeforeRendering;

        public LightningChartUltimate()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            ViewXY = new ViewXY(this);
            Size = new Size(400, 300);
        }

        /// <summary>The chart library's deployment key: this stand-in takes it and does nothing with it.</summary>
        public static void SetDeploymentKey(string key) { }

        public ViewXY ViewXY { get; }
        public ChartTitle Title { get; } = new ChartTitle { Text = "", Font = new Font(FontFamily.GenericSansSerif, 11f, FontStyle.Bold) };
        public Fill Background { get; } = new Fill { Color = Color.FromArgb(40, 44, 52), GradientColor = Color.FromArgb(40, 44, 52) };
        public RenderOptions RenderOptions { get; } = new RenderOptions();
        public object ChartManager { get; set; }

        public void BeginUpdate() { updateDepth++; }

        public void EndUpdate()
        {
            if (updateDepth > 0) updateDepth--;
            if (updateDepth == 0) Invalidate();
        }

        public void FullRepaint() { Invalidate(); }

        internal void ItemChanged() { if (updateDepth == 0) Invalidate(); }

        /// <summary>Writes the chart as a picture; the file name's extension gives the format.</summary>
        public bool SaveToFile(string fileName)
        {
            using (Bitmap bmp = RenderBitmap(Math.Max(1, Width), Math.Max(1, Height)))
            {
                ImageFormat format = ImageFormat.Png;
                switch (Path.GetExtension(fileName).ToLowerInvariant())
                {
                    case ".jpg": case ".jpeg": format = ImageFormat.Jpeg; break;
                    case ".bmp": format = ImageFormat.Bmp; break;
                    case ".gif": format = ImageFormat.Gif; break;
                    case ".tif": case ".tiff": format = ImageFormat.Tiff; break;
                    case ".emf": format = ImageFormat.Emf; break;
                }
                bmp.Save(fileName, format);
            }
            return true;
        }

        /// <summary>Writes the chart drawn at the given size into the stream as a PNG picture.</summary>
        public bool SaveToStream(Stream stream, int width, int height)
        {
            using (Bitmap bmp = RenderBitmap(Math.Max(1, width), Math.Max(1, height))) bmp.Save(stream, ImageFormat.Png);
            return true;
        }

        /// <summary>Shows the print preview of the chart, one page with the chart's picture.</summary>
        public void PrintPreview(string header, string footer, bool landscape)
        {
            Bitmap bmp = RenderBitmap(Math.Max(1, Width), Math.Max(1, Height));
            using (var doc = new System.Drawing.Printing.PrintDocument())
            using (var dlg = new PrintPreviewDialog { Document = doc })
            {
                doc.DefaultPageSettings.Landscape = landscape;
                doc.PrintPage += (s, e) =>
                {
                    Rectangle m = e.MarginBounds;
                    float y = m.Top;
                    if (!string.IsNullOrEmpty(header)) { e.Graphics.DrawString(header, Font, Brushes.Black, m.Left, y); y += Font.Height * 2; }
                    float scale = Math.Min(m.Width / (float)bmp.Width, (m.Bottom - y - Font.Height * 2) / bmp.Height);
                    e.Graphics.DrawImage(bmp, m.Left, y, bmp.Width * scale, bmp.Height * scale);
                    if (!string.IsNullOrEmpty(footer)) e.Graphics.DrawString(footer, Font, Brushes.Black, m.Left, m.Bottom - Font.Height);
                };
                dlg.ShowDialog(FindForm());
            }
            bmp.Dispose();
        }

        Bitmap RenderBitmap(int width, int height)
        {
            Bitmap bmp = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bmp)) Render(g, new Rectangle(0, 0, width, height));
            return bmp;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            BeforeRendering?.Invoke(this, new BeforeRenderingEventArgs(Width, Height));
            Render(e.Graphics, ClientRectangle);
            if (drag == DragKind.ZoomRectangle)
            {
                Rectangle r = Rectangle.FromLTRB(Math.Min(dragStart.X, dragLast.X), Math.Min(dragStart.Y, dragLast.Y), Math.Max(dragStart.X, dragLast.X), Math.Max(dragStart.Y, dragLast.Y));
                using (Pen p = new Pen(Color.White) { DashStyle = DashStyle.Dash }) e.Graphics.DrawRectangle(p, r);
            }
        }

        // ---------------------------------------------------------------- layout

        /// <summary>The graph area inside the given bounds: the view's margins, or margins fitted to the Y axes.</summary>
        internal Rectangle GraphRectangle() { return GraphRectangle(ClientRectangle); }

        Rectangle GraphRectangle(Rectangle bounds)
        {
            Padding m = ViewXY.Margins;
            if (ViewXY.AxisLayout.AutoAdjustMargins)
            {
                int axes = 1;
                for (int s = 0; s < Math.Max(1, ViewXY.AxisLayout.Segments.Count); s++)
                {
                    int n = 0;
                    foreach (AxisY y in ViewXY.GetYAxesInSegment(s)) if (y.Visible) n++;
                    axes = Math.Max(axes, n);
                }
                m = new Padding(10 + 55 * axes, Title.Visible && Title.Text != "" ? 30 : 12, 20, 40);
            }
            return Rectangle.FromLTRB(bounds.Left + m.Left, bounds.Top + m.Top, Math.Max(bounds.Left + m.Left + 1, bounds.Right - m.Right), Math.Max(bounds.Top + m.Top + 1, bounds.Bottom - m.Bottom));
        }

        /// <summary>Gives each axis its pixel span: X across the graph, each Y axis up its segment.</summary>
        RectangleF[] LayoutAxes(Rectangle graph)
        {
            RectangleF[] segments = ViewXY.SegmentRectangles(graph);
            foreach (AxisX x in ViewXY.XAxes) { x.PixelStart = graph.Left; x.PixelEnd = graph.Right; }
            foreach (AxisY y in ViewXY.YAxes)
            {
                RectangleF seg = segments[SegmentOf(y, segments.Length)];
                y.PixelStart = seg.Bottom;
                y.PixelEnd = seg.Top;
            }
            return segments;
        }

        static int SegmentOf(AxisY y, int count) { return Math.Max(0, Math.Min(count - 1, y.SegmentIndex)); }

        AxisX XAxisOf(int index) { return ViewXY.XAxes.Count == 0 ? null : ViewXY.XAxes[Math.Max(0, Math.Min(ViewXY.XAxes.Count - 1, index))]; }
        AxisY YAxisOf(int index) { return index >= 0 && index < ViewXY.YAxes.Count ? ViewXY.YAxes[index] : null; }

        // ---------------------------------------------------------------- drawing

        void Render(Graphics g, Rectangle bounds)
        {
            g.SmoothingMode = RenderOptions.LineAAType2D == LineAntiAliasingType.None ? SmoothingMode.None : SmoothingMode.AntiAlias;
            Background.FillRectangle(g, bounds);
            Rectangle graph = GraphRectangle(bounds);
            RectangleF[] segments = LayoutAxes(graph);
            ViewXY.GraphBackground.FillRectangle(g, graph);
            DrawGrid(g, graph);

            GraphicsState state = g.Save();
            g.SetClip(graph);
            foreach (Band b in ViewXY.Bands) DrawBand(g, b, graph);
            foreach (AreaSeries s in ViewXY.AreaSeries) DrawSeries(g, s, graph, segments);
            foreach (PointLineSeries s in ViewXY.PointLineSeries) DrawSeries(g, s, graph, segments);
            foreach (FreeformPointLineSeries s in ViewXY.FreeformPointLineSeries) DrawSeries(g, s, graph, segments);
            foreach (ConstantLine c in ViewXY.ConstantLines) DrawConstantLine(g, c, graph);
            foreach (LineSeriesCursor c in ViewXY.LineSeriesCursors) DrawCursor(g, c, graph);
            g.Restore(state);

            using (Pen border = new Pen(Color.FromArgb(120, 128, 128, 128))) g.DrawRectangle(border, graph);
            foreach (AxisX x in ViewXY.XAxes) DrawXAxis(g, x, graph);
            foreach (AxisY y in ViewXY.YAxes) DrawYAxis(g, y, graph);
            foreach (ChartEventMarker m in ViewXY.ChartEventMarkers) DrawMarker(g, m, graph);
            titleBounds.Clear();
            DrawSeriesTitles(g, ViewXY.PointLineSeries, graph, segments);
            DrawSeriesTitles(g, ViewXY.AreaSeries, graph, segments);
            foreach (AnnotationXY a in ViewXY.Annotations) DrawAnnotation(g, a, graph);
            if (Title.Visible && Title.Text != "")
                using (Brush b = new SolidBrush(Title.Color))
                {
                    SizeF sz = g.MeasureString(Title.Text, Title.Font);
                    g.DrawString(Title.Text, Title.Font, b, bounds.Left + (bounds.Width - sz.Width) / 2, bounds.Top + 4);
                }
        }

        void DrawGrid(Graphics g, Rectangle graph)
        {
            AxisX x = XAxisOf(0);
            if (x != null && x.MajorGrid.Visible)
                using (Pen p = GridPen(x.MajorGrid))
                    foreach (double v in Ticks(x, Math.Max(2, graph.Width / 80)))
                    {
                        float px = x.ValueToCoord(v);
                        g.DrawLine(p, px, graph.Top, px, graph.Bottom);
                    }
            HashSet<int> done = new HashSet<int>();
            foreach (AxisY y in ViewXY.YAxes)
            {
                if (!y.Visible || !y.MajorGrid.Visible || !done.Add(y.SegmentIndex)) continue;
                using (Pen p = GridPen(y.MajorGrid))
                    foreach (double v in Ticks(y, YDivisions(y)))
                    {
                        float py = y.ValueToCoord(v);
                        g.DrawLine(p, graph.Left, py, graph.Right, py);
                    }
            }
        }

        static Pen GridPen(GridOptions o)
        {
            Pen p = new Pen(o.Color, Math.Max(1, o.Width));
            if (o.Pattern == LinePattern.Dot || o.Pattern == LinePattern.SmallDot) p.DashStyle = DashStyle.Dot;
            else if (o.Pattern == LinePattern.Dash) p.DashStyle = DashStyle.Dash;
            return p;
        }

        static int YDivisions(AxisY y)
        {
            float h = Math.Abs(y.PixelStart - y.PixelEnd);
            return Math.Max(1, Math.Min((int)(h / 25), (int)(100 / Math.Max(1, y.AutoDivSeparationPercent))));
        }

        static List<double> Ticks(AxisBase a, int divisions)
        {
            List<double> list = new List<double>();
            double step = a.DivisionStep(divisions);
            double lo = Math.Min(a.Minimum, a.Maximum), hi = Math.Max(a.Minimum, a.Maximum);
            if (step <= 0 || (hi - lo) / step > 1000) return list;
            for (double v = Math.Ceiling(lo / step) * step; v <= hi + step * 1e-9; v += step) list.Add(Math.Abs(v) < step * 1e-9 ? 0 : v);
            return list;
        }

        void DrawXAxis(Graphics g, AxisX x, Rectangle graph)
        {
            if (!x.Visible) return;
            float y0 = ViewXY.AxisLayout.XAxisAutoPlacement == XAxisAutoPlacement.AllTop ? graph.Top : graph.Bottom;
            int dir = ViewXY.AxisLayout.XAxisAutoPlacement == XAxisAutoPlacement.AllTop ? -1 : 1;
            using (Pen p = new Pen(x.AxisColor)) g.DrawLine(p, graph.Left, y0, graph.Right, y0);
            double step = x.DivisionStep(Math.Max(2, graph.Width / 80));
            using (Pen tick = new Pen(x.MajorDivTickStyle.Color))
            using (Brush b = new SolidBrush(x.LabelsColor))
                foreach (double v in Ticks(x, Math.Max(2, graph.Width / 80)))
                {
                    float px = x.ValueToCoord(v);
                    if (x.MajorDivTickStyle.Visible) g.DrawLine(tick, px, y0, px, y0 + dir * x.MajorDivTickStyle.Length);
                    if (!x.LabelsVisible) continue;
                    string s = x.FormatValue(v, step);
                    SizeF sz = g.MeasureString(s, x.LabelsFont);
                    g.DrawString(s, x.LabelsFont, b, px - sz.Width / 2, dir > 0 ? y0 + 6 : y0 - 6 - sz.Height);
                }
            string title = x.Title.Visible ? x.Title.Text : "";
            if (x.Units.Visible && x.Units.Text != "") title = (title + " [" + x.Units.Text + "]").Trim();
            if (title != "")
                using (Brush b = new SolidBrush(x.Title.Color))
                {
                    SizeF sz = g.MeasureString(title, x.Title.Font);
                    g.DrawString(title, x.Title.Font, b, graph.Left + (graph.Width - sz.Width) / 2, dir > 0 ? y0 + 6 + x.LabelsFont.Height : y0 - 6 - x.LabelsFont.Height - sz.Height);
                }
        }

        void DrawYAxis(Graphics g, AxisY y, Rectangle graph)
        {
            if (!y.Visible) return;
            float x0 = graph.Left + y.PositionOffset;
            float top = Math.Min(y.PixelStart, y.PixelEnd), bottom = Math.Max(y.PixelStart, y.PixelEnd);
            if (y.AxisColor.A > 0) using (Pen p = new Pen(y.AxisColor, 2)) g.DrawLine(p, x0, top, x0, bottom);
            double step = y.DivisionStep(YDivisions(y));
            float labelsExtent = 0;
            using (Pen tick = new Pen(y.MajorDivTickStyle.Color))
            using (Brush b = new SolidBrush(y.LabelsColor))
                foreach (double v in Ticks(y, YDivisions(y)))
                {
                    float py = y.ValueToCoord(v);
                    if (y.MajorDivTickStyle.Visible) g.DrawLine(tick, x0, py, x0 - y.MajorDivTickStyle.Length, py);
                    if (!y.LabelsVisible) continue;
                    string s = y.FormatValue(v, step);
                    SizeF sz = g.MeasureString(s, y.LabelsFont);
                    labelsExtent = Math.Max(labelsExtent, Math.Abs(y.LabelsAngle) == 90 ? sz.Height : sz.Width);
                    if (Math.Abs(y.LabelsAngle) == 90)
                    {
                        GraphicsState st = g.Save();
                        g.TranslateTransform(x0 - 4 - sz.Height, py);
                        g.RotateTransform(-90);
                        g.DrawString(s, y.LabelsFont, b, -sz.Width / 2, 0);
                        g.Restore(st);
                    }
                    else g.DrawString(s, y.LabelsFont, b, x0 - 6 - sz.Width, py - sz.Height / 2);
                }
            string title = y.Title.Visible ? y.Title.Text : "";
            if (y.Units.Visible && y.Units.Text != "") title = (title + " [" + y.Units.Text + "]").Trim();
            if (title == "") return;
            using (Brush b = new SolidBrush(y.Title.Color))
            {
                SizeF sz = g.MeasureString(title, y.Title.Font);
                float cy = y.Title.VerticalAlign == YAxisTitleAlignmentVertical.Top ? top + sz.Width / 2
                    : y.Title.VerticalAlign == YAxisTitleAlignmentVertical.Bottom ? bottom - sz.Width / 2 : (top + bottom) / 2;
                GraphicsState st = g.Save();
                g.TranslateTransform(x0 - (y.Title.DistanceToAxis + 8 + labelsExtent + sz.Height), cy);
                g.RotateTransform(-90);
                g.DrawString(title, y.Title.Font, b, -sz.Width / 2, 0);
                g.Restore(st);
            }
        }

        /// <summary>The series as pixels; long series keep, in each pixel column, its first, lowest, highest and last point.</summary>
        List<PointF> SeriesPixels(PointLineSeriesBase s, AxisX x, AxisY y, Rectangle graph, bool freeform)
        {
            List<PointF> pts = new List<PointF>();
            int n = s.PointCount;
            if (n == 0) return pts;
            int i0 = 0, i1 = n - 1;
            if (!freeform)
            {
                double lo = Math.Min(x.Minimum, x.Maximum), hi = Math.Max(x.Minimum, x.Maximum);
                i0 = Math.Max(0, LowerBound(s, lo) - 1);
                i1 = Math.Min(n - 1, LowerBound(s, hi));
            }
            bool reduce = !freeform && (i1 - i0) > graph.Width * 4;
            int col = int.MinValue;
            float cMin = 0, cMax = 0, cFirst = 0, cLast = 0;
            for (int i = i0; i <= i1; i++)
            {
                double vx = s.XAt(i), vy = s.YAt(i);
                if (double.IsNaN(vx) || double.IsNaN(vy)) { if (pts.Count > 0 && !float.IsNaN(pts[pts.Count - 1].X)) pts.Add(new PointF(float.NaN, float.NaN)); continue; }
                float px = Clamp(x.ValueToCoord(vx)), py = Clamp(y.ValueToCoord(vy));
                if (!reduce) { pts.Add(new PointF(px, py)); continue; }
                int c = (int)px;
                if (c != col)
                {
                    if (col != int.MinValue) FlushColumn(pts, col, cFirst, cMin, cMax, cLast);
                    col = c; cFirst = cMin = cMax = cLast = py;
                }
                else { cMin = Math.Min(cMin, py); cMax = Math.Max(cMax, py); cLast = py; }
            }
            if (reduce && col != int.MinValue) FlushColumn(pts, col, cFirst, cMin, cMax, cLast);
            return pts;
        }

        static void FlushColumn(List<PointF> pts, int col, float first, float min, float max, float last)
        {
            pts.Add(new PointF(col, first));
            pts.Add(new PointF(col, min));
            pts.Add(new PointF(col, max));
            pts.Add(new PointF(col, last));
        }

        static float Clamp(float v) { return Math.Max(-1e6f, Math.Min(1e6f, v)); }

        static int LowerBound(PointLineSeriesBase s, double x)
        {
            int lo = 0, hi = s.PointCount;
            while (lo < hi)
            {
                int mid = (lo + hi) / 2;
                if (s.XAt(mid) < x) lo = mid + 1; else hi = mid;
            }
            return lo;
        }

        void DrawSeries(Graphics g, PointLineSeriesBase s, Rectangle graph, RectangleF[] segments)
        {
            if (!s.Visible) return;
            AxisX x = XAxisOf(s.AssignXAxisIndex);
            AxisY y = YAxisOf(s.AssignYAxisIndex);
            if (x == null || y == null) return;
            Region clip = g.Clip;
            g.SetClip(RectangleF.Intersect(graph, segments[SegmentOf(y, segments.Length)]));
            try { DrawSeriesIn(g, s, x, y, graph); }
            finally { g.Clip = clip; }
        }

        void DrawSeriesIn(Graphics g, PointLineSeriesBase s, AxisX x, AxisY y, Rectangle graph)
        {
            List<PointF> pts = SeriesPixels(s, x, y, graph, s is FreeformPointLineSeries);
            if (pts.Count == 0) return;
            List<List<PointF>> runs = new List<List<PointF>> { new List<PointF>() };
            foreach (PointF p in pts)
                if (float.IsNaN(p.X)) runs.Add(new List<PointF>());
                else runs[runs.Count - 1].Add(p);
            if (s is HighLowSeriesBase area)
            {
                float baseY = Clamp(y.ValueToCoord(((AreaSeries)s).BaseValue));
                using (Brush b = new SolidBrush(area.Fill.Color))
                    foreach (List<PointF> run in runs)
                    {
                        if (run.Count < 2) continue;
                        List<PointF> poly = new List<PointF>(run);
                        poly.Add(new PointF(run[run.Count - 1].X, baseY));
                        poly.Add(new PointF(run[0].X, baseY));
                        g.FillPolygon(b, poly.ToArray());
                    }
            }
            if (s.LineVisible)
                using (Pen pen = s.LineStyle.CreatePen())
                {
                    if (s.Highlighted) pen.Width += 2;
                    foreach (List<PointF> run in runs)
                        if (run.Count > 1) g.DrawLines(pen, run.ToArray());
                        else if (run.Count == 1) g.DrawLine(pen, run[0].X - 0.5f, run[0].Y, run[0].X + 0.5f, run[0].Y);
                }
            if (s.PointsVisible)
            {
                HashSet<long> drawn = new HashSet<long>();
                foreach (PointF p in pts)
                    if (!float.IsNaN(p.X) && drawn.Add(((long)(int)p.X << 32) | (uint)(int)p.Y)) s.PointStyle.Draw(g, p.X, p.Y);
            }
        }

        void DrawBand(Graphics g, Band b, Rectangle graph)
        {
            AxisX x = XAxisOf(b.AssignXAxisIndex);
            if (!b.Visible || x == null) return;
            float a = Clamp(x.ValueToCoord(b.ValueBegin)), c = Clamp(x.ValueToCoord(b.ValueEnd));
            RectangleF r = RectangleF.Intersect(RectangleF.FromLTRB(Math.Min(a, c), graph.Top, Math.Max(a, c), graph.Bottom), graph);
            b.Fill.FillRectangle(g, r);
            if (b.Highlighted || (b.BorderWidth > 0 && b.BorderColor.A > 0))
                using (Pen p = new Pen(b.Highlighted ? Color.White : b.BorderColor, Math.Max(1, b.BorderWidth) + (b.Highlighted ? 1 : 0)))
                    g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
        }

        void DrawConstantLine(Graphics g, ConstantLine c, Rectangle graph)
        {
            AxisY y = YAxisOf(c.AssignYAxisIndex);
            if (!c.Visible || y == null) return;
            float py = y.ValueToCoord(c.Value);
            using (Pen p = c.LineStyle.CreatePen()) g.DrawLine(p, graph.Left, py, graph.Right, py);
        }

        void DrawCursor(Graphics g, LineSeriesCursor c, Rectangle graph)
        {
            AxisX x = XAxisOf(c.AssignXAxisIndex);
            if (!c.Visible || x == null) return;
            float px = x.ValueToCoord(c.ValueAtXAxis);
            using (Pen p = c.LineStyle.CreatePen()) g.DrawLine(p, px, graph.Top, px, graph.Bottom);
            foreach (PointLineSeriesBase s in AllSeries())
            {
                AxisY y = YAxisOf(s.AssignYAxisIndex);
                if (!s.Visible || y == null || s is FreeformPointLineSeries) continue;
                LineSeriesValueSolveResult r = s.SolveYValueAtXValue(c.ValueAtXAxis);
                if (r.SolveStatus != LineSeriesSolveStatus.OK) continue;
                c.TrackPoint.Draw(g, px, y.ValueToCoord(r.YMax));
            }
        }

        IEnumerable<PointLineSeriesBase> AllSeries()
        {
            foreach (PointLineSeries s in ViewXY.PointLineSeries) yield return s;
            foreach (AreaSeries s in ViewXY.AreaSeries) yield return s;
        }

        RectangleF MarkerBounds(ChartEventMarker m, Rectangle graph)
        {
            AxisX x = XAxisOf(m.AssignXAxisIndex);
            float px = x == null ? graph.Left : x.ValueToCoord(m.XValue) + m.Offset.X;
            float cy = (m.VerticalPosition == ChartEventMarkerVerticalPosition.Lower ? graph.Bottom - m.Symbol.Height / 2 : graph.Top + m.Symbol.Height / 2) + m.Offset.Y;
            return new RectangleF(px - m.Symbol.Width / 2, cy - m.Symbol.Height / 2, m.Symbol.Width, m.Symbol.Height);
        }

        void DrawMarker(Graphics g, ChartEventMarker m, Rectangle graph)
        {
            if (!m.Visible) return;
            RectangleF r = MarkerBounds(m, graph);
            if (r.Right < graph.Left - 1 || r.Left > graph.Right + 1) return;
            float grow = m.MouseOver && m.MouseHighlight == MouseOverHighlight.Size ? 1.3f : 1f;
            PointShapeStyle sym = m.Symbol;
            float w = sym.Width, h = sym.Height;
            sym.Width *= grow; sym.Height *= grow;
            sym.Draw(g, r.X + r.Width / 2, r.Y + r.Height / 2);
            sym.Width = w; sym.Height = h;
            if (m.Label.Visible && m.Label.Text != "")
                using (Brush b = new SolidBrush(m.Label.Color))
                {
                    SizeF sz = g.MeasureString(m.Label.Text, m.Label.Font);
                    float lx = r.X + r.Width / 2 - sz.Width / 2, ly = r.Bottom + 1;
                    if (m.Label.Shadow.Style != TextShadowStyle.Off)
                        using (Brush sb = new SolidBrush(m.Label.Shadow.Color)) g.DrawString(m.Label.Text, m.Label.Font, sb, lx + 1, ly + 1);
                    g.DrawString(m.Label.Text, m.Label.Font, b, lx, ly);
                }
        }

        void DrawSeriesTitles<T>(Graphics g, IEnumerable<T> series, Rectangle graph, RectangleF[] segments) where T : PointLineSeriesBase
        {
            foreach (T s in series)
            {
                SeriesTitle t = s.Title;
                if (!s.Visible || !t.Visible || t.Text == "") continue;
                AxisY y = YAxisOf(s.AssignYAxisIndex);
                RectangleF seg = y == null ? graph : segments[SegmentOf(y, segments.Length)];
                SizeF sz = g.MeasureString(t.Text, t.Font);
                float tx = t.HorizontalAlign == AlignmentHorizontal.Right ? graph.Right - sz.Width - 4 - t.Offset.X
                    : t.HorizontalAlign == AlignmentHorizontal.Center ? graph.Left + (graph.Width - sz.Width) / 2 + t.Offset.X : graph.Left + 4 + t.Offset.X;
                float ty = seg.Top + seg.Height / 2 + t.Offset.Y;
                ty = Math.Max(graph.Top, Math.Min(graph.Bottom - sz.Height, ty));
                RectangleF r = new RectangleF(tx - 2, ty - 1, sz.Width + 4, sz.Height + 2);
                t.Fill.FillRectangle(g, r);
                using (Brush b = new SolidBrush(t.Color)) g.DrawString(t.Text, t.Font, b, tx, ty);
                if (t.MouseOver && t.MouseHighlight != MouseOverHighlight.None)
                    using (Pen p = new Pen(t.Color)) g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
                titleBounds[t] = r;
            }
        }

        void DrawAnnotation(Graphics g, AnnotationXY a, Rectangle graph)
        {
            if (!a.Visible) return;
            AxisX x = XAxisOf(a.AssignXAxisIndex);
            AxisY y = YAxisOf(a.AssignYAxisIndex);
            if (x == null) return;
            float tx = x.ValueToCoord(a.TargetAxisValues.X);
            float ty = y == null ? graph.Bottom : y.ValueToCoord(a.TargetAxisValues.Y);
            if (tx < graph.Left - 1 || tx > graph.Right + 1) return;
            float bx = tx + (float)a.LocationRelativeOffset.X, by = ty + (float)a.LocationRelativeOffset.Y;
            string text = a.Text ?? "";
            SizeF sz = g.MeasureString(text == "" ? " " : text, a.TextStyle.Font);
            float pad = a.AutoSizePadding;
            RectangleF box = new RectangleF(-sz.Width * a.Anchor.X - pad, -sz.Height * a.Anchor.Y - pad, sz.Width + 2 * pad, sz.Height + 2 * pad);
            GraphicsState st = g.Save();
            g.TranslateTransform(bx, by);
            g.RotateTransform(-(float)a.RotateAngle);
            a.Fill.FillRectangle(g, box);
            if (a.BorderVisible) g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height);
            using (Brush b = new SolidBrush(a.TextStyle.Color)) g.DrawString(text, a.TextStyle.Font, b, box.X + pad, box.Y + pad);
            g.Restore(st);
        }

        // ---------------------------------------------------------------- mouse

        /// <summary>X of a pixel, snapped to the nearest data point of a visible series when the cursor asks so.</summary>
        double CursorValueAt(LineSeriesCursor c, int px)
        {
            AxisX x = XAxisOf(c.AssignXAxisIndex);
            x.CoordToValue(px, out double v);
            if (!c.SnapToPoints) return v;
            double best = v, bestDist = double.MaxValue;
            foreach (PointLineSeriesBase s in AllSeries())
            {
                if (!s.Visible || s.PointCount == 0) continue;
                int i = LowerBound(s, v);
                for (int k = Math.Max(0, i - 1); k <= Math.Min(s.PointCount - 1, i); k++)
                {
                    double d = Math.Abs(s.XAt(k) - v);
                    if (d < bestDist) { bestDist = d; best = s.XAt(k); }
                }
            }
            return best;
        }

        MouseItemBase HitItem(Point p, Rectangle graph, out DragKind kind)
        {
            kind = DragKind.None;
            for (int i = ViewXY.ChartEventMarkers.Count - 1; i >= 0; i--)
            {
                ChartEventMarker m = ViewXY.ChartEventMarkers[i];
                RectangleF r = MarkerBounds(m, graph);
                r.Inflate(2, 2);
                if (m.Visible && m.MouseInteraction && r.Contains(p)) { kind = DragKind.Marker; return m; }
            }
            if (!graph.Contains(p)) return null;
            for (int i = ViewXY.LineSeriesCursors.Count - 1; i >= 0; i--)
            {
                LineSeriesCursor c = ViewXY.LineSeriesCursors[i];
                AxisX x = XAxisOf(c.AssignXAxisIndex);
                if (c.Visible && c.MouseInteraction && x != null && Math.Abs(x.ValueToCoord(c.ValueAtXAxis) - p.X) <= 4) { kind = DragKind.Cursor; return c; }
            }
            for (int i = ViewXY.Bands.Count - 1; i >= 0; i--)
            {
                Band b = ViewXY.Bands[i];
                AxisX x = XAxisOf(b.AssignXAxisIndex);
                if (!b.Visible || !b.MouseInteraction || x == null) continue;
                float a = x.ValueToCoord(b.ValueBegin), e = x.ValueToCoord(b.ValueEnd);
                if (Math.Abs(p.X - a) <= 4) { kind = DragKind.BandBegin; return b; }
                if (Math.Abs(p.X - e) <= 4) { kind = DragKind.BandEnd; return b; }
                if (p.X > Math.Min(a, e) && p.X < Math.Max(a, e)) { kind = DragKind.BandMove; return b; }
            }
            foreach (ConstantLine c in ViewXY.ConstantLines)
            {
                AxisY y = YAxisOf(c.AssignYAxisIndex);
                if (c.Visible && c.MouseInteraction && y != null && Math.Abs(y.ValueToCoord(c.Value) - p.Y) <= 4) { kind = DragKind.ConstantLine; return c; }
            }
            return null;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            Rectangle graph = GraphRectangle();
            drag = DragKind.None;
            dragItem = null;
            dragStart = dragLast = e.Location;
            dragButton = e.Button;
            dragMoved = false;
            if (e.Button == MouseButtons.Left)
            {
                dragItem = HitItem(e.Location, graph, out drag);
                if (dragItem != null) dragItem.RaiseMouseDown(e);
            }
            if (dragItem == null && graph.Contains(e.Location))
            {
                MouseButtonAction action = e.Button == MouseButtons.Left ? ViewXY.ZoomPanOptions.LeftMouseButtonAction
                    : e.Button == MouseButtons.Right ? ViewXY.ZoomPanOptions.RightMouseButtonAction : MouseButtonAction.None;
                // A drag with Shift or Control held draws a zoom rectangle even where the button pans.
                if (action == MouseButtonAction.Pan && (ModifierKeys & (Keys.Shift | Keys.Control)) != 0) action = MouseButtonAction.Zoom;
                drag = action == MouseButtonAction.Zoom ? DragKind.ZoomRectangle : action == MouseButtonAction.Pan ? DragKind.Pan : DragKind.None;
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (drag != DragKind.None && e.Button != MouseButtons.None)
            {
                if (Math.Abs(e.X - dragStart.X) > 2 || Math.Abs(e.Y - dragStart.Y) > 2) dragMoved = true;
                Drag(e);
                dragLast = e.Location;
            }
            else Hover(e);
            base.OnMouseMove(e);
        }

        void Drag(MouseEventArgs e)
        {
            switch (drag)
            {
                case DragKind.Cursor:
                    LineSeriesCursor c = (LineSeriesCursor)dragItem;
                    if (c.MoveByMouse) c.ValueAtXAxis = CursorValueAt(c, e.X);
                    break;
                case DragKind.BandMove:
                case DragKind.BandBegin:
                case DragKind.BandEnd:
                    Band b = (Band)dragItem;
                    AxisX bx = XAxisOf(b.AssignXAxisIndex);
                    bx.CoordToValue(e.X, out double now);
                    bx.CoordToValue(dragLast.X, out double before);
                    if (drag == DragKind.BandMove) b.SetValues(b.ValueBegin + now - before, b.ValueEnd + now - before);
                    else if (drag == DragKind.BandBegin) b.SetValues(now, b.ValueEnd);
                    else b.SetValues(b.ValueBegin, now);
                    break;
                case DragKind.Marker:
                    ChartEventMarker m = (ChartEventMarker)dragItem;
                    XAxisOf(m.AssignXAxisIndex).CoordToValue(e.X - m.Offset.X, out double mx);
                    m.MoveTo(mx, e);
                    break;
                case DragKind.ConstantLine:
                    ConstantLine line = (ConstantLine)dragItem;
                    YAxisOf(line.AssignYAxisIndex).CoordToValue(e.Y, out double ly);
                    line.Value = ly;
                    break;
                case DragKind.ZoomRectangle:
                    Invalidate();
                    break;
                case DragKind.Pan:
                    foreach (AxisX x in ViewXY.XAxes)
                    {
                        if (!x.PanningEnabled) continue;
                        x.CoordToValue(e.X, out double a);
                        x.CoordToValue(dragLast.X, out double p);
                        x.SetRange(x.Minimum - (a - p), x.Maximum - (a - p));
                    }
                    break;
            }
        }

        /// <summary>Tells the items under the pointer (series, series titles, markers) that the mouse is over them.</summary>
        void Hover(MouseEventArgs e)
        {
            Rectangle graph = GraphRectangle();
            List<MouseItemBase> now = new List<MouseItemBase>();
            foreach (KeyValuePair<TitleBase, RectangleF> t in titleBounds)
                if (t.Key.MouseInteraction && t.Value.Contains(e.Location)) now.Add(t.Key);
            foreach (ChartEventMarker m in ViewXY.ChartEventMarkers)
                if (m.Visible && m.MouseInteraction && MarkerBounds(m, graph).Contains(e.Location)) now.Add(m);
            if (graph.Contains(e.Location))
                foreach (PointLineSeriesBase s in AllSeries())
                {
                    AxisX x = XAxisOf(s.AssignXAxisIndex);
                    AxisY y = YAxisOf(s.AssignYAxisIndex);
                    if (!s.Visible || !s.MouseInteraction || x == null || y == null) continue;
                    x.CoordToValue(e.X, out double vx);
                    LineSeriesValueSolveResult r = s.SolveYValueAtXValue(vx);
                    if (r.SolveStatus == LineSeriesSolveStatus.OK && Math.Abs(y.ValueToCoord(r.YMax) - e.Y) <= 4) now.Add(s);
                }
            foreach (MouseItemBase old in hovered.ToArray())
                if (!now.Contains(old)) { hovered.Remove(old); old.RaiseMouseOverOff(e); Invalidate(); }
            foreach (MouseItemBase item in now)
                if (!hovered.Contains(item)) { hovered.Add(item); item.RaiseMouseOverOn(e); Invalidate(); }
            DragKind kind;
            HitItem(e.Location, graph, out kind);
            Cursor = kind == DragKind.Cursor || kind == DragKind.BandBegin || kind == DragKind.BandEnd || kind == DragKind.Marker ? Cursors.SizeWE
                : kind == DragKind.ConstantLine ? Cursors.SizeNS : kind == DragKind.BandMove ? Cursors.SizeAll : Cursors.Default;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            DragKind finished = drag;
            MouseItemBase item = dragItem;
            drag = DragKind.None;
            dragItem = null;
            if (item != null)
            {
                item.RaiseMouseUp(e);
                item.RaiseMouseClick(e);
            }
            else if (finished == DragKind.ZoomRectangle && dragMoved) ZoomToRectangle(dragStart, e.Location);
            if (finished == DragKind.ZoomRectangle) Invalidate();
            base.OnMouseUp(e);
        }

        /// <summary>Left-to-right drag: zoom into the rectangle; right-to-left: zoom out as RightToLeftZoomAction says.</summary>
        void ZoomToRectangle(Point a, Point b)
        {
            ZoomPanOptions o = ViewXY.ZoomPanOptions;
            Rectangle graph = GraphRectangle();
            if (b.X < a.X)
            {
                if (o.RightToLeftZoomAction == RightToLeftZoomActionXY.None) return;
                BeginUpdate();
                foreach (AxisX x in ViewXY.XAxes) if (x.ZoomingEnabled) Scale(x, (x.Minimum + x.Maximum) / 2, 2);
                EndUpdate();
                ViewXY.RaiseZoomed();
                return;
            }
            BeginUpdate();
            if (o.RectangleZoomDirection != RectangleZoomDirection.Vertical)
                foreach (AxisX x in ViewXY.XAxes)
                {
                    if (!x.ZoomingEnabled) continue;
                    x.CoordToValue(Math.Max(graph.Left, a.X), out double lo);
                    x.CoordToValue(Math.Min(graph.Right, b.X), out double hi);
                    x.SetRange(lo, hi);
                }
            if (o.RectangleZoomDirection != RectangleZoomDirection.Horizontal && Math.Abs(b.Y - a.Y) > 2)
                foreach (AxisY y in ViewXY.YAxes)
                {
                    if (!y.ZoomingEnabled || Math.Min(a.Y, b.Y) > Math.Max(y.PixelStart, y.PixelEnd) || Math.Max(a.Y, b.Y) < Math.Min(y.PixelStart, y.PixelEnd)) continue;
                    y.CoordToValue(Math.Max(a.Y, b.Y), out double lo);
                    y.CoordToValue(Math.Min(a.Y, b.Y), out double hi);
                    y.SetRange(lo, hi);
                }
            EndUpdate();
            ViewXY.RaiseZoomed();
        }

        static void Scale(AxisBase axis, double center, double factor)
        {
            axis.SetRange(center - (center - axis.Minimum) * factor, center + (axis.Maximum - center) * factor);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            MouseWheelZooming z = ViewXY.ZoomPanOptions.MouseWheelZooming;
            Rectangle graph = GraphRectangle();
            if (z != MouseWheelZooming.Off && e.Delta != 0 && graph.Contains(e.Location))
            {
                double factor = e.Delta > 0 ? 0.8 : 1.25;
                BeginUpdate();
                if (z != MouseWheelZooming.Vertical)
                    foreach (AxisX x in ViewXY.XAxes)
                        if (x.ZoomingEnabled) { x.CoordToValue(e.X, out double c); Scale(x, c, factor); }
                if (z != MouseWheelZooming.Horizontal)
                    foreach (AxisY y in ViewXY.YAxes)
                        if (y.ZoomingEnabled && e.Y >= Math.Min(y.PixelStart, y.PixelEnd) && e.Y <= Math.Max(y.PixelStart, y.PixelEnd)) { y.CoordToValue(e.Y, out double c); Scale(y, c, factor); }
                EndUpdate();
                ViewXY.RaiseZoomed();
            }
            base.OnMouseWheel(e);
        }
    }
}
