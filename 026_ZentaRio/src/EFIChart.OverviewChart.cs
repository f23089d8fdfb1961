/*
 * Keeps the main chart's X range and a small navigation chart, placed in the second panel of
 * chartSplitContainer, working together, and colours both charts. ZoomAt and CenterViewOn compute
 * a new main X range from the data extent held in XMinimums and XMaximums, which cover one or two
 * sides. They write it only when it differs from the current range by more than the time
 * tolerance. Every committed range goes to ZoomHandler.AddZoom and is followed by
 * RaiseXRangeChanged. The overview chart is built once with its axis, band, two event markers and
 * two cursors, and its key and double-click handlers drive the main chart through those two
 * methods.
 */
using CalneZa;
using ElneTix;
using System;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.EventMarkers;
using Arction.WinForms.Charting.Views;
using Arction.WinForms.Charting.Views.ViewXY;
using Arction.WinForms.Charting.Annotations;
using DevComponents.DotNetBar;

namespace ZentaRio
{
	/// <summary>
	/// Summary description for EFIChart.
	/// </summary>
	public partial class EFIChart : UserControl
	{
		#region PRIVATE METHODS

		#region GENERAL

		#region //ZOOM

/// <summary>
/// Re-centres the main X axis on the given value and widens it by 1.5 when direction is negative or
/// narrows it by 1.5 when positive; a zero direction changes nothing but still opens and closes
/// both update brackets. Example: view 10..20 centred at 15 zooms out to 7.5..22.5 or zooms in to
/// about 11.67..18.33.
/// </summary>
private void ZoomAt(double newXAxisCenteredValue, int direction)
{
	BeginPrimaryChartUpdate();
	BeginSecondaryChartUpdate();

	// Determine the overall data start and end across all sides
	double start = double.MaxValue;
	double end = double.MinValue;

	// With two sides the extent is the union of both, the earlier minimum and the later maximum;
	// any other count uses side 0 only, so the MaxValue and MinValue seeds are always overwritten.
	if (ChartCount == 2)
	{
		// Determine the earlier start of the data and the later end of the data
		if (XMinimums[0] < XMinimums[1]) start = XMinimums[0];
		else start = XMinimums[1];
		
		if (XMaximums[0] > XMaximums[1])
			end = XMaximums[0];
		else end = XMaximums[1];
	}
	else
	{
		start = XMinimums[0];
		end = XMaximums[0];
	}
	// Check in which direction the zoom level needs to change
	if (direction < 0)
	{
		// Zooming out
		double zFactor = 1.5;
		// Width grows around the requested centre, not around the old one, so zooming out can also
		// shift the view.
		double zScale = (mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum) * zFactor;
		double zMin = newXAxisCenteredValue - zScale/2;
		double zMax = newXAxisCenteredValue + zScale/2;
		// If the widened range reaches or covers the whole data extent within the time tolerance, the full
		// view is restored instead of keeping a computed range.
		if ((zMin <= start || ProjectLibrary.DoubleAreEqual(zMin, start, TimeAndFrequencyStaticClass.GetTolleranzaTempi())) && (zMax >= end || ProjectLibrary.DoubleAreEqual(zMax, end, TimeAndFrequencyStaticClass.GetTolleranzaTempi())))
		{
			ResetFullView(ChartCount == 2);
		}
		else if ((!ProjectLibrary.DoubleAreEqual(zMin, mainChart.ViewXY.XAxes[0].Minimum, TimeAndFrequencyStaticClass.GetTolleranzaTempi()) || !ProjectLibrary.DoubleAreEqual(zMax, mainChart.ViewXY.XAxes[0].Maximum, TimeAndFrequencyStaticClass.GetTolleranzaTempi())))
		{
			mainChart.ViewXY.XAxes[0].Minimum = zMin;
			mainChart.ViewXY.XAxes[0].Maximum = zMax;
			this.ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
			RaiseXRangeChanged();
		}
	} 
	else if (direction > 0)
	{
		// Zooming in
		double zStep = 1.5;
		// Unlike zoom-out, the zoom-in range is centred on the requested value without reference
		// to start and end.
		double zIn = (mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum) / zStep;
		// Zoom-in stops once the current width divided by 1.5 is no longer above four times the
		// time tolerance; example: tolerance 0.001 allows zooming only while the new width exceeds
		// 0.004.
		if (zIn > TimeAndFrequencyStaticClass.GetTolleranzaTempi() * 4)
		{
			double zMin = newXAxisCenteredValue - zIn/2;
			double zMax = newXAxisCenteredValue + zIn/2;
			mainChart.ViewXY.XAxes[0].Minimum = zMin;
			mainChart.ViewXY.XAxes[0].Maximum = zMax;
			this.ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);			
			RaiseXRangeChanged();
		}
	}
	EndSecondaryChartUpdate();
	EndPrimaryChartUpdate();
}

/// <summary>
/// Runs after the chart itself has applied a zoom, so it only records the range already on the axis
/// and notifies listeners; it computes nothing.
/// </summary>
private void OnXAxisZoomed(object sender, ZoomedXYEventArgs e)
{
	this.ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
	RaiseXRangeChanged();
}

