/*
 * MainForm is the main window of an oscilloscope-style acquisition and charting tool. The
 * constructor runs a fixed sequence. It sets default field values, builds the controls,
 * initialises the ECT libraries and translations, opens communication, and creates the shared
 * OscilloscopeClass. It then restores the chart layout and user settings, fills the combo boxes
 * and loads the configuration. Handlers are attached last, and startupTimer is started.
 * FrmMDI_Load restores the splitter state that FrmMDI_FormClosing saves, and closing also saves
 * the chart layout and configuration, closes communication and deletes temporary files. Much of
 * the shared state lives in static ProjectLibrary fields and Properties.Settings.Default.
 */
using ECTSCLibrary2;
using CalneZa;
using ElneTix;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.Editors;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using System.Resources;
using DevComponents.Editors.DateTimeAdv;
using System.Runtime.CompilerServices;


namespace EvteLio
{
    public partial class MainForm : Form
	{
		private bool isAcquiring;
		private bool isReady;
		/// <summary>
		/// Holds 1 until the controls exist, then is replaced by the screen-based value that is
		/// passed to the form translation call.
		/// </summary>
		private float screenMultiplier;
		/// <summary>
		/// Set in the constructor to a delegate wrapping StepProcessingProgress.
		/// </summary>
		private MainForm.UpdateCallback updateCallback;
		private ulong runCount;
		private bool isReadingData;
		private System.Diagnostics.Stopwatch elapsedTimer;
		private ulong recordCount;
		private bool stopRequested;
		/// <summary>
		/// Keyed by string; starts empty and is filled by code outside this constructor.
		/// </summary>
		private Dictionary<string, bool> autoMinMaxByChannel;
		private bool isPaused;
		private bool isLoading;
		private bool isSaving;
		/// <summary>
		/// Defaults set in the constructor: X-axis grid lines on and Y-axes grid lines off (bool
		/// default), legend shown, line thickness 1, one cursor, light gray grid, both axes
		/// auto-scaled.
		/// </summary>
		private bool mShowXAxisGridLines;
		private bool showLegend;
		private int mLineThickness;
		private int mCursorCount;
		private System.Drawing.Color mAxisGridLineColor;
		private bool autoScaleX;
		private bool autoScaleY;
		private bool isRecording;
		/// <summary>
		/// Created empty at construction, so code reading it never sees null unless it is
		/// reassigned.
		/// </summary>
		private List<AcquisitionRecord> records = new List<AcquisitionRecord>();
		private WorkerState workerState;
		private bool isRepeatMode;
		private bool isPainted;
		private bool isFitToScreenPending;
		private bool mShowYAxesGridLines;
		private bool mEnableTooltips;
		private bool mEnableCurrentValuesOnChartBackground;
		private bool mEnableCurrentValuesOnBalloon;
		private bool mEnableAutoSplitPosition;
		private bool mEnableSavedChannelProperties;
		private System.Windows.Forms.ProgressBar chartProgressBar;
		private ZentaRio.EFIChart chart;
		private System.ComponentModel.IContainer components;
		private DevComponents.Editors.ComboItem comboItem1;
		private DevComponents.Editors.ComboItem comboItem2;
		private DevComponents.Editors.ComboItem comboItem3;
		private DevComponents.Editors.ComboItem comboItem4;
		private DevComponents.Editors.ComboItem comboItem5;
		private DevComponents.Editors.ComboItem comboItem6;
		private DevComponents.Editors.ComboItem comboItem7;
		private DevComponents.Editors.ComboItem comboItem8;
		private DevComponents.Editors.ComboItem comboItem9;
		private DevComponents.Editors.ComboItem comboItem10;
		private DevComponents.Editors.ComboItem comboItem11;
		private DevComponents.Editors.ComboItem comboItem12;
		private DevComponents.DotNetBar.Bar mainSettingsBar;
		private DevComponents.DotNetBar.LabelItem DeviceLabel;
		/// <summary>
		/// Rebuilt by LoadDeviceList; it lists only devices that report an oscilloscope.
		/// </summary>
		private DevComponents.DotNetBar.ComboBoxItem DeviceList;
		private DevComponents.Editors.ComboItem comboItem13;
		private DevComponents.Editors.ComboItem comboItem14;
		private DevComponents.DotNetBar.LabelItem BasePeriodLabel;
		private DevComponents.DotNetBar.TextBoxItem BasePeriod;
		private DevComponents.DotNetBar.LabelItem MultiplierLabel;
		private DevComponents.DotNetBar.ComboBoxItem BasePeriodMultiplier;
		private DevComponents.Editors.ComboItem comboItem15;
		private DevComponents.Editors.ComboItem comboItem16;
		private DevComponents.Editors.ComboItem comboItem17;
		private DevComponents.Editors.ComboItem comboItem18;
		private DevComponents.Editors.ComboItem comboItem19;
		private DevComponents.Editors.ComboItem comboItem20;
		private DevComponents.Editors.ComboItem comboItem21;
		private DevComponents.Editors.ComboItem comboItem22;
		private DevComponents.Editors.ComboItem comboItem23;
		private DevComponents.Editors.ComboItem comboItem24;
		private DevComponents.DotNetBar.LabelItem DataPercLabel;
		/// <summary>
		/// Receives an entry "1" followed by "10" to "100" from FillComboBoxes.
		/// </summary>
		private DevComponents.DotNetBar.ComboBoxItem DataPercentage;
		private DevComponents.DotNetBar.LabelItem DataPercentageAfterTriggerLabel;
		private DevComponents.DotNetBar.ComboBoxItem DataPercentageAfterTrigger;
		/// <summary>
		/// Its CellValueChanged is routed to OnChannelGridCellValueChanged only between
		/// AttachEventHandlers and DetachEventHandlers.
		/// </summary>
		private DevComponents.DotNetBar.SuperGrid.SuperGridControl channelEnablingGrid;
		private DevComponents.DotNetBar.SuperGrid.GridColumn EnabledChannel;
		private DevComponents.DotNetBar.SuperGrid.GridColumn ChannelName;
		private DevComponents.DotNetBar.Bar activationBar;
		private DevComponents.DotNetBar.LabelItem TriggerTypeLabel;
		private DevComponents.DotNetBar.ComboBoxItem TriggerType;
		private DevComponents.Editors.ComboItem comboItem25;
		private DevComponents.Editors.ComboItem comboItem26;
		private DevComponents.Editors.ComboItem comboItem27;
		private DevComponents.DotNetBar.LabelItem TriggerChannelNameLabel;
		private DevComponents.DotNetBar.LabelItem TriggerVariableValueLabel;
		private DevComponents.DotNetBar.ButtonItem ReloadDataButton;
		private DevComponents.DotNetBar.ComboBoxItem TriggerChannelNameList;
		private DevComponents.DotNetBar.TextBoxItem TriggerChannelValue;
		private System.Windows.Forms.Panel gridPanel;
		private DevComponents.DotNetBar.ExpandableSplitter gridAndChartExpandableSplitter;
		private System.Windows.Forms.Panel chartPanel;
		private System.ComponentModel.BackgroundWorker updatingChartBackgroundWorker;
		/// <summary>
		/// While this timer is enabled, FrmMDI_FormClosing cancels the close.
		/// </summary>
		private System.Windows.Forms.Timer reloadOperationTimer;
		private System.Windows.Forms.TableLayoutPanel chartTableLayout;
		private DevComponents.Editors.ComboItem comboItem28;
		private DevComponents.Editors.ComboItem comboItem29;
		private DevComponents.Editors.ComboItem comboItem30;
		private DevComponents.Editors.ComboItem comboItem31;
		private DevComponents.Editors.ComboItem comboItem32;
		private System.Windows.Forms.ToolStrip mainToolStrip;
		private System.Windows.Forms.ToolStripDropDownButton FileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem OpenMenu_Quick;
		private System.Windows.Forms.ToolStripMenuItem OpenMenu_Quick_Select_Channels;
		private System.Windows.Forms.ToolStripMenuItem OpenMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu_Quick;
		private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu_Quick_Select_Channels;
		private System.Windows.Forms.ToolStripMenuItem OpenFileForComparisonMenu;
		private System.Windows.Forms.ToolStripMenuItem OffsetMenuGroup;
		private System.Windows.Forms.ToolStripMenuItem offsetValueToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem offsetBetween2XValuesToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem CloseComparisonFileMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem PrintToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportImage;
		private System.Windows.Forms.ToolStripMenuItem ExportToCsvFileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportToEBLfileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportToMDFFileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem ExportTo2DFormatToolStripMenuItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripMenuItem ExitToolStripMenuItem;
		private System.Windows.Forms.ToolStripDropDownButton CursorsMenuItem;
		private System.Windows.Forms.ToolStripMenuItem cursor1ToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem cursor2ToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem CursorWidthMenu;
		private System.Windows.Forms.ToolStripMenuItem CursorWidth1;
		private System.Windows.Forms.ToolStripMenuItem CursorWidth3;
		private System.Windows.Forms.ToolStripMenuItem CursorWidth5;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator18;
		private System.Windows.Forms.ToolStripDropDownButton OptionsMenu;
		private System.Windows.Forms.ToolStripMenuItem TTHelpMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
		private System.Windows.Forms.ToolStripMenuItem ValuesOnChartBackgroundMenu;
		private System.Windows.Forms.ToolStripMenuItem ValuesOnBalloonMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
		private System.Windows.Forms.ToolStripMenuItem AutoSplitPositionMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
		private System.Windows.Forms.ToolStripMenuItem ApplySavedChannelPropertiesMenu;
		private System.Windows.Forms.ToolStripMenuItem ClearHistoryMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
		private System.Windows.Forms.ToolStripMenuItem LayoutListManagementMenu;
		private System.Windows.Forms.ToolStripMenuItem FileBasedLayoutListMenu;
		private System.Windows.Forms.ToolStripMenuItem CommonLayoutListMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator14;
		private System.Windows.Forms.ToolStripMenuItem SegmentCountToolStripMenuItem;
		private System.Windows.Forms.ToolStripComboBox SegmentCountCombo;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator11;
		private System.Windows.Forms.ToolStripMenuItem BackgroundColorMenu;
		private System.Windows.Forms.ToolStripMenuItem BlackBackgroundMenu;
		private System.Windows.Forms.ToolStripMenuItem WhiteBackgroundMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
		private System.Windows.Forms.ToolStripMenuItem AxesGridManagementMenu;
		private System.Windows.Forms.ToolStripMenuItem showXAxisGridLinesMenu;
		private System.Windows.Forms.ToolStripMenuItem showYAxesGridLinesMenu;
		private System.Windows.Forms.ToolStripMenuItem axesGridLinesColorMenu;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator12;
		private System.Windows.Forms.ToolStripMenuItem eventToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem eventLineWidth;
		private System.Windows.Forms.ToolStripMenuItem EventWidth1;
		private System.Windows.Forms.ToolStripMenuItem EventWidth3;
		private System.Windows.Forms.ToolStripMenuItem EventWidth5;
		private System.Windows.Forms.ToolStripMenuItem eventLinePattern;
		private System.Windows.Forms.ToolStripMenuItem eventSolidLine;
		private System.Windows.Forms.ToolStripMenuItem eventDashLine;
		private System.Windows.Forms.ToolStripMenuItem eventDashDotLine;
		private System.Windows.Forms.ToolStripMenuItem eventDotLine;
		private System.Windows.Forms.ToolStripMenuItem eventSmallDotLine;
		private System.Windows.Forms.ToolStripMenuItem eventLineColor;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
		private System.Windows.Forms.ToolStripMenuItem showEventOffset;
		private System.Windows.Forms.ToolStripMenuItem showEventIndex;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator15;
		private System.Windows.Forms.ToolStripMenuItem BandsVisibility;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
		private System.Windows.Forms.ToolStripMenuItem UserInteractionWhileOpeningFilesMenuItem;
		private System.Windows.Forms.ToolStripMenuItem AutomaticallyDeleteDuplicateChannelsMenuItem;
		private System.Windows.Forms.ToolStripMenuItem AskTheUserWhetherToShowDuplicateChannelsMenuItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator17;
		private System.Windows.Forms.ToolStripMenuItem dateAxisToolStripMenuItem;
		private System.Windows.Forms.ToolStripButton ZoomOutToolStripMenuItem;
		private System.Windows.Forms.ToolStripButton pz;
		private DevComponents.DotNetBar.LabelItem labelCounter;
		private DevComponents.DotNetBar.LabelItem labelPeriod;
		private DevComponents.DotNetBar.SuperGrid.GridColumn AutoScale;
		private DevComponents.DotNetBar.ButtonItem SingleRunButton;
		private DevComponents.DotNetBar.LabelItem InfoMessage;
		private DevComponents.DotNetBar.ButtonItem StartStopButton;
		private System.Windows.Forms.SplitContainer ChannelList_History_Splitter;
		/// <summary>
		/// Rows are cleared in the constructor, so every session starts with an empty history.
		/// </summary>
		private DevComponents.DotNetBar.SuperGrid.SuperGridControl history;
		private DevComponents.DotNetBar.SuperGrid.GridColumn Index;
		private DevComponents.DotNetBar.SuperGrid.GridColumn DateAndTime;
		private DevComponents.DotNetBar.SuperGrid.GridColumn ChartColumn;
		private DevComponents.DotNetBar.LabelItem separator1;
		private System.ComponentModel.BackgroundWorker downloadingBackgroundWorker;
		private DevComponents.DotNetBar.ButtonItem RefreshButton;
		private DevComponents.DotNetBar.CircularProgressItem downloadingProgressCircle;
		private DevComponents.DotNetBar.CircularProgressItem showingProgressCircle;
		private DevComponents.DotNetBar.ButtonItem AboutButton;
		private DevComponents.DotNetBar.Bar HistoryBar;
		private DevComponents.DotNetBar.ButtonItem ExportItem;
		private DevComponents.DotNetBar.ButtonItem ExportMDF;
		private DevComponents.DotNetBar.ButtonItem ExportCSV;
		private DevComponents.DotNetBar.LabelItem separatorP;
		private DevComponents.DotNetBar.LabelItem FilePrefixLabel;
		/// <summary>
		/// Filled from the filePrefix setting right after settings are reloaded.
		/// </summary>
		private DevComponents.DotNetBar.TextBoxItem PrefixBox;
		private DevComponents.DotNetBar.SuperGrid.GridColumn ChannelDisplayName;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		/// <summary>
		/// Enabled as the last step of the constructor, after every handler is attached.
		/// </summary>
		private System.Windows.Forms.Timer startupTimer;
		private DevComponents.Editors.ComboItem comboItem33;
		private DevComponents.Editors.ComboItem comboItem34;
		private DevComponents.Editors.ComboItem comboItem35;
		
#region  DA DESIGNER
		public MainForm()
		{
			
			// Placeholder scale factor used until the screen-based multiplier can be read from the
			// created form.
			this.screenMultiplier = 1f;
			
			
			
			
			// The remaining fields not set here keep their type defaults: false, 0 or null.
			this.autoMinMaxByChannel = new Dictionary<string, bool>();
			
			
			
			
			
			
			this.mShowXAxisGridLines = true;
			this.showLegend = true;
			
			this.mLineThickness = 1;
			
			this.mCursorCount = 1;
			this.mAxisGridLineColor = System.Drawing.Color.LightGray;
			
			this.autoScaleX = true;
			this.autoScaleY = true;
			
			
			
			// Creates the controls; every later step that touches PrefixBox, history, ExportItem
			// or the combo boxes depends on this having run first.
			this.InitializeComponent();
			
			
			// The assembly of the concrete form type is handed to the ECT library initialisation.
			System.Reflection.Assembly m = this.GetType().Assembly;
			// Computed before the translation step because MacroCaricaLinguaForm receives this
			// multiplier.
			this.screenMultiplier = screenInfo.GetScreenBasedMultiplier(this);
            ProjectLibrary.InitECTLibraries(m);
            MessageModule.SendDebugMessage(9, "ECT libraries initialized");
            // Translation runs in three steps in this order: IndividuaLingua with -1, the
            // dictionary from MENU_SDB, then application to this form by its Name.
            LanguageAndUIStaticClass.IndividuaLingua(-1);
			LanguageAndUIStaticClass.InizializzaDizionario(ProjectLibrary.MENU_SDB);
            LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, base.Name, false, this.screenMultiplier);
            MessageModule.SendDebugMessage(9, "Translation initialized");

