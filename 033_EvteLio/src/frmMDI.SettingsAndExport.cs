/*
 * Saves the oscilloscope setup from the form's controls into application settings and restores it,
 * keeps the reload button in step with whether the on-screen setup matches the device, and exports
 * recordings to files. UpdateAppSettings writes the text fields, the trigger index and a
 * hand-built XML list of channels. RestoreUIAppSettings reads them back only when the stored
 * device base name matches the selected device, and parses the list with a DataSet. Each trigger
 * or buffer edit runs CheckSetupMatchesDevice again. Exporting shows each recording in the chart,
 * writes a file from it, then shows the previously active row again.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using ZentaRio;
using CalneZa;
using EvteLio.Properties;
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Windows.Forms;
using System.Xml;

namespace EvteLio
{
  public partial class MainForm : Form
  {
  
    /// <summary>
    /// This function stores the EFIChart's settings to the Application settings
    /// </summary>
    private void UpdateAppSettings()
    {
      // Store Oscilloscope settings.
      //
      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "BasePeriodMultiplier", new JalroTec(BasePeriodMultiplier.Text));
      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentage", new JalroTec(DataPercentage.Text));
      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", new JalroTec(DataPercentageAfterTrigger.Text));

      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerType", new JalroTec(TriggerType.SelectedIndex));
      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelName", new JalroTec(TriggerChannelNameList.Text));

      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelValue", new JalroTec(TriggerChannelValue.Text));

      // When the channel table is null or has no rows the list stays empty, and
      // RestoreUIAppSettings skips an empty value because it needs the "<channellist>" prefix.
      String channellist = "";
      if ((ProjectLibrary.ActiveConfigurationChannelTable != null) && (ProjectLibrary.ActiveConfigurationChannelTable.Rows.Count > 0))
      {
        channellist += "<channellist>";

        foreach (DataRow rw in ProjectLibrary.ActiveConfigurationChannelTable.Rows)
        {
          String channelname = (String)rw["Name"];
          bool autoscale;
          // A channel with no entry in autoMinMaxByChannel leaves autoscale at its default false,
          // so it is written as False.
          autoMinMaxByChannel.TryGetValue(channelname, out autoscale);

          // For a channel named RPM with autoscale on, this appends
          // "<channel><name>RPM</name><autoscale>True</autoscale></channel>".
          channellist += "<channel>";
          channellist += "<name>";
          channellist += channelname;
          channellist += "</name>";
          channellist += "<autoscale>";
          // bool.ToString gives "True" or "False"; RestoreUIAppSettings lowercases the value
          // before comparing, so either case reads back correctly.
          channellist += autoscale.ToString();
          channellist += "</autoscale>";
          channellist += "</channel>";
        }

        channellist += "</channellist>";
      }

      SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "EnabledChannels", new JalroTec(channellist));
    }

    /// <summary>
    /// This function restores the Application Settings to this EFIChart in the GUI
    /// </summary>
    private void RestoreUIAppSettings()
    {
      bool settingGood = true;
      
      // The comparison ignores case. If the settings belong to a different device, none of the
      // controls below is touched.
      if (SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", "").settingValue.ToUpper() != DeviceList.Text.ToUpper()) 
        { settingGood = false; }
      
      if (settingGood) 
      {
        
        String value = "";

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentage", "").settingValue;
        // An empty stored value keeps whatever the control already shows.
        DataPercentage.Text = string.IsNullOrEmpty(value) == true ? DataPercentage.Text : value;

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", "").settingValue;
        DataPercentageAfterTrigger.Text = string.IsNullOrEmpty(value) == true ? DataPercentageAfterTrigger.Text : value;

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerType", "").settingValue;
        if (String.IsNullOrEmpty(value) == false)
        {
            int triggerType = Convert.ToInt32(value);
            // A negative stored index, such as -1, is restored as the first entry.
            if (triggerType < 0) { triggerType = 0; }
            TriggerType.SelectedIndex = triggerType;
        }
        else
        {
            TriggerType.SelectedIndex = 0;
        }

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelName", "").settingValue;
        // A stored channel name that is no longer in the list falls back to the first item. If the
        // list is empty, the text is left as it is.
        if (TriggerChannelNameList.Items.Contains(value))
        {
            TriggerChannelNameList.Text = value;
        }
        else if (TriggerChannelNameList.Items.Count > 0)
        {
            TriggerChannelNameList.Text = TriggerChannelNameList.Items[0].ToString();
        }

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelValue", "").settingValue;
        TriggerChannelValue.Text = string.IsNullOrEmpty(value) == true ? TriggerChannelValue.Text : value;

        value = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "EnabledChannels", "").settingValue;
        // Both tags must be present, so an empty setting or one that lists no channel is ignored.
        if ((string.IsNullOrEmpty(value) == false) && value.StartsWith("<channellist>") && value.Contains("<channel>"))
        {
            try
            {
              
              DataSet ds = new DataSet();
              // ReadXml infers a table named "channel" with "name" and "autoscale" columns from
              // the element names written by UpdateAppSettings.
              ds.ReadXml(XmlReader.Create(new StringReader(value)));
              DataTable dt = ds.Tables["channel"];
              
              foreach (DataRow dr in dt.Rows)
              {
                string channelname = Convert.ToString(dr["name"]);
                bool channelautoscale = Convert.ToString(dr["autoscale"]).ToLower() == "true";
                // Only grid rows whose name matches a stored channel are changed. Other rows keep
                // their current enabled and autoscale values; they are not cleared.
                foreach (GridRow row in channelEnablingGrid.PrimaryGrid.Rows)
                {
                  if (Convert.ToString(row.Cells["ChannelName"].Value) == channelname)
                  {
                    row.Cells["EnabledChannel"].Value = true;
                    row.Cells["AutoScale"].Value = channelautoscale;
                  }
                }
              }

            }
            catch (Exception err)
            {
              // A parse error is only printed. Grid rows already updated before the error stay as
              // they are.
              CalneZa.CommonModuleAC.SuperDebugPrint(err.Message);
            }
        }

      }   
    }

    /// <summary>
    /// This function advances the circular progress indicator by one step and wraps at 100.
    /// </summary>
    private void StepProgressBar()
    {
      // The value counts up to 100 and then restarts at 0. For example, 99 becomes 100, and the
      // next call gives 0.
      if (downloadingProgressCircle.Value == 100)
      {
        downloadingProgressCircle.Value = 0;
      }
      else
      {
        downloadingProgressCircle.Value += 1;
      }
      // Refresh repaints the indicator at once instead of waiting for the message loop.
      downloadingProgressCircle.Refresh();
    }

    /// <summary>
    /// This function checks whether the setup in the GUI matches the setup in the device
    /// and whether the device is recording. Only then the start logging button is enabled.
    /// </summary>
    private bool CheckSetupMatchesDevice()
    {
      // The checks short-circuit in this order: trigger, then period and buffer usage, then
      // acquired channels. The recording status is read only when all three match; a period or
      // buffer text that is empty or not a whole number does not match.
      if (ProjectLibrary.MyOscilloscope.UITriggerDataMatchECUTriggerData(TriggerChannelNameList.Text, (byte)TriggerType.SelectedIndex, TriggerChannelValue.Text)
        && Int32.TryParse(BasePeriodMultiplier.Text, out int basePeriodMultiplier) && Int32.TryParse(DataPercentage.Text, out int dataPercentage) && Int32.TryParse(DataPercentageAfterTrigger.Text, out int dataPercentageAfterTrigger)
        && ProjectLibrary.MyOscilloscope.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(basePeriodMultiplier, dataPercentage, dataPercentageAfterTrigger)
        && ProjectLibrary.MyOscilloscope.UIAcquiredChannelsListMatchesECUAcquiredChannelsList())
      {
        string recordingStatus = "";
        // The recording status is read from the device as text through the channel server and
        // converted below.
        ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name, ref recordingStatus);
        int status = 0;
        try
        {
          // A status that is not numeric throws here and is swallowed, so status stays 0 and the
          // button is disabled.
          status = Convert.ToInt32(recordingStatus);
        }
        catch
        {
        }
        // Only a status above 3 counts; values 0 to 3 leave the method at the disabling path
        // below.
        if (status > 3)
        {
          ReloadDataButton.Enabled = true;
          return true;
        }
      }
      // Every failed check, including any mismatch above, disables the button, so the edit
      // handlers below keep it current.
      ReloadDataButton.Enabled = false;
      return false;
    }

    /// <summary>
    /// This function restarts the stopwatch and starts logging.
    /// </summary>
    private void StartLoggingWithoutConfigurationTransfer()
    {
      // A new stopwatch on each start means elapsed time counts from zero for every logging run.
      elapsedTimer = new Stopwatch();
      elapsedTimer.Start();
      ReadAcquiredRecord();
    }

    private void startLoggingButtonItem_Click(object sender, EventArgs e)
    {
      // Logging starts only when the same check that drives the reload button passes at the moment
      // of the click.
      if (CheckSetupMatchesDevice())
      {
        StartLoggingWithoutConfigurationTransfer();
      }
    }

    private void BasePeriodTextboxItem_TextModified(object sender, System.EventArgs e)
    {
      // Each edit runs the full comparison again. When the setup matches, that also reads the
      // device's recording status.
      CheckSetupMatchesDevice();
    }

    private void DataPercentageTextboxItem_TextModified(object sender, System.EventArgs e)
    {
      CheckSetupMatchesDevice();
    }

    private void dataPercentageAfterTrigTextboxItem_TextModified(object sender, EventArgs e)
    {
      CheckSetupMatchesDevice();
    }

    private void triggerComboBoxItem_SelectedIndexChanged(object sender, EventArgs e)
    {
      CheckSetupMatchesDevice();
    }

    private void triggerchannelnameComboBoxItem_SelectedIndexChanged(object sender, EventArgs e)
    {
      CheckSetupMatchesDevice();
    }

    private void triggervalueTextboxItem_TextModified(object sender, EventArgs e)
    {
      CheckSetupMatchesDevice();
    }

    /// <summary>
    /// Lets the user choose a directory and exports all recordings as MDF files.
    /// </summary>
    private void exportAllToMDFButtonItem_Click(object sender, EventArgs e)
    {
      FolderBrowserDialog folderDialog = new FolderBrowserDialog();
      // The dialog opens at the directory used last. It is stored back only when the user
      // confirms, and cancelling exports nothing.
      folderDialog.SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MDFDirectory", "").settingValue;
      if (folderDialog.ShowDialog(this) == DialogResult.OK)
      {
        SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new JalroTec(folderDialog.SelectedPath));
      }
      else
      {
        return;
      }
      ExportAllRecordings("MDF", folderDialog.SelectedPath);
    }

    /// <summary>
    /// Lets the user choose a directory and exports all recordings as CSV files.
    /// </summary>
    private void exportAllToCSVButtonItem_Click(object sender, EventArgs e)
    {
      FolderBrowserDialog folderDialog = new FolderBrowserDialog();
      // Same flow as the MDF export, but the last directory is kept under its own CSV setting.
      folderDialog.SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVDirectory", "").settingValue;
      if (folderDialog.ShowDialog(this) == DialogResult.OK)
      {
        SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVDirectory", new JalroTec(folderDialog.SelectedPath));
      }
      else
      {
        return;
      }
      ExportAllRecordings("CSV", folderDialog.SelectedPath);
    }

    /// <summary>
    /// Loads every recording of the list one after the other and exports it into the given directory.
    /// Afterwards the previously selected recording is loaded again.
    /// </summary>
    private void ExportAllRecordings(string format, string directory)
    {
      // The whole export is skipped while reloadOperationTimer is running.
      if (!reloadOperationTimer.Enabled)
      {
        // The form is disabled so no user input can change the chart while each recording is
        // loaded into it in turn.
        this.Enabled = false;

        // The active row is preferred, then the row of the active cell. -1 means no recording is
        // shown again afterwards.
        int activeIndex = -1;
        if (history.PrimaryGrid.ActiveRow != null)
        {
          activeIndex = history.PrimaryGrid.ActiveRow.Index;
        }
        else if (history.PrimaryGrid.ActiveCell != null)
        {
          activeIndex = history.PrimaryGrid.ActiveCell.RowIndex;
        }

        // Grid row i is paired with records[i], and the loop bound is the grid's row count. An
        // index outside records throws and is caught for that row alone.
        for (int i = 0; i < history.PrimaryGrid.Rows.Count; i++)
        {
          try
          {
            MainForm.AcquisitionRecord recording = records[i];
            // The export methods write whatever the chart shows, so the recording must be shown
            // before exporting it.
            ShowRecord(recording);
            // The file name is the saved prefix followed by the row's date-and-time cell text.
            string fileName = Settings.Default.filePrefix + (string)((GridRow)history.PrimaryGrid.Rows[i]).Cells[DateAndTime].Value;
            switch (format)
            {
              case "MDF":
                // Slashes, dots and colons become underscores, so the extension holds the only
                // dot. A prefix "Run" and cell "a/b.c:d" give "Runa_b_c_d.MDF".
                fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF";
                string mdfPath = Path.Combine(directory, fileName);
                chart.ExportToMDFFile(mdfPath, true);
                break;
              case "CSV":
                fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".CSV";
                string csvPath = Path.Combine(directory, fileName);
                // The checked state of the CSV menu item is passed through as the first export
                // option.
                chart.ExportToCSVFile(ExportToCsvFileToolStripMenuItem.Checked, csvPath, true);
                break;
            }
          }
          catch (Exception err)
          {
            // A failing row is skipped and the loop goes on with the next recording.
            CalneZa.CommonModuleAC.SuperDebugPrint(err.Message);
          }
        }

        if (activeIndex > -1)
        {
          try
          {
            MainForm.AcquisitionRecord activeRecording = records[activeIndex];
            // This brings the chart back to the recording that was active before the export.
            ShowRecord(activeRecording);
          }
          catch (Exception err)
          {
            CalneZa.CommonModuleAC.SuperDebugPrint(err.Message);
          }
        }

        this.Enabled = true;
      }
    }

    private void exportSettingsButtonItem_Click(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// Removes invalid characters from the file prefix and stores it in the settings.
    /// </summary>
    private void filePrefixTextboxItem_TextChanged(object sender, EventArgs e)
    {
      // Assigning Text moves the caret, so its position is saved and put back after the invalid
      // characters are removed.
      int selectionStart = PrefixBox.SelectionStart;
      PrefixBox.Text = RemoveInvalidFileNameChars(PrefixBox.Text);
      PrefixBox.SelectionStart = selectionStart;
      // The cleaned prefix is saved on every change, and the export methods read it when they
      // build file names.
      Settings.Default.filePrefix = PrefixBox.Text;
      Settings.Default.Save();
    }

    private string RemoveInvalidFileNameChars(string text)
    {
      // Splitting at each invalid character and joining the pieces drops those characters. For
      // example, "a/b" splits into "a" and "b" and becomes "ab".
      return string.Concat(text.Split(Path.GetInvalidFileNameChars()));
    }

  }
}