		#endregion

		#region //CREATE GUI

//--OverView
private void InitializeOverviewChart()
{
	// The chart starts hidden, and its font is the custom size divided by fontScale, the same size
	// later used for the X axis labels.
	overviewChart = new LightningChartUltimate();
	overviewChart.Visible = false;
	// The overview uses a smaller font than the tooltip, scaled down by
	// fontScale.
	overviewChart.Font = new Font(this.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);
	// The secondary update bracket opens only after overviewChart exists and closes at the end of
	// this method, so all configuration below runs inside it.
	BeginSecondaryChartUpdate();
	//Clear all elements created by default
	overviewChart.ViewXY.SampleDataSeries.Clear();

	//Standard properties
	overviewChart.Parent = chartSplitContainer.Panel2;
	overviewChart.Dock = DockStyle.Fill;
	overviewChart.Name = "Overview";
	overviewChart.Title.Text = "";
	overviewChart.ViewXY.LegendBoxes[0].Visible = false;
	overviewChart.ViewXY.DropOldEventMarkers = false;
	overviewChart.ViewXY.DropOldSeriesData = false;
	
	//Adjust some distances
	overviewChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
	// Padding is a struct, so Margins must be copied, changed and assigned back; setting
	// Margins.Right directly would not compile.
	Padding cui = overviewChart.ViewXY.Margins;
	cui.Right = 15; 
	overviewChart.ViewXY.Margins = cui;

	//Cannot interact with chart to modify
	overviewChart.ViewXY.ZoomPanOptions.LeftMouseButtonAction = MouseButtonAction.None;
	// With mouse zoom and pan off, the overview's own axis changes only from code, and user
	// navigation goes through the key and double-click handling enabled below.
	overviewChart.ViewXY.ZoomPanOptions.RightMouseButtonAction = MouseButtonAction.None;
	overviewChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = RightToLeftZoomActionXY.None;
	overviewChart.ViewXY.ZoomPanOptions.MouseWheelZooming = MouseWheelZooming.Off;
	overviewChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;

	//Create axis relative to this chart
	ConfigureOverviewXAxis();
	overviewChart.ViewXY.YAxes.Clear();
	// Default Y axes are removed before CreateSegmentYAxes builds them for this chart, with false
	// as its second argument.
	CreateSegmentYAxes(overviewChart, false);

	//BANDS (for marking TAGS)	
	AddHighlightBand();

	//EVENTMARKERS (for marking LABELS)
	AddEventMarkers();

	//CURSORS
	CreateOverviewCursors();

	// Anti-aliasing is switched off for this chart only; the main chart's render options are not
	// touched here.
	overviewChart.RenderOptions.AntiAliasLevel = 0;
	overviewChart.RenderOptions.LineAAType2D = LineAntiAliasingType.None;

	// The tooltip font uses the unscaled custom size, so tooltip text is larger than the overview
	// text by fontScale.
	superTooltip.DefaultFont = new Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
	superTooltip.SetSuperTooltip(overviewChart, new SuperTooltipInfo("", "", LanguageAndUIStaticClass.Tooltip_tr("Navigator3"), null, null, eTooltipColor.System));

	// Margins and the double-click and key handling are set up last, after the axes, band, markers
	// and cursors they may rely on exist.
	ConfigureOverviewMargins();
	SetSecondaryMouseDoubleClickEnabled(true);
	SetSecondaryPreviewKeyDownEnabled(true);
	EndSecondaryChartUpdate();
}

/// <summary>
/// The X axis never scrolls and shows no title. Its value type is DateTime only when the DateAxis
/// setting string equals bool.TrueString ("True") exactly; otherwise numbers are shown, with
/// auto-formatted labels only in oscilloscope mode.
/// </summary>
private void ConfigureOverviewXAxis()
{
	overviewChart.ViewXY.XAxes[0].ScrollMode = XAxisScrollMode.None;
	overviewChart.ViewXY.XAxes[0].Title.Text = "";
	overviewChart.ViewXY.XAxes[0].Title.Visible = false;
	overviewChart.ViewXY.XAxes[0].LabelsFont = new System.Drawing.Font(this.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);
	if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString)
	{
		// Visualizzo la data nell'asse X
		overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
	}
	else
	{
		overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.Number;
		if(chartControlMode == ChartMode.OSCILLOSCOPEMODE)
			overviewChart.ViewXY.XAxes[0].AutoFormatLabels  = true;
	}
}