            MessageModule.SendDebugMessage(9, "Client version in registry initialized");
			
			// isReady ends true on both branches. The branch only decides whether
			// extern_pending_notify_flag moves to its first stage, which is advanced later in the
			// constructor.
			if (!ProcessAndWindowModule.MainManuModuleIsNOTRunning())
			{
				ProjectLibrary.extern_pending_notify_flag = StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA;
				this.isReady = true;
			}
			else
			{
				this.isReady = true;
			}
			// Settings are loaded before the file prefix is copied into PrefixBox, and
			// before the layout and chart are restored.
			Properties.Settings.Default.Reload();
			
			this.PrefixBox.Text = Properties.Settings.Default.filePrefix;
			
			
			// Communication is opened before the OscilloscopeClass is created and before the
			// device list is loaded. FrmMDI_FormClosing closes it again.
			ProjectLibrary.ApriComunicazione();
            MessageModule.SendDebugMessage(9, "Communication initialized");

            ProjectLibrary.MyOscilloscope = new OscilloscopeClass();
			
			
			
			// Layout is restored from the same chartTableLayout, 0 and 1 arguments that
			// FrmMDI_FormClosing passes to RemoveChart, so what is saved on close is read back on
			// the next start.
			this.AddChart(this.chartTableLayout, 0, 1);
			
