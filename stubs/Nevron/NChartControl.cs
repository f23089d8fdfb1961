// Stand-in for the Windows Forms chart control of the Nevron chart library (Nevron.Chart.WinForm.NChartControl)
// and its mouse tools (Nevron.Chart.Windows), written from the calls of 024 and 027: a double-buffered control that
// lays out and paints its panels (charts, labels, legends, watermarks), answers hit tests, and turns a 3D chart
// with the trackball tool.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Nevron.Chart.Windows;
using Nevron.Chart.WinForm;
using Nevron.GraphicsCore;

namespace Nevron.GraphicsCore
{
    public enum ShapeRenderingMode { None, AntiAlias, HighSpeed }
}

namespace Nevron.Chart
{
    public enum PredefinedStyleSheet { }

    /// <summary>A set of colours for the series; this stand-in keeps the series' own colours.</summary>
    public class NStyleSheet
    {
        public static NStyleSheet CreatePredefinedStyleSheet(PredefinedStyleSheet styleSheet) { return new NStyleSheet(); }
    }
}

namespace Nevron.Chart.Windows
{
    /// <summary>A mouse tool of the chart control.</summary>
    public abstract class NTool
    {
        internal virtual void MouseDown(NChartControl control, MouseEventArgs e) { }
        internal virtual void MouseMove(NChartControl control, MouseEventArgs e) { }
        internal virtual void MouseUp(NChartControl control, MouseEventArgs e) { }
    }

    /// <summary>Makes the chart clicked the active one (the one the trackball turns).</summary>
    public class NPanelSelectorTool : NTool
    {
        internal override void MouseDown(NChartControl control, MouseEventArgs e)
        {
            NChart hit = control.ChartAt(e.Location);
            if (hit != null) control.Controller.Selection = hit;
        }
    }

    /// <summary>Dragging turns the active 3D chart: left-right its rotation, up-down its elevation.</summary>
    public class NTrackballTool : NTool
    {
        private Point? last;

        internal override void MouseDown(NChartControl control, MouseEventArgs e) { if (e.Button == MouseButtons.Left) last = e.Location; }
        internal override void MouseUp(NChartControl control, MouseEventArgs e) { last = null; }

        internal override void MouseMove(NChartControl control, MouseEventArgs e)
        {
            if (last == null || e.Button != MouseButtons.Left) return;
            NChart chart = control.Controller.Selection ?? control.ChartAt(e.Location);
            if (chart == null || !chart.Is3D) return;
            chart.Projection.Rotation += (e.X - last.Value.X) * 0.5f;
            chart.Projection.Elevation = Math.Max(-90, Math.Min(90, chart.Projection.Elevation + (e.Y - last.Value.Y) * 0.5f));
            last = e.Location;
            control.Refresh();
        }
    }

    public class NToolCollection : IEnumerable
    {
        private readonly List<NTool> tools = new List<NTool>();
        public int Count { get { return tools.Count; } }
        public int Add(NTool tool) { tools.Add(tool); return tools.Count - 1; }
        public void Clear() { tools.Clear(); }
        public IEnumerator GetEnumerator() { return tools.ToList().GetEnumerator(); }
    }

    public class NController
    {
        public NController() { Tools = new NToolCollection(); }
        public NToolCollection Tools { get; private set; }
        internal NChart Selection;
    }
}

namespace Nevron.Chart.WinForm
{
    /// <summary>The control's saved state from a form's resources; the stand-in starts from its own defaults.</summary>
    [Serializable]
    public class NState { }

    public class NChartView
    {
        public NChartView() { Context = new NContext(); }
        public NContext Context { get; private set; }
    }

    public class NChartSettings
    {
        public ShapeRenderingMode ShapeRenderingMode { get; set; }
    }

    public class NChartControl : UserControl
    {
        private bool painting;

        public NChartControl()
        {
            DoubleBuffered = true;
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint, true);
            BackColor = Color.White;
            Panels = new NPanelCollection(this);
            View = new NChartView();
            Controller = new NController();
            Settings = new NChartSettings();
            Panels.Add(new NCartesianChart());
        }

        public NPanelCollection Panels { get; private set; }
        public NChartCollection Charts { get { return new NChartCollection(Panels); } }
        public NLabelCollection Labels { get { return new NLabelCollection(Panels); } }
        public NLegendCollection Legends { get { return new NLegendCollection(Panels); } }
        public NWatermarkCollection Watermarks { get { return new NWatermarkCollection(Panels); } }
        public NChartView View { get; private set; }
        public NController Controller { get; private set; }
        public NChartSettings Settings { get; private set; }
        public NState State { get; set; }
        /// <summary>Whether the control redraws itself at intervals; it redraws when asked and when its data change.</summary>
        public bool AutoRefresh { get; set; }
        /// <summary>Keys the control takes as its own input (arrows included) instead of moving the focus.</summary>
        public Keys[] InputKeys { get; set; } = new Keys[0];

        protected override bool IsInputKey(Keys keyData)
        {
            return InputKeys.Contains(keyData & Keys.KeyCode) || base.IsInputKey(keyData);
        }

        /// <summary>Lays the panels out again in the control's client area.</summary>
        public void RecalcLayout()
        {
            View.Context.Bounds = new RectangleF(0, 0, Math.Max(ClientSize.Width, 1), Math.Max(ClientSize.Height, 1));
            using (var g = CreateGraphics()) NPanelCollection.LayOut(Panels, View.Context.Bounds, g);
        }

        /// <summary>What is under the pixel (x, y): a data point of a series or a cell of a surface, or else the chart.</summary>
        public NHitTestResult HitTest(int x, int y)
        {
            RecalcLayout();
            NChart chart = ChartAt(new Point(x, y));
            if (chart == null) return new NHitTestResult(ChartElement.Nothing, null, null, -1);
            return chart.HitTest(new PointF(x, y));
        }

        internal NChart ChartAt(Point p)
        {
            return Charts.Cast<NChart>().LastOrDefault(c => c.Visible && c.Bounds.Contains(p));
        }

        public new void Invalidate()
        {
            if (painting) refreshAsked = true; else base.Invalidate();
        }

        /// <summary>Asked during a paint (by a paint callback that moves labels and watermarks after the chart is
        /// drawn), the control paints once more afterwards instead of inside the paint.</summary>
        public override void Refresh()
        {
            if (painting) refreshAsked = true; else base.Refresh();
        }

        private bool refreshAsked, followUp;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            painting = true;
            refreshAsked = false;
            try
            {
                RecalcLayout();
                foreach (NPanel p in Panels.ToArray()) p.PaintAll(e.Graphics, this);
            }
            finally { painting = false; }
            followUp = refreshAsked && !followUp;
            if (followUp) base.Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            foreach (NTool t in Controller.Tools) t.MouseDown(this, e);
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            foreach (NTool t in Controller.Tools) t.MouseMove(this, e);
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            foreach (NTool t in Controller.Tools) t.MouseUp(this, e);
            base.OnMouseUp(e);
        }
    }
}