/// <summary>
/// Creates exactly two hidden cursors, secondaryCursor at index 0 coloured like series 0 and
/// FourthCursor at index 1 coloured like series 1. SetBackgroundColor relies on this order,
/// treating any cursor from index 2 on as a free-axis cursor. Only cursor 0 gets its position and
/// click handling here; cursor 1 gets them in ApplyDefaultSettings.
/// </summary>
private void CreateOverviewCursors()
{
	//Create cursors related to this chart and its axis
	overviewChart.ViewXY.LineSeriesCursors.Clear();
	//VERTICAL CURSORS ARE TWO IN EACH CHART
	
	//Structural group 1
	secondaryCursor = new LineSeriesCursor(overviewChart.ViewXY, overviewChart.ViewXY.XAxes[0]) {Visible = false}; //X Structural Cursor 0 //Create cursors hidden to avoid drawing (for ALL cursors, also for trackpoints)
	overviewChart.ViewXY.LineSeriesCursors.Add(secondaryCursor);
	SetSecondaryCursor0PositionEnabled(true);
	SetSecondaryCursor0MouseClickEnabled(true);
	//Customize the two cursors
	this.secondaryCursor.LineStyle.Color = GetSeriesColor(0);
	this.secondaryCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.secondaryCursor.TrackPoint.Color2 = GetBackgroundInverseColor();
	this.secondaryCursor.SnapToPoints = snapToPoints;
	
	//Structural group 2
	FourthCursor = new LineSeriesCursor(overviewChart.ViewXY, overviewChart.ViewXY.XAxes[0]) {Visible = false}; //X Structural Cursor 1
	overviewChart.ViewXY.LineSeriesCursors.Add(FourthCursor);
	//Customize the two cursors
	this.FourthCursor.LineStyle.Color = GetSeriesColor(1);
	this.FourthCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.FourthCursor.TrackPoint.Color2 = GetBackgroundInverseColor();
	this.FourthCursor.SnapToPoints = snapToPoints;
}