			// User settings are loaded after the chart has been added, and interface translations
			// are applied after that.
			this.LoadUserSettings();
			
			this.ApplyInterfaceTranslations();
			
			// The flag is advanced to its second stage only if the earlier branch set the first
			// stage; otherwise it is left as it was.
			if (ProjectLibrary.extern_pending_notify_flag == StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA)
			{
				ProjectLibrary.extern_pending_notify_flag = StaticWindowsMessageClass.RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE;
			}
			// The delegate points at StepProcessingProgress on this instance.
			this.updateCallback = new UpdateCallback(this.StepProcessingProgress);
			this.history.PrimaryGrid.Rows.Clear();
			// ExportItem starts disabled, with history emptied just before.
			this.ExportItem.Enabled = false;
			
			// Combo items are created before InitializeView, so the configuration loaders find the
			// lists already populated.
			this.FillComboBoxes();
			this.InitializeView();
			// Handlers are attached only after the items and configuration are in place. The
			// control changes made by those steps therefore do not pass through these
			// subscriptions.
			this.AttachEventHandlers();
			this.startupTimer.Enabled = true;
		}

		/// <summary>
		/// Subscribes seven change handlers. Calling it twice without DetachEventHandlers would
		/// subscribe each one twice, and each would then run twice per change.
		/// </summary>
		private void AttachEventHandlers()
		{
			this.TriggerType.SelectedIndexChanged += this.TriggerType_Changed;
			this.TriggerChannelNameList.SelectedIndexChanged += this.TriggerChannelName_Changed;
			this.TriggerChannelValue.TextChanged += this.TriggerChannelValue_Changed;
			this.BasePeriodMultiplier.SelectedIndexChanged += this.BasePeriodMultiplier_Changed;
			this.DataPercentage.SelectedIndexChanged += this.DataPercentage_Changed;
			this.DataPercentageAfterTrigger.SelectedIndexChanged += this.DataPercentageAfterTrigger_Changed;
			this.channelEnablingGrid.CellValueChanged += this.OnChannelGridCellValueChanged;
		}

