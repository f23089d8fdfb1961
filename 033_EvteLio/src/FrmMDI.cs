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
		private float screenMultiplier;
		private MainForm.UpdateUiDelegate updateCallback;
		private ulong sampleCounter;
		private bool isReading;
		private System.Diagnostics.Stopwatch stopwatch;
		private ulong lastSampleCounter;
		private bool stopRequested;
		private List<MainForm.ChannelEntry> channelEntries;
		private Dictionary<string, bool> channelVisibility;
		private bool isPaused;
		private bool isLoading;
		private bool isSaving;
		private bool showGrid;
		private bool showLegend;
		private int lineWidth;
		private int zoomFactor;
		private System.Drawing.Color gridColor;
		private bool autoScaleX;
		private bool autoScaleY;
		private MainForm.ChartSettings chartSettings;
		private bool isRecording;
		private System.Windows.Forms.ProgressBar progressBar;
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
		private DevComponents.DotNetBar.Bar deviceBar;
		private DevComponents.DotNetBar.LabelItem deviceLabel;
		private DevComponents.DotNetBar.ComboBoxItem deviceComboBox;
		private DevComponents.Editors.ComboItem comboItem13;
		private DevComponents.Editors.ComboItem comboItem14;
		private DevComponents.DotNetBar.LabelItem labelItem1;
		private DevComponents.DotNetBar.TextBoxItem textBoxItem1;
		private DevComponents.DotNetBar.LabelItem labelItem2;
		private DevComponents.DotNetBar.ComboBoxItem comboBoxItem1;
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
		private DevComponents.DotNetBar.LabelItem labelItem3;
		private DevComponents.DotNetBar.ComboBoxItem stepComboBox;
		private DevComponents.DotNetBar.LabelItem labelItem4;
		private DevComponents.DotNetBar.ComboBoxItem percentComboBox;
		private DevComponents.DotNetBar.SuperGrid.SuperGridControl channelsGrid;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn1;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn2;
		private DevComponents.DotNetBar.Bar chartBar;
		private DevComponents.DotNetBar.LabelItem labelItem5;
		private DevComponents.DotNetBar.ComboBoxItem comboBoxItem2;
		private DevComponents.Editors.ComboItem comboItem25;
		private DevComponents.Editors.ComboItem comboItem26;
		private DevComponents.Editors.ComboItem comboItem27;
		private DevComponents.DotNetBar.LabelItem labelItem6;
		private DevComponents.DotNetBar.LabelItem labelItem7;
		private DevComponents.DotNetBar.ButtonItem buttonItem1;
		private DevComponents.DotNetBar.ComboBoxItem comboBoxItem3;
		private DevComponents.DotNetBar.TextBoxItem textBoxItem2;
		private System.Windows.Forms.Panel gridPanel;
		private DevComponents.DotNetBar.ExpandableSplitter gridSplitter;
		private System.Windows.Forms.Panel chartPanel;
		private System.ComponentModel.BackgroundWorker backgroundWorker1;
		private System.Windows.Forms.Timer acquisitionTimer;
		private System.Windows.Forms.TableLayoutPanel chartsLayoutPanel;
		private DevComponents.Editors.ComboItem comboItem28;
		private DevComponents.Editors.ComboItem comboItem29;
		private DevComponents.Editors.ComboItem comboItem30;
		private DevComponents.Editors.ComboItem comboItem31;
		private DevComponents.Editors.ComboItem comboItem32;
		private System.Windows.Forms.ToolStrip mainToolStrip;
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton1;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem1;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem2;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem3;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem4;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem5;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem6;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem7;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem8;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem9;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem10;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem11;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem12;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem13;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem14;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem15;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem16;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem17;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem18;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem19;
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton2;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem20;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem21;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem22;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem23;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem24;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem25;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton3;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem26;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem27;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem28;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem29;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem30;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem31;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem32;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem33;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem34;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem35;
		private System.Windows.Forms.ToolStripComboBox toolStripComboBox1;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem36;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem37;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem38;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator11;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem39;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem40;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem41;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem42;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator12;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem43;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem44;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem45;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem46;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem47;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem48;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem49;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem50;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem51;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem52;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem53;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem54;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem55;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem56;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator14;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem57;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator15;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem58;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem59;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem60;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator16;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem61;
		private System.Windows.Forms.ToolStripButton toolStripButton1;
		private System.Windows.Forms.ToolStripButton toolStripButton2;
		private DevComponents.DotNetBar.LabelItem labelItem8;
		private DevComponents.DotNetBar.LabelItem labelItem9;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn3;
		private DevComponents.DotNetBar.ButtonItem buttonItem2;
		private DevComponents.DotNetBar.LabelItem labelItem10;
		private DevComponents.DotNetBar.ButtonItem buttonItem3;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private DevComponents.DotNetBar.SuperGrid.SuperGridControl recordsGrid;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn4;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn5;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn6;
		private DevComponents.DotNetBar.LabelItem labelItem11;
		private System.ComponentModel.BackgroundWorker backgroundWorker2;
		private DevComponents.DotNetBar.ButtonItem buttonItem4;
		private DevComponents.DotNetBar.CircularProgressItem circularProgressItem1;
		private DevComponents.DotNetBar.CircularProgressItem circularProgressItem2;
		private DevComponents.DotNetBar.ButtonItem buttonItem5;
		private DevComponents.DotNetBar.Bar recordBar;
		private DevComponents.DotNetBar.ButtonItem buttonItem6;
		private DevComponents.DotNetBar.ButtonItem buttonItem7;
		private DevComponents.DotNetBar.ButtonItem buttonItem8;
		private DevComponents.DotNetBar.LabelItem labelItem12;
		private DevComponents.DotNetBar.LabelItem labelItem13;
		private DevComponents.DotNetBar.TextBoxItem filePrefixTextBox;
		private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn7;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.Timer startupTimer;
		private DevComponents.Editors.ComboItem comboItem33;
		private DevComponents.Editors.ComboItem comboItem34;
		private DevComponents.Editors.ComboItem comboItem35;
		