private void AddHighlightBand()
{
	// A single band with semi-transparent green fill (alpha 130) and Tag -10; Bands is cleared
	// first, so it is the only band and sits at index 0.
	Band band0 = new Band();
	band0.Fill.Color = System.Drawing.Color.FromArgb(130, 0, 255, 0);
	band0.Fill.GradientColor = System.Drawing.Color.FromArgb(130, 0, 255, 0);
	((MouseObject)band0).Tag = -10; 
	overviewChart.ViewXY.Bands.Clear(); 
	overviewChart.ViewXY.Bands.Add( band0 );
	SetSecondaryBand0ValuesChangedEnabled(true);
	SetSecondaryBand0MouseClickEnabled(true);
}

private void AddEventMarkers()
{
	//Reset
	int markerWidth = 14;
	int markerHeight = 24;
	overviewChart.ViewXY.ChartEventMarkers.Clear();
	
	ChartEventMarker marker0 = new ChartEventMarker();
	marker0.VerticalPosition = ChartEventMarkerVerticalPosition.AxisValue;
	marker0.Symbol.BitmapImage = Properties.Resources.bluebar24;
	marker0.Symbol.BitmapAlphaLevel = 200;
	marker0.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);
	marker0.MouseHighlight = MouseOverHighlight.Color;
	marker0.Symbol.Shape = Shape.CustomBitmap;
	marker0.Symbol.Width = markerWidth;
	marker0.Symbol.Height = markerHeight;	
	marker0.Offset.X = 0;
	marker0.Label.Shadow.Style = TextShadowStyle.Drop;
	marker0.Label.HorizontalAlign = AlignmentHorizontal.Center;
	overviewChart.ViewXY.ChartEventMarkers.Add(marker0);
	
	// The stored indices match insertion order after the Clear above: 0 for the first marker, 1
	// for the rotated one.
	this.primaryMarkerIndex = 0;
	SetPrimaryMarkerMovedEnabled(true);
	SetPrimaryMarkerMouseClickEnabled(true);
	
	ChartEventMarker marker1 = new ChartEventMarker();
	marker1.VerticalPosition = ChartEventMarkerVerticalPosition.AxisValue;
	marker1.Symbol.BitmapImage = Properties.Resources.bluebar24;
	marker1.Symbol.BitmapAlphaLevel = 200;
	marker1.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);
	marker1.MouseHighlight = MouseOverHighlight.Color;
	marker1.Symbol.Shape = Shape.CustomBitmap;
	marker1.Symbol.Angle = 180;
	marker1.Symbol.Width = markerWidth;
	marker1.Symbol.Height = markerHeight;	
	marker1.Offset.X = 0;
	marker1.Label.Shadow.Style = TextShadowStyle.Drop;
	marker1.Label.HorizontalAlign = AlignmentHorizontal.Center;
	overviewChart.ViewXY.ChartEventMarkers.Add(marker1);
		
	this.bottomMarkerIndex = 1;
	SetSecondaryMarkerMovedEnabled(true);
	SetSecondaryMarkerMouseClickEnabled(true);
}
	
