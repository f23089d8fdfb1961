/*
 * Splits the main chart's plot area into stacked vertical segments, places each series' Y axis in
 * the segment stored in SeriesData, and draws draggable separator lines between segments.
 * SetSeriesSegment walks the grid rows, grows SegmentCount through SetSegmentCount_WithoutUpdate
 * so every visible series has a segment, shrinks it back to the highest segment in use, then
 * rebuilds the separators and calls FixYAxesPositionMainChart_WithoutMainChartUpdate to offset the
 * axes and set the left margin. SegmentCount, SegmentOffsets and the first defaultCursorCount Y
 * axes are shared across these steps. The file also builds step-shaped point arrays, links series
 * hover to grid rows, commits grid edits, shows or hides grid rows, and starts or stops a worker
 * thread through status and exit flags.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using ECTSCLibrary;
using System.Threading;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.ToolStrip;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Views;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Visuals;
using Arction.WinForms.Charting.Views.ViewXY;
using Arction.WinForms.Charting.ViewsLayout;
using Arction.WinForms.Charting.LineStyles;
using DevComponents.DotNetBar;
using CalneZa;
using DevComponents.DotNetBar.Controls;





namespace ZentaRio
{
    public partial class EFIChart : System.Windows.Forms.UserControl
    {
        #region "Cose da SetColoreAssi"

        /// <summary>
        /// Rebuilds the segments with equal heights. It does nothing when the segment count already
        /// matches, unless force is true. Y axes are reassigned and the separator lines recreated.
        /// The chart is not refreshed, so callers bracket it with the chart update calls as needed.
        /// </summary>
        public void SetSegmentCount_WithoutUpdate(bool force)
        {
            ResetPendingIndices();
            if (mainChart.ViewXY.AxisLayout.Segments.Count == SegmentCount && !force)
            {
                return;
            }
            SeriesData.Count();
            int PerSegmentAxisCount;

            //Eliminazione Costant Line
            foreach (ConstantLine myConstantLine in mainChart.ViewXY.ConstantLines)
            {
                // Each handler is detached before Clear so that lines being discarded stop calling
                // OnConstantLineDragged.
                myConstantLine.MouseUp -= OnConstantLineDragged;
            }

            mainChart.ViewXY.ConstantLines.Clear();

            mainChart.ViewXY.AxisLayout.Segments.Clear();

            // Heights are integer percentages, and SegmentCount must be at least 1. For example, 3
            // segments get 33 each, which fills 99 rather than 100.
            PerSegmentAxisCount = 100 / SegmentCount;
            for (int i = 0; i < SegmentCount; i++)
            {
                YAxisSegment myYAxisSegment = new YAxisSegment(mainChart.ViewXY.AxisLayout) { Height = PerSegmentAxisCount };
                mainChart.ViewXY.AxisLayout.Segments.Add(myYAxisSegment);
            }

            // Each series axis moves to the segment stored for that series. A negative index means
            // the series has no Y axis on the main chart, and it is skipped.
            foreach (string MyGUIDString in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                int myY1AxisIndex = GetAssignedYAxisIndex(mainChart, MyGUIDString);
                if (myY1AxisIndex >= 0)
                {
                    mainChart.ViewXY.YAxes[myY1AxisIndex].SegmentIndex = Convert.ToInt32(SeriesData.GetSegment(MyGUIDString));
                }
            }

            // Index i of the first defaultCursorCount Y axes goes to segment i while that segment
            // exists. Axes past the segment count are parked, hidden, in segment 0.
            for (int i = 0; i < defaultCursorCount; i++)
            {
                //Mostra/Nasconde assi non utilizzati
                AxisY myYAxis = mainChart.ViewXY.YAxes[i];
                if (i < SegmentCount)
                {
                    //Assi utilizzati
                    myYAxis.SegmentIndex = i;
                    myYAxis.Visible = true;
                }
                else
                {
                    //Assi non utilizzati
                    myYAxis.SegmentIndex = 0;
                    myYAxis.Visible = false;
                }
            }

            // There is one separator per boundary between adjacent segments, so the last segment
            // gets none. With 3 segments, lines are made for segments 0 and 1. The Tag holds the
            // segment index so the drag handler can tell which boundary moved.
            for (int i = 0; i < mainChart.ViewXY.AxisLayout.Segments.Count - 1; i++)
            {
                if (mainChart.ViewXY.GetYAxesInSegment(i).Count > 0)
                {
                    var myConstantLine = new ConstantLine(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], mainChart.ViewXY.GetYAxesInSegment(i)[0]);
                    myConstantLine.MouseUp += OnConstantLineDragged;
                    myConstantLine.Tag = i;
                    // The line is translucent gray, 5 px wide, and excluded from auto-fit and the
                    // legend. This keeps it from changing the axis range or showing up as a
                    // series.
                    myConstantLine.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
                    myConstantLine.LineStyle.Width = 5f;
                    myConstantLine.IncludeInAutoFit = false;
                    myConstantLine.ShowInLegendBox = false;
                    mainChart.ViewXY.ConstantLines.Add(myConstantLine);
                }
            }

            FixYAxesPositionMainChart_WithoutMainChartUpdate();

            UpdateSegmentPixelHeights();
        }

        /// <summary>
        /// Linear scan of the grid by the text in the GUIDC cell. It returns the first matching
        /// row, or -1 when no row matches.
        /// </summary>
        public int GetDataGridRowIndexFromGUID(string GUID)
        {
            for (int i = 0; i <= (seriesGrid.Rows.Count - 1); i++)
            {
                if ((System.Convert.ToString(seriesGrid.Rows[i].Cells["GUIDC"].Value) == GUID))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Applies the per-series segment choices to the main chart inside a primary-chart update
        /// bracket. The separator lines are cleared first and recreated after every axis has its
        /// segment.
        /// </summary>
        public void SetSeriesSegment()
        {
            BeginPrimaryChartUpdate();

            //Eliminazione Costant Line
            foreach (ConstantLine myConstantLine in mainChart.ViewXY.ConstantLines)
            {
                myConstantLine.MouseUp -= OnConstantLineDragged;
            }

            mainChart.ViewXY.ConstantLines.Clear();

            for (int i = 0; i <= (seriesGrid.Rows.Count - 1); i++)
            {
                string MyGUIDString = System.Convert.ToString(seriesGrid.Rows[i].Cells["GUIDC"].Value);
                bool Fl_Visible = System.Convert.ToBoolean(SeriesData.GetSeriesVisible(MyGUIDString));
                int myY1AxisIndex = System.Convert.ToInt32(SeriesData.GetSegment(MyGUIDString));
                int ChartIndex = GetAssignedYAxisIndex(mainChart, MyGUIDString);
                if ((ChartIndex >= 0))
                {
                    // Only visible series can grow the layout. For example, a visible series
                    // stored in segment 3 while SegmentCount is 2 raises SegmentCount to 4 and
                    // rebuilds the segments before its axis is assigned.
                    if (Fl_Visible && (myY1AxisIndex + 1) > SegmentCount)
                    {
                        this.SegmentCount = (myY1AxisIndex + 1);
                        SetSegmentCount_WithoutUpdate(false);
                    }
                    ResetPendingIndices();
                    mainChart.ViewXY.YAxes[ChartIndex].SegmentIndex = myY1AxisIndex;
                }
            }

            // Second pass finds the segment count the visible series need, which is never below 1.
            // If visible series use only segments 0 and 1 while SegmentCount is 4, the layout
            // shrinks to 2.
            int MaxSegmentToUse2 = 1;
            for (int i = 0; i <= (seriesGrid.Rows.Count - 1); i++)
            {
                string MyGUIDString = System.Convert.ToString(seriesGrid.Rows[i].Cells["GUIDC"].Value);
                bool Fl_Visible = System.Convert.ToBoolean(SeriesData.GetSeriesVisible(MyGUIDString));
                int myY1AxisIndex = System.Convert.ToInt32(SeriesData.GetSegment(MyGUIDString));
                if (Fl_Visible && (myY1AxisIndex + 1) > MaxSegmentToUse2)
                {
                    MaxSegmentToUse2 = myY1AxisIndex + 1;
                }
            }

            if (MaxSegmentToUse2 < SegmentCount)
            {
                this.SegmentCount = MaxSegmentToUse2;
                SetSegmentCount_WithoutUpdate(false);
            }


            // Separators are added again after the axes are assigned, so each line attaches to the
            // axis now first in its segment.
            for (int i = 0; i < mainChart.ViewXY.AxisLayout.Segments.Count - 1; i++)
            {
                if (mainChart.ViewXY.GetYAxesInSegment(i).Count > 0)
                {
                    var c = new ConstantLine(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], mainChart.ViewXY.GetYAxesInSegment(i)[0]);
                    c.MouseUp += OnConstantLineDragged;
                    c.Tag = i;
                    c.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
                    c.LineStyle.Width = 5f;
                    c.IncludeInAutoFit = false;
                    c.ShowInLegendBox = false;
                    mainChart.ViewXY.ConstantLines.Add(c);
                }
            }

            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            UpdateConstantLineValues();
            EndPrimaryChartUpdate();
        }

        /// <summary>
        /// Reapplies each grid row's stored line thickness inside update brackets on both charts.
        /// Rows with an empty GUID are skipped.
        /// </summary>
        public void SetSeriesThickness()
        {
            BeginPrimaryChartUpdate();
            BeginSecondaryChartUpdate();
            for (int i = 0; i <= (seriesGrid.Rows.Count - 1); i++)
            {
                string MyGUIDString = System.Convert.ToString(seriesGrid.Rows[i].Cells["GUIDC"].Value);
                int thickness = System.Convert.ToInt32(SeriesData.GetThickness(MyGUIDString));
                if (MyGUIDString != "")
                {
                    SetSeriesLineWidth(MyGUIDString, thickness);
                }
            }
            EndPrimaryChartUpdate();
            EndSecondaryChartUpdate();
        }

        /// <summary>
        /// Turns samples into a step line that keeps the previous Y until the next X, then jumps.
        /// Needs at least one point and returns 2n-1 points. Example: (0,1),(2,5),(3,4) becomes
        /// (0,1),(2,1),(2,5),(3,5),(3,4).
        /// </summary>
        SeriesPoint[] BuildStepBeforePoints(SeriesPoint[] MyPoint)
        {
            int c = MyPoint.Length;
            SeriesPoint[] ret = new SeriesPoint[2 * c - 1];

            int j = 0;
            for (int i = 0; i <= (c - 1); i++)
            {
                if (i > 0)
                {
                    ret[j].X = MyPoint[i].X;
                    ret[j].Y = MyPoint[i - 1].Y;
                    j++;
                }

                ret[j].X = MyPoint[i].X;
                ret[j].Y = MyPoint[i].Y;
                j++;
            }
            return ret;
        }

        /// <summary>
        /// Builds a step line where each X already carries the next sample's Y, and the last sample
        /// is repeated. Needs at least one point. Example: (0,1),(2,5),(3,4) becomes
        /// (0,5),(2,5),(2,4),(3,4),(3,4).
        /// </summary>
        SeriesPoint[] BuildStepAfterPoints(SeriesPoint[] MyPoint)
        {
            int c = MyPoint.Length;
            SeriesPoint[] ret = new SeriesPoint[2 * c - 1];

            int j = 0;

            for (int i = 0; i <= (c - 1); i++)
            {
                ret[j].X = MyPoint[i].X;
                if (i < c - 1)
                {
                    ret[j].Y = MyPoint[i + 1].Y;
                }
                else
                {
                    ret[j].Y = MyPoint[i].Y;
                }

                // The last sample gets a single point, so the loop exits here instead of writing a
                // second corner.
                if ((i == c - 1))
                {
                    break;
                }
                j++;
                if (i < c - 1)
                {
                    ret[j].X = MyPoint[i + 1].X;
                }
                else
                {
                    ret[j].X = MyPoint[i].X;
                }

                ret[j].Y = ret[j - 1].Y;
                j++;
            }


            if (ret.Length != j + 1)
            {
                Array.Resize<SeriesPoint>(ref ret, j + 1);
            }

            return ret;
        }

        /// <summary>
        /// Builds a step line that changes value halfway between samples. Needs at least one point
        /// and returns 2n points. Example: (0,1),(2,5),(4,4) becomes
        /// (0,1),(1,1),(1,5),(3,5),(3,4),(4,4).
        /// </summary>
        SeriesPoint[] BuildMidpointStepPoints(SeriesPoint[] MyPoint)
        {
            int c = MyPoint.Length;
            SeriesPoint[] ret = new SeriesPoint[2 * c];

            int j = 0;

            ret[0].X = MyPoint[0].X;
            ret[0].Y = MyPoint[0].Y;

            for (int i = 0; i <= (c - 1); i++)
            {
                j++;
                ret[j].Y = MyPoint[i].Y;
                if (i < c - 1)
                {
                    ret[j].X = (MyPoint[i].X + MyPoint[i + 1].X) / 2;

                }
                else
                {
                    // The last sample has no neighbor, so its horizontal run ends at its own X.
                    ret[j].X = MyPoint[i].X;
                }

                if (i < c - 1)
                {
                    j++;
                    ret[j].X = ret[j - 1].X;
                    ret[j].Y = MyPoint[i + 1].Y;
                }
            }
            if (ret.Length != j + 1)
            {
                Array.Resize<SeriesPoint>(ref ret, j + 1);
            }
            return ret;
        }


        /// <summary>
        /// The flag is stored in snapToPoints and applied to all four cursors at once, so they
        /// always snap the same way.
        /// </summary>
        public void SnapToNearestDataPoint(bool value)
        {
            snapToPoints = value;
            primaryCursor.SnapToPoints = snapToPoints;
            Cursor2.SnapToPoints = snapToPoints;
            secondaryCursor.SnapToPoints = snapToPoints;
            FourthCursor.SnapToPoints = snapToPoints;
        }

        /// <summary>
        /// When the pointer enters a series, its grid row is highlighted and its title emphasized.
        /// Senders with no GUID and series with no grid row are ignored.
        /// </summary>
        void OnSeriesMouseOverOn(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            string MyGUIDString = GetGUIDFromObject(sender);

            if (MyGUIDString == "")
                return;

            int ci = GetDataGridRowIndexFromGUID(MyGUIDString);
            if (ci >= 0)
            {
                HighlightGridRow(ci);
                EmphasizeSeriesTitle(GetSeriesTitle(MyGUIDString));
            }
        }

        /// <summary>
        /// Undoes the highlight and title emphasis set by OnSeriesMouseOverOn for the series the
        /// pointer left.
        /// </summary>
        void OnSeriesMouseOverOff(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            string MyGUIDString = GetGUIDFromObject(sender);

            if (MyGUIDString == "")
                return;

            int ci = GetDataGridRowIndexFromGUID(MyGUIDString);
            if (ci >= 0)
            {
                ClearGridRowHighlight(ci);
                RestoreSeriesTitle(GetSeriesTitle(MyGUIDString));
            }
        }

        /// <summary>
        /// Stacks the visible series axes of each segment leftward in 30 px steps, following the
        /// key order of the SeriesData copy. The first axis gets offset 0, the second -30, the
        /// third -60. The left margin is 30 px times the largest stack in any segment, and at least
        /// 30. If segment 0 holds three axes and segment 1 holds one, the margin is 90.
        /// </summary>
        public void FixYAxesPositionMainChart_WithoutMainChartUpdate()
        {
            int maxAxesPositionIndex = 0;

            for (int k = 0; k < SegmentCount; k++)
            {
                int i = 0;
                foreach (string GUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    int y1AxesIndex = GetAssignedYAxisIndex(mainChart, GUID);
                    if (y1AxesIndex >= 0)
                    {
                        if (mainChart.ViewXY.YAxes[y1AxesIndex].SegmentIndex == k && mainChart.ViewXY.YAxes[y1AxesIndex].Visible)
                        {
                            mainChart.ViewXY.YAxes[y1AxesIndex].PositionOffset = -i * 30;
                            i += 1;
                            if (maxAxesPositionIndex < i)
                            {
                                maxAxesPositionIndex = i;
                            }
                        }
                    }
                }
            }

            UpdateSegmentPixelHeights();

            if (maxAxesPositionIndex == 0)
            {
                maxAxesPositionIndex = 1;
            }

            var new_margins = mainChart.ViewXY.Margins;
            new_margins.Left = maxAxesPositionIndex * 30;
            mainChart.ViewXY.Margins = new_margins;
        }

        /// <summary>
        /// Stores each segment's pixel height in SegmentOffsets, which must have at least
        /// SegmentCount entries. The chart height minus 30 px per boundary is shared out by height
        /// percentage. Two segments at 50 on a 630 px chart get 0.5 × 600 = 300 each.
        /// </summary>
        void UpdateSegmentPixelHeights()
        {

            for (int i = 0; i < SegmentCount; i++)
            {
                SegmentOffsets[i] = (int)((mainChart.ViewXY.AxisLayout.Segments[i].Height / 100 * (mainChart.Height - (SegmentCount - 1) * 30)));
            }
        }

        /// <summary>
        /// Turns off auto-adjusted margins on the overview chart so the fixed 30 px left margin set
        /// here is kept.
        /// </summary>
        void ConfigureOverviewMargins()
        {
            overviewChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
            var new_margins = overviewChart.ViewXY.Margins;
            new_margins.Left = 30;
            overviewChart.ViewXY.Margins = new_margins;
        }

        /// <summary>
        /// Adds defaultCursorCount placeholder Y axes to the given chart. Each has a 0 to 1 range,
        /// no labels, ticks, grid or panning, a transparent line and a hidden title that carries
        /// its index. The first SegmentCount axes go one per segment and are visible only when
        /// AggiungiAlGrafico is true. The others stay hidden in segment 0.
        /// </summary>
        void CreateSegmentYAxes(Arction.WinForms.Charting.LightningChartUltimate MyChart, bool AggiungiAlGrafico)
        {
            for (int i = 0; i < defaultCursorCount; i++)
            {
                var myY1Axis = new Arction.WinForms.Charting.Axes.AxisY(MyChart.ViewXY)
                {
                    Units = { Text = "" },
                    Title =
                    {
                        Text = "_#default@segment" + i.ToString().Trim(),
                        Angle = 90,
                        Font = new System.Drawing.Font("Segoe UI", 1, System.Drawing.FontStyle.Regular),
                        DistanceToAxis = 0,
                        VerticalAlign = Arction.WinForms.Charting.YAxisTitleAlignmentVertical.Center,
                        Color = AxisTitleColor(),
                        Visible = false
                    },
                    AutoFormatLabels = false,
                    AutoDivSeparationPercent = 5,
                    LabelsNumberFormat = "0",
                    LabelsAngle = 90,
                    LabelsVisible = false,
                    LabelsFont = new System.Drawing.Font(Font.FontFamily, (float)CalneZa.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, System.Drawing.FontStyle.Regular),
                    Minimum = 0,
                    Maximum = 1,
                    MajorDivTickStyle = { Visible = false },
                    MinorDivTickStyle = { Visible = false },
                    MajorGrid = { Visible = false },
                    MinorGrid = { Visible = false },
                    PanningEnabled = false,
                    ZoomingEnabled = false,
                    AxisColor = Color.Transparent
                };
                if (i < SegmentCount)
                {
                    myY1Axis.SegmentIndex = i;
                    myY1Axis.Visible = AggiungiAlGrafico;
                }
                else
                {
                    myY1Axis.SegmentIndex = 0;
                    myY1Axis.Visible = false;
                }
                MyChart.ViewXY.YAxes.Add(myY1Axis);
            }
        }


        void OnSeriesGridCellClick(object sender, DataGridViewCellEventArgs e)
        {
            OpenComboEditorForCell(e.RowIndex, e.ColumnIndex);
        }

        /// <summary>
        /// Header clicks report -1 and are ignored. On a combo-box cell, editing starts and the
        /// list drops down at once, so one click opens the choices.
        /// </summary>
        void OpenComboEditorForCell(int rowIndex, int columnIndex)
        {
            if (rowIndex == -1 || columnIndex == -1)
            {
                return;
            }

            if (seriesGrid.Columns[columnIndex] is DataGridViewComboBoxColumn)
            {
                seriesGrid.BeginEdit(true);
                ((System.Windows.Forms.ComboBox)seriesGrid.EditingControl).DroppedDown = true;
            }
        }

        void OnSeriesGridCurrentCellChanged(object sender, EventArgs e)
        {
            CommitDirtyGridCell();
        }

        /// <summary>
        /// Commits pending check-box or combo-box edits right away, so the new value reaches the
        /// grid without waiting for the cell to lose focus. Any exception from the commit is
        /// swallowed.
        /// </summary>
        void CommitDirtyGridCell()
        {
            if (seriesGrid.CurrentCell == null)
            {
                return;
            }

            try
            {
                if (seriesGrid.Columns[seriesGrid.CurrentCell.ColumnIndex] is DataGridViewCheckBoxColumn || seriesGrid.Columns[seriesGrid.CurrentCell.ColumnIndex] is DataGridViewComboBoxColumn)
                {
                    if (seriesGrid.IsCurrentCellDirty == true)
                    {
                        seriesGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
                    }
                }
            }
            catch
            {
            }
        }


        void OnSeriesGridIdle(object sender, EventArgs e)
        {
        }

        #region "Worker"

        /// <summary>
        /// Records the start time in every case. A thread is launched only when WorkerStatus is 0,
        /// which sets isDirty and moves the status to 1. When a worker is already active, isDirty
        /// is set to false.
        /// </summary>
        public void StartWorker(string source)
        {
            lastWorkerStartTick = Environment.TickCount;

            if (WorkerStatus == 0)
            {
                isDirty = true;
                WorkerStatus = 1;
                StartWorker2();
            }
            else
            {
                isDirty = false;
            }
        }

        public void StartWorker2()
        {
            // The exit flag is cleared before the new thread starts, so a stop request left from
            // an earlier run is reset.
            DoExitWorkerNow = false;
            workerThread = new System.Threading.Thread(new System.Threading.ThreadStart(RunWorkerThread));
            workerThread.Start();
        }

        /// <summary>
        /// Only acts when WorkerStatus is 2 and the thread is still alive.
        /// </summary>
        public void StopWorker(string source)
        {
            if (WorkerStatus == 2 && workerThread.IsAlive)
            {
                StopWorker2();
            }
        }

        public void StopWorker2()
        {
            // Only raises DoExitWorkerNow. It does not wait for the thread to end.
            DoExitWorkerNow = true;
        }


        /// <summary>
        /// Sets grid row visibility from SeriesData. While ListaCanaliCompattata is true, only rows
        /// of visible series are shown; otherwise every matched row is shown. The background
        /// updater flag, grid visibility and grid events are suspended during the changes. They are
        /// restored after the try block even if an exception is swallowed.
        /// </summary>
        void ApplySeriesRowVisibility()
        {
            bool AggiornamentoBackground_was_active = backgroundValuesUpdater_is_active;

            backgroundValuesUpdater_is_active = false;
            seriesGrid.Visible = false;
            LockSeriesDataGridEvents(true);

            ResetSpottingVisibility();

            try
            {
                foreach (string MyGUIDString in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    int MyRowIndex = GetDataGridRowIndexFromGUID(MyGUIDString);
                    if (MyRowIndex >= 0)
                    {
                        if (ListaCanaliCompattata == true)
                        {
                            seriesGrid.Rows[MyRowIndex].Visible = SeriesData.GetSeriesVisible(MyGUIDString);
                        }
                        else
                        {
                            seriesGrid.Rows[MyRowIndex].Visible = true;
                        }

                    }

                }

            }
            catch
            {
            }

            RestoreGridSortOrder();
            LockSeriesDataGridEvents(false);
            seriesGrid.Visible = true;
            backgroundValuesUpdater_is_active = AggiornamentoBackground_was_active;
        }

        #endregion

        /// <summary>
        /// Refills the caller's map from channel factory name to GUID, including only managed
        /// series. A factory name shared by two managed series makes Dictionary.Add throw.
        /// </summary>
        public void GetChannelBaseData(ref Dictionary<string, string> ChannelGUIDFromFactoryName)
        {
            ChannelGUIDFromFactoryName.Clear();
            foreach (var MyKeyValue in SeriesData.GetACopyOfPrivateDictionary())
            {
                SimpleSeriesDataClass mySimpleSeriesData = MyKeyValue.Value;
                if (mySimpleSeriesData.Managed == true)
                {
                    ChannelGUIDFromFactoryName.Add(mySimpleSeriesData.ChannelFactoryName, MyKeyValue.Key);
                }
            }
        }
        #endregion
    }
}
