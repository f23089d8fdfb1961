/*
 * Keeps the chart's cursor readouts current and handles the series grid. RefreshCursorValues
 * formats the X position of up to two cursors into labels. It samples each series at those
 * positions and stores current values and between-cursor statistics in SeriesData. It then stacks
 * one title per visible series and fills a summary annotation. SyncCursorPositions and
 * PullCursorsFromSecondary copy X positions between pairs of cursors (secondaryCursor with
 * primaryCursor, FourthCursor with Cursor2); PullCursorsFromSecondary sets IsSyncing so the
 * refresh skips axis scrolling. SetLastUsedCursorIndex picks the cursor that drives titles and
 * annotation, and the grid code toggles event handlers and builds a right-click menu that copies
 * one cell value to all selected rows.
 */
using System;
using System.Text;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using CalneZa;
using ElneTix;
using System.Linq;
using DevComponents.DotNetBar;
using System.Globalization;
using Arction.WinForms.Charting.Views.ViewXY;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Titles;


namespace ZentaRio
{
    public partial class EFIChart : System.Windows.Forms.UserControl
    {
        #region private functions
        /// <summary>
        /// cursorIndex 0 means primaryCursor and 1 means Cursor2; only these two scroll the axis.
        /// Any other value, such as the -1 passed by SetLastUsedCursorIndex, skips scrolling and
        /// resamples both cursors, because sampling cursor 1 needs cursorIndex != 1 and sampling
        /// cursor 2 needs cursorIndex != 0.
        /// </summary>
        private void RefreshCursorValues(int cursorIndex)
        {
            // An empty grid returns before any flag or label is touched.
            if (this.seriesGrid.Rows.Count == 0)
            {
                return;
            }
            float scale = (float)this.FontScalePercent / 100f;
            this.IsRefreshing = true;
            // Both range flags are cleared on every call, and only the one for the moved cursor is
            // set again, from the scroll result.
            this.Cursor1InRange = false;
            this.Cursor2InRange = false;
            if (this.mainChart.ViewXY.LineSeriesCursors.Count == 0)
            {
                return;
            }
            // While positions are being pulled from the secondary cursors (IsSyncing) or during
            // play, the axis is left where it is.
            if (!this.IsSyncing && !this.PlayTask)
            {

                double targetValue = GetCursorXValue();
                if (cursorIndex == 0)
                {
                    // ScrollXAxisToValue's boolean result becomes the in-range flag of the cursor
                    // that moved.
                    this.Cursor1InRange = ScrollXAxisToValue(targetValue);
                }
                else
                {
                    if (cursorIndex == 1)
                    {
                        this.Cursor2InRange = ScrollXAxisToValue(targetValue);
                    }
                }
            }
            double marker1 = this.primaryCursor.ValueAtXAxis;
            // With only one active cursor marker2 equals marker1, so the annotation follows the
            // primary cursor whatever lastUsedCursorIndex holds.
            double marker2 = marker1;
            if (this.ActiveCursorCount == 2)
            {
                marker2 = this.Cursor2.ValueAtXAxis;
            }
            // The annotation is pinned to the last used cursor, lastUsedCursorIndex 0 meaning the primary
            // one.
            double snapmarker;
            if (this.lastUsedCursorIndex == 0)
            {
                snapmarker = marker1;
            }
            else
            {
                snapmarker = marker2;
            }
            AnnotationXY annotation = this.mainChart.ViewXY.Annotations[0];
            // The bottom pixel of the plot margins is converted to a value on the first Y axis, so
            // the annotation is anchored at the bottom edge of the plot at the cursor's X.
            float posy = this.mainChart.ViewXY.GetMarginsRect().Bottom;
            double posyround;

            this.mainChart.ViewXY.YAxes[0].CoordToValue(posy, out posyround, true);
            annotation.TargetAxisValues.X = snapmarker;
            annotation.TargetAxisValues.Y = posyround;
            // scale comes from FontScalePercent, for example 150 gives 1.5, and the result is then
            // divided by fontScale.
            annotation.TextStyle.Font = new Font("Lucida console", scale * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / this.fontScale, FontStyle.Regular);

            // With no series loaded the three labels are cleared, and each one is written only
            // when it is not already empty.
            if (this.SeriesData.Count() > 0)
            {
                // A Time axis, and the Number axis of the oscilloscope (no date axis), hold seconds,
                // which are shown as a number with an optional clock form. Otherwise the axis value
                // is turned back into an absolute date from the part start.
                if (this.mainChart.ViewXY.XAxes[0].ValueType == AxisValueType.Time || this.mainChart.ViewXY.XAxes[0].ValueType == AxisValueType.Number)
                {
                    bool istime = false;
                    // The value is written with significant decimals limited by
                    // tolleranzaTempiCifre, using "." as the separator.
                    string mk = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(this.primaryCursor.ValueAtXAxis, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                    // The clock form in brackets is appended only when the first duration is
                    // positive and StringTimeFromSeconds sets istime.
                    if (this.Duration[0] > 0d)
                    {

                        string Timestamp = ProjectLibrary.StringTimeFromSeconds(this.primaryCursor.ValueAtXAxis, ref istime);
                        if (istime)
                        {
                            mk += " (" + Timestamp + ")";
                        }
                    }
                    this.Cursor1ValueLabel.Text = mk;
                }
                else
                {
                    TimeSpan ts;

                    // The axis value is read as seconds; ts.TotalSeconds gives the same number
                    // back.
                    ts = System.TimeSpan.FromSeconds(this.primaryCursor.ValueAtXAxis);
                    double startofd;

                    startofd = this.overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(this.mainLogPart.DataInizioParte);
                    double time_from_start;

                    // The part start's axis value on the overview chart is subtracted and the rest
                    // is added to the start date. For example, a start at 1000 and a cursor at
                    // 1012.5 give the start date plus 12.5 s.
                    time_from_start = ts.TotalSeconds - startofd;
                    DateTime date_from_start;

                    date_from_start = this.mainLogPart.DataInizioParte.AddSeconds(time_from_start);
                    string time_from_start_string;

                    // FFFFFFF drops trailing zeros of the fraction, and the invariant culture
                    // keeps "/" and ":" whatever the system locale.
                    time_from_start_string = date_from_start.ToString("yyyy/MM/dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture);
                    this.Cursor1ValueLabel.Text = time_from_start_string;
                }


                // The second label and the difference label are filled only when two cursors are
                // active.
                if (this.ActiveCursorCount == 2)
                {
                    bool istime = false;

                    if (this.mainChart.ViewXY.XAxes[0].ValueType == AxisValueType.Time || this.mainChart.ViewXY.XAxes[0].ValueType == AxisValueType.Number)
                    {
                        string m2k = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(this.Cursor2.ValueAtXAxis, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                        if (this.Duration[0] > 0d)
                        {

                            string Timestamp = ProjectLibrary.StringTimeFromSeconds(this.Cursor2.ValueAtXAxis, ref istime);
                            if (istime)
                            {
                                m2k += " (" + Timestamp + ")";
                            }
                        }
                        Cursor2ValueLabel.Text = m2k;
                    }
                    else
                    {
                        TimeSpan ts;

                        ts = System.TimeSpan.FromSeconds(this.Cursor2.ValueAtXAxis);
                        double startofd;

                        startofd = this.overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(this.mainLogPart.DataInizioParte);
                        double time_from_start;

                        time_from_start = ts.TotalSeconds - startofd;
                        DateTime date_from_start;

                        date_from_start = this.mainLogPart.DataInizioParte.AddSeconds(time_from_start);
                        string time_from_start_string;

                        time_from_start_string = date_from_start.ToString("yyyy/MM/dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture);
                        Cursor2ValueLabel.Text = time_from_start_string;
                    }
                    // The difference is Cursor2 minus primaryCursor, so it is negative when the
                    // second cursor is to the left. It is shown in CursorYLabel with the same
                    // number and clock format.
                    string k2k = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(this.Cursor2.ValueAtXAxis - this.primaryCursor.ValueAtXAxis, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");

                    if (this.Duration[0] > 0d)
                    {

                        string Timestamp = ProjectLibrary.StringTimeFromSeconds(this.Cursor2.ValueAtXAxis - this.primaryCursor.ValueAtXAxis, ref istime);
                        if (istime)
                        {
                            k2k += " (" + Timestamp + ")";
                        }
                    }
                    this.CursorYLabel.Text = k2k;
                }
                else
                {
                    // With one cursor the second label and the difference label are emptied.
                    this.Cursor2ValueLabel.Text = "";
                    this.CursorYLabel.Text = "";
                }
            }
            else
            {

                if (Cursor1ValueLabel.Text != "")
                {
                    this.Cursor1ValueLabel.Text = "";
                }

                if (this.Cursor2ValueLabel.Text != "")
                {
                    this.Cursor2ValueLabel.Text = "";
                }

                if (this.CursorYLabel.Text != "")
                {
                    this.CursorYLabel.Text = "";
                }
            }
            StringBuilder stringBuilder = new StringBuilder();
            // One line counter per segment index, 0 to 9, used to stack titles within the same
            // segment.
            int[] pos = new int[10];
            int padding = (int)(float)CalneZa.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier);
            Font font = new Font("Lucida console", scale * (float)CalneZa.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
            // The height of "Ag" covers ascender and descender and, divided by fontScale, gives
            // the step between stacked titles.
            SizeF size = CalneZa.StringModule.DimensionestringaGenerico(this.CreateGraphics(), "Ag", font);
            int lineheight = (int)((float)size.Height / this.fontScale);
            int xStart = 10 + padding;
            // Between-cursor statistics are computed only when at least one of these four columns
            // is visible. Otherwise they are stored as NaN or -1.
            bool isShowComputed = this.seriesGrid.Columns["AverageBetweenCursorsC"].Visible || this.seriesGrid.Columns["MinimumBetweenCursorsC"].Visible || this.seriesGrid.Columns["MaximumBetweenCursorsC"].Visible || this.seriesGrid.Columns["DifferenceC"].Visible;
            for (int i = 0; i < this.seriesGrid.Rows.Count; i++)
            {
                // The GUIDC cell of each row is the key used for every SeriesData lookup and
                // setter below.
                string theguid = Convert.ToString(this.seriesGrid.Rows[i].Cells["GUIDC"].Value);
                string fmt = this.SeriesData.GetFormat(theguid);
                // "---" is the placeholder shown whenever a value cannot be sampled.
                string theCurrentValue1 = "---";
                string theCurrentValue2 = "---";
                // Rows whose series has no Y axis assigned in the main chart are skipped entirely:
                // no stored values, no title and no annotation line.
                if (GetAssignedYAxisIndex(this.mainChart, theguid) >= 0)
                {
                    if (cursorIndex != 1)
                    {
                        int index1;
                        double vv1;

                        // The text shown comes from TrySolveYValueAtX, while the value stored in
                        // SeriesData is vv2, taken from the nearest data point.
                        bool result1 = TrySolveYValueAtX(theguid, this.primaryCursor.ValueAtXAxis, out vv1);
                        double realtargetvalue, vv2;

                        SolveNearestDataPoint(theguid, this.primaryCursor.ValueAtXAxis, vv1, out realtargetvalue, out vv2, out index1);
                        // The index is stored first and then reset to -1 on failure, so -1 is the
                        // stored marker for "no sample at cursor 1".
                        SeriesData.SetCurrentValues1XIndex(theguid, index1);
                        if (result1 && index1 >= 0)
                        {
                            theCurrentValue1 = vv1.ToString(fmt);
                            SeriesData.SetCurrentValues1(theguid, vv2);
                        }
                        else
                        {
                            theCurrentValue1 = "---";
                            SeriesData.SetCurrentValues1(theguid, double.NaN);
                            SeriesData.SetCurrentValues1XIndex(theguid, -1);
                        }
                    }
                    if (this.ActiveCursorCount == 2)
                    {
                        if (cursorIndex != 0)
                        {
                            double vv1;

                            bool result2 = TrySolveYValueAtX(theguid, this.Cursor2.ValueAtXAxis, out vv1);

                            double realtargetvalue, vv2;
                            int index2;

                            SolveNearestDataPoint(theguid, this.Cursor2.ValueAtXAxis, vv1, out realtargetvalue, out vv2, out index2);
                            // Cursor 2 follows the same rule, with -1 marking no sample.
                            SeriesData.SetCurrentValues2XIndex(theguid, index2);
                            if (result2 && index2 >= 0)
                            {
                                theCurrentValue2 = vv1.ToString(fmt);
                                SeriesData.SetCurrentValues2(theguid, vv2);
                            }
                            else
                            {
                                theCurrentValue2 = "---";
                                SeriesData.SetCurrentValues2(theguid, double.NaN);
                                SeriesData.SetCurrentValues2XIndex(theguid, -1);
                            }
                        }
                        // The indices are read back from SeriesData rather than from locals, so a
                        // call for one cursor reuses the other cursor's index stored by an earlier
                        // call.
                        int cv1index = SeriesData.GetCurrentValues1XIndex(theguid);
                        int cv2index = SeriesData.GetCurrentValues2XIndex(theguid);

                        // Statistics need valid samples at both cursors.
                        if (isShowComputed && cv1index >= 0 && cv2index >= 0)
                        {
                            double v1yValue = GetYValueFromGUID(this.mainChart, theguid, cv1index);
                            double v2yValue = GetYValueFromGUID(this.mainChart, theguid, cv2index);
                            double average = 0D;
                            // The minimum and maximum start at the opposite extremes so the first
                            // valued point replaces both.
                            double maximum = System.Double.MinValue;
                            int maximumIndex = -1;
                            double minimum = System.Double.MaxValue;
                            int minimumIndex = -1;
                            double difference = 0D;
                            // Both cursors on the same data point give a single-point result:
                            // difference 0, and average, minimum and maximum equal to that point.
                            if (cv1index == cv2index)
                            {
                                difference = 0D;
                                average = v1yValue;
                                minimum = v1yValue;
                                minimumIndex = cv1index;
                                maximum = v1yValue;
                                maximumIndex = cv1index;
                            }
                            else
                            {
                                // yvalues is indexed from 0 for the lower index, and min and max
                                // indices add the lower of the two indices back.
                                double[] yvalues = GetYValuesFromGUID(this.mainChart, theguid, cv1index, cv2index);
                                // Any exception in the range pass falls back to the single-point
                                // result at cursor 1 with zero difference.
                                try
                                {
                                    difference = v2yValue - v1yValue;
                                    if (cv1index != cv2index)
                                    {
                                        int nonassignedValues = 0;
                                        double totalValues = 0D;
                                        // yvalues is 0-based from the lower index and the loop
                                        // covers both ends. For example, indices 7 and 4 give 4
                                        // points, and yvalues[0] is data index 4.
                                        for (int cursor2 = 0; cursor2 < Math.Abs(cv1index - cv2index) + 1; cursor2++)
                                        {
                                            double tv = yvalues[cursor2];
                                            // Points without a value are counted but left out of
                                            // the minimum, the maximum and the sum.
                                            if (MDFUtility.HasValue(tv))
                                            {
                                                if (tv < minimum)
                                                {
                                                    minimum = tv;
                                                    minimumIndex = cursor2 + Math.Min(cv1index, cv2index);
                                                }
                                                if (tv > maximum)
                                                {
                                                    maximum = tv;
                                                    maximumIndex = cursor2 + Math.Min(cv1index, cv2index);
                                                }
                                                
                                                totalValues += tv;
                                            }
                                            else
                                            {
                                                nonassignedValues++;
                                            }
                                        }
                                        try
                                        {
                                            // The divisor is the number of valued points. For
                                            // example, 4 points with one unassigned give the sum
                                            // divided by 3.
                                            average = totalValues / (Math.Abs(cv2index - cv1index) - nonassignedValues + 1);
                                        }
                                        catch (System.Exception ex)
                                        {
                                            average = 0d;
                                        }

                                    }
                                    else
                                    {
                                        average = v1yValue;
                                        minimum = v1yValue;
                                        minimumIndex = cv1index;
                                        maximum = v1yValue;
                                        maximumIndex = cv1index;
                                    }
                                }
                                catch
                                {
                                    difference = 0D;
                                    average = v1yValue;
                                    minimum = v1yValue;
                                    minimumIndex = cv1index;
                                    maximum = v1yValue;
                                    maximumIndex = cv1index;
                                }
                            }
                            // Results are stored per GUID for the grid's computed columns.
                            SeriesData.SetMinimumBetweenCursors(theguid, minimum);
                            SeriesData.SetMinimumBetweenCursorsIndex(theguid, minimumIndex);
                            SeriesData.SetDifferenceBetweenCursors(theguid, difference);
                            SeriesData.SetAverageBetweenCursors(theguid, average);
                            SeriesData.SetMaximumBetweenCursors(theguid, maximum);
                            SeriesData.SetMaximumBetweenCursorsIndex(theguid, maximumIndex);
                        }
                        else
                        {
                            // NaN and -1 mark statistics as not available for this series.
                            SeriesData.SetMinimumBetweenCursors(theguid, double.NaN);
                            SeriesData.SetMinimumBetweenCursorsIndex(theguid, -1);
                            SeriesData.SetDifferenceBetweenCursors(theguid, double.NaN);
                            SeriesData.SetAverageBetweenCursors(theguid, double.NaN);
                            SeriesData.SetMaximumBetweenCursors(theguid, double.NaN);
                            SeriesData.SetMaximumBetweenCursorsIndex(theguid, -1);
                        }
                    }
                    // Only series visible in the main chart get a title and an annotation line.
                    if (IsSeriesVisible(this.mainChart, theguid))
                    {
                        string channelname = SeriesData.GetChannelDisplayName(theguid);
                        // An empty display name falls back to the factory name.
                        if (channelname == "")
                        {
                            channelname = SeriesData.GetChannelFactoryName(theguid);
                        }
                        string tmptxt = "";
                        Arction.WinForms.Charting.Titles.SeriesTitle lholdTitle_1;
                        lholdTitle_1 = this.GetSeriesTitle(theguid);
                        lholdTitle_1.MoveByMouse = false;
                        // Titles show the value of the last used cursor: right-aligned for the
                        // primary cursor, left-aligned for the second.
                        if (lastUsedCursorIndex == 0)
                        {
                            // The name is padded to MaxNameLength and the value is left-padded to
                            // 8, so the monospaced font lines up the columns. For example, "RPM"
                            // with MaxNameLength 6 and value "1234.5" gives "RPM      1234.5".
                            tmptxt = channelname.PadRight(MaxNameLength) + " " + theCurrentValue1.PadLeft(8);
                            if (MaxUnitLength > 0)
                            {
                                string Cunit = SeriesData.GetUnit(theguid);

                                // An empty unit is shown as "-" so the unit column stays filled.
                                if (Cunit == "")
                                {
                                    Cunit = "-";
                                }
                                tmptxt += " " + Cunit.PadLeft(MaxUnitLength);
                            }
                            lholdTitle_1.HorizontalAlign = AlignmentHorizontal.Right;
                        }
                        else
                        {
                            tmptxt = channelname.PadRight(MaxNameLength) + " " + theCurrentValue2.PadLeft(8);
                            if (MaxUnitLength > 0)
                            {
                                string Cunit = SeriesData.GetUnit(theguid);

                                if (Cunit == "")
                                {
                                    Cunit = "-";
                                }
                                tmptxt += " " + Cunit.PadLeft(MaxUnitLength);
                            }
                            lholdTitle_1.HorizontalAlign = Arction.WinForms.Charting.AlignmentHorizontal.Left;
                        }
                        int segment = this.SeriesData.GetSegment(theguid);
                        int dvj = 10;
                        int margintop = 0;
                        // The top margin is 40 with one segment and 20 with several.
                        if (this.SegmentCount == 1)
                        {
                            margintop = dvj * 4;
                        }
                        else
                        {
                            margintop = dvj * 2;
                        }
                        if (this.ShowChannelTitles)
                        {
                            lholdTitle_1.Text = tmptxt;
                            Color cref = this.SeriesData.GetColor(theguid);
                            lholdTitle_1.Color = System.Drawing.Color.White;
                            // The fill blends the series colour at alpha 200 halfway with white
                            // and with black, giving a gradient behind white text.
                            lholdTitle_1.Fill.Color = ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(200, cref), 50d);
                            lholdTitle_1.Fill.GradientColor = ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(200, cref), 50d);
                            lholdTitle_1.Font = new Font("Lucida console", scale * (float)CalneZa.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / this.fontScale, FontStyle.Regular);
                            // The vertical offset moves up by half the segment offset and then
                            // down one line per title already placed in that segment. For example,
                            // an offset of 200, one segment and padding 12 give -100 + 40 + 22 =
                            // -38 for the first title.
                            PointIntXY point = new Arction.WinForms.Charting.PointIntXY(0, -(this.SegmentOffsets[segment] / 2) + margintop + xStart + pos[segment] * lineheight);
                            lholdTitle_1.Offset = point;
                            lholdTitle_1.Visible = true;
                            // The counter advances only for shown titles, so hidden titles take no
                            // line.
                            pos[segment]++;
                        }
                        else
                        {
                            lholdTitle_1.Visible = false;
                        }
                        if (this.ShowAnnotation)
                        {
                            // The annotation collects the same line even when channel titles are
                            // hidden.
                            stringBuilder.AppendLine(tmptxt);
                        }
                    }
                }
            }
            if (this.ShowAnnotation)
            {
                annotation.Text = stringBuilder.ToString();
                // An annotation with no collected lines is hidden instead of shown empty.
                annotation.Visible = (annotation.Text != "");
            }
            else
            {
                annotation.Visible = false;
            }
            this.IsRefreshing = false;
            // The worker is started with the POSCHANGED key only after all values and statistics
            // are stored.
            this.StartWorker("POSCHANGED");
        }
        /// <summary>
        /// Copies the main cursors' positions onto the secondary pair. The copy happens between the
        /// disable and enable calls, so position and mouse-click handling of the secondary cursors
        /// is off while they move.
        /// </summary>
        private void SyncCursorPositions()
        {
            SetSecondaryCursor0PositionEnabled(false);
            SetSecondaryCursor0MouseClickEnabled(false);
            SetSecondaryCursor1PositionEnabled(false);
            SetSecondaryCursor1MouseClickEnabled(false);

            // A position is written only when both cursors exist and their values differ.
            if (this.secondaryCursor != null && this.primaryCursor != null && this.secondaryCursor.ValueAtXAxis != this.primaryCursor.ValueAtXAxis)
            {
                this.secondaryCursor.ValueAtXAxis = this.primaryCursor.ValueAtXAxis;
            }
            if (this.FourthCursor != null && this.Cursor2 != null && this.FourthCursor.ValueAtXAxis != this.Cursor2.ValueAtXAxis)
            {
                this.FourthCursor.ValueAtXAxis = this.Cursor2.ValueAtXAxis;
            }

            SetSecondaryCursor0PositionEnabled(true);
            SetSecondaryCursor0MouseClickEnabled(true);
            SetSecondaryCursor1PositionEnabled(true);
            SetSecondaryCursor1MouseClickEnabled(true);
        }
        #endregion
        #region public functions
        /// <summary>
        /// Does nothing when the index is unchanged. Otherwise IsChangingCursor is set while both
        /// cursors are resampled and the titles and annotation are rebuilt for the new cursor.
        /// </summary>
        public void SetLastUsedCursorIndex(int cursorindex)
        {
            if (this.lastUsedCursorIndex != cursorindex)
            {
                this.IsChangingCursor = true;
                this.lastUsedCursorIndex = cursorindex;

                if (this.SeriesData.Count() > 0)
                {
                    this.BeginPrimaryChartUpdate();
                    // Passing -1 skips axis scrolling and resamples both cursors. Wrapping the
                    // call in Begin/EndPrimaryChartUpdate applies all title and annotation changes
                    // as one chart update.
                    this.RefreshCursorValues(-1);
                    this.EndPrimaryChartUpdate();
                }
                switch (cursorindex)
                {
                    // The chosen cursor's label is made bold at 13 divided by fontScale, and the
                    // other returns to the regular custom size. Any other index changes no font.
                    case 0:
                        this.Cursor1ValueLabel.Font = new System.Drawing.Font(this.Cursor1ValueLabel.Font.FontFamily, 13F / this.fontScale, System.Drawing.FontStyle.Bold);
                        this.Cursor2ValueLabel.Font = new System.Drawing.Font(this.Cursor2ValueLabel.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), System.Drawing.FontStyle.Regular);
                        break;
                    case 1:
                        this.Cursor1ValueLabel.Font = new System.Drawing.Font(this.Cursor1ValueLabel.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), System.Drawing.FontStyle.Regular);
                        this.Cursor2ValueLabel.Font = new System.Drawing.Font(this.Cursor2ValueLabel.Font.FontFamily, 13F / this.fontScale, System.Drawing.FontStyle.Bold);
                        break;
                    default:
                        break;
                }
                this.IsChangingCursor = false;
            }
        }
        /// <summary>
        /// The reverse of SyncCursorPositions: the main cursors take the secondary positions.
        /// cursorIndex 0 means primaryCursor, 1 means Cursor2 and -1 means both.
        /// </summary>
        private void PullCursorsFromSecondary(int cursorIndex)
        {
            if (this.mainChart == null)
            {
                return;
            }
            try
            {
                // IsSyncing is set while the cursors move, so RefreshCursorValues leaves the X
                // axis unscrolled during this copy.
                IsSyncing = true;
                BeginPrimaryChartUpdate();

                if (cursorIndex == 0 || cursorIndex == -1)
                {
                    if (this.secondaryCursor != null && this.primaryCursor != null && this.secondaryCursor.ValueAtXAxis != this.primaryCursor.ValueAtXAxis)
                    {
                        this.primaryCursor.ValueAtXAxis = this.secondaryCursor.ValueAtXAxis;
                    }
                }

                if (cursorIndex == 1 || cursorIndex == -1)
                {
                    if (this.FourthCursor != null && this.Cursor2 != null && this.FourthCursor.ValueAtXAxis != this.Cursor2.ValueAtXAxis)
                    {
                        this.Cursor2.ValueAtXAxis = this.FourthCursor.ValueAtXAxis;
                    }
                }
                this.EndPrimaryChartUpdate();
                IsSyncing = false;

                // Only a single-cursor pull makes that cursor the last used one; -1 keeps the
                // current choice.
                if (cursorIndex >= 0)
                {
                    this.SetLastUsedCursorIndex(cursorIndex);
                }
            }
            catch (System.Exception ex)
            {
                // Exceptions are only printed for debugging and not rethrown.
                CommonModuleAC.SuperDebugPrint(ex.Message);
            }
        }
        #endregion
        #region event handler
        private void OnCursorSyncRequested(object sender, System.EventArgs e)
        {
            // A sync request always pulls both cursors and leaves the last used cursor unchanged.
            this.PullCursorsFromSecondary(-1);
        }
        /// <summary>
        /// true detaches the grid's event handlers and suspends layout; false reattaches them and
        /// resumes layout. Detaching happens only when GridEventLockCount is 0, which then becomes
        /// 1, and reattaching only when it is 1, which then returns to 0. Repeated calls with the
        /// same flag therefore do nothing, and this method never attaches a handler twice.
        /// </summary>
        public void LockSeriesDataGridEvents(bool lockFlag)
        {
            if (lockFlag)
            {
                if (this.GridEventLockCount == 0)
                {
                    this.seriesGrid.SuspendLayout();

                    // Remove event handler from cell double click event of series data gridview

                    this.seriesGrid.CellDoubleClick -= OnGridCellDoubleClick;

                    // Remove event handler from cell click event of series data gridview

                    this.seriesGrid.CellClick -= OnSeriesGridCellClick;

                    // Remove event handler from cell content click event of series data gridview

                    this.seriesGrid.CellContentClick -= OnSeriesGridCellContentClick;

                    // Remove event handler from cell value changed event of series data gridview

                    this.seriesGrid.CurrentCellDirtyStateChanged -= OnSeriesGridCurrentCellChanged;

                    this.seriesGrid.CellValueChanged -= OnSeriesGridCellValueChanged;


                    this.seriesGrid.CellMouseDown -= OnSeriesGridCellMouseDown;

                    this.seriesGrid.SelectionChanged -= SelChAndAxStack_Changed_ForQuickGrid;

                    this.seriesGrid.Sorted -= OnGridSortChanged;

                    this.seriesGrid.ColumnDisplayIndexChanged -= OnColumnDisplayIndexChanged;

                    this.seriesGrid.CellMouseEnter -= OnSeriesGridCellMouseEnter;

                    this.seriesGrid.CellMouseLeave -= OnSeriesGridCellMouseLeave;

                    this.seriesGrid.DataError -= ChannelGrid_DataError;

                    this.seriesGrid.VisibleChanged -= OnGridVisibleChanged;

                    GridEventLockCount = GridEventLockCount + 1;
                }
            }
            else
            {

                if (this.GridEventLockCount == 1)
                {
                    // Add event handler to cell double click event of series data gridview

                    this.seriesGrid.CellDoubleClick += OnGridCellDoubleClick;

                    // Add event handler to cell click event of series data gridview

                    this.seriesGrid.CellClick += OnSeriesGridCellClick;

                    // Add event handler to cell content click event of series data gridview

                    this.seriesGrid.CellContentClick += OnSeriesGridCellContentClick;

                    // Add event handler to cell value changed event of series data gridview

                    this.seriesGrid.CurrentCellDirtyStateChanged += OnSeriesGridCurrentCellChanged;
                    this.seriesGrid.CellValueChanged += OnSeriesGridCellValueChanged;


                    this.seriesGrid.CellMouseDown += OnSeriesGridCellMouseDown;

                    this.seriesGrid.SelectionChanged += SelChAndAxStack_Changed_ForQuickGrid;

                    this.seriesGrid.Sorted += OnGridSortChanged;

                    this.seriesGrid.ColumnDisplayIndexChanged += OnColumnDisplayIndexChanged;

                    this.seriesGrid.CellMouseEnter += OnSeriesGridCellMouseEnter;

                    this.seriesGrid.CellMouseLeave += OnSeriesGridCellMouseLeave;

                    this.seriesGrid.DataError += ChannelGrid_DataError;

                    this.seriesGrid.VisibleChanged += OnGridVisibleChanged;

                    this.seriesGrid.ResumeLayout();

                    GridEventLockCount = GridEventLockCount - 1;
                }
            }
        }

        /// <summary>
        /// Every mouse-down is forwarded; the menu itself filters for the right button.
        /// </summary>
        private void OnSeriesGridCellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            ShowGridContextMenu(e.Button, e.RowIndex, e.ColumnIndex);
        }


