using System;
using System.Linq;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using static ZentaRio.ProjectLibrary;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Views.ViewXY;
using CalneZa;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// SCLib chart.
    /// </summary>
    public partial class EFIChart : System.Windows.Forms.UserControl
    {
        #region Private functions

        private void InitializeChart()
        {
            mainChart = new LightningChartUltimate();
            mainChart.Visible = false;
            mainChart.Font = new Font(Font.FontFamily, (FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale), FontStyle.Regular);
            // All setup happens between Begin and End update calls, so the chart is not redrawn
            // while it is half configured.
            BeginPrimaryChartUpdate();

            mainChart.ViewXY.SampleDataSeries.Clear();

            mainChart.Parent = chartSplitContainer.Panel1;
            mainChart.Dock = System.Windows.Forms.DockStyle.Fill;
            mainChart.Name = "Main";
            mainChart.Title.Text = "";
            mainChart.ViewXY.LegendBoxes[0].Visible = false;
            mainChart.ViewXY.DropOldEventMarkers = false;
            mainChart.ViewXY.DropOldSeriesData = false;
            mainChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
            Padding MarginsVal = mainChart.ViewXY.Margins;
            MarginsVal.Right = 15;
            mainChart.ViewXY.Margins = MarginsVal;
            mainChart.ViewXY.ZoomPanOptions.RectangleZoomDirection = RectangleZoomDirection.Both;
            mainChart.ViewXY.ZoomPanOptions.LeftMouseButtonAction = MouseButtonAction.Pan;
            mainChart.ViewXY.ZoomPanOptions.RightMouseButtonAction = MouseButtonAction.None;
            mainChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = RightToLeftZoomActionXY.ZoomOut;
            mainChart.ViewXY.ZoomPanOptions.MouseWheelZooming = MouseWheelZooming.Off;
            mainChart.ViewXY.AxisLayout.YAxesLayout = YAxesLayout.Segmented;
            mainChart.ViewXY.AxisLayout.SegmentsGap = 30;
            mainChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;
            mainChart.ViewXY.AxisLayout.Segments.Clear();
            // Order matters here. The segments must exist before the Y axes are assigned to them.
            // The cursors and the annotation use XAxes[0] and YAxes[0], and the dividers use the
            // per-segment axes.
            ConfigureXAxis();
            CreateYAxisSegments();
            mainChart.ViewXY.YAxes.Clear();
            CreateSegmentYAxes(mainChart, true);
            CreateLineSeriesCursors();
            CreateInfoAnnotation();
            ConstantLinesYDividersDefinition();
            mainChart.RenderOptions.AntiAliasLevel = 0;
            mainChart.RenderOptions.LineAAType2D = LineAntiAliasingType.QLAA;

            SetXAxisRangeChangedEnabled(true);
            SetPrimaryMouseDownEnabled(true);
            SetPrimaryMouseUpEnabled(true);
            SetPrimaryMouseMoveEnabled(true);
            SetPrimaryMouseWheelEnabled(true);
            SetPrimaryMouseDoubleClickEnabled(true);
            SetPrimaryPreviewKeyDownEnabled(true);

            // Set up once here and reused for cursor updates through MySetCursorXDelegateMethod.
            mySetCursorXDelegate = new SetCursorXDelegate(MySetCursorXDelegateMethod);

            SetBeforeRenderingEnabled(true);
            SetSizeChangedEnabled(true);
            SetZoomedEnabled(true);
            EndPrimaryChartUpdate();
        }

        private void CreateYAxisSegments()
        {
            mainChart.ViewXY.AxisLayout.Segments.Clear();
            // Integer division: each segment takes 100 / SegmentCount units, so 3 segments get 33
            // each and the remainder is dropped. SegmentCount must not be 0.
            int currHeight = 100 / SegmentCount;
            for (int i = 0; i < SegmentCount; i++)
            {
                Arction.WinForms.Charting.Views.ViewXY.YAxisSegment Curr_YPartition = new Arction.WinForms.Charting.Views.ViewXY.YAxisSegment(mainChart.ViewXY.AxisLayout);
                Curr_YPartition.Height = currHeight;
                mainChart.ViewXY.AxisLayout.Segments.Add(Curr_YPartition);
            }
        }

        private void ConfigureXAxis()
        {
            mainChart.ViewXY.XAxes[0].Title.Text = "";
            mainChart.ViewXY.XAxes[0].Title.Visible = false;
            mainChart.ViewXY.XAxes[0].LabelsFont = new Font(Font.FontFamily, (FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale), FontStyle.Regular);
            // The setting is stored as text, so the comparison is against "True".
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString)
                mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
            else
            {
                mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.Number;
                if (chartControlMode == ChartMode.OSCILLOSCOPEMODE)
                    mainChart.ViewXY.XAxes[0].AutoFormatLabels = true;
            }

        }

        private void ConstantLinesYDividersDefinition()
        {
            // Handlers are removed before Clear, so rebuilding the dividers does not leave the old
            // lines subscribed.
            foreach (Arction.WinForms.Charting.SeriesXY.ConstantLine cLine in mainChart.ViewXY.ConstantLines)
                cLine.MouseUp -= OnConstantLineDragged;
            mainChart.ViewXY.ConstantLines.Clear();
            // One divider fewer than the number of segments, one between each pair. The Tag holds
            // the segment index the line belongs to.
            for (int segmentPos = 0; segmentPos < mainChart.ViewXY.AxisLayout.Segments.Count - 1; segmentPos++)
            {
                // Every segment needs at least one Y axis, so CreateSegmentYAxes must run before
                // this method.
                AxisY AxisY = mainChart.ViewXY.GetYAxesInSegment(segmentPos)[0];
                Arction.WinForms.Charting.SeriesXY.ConstantLine cLine = new Arction.WinForms.Charting.SeriesXY.ConstantLine(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], AxisY);
                cLine.MouseUp += OnConstantLineDragged;
                cLine.Tag = segmentPos;
                cLine.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
                cLine.LineStyle.Width = 5;
                // Dividers are not part of the data and must not affect auto-fit ranges.
                cLine.IncludeInAutoFit = false;
                cLine.ShowInLegendBox = false;
                mainChart.ViewXY.ConstantLines.Add(cLine);
            }
        }

        private void CreateInfoAnnotation()
        {
            mainChart.ViewXY.Annotations.Clear();

            AnnotationXY CurrentValuesAnnotation = new AnnotationXY(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], mainChart.ViewXY.YAxes[0]);
            CurrentValuesAnnotation.Style = AnnotationStyle.RoundedRectangle;
            CurrentValuesAnnotation.LocationCoordinateSystem = CoordinateSystem.RelativeCoordinatesToTarget;
            AnnotationXY annotationCurv = CurrentValuesAnnotation;
            annotationCurv.LocationRelativeOffset.X = 130;
            annotationCurv.LocationRelativeOffset.Y = -200;
            annotationCurv.Sizing = AnnotationXYSizing.Automatic;
            annotationCurv.TextStyle.Font = new Font("Lucida console", FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
            annotationCurv.TextStyle.Color = Color.Black;
            annotationCurv.Text = "";
            annotationCurv.Fill.Color = Color.White;
            annotationCurv.Fill.GradientColor = Color.White;
            annotationCurv.BorderVisible = false;
            annotationCurv.TargetMoveByMouse = false;
            annotationCurv.Visible = false;
            mainChart.ViewXY.Annotations.Add(annotationCurv);
        }

        private void CreateLineSeriesCursors()
        {
            mainChart.ViewXY.LineSeriesCursors.Clear();
            primaryCursor = new LineSeriesCursor(mainChart.ViewXY, mainChart.ViewXY.XAxes[0]);
            primaryCursor.Visible = false;
            mainChart.ViewXY.LineSeriesCursors.Add(primaryCursor);
            SetPrimaryCursor0PositionEnabled(true);
            SetPrimaryCursor0MouseDownEnabled(true);
            SetPrimaryCursor0MouseUpEnabled(true);

            primaryCursor.LineStyle.Color = GetSeriesColor(0);
            primaryCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
            primaryCursor.TrackPoint.Color2 = GetBackgroundInverseColor();
            // Snapping to points is turned on only once the control is initialized.
            primaryCursor.SnapToPoints = snapToPoints;

            Cursor2 = new LineSeriesCursor(mainChart.ViewXY, mainChart.ViewXY.XAxes[0]);
            Cursor2.Visible = false;
            mainChart.ViewXY.LineSeriesCursors.Add(Cursor2);
            SetPrimaryCursor1PositionEnabled(true);
            SetPrimaryCursor1MouseDownEnabled(true);
            SetPrimaryCursor1MouseUpEnabled(true);

            Cursor2.LineStyle.Color = GetSeriesColor(1);
            Cursor2.TrackPoint.Color1 = GetBackgroundInverseColor();
            Cursor2.TrackPoint.Color2 = GetBackgroundInverseColor();
            Cursor2.SnapToPoints = snapToPoints;
        }

        #endregion

        public void SetCurrentValuesFontSizePercentage(int _CurrentValuesFontSizePercentage)
        {
            this.FontScalePercent = _CurrentValuesFontSizePercentage;

            // Recomputes the cursor value text so the new font scale is used. The index -1 is
            // passed through as is.
            BeginPrimaryChartUpdate();
            RefreshCursorValues(-1);
            EndPrimaryChartUpdate();
        }

        /// <summary>
        /// Deallocates all the subscribed events of an instance of EFIChart not of the type Zoom.
        /// </summary>
        public void UnsubscribeMainChartEvents()
        {
            // Turns off every handler switched on in InitializeChart and CreateLineSeriesCursors,
            // and also the dividers' MouseUp handlers.
            SetXAxisRangeChangedEnabled(false);
            SetBeforeRenderingEnabled(false);
            SetSizeChangedEnabled(false);
            SetZoomedEnabled(false);
            SetPrimaryMouseDownEnabled(false);
            SetPrimaryMouseUpEnabled(false);
            SetPrimaryMouseMoveEnabled(false);
            SetPrimaryMouseWheelEnabled(false);
            SetPrimaryMouseDoubleClickEnabled(false);
            SetPrimaryPreviewKeyDownEnabled(false);
            SetPrimaryCursor0PositionEnabled(false);
            SetPrimaryCursor0MouseDownEnabled(false);
            SetPrimaryCursor0MouseUpEnabled(false);
            SetPrimaryCursor1PositionEnabled(false);
            SetPrimaryCursor1MouseDownEnabled(false);
            SetPrimaryCursor1MouseUpEnabled(false);

            foreach (Arction.WinForms.Charting.SeriesXY.ConstantLine cLine in mainChart.ViewXY.ConstantLines)
                cLine.MouseUp -= OnConstantLineDragged;

        }

        /// <summary>
        /// Deallocates all the subscribed events of an instance of EFIChart of the type Zoom.
        /// </summary>
        public void UnsubscribeZoomChartEvents()
        {
            // Turns off the handlers of the zoom chart instance, which uses its own secondary set.
            SetSecondaryMouseDoubleClickEnabled(false);
            SetSecondaryPreviewKeyDownEnabled(false);
            SetSecondaryResizeEnabled(false);
            SetSecondaryCursor0PositionEnabled(false);
            SetSecondaryCursor0MouseClickEnabled(false);
            SetSecondaryCursor1PositionEnabled(false);
            SetSecondaryCursor1MouseClickEnabled(false);
        }

        private void OnBeforeRendering(object sender, BeforeRenderingEventArgs e)
        {
            maxVisibleYAxisCount = 0;
            for (int i = 0; i < SegmentCount; i++)
            {
                int MaxArray = 0;
                foreach (string currSeriesGuid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(currSeriesGuid))
                    {
                        int CurrAxisIndex = GetAssignedYAxisIndex(mainChart, currSeriesGuid);
                        if ((CurrAxisIndex >= 0) && (CurrAxisIndex < mainChart.ViewXY.YAxes.Count) && (mainChart.ViewXY.YAxes[CurrAxisIndex].SegmentIndex == i))
                            if (SeriesData.GetAxisVisible(currSeriesGuid))
                            {
                                MaxArray = MaxArray + 1;
                                if (maxVisibleYAxisCount < MaxArray) { maxVisibleYAxisCount = MaxArray; }
                            }
                    }
                }
            }

            // maxVisibleYAxisCount ends up as the largest number of Y axes that are visible and shown in
            // any one segment. Each axis is given 30 pixels of left margin, so 3 axes need 90
            // pixels.
            yAxesAreaWidth = maxVisibleYAxisCount * 30;
            // When the chart is narrower than the axis area plus 150 pixels, every Y axis is
            // hidden and the left margin shrinks to 30 pixels. yAxesHidden records
            // this, so the axes are shown again only after the chart grows.
            if ((e.Width < (yAxesAreaWidth + 150)))
            {
                yAxesHidden = true;
                for (int i = 0; i < SegmentCount; i++)
                {
                    for (int j = 0; j < mainChart.ViewXY.GetYAxesInSegment(i).Count; j++)
                        if (mainChart.ViewXY.GetYAxesInSegment(i)[j].Visible)
                        {
                            mainChart.ViewXY.GetYAxesInSegment(i)[j].Visible = false;
                        }
                }

                Padding Margins = mainChart.ViewXY.Margins;
                Margins.Left = 30;
                // Margins are assigned only when they change. Setting them on every pass would
                // make the chart lay out again during BeforeRendering.
                if (mainChart.ViewXY.Margins != Margins)
                    mainChart.ViewXY.Margins = Margins;
                return;
            }
            if (yAxesHidden)
            {
                yAxesHidden = false;
                foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(guid))
                    {
                        int YAxesIndex = GetAssignedYAxisIndex(mainChart, guid);
                        // YAxesIndex is not range-checked here as it is in the counting loop
                        // above, so every visible series must be assigned a valid Y axis.
                        if (SeriesData.GetAxisVisible(guid) && !(mainChart.ViewXY.YAxes[YAxesIndex].Visible))
                            mainChart.ViewXY.YAxes[YAxesIndex].Visible = true;
                    }
                }
                int maxVisibleRightYAxesFromRightCorrected = maxVisibleYAxisCount;
                // Keeps at least 30 pixels of left margin even when no axis is visible.
                if (maxVisibleRightYAxesFromRightCorrected == 0) { maxVisibleRightYAxesFromRightCorrected = 1; }
                if (mainChart.ViewXY.Margins.Left != maxVisibleRightYAxesFromRightCorrected * 30)
                {
                    Padding Margins = mainChart.ViewXY.Margins;
                    Margins.Left = maxVisibleRightYAxesFromRightCorrected * 30;
                    mainChart.ViewXY.Margins = Margins;
                }
            }

        }

        private void OnFormSizeChanged(object sender, System.EventArgs e)
        {
            SizeChanged_Code();
        }

        /// <summary>
        /// Function recalling inner class functions that update the chart constant lines.
        /// </summary>
        public void SizeChanged_Code()
        {
            BeginPrimaryChartUpdate();
            UpdateConstantLineValues();
            EndPrimaryChartUpdate();
        }

        private void OnChartMouseMove(object sender, MouseEventArgs e)

        {
            CursorPixelX = e.X;
            if (isPanning)
            {
                int[] pointerCoords = new int[1];
                pointerCoords[0] = e.Location.X;
                double[] pointerValues;
                mainChart.ViewXY.XAxes[0].CoordsToValues(pointerCoords, out pointerValues, true);
                // Panning while the right button is held: offSet is how far the pointer moved in
                // axis units since the last event. Shifting both limits by it drags the data along
                // with the pointer. Example: an anchor at 5.0 and the pointer now at 5.5 give
                // offSet 0.5, so a range of 0..10 becomes -0.5..9.5.
                double offSet = pointerValues[0] - panAnchorValue;
                mainChart.ViewXY.XAxes[0].Minimum = mainChart.ViewXY.XAxes[0].Minimum - offSet;
                mainChart.ViewXY.XAxes[0].Maximum = mainChart.ViewXY.XAxes[0].Maximum - offSet; ;
                mainChart.Refresh();
                // Resets the anchor for the next event. After the shift the same pixel maps to the
                // old anchor, so the anchor stays fixed to the data point that was grabbed.
                panAnchorValue = pointerValues[0] - offSet;
            }
        }
        private void OnChartMouseUp(object sender, MouseEventArgs e)
        {
            if (isPanning)
            {
                isPanning = false;
                // The pan result is recorded in the zoom history only when the button is released,
                // not on every move, so one drag makes one history entry.
                ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum); ;
                RaiseXRangeChanged();
            }
        }
        private void OnChartMouseDown(object sender, MouseEventArgs e)
        {

            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // The right button is set to MouseButtonAction.None in InitializeChart, so this
                // handler alone does the right-drag pan. panAnchorValue stores the axis value
                // under the pointer as the pan anchor.
                isPanning = true;
                int[] pointerCoords = new int[1];
                pointerCoords[0] = e.Location.X;
                double[] pointerValues;
                mainChart.ViewXY.XAxes[0].CoordsToValues(pointerCoords, out pointerValues, true);
                panAnchorValue = pointerValues[0];

            }
        }

        /// <summary>
        /// Function to serve pressing the left or right key search for further chart elements based.
        /// </summary>
        private void OnPreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Left:
                    {
                        MoveCursorByStep(-1);
                        break;
                    }
                case Keys.Right:
                    {
                        MoveCursorByStep(1);
                        break;
                    }
            }
        }

        /// <summary>
        /// Function to scroll horizontally to the past and to the future within the samples recorded with data collection in the various acquisition series.
        /// </summary>
        /// <param name="orientation">-1 to the past, 1 to the future</param>
        private void MoveCursorByStep(int orientation)
        {
            if (SeriesData.Count() > 0)
            {
                // Only the cursor selected by lastUsedCursorIndex is stepped. Values other than 0 and 1 do
                // nothing.
                if (lastUsedCursorIndex == 0)
                {
                    System.Drawing.Point point = Cursor.Position;
                    double oldXposOnInfCursor = primaryCursor.ValueAtXAxis;
                    double newXposOnInfCursor = oldXposOnInfCursor;
                    // When the nearest sample equals the cursor within the time tolerance, the
                    // loop tries again with a doubled step (1, 2, 4 and so on) until the cursor
                    // really moves. It ends as soon as FindNearestXValue returns false at either
                    // end of the data.
                    while (FindNearestXValue(primaryCursor.ValueAtXAxis, orientation, 1, out newXposOnInfCursor))
                    {
                        primaryCursor.ValueAtXAxis = newXposOnInfCursor;
                        orientation *= 2;
                        // The tolerance comparison keeps tiny floating-point differences between
                        // sample times from counting as a move.
                        if (!ProjectLibrary.DoubleAreEqual(primaryCursor.ValueAtXAxis, oldXposOnInfCursor, TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                            break;
                    }
                    double[] XarrayvalueSP = new double[1];
                    XarrayvalueSP[0] = newXposOnInfCursor;
                    // Moves the mouse pointer onto the new cursor line and keeps its Y, so the
                    // pointer follows the cursor as it steps. ClientToScreen turns chart pixels
                    // into screen pixels.
                    float[] XarraysPixelUx = mainChart.ViewXY.XAxes[0].ValuesToCoords(XarrayvalueSP, true);
                    NativeMethods.NativeCursorPoint DwordPointNewPosOnScreen = new NativeMethods.NativeCursorPoint();
                    DwordPointNewPosOnScreen.X = (int)XarraysPixelUx[0];
                    DwordPointNewPosOnScreen.Y = 0;
                    NativeMethods.ClientToScreen(mainChart.Handle, ref DwordPointNewPosOnScreen);
                    Cursor.Position = new Point(DwordPointNewPosOnScreen.X, point.Y);
                }
                else if (lastUsedCursorIndex == 1)
                {
                    System.Drawing.Point point = Cursor.Position;
                    double oldXposOnInfCursor = Cursor2.ValueAtXAxis;
                    double newXposOnInfCursor = oldXposOnInfCursor;
                    while (FindNearestXValue(Cursor2.ValueAtXAxis, orientation, 2, out newXposOnInfCursor))
                    {
                        Cursor2.ValueAtXAxis = newXposOnInfCursor;
                        orientation *= 2;
                        if (!ProjectLibrary.DoubleAreEqual(Cursor2.ValueAtXAxis, oldXposOnInfCursor, TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                            break;
                    }
                    double[] XarrayvalueSP = new double[1];
                    XarrayvalueSP[0] = newXposOnInfCursor;
                    float[] XarraysPixelUx = mainChart.ViewXY.XAxes[0].ValuesToCoords(XarrayvalueSP, true);
                    NativeMethods.NativeCursorPoint DwordPointNewPosOnScreen = new NativeMethods.NativeCursorPoint();
                    DwordPointNewPosOnScreen.X = (int)XarraysPixelUx[0];
                    DwordPointNewPosOnScreen.Y = 0;
                    NativeMethods.ClientToScreen(mainChart.Handle, ref DwordPointNewPosOnScreen);
                    Cursor.Position = new Point(DwordPointNewPosOnScreen.X, point.Y);
                }
            }
        }

        /// <summary>
        /// When traveling along x-axis in increasing or decreasing order, it is required the pertinent x must correspond to at least one x value of the stored samples.
        /// It is done to avoid the data circuit line is drawn far away from the samples.
        /// </summary>
        /// <param name="currPosition">sample position where the algorithm starts find at</param>
        /// <param name="orientation">-1 to the past, 1 to the future</param>
        /// <param name="cursorNumber">number of the cursor being moved</param>
        /// <param name="out_requestedNewPosition">output dependent variable</param>
        private bool FindNearestXValue(double currPosition, int orientation, int cursorNumber, out double out_requestedNewPosition)
        {
            out_requestedNewPosition = currPosition;
            double possibleNewXpos;

            // cursorValues caches the sorted, de-duplicated X values of all visible series. It is
            // filled only while it is empty, so it has to be emptied again whenever the series or
            // their visibility change.
            if (cursorValues.Length == 0)
            {
                // The HashSet merges sample times shared by several series, so each step moves to
                // the next distinct time.
                HashSet<double> NewXposArray = new HashSet<double>();
                foreach (string currSeriesGuid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(currSeriesGuid))
                    {
                        foreach (double x in GetXValuesFromGUID(mainChart, currSeriesGuid))
                            NewXposArray.Add(x);
                    }
                }
                cursorValues = NewXposArray.ToArray();
                System.Array.Sort(cursorValues); ;
            }

            // When no visible series has samples, there is nowhere to step to.
            if (cursorValues.Length == 0)
                return false;

            /* To optimize execution time, I assume the valued array contains a serie of values almost equally spaced among each other. 
                * The 'computedIndex' initial assignment takes in account the given sorted array of values.*/
            double diff = cursorValues[cursorValues.Length - 1] - cursorValues[0];
            // Estimates where currPosition falls by assuming evenly spaced samples. Example:
            // samples spanning 0 to 10 with 11 values and currPosition 4.2 give (4.2 / 10) * 11 =
            // 4.62, so the guess is 4. If all values are equal, diff is 0 and the division gives
            // NaN or infinity, so the clamps below decide the result.
            int i = (int)((currPosition - cursorValues[0]) / diff * cursorValues.Length);
            if (i < 0) { i = 0; }
            if (i > cursorValues.Length - 1) { i = cursorValues.Length - 1; }
            // The two walks fix a wrong guess. The first moves left until the value is not above
            // currPosition, and the second moves right until it is not below it. On exit, i points
            // at a value at or just past currPosition, or at an end of the array.
            while ((i != 0) && (cursorValues[i] > currPosition)) { i--; }
            while ((i != cursorValues.Length - 1) && (cursorValues[i] < currPosition)) { i++; }

            /* a very small chain of comparisons to find the nearest point (index) of the array containing the computed value and the value itself */
            double diffA = System.Math.Abs(cursorValues[i] - currPosition);
            double diffB = Double.MaxValue;
            if (i > 0) { diffB = System.Math.Abs(cursorValues[i - 1] - currPosition); }
            double diffC = Double.MaxValue;
            if (i > 1) { diffC = System.Math.Abs(cursorValues[i - 2] - currPosition); }
            double diffD = Double.MaxValue;
            if (i + 1 < cursorValues.Length) { diffD = System.Math.Abs(cursorValues[i + 1] - currPosition); }
            double diffE = Double.MaxValue;
            if (i + 2 < cursorValues.Length) { diffE = System.Math.Abs(cursorValues[i + 2] - currPosition); }
            int newIndex = i;
            if (diffB < diffA)
            {
                diffA = diffB;
                newIndex = i - 1;
            }
            if (diffC < diffA)
            {
                diffA = diffC;
                newIndex = i - 2;
            }
            if (diffD < diffA)
            {
                diffA = diffD;
                newIndex = i + 1;
            }
            if (diffE < diffA)
            {
                diffA = diffE;
                newIndex = i + 1;
            }

            // A step that would leave the array returns false and leaves the position unchanged,
            // so the cursor stops at the first or last sample and does not wrap around.
            if (((newIndex + orientation) >= 0) && ((newIndex + orientation) <= cursorValues.Length - 1))
            {
                newIndex += orientation;
                if (newIndex >= cursorValues.Length) { newIndex = cursorValues.Length - 1; }
                if (newIndex < 0) { newIndex = 0; }

                possibleNewXpos = cursorValues[newIndex];

                // The view scrolls to the chosen sample before it is returned, so a key step never
                // puts the cursor outside the visible range.
                ScrollXAxisToValue(possibleNewXpos);
                out_requestedNewPosition = possibleNewXpos;
                return true;
            }
            else
            {
                out_requestedNewPosition = currPosition;
                return false;
            }
        }

        /// <summary>
        /// Function managing cursor moves when left mouse button is clicked on chart.
        /// </summary>
        /// <param name="sender">Chart reference</param>
        /// <param name="e">
        /// Mouse coordinates on chart area storing mouse pointer current position, for example X (that is referenced by:  e.X) and Y (e.Y).
        /// Else, information about the pressed mouse button, how many times the mouse is clicked, etc.
        /// </param>
        private void OnChartMouseDoubleClick(object sender, MouseEventArgs e)
        {
            // Clicking does not move the cursor during playback.
            if (!PlayTask)
            {
                SetCursorFromScreenX(e.Location.X);
            }
        }

        /// <summary>
        /// Function managing cursor moves when left mouse button is clicked on chart or when range zoom function is applied to 
        /// a sample range and when left mouse button is clicked on pan tab to move within data previously zoomed with the aid
        /// of pan tab commands.
        /// </summary>
        /// <param name="clickPositionOnX">click position on x axis on chart</param>
        private void SetCursorFromScreenX(int clickPositionOnX)
        {
            int[] clickCoords = new int[1];
            clickCoords[0] = clickPositionOnX;
            double[] clickValues;
            mainChart.ViewXY.XAxes[0].CoordsToValues(clickCoords, out clickValues, true);
            // The clicked pixel becomes an axis value, and the selected cursor is snapped to the
            // nearest real sample with no boundary check.
            AdjustCursorPositionOnActuallyUsedX(lastUsedCursorIndex, clickValues[0], false);
        }

        /// <summary>
        /// Returns the current x value pointed to by cursor 0 (first specified in code) or cursor 1 (second).
        /// </summary>
        /// <param name="CursorIndex">0 or 1</param>
        public double GetCursorOnViewX(int CursorIndex)
        {
            switch (CursorIndex)
            {
                case 0:
                    return primaryCursor.ValueAtXAxis;
                case 1:
                    return Cursor2.ValueAtXAxis;
            }
            // Any index other than 0 or 1 returns 0.
            return 0.0;
        }

        /// <summary>
        /// Adjusts the x values of both cursors to a sampling time represented in the samples list.
        /// </summary>
        /// <param name="checkBoundaries">If true, algorithm doesn't search for valid x value out-of given range, false otherwise</param>
        public void AdjustCursorsPositionOnActuallyUsedX(bool checkBoundaries)
        {
            AdjustCursorPositionOnActuallyUsedX(0, primaryCursor.ValueAtXAxis, checkBoundaries);
            AdjustCursorPositionOnActuallyUsedX(1, Cursor2.ValueAtXAxis, checkBoundaries);
        }

        /// <summary>
        /// The function adjusts x values of cursors 0 (if parameter CursorIndex = 0) and 1 (if parameter CursorIndex = 1) in order that the x 
        /// position indicated by the vertical cursor displayed is compatible with a sampling time represented in the samples list.
        /// When applying the zoom range function with the aid of the ZoomTab, it guarantees that the cursors always point within the newly 
        /// specified range.
        /// </summary>
        /// <param name="cursorIndex">0 or 1</param>
        /// <param name="givenX">starting position</param>
        /// <param name="checkBoundaries">If true, algorithm doesn't search for valid x value out-of given range, false otherwise</param>
        public void AdjustCursorPositionOnActuallyUsedX(int cursorIndex, double givenX, bool checkBoundaries)
        {
            // The time limits span every chart: with two charts the lower minimum and the higher
            // maximum are used.
            double minXLimit = Double.MaxValue;
            double maxXLimit = Double.MinValue;
            if (ChartCount == 2)
            {
                if (XMinimums[0] < XMinimums[1])
                    minXLimit = XMinimums[0];
                else
                    minXLimit = XMinimums[1];
                if (XMaximums[0] > XMaximums[1])
                    maxXLimit = XMaximums[0];
                else
                    maxXLimit = XMaximums[1];
            }
            else
            {
                minXLimit = XMinimums[0];
                maxXLimit = XMaximums[0];
            }

            // With checkBoundaries, a position outside the data stops playback and leaves the
            // cursor where it is.
            if (checkBoundaries)
            {
                if ((givenX < minXLimit) || (givenX > maxXLimit))
                {
                    PlayTask = false;
                    RaisePlayStopped();
                    return;
                }
            }


            // A negative cursorIndex moves nothing.
            if (cursorIndex >= 0)
            {
                double currentCursorPosX = 0.0;
                if (PlayTask)
                {
                    switch (cursorIndex)
                    {
                        case 0:
                            {
                                currentCursorPosX = primaryCursor.ValueAtXAxis; break;
                            }
                        case 1:
                            {
                                currentCursorPosX = Cursor2.ValueAtXAxis; break;
                            }
                    }
                }

                double newXvalue = givenX;
                double bestDiff = Double.PositiveInfinity;
                bool okToUpdateCurentCursorPosX = false;
                foreach (string currSeriesGuid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(currSeriesGuid))
                    {
                        LineSeriesValueSolveResult info = SolveSeriesYAtX(currSeriesGuid, givenX);
                        if (info.SolveStatus == LineSeriesSolveStatus.OK)
                        {
                            int outIndex;
                            double lmao, izq;
                            // Snaps givenX to the nearest real sample of each visible series. The
                            // midpoint of the solved Y range is used as the Y to search near, and
                            // lmao receives the sample's X.
                            SolveNearestDataPoint(currSeriesGuid, givenX, (info.YMax + info.YMin) / 2f, out lmao, out izq, out outIndex);
                            // During playback the cursor may only move forward. If any series'
                            // nearest sample equals or precedes the current position, the method
                            // returns without moving, so playback never steps backwards.
                            if (PlayTask)
                            {
                                if (MathModule.uguaglianzaTollerante(lmao, currentCursorPosX, TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                                {
                                    return;
                                }
                                else if (lmao > currentCursorPosX)
                                {
                                    okToUpdateCurentCursorPosX = true;
                                    if (Math.Abs(lmao - givenX) < bestDiff)
                                    {
                                        newXvalue = lmao;
                                        bestDiff = Math.Abs(lmao - givenX);
                                    }
                                }
                                else
                                {
                                    return;
                                }
                            }
                            else
                            {
                                okToUpdateCurentCursorPosX = true;
                                if (Math.Abs(lmao - givenX) < bestDiff)
                                {
                                    newXvalue = lmao;
                                    bestDiff = Math.Abs(lmao - givenX);
                                }
                            }
                        }
                    }
                }
                // If no visible series could be solved at givenX, both cursors keep their
                // positions.
                if (okToUpdateCurentCursorPosX)
                {
                    switch (cursorIndex)
                    {
                        // Each main cursor is moved together with a second cursor, which keeps the
                        // two views lined up.
                        case 0:
                            primaryCursor.ValueAtXAxis = newXvalue;
                            secondaryCursor.ValueAtXAxis = newXvalue;
                            break;
                        case 1:
                            Cursor2.ValueAtXAxis = newXvalue;
                            FourthCursor.ValueAtXAxis = newXvalue; break;
                    }
                }

            }
        }

        /// <summary>
        /// Function managing chart event of mouse scrolling when pointer is hovering on it.
        /// </summary>
        /// <param name="sender">Chart reference</param>
        /// <param name="e">
        /// Mouse coordinates on chart area storing mouse pointer current position, for example X (that is referenced by:  e.X) and Y (e.Y).
        /// Else, how many times the wheel is spinning, direction, etc.
        /// </param>
        private void OnChartMouseWheel(object sender, MouseEventArgs e)
        {
            double XcursorPosCopy = 0.0;
            switch (lastUsedCursorIndex)
            {
                case 0:
                    {
                        XcursorPosCopy = primaryCursor.ValueAtXAxis;
                        break;
                    }
                case 1:
                    {
                        XcursorPosCopy = Cursor2.ValueAtXAxis;
                        break;
                    }
            }
            // The wheel zooms around the selected cursor's X rather than around the pointer.
            // Built-in wheel zoom is turned off in InitializeChart.
            ZoomAt(XcursorPosCopy, e.Delta);
        }
    }
}
