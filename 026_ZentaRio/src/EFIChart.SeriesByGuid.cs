/*
 * Keeps each chart series, addressed by a GUID string, in step between mainChart and
 * overviewChart. The helpers read the series' line type from SeriesData to pick PointLineSeries
 * (NONE, CARICO, AVANZAMENTO, COPPIA) or AreaSeries (AREA_MAX, AREA_MIN, MARK_POWER,
 * MARK_AVANZAMENTO), then find the series through a per-GUID cached index or a search by Tag.
 * ApplySeriesLineType rebuilds one series under a new type: it reloads raw or formula data,
 * removes the old series from both charts, then creates, fills, restyles and clones the new one,
 * rolling back on failure. RemoveSeriesFromChart calls ResetTemporarySeriesIndexes, so later
 * lookups search again. The remaining methods read or change width, colour, visibility, points and
 * solved values for one GUID.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ElneTix;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Views.ViewXY;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Titles;
using Microsoft.VisualBasic.CompilerServices;
using RemotableChartValueGetSetInterface;
using CalneZa;
using System.Xml.Serialization;
using ECTSCLibrary2;
using Microsoft.VisualBasic;


namespace ZentaRio
{
    public partial class EFIChart
    {
        /// <summary>
        /// Rebuilds the series identified by GUIDs as type LineType in both charts. ExLineType only
        /// decides whether anything happens; the old series to remove is located through the type
        /// still stored in SeriesData, not through ExLineType.
        /// </summary>
        public void ApplySeriesLineType(string GUIDs, int ExLineType, int LineType)
        {
            // The arrays start empty and are refilled in whichever branch runs; each branch resets
            // them again before loading.
            double[] YValues;
            double[] XValues;
            YValues = new double[0];
            XValues = new double[0];
            // Overwritten by the axis lookup below before it is used; it stays 0 only when the two
            // types are equal and nothing runs.
            int mainAxisIndex = 0;

            // Nothing is rebuilt when the requested type equals the current one, so calling this
            // with an unchanged type leaves both charts and SeriesData as they are.
            if (ExLineType != LineType)
            {
                // Both update blocks are opened before any series is touched and closed after
                // RefreshCursorValues; a return added inside this block would skip the matching
                // End calls.
                BeginPrimaryChartUpdate();
                BeginSecondaryChartUpdate();
                // Series on the SX side read their raw channel from mainLogPart; all other series
                // read it from comparedLogPart. A series that has a formula is evaluated instead,
                // whatever its side.
                if ((short)SeriesData.GetSide(GUIDs) == (short)CommonEnums.SIDE.SX)
                {
                    // The formula text is read per GUID; an empty text selects the stored channel
                    // data, while any other text goes through TryEvaluateFormulaSeries.
                    string FormulaString = SeriesData.GetFormula(GUIDs);
                    XValues = new double[0];
                    YValues = new double[0];
                    if (FormulaString != "")
                    {
                        double TempFormulaMinX = double.MaxValue;
                        double TempFormulaMaxX = double.MinValue;
                        double TempFormulaMinY = double.MaxValue;
                        double TempFormulaMaxY = double.MinValue;
                        // The min/max accumulators start at opposite extremes, so the first
                        // evaluated value replaces them. Only the X/Y arrays are used afterwards;
                        // the ranges are discarded.
                        TryEvaluateFormulaSeries(FormulaString, ref XValues, ref TempFormulaMinX, ref TempFormulaMaxX, ref YValues, ref TempFormulaMinY, ref TempFormulaMaxY);
                    }
                    else
                    {
                        // Times come from CanaleTempi and values from CoordinatePuntiCanale, both
                        // at the series' original part index, so X and Y stay paired index by
                        // index.
                        mainLogPart.CanaleTempi[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref XValues);
                        mainLogPart.CoordinatePuntiCanale[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref YValues);
                    }
                }
                else
                {
                    // Same steps as the SX branch; the formula path is identical, and only the
                    // channel source changes to comparedLogPart.
                    string FormulaString = SeriesData.GetFormula(GUIDs);
                    XValues = new double[0];
                    YValues = new double[0];
                    if (FormulaString != "")
                    {
                        double TempFormulaMinX = double.MaxValue;
                        double TempFormulaMaxX = double.MinValue;
                        double TempFormulaMinY = double.MaxValue;
                        double TempFormulaMaxY = double.MinValue;
                        TryEvaluateFormulaSeries(FormulaString, ref XValues, ref TempFormulaMinX, ref TempFormulaMaxX, ref YValues, ref TempFormulaMinY, ref TempFormulaMaxY);
                    }
                    else
                    {
                        // For a series that is not on the SX side, the original part index points
                        // into the channel arrays of comparedLogPart, not of mainLogPart.
                        comparedLogPart.CanaleTempi[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref XValues);
                        comparedLogPart.CoordinatePuntiCanale[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref YValues);
                    }
                }

                // The axis index must be read before the series is removed, because the lookup
                // goes through the series itself and returns -1 once it is gone.
                mainAxisIndex = GetAssignedYAxisIndex(mainChart, GUIDs);
                // Removal finds the series through the line type stored in SeriesData, which is
                // still the old type here. SetLineType runs only after CreateSeries, so the old
                // series is looked up in the collection where it really lives (PointLineSeries or
                // AreaSeries).
                RemoveSeriesFromChart(mainChart, GUIDs);

                // Same rule as for the main chart: read the overview axis index while the overview
                // series still exists, then remove it.
                int overviewAxisIndex = GetAssignedYAxisIndex(overviewChart, GUIDs);
                // This second removal again calls ResetTemporarySeriesIndexes, so the lookups made
                // while the new series is built start with a fresh search.
                RemoveSeriesFromChart(overviewChart, GUIDs);

                // The flag gates each later stage; every rollback sets it, so after one failure no
                // further building step runs and control goes straight to the closing calls.
                bool failed = false;
                try
                {
                    // The new series is placed on the main-chart Y axis the old series used, so a
                    // type change keeps the curve on its own axis.
                    CreateSeries(GUIDs, mainChart.ViewXY.YAxes[mainAxisIndex], LineType);
                    // The new type is stored only after the series was created. If CreateSeries
                    // throws, SeriesData keeps the old type, and the cleanup below searches with
                    // that old type.
                    SeriesData.SetLineType(GUIDs, LineType);
                }
                catch
                {
                    // No description strings are passed; message number 51 is shown with ownerForm
                    // as owner and only an OK button, the same call used by every rollback in this
                    // method.
                    string[] ErrorDescription = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, ErrorDescription);

                    // This rollback undoes a failed main-chart creation. The series entry in
                    // SeriesData is dropped as well, so after a failure the GUID no longer exists
                    // anywhere.
                    RemoveSeriesFromChart(mainChart, GUIDs);

                    //Asse non creato
                    mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);

                    SeriesData.Remove(GUIDs);
                    // Setting the flag skips point filling, styling and overview cloning below.
                    failed = true;
                }

                // Entered only when CreateSeries and SetLineType both completed, so from here
                // SeriesData holds LineType and every lookup searches the collection of the new
                // type.
                if (failed == false)
                {
                    // Points are filtered with mainTimeOffset before they go into the new series. If
                    // this fails, only the main chart is rolled back, because the overview series
                    // has not been created yet at this point.
                    if (!SetFilteredSeriesPoints(GUIDs, YValues, XValues, mainTimeOffset, SeriesData.GetSide(GUIDs)))
                    {
                        // This removal searches the collection of the new type, because
                        // SetLineType has already run, so it finds the series that CreateSeries
                        // just added.
                        RemoveSeriesFromChart(mainChart, GUIDs);

                        //Asse non settato
                        mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);

                        // In this rollback the overview series is already gone, so no overview
                        // axis is touched.
                        SeriesData.Remove(GUIDs);
                        failed = true;
                    }

                    // Reached only after the new main series holds its filtered points.
                    if (failed == false)
                    {
                        // The series object is new, so factory name, colour, thickness and
                        // visibility from SeriesData are applied again. Without this step the
                        // rebuilt series would show default styling.
                        ApplySeriesStyle(GUIDs, SeriesData.GetChannelFactoryName(GUIDs), SeriesData.GetColor(GUIDs), SeriesData.GetThickness(GUIDs), SeriesData.GetSeriesVisible(GUIDs));
                        // The overview Y axis index read before the old overview series was
                        // removed is reused here, so the clone goes onto the axis that series
                        // used.
                        try
                        {
                            // The overview copy is built only after the main series has its points
                            // and style, so it is cloned from a complete series. A failure here
                            // rolls back both charts.
                            ClonedSeriesToZoomChartOnCurrentZoomXAxis(GUIDs, overviewChart.ViewXY.YAxes[overviewAxisIndex], SeriesData.GetSeriesVisible(GUIDs));
                        }
                        catch (Exception e)
                        {
                            // The exception message goes to the debug output before the user
                            // message, which carries no details of the cause.
                            CommonModuleAC.SuperDebugPrint(e.Message);
                            string[] ErrorDescription = null;
                            LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, ErrorDescription);

                            // Undo runs in reverse of the build order, overview first and main
                            // second; both removals search with LineType, which SeriesData already
                            // holds.
                            RemoveSeriesFromChart(overviewChart, GUIDs);

                            //Asse non creato
                            overviewChart.ViewXY.YAxes.Remove(overviewChart.ViewXY.YAxes[overviewAxisIndex]);

                            RemoveSeriesFromChart(mainChart, GUIDs);

                            //Asse non creato
                            mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);

                            SeriesData.Remove(GUIDs);
                            failed = true;
                        }
                    }
                }
                // All three outcomes, success and both rollbacks, end here, so cursor values are
                // always refreshed and both update blocks are always closed.
                RefreshCursorValues(-1);
                // The two update blocks are closed in the same order in which they were opened at
                // the start of the block.
                EndPrimaryChartUpdate();
                EndSecondaryChartUpdate();
            }
        }

        /// <summary>
        /// The cached index is kept per GUID, not per chart, and the same value is used for both
        /// the main and the overview chart. A negative cache value falls back to a linear search by
        /// Tag.
        /// </summary>
        private int GetLineSeriesIndex(LightningChartUltimate ThisChart, string GUIDs)
        {
            // A cached value of 0 or more is returned as is, without checking that the series at
            // that position carries this GUID; for example a cache of 3 returns 3 directly, while
            // -1 starts the search.
            int seriesIndex = Convert.ToInt32(SeriesData.GetTemporarySeriesIndex(GUIDs));
            if (seriesIndex < 0)
                seriesIndex = FindLineSeriesIndex(ThisChart, GUIDs);
            return seriesIndex;
        }

        /// <summary>
        /// Linear search matching the series Tag against the GUID. On a hit the position is stored
        /// as the cached index; when nothing matches, -1 is returned and the cache is left
        /// unchanged.
        /// </summary>
        private int FindLineSeriesIndex(LightningChartUltimate ThisChart, string GUIDs)
        {
            int foundIndex = -1;
            int i = 0;
            i = 0;
            // The bound is read on each pass, and an empty collection returns -1 without entering
            // the loop.
            while (i < ThisChart.ViewXY.PointLineSeries.Count)
            {
                // The Tag is cast to string and compared with ==, which is ordinal and
                // case-sensitive, so GUIDs must equal the stored Tag exactly; a Tag that is
                // neither null nor a string makes the cast throw.
                if ((string)ThisChart.ViewXY.PointLineSeries[i].Tag == GUIDs)
                {
                    foundIndex = i;
                    // The position stored here is what later Get calls return without searching,
                    // until the indexes are reset.
                    SeriesData.SetTemporarySeriesIndex(GUIDs, foundIndex);
                    // Stopping at the first hit means that when two series share a Tag, only the
                    // lower index is ever found.
                    break;
                }
                i++;
            }
            return foundIndex;
        }

        /// <summary>
        /// Area counterpart of GetLineSeriesIndex; it shares the same per-GUID cache.
        /// </summary>
        private int GetAreaSeriesIndex(LightningChartUltimate ThisChart, string GUIDs)
        {
            int seriesIndex = Convert.ToInt32(SeriesData.GetTemporarySeriesIndex(GUIDs));
            if (seriesIndex < 0)
                seriesIndex = FindAreaSeriesIndex(ThisChart, GUIDs);
            return seriesIndex;
        }

        /// <summary>
        /// Searches AreaSeries by Tag. It returns -1 when nothing matches and caches the index on a
        /// hit.
        /// </summary>
        private int FindAreaSeriesIndex(LightningChartUltimate ThisChart, string GUIDs)
        {
            int foundIndex = -1;
            int i = 0;
            i = 0;
            // Same search as FindLineSeriesIndex but over AreaSeries; an empty collection returns
            // -1 at once.
            while (i < ThisChart.ViewXY.AreaSeries.Count)
            {
                // Exact, case-sensitive match on the string Tag, as in the line search.
                if ((string)ThisChart.ViewXY.AreaSeries[i].Tag == GUIDs)
                {
                    foundIndex = i;
                    SeriesData.SetTemporarySeriesIndex(GUIDs, foundIndex);
                    break;
                }
                i++;
            }
            return foundIndex;
        }

        /// <summary>
        /// Applies one thickness to the series in both charts. The collection comes from the type
        /// stored in SeriesData, and a type outside the eight handled ones changes nothing.
        /// </summary>
        private void SetSeriesLineWidth(string GUIDs, int NewThickness)
        {
            // Reused for the main lookup and then for the overview lookup.
            int seriesIndex = 0;

            // The stored type is converted to int so it can be compared with the enum values cast
            // to int in the case labels.
            switch (Convert.ToInt32(SeriesData.GetLineType(GUIDs)))
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        // This lookup may store the index in the per-GUID cache, which the
                        // overview lookup below then reads.
                        seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Work is skipped when the width is already equal. Point markers are
                            // kept one pixel larger than the line, e.g. thickness 2 gives 3x3
                            // points.
                            if (((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Width != (float)NewThickness)
                            {
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Width = (float)NewThickness;
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Width = (float)NewThickness + 1f;
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Height = (float)NewThickness + 1f;
                            }
                        }

                        // When the main lookup has already set the cache, this returns the same
                        // number and reads overviewChart's collection at that position.
                        seriesIndex = GetLineSeriesIndex(overviewChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Same equality check and one-pixel point margin as for the main
                            // chart.
                            if (((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Width != (float)NewThickness)
                            {
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Width = (float)NewThickness;
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Width = (float)NewThickness + 1f;
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Height = (float)NewThickness + 1f;
                            }
                        }

                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        // As in the line branch, the area lookup may fill the shared cache that
                        // the overview lookup below reads.
                        seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Area series have no point markers, so only the line width follows
                            // the thickness.
                            if (((PointLineSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Width != (float)NewThickness)
                            {
                                ((PointLineSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Width = (float)NewThickness;
                            }
                        }

                        seriesIndex = GetAreaSeriesIndex(overviewChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // The overview area series gets only the line width, like the main
                            // one.
                            if (((PointLineSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Width != (float)NewThickness)
                            {
                                ((PointLineSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Width = (float)NewThickness;
                            }
                        }

                        break;
                    }
                // An unknown type leaves both charts unchanged.
                default:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        /// Applies newcolor to the series and its assigned Y axis in both charts; line series also
        /// get it on all three point colours, and area series get a fill gradient derived from it.
        /// </summary>
        private void SetSeriesLineColor(string GUIDs, Color newcolor)
        {
            int seriesIndex = 0;
            int axisIndex = 0;
            int overviewIndex = 0;

            switch (Convert.ToInt32(SeriesData.GetLineType(GUIDs)))
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        seriesIndex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // Colour is compared on the line only. When it differs, the line, all
                            // three point colours and the assigned Y axis are repainted together;
                            // when it is equal, the axis is left alone.
                            if (((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Color != newcolor)
                            {
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).LineStyle.Color = newcolor;
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Color1 = newcolor;
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Color2 = newcolor;
                                ((PointLineSeriesBase)mainChart.ViewXY.PointLineSeries[seriesIndex]).PointStyle.Color3 = newcolor;
                                // The axis lookup goes back through SeriesData and the cache, so
                                // it reads AssignYAxisIndex from the series found above.
                                axisIndex = GetAssignedYAxisIndex(mainChart, GUIDs);
                                // A negative axis index means no series was found for this chart,
                                // so no axis is coloured.
                                if (axisIndex >= 0)
                                {
                                    ((AxisBase)mainChart.ViewXY.YAxes[axisIndex]).AxisColor = newcolor;
                                }
                            }
                        }

                        // Looked up independently of the main-chart result, so the overview copy
                        // is recoloured even when the main series is missing or already has this
                        // colour.
                        overviewIndex = GetLineSeriesIndex(overviewChart, GUIDs);
                        if (overviewIndex >= 0)
                        {
                            if (((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[overviewIndex]).LineStyle.Color != newcolor)
                            {
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[overviewIndex]).LineStyle.Color = newcolor;
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[overviewIndex]).PointStyle.Color1 = newcolor;
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[overviewIndex]).PointStyle.Color2 = newcolor;
                                ((PointLineSeriesBase)overviewChart.ViewXY.PointLineSeries[overviewIndex]).PointStyle.Color3 = newcolor;
                                int overviewAxisIndex = GetAssignedYAxisIndex(overviewChart, GUIDs);
                                if (overviewAxisIndex >= 0)
                                {
                                    ((AxisBase)overviewChart.ViewXY.YAxes[overviewAxisIndex]).AxisColor = newcolor;
                                }
                            }
                        }

                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        seriesIndex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            // The fill is computed with CalcGradient: Color from a white and
                            // GradientColor from a black, each at alpha 200, each paired with
                            // newcolor at alpha 200 and the same argument 50.
                            if (((PointLineSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Color != newcolor)
                            {
                                ((PointLineSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Color = newcolor;
                                ((HighLowSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, newcolor), 50);
                                ((HighLowSeriesBase)mainChart.ViewXY.AreaSeries[seriesIndex]).Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, newcolor), 50);
                                axisIndex = GetAssignedYAxisIndex(mainChart, GUIDs);
                                if (axisIndex >= 0)
                                {
                                    ((AxisBase)mainChart.ViewXY.YAxes[axisIndex]).AxisColor = newcolor;
                                }
                            }
                        }

                        // The overview area series is checked and recoloured on its own, as in the
                        // line branch.
                        seriesIndex = GetAreaSeriesIndex(overviewChart, GUIDs);
                        if (seriesIndex >= 0)
                        {
                            if (((PointLineSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Color != newcolor)
                            {
                                ((PointLineSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).LineStyle.Color = newcolor;
                                ((HighLowSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, newcolor), 50);
                                ((HighLowSeriesBase)overviewChart.ViewXY.AreaSeries[seriesIndex]).Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, newcolor), 50);
                                // overviewIndex is reused here to hold the overview Y axis index,
                                // not a series index.
                                overviewIndex = GetAssignedYAxisIndex(overviewChart, GUIDs);
                                if (overviewIndex >= 0)
                                {
                                    ((AxisBase)overviewChart.ViewXY.YAxes[overviewIndex]).AxisColor = newcolor;
                                }
                            }
                        }

                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns 0 when the series is not found or the stored type is not one of the eight
        /// handled types.
        /// </summary>
        public double GetXValueFromGUID(LightningChartUltimate lochart, string GUIDs, int index)
        {
            // This initial value is what a missing series or an unhandled type returns.
            double result = 0;
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // The point index is used without a range check, so callers must keep
                            // it within 0 to Points.Length - 1, or indexing the array throws.
                            result = lochart.ViewXY.PointLineSeries[tempindex].Points[index].X;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // Same requirement on the point index as in the line branch.
                            result = lochart.ViewXY.AreaSeries[tempindex].Points[index].X;
                        }
                        break;
                    }
            }
            return result;
        }

        /// <summary>
        /// Returns the X values of the series in the given chart; an unknown type or a missing
        /// series gives the empty array created here.
        /// </summary>
        public double[] GetXValuesFromGUID(LightningChartUltimate lochart, string GUIDs)
        {
            double[] result = new double[0];
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // The line branch takes the array straight from GetXValues.
                            result = lochart.ViewXY.PointLineSeries[tempindex].GetXValues();
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // The resized array is replaced right away by the projection, so the
                            // result length always equals the point count.
                            Array.Resize(ref result, lochart.ViewXY.AreaSeries[tempindex].Points.Length);
                            // Each point's X is projected into a new array in point order.
                            result = lochart.ViewXY.AreaSeries[tempindex].Points.Select(H => H.X).ToArray();
                        }
                        break;
                    }
            }

            return result;
        }

        /// <summary>
        /// Reads one Y value by point index from the given chart.
        /// </summary>
        public double GetYValueFromGUID(LightningChartUltimate lochart, string GUIDs, int index)
        {
            double result = 0;
            // A negative index, a missing series or an index past the last point all give 0 rather
            // than an exception.
            if (index >= 0)
            {
                // The type is looked up only after the index check, so a negative index never
                // reaches SeriesData.
                int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
                switch (ChartType)
                {
                    case (int)CommonEnums.TIPO_CURVA.NONE:
                    case (int)CommonEnums.TIPO_CURVA.CARICO:
                    case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                    case (int)CommonEnums.TIPO_CURVA.COPPIA:
                        {
                            int tempindex = GetLineSeriesIndex(lochart, GUIDs);
                            if (tempindex >= 0)
                            {
                                // Guards the upper bound; for example with 100 points, index 99 is
                                // read and index 100 returns 0.
                                if (index < lochart.ViewXY.PointLineSeries[tempindex].Points.Length)
                                {
                                    result = lochart.ViewXY.PointLineSeries[tempindex].Points[index].Y;
                                }
                            }
                            break;
                        }

                    case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                    case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                    case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                    case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                        {
                            int tempindex = GetAreaSeriesIndex(lochart, GUIDs);
                            if (tempindex >= 0)
                            {
                                // Same upper-bound check for area points.
                                if (index < lochart.ViewXY.AreaSeries[tempindex].Points.Length)
                                {
                                    result = lochart.ViewXY.AreaSeries[tempindex].Points[index].Y;
                                }
                            }
                            break;
                        }
                }
            }
            return result;
        }

        public double[] GetYValuesFromGUID(LightningChartUltimate lochart, string GUIDs)
        {
            // -1 for both bounds means the whole series.
            return GetYValuesFromGUID(lochart, GUIDs, -1, -1);
        }

        /// <summary>
        /// Returns the Y values from indmin to indmax, both inclusive, from the given chart; an
        /// unknown type or a missing series gives an empty array.
        /// </summary>
        public double[] GetYValuesFromGUID(LightningChartUltimate lochart, string GUIDs, int indmin, int indmax)
        {
            // Stays empty unless a branch returns a filled copy.
            double[] result = new double[0];
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // If either bound is -1, the full Y array is returned. Otherwise the
                            // bounds are swapped if reversed and both are included, e.g. 3..7
                            // gives 5 values.
                            if (indmin==-1 || indmax==-1)
                                return lochart.ViewXY.PointLineSeries[tempindex].GetYValues();
                            else
                            {
                                if (indmin > indmax)
                                {
                                    int ind = indmin;
                                    indmin = indmax;
                                    indmax = ind;
                                }
                                // The result is sized to the inclusive count, indmax - indmin + 1.
                                Array.Resize(ref result, indmax - indmin + 1);
                                // The full array from GetYValues is sliced here; both bounds must
                                // lie inside the series, or Array.Copy throws.
                                Array.Copy(lochart.ViewXY.PointLineSeries[tempindex].GetYValues(), indmin, result, 0, indmax - indmin + 1);
                                return result;
                            }
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(lochart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // Unlike the line case, the full range is turned into 0..Length-1 and
                            // copied through the same path. An empty area series gives a
                            // zero-length copy.
                            if (indmin == -1 || indmax == -1)
                            {
                                // For example, 10 points become indmin 0 and indmax 9, so 10
                                // values are copied.
                                indmin = 0;
                                indmax = lochart.ViewXY.AreaSeries[tempindex].Points.Length-1;
                            }
                            else
                            {
                                // Reversed bounds are swapped the same way as in the line branch.
                                if (indmin > indmax)
                                {
                                    int ind = indmin;
                                    indmin = indmax;
                                    indmax = ind;
                                }
                            }
                            // Sized to the inclusive count before the copy.
                            Array.Resize(ref result, indmax - indmin + 1);
                            double[] AllY = new double[0];
                            // The resized array is replaced by the projection on the next line, so
                            // the copy source holds one Y per point.
                            Array.Resize(ref AllY, lochart.ViewXY.AreaSeries[tempindex].Points.Length);
                            AllY = lochart.ViewXY.AreaSeries[tempindex].Points.Select(H => H.Y).ToArray();
                            // The copy starts at indmin for the inclusive count; bounds outside
                            // the series make Array.Copy throw.
                            Array.Copy(AllY, indmin, result, 0, indmax - indmin + 1);
                            return result;
                        }
                        break;
                    }
            }
            // Reached for an unknown type or a missing series.
            return result;
        }

        /// <summary>
        /// Returns the main-chart Y axis the series is assigned to, or null when the series or its
        /// type is not found.
        /// </summary>
        public AxisY GetAssignYAxisFromMainChartGUID(string GUIDs)
        {
            AxisY result = null;
            int ind = GetAssignedYAxisIndex(mainChart, GUIDs);
            if (ind >= 0)
            {
                // The assigned index is used directly as a position in YAxes.
                result = mainChart.ViewXY.YAxes[ind];
            }
            return result;
        }

        /// <summary>
        /// Returns -1 for an unknown line type or a missing series. Callers check for &gt;= 0
        /// before indexing YAxes.
        /// </summary>
        private int GetAssignedYAxisIndex(LightningChartUltimate tempLoChart, string GUIDs)
        {
            // Starts at -1, the value callers treat as not found.
            int axisIndex = -1;

            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // The series' AssignYAxisIndex is returned as is, and callers use it
                            // as a position in the chart's YAxes.
                            axisIndex = tempLoChart.ViewXY.PointLineSeries[tempindex].AssignYAxisIndex;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            axisIndex = tempLoChart.ViewXY.AreaSeries[tempindex].AssignYAxisIndex;
                        }
                        break;
                    }
                default:
                    {
                        axisIndex = -1;
                        break;
                    }
            }

            return axisIndex;
        }

        /// <summary>
        /// Public entry point that removes the series from the main chart only; the overview copy
        /// and the SeriesData entry stay.
        /// </summary>
        public bool RemoveSeriesFromMainChartGUIDsString(string GUIDs)
        {
            return RemoveSeriesFromChart(mainChart, GUIDs);
        }

        /// <summary>
        /// Returns true only when a series whose Tag matches was removed.
        /// </summary>
        private bool RemoveSeriesFromChart(LightningChartUltimate tempLoChart, string GUIDs)
        {
            bool result = false;
            // The stored type picks the collection searched, so a series living in the other
            // collection is not found.
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        // Removal always searches fresh instead of trusting the cache, so the
                        // series deleted is the one whose Tag really matches.
                        int tempindex = FindLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            tempLoChart.ViewXY.PointLineSeries.RemoveAt(tempindex);
                            result = true;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = FindAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            tempLoChart.ViewXY.AreaSeries.RemoveAt(tempindex);
                            result = true;
                        }
                        break;
                    }
                default:
                    {
                        break;
                    }
            }
            // Removing a series shifts the positions of the later ones, so every cached index is
            // cleared after any removal attempt, even one that found nothing.
            SeriesData.ResetTemporarySeriesIndexes();
            return result;
        }

        /// <summary>
        /// Reads the current line colour of the series in the given chart.
        /// </summary>
        private Color GetSeriesLineColor(LightningChartUltimate tempLoChart, string GUIDs)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((PointLineSeriesBase)tempLoChart.ViewXY.PointLineSeries[tempindex]).LineStyle.Color;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((PointLineSeriesBase)tempLoChart.ViewXY.AreaSeries[tempindex]).LineStyle.Color;
                        }
                        break;
                    }
            }

            // Black is the fallback when the series cannot be found.
            return Color.Black;
        }

        /// <summary>
        /// Reads the Visible flag of the series in the given chart.
        /// </summary>
        private bool IsSeriesVisible(LightningChartUltimate tempLoChart, string GUIDs)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((SeriesBaseXY)tempLoChart.ViewXY.PointLineSeries[tempindex]).Visible;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((SeriesBaseXY)tempLoChart.ViewXY.AreaSeries[tempindex]).Visible;
                        }
                        break;
                    }
                default:
                    break;
            }

            // A series that cannot be found counts as hidden.
            return false;
        }

        /// <summary>
        /// Shows or hides the series in the given chart only; changing both charts takes one call
        /// for each.
        /// </summary>
        private void SetSeriesVisible(LightningChartUltimate tempLoChart, string GUIDs, bool visible)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // The property is written only on a real change, so setting the same
                            // visibility again does nothing.
                            if (((SeriesBaseXY)tempLoChart.ViewXY.PointLineSeries[tempindex]).Visible != visible)
                            {
                                ((SeriesBaseXY)tempLoChart.ViewXY.PointLineSeries[tempindex]).Visible = visible;
                            }
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            if (((SeriesBaseXY)tempLoChart.ViewXY.AreaSeries[tempindex]).Visible != visible)
                            {
                                ((SeriesBaseXY)tempLoChart.ViewXY.AreaSeries[tempindex]).Visible = visible;
                            }
                        }
                        break;
                    }
                default:
                    break;
            }
        }

        /// <summary>
        /// This reads from the main chart only. When the series is missing, a new empty title is
        /// returned, never null.
        /// </summary>
        private SeriesTitle GetSeriesTitle(string GUIDs)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((SeriesBaseXY)mainChart.ViewXY.PointLineSeries[tempindex]).Title;
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            return ((SeriesBaseXY)mainChart.ViewXY.AreaSeries[tempindex]).Title;
                        }
                        break;
                    }
            }
            return new SeriesTitle();
        }

        /// <summary>
        /// Solves the Y value at XValue on the main chart only and returns true when the solver
        /// reports OK.
        /// </summary>
        private bool TrySolveYValueAtX(string GUIDs, double XValue, out double YValue)
        {
            // The status starts as InvalidData, so a missing series or an unhandled type makes the
            // method return false with YValue 0.
            LineSeriesValueSolveResult Solver = default(LineSeriesValueSolveResult);
            // YValue keeps 0 on every false return.
            YValue = 0;
            Solver.SolveStatus = LineSeriesSolveStatus.InvalidData;
            Solver.YMax = 0; Solver.YMin = 0;

            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // SolveYValueAtXValue replaces the whole result, including its status.
                            Solver = mainChart.ViewXY.PointLineSeries[tempindex].SolveYValueAtXValue(XValue);
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            Solver = mainChart.ViewXY.AreaSeries[tempindex].SolveYValueAtXValue(XValue);
                        }
                        break;
                    }
            }

            // Any status other than OK, including the InvalidData set above, returns false.
            if (Solver.SolveStatus == LineSeriesSolveStatus.OK)
            {
                // The upper Y value of the solve result is reported as the value at X.
                YValue = Solver.YMax;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Clears points in both charts but keeps the series objects, their axes and the SeriesData
        /// entry.
        /// </summary>
        private void ClearSeriesData(string GUIDs)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        // As in the width and colour setters, the overview lookup below reuses
                        // what this main lookup cached.
                        int tempindex3 = GetLineSeriesIndex(mainChart, GUIDs);
                        if (tempindex3 >= 0)
                        {
                            mainChart.ViewXY.PointLineSeries[tempindex3].Clear();
                        }

                        tempindex3 = GetLineSeriesIndex(overviewChart, GUIDs);
                        if (tempindex3 >= 0)
                        {
                            overviewChart.ViewXY.PointLineSeries[tempindex3].Clear();
                        }

                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex3 = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (tempindex3 >= 0)
                        {
                            mainChart.ViewXY.AreaSeries[tempindex3].Clear();
                        }

                        tempindex3 = GetAreaSeriesIndex(overviewChart, GUIDs);
                        if (tempindex3 >= 0)
                        {
                            overviewChart.ViewXY.AreaSeries[tempindex3].Clear();
                        }
                        break;
                    }
                default:
                    break;
            }
        }

        /// <summary>
        /// All outputs start at 0, so a missing series yields point (0,0) at index 0.
        /// </summary>
        private void SolveNearestDataPoint(string GUIDs, double XMousePos, double YMousePos, out double XNearestPoint, out double YNearestPoint, out int PointIndex)
        {
            // These defaults stay when the type is unknown or the series is missing.
            XNearestPoint = 0;
            YNearestPoint = 0;
            PointIndex = 0;
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));

            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // Line series are solved from both mouse coordinates and fill all
                            // three outputs directly.
                            mainChart.ViewXY.PointLineSeries[tempindex].SolveNearestDataPointByValue(XMousePos, YMousePos, out XNearestPoint, out YNearestPoint, out PointIndex);
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(mainChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            // Area series are solved by X only; the mouse Y is not used. When no
                            // data point index is available (negative), the X reported by the
                            // solver is used instead of a point's X.
                            LineSeriesValueSolveResult lvsr = mainChart.ViewXY.AreaSeries[tempindex].SolveYValueAtXValue(XMousePos);
                            // The upper Y of the solve result is reported as the nearest point's
                            // Y.
                            YNearestPoint = lvsr.YMax;
                            PointIndex = lvsr.NearestDataPointIndex;
                            if (PointIndex < 0)
                                XNearestPoint = lvsr.NearestX;
                            else
                                XNearestPoint = mainChart.ViewXY.AreaSeries[tempindex].Points[PointIndex].X;
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Marks the series data as changed so the chart redraws it. A missing series is ignored.
        /// </summary>
        private void InvalidateSeriesData(LightningChartUltimate tempLoChart, string GUIDs)
        {
            int ChartType = Convert.ToInt32(SeriesData.GetLineType(GUIDs));
            switch (ChartType)
            {
                case (int)CommonEnums.TIPO_CURVA.NONE:
                case (int)CommonEnums.TIPO_CURVA.CARICO:
                case (int)CommonEnums.TIPO_CURVA.AVANZAMENTO:
                case (int)CommonEnums.TIPO_CURVA.COPPIA:
                    {
                        int tempindex = GetLineSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            tempLoChart.ViewXY.PointLineSeries[tempindex].InvalidateData();
                        }
                        break;
                    }

                case (int)CommonEnums.TIPO_CURVA.AREA_MAX:
                case (int)CommonEnums.TIPO_CURVA.AREA_MIN:
                case (int)CommonEnums.TIPO_CURVA.MARK_POWER:
                case (int)CommonEnums.TIPO_CURVA.MARK_AVANZAMENTO:
                    {
                        int tempindex = GetAreaSeriesIndex(tempLoChart, GUIDs);
                        if (tempindex >= 0)
                        {
                            tempLoChart.ViewXY.AreaSeries[tempindex].InvalidateData();
                        }
                        break;
                    }
            }
        }
    }
}