		/// <summary>
		/// Removes the same seven handlers that AttachEventHandlers adds. This lets code change
		/// these controls without the handlers firing, provided AttachEventHandlers follows.
		/// Removing a handler that is not subscribed does nothing.
		/// </summary>
		private void DetachEventHandlers()
		{
			this.TriggerType.SelectedIndexChanged -= this.TriggerType_Changed;
			this.TriggerChannelNameList.SelectedIndexChanged -= this.TriggerChannelName_Changed;
			this.TriggerChannelValue.TextChanged -= this.TriggerChannelValue_Changed;
			this.BasePeriodMultiplier.SelectedIndexChanged -= this.BasePeriodMultiplier_Changed;
			this.DataPercentage.SelectedIndexChanged -= this.DataPercentage_Changed;
			this.DataPercentageAfterTrigger.SelectedIndexChanged -= this.DataPercentageAfterTrigger_Changed;
			this.channelEnablingGrid.CellValueChanged -= this.OnChannelGridCellValueChanged;
		}

		/// <summary>
		/// LoadConfiguration runs before LoadChannelConfiguration.
		/// </summary>
		private void InitializeView()
		{
			this.LoadConfiguration();
			this.LoadChannelConfiguration();
		}
		private void FillComboBoxes()
		{
			// Entries are appended to whatever the list already holds. The result is "1", "10",
			// "20" up to "100": eleven entries.
			this.DataPercentage.Items.Add("1");
			for (int m = 10; m <= 100; m += 10)
			{
				this.DataPercentage.Items.Add(m.ToString());
			}
			
			// This list is cleared first and then gets "10" to "100" in steps of 10. That gives
			// ten entries, with no "1".
			this.DataPercentageAfterTrigger.Items.Clear();
			for (int o = 10; o <= 100; o += 10)
			{
				this.DataPercentageAfterTrigger.Items.Add(o.ToString());
			}
			
			
			
			// Both flags are reset before LoadDeviceList, which ends by calling HandleDeviceSelection.
			ProjectLibrary.deviceIsSet = false;
			ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
			
			// LoadDeviceList ends by calling HandleDeviceSelection, so a device choice is
			// processed while the combo boxes are being filled, before InitializeView.
			this.LoadDeviceList();
            MessageModule.SendDebugMessage(9, "Device list loaded");
		}
		/// <summary>
		/// Restores the grid panel width and the expanded state that FrmMDI_FormClosing stores.
		/// Only the width is changed; the panel keeps its current height.
		/// </summary>
		private void FrmMDI_Load(object sender, EventArgs e)
		{
			Size size = this.gridPanel.Size;
			size.Width = Properties.Settings.Default.gridAndChartSliptter_SplitterDistance;
			this.gridPanel.Size = size;
			this.gridAndChartExpandableSplitter.Expanded = Properties.Settings.Default.gridPanelIsExpanded;
		}
		/// <summary>
		/// Saving is done in a fixed order. The chart layout is removed and stored, the
		/// configuration is saved, communication is closed, splitter settings are written, and
		/// temporary files are deleted.
		/// </summary>
		private void FrmMDI_FormClosing(object sender, FormClosingEventArgs e)
		{
			
			// Closing is refused while reloadOperationTimer is running. In that case nothing below
			// runs, so neither layout nor settings are saved.
			if (this.reloadOperationTimer.Enabled)
			{
				e.Cancel = true;
				return;
			}
			
			// Uses the same table layout and 0, 1 arguments as the AddChart call in the
			// constructor.
			this.RemoveChart(this.chartTableLayout, 0, 1);
			
			this.SaveConfiguration();
			
			
			ProjectLibrary.ChiudiComunicazione();
			
			// These two values are the ones FrmMDI_Load reads on the next start.
			// Properties.Settings.Default.Save on the next line persists them.
			Properties.Settings.Default.gridPanelIsExpanded = this.gridAndChartExpandableSplitter.Expanded;
			Properties.Settings.Default.gridAndChartSliptter_SplitterDistance = this.gridPanel.Size.Width;
			Properties.Settings.Default.Save();
			// Removes temporary files dated from the start time of the current session onward.
			ECTSCLibrary2.FileSystem.DeleteTemporaryFilesSinceDate(SessionInfo.Current.StartTime);
		}
		
