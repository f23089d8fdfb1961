/*
 * A WinForms user control that combines a main LightningChart (mainChart), an overview chart
 * (overviewChart), a channel grid (seriesGrid) and a channel properties panel, and starts a
 * background worker when it is constructed. The constructor sets plain defaults first, then calls
 * InitializeComponent. After that it picks file extensions and panel layout from the chart mode,
 * scales fonts, initializes the overview chart before the main chart, and restores layout choices
 * from application settings. Its last step is launching the worker. Grid access is exposed as
 * delegates bound to the read, write, row-count and refresh methods, and the Begin/End update
 * pairs use depth counters so nested updates trigger a single chart redraw.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using DevComponents.DotNetBar;
using CalneZa;
using DorroLio;
using ElneTix;
using DataSetWrappers;

namespace ZentaRio
{
    public partial class EFIChart : System.Windows.Forms.UserControl
    {

        /// <summary>
        /// Set to an empty array after InitializeComponent, so a reader sees zero length rather
        /// than null once construction finishes.
        /// </summary>
        private double[] cursorValues;
        private int FontScalePercent;
        private int GridEventLockCount;

        public ChartMode chartControlMode;

        /// <summary>
        /// Public flags that the constructor resets, DoExitWorkerNow to false and WorkerStatus to
        /// 0, just before it calls StartWorker, so each new control begins with a cleared worker
        /// state.
        /// </summary>
        public bool backgroundValuesUpdater_is_active;

        public bool DoExitWorkerNow;
        public int WorkerStatus;

        /// <summary>
        /// The constructor binds four of these to this control's own grid methods, letting whoever
        /// holds them read cells, write cells, count rows and refresh seriesGrid without touching
        /// the grid directly.
        /// </summary>
        public WriteGridFieldDelegate myGridWriteDelegate;
        public ReadGridFieldDelegate myGridReadDelegate;
        public GridRowCountDelegate myGridRowCountDelegate;
        public GridRefreshDelegate myGridRefreshDelegate;
        public GetSeriesIndexFromGUIDDelegate myGetSeriesIndexFromGUIDDelegate;
        public SetCursorXDelegate mySetCursorXDelegate;

        /// <summary>
        /// The constructor sets this to the cast value -1 rather than to a named LinePattern
        /// member.
        /// </summary>
        public LinePattern EventLinePattern;
        public int eventLineWidth;
        public bool EventOffsetOnAnnotation ;
        public bool EventIndexOnAnnotation ;

        public Color EventLineColor;
        public Color AxisGridLineColor;
        public bool ShowXAxisGridLines;
        public bool ShowYAxesGridLines;

        private bool showMarkerBands;


        /// <summary>
        /// The constructor allocates each of these per-index arrays with exactly three slots, so
        /// valid indexes are 0 to 2.
        /// </summary>
        public string[] ChartName;
        public int[] SessionIndex;
        public int[] PartIndex;
        public string[] PartDescription;
        public DateTime[] PartStartDate;
        public bool[] PartMDFInfoParteIsFilled;
        public CommonStructures.fileInfo[] PartMDFInfoParte;
        public string[] SessionHeader;

        public bool ChannelGridAndChartSplitAutoPosition;
        public bool ListaCanaliCompattata;
        public bool ListaDettagliCompattata;

        public int MainLogFilePartChanellCount;
        public int MainLogFilePartActiveChanellCount;
        public int ComparedLogFilePartChanellCount;
        public int ComparedLogFilePartActiveChanellCount;

        public SeriesDataClass SeriesData;

        /// <summary>
        /// Starts null; the constructor's Array.Resize call gives it two elements, because
        /// Array.Resize allocates a fresh array when passed null.
        /// </summary>
        public double[] Duration;

        public ZoomHandlerClass ZoomHandler;


        /// <summary>
        /// Backing delegates for the public events below. The explicit add/remove accessors combine
        /// subscribers into and remove them from these fields, so each field stays null while its
        /// event has no subscribers.
        /// </summary>
        private EventHandler zoomEventHandler;
        private EventHandler channelLayoutChanged;
        private EventHandler compactDetailsEventHandler;
        private EventHandler setMainFormMenuEventHandler;
        private EventHandler playStoppedEventHandler;
        private EventHandler currentFileChangedEventHandler;

        public event EventHandler ZoomEvent
        {
            add { zoomEventHandler += value; }
            remove { zoomEventHandler -= value; }
        }
        public event EventHandler CompactExpandChannelsEvent
        {
            add { channelLayoutChanged += value; }
            remove { channelLayoutChanged -= value; }
        }
        public event EventHandler CompactExpandDetailsEvent
        {
            add { compactDetailsEventHandler += value; }
            remove { compactDetailsEventHandler -= value; }
        }
        public event EventHandler SetMainFormMenu
        {
            add { setMainFormMenuEventHandler += value; }
            remove { setMainFormMenuEventHandler -= value; }
        }
        public event EventHandler PlayStopped
        {
            add { playStoppedEventHandler += value; }
            remove { playStoppedEventHandler -= value; }
        }
        public event EventHandler CurrentFileChanged
        {
            add { currentFileChangedEventHandler += value; }
            remove { currentFileChangedEventHandler -= value; }
        }

        private string channelFileId;
        private int ApplyColumnIndex;
        private int ApplyRowIndex;

        private bool detailsSplitterHandlerAttached ;
        /// <summary>
        /// Set to 260 and 250 pixels in the constructor.
        /// </summary>
        private int defaultPanelWidth;
        private int minPanelWidth;
        /// <summary>
        /// The constructor seeds this list with one snapshot that wraps a new, empty DataSet, so
        /// the list is never empty after construction.
        /// </summary>
        private List<object> dataSources;
        /// <summary>
        /// Starts at 1 and is then replaced by FontModule.FontScale(); label font sizes are divided
        /// by it, so a 10-point label with a scale of 1.25 becomes 8 points.
        /// </summary>
        private float fontScale;
        private double mainTimeOffset;
        private int primaryMarkerIndex;
        private int bottomMarkerIndex;
        /// <summary>
        /// Nesting depths for the Begin/End chart update pairs below; only the transition between 0
        /// and 1 reaches the chart itself.
        /// </summary>
        private int primaryChartUpdateDepth;
        private int secondaryChartUpdateDepth;

        private System.Threading.Thread workerThread;

        /// <summary>
        /// Set to Environment.TickCount just before the first StartWorker call in the constructor.
        /// </summary>
        private int lastWorkerStartTick;

        private bool isDirty;
        /// <summary>
        /// Starts at -1 in the constructor, below any real pixel width.
        /// </summary>
        private int yAxesAreaWidth;
        private int maxVisibleYAxisCount;
        private bool yAxesHidden;
        private int MaxNameLength;
        private int MaxUnitLength;
        private string channelHistoryFilePath;
        /// <summary>
        /// Filled by the constructor according to chartControlMode: the .EOSCCTT family in
        /// oscilloscope mode and the .CTT family otherwise.
        /// </summary>
        private string dataFileExtension;
        private string indexFileExtension;
        private string catalogFileExtension;
        /// <summary>
        /// Starts at -1, which lies outside the valid grid row indexes.
        /// </summary>
        private int selectedChannelIndex;
        private PartClass mainLogPart;
        private PartClass comparedLogPart;
        private bool Cursor1InRange;
        private bool Cursor2InRange;
        private bool IsRefreshing;
        private bool isPanning;
        private double panAnchorValue;
        private int CursorPixelX;
        private bool ShowChannelTitles;
        private bool ShowAnnotation;
        private bool IsSyncing;
        private int[] SegmentOffsets;
        private bool channelSplitterHandlerAttached;
        private int ActiveSeriesIndex;
        private int activeSideIndex;
        private Form ownerForm;
        /// <summary>
        /// Index 0 is red and index 1 is yellow, both at alpha 150 out of 255; the two background
        /// colors are white.
        /// </summary>
        private Color[] highlightColors;
        private Color[] backgroundColors;
        private double[] XMinimums;
        /// <summary>
        /// Three slots each, all starting at 0.0.
        /// </summary>
        private double[] XMaximums;
        private bool[] channelVisibility;
        private double[] cursorXValues;
        private double[] cursorYValues;
        private int ChartCount;
        private int SeriesCount;
        private SeriesDataClass seriesDataCache;
        private int ActiveCursorCount;
        /// <summary>
        /// Starts at -1, then SetLastUsedCursorIndex(0) in the constructor selects cursor 0, which
        /// MySetCursorXDelegateMethod moves unless another cursor is chosen later.
        /// </summary>
        private int lastUsedCursorIndex;
        private bool IsChangingCursor;
        /// <summary>
        /// The constructor sets 5 here, while ActiveCursorCount starts at 1.
        /// </summary>
        private int defaultCursorCount;
        public int SegmentCount;
        private bool snapToPoints;
        private LightningChartUltimate mainChart;
        private LightningChartUltimate overviewChart;
        private Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor primaryCursor;
        private Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor secondaryCursor;
        private Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor Cursor2;
        private Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor FourthCursor;
        private int highlightedRowIndex;
        private VersionModule.MyVersion appVersion;

        private bool isPlaying;
        private long playingStartTicks;
        private double playingStartX;
        private bool applySavedChannelProperties;
        /// <summary>
        /// Set to 1.3 in the constructor.
        /// </summary>
        private double rowHeightFactor;
        private string currentLayoutLabel;
        private ProgressBar loadProgressBar;
        private bool beforeRenderingAttached;
        private bool sizeChangedAttached;
        private bool zoomedAttached;
        private bool xAxisRangeChangedAttached;
        private bool primaryMouseDownAttached;
        private bool primaryMouseUpAttached;
        private bool primaryMouseMoveAttached;
        private bool primaryMouseWheelAttached;
        private bool primaryMouseDoubleClickAttached;
        private bool primaryPreviewKeyDownAttached;
        private bool primaryCursor0PositionAttached;
        private bool primaryCursor0MouseDownAttached;
        private bool primaryCursor0MouseUpAttached;
        private bool primaryCursor1PositionAttached;
        private bool primaryCursor1MouseDownAttached;
        private bool primaryCursor1MouseUpAttached;
        private bool secondaryMouseDoubleClickAttached;
        private bool secondaryPreviewKeyDownAttached;
        private bool secondaryResizeAttached;
        private bool secondaryCursor0PositionAttached;
        private bool secondaryCursor0MouseClickAttached;
        private bool secondaryCursor1PositionAttached;
        private bool secondaryCursor1MouseClickAttached;
        private bool secondaryBand0ValuesChangedAttached;
        private bool secondaryBand0MouseClickAttached;
        private bool primaryMarkerMovedAttached;
        private bool secondaryMarkerMovedAttached;
        private bool primaryMarkerMouseClickAttached;
        private bool pendingLayoutUpdate;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel MainLayoutPanel;
        internal System.Windows.Forms.ToolStrip MainToolStrip;
        internal System.Windows.Forms.ToolStripButton OpenFileButton;
        internal System.Windows.Forms.ToolStripButton SaveButton;
        internal System.Windows.Forms.ToolStripButton ExportButton;
        internal System.Windows.Forms.ToolStripSeparator FirstSeparator;
        internal System.Windows.Forms.ToolStripButton PrintButton;
        private System.Windows.Forms.ToolStripButton compactButton;
        internal System.Windows.Forms.ToolStripSeparator SecondSeparator;
        internal System.Windows.Forms.ToolStripButton ExpandButton;
        internal System.Windows.Forms.ToolStripSeparator ThirdSeparator;
        internal System.Windows.Forms.ToolStripButton ExportTemplateButton;
        internal System.Windows.Forms.ToolStripButton CursorButton;
        internal System.Windows.Forms.ToolStripButton PlayButton;
        private DevComponents.DotNetBar.Controls.DataGridViewX seriesGrid;
        internal System.Windows.Forms.TableLayoutPanel ChartLayoutPanel;
        internal System.Windows.Forms.PictureBox LogoPictureBox;
        internal System.Windows.Forms.TextBox SearchTextBox;
        private System.Windows.Forms.Timer refreshTimer;
        private System.Windows.Forms.TableLayoutPanel bottomLayoutPanel;
        internal System.Windows.Forms.TableLayoutPanel CursorLayoutPanel;
        internal System.Windows.Forms.Label Cursor2ValueLabel;
        internal System.Windows.Forms.Label CursorYLabel;
        internal System.Windows.Forms.Label Cursor1ValueLabel;
        internal System.Windows.Forms.Button OrientationButton;
        private System.Windows.Forms.SplitContainer chartSplitContainer;
        private DevComponents.DotNetBar.SuperTooltip superTooltip;
        private System.Windows.Forms.ContextMenuStrip GridContextMenu;
        private DevComponents.DotNetBar.PanelEx channelPanel;
        private DevComponents.DotNetBar.ExpandableSplitter ChannelSplitter;
        private System.Windows.Forms.ToolStrip detailsToolStrip;
        private System.Windows.Forms.ToolStripSeparator detailsSeparator;
        private System.Windows.Forms.ToolStripButton RemoveTemplateButton;
        private System.Windows.Forms.GroupBox detailsGroupBox;
        private System.Windows.Forms.TableLayoutPanel detailsLayoutPanel;
        private System.Windows.Forms.ToolStripButton filterButton;
        private System.Windows.Forms.ToolStripSeparator RightSeparator;
        private System.Windows.Forms.ToolStripComboBox TemplateComboBox;
        private DevComponents.DotNetBar.PanelEx propertiesPanel;
        private DevComponents.DotNetBar.ExpandableSplitter DetailsSplitter;
        private ChannelPropertiesControl2 channelProperties;
        private DataGridViewTextBoxColumn channelNameColumn;
        private DataGridViewCheckBoxColumn visibleColumn;
        private DataGridViewTextBoxColumn unitColumn;
        private DataGridViewTextBoxColumn descriptionColumn;
        private DataGridViewButtonColumn detailsButtonColumn;
        private DataGridViewCheckBoxColumn showChartColumn;
        private DataGridViewCheckBoxColumn enabledColumn;
        private DataGridViewTextBoxColumn minValueColumn;
        private DataGridViewTextBoxColumn maxValueColumn;
        private DataGridViewTextBoxColumn colorColumn;
        private DataGridViewTextBoxColumn lineWidthColumn;
        private DataGridViewTextBoxColumn patternColumn;
        private DataGridViewTextBoxColumn typeColumn;
        private DataGridViewTextBoxColumn offsetColumn;
        private DataGridViewTextBoxColumn commentColumn;
        private DataGridViewTextBoxColumn sourceColumn;
        private DataGridViewTextBoxColumn indexColumn;
        private DataGridViewTextBoxColumn sessionColumn;
        private DataGridViewComboBoxColumn sideColumn;
        private DataGridViewComboBoxColumn markerColumn;
        private DataGridViewComboBoxColumn axisColumn;
        private DataGridViewTextBoxColumn labelColumn;
        private DataGridViewTextBoxColumn scaleColumn;
        private DataGridViewTextBoxColumn formatColumn;
        private DataGridViewTextBoxColumn precisionColumn;
        private DataGridViewTextBoxColumn groupColumn;
        private DataGridViewTextBoxColumn orderColumn;


        /// <summary>
        /// Order matters here. Plain fields are set before InitializeComponent, and every later
        /// step touches designer-created controls, so it must come after. chartControlMode must be
        /// stored before the mode checks that choose file extensions. Both charts must be
        /// initialized before ApplyDefaultSettings and the cursor and settings steps. The worker is
        /// started last, after the grid delegates and the exit flags are in place.
        /// </summary>
        public EFIChart(int currentoProcessPID_in, ChartMode ChartMode_in, Form ParentForm_in, RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface MyGPServer_AC_in, EvmeLor EvmeLorObj_in, ProgressBar myProgressBar_in)
        {

            FontScalePercent = 100;


            // A cast of -1 rather than a named member.
            EventLinePattern = (LinePattern)(-1);
            eventLineWidth = 1;
            EventOffsetOnAnnotation = true;
            EventIndexOnAnnotation = true;


            EventLineColor = Color.Green;
            AxisGridLineColor = Color.LightGray;
            ShowXAxisGridLines = true;
            ShowYAxesGridLines = true;


            ChartName = new string[3];
            SessionIndex = new int[3];
            PartIndex = new int[3];
            PartDescription = new string[3];
            PartStartDate = new DateTime[3];
            PartMDFInfoParteIsFilled = new bool[3];
            PartMDFInfoParte = new CommonStructures.fileInfo[3];
            SessionHeader = new string[3];





            // Default and minimum side panel widths, in pixels.
            defaultPanelWidth = 260;
            minPanelWidth = 250;
            dataSources = new List<object>();

            fontScale = 1f;

            yAxesAreaWidth = -1;



            dataFileExtension = "";
            indexFileExtension = "";
            catalogFileExtension = "";
            selectedChannelIndex = -1;

            // Fixed capacities: ten segment offsets, two highlight and background colors, two
            // cursor X/Y slots and three X ranges.
            SegmentOffsets = new int[10];
            highlightColors = new Color[2];
            backgroundColors = new Color[2];


            XMinimums = new double[3] { 0.0, 0.0, 0.0 };
            XMaximums = new double[3] { 0.0, 0.0, 0.0 };
            channelVisibility = new bool[2];
            cursorXValues = new double[2];
            cursorYValues = new double[2];


            lastUsedCursorIndex = -1;


            defaultCursorCount =  5 ;

            SegmentCount =   1 ;

            rowHeightFactor = 1.3;
            currentLayoutLabel = "";

            // Creates the designer controls; every line below that reads a control depends on this
            // having run.
            InitializeComponent();



            cursorValues = new double[0];


            ((Control)this.DetailsSplitter).Enabled = true;
            // Forces the details splitter to be enabled, expandable and visible, whatever the
            // designer set.
            this.DetailsSplitter.Expandable = true;
            ((Control)this.DetailsSplitter).Visible = true;

            chartControlMode = ChartMode_in;


            ownerForm = ParentForm_in;

            // The multiplier is computed from the parent form and stored on the shared
            // ProjectLibrary rather than on this control.
            ProjectLibrary.screenBasedMultiplier = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(ParentForm_in);

            // On a scaled screen (multiplier above 1) or with a custom font size below 9, grid
            // rows autosize to their contents, measured only over the displayed cells; for
            // example, a multiplier of 1.5 takes this branch.
            if ((double)ProjectLibrary.screenBasedMultiplier > 1 || CalneZa.FontModule.RecalcCustomFontSize() < 9)
            {
                this.seriesGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells;
            }

            // These values go into shared ProjectLibrary fields, where RunWorkerThread reads the
            // interface and the EvmeLor object back.
            ProjectLibrary.currentProcessPID = currentoProcessPID_in;
            ProjectLibrary.MyRemotableInterfaceAC = MyGPServer_AC_in;
            ProjectLibrary.EvmeLorObj = EvmeLorObj_in;
            loadProgressBar = myProgressBar_in;

            // DoubleBuffered is a non-public DataGridView property, so it is set through
            // reflection; double buffering cuts flicker while the grid repaints.
            typeof(DataGridView).InvokeMember("DoubleBuffered", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.SetProperty, null, this.seriesGrid, new object[] { true });

            // Cell painting for seriesGrid is routed through PaintSeriesGridCell.
            this.seriesGrid.CellPainting += new DataGridViewCellPaintingEventHandler(this.PaintSeriesGridCell);

            appVersion.AssegnaDaStringa("1.1.0.0", ".");

            dataSources.Add(new DataSetSnapshot(new DataSet(), ""));



            // Oscilloscope mode uses its own file extensions, collapses the chart split
            // container's second panel and gives details row 1 a height of 0; other modes keep the
            // panel and make that row 30 pixels high.
            if (chartControlMode == ChartMode.OSCILLOSCOPEMODE)
            {
                dataFileExtension =  ".EOSCCTT" ;
                indexFileExtension =  ".EOSCCTTX" ;
                catalogFileExtension =  ".EOSCCTTCATALOG" ;
                this.chartSplitContainer.Panel2Collapsed =  true ;
                ((TableLayoutRowStyleCollection)this.detailsLayoutPanel.RowStyles)[1].Height =  0f ;
            }
            else
            {
                dataFileExtension =  ".CTT" ;
                indexFileExtension =  ".CTTX" ;
                catalogFileExtension =  ".CTTCATALOG" ;
                this.chartSplitContainer.Panel2Collapsed =  false ;
                ((TableLayoutRowStyleCollection)this.detailsLayoutPanel.RowStyles)[1].Height =  30f ;
            }

            // The path depends on the mode chosen above; in normal mode it ends in
            // "\DefaultChannelProperties.CTTX" under the common directory.
            channelHistoryFilePath = CalneZa.EvneZa.Directory_Common_ECT() + "\\DefaultChannelProperties" + indexFileExtension;

            highlightColors[0] =  Color.FromArgb(150, Color.Red) ;
            highlightColors[1] =  Color.FromArgb(150, Color.Yellow) ;
            backgroundColors[0] =  Color.White ;
            backgroundColors[1] =  Color.White ;


            // Array.Resize on the still-null Duration creates a two-element array.
            Array.Resize(ref Duration, 2);


            ZoomHandler = new ZoomHandlerClass();

            RaiseXRangeChanged();
            // Each font is rebuilt at its size divided by fontScale. TemplateComboBox instead gets
            // a fixed base of 10 points, so with a scale of 2 it becomes 5 points.
            fontScale = CalneZa.FontModule.FontScale();
            Cursor1ValueLabel.Font = new Font(Cursor1ValueLabel.Font.FontFamily, Cursor1ValueLabel.Font.Size / fontScale);
            Cursor2ValueLabel.Font = new Font(Cursor2ValueLabel.Font.FontFamily, Cursor2ValueLabel.Font.Size / fontScale);
            CursorYLabel.Font = new Font(CursorYLabel.Font.FontFamily, CursorYLabel.Font.Size / fontScale);
            detailsGroupBox.Font = new Font(detailsGroupBox.Font.FontFamily, detailsGroupBox.Font.Size / fontScale);
            TemplateComboBox.Font = new Font(TemplateComboBox.Font.FontFamily, 10 / fontScale);
            // Localized texts are loaded for the form, then applied to this control, and finally
            // to the channel properties panel.
            ElneTix.LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, this.Name, false, ProjectLibrary.screenBasedMultiplier);
            ApplyLocalizedTexts();


            this.channelProperties.SetTexts();


            ((DataGridView)seriesGrid).ColumnHeadersHeight =  (int)( ( ((Control)seriesGrid).Font.Size * 2f)  +  3.0 ) ;
            ((TableLayoutRowStyleCollection)this.MainLayoutPanel.RowStyles)[4].Height = 0f;


            SeriesData = new SeriesDataClass();




            // SegmentCount is reset to 1 here, and ActiveCursorCount starts at a single cursor.
            SegmentCount =   1 ;
            ActiveCursorCount =  1 ;

            // The overview chart is built before the main chart.
            InitializeOverviewChart();
            InitializeChart();
            // Default settings are applied only outside oscilloscope mode.
            if (chartControlMode != ChartMode.OSCILLOSCOPEMODE)
            {
                ApplyDefaultSettings();
            }


            this.SetLastUsedCursorIndex(0);


            // The setting defaults to "1", which shows the down-left image. A stored value that
            // fails to parse leaves tmpI at 0, so it falls to the up-right image just like any
            // other number.
            Int32.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out int tmpI);
            if ((tmpI == 1))
            {
                this.OrientationButton.Image = ZentaRio.Properties.Resources.downleft_18;
            }

            else
            {
                this.OrientationButton.Image = ZentaRio.Properties.Resources.upright_18;
            }

            // The stored value is compared to bool.TrueString ("True") with case-sensitive string
            // equality, so any other text, including "true", selects the expanded layout. The
            // details setting below follows the same rule.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CompactChannels_Enabled", true).settingValue == bool.TrueString)
            {
                this.CompattaCanali();
            }

            else
            {
                this.EspandiCanali();
            }

            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CompactChannelDetails_Enabled", true).settingValue == bool.TrueString)
            {
                this.CompattaDettagli();
            }

            else
            {
                this.EspandiDettagli();
            }

            EnableQuickPropertiesEvents();
            SetBackgroundColor();



            // These delegates are bound only after all grid setup is done.
            myGridReadDelegate = new ReadGridFieldDelegate(ReadGridFieldMethod);
            myGridWriteDelegate = new WriteGridFieldDelegate(WriteGridFieldMethod);
            myGridRowCountDelegate = new GridRowCountDelegate(GridRowCountMethod);
            myGridRefreshDelegate = new GridRefreshDelegate(GridRefresMethod);

            // Playback and the worker flags are cleared, and the start tick is recorded, before
            // StartWorker launches the worker.
            isPlaying = false;
            DoExitWorkerNow = false;
            WorkerStatus = 0;

            lastWorkerStartTick = Environment.TickCount;

            StartWorker("START");

        }



        /// <summary>
        /// Runs the worker on whichever thread calls this method. It returns when MyThreadClass.Run
        /// returns, handing that object this control plus the interface and EvmeLor object stored
        /// on ProjectLibrary.
        /// </summary>
        private void RunWorkerThread()
        {
            MyThreadClass MyThreadObj = new MyThreadClass(this, ProjectLibrary.MyRemotableInterfaceAC, ProjectLibrary.EvmeLorObj);
            MyThreadObj.Run();
        }

        /// <summary>
        /// Only the outermost call reaches mainChart.BeginUpdate; nested calls only raise the
        /// depth. For example, Begin, Begin, End, End calls BeginUpdate once and EndUpdate once, on
        /// the final End. The depth is still counted while mainChart is null.
        /// </summary>
        private void BeginPrimaryChartUpdate()
        {
            if ((primaryChartUpdateDepth ==  0 ) && ((mainChart !=  null )) )
            {
                mainChart.BeginUpdate();
            }
            primaryChartUpdateDepth++;
        }

        /// <summary>
        /// The depth is clamped at 0, so an End without a matching Begin leaves the counter at zero
        /// and the next Begin still calls BeginUpdate. EndUpdate runs whenever the depth ends at 0
        /// and mainChart exists.
        /// </summary>
        private void EndPrimaryChartUpdate()
        {
            primaryChartUpdateDepth--;
            if ((primaryChartUpdateDepth <  0 ) )
            {
                primaryChartUpdateDepth =  0 ;
            }
            if ((primaryChartUpdateDepth ==  0 ) && ((mainChart !=  null )) )
            {
                mainChart.EndUpdate();
            }
        }

        /// <summary>
        /// Uses the same outermost-only counting for overviewChart, which must already exist
        /// because it is called without a null check.
        /// </summary>
        private void BeginSecondaryChartUpdate()
        {
            if ((secondaryChartUpdateDepth ==  0 ) )
            {
                overviewChart.BeginUpdate();
            }
            secondaryChartUpdateDepth++;
        }

        /// <summary>
        /// EndUpdate is called only when the depth returns exactly to 0.
        /// </summary>
        private void EndSecondaryChartUpdate()
        {
            secondaryChartUpdateDepth--;
            if ((secondaryChartUpdateDepth ==  0 ) )
            {
                overviewChart.EndUpdate();
            }
        }


        /// <summary>
        /// Bound to myGridRefreshDelegate in the constructor; it forces an immediate repaint of
        /// seriesGrid.
        /// </summary>
        public void GridRefresMethod()
        {
            ((DataGridView)seriesGrid).Refresh();
        }


        /// <summary>
        /// Looks up the cell by row index and column name. Any exception, such as a row out of
        /// range or an unknown column name, returns an empty string instead, so callers cannot tell
        /// a failed lookup from a cell that holds an empty string. A cell with no value still
        /// returns null.
        /// </summary>
        public Object ReadGridFieldMethod(int RowIndex, string FieldName)
        {
            // Variabile di ritorno
            object result;

            try
            {
                result = ((DataGridView)seriesGrid).Rows[RowIndex].Cells[FieldName].Value;
            }
            catch
            {
                result = "";
            }

            return result;
        }


        /// <summary>
        /// Any failure, such as a bad row index, column name or value, is swallowed, so the write
        /// simply does nothing and the caller gets no signal.
        /// </summary>
        public void WriteGridFieldMethod(int RowIndex, string FieldName, Object Value)
        {
            try
            {
                ((DataGridView)seriesGrid).Rows[RowIndex].Cells[FieldName].Value = Value;
            }
            catch
            {
            }

        }


        /// <summary>
        /// DataGridView's Rows.Count includes the new-row placeholder when user row adding is
        /// enabled, so this count can be one higher than the number of data rows.
        /// </summary>
        public int GridRowCountMethod()
        {
            // Variabile di ritorno
            int rowCount;

            rowCount = ((DataGridView)seriesGrid).Rows.Count;

            return rowCount;
        }

        /// <summary>
        /// Moves the most recently used cursor to x, which is cursor 0 unless another cursor has
        /// been selected since construction.
        /// </summary>
        public void MySetCursorXDelegateMethod(double x)
        {
            AdjustCursorPositionOnActuallyUsedX(lastUsedCursorIndex, x, true);
        }






        /// <summary>
        /// Returns the stored SeriesCount field as it stands, without recounting from the grid or
        /// the chart.
        /// </summary>
        public int GetSeriesCount()
        {
            // Variabile di ritorno
            int result;

            result = SeriesCount;

            return result;
        }


        /// <summary>
        /// The "SideC" column is shown only when the count is exactly 2, so 1 or 3 hides it. The
        /// column must exist in seriesGrid for the name lookup to succeed.
        /// </summary>
        public void SetSideCount(int value)
        {
            ChartCount = value;


            ((DataGridView)seriesGrid).Columns["SideC"].Visible = ( (( ChartCount ) == (  2 )) == true );
        }

        /// <summary>
        /// Returns the value last passed to SetSideCount.
        /// </summary>
        public int GetSideCount()
        {
            // Variabile di ritorno
            int result;

            result = ChartCount;

            return result;
        }
    }
}