        /// <summary>
        /// The menu is rebuilt on each right-click and only when rows are selected. It always
        /// offers channel details and automatic min/max.
        /// </summary>
        private void ShowGridContextMenu(MouseButtons button, int rowIndex, int columnIndex)
        {
            if (button == MouseButtons.Right)
            {
                List<int> selectedRows = GetSelectedRowIndices().ToList();

                if (selectedRows.Count == 0)
                {
                    return;
                }
                this.GridContextMenu.Items.Clear();
                this.GridContextMenu.Items.Add(LanguageAndUIStaticClass.Tr("ChannelDetails")).Click += ShowSeriesInfo;
                this.GridContextMenu.Items.Add(LanguageAndUIStaticClass.Tr("AutoMinMax")).Click += AutoMinMax;

                // The apply entry needs more than one selected row, a real column, and one of the
                // listed column names. It also needs a data row, since rowIndex is -1 on the
                // header.
                if (selectedRows.Count > 1 && columnIndex >= 0)
                {
                    string columnName = this.seriesGrid.Columns[columnIndex].Name;
                    switch (columnName)
                    {
                        case "VisibleC":
                        case "AxisIsVisibleC":
                        case "MinimumC":
                        case "MaximumC":
                        case "SegmentC":
                        case "FormatC":
                        case "ThicknessC":
                        case "LineTypeC":
                            if (rowIndex >= 0 && columnIndex >= 0)
                            {
                                // The clicked cell's column and row are stored because the Click
                                // handler receives no cell information.
                                this.ApplyColumnIndex = columnIndex;
                                this.ApplyRowIndex = rowIndex;
                                GridContextMenu.Items.Add(LanguageAndUIStaticClass.Tr("ApplyCellValueToAllSelectedChannels") + " (" + this.seriesGrid.Columns[columnIndex].HeaderText + " = " + this.seriesGrid.Rows[rowIndex].Cells[columnIndex].Value.ToString() + ")").Click += ApplyCellValueToAllSelectedChannels;
                            }
                            break;
                    }
                }

                // The cursor's screen position is shifted by the control's Left and Top and the
                // owner form's top, and the menu is placed 30 pixels below the pointer.
                this.GridContextMenu.Show(this, new Point(Cursor.Position.X - this.Left, Cursor.Position.Y + 30 - (this.Top + ProjectLibrary.ActualTop(this.ownerForm))));
            }
        }

        /// <summary>
        /// The cell value is read at click time from the stored indices and applied to the rows
        /// selected at that moment through ApplyGridChangesToSeries.
        /// </summary>
        private void ApplyCellValueToAllSelectedChannels(object Sender, EventArgs e)
        {
            List<int> selectedRows = GetSelectedRowIndices().ToList();

            if (selectedRows.Count == 0)
            {
                return;
            }

            if (this.ApplyColumnIndex >= 0 && this.ApplyRowIndex >= 0)
            {
                string columnName = this.seriesGrid.Columns[this.ApplyColumnIndex].Name;
                object cellValue = this.seriesGrid.Rows[this.ApplyRowIndex].Cells[this.ApplyColumnIndex].Value;
                ApplyGridChangesToSeries(selectedRows, columnName, cellValue);
            }
        }
        #endregion

    }

}
