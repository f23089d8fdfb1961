/*
 * Copies one series from the main chart onto the overview chart, either as a point-line series or
 * as an area series, and thins its points when there are more of them than the screen is wide in
 * pixels. Next come paired enable/disable methods, one per event subscription on the main chart,
 * the overview chart and their cursors, bands and markers. Each of these keeps a bool field that
 * records whether its handler is attached, so that enabling twice does not attach it twice. The
 * last group applies grid colour and visibility settings to the axes and reopens those settings
 * after the configuration dialog closes.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Views.ViewXY;

namespace ZentaRio
{
	public partial class EFIChart : UserControl
	{
		/// <summary>
		/// Rebuilds the overview copy of the series named by GUIDs from the main chart's current
		/// data. Types 0–3 are copied as PointLineSeries and types 4–7 as AreaSeries. Any other
		/// type leaves the overview chart as it is.
		/// </summary>
		public void ClonedSeriesToZoomChartOnCurrentZoomXAxis(string GUIDs, AxisY axisY2, bool Visible)
		{
			// Every clone is bound to the overview chart's first X axis and to the Y axis passed
			// in, not to the axes of the source series.
			Arction.WinForms.Charting.Axes.AxisX axisX = this.overviewChart.ViewXY.XAxes[0];
			int lineSeriesType = Convert.ToInt32(this.SeriesData.GetLineType(GUIDs));
			if (lineSeriesType >= 0 && lineSeriesType <= 3)
			{
				// The old overview copy is removed first, so calling this again for the same GUID
				// replaces the series instead of stacking a duplicate.
				this.RemoveSeriesFromChart(this.overviewChart, GUIDs);
				// A negative index means the main chart has no line series with this GUID. The
				// overview copy is already gone at this point, so the series ends up absent from
				// both charts.
				int seriesIndex = this.GetLineSeriesIndex(this.mainChart, GUIDs);
				if (seriesIndex >= 0)
				{
					PointLineSeries pointLineSeries = this.mainChart.ViewXY.PointLineSeries[seriesIndex];
					PointLineSeries pointLineSeries2 = new PointLineSeries(this.overviewChart.ViewXY, axisX, axisY2);
					// Only the clone has anti-aliasing turned off. Every colour slot and width is
					// copied from the source line style, not from its point style.
					pointLineSeries2.LineStyle.AntiAliasing = LineAntialias.None;
					pointLineSeries2.Tag = pointLineSeries.Tag;
					pointLineSeries2.LineStyle.Width = pointLineSeries.LineStyle.Width;
					// Point markers are one unit larger than the line in each direction. For
					// example, a line width of 2 gives 3×3 point markers.
					pointLineSeries2.PointStyle.Width = pointLineSeries.LineStyle.Width + 1f;
					pointLineSeries2.PointStyle.Height = pointLineSeries.LineStyle.Width + 1f;
					pointLineSeries2.LineStyle.Color = pointLineSeries.LineStyle.Color;
					pointLineSeries2.PointStyle.Color1 = pointLineSeries.LineStyle.Color;
					pointLineSeries2.PointStyle.Color2 = pointLineSeries.LineStyle.Color;
					pointLineSeries2.PointStyle.Color3 = pointLineSeries.LineStyle.Color;
					pointLineSeries2.MouseInteraction = false;
					// The screen's working-area width in pixels is the thinning threshold, so the
					// overview never holds many more points than can be drawn side by side.
					double width = Screen.FromControl(this).WorkingArea.Width;
					if (pointLineSeries.Points.Length < width)
					{
						// With fewer points than pixels, the whole point array is passed to the
						// clone unchanged.
						pointLineSeries2.AddPoints(pointLineSeries.Points, false);
					}
					else
					{
						double[] xvalues = pointLineSeries.GetXValues();
						double[] yvalues = pointLineSeries.GetYValues();
						// Integer division gives the stride between kept points. For example, 5000
						// points on a 1920-pixel screen gives 5000/1920 = 2.6, truncated to a step
						// of 2, so indices 0, 2, …, 4998 are kept: 2500 points.
						int step = (int)(pointLineSeries.Points.Length / width);
						// This branch only runs when the point count is at least the width, so the
						// quotient is already at least 1. The guard keeps the stride positive in
						// any case, so the loop always advances.
						if (step < 1)
						{
							step = 1;
						}
						double[] keptX = new double[0];
						double[] keptY = new double[0];
						// A buffer of twice the width holds every kept point. With a step of 1 the
						// count is below 2×width, and larger steps keep about count/step points,
						// which is under 1.5×width. In the example above, 2500 points fit in 3840
						// slots.
						Array.Resize<double>(ref keptX, (int)(width * 2.0));
						Array.Resize<double>(ref keptY, (int)(width * 2.0));
						// The write index starts at -1 because it is incremented before each
						// store. After the loop, writeIndex + 1 is the number of points written, and the
						// arrays are trimmed to that count.
						int writeIndex = -1;
						int readIndex = 0;
						// The first point is always kept. The last point is kept only if its index
						// is a multiple of the step.
						while (readIndex < pointLineSeries.Points.Length)
						{
							writeIndex++;
							keptX[writeIndex] = xvalues[readIndex];
							keptY[writeIndex] = yvalues[readIndex];
							readIndex += step;
						}
						// This trims the oversized buffers to the points actually written, so no
						// zero-filled slots reach the chart.
						Array.Resize<double>(ref keptX, writeIndex + 1);
						Array.Resize<double>(ref keptY, writeIndex + 1);
						pointLineSeries2.AddPoints(keptX, keptY, false);
					}
					// Visibility is set after the points are loaded and before the series joins
					// the overview's collection.
					pointLineSeries2.Visible = Visible;
					this.overviewChart.ViewXY.PointLineSeries.Add(pointLineSeries2);
				}
			}
			else if (lineSeriesType >= 4 && lineSeriesType <= 7)
			{
				this.RemoveSeriesFromChart(this.overviewChart, GUIDs);
				// For area types the lookup searches the main chart's area series, not its line
				// series. A negative result again leaves the overview without this series.
				int seriesIndex = this.GetAreaSeriesIndex(this.mainChart, GUIDs);
				if (seriesIndex >= 0)
				{
					AreaSeries areaSeries = this.mainChart.ViewXY.AreaSeries[seriesIndex];
					AreaSeries areaSeries2 = new AreaSeries(this.overviewChart.ViewXY, axisX, axisY2);
					areaSeries2.Tag = areaSeries.Tag;
					areaSeries2.LineStyle.Width = areaSeries.LineStyle.Width;
					areaSeries2.PointStyle.Width = areaSeries.LineStyle.Width + 1f;
					areaSeries2.PointStyle.Height = areaSeries.LineStyle.Width + 1f;
					areaSeries2.PointStyle.Color1 = areaSeries.LineStyle.Color;
					areaSeries2.PointStyle.Color2 = areaSeries.LineStyle.Color;
					areaSeries2.PointStyle.Color3 = areaSeries.LineStyle.Color;
					areaSeries2.LineStyle.Color = areaSeries.LineStyle.Color;
					// Both fill colours are built from the source line colour at alpha 200,
					// blended with white for the main fill and with black for the gradient colour.
					areaSeries2.Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, areaSeries.LineStyle.Color), 50.0);
					areaSeries2.Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, areaSeries.LineStyle.Color), 50.0);
					// The base value is copied so the filled region is anchored at the same level
					// as in the main chart.
					areaSeries2.BaseValue = areaSeries.BaseValue;
					areaSeries2.MouseInteraction = false;
					double width2 = Screen.FromControl(this).WorkingArea.Width;
					if (areaSeries.Points.Length < width2)
					{
						// The clone gets its own copy of the point array rather than the source's
						// array object.
						areaSeries2.AddValues((AreaSeriesPoint[])areaSeries.Points.Clone());
					}
					else
					{
						// The X and Y values are pulled out with LINQ, because this branch reads
						// from the area points rather than through a GetXValues-style call.
						double[] xvalues2 = areaSeries.Points.Select(p => p.X).ToArray();
						double[] yvalues2 = areaSeries.Points.Select(p => p.Y).ToArray();
						int step = (int)(areaSeries.Points.Length / width2);
						if (step < 1)
						{
							step = 1;
						}
						AreaSeriesPoint[] keptPoints = new AreaSeriesPoint[0];
						// The same two-times-width buffer sizing and stride rule apply as in the
						// line-series branch.
						Array.Resize<AreaSeriesPoint>(ref keptPoints, (int)(width2 * 2.0));
						int length = areaSeries.Points.Length;
						int writeIndex = -1;
						int readIndex = 0;
						while (readIndex < length)
						{
							writeIndex++;
							// Only X and Y are set on each kept point. Any other member of a kept
							// point keeps the value it had in the resized buffer.
							keptPoints[writeIndex].X = xvalues2[readIndex];
							keptPoints[writeIndex].Y = yvalues2[readIndex];
							readIndex += step;
						}
						Array.Resize<AreaSeriesPoint>(ref keptPoints, writeIndex + 1);
						areaSeries2.AddValues(keptPoints);
					}
					areaSeries2.Visible = Visible;
					this.overviewChart.ViewXY.AreaSeries.Add(areaSeries2);
				}
			}
		}

		/// <summary>
		/// Every Set…Enabled method below follows this pattern. Disabling always detaches the
		/// handler. Enabling attaches it only when the flag says it is not already attached. Then
		/// the flag records the requested state.
		/// </summary>
		private void SetBeforeRenderingEnabled(bool enabled)
		{
			if (!enabled)
			{
				// Detaching is not guarded by the flag. For a standard .NET event, removing a
				// handler that is not in the invocation list changes nothing.
				this.mainChart.BeforeRendering -= new LightningChartUltimate.BeforeRenderingEventHandler(this.OnBeforeRendering);
			}
			else if (!this.beforeRenderingAttached)
			{
				// The flag check stops a second attach, which would make the handler run twice for
				// each event.
				this.mainChart.BeforeRendering += new LightningChartUltimate.BeforeRenderingEventHandler(this.OnBeforeRendering);
			}
			// The flag follows the request, not the actual attach. It is reliable only if nothing
			// else subscribes this handler directly.
			this.beforeRenderingAttached = enabled;
		}

		private void SetSizeChangedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.SizeChanged -= new EventHandler(this.OnFormSizeChanged);
			}
			else if (!this.sizeChangedAttached)
			{
				this.mainChart.SizeChanged += new EventHandler(this.OnFormSizeChanged);
			}
			this.sizeChangedAttached = enabled;
		}

		private void SetZoomedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.Zoomed -= new Arction.WinForms.Charting.Views.ViewXY.ViewXY.ZoomedEventHandler(this.OnXAxisZoomed);
			}
			else if (!this.zoomedAttached)
			{
				this.mainChart.ViewXY.Zoomed += new Arction.WinForms.Charting.Views.ViewXY.ViewXY.ZoomedEventHandler(this.OnXAxisZoomed);
			}
			this.zoomedAttached = enabled;
		}

		private void SetXAxisRangeChangedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.XAxes[0].RangeChanged -= new Arction.WinForms.Charting.Axes.AxisBase.RangeChangedEventHandler(this.OnZoomRangeChanged);
			}
			else if (!this.xAxisRangeChangedAttached)
			{
				this.mainChart.ViewXY.XAxes[0].RangeChanged += new Arction.WinForms.Charting.Axes.AxisBase.RangeChangedEventHandler(this.OnZoomRangeChanged);
			}
			this.xAxisRangeChangedAttached = enabled;
		}

		private void SetPrimaryMouseDownEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.MouseDown -= new MouseEventHandler(this.OnChartMouseDown);
			}
			else if (!this.primaryMouseDownAttached)
			{
				this.mainChart.MouseDown += new MouseEventHandler(this.OnChartMouseDown);
			}
			this.primaryMouseDownAttached = enabled;
		}

		private void SetPrimaryMouseUpEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.MouseUp -= new MouseEventHandler(this.OnChartMouseUp);
			}
			else if (!this.primaryMouseUpAttached)
			{
				this.mainChart.MouseUp += new MouseEventHandler(this.OnChartMouseUp);
			}
			this.primaryMouseUpAttached = enabled;
		}

		private void SetPrimaryMouseMoveEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.MouseMove -= new MouseEventHandler(this.OnChartMouseMove);
			}
			else if (!this.primaryMouseMoveAttached)
			{
				this.mainChart.MouseMove += new MouseEventHandler(this.OnChartMouseMove);
			}
			this.primaryMouseMoveAttached = enabled;
		}

		private void SetPrimaryMouseWheelEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.MouseWheel -= new MouseEventHandler(this.OnChartMouseWheel);
			}
			else if (!this.primaryMouseWheelAttached)
			{
				this.mainChart.MouseWheel += new MouseEventHandler(this.OnChartMouseWheel);
			}
			this.primaryMouseWheelAttached = enabled;
		}

		private void SetPrimaryMouseDoubleClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.MouseDoubleClick -= new MouseEventHandler(this.OnChartMouseDoubleClick);
			}
			else if (!this.primaryMouseDoubleClickAttached)
			{
				this.mainChart.MouseDoubleClick += new MouseEventHandler(this.OnChartMouseDoubleClick);
			}
			this.primaryMouseDoubleClickAttached = enabled;
		}

		private void SetPrimaryPreviewKeyDownEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.PreviewKeyDown -= new PreviewKeyDownEventHandler(this.OnPreviewKeyDown);
			}
			else if (!this.primaryPreviewKeyDownAttached)
			{
				this.mainChart.PreviewKeyDown += new PreviewKeyDownEventHandler(this.OnPreviewKeyDown);
			}
			this.primaryPreviewKeyDownAttached = enabled;
		}

		/// <summary>
		/// The main chart's cursor 0 and cursor 1 both feed OnMainPositionChanged. Each has its own
		/// flag, so the two subscriptions are switched independently. LineSeriesCursors must
		/// contain at least two entries for both methods to work.
		/// </summary>
		private void SetPrimaryCursor0PositionEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].PositionChanged -= new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnMainPositionChanged);
			}
			else if (!this.primaryCursor0PositionAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].PositionChanged += new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnMainPositionChanged);
			}
			this.primaryCursor0PositionAttached = enabled;
		}

		/// <summary>
		/// On the main chart, cursor mouse-down and mouse-up go to separate handlers for the first
		/// and second cursor, unlike position changes, which share one handler.
		/// </summary>
		private void SetPrimaryCursor0MouseDownEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].MouseDown -= new MouseEventHandler(this.OnMainChartMouseDownFirst);
			}
			else if (!this.primaryCursor0MouseDownAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].MouseDown += new MouseEventHandler(this.OnMainChartMouseDownFirst);
			}
			this.primaryCursor0MouseDownAttached = enabled;
		}

		private void SetPrimaryCursor0MouseUpEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].MouseUp -= new MouseEventHandler(this.OnMainChartMouseUpFirst);
			}
			else if (!this.primaryCursor0MouseUpAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[0].MouseUp += new MouseEventHandler(this.OnMainChartMouseUpFirst);
			}
			this.primaryCursor0MouseUpAttached = enabled;
		}

		private void SetPrimaryCursor1PositionEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].PositionChanged -= new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnMainPositionChanged);
			}
			else if (!this.primaryCursor1PositionAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].PositionChanged += new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnMainPositionChanged);
			}
			this.primaryCursor1PositionAttached = enabled;
		}

		private void SetPrimaryCursor1MouseDownEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].MouseDown -= new MouseEventHandler(this.OnMainChartMouseDownSecond);
			}
			else if (!this.primaryCursor1MouseDownAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].MouseDown += new MouseEventHandler(this.OnMainChartMouseDownSecond);
			}
			this.primaryCursor1MouseDownAttached = enabled;
		}

		private void SetPrimaryCursor1MouseUpEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].MouseUp -= new MouseEventHandler(this.OnMainChartMouseUpSecond);
			}
			else if (!this.primaryCursor1MouseUpAttached)
			{
				this.mainChart.ViewXY.LineSeriesCursors[1].MouseUp += new MouseEventHandler(this.OnMainChartMouseUpSecond);
			}
			this.primaryCursor1MouseUpAttached = enabled;
		}

		private void SetSecondaryMouseDoubleClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.MouseDoubleClick -= new MouseEventHandler(this.OnOverviewMouseDoubleClick);
			}
			else if (!this.secondaryMouseDoubleClickAttached)
			{
				this.overviewChart.MouseDoubleClick += new MouseEventHandler(this.OnOverviewMouseDoubleClick);
			}
			this.secondaryMouseDoubleClickAttached = enabled;
		}

		private void SetSecondaryPreviewKeyDownEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.PreviewKeyDown -= new PreviewKeyDownEventHandler(this.OnOverviewPreviewKeyDown);
			}
			else if (!this.secondaryPreviewKeyDownAttached)
			{
				this.overviewChart.PreviewKeyDown += new PreviewKeyDownEventHandler(this.OnOverviewPreviewKeyDown);
			}
			this.secondaryPreviewKeyDownAttached = enabled;
		}

		/// <summary>
		/// A resize of the overview chart is routed to OnCursorSyncRequested rather than to a size
		/// handler.
		/// </summary>
		private void SetSecondaryResizeEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.Resize -= new EventHandler(this.OnCursorSyncRequested);
			}
			else if (!this.secondaryResizeAttached)
			{
				this.overviewChart.Resize += new EventHandler(this.OnCursorSyncRequested);
			}
			this.secondaryResizeAttached = enabled;
		}

		/// <summary>
		/// On the overview chart, position changes of cursor 0 and cursor 1 go to separate
		/// handlers, OnPrimaryCursorMovedFirst and OnPrimaryCursorMovedSecond.
		/// </summary>
		private void SetSecondaryCursor0PositionEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[0].PositionChanged -= new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnPrimaryCursorMovedFirst);
			}
			else if (!this.secondaryCursor0PositionAttached)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[0].PositionChanged += new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnPrimaryCursorMovedFirst);
			}
			this.secondaryCursor0PositionAttached = enabled;
		}

		private void SetSecondaryCursor0MouseClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[0].MouseClick -= new MouseEventHandler(this.OnSecondaryMouseClickFirst);
			}
			else if (!this.secondaryCursor0MouseClickAttached)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[0].MouseClick += new MouseEventHandler(this.OnSecondaryMouseClickFirst);
			}
			this.secondaryCursor0MouseClickAttached = enabled;
		}

		private void SetSecondaryCursor1PositionEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[1].PositionChanged -= new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnPrimaryCursorMovedSecond);
			}
			else if (!this.secondaryCursor1PositionAttached)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[1].PositionChanged += new Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor.PositionChangedEventHandler(this.OnPrimaryCursorMovedSecond);
			}
			this.secondaryCursor1PositionAttached = enabled;
		}

		private void SetSecondaryCursor1MouseClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[1].MouseClick -= new MouseEventHandler(this.OnSecondaryMouseClickSecond);
			}
			else if (!this.secondaryCursor1MouseClickAttached)
			{
				this.overviewChart.ViewXY.LineSeriesCursors[1].MouseClick += new MouseEventHandler(this.OnSecondaryMouseClickSecond);
			}
			this.secondaryCursor1MouseClickAttached = enabled;
		}

		/// <summary>
		/// Only band 0 of the overview chart is wired for value changes and clicks. It is also the
		/// band that SetBandsVisible leaves alone.
		/// </summary>
		private void SetSecondaryBand0ValuesChangedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.Bands[0].ValuesChanged -= new Arction.WinForms.Charting.SeriesXY.Band.ValuesChangedEventHandler(this.OnBandValuesChanged);
			}
			else if (!this.secondaryBand0ValuesChangedAttached)
			{
				this.overviewChart.ViewXY.Bands[0].ValuesChanged += new Arction.WinForms.Charting.SeriesXY.Band.ValuesChangedEventHandler(this.OnBandValuesChanged);
			}
			this.secondaryBand0ValuesChangedAttached = enabled;
		}

		private void SetSecondaryBand0MouseClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.Bands[0].MouseClick -= new MouseEventHandler(this.OnBandClickCommitZoom);
			}
			else if (!this.secondaryBand0MouseClickAttached)
			{
				this.overviewChart.ViewXY.Bands[0].MouseClick += new MouseEventHandler(this.OnBandClickCommitZoom);
			}
			this.secondaryBand0MouseClickAttached = enabled;
		}

		/// <summary>
		/// The marker is chosen by the current value of primaryMarkerIndex. That value must stay the
		/// same between attaching and detaching, or the detach reaches a different marker and the
		/// first handler stays attached.
		/// </summary>
		private void SetPrimaryMarkerMovedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.primaryMarkerIndex].MovedByMouse -= new MouseEventHandler(this.OnOverviewMarkerMouseUp);
			}
			else if (!this.primaryMarkerMovedAttached)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.primaryMarkerIndex].MovedByMouse += new MouseEventHandler(this.OnOverviewMarkerMouseUp);
			}
			this.primaryMarkerMovedAttached = enabled;
		}

		/// <summary>
		/// The marker is picked by bottomMarkerIndex. The same rule about keeping the index
		/// unchanged between attach and detach applies here and in
		/// SetSecondaryMarkerMouseClickEnabled.
		/// </summary>
		private void SetSecondaryMarkerMovedEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.bottomMarkerIndex].MovedByMouse -= new MouseEventHandler(this.OnOverviewMarkerMouseUp);
			}
			else if (!this.secondaryMarkerMovedAttached)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.bottomMarkerIndex].MovedByMouse += new MouseEventHandler(this.OnOverviewMarkerMouseUp);
			}
			this.secondaryMarkerMovedAttached = enabled;
		}

		/// <summary>
		/// Both markers share OnMarkerClickCommitZoom for clicks, and they also share
		/// OnOverviewMarkerMouseUp for mouse drags.
		/// </summary>
		private void SetPrimaryMarkerMouseClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.primaryMarkerIndex].MouseClick -= new MouseEventHandler(this.OnMarkerClickCommitZoom);
			}
			else if (!this.primaryMarkerMouseClickAttached)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.primaryMarkerIndex].MouseClick += new MouseEventHandler(this.OnMarkerClickCommitZoom);
			}
			this.primaryMarkerMouseClickAttached = enabled;
		}

		private void SetSecondaryMarkerMouseClickEnabled(bool enabled)
		{
			if (!enabled)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.bottomMarkerIndex].MouseClick -= new MouseEventHandler(this.OnMarkerClickCommitZoom);
			}
			else if (!this.secondaryMarkerMouseClickAttached)
			{
				this.overviewChart.ViewXY.ChartEventMarkers[this.bottomMarkerIndex].MouseClick += new MouseEventHandler(this.OnMarkerClickCommitZoom);
			}
			this.secondaryMarkerMouseClickAttached = enabled;
		}

		/// <summary>
		/// Shows or hides the bands on both charts, except the overview's band 0, which keeps its
		/// own visibility.
		/// </summary>
		private void SetBandsVisible(bool _visible)
		{
			// Starting at 1 skips the overview band that carries the ValuesChanged and MouseClick
			// subscriptions.
			for (int i = 1; i < this.overviewChart.ViewXY.Bands.Count; i++)
			{
				this.overviewChart.ViewXY.Bands[i].Visible = _visible;
			}
			// On the main chart every band is switched, with none excluded.
			foreach (Band band in this.mainChart.ViewXY.Bands)
			{
				band.Visible = _visible;
			}
		}

		/// <summary>
		/// Reapplies grid colour and grid visibility to every X axis of both charts. Each chart's
		/// changes sit inside its own Begin/End update pair.
		/// </summary>
		public void RegenXAxisGridLines()
		{
			this.BeginPrimaryChartUpdate();
			foreach (Arction.WinForms.Charting.Axes.AxisX axisX in this.mainChart.ViewXY.XAxes)
			{
				this.ApplyXAxisGridColor(axisX);
				this.ApplyXAxisGridVisibility(axisX);
			}
			this.EndPrimaryChartUpdate();
			// The overview chart gets its own update bracket after the main chart's bracket
			// closes, so the two brackets never overlap.
			this.BeginSecondaryChartUpdate();
			foreach (Arction.WinForms.Charting.Axes.AxisX axisX2 in this.overviewChart.ViewXY.XAxes)
			{
				this.ApplyXAxisGridColor(axisX2);
				this.ApplyXAxisGridVisibility(axisX2);
			}
			this.EndSecondaryChartUpdate();
		}

		/// <summary>
		/// Only the main chart's Y axes are touched. The overview chart's Y axes keep their current
		/// grid settings.
		/// </summary>
		public void RegenYAxesGridLines()
		{
			this.BeginPrimaryChartUpdate();
			for (int i = 0; i < this.mainChart.ViewXY.YAxes.Count; i++)
			{
				// The first SegmentCount Y axes are skipped. For example, with SegmentCount 3 and
				// five Y axes, only axes 3 and 4 are updated.
				if (i >= this.SegmentCount)
				{
					this.ApplyYAxisGridColor(this.mainChart.ViewXY.YAxes[i]);
					this.ApplyYAxisGridVisibility(this.mainChart.ViewXY.YAxes[i]);
				}
			}
			this.EndPrimaryChartUpdate();
		}

		/// <summary>
		/// Minor grid, major grid and both tick styles all take the single AxisGridLineColor, so
		/// ticks and grid lines always match.
		/// </summary>
		private void ApplyXAxisGridColor(Arction.WinForms.Charting.Axes.AxisX axisX)
		{
			axisX.MinorGrid.Color = this.AxisGridLineColor;
			axisX.MajorGrid.Color = this.AxisGridLineColor;
			axisX.MajorDivTickStyle.Color = this.AxisGridLineColor;
			axisX.MinorDivTickStyle.Color = this.AxisGridLineColor;
		}

		private void ApplyYAxisGridColor(AxisY axisY)
		{
			axisY.MinorGrid.Color = this.AxisGridLineColor;
			axisY.MajorGrid.Color = this.AxisGridLineColor;
			axisY.MajorDivTickStyle.Color = this.AxisGridLineColor;
			axisY.MinorDivTickStyle.Color = this.AxisGridLineColor;
		}

		/// <summary>
		/// The minor grid is always hidden. The major grid alone follows ShowYAxesGridLines.
		/// </summary>
		private void ApplyYAxisGridVisibility(AxisY axisY)
		{
			axisY.MinorGrid.Visible = false;
			axisY.MajorGrid.Visible = this.ShowYAxesGridLines;
		}

		/// <summary>
		/// Same rule as for Y axes, driven by ShowXAxisGridLines.
		/// </summary>
		private void ApplyXAxisGridVisibility(Arction.WinForms.Charting.Axes.AxisX axisX)
		{
			axisX.MinorGrid.Visible = false;
			axisX.MajorGrid.Visible = this.ShowXAxisGridLines;
		}

		/// <summary>
		/// Opens the settings dialog modally over this control with the series grid and the
		/// application-level settings object. The using block disposes the dialog once it closes.
		/// </summary>
		private void OnSettingsClicked(object sender, EventArgs e)
		{
			using (ConfigurationForm configurationForm = new ConfigurationForm(this.seriesGrid, ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj))
			{
				configurationForm.ShowDialog(this);
			}
			// Graphical modes are reapplied after the dialog closes, whatever result it returned,
			// so changes made through the shared settings object show up on the charts.
			this.ApplyGraphicalModes();
		}
	}
}
