// Stand-in for the LightningChart chart library (no registry serves it): the X and Y axes with their ranges, titles,
// labels and value/pixel conversions; written from the callers' code.
using System;
using System.Drawing;
using Arction.WinForms.Charting.Titles;

namespace Arction.WinForms.Charting.Axes
{
    public class RangeChangedEventArgs : EventArgs
    {
        public double NewMin { get; }
        public double NewMax { get; }
        public bool CancelRendering { get; set; }
        public RangeChangedEventArgs(double newMin, double newMax) { NewMin = newMin; NewMax = newMax; }
    }

    public abstract class AxisBase : MouseItemBase
    {
        double minimum, maximum = 10;

        public delegate void RangeChangedEventHandler(object sender, RangeChangedEventArgs e);
        public event RangeChangedEventHandler RangeChanged;

        public AxisTitle Title { get; } = new AxisTitle();
        public AxisUnits Units { get; } = new AxisUnits();
        public AxisValueType ValueType { get; set; } = AxisValueType.Number;
        public bool AutoFormatLabels { get; set; } = true;
        public string LabelsNumberFormat { get; set; } = "0.###";
        public double LabelsAngle { get; set; }
        public bool LabelsVisible { get; set; } = true;
        public Color LabelsColor { get; set; } = Color.White;
        public Font LabelsFont { get; set; } = new Font(FontFamily.GenericSansSerif, 8f);
        public Color AxisColor { get; set; } = Color.Gray;
        public double AutoDivSeparationPercent { get; set; } = 10;
        public bool AutoDivSpacing { get; set; } = true;
        public GridOptions MajorGrid { get; } = new GridOptions();
        public GridOptions MinorGrid { get; } = new GridOptions { Visible = false };
        public AxisTickStyle MajorDivTickStyle { get; } = new AxisTickStyle();
        public AxisTickStyle MinorDivTickStyle { get; } = new AxisTickStyle { Visible = false };
        public bool ZoomingEnabled { get; set; } = true;
        public bool PanningEnabled { get; set; } = true;

        /// <summary>The pixel span the chart last drew this axis on (left to right, or bottom to top for Y).</summary>
        internal float PixelStart, PixelEnd = 1;

        public double Minimum
        {
            get { return minimum; }
            set { SetRange(value, maximum); }
        }

        public double Maximum
        {
            get { return maximum; }
            set { SetRange(minimum, value); }
        }

        /// <summary>Sets both ends and raises RangeChanged when either moved.</summary>
        public bool SetRange(double min, double max)
        {
            if (min == minimum && max == maximum) return false;
            minimum = min;
            maximum = max;
            RangeChanged?.Invoke(this, new RangeChangedEventArgs(min, max));
            Changed();
            return true;
        }

        /// <summary>Pixel of a value on this axis, as last laid out.</summary>
        public float ValueToCoord(double value, bool useDIP = true)
        {
            double span = maximum - minimum;
            if (span == 0) return PixelStart;
            return (float)(PixelStart + (value - minimum) / span * (PixelEnd - PixelStart));
        }

        public bool CoordToValue(float coord, out double value, bool useDIP = true)
        {
            float px = PixelEnd - PixelStart;
            if (px == 0) { value = minimum; return false; }
            value = minimum + (coord - PixelStart) / px * (maximum - minimum);
            return true;
        }

        public bool CoordsToValues(int[] coords, out double[] values, bool useDIP = true)
        {
            values = new double[coords == null ? 0 : coords.Length];
            bool ok = true;
            for (int i = 0; i < values.Length; i++) ok &= CoordToValue(coords[i], out values[i], useDIP);
            return ok;
        }

        public float[] ValuesToCoords(double[] values, bool useDIP = true)
        {
            float[] coords = new float[values == null ? 0 : values.Length];
            for (int i = 0; i < coords.Length; i++) coords[i] = ValueToCoord(values[i], useDIP);
            return coords;
        }

        /// <summary>A date as an axis value: seconds since 1 January of year 1.</summary>
        public double DateTimeToAxisValue(DateTime dateTime)
        {
            return (dateTime - DateTime.MinValue).TotalSeconds;
        }

        public DateTime AxisValueToDateTime(double value)
        {
            return DateTime.MinValue.AddSeconds(Math.Max(0, value));
        }

        /// <summary>The text of a label at value, in this axis's value type.</summary>
        internal string FormatValue(double value, double step)
        {
            switch (ValueType)
            {
                case AxisValueType.DateTime:
                case AxisValueType.DateTimeGregorian:
                    return AxisValueToDateTime(value).ToString(step < 1 ? "HH:mm:ss.fff" : step < 86400 ? "HH:mm:ss" : "dd/MM/yyyy");
                case AxisValueType.Time:
                    TimeSpan t = TimeSpan.FromSeconds(value);
                    return (value < 0 ? "-" : "") + t.Duration().ToString(step < 1 ? @"hh\:mm\:ss\.fff" : @"hh\:mm\:ss");
                default:
                    if (AutoFormatLabels)
                    {
                        int decimals = step >= 1 ? 0 : Math.Min(10, (int)Math.Ceiling(-Math.Log10(step)));
                        return value.ToString("F" + decimals, System.Globalization.CultureInfo.CurrentCulture);
                    }
                    return value.ToString(LabelsNumberFormat, System.Globalization.CultureInfo.CurrentCulture);
            }
        }

        /// <summary>A round step giving about count divisions over the range.</summary>
        internal double DivisionStep(int count)
        {
            double span = Math.Abs(maximum - minimum);
            if (span == 0 || double.IsNaN(span) || double.IsInfinity(span) || count < 1) return 0;
            double raw = span / count;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double n = raw / mag;
            return (n < 1.5 ? 1 : n < 3.5 ? 2 : n < 7.5 ? 5 : 10) * mag;
        }
    }

    public class AxisX : AxisBase
    {
        public XAxisScrollMode ScrollMode { get; set; } = XAxisScrollMode.None;

        public AxisX() { }
        public AxisX(Views.ViewXY.ViewXY owner) { Owner = owner; }
    }

    public class AxisY : AxisBase
    {
        int segmentIndex;

        public AxisY() { }
        public AxisY(Views.ViewXY.ViewXY owner) { Owner = owner; }

        /// <summary>The Y-axis segment (band of the graph's height) this axis is drawn in.</summary>
        public int SegmentIndex { get { return segmentIndex; } set { segmentIndex = value; Changed(); } }
        /// <summary>Pixels this axis stands from the graph's edge (negative: further out on the left).</summary>
        public int PositionOffset { get { return positionOffset; } set { positionOffset = value; Changed(); } }
        int positionOffset;
    }
}
