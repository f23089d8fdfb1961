/*
 * Shows a dialog for choosing channels of a PartClass and a time window over them, with a
 * LightningChart preview of the choice. The constructor fills the grid from the managed channels
 * and tracks the earliest first time and latest last time as the global span. It then adds a
 * draggable selection band with two edge markers, plus fixed bands built from the "MARKER@EFI"
 * channel. Dragging a marker moves the band, and the band's change handler copies its edges into
 * CursorMin and CursorMax and recalculates a memory estimate. OK copies the window and the
 * selected channel indexes into the public Dialog fields before closing.
 */
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.EventMarkers;
using Arction.WinForms.Charting.SeriesXY;
using ElneTix;
using ZentaRio.Properties;
using CalneZa;
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ZentaRio
{
    public class TimeRangeSelector : Form
    {
        /// <summary>
        /// Created in InizializePreviewChart rather than in InitializeComponent, so the constructor
        /// must call that method before any code touches the chart.
        /// </summary>
        private Arction.WinForms.Charting.LightningChartUltimate PreviewChart;
        /// <summary>
        /// Holds the raw double count from the last RicalcolaMemoriaOccorrente run, not a byte
        /// value. GuiTimer_Tick enables OK only while it is non-zero.
        /// </summary>
        ulong MemoryAllocationMB = 0uL;
        PartClass Parte = default;
        int PartIndex = 0;
        /// <summary>
        /// Cursor and global bounds start at the opposite extremes, so the first real time value
        /// always replaces them in the min/max comparisons.
        /// </summary>
        private double CursorMin = double.MaxValue;
        private double CursorMax = double.MinValue;
        private double GlobalMin = double.MaxValue;
        private double GlobalMax = double.MinValue;

        /// <summary>
        /// Public results read by the caller after the dialog closes. They are preset to the global
        /// span when the grid gets rows, and overwritten with the cursor window only by OnOkBtn.
        /// </summary>
        public double DialogSelectedRangeMin = 0;
        public double DialogSelectedRangeMax = 0;
        /// <summary>
        /// Holds positions in Parte.Channels.Rows, taken from each selected grid row's hidden Index
        /// cell, in SelectedRows enumeration order.
        /// </summary>
        public List<int> DialogSelectedChannelIndexes = new List<int>();

        private System.ComponentModel.IContainer components = null;
        private TableLayoutPanel MainLayout;
        private TableLayoutPanel commandLayout;
        private DataGridView PreviewSeriesGrid;
        private Button okButton;
        private Button cancelButton;
        private SplitContainer splitContainer2;
        private DataGridViewTextBoxColumn IndexColumn;
        private DataGridViewTextBoxColumn ChannelDisplayNameC;
        private DataGridViewTextBoxColumn ChannelNameC;
        private DataGridViewTextBoxColumn MinimumC;
        private DataGridViewTextBoxColumn MinimumValueC;
        private DataGridViewTextBoxColumn MaximumValueC;
        private DataGridViewTextBoxColumn MaximumC;
        private DataGridViewTextBoxColumn UnitC;
        private DataGridViewTextBoxColumn SamplingRateC;
        private DataGridViewTextBoxColumn DeviceNameC;
        private DataGridViewTextBoxColumn IDSymbolC;
        private TableLayoutPanel GridLayout;
        private Button buttonSelectAll;
        private TableLayoutPanel tableLayoutPanelChart;
        private Button buttonSelectFullRange;
        private Label memoryAllocationLabel;
        private System.Windows.Forms.Timer GuiTimer;

        /// <summary>
        /// The order of calls matters: the chart must exist before the grid and bands are set up,
        /// and the grid pass must run before AggiungiBandaInizialiEMarkers, because it computes
        /// GlobalMin and GlobalMax, which become the band and marker positions.
        /// </summary>
        public TimeRangeSelector(PartClass _Parte_in, int _PartIndex_in)
        {
            InitializeComponent();
            InizializePreviewChart();
            Parte = _Parte_in;
            PartIndex = _PartIndex_in;

            // Setup Testi
            this.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "ChannelSelector_Title");
            okButton.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "OK_Button");
            cancelButton.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "Cancel_Button");
            buttonSelectAll.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "SelectAll_Button");
            buttonSelectFullRange.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "SelectFullRange_Button");

            LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, "", false, ProjectLibrary.screenBasedMultiplier);
            
            InizializeSelectedSeriesGrid();
            // The selection band and its two markers are added before the marker-channel bands, so
            // Bands[0] and ChartEventMarkers[0] and [1] always refer to them in the handlers
            // below.
            AggiungiBandaInizialiEMarkers();
            AggiungiCanaleDiEventiDIStimolazione();

            // Subscribed only after the rows exist, so filling the grid does not rebuild the
            // preview for every added row.
            PreviewSeriesGrid.SelectionChanged += Event_PreviewSeriesGrid_SelectionChanged;

            // The designer leaves the grid and both buttons disabled; the first visible timer tick
            // selects every channel and turns them on.
            GuiTimer.Enabled = true;
        }

        /// <summary>
        /// Every mouse zoom and pan action and X scrolling are turned off, so the X range changes
        /// only through the SetRange call in AggiornaVisualizzazioneAnteprima. The chart is placed
        /// in row 1 of tableLayoutPanelChart, below the full-range button. It is configured between
        /// BeginUpdate and EndUpdate and kept hidden until the end.
        /// </summary>
        public void InizializePreviewChart()
        {
            PreviewChart = new Arction.WinForms.Charting.LightningChartUltimate { Visible = false };
            PreviewChart.BeginUpdate();
            PreviewChart.ViewXY.SampleDataSeries.Clear();
            PreviewChart.Parent = tableLayoutPanelChart;
            tableLayoutPanelChart.SetCellPosition(PreviewChart, new TableLayoutPanelCellPosition(0, 1));
            PreviewChart.Dock = DockStyle.Fill;
            PreviewChart.Name = "PreviewChart";
            PreviewChart.Title.Text = "";
            PreviewChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;
            PreviewChart.ViewXY.YAxes[0].Title.Visible = false;
            AxisX axis = PreviewChart.ViewXY.XAxes[0];
            axis.ScrollMode = XAxisScrollMode.None;
            axis.AutoFormatLabels = true;
            axis.Title.Visible = false;
            axis.AutoDivSpacing = true;
            axis.LabelsAngle = 0;
            axis.ValueType = AxisValueType.Time;
            PreviewChart.ViewXY.Bands.Clear();
            PreviewChart.ViewXY.ChartEventMarkers.Clear();
            PreviewChart.ViewXY.DropOldEventMarkers = false;
            PreviewChart.ViewXY.DropOldSeriesData = false;
            PreviewChart.ViewXY.ZoomPanOptions.LeftMouseButtonAction = MouseButtonAction.None;
            PreviewChart.ViewXY.ZoomPanOptions.RightMouseButtonAction = MouseButtonAction.None;
            PreviewChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = RightToLeftZoomActionXY.None;
            PreviewChart.ViewXY.ZoomPanOptions.MouseWheelZooming = MouseWheelZooming.Off;
            PreviewChart.ViewXY.LegendBoxes[0].Visible = false;
            PreviewChart.ViewXY.LineSeriesCursors.Clear();
            PreviewChart.RenderOptions.AntiAliasLevel = 0U;
            PreviewChart.RenderOptions.LineAAType2D = LineAntiAliasingType.Normal;
            PreviewChart.Visible = true;
            PreviewChart.EndUpdate();
        }

        /// <summary>
        /// Header texts are replaced only for columns that exist by name. The same index i
        /// addresses Channels.Rows, CanaleTempi and CoordinatePuntiCanale, and it is stored in the
        /// hidden Index column so later code can map a grid row back to its channel.
        /// </summary>
        public void InizializeSelectedSeriesGrid()
        {
            // Aggiornamento Header Colonne
            if (PreviewSeriesGrid.Columns.Contains("ChannelDisplayNameC"))
                PreviewSeriesGrid.Columns["ChannelDisplayNameC"].HeaderText = LanguageAndUIStaticClass.Tr("ChName");
            if (PreviewSeriesGrid.Columns.Contains("ChannelNameC"))
                PreviewSeriesGrid.Columns["ChannelNameC"].HeaderText = LanguageAndUIStaticClass.Tr("ChFactoryName");
            if (PreviewSeriesGrid.Columns.Contains("DeviceNameC"))
                PreviewSeriesGrid.Columns["DeviceNameC"].HeaderText = LanguageAndUIStaticClass.Tr("ChDeviceName");
            if (PreviewSeriesGrid.Columns.Contains("IDSymbolC"))
                PreviewSeriesGrid.Columns["IDSymbolC"].HeaderText = LanguageAndUIStaticClass.Tr("ChIDSymbol");
            if (PreviewSeriesGrid.Columns.Contains("MinimumC"))
                PreviewSeriesGrid.Columns["MinimumC"].HeaderText = LanguageAndUIStaticClass.Tr("Minimum_YAxis");
            if (PreviewSeriesGrid.Columns.Contains("MaximumC"))
                PreviewSeriesGrid.Columns["MaximumC"].HeaderText = LanguageAndUIStaticClass.Tr("Maximum_YAxis");
            if (PreviewSeriesGrid.Columns.Contains("MinimumValueC"))
                PreviewSeriesGrid.Columns["MinimumValueC"].HeaderText = LanguageAndUIStaticClass.Tr("Minimum_Value");
            if (PreviewSeriesGrid.Columns.Contains("MaximumValueC"))
                PreviewSeriesGrid.Columns["MaximumValueC"].HeaderText = LanguageAndUIStaticClass.Tr("Maximum_Value");
            if (PreviewSeriesGrid.Columns.Contains("UnitC"))
                PreviewSeriesGrid.Columns["UnitC"].HeaderText = LanguageAndUIStaticClass.Tr("Unit");

            PreviewSeriesGrid.Rows.Clear();
            int numeroCanali = Parte.Channels.Rows.Count;

            for (int i = 0; i < numeroCanali; i++)
            {
                // Only managed channels are read. The marker channel still widens the global span
                // even though it gets no grid row.
                if ((bool)Parte.Channels.Rows[i]["Managed"])
                {
                    double[] _timeArray = Array.Empty<double>();
                    // If a read fails, the loop stops and the rows added so far stay in the grid.
                    if (!Parte.CanaleTempi[i].GetValues(ref _timeArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        break;
                    }
                    // The first and last samples are taken as the channel's earliest and latest
                    // times, which assumes ascending times. An empty array would throw on index 0.
                    if (_timeArray[0] < GlobalMin) GlobalMin = _timeArray[0];
                    if (_timeArray[_timeArray.Length - 1] > GlobalMax) GlobalMax = _timeArray[_timeArray.Length - 1];

                    double[] _valueArray = Array.Empty<double>();
                    if (!Parte.CoordinatePuntiCanale[i].GetValues(ref _valueArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        break;
                    }

                    if ((string)Parte.Channels.Rows[i]["Name"] != "MARKER@EFI")
                    {
                        string channelName = (string)Parte.Channels.Rows[i]["Name"];
                        string channelDisplayName = (string)Parte.Channels.Rows[i]["DisplayName"];
                        // An empty display name falls back to the channel name.
                        if (channelDisplayName == "")
                        {
                            channelDisplayName = channelName;
                        }
                        string deviceName = (string)Parte.Channels.Rows[i]["DeviceName"];
                        string iDSymbol = ProjectLibrary.FromBase64((string)Parte.Channels.Rows[i]["IDSymbolBase64"]);

                        // The argument order must match the designer's column order: Index,
                        // display name, name, Minimum, MinimumValue, MaximumValue, Maximum, Unit,
                        // sampling rate, device, IDSymbol.
                        _ = PreviewSeriesGrid.Rows.Add(i, channelDisplayName, channelName, Convert.ToDouble(Parte.Channels.Rows[i]["Minimum"]), Convert.ToDouble(Parte.Channels.Rows[i]["MinimumValue"]), Convert.ToDouble(Parte.Channels.Rows[i]["MaximumValue"]), Convert.ToDouble(Parte.Channels.Rows[i]["Maximum"]), Convert.ToString(Parte.Channels.Rows[i]["Unit"]), Convert.ToDouble(Parte.Channels.Rows[i]["AverageSamplingRate"]), deviceName, iDSymbol);
                    }
                }
            }

            // With no rows, the cursors keep their extreme starting values and the Dialog range
            // stays 0 to 0.
            if (PreviewSeriesGrid.Rows.Count > 0)
            {
                CursorMin = GlobalMin;
                CursorMax = GlobalMax;
                // Inizializza subito i risultati
                DialogSelectedRangeMin = GlobalMin;
                DialogSelectedRangeMax = GlobalMax;
            }
        }

        /// <summary>
        /// okButton has DialogResult.OK set in the designer, so a click also sets the form's
        /// result. Channel indexes are read from the hidden "Index" column, not from the row
        /// position.
        /// </summary>
        private void OnOkBtn(object sender, EventArgs e)
        {
            // Salva i risultati
            DialogSelectedRangeMin = CursorMin;
            DialogSelectedRangeMax = CursorMax;
            foreach (DataGridViewRow row in PreviewSeriesGrid.SelectedRows)
            {
                DialogSelectedChannelIndexes.Add((int)row.Cells["Index"].Value);
            }
            this.Close();
        }

        private void onCancelClick(object sender, EventArgs e)
        {
            this.Close();
        }

        private void buttonSelectAll_Click(object sender, EventArgs e)
        {
            SelezionaTuttiICanali();
        }

        /// <summary>
        /// The handler is detached while the rows are selected one by one, so the chart is rebuilt
        /// once at the end instead of once per row.
        /// </summary>
        private void SelezionaTuttiICanali()
        {
            PreviewSeriesGrid.SelectionChanged -= Event_PreviewSeriesGrid_SelectionChanged;
            foreach (DataGridViewRow row in (IEnumerable)PreviewSeriesGrid.Rows)
            {
                row.Selected = true;
            }
            PreviewSeriesGrid.SelectionChanged += Event_PreviewSeriesGrid_SelectionChanged;
            AggiornaVisualizzazioneAnteprima();
        }

        /// <summary>
        /// The designer starts the grid disabled, so selection events raised before the first timer
        /// tick are ignored.
        /// </summary>
        private void Event_PreviewSeriesGrid_SelectionChanged(object sender, EventArgs e)
        {
            if (PreviewSeriesGrid.Enabled)
            {
                AggiornaVisualizzazioneAnteprima();
            }
        }

        /// <summary>
        /// Rebuilds the preview from scratch. It drops all line series and Y axes, resets the X
        /// range to the global span, and adds one series per selected row. The memory estimate is
        /// refreshed afterwards because it depends on the same selection.
        /// </summary>
        private void AggiornaVisualizzazioneAnteprima()
        {
            PreviewChart.BeginUpdate();
            PreviewChart.ViewXY.PointLineSeries.Clear();
            PreviewChart.ViewXY.YAxes.Clear();
            PreviewChart.ViewXY.XAxes[0].SetRange(GlobalMin, GlobalMax);
            foreach (DataGridViewRow dR in (IEnumerable)PreviewSeriesGrid.SelectedRows)
            {
                int channelIndex = (int)PreviewSeriesGrid.Rows[dR.Index].Cells["Index"].Value;
                AggiungiCanalePreview(channelIndex);
            }
            PreviewChart.EndUpdate();
            RicalcolaMemoriaOccorrente();
        }

        /// <summary>
        /// Estimates the doubles needed for the selected channels within [CursorMin, CursorMax],
        /// inclusive at both ends. Each in-range sample counts as 2 doubles (X and Y). Below the
        /// screen width that amount is added twice; otherwise 2 doubles per pixel of screen width
        /// are added on top. Example at a width of 1920: a channel with 1000 samples in range gives
        /// 2000+2000=4000, one with 10000 gives 20000+3840=23840, for 27840 in total. A channel
        /// whose times cannot be read adds nothing.
        /// </summary>
        private void RicalcolaMemoriaOccorrente()
        {
            double screenWidth = Screen.FromControl(this).WorkingArea.Width;
            ulong doubleCount = 0uL;
            foreach (DataGridViewRow selectedRow in PreviewSeriesGrid.SelectedRows)
            {
                ulong inRangeCount = 0uL;
                int index = (int)PreviewSeriesGrid.Rows[selectedRow.Index].Cells["Index"].Value;
                double[] dArr = Array.Empty<double>();
                if (Parte.CanaleTempi[index].GetValues(ref dArr))
                {
                    for (int i = 0; i < dArr.Length; i++)
                    {
                        if (dArr[i] >= CursorMin && dArr[i] <= CursorMax)
                        {
                            inRangeCount++;
                        }
                    }
                    ulong sampleDoubles = inRangeCount * 2;
                    doubleCount += sampleDoubles;
                    if (inRangeCount < screenWidth)
                    {
                        doubleCount += sampleDoubles;
                    }
                    else if (sampleDoubles > 0)
                    {
                        doubleCount += (ulong)(screenWidth * 2.0);
                    }
                }
            }
            // The en-US format is copied and changed to use a space as the group separator and no
            // decimals. The label shows the count times 8, so 27840 doubles appear as "222 720".
            System.Globalization.NumberFormatInfo numberFormatInfo = new System.Globalization.CultureInfo("en-US", useUserOverride: false).NumberFormat;
            numberFormatInfo.NumberGroupSeparator = " ";
            numberFormatInfo.NumberDecimalDigits = 0;
            memoryAllocationLabel.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "MemoryAllocation", (doubleCount * 8).ToString("N", numberFormatInfo));
            // Stores the count before the multiplication by 8. GuiTimer_Tick only tests it for
            // zero.
            MemoryAllocationMB = doubleCount;
        }

        /// <summary>
        /// The band starts over the whole global span, and its ValuesChanged event drives
        /// Event_bandChanged. Marker 0 sits at GlobalMin and marker 1, rotated 180 degrees, sits at
        /// GlobalMax. Both call Event_ChartMarkerMoved when dragged. Labels use "0.##", so 12.345
        /// shows as "12.35" in the current culture.
        /// </summary>
        private void AggiungiBandaInizialiEMarkers()
        {
    Arction.WinForms.Charting.SeriesXY.Band band = new Arction.WinForms.Charting.SeriesXY.Band();
            band.Fill.Color = System.Drawing.Color.FromArgb(60, 130, 130, 255);
            band.Fill.GradientColor = System.Drawing.Color.FromArgb(60, 130, 130, 180);
            band.BorderColor = System.Drawing.Color.Orange;
            band.BorderWidth = 1f;
            band.ValueBegin = GlobalMin;
            band.ValueEnd = GlobalMax;
            band.ValuesChanged += new Arction.WinForms.Charting.SeriesXY.Band.ValuesChangedEventHandler(Event_bandChanged);
            band.Tag = "";
            PreviewChart.ViewXY.Bands.Add(band);
            int markerWidth = 14;
            int markerHeight = 24;
            PreviewChart.ViewXY.ChartEventMarkers.Clear();
            Arction.WinForms.Charting.EventMarkers.ChartEventMarker chartEventMarker = new Arction.WinForms.Charting.EventMarkers.ChartEventMarker();
            chartEventMarker.VerticalPosition = Arction.WinForms.Charting.ChartEventMarkerVerticalPosition.Upper;
            chartEventMarker.Symbol.BitmapImage = ZentaRio.Properties.Resources.bluebar24;
            chartEventMarker.Symbol.BitmapAlphaLevel = 200;
            chartEventMarker.Symbol.BitmapImageTintColor = System.Drawing.Color.FromArgb(255, 150, 255, 150);
            chartEventMarker.MouseHighlight = Arction.WinForms.Charting.MouseOverHighlight.Size;
            chartEventMarker.Symbol.Shape = Arction.WinForms.Charting.Shape.Bitmap;
            chartEventMarker.Symbol.Width = markerWidth;
            chartEventMarker.Symbol.Height = markerHeight;
            chartEventMarker.Offset.X = 0;
            chartEventMarker.Label.Shadow.Style = Arction.WinForms.Charting.TextShadowStyle.DropShadow;
            chartEventMarker.Label.HorizontalAlign = Arction.WinForms.Charting.AlignmentHorizontal.Center;
            chartEventMarker.XValue = GlobalMin;
            chartEventMarker.Label.Text = GlobalMin.ToString("0.##");
            chartEventMarker.MovedByMouse += Event_ChartMarkerMoved;
            PreviewChart.ViewXY.ChartEventMarkers.Add(chartEventMarker);
            Arction.WinForms.Charting.EventMarkers.ChartEventMarker chartEventMarker2 = new Arction.WinForms.Charting.EventMarkers.ChartEventMarker();
            chartEventMarker2.VerticalPosition = Arction.WinForms.Charting.ChartEventMarkerVerticalPosition.Upper;
            chartEventMarker2.Symbol.BitmapImage = ZentaRio.Properties.Resources.bluebar24;
            chartEventMarker2.Symbol.BitmapAlphaLevel = 200;
            chartEventMarker2.Symbol.BitmapImageTintColor = System.Drawing.Color.FromArgb(255, 150, 255, 150);
            chartEventMarker2.MouseHighlight = Arction.WinForms.Charting.MouseOverHighlight.Size;
            chartEventMarker2.Symbol.Shape = Arction.WinForms.Charting.Shape.Bitmap;
            chartEventMarker2.Symbol.Angle = 180f;
            chartEventMarker2.Symbol.Width = markerWidth;
            chartEventMarker2.Symbol.Height = markerHeight;
            chartEventMarker2.Offset.X = 0;
            chartEventMarker2.Label.Shadow.Style = Arction.WinForms.Charting.TextShadowStyle.DropShadow;
            chartEventMarker2.Label.HorizontalAlign = Arction.WinForms.Charting.AlignmentHorizontal.Center;
            chartEventMarker2.XValue = GlobalMax;
            chartEventMarker2.Label.Text = GlobalMax.ToString("0.##");
            chartEventMarker2.MovedByMouse += Event_ChartMarkerMoved;
            PreviewChart.ViewXY.ChartEventMarkers.Add(chartEventMarker2);
        }

        /// <summary>
        /// Marker 0 can move no further right than the band's end, and marker 1 no further left
        /// than its begin. Each dragged marker then pushes its value into the matching band edge.
        /// That edge change raises ValuesChanged, so the cursors, labels and memory estimate are
        /// updated in Event_bandChanged rather than here.
        /// </summary>
        private void Event_ChartMarkerMoved(object sender, MouseEventArgs e)
        {
            PreviewChart.BeginUpdate();
            if (sender == PreviewChart.ViewXY.ChartEventMarkers[0])
            {
                if (PreviewChart.ViewXY.ChartEventMarkers[0].XValue > PreviewChart.ViewXY.Bands[0].ValueEnd)
                {
                    PreviewChart.ViewXY.ChartEventMarkers[0].XValue = PreviewChart.ViewXY.Bands[0].ValueEnd;
                }

                PreviewChart.ViewXY.Bands[0].ValueBegin = PreviewChart.ViewXY.ChartEventMarkers[0].XValue;
            }
            else if (sender == PreviewChart.ViewXY.ChartEventMarkers[1])
            {
                if (PreviewChart.ViewXY.ChartEventMarkers[1].XValue < PreviewChart.ViewXY.Bands[0].ValueBegin)
                {
                    PreviewChart.ViewXY.ChartEventMarkers[1].XValue = PreviewChart.ViewXY.Bands[0].ValueBegin;
                }

                PreviewChart.ViewXY.Bands[0].ValueEnd = PreviewChart.ViewXY.ChartEventMarkers[1].XValue;
            }

            ((ChartEventMarker)sender).ResetLocation();
            PreviewChart.EndUpdate();
        }

        /// <summary>
        /// If the band is dragged so that its end falls before its begin, the begin collapses onto
        /// the end, leaving a zero-width window. The cursors and both markers are then synced to
        /// the band edges, and the estimate is recalculated.
        /// </summary>
        private void Event_bandChanged(object sender, ValuesChangedEventArgs args)
        {
            if (PreviewChart.ViewXY.Bands[0].ValueEnd < PreviewChart.ViewXY.Bands[0].ValueBegin)
            {
                PreviewChart.ViewXY.Bands[0].ValueBegin = PreviewChart.ViewXY.Bands[0].ValueEnd;
            }

            CursorMin = PreviewChart.ViewXY.Bands[0].ValueBegin;
            CursorMax = PreviewChart.ViewXY.Bands[0].ValueEnd;
            // Aggiorna display marker
            if (PreviewChart.ViewXY.ChartEventMarkers.Count > 0)
            {
                PreviewChart.ViewXY.ChartEventMarkers[0].XValue = CursorMin;
                PreviewChart.ViewXY.ChartEventMarkers[1].XValue = CursorMax;
                PreviewChart.ViewXY.ChartEventMarkers[0].Label.Text = CursorMin.ToString("0.##");
                PreviewChart.ViewXY.ChartEventMarkers[1].Label.Text = CursorMax.ToString("0.##");
            }

            RicalcolaMemoriaOccorrente();
        }

        /// <summary>
        /// Turns the "MARKER@EFI" channel into non-interactive highlight bands. A band opens at the
        /// time of a sample whose value converts to 1 and closes at the time of the next sample
        /// that does not. A run still open at the end closes at the last time. Example: times 0..4
        /// with values 0,1,1,0,1 give bands [1,3] and [4,4]. The value adj is added to every time;
        /// at 0.0 the times pass unchanged.
        /// </summary>
        private void AggiungiCanaleDiEventiDIStimolazione()
        {
    double adj = 0.0;
            for (int i = Parte.Channels.Rows.Count, j = 0; j < i; j++)
            {
                if ((bool)Parte.Channels.Rows[j]["Managed"] && (string)Parte.Channels.Rows[j]["Name"] == "MARKER@EFI")
                {
                    double[] channelTimeArray = Array.Empty<double>();
                    if (!Parte.CanaleTempi[j].GetValues(ref channelTimeArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                    double[] valueArray = Array.Empty<double>();
                    if (!Parte.CoordinatePuntiCanale[j].GetValues(ref valueArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
        			int totalSointsInChannel = channelTimeArray.Length;

                    bool isBandInside = false;
                    Band currentBand = null;

                    // isBandInside keeps one band open across consecutive samples equal to 1, so
                    // each run produces a single band.
                    for (int k = 0; k < totalSointsInChannel; k++)
                    {
                        if (MathModule.DoubleToInt32(valueArray[k]) == 1)
                        {
                            if (!isBandInside)
                            {
                                currentBand = new Band();
                                currentBand.SetHighlight();
                                currentBand.MouseInteraction = false;
                                currentBand.Fill.GradientDirection = 1.0;
                                currentBand.Fill.Color = Color.FromArgb(50, Color.Blue);
                                currentBand.Fill.GradientColor = Color.FromArgb(50, Color.AliceBlue);
                                currentBand.ValueBegin = channelTimeArray[k] + adj;
                                isBandInside = true;
                            }
                        }
                        else if (isBandInside)
                        {
                            currentBand.ValueEnd = channelTimeArray[k] + adj;
                            PreviewChart.ViewXY.Bands.Add(currentBand);
                            isBandInside = false;
                        }
                    }

                    if (isBandInside)
                    {
                        currentBand.ValueEnd = channelTimeArray[totalSointsInChannel - 1] + adj;
                        PreviewChart.ViewXY.Bands.Add(currentBand);
                        isBandInside = false;
                    }
                }
            }
        }

        /// <summary>
        /// Scans every channel row but acts only on row chIndex, and only when that row is managed
        /// and is not the marker channel. Each series gets its own hidden Y axis ranged to the
        /// channel's Minimum and Maximum, so channels with different units share the plot area. The
        /// color comes from the channel index, so a channel keeps its color across rebuilds.
        /// </summary>
        private void AggiungiCanalePreview(int chIndex)
        {
    double adj = 0.0;
            for (int i = Parte.Channels.Rows.Count, j = 0; j < i; j++)
            {
                if ((bool)Parte.Channels.Rows[j]["Managed"] && !((string)Parte.Channels.Rows[j]["Name"] == "MARKER@EFI") && j == chIndex)
                {
                    double[] channelTimeArray = Array.Empty<double>();
                    if (!Parte.CanaleTempi[j].GetValues(ref channelTimeArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }
                    double[] valueArray = Array.Empty<double>();
                    if (!Parte.CoordinatePuntiCanale[j].GetValues(ref valueArray))
                    {
                        MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return;
                    }

                    AxisY axisY = new Arction.WinForms.Charting.Axes.AxisY(this.PreviewChart.ViewXY)
                    {
                        Visible = false
                    };
                    axisY.SetRange(Convert.ToDouble(Parte.Channels.Rows[j]["Minimum"]), Convert.ToDouble(Parte.Channels.Rows[j]["Maximum"]));
                    axisY.Units.Visible = false;
                    this.PreviewChart.ViewXY.YAxes.Add(axisY);
                    Color color = ProjectLibrary.GetColorFromIndex(j);
                    Arction.WinForms.Charting.SeriesXY.PointLineSeries sourceSeries = null;
                    try
                    {

                        sourceSeries = new Arction.WinForms.Charting.SeriesXY.PointLineSeries(this.PreviewChart.ViewXY, this.PreviewChart.ViewXY.XAxes[0], axisY);
                        sourceSeries.LineStyle.Color = color;
                        sourceSeries.LineStyle.Width = 1f;
                        int totalSamplesInChannel = valueArray.Length;
                        // Integer division of the sample count by the chart width in pixels. For
                        // example, 100000 samples over 500 pixels plots every 200th sample. A
                        // count below the width gives 0, which is raised to 1. A zero width throws
                        // a division by zero, which the catch below reports.
                        int drawDecimationFactor = MathModule.DoubleToInt32(totalSamplesInChannel / this.PreviewChart.Width);
                        if (drawDecimationFactor < 1)
                        {
                            drawDecimationFactor = 1;
                        }

                        SeriesPoint[] seriesPoints = new SeriesPoint[totalSamplesInChannel];
                        // The counter starts at -1 and is incremented before each write, so it
                        // ends on the last filled slot and the resize keeps that count plus one.
                        // For example, 1000 samples with a factor of 3 keep indexes 0,3,...,999,
                        // which is 334 points.
                        int numSamplesInSeries = -1;
                        int k = 0;
                        while (k < totalSamplesInChannel)
                        {
                            numSamplesInSeries++;
                            seriesPoints[numSamplesInSeries].X = channelTimeArray[k] + adj;
                            seriesPoints[numSamplesInSeries].Y = valueArray[k];
                            k += drawDecimationFactor;
                        }

                        System.Array.Resize(ref seriesPoints, numSamplesInSeries + 1);
                        sourceSeries.Points = seriesPoints;
                        this.PreviewChart.ViewXY.PointLineSeries.Add(sourceSeries);
                    }
                    catch (Exception ex)
                    {
                        // Removes the axis added above so a failed channel leaves no orphan Y axis
                        // behind.
                        this.PreviewChart.ViewXY.YAxes.Remove(axisY);
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                }
            }
        }

        /// <summary>
        /// The timer is stopped before the chart reference is cleared, because the tick handler
        /// reads PreviewChart on every run.
        /// </summary>
        private void TimeRangeSelector_FormClosing(object sender, FormClosingEventArgs e)
        {
            GuiTimer.Enabled = false;
            PreviewSeriesGrid.SelectionChanged -= Event_PreviewSeriesGrid_SelectionChanged;
            PreviewChart = null;
        }

        /// <summary>
        /// Only the band is moved here. CursorMin, CursorMax and the markers are updated by
        /// Event_bandChanged, the band's ValuesChanged handler.
        /// </summary>
        private void buttonSelectFullrange_Click(object sender, EventArgs e)
        {
            PreviewChart.ViewXY.Bands[0].ValueBegin = GlobalMin;
            PreviewChart.ViewXY.Bands[0].ValueEnd = GlobalMax;
        }

        /// <summary>
        /// Runs every 150 ms. The disabled-grid branch runs once: the first visible tick processes
        /// pending messages, selects all channels, and enables the grid so later selection changes
        /// refresh the preview. Every tick then pulls the markers back inside the band edges. OK
        /// stays enabled only while the estimate is non-zero, meaning at least one selected channel
        /// has a sample inside the window.
        /// </summary>
        private void GuiTimer_Tick(object sender, EventArgs e)
        {
            if (!Visible)
            {
                return;
            }
            if (!PreviewSeriesGrid.Enabled)
            {
                Application.DoEvents();
                SelezionaTuttiICanali();
                PreviewSeriesGrid.Enabled = true;
            }
            if (PreviewChart.ViewXY.ChartEventMarkers[0].XValue > PreviewChart.ViewXY.Bands[0].ValueEnd)
            {
                PreviewChart.ViewXY.ChartEventMarkers[0].XValue = PreviewChart.ViewXY.Bands[0].ValueEnd;
            }
            if (PreviewChart.ViewXY.ChartEventMarkers[1].XValue < PreviewChart.ViewXY.Bands[0].ValueBegin)
            {
                PreviewChart.ViewXY.ChartEventMarkers[1].XValue = PreviewChart.ViewXY.Bands[0].ValueBegin;
            }
            okButton.Enabled = MemoryAllocationMB != 0;
            if (!cancelButton.Enabled)
            {
                cancelButton.Enabled = true;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: grid and select-all button on the left of the split, the full-range
        /// button on the right with an empty row for the chart, and the label with OK and Cancel
        /// below. The grid, OK and Cancel start disabled, the Index column is hidden, and the timer
        /// interval is 150 ms.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle5 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle6 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle7 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle8 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle9 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle10 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle11 = new DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TimeRangeSelector));
            this.MainLayout = new TableLayoutPanel();
            this.commandLayout = new TableLayoutPanel();
            this.okButton = new Button();
            this.cancelButton = new Button();
            this.memoryAllocationLabel = new Label();
            this.splitContainer2 = new SplitContainer();
            this.GridLayout = new TableLayoutPanel();
            this.buttonSelectAll = new Button();
            this.PreviewSeriesGrid = new DataGridView();
            this.IndexColumn = new DataGridViewTextBoxColumn();
            this.ChannelDisplayNameC = new DataGridViewTextBoxColumn();
            this.ChannelNameC = new DataGridViewTextBoxColumn();
            this.MinimumC = new DataGridViewTextBoxColumn();
            this.MinimumValueC = new DataGridViewTextBoxColumn();
            this.MaximumValueC = new DataGridViewTextBoxColumn();
            this.MaximumC = new DataGridViewTextBoxColumn();
            this.UnitC = new DataGridViewTextBoxColumn();
            this.SamplingRateC = new DataGridViewTextBoxColumn();
            this.DeviceNameC = new DataGridViewTextBoxColumn();
            this.IDSymbolC = new DataGridViewTextBoxColumn();
            this.tableLayoutPanelChart = new TableLayoutPanel();
            this.buttonSelectFullRange = new Button();
            this.GuiTimer = new System.Windows.Forms.Timer(this.components);
            this.MainLayout.SuspendLayout();
            this.commandLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.splitContainer2).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.GridLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.PreviewSeriesGrid).BeginInit();
            this.tableLayoutPanelChart.SuspendLayout();
            this.SuspendLayout();
            // 
            // MainLayout
            // 
            this.MainLayout.ColumnCount = 1;
            this.MainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.MainLayout.Controls.Add(this.commandLayout, 0, 1);
            this.MainLayout.Controls.Add(this.splitContainer2, 0, 0);
            this.MainLayout.Dock = DockStyle.Fill;
            this.MainLayout.Location = new Point(0, 0);
            this.MainLayout.Name = "MainLayout";
            this.MainLayout.RowCount = 3;
            this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 96.81881F));
            this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 44F));
            this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 3.181189F));
            this.MainLayout.Size = new Size(784, 512);
            this.MainLayout.TabIndex = 0;
            // 
            // commandLayout
            // 
            this.commandLayout.ColumnCount = 3;
            this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 150F));
            this.commandLayout.Controls.Add(this.okButton, 1, 0);
            this.commandLayout.Controls.Add(this.cancelButton, 2, 0);
            this.commandLayout.Controls.Add(this.memoryAllocationLabel, 0, 0);
            this.commandLayout.Dock = DockStyle.Fill;
            this.commandLayout.Location = new Point(3, 456);
            this.commandLayout.Name = "commandLayout";
            this.commandLayout.RowCount = 1;
            this.commandLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.commandLayout.Size = new Size(778, 38);
            this.commandLayout.TabIndex = 1;
            // 
            // okButton
            // 
            this.okButton.DialogResult = DialogResult.OK;
            this.okButton.Dock = DockStyle.Fill;
            this.okButton.Enabled = false;
            this.okButton.Location = new Point(481, 3);
            this.okButton.Name = "okButton";
            this.okButton.Size = new Size(144, 32);
            this.okButton.TabIndex = 0;
            this.okButton.Text = "Ok";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.OnOkBtn);
            // 
            // cancelButton
            // 
            this.cancelButton.Dock = DockStyle.Fill;
            this.cancelButton.Enabled = false;
            this.cancelButton.Location = new Point(631, 3);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(144, 32);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.onCancelClick);
            // 
            // memoryAllocationLabel
            // 
            this.memoryAllocationLabel.AutoSize = true;
            this.memoryAllocationLabel.Dock = DockStyle.Fill;
            this.memoryAllocationLabel.Location = new Point(3, 0);
            this.memoryAllocationLabel.Name = "Outlook";
            this.memoryAllocationLabel.Size = new Size(472, 38);
            this.memoryAllocationLabel.TabIndex = 2;
            this.memoryAllocationLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = DockStyle.Fill;
            this.splitContainer2.Location = new Point(3, 3);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Panel1.Controls.Add(this.GridLayout);
            this.splitContainer2.Panel2.Controls.Add(this.tableLayoutPanelChart);
            this.splitContainer2.Size = new Size(778, 447);
            this.splitContainer2.SplitterDistance = 259;
            this.splitContainer2.TabIndex = 2;
            // 
            // GridLayout
            // 
            this.GridLayout.ColumnCount = 1;
            this.GridLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.GridLayout.Controls.Add(this.buttonSelectAll, 0, 0);
            this.GridLayout.Controls.Add(this.PreviewSeriesGrid, 0, 1);
            this.GridLayout.Dock = DockStyle.Fill;
            this.GridLayout.Location = new Point(0, 0);
            this.GridLayout.Margin = new Padding(0);
            this.GridLayout.Name = "GridLayout";
            this.GridLayout.RowCount = 2;
            this.GridLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 44F));
            this.GridLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.GridLayout.Size = new Size(259, 447);
            this.GridLayout.TabIndex = 0;
            // 
            // buttonSelectAll
            // 
            this.buttonSelectAll.Dock = DockStyle.Fill;
            this.buttonSelectAll.Location = new Point(3, 3);
            this.buttonSelectAll.Name = "buttonSelectAll";
            this.buttonSelectAll.Size = new Size(253, 38);
            this.buttonSelectAll.TabIndex = 0;
            this.buttonSelectAll.Text = "select all";
            this.buttonSelectAll.UseVisualStyleBackColor = true;
            this.buttonSelectAll.Click += new EventHandler(this.buttonSelectAll_Click);
            // 
            // PreviewSeriesGrid
            // 
            this.PreviewSeriesGrid.AllowUserToAddRows = false;
            this.PreviewSeriesGrid.AllowUserToDeleteRows = false;
            this.PreviewSeriesGrid.AllowUserToResizeRows = false;
            this.PreviewSeriesGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
            this.PreviewSeriesGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.PreviewSeriesGrid.Columns.AddRange(new DataGridViewColumn[] {
                this.IndexColumn,
                this.ChannelDisplayNameC,
                this.ChannelNameC,
                this.MinimumC,
                this.MinimumValueC,
                this.MaximumValueC,
                this.MaximumC,
                this.UnitC,
                this.SamplingRateC,
                this.DeviceNameC,
                this.IDSymbolC});
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = SystemColors.Window;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            dataGridViewCellStyle1.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.ControlText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.False;
            this.PreviewSeriesGrid.DefaultCellStyle = dataGridViewCellStyle1;
            this.PreviewSeriesGrid.Dock = DockStyle.Fill;
            this.PreviewSeriesGrid.Enabled = false;
            this.PreviewSeriesGrid.GridColor = Color.FromArgb(208, 215, 229);
            this.PreviewSeriesGrid.Location = new Point(3, 47);
            this.PreviewSeriesGrid.Name = "PreviewSeriesDataGrid";
            this.PreviewSeriesGrid.RowHeadersVisible = false;
            this.PreviewSeriesGrid.RowHeadersWidth = 30;
            this.PreviewSeriesGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.PreviewSeriesGrid.Size = new Size(253, 397);
            this.PreviewSeriesGrid.StandardTab = true;
            this.PreviewSeriesGrid.TabIndex = 1;
            // 
            // IndexColumn
            // 
            this.IndexColumn.HeaderText = "";
            this.IndexColumn.Name = "Index";
            this.IndexColumn.ReadOnly = true;
            this.IndexColumn.Visible = false;
            // 
            // ChannelDisplayNameC
            // 
            dataGridViewCellStyle2.BackColor = Color.WhiteSmoke;
            this.ChannelDisplayNameC.DefaultCellStyle = dataGridViewCellStyle2;
            this.ChannelDisplayNameC.HeaderText = "Channel";
            this.ChannelDisplayNameC.Name = "ChannelDisplayNameC";
            this.ChannelDisplayNameC.ReadOnly = true;
            this.ChannelDisplayNameC.Width = 71;
            // 
            // ChannelNameC
            // 
            dataGridViewCellStyle3.BackColor = Color.WhiteSmoke;
            this.ChannelNameC.DefaultCellStyle = dataGridViewCellStyle3;
            this.ChannelNameC.HeaderText = "ChannelFactoryName";
            this.ChannelNameC.Name = "ChannelNameC";
            this.ChannelNameC.ReadOnly = true;
            this.ChannelNameC.Width = 134;
            // 
            // MinimumC
            // 
            dataGridViewCellStyle4.Format = "0.####";
            dataGridViewCellStyle4.NullValue = null;
            this.MinimumC.DefaultCellStyle = dataGridViewCellStyle4;
            this.MinimumC.HeaderText = "MinAx";
            this.MinimumC.MinimumWidth = 40;
            this.MinimumC.Name = "MinimumC";
            this.MinimumC.Visible = false;
            this.MinimumC.Width = 65;
            // 
            // MinimumValueC
            // 
            dataGridViewCellStyle5.BackColor = Color.WhiteSmoke;
            dataGridViewCellStyle5.Format = "0.####";
            this.MinimumValueC.DefaultCellStyle = dataGridViewCellStyle5;
            this.MinimumValueC.HeaderText = "MinVal";
            this.MinimumValueC.Name = "MinimumValueC";
            this.MinimumValueC.ReadOnly = true;
            this.MinimumValueC.Width = 64;
            // 
            // MaximumValueC
            // 
            dataGridViewCellStyle6.BackColor = Color.WhiteSmoke;
            dataGridViewCellStyle6.Format = "0.####";
            this.MaximumValueC.DefaultCellStyle = dataGridViewCellStyle6;
            this.MaximumValueC.HeaderText = "MaxVal";
            this.MaximumValueC.Name = "MaximumValueC";
            this.MaximumValueC.ReadOnly = true;
            this.MaximumValueC.Width = 67;
            // 
            // MaximumC
            // 
            dataGridViewCellStyle7.Format = "0.####";
            this.MaximumC.DefaultCellStyle = dataGridViewCellStyle7;
            this.MaximumC.HeaderText = "MaxAx";
            this.MaximumC.MinimumWidth = 40;
            this.MaximumC.Name = "MaximumC";
            this.MaximumC.Visible = false;
            this.MaximumC.Width = 65;
            // 
            // UnitC
            // 
            dataGridViewCellStyle8.BackColor = Color.WhiteSmoke;
            this.UnitC.DefaultCellStyle = dataGridViewCellStyle8;
            this.UnitC.HeaderText = "Unit";
            this.UnitC.MinimumWidth = 50;
            this.UnitC.Name = "UnitC";
            this.UnitC.ReadOnly = true;
            this.UnitC.Width = 51;
            // 
            // SamplingRateC
            // 
            dataGridViewCellStyle9.BackColor = Color.WhiteSmoke;
            dataGridViewCellStyle9.Format = "0.####";
            this.SamplingRateC.DefaultCellStyle = dataGridViewCellStyle9;
            this.SamplingRateC.HeaderText = "Hz";
            this.SamplingRateC.MinimumWidth = 30;
            this.SamplingRateC.Name = "SamplingRateC";
            this.SamplingRateC.ReadOnly = true;
            this.SamplingRateC.Width = 45;
            // 
            // DeviceNameC
            // 
            dataGridViewCellStyle10.BackColor = Color.WhiteSmoke;
            this.DeviceNameC.DefaultCellStyle = dataGridViewCellStyle10;
            this.DeviceNameC.HeaderText = "Device";
            this.DeviceNameC.Name = "DeviceNameC";
            this.DeviceNameC.ReadOnly = true;
            this.DeviceNameC.Width = 66;
            // 
            // IDSymbolC
            // 
            dataGridViewCellStyle11.BackColor = Color.WhiteSmoke;
            this.IDSymbolC.DefaultCellStyle = dataGridViewCellStyle11;
            this.IDSymbolC.HeaderText = "IDSymbol";
            this.IDSymbolC.Name = "IDSymbolC";
            this.IDSymbolC.ReadOnly = true;
            this.IDSymbolC.Width = 77;
            // 
            // tableLayoutPanelChart
            // 
            this.tableLayoutPanelChart.ColumnCount = 1;
            this.tableLayoutPanelChart.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelChart.Controls.Add(this.buttonSelectFullRange, 0, 0);
            this.tableLayoutPanelChart.Dock = DockStyle.Fill;
            this.tableLayoutPanelChart.Location = new Point(0, 0);
            this.tableLayoutPanelChart.Name = "ChartLayout";
            this.tableLayoutPanelChart.RowCount = 2;
            this.tableLayoutPanelChart.RowStyles.Add(new RowStyle(SizeType.Absolute, 44F));
            this.tableLayoutPanelChart.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelChart.Size = new Size(515, 447);
            this.tableLayoutPanelChart.TabIndex = 3;
            // 
            // buttonSelectFullRange
            // 
            this.buttonSelectFullRange.Dock = DockStyle.Fill;
            this.buttonSelectFullRange.Location = new Point(3, 3);
            this.buttonSelectFullRange.Name = "buttonSelectFullRange";
            this.buttonSelectFullRange.Size = new Size(509, 38);
            this.buttonSelectFullRange.TabIndex = 0;
            this.buttonSelectFullRange.Text = "select full range";
            this.buttonSelectFullRange.UseVisualStyleBackColor = true;
            this.buttonSelectFullRange.Click += new EventHandler(this.buttonSelectFullrange_Click);
            // 
            // GuiTimer
            // 
            this.GuiTimer.Interval = 150;
            this.GuiTimer.Tick += new EventHandler(this.GuiTimer_Tick);
            // 
            // TimeRangeSelector
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            this.ClientSize = new Size(784, 512);
            this.Controls.Add(this.MainLayout);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MinimizeBox = false;
            this.Name = "TimeRangeSelector";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Select channels and time range";
            this.FormClosing += new FormClosingEventHandler(this.TimeRangeSelector_FormClosing);
            this.MainLayout.ResumeLayout(false);
            this.commandLayout.ResumeLayout(false);
            this.commandLayout.PerformLayout();
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.splitContainer2).EndInit();
            this.splitContainer2.ResumeLayout(false);
            this.GridLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.PreviewSeriesGrid).EndInit();
            this.tableLayoutPanelChart.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
