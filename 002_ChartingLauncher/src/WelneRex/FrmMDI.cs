/*
 * Main window of a file-mode chart viewer. It hosts one chart control, loads a main file and an
 * optional comparison file into it, and mirrors saved user options onto both the menus and the
 * chart. Each option handler writes its value to the application-level settings object and pushes
 * it to the chart, and ApplySettingsToChart reads all of them back whenever a chart is created or
 * its contents change. Opening a file goes through session and part loading and selection, then
 * chart.LoadPartData, with operationInProgress set and the poll timer stopped while it runs.
 * WndProc stores incoming window messages as static ProjectLibrary flags, and a 250 ms timer acts
 * on them: it notifies, quits or changes window state, and it also prompts for a file at start-up
 * and maximizes the form after the first paint. Opening a new main file disposes the chart and
 * builds a new one, so CreateChart wires the event handlers again each time.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using WelneRex.Properties;
using Microsoft.VisualBasic;
using EvteLio;

namespace WelneRex
{
    /// <summary>
    /// Form that owns the single chart, its toolbar and menus. The chart field is replaced each
    /// time a new main file opens, so every method reads chart when it runs rather than keeping a
    /// reference to it.
    /// </summary>
    public class FrmMDI : Form
    {
        /// <summary>
        /// Set once the start-up open has been attempted, either in the constructor or on the first
        /// suitable timer tick. The deferred maximize waits for it, and the constructor uses it to
        /// detect an existing file that loaded no series.
        /// </summary>
        private bool initialFileOpened;
        /// <summary>
        /// One-shot request to maximize the form. PollTimer_Tick clears it before its first
        /// attempt, and that attempt runs only when formPainted and initialFileOpened are also set.
        /// </summary>
        private bool maximizePending;
        /// <summary>
        /// Set by the first Paint event and never cleared afterwards. It gates the deferred
        /// maximize, so maximizing happens only after the form has drawn at least once.
        /// </summary>
        private bool formPainted;
        /// <summary>
        /// True while a main or comparison open is running. FrmMDI_FormClosing cancels every close
        /// request while it is set, which includes closes started by the quit flag in the timer.
        /// </summary>
        private bool operationInProgress;
        /// <summary>
        /// Name used when the EventLinePattern setting cannot be read. It has to match one of the
        /// names handled in the switch in ApplySettingsToChart, otherwise that switch falls through
        /// to Solid anyway.
        /// </summary>
        private string defaultEventLinePattern;
        /// <summary>
        /// Set when the constructor had no existing file to open. PollTimer_Tick clears it just
        /// before its own interactive open, so the deferred open runs only once.
        /// </summary>
        private bool pendingInitialOpen;
        /// <summary>
        /// In-memory copies of the saved chart tooltip and current-value options.
        /// ApplySettingsToChart overwrites the starting values from settings, and the click
        /// handlers change them again.
        /// </summary>
        private bool chartToolTips;
        private bool currentValuesOnChartBackground;
        private bool currentValuesOnBalloon;
        /// <summary>
        /// Font size of the current-value labels as a percentage. The menu offers 100, 90, 80 and
        /// 70, and the chart receives the value through SetCurrentValuesFontSizePercentage.
        /// </summary>
        private int currentValuesFontSizePercentage;
        private bool autoSplitPosition;
        private bool applySavedChannelProperties;
        /// <summary>
        /// Unlike most options, the two duplicate-channel flags are only saved and shown on their
        /// menu items in this class; no call in this file passes them to the chart.
        /// </summary>
        private bool deleteDuplicateChannels;
        private bool askShowDuplicateChannels;
        /// <summary>
        /// Number of chart cursors. Only 2 selects two cursors, and any other saved value gives one
        /// cursor.
        /// </summary>
        private int cursorCount;
        /// <summary>
        /// Cursor line width that RigeneraCursori receives. The menu and ApplySettingsToChart limit
        /// it to 1, 3 or 5.
        /// </summary>
        private int cursorWidth;
        /// <summary>
        /// Event line width that chart.eventLineWidth receives. It matches the menu items 1, 3 and
        /// 5.
        /// </summary>
        private int eventLineWidth;
        private bool eventOffsetOnAnnotation;
        private bool eventIndexOnAnnotation;
        /// <summary>
        /// Saved as the decimal string of its OLE color value and converted back with
        /// ColorTranslator.FromOle when settings are applied.
        /// </summary>
        private Color eventLineColor;
        /// <summary>
        /// Saved in the same OLE integer form as the event line color. If reading it fails, the
        /// previous value is kept.
        /// </summary>
        private Color axisGridLineColor;
        private bool showXAxisGridLines;
        private bool showYAxesGridLines;
        private bool showMarkerBands;
        /// <summary>
        /// Saved under BalancedMDFParser. True checks the fastest-parser item and false checks the
        /// compatible-parser item.
        /// </summary>
        private bool balancedMdfParser;
        private bool csvExtendedChannelProperties;
        /// <summary>
        /// Either DisplayName or FactoryName as written by the two CSV header handlers. Any other
        /// saved value is shown as the factory-name choice.
        /// </summary>
        private string csvHeaderFieldName;
        /// <summary>
        /// Keeps the remoting set-up object for the life of the form. Its InitRemoting call fills
        /// remotableChartValues.
        /// </summary>
        private RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass remotingStartStop;
        /// <summary>
        /// Remoting interface filled by InitRemoting in the constructor and handed to every chart
        /// built by CreateChart.
        /// </summary>
        private RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface remotableChartValues;
        /// <summary>
        /// Created once in the constructor and passed to each new chart, so the same instance
        /// outlives every chart replacement.
        /// </summary>
        private DorroLio.EvmeLor sharedData;
        /// <summary>
        /// Project helper used here only to supply the application title for the About box.
        /// </summary>
        private ProjectLibrary projectLibrary;
        /// <summary>
        /// Current chart control, docked inside chartContainer. ClearSide on the main side disposes
        /// it and sets it to null, and CreateChart then assigns a new instance.
        /// </summary>
        private ZentaRio.EFIChart chart;
        /// <summary>
        /// Designer container. It owns pollTimer, so Dispose stops and releases the timer together
        /// with the other components.
        /// </summary>
        private IContainer components;
        /// <summary>
        /// Two-row layout: the toolbar row is 44 units high and the chart container fills the rest.
        /// </summary>
        private TableLayoutPanel mainLayoutPanel;
        private ToolStrip mainToolStrip;
        private ToolStripDropDownButton fileMenu;
        private ToolStripMenuItem openQuickMenu;
        private ToolStripMenuItem exitMenu;
        private ToolStripSeparator fileSeparator1;
        private Panel chartContainer;
        private ToolStripMenuItem segmentCountMenu;
        /// <summary>
        /// Drop-down list holding the fixed items "1" to "5". The selected text becomes the chart's
        /// segment count.
        /// </summary>
        private ToolStripComboBox segmentCountCombo;
        private ToolStripMenuItem backgroundColorMenu;
        private ToolStripMenuItem blackBackgroundMenu;
        private ToolStripMenuItem whiteBackgroundMenu;
        private ToolStripButton aboutButton;
        private ToolStripMenuItem openMenu;
        private ToolStripSeparator fileSeparator2;
        private ToolStripMenuItem openCompareQuickMenu;
        private ToolStripMenuItem openCompareMenu;
        /// <summary>
        /// Enabled only while two sides are loaded, as set in UpdateMenuState.
        /// </summary>
        private ToolStripMenuItem closeCompareMenu;
        private ToolStripMenuItem printMenu;
        private ToolStripMenuItem exportMenu;
        private ToolStripSeparator fileSeparator3;
        private ToolStripMenuItem exportChartingLibraryMenu;
        private ToolStripMenuItem exportCsvMenu;
        private ToolStripMenuItem exportEblMenu;
        private ToolStripMenuItem exportMdfMenu;
        private ToolStripMenuItem export2DMenu;
        private ToolStripDropDownButton channelMenu;
        private ToolStripMenuItem hideAllMenu;
        private ToolStripMenuItem showAllMenu;
        private ToolStripSeparator channelSeparator1;
        private ToolStripMenuItem expandChannelsMenu;
        private ToolStripMenuItem compactChannelsMenu;
        private ToolStripButton zoomOutButton;
        private ToolStripButton previousZoomButton;
        /// <summary>
        /// Offset submenu for comparisons. It is enabled only when the chart has two sides.
        /// </summary>
        private ToolStripMenuItem offsetMenu;
        private ToolStripDropDownButton editMenu;
        private ToolStripMenuItem toConstantSamplingRateMenu;
        private ToolStripDropDownButton cursorsMenu;
        private ToolStripMenuItem cursor1Menu;
        private ToolStripMenuItem cursor2Menu;
        private ToolStripMenuItem offsetValueMenu;
        /// <summary>
        /// Needs two cursors. SetOneCursor, SetTwoCursors and UpdateMenuState keep its Enabled
        /// state in step with the cursor count.
        /// </summary>
        private ToolStripMenuItem offsetBetween2XValuesMenu;
        private ToolStripMenuItem exportImageMenu;
        /// <summary>
        /// Polling timer, 250 ms in the designer. It is disabled while a file opens and re-enabled
        /// when the open ends.
        /// </summary>
        private Timer pollTimer;
        private ToolStripMenuItem manageChannelsMenu;
        private ToolStripSeparator editSeparator;
        private ToolStripSeparator channelSeparator2;
        private ToolStripMenuItem expandDetailsMenu;
        private ToolStripMenuItem compactDetailsMenu;
        private ToolStripMenuItem cursorWidthMenu;
        private ToolStripMenuItem cursorWidth1Menu;
        private ToolStripMenuItem cursorWidth3Menu;
        private ToolStripMenuItem cursorWidth5Menu;
        private ToolStripDropDownButton optionsMenu;
        private ToolStripMenuItem chartToolTipMenu;
        private ToolStripMenuItem openQuickSelectChannelsMenu;
        private ToolStripMenuItem openCompareQuickSelectChannelsMenu;
        private ToolStripSeparator optionsSeparator1;
        private ToolStripMenuItem valuesOnChartBackgroundMenu;
        private ToolStripMenuItem valuesOnBalloonMenu;
        private ToolStripMenuItem eventsMenu;
        private ToolStripMenuItem eventLineWidthMenu;
        private ToolStripMenuItem eventWidth1Menu;
        private ToolStripMenuItem eventWidth3Menu;
        private ToolStripMenuItem eventWidth5Menu;
        private ToolStripMenuItem eventLinePatternMenu;
        private ToolStripMenuItem showEventOffsetMenu;
        private ToolStripMenuItem eventSolidLineMenu;
        private ToolStripMenuItem eventDashLineMenu;
        private ToolStripMenuItem eventDashDotLineMenu;
        private ToolStripMenuItem eventDotLineMenu;
        private ToolStripMenuItem eventSmallDotLineMenu;
        private ToolStripSeparator eventsSeparator;
        private ToolStripMenuItem showEventIndexMenu;
        private ToolStripMenuItem eventLineColorMenu;
        /// <summary>
        /// Toggles chart playback. Its image and text switch between Play and Pause, and
        /// Chart_PlayStopped resets them when playback ends.
        /// </summary>
        private ToolStripButton playButton;
        private ToolStripSeparator optionsSeparator2;
        private ToolStripMenuItem autoSplitPositionMenu;
        private ToolStripSeparator optionsSeparator3;
        private ToolStripMenuItem applySavedChannelPropertiesMenu;
        private ToolStripMenuItem clearHistoryMenu;
        private ToolStripSeparator optionsSeparator4;
        private ToolStripSeparator optionsSeparator6;
        private ToolStripSeparator optionsSeparator8;
        private ToolStripSeparator optionsSeparator10;
        private ToolStripMenuItem userInteractionMenu;
        private ToolStripMenuItem deleteDuplicateChannelsMenu;
        private ToolStripMenuItem askShowDuplicateChannelsMenu;
        private ToolStripMenuItem layoutListManagementMenu;
        private ToolStripMenuItem fileBasedLayoutListMenu;
        private ToolStripMenuItem commonLayoutListMenu;
        private ToolStripSeparator optionsSeparator5;
        private ToolStripSeparator optionsSeparator9;
        private ToolStripMenuItem bandsVisibilityMenu;
        private ToolStripSeparator optionsSeparator7;
        private ToolStripMenuItem axesGridMenu;
        private ToolStripMenuItem showXAxisGridLinesMenu;
        private ToolStripMenuItem showYAxesGridLinesMenu;
        private ToolStripMenuItem axesGridLinesColorMenu;
        /// <summary>
        /// Progress bar docked at the top of chartContainer. It is passed to each chart and to the
        /// session loader.
        /// </summary>
        private ProgressBar progressBar;
        private ToolStripMenuItem toMaximumSamplingRateMenu;
        private ToolStripSeparator optionsSeparator11;
        /// <summary>
        /// CheckOnClick item whose Click handler is attached in the constructor rather than in
        /// InitializeComponent. SyncDateAxisMenu and FrmMDI_FormClosing detach it.
        /// </summary>
        private ToolStripMenuItem dateAxisMenu;
        private ToolStripSeparator toolbarSeparator1;
        private ToolStripSeparator toolbarSeparator2;
        private ToolStripSeparator optionsSeparator12;
        private ToolStripMenuItem mdfParserMenu;
        /// <summary>
        /// The two parser items act as a pair. SetBalancedParser and SetCompatibleParser check one
        /// and uncheck the other, because these items have no CheckOnClick.
        /// </summary>
        private ToolStripMenuItem fastestParserMenu;
        private ToolStripMenuItem compatibleParserMenu;
        private ToolStripSeparator optionsSeparator13;
        private ToolStripMenuItem csvHeaderMenu;
        private ToolStripMenuItem csvHeaderDisplayNameMenu;
        private ToolStripMenuItem csvHeaderFactoryNameMenu;
        private ToolStripMenuItem csvExtendedPropertiesMenu;
        private ToolStripMenuItem fontSizeMenu;
        /// <summary>
        /// The four font size items have CheckOnClick and CheckedChanged handlers that keep only
        /// one of them checked.
        /// </summary>
        private ToolStripMenuItem fontSize100Menu;
        private ToolStripMenuItem fontSize90Menu;
        private ToolStripMenuItem fontSize80Menu;
        private ToolStripMenuItem fontSize70Menu;

        /// <summary>
        /// Win32 import of GetAsyncKeyState, which reports whether a key is down at the moment of
        /// the call rather than through the message queue.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        private static extern short GetAsyncKeyState(Keys vKey);
        /// <summary>
        /// Builds the window for the given path. It sets up settings, remoting and the chart, then
        /// opens an existing file at once; any other path leaves the first open to PollTimer_Tick.
        /// </summary>
        public FrmMDI(string FileDaAprire)
        {
            // Set once a file has been opened at start-up
            initialFileOpened = false;
            // Starts false here; both branches of the main-menu check below set it to true.
            maximizePending = false;

            // Flag to show whether form has been painted on initial display
            formPainted = false;

            // Default event line pattern
            defaultEventLinePattern = "Solid";

            // Set when no file is given at start-up, so that the timer asks for one later
            pendingInitialOpen = false;
            // These values are provisional. ApplySettingsToChart, called later in this
            // constructor, reloads each of them from the saved settings.
            chartToolTips = false;
            currentValuesOnChartBackground = false;
            currentValuesOnBalloon = false;
            currentValuesFontSizePercentage = 100;
            autoSplitPosition = true;
            applySavedChannelProperties = true;
            deleteDuplicateChannels = true;
            askShowDuplicateChannels = false;
            // 1 Cursor by default used
            cursorCount = 1;
            // Original cursor Width
            cursorWidth = 1;
            // Original Event Line width
            eventLineWidth = 1;
            // Show event offset
            eventOffsetOnAnnotation = true;
            // Show event index
            eventIndexOnAnnotation = true;
            // Colore linea eventi Verde
            eventLineColor = Color.Green;
            // Colore linee griglia assi sul grafico
            axisGridLineColor = Color.LightGray;
            // Visibilità linee griglia assi grafico
            showXAxisGridLines = true;
            showYAxesGridLines = true;
            // Show bands on the chart
            showMarkerBands = false;
            // if True use the balanced parser otherwise use the faster one
            balancedMdfParser = false;
            csvExtendedChannelProperties = false;
            csvHeaderFieldName = "DisplayName";
            // Cleared before InitializeComponent, which creates the container that owns pollTimer.
            components = null;
            // Creates every control and wires the designer handlers. Everything below touches
            // these controls, so this call has to come first.
            InitializeComponent();
            // Closing is allowed until an open sets this flag.
            operationInProgress = false;
            float fontScale = CalneZa.FontModule.FontScale();
            // Static multiplier computed from the screen this form is on. The language loader
            // below uses it, and other code can read it through ProjectLibrary.
            ProjectLibrary.screenBasedMultiplier = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(this);
            CalneZa.CommonModuleAC.Register_WM_ECTDN_x();
            // InitRemoting receives remotableChartValues by ref and so can assign it. It has to
            // run before CreateChart, which passes that field to the chart.
            remotingStartStop = new RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass();
            remotingStartStop.InitRemoting(ref remotableChartValues);
            // One shared data object for the whole life of the form; each chart instance receives
            // this same object.
            sharedData = new DorroLio.EvmeLor();
            // Inizializza la classe di gestione progetti
            projectLibrary = new ProjectLibrary();
            // Applies the form's language resources, scaled with the screen multiplier set above.
            ElneTix.LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, Name, false, ProjectLibrary.screenBasedMultiplier);
            // Inizializzo lo static property per accedere comodamente dall'esterno alle impostazioni dell'applicazione
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj = new CalneZa.ECTGPSettings(
                Environment.SpecialFolder.ApplicationData, Assembly.GetExecutingAssembly().GetName().Name);

            // When the main menu module is running, ask to notify it
            if (!CalneZa.ProcessAndWindowModule.MainManuModuleIsNOTRunning())
            {
                // 1 means a notification has been requested. Below, after the chart exists, the
                // constructor moves it to 2, and PollTimer_Tick sends the notification only on the
                // value 2.
                ProjectLibrary.extern_pending_notify_flag = 1;

                maximizePending = true;
            }
            else
            {
                // Both branches request the one-time maximize. Whether the main menu window is
                // running only affects the notification flag above.
                maximizePending = true;
            }

            // Switch to the correct language
            LocalizeMenus();

            // Zoom buttons start hidden. Chart_Zoom, PreviousZoom and UpdateMenuState show them
            // only when the zoom count is above 1.
            previousZoomButton.Visible = false;
            zoomOutButton.Visible = false;

            // Inizializza il componente principale di manipolazione dei canali esposti nella console
            CreateChart();

            // Abilito i pannelli e le voci di menu basati sul contenuto del chart
            ApplySettingsToChart();

            // Advances a pending request from 1 to 2 now that the chart and its settings are in
            // place, so the first tick sends it. Any other value is left alone.
            if (ProjectLibrary.extern_pending_notify_flag == 1)
            {
                ProjectLibrary.extern_pending_notify_flag = 2;
            }

            // The initial text is set before the selection handler is attached, so this value does
            // not reach the chart through SegmentCountCombo_SelectedIndexChanged.
            segmentCountCombo.Text = "1";
            segmentCountCombo.SelectedIndexChanged += SegmentCountCombo_SelectedIndexChanged;

            // Resets the title to the plain translated text. ApplySettingsToChart, which runs
            // again after a successful open, adds the chart name back in brackets.
            Text = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");
            // Empty session lists, so FormClosing can pass them to ClearSessions even when nothing
            // was opened. A completed selection replaces them.
            ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main = new List<ElneTix.SessionClass>();
            ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare = new List<ElneTix.SessionClass>();

            // File.Exists is false for null, empty or missing paths, and all of these leave the
            // open to the timer through pendingInitialOpen.
            if (File.Exists(FileDaAprire))
            {
                string openMessage;
                // Opens with channel selection on. The result code and message are discarded.
                OpenMainFile(FileDaAprire, true, out _, out openMessage);
                // Sets the chart's splitter once the open has finished, whatever the open
                // achieved.
                chart.SetSplitter();
                // Marks the start-up open as attempted. This allows the deferred maximize and
                // enables the empty-result check below.
                initialFileOpened = true;
            }
            else
            {
                // No file given: the timer asks for one once the form is shown
                pendingInitialOpen = true;
            }

            // Attached here rather than by the designer. SyncDateAxisMenu detaches it briefly, and
            // FrmMDI_FormClosing removes it.
            dateAxisMenu.Click += DateAxisMenu_Click;

            // Needed on the path without a start-up file. OpenMainFile re-enables the timer itself
            // when it ends, but here no open has run yet.
            pollTimer.Enabled = true;

            // An existing path that loaded no series leaves the form hidden and raises the quit
            // flag, so the next timer tick closes it. An empty or missing path never takes this
            // branch, so launching without a file keeps the window open and prompts later.
            if (initialFileOpened && chart.GetSeriesCount() == 0)
            {
                Visible = false;
                ProjectLibrary.extern_pending_quit = true;
            }
        }

        /// <summary>
        /// Builds a chart in file mode for this process, sharing the remoting interface, shared
        /// data and progress bar. It wires the form's handlers and docks the chart, hidden, into
        /// chartContainer. Callers follow it with ApplySettingsToChart, which sets visibility and
        /// options.
        /// </summary>
        private void CreateChart()
        {
            chart = new ZentaRio.EFIChart(System.Diagnostics.Process.GetCurrentProcess().Id, ZentaRio.EFIChart.ChartMode.FILEMODE, this, remotableChartValues, sharedData, progressBar);
            // These subscriptions are made on each new instance; after ClearSide disposes a chart,
            // this method is what wires them again.
            chart.Resize += Chart_Resize;
            chart.CompactExpandChannelsEvent += Chart_CompactExpandChannels;
            chart.CompactExpandDetailsEvent += Chart_CompactExpandDetails;
            chart.ZoomEvent += Chart_Zoom;
            chart.SetMainFormMenu += Chart_SetMainFormMenu;
            chart.PlayStopped += Chart_PlayStopped;
            chart.CurrentFileChanged += Chart_CurrentFileChanged;
            // Hidden until ApplySettingsToChart or an open finds at least one series.
            chart.Visible = false;
            chart.Dock = DockStyle.Fill;
            // Turns on snapping to the nearest data point for every new chart instance.
            chart.SnapToNearestDataPoint(true);
            // The container already holds the progress bar docked at its top; the chart is added
            // with Dock set to Fill.
            chartContainer.Controls.Add(chart);
        }

        /// <summary>
        /// Raised by the chart when its channel list changes. The two menu items are kept mutually
        /// exclusive, driven by the chart's ListaCanaliCompattata flag rather than by the menu
        /// itself.
        /// </summary>
        private void Chart_CompactExpandChannels(object sender, System.EventArgs e)
        {
            if (chart.ListaCanaliCompattata)
            {
                expandChannelsMenu.Checked = true;
                compactChannelsMenu.Checked = false;
            }
            else
            {
                expandChannelsMenu.Checked = false;
                compactChannelsMenu.Checked = true;
            }
        }

        /// <summary>
        /// Same pattern as Chart_CompactExpandChannels, but for the details panel, using
        /// ListaDettagliCompattata.
        /// </summary>
        private void Chart_CompactExpandDetails(object sender, System.EventArgs e)
        {
            if (chart.ListaDettagliCompattata)
            {
                expandDetailsMenu.Checked = true;
                compactDetailsMenu.Checked = false;
            }
            else
            {
                expandDetailsMenu.Checked = false;
                compactDetailsMenu.Checked = true;
            }
        }

        /// <summary>
        /// The chart raises this when its contents change in a way that affects menu availability,
        /// and UpdateMenuState recomputes all of it.
        /// </summary>
        private void Chart_SetMainFormMenu(object sender, System.EventArgs e)
        {
            UpdateMenuState();
        }

        /// <summary>
        /// Resets the button to its Play state when playback stops on the chart's side, matching
        /// what PlayButton_Click does on a manual stop.
        /// </summary>
        private void Chart_PlayStopped(object sender, System.EventArgs e)
        {
            playButton.Image = WelneRex.Properties.Resources.play_16;
            playButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");
        }

        /// <summary>
        /// Shows the zoom buttons only when there is an earlier zoom to go back to. For example, a
        /// zoom count of 3 shows them and labels previous zoom with (2), while a count of 1 hides
        /// both buttons.
        /// </summary>
        private void Chart_Zoom(object sender, System.EventArgs e)
        {
            previousZoomButton.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            previousZoomButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1) + ")";
            zoomOutButton.Visible = chart.ZoomHandler.GetZoomCount()>1;
        }
        /// <summary>
        /// Reapplies the current form layout every time the chart resizes.
        /// </summary>
        private void Chart_Resize(object sender, System.EventArgs e)
        {
            chart.Apply_CurrentFormLayout();
        }

        /// <summary>
        /// Close goes through FrmMDI_FormClosing, which cancels it while an open is in progress.
        /// </summary>
        private void ExitMenu_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Rebuilds the main side first, then opens without the channel-selection step; the loader
        /// receives the empty path by ref.
        /// </summary>
        private void OpenQuickMenu_Click(object sender, System.EventArgs e)
        {
            ClearSide(ElneTix.CommonEnums.SIDE.MAIN);
            OpenMainFile("", false, out _, out string openMessage);
            chart.SetSplitter();
        }

        /// <summary>
        /// Empties one side of the chart. For the main side it also saves the layout, stops
        /// playback and the worker, then disposes the chart and builds a new one with current
        /// settings. The comparison side only has its series group cleared.
        /// </summary>
        private void ClearSide(ElneTix.CommonEnums.SIDE side)
        {
            chart.Visible = false;
            if (side == ElneTix.CommonEnums.SIDE.MAIN)
            {
                // The layout is saved while the old chart still holds it, before any series is
                // removed or the control is disposed.
                chart.SaveAllLayoutIfChanged();
                // Stops playback and the worker, then pumps queued messages and waits 500 ms
                // before series are removed. FrmMDI_FormClosing uses the same sequence.
                chart.PlayTask = false;
                chart.StopWorker("OPEN");
                Application.DoEvents();
                System.Threading.Thread.Sleep(500);
            }

            // Series grid events are suspended only while the side's series group is cleared.
            chart.LockSeriesDataGridEvents(true);
            chart.ClearSeriesGroup(side, "");
            chart.LockSeriesDataGridEvents(false);

            if (side == ElneTix.CommonEnums.SIDE.MAIN)
            {
                // The whole control is replaced: removed from the container, unsubscribed,
                // disposed and set to null, then created again and given the saved settings.
                // Between these steps chart is null, so nothing may use it in between.
                chartContainer.Controls.Remove(chart);
                chart.UnsubscribeMainChartEvents();
                chart.UnsubscribeZoomChartEvents();
                chart.Dispose();
                chart = null;

                CreateChart();
                ApplySettingsToChart();
            }

            // Forces a garbage collection after the old series, and for the main side the old
            // chart, have been dropped.
            GC.Collect();
        }

        /// <summary>
        /// Loads sessions and parts for the main side, lets the user choose one, and loads that
        /// part into the chart. The method then sets visibility and view whatever the outcome. The
        /// callers of this method have already rebuilt the chart, except at start-up, where it is
        /// new.
        /// </summary>
        private void OpenMainFile(string filePath, bool selectChannels, out int resultCode, out string resultMessage)
        {
            // Side index 0 is the main side; OpenCompareFile uses 1.
            int side = 0;

            // Blocks closing and stops the timer, so a tick cannot start the deferred open or a
            // maximize during the load. Both are restored at the end in every path that returns
            // normally.
            operationInProgress = true;
            pollTimer.Enabled = false;
            bool interactive = true;

            // Loaded into a local list first. Sessioni_Apertura_Main is replaced only once a
            // session and part have been chosen.
            List<ElneTix.SessionClass> Sessioni_Apertura = new List<ElneTix.SessionClass>();

            #region ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts
            // Returns false when nothing was loaded. resultCode and resultMessage are still set,
            // because out parameters must be assigned by the call.
            if (ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(this,
                                                                                     progressBar,
                                                                                     interactive,
                                                                                     side,
                                                                                     ref filePath,
                                                                                     ref Sessioni_Apertura,
                                                                                     out resultCode,
                                                                                     out resultMessage))
            {
                // Both indices start at 0 and may be changed by SelectSessionAndPart through ref.
                // They then index the list, so session 1 and part 0 select
                // Sessioni_Apertura[1].parti[0].
                int sessionIndex = 0;
                int partIndex = 0;
                if (ElneTix.SessionAndPartStaticClass.SelectSessionAndPart(this, interactive, Sessioni_Apertura,
                                                                                      ref sessionIndex,
                                                                                      ref partIndex))
                {
                    // Vuol dire che l'utente ha fatto una scelta
                    ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main = Sessioni_Apertura;
                    // Saves the chosen part as the main part. LoadPartData below receives it
                    // together with its session.
                    ElneTix.SessionAndPartStaticClass.Parte_Main = Sessioni_Apertura[sessionIndex].parti[partIndex];
                    // Shows the wait cursor while LoadPartData runs; it is reset below once the
                    // loader has succeeded.
                    Cursor.Current = Cursors.WaitCursor;
                    // Vuol dire che l'utente ha scelto una sessione e/o una parte oppure altre scelte accettabili
                    if (chart.LoadPartData(this, ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main[sessionIndex], sessionIndex,
                                                 ElneTix.SessionAndPartStaticClass.Parte_Main, partIndex, ElneTix.CommonEnums.SIDE.MAIN, selectChannels))
                    {
                        // Makes sure at least one side is counted after a successful load. A count
                        // already above 1 is left unchanged.
                        if (chart.GetSideCount() < 1)
                            chart.SetSideCount(1);
                        // Starts the chart's layouts, which have to run before
                        // ApplySettingsToChart applies the saved options.
                        chart.StartLayouts(true);
                        // Abilito i pannelli e le voci di menu basati sul contenuto del chart
                        ApplySettingsToChart();
                        // The date-axis item depends on the durations of the loaded data, so it is
                        // synced after each successful open.
                        SyncDateAxisMenu();
                    }
                }
                // Restores the default cursor whenever the loader succeeded, even if no session
                // was chosen.
                Cursor.Current = Cursors.Default;
            }
            #endregion

            // These steps run whether or not anything loaded. Visibility follows the series count,
            // the default channel button is clicked, and the view is reset, across both sides when
            // two are loaded.
            chart.Visible = chart.GetSeriesCount() > 0;
            chart.ClickDefaultChannelButton();
            chart.ResetFullView(chart.GetSideCount() == 2);
            // Re-enabling here also covers the start-up path; operationInProgress is cleared last,
            // after the view has been reset.
            pollTimer.Enabled = true;
            operationInProgress = false;
        }

        /// <summary>
        /// Reads each saved option, reflects it in the menu check marks and applies it to the
        /// current chart, then refreshes menu availability. It runs after every CreateChart, after
        /// a successful open or comparison open and after a comparison close, so a new chart gets
        /// the same options as the old one.
        /// </summary>
        private void ApplySettingsToChart()
        {
            string mainFormTitle = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");

            // The title shows the first chart name in brackets after the translated title text, as
            // in "Title [name]".
            Text = mainFormTitle + " [" + chart.ChartName[0] + "]";

            // A chart without series stays hidden; it becomes visible only once data has loaded.
            bool hasSeries = chart.GetSeriesCount() > 0;
            chart.Visible = hasSeries;

            // Toggle colore di background
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString)
            {
                // WhiteBackground defaults to True, so with no saved value the white background is
                // used. Both Set methods also write their choice back to the settings.
                SetWhiteBackground();
            }
            else
            {
                SetBlackBackground();
            }

            // Toggle layout comune
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", bool.FalseString).settingValue == bool.TrueString)
                UseCommonLayoutList();
            else
                UseFileBasedLayoutList();

            // Cursorwidth is read, and only 1, 3 or 5 match a menu item. A saved 7, or text that
            // fails to parse and so yields 0, takes the default branch, which saves "1" and checks
            // the 1 item.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out int savedCursorWidth);
            switch (savedCursorWidth)
            {
                case 1:
                    cursorWidth3Menu.Checked = false;
                    cursorWidth5Menu.Checked = false;
                    cursorWidth1Menu.Checked = true;
                    break;
                case 3:
                    cursorWidth1Menu.Checked = false;
                    cursorWidth5Menu.Checked = false;
                    cursorWidth3Menu.Checked = true;
                    break;
                case 5:
                    cursorWidth1Menu.Checked = false;
                    cursorWidth3Menu.Checked = false;
                    cursorWidth5Menu.Checked = true;
                    break;
                default:
                    // Writes the width back as "1", so the second read just below gets 1 instead
                    // of the unmatched value.
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new CalneZa.JalroTec("1"));
                    cursorWidth3Menu.Checked = false;
                    cursorWidth5Menu.Checked = false;
                    cursorWidth1Menu.Checked = true;
                    break;
            }
            // Inizializzo il valore della cursor width sulla finestra principale e sul chart
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorwidth", "1").settingValue, out cursorWidth);
            // Uses the width read again after the switch, so a value that hit the default branch
            // is applied as 1.
            chart.RigeneraCursori(cursorWidth);

            // Toggle numero di cursori presenti
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Cursorcount", "1").settingValue, out cursorCount);
            // Only an exact 2 selects two cursors. A saved 1, a parse failure that gives 0, or any
            // other number selects one cursor, and the saved value is not rewritten.
            if (cursorCount == 2)
            {
                cursor1Menu.Checked = false;
                cursor2Menu.Checked = true;
                chart.SetCursorsCount(2);
            }
            else
            {
                cursor1Menu.Checked = true;
                cursor2Menu.Checked = false;
                chart.SetCursorsCount(1);
            }

            // Toggle visibilita' nomi canale su grafico principale
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ChartToolTip", bool.TrueString).settingValue, out chartToolTips);
            // When the saved text is not a boolean, TryParse gives false, so tooltips are turned
            // off even though the default string is True.
            chartToolTipMenu.Checked = chartToolTips;
            chart.SetToolTips(chartToolTips);

            // Toggle visibilita' valori correnti su grafico principale
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnChartBackground", bool.FalseString).settingValue, out currentValuesOnChartBackground);
            // The field and the menu check are set together, and the
            // ValuesOnChartBackgroundMenu_Click toggle depends on them staying equal.
            valuesOnChartBackgroundMenu.Checked = currentValuesOnChartBackground;
            chart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);

            // Toggle visibilita' valori correnti nel balloon
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnBalloon", bool.FalseString).settingValue, out currentValuesOnBalloon);
            valuesOnBalloonMenu.Checked = currentValuesOnBalloon;
            chart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);

            // Set font size for current values at cursor position
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesFontSizePercentage", 100).settingValue, out currentValuesFontSizePercentage);
            // Setting Checked raises the items' CheckedChanged handlers. For example, checking the
            // 90 item runs FontSize90Menu_CheckedChanged, which saves 90 and calls the chart.
            // Unchecking an item runs its handler too, but those handlers act only when their own
            // item is checked.
            switch (currentValuesFontSizePercentage)
            {
                case 90:
                    fontSize100Menu.Checked = false;
                    fontSize90Menu.Checked = true;
                    fontSize80Menu.Checked = false;
                    fontSize70Menu.Checked = false;
                    break;
                case 80:
                    fontSize100Menu.Checked = false;
                    fontSize90Menu.Checked = false;
                    fontSize80Menu.Checked = true;
                    fontSize70Menu.Checked = false;
                    break;
                case 70:
                    fontSize100Menu.Checked = false;
                    fontSize90Menu.Checked = false;
                    fontSize80Menu.Checked = false;
                    fontSize70Menu.Checked = true;
                    break;
                default:
                    fontSize100Menu.Checked = true;
                    fontSize90Menu.Checked = false;
                    fontSize80Menu.Checked = false;
                    fontSize70Menu.Checked = false;
                    break;
            }
            // Passes the current percentage to the chart after the menu handlers above may already
            // have done so.
            chart.SetCurrentValuesFontSizePercentage(currentValuesFontSizePercentage);

            // Toggle auto split position
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutoSplitPosition", bool.TrueString).settingValue, out autoSplitPosition);
            // Menu check and chart flag come from the same parsed value, with True as the default.
            autoSplitPositionMenu.Checked = autoSplitPosition;
            chart.SetAutoSplitPosition(autoSplitPosition);

            // Toggle apply channel properties
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ApplySavedChannelProperties", bool.TrueString).settingValue, out applySavedChannelProperties);
            // Same pattern for saved channel properties, which also default to True.
            applySavedChannelPropertiesMenu.Checked = applySavedChannelProperties;
            chart.SetApplySavedChannelProperties(applySavedChannelProperties);

            // Toggle automatically delete duplicate channels
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutomaticallyDeleteDuplicateChannels", bool.TrueString).settingValue, out deleteDuplicateChannels);
            // For the two duplicate-channel options only the check marks are updated here; the
            // values are read from the saved settings by name.
            deleteDuplicateChannelsMenu.Checked = deleteDuplicateChannels;

            // feature di chiedere utente se vuole canale duplicati
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", bool.FalseString).settingValue, out askShowDuplicateChannels);
            askShowDuplicateChannelsMenu.Checked = askShowDuplicateChannels;

            string eventLinePattern;
            // If reading the setting throws, the default pattern name is used instead.
            try
            {
                eventLinePattern = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLinePattern", defaultEventLinePattern).settingValue;
            }
            catch
            {
                eventLinePattern = defaultEventLinePattern;
            }

            // Each known name sets the chart pattern and checks its own item; the click handlers
            // uncheck the others. Any other name falls back to Solid.
            switch (eventLinePattern)
            {
                case "Solid":
                    chart.EventLinePattern = LinePattern.Solid;
                    eventSolidLineMenu.Checked = true;
                    break;
                case "Dash":
                    chart.EventLinePattern = LinePattern.Dash;
                    eventDashLineMenu.Checked = true;
                    break;
                case "DashDot":
                    chart.EventLinePattern = LinePattern.DashDot;
                    eventDashDotLineMenu.Checked = true;
                    break;
                case "Dot":
                    chart.EventLinePattern = LinePattern.Dot;
                    eventDotLineMenu.Checked = true;
                    break;
                case "SmallDot":
                    chart.EventLinePattern = LinePattern.SmallDot;
                    eventSmallDotLineMenu.Checked = true;
                    break;
                default:
                    // Default
                    chart.EventLinePattern = LinePattern.Solid;
                    eventSolidLineMenu.Checked = true;
                    break;
            }

            // Widths 1, 3 and 5 check their item. Any other value saves "1" again and checks the 1
            // item.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLineWidth", "1").settingValue, out eventLineWidth);
            chart.eventLineWidth = eventLineWidth;
            switch (eventLineWidth)
            {
                case 1:
                    eventWidth3Menu.Checked = false;
                    eventWidth5Menu.Checked = false;
                    eventWidth1Menu.Checked = true;
                    break;
                case 3:
                    eventWidth1Menu.Checked = false;
                    eventWidth5Menu.Checked = false;
                    eventWidth3Menu.Checked = true;
                    break;
                case 5:
                    eventWidth1Menu.Checked = false;
                    eventWidth3Menu.Checked = false;
                    eventWidth5Menu.Checked = true;
                    break;
                default:
                    // Imposta la larghezza di default, una linea sottile
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new CalneZa.JalroTec("1"));
                    eventWidth3Menu.Checked = false;
                    eventWidth5Menu.Checked = false;
                    eventWidth1Menu.Checked = true;
                    break;
            }

            // The offset and index flags default to True and take effect when RegenEvents runs
            // below.
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventOffsetOnAnnotation", bool.TrueString).settingValue, out eventOffsetOnAnnotation);
            showEventOffsetMenu.Checked = eventOffsetOnAnnotation;
            chart.EventOffsetOnAnnotation = eventOffsetOnAnnotation;

            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventIndexOnAnnotation", bool.TrueString).settingValue, out eventIndexOnAnnotation);
            showEventIndexMenu.Checked = eventIndexOnAnnotation;
            chart.EventIndexOnAnnotation = eventIndexOnAnnotation;

            //Settaggio colore linee eventi sul grafico principale
            string eventLineColorSetting = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("EventLineColor", ColorTranslator.ToOle(Color.Green).ToString()).settingValue;

            // The default string is Color.Green in OLE form, which is 0x008000, that is 32768.
            // Text that Convert.ToInt32 cannot parse throws, and green is used instead.
            try
            {
                eventLineColor = ColorTranslator.FromOle(Convert.ToInt32(eventLineColorSetting));
            }
            catch
            {
                eventLineColor = Color.Green;
            }

            // RegenEvents runs after the pattern, width, annotation flags and color have all been
            // set, so the event lines are rebuilt once with every value in place.
            chart.EventLineColor = eventLineColor;
            chart.RegenEvents();

            //Settaggio colore linee griglia da pannello di configurazione
            string axisGridLineColorSetting = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AxisGridLineColor", ColorTranslator.ToOle(Color.LightGray).ToString()).settingValue;

            // The default is LightGray in OLE form, 0xD3D3D3, that is 13882323. On a conversion
            // failure axisGridLineColor keeps whatever it held before.
            try
            {
                axisGridLineColor = ColorTranslator.FromOle(Convert.ToInt32(axisGridLineColorSetting));
            }
            catch
            {
            }
            chart.AxisGridLineColor = axisGridLineColor;

            // Toggle Visibility of Bands on chart 
            // Initially set global condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowMarkerBands", bool.TrueString).settingValue, out showMarkerBands);
            // Assigning Checked raises BandsVisibilityMenu_CheckedChanged when the value differs.
            // That handler saves the same value back and sets chart.ShowMarkerBands as well.
            bandsVisibilityMenu.Checked = showMarkerBands;
            chart.ShowMarkerBands = showMarkerBands;

            // Check gridline visibility settings
            // Initially set visibility settings condition according to menu checkstate
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowXAxisGridLines", bool.TrueString).settingValue, out showXAxisGridLines);
            // The visibility of X and Y grid lines is read and applied separately, and both
            // default to True.
            showXAxisGridLinesMenu.Checked = showXAxisGridLines;
            chart.ShowXAxisGridLines = showXAxisGridLines;
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ShowYAxesGridLines", bool.TrueString).settingValue, out showYAxesGridLines);
            showYAxesGridLinesMenu.Checked = showYAxesGridLines;
            chart.ShowYAxesGridLines = showYAxesGridLines;

            // Regen gridlines on chart with new settings
            chart.RegenXAxisGridLines();
            // Both grid sets are rebuilt after their color and visibility are set; the Y set is
            // rebuilt after the X set.
            chart.RegenYAxesGridLines();

            // Set segment options
            chart.SetSeriesSegment();

            // Check initial state of Play/Stop button
            playButton.Image = WelneRex.Properties.Resources.play_16;
            // Play is enabled only when the chart reports ChartControlTimeFlag. The icon is reset
            // to Play on every call.
            playButton.Enabled = chart.ChartControlTimeFlag();

            // Setting Checked here does not run DateAxisMenu_Click, which is bound to Click, so
            // the time conversion is not repeated.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString)
            {
                dateAxisMenu.Checked = true;
            }
            else
            {
                dateAxisMenu.Checked = false;
            }

            // Check whether MDF parser should import all that it can or should prefer the fastest one
            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("BalancedMDFParser", bool.TrueString).settingValue, out balancedMdfParser);
            // A parse failure gives false, which checks the compatible-parser item; the default
            // string is True.
            fastestParserMenu.Checked = balancedMdfParser;
            compatibleParserMenu.Checked = !balancedMdfParser;

            csvHeaderFieldName = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVHeaderFieldName", "DisplayName").settingValue;

            // Only the exact text DisplayName checks the display-name item. Any other text,
            // including an unexpected one, checks the factory-name item.
            if (csvHeaderFieldName == "DisplayName")
            {
                csvHeaderFactoryNameMenu.Checked = false;
                csvHeaderDisplayNameMenu.Checked = true;
            }
            else
            {
                csvHeaderDisplayNameMenu.Checked = false;
                csvHeaderFactoryNameMenu.Checked = true;
            }

            bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVExtendedChannelProperties", bool.FalseString).settingValue, out csvExtendedChannelProperties);
            // CSV extended properties default to off. The check mark is set here because the item
            // has no CheckOnClick.
            csvExtendedPropertiesMenu.Checked = csvExtendedChannelProperties;

            // Runs the chart's grid selection-change code once, so it matches the chart as it
            // stands after these settings.
            chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();

            // Runs last, because it reads the chart's cursor count, side count and durations once
            // all options have been applied.
            UpdateMenuState();
        }
        /// <summary>
        /// Keeps the title on the name of the file the chart reports as current. With two sides, a
        /// ChannelFileId equal to the MAIN name shows ChartName[0] and anything else shows
        /// ChartName[1]. With one side ChartName[0] is used, and with none only the plain title.
        /// Text is assigned only when it differs.
        /// </summary>
        private void Chart_CurrentFileChanged(object sender, System.EventArgs e)
        {
            string mainFormTitle = ElneTix.LanguageAndUIStaticClass.Tr("MainFormTitle");
            string channelFileId = chart.ChannelFileId;

            if (chart.GetSideCount() == 2)
            {
                if (channelFileId == ElneTix.CommonEnums.SIDE.MAIN.ToString())
                {
                    if (Text != mainFormTitle + " [" + chart.ChartName[0] + "]")
                    {
                        Text = mainFormTitle + " [" + chart.ChartName[0] + "]";
                    }
                }
                else
                {
                    if (Text != mainFormTitle + " [" + chart.ChartName[1] + "]")
                    {
                        Text = mainFormTitle + " [" + chart.ChartName[1] + "]";
                    }
                }
            }
            else if (chart.GetSideCount() == 1)
            {
                if (Text != mainFormTitle + " [" + chart.ChartName[0] + "]")
                {
                    Text = mainFormTitle + " [" + chart.ChartName[0] + "]";
                }
            }
            else
            {
                if (Text != mainFormTitle)
                {
                    // Solo il titolo del MainForm
                    Text = mainFormTitle;
                    // Show runs only when the title actually changes to the plain form, that is
                    // when no side is loaded.
                    Show();
                }
            }
        }

        /// <summary>
        /// Enables or shows each menu according to the chart's current contents. It also rebuilds
        /// the export and conversion tooltips as numbered checklists, one line per condition.
        /// </summary>
        private void UpdateMenuState() // Abilito i pannelli e le voci di menu basati sul contenuto del chart
        {
            // Cursors, comparison opening, print, edit and channel menus all need at least one
            // series.
            bool hasSeries = chart.GetSeriesCount() > 0;
            cursorsMenu.Visible = hasSeries;
            openCompareMenu.Enabled = hasSeries;
            openCompareQuickMenu.Enabled = hasSeries;
            openCompareQuickSelectChannelsMenu.Enabled = hasSeries;
            // The offset submenu applies only to a comparison, so it needs two sides. The
            // two-X-values offset also needs two cursors.
            offsetMenu.Enabled = chart.GetSideCount() == 2;
            offsetBetween2XValuesMenu.Enabled = chart.GetCursorsCount() == 2 ? true : false;

            closeCompareMenu.Enabled = chart.GetSideCount() == 2;
            printMenu.Enabled = hasSeries;
            // Export is offered only with series loaded and a single side, so it is off during a
            // comparison.
            exportMenu.Enabled = hasSeries && chart.GetSideCount() == 1;
            editMenu.Enabled = hasSeries;
            channelMenu.Enabled = hasSeries;
            // CSV, EBL and MDF export share three conditions: duration 0 above zero, a single
            // sampling rate for all channels, and aligned sampling times. 2D export also requires
            // NoFloatChannel.
            exportCsvMenu.Enabled = chart.Duration[0] > 0d && chart.AllChannelsHaveTheSameSamplingRate() && chart.SamplignTimesAreAlignedCode();
            exportEblMenu.Enabled = chart.Duration[0] > 0d && chart.AllChannelsHaveTheSameSamplingRate() && chart.SamplignTimesAreAlignedCode();
            export2DMenu.Enabled = chart.Duration[0] > 0d && chart.AllChannelsHaveTheSameSamplingRate() && chart.SamplignTimesAreAlignedCode() && chart.NoFloatChannel();
            exportMdfMenu.Enabled = chart.Duration[0] > 0d && chart.AllChannelsHaveTheSameSamplingRate() && chart.SamplignTimesAreAlignedCode();
            if (chart != null)
                exportCsvMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                    Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(chart.AllChannelsHaveTheSameSamplingRate()) +
                    Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode());
            if (chart != null)
                exportEblMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                    Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(chart.AllChannelsHaveTheSameSamplingRate()) +
                    Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode());
            if (chart != null)
                exportMdfMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                    Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(chart.AllChannelsHaveTheSameSamplingRate()) +
                    Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode());
            if (chart != null)
                export2DMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                    Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(chart.AllChannelsHaveTheSameSamplingRate()) +
                    Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode()) +
                    Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("nofloatchannel") + " : " + CheckMark(chart.NoFloatChannel());
            // The separator is shown only when sampling times are defined, that is when
            // Duration[0] is above 0.
            editSeparator.Visible = chart.Duration[0] > 0d;
            // Constant-rate conversion needs one shared sampling rate that is variable, aligned
            // times and one side.
            toConstantSamplingRateMenu.Enabled = chart.Duration[0] > 0d && chart.AllChannelsHaveTheSameSamplingRate() && chart.IsSamplingRateVariable() && chart.SamplignTimesAreAlignedCode() && chart.GetSideCount() == 1;
            toConstantSamplingRateMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " + CheckMark(chart.AllChannelsHaveTheSameSamplingRate()) +
                Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingrateisvariable") + " : " + CheckMark(chart.IsSamplingRateVariable()) +
                Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode()) +
                Environment.NewLine + "5) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("only1fileloaded") + " : " + CheckMark(chart.GetSideCount() == 1);
            // Maximum-rate conversion needs channels with different rates that are not variable,
            // aligned times and one side. Because one menu needs
            // AllChannelsHaveTheSameSamplingRate true and the other false, at most one of the two
            // conversions is enabled.
            toMaximumSamplingRateMenu.Enabled = chart.Duration[0] > 0d && !chart.AllChannelsHaveTheSameSamplingRate() && !chart.IsSamplingRateVariable() && chart.SamplignTimesAreAlignedCode() && chart.GetSideCount() == 1;
            toMaximumSamplingRateMenu.ToolTipText = "1) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " + CheckMark(chart.Duration[0] > 0d) +
                Environment.NewLine + "2) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("notallchannelshavethesamesamplingrate") + " : " + CheckMark(!chart.AllChannelsHaveTheSameSamplingRate()) +
                Environment.NewLine + "3) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingrateisnotvariable") + " : " + CheckMark(!chart.IsSamplingRateVariable()) +
                Environment.NewLine + "4) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " + CheckMark(chart.SamplignTimesAreAlignedCode()) +
                Environment.NewLine + "5) " + ElneTix.LanguageAndUIStaticClass.Tooltip_tr("only1fileloaded") + " : " + CheckMark(chart.GetSideCount() == 1);
            // Same zoom-button rule as in Chart_Zoom, applied here so the buttons are correct
            // after any menu refresh.
            previousZoomButton.Visible = chart.ZoomHandler.GetZoomCount() > 1 ? true : false;
            previousZoomButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
            zoomOutButton.Visible = chart.ZoomHandler.GetZoomCount()>1;
        }

        /// <summary>
        /// Enables the date-axis item from the chart's two durations and brings its check mark in
        /// line with the saved DateAxis value.
        /// </summary>
        private void SyncDateAxisMenu()
        {
            // Whether a date axis is allowed depends on both durations, as judged by the chart.
            dateAxisMenu.Enabled = chart.DateAxisAllowed(chart.Duration[0], chart.Duration[1]);

            // Each branch fires only when the mark disagrees with the saved value. A saved value
            // that is neither True nor False leaves the mark as it is.
            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString && !dateAxisMenu.Checked)
            {
                // Checked is changed with DateAxisMenu_Click detached, so this sync only updates
                // the mark and does not convert time offsets itself.
                dateAxisMenu.Click -= DateAxisMenu_Click;
                dateAxisMenu.Checked = true;
                dateAxisMenu.Click += DateAxisMenu_Click;
            }

            if (ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.FalseString && dateAxisMenu.Checked)
            {
                dateAxisMenu.Click -= DateAxisMenu_Click;
                dateAxisMenu.Checked = false;
                dateAxisMenu.Click += DateAxisMenu_Click;
            }
        }

        /// <summary>
        /// Reads the selected item's text as the segment count. For example, index 2 is "3", so the
        /// chart gets 3 segments and is resized to lay them out.
        /// </summary>
        private void SegmentCountCombo_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            string selectedText = segmentCountCombo.Items[segmentCountCombo.SelectedIndex].ToString();
            int segmentCount = Convert.ToInt32(selectedText);
            chart.SegmentCount = segmentCount;
            // Applies the new count without a full update; SizeChanged_Code below then lays out
            // the chart again.
            chart.SetSegmentCount_WithoutUpdate(true);

            chart.SizeChanged_Code();
        }

        /// <summary>
        /// Cancels the close while an open is running. Otherwise it closes the other forms, stops
        /// the chart and releases the sessions and the temporary files created by this run.
        /// </summary>
        private void FrmMDI_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (operationInProgress)
            {
                // Setting Cancel keeps the window open. A close started by the timer's quit path
                // is refused in the same way while the flag is set.
                e.Cancel = true;
            }
            else
            {
                // Detached first, so nothing during shutdown can run the date-axis conversion.
                dateAxisMenu.Click -= DateAxisMenu_Click;

                // The list is copied with ToList before looping, because closing a form removes it
                // from Application.OpenForms.
                if (Application.OpenForms.Count > 1)
                {
                    foreach (Form openForm in Application.OpenForms.Cast<Form>().ToList())
                    {
                        // This form is recognised by its Name and left open while every other form
                        // is closed.
                        if (openForm.Name != Name)
                        {
                            openForm.Close();
                        }
                    }
                }

                // Saves the layout and stops playback and the worker with the same 500 ms wait
                // that ClearSide uses before clearing series.
                chart.SaveAllLayoutIfChanged();
                chart.PlayTask = false;
                chart.StopWorker("FORMCLOSING");
                Application.DoEvents();
                System.Threading.Thread.Sleep(500);
                // Releases both the main and the comparison session lists. The constructor created
                // both, so neither is null here.
                ElneTix.SessionAndPartStaticClass.ClearSessions(ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main);
                ElneTix.SessionAndPartStaticClass.ClearSessions(ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare);

                // Deletes temporary files dated from this process's start time onward.
                ECTSCLibrary2.FileSystem.DeleteTemporaryFilesSinceDate(AppGlobals.ProcessStartTime);
            }
        }
        /// <summary>
        /// Attached by the designer; start-up work is done in the constructor and in
        /// PollTimer_Tick.
        /// </summary>
        private void FrmMDI_Load(object sender, System.EventArgs e)
        {
        }
        private void BlackBackgroundMenu_Click(object sender, System.EventArgs e) // Toggle colore di background
        {
            SetBlackBackground();
        }
        /// <summary>
        /// Checks black, unchecks white and saves False under WhiteBackground. The null check and
        /// the try let it run while no chart exists; errors go only to the debug output.
        /// </summary>
        private void SetBlackBackground()
        {
            blackBackgroundMenu.Checked = true;
            whiteBackgroundMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new CalneZa.JalroTec(bool.FalseString));
            try
            {
                if (chart != null) chart.SetBackgroundColor();
            }
            catch (Exception e)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(e.Message);
            }
        }
        private void WhiteBackgroundMenu_Click(object sender, System.EventArgs e) // Toggle colore di background
        {
            SetWhiteBackground();
        }
        /// <summary>
        /// Counterpart of SetBlackBackground that checks white and saves True.
        /// </summary>
        private void SetWhiteBackground()
        {
            whiteBackgroundMenu.Checked = true;
            blackBackgroundMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("WhiteBackground", new CalneZa.JalroTec(bool.TrueString));
            chart.SetBackgroundColor();
        }

        /// <summary>
        /// Gathers the title, version and four assembly attributes for the About box. An attribute
        /// is used only when exactly one instance is present; otherwise its text stays empty.
        /// </summary>
        private void AboutButton_Click(object sender, System.EventArgs e)
        {
            //Bottone About
            string aboutFile = "";
            string appTitle = "";
            string version = "";
            string company = "";
            string copyright = "";
            string description = "";
            string product = "";
            appTitle = projectLibrary.GetAppTitle(); // Application Name
            Assembly assembly = GetType().Assembly;
            // The version comes from the executing form's assembly name, not from a file
            // attribute.
            version = assembly.GetName().Version.ToString(); // Application Version
            object[] attributes = assembly.GetCustomAttributes(typeof(AssemblyCompanyAttribute), false);
            if (attributes.Length == 1)
            {
                company = ((AssemblyCompanyAttribute)attributes[0]).Company;
            }
            attributes = assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false);
            if (attributes.Length == 1)
            {
                copyright = ((AssemblyCopyrightAttribute)attributes[0]).Copyright;
            }
            attributes = assembly.GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false);
            if (attributes.Length == 1)
            {
                description = ((AssemblyDescriptionAttribute)attributes[0]).Description;
            }
            attributes = assembly.GetCustomAttributes(typeof(AssemblyProductAttribute), false);
            if (attributes.Length == 1)
            {
                product = ((AssemblyProductAttribute)attributes[0]).Product;
            }

            // The about file name passed here is always the empty string.
            CalneZa.AboutBox aboutBox = new CalneZa.AboutBox(aboutFile,
                                                                                          appTitle,
                                                                                          version,
                                                                                          company,
                                                                                          copyright,
                                                                                          description,
                                                                                          product,
                                                                                          true);
            // Shown modally with AppGlobals.MainForm as its owner.
            aboutBox.ShowDialog(AppGlobals.MainForm);
        }

        /// <summary>
        /// Replaces designer captions with translated texts looked up by key. It is called once in
        /// the constructor before the chart exists. Items not listed here, such as the cursor and
        /// width numbers, keep their designer text.
        /// </summary>
        private void LocalizeMenus()
        {
            // Linea singola file
            fileMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("File");
            openQuickMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open_Q");
            openQuickSelectChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open_Q_ChannelSelection");
            openMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Open"); // "&Apri..."
            editSeparator.Text = ElneTix.LanguageAndUIStaticClass.Tr("ManageSeries");
            manageChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ManageSeries");
            toConstantSamplingRateMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("To_Constant_SR");
            toMaximumSamplingRateMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("To_Maximum_SR");
            openCompareQuickMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare_Q");
            openCompareQuickSelectChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare_Q_ChannelSelection");
            openCompareMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OpenCompare"); // "apri comparazione"
            closeCompareMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CloseCompare"); // "chiudi comparazione"
            aboutButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("About");
            printMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Print");
            exportMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Export");
            exportChartingLibraryMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportTC");
            exportImageMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportImage");
            exportCsvMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportCSV"); // "esporta in .CSV"
            exportEblMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportEBL"); // "esporta in .EBL" 
            exportMdfMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExportMDF");// "esporta in .MDF"
            export2DMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Export2D");
            exitMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Exit"); // "E&sci"

            // Gestione canale
            channelMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Channels");
            hideAllMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Hide_all"); // "nascondi tutti"
            showAllMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Show_all"); // "mostra tutti"

            // Zoom precedente
            previousZoomButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom");

            // Zoom Out
            zoomOutButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("ZoomOut");

            // Linea singola edit
            cursorWidthMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CursorWidth");

            // The Edit caption is translated here; Chart_Zoom and UpdateMenuState later replace
            // the previous zoom caption with one that includes the count.
            editMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Edit");
            offsetMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Offset"); // Offset Menu
            offsetValueMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OffsetValue");
            offsetBetween2XValuesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("OffsetBetween2XValues");
            compactChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Compact"); // "compatta elenco canali"
            expandChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Expand"); // "espandi elenco canali"
            compactDetailsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CompactDetails"); // "compatta dettagli canali"
            expandDetailsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ExpandDetails"); // "espandi dettagli canali"

            // Singolo sfondo (Misure generali)
            backgroundColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BackgroundColor"); // "colore di sfondo"
            blackBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BlackBackground"); // "sfondo &Nero"
            whiteBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("WhiteBackground"); // "sfondo &Bianco"

            // Linea singola
            axesGridMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AxesGridManagement"); // "gestione griglia assi"
            showXAxisGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowTheXAxisGrid"); // "Visualizza la griglia dell'asse delle &X"
            showYAxesGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowTheYAxesGrid"); // "Visualizza la griglia degli assi delle &Y"
            axesGridLinesColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("SetAxisGridColour");

            // Gestione canale, combinato
            layoutListManagementMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalogManagement"); // "gestione catalogo layout"
            fileBasedLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalog_File"); // "catalogo layout &File"
            commonLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutCatalog_Common"); // "catalogo layout &Comune"

            // Segment Count
            segmentCountMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("SegmentCount");

            // Cursors
            cursorsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Cursors");

            // Events
            eventsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Events");
            eventLineWidthMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLineWidth");
            eventLinePatternMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern");
            eventLineColorMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLineColor");
            showEventOffsetMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowEventOffset");
            showEventIndexMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ShowEventIndex");

            eventSolidLineMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Solid");
            eventDashLineMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Dash");
            eventDashDotLineMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_DashDot");
            eventDotLineMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_Dot");
            eventSmallDotLineMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("EventLinePattern_SmallDot");
            bandsVisibilityMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("BandVisibility");

            // Play/Pause
            playButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");

            optionsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("Options");
            chartToolTipMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ChartToolTip");
            valuesOnBalloonMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CurrentValuesOnBalloon");
            fontSizeMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("FontSizeInPercentage");
            autoSplitPositionMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AutoSplitPosition");
            valuesOnChartBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CurrentValuesOnChartBackground");
            applySavedChannelPropertiesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ApplySavedChannelProperties");
            clearHistoryMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("ClearChannelPropertiesHistory");
            userInteractionMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("UserInteractionWhileOpeningFiles");
            deleteDuplicateChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AutomaticallyDeleteDuplicateChannels");
            askShowDuplicateChannelsMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AskTheUserWhetherToShowDuplicateChannels");
            dateAxisMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("DateAxis");
            fastestParserMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("UseTheFastestParserDependingOnMDFVersion");
            compatibleParserMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("AlwaysUseTheParserCompatibleWithTheLargestSeOfMDFVersions");
            csvHeaderMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderField");
            csvHeaderDisplayNameMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderFieldIsDisplayName");
            csvHeaderFactoryNameMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVHeaderFieldIsFactoryName");
            csvExtendedPropertiesMenu.Text = ElneTix.LanguageAndUIStaticClass.Tr("CSVExtendedChannelProperties");
        }

        /// <summary>
        /// Asks a Yes/No question identified by message number 9. Only Yes starts the conversion,
        /// and menus are refreshed only when the chart reports success.
        /// </summary>
        private void ToConstantSamplingRateMenu_Click(object sender, System.EventArgs e)
        {
            string[] messageArguments = null;
            MsgBoxResult answer = ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(AppGlobals.MainForm,
                                                                                                                MsgBoxStyle.YesNo, 9, messageArguments);
            if (answer == MsgBoxResult.Yes)
            {
                if (chart.ConvertToConstantSamplingRate())
                {
                    UpdateMenuState();
                }
            }
        }
        /// <summary>
        /// Marker used in the checklist tooltips: V for a condition that holds, X for one that does
        /// not.
        /// </summary>
        private string CheckMark(bool condition)
        {
            if (condition)
                return "V";
            else
                return "X";
        }
        private void ExpandChannelsMenu_Click(object sender, System.EventArgs e)
        {
            ExpandChannels();
        }

        private void CompactChannelsMenu_Click(object sender, System.EventArgs e)
        {
            CompactChannels();
        }
        /// <summary>
        /// Sets both marks itself instead of waiting for Chart_CompactExpandChannels, then asks the
        /// chart to compact its channel list.
        /// </summary>
        private void CompactChannels()
        {
            expandChannelsMenu.Checked = false;
            compactChannelsMenu.Checked = true;
            chart.CompattaCanali();
        }
        private void ExpandChannels()
        {
            expandChannelsMenu.Checked = true;
            compactChannelsMenu.Checked = false;
            chart.EspandiCanali();
        }
        /// <summary>
        /// Drops the comparison file, then reapplies all settings and syncs the date axis, because
        /// the side count and durations change.
        /// </summary>
        private void CloseCompareMenu_Click(object sender, System.EventArgs e)
        {
            chart.CloseComparisonFile();

            ApplySettingsToChart();
            SyncDateAxisMenu();
        }
        /// <summary>
        /// Same full view as Ctrl+O, covering both sides when two are loaded.
        /// </summary>
        private void ZoomOutButton_Click(object sender, System.EventArgs e)
        {
            chart.ResetFullView(chart.GetSideCount() == 2);
        }
        private void PreviousZoomButton_Click(object sender, System.EventArgs e)
        {
            PreviousZoom();
        }

        /// <summary>
        /// Steps back one zoom. For example, with a count of 3, RemoveLastZoom returns the range to
        /// show, the count drops to 2, and the button stays visible labelled with (1). With a count
        /// of 1 nothing happens.
        /// </summary>
        private void PreviousZoom()
        {
            if (chart.ZoomHandler.GetZoomCount() > 1)
            {
                double xMin = 0d;
                double xMax = 0d;
                // xMin and xMax start at 0 and are filled through ref with the range to restore.
                chart.ZoomHandler.RemoveLastZoom(ref xMin, ref xMax);
                chart.PerformProgrammaticMainChartXRange(xMin, xMax);
                previousZoomButton.Visible = chart.ZoomHandler.GetZoomCount() > 1 ? true : false;
                previousZoomButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("PreviousZoom") + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
                zoomOutButton.Visible = chart.ZoomHandler.GetZoomCount()>1;
            }
        }
        /// <summary>
        /// KeyPreview is set in InitializeComponent, so these shortcuts reach the form even when a
        /// child control has focus. Only F3 works without Ctrl.
        /// </summary>
        private void FrmMDI_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.P:
                    {
                        // <ctrl> + P
                        if (e.Control)
                        {
                            // zoom precedente
                            PreviousZoom();
                        }

                        break;
                    }

                case Keys.O:
                    {
                        // <ctrl> + O
                        if (e.Control)
                        {
                            // full zoom
                            chart.ResetFullView(chart.GetSideCount() == 2);
                        }

                        break;
                    }

                // Ctrl+R toggles only between exactly 1 and 2 cursors and saves the choice through
                // the Set methods.
                case Keys.R:
                    {
                        // <ctrl> + R
                        if (e.Control)
                        {
                            // toggle between one and two cursors
                            if (chart.GetCursorsCount() == 1)
                                SetTwoCursors();
                            else if (chart.GetCursorsCount() == 2)
                                SetOneCursor();
                        }

                        break;
                    }

                case Keys.V:
                    {
                        // <ctrl> + V
                        if (e.Control)
                        {
                            // change visibilty of channels
                            chart.ChangeVisibilityOfSelectedChannels();
                        }

                        break;
                    }

                // F3 starts the chart's text search, with no modifier check.
                case Keys.F3:
                    {
                        // <F3>
                        // find in text
                        chart.CercaTesto();
                        break;
                    }

                // Ctrl with 1 to 5, on the top row or the keypad, moves the selected channels to
                // that segment. This is the same range the segment combo offers.
                case Keys.D1:
                case Keys.NumPad1:
                    {
                        // <ctrl> + 1
                        if (e.Control)
                            chart.MoveSelectedChannelsToSegment(1);

                        break;
                    }

                case Keys.D2:
                case Keys.NumPad2:
                    {
                        // <ctrl> + 2
                        if (e.Control)
                            chart.MoveSelectedChannelsToSegment(2);

                        break;
                    }

                case Keys.D3:
                case Keys.NumPad3:
                    {
                        // <ctrl> + 3
                        if (e.Control)
                            chart.MoveSelectedChannelsToSegment(3);

                        break;
                    }

                case Keys.D4:
                case Keys.NumPad4:
                    {
                        // <ctrl> + 4
                        if (e.Control)
                            chart.MoveSelectedChannelsToSegment(4);

                        break;
                    }

                case Keys.D5:
                case Keys.NumPad5:
                    {
                        // <ctrl> + 5
                        if (e.Control)
                            chart.MoveSelectedChannelsToSegment(5);

                        break;
                    }
            }
        }
        private void Cursor1Menu_Click(object sender, System.EventArgs e)
        {
            SetOneCursor();
        }

        /// <summary>
        /// Also disables the two-cursor offset and saves 1 as Cursorcount, so the next
        /// ApplySettingsToChart keeps one cursor.
        /// </summary>
        private void SetOneCursor()
        {
            // Show 1 cursor
            cursor2Menu.Checked = false;
            cursor1Menu.Checked = true;
            chart.SetCursorsCount(1);
            offsetBetween2XValuesMenu.Enabled = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new CalneZa.JalroTec(1));
        }
        private void Cursor2Menu_Click(object sender, System.EventArgs e)
        {
            SetTwoCursors();
        }

        /// <summary>
        /// Mirror of SetOneCursor that enables the offset between two X values and saves 2.
        /// </summary>
        private void SetTwoCursors()
        {
            cursor1Menu.Checked = false;
            cursor2Menu.Checked = true;
            chart.SetCursorsCount(2);
            offsetBetween2XValuesMenu.Enabled = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new CalneZa.JalroTec(2));
        }
        /// <summary>
        /// Print and the export handlers below only forward to the chart. UpdateMenuState decides
        /// when they are enabled.
        /// </summary>
        private void PrintMenu_Click(object sender, System.EventArgs e)
        {
            chart.PrintChart();
        }
        private void ExportEblMenu_Click(object sender, System.EventArgs e)
        {
            chart.ExportToEBLfile();
        }

        private void ExportMdfMenu_Click(object sender, System.EventArgs e)
        {
            chart.ExportToMDFFile("", false);
        }

        /// <summary>
        /// The CSV export receives the current date-axis state, so times are written the way the
        /// axis shows them.
        /// </summary>
        private void ExportCsvMenu_Click(object sender, System.EventArgs e)
        {
            // Export to CSV
            chart.ExportToCSVFile(dateAxisMenu.Checked, "", false);
        }
        private void Export2DMenu_Click(object sender, System.EventArgs e)
        {
            // Export to 2D
            chart.ExportTo2DFormat();
        }
        /// <summary>
        /// Applies an offset to the comparison data; the menu is enabled only with two sides.
        /// </summary>
        private void OffsetValueMenu_Click(object sender, System.EventArgs e)
        {
            // Offset With Value
            chart.OffsetComparedData();
        }
        private void OffsetBetween2XValuesMenu_Click(object sender, System.EventArgs e)
        {
            // Offset between 2 cursors
            chart.OffsetBetween2XValue();
        }
        private void ExportImageMenu_Click(object sender, System.EventArgs e)
        {
            // Esporta Immagine
            chart.ExportImage();
        }
        /// <summary>
        /// Only records that a paint happened; the deferred maximize in PollTimer_Tick waits for
        /// this.
        /// </summary>
        private void FrmMDI_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            formPainted = true;
        }

        /// <summary>
        /// Runs every 250 ms and acts on flags set by WndProc and the constructor, in this order:
        /// notify, quit, language, window state. When no window-state message is pending, it
        /// instead handles the deferred first open and the one-time maximize.
        /// </summary>
        private void PollTimer_Tick(object sender, System.EventArgs e)
        {
            // Notify the main menu once a notification has been requested
            switch (ProjectLibrary.extern_pending_notify_flag)
            {
                // Only the value 2 triggers a notification. After sending, the flag moves to 3, so
                // the notification is sent once.
                case 2:
                    {
                        NotifyMainMenu(1);
                        ProjectLibrary.extern_pending_notify_flag = 3;

                        break;
                    }
            }

            // Observe if the main menu is asking to Quit
            if (ProjectLibrary.extern_pending_quit)
            {
                // Quits only when this is the only open form. With dialogs or other forms open,
                // the flag stays set and is checked again on the next tick.
                if (Application.OpenForms.Count == 1)
                {
                    pollTimer.Enabled = false;
                    // If Close throws, the timer is turned back on so a later tick tries again;
                    // the return skips the rest of the tick either way.
                    try
                    {
                        Close();
                    }
                    catch
                    {
                        pollTimer.Enabled = true;
                    }

                    return;
                }
            }

            // The language flag is only cleared; this tick does nothing else for it.
            if (ProjectLibrary.extern_pending_lang)
            {
                // do nothing
                ProjectLibrary.extern_pending_lang = false;
            }

            // A window-state message is consumed once. The change is applied only when it moves
            // into or out of the minimized state, and only when this is the only open form.
            if (ProjectLibrary.extern_pending_windowstate_received)
            {
                ProjectLibrary.extern_pending_windowstate_received = false;
                if (Application.OpenForms.Count == 1)
                {
                    try
                    {
                        // Only changes that involve minimizing apply. A Minimized form told Normal
                        // is restored and a Normal form told Minimized is minimized, but a Normal
                        // form told Maximized is left as it is.
                        if ((WindowState == FormWindowState.Minimized
                             && CalneZa.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val) != FormWindowState.Minimized)
                            || (WindowState != FormWindowState.Minimized
                                && CalneZa.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val)
                                    == FormWindowState.Minimized))
                        {
                            WindowState = CalneZa.ProcessAndWindowModule.NumeroInWindowState((short)ProjectLibrary.extern_pending_windowstate_val);
                        }
                    }
                    catch
                    {
                    }
                }
            }
            else
            {
                // The deferred open waits until the form is visible, not minimized and has a
                // chart, so the loader's prompts appear over a shown window.
                if (pendingInitialOpen) // initial condition
                {
                    if (Visible)
                    {
                        // flag that the form is visible
                        if (WindowState != FormWindowState.Minimized)
                        {
                            if (chart != null)
                            {
                                // Cleared before the open starts, so a later tick cannot start a
                                // second open even if this one shows dialogs for a long time.
                                pendingInitialOpen = false;
                                string openMessage;
                                // Uses the same channel-selection open as the constructor path,
                                // with an empty path given to the loader.
                                OpenMainFile("", true, out _, out openMessage);
                                chart.SetSplitter();
                                initialFileOpened = true;
                                // Both branches request the maximize that follows once the form
                                // has painted.
                                if (CalneZa.ProcessAndWindowModule.MainManuModuleIsNOTRunning())
                                {
                                    maximizePending = true;
                                }
                                else
                                {
                                    maximizePending = true;
                                }
                            }
                        }
                    }
                }

                // Maximizing takes place when the form has been shown and painted for the first time,
                // i.e. the curves have been displayed.
                // It cannot be maximized earlier while the form is still small, otherwise
                // the chart is messy.
                if (maximizePending && formPainted && initialFileOpened)
                {
                    // Cleared before the attempt, so a failing maximize is not retried; any
                    // exception is ignored.
                    maximizePending = false;
                    try
                    {
                        // Maximizes on the screen that currently holds the form, which may not be
                        // the primary screen.
                        Screen currentScreen = Screen.FromControl(this);
                        CalneZa.FormAndControlModule.maximizeForm(currentScreen, this);
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Finds the receiving window by its name. Only when a non-zero handle is found does it
        /// send WM_ECTDN_NOTIFY with 7 and the given value; any exception is swallowed so the timer
        /// keeps running.
        /// </summary>
        private void NotifyMainMenu(int value)
        {
            try
            {
                IntPtr mainMenuHandle = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(null,
                                                                                                                "ELVENO_ECTDN_MAINMENU_MSG_MANAGER");
                if (mainMenuHandle.ToInt32() != 0)
                {
                    CalneZa.MessageModule.SuperSendMessage(mainMenuHandle, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, 7, value);
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Opens the chart's channel management for the loaded file.
        /// </summary>
        private void ManageChannelsMenu_Click(object sender, System.EventArgs e)
        {
            chart.ManageFileChannels();
        }
        private void ExpandDetailsMenu_Click(object sender, System.EventArgs e)
        {
            ExpandDetails();
        }
        private void CompactDetailsMenu_Click(object sender, System.EventArgs e)
        {
            CompactDetails();
        }
        /// <summary>
        /// Like CompactChannels, it sets both marks directly, then compacts the chart's details
        /// panel.
        /// </summary>
        private void CompactDetails()
        {
            expandDetailsMenu.Checked = false;
            compactDetailsMenu.Checked = true;
            chart.CompattaDettagli();
        }
        private void ExpandDetails()
        {
            expandDetailsMenu.Checked = true;
            compactDetailsMenu.Checked = false;
            chart.EspandiDettagli();
        }

        /// <summary>
        /// The three width handlers check their own item, save the width and rebuild the current
        /// cursors at once. These items have no CheckOnClick, so the marks are set in code.
        /// </summary>
        private void CursorWidth1Menu_Click(object sender, System.EventArgs e)
        {
            cursorWidth3Menu.Checked = false;
            cursorWidth5Menu.Checked = false;
            cursorWidth1Menu.Checked = true;
            cursorWidth = 1;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new CalneZa.JalroTec(cursorWidth));
            // Applica larghezza ai cursori correnti
            chart.RigeneraCursori(cursorWidth);
        }
        private void CursorWidth3Menu_Click(object sender, System.EventArgs e)
        {
            cursorWidth5Menu.Checked = false;
            cursorWidth1Menu.Checked = false;
            cursorWidth3Menu.Checked = true;
            cursorWidth = 3;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new CalneZa.JalroTec(cursorWidth));
            // Applica larghezza ai cursori correnti
            chart.RigeneraCursori(cursorWidth);
        }
        private void CursorWidth5Menu_Click(object sender, System.EventArgs e)
        {
            cursorWidth1Menu.Checked = false;
            cursorWidth3Menu.Checked = false;
            cursorWidth5Menu.Checked = true;
            cursorWidth = 5;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new CalneZa.JalroTec(cursorWidth));
            // Applica larghezza ai cursori correnti
            chart.RigeneraCursori(cursorWidth);
        }
        /// <summary>
        /// The item has CheckOnClick, so Checked has already been toggled when Click runs, and the
        /// handler reads the new state from it.
        /// </summary>
        private void ChartToolTipMenu_Click(object sender, System.EventArgs e)
        {
            // Toggle visibilita' nomi canale
            // With them more life on the chart whereas without them a better navigation
            // with the mouse over
            if (chartToolTipMenu.Checked)
            {
                chartToolTips = true;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.TrueString));
            }
            else
            {
                chartToolTips = false;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.FalseString));
            }
            chart.SetToolTips(chartToolTips);
        }
        /// <summary>
        /// Same as the quick open, but with the channel-selection step.
        /// </summary>
        private void OpenQuickSelectChannelsMenu_Click(object sender, System.EventArgs e)
        {
            ClearSide(ElneTix.CommonEnums.SIDE.MAIN);
            OpenMainFile("", true, out _, out string openMessage);
            chart.SetSplitter();
        }
        private void OpenCompareQuickSelectChannelsMenu_Click(object sender, System.EventArgs e)
        {
            OpenCompareFile(true);
        }
        private void OpenCompareQuickMenu_Click(object sender, System.EventArgs e)
        {
            OpenCompareFile(false);
        }
        /// <summary>
        /// Loads a second file into the comparison side without rebuilding the chart, then sets the
        /// side count to 2 and reapplies settings. It uses the same busy flag and timer handling as
        /// OpenMainFile.
        /// </summary>
        private void OpenCompareFile(bool selectChannels)
        {
            // Side index 1 is the comparison side.
            int side = 1;
            operationInProgress = true;
            pollTimer.Enabled = false;
            // Called after the busy flag is set. For the comparison side ClearSide only clears
            // that side's series and keeps the current chart.
            ClearSide(ElneTix.CommonEnums.SIDE.COMPARE);
            bool interactive = true;
            string filePath = "";
            List<ElneTix.SessionClass> Sessioni_Apertura = new List<ElneTix.SessionClass>();

            #region ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts
            // The result code and message are discarded here, unlike the main open, which passes
            // them to its caller.
            if (ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(this,
                                                                                     progressBar,
                                                                                     interactive,
                                                                                     side,
                                                                                     ref filePath,
                                                                                     ref Sessioni_Apertura,
                                                                                     out _,
                                                                                     out _))
            {
                int sessionIndex = 0;
                int partIndex = 0;

                if (ElneTix.SessionAndPartStaticClass.SelectSessionAndPart(this, interactive, Sessioni_Apertura,
                                                                                      ref sessionIndex,
                                                                                      ref partIndex))
                {
                    // Vuol dire che l'utente ha fatto una scelta
                    ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare = Sessioni_Apertura;
                    ElneTix.SessionAndPartStaticClass.Parte_Compare = Sessioni_Apertura[sessionIndex].parti[partIndex];
                    Cursor.Current = Cursors.WaitCursor;

                    if (chart.LoadPartData(this, ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Compare[sessionIndex], sessionIndex,
                                                 ElneTix.SessionAndPartStaticClass.Parte_Compare, partIndex, ElneTix.CommonEnums.SIDE.COMPARE, selectChannels))
                    {
                        // The series grid is updated before the side count changes, so the new
                        // channels are listed before settings are reapplied.
                        chart.UpdateSeriesDataGrid(true);
                        // Makes the chart count two sides, which enables the offset and
                        // close-comparison menus in UpdateMenuState.
                        if (chart.GetSideCount() < 2)
                            chart.SetSideCount(2);
                        ApplySettingsToChart();
                        SyncDateAxisMenu();
                    }

                    // Reset only inside the selection branch, because the wait cursor is set only
                    // there.
                    Cursor.Current = Cursors.Default;
                }
            }
            #endregion

            // As in OpenMainFile, visibility and the view reset run whatever the outcome, and both
            // sides are reset when two are loaded.
            chart.Visible = chart.GetSeriesCount() > 0;
            chart.ResetFullView(chart.GetSideCount() == 2);
            pollTimer.Enabled = true;
            operationInProgress = false;
        }
        /// <summary>
        /// Toggles the field rather than reading Checked. CheckOnClick flips the item at the same
        /// time, so the two stay equal as long as ApplySettingsToChart set them together.
        /// </summary>
        private void ValuesOnChartBackgroundMenu_Click(object sender, System.EventArgs e)
        {
            currentValuesOnChartBackground = !currentValuesOnChartBackground;
            if (currentValuesOnChartBackground)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new CalneZa.JalroTec(bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new CalneZa.JalroTec(bool.FalseString));

            chart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);
        }
        /// <summary>
        /// Same toggle pattern for showing current values in the balloon.
        /// </summary>
        private void ValuesOnBalloonMenu_Click(object sender, System.EventArgs e)
        {
            currentValuesOnBalloon = !currentValuesOnBalloon;
            if (currentValuesOnBalloon)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new CalneZa.JalroTec(bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new CalneZa.JalroTec(bool.FalseString));

            chart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);
        }
        /// <summary>
        /// The clicked item is checked by CheckOnClick and the handler unchecks the other four. It
        /// then saves the pattern name read by ApplySettingsToChart and rebuilds the event lines.
        /// </summary>
        private void EventSolidLineMenu_Click(object sender, System.EventArgs e)
        {
            eventDashLineMenu.Checked = false;
            eventDashDotLineMenu.Checked = false;
            eventDotLineMenu.Checked = false;
            eventSmallDotLineMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new CalneZa.JalroTec("Solid"));
            chart.EventLinePattern = LinePattern.Solid;
            chart.RegenEvents();
        }
        private void EventDashLineMenu_Click(object sender, System.EventArgs e)
        {
            eventSolidLineMenu.Checked = false;
            eventDashDotLineMenu.Checked = false;
            eventDotLineMenu.Checked = false;
            eventSmallDotLineMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new CalneZa.JalroTec("Dash"));
            chart.EventLinePattern = LinePattern.Dash;
            chart.RegenEvents();
        }
        private void EventDashDotLineMenu_Click(object sender, System.EventArgs e)
        {
            eventSolidLineMenu.Checked = false;
            eventDashLineMenu.Checked = false;
            eventDotLineMenu.Checked = false;
            eventSmallDotLineMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new CalneZa.JalroTec("DashDot"));
            chart.EventLinePattern = LinePattern.DashDot;
            chart.RegenEvents();
        }
        private void EventDotLineMenu_Click(object sender, System.EventArgs e)
        {
            eventSolidLineMenu.Checked = false;
            eventDashLineMenu.Checked = false;
            eventDashDotLineMenu.Checked = false;
            eventSmallDotLineMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new CalneZa.JalroTec("Dot"));
            chart.EventLinePattern = LinePattern.Dot;
            chart.RegenEvents();
        }

        private void EventSmallDotLineMenu_Click(object sender, System.EventArgs e)
        {
            eventSolidLineMenu.Checked = false;
            eventDashLineMenu.Checked = false;
            eventDashDotLineMenu.Checked = false;
            eventDotLineMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLinePattern", new CalneZa.JalroTec("SmallDot"));
            chart.EventLinePattern = LinePattern.SmallDot;
            chart.RegenEvents();
        }

        /// <summary>
        /// The width handlers follow the same pattern: CheckOnClick marks the clicked item, the
        /// code unchecks the other two, saves the width as text, and rebuilds the event lines.
        /// </summary>
        private void EventWidth1Menu_Click(object sender, System.EventArgs e)
        {
            eventLineWidth = 1;
            eventWidth3Menu.Checked = false;
            eventWidth5Menu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new CalneZa.JalroTec(eventLineWidth.ToString()));
            chart.eventLineWidth = eventLineWidth;
            chart.RegenEvents();
        }
        private void EventWidth3Menu_Click(object sender, System.EventArgs e)
        {
            eventWidth1Menu.Checked = false;
            eventLineWidth = 3;
            eventWidth5Menu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new CalneZa.JalroTec(eventLineWidth.ToString()));
            chart.eventLineWidth = eventLineWidth;
            chart.RegenEvents();
        }
        private void EventWidth5Menu_Click(object sender, System.EventArgs e)
        {
            eventWidth1Menu.Checked = false;
            eventWidth3Menu.Checked = false;
            eventLineWidth = 5;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineWidth", new CalneZa.JalroTec(eventLineWidth.ToString()));
            chart.eventLineWidth = eventLineWidth;
            chart.RegenEvents();
        }
        /// <summary>
        /// Toggles the field, saves it as True or False, and rebuilds the event annotations with or
        /// without the offset.
        /// </summary>
        private void ShowEventOffsetMenu_Click(object sender, System.EventArgs e)
        {
            eventOffsetOnAnnotation = !eventOffsetOnAnnotation;
            string settingValue;
            if (eventOffsetOnAnnotation)
                settingValue = bool.TrueString;
            else
                settingValue = bool.FalseString;

            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventOffsetOnAnnotation", new CalneZa.JalroTec(settingValue));
            chart.EventOffsetOnAnnotation = eventOffsetOnAnnotation;
            chart.RegenEvents();
        }

        /// <summary>
        /// Same toggle for showing the event index in the annotations.
        /// </summary>
        private void ShowEventIndexMenu_Click(object sender, System.EventArgs e)
        {
            eventIndexOnAnnotation = !eventIndexOnAnnotation;
            string settingValue;
            if (eventIndexOnAnnotation)
                settingValue = bool.TrueString;
            else
                settingValue = bool.FalseString;

            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventIndexOnAnnotation", new CalneZa.JalroTec(settingValue));
            chart.EventIndexOnAnnotation = eventIndexOnAnnotation;
            chart.RegenEvents();
        }
        /// <summary>
        /// The dialog result is not checked. When the dialog is cancelled its Color keeps the
        /// preset current color, so the same value is saved and applied again.
        /// </summary>
        private void EventLineColorMenu_Click(object sender, System.EventArgs e)
        {
            ColorDialog colorDialog = new ColorDialog()
            {
                Color = eventLineColor
            };
            colorDialog.ShowDialog(AppGlobals.MainForm);
            eventLineColor = colorDialog.Color;
            string oleColor = ColorTranslator.ToOle(eventLineColor).ToString();
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("EventLineColor", new CalneZa.JalroTec(oleColor));
            chart.EventLineColor = eventLineColor;
            chart.RegenEvents();
        }

        /// <summary>
        /// PlayTask is the single source of truth. The button only mirrors it, and
        /// Chart_PlayStopped resets the button when the chart ends playback itself.
        /// </summary>
        private void PlayButton_Click(object sender, System.EventArgs e)
        {
            if (!chart.PlayTask)
            {
                playButton.Image = WelneRex.Properties.Resources.pause_16;
                playButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Pause");
                chart.PlayTask = true;
            }
            else
            {
                chart.PlayTask = false;
                playButton.Image = WelneRex.Properties.Resources.play_16;
                playButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Play");
            }
        }
        /// <summary>
        /// Toggles the field in step with the CheckOnClick item, saves it and applies it to the
        /// chart.
        /// </summary>
        private void AutoSplitPositionMenu_Click(object sender, System.EventArgs e)
        {
            autoSplitPosition = !autoSplitPosition;
            if (autoSplitPosition)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new CalneZa.JalroTec(bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new CalneZa.JalroTec(bool.FalseString));

            chart.SetAutoSplitPosition(autoSplitPosition);
        }
        private void ApplySavedChannelPropertiesMenu_Click(object sender, System.EventArgs e)
        {
            applySavedChannelProperties = !applySavedChannelProperties;
            if (applySavedChannelProperties)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new CalneZa.JalroTec(bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new CalneZa.JalroTec(bool.FalseString));

            chart.SetApplySavedChannelProperties(applySavedChannelProperties);
        }
        /// <summary>
        /// Passes the request straight to the chart, which clears its channel properties history.
        /// </summary>
        private void ClearHistoryMenu_Click(object sender, System.EventArgs e)
        {
            chart.ClearChannelHistoy();
        }

        /// <summary>
        /// This item has no CheckOnClick, so the handler flips the field and sets Checked itself
        /// after saving.
        /// </summary>
        private void DeleteDuplicateChannelsMenu_Click(object sender, System.EventArgs e)
        {
            deleteDuplicateChannels = !deleteDuplicateChannels;
            if (deleteDuplicateChannels)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutomaticallyDeleteDuplicateChannels",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutomaticallyDeleteDuplicateChannels",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.FalseString));

            deleteDuplicateChannelsMenu.Checked = deleteDuplicateChannels;
        }
        private void AskShowDuplicateChannelsMenu_Click(object sender, System.EventArgs e)
        {
            askShowDuplicateChannels = !askShowDuplicateChannels;
            if (askShowDuplicateChannels)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels",
                                                                                                        new CalneZa.JalroTec(
                                                                                                            bool.FalseString));

            askShowDuplicateChannelsMenu.Checked = askShowDuplicateChannels;
        }
        /// <summary>
        /// Layout list choice is only saved and shown here. The chart reads the CommonLayout
        /// setting by name.
        /// </summary>
        private void FileBasedLayoutListMenu_Click(object sender, System.EventArgs e)
        {
            UseFileBasedLayoutList();
        }
        private void UseFileBasedLayoutList()
        {
            fileBasedLayoutListMenu.Checked = true;
            commonLayoutListMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new CalneZa.JalroTec(bool.FalseString));
        }

        private void CommonLayoutListMenu_Click(object sender, System.EventArgs e)
        {
            UseCommonLayoutList();
        }
        private void UseCommonLayoutList()
        {
            fileBasedLayoutListMenu.Checked = false;
            commonLayoutListMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonLayout", new CalneZa.JalroTec(bool.TrueString));
        }

        /// <summary>
        /// Toggles X grid visibility, saves it and rebuilds only the X grid lines.
        /// </summary>
        private void ShowXAxisGridLinesMenu_Click(object sender, System.EventArgs e)
        {
            showXAxisGridLines = !showXAxisGridLines;
            string settingValue;
            if (showXAxisGridLines)
                settingValue = bool.TrueString;
            else
                settingValue = bool.FalseString;

            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowXAxisGridLines", new CalneZa.JalroTec(settingValue));
            chart.ShowXAxisGridLines = showXAxisGridLines;
            chart.RegenXAxisGridLines();
        }
        private void ShowYAxesGridLinesMenu_Click(object sender, System.EventArgs e)
        {
            showYAxesGridLines = !showYAxesGridLines;
            string settingValue;
            if (showYAxesGridLines)
                settingValue = bool.TrueString;
            else
                settingValue = bool.FalseString;

            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowYAxesGridLines", new CalneZa.JalroTec(settingValue));
            chart.ShowYAxesGridLines = showYAxesGridLines;
            chart.RegenYAxesGridLines();
        }
        /// <summary>
        /// As with the event color, a cancelled dialog keeps the current color and saves it again.
        /// Both grid sets are rebuilt because the color is shared.
        /// </summary>
        private void AxesGridLinesColorMenu_Click(object sender, System.EventArgs e)
        {
            ColorDialog colorDialog = new ColorDialog()
            {
                Color = axisGridLineColor
            };
            colorDialog.ShowDialog(AppGlobals.MainForm);
            axisGridLineColor = colorDialog.Color;
            string oleColor = ColorTranslator.ToOle(axisGridLineColor).ToString();
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AxisGridLineColor", new CalneZa.JalroTec(oleColor));
            chart.AxisGridLineColor = axisGridLineColor;
            chart.RegenXAxisGridLines();
            chart.RegenYAxesGridLines();
        }
        /// <summary>
        /// Asks a Yes/No question identified by message number 70, and refreshes menus only after a
        /// successful conversion.
        /// </summary>
        private void ToMaximumSamplingRateMenu_Click(object sender, System.EventArgs e)
        {
            string[] messageArguments = null;
            MsgBoxResult answer = ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(AppGlobals.MainForm,
                                                                                                                MsgBoxStyle.YesNo, 70, messageArguments);

            if (answer == MsgBoxResult.Yes)
            {
                if (chart.ConvertToMaximumFrequency())
                {
                    UpdateMenuState();
                }
            }
        }
        /// <summary>
        /// CheckOnClick has already flipped the mark, so Checked is the new choice. Choosing the
        /// date axis converts every part's time offset from seconds to dates, and clearing it
        /// converts them back.
        /// </summary>
        private void DateAxisMenu_Click(object sender, System.EventArgs e)
        {
            if (dateAxisMenu.Checked)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new CalneZa.JalroTec(bool.TrueString));
                chart.OffsetTimeFromSecondsToDateForAllParts();
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new CalneZa.JalroTec(bool.FalseString));
                chart.OffsetTimeFromDateToSecondsForAllParts();
            }
        }

        /// <summary>
        /// Runs on every change of Checked, including the assignment in ApplySettingsToChart, so it
        /// saves and applies the value in both cases.
        /// </summary>
        private void BandsVisibilityMenu_CheckedChanged(object sender, System.EventArgs e)
        {
            showMarkerBands = bandsVisibilityMenu.Checked;
            if (showMarkerBands)
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowMarkerBands", new CalneZa.JalroTec(bool.TrueString));
            else
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ShowMarkerBands", new CalneZa.JalroTec(bool.FalseString));

            chart.ShowMarkerBands = showMarkerBands;
        }
        private void FastestParserMenu_Click(object sender, System.EventArgs e)
        {
            SetBalancedParser();
        }

        /// <summary>
        /// Sets the balanced flag to true, checks the fastest-parser item and saves True under
        /// BalancedMDFParser.
        /// </summary>
        private void SetBalancedParser()
        {
            balancedMdfParser = true;
            fastestParserMenu.Checked = true;
            compatibleParserMenu.Checked = false;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("BalancedMDFParser", new CalneZa.JalroTec(bool.TrueString));
        }
        private void CompatibleParserMenu_Click(object sender, System.EventArgs e)
        {
            SetCompatibleParser();
        }
        private void SetCompatibleParser()
        {
            balancedMdfParser = false;
            fastestParserMenu.Checked = false;
            compatibleParserMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("BalancedMDFParser", new CalneZa.JalroTec(bool.FalseString));
        }
        /// <summary>
        /// Records custom messages into static ProjectLibrary fields for later handling. The
        /// message numbers come from StaticWindowsMessageClass functions, so they are computed at
        /// run time. Every message, handled or not, is passed on to base.WndProc.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // Marks a notification request with 1; in this class only the constructor moves the
            // flag from 1 to 2, the value the timer sends on.
            if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST())
            {
                ProjectLibrary.extern_pending_notify_flag = 1;
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_LANGUAGE())
            {

            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CLOSE())
            {
                // The timer performs the quit, and only when this is the only open form and no
                // open is running.
                ProjectLibrary.extern_pending_quit = true;
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE())
            {
                // The flag is set before WParam is read, so if reading fails the flag stays set
                // with the previous state value and the error is sent as a debug message.
                ProjectLibrary.extern_pending_windowstate_received = true;
                try
                {
                    // WParam carries the window-state code.
                    ProjectLibrary.extern_pending_windowstate_val = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get window state value : " + EX.Message + " " + m.WParam);
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CEILING())
            {
                // Ceiling and alignment values are stored the same way, each with its received
                // flag. Nothing in this class reads them.
                ProjectLibrary.extern_pending_Ceiling_received = true;
                try
                {
                    ProjectLibrary.extern_Pending_Ceiling_value = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get ceiling value : " + EX.Message + " " + m.WParam);
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP())
            {
                ProjectLibrary.extern_Pending_Top_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Top_value = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get top value : " + EX.Message + " " + m.WParam);
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT())
            {
                ProjectLibrary.extern_Pending_Left_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Left_value = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get left value : " + EX.Message + " " + m.WParam);
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT())
            {
                ProjectLibrary.extern_Pending_Height_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Height_value = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get height value : " + EX.Message + " " + m.WParam);
                }
            }
            else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH())
            {
                ProjectLibrary.extern_Pending_Width_alignment = true;
                try
                {
                    ProjectLibrary.extern_Pending_Width_value = m.WParam.ToInt32();
                }
                catch (Exception EX)
                {
                    CalneZa.MessageModule.SendDebugMessage(7, "Error while trying to get width value : " + EX.Message + " " + m.WParam);
                }
            }
            base.WndProc(ref m);
        }
        /// <summary>
        /// Saves DisplayName as the CSV header field and sets both marks, since these items have no
        /// CheckOnClick.
        /// </summary>
        private void CsvHeaderDisplayNameMenu_Click(object sender, System.EventArgs e)
        {
            csvHeaderFieldName = "DisplayName";
            csvHeaderFactoryNameMenu.Checked = false;
            csvHeaderDisplayNameMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVHeaderFieldName", new CalneZa.JalroTec(csvHeaderFieldName));
        }
        private void CsvHeaderFactoryNameMenu_Click(object sender, System.EventArgs e)
        {
            csvHeaderFieldName = "FactoryName";
            csvHeaderDisplayNameMenu.Checked = false;
            csvHeaderFactoryNameMenu.Checked = true;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVHeaderFieldName", new CalneZa.JalroTec(csvHeaderFieldName));
        }
        /// <summary>
        /// Flips the flag, saves it as a boolean value and updates the mark itself.
        /// </summary>
        private void CsvExtendedPropertiesMenu_Click(object sender, System.EventArgs e)
        {
            csvExtendedChannelProperties = !csvExtendedChannelProperties;
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVExtendedChannelProperties", new CalneZa.JalroTec(csvExtendedChannelProperties));
            csvExtendedPropertiesMenu.Checked = csvExtendedChannelProperties;
        }

        /// <summary>
        /// The four font size handlers act only when their own item becomes checked. Unchecking the
        /// others raises their handlers too, but those return without doing anything, so only the
        /// chosen percentage is saved and sent to the chart.
        /// </summary>
        private void FontSize100Menu_CheckedChanged(object sender, System.EventArgs e)
        {
            if (fontSize100Menu.Checked)
            {
                fontSize90Menu.Checked = false;
                fontSize80Menu.Checked = false;
                fontSize70Menu.Checked = false;
                currentValuesFontSizePercentage = 100;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new CalneZa.JalroTec(currentValuesFontSizePercentage));
                chart.SetCurrentValuesFontSizePercentage(currentValuesFontSizePercentage);
            }
        }
        private void FontSize90Menu_CheckedChanged(object sender, System.EventArgs e)
        {
            if (fontSize90Menu.Checked)
            {
                fontSize100Menu.Checked = false;
                fontSize80Menu.Checked = false;
                fontSize70Menu.Checked = false;
                currentValuesFontSizePercentage = 90;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new CalneZa.JalroTec(currentValuesFontSizePercentage));
                chart.SetCurrentValuesFontSizePercentage(currentValuesFontSizePercentage);
            }
        }
        private void FontSize80Menu_CheckedChanged(object sender, System.EventArgs e)
        {
            if (fontSize80Menu.Checked)
            {
                fontSize90Menu.Checked = false;
                fontSize100Menu.Checked = false;
                fontSize70Menu.Checked = false;
                currentValuesFontSizePercentage = 80;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new CalneZa.JalroTec(currentValuesFontSizePercentage));
                chart.SetCurrentValuesFontSizePercentage(currentValuesFontSizePercentage);
            }
        }
        private void FontSize70Menu_CheckedChanged(object sender, System.EventArgs e)
        {
            if (fontSize70Menu.Checked)
            {
                fontSize90Menu.Checked = false;
                fontSize80Menu.Checked = false;
                fontSize100Menu.Checked = false;
                currentValuesFontSizePercentage = 70;
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesFontSizePercentage", new CalneZa.JalroTec(currentValuesFontSizePercentage));
                chart.SetCurrentValuesFontSizePercentage(currentValuesFontSizePercentage);
            }
        }
        /// <summary>
        /// Releases the designer components, including pollTimer. The chart is disposed together
        /// with the form's controls through the base call.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the toolbar with File, Edit, options, Channel and Cursors drop-downs, then Play
        /// and About, with the zoom buttons on the right. Below it sits the chart container with a
        /// hidden progress bar. Several items start hidden or disabled until menu updates change
        /// them, KeyPreview routes keys to the form, and the timer is created with components at
        /// 250 ms.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmMDI));
            mainLayoutPanel = new TableLayoutPanel();
            mainToolStrip = new ToolStrip();
            fileMenu = new ToolStripDropDownButton();
            openQuickMenu = new ToolStripMenuItem();
            openQuickSelectChannelsMenu = new ToolStripMenuItem();
            openMenu = new ToolStripMenuItem();
            fileSeparator2 = new ToolStripSeparator();
            openCompareQuickMenu = new ToolStripMenuItem();
            openCompareQuickSelectChannelsMenu = new ToolStripMenuItem();
            openCompareMenu = new ToolStripMenuItem();
            offsetMenu = new ToolStripMenuItem();
            offsetValueMenu = new ToolStripMenuItem();
            offsetBetween2XValuesMenu = new ToolStripMenuItem();
            closeCompareMenu = new ToolStripMenuItem();
            fileSeparator1 = new ToolStripSeparator();
            printMenu = new ToolStripMenuItem();
            exportMenu = new ToolStripMenuItem();
            exportChartingLibraryMenu = new ToolStripMenuItem();
            exportImageMenu = new ToolStripMenuItem();
            exportCsvMenu = new ToolStripMenuItem();
            exportEblMenu = new ToolStripMenuItem();
            exportMdfMenu = new ToolStripMenuItem();
            export2DMenu = new ToolStripMenuItem();
            fileSeparator3 = new ToolStripSeparator();
            exitMenu = new ToolStripMenuItem();
            editMenu = new ToolStripDropDownButton();
            manageChannelsMenu = new ToolStripMenuItem();
            editSeparator = new ToolStripSeparator();
            toConstantSamplingRateMenu = new ToolStripMenuItem();
            toMaximumSamplingRateMenu = new ToolStripMenuItem();
            optionsMenu = new ToolStripDropDownButton();
            chartToolTipMenu = new ToolStripMenuItem();
            optionsSeparator1 = new ToolStripSeparator();
            valuesOnChartBackgroundMenu = new ToolStripMenuItem();
            valuesOnBalloonMenu = new ToolStripMenuItem();
            fontSizeMenu = new ToolStripMenuItem();
            fontSize100Menu = new ToolStripMenuItem();
            fontSize90Menu = new ToolStripMenuItem();
            fontSize80Menu = new ToolStripMenuItem();
            fontSize70Menu = new ToolStripMenuItem();
            optionsSeparator2 = new ToolStripSeparator();
            autoSplitPositionMenu = new ToolStripMenuItem();
            optionsSeparator3 = new ToolStripSeparator();
            applySavedChannelPropertiesMenu = new ToolStripMenuItem();
            clearHistoryMenu = new ToolStripMenuItem();
            optionsSeparator4 = new ToolStripSeparator();
            layoutListManagementMenu = new ToolStripMenuItem();
            fileBasedLayoutListMenu = new ToolStripMenuItem();
            commonLayoutListMenu = new ToolStripMenuItem();
            optionsSeparator5 = new ToolStripSeparator();
            segmentCountMenu = new ToolStripMenuItem();
            segmentCountCombo = new ToolStripComboBox();
            optionsSeparator6 = new ToolStripSeparator();
            backgroundColorMenu = new ToolStripMenuItem();
            blackBackgroundMenu = new ToolStripMenuItem();
            whiteBackgroundMenu = new ToolStripMenuItem();
            optionsSeparator7 = new ToolStripSeparator();
            axesGridMenu = new ToolStripMenuItem();
            showXAxisGridLinesMenu = new ToolStripMenuItem();
            showYAxesGridLinesMenu = new ToolStripMenuItem();
            axesGridLinesColorMenu = new ToolStripMenuItem();
            optionsSeparator8 = new ToolStripSeparator();
            eventsMenu = new ToolStripMenuItem();
            eventLineWidthMenu = new ToolStripMenuItem();
            eventWidth1Menu = new ToolStripMenuItem();
            eventWidth3Menu = new ToolStripMenuItem();
            eventWidth5Menu = new ToolStripMenuItem();
            eventLinePatternMenu = new ToolStripMenuItem();
            eventSolidLineMenu = new ToolStripMenuItem();
            eventDashLineMenu = new ToolStripMenuItem();
            eventDashDotLineMenu = new ToolStripMenuItem();
            eventDotLineMenu = new ToolStripMenuItem();
            eventSmallDotLineMenu = new ToolStripMenuItem();
            eventLineColorMenu = new ToolStripMenuItem();
            eventsSeparator = new ToolStripSeparator();
            showEventOffsetMenu = new ToolStripMenuItem();
            showEventIndexMenu = new ToolStripMenuItem();
            optionsSeparator9 = new ToolStripSeparator();
            bandsVisibilityMenu = new ToolStripMenuItem();
            optionsSeparator10 = new ToolStripSeparator();
            userInteractionMenu = new ToolStripMenuItem();
            deleteDuplicateChannelsMenu = new ToolStripMenuItem();
            askShowDuplicateChannelsMenu = new ToolStripMenuItem();
            optionsSeparator11 = new ToolStripSeparator();
            dateAxisMenu = new ToolStripMenuItem();
            optionsSeparator12 = new ToolStripSeparator();
            mdfParserMenu = new ToolStripMenuItem();
            fastestParserMenu = new ToolStripMenuItem();
            compatibleParserMenu = new ToolStripMenuItem();
            optionsSeparator13 = new ToolStripSeparator();
            csvHeaderMenu = new ToolStripMenuItem();
            csvHeaderDisplayNameMenu = new ToolStripMenuItem();
            csvHeaderFactoryNameMenu = new ToolStripMenuItem();
            csvExtendedPropertiesMenu = new ToolStripMenuItem();
            channelMenu = new ToolStripDropDownButton();
            hideAllMenu = new ToolStripMenuItem();
            showAllMenu = new ToolStripMenuItem();
            channelSeparator1 = new ToolStripSeparator();
            expandChannelsMenu = new ToolStripMenuItem();
            compactChannelsMenu = new ToolStripMenuItem();
            channelSeparator2 = new ToolStripSeparator();
            expandDetailsMenu = new ToolStripMenuItem();
            compactDetailsMenu = new ToolStripMenuItem();
            cursorsMenu = new ToolStripDropDownButton();
            cursor1Menu = new ToolStripMenuItem();
            cursor2Menu = new ToolStripMenuItem();
            cursorWidthMenu = new ToolStripMenuItem();
            cursorWidth1Menu = new ToolStripMenuItem();
            cursorWidth3Menu = new ToolStripMenuItem();
            cursorWidth5Menu = new ToolStripMenuItem();
            toolbarSeparator1 = new ToolStripSeparator();
            playButton = new ToolStripButton();
            toolbarSeparator2 = new ToolStripSeparator();
            aboutButton = new ToolStripButton();
            zoomOutButton = new ToolStripButton();
            previousZoomButton = new ToolStripButton();
            chartContainer = new Panel();
            progressBar = new ProgressBar();
            pollTimer = new Timer(components);
            mainLayoutPanel.SuspendLayout();
            mainToolStrip.SuspendLayout();
            chartContainer.SuspendLayout();
            SuspendLayout();
            // 
            // mainLayoutPanel
            // 
            mainLayoutPanel.ColumnCount = 1;
            mainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            mainLayoutPanel.Controls.Add(mainToolStrip, 0, 0);
            mainLayoutPanel.Controls.Add(chartContainer, 0, 1);
            mainLayoutPanel.Dock = DockStyle.Fill;
            mainLayoutPanel.Location = new System.Drawing.Point(0, 0);
            mainLayoutPanel.Margin = new Padding(5);
            mainLayoutPanel.Name = "mainLayoutPanel";
            mainLayoutPanel.RowCount = 2;
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 44F));
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            mainLayoutPanel.Size = new System.Drawing.Size(984, 561);
            mainLayoutPanel.TabIndex = 0;
            // 
            // mainToolStrip
            // 
            mainToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            mainToolStrip.ImageScalingSize = new System.Drawing.Size(24, 24);
            mainToolStrip.Items.AddRange(new ToolStripItem[] { fileMenu, editMenu, optionsMenu, channelMenu, cursorsMenu, toolbarSeparator1, playButton, toolbarSeparator2, aboutButton, zoomOutButton, previousZoomButton });
            mainToolStrip.Location = new System.Drawing.Point(0, 0);
            mainToolStrip.Name = "mainToolStrip";
            mainToolStrip.Padding = new Padding(0, 0, 4, 0);
            mainToolStrip.Size = new System.Drawing.Size(984, 25);
            mainToolStrip.TabIndex = 9;
            // 
            // fileMenu
            // 
            fileMenu.DisplayStyle = ToolStripItemDisplayStyle.Text;
            fileMenu.DropDownItems.AddRange(new ToolStripItem[] { openQuickMenu, openQuickSelectChannelsMenu, openMenu, fileSeparator2, openCompareQuickMenu, openCompareQuickSelectChannelsMenu, openCompareMenu, offsetMenu, closeCompareMenu, fileSeparator1, printMenu, exportMenu, fileSeparator3, exitMenu });
            fileMenu.Image = (System.Drawing.Image)resources.GetObject("FileToolStripMenuItem.Image");
            fileMenu.ImageTransparentColor = Color.Magenta;
            fileMenu.Name = "FileToolStripMenuItem";
            fileMenu.Size = new System.Drawing.Size(38, 22);
            fileMenu.Text = "File";
            // 
            // openQuickMenu
            // 
            openQuickMenu.Name = "OpenMenu_Quick";
            openQuickMenu.Size = new System.Drawing.Size(308, 22);
            openQuickMenu.Text = "Open - q";
            openQuickMenu.Click += OpenQuickMenu_Click;
            // 
            // openQuickSelectChannelsMenu
            // 
            openQuickSelectChannelsMenu.Name = "OpenMenu_Quick_Select_Channels";
            openQuickSelectChannelsMenu.Size = new System.Drawing.Size(308, 22);
            openQuickSelectChannelsMenu.Text = "Open - q - select - channels";
            openQuickSelectChannelsMenu.Click += OpenQuickSelectChannelsMenu_Click;
            // 
            // openMenu
            // 
            openMenu.Name = "OpenMenu";
            openMenu.Size = new System.Drawing.Size(308, 22);
            openMenu.Text = "Open";
            openMenu.Visible = false;
            // 
            // fileSeparator2
            // 
            fileSeparator2.Name = "toolStripSeparator2";
            fileSeparator2.Size = new System.Drawing.Size(305, 6);
            // 
            // openCompareQuickMenu
            // 
            openCompareQuickMenu.Enabled = false;
            openCompareQuickMenu.Name = "OpenFileForComparisonMenu_Quick";
            openCompareQuickMenu.Size = new System.Drawing.Size(308, 22);
            openCompareQuickMenu.Text = "Open For Comparison - q";
            openCompareQuickMenu.Click += OpenCompareQuickMenu_Click;
            // 
            // openCompareQuickSelectChannelsMenu
            // 
            openCompareQuickSelectChannelsMenu.Name = "OpenFileForComparisonMenu_Quick_Select_Channels";
            openCompareQuickSelectChannelsMenu.Size = new System.Drawing.Size(308, 22);
            openCompareQuickSelectChannelsMenu.Text = "Open For Comparison - q - select - channels";
            openCompareQuickSelectChannelsMenu.Click += OpenCompareQuickSelectChannelsMenu_Click;
            // 
            // openCompareMenu
            // 
            openCompareMenu.Enabled = false;
            openCompareMenu.Name = "OpenFileForComparisonMenu";
            openCompareMenu.Size = new System.Drawing.Size(308, 22);
            openCompareMenu.Text = "Open For Comparison";
            openCompareMenu.Visible = false;
            // 
            // offsetMenu
            // 
            offsetMenu.DropDownItems.AddRange(new ToolStripItem[] { offsetValueMenu, offsetBetween2XValuesMenu });
            offsetMenu.Enabled = false;
            offsetMenu.Name = "OffsetMenuGroup";
            offsetMenu.Size = new System.Drawing.Size(308, 22);
            offsetMenu.Text = "offset";
            // 
            // offsetValueMenu
            // 
            offsetValueMenu.Name = "offsetValueToolStripMenuItem";
            offsetValueMenu.Size = new System.Drawing.Size(197, 22);
            offsetValueMenu.Text = "OffsetValue";
            offsetValueMenu.Click += OffsetValueMenu_Click;
            // 
            // offsetBetween2XValuesMenu
            // 
            offsetBetween2XValuesMenu.Enabled = false;
            offsetBetween2XValuesMenu.Name = "offsetBetween2XValuesToolStripMenuItem";
            offsetBetween2XValuesMenu.Size = new System.Drawing.Size(197, 22);
            offsetBetween2XValuesMenu.Text = "OffsetBetween2XValues";
            offsetBetween2XValuesMenu.Click += OffsetBetween2XValuesMenu_Click;
            // 
            // closeCompareMenu
            // 
            closeCompareMenu.Enabled = false;
            closeCompareMenu.Name = "CloseComparisonFileMenu";
            closeCompareMenu.Size = new System.Drawing.Size(308, 22);
            closeCompareMenu.Text = "Close Comparison File";
            closeCompareMenu.Click += CloseCompareMenu_Click;
            // 
            // fileSeparator1
            // 
            fileSeparator1.Name = "toolStripSeparator1";
            fileSeparator1.Size = new System.Drawing.Size(305, 6);
            // 
            // printMenu
            // 
            printMenu.Enabled = false;
            printMenu.Name = "PrintToolStripMenuItem";
            printMenu.Size = new System.Drawing.Size(308, 22);
            printMenu.Text = "Print";
            printMenu.Click += PrintMenu_Click;
            // 
            // exportMenu
            // 
            exportMenu.DropDownItems.AddRange(new ToolStripItem[] { exportChartingLibraryMenu, exportImageMenu, exportCsvMenu, exportEblMenu, exportMdfMenu, export2DMenu });
            exportMenu.Enabled = false;
            exportMenu.Name = "ExportToolStripMenuItem";
            exportMenu.Size = new System.Drawing.Size(308, 22);
            exportMenu.Text = "Export";
            // 
            // exportChartingLibraryMenu
            // 
            exportChartingLibraryMenu.Name = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            exportChartingLibraryMenu.Size = new System.Drawing.Size(408, 22);
            exportChartingLibraryMenu.Text = "ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem";
            exportChartingLibraryMenu.Visible = false;
            // 
            // exportImageMenu
            // 
            exportImageMenu.Name = "ExportImage";
            exportImageMenu.Size = new System.Drawing.Size(408, 22);
            exportImageMenu.Text = "Image";
            exportImageMenu.Click += ExportImageMenu_Click;
            // 
            // exportCsvMenu
            // 
            exportCsvMenu.Name = "ExportToCsvFileToolStripMenuItem";
            exportCsvMenu.Size = new System.Drawing.Size(408, 22);
            exportCsvMenu.Text = "ExportToCsvFileToolStripMenuItem";
            exportCsvMenu.Click += ExportCsvMenu_Click;
            // 
            // exportEblMenu
            // 
            exportEblMenu.Name = "ExportToEBLfileToolStripMenuItem";
            exportEblMenu.Size = new System.Drawing.Size(408, 22);
            exportEblMenu.Text = "ExportToEBLfileToolStripMenuItem";
            exportEblMenu.Click += ExportEblMenu_Click;
            // 
            // exportMdfMenu
            // 
            exportMdfMenu.Name = "ExportToMDFFileToolStripMenuItem";
            exportMdfMenu.Size = new System.Drawing.Size(408, 22);
            exportMdfMenu.Text = "ExportToMDFFileToolStripMenuItem";
            exportMdfMenu.Click += ExportMdfMenu_Click;
            // 
            // export2DMenu
            // 
            export2DMenu.Name = "ExportTo2DFormatToolStripMenuItem";
            export2DMenu.Size = new System.Drawing.Size(408, 22);
            export2DMenu.Text = "ExportTo2DFormatToolStripMenuItem";
            export2DMenu.Click += Export2DMenu_Click;
            // 
            // fileSeparator3
            // 
            fileSeparator3.Name = "toolStripSeparator3";
            fileSeparator3.Size = new System.Drawing.Size(305, 6);
            // 
            // exitMenu
            // 
            exitMenu.Name = "ExitToolStripMenuItem";
            exitMenu.Size = new System.Drawing.Size(308, 22);
            exitMenu.Text = "Exit";
            exitMenu.Click += ExitMenu_Click;
            // 
            // editMenu
            // 
            editMenu.DisplayStyle = ToolStripItemDisplayStyle.Text;
            editMenu.DropDownItems.AddRange(new ToolStripItem[] { manageChannelsMenu, editSeparator, toConstantSamplingRateMenu, toMaximumSamplingRateMenu });
            editMenu.Image = (System.Drawing.Image)resources.GetObject("EditMenu.Image");
            editMenu.ImageTransparentColor = Color.Magenta;
            editMenu.Name = "EditMenu";
            editMenu.Size = new System.Drawing.Size(40, 22);
            editMenu.Text = "Edit";
            // 
            // manageChannelsMenu
            // 
            manageChannelsMenu.Name = "mangeChannelsMenu";
            manageChannelsMenu.Size = new System.Drawing.Size(207, 22);
            manageChannelsMenu.Text = "manage channels";
            manageChannelsMenu.Click += ManageChannelsMenu_Click;
            // 
            // editSeparator
            // 
            editSeparator.Name = "editSeparator0";
            editSeparator.Size = new System.Drawing.Size(204, 6);
            // 
            // toConstantSamplingRateMenu
            // 
            toConstantSamplingRateMenu.Enabled = false;
            toConstantSamplingRateMenu.Name = "ToConstantSamplingRate";
            toConstantSamplingRateMenu.Size = new System.Drawing.Size(207, 22);
            toConstantSamplingRateMenu.Text = "ToConstantSamplingRate";
            toConstantSamplingRateMenu.Click += ToConstantSamplingRateMenu_Click;
            // 
            // toMaximumSamplingRateMenu
            // 
            toMaximumSamplingRateMenu.Enabled = false;
            toMaximumSamplingRateMenu.Name = "ToMaximumSamplingRate";
            toMaximumSamplingRateMenu.Size = new System.Drawing.Size(207, 22);
            toMaximumSamplingRateMenu.Text = "ToMaximumSampligRate";
            toMaximumSamplingRateMenu.Click += ToMaximumSamplingRateMenu_Click;
            // 
            // optionsMenu
            // 
            optionsMenu.DisplayStyle = ToolStripItemDisplayStyle.Image;
            optionsMenu.DropDownItems.AddRange(new ToolStripItem[] { chartToolTipMenu, optionsSeparator1, valuesOnChartBackgroundMenu, valuesOnBalloonMenu, fontSizeMenu, optionsSeparator2, autoSplitPositionMenu, optionsSeparator3, applySavedChannelPropertiesMenu, clearHistoryMenu, optionsSeparator4, layoutListManagementMenu, optionsSeparator5, segmentCountMenu, optionsSeparator6, backgroundColorMenu, optionsSeparator7, axesGridMenu, optionsSeparator8, eventsMenu, optionsSeparator9, bandsVisibilityMenu, optionsSeparator10, userInteractionMenu, optionsSeparator11, dateAxisMenu, optionsSeparator12, mdfParserMenu, optionsSeparator13, csvHeaderMenu, csvExtendedPropertiesMenu });
            optionsMenu.Image = WelneRex.Properties.Resources.gear_16;
            optionsMenu.ImageScaling = ToolStripItemImageScaling.None;
            optionsMenu.ImageTransparentColor = Color.Magenta;
            optionsMenu.Name = "OptionsMenu";
            optionsMenu.Size = new System.Drawing.Size(29, 22);
            optionsMenu.Text = "settings";
            // 
            // chartToolTipMenu
            // 
            chartToolTipMenu.Checked = true;
            chartToolTipMenu.CheckOnClick = true;
            chartToolTipMenu.CheckState = CheckState.Checked;
            chartToolTipMenu.Name = "TTHelpMenu";
            chartToolTipMenu.Size = new System.Drawing.Size(275, 22);
            chartToolTipMenu.Text = "TThelp";
            chartToolTipMenu.Click += ChartToolTipMenu_Click;
            // 
            // optionsSeparator1
            // 
            optionsSeparator1.Name = "toolStripSeparator6";
            optionsSeparator1.Size = new System.Drawing.Size(272, 6);
            // 
            // valuesOnChartBackgroundMenu
            // 
            valuesOnChartBackgroundMenu.CheckOnClick = true;
            valuesOnChartBackgroundMenu.Name = "ValuesOnChartBackgroundMenu";
            valuesOnChartBackgroundMenu.Size = new System.Drawing.Size(275, 22);
            valuesOnChartBackgroundMenu.Text = "ValuesOnChartBackground";
            valuesOnChartBackgroundMenu.Click += ValuesOnChartBackgroundMenu_Click;
            // 
            // valuesOnBalloonMenu
            // 
            valuesOnBalloonMenu.CheckOnClick = true;
            valuesOnBalloonMenu.Name = "ValuesOnBalloonMenu";
            valuesOnBalloonMenu.Size = new System.Drawing.Size(275, 22);
            valuesOnBalloonMenu.Text = "ValuesOnBalloon";
            valuesOnBalloonMenu.Click += ValuesOnBalloonMenu_Click;
            // 
            // fontSizeMenu
            // 
            fontSizeMenu.DropDownItems.AddRange(new ToolStripItem[] { fontSize100Menu, fontSize90Menu, fontSize80Menu, fontSize70Menu });
            fontSizeMenu.Name = "fontSizeMenu";
            fontSizeMenu.Size = new System.Drawing.Size(275, 22);
            fontSizeMenu.Text = "font size";
            // 
            // fontSize100Menu
            // 
            fontSize100Menu.Checked = true;
            fontSize100Menu.CheckOnClick = true;
            fontSize100Menu.CheckState = CheckState.Checked;
            fontSize100Menu.Name = "fontSize100x100";
            fontSize100Menu.Size = new System.Drawing.Size(102, 22);
            fontSize100Menu.Text = "100%";
            fontSize100Menu.CheckedChanged += FontSize100Menu_CheckedChanged;
            // 
            // fontSize90Menu
            // 
            fontSize90Menu.CheckOnClick = true;
            fontSize90Menu.Name = "fontSize90x100";
            fontSize90Menu.Size = new System.Drawing.Size(102, 22);
            fontSize90Menu.Text = "90%";
            fontSize90Menu.CheckedChanged += FontSize90Menu_CheckedChanged;
            // 
            // fontSize80Menu
            // 
            fontSize80Menu.CheckOnClick = true;
            fontSize80Menu.Name = "fontSize80x100";
            fontSize80Menu.Size = new System.Drawing.Size(102, 22);
            fontSize80Menu.Text = "80%";
            fontSize80Menu.CheckedChanged += FontSize80Menu_CheckedChanged;
            // 
            // fontSize70Menu
            // 
            fontSize70Menu.CheckOnClick = true;
            fontSize70Menu.Name = "fontSize70x100";
            fontSize70Menu.Size = new System.Drawing.Size(102, 22);
            fontSize70Menu.Text = "70%";
            fontSize70Menu.CheckedChanged += FontSize70Menu_CheckedChanged;
            // 
            // optionsSeparator2
            // 
            optionsSeparator2.Name = "toolStripSeparator8";
            optionsSeparator2.Size = new System.Drawing.Size(272, 6);
            // 
            // autoSplitPositionMenu
            // 
            autoSplitPositionMenu.CheckOnClick = true;
            autoSplitPositionMenu.Name = "AutoSplitPositionMenu";
            autoSplitPositionMenu.Size = new System.Drawing.Size(275, 22);
            autoSplitPositionMenu.Text = "AutoSplitPosition";
            autoSplitPositionMenu.Click += AutoSplitPositionMenu_Click;
            // 
            // optionsSeparator3
            // 
            optionsSeparator3.Name = "toolStripSeparator9";
            optionsSeparator3.Size = new System.Drawing.Size(272, 6);
            // 
            // applySavedChannelPropertiesMenu
            // 
            applySavedChannelPropertiesMenu.CheckOnClick = true;
            applySavedChannelPropertiesMenu.Name = "ApplySavedChannelPropertiesMenu";
            applySavedChannelPropertiesMenu.Size = new System.Drawing.Size(275, 22);
            applySavedChannelPropertiesMenu.Text = "ApplySavedProperties";
            applySavedChannelPropertiesMenu.Click += ApplySavedChannelPropertiesMenu_Click;
            // 
            // clearHistoryMenu
            // 
            clearHistoryMenu.Name = "ClearHistoryMenu";
            clearHistoryMenu.Size = new System.Drawing.Size(275, 22);
            clearHistoryMenu.Text = "ClearHistory";
            clearHistoryMenu.Click += ClearHistoryMenu_Click;
            // 
            // optionsSeparator4
            // 
            optionsSeparator4.Name = "toolStripSeparator10";
            optionsSeparator4.Size = new System.Drawing.Size(272, 6);
            // 
            // layoutListManagementMenu
            // 
            layoutListManagementMenu.DropDownItems.AddRange(new ToolStripItem[] { fileBasedLayoutListMenu, commonLayoutListMenu });
            layoutListManagementMenu.Name = "LayoutListManagementMenu";
            layoutListManagementMenu.Size = new System.Drawing.Size(275, 22);
            layoutListManagementMenu.Text = "Layout List Management";
            // 
            // fileBasedLayoutListMenu
            // 
            fileBasedLayoutListMenu.Checked = true;
            fileBasedLayoutListMenu.CheckState = CheckState.Checked;
            fileBasedLayoutListMenu.Name = "FileBasedLayoutListMenu";
            fileBasedLayoutListMenu.Size = new System.Drawing.Size(186, 22);
            fileBasedLayoutListMenu.Text = "File Based Layout List";
            fileBasedLayoutListMenu.Click += FileBasedLayoutListMenu_Click;
            // 
            // commonLayoutListMenu
            // 
            commonLayoutListMenu.Name = "CommonLayoutListMenu";
            commonLayoutListMenu.Size = new System.Drawing.Size(186, 22);
            commonLayoutListMenu.Text = "Common Layout List";
            commonLayoutListMenu.Click += CommonLayoutListMenu_Click;
            // 
            // optionsSeparator5
            // 
            optionsSeparator5.Name = "toolStripSeparator14";
            optionsSeparator5.Size = new System.Drawing.Size(272, 6);
            optionsSeparator5.Visible = false;
            // 
            // segmentCountMenu
            // 
            segmentCountMenu.DropDownItems.AddRange(new ToolStripItem[] { segmentCountCombo });
            segmentCountMenu.Name = "SegmentCountToolStripMenuItem";
            segmentCountMenu.Size = new System.Drawing.Size(275, 22);
            segmentCountMenu.Text = "Segment count";
            segmentCountMenu.Visible = false;
            // 
            // segmentCountCombo
            // 
            segmentCountCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            segmentCountCombo.Items.AddRange(new object[] { "1", "2", "3", "4", "5" });
            segmentCountCombo.Name = "SegmentCountCombo";
            segmentCountCombo.Size = new System.Drawing.Size(121, 23);
            // 
            // optionsSeparator6
            // 
            optionsSeparator6.Name = "toolStripSeparator11";
            optionsSeparator6.Size = new System.Drawing.Size(272, 6);
            // 
            // backgroundColorMenu
            // 
            backgroundColorMenu.DropDownItems.AddRange(new ToolStripItem[] { blackBackgroundMenu, whiteBackgroundMenu });
            backgroundColorMenu.Name = "BackgroundColorMenu";
            backgroundColorMenu.Size = new System.Drawing.Size(275, 22);
            backgroundColorMenu.Text = "Background";
            // 
            // blackBackgroundMenu
            // 
            blackBackgroundMenu.Checked = true;
            blackBackgroundMenu.CheckState = CheckState.Checked;
            blackBackgroundMenu.Name = "BlackBackgroundMenu";
            blackBackgroundMenu.Size = new System.Drawing.Size(172, 22);
            blackBackgroundMenu.Text = "Black background";
            blackBackgroundMenu.Click += BlackBackgroundMenu_Click;
            // 
            // whiteBackgroundMenu
            // 
            whiteBackgroundMenu.Name = "WhiteBackgroundMenu";
            whiteBackgroundMenu.Size = new System.Drawing.Size(172, 22);
            whiteBackgroundMenu.Text = "White background";
            whiteBackgroundMenu.Click += WhiteBackgroundMenu_Click;
            // 
            // optionsSeparator7
            // 
            optionsSeparator7.Name = "toolStripSeparator16";
            optionsSeparator7.Size = new System.Drawing.Size(272, 6);
            // 
            // axesGridMenu
            // 
            axesGridMenu.DropDownItems.AddRange(new ToolStripItem[] { showXAxisGridLinesMenu, showYAxesGridLinesMenu, axesGridLinesColorMenu });
            axesGridMenu.Name = "AxesGridManagementMenu";
            axesGridMenu.Size = new System.Drawing.Size(275, 22);
            axesGridMenu.Text = "Axes grid";
            // 
            // showXAxisGridLinesMenu
            // 
            showXAxisGridLinesMenu.Checked = true;
            showXAxisGridLinesMenu.CheckOnClick = true;
            showXAxisGridLinesMenu.CheckState = CheckState.Checked;
            showXAxisGridLinesMenu.Name = "showXAxisGridLinesMenu";
            showXAxisGridLinesMenu.Size = new System.Drawing.Size(183, 22);
            showXAxisGridLinesMenu.Text = "ShowXAxisGridLines";
            showXAxisGridLinesMenu.Click += ShowXAxisGridLinesMenu_Click;
            // 
            // showYAxesGridLinesMenu
            // 
            showYAxesGridLinesMenu.Checked = true;
            showYAxesGridLinesMenu.CheckOnClick = true;
            showYAxesGridLinesMenu.CheckState = CheckState.Checked;
            showYAxesGridLinesMenu.Name = "showYAxesGridLinesMenu";
            showYAxesGridLinesMenu.Size = new System.Drawing.Size(183, 22);
            showYAxesGridLinesMenu.Text = "ShowYAxesGridLines";
            showYAxesGridLinesMenu.Click += ShowYAxesGridLinesMenu_Click;
            // 
            // axesGridLinesColorMenu
            // 
            axesGridLinesColorMenu.Name = "axesGridLinesColorMenu";
            axesGridLinesColorMenu.Size = new System.Drawing.Size(183, 22);
            axesGridLinesColorMenu.Text = "AxesGridLinesColor";
            axesGridLinesColorMenu.Click += AxesGridLinesColorMenu_Click;
            // 
            // optionsSeparator8
            // 
            optionsSeparator8.Name = "toolStripSeparator12";
            optionsSeparator8.Size = new System.Drawing.Size(272, 6);
            // 
            // eventsMenu
            // 
            eventsMenu.DropDownItems.AddRange(new ToolStripItem[] { eventLineWidthMenu, eventLinePatternMenu, eventLineColorMenu, eventsSeparator, showEventOffsetMenu, showEventIndexMenu });
            eventsMenu.Name = "eventToolStripMenuItem";
            eventsMenu.Size = new System.Drawing.Size(275, 22);
            eventsMenu.Text = "Event";
            // 
            // eventLineWidthMenu
            // 
            eventLineWidthMenu.DropDownItems.AddRange(new ToolStripItem[] { eventWidth1Menu, eventWidth3Menu, eventWidth5Menu });
            eventLineWidthMenu.Name = "eventLineWidth";
            eventLineWidthMenu.Size = new System.Drawing.Size(136, 22);
            eventLineWidthMenu.Text = "Line width";
            // 
            // eventWidth1Menu
            // 
            eventWidth1Menu.CheckOnClick = true;
            eventWidth1Menu.Name = "EventWidth1";
            eventWidth1Menu.Size = new System.Drawing.Size(80, 22);
            eventWidth1Menu.Text = "1";
            eventWidth1Menu.Click += EventWidth1Menu_Click;
            // 
            // eventWidth3Menu
            // 
            eventWidth3Menu.CheckOnClick = true;
            eventWidth3Menu.Name = "EventWidth3";
            eventWidth3Menu.Size = new System.Drawing.Size(80, 22);
            eventWidth3Menu.Text = "3";
            eventWidth3Menu.Click += EventWidth3Menu_Click;
            // 
            // eventWidth5Menu
            // 
            eventWidth5Menu.CheckOnClick = true;
            eventWidth5Menu.Name = "EventWidth5";
            eventWidth5Menu.Size = new System.Drawing.Size(80, 22);
            eventWidth5Menu.Text = "5";
            eventWidth5Menu.Click += EventWidth5Menu_Click;
            // 
            // eventLinePatternMenu
            // 
            eventLinePatternMenu.DropDownItems.AddRange(new ToolStripItem[] { eventSolidLineMenu, eventDashLineMenu, eventDashDotLineMenu, eventDotLineMenu, eventSmallDotLineMenu });
            eventLinePatternMenu.Name = "eventLinePattern";
            eventLinePatternMenu.Size = new System.Drawing.Size(136, 22);
            eventLinePatternMenu.Text = "Line Type";
            // 
            // eventSolidLineMenu
            // 
            eventSolidLineMenu.CheckOnClick = true;
            eventSolidLineMenu.Name = "eventSolidLine";
            eventSolidLineMenu.Size = new System.Drawing.Size(146, 22);
            eventSolidLineMenu.Text = "Solid line";
            eventSolidLineMenu.Click += EventSolidLineMenu_Click;
            // 
            // eventDashLineMenu
            // 
            eventDashLineMenu.CheckOnClick = true;
            eventDashLineMenu.Name = "eventDashLine";
            eventDashLineMenu.Size = new System.Drawing.Size(146, 22);
            eventDashLineMenu.Text = "Dash line";
            eventDashLineMenu.Click += EventDashLineMenu_Click;
            // 
            // eventDashDotLineMenu
            // 
            eventDashDotLineMenu.CheckOnClick = true;
            eventDashDotLineMenu.Name = "eventDashDotLine";
            eventDashDotLineMenu.Size = new System.Drawing.Size(146, 22);
            eventDashDotLineMenu.Text = "Dash-dot line";
            eventDashDotLineMenu.Click += EventDashDotLineMenu_Click;
            // 
            // eventDotLineMenu
            // 
            eventDotLineMenu.CheckOnClick = true;
            eventDotLineMenu.Name = "eventDotLine";
            eventDotLineMenu.Size = new System.Drawing.Size(146, 22);
            eventDotLineMenu.Text = "Dot line";
            eventDotLineMenu.Click += EventDotLineMenu_Click;
            // 
            // eventSmallDotLineMenu
            // 
            eventSmallDotLineMenu.CheckOnClick = true;
            eventSmallDotLineMenu.Name = "eventSmallDotLine";
            eventSmallDotLineMenu.Size = new System.Drawing.Size(146, 22);
            eventSmallDotLineMenu.Text = "Small dot line";
            eventSmallDotLineMenu.Click += EventSmallDotLineMenu_Click;
            // 
            // eventLineColorMenu
            // 
            eventLineColorMenu.Name = "eventLineColor";
            eventLineColorMenu.Size = new System.Drawing.Size(136, 22);
            eventLineColorMenu.Text = "Line color";
            eventLineColorMenu.Click += EventLineColorMenu_Click;
            // 
            // eventsSeparator
            // 
            eventsSeparator.Name = "toolStripSeparator7";
            eventsSeparator.Size = new System.Drawing.Size(133, 6);
            // 
            // showEventOffsetMenu
            // 
            showEventOffsetMenu.Checked = true;
            showEventOffsetMenu.CheckOnClick = true;
            showEventOffsetMenu.CheckState = CheckState.Checked;
            showEventOffsetMenu.Name = "showEventOffset";
            showEventOffsetMenu.Size = new System.Drawing.Size(136, 22);
            showEventOffsetMenu.Text = "Show offset";
            showEventOffsetMenu.Click += ShowEventOffsetMenu_Click;
            // 
            // showEventIndexMenu
            // 
            showEventIndexMenu.CheckOnClick = true;
            showEventIndexMenu.Name = "showEventIndex";
            showEventIndexMenu.Size = new System.Drawing.Size(136, 22);
            showEventIndexMenu.Text = "Show index";
            showEventIndexMenu.Click += ShowEventIndexMenu_Click;
            // 
            // optionsSeparator9
            // 
            optionsSeparator9.Name = "toolStripSeparator15";
            optionsSeparator9.Size = new System.Drawing.Size(272, 6);
            // 
            // bandsVisibilityMenu
            // 
            bandsVisibilityMenu.CheckOnClick = true;
            bandsVisibilityMenu.Name = "bandsVisibilityMenu";
            bandsVisibilityMenu.Size = new System.Drawing.Size(275, 22);
            bandsVisibilityMenu.Text = "BandVisivility";
            bandsVisibilityMenu.CheckedChanged += BandsVisibilityMenu_CheckedChanged;
            // 
            // optionsSeparator10
            // 
            optionsSeparator10.Name = "toolStripSeparator13";
            optionsSeparator10.Size = new System.Drawing.Size(272, 6);
            // 
            // userInteractionMenu
            // 
            userInteractionMenu.DropDownItems.AddRange(new ToolStripItem[] { deleteDuplicateChannelsMenu, askShowDuplicateChannelsMenu });
            userInteractionMenu.Name = "UserInteractionWhileOpeningFilesMenuItem";
            userInteractionMenu.Size = new System.Drawing.Size(275, 22);
            userInteractionMenu.Text = "User interaction while opening files";
            // 
            // deleteDuplicateChannelsMenu
            // 
            deleteDuplicateChannelsMenu.Name = "AutomaticallyDeleteDuplicateChannelsMenuItem";
            deleteDuplicateChannelsMenu.Size = new System.Drawing.Size(375, 22);
            deleteDuplicateChannelsMenu.Text = "Automatically delete duplicate channels";
            deleteDuplicateChannelsMenu.Click += DeleteDuplicateChannelsMenu_Click;
            // 
            // askShowDuplicateChannelsMenu
            // 
            askShowDuplicateChannelsMenu.Name = "AskTheUserWhetherToShowDuplicateChannelsMenuItem";
            askShowDuplicateChannelsMenu.Size = new System.Drawing.Size(375, 22);
            askShowDuplicateChannelsMenu.Text = "Ask the user whether ECT has to show duplicate channles";
            askShowDuplicateChannelsMenu.Click += AskShowDuplicateChannelsMenu_Click;
            // 
            // optionsSeparator11
            // 
            optionsSeparator11.Name = "toolStripSeparator17";
            optionsSeparator11.Size = new System.Drawing.Size(272, 6);
            // 
            // dateAxisMenu
            // 
            dateAxisMenu.CheckOnClick = true;
            dateAxisMenu.Name = "dateAxisToolStripMenuItem";
            dateAxisMenu.Size = new System.Drawing.Size(275, 22);
            dateAxisMenu.Text = "Date axis";
            // 
            // optionsSeparator12
            // 
            optionsSeparator12.Name = "toolStripSeparator20";
            optionsSeparator12.Size = new System.Drawing.Size(272, 6);
            // 
            // mdfParserMenu
            // 
            mdfParserMenu.DropDownItems.AddRange(new ToolStripItem[] { fastestParserMenu, compatibleParserMenu });
            mdfParserMenu.Name = "mdfParserMenu";
            mdfParserMenu.Size = new System.Drawing.Size(275, 22);
            mdfParserMenu.Text = "MDF parser";
            // 
            // fastestParserMenu
            // 
            fastestParserMenu.Name = "useTheFastestParserDependingOnMDFVersion";
            fastestParserMenu.Size = new System.Drawing.Size(435, 22);
            fastestParserMenu.Text = "Use the fastest parser depending on MDF version";
            fastestParserMenu.Click += FastestParserMenu_Click;
            // 
            // compatibleParserMenu
            // 
            compatibleParserMenu.Name = "alwaysUseTheParserCompatibleWithTheLargestSetOfMDFVersions";
            compatibleParserMenu.Size = new System.Drawing.Size(435, 22);
            compatibleParserMenu.Text = "Always use the parser compatible with the largest set of MDF version";
            compatibleParserMenu.Click += CompatibleParserMenu_Click;
            // 
            // optionsSeparator13
            // 
            optionsSeparator13.Name = "toolStripSeparator21";
            optionsSeparator13.Size = new System.Drawing.Size(272, 6);
            // 
            // csvHeaderMenu
            // 
            csvHeaderMenu.DropDownItems.AddRange(new ToolStripItem[] { csvHeaderDisplayNameMenu, csvHeaderFactoryNameMenu });
            csvHeaderMenu.Name = "CSVHeaderMenu";
            csvHeaderMenu.Size = new System.Drawing.Size(275, 22);
            csvHeaderMenu.Text = "CSVheader";
            // 
            // csvHeaderDisplayNameMenu
            // 
            csvHeaderDisplayNameMenu.Checked = true;
            csvHeaderDisplayNameMenu.CheckState = CheckState.Checked;
            csvHeaderDisplayNameMenu.Name = "CSVHeaderIsDisplaynameMenu";
            csvHeaderDisplayNameMenu.Size = new System.Drawing.Size(206, 22);
            csvHeaderDisplayNameMenu.Text = "CSVheaderisdisplayname";
            csvHeaderDisplayNameMenu.Click += CsvHeaderDisplayNameMenu_Click;
            // 
            // csvHeaderFactoryNameMenu
            // 
            csvHeaderFactoryNameMenu.Name = "CSVHeaderIsFactorynameMenu";
            csvHeaderFactoryNameMenu.Size = new System.Drawing.Size(206, 22);
            csvHeaderFactoryNameMenu.Text = "CSVheaderisfactoryname";
            csvHeaderFactoryNameMenu.Click += CsvHeaderFactoryNameMenu_Click;
            // 
            // csvExtendedPropertiesMenu
            // 
            csvExtendedPropertiesMenu.Name = "addExtendedChannelProperiesToCSVMenu";
            csvExtendedPropertiesMenu.Size = new System.Drawing.Size(275, 22);
            csvExtendedPropertiesMenu.Text = "AddExtendedChannelPropertiesToCSV";
            csvExtendedPropertiesMenu.Click += CsvExtendedPropertiesMenu_Click;
            // 
            // channelMenu
            // 
            channelMenu.DropDownItems.AddRange(new ToolStripItem[] { hideAllMenu, showAllMenu, channelSeparator1, expandChannelsMenu, compactChannelsMenu, channelSeparator2, expandDetailsMenu, compactDetailsMenu });
            channelMenu.Name = "ChannelToolStripMenuItem";
            channelMenu.Size = new System.Drawing.Size(64, 22);
            channelMenu.Text = "Channel";
            channelMenu.Visible = false;
            // 
            // hideAllMenu
            // 
            hideAllMenu.Name = "HideAllToolStripMenuItem";
            hideAllMenu.Size = new System.Drawing.Size(173, 22);
            hideAllMenu.Text = "HideAll";
            // 
            // showAllMenu
            // 
            showAllMenu.Name = "ShowAllToolStripMenuItem";
            showAllMenu.Size = new System.Drawing.Size(173, 22);
            showAllMenu.Text = "ShowAll";
            // 
            // channelSeparator1
            // 
            channelSeparator1.Name = "toolStripSeparator4";
            channelSeparator1.Size = new System.Drawing.Size(170, 6);
            channelSeparator1.Visible = false;
            // 
            // expandChannelsMenu
            // 
            expandChannelsMenu.Checked = true;
            expandChannelsMenu.CheckState = CheckState.Checked;
            expandChannelsMenu.Name = "ExpandChannelsToolStripMenuItem";
            expandChannelsMenu.Size = new System.Drawing.Size(173, 22);
            expandChannelsMenu.Text = "Expand channels";
            expandChannelsMenu.Visible = false;
            expandChannelsMenu.Click += ExpandChannelsMenu_Click;
            // 
            // compactChannelsMenu
            // 
            compactChannelsMenu.Name = "CompactChannelsToolStripMenuItem";
            compactChannelsMenu.Size = new System.Drawing.Size(173, 22);
            compactChannelsMenu.Text = "Compact channels";
            compactChannelsMenu.Visible = false;
            compactChannelsMenu.Click += CompactChannelsMenu_Click;
            // 
            // channelSeparator2
            // 
            channelSeparator2.Name = "toolStripSeparator5";
            channelSeparator2.Size = new System.Drawing.Size(170, 6);
            channelSeparator2.Visible = false;
            // 
            // expandDetailsMenu
            // 
            expandDetailsMenu.Checked = true;
            expandDetailsMenu.CheckState = CheckState.Checked;
            expandDetailsMenu.Name = "ExpandDetailsToolStripMenuItem";
            expandDetailsMenu.Size = new System.Drawing.Size(173, 22);
            expandDetailsMenu.Text = "Expand details";
            expandDetailsMenu.Visible = false;
            expandDetailsMenu.Click += ExpandDetailsMenu_Click;
            // 
            // compactDetailsMenu
            // 
            compactDetailsMenu.Name = "CompactDetailsToolStripMenuItem";
            compactDetailsMenu.Size = new System.Drawing.Size(173, 22);
            compactDetailsMenu.Text = "Compact details";
            compactDetailsMenu.Visible = false;
            compactDetailsMenu.Click += CompactDetailsMenu_Click;
            // 
            // cursorsMenu
            // 
            cursorsMenu.DisplayStyle = ToolStripItemDisplayStyle.Text;
            cursorsMenu.DropDownItems.AddRange(new ToolStripItem[] { cursor1Menu, cursor2Menu, cursorWidthMenu });
            cursorsMenu.ImageTransparentColor = Color.Magenta;
            cursorsMenu.Name = "CursorsMenuItem";
            cursorsMenu.Size = new System.Drawing.Size(60, 22);
            cursorsMenu.Text = "Cursors";
            cursorsMenu.Visible = false;
            // 
            // cursor1Menu
            // 
            cursor1Menu.Checked = true;
            cursor1Menu.CheckState = CheckState.Checked;
            cursor1Menu.Name = "cursor1ToolStripMenuItem";
            cursor1Menu.Size = new System.Drawing.Size(140, 22);
            cursor1Menu.Text = "1";
            cursor1Menu.Click += Cursor1Menu_Click;
            // 
            // cursor2Menu
            // 
            cursor2Menu.Name = "cursor2ToolStripMenuItem";
            cursor2Menu.Size = new System.Drawing.Size(140, 22);
            cursor2Menu.Text = "2";
            cursor2Menu.Click += Cursor2Menu_Click;
            // 
            // cursorWidthMenu
            // 
            cursorWidthMenu.DropDownItems.AddRange(new ToolStripItem[] { cursorWidth1Menu, cursorWidth3Menu, cursorWidth5Menu });
            cursorWidthMenu.Name = "CursorWidthMenu";
            cursorWidthMenu.Size = new System.Drawing.Size(140, 22);
            cursorWidthMenu.Text = "cursor width";
            // 
            // cursorWidth1Menu
            // 
            cursorWidth1Menu.Name = "CursorWidth1";
            cursorWidth1Menu.Size = new System.Drawing.Size(80, 22);
            cursorWidth1Menu.Text = "1";
            cursorWidth1Menu.Click += CursorWidth1Menu_Click;
            // 
            // cursorWidth3Menu
            // 
            cursorWidth3Menu.Name = "CursorWidth3";
            cursorWidth3Menu.Size = new System.Drawing.Size(80, 22);
            cursorWidth3Menu.Text = "3";
            cursorWidth3Menu.Click += CursorWidth3Menu_Click;
            // 
            // cursorWidth5Menu
            // 
            cursorWidth5Menu.Name = "CursorWidth5";
            cursorWidth5Menu.Size = new System.Drawing.Size(80, 22);
            cursorWidth5Menu.Text = "5";
            cursorWidth5Menu.Click += CursorWidth5Menu_Click;
            // 
            // toolbarSeparator1
            // 
            toolbarSeparator1.Name = "toolStripSeparator18";
            toolbarSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // playButton
            // 
            playButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            playButton.Enabled = false;
            playButton.Image = WelneRex.Properties.Resources.play_16;
            playButton.ImageScaling = ToolStripItemImageScaling.None;
            playButton.ImageTransparentColor = Color.Magenta;
            playButton.Name = "PlayButton";
            playButton.Size = new System.Drawing.Size(23, 22);
            playButton.Text = "Play";
            playButton.Click += PlayButton_Click;
            // 
            // toolbarSeparator2
            // 
            toolbarSeparator2.Name = "toolStripSeparator19";
            toolbarSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // aboutButton
            // 
            aboutButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            aboutButton.Image = WelneRex.Properties.Resources.info;
            aboutButton.ImageScaling = ToolStripItemImageScaling.None;
            aboutButton.ImageTransparentColor = Color.Magenta;
            aboutButton.Name = "AboutToolStripMenuItem";
            aboutButton.Size = new System.Drawing.Size(23, 22);
            aboutButton.Text = "About";
            aboutButton.Click += AboutButton_Click;
            // 
            // zoomOutButton
            // 
            zoomOutButton.Alignment = ToolStripItemAlignment.Right;
            zoomOutButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            zoomOutButton.Image = (System.Drawing.Image)resources.GetObject("ZoomOutToolStripMenuItem.Image");
            zoomOutButton.ImageTransparentColor = Color.Magenta;
            zoomOutButton.Name = "ZoomOutToolStripMenuItem";
            zoomOutButton.Size = new System.Drawing.Size(23, 22);
            zoomOutButton.Text = "zo";
            zoomOutButton.Click += ZoomOutButton_Click;
            // 
            // previousZoomButton
            // 
            previousZoomButton.Alignment = ToolStripItemAlignment.Right;
            previousZoomButton.DisplayStyle = ToolStripItemDisplayStyle.Text;
            previousZoomButton.Image = (System.Drawing.Image)resources.GetObject("pz.Image");
            previousZoomButton.ImageTransparentColor = Color.Magenta;
            previousZoomButton.Name = "pz";
            previousZoomButton.Size = new System.Drawing.Size(23, 22);
            previousZoomButton.Text = "pz";
            previousZoomButton.Click += PreviousZoomButton_Click;
            // 
            // chartContainer
            // 
            chartContainer.Controls.Add(progressBar);
            chartContainer.Dock = DockStyle.Fill;
            chartContainer.Location = new System.Drawing.Point(0, 44);
            chartContainer.Margin = new Padding(0);
            chartContainer.Name = "chartcontainer";
            chartContainer.Size = new System.Drawing.Size(984, 517);
            chartContainer.TabIndex = 10;
            // 
            // progressBar
            // 
            progressBar.Dock = DockStyle.Top;
            progressBar.Location = new System.Drawing.Point(0, 0);
            progressBar.Margin = new Padding(5);
            progressBar.Name = "progressBarX1";
            progressBar.Size = new System.Drawing.Size(984, 40);
            progressBar.TabIndex = 0;
            progressBar.Text = "progressBarX2";
            progressBar.Visible = false;
            // 
            // pollTimer
            // 
            pollTimer.Interval = 250;
            pollTimer.Tick += PollTimer_Tick;
            // 
            // FrmMDI
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(984, 561);
            Controls.Add(mainLayoutPanel);
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            Margin = new Padding(5);
            MinimumSize = new System.Drawing.Size(857, 477);
            Name = "FrmMDI";
            StartPosition = FormStartPosition.CenterScreen;
            FormClosing += FrmMDI_FormClosing;
            Load += FrmMDI_Load;
            Paint += FrmMDI_Paint;
            KeyDown += FrmMDI_KeyDown;
            mainLayoutPanel.ResumeLayout(false);
            mainLayoutPanel.PerformLayout();
            mainToolStrip.ResumeLayout(false);
            mainToolStrip.PerformLayout();
            chartContainer.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