/// <summary>
/// Enables the handling this file does not turn on elsewhere: position and click for cursor 1 and
/// secondary resizing.
/// </summary>
private void ApplyDefaultSettings()
{
	SetSecondaryCursor1PositionEnabled(true);
	SetSecondaryCursor1MouseClickEnabled(true);
	SetSecondaryResizeEnabled(true);
}

		#endregion

		#region //OVERVIEW
		/// <summary>
		/// Left and Right shift the main view by a quarter of its width through CenterViewOn; Up,
		/// Down, plus and minus zoom at the current centre. Example: view 10..20 with Right gives
		/// centre 17.5, clamped by CenterViewOn. Any other key is ignored.
		/// </summary>
		private void OnOverviewPreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
		{
			double width = 0; double newCenter = 0;
			switch(e.KeyCode)
			{
				case Keys.Right:
					width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;
					newCenter = mainChart.ViewXY.XAxes[0].Minimum + width/2 + width/4;
					this.CenterViewOn(newCenter);
					break;
				case Keys.Left:
					width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;
					newCenter = mainChart.ViewXY.XAxes[0].Minimum + width/2 - width/4;
					this.CenterViewOn(newCenter);
					break;
				case Keys.Up: case Keys.Add: case Keys.Oemplus:
					this.ZoomAt((mainChart.ViewXY.XAxes[0].Maximum + mainChart.ViewXY.XAxes[0].Minimum)/2, 1);
					break;
				case Keys.Down: case Keys.Subtract: case Keys.OemMinus:
					this.ZoomAt((mainChart.ViewXY.XAxes[0].Maximum + mainChart.ViewXY.XAxes[0].Minimum)/2, -1);
					break;
			}
		}

		/// <summary>
		/// Converts the pixel X of the double-click through the overview's own X axis into a value
		/// and centres the main chart there; the result array has one entry because one coordinate
		/// is passed.
		/// </summary>
		private void OnOverviewMouseDoubleClick(object sender, MouseEventArgs e)
		{
			//Centers the view on the clicked position
			int[] coordinates = new int[]{e.Location.X};
			double[] values;
			overviewChart.ViewXY.XAxes[0].CoordsToValues(coordinates, out values, true);
			this.CenterViewOn(values[0]);
		}

		/// <summary>
		/// Moves the main view to the given centre while keeping its width, clamped into the data
		/// extent, and uses only the primary update bracket. Example with data 0..100 and width 20:
		/// centre 5 gives 0..20, and centre 98 gives 80..100.
		/// </summary>
		private void CenterViewOn(double newXAxisCenteredValue)
		{
			BeginPrimaryChartUpdate();

			// Determine the overall data start and end across all sides
			double start = double.MaxValue;
			double end = double.MinValue;

			if (ChartCount == 2)
			{
				if (XMinimums[0] < XMinimums[1]) start = XMinimums[0];
				else start = XMinimums[1];

				if (XMaximums[0] > XMaximums[1])
					end = XMaximums[0];
				else end = XMaximums[1];
			}
			else
			{
				start = XMinimums[0];
				end = XMaximums[0];
			}

			// Keep the current width and clamp the view inside the data
			double width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;
			double newMin = newXAxisCenteredValue - width/2;
			double newMax = newXAxisCenteredValue + width/2;
			if (newMin < start)
			{
				newMin = start;
				newMax = start + width;
			}
			// The end clamp runs after the start clamp, so when width exceeds the data extent the
			// view ends at end and starts before start; example: width 150 on data 0..100 gives
			// -50..100.
			if (newMax > end)
			{
				newMax = end;
				newMin = end - width;
			}
			// Unchanged ranges within tolerance are neither written nor added to ZoomHandler, so
			// clicking the current centre leaves the zoom history alone.
			if (!ProjectLibrary.DoubleAreEqual(newMin, mainChart.ViewXY.XAxes[0].Minimum, TimeAndFrequencyStaticClass.GetTolleranzaTempi()) || !ProjectLibrary.DoubleAreEqual(newMax, mainChart.ViewXY.XAxes[0].Maximum, TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
			{
				mainChart.ViewXY.XAxes[0].Minimum = newMin;
				mainChart.ViewXY.XAxes[0].Maximum = newMax;
				this.ZoomHandler.AddZoom(newMin, newMax);
				RaiseXRangeChanged();
			}
			EndPrimaryChartUpdate();
		}
	
		#endregion
		#region //CHART 0	

		/// <summary>
		/// Commits whatever range the main X axis holds at the time of the band click into the zoom
		/// history and notifies listeners.
		/// </summary>
		private void OnBandClickCommitZoom(object sender, MouseEventArgs e)
		{
			this.ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
			RaiseXRangeChanged();
		}

		/// <summary>
		/// Same commit as for the band, triggered by clicking an event marker.
		/// </summary>
		private void OnMarkerClickCommitZoom(object sender, MouseEventArgs e)
		{
			this.ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
			RaiseXRangeChanged();
		}

private void OnMouseEventIgnored(object sender, MouseEventArgs e)
{
}

		#endregion //CHART 0
		#region //Common to multiple charts

/// <summary>
/// Paints both charts white or black according to the WhiteBackground setting, which defaults to
/// "True" when absent. Then it recolours cursors, X axes and the Y axes of managed series. Both
/// update brackets stay open for the whole pass.
/// </summary>
public void SetBackgroundColor()
{
	BeginPrimaryChartUpdate();
	BeginSecondaryChartUpdate();
	// Set background colors of all charts
	mainChart.ViewXY.GraphBackground.GradientFill = GradientFill.Solid;
	overviewChart.ViewXY.GraphBackground.GradientFill = GradientFill.Solid;
	
	// Has the white background been selected
	if(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", true.ToString()).settingValue == bool.TrueString)
	{
		chartSplitContainer.BackColor = System.Drawing.Color.White;
		mainChart.Background.GradientFill = GradientFill.Solid;
		mainChart.Background.Color = System.Drawing.Color.White;
		mainChart.Background.GradientColor = System.Drawing.Color.White;
		overviewChart.Background.GradientFill = GradientFill.Solid;
		overviewChart.Background.Color = System.Drawing.Color.White;
		overviewChart.Background.GradientColor = System.Drawing.Color.White;
		
		mainChart.ViewXY.GraphBackground.Color = System.Drawing.Color.White;
		mainChart.ViewXY.GraphBackground.GradientColor = System.Drawing.Color.White;
		overviewChart.ViewXY.GraphBackground.Color = System.Drawing.Color.White;
		overviewChart.ViewXY.GraphBackground.GradientColor = System.Drawing.Color.White;
	}
	else
	{
		chartSplitContainer.BackColor = System.Drawing.Color.Black;
		mainChart.Background.GradientFill = GradientFill.Solid;
		mainChart.Background.Color = System.Drawing.Color.Black;
		mainChart.Background.GradientColor = System.Drawing.Color.Black;
		overviewChart.Background.GradientFill = GradientFill.Solid;
		overviewChart.Background.Color = System.Drawing.Color.Black;
		overviewChart.Background.GradientColor = System.Drawing.Color.Black;
		
		mainChart.ViewXY.GraphBackground.Color = System.Drawing.Color.Black;
		mainChart.ViewXY.GraphBackground.GradientColor = System.Drawing.Color.Black;
		overviewChart.ViewXY.GraphBackground.Color = System.Drawing.Color.Black;
		overviewChart.ViewXY.GraphBackground.GradientColor = System.Drawing.Color.Black;
	}
	
	this.primaryCursor.LineStyle.Color = GetSeriesColor(0);	
	this.primaryCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.primaryCursor.TrackPoint.Color2 = GetBackgroundInverseColor();
	this.Cursor2.LineStyle.Color = GetSeriesColor(1);
	this.Cursor2.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.Cursor2.TrackPoint.Color2 = GetBackgroundInverseColor();
	
	this.secondaryCursor.LineStyle.Color = GetSeriesColor(0);	
	this.secondaryCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.secondaryCursor.TrackPoint.Color2 = GetBackgroundInverseColor();
	this.FourthCursor.LineStyle.Color = GetSeriesColor(1);
	this.FourthCursor.TrackPoint.Color1 = GetBackgroundInverseColor();
	this.FourthCursor.TrackPoint.Color2 = GetBackgroundInverseColor();	
												 
	//CURSORS OF FREE AXIS 
	for(int i = 2; i < mainChart.ViewXY.LineSeriesCursors.Count; i++)
		mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = GetEventLineColor();
	for(int i = 2; i < overviewChart.ViewXY.LineSeriesCursors.Count; i++)
		overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = GetEventLineColor();

	#region X AXES
	mainChart.ViewXY.XAxes[0].Title.Color = AxisTitleColor();
	mainChart.ViewXY.XAxes[0].LabelsColor = AxisTitleColor();
	mainChart.ViewXY.XAxes[0].Units.Color = AxisTitleColor();
	ApplyXAxisGridColor(mainChart.ViewXY.XAxes[0]);
	ApplyXAxisGridVisibility(mainChart.ViewXY.XAxes[0]);

	overviewChart.ViewXY.XAxes[0].Title.Color = AxisTitleColor();
	overviewChart.ViewXY.XAxes[0].LabelsColor = AxisTitleColor();
	overviewChart.ViewXY.XAxes[0].Units.Color = AxisTitleColor();
	ApplyXAxisGridColor(overviewChart.ViewXY.XAxes[0]);
	ApplyXAxisGridVisibility(overviewChart.ViewXY.XAxes[0]);
	#endregion

	#region Y AXES
	// Only managed series are touched; a series coloured exactly White becomes Black on a white
	// background and exactly Black becomes White on black, while any other colour is kept.
	foreach (string uniqueID in SeriesData.GetACopyOfPrivateDictionary().Keys)
	{
		if (SeriesData.GetManaged(uniqueID))
		{
			Color prevColor = SeriesData.GetColor(uniqueID);
			
			// An index of -1 means the series has no Y axis on the main chart, so only its line
			// colour can change; overview Y axes are not recoloured here.
			int YAxisToBeUsedIndex = GetAssignedYAxisIndex(mainChart, uniqueID);
			
			if(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", true.ToString()).settingValue == bool.TrueString)
			{
				if (prevColor == System.Drawing.Color.White) //Try not to change series already colored as black
				{
					SetSeriesLineColor(uniqueID, Color.Black);
					if(YAxisToBeUsedIndex > -1)
						mainChart.ViewXY.YAxes[YAxisToBeUsedIndex].AxisColor = Color.Black;
				}
			}
			else
			{
				if (prevColor == System.Drawing.Color.Black)
				{
					SetSeriesLineColor(uniqueID, Color.White);
					if(YAxisToBeUsedIndex > -1)
						mainChart.ViewXY.YAxes[YAxisToBeUsedIndex].AxisColor = Color.White;
				}
			}
			
			if(YAxisToBeUsedIndex > -1)
			{
				mainChart.ViewXY.YAxes[YAxisToBeUsedIndex].Title.Color = AxisTitleColor();
				mainChart.ViewXY.YAxes[YAxisToBeUsedIndex].LabelsColor = AxisTitleColor();
				mainChart.ViewXY.YAxes[YAxisToBeUsedIndex].Units.Color = AxisTitleColor();
				ApplyYAxisGridColor(mainChart.ViewXY.YAxes[YAxisToBeUsedIndex]);
				ApplyYAxisGridVisibility(mainChart.ViewXY.YAxes[YAxisToBeUsedIndex]);
			}
		}
	}
	#endregion
	EndPrimaryChartUpdate();
	EndSecondaryChartUpdate();
}//SetBackgroundColor()

/// <summary>
/// Reads the same setting and default as SetBackgroundColor, so axis text is black on white and
/// white on black.
/// </summary>
public Color AxisTitleColor()
{
	if(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", true.ToString()).settingValue == bool.TrueString)
		return Color.Black;
	else
		return Color.White;
}

private void OnPaintOverlay(object sender, System.Windows.Forms.PaintEventArgs e)
{
}


/// <summary>
/// Formats each duration with StringTimeFromSeconds and returns false if either result is exactly
/// "00.". With one side, part1 stays empty, so only the first duration decides.
/// </summary>
public bool DateAxisAllowed(double durationPart0, double durationpart1)
{
	bool datiStabili = false;
	string part0 = ProjectLibrary.StringTimeFromSeconds(durationPart0, ref datiStabili);
	string part1 = "";
	if(GetSideCount() == 2)
	part1 = ProjectLibrary.StringTimeFromSeconds(durationpart1, ref datiStabili);
	return (part0 != "00." && part1 != "00.");
}//DateAxisAllowed	

		#endregion

		#endregion //GENERAL

		#endregion //PRIVATE METHODS
	}
}
