/*
 * Manages the data series of the chart control, which has a main chart and an overview chart. Each
 * series is identified by a guid string, and its line type, read from SeriesData, chooses the kind
 * of chart series used: types 0–3 map to PointLineSeries and types 4–7 map to AreaSeries. A series
 * is created hidden on the main chart by CreateSeries and shown by ApplySeriesStyle. Its points
 * are then set through SetSeriesPoint2 or SetFilteredSeriesPoints, or appended and shifted on both
 * charts. Each operation first looks up the series index by guid and does nothing when that index
 * is negative.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Titles;
using Arction.WinForms.Charting.Annotations;
using ElneTix;
using RemotableChartValueGetSetInterface;

namespace ZentaRio
{
	public partial class EFIChart : UserControl
	{
        #region ChartControlMethods
        /// <summary>
        /// Highlights the series for the guid on the given chart. The SeriesData line type picks
        /// the collection to search: types 0–3 search PointLineSeries and types 4–7 search
        /// AreaSeries. Any other type, or a guid not found on this chart, leaves the chart
        /// unchanged.
        /// </summary>
        private void SetSeriesHighlight(Arction.WinForms.Charting.LightningChartUltimate chart, string guid)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    // A negative index means the chart has no series for this guid. The break then
                    // skips the highlight instead of indexing out of range.
                    int lineIndex = GetLineSeriesIndex(chart, guid);
                    if (lineIndex < 0) { break; }
                    SeriesBaseXY seriesBaseXY = chart.ViewXY.PointLineSeries[lineIndex];
                    seriesBaseXY.SetHighlight();
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    int areaIndex = GetAreaSeriesIndex(chart, guid);
                    if (areaIndex < 0) { break; }
                    SeriesBaseXY seriesBaseXY2 = chart.ViewXY.AreaSeries[areaIndex];
                    seriesBaseXY2.SetHighlight();
                    break;
            }
        }

        /// <summary>
        /// Mirrors SetSeriesHighlight and uses the same type-to-collection mapping. A missing
        /// series or an unknown line type is silently ignored.
        /// </summary>
        private void RemoveSeriesHighlight(Arction.WinForms.Charting.LightningChartUltimate chart, string guid)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    int lineIndex = GetLineSeriesIndex(chart, guid);
                    if (lineIndex < 0) { break; }
                    chart.ViewXY.PointLineSeries[lineIndex].RemoveHighlight();
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    int areaIndex = GetAreaSeriesIndex(chart, guid);
                    if (areaIndex < 0) { break; }
                    chart.ViewXY.AreaSeries[areaIndex].RemoveHighlight();
                    break;
            }
        }

        /// <summary>
        /// Returns the X extent of a series on the main chart only. Both outputs are preset to 0 so
        /// that an unknown line type or a series missing from mainChart still yields a defined
        /// range of 0..0.
        /// </summary>
        private void GetSeriesXRange(string guid, out double xMin, out double xMax)
        {
            xMin = 0d;
            xMax = 0d;
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    int lineIndex = GetLineSeriesIndex(mainChart, guid);
                    if (lineIndex < 0) { break; }
                    PointLineSeriesBase pointLineSeriesBase = mainChart.ViewXY.PointLineSeries[lineIndex];
                    // GetXMinMax overwrites both outputs, replacing the 0 defaults set above.
                    pointLineSeriesBase.GetXMinMax(out xMin, out xMax);
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    int areaIndex = GetAreaSeriesIndex(mainChart, guid);
                    if (areaIndex < 0) { break; }
                    // AreaSeries is used through its PointLineSeriesBase base, so both branches
                    // call the same GetXMinMax.
                    PointLineSeriesBase pointLineSeriesBase2 = mainChart.ViewXY.AreaSeries[areaIndex];
                    pointLineSeriesBase2.GetXMinMax(out xMin, out xMax);
                    break;
            }
        }

        /// <summary>
        /// Appends the given points to the series on both the main and the overview chart. Each
        /// chart is looked up separately, so a series present on only one of them is still updated
        /// there. The method reads yValues at every index of xValues, so yValues must be at least
        /// as long as xValues or indexing throws.
        /// </summary>
        private void AddSeriesPoints(string guid, double[] xValues, double[] yValues)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    int lineIndex = GetLineSeriesIndex(mainChart, guid);
                    if (lineIndex >= 0)
                    {
                        mainChart.ViewXY.PointLineSeries[lineIndex].AddPoints(xValues, yValues, false);
                    }
                    // The overview lookup runs whether or not the main chart had the series. Only
                    // a missing overview series ends the case.
                    lineIndex = GetLineSeriesIndex(overviewChart, guid);
                    if (lineIndex < 0) { break; }
                    overviewChart.ViewXY.PointLineSeries[lineIndex].AddPoints(xValues, yValues, false);
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    // Area series take AreaSeriesPoint values, so the parallel X/Y arrays are
                    // zipped into one array. With xValues [1, 2] and yValues [5, 7], this gives
                    // points (1,5) and (2,7). The same array is passed to both charts.
                    AreaSeriesPoint[] array = new AreaSeriesPoint[xValues.Length];
                    for (int i = 0; i < xValues.Length; i++)
                    {
                        array[i] = new AreaSeriesPoint(xValues[i], yValues[i]);
                    }
                    int areaIndex = GetAreaSeriesIndex(mainChart, guid);
                    if (areaIndex >= 0)
                    {
                        mainChart.ViewXY.AreaSeries[areaIndex].AddValues(array);
                    }
                    areaIndex = GetAreaSeriesIndex(overviewChart, guid);
                    if (areaIndex < 0) { break; }
                    overviewChart.ViewXY.AreaSeries[areaIndex].AddValues(array);
                    break;
            }
        }

        /// <summary>
        /// Moves every X value of the series by offset on both charts and leaves Y unchanged. For
        /// example, an offset of 2.5 turns X values 10 and 11 into 12.5 and 13.5. A negative offset
        /// shifts left.
        /// </summary>
        private void ShiftSeriesXValues(string guid, double offset)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    int lineIndex = GetLineSeriesIndex(mainChart, guid);
                    if (lineIndex >= 0)
                    {
                        // Line series are updated in place. The current X values are fetched for
                        // this chart, and each index is rewritten with SetXValue so the point
                        // order and Y values stay as they are.
                        double[] mainXValues = GetXValuesFromGUID(mainChart, guid);
                        for (int i = 0; i < mainXValues.Length; i++)
                        {
                            mainChart.ViewXY.PointLineSeries[lineIndex].SetXValue(i, mainXValues[i] + offset);
                        }
                    }
                    // The overview chart reads its own X values rather than reusing the main
                    // chart's, so each chart is shifted from its own data.
                    lineIndex = GetLineSeriesIndex(overviewChart, guid);
                    if (lineIndex < 0) { break; }
                    double[] overviewXValues = GetXValuesFromGUID(overviewChart, guid);
                    for (int j = 0; j < overviewXValues.Length; j++)
                    {
                        overviewChart.ViewXY.PointLineSeries[lineIndex].SetXValue(j, overviewXValues[j] + offset);
                    }
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    int areaIndex = GetAreaSeriesIndex(mainChart, guid);
                    if (areaIndex >= 0)
                    {
                        // Area series are shifted by editing the retrieved point array. The series
                        // is then cleared and refilled from that array, so its stored points end
                        // up holding the offset X values.
                        AreaSeriesPoint[] points = mainChart.ViewXY.AreaSeries[areaIndex].Points;
                        for (int k = 0; k < points.Length; k++)
                        {
                            points[k].X += offset;
                        }
                        mainChart.ViewXY.AreaSeries[areaIndex].Clear();
                        mainChart.ViewXY.AreaSeries[areaIndex].AddValues(points);
                    }
                    // The same rebuild is repeated for the overview chart's area series when one
                    // exists for this guid.
                    areaIndex = GetAreaSeriesIndex(overviewChart, guid);
                    if (areaIndex < 0) { break; }
                    AreaSeriesPoint[] points2 = overviewChart.ViewXY.AreaSeries[areaIndex].Points;
                    for (int l = 0; l < points2.Length; l++)
                    {
                        points2[l].X += offset;
                    }
                    overviewChart.ViewXY.AreaSeries[areaIndex].Clear();
                    overviewChart.ViewXY.AreaSeries[areaIndex].AddValues(points2);
                    break;
            }
        }

        /// <summary>
        /// Asks the main chart's series for the Y value at xValue. If the line type is outside 0–7
        /// or the series is not on mainChart, the default LineSeriesValueSolveResult is returned,
        /// so callers receive a zero-initialised result.
        /// </summary>
        private LineSeriesValueSolveResult SolveSeriesYAtX(string guid, double xValue)
        {
            LineSeriesValueSolveResult result = default(LineSeriesValueSolveResult);
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    int lineIndex = GetLineSeriesIndex(mainChart, guid);
                    if (lineIndex < 0) { break; }
                    result = mainChart.ViewXY.PointLineSeries[lineIndex].SolveYValueAtXValue(xValue);
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    int areaIndex = GetAreaSeriesIndex(mainChart, guid);
                    if (areaIndex < 0) { break; }
                    result = mainChart.ViewXY.AreaSeries[areaIndex].SolveYValueAtXValue(xValue);
                    break;
            }

            return result;
        }

        /// <summary>
        /// Builds a new series on the main chart for the guid, bound to the first X axis and the
        /// given Y axis. lineType 0–3 creates a PointLineSeries and 4–7 creates an AreaSeries; any
        /// other value creates nothing. The series starts hidden, and ApplySeriesStyle later sets
        /// its visibility along with its colours and title.
        /// </summary>
        private void CreateSeries(string guid, Arction.WinForms.Charting.Axes.AxisY axisY, int lineType)
        {
            switch (lineType)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    // Anti-aliasing is turned off and the series is hidden before it is added.
                    // Both the series and its title carry the guid in Tag, so mouse-over handlers
                    // that receive either object can get back to the identifier. Title
                    // highlighting is disabled so that the enter and leave handlers control the
                    // visual response.
                    PointLineSeries pointLineSeries = new PointLineSeries(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], axisY);
                    ((PointLineSeriesBase)pointLineSeries).LineStyle.AntiAliasing = LineAntialias.None;
                    ((SeriesBaseXY)pointLineSeries).Visible = false;
                    ((MouseObject)pointLineSeries).Tag = guid;
                    ((MouseObject)((PointLineSeriesBase)pointLineSeries).Title).Tag = guid;
                    ((MouseItemBase)((PointLineSeriesBase)pointLineSeries).Title).MouseHighlight = MouseOverHighlight.None;
                    ((MouseItemBase)((PointLineSeriesBase)pointLineSeries).Title).MouseOverOn += OnSeriesTitleMouseEnter;
                    ((MouseItemBase)((PointLineSeriesBase)pointLineSeries).Title).MouseOverOff += OnSeriesTitleMouseLeave;
                    // Adding to the collection is the last step, so the series appears in
                    // PointLineSeries already fully configured.
                    mainChart.ViewXY.PointLineSeries.Add(pointLineSeries);
                    break;
                case 4:
                case 5:
                case 6:
                case 7:
                    AreaSeries areaSeries = new AreaSeries(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], axisY);
                    ((SeriesBaseXY)areaSeries).Visible = false;
                    ((MouseObject)areaSeries).Tag = guid;
                    // The same title tagging and mouse wiring as the line-series branch is applied
                    // to the area series through its PointLineSeriesBase title.
                    AreaSeries titledSeries = areaSeries;
                    ((MouseObject)((PointLineSeriesBase)titledSeries).Title).Tag = guid;
                    ((MouseItemBase)((PointLineSeriesBase)titledSeries).Title).MouseHighlight = MouseOverHighlight.None;
                    ((MouseItemBase)((PointLineSeriesBase)titledSeries).Title).MouseOverOn += OnSeriesTitleMouseEnter;
                    ((MouseItemBase)((PointLineSeriesBase)titledSeries).Title).MouseOverOff += OnSeriesTitleMouseLeave;
                    // The fill baseline is set to the series' minimum value from SeriesData, so
                    // the area is drawn down to that value rather than to a fixed zero.
                    areaSeries.BaseValue = SeriesData.GetMinimumValue(guid);
                    mainChart.ViewXY.AreaSeries.Add(areaSeries);
                    break;
            }
        }

        /// <summary>
        /// Builds the point array for a series and hands it to SetSeriesPoint2, optionally keeping
        /// only samples inside a cursor window. The side selects the entries in channelVisibility,
        /// cursorXValues and cursorYValues. Any exception, such as xValues being shorter than
        /// yValues, is caught: the method shows message 51 through LanguageAndUIStaticClass and
        /// returns false. It returns true on success.
        /// </summary>
        private bool SetFilteredSeriesPoints(string guid, double[] yValues, double[] xValues, double xOffset, ElneTix.CommonEnums.SIDE side)
        {
            int pointCount = yValues.Length;
            try
            {
                // The array is sized for the worst case, where every point passes the filter, and
                // lastIndex tracks the last slot written. Starting at -1 means an empty result
                // leaves lastIndex at -1.
                SeriesPoint[] array = new SeriesPoint[pointCount];
                int lastIndex = -1;
                for (int i = 0; i < pointCount; i++)
                {
                    // A point is kept when the side's visibility flag is off, or when its raw X
                    // lies between cursorXValues and cursorYValues inclusive. The comparison uses
                    // X before the offset is added. For example, with bounds 2..5, xValues
                    // [1,3,4,6] and xOffset 10, only the points at 3 and 4 are kept, stored as X
                    // 13 and 14.
                    if (!channelVisibility[(int)side] || (xValues[i] >= cursorXValues[(int)side] && xValues[i] <= cursorYValues[(int)side]))
                    {
                        lastIndex++;
                        array[lastIndex].X = xValues[i] + xOffset;
                        array[lastIndex].Y = yValues[i];
                    }
                }

                // Trimming is only needed when filtering was active. With the flag off, every
                // point passed, so lastIndex + 1 already equals pointCount. In the example above,
                // the array shrinks from 4 to 2, and 2 is recorded as the X value count. If
                // nothing passes, the array shrinks to length 0.
                if (channelVisibility[(int)side])
                {
                    Array.Resize(ref array, lastIndex + 1);
                    SeriesData.SetXValuesCount(guid, lastIndex + 1);
                }

                // SetSeriesPoint2 applies the line type's transformation and updates the X value
                // count again from the final point array.
                SetSeriesPoint2(guid, array);

                return true;
            }
            catch
            {
                string[] aStrParam = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, aStrParam);
                return false;
            }
        }

        /// <summary>
        /// Replaces the stored channel data for the series' original part. The original part index
        /// from SeriesData selects the slot, and fresh MemoryBasedChannel objects sized to each
        /// array receive the X values in CanaleTempi and the Y values in CoordinatePuntiCanale. Any
        /// previous channel objects in those slots are dropped.
        /// </summary>
        public void SetSeriesPointToMemoryChannel(string GUIDs, double[] xValues, double[] yValues)
        {
            int originalPartIndex = SeriesData.GetOriginalPartIndex(GUIDs);
            mainLogPart.CanaleTempi[originalPartIndex] = new MemoryBasedChannel(xValues.Length);
            mainLogPart.CanaleTempi[originalPartIndex].SetValues(xValues);
            mainLogPart.CoordinatePuntiCanale[originalPartIndex] = new MemoryBasedChannel(yValues.Length);
            mainLogPart.CoordinatePuntiCanale[originalPartIndex].SetValues(yValues);
        }

        /// <summary>
        /// Replaces the points of the series on the main chart only, according to its line type.
        /// Types 0 and 4 use the points as given. Types 1/5, 2/6 and 3/7 first pass them through
        /// BuildStepBeforePoints, BuildStepAfterPoints and BuildMidpointStepPoints respectively.
        /// Any other type returns without change.
        /// </summary>
        public void SetSeriesPoint2(string GUIDs, SeriesPoint[] aPoints)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (lineType)
            {
                // Unknown line types return before SeriesData's X value count is touched.
                default:
                    return;
                case 0:
                    {
                        int seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Type 0 assigns the caller's array directly, with no transformation.
                            mainChart.ViewXY.PointLineSeries[seriesIndex].Points = aPoints;
                            // The count is read back from the series after assignment rather than
                            // taken from aPoints, so it matches what the chart actually holds.
                            SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[seriesIndex].Points.Length);
                        }
                        break;
                    }
                case 1:
                    {
                        int seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // The helper may return a different number of points than it received,
                            // which is why the count is taken from the series afterwards.
                            mainChart.ViewXY.PointLineSeries[seriesIndex].Points = BuildStepBeforePoints(aPoints);
                            SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[seriesIndex].Points.Length);
                        }
                        break;
                    }
                case 2:
                    {
                        int seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Type 2 uses BuildStepAfterPoints and records the count in the same
                            // way as the other line types.
                            mainChart.ViewXY.PointLineSeries[seriesIndex].Points = BuildStepAfterPoints(aPoints);
                            SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[seriesIndex].Points.Length);
                        }
                        break;
                    }
                case 3:
                    {
                        int seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Type 3 uses BuildMidpointStepPoints and records the resulting length
                            // as the X value count.
                            mainChart.ViewXY.PointLineSeries[seriesIndex].Points = BuildMidpointStepPoints(aPoints);
                            SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[seriesIndex].Points.Length);
                        }
                        break;
                    }
                case 4:
                    {
                        int seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Area series need AreaSeriesPoint values, so a same-length array is
                            // created by resizing an empty one. X and Y are then copied field by
                            // field from the SeriesPoint input.
                            AreaSeriesPoint[] areaPoints = new AreaSeriesPoint[0];
                            Array.Resize(ref areaPoints, aPoints.Length);
                            // For area types, the count is taken from the point array before it is
                            // assigned, which is the same length that ends up in the series.
                            SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                            for (int i = 0; i < aPoints.Length; i++)
                            {
                                areaPoints[i].X = aPoints[i].X;
                                areaPoints[i].Y = aPoints[i].Y;
                            }
                            mainChart.ViewXY.AreaSeries[seriesIndex].Points = areaPoints;
                        }
                        break;
                    }
                case 5:
                    {
                        int seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // aPoints is replaced by the step-before version before conversion, so
                            // both the recorded count and the copied values reflect the
                            // transformed points.
                            aPoints = BuildStepBeforePoints(aPoints);
                            AreaSeriesPoint[] areaPoints = new AreaSeriesPoint[0];
                            Array.Resize(ref areaPoints, aPoints.Length);
                            SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                            for (int j = 0; j < aPoints.Length; j++)
                            {
                                areaPoints[j].X = aPoints[j].X;
                                areaPoints[j].Y = aPoints[j].Y;
                            }
                            mainChart.ViewXY.AreaSeries[seriesIndex].Points = areaPoints;
                        }
                        break;
                    }
                case 6:
                    {
                        int seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Type 6 converts the step-after version of the points to area points.
                            aPoints = BuildStepAfterPoints(aPoints);
                            AreaSeriesPoint[] areaPoints = new AreaSeriesPoint[0];
                            Array.Resize(ref areaPoints, aPoints.Length);
                            SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                            for (int k = 0; k < aPoints.Length; k++)
                            {
                                areaPoints[k].X = aPoints[k].X;
                                areaPoints[k].Y = aPoints[k].Y;
                            }
                            mainChart.ViewXY.AreaSeries[seriesIndex].Points = areaPoints;
                        }
                        break;
                    }
                case 7:
                    {
                        int seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Type 7 converts the midpoint-step version in the same way before
                            // assignment.
                            aPoints = BuildMidpointStepPoints(aPoints);
                            AreaSeriesPoint[] areaPoints = new AreaSeriesPoint[0];
                            Array.Resize(ref areaPoints, aPoints.Length);
                            SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                            for (int l = 0; l < aPoints.Length; l++)
                            {
                                areaPoints[l].X = aPoints[l].X;
                                areaPoints[l].Y = aPoints[l].Y;
                            }
                            mainChart.ViewXY.AreaSeries[seriesIndex].Points = areaPoints;
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Styles an existing main-chart series for the guid. It sets line and point colours from
        /// color after AdjustColorForBackground, sets the line width and makes the points one pixel
        /// wider and taller, sets the title text with a gradient fill derived from the line colour,
        /// and sets visibility. It also subscribes the series mouse-over handlers. A guid not on
        /// mainChart or a line type outside 0–7 changes nothing.
        /// </summary>
        private void ApplySeriesStyle(string guid, string title, Color color, int width, bool visible)
        {
            int lineType = Convert.ToInt32(SeriesData.GetLineType(guid));
            switch (lineType)
            {
                default:
                    return;
                case 0:
                case 1:
                case 2:
                case 3:
                    {
                        // Only the main chart is styled here, and the overview chart's series are
                        // not touched by this method.
                        int seriesIndex = GetLineSeriesIndex(mainChart, guid);
                        if (seriesIndex >= 0)
                        {
                            PointLineSeries pointLineSeries = mainChart.ViewXY.PointLineSeries[seriesIndex];
                            ((PointLineSeriesBase)pointLineSeries).LineStyle.Color = AdjustColorForBackground(color);
                            ((PointLineSeriesBase)pointLineSeries).PointStyle.Color1 = AdjustColorForBackground(color);
                            ((PointLineSeriesBase)pointLineSeries).PointStyle.Color2 = AdjustColorForBackground(color);
                            ((PointLineSeriesBase)pointLineSeries).PointStyle.Color3 = AdjustColorForBackground(color);
                            ((PointLineSeriesBase)pointLineSeries).LineStyle.Width = (float)width;
                            ((PointLineSeriesBase)pointLineSeries).PointStyle.Width = (float)(width + 1);
                            ((PointLineSeriesBase)pointLineSeries).PointStyle.Height = (float)(width + 1);
                            ((TitleBase)((PointLineSeriesBase)pointLineSeries).Title).Text = title;
                            ((PointLineSeriesBase)pointLineSeries).Title.HorizontalAlign = (AlignmentHorizontal)3;
                            ((BorderedFilledTitle)((PointLineSeriesBase)pointLineSeries).Title).Fill.Style = (RectFillStyle)1;
                            ((TitleBase)((PointLineSeriesBase)pointLineSeries).Title).Color = Color.White;
                            ((BorderedFilledTitle)((PointLineSeriesBase)pointLineSeries).Title).Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, ((PointLineSeriesBase)pointLineSeries).LineStyle.Color), 50.0);
                            ((BorderedFilledTitle)((PointLineSeriesBase)pointLineSeries).Title).Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, ((PointLineSeriesBase)pointLineSeries).LineStyle.Color), 50.0);
                            ((SeriesBaseXY)pointLineSeries).Visible = visible;
                            ((MouseItemBase)pointLineSeries).MouseOverOn += OnSeriesMouseOverOn;
                            ((MouseItemBase)pointLineSeries).MouseOverOff += OnSeriesMouseOverOff;
                        }
                        break;
                    }
                case 4:
                case 5:
                case 6:
                case 7:
                    // The area branch follows the same steps as the line branch. It also sets the
                    // fill of the area itself from the same colour gradients and sets a vertical
                    // alignment for the title.
                    int areaIndex = GetAreaSeriesIndex(mainChart, guid);
                    if (areaIndex >= 0)
                    {
                        AreaSeries areaSeries = mainChart.ViewXY.AreaSeries[areaIndex];
                        ((PointLineSeriesBase)areaSeries).LineStyle.Color = AdjustColorForBackground(color);
                        ((HighLowSeriesBase)areaSeries).Fill.Color = AdjustColorForBackground(color);
                        ((HighLowSeriesBase)areaSeries).Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, ((PointLineSeriesBase)areaSeries).LineStyle.Color), 50.0);
                        ((HighLowSeriesBase)areaSeries).Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, ((PointLineSeriesBase)areaSeries).LineStyle.Color), 50.0);
                        ((PointLineSeriesBase)areaSeries).LineStyle.Width = (float)width;
                        ((PointLineSeriesBase)areaSeries).PointStyle.Width = (float)(width + 1);
                        ((PointLineSeriesBase)areaSeries).PointStyle.Height = (float)(width + 1);
                        ((TitleBase)((PointLineSeriesBase)areaSeries).Title).Text = title;
                        ((PointLineSeriesBase)areaSeries).Title.HorizontalAlign = (AlignmentHorizontal)3;
                        ((PointLineSeriesBase)areaSeries).Title.VerticalAlign = (AlignmentVertical)2;
                        ((BorderedFilledTitle)((PointLineSeriesBase)areaSeries).Title).Fill.Style = (RectFillStyle)1;
                        ((TitleBase)((PointLineSeriesBase)areaSeries).Title).Color = Color.White;
                        ((BorderedFilledTitle)((PointLineSeriesBase)areaSeries).Title).Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, ((PointLineSeriesBase)areaSeries).LineStyle.Color), 50.0);
                        ((BorderedFilledTitle)((PointLineSeriesBase)areaSeries).Title).Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, ((PointLineSeriesBase)areaSeries).LineStyle.Color), 50.0);
                        ((SeriesBaseXY)areaSeries).Visible = visible;
                        ((MouseItemBase)areaSeries).MouseOverOn += OnSeriesMouseOverOn;
                        ((MouseItemBase)areaSeries).MouseOverOff += OnSeriesMouseOverOff;
                    }
                    // The area branch ends here, after the area series has been fully styled and
                    // subscribed to the mouse-over handlers.
                    break;
            }
        }
        #endregion
    }
}
