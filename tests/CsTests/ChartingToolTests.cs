using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Windows.Forms;
using ElneTix;
using Xunit;

public class ChartingToolTests
{
    static string TempFile(string ext) => Path.Combine(Path.GetTempPath(), "charting-" + Guid.NewGuid().ToString("N") + ext);

    // A two-channel MDF 3 log of three samples, written by the tool's own MDF writer.
    static string WriteMdfLog()
    {
        var channels = new DataTable();
        channels.Columns.Add("Name");
        channels.Columns.Add("Unit");
        channels.Rows.Add("EngineSpeed", "rpm");
        channels.Rows.Add("CoolantTemperature", "degC");
        string file = TempFile(".MDF");
        var warnings = new List<string>();
        var messages = new List<string>();
        var writer = new MDFWriter(file, "bench run", 0.2, new DateTime(2026, 12, 16, 10, 30, 0), 0, channels, null, null, new List<BandClass>());
        Assert.True(writer.Write(ref warnings, ref messages, new[] { 0.0, 0.1, 0.2 }, new double[,] { { 800, 900, 1000 }, { 20, 21.5, 23 } }));
        return file;
    }

    static bool Open(string file, out List<SessionClass> sessions, out int errorCode)
    {
        sessions = null;
        return SessionAndPartStaticClass.LoadSessionsAndParts(null, null, false, 0, ref file, ref sessions, out errorCode, out _);
    }

    static double[] Values(MemoryBasedChannel channel)
    {
        double[] values = new double[0];
        Assert.True(channel.GetValues(ref values));
        return values;
    }

    [Fact]
    public void OpensMdf3LogWithItsChannelValuesAndTimes()
    {
        string file = WriteMdfLog();
        Assert.Equal("MDF     3.30    WelneRex", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(file), 0, 24));
        Assert.True(Open(file, out var sessions, out _));
        PartClass part = Assert.Single(Assert.Single(sessions).parti);
        Assert.Equal(new[] { "EngineSpeed", "CoolantTemperature" }, new[] { (string)part.Channels.Rows[0]["Name"], (string)part.Channels.Rows[1]["Name"] });
        Assert.Equal("rpm", part.Channels.Rows[0]["Unit"]);
        Assert.Equal(new[] { 800.0, 900, 1000 }, Values(part.CoordinatePuntiCanale[0]));
        Assert.Equal(new[] { 20, 21.5, 23 }, Values(part.CoordinatePuntiCanale[1]));
        Assert.Equal(new[] { 0, 0.1, 0.2 }, Values(part.CanaleTempi[1]));
        Assert.Equal(new DateTime(2026, 12, 16, 10, 30, 0), sessions[0].dataInizioSessione);
    }

    [Fact]
    public void DamagedMdfHeaderIsRefused()
    {
        string file = WriteMdfLog();
        byte[] bytes = File.ReadAllBytes(file);
        bytes[8] = (byte)'9';   // the format identifier "3.30" becomes "9.30"
        bytes[28] = 0x3A; bytes[29] = 0x03;   // and the version number 826
        File.WriteAllBytes(file, bytes);
        var reader = new MDFReader34();
        Assert.False(reader.Read(file));
        Assert.Equal(MDFReader34.MDFReadError.unsupportedVersion, reader.Error);
        Assert.False(Open(file, out _, out _));

        File.WriteAllBytes(file, new byte[20]);   // cut short inside the identification block
        Assert.False(reader.Read(file));
        Assert.Equal(MDFReader34.MDFReadError.generalReadError, reader.Error);
    }

    [Fact]
    public void ChartExportsItsShownChannelsToCsv()
    {
        Assert.True(Open(WriteMdfLog(), out var sessions, out _));
        using (var form = new Form())
        using (var progress = new ProgressBar())
        {
            var chart = new ZentaRio.EFIChart(0, ZentaRio.EFIChart.ChartMode.FILEMODE, form, null, new DorroLio.EvmeLor(), progress);
            form.Controls.Add(chart);
            try
            {
                Assert.True(chart.LoadPartData(form, sessions[0], 0, sessions[0].parti[0], 0, CommonEnums.SIDE.MAIN, false));
                // The user shows both channels on the chart (channel manager); the export takes the shown ones.
                foreach (string guid in chart.SeriesData.GetACopyOfPrivateDictionary().Keys)
                    chart.SeriesData.SetSeriesVisible(guid, true);
                string csv = TempFile(".CSV");
                Assert.True(chart.ExportToCSVFile(false, csv, true));
                string[] lines = File.ReadAllLines(csv);
                Assert.Equal("Time;EngineSpeed;CoolantTemperature", lines[0].Trim('\uFEFF', ' '));
                Assert.Equal(new[] { "0;800;20", "0.1;900;21.5", "0.2;1000;23" }, new[] { lines[1].Trim(), lines[2].Trim(), lines[3].Trim() });
            }
            finally
            {
                chart.StopWorker2();
            }
        }
    }
}
