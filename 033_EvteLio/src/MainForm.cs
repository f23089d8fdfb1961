/*
 * Main window logic for an oscilloscope-style view of a device's channels. It sets every menu,
 * grid header and toolbar label from the interface translation table, creates and tears down the
 * chart control, and reacts to a device choice. That reaction reads the device's sampling
 * settings, lists the channels that resolve to exactly one configuration row and one scaling row,
 * then builds a chart session from the channels the user ticked. Control runs
 * HandleDeviceSelection, ReadDeviceSettings, PopulateChannelGrid, LoadChannelConfiguration,
 * AddChart, SetDataForCharting, then CreateChartSession. State is shared through the chart field,
 * autoMinMaxByChannel and the static ProjectLibrary fields, so the grid must be filled before
 * SetDataForCharting reads it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Diagnostics;
using System.Collections.Generic;
using System.IO;
using Microsoft.VisualBasic;
using System.Data;

using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Primitives;
using DevComponents.DotNetBar.SuperGrid.Style;
using DevComponents.DotNetBar.Controls;

using GallaNor;
using CalneZa;
using ElneTix;
using ECTServer;
using DorroLio;
using ECTSCLibrary2;
using ZentaRio;
using System.Security.Cryptography;
using RemoteDeviceManagementInterface;
using RemotableChartValueGetSetInterface;

namespace EvteLio
{
	public partial class MainForm : Form
	{
		/// <summary>
		/// Replaces the visible text of the menus, the channel and history grid headers and the
		/// toolbar with translated strings. Each value comes from TranslationBaseOnInterfaceTable
		/// with a fixed key, so the text changes only when this method runs again after the
		/// selected language changes.
		/// </summary>
		private void ApplyInterfaceTranslations()
		{
			FileToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("File");

			OpenMenu_Quick.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q");
			OpenMenu_Quick_Select_Channels.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q_ChannelSelection");
			OpenMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open");
			
			OpenFileForComparisonMenu_Quick.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q");
			OpenFileForComparisonMenu_Quick_Select_Channels.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q_ChannelSelection");
			OpenFileForComparisonMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare");
			CloseComparisonFileMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CloseCompare");
			
			PrintToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Print");
			
			ExportToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export");
			ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportTC");
			ExportImage.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportImage");
			ExportToCsvFileToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportCSV");
			ExportToEBLfileToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportEBL");
			ExportToMDFFileToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportMDF");
			ExportTo2DFormatToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export2D");
			
			ExitToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Exit");

			pz.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom");
			ZoomOutToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ZoomOut");

			CursorsMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");
			CursorWidthMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CursorWidth");
			OffsetMenuGroup.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Offset");
			offsetValueToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetValue");
			offsetBetween2XValuesToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetBetween2XValues");

			OptionsMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");

			BackgroundColorMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BackgroundColor");
			BlackBackgroundMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BlackBackground");
			WhiteBackgroundMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("WhiteBackground");
			AxesGridManagementMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AxesGridManagement");
			showXAxisGridLinesMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheXAxisGrid");
			showYAxesGridLinesMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheYAxesGrid");
			axesGridLinesColorMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SetAxisGridColour");

			LayoutListManagementMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalogManagement");
			FileBasedLayoutListMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_File");
			CommonLayoutListMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_Common");

			SegmentCountToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SegmentCount");

			CursorsMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");
			eventToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Events");
			eventLineWidth.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineWidth");
			eventLinePattern.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern");
			eventLineColor.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineColor");
			showEventOffset.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventOffset");
			showEventIndex.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventIndex");

			eventSolidLine.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Solid");
			eventDashLine.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dash");
			eventDashDotLine.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_DashDot");
			eventDotLine.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dot");
			eventSmallDotLine.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_SmallDot");
			
			OptionsMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");

			TTHelpMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChartToolTip");
			ValuesOnBalloonMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnBalloon");
			AutoSplitPositionMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutoSplitPosition");
			ValuesOnChartBackgroundMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnChartBackground");
			ApplySavedChannelPropertiesMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ApplySavedChannelProperties");
			ClearHistoryMenu.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ClearChannelPropertiesHistory");
			UserInteractionWhileOpeningFilesMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("UserInteractionWhileOpeningFiles");
			AutomaticallyDeleteDuplicateChannelsMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutomaticallyDeleteDuplicateChannels");
			AskTheUserWhetherToShowDuplicateChannelsMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AskTheUserWhetherToShowDuplicateChannels");

			// Grid columns are looked up by name, so these keys must match the column names the
			// grids were built with.
			channelEnablingGrid.PrimaryGrid.Columns["ChannelName"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_ChannelName");
			channelEnablingGrid.PrimaryGrid.Columns["ChannelDisplayName"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_ChannelDisplayName");
			channelEnablingGrid.PrimaryGrid.Columns["EnabledChannel"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_Enabled");
			channelEnablingGrid.PrimaryGrid.Columns["AutoScale"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_AutoScale");

			history.PrimaryGrid.Columns["Index"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_Index");
			history.PrimaryGrid.Columns["DateAndTime"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_DateAndTime");

			DeviceLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DEVICE");
			BasePeriodLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BASEPERIOD");
			DataPercLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATABUFFERPERCENTAGE");
			DataPercentageAfterTriggerLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATAPERCENTAGEAFTERTRIGGER");
			TriggerTypeLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERTYPE");
			TriggerVariableValueLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERCHANNELREFERENCEVALUE");
			StartStopButton.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("STARTSTOP");
			SingleRunButton.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SINGLERUN");
			// The reload button shows its translated text as a tooltip, not as a caption.
			ReloadDataButton.Tooltip = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("RELOADDATA");
			ExportItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALL");
			ExportMDF.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLMDF");
			ExportCSV.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLCSV");
			FilePrefixLabel.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("FILEPREFIX");
		}
		
		/// <summary>
		/// Tears down the current chart so a later AddChart builds a fresh one. Calling it when no
		/// chart exists does nothing.
		/// </summary>
		private void RemoveChart(TableLayoutPanel parentTable,int controlColumnIndex,int controlRowIndex)
		{
			if (chart != null) {
				// Layout changes are saved first, while the chart is still alive and holds them.
				chart.SaveAllLayoutIfChanged();
				// Removes whatever control occupies the given cell of the table, so the caller
				// must pass the cell where the chart was added.
				parentTable.Controls.Remove(parentTable.GetControlFromPosition(controlColumnIndex, controlRowIndex));
				// The chart's background worker is stopped before Dispose, using the form title as
				// the argument.
				chart.StopWorker(this.Text);
				chart.Dispose();
				// Nulling the field is what lets AddChart and the null checks elsewhere treat the
				// chart as absent.
				chart = null;
			}
		}
		
		/// <summary>
		/// Ensures a chart sits in the given table cell. When one already exists it is reused and
		/// only its changed layout is saved, so repeated device selections keep a single chart
		/// instance.
		/// </summary>
		private void AddChart(TableLayoutPanel parentTable,int controlColumnIndex,int controlRowIndex)
		{
			if (chart == null) {
				chartProgressBar = new ProgressBar();
				// Each new chart gets a new progress bar, the current process id, oscilloscope
				// mode, this form as owner, and the two remote objects held by ProjectLibrary.
				chart = new EFIChart(Process.GetCurrentProcess().Id, EFIChart.ChartMode.OSCILLOSCOPEMODE, this, ProjectLibrary.MyRemotableInterfaceAC, ProjectLibrary.EvmeLorACObj, chartProgressBar);
				// Any resize of the chart runs the same handler as the apply-layout command, so
				// the layout is reapplied at the new size.
				chart.Resize += new System.EventHandler(this.OnApplyLayoutClicked);
				chart.ZoomEvent += new System.EventHandler(this.OnChartZoomChanged);
				// Both the menu-refresh event and a change of current file run the same status
				// refresh.
				chart.SetMainFormMenu += new System.EventHandler(this.OnChartStatusRefresh);
				chart.CurrentFileChanged += new System.EventHandler(this.OnChartStatusRefresh);
				chart.Visible = true;
				chart.Dock = DockStyle.Fill;
				// Snapping is switched on so cursors land on real samples rather than between
				// them.
				chart.SnapToNearestDataPoint(true);
				parentTable.Controls.Add(chart, controlColumnIndex, controlRowIndex);
			}
			else {
				chart.SaveAllLayoutIfChanged();
			}
		}
		
		//seleziona il dispositivo su cui applicare la definizione del canale scope
		private void HandleDeviceSelection()
		{
			// Any pending layout change is saved before the device, and with it the channel set,
			// may change.
			if (chart != null) {
				chart.SaveAllLayoutIfChanged();
			}
			
			// With no device text nothing happens. The same holds for any dialog result other than
			// Yes or No.
			if(DeviceList.Text != "") {
				MsgBoxResult bSel = ProjectLibrary.SelectDevice(this, DeviceList.Text);
				// Yes marks the device as set and refreshes settings, channels and chart, then the
				// chart status items. The toolbar state is refreshed inside
				// LoadChannelConfiguration.
				if (bSel == MsgBoxResult.Yes) {
					ProjectLibrary.deviceIsSet = true;
					ReadDeviceSettings();
					PopulateChannelGrid();
					LoadChannelConfiguration();
					UpdateChartStatusItems();
				}
				else if (bSel == MsgBoxResult.No){
					// No clears both flags, but still reloads settings and channels so the
					// controls reflect the current device data.
					ProjectLibrary.deviceIsSet = false;
					ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
					ReadDeviceSettings();
					PopulateChannelGrid();
					LoadChannelConfiguration();
					UpdateToolbarEnabledState();
				}
			}
		}
		
		/// <summary>
		/// Makes sure the chart exists in column 0, row 1 of chartTableLayout, then tries to build
		/// its data. The result is kept in oscilloscopeConfigurationIsLoaded, and the toolbar is
		/// refreshed on both paths.
		/// </summary>
		private void LoadChannelConfiguration()
		{
			AddChart(chartTableLayout, 0, 1);
			if (SetDataForCharting()) {
				ProjectLibrary.oscilloscopeConfigurationIsLoaded = true;
				// Only after a successful load does the chart fill, by reference, the dictionary
				// that maps channel GUIDs to factory names.
				chart.GetChannelBaseData(ref ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary);
				UpdateToolbarEnabledState();
			}
			else {
				ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
				UpdateToolbarEnabledState();
			}
		}

		//Imposta il periodo di campionamento e l'opzione pre-trigger
		private void ReadDeviceSettings()
		{
			// Fills the toolbar from device values read through the server: base period, buffer
			// percentage and percentage after trigger. The trigger type and reference value go
			// back to their defaults.
			string val = "";
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref val);
			// "#" or an empty string means the value could not be read, and "#" is then shown as
			// the period.
			if ((val == "#") || (val == "")) {
				BasePeriod.Text = "#";
			}
			else {
				// The raw value is divided by 1000 before formatting, so a reading of "2500"
				// becomes 2.5 and is shown with the StringModule call using 2 and "." as its
				// arguments.
				BasePeriod.Text = StringModule.NUM_to_STRINGA_decimali_significativi(Convert.ToDouble(val) / 1000, 2, ".");
			}
			
			// The multiplier always resets to its first entry, showing "1".
			BasePeriodMultiplier.SelectedIndex = 0;
			BasePeriodMultiplier.Text = "1";
			BasePeriodMultiplier.Enabled = true;
			
			val = "";
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_DataBufferPercentageAddress.name, ref val);
			// A zero, unreadable or empty buffer percentage is treated as 100, so the combo never
			// starts at 0%.
			if (val == "0" || val == "#" || val == "") {
				val = "100";
			}
			
			// The device value may not be one of the combo's entries, so the nearest entry is
			// shown instead. A non-numeric reply other than "#" would make Convert.ToInt32 throw.
			SelectClosestItem(DataPercentage, Convert.ToInt32(val));
			DataPercentage.Enabled = true;
			
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_AfterTriggerEventDataBufferPercentageAddress.name, ref val);
			// An unreadable after-trigger percentage falls back to 0.
			if ((val == "#") || (val == "")) {
				val = "0";
			}
			
			SelectClosestItem(DataPercentageAfterTrigger, Convert.ToInt32(val));
			DataPercentageAfterTrigger.Enabled = true;

			// The first trigger type is selected and the reference value is set to 0 on every
			// device read, whatever the device reports.
			TriggerType.SelectedIndex = 0;
			TriggerType.Text = Convert.ToString(TriggerType.Items[0]);
			TriggerChannelValue.Text = "0";
		}
		
		/// <summary>
		/// Shows in the combo the entry whose integer value is nearest to val. The combo must have
		/// at least one entry and every entry must be a string holding an integer. The first entry
		/// is only a fallback, because the loop checks every entry including that one.
		/// </summary>
		private void SelectClosestItem(DevComponents.DotNetBar.ComboBoxItem CI, int val)
		{
			string s = Convert.ToString(CI.Items[0]);
			int delta = int.MaxValue;
			
			foreach (string c in CI.Items) {
				int selv = Convert.ToInt32(c);
				
				// Strict less-than keeps the earliest entry on a tie. With entries 25, 50, 75, 100
				// and val 60, 50 wins with distance 10 against 15 for 75. With entries 40, 60 and
				// val 50, 40 wins because it came first.
				if (Math.Abs(selv - val) < delta) {
					s = c;
					delta = Math.Abs(selv - val);
				}
			}
			// Only Text is set, not SelectedIndex.
			CI.Text = s;
		}
		
		//Segnali da visualizzare
		private void PopulateChannelGrid()
		{
			//Tabella dei canali selezionabili
			//Init table of selectabile channels
			channelEnablingGrid.PrimaryGrid.Rows.Clear();

			// The trigger list is rebuilt together with the grid, so both always show the same
			// channels.
			TriggerChannelNameList.Items.Clear();
			
			// 200 is the minimum width of the trigger combo and its drop-down. Longer channel
			// names widen it below.
			float maxChannelNameItemWidth = 200;
			
			//Loop sui segnali della configurazione oscilloscopio
			//Loop on signals of oscilloscope configuration
			foreach (ProjectLibrary.OscilloscopeChannel oSC in ProjectLibrary.MyOscilloscope.OscilloscopeChannels) {
				string sSelect = "";
				// ELF-oriented devices identify channels by factory name, compared as a quoted
				// string. Other devices use a numeric table address.
				if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
				{
					sSelect = "(FactoryName = '" + oSC.name + "')";
				}
				else
				{
					// Asterisks are removed so the name fits a numeric filter. A channel "*12"
					// produces "(TabAdr=12)".
					sSelect = "(TabAdr=" + oSC.name.Replace("*", "") + ")";
				}
				
				//Ricerca del segnale nella tabella generale di configurazione curentDeviceAllChannelTable
				//Search for the signal in the general configuration table currentDeviceAllChannelTable
				DataRow[] dR = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(sSelect);
				// A channel is listed only when its filter matches exactly one configuration row
				// and that row's scaling ID matches exactly one scaling row. Channels with no
				// match, or with duplicates, are silently left out. SetDataForCharting applies the
				// same test again.
				if (dR.Length == 1 && ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(dR[0]["Channel_ScalingID"]) + "'").Length == 1) {				
					//Aggiungi voce alla tabella
					//Add entry to table
					GridRow oRow = channelEnablingGrid.PrimaryGrid.NewRow();
					oRow["ChannelName"].Value = oSC.name;
					oRow["ChannelDisplayName"].Value = oSC.displayName;
					// Every listed channel starts disabled and without autoscale, so the user has
					// to tick channels again after each repopulation.
					oRow["EnabledChannel"].Value = false;
					oRow["AutoScale"].Value = false;
					channelEnablingGrid.PrimaryGrid.Rows.Add(oRow);
					
					//Aggiungi voce alla lista della combo box del trigger
					//Add entry to list of trigger combo box
					using (Bitmap measureBitmap = new Bitmap(1, 1))
					using (Graphics g = Graphics.FromImage(measureBitmap))
					{
						SizeF textSize = g.MeasureString(oSC.name, this.Font);
						// 40 pixels are added to the measured name width as padding. A name
						// measuring 230 pixels asks for 270, which beats the 200 minimum.
						int sizeToAdd = (int)(textSize.Width + 40);
						
						if (sizeToAdd > maxChannelNameItemWidth) {
							maxChannelNameItemWidth = sizeToAdd;
						}
					}
					
					TriggerChannelNameList.Items.Add(oSC.name);
				}
			}
			
			TriggerChannelNameList.ComboWidth = (int) maxChannelNameItemWidth;
			TriggerChannelNameList.DropDownWidth = (int) maxChannelNameItemWidth;
			
			// The first trigger channel is preselected only when at least one channel passed the
			// checks.
			if (TriggerChannelNameList.Items.Count > 0) {
				TriggerChannelNameList.SelectedIndex = 0;
				TriggerChannelNameList.Text = Convert.ToString(TriggerChannelNameList.Items[0]);
			}
		}
		
	
		/// <summary>
		/// Builds the active channel table from the grid rows the user enabled, then loads it into
		/// the chart. It returns true only when the table template, the session and the part load
		/// all succeed. The chart field must already be set, as LoadChannelConfiguration does
		/// through AddChart.
		/// </summary>
		private bool SetDataForCharting()
		{
			ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Clear();
			// The table's column layout comes from the "Channel" table in the embedded
			// Oscilloscope XML resource, so every row added below must use its column names.
			ProjectLibrary.ActiveConfigurationChannelTable = ProjectLibrary.DataTableFromXMLString(EvteLio.Properties.Resources.Oscilloscope, "Channel");
			
			if(ProjectLibrary.ActiveConfigurationChannelTable == null) {
				return false;
			}
			
			
			//aggiorno la tabella dei canali con autoscale
			autoMinMaxByChannel.Clear();
			
			//Loop sulle righe (segnali)
			//loop on signals
			for (int i = 0; i < channelEnablingGrid.PrimaryGrid.Rows.Count; i++) {
				GridRow oGridRow = (GridRow)channelEnablingGrid.PrimaryGrid.Rows[i];
				
				//Lettura della configurazione di auto-nodo
				//Read auto-node configuration
				bool autoScale = Convert.ToBoolean(oGridRow["AutoScale"].Value);
				bool enableCurrentChannel = Convert.ToBoolean(oGridRow["EnabledChannel"].Value);
				string factoryName = Convert.ToString(oGridRow["ChannelName"].Value);
				
				autoMinMaxByChannel.Add(factoryName, autoScale);
				
				//se il segnale nella griglia ha il flag abilitato ed esiste la configurazione generale
				//if grid channel is enabled and general configuration exists
				if (enableCurrentChannel && ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable != null) {
					string sSelect = "";
					if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
					{
						sSelect = "(FactoryName = '" + factoryName + "')";
					}
					else
					{
						sSelect = "(TabAdr=" + factoryName.Replace("*", "") + ")";
					}
					
					//Check the found factory name in the general configuration
					DataRow[] dR = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(sSelect);
					// The same one-row and one-scaling-row test as in PopulateChannelGrid is
					// applied, since the tables may have changed since the grid was filled.
					if (dR.Length == 1) {
						//controllo numero scaling
						DataRow[] dSC = ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(dR[0]["Channel_ScalingID"]) + "'");
						if (dSC.Length == 1) {
							DataRow drTable = ProjectLibrary.ActiveConfigurationChannelTable.NewRow();
							drTable["Name"] = factoryName;
							// The display name is taken from the configuration column whose name
							// ends with the selected language, trimmed.
							drTable["DisplayName"] = dR[0]["VarNameL" + LanguageAndUIStaticClass.Selected_Language.ToString().Trim()];
							drTable["DeviceName"] =  ProjectLibrary.MyOscilloscope.DeviceBaseName;
							// The device description is stored Base64-encoded through
							// ProjectLibrary.ToBase64.
							drTable["IDSymbolBase64"] =  ProjectLibrary.ToBase64(ProjectLibrary.MyOscilloscope.deviceDescription);
							drTable["Unit"] = dR[0]["Unit"];
							
							bool errori = false;
							// The first two gain and offset pairs are converted from text by
							// ValVirgole. Its error flag is shared by the four calls.
							drTable["G1"] = StringModule.ValVirgole(Convert.ToString(dSC[0]["G1"]), ref errori);
							drTable["O1"] = StringModule.ValVirgole(Convert.ToString(dSC[0]["O1"]), ref errori);
							drTable["G2"] = StringModule.ValVirgole(Convert.ToString(dSC[0]["G2"]), ref errori);
							drTable["O2"] = StringModule.ValVirgole(Convert.ToString(dSC[0]["O2"]), ref errori);

							// Se la tabella di scaling correntemente caricata ha la colonna G3 e O3 memorizza i relativi valori,
							// Altrimenti G3 = 1 e O3 = 0
							
							if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("G3"))
							{
								drTable["G3"] = dSC[0]["G3"];
							}
							else
							{
								drTable["G3"] = 1;
							}
							
							if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("O3"))
							{
								drTable["O3"] = dSC[0]["O3"];
							}
							else
							{
								drTable["O3"] = 0;
							}
							
							ScaleConverter MySwTmpScale = new GallaNor.ScaleConverter(Convert.ToDouble(drTable["G1"]), Convert.ToDouble(drTable["O1"]), Convert.ToDouble(drTable["G2"]), Convert.ToDouble(drTable["O2"]), Convert.ToDouble(drTable["G3"]), Convert.ToDouble(drTable["O3"]), 1, 0, 0, 0, 0);
							drTable["Signed"] = dR[0]["Signed"];
							drTable["Size"] = dR[0]["NByte"];
							// The chart's vertical range comes from the configured graph minimum
							// and maximum, not from the data.
							drTable["Minimum"] = Convert.ToDouble(dR[0]["Mingraph"]);
							drTable["Maximum"] = Convert.ToDouble(dR[0]["Maxgraph"]);
							

							drTable["EFIID"] = ProjectLibrary.MyOscilloscope.deviceEFIID;
							drTable["IsNumeric"] = true;
							drTable["Isfloat"] = CalneZa.EvneZa.IsFloat(Convert.ToByte(dR[0]["ELFVarType"]));
							// The record counts and sampling-rate statistics start at zero because
							// the session holds no recorded data yet.
							drTable["DataRecordCount"] = 0;
							drTable["VariableSamplingRate"] = 0;
							drTable["AverageSamplingRate"] = 0;
							drTable["MinimumSamplingRate"] = 0;
							drTable["MaximumSamplingRate"] = 0;
							// Every added channel is marked as managed and visible, so all of them
							// are drawn when the chart opens.
							drTable["Managed"] = true;
							drTable["Visible"] = true;
							drTable["Format"] = dR[0]["Format"];			//E' utilizzato dalla dataGrid dei canali per rappresentare in modo corretto il valore
							//employed from channel data grid for managing values in a correct way
							
							ProjectLibrary.ActiveConfigurationChannelTable.Rows.Add(drTable);
							
							// The selected factory names follow the table rows, so the list and
							// the chart table stay in step.
							ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Add(factoryName);
						} //if (dSC.Length == 1)
					} //if (dR.Length == 1)
				} //if (enableCurrentChannel && ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable != null)
			} //for (int i = 0; i < channelEnablingGrid.PrimaryGrid.Rows.Count; i++)

			// Only the first part of the new session is loaded, onto the main side.
			if (CreateChartSession(this, ProjectLibrary.ActiveConfigurationChannelTable)) {
				if (chart.LoadPartData(this, ProjectLibrary.MyOscilloscope.chartSession, 0, ProjectLibrary.MyOscilloscope.chartSession.parti[0], 0, ElneTix.CommonEnums.SIDE.MAIN, false)) {
					//Verifica del layout della chart
					//Verify chart layout
					if(chart.GetSideCount() < 1) {
						chart.SetSideCount(1);
					}
					// Saved channel properties are switched on before StartLayouts, so the layouts
					// start with them applied.
					chart.SetApplySavedChannelProperties(true);
					//carico la patitura dei segnali sulle linee
					chart.StartLayouts(false);
					chart.ClickDefaultChannelButton();
					chart.SetSeriesSegment();
					
					// Runs the chart's selection-changed handling in code, without user input.
					chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return true;
				}
				else {
					return false;
				}
			}
			else{
				return false;
			}
		}
		
		
		/// <summary>
		/// Replaces the oscilloscope's session with a new one built from the channel table alone.
		/// It returns whether the empty part could be read.
		/// </summary>
		private  bool CreateChartSession(Form fa, DataTable channelData)
		{
			// The previous session is cleared before the new object is assigned. On failure the
			// new, unfilled session stays in chartSession.
			ProjectLibrary.MyOscilloscope.ClearSession();
			ProjectLibrary.MyOscilloscope.chartSession = new SessionClass();
			if (ProjectLibrary.MyOscilloscope.chartSession.ReadEmptyPartFromChannelTable(fa, channelData)) {
				// An empty file name marks this session as built from the live device rather than
				// opened from a file.
				ProjectLibrary.MyOscilloscope.chartSession.FileName = "";
				return true;
			} else {
				return false;
			}
		}
	}
}
