using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using CalneZa;
using ElneTix;
using EvteLio;
using Microsoft.VisualBasic;
using Xunit;

/// <summary>
/// The oscilloscope ECTOscilloscope.exe (033) as its main window drives it: ProjectLibrary picks the
/// device, OscilloscopeClass sends the acquisition set-up to the ECU stand-in through ECTServer (010).
/// The device is an ELF device of the data folder whose oscilloscope variables (TabOscilloscope) sit at
/// fixed addresses of the ECU's memory. One test a job, then the error paths.
/// </summary>
public class OscilloscopeTests : IDisposable
{
    readonly string data = Path.Combine(Path.GetTempPath(), "ect-osc-" + Guid.NewGuid().ToString("N"));
    readonly object oldPath = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path");
    readonly string oldDir = Environment.CurrentDirectory;
    readonly Form owner = new Form();

    public OscilloscopeTests()
    {
        // The libraries upper-case whole data paths, so the data folder is given as ".".
        Directory.CreateDirectory(data);
        Environment.CurrentDirectory = data;
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".");
        // The ECU: its static table starts at 0x3000 (the word at 0), its firmware's name at 0x3200.
        var ecu = new TalvaLor.SyneBex("127.0.0.1", false);
        Assert.True(ecu.SCO_InitComunicazione("OscilloscopeTests"));
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0UL, new byte[] { 0, 0, 0x30, 0 }, 0, 4);
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0x3200UL, System.Text.Encoding.ASCII.GetBytes("OSCFW1.0"), 0, 8);
        ecu.SCO_ChiudiServerComunicazione();
        WriteDevice("OSC", true);
        WriteDevice("PLAIN", false);
        ProjectLibrary.InitECTLibraries(typeof(MainForm).Assembly);
        ProjectLibrary.OscilloscopeErrorList = new List<ProjectLibrary.OscilloscopeError>();
        // As the main window lists the devices, asking which have an oscilloscope.
        ProjectLibrary.EvmeLorObj.LoadDeviceList(owner, ProjectLibrary.MyRemotableInterface, ProjectLibrary.MyAlterParameter, "ECT Oscilloscope", false, false, true);
    }

    public void Dispose()
    {
        if (ProjectLibrary.ectserver != null) ProjectLibrary.ChiudiComunicazione();
        owner.Dispose();
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath ?? "");
        Environment.CurrentDirectory = oldDir;
        Directory.Delete(data, true);
        var channel = System.Runtime.Remoting.Channels.ChannelServices.GetChannel("EFIECTXMLClient");
        if (channel != null) System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(channel);
    }

    static DataTable Table(DataSet ds, string name, params string[] columns)
    {
        var t = ds.Tables.Add(name);
        foreach (var c in columns) t.Columns.Add(c);
        return t;
    }

    /// <summary>
    /// Channels SPEED, LOAD and TPS (2 bytes, gain 0.5) may be acquired; the XA_ variables are the
    /// oscilloscope's controls in the ECU (4 bytes each from 0x3100). Without TabOscilloscope the
    /// device has no oscilloscope.
    /// </summary>
    void WriteDevice(string name, bool oscilloscope)
    {
        var ds = new DataSet(name);
        Table(ds, "CAN_Id", "ToEcu_App_CAN_Id", "App_CAN_Id", "ToEcu_Kernel_CAN_Id", "Kernel_CAN_Id").Rows.Add("0x600", "0x580", "0x7E0", "0x7E8");
        Table(ds, "CommunicationLineSettings", "Line", "BitRate").Rows.Add("CAN", "500");
        Table(ds, "Microchip", "MC_LSBMSB", "MC_ForceTSAddressToMSBLSB").Rows.Add("true", "false");
        Table(ds, "TabCan", "CanAdr", "Descrizione").Rows.Add("192", name);
        Table(ds, "ELFData", "ELFName", "ELFIDStringName", "ELFIDStringSize", "ELFIDStringValue", "ELFIDStringAddress").Rows.Add(name + ".ELF", "FWNAME", "8", "OSCFW1.0", (0x3200).ToString());
        Table(ds, "CalibrationScalings", "ID", "Type", "G1", "O1", "G2", "O2").Rows.Add("S1", "1", "0.5", "0", "0", "1");
        var variables = Table(ds, "Variable", "name", "address", "byteSize");
        var channels = Table(ds, "Channels", "FactoryName", "TabAdr", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1",
            "Channel_ScalingID", "NByte", "Unit", "Validated", "Signed", "ELFVarType");
        channels.Columns.Add("Oscilloscope", typeof(bool));
        var osc = Table(ds, "TabOscilloscope", "Name", "value");
        void Channel(string factoryName, int address, int size, bool acquired)
        {
            variables.Rows.Add(factoryName, address.ToString(), size.ToString());
            channels.Rows.Add(factoryName, (channels.Rows.Count + 1).ToString(), "0", "0", "30000", "0", factoryName, factoryName, "", "", "S1", size.ToString(), "", "true", "false", "1", acquired);
        }
        Channel("SPEED", 0x3000, 2, true);
        Channel("LOAD", 0x3002, 2, true);
        Channel("TPS", 0x3004, 2, true);
        string[] controls = { "XA_StartStopAddress", "XA_TriggerChannelAddressAddress", "XA_TriggerChannelVariableTypeAddress", "XA_TriggerTypeAddress",
            "XA_TriggerChannelReferenceValueAddress", "XA_PediodAddress", "XA_PediodMultplierAddress", "XA_ChannelCountAddress", "XA_ChannelAddressListAddress",
            "XA_DataBufferPercentageAddress", "XA_AfterTriggerEventDataBufferPercentageAddress", "XA_RecordingStatusAddress", "XA_DataAddress",
            "XA_RecordIndexAddress", "XA_RecordCountAddress" };
        for (int i = 0; i < controls.Length; i++)
        {
            string variable = "XA" + i;
            // The trigger's reference value has the trigger channel's size, so it is written as is;
            // the recorded samples lie at the data address, 0x3400.
            Channel(variable, controls[i] == "XA_DataAddress" ? 0x3400 : 0x3100 + 4 * i, controls[i] == "XA_TriggerChannelReferenceValueAddress" ? 2 : 4, false);
            osc.Rows.Add(controls[i], variable);
        }
        osc.Rows.Add("MaximumChannelCount", "4");
        if (!oscilloscope) ds.Tables.Remove(osc);
        string folder = Path.Combine(data, "DEVICE", name + ".DEV");
        Directory.CreateDirectory(folder);
        ds.WriteXml(Path.Combine(folder, name + ".XML"), XmlWriteMode.WriteSchema);
    }

    string Ecu(string channel)
    {
        string value = "";
        ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, channel, ref value);
        return value;
    }

    [Fact]
    public void AcquisitionWithTriggerIsSetUpInTheEcuAndItsSamplesNeedTheMemoryRight()
    {
        Assert.Equal(MsgBoxResult.Yes, ProjectLibrary.SelectDevice(owner, "OSC"));
        var scope = ProjectLibrary.MyOscilloscope;
        Assert.Equal(4, scope.MaximumChannelCount);
        Assert.Equal(new[] { "SPEED", "LOAD", "TPS" }, Array.ConvertAll(scope.OscilloscopeChannels, c => c.name));

        // As the main window's Start sends it: trigger on SPEED rising above 100 rpm, multiplier 2,
        // whole buffer, half of it after the trigger, then the channels to record.
        scope.selectedChannelFactoryNamesList.AddRange(new[] { "SPEED", "LOAD" });
        Assert.True(scope.SendTrigger("SPEED", 1, "100"));
        Assert.True(scope.SendPeriodAndDataBufferUsage(2, 100, 50));
        Assert.True(scope.SendAcquiredChannelsList());
        scope.SendStartCommand();

        Assert.Equal("200", Ecu(scope.XA_TriggerChannelReferenceValueAddress.name));
        Assert.Equal((0x3000).ToString(), Ecu(scope.XA_TriggerChannelAddressAddress.name));
        Assert.Equal("1", Ecu(scope.XA_TriggerChannelVariableTypeAddress.name));
        Assert.Equal("2", Ecu(scope.XA_ChannelCountAddress.name));
        Assert.Equal("1", Ecu(scope.XA_StartStopAddress.name));
        Assert.True(scope.UITriggerDataMatchECUTriggerData("SPEED", 1, "100"));
        Assert.True(scope.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(2, 100, 50));
        Assert.False(scope.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(2, 100, 40));

        // The recorded samples are read as a memory area, which needs the permission key's right
        // (bit 12); the stand-in's key grants nothing, so the read is refused.
        var samples = new byte[2 * 4 * 8];
        Assert.False(ProjectLibrary.ectserver.ReadMemoryArea(scope.DeviceFullName, scope.XA_DataAddress.name, (uint)samples.Length, ref samples));
        scope.SendResetCommand();
        Assert.Equal("2", Ecu(scope.XA_StartStopAddress.name));
    }

    static object Call(MainForm form, string method, params object[] args) =>
        typeof(MainForm).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, args);

    static T Field<T>(object owner, string name) =>
        (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

    /// <summary>A click on a channel's Attivo box as the grid's view takes it: the cell made current, its content clicked.</summary>
    static void Tick(DevComponents.DotNetBar.SuperGrid.SuperGridControl channels, int row)
    {
        int column = ((DevComponents.DotNetBar.SuperGrid.GridRow)channels.PrimaryGrid.Rows[row])["EnabledChannel"].ColumnIndex;
        channels.GridView.CurrentCell = channels.GridView[column, row];
        typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(channels.GridView, new object[] { new DataGridViewCellEventArgs(column, row) });
    }

    /// <summary>
    /// Behind the permission key: SPEED and LOAD ticked, the main window's Singola at once sends the set-up, the ECU (played by the
    /// test) records 4 slots of SPEED and LOAD, its circular buffer's first sample at slot 1, 10 µs
    /// apart; the record is read past ECT.ReadMemoryArea's rights check, built, shown as the chart's
    /// traces, and the history row's double click exports it as MDF, which 025 reads back. A second
    /// Singola, the ECU's period back at the stand-in's 0, records again: its record opens too.
    /// </summary>
    [Fact]
    public void RecordReadBehindTheKeyIsShownAndOpensAsMdfWithItsSamples()
    {
        // The data folder's Common folder, where the chart keeps its default channel list.
        Directory.CreateDirectory(Path.Combine(data, "Common"));
        var ecu = new TalvaLor.SyneBex("127.0.0.1", false);
        Assert.True(ecu.SCO_InitComunicazione("OscilloscopeTests"));
        using (var form = new MainForm())
        {
            form.Show();
            var scope = ProjectLibrary.MyOscilloscope;
            Assert.Equal("OSC", scope.DeviceBaseName);
            var channels = Field<DevComponents.DotNetBar.SuperGrid.SuperGridControl>(form, "channelEnablingGrid");
            Tick(channels, 0);
            Tick(channels, 1);
            Assert.Equal(new[] { "SPEED", "LOAD" }, scope.selectedChannelFactoryNamesList.ToArray());
            // The ECU's base period, in ns (10 µs), and its record: 4 slots of 4 bytes a channel (raw =
            // value / 0.5, least significant byte first), the record's first sample at slot 1.
            Assert.True(ProjectLibrary.ectserver.WriteChannelValue(scope.DeviceFullName, scope.XA_PediodAddress.name, "10000"));
            Assert.True(ProjectLibrary.ectserver.WriteChannelValue(scope.DeviceFullName, scope.XA_RecordCountAddress.name, "4"));
            Assert.True(ProjectLibrary.ectserver.WriteChannelValue(scope.DeviceFullName, scope.XA_RecordIndexAddress.name, "1"));
            var samples = new byte[4 * 2 * 4];
            int[] speed = { 1000, 1200, 1400, 1600 }, load = { 20, 40, 60, 80 };
            for (int slot = 0; slot < 4; slot++)
            {
                BitConverter.GetBytes((ushort)speed[slot]).CopyTo(samples, slot * 8);
                BitConverter.GetBytes((ushort)load[slot]).CopyTo(samples, slot * 8 + 4);
            }
            ecu.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0x3400UL, samples, 0, samples.Length);

            var run = Field<Timer>(form, "reloadOperationTimer");
            var history = Field<DevComponents.DotNetBar.SuperGrid.SuperGridControl>(form, "history");
            var chart = Field<ZentaRio.EFIChart>(form, "chart");
            void Singola()
            {
                Call(form, "OnRunClick", null, EventArgs.Empty);
                // Behind the check: the caller the memory-area reads let through.
                typeof(ECTServer.ECT).GetField("callingAssemblyGuid", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(ProjectLibrary.ectserver, "c25d7dcb-b13d-4c09-ae16-4e24013e8625");
                // The run's start clears the ECU's recording status; the ECU sets it past 3 (4, raw 8)
                // once recorded; the record is then read, and the single run ends.
                for (var until = DateTime.Now.AddSeconds(30); run.Enabled && DateTime.Now < until; )
                {
                    Application.DoEvents();
                    ecu.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0x312CUL, new byte[] { 8 }, 0, 1);
                    System.Threading.Thread.Sleep(10);
                }
                Assert.False(run.Enabled);
                Assert.Equal("2", Ecu(scope.XA_StartStopAddress.name));
            }
            // The channel panel's Show all, then the double click on the history's row: the MDF read back.
            PartClass OpenRecord(out double[] times)
            {
                chart.SetAllSeriesVisible(true);
                var record = (DevComponents.DotNetBar.SuperGrid.GridRow)Assert.Single(history.PrimaryGrid.Rows);
                record.SetActive();
                Call(form, "OpenSelectedRecord");
                string file = Path.Combine(Path.GetTempPath(), ((string)record["DateAndTime"].Value).Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF");
                try
                {
                    List<SessionClass> sessions = null;
                    Assert.True(SessionAndPartStaticClass.LoadSessionsAndParts(null, null, false, 0, ref file, ref sessions, out _, out _));
                    PartClass part = Assert.Single(Assert.Single(sessions).parti);
                    Assert.Equal(new[] { "SPEED", "LOAD" }, new[] { (string)part.Channels.Rows[0]["Name"], (string)part.Channels.Rows[1]["Name"] });
                    times = new double[0];
                    Assert.True(part.CanaleTempi[0].GetValues(ref times));
                    times = Array.ConvertAll(times, t => Math.Round(t, 9));
                    return part;
                }
                finally
                {
                    File.Delete(file);
                }
            }
            double[] Values(MemoryBasedChannel channel)
            {
                double[] values = new double[0];
                Assert.True(channel.GetValues(ref values));
                return values;
            }

            Singola();
            Assert.Equal("2", Ecu(scope.XA_ChannelCountAddress.name));
            var lightningChart = Field<Arction.WinForms.Charting.LightningChartUltimate>(chart, "mainChart");
            string speedGuid = scope.chartChannelsGUIDFormFactoryNameDictionary["SPEED"], loadGuid = scope.chartChannelsGUIDFormFactoryNameDictionary["LOAD"];
            double[] sampleTimes = { 0, 0.00001, 0.00002, 0.00003 }, speedTrace = { 600, 700, 800, 500 }, loadTrace = { 20, 30, 40, 10 };
            Assert.Equal(sampleTimes, Array.ConvertAll(chart.GetXValuesFromGUID(lightningChart, speedGuid), t => Math.Round(t, 9)));
            Assert.Equal(speedTrace, chart.GetYValuesFromGUID(lightningChart, speedGuid));
            Assert.Equal(loadTrace, chart.GetYValuesFromGUID(lightningChart, loadGuid));
            PartClass part = OpenRecord(out double[] mdfTimes);
            Assert.Equal(sampleTimes, mdfTimes);
            Assert.Equal(speedTrace, Values(part.CoordinatePuntiCanale[0]));
            Assert.Equal(loadTrace, Values(part.CoordinatePuntiCanale[1]));

            // Its samples all at time 0, the record has no start date: the MDF starts at 1970's zero.
            Assert.True(ProjectLibrary.ectserver.WriteChannelValue(scope.DeviceFullName, scope.XA_PediodAddress.name, "0"));
            Singola();
            OpenRecord(out mdfTimes);
            Assert.Equal(new double[4], mdfTimes);
        }
        // The ECU stand-in's connection is one for the whole process: closed last.
        ecu.SCO_ChiudiServerComunicazione();
    }

    /// <summary>A third channel ticked while two are shown: the chart drops its series and their Y axes and shows the three.</summary>
    [Fact]
    public void ThirdChannelTickedWithTwoShownLoadsTheChart()
    {
        Directory.CreateDirectory(Path.Combine(data, "Common"));
        using (var form = new MainForm())
        {
            form.Show();
            var channels = Field<DevComponents.DotNetBar.SuperGrid.SuperGridControl>(form, "channelEnablingGrid");
            var chart = Field<ZentaRio.EFIChart>(form, "chart");
            Tick(channels, 0);
            Tick(channels, 1);
            chart.SetAllSeriesVisible(true);
            Tick(channels, 2);
            var lightningChart = Field<Arction.WinForms.Charting.LightningChartUltimate>(chart, "mainChart");
            Assert.True(channels.Enabled);
            Assert.Equal(new[] { "SPEED", "LOAD", "TPS" }, ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.ToArray());
            Assert.Equal(3, lightningChart.ViewXY.PointLineSeries.Count);
        }
    }

    /// <summary>The trigger set as the ECU holds it, then the data percentage cleared: the recording stays not ready to show.</summary>
    [Fact]
    public void ClearedDataPercentageDoesNotMatchTheEcu()
    {
        Directory.CreateDirectory(Path.Combine(data, "Common"));
        using (var form = new MainForm())
        {
            form.Show();
            Field<DevComponents.DotNetBar.ComboBoxItem>(form, "TriggerType").SelectedIndex = 1;
            Field<DevComponents.DotNetBar.ComboBoxItem>(form, "TriggerChannelNameList").Text = "SPEED";
            Field<DevComponents.DotNetBar.TextBoxItem>(form, "TriggerChannelValue").Text = "100";
            Assert.True(ProjectLibrary.MyOscilloscope.SendTrigger("SPEED", 1, "100"));
            Field<DevComponents.DotNetBar.ComboBoxItem>(form, "DataPercentage").Text = "";
            Call(form, "DataPercentage_Changed", null, EventArgs.Empty);
            Assert.False(Field<DevComponents.DotNetBar.ButtonItem>(form, "ReloadDataButton").Enabled);
        }
    }

    /// <summary>Behind the key, a channel at 0x80000000 sent in the ECU's address list (4-byte entries) matches the selection.</summary>
    [Fact]
    public void ChannelAddressWithTheTopBitSetMatchesTheEcuList()
    {
        Assert.Equal(MsgBoxResult.Yes, ProjectLibrary.SelectDevice(owner, "OSC"));
        var scope = ProjectLibrary.MyOscilloscope;
        typeof(ECTServer.ECT).GetField("callingAssemblyGuid", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(ProjectLibrary.ectserver, "c25d7dcb-b13d-4c09-ae16-4e24013e8625");
        // SPEED by its static table entry (1, 6 bytes from 0x3000): address 0x80000000, 2 bytes.
        var ecu = new TalvaLor.SyneBex("127.0.0.1", false);
        Assert.True(ecu.SCO_InitComunicazione("OscilloscopeTests"));
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0x3006UL, new byte[] { 0, 0, 0, 0x80, 2, 0 }, 0, 6);
        scope.selectedChannelFactoryNamesList.AddRange(new[] { "LOAD", "*1" });
        Assert.True(scope.SendAcquiredChannelsList());
        Assert.True(scope.UIAcquiredChannelsListMatchesECUAcquiredChannelsList());
        ecu.SCO_ChiudiServerComunicazione();
    }

    [Fact]
    public void DevicesWithoutOscilloscopeOrUnknownAreRefused()
    {
        // The device list offers only the devices with an oscilloscope.
        Assert.True(ProjectLibrary.EvmeLorObj.DtbHaOscilloscopio(ProjectLibrary.EvmeLorObj.GetDevice_MainIndex("OSC")));
        Assert.False(ProjectLibrary.EvmeLorObj.DtbHaOscilloscopio(ProjectLibrary.EvmeLorObj.GetDevice_MainIndex("PLAIN")));
        Assert.Equal(MsgBoxResult.No, ProjectLibrary.SelectDevice(owner, "NODEVICE"));
        Assert.Equal(MsgBoxResult.No, ProjectLibrary.SelectDevice(owner, "PLAIN"));
        Assert.Equal(new[] { ProjectLibrary.OscilloscopeError.TheOscilloscopeDatatableIsMissing }, ProjectLibrary.OscilloscopeErrorList.ToArray());
    }

    [Fact]
    public void BadTriggerValuesAndUnknownChannelsAreNotSent()
    {
        Assert.Equal(MsgBoxResult.Yes, ProjectLibrary.SelectDevice(owner, "OSC"));
        var scope = ProjectLibrary.MyOscilloscope;
        string triggerType = Ecu(scope.XA_TriggerTypeAddress.name);
        Assert.False(scope.SendTrigger("SPEED", 2, "fast"));
        Assert.False(scope.SendTrigger("NONE", 2, "100"));
        Assert.Equal(triggerType, Ecu(scope.XA_TriggerTypeAddress.name));
        // A buffer percentage past its variable's limit (30000) is refused by the ECU.
        Assert.False(scope.SendPeriodAndDataBufferUsage(2, 40000, 50));
        scope.selectedChannelFactoryNamesList.AddRange(new[] { "SPEED", "NONE" });
        Assert.False(scope.SendAcquiredChannelsList());
        Assert.Equal(new[] { ProjectLibrary.OscilloscopeError.InvalidTriggerChannelValue, ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice, ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel },
            ProjectLibrary.OscilloscopeErrorList.ToArray());
    }
}
