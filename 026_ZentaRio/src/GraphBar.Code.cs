
/*
 * Defines a plain data record that bundles, for one series, its channel description, scaling
 * constants, value and sampling ranges, an x-range summary, display settings, formula text and
 * cursor readings. All of these are public, mutable fields. The only behavior is the constructor.
 * It copies each argument into its matching field without checking or computing anything, then
 * sets temporarySeriesIndex to -1. Any code holding an instance can change fields later, and
 * nothing here keeps them consistent with each other.
 */
using Arction.WinForms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.LineStyles;
using Arction.WinForms.Charting.Markers;
using Arction.WinForms.Charting.Panning;
using Arction.WinForms.Charting.Series2D;
using Arction.WinForms.Charting.Views;
using Arction.WinForms.Charting.Views.ViewXY.Tools;
using Arction.WinForms.Charting.Views.ViewXYZ;

using DevComponents.DotNetBar;
using ElneTix;

using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Services;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Windows.Forms;
using System.IO.Compression;

namespace ZentaRio {
    /// <summary>
    /// Carries no invariants of its own. For example, Minimum may exceed Maximum, or xValues_Count
    /// may disagree with xValues_First and xValues_Last, and the class does nothing about it.
    /// </summary>
    public class SimpleSeriesDataClass {
        public int OriginalPartIndex;
        public CommonEnums.SIDE Side;
        public int Segment;
        public string ChannelFactoryName;
        public string ChannelDisplayName;
        public string DeviceName;
        public string IDSymbol;
        public string Unit;
        public string Format;
        public int EFIID;
        public int Size;
        /// <summary>
        /// Three gain and offset pairs are stored side by side. This class never applies them to
        /// any value, so how and in what order they are used is decided by the code that reads
        /// them.
        /// </summary>
        public double Gain1;
        public double Offset1;
        public double Gain2;
        public double Offset2;
        public double Gain3;
        public double Offset3;
        public bool Signed;
        public bool IsFloat;
        /// <summary>
        /// Minimum/Maximum and MinimumValue/MaximumValue are two independent pairs filled from
        /// separate arguments; neither is derived from the other here.
        /// </summary>
        public double Minimum;
        public double Maximum;
        public double MinimumValue;
        public double MaximumValue;
        public bool SamplingRateIsVariable;
        public double AverageSamplingRate;
        public double MinimumSamplingRate;
        public double MaximumSamplingRate;
        /// <summary>
        /// Only the first x, last x and count are kept; the instance holds no sample array itself.
        /// </summary>
        public double xValues_First;
        public double xValues_Last;
        public int xValues_Count;
        public int LinePenWidth;
        public int LineType;
        public bool Managed;
        public bool SeriesVisible;
        public bool AxisVisible;
        public System.Drawing.Color SeriesColor;
        public string formula;
        /// <summary>
        /// Each cursor reading pairs a value with an x index, and the constructor takes both as
        /// given rather than looking them up.
        /// </summary>
        public double CurrentValues1;
        public int CurrentValues1XIndex;
        public double CurrentValues2;
        public int CurrentValues2XIndex;
        public double MinimumBetweenCursors;
        public int MinimumBetweenCursorsIndex;
        public double MaximumBetweenCursors;
        public int MaximumBetweenCursorsIndex;
        public double AverageBetweenCursors;
        public double DifferenceBetweenCursors;
        /// <summary>
        /// Not a constructor argument: it starts at -1 on every new instance and must be assigned
        /// afterwards by whoever uses it.
        /// </summary>
        public int temporarySeriesIndex;
        /// <summary>
        /// Arguments are purely positional and many neighbours share a type, such as the six gain
        /// and offset doubles or the cursor statistics. Swapping two of them still compiles and
        /// silently stores values in the wrong fields, so keep call sites in exactly this order.
        /// </summary>
        public SimpleSeriesDataClass( int OriginalPartIndex, 
            CommonEnums.SIDE Side, int Segment, string ChannelFactoryName, string ChannelDisplayName, string DeviceName,
            string IDSymbol, string Unit, string Format, int EFIID, int Size,
            double G1, double O1, double G2, double O2, double G3, double O3,
            bool Signed, bool IsFloat,
            double Minimum, double Maximum,
            double MinimumValue, double MaximumValue,
            bool VariableSamplingRate, double AverageSamplingRate, double MinimumSamplingRate, double MaximumSamplingRate,
            double xValues_First, double xValues_Last, int xValues_Count,
            int LinePenWidth, int LineType, bool Managed, bool SeriesVisible, bool AxisVisible, System.Drawing.Color SeriesColor,
            string formula,
            double CurrentValues1, int CurrentValues1XIndex, double CurrentValues2, int CurrentValues2XIndex,
            double MinimumBetweenCursors, int MinimumBetweenCursorsIndex, double MaximumBetweenCursors,
            int MaximumBetweenCursorsIndex, double AverageBetweenCursors, double DifferenceBetweenCursors
            )

        {
            this.OriginalPartIndex = OriginalPartIndex;

            this.Side = Side;
            this.Segment = Segment;
            this.ChannelFactoryName = ChannelFactoryName;
            this.ChannelDisplayName = ChannelDisplayName;
            this.DeviceName = DeviceName;
            this.IDSymbol = IDSymbol;
            this.Unit = Unit;
            this.Format = Format;
            this.EFIID = EFIID;
            this.Size = Size;
            // G1, O1, G2, O2, G3, O3 map in that order onto Gain1, Offset1, Gain2, Offset2, Gain3,
            // Offset3.
            this.Gain1 = G1;
            this.Offset1 = O1;
            this.Gain2 = G2;
            this.Offset2 = O2;
            this.Gain3 = G3;
            this.Offset3 = O3;
            this.Signed = Signed;
            this.IsFloat = IsFloat;

            this.Minimum = Minimum;
            this.Maximum = Maximum;
            this.MinimumValue = MinimumValue;
            this.MaximumValue = MaximumValue;

            // The argument named VariableSamplingRate is stored in the differently named
            // SamplingRateIsVariable.
            this.SamplingRateIsVariable = VariableSamplingRate;
            this.AverageSamplingRate = AverageSamplingRate;
            this.MinimumSamplingRate = MinimumSamplingRate;
            this.MaximumSamplingRate = MaximumSamplingRate;

            this.xValues_First = xValues_First;
            this.xValues_Last = xValues_Last;
            this.xValues_Count = xValues_Count;

            this.LinePenWidth=LinePenWidth;
            this.LineType=LineType;
            this.Managed=Managed;
            this.SeriesVisible = SeriesVisible;
            this.AxisVisible = AxisVisible;
            this.SeriesColor = SeriesColor;

            this.formula = formula;

            this.CurrentValues1= CurrentValues1;
            this.CurrentValues1XIndex = CurrentValues1XIndex;
            this.CurrentValues2 = CurrentValues2;
            this.CurrentValues2XIndex = CurrentValues2XIndex;
            
            this.MinimumBetweenCursors = MinimumBetweenCursors;
            this.MinimumBetweenCursorsIndex = MinimumBetweenCursorsIndex;
            this.MaximumBetweenCursors = MaximumBetweenCursors;
            this.MaximumBetweenCursorsIndex = MaximumBetweenCursorsIndex;
            this.AverageBetweenCursors = AverageBetweenCursors;
            this.DifferenceBetweenCursors = DifferenceBetweenCursors;
            // Set here because no argument supplies it, so every fresh instance reads -1 until
            // something assigns a real index.
            this.temporarySeriesIndex = -1;


        }

    }

}