		/// <summary>
		/// Fills DeviceList with the devices that have an oscilloscope and selects one. The box
		/// is disabled while it is being rebuilt.
		/// </summary>
		private void LoadDeviceList()
		{
			// The box is emptied twice, before and after Items.Clear, and stays disabled until the
			// loop below has finished.
			this.DeviceList.Enabled = false;
			this.DeviceList.Text = "";
			this.DeviceList.Items.Clear();
			this.DeviceList.Text = "";
			// The registry device name is trimmed and upper-cased, then passed as the last
			// argument of GetSetting for section OscilloscopeConfiguration and key DeviceBaseName.
			// The returned settingValue is what list entries are matched against.
			var registryDeviceBaseName = ProjectLibrary.EvmeLorObj.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper();
			var deviceFromSettings = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", registryDeviceBaseName).settingValue;
            var ecttoolApp = ProjectLibrary.MyRemotableInterface;
			var excludeAlertConditions = ProjectLibrary.MyAlterParameter;
			// Fills the library device data. The Devices table of DevicesDataSet is read right
			// after this call and expanded for multi-device entries.
			ProjectLibrary.EvmeLorObj.LoadDeviceList(this, ecttoolApp, excludeAlertConditions, "ECT Oscilloscope", false, false, true);
			var dataTable = ProjectLibrary.EvmeLorObj.ExpandWithMultiDevice(ProjectLibrary.EvmeLorObj.DevicesDataSet.Tables["Devices"]);
			for (int i = 0; i < dataTable.Rows.Count; i++)
			{
				// A row is kept when ChildrenCount is 0, or when it is negative and Main is true.
				// For example, 2 is skipped, -1 with Main false is skipped, and -1 with Main true
				// is kept.
				if (System.Convert.ToInt32(dataTable.Rows[i]["ChildrenCount"]) == 0 || (System.Convert.ToInt32(dataTable.Rows[i]["ChildrenCount"]) < 0 && System.Convert.ToBoolean(dataTable.Rows[i]["Main"])))
				{
					var deviceName = System.Convert.ToString(dataTable.Rows[i]["DeviceName"]);
					var description = System.Convert.ToString(dataTable.Rows[i]["Description"]);
					// Rows with an empty DeviceName are skipped before any oscilloscope check.
					if (deviceName != "")
					{
						// The oscilloscope check uses the row's OriginalDeviceIndex value, not the
						// row position i in the expanded table.
						var submatrixIndex = System.Convert.ToInt32(dataTable.Rows[i]["OriginalDeviceIndex"]);
						if (ProjectLibrary.EvmeLorObj.DtbHaOscilloscopio(submatrixIndex))
						{
							this.DeviceList.Items.Add(deviceName);
							// The match ignores case and surrounding spaces. If several rows
							// match, the last one wins, because Text is overwritten on each match.
							if (deviceName.ToUpper().Trim() == deviceFromSettings.ToUpper().Trim())
							{
								this.DeviceList.Text = deviceName;
							}
						}
					}
				}
			}
			// When no device matched the stored name, the first listed device is chosen. With an
			// empty list, Text stays "".
			if (this.DeviceList.Items.Count > 0 && this.DeviceList.Text == "")
			{
				this.DeviceList.Text = this.DeviceList.Items[0].ToString();
			}
			this.DeviceList.Enabled = true;
			// HandleDeviceSelection is called even when the list is empty.
			this.HandleDeviceSelection();
		}
		#endregion
	}
}
