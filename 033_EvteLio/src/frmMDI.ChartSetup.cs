/*
 * Drives the chart view for an oscilloscope device in the main form. It relabels the UI from the
 * translation table, handles device selection, fills a channel-selection grid from the device's
 * channel and scaling tables, and builds the ticked channels into a configuration table loaded
 * into an EFIChart session. A device choice runs SelevteLio, then
 * GUIInitForCurrentOscilloscopeDev, FillChannelSelectionChannelTable and pChartForm_ShownManage;
 * the last of these calls CreateChartControl and LoadAllCurrentChannelValidInTC. State is shared
 * through the pChart field and static ProjectLibrary fields such as MyOscilloscope,
 * ActiveConfigurationChannelTable and the configuration flags. The grid must be filled before
 * loading, because loading reads the grid rows.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using ZentaRio;
using GallaNor;
using CalneZa;
using ECTServer;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace EvteLio
{
	public partial class MainForm : Form
	{
		/// <summary>
		/// Sets the visible text of menu items, grid column headers and toolbar items by looking up
		/// a fixed key for each in the interface translation table.
		/// </summary>
		private void RenameItemAndTooltipText()
		{
			toolStripDropDownButtonFile.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("File");
			openQToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q");
			openQ_ChannelSelectionToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q_ChannelSelection");
			openToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open");
			openCompareQToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q");
			openCompareQChannelSelectionToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q_ChannelSelection");
			openCompareToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare");
			closeCompareToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CloseCompare");
			printToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Print");
			exportToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export");
			exportTCToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportTC");
			exportImageToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportImage");
			exportCSVToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportCSV");
			exportEBLToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportEBL");
			exportMDFToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportMDF");
			export2DToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export2D");
			exitToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Exit");
			previousZoomToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom");
			zoomOutToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ZoomOut");
			cursorToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");
			cursorLineWidthToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CursorWidth");
			offsetCursor1Cursor2ToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Offset");
			offsetInAValueToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetValue");
			offsetInYToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetBetween2XValues");
			optionsToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");
			backgroundColorToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BackgroundColor");
			blackBackgroundToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BlackBackground");
			whiteBackgroundToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("WhiteBackground");
			xYAxisGridManagementToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AxesGridManagement");
			showTheXAxisGridToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheXAxisGrid");
			showTheYAxesGridToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheYAxesGrid");
			setAxisGridColourToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SetAxisGridColour");
			layoutCatalogManagementToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalogManagement");
			layoutCatalogLayoutSelectionFilesToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_File");
			layoutCatalogLayoutSelectionCommonToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_Common");
			segmentCountToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SegmentCount");
			cursorToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");
			eventsToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Events");
			eventLineWidthToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineWidth");
			eventLinePatternToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern");
			eventLineColorToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineColor");
			showEventOffsetToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventOffset");
			showEventIndexToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventIndex");
			dASHDOTToolStripMenuItem51.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Solid");
			dASHToolStripMenuItem51.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dash");
			dASHDOT_DOTToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_DashDot");
			dOTToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dot");
			sMALLDOTToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_SmallDot");
			optionsToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");
			chartToolTipToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChartToolTip");
			currentValuesOnBalloonToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnBalloon");
			autoSplitPositionToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutoSplitPosition");
			currentValuesOnChartBackgroundToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnChartBackground");
			applySavedChannelPropertiesToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ApplySavedChannelProperties");
			clearChannelPropertiesHistoryToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ClearChannelPropertiesHistory");
			userInteractionWhileOpeningFilesToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("UserInteractionWhileOpeningFiles");
			automaticallyDeleteDuplicateChannelsToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutomaticallyDeleteDuplicateChannels");
			askTheUserWhetherToShowDuplicateChannelsToolStripMenuItem.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AskTheUserWhetherToShowDuplicateChannels");
			// Grid headers are found by column name, so these names must match the columns defined
			// on superGridControl1 and superGridControl2.
			superGridControl1.PrimaryGrid.Columns["ChannelName"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_ChannelName");
			superGridControl1.PrimaryGrid.Columns["EnabledChannel"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_Enabled");
			superGridControl1.PrimaryGrid.Columns["AutoScale"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_AutoScale");
			superGridControl2.PrimaryGrid.Columns["Index"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_Index");
			superGridControl2.PrimaryGrid.Columns["DateAndTime"].HeaderText = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_DateAndTime");
			((BaseItem)(object)lblDevices).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DEVICE");
			((BaseItem)(object)lblUpdatePeriod).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BASEPERIOD");
			((BaseItem)(object)lblBufferSize).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATABUFFERPERCENTAGE");
			((BaseItem)(object)lblNumberOfDatasets).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATAPERCENTAGEAFTERTRIGGER");
			((BaseItem)(object)lblTriggerMode).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERTYPE");
			((BaseItem)(object)lblTriggerChannelRef).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERCHANNELREFERENCEVALUE");
			((BaseItem)(object)cbRun).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("STARTSTOP");
			((BaseItem)(object)cbSingleRun).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SINGLERUN");
			((BaseItem)(object)DiskLoadText).Tooltip = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("RELOADDATA");
			((BaseItem)(object)cbExportAll).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALL");
			((BaseItem)(object)cbExportAllMDF).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLMDF");
			((BaseItem)(object)cbExportAllCSV).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLCSV");
			((BaseItem)(object)cbFilePrefix).Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("FILEPREFIX");
		}


		/// <summary>
		/// Removes the current chart rather than creating one. It saves any changed layout, takes
		/// the control at the given cell out of the panel, stops the chart's worker and disposes
		/// it. It does nothing when no chart exists.
		/// </summary>
		private void CreateGDIChartControl(TableLayoutPanel oTableLayoutPanel, int iRow, int iColumn)
		{
			if (pChart != null)
			{
				// Saving comes first, while the chart is still live and attached.
				pChart.SaveAllLayoutIfChanged();
				oTableLayoutPanel.Controls.Remove(oTableLayoutPanel.GetControlFromPosition(iRow, iColumn));
				pChart.StopWorker(Text);
				((Component)(object)pChart).Dispose();
				// Clearing the field lets the null check in CreateChartControl build a fresh chart
				// on its next call.
				pChart = null;
			}
		}

		/// <summary>
		/// Builds the chart once and places it in the panel. On later calls, with a chart already
		/// present, it only saves changed layout, so repeated device selections reuse the same
		/// chart instance.
		/// </summary>
		private void CreateChartControl(TableLayoutPanel oTableLayoutPanel, int iRow, int iColumn)
		{
			if (pChart == null)
			{
				// A new ProgressBar is handed to the chart's constructor; this method does not add
				// it to any container.
				progressBar = new ProgressBar();
				// The chart is tied to the current process id and runs in time-chart mode. It
				// receives this form plus the remoting interface and the EvmeLor object held by
				// ProjectLibrary.
				pChart = new EFIChart(Process.GetCurrentProcess().Id, EFIChart.ChartMode.TimeChart, this, ProjectLibrary.MyRemotableInterfaceAC, ProjectLibrary.EvmeLorACObj, progressBar);
				((Control)(object)pChart).Resize += pChart_Resize;
				// Menu-state requests from the chart are routed to
				// SetTC_MenuControlsConfiguration, and file changes go to CurrentFileChanged.
				pChart.ZoomEvent += pChart_ZoomEvent;
				pChart.SetMainFormMenu += SetTC_MenuControlsConfiguration;
				pChart.CurrentFileChanged += CurrentFileChanged;
				((Control)(object)pChart).Visible = true;
				((Control)(object)pChart).Dock = DockStyle.Fill;
				pChart.SnapToNearestDataPoint(flag: true);
				// TableLayoutPanel's Controls.Add takes the column before the row, so iRow fills
				// the column slot. With the arguments 0 and 1 from pChartForm_ShownManage, the
				// chart lands in column 0, row 1.
				oTableLayoutPanel.Controls.Add((Control)(object)pChart, iRow, iColumn);
			}
			else
			{
				pChart.SaveAllLayoutIfChanged();
			}
		}

		/// <summary>
		/// Handles a device choice. It saves the chart layout first, then asks
		/// ProjectLibrary.SelectDevice about the name in cbDevices and acts on the answer. An empty
		/// name skips everything after the save.
		/// </summary>
		private void SelevteLio()
		{
			if (pChart != null)
			{
				pChart.SaveAllLayoutIfChanged();
			}
			if (((BaseItem)(object)cbDevices).Text != "")
			{
				// Only Yes and No are handled; any other MsgBoxResult leaves the flags and the UI
				// unchanged.
				switch (ProjectLibrary.SelectDevice(this, ((BaseItem)(object)cbDevices).Text))
				{
				case MsgBoxResult.Yes:
					ProjectLibrary.deviceIsSet = true;
					// Order matters here. Device values and the channel grid must exist before
					// pChartForm_ShownManage, because LoadAllCurrentChannelValidInTC decides what
					// to load from the grid rows.
					GUIInitForCurrentOscilloscopeDev();
					FillChannelSelectionChannelTable();
					pChartForm_ShownManage();
					pChartForm_ShownManageObserverMessageArrived();
					break;
				case MsgBoxResult.No:
					// On No, both flags are cleared before the menu refresh, so the menus reflect
					// neither a device nor a loaded configuration.
					ProjectLibrary.deviceIsSet = false;
					ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
					UpdateToolStripMenuForChartControl();
					break;
				}
			}
		}

		/// <summary>
		/// Makes sure the chart exists, then tries to build and load the channel configuration.
		/// oscilloscopeConfigurationIsLoaded records the outcome, and the menus are refreshed on
		/// both paths.
		/// </summary>
		private void pChartForm_ShownManage()
		{
			CreateChartControl(tableLayoutPanel, 0, 1);
			if (LoadAllCurrentChannelValidInTC())
			{
				ProjectLibrary.oscilloscopeConfigurationIsLoaded = true;
				// On success the chart fills MyOscilloscope's channel dictionary through the ref
				// argument.
				pChart.GetChannelBaseData(ref ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary);
				UpdateToolStripMenuForChartControl();
			}
			else
			{
				ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
				UpdateToolStripMenuForChartControl();
			}
		}

		/// <summary>
		/// Reads the device's period, buffer percentage and after-trigger percentage from the
		/// server and shows them in the toolbar. Update period and trigger mode are reset to their
		/// first entries.
		/// </summary>
		private void GUIInitForCurrentOscilloscopeDev()
		{
			string sValue = "";
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref sValue);
			if (sValue == "#")
			{
				((BaseItem)(object)tbUpdatePeriod).Text = "#";
			}
			else
			{
				((BaseItem)(object)tbUpdatePeriod).Text = StringModule.NUM_to_STRINGA_decimali_significativi(Convert.ToDouble(sValue) / 1000.0, 2, ".");
			}
			cbUpdatePeriod.SelectedIndex = 0;
			((BaseItem)(object)cbUpdatePeriod).Text = "1";
			((BaseItem)(object)cbUpdatePeriod).Enabled = true;
			// sValue is passed by ref, so it is reset before the next read.
			sValue = "";
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_DataBufferPercentageAddress.name, ref sValue);
			// A buffer percentage of 0 is shown as 100.
			if (sValue == "0")
			{
				sValue = "100";
			}
			// The combo shows the listed value nearest to the device value, which may differ from
			// it.
			SetEditableComboValue(cbBufferSize, Convert.ToInt32(sValue));
			((BaseItem)(object)cbBufferSize).Enabled = true;
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_AfterTriggerEventDataBufferPercentageAddress.name, ref sValue);
			SetEditableComboValue(cbNumberOfDatasets, Convert.ToInt32(sValue));
			((BaseItem)(object)cbNumberOfDatasets).Enabled = true;
			// Trigger mode and the displayed reference value are reset regardless of what the
			// device holds.
			cbTriggerMode.SelectedIndex = 0;
			((BaseItem)(object)cbTriggerMode).Text = Convert.ToString(cbTriggerMode.Items[0]);
			((BaseItem)(object)lblCurrentTriggerChannelRef).Text = "0";
		}

		/// <summary>
		/// Sets the combo text to the item numerically closest to value. Ties keep the earlier item
		/// because the comparison is strict. Example: items "10", "50" and "100" with value 70 give
		/// differences 60, 20 and 30, so "50" is shown. Every item must be a string holding an
		/// integer, or the cast or Convert.ToInt32 throws.
		/// </summary>
		private void SetEditableComboValue(ComboBoxItem combo, int value)
		{
			string result = Convert.ToString(combo.Items[0]);
			// Starting at int.MaxValue makes the first item win the first comparison.
			int num = int.MaxValue;
			foreach (string item in combo.Items)
			{
				int num2 = Convert.ToInt32(item);
				if (Math.Abs(num2 - value) < num)
				{
					result = item;
					num = Math.Abs(num2 - value);
				}
			}
			((BaseItem)(object)combo).Text = result;
		}

		/// <summary>
		/// Rebuilds the channel-selection grid and the auto-scale combo from the oscilloscope's
		/// channel list. A channel is kept only if it matches exactly one row in the device channel
		/// table and that row's scaling ID matches exactly one scaling row.
		/// </summary>
		private void FillChannelSelectionChannelTable()
		{
			superGridControl1.PrimaryGrid.Rows.Clear();
			cbAutoScale.Items.Clear();
			float num = 200f;
			foreach (ProjectLibrary.OscilloscopeChannel oscilloscopeChannel in ProjectLibrary.MyOscilloscope.OscilloscopeChannels)
			{
				string filter = "";
				// For devices the server reports as Elf-oriented, the match is on FactoryName,
				// with single quotes doubled as DataTable filter syntax requires. Otherwise the
				// match is on TabAdr, with every '*' removed and the name inserted unquoted.
				filter = ((!ProjectLibrary.ectserver.DeviceIdElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName)) ? ("(TabAdr=" + oscilloscopeChannel.name.Replace("*", "") + ")") : ("(FactoryName = '" + oscilloscopeChannel.name.Replace("'", "''") + "')"));
				DataRow[] array = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(filter);
				// These are the same uniqueness checks that LoadAllCurrentChannelValidInTC repeats
				// before building configuration rows.
				if (array.Length == 1 && ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(array[0]["Channel_ScalingID"]) + "'").Length == 1)
				{
					GridRow gridRow = superGridControl1.PrimaryGrid.NewRow();
					gridRow["ChannelName"].Value = oscilloscopeChannel.name;
					// New rows start unticked with auto-scale off; the user ticks them before
					// loading.
					gridRow["EnabledChannel"].Value = false;
					gridRow["AutoScale"].Value = false;
					superGridControl1.PrimaryGrid.Rows.Add(gridRow);
					// A 1x1 bitmap supplies a Graphics object to measure the name in the form's
					// font. The width plus 40 pixels raises num when larger; a name measuring 180
					// pixels gives 220, which beats the 200 starting value.
					using (Bitmap bitmap = new Bitmap(1, 1))
					using (Graphics graphics = Graphics.FromImage(bitmap))
					{
						SizeF sizeF = graphics.MeasureString(oscilloscopeChannel.name, Font);
						int num2 = (int)(sizeF.Width + 40f);
						if ((float)num2 > num)
						{
							num = num2;
						}
					}
					cbAutoScale.Items.Add(oscilloscopeChannel.name);
				}
			}
			// Combo and drop-down widths therefore never fall below 200.
			cbAutoScale.ComboWidth = (int)num;
			cbAutoScale.DropDownWidth = (int)num;
			// The first channel is selected only when any channel was added; otherwise the combo
			// stays empty.
			if (cbAutoScale.Items.Count > 0)
			{
				cbAutoScale.SelectedIndex = 0;
				((BaseItem)(object)cbAutoScale).Text = Convert.ToString(cbAutoScale.Items[0]);
			}
		}

		/// <summary>
		/// Turns the ticked grid rows into rows of ActiveConfigurationChannelTable, builds a
		/// session with an empty part from that table, and loads the part into the chart. It
		/// returns false if the template table cannot be read, the session cannot be built or the
		/// chart rejects the part. It returns true only after the chart setup steps have run.
		/// </summary>
		private bool LoadAllCurrentChannelValidInTC()
		{
			ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Clear();
			// The schema comes from the "Channel" table of the embedded Oscilloscope XML resource.
			ProjectLibrary.ActiveConfigurationChannelTable = ProjectLibrary.DataTableFromXMLString(Properties.Resources.Oscilloscope, "Channel");
			if (ProjectLibrary.ActiveConfigurationChannelTable == null)
			{
				return false;
			}
			automaticallyEnabledChannels.Clear();
			for (int i = 0; i < superGridControl1.PrimaryGrid.Rows.Count; i++)
			{
				GridRow gridRow = (GridRow)superGridControl1.PrimaryGrid.Rows[i];
				bool flag = Convert.ToBoolean(gridRow["AutoScale"].Value);
				bool flag2 = Convert.ToBoolean(gridRow["EnabledChannel"].Value);
				string text = Convert.ToString(gridRow["ChannelName"].Value);
				// Every row's auto-scale flag is recorded, including rows that are not ticked.
				automaticallyEnabledChannels.Add(text, flag);
				// Unticked rows contribute no configuration row, and neither does any row when the
				// device channel table is missing.
				if (!flag2 || ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable == null)
				{
					continue;
				}
				string filter = "";
				filter = ((!ProjectLibrary.ectserver.DeviceIdElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName)) ? ("(TabAdr=" + text.Replace("*", "") + ")") : ("(FactoryName = '" + text.Replace("'", "''") + "')"));
				DataRow[] array = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(filter);
				if (array.Length != 1)
				{
					continue;
				}
				DataRow[] array2 = ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select("ID = '" + Convert.ToString(array[0]["Channel_ScalingID"]) + "'");
				if (array2.Length != 1)
				{
					continue;
				}
				DataRow dataRow = ProjectLibrary.ActiveConfigurationChannelTable.NewRow();
				dataRow["Name"] = text;
				// DisplayName is read from the column named "VarNameL" followed by the selected
				// language's name.
				dataRow["DisplayName"] = array[0]["VarNameL" + LanguageAndUIStaticClass.Selected_Language.ToString().Trim()];
				dataRow["DeviceName"] = ProjectLibrary.MyOscilloscope.DeviceBaseName;
				dataRow["IDSymbolBase64"] = ProjectLibrary.ToBase64(ProjectLibrary.MyOscilloscope.deviceDescription);
				dataRow["Unit"] = array[0]["Unit"];
				bool flag3 = false;
				// ValVirgole converts the gain and offset text from the scaling row into values
				// for G1, O1, G2 and O2.
				dataRow["G1"] = StringModule.ValVirgole(Convert.ToString(array2[0]["G1"]), ref flag3);
				dataRow["O1"] = StringModule.ValVirgole(Convert.ToString(array2[0]["O1"]), ref flag3);
				dataRow["G2"] = StringModule.ValVirgole(Convert.ToString(array2[0]["G2"]), ref flag3);
				dataRow["O2"] = StringModule.ValVirgole(Convert.ToString(array2[0]["O2"]), ref flag3);
				// Scaling tables lacking G3 or O3 columns get 1 and 0 for them.
				if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("G3"))
				{
					dataRow["G3"] = array2[0]["G3"];
				}
				else
				{
					dataRow["G3"] = 1;
				}
				if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("O3"))
				{
					dataRow["O3"] = array2[0]["O3"];
				}
				else
				{
					dataRow["O3"] = 0;
				}
				ScaleConverter scaleConverter = new ScaleConverter(Convert.ToDouble(dataRow["G1"]), Convert.ToDouble(dataRow["O1"]), Convert.ToDouble(dataRow["G2"]), Convert.ToDouble(dataRow["O2"]), Convert.ToDouble(dataRow["G3"]), Convert.ToDouble(dataRow["O3"]), 1.0, 0.0, 0.0, 0.0, 0.0);
				dataRow["Signed"] = array[0]["Signed"];
				dataRow["Size"] = array[0]["NByte"];
				// Mingraph and Maxgraph from the device row set the channel's Minimum and Maximum.
				dataRow["Minimum"] = Convert.ToDouble(array[0]["Mingraph"]);
				dataRow["Maximum"] = Convert.ToDouble(array[0]["Maxgraph"]);
				dataRow["EFIID"] = ProjectLibrary.MyOscilloscope.deviceEFIID;
				dataRow["IsNumeric"] = true;
				dataRow["Isfloat"] = EvneZa.IsFloat(Convert.ToByte(array[0]["ELFVarType"]));
				// Record count and sampling-rate fields start at zero because the part holds no
				// data yet.
				dataRow["DataRecordCount"] = 0;
				dataRow["VariableSamplingRate"] = 0;
				dataRow["AverageSamplingRate"] = 0;
				dataRow["MinimumSamplingRate"] = 0;
				dataRow["MaximumSamplingRate"] = 0;
				dataRow["Managed"] = true;
				dataRow["Visible"] = true;
				dataRow["Format"] = array[0]["Format"];
				ProjectLibrary.ActiveConfigurationChannelTable.Rows.Add(dataRow);
				// Only channels that reach this point are listed as selected, which the list was
				// cleared for at the start.
				ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Add(text);
			}
			// The session is built even when nothing was ticked, in which case the table has no
			// rows.
			if (CreateChartSessionAndEmptyPartFromChannelTable(this, ProjectLibrary.ActiveConfigurationChannelTable))
			{
				// Loads the session's first part into the chart, at index 0 on the left side.
				if (pChart.LoadPartData(this, ProjectLibrary.MyOscilloscope.chartSession, 0, ProjectLibrary.MyOscilloscope.chartSession.parti[0], 0, ZentaRio.ProjectLibrary.SIDE.LEFT, false))
				{
					// At least one side must exist before layouts start and the default channel
					// button is clicked.
					if (pChart.GetSideCount() < 1)
					{
						pChart.SetSideCount(1);
					}
					pChart.SetApplySavedChannelProperties(yes: true);
					pChart.StartLayouts(onlyIfIsChanged: false);
					pChart.ClickDefaultChannelButton();
					pChart.SetSeriesSegment();
					return true;
				}
				return false;
			}
			return false;
		}

		/// <summary>
		/// Replaces MyOscilloscope's session with a new one and fills an empty part from
		/// channelTable. On success FileName is set to "", so the session carries no file name. On
		/// failure the new, unfilled session stays assigned and false is returned.
		/// </summary>
		private bool CreateChartSessionAndEmptyPartFromChannelTable(Form mdiParent, DataTable channelTable)
		{
			ProjectLibrary.MyOscilloscope.ClearSession();
			ProjectLibrary.MyOscilloscope.chartSession = new SessionClass();
			if (ProjectLibrary.MyOscilloscope.chartSession.ReadEmptyPartFromChannelTable(mdiParent, channelTable))
			{
				ProjectLibrary.MyOscilloscope.chartSession.FileName = "";
				return true;
			}
			return false;
		}

		/// <summary>
		/// These setters only record requests in shared ProjectLibrary fields and change no window
		/// state themselves. Each call overwrites the previously stored value.
		/// </summary>
		private void SetPendingWindowState(int state)
		{
			ProjectLibrary.extern_pending_windowstate = true;
			ProjectLibrary.extern_pending_windowstate_val = state;
		}

		/// <summary>
		/// Takes no action; the value is ignored.
		/// </summary>
		private void SetPendingNone(int value)
		{
		}

		private void SetPendingQuit()
		{
			// Only sets the quit flag; nothing in this method clears it.
			ProjectLibrary.extern_pending_quit = true;
		}

		private void SetPendingNotifyFlag(int flag)
		{
			// Replaces any earlier notify flag rather than combining with it.
			ProjectLibrary.extern_pending_notify_flag = flag;
		}
	}
}