#region  DA DESIGNER
		/// <summary>
		/// Builds the main window. Field defaults are set before InitializeComponent, and the
		/// library, language, communication and oscilloscope objects are set up before the layout,
		/// chart and grid that depend on them. Event handlers are attached only at the end, so
		/// filling combo boxes and applying the configuration during start-up does not fire the
		/// change handlers.
		/// </summary>
		public MainForm()
		{
			
			// Starts at 1 so the field holds a neutral scale until the real screen-based value is
			// read after InitializeComponent.
			this.screenMultiplier = 1f;
			
			
			this.channelEntries = new List<ChannelEntry>();
			
			
			this.channelVisibility = new Dictionary<string, bool>();
			
			
			
			
			
			
			this.showGrid = true;
			this.showLegend = true;
			
			this.lineWidth = 1;
			
			this.zoomFactor = 1;
			this.gridColor = System.Drawing.Color.LightGray;
			
			this.autoScaleX = true;
			this.autoScaleY = true;
			
			
			
			this.InitializeComponent();
			
			
			System.Reflection.Assembly m = this.GetType().Assembly;
			// The multiplier is read before MacroCaricaLinguaForm, which receives it to scale the
			// translated form.
			this.screenMultiplier = screenInfo.GetScreenBasedMultiplier(this);
            // The libraries are initialised from this assembly before any other ProjectLibrary or
            // LanguageAndUIStaticClass call in this constructor.
            ProjectLibrary.InitECTLibraries(m);
            MessageModule.SendDebugMessage(9, "ECT libraries initialized");
            LanguageAndUIStaticClass.IndividuaLingua(-1);
			LanguageAndUIStaticClass.InizializzaDizionario(ProjectLibrary.MENU_SDB);
            LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, base.Name, false, this.screenMultiplier);
            MessageModule.SendDebugMessage(9, "Translation initialized");

            MessageModule.SendDebugMessage(9, "Client version in registry initialized");
			
			// Both branches set isReady to true; the only difference is that when
			// MainManuModuleIsNOTRunning returns false, extern_pending_notify_flag is set to 1.
			if (!ProcessAndWindowModule.MainManuModuleIsNOTRunning())
			{
				ProjectLibrary.extern_pending_notify_flag = 1;
				this.isReady = true;
			}
			else
			{
				this.isReady = true;
			}
			// Settings are loaded before the file prefix is copied into filePrefixTextBox, and
			// before the layout and chart are restored.
			this.LoadSettings();
			
			this.filePrefixTextBox.Text = Properties.Settings.Default.filePrefix;
			
			
			// Communication is opened before the oscilloscope object is created and before
			// FillComboBoxes loads the device list.
			ProjectLibrary.ApriComunicazione();
            MessageModule.SendDebugMessage(9, "Communication initialized");

            ProjectLibrary.MyOscilloscope = new OscilloscopeClass();
			
			
			
			// Layout is restored from the same chartsLayoutPanel, 0 and 1 arguments that
			// FrmMDI_FormClosing passes to SaveLayout, so what is saved on close is read back on
			// the next start.
			this.RestoreLayout(this.chartsLayoutPanel, 0, 1);
			
			this.InitializeChart();
			
			this.InitializeGrid();
			
			// A flag of 1, set above, is moved on to 2 once chart and grid initialisation has run.
			// Any other value is left unchanged.
			if (ProjectLibrary.extern_pending_notify_flag == 1)
			{
				ProjectLibrary.extern_pending_notify_flag = 2;
			}
			// The delegate is created once here and kept in updateCallback.
			this.updateCallback = new UpdateUiDelegate(this.UpdateUi);
			this.recordsGrid.PrimaryGrid.Rows.Clear();
			// buttonItem6 starts disabled, with recordsGrid emptied just before.
			this.buttonItem6.Enabled = false;
			
			// FillComboBoxes ends by loading the device list and selecting a device, so the view
			// is configured only after a device is chosen. AttachEventHandlers comes after both.
			this.FillComboBoxes();
			this.InitializeView();
			this.AttachEventHandlers();
			// Start-up work still pending is left to startupTimer, which is enabled only once the
			// constructor has done everything else.
			this.startupTimer.Enabled = true;
		}

		/// <summary>
		/// Every handler subscribed here has a matching unsubscription in DetachEventHandlers. The
		/// two lists must stay in step, or a handler could be left attached or be attached twice.
		/// </summary>
		private void AttachEventHandlers()
		{
			this.comboBoxItem2.SelectedIndexChanged += this.comboBoxItem2_SelectedIndexChanged;
			this.comboBoxItem3.SelectedIndexChanged += this.comboBoxItem3_SelectedIndexChanged;
			this.textBoxItem2.TextChanged += this.textBoxItem2_TextChanged;
			this.comboBoxItem1.SelectedIndexChanged += this.comboBoxItem1_SelectedIndexChanged;
			this.stepComboBox.SelectedIndexChanged += this.stepComboBox_SelectedIndexChanged;
			this.percentComboBox.SelectedIndexChanged += this.percentComboBox_SelectedIndexChanged;
			this.channelsGrid.CellValueChanged += this.channelsGrid_CellValueChanged;
		}

		private void DetachEventHandlers()
		{
			this.comboBoxItem2.SelectedIndexChanged -= this.comboBoxItem2_SelectedIndexChanged;
			this.comboBoxItem3.SelectedIndexChanged -= this.comboBoxItem3_SelectedIndexChanged;
			this.textBoxItem2.TextChanged -= this.textBoxItem2_TextChanged;
			this.comboBoxItem1.SelectedIndexChanged -= this.comboBoxItem1_SelectedIndexChanged;
			this.stepComboBox.SelectedIndexChanged -= this.stepComboBox_SelectedIndexChanged;
			this.percentComboBox.SelectedIndexChanged -= this.percentComboBox_SelectedIndexChanged;
			this.channelsGrid.CellValueChanged -= this.channelsGrid_CellValueChanged;
		}

		/// <summary>
		/// ApplyConfiguration runs before UpdateChannelsGrid.
		/// </summary>
		private void InitializeView()
		{
			this.ApplyConfiguration();
			this.UpdateChannelsGrid();
		}
		/// <summary>
		/// The step list becomes 1 followed by 10, 20, ... 100, which is 11 entries. The percent
		/// list becomes 10 to 100 in steps of 10, which is 10 entries, and is cleared first. The
		/// step list is not cleared, so a second call would append duplicates.
		/// </summary>
		private void FillComboBoxes()
		{
			this.stepComboBox.Items.Add("1");
			for (int m = 10; m <= 100; m += 10)
			{
				this.stepComboBox.Items.Add(m.ToString());
			}
			
			this.percentComboBox.Items.Clear();
			for (int o = 10; o <= 100; o += 10)
			{
				this.percentComboBox.Items.Add(o.ToString());
			}
			
			
			
			// Both flags are reset before LoadDeviceList, which ends by calling SelectDevice.
			ProjectLibrary.deviceIsSet = false;
			ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
			
			this.LoadDeviceList();
            MessageModule.SendDebugMessage(9, "Device list loaded");
		}
		/// <summary>
		/// Restores the grid panel width and expanded state that FrmMDI_FormClosing saved. Only the
		/// width is replaced; the height is kept from the current size.
		/// </summary>
		private void FrmMDI_Load(object m, EventArgs o)
		{
			Size size = this.gridPanel.Size;
			size.Width = Properties.Settings.Default.gridAndChartSliptter_SplitterDistance;
			this.gridPanel.Size = size;
			this.gridSplitter.Expanded = Properties.Settings.Default.gridPanelIsExpanded;
		}
		private void FrmMDI_FormClosing(object m, FormClosingEventArgs o)
		{
			
			// Closing is refused while acquisitionTimer is running. In that case nothing below
			// runs, so neither layout nor settings are saved.
			if (this.acquisitionTimer.Enabled)
			{
				o.Cancel = true;
				return;
			}
			
			// The layout is saved before acquisition is stopped and communication is closed.
			this.SaveLayout(this.chartsLayoutPanel, 0, 1);
			
			this.StopAcquisition();
			
			
			ProjectLibrary.ChiudiComunicazione();
			
			// Splitter state and grid width are written and saved here, to be read back in
			// FrmMDI_Load.
			Properties.Settings.Default.gridPanelIsExpanded = this.gridSplitter.Expanded;
			Properties.Settings.Default.gridAndChartSliptter_SplitterDistance = this.gridPanel.Size.Width;
			Properties.Settings.Default.Save();
			// Temporary files created since this session's start time are removed as the last step
			// of closing.
			ECTSCLibrary2.FileSystem.DeleteTemporaryFilesSinceDate(SessionInfo.Current.StartTime);
		}
		
		/// <summary>
		/// Fills deviceComboBox with the devices that have an oscilloscope and selects one. The box
		/// is disabled while it is being rebuilt.
		/// </summary>
		private void LoadDeviceList()
		{
			this.deviceComboBox.Enabled = false;
			this.deviceComboBox.Text = "";
			this.deviceComboBox.Items.Clear();
			this.deviceComboBox.Text = "";
			var text = ProjectLibrary.EvmeLorObj.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper();
			// The device saved under OscilloscopeConfiguration/DeviceBaseName is looked up, with
			// the registry device name, trimmed and upper-cased, as the default value.
			var deviceFromSettings = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", text).settingValue;
            var ecttoolApp = ProjectLibrary.MyRemotableInterface;
			var excludeAlertConditions = ProjectLibrary.MyAlterParameter;
			ProjectLibrary.EvmeLorObj.LoadDeviceList(this, ecttoolApp, excludeAlertConditions, "ECT Oscilloscope", false, false, false);
			var dataTable = ProjectLibrary.EvmeLorObj.ExpandWithMultiDevice(ProjectLibrary.EvmeLorObj.DevicesDataSet.Tables["Devices"]);
			for (int i = 0; i < dataTable.Rows.Count; i++)
			{
				// A row is listed only when ChildrenCount is 0, or when ChildrenCount is negative
				// and Main is true. Rows with a positive ChildrenCount are skipped.
				if (System.Convert.ToInt32(dataTable.Rows[i]["ChildrenCount"]) == 0 || (System.Convert.ToInt32(dataTable.Rows[i]["ChildrenCount"]) < 0 && System.Convert.ToBoolean(dataTable.Rows[i]["Main"])))
				{
					var text2 = System.Convert.ToString(dataTable.Rows[i]["DeviceName"]);
					var text3 = System.Convert.ToString(dataTable.Rows[i]["Description"]);
					if (text2 != "")
					{
						// The DtbHaOscilloscopio check uses OriginalDeviceIndex, not the loop
						// index i, because ExpandWithMultiDevice can produce a table whose rows do
						// not match the original device order.
						var submatrixIndex = System.Convert.ToInt32(dataTable.Rows[i]["OriginalDeviceIndex"]);
						if (ProjectLibrary.EvmeLorObj.DtbHaOscilloscopio(submatrixIndex))
						{
							this.deviceComboBox.Items.Add(text2);
							// Names are compared trimmed and case-insensitively. If several rows
							// match, the last one wins.
							if (text2.ToUpper().Trim() == deviceFromSettings.ToUpper().Trim())
							{
								this.deviceComboBox.Text = text2;
							}
						}
					}
				}
			}
			// When nothing matched the saved device, the first listed device is chosen. If no
			// device is listed, the text stays empty.
			if (this.deviceComboBox.Items.Count > 0 && this.deviceComboBox.Text == "")
			{
				this.deviceComboBox.Text = this.deviceComboBox.Items[0].ToString();
			}
			this.deviceComboBox.Enabled = true;
			// SelectDevice is called even when the list is empty.
			this.SelectDevice();
		}
		#endregion
	}
}
