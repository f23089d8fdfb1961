/*
 * Tests for the charting tool, run against logs it writes itself. WriteMdfLog produces a small
 * two-channel MDF 3 file and Open loads it back through the session loader. Each test then checks
 * one step of that round trip: the MDF header bytes, the EBL session format, chart exports, grid
 * edits, cursor statistics and resampling. The chart tests host an EFIChart in an unshown Form and
 * reach its private members by reflection. The last test drives the main window, with a timer that
 * answers its modal dialogs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ElneTix;
using Xunit;

public class ChartingToolTests
{
    /// <summary>
    /// The GUID in "N" format gives 32 hex digits with no hyphens, so tests that run side by side
    /// never share a file. An empty extension gives a plain name, which the last test uses as a
    /// folder.
    /// </summary>
    static string TempFile(string ext) => Path.Combine(Path.GetTempPath(), "charting-" + Guid.NewGuid().ToString("N") + ext);

    // A two-channel MDF 3 log of three samples (or of the given ones), written by the tool's own MDF writer.
    static string WriteMdfLog(double[] times = null, double[,] values = null)
    {
        // The channel table's row order decides which row of the values array each channel takes:
        // row 0 is EngineSpeed and row 1 is CoolantTemperature.
        var channels = new DataTable();
        channels.Columns.Add("Name");
        channels.Columns.Add("Unit");
        channels.Rows.Add("EngineSpeed", "rpm");
        channels.Rows.Add("CoolantTemperature", "degC");
        string file = TempFile(".MDF");
        var warnings = new List<string>();
        var messages = new List<string>();
        // The DateTime passed here must come back as the session start when the file is read (see
        // the check at the end of the first test).
        var writer = new MDFWriter(file, "bench run", 0.2, new DateTime(2026, 12, 16, 10, 30, 0), 0, channels, null, null, new List<BandClass>());
        // The values array is indexed [channel, sample], so each row must be as long as times.
        // With the defaults, EngineSpeed reads 800, 900, 1000 at 0, 0.1 and 0.2 s.
        Assert.True(writer.Write(ref warnings, ref messages, times ?? new[] { 0.0, 0.1, 0.2 }, values ?? new double[,] { { 800, 900, 1000 }, { 20, 21.5, 23 } }));
        return file;
    }

    static bool Open(string file, out List<SessionClass> sessions, out int errorCode)
    {
        sessions = null;
        // The path goes in by ref and the loader fills sessions. The bool result and errorCode are
        // passed back as they come, so a test can assert on a refused file.
        return SessionAndPartStaticClass.LoadSessionsAndParts(null, null, false, 0, ref file, ref sessions, out errorCode, out _);
    }

    static double[] Values(MemoryBasedChannel channel)
    {
        // GetValues takes the array by ref and fills it, so starting from an empty array is
        // enough.
        double[] values = new double[0];
        Assert.True(channel.GetValues(ref values));
        return values;
    }

    [Fact]
    public void OpensMdf3LogWithItsChannelValuesAndTimes()
    {
        string file = WriteMdfLog();
        // An MDF 3 id block opens with three 8-character fields: the file id, the format id and
        // the program id, each padded with spaces.
        Assert.Equal("MDF     3.30    WelneRex", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(file), 0, 24));
        Assert.True(Open(file, out var sessions, out _));
        // The nested Assert.Single calls require exactly one session holding exactly one part.
        PartClass part = Assert.Single(Assert.Single(sessions).parti);
        Assert.Equal(new[] { "EngineSpeed", "CoolantTemperature" }, new[] { (string)part.Channels.Rows[0]["Name"], (string)part.Channels.Rows[1]["Name"] });
        Assert.Equal("rpm", part.Channels.Rows[0]["Unit"]);
        Assert.Equal(new[] { 800.0, 900, 1000 }, Values(part.CoordinatePuntiCanale[0]));
        Assert.Equal(new[] { 20, 21.5, 23 }, Values(part.CoordinatePuntiCanale[1]));
        // Each channel has its own time channel. The second channel's times must equal the sample
        // times given to the writer.
        Assert.Equal(new[] { 0, 0.1, 0.2 }, Values(part.CanaleTempi[1]));
        Assert.Equal(new DateTime(2026, 12, 16, 10, 30, 0), sessions[0].dataInizioSessione);
    }

    [Fact]
    public void Mdf3HeaderDateAndTimeKeepTheirColonsUnderAnyCulture()
    {
        var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        // The culture is switched so that a writer using culture-dependent separators would no
        // longer produce colons. The finally block puts the old culture back for later tests.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("fi-FI");
        try
        {
            // The HD block after the 64-byte id block: 18 bytes, then the date and the time.
            Assert.Equal("16:12:202610:30:00", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(WriteMdfLog()), 64 + 18, 18));
        }
        finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
    }

    [Fact]
    public void DamagedMdfHeaderIsRefused()
    {
        string file = WriteMdfLog();
        byte[] bytes = File.ReadAllBytes(file);
        // Offset 8 is the first character of the format identifier, which follows the 8-byte file
        // id.
        bytes[8] = (byte)'9';   // the format identifier "3.30" becomes "9.30"
        // The version number is a little-endian UInt16 at offset 28 of the id block, so the low
        // byte comes first.
        bytes[28] = 0x3A; bytes[29] = 0x03;   // and the version number 826
        // Rewriting both the text version and the numeric version makes the reader refuse the file
        // however it checks the version.
        File.WriteAllBytes(file, bytes);
        var reader = new MDFReader34();
        Assert.False(reader.Read(file));
        Assert.Equal(MDFReader34.MDFReadError.unsupportedVersion, reader.Error);
        // The session loader must return false for this file too, not only the low-level reader.
        Assert.False(Open(file, out _, out _));

        // Twenty bytes is less than the 64-byte id block, so the read fails with a general error
        // rather than a version error.
        File.WriteAllBytes(file, new byte[20]);   // cut short inside the identification block
        Assert.False(reader.Read(file));
        Assert.Equal(MDFReader34.MDFReadError.generalReadError, reader.Error);
    }

    [Fact]
    public void SessionSavedAsEblOpensAgainAndAnotherTypeInItIsRefused()
    {
        // A session loaded from a real MDF log is the source for the EBL round trip.
        Assert.True(Open(WriteMdfLog(), out var sessions, out _));
        // Written as the chart's EBL export writes it: version 2, the session count, each session.
        string ebl = TempFile(".EBL");
        using (var writer = new BinaryWriter(File.Create(ebl)))
        {
            writer.Write(2); writer.Write(1);
            sessions[0].WriteToEBLFile(null, writer);
        }
        // Open picks the EBL reader for this file, and its single part must carry the channel
        // names and values of the MDF it came from.
        Assert.True(Open(ebl, out var saved, out _));
        PartClass part = Assert.Single(Assert.Single(saved).parti);
        Assert.Equal("CoolantTemperature", part.Channels.Rows[1]["Name"]);
        Assert.Equal(new[] { 20, 21.5, 23 }, Values(part.CoordinatePuntiCanale[1]));
        // A session whose channel table is another framework type (a list) is refused before that type is made.
        var table = new MemoryStream();
        // BinaryFormatter serializes the ArrayList, so these bytes name a framework type instead
        // of the channel table type.
        new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(table, new System.Collections.ArrayList { "EngineSpeed" });
        using (var writer = new BinaryWriter(File.Create(ebl)))
        {
            // The int, the two longs and the int written ahead of the table are followed by a
            // length-prefixed byte block holding the serialized list.
            writer.Write(2); writer.Write(1); writer.Write(0); writer.Write(0L); writer.Write(0L); writer.Write(1);
            writer.Write((int)table.Length); writer.Write(table.ToArray());
        }
        // The refusal comes out of Open as a SerializationException rather than a false return.
        Assert.Throws<System.Runtime.Serialization.SerializationException>(() => Open(ebl, out _, out _));
    }

    [Fact]
    public void SignedChannelNotByteAlignedKeepsItsValue()
    {
        // -100 as a 12-bit field that starts at bit 4 of its two bytes.
        Assert.Equal(-100, CNBLOCK3.SignedBitExtracted(new byte[] { 0xC0, 0xF9 }, 12, 0, 4));
    }

    [Fact]
    public void ChartExportsItsShownChannelsToCsv()
    {
        Assert.True(Open(WriteMdfLog(), out var sessions, out _));
        using (var form = new Form())
        using (var progress = new ProgressBar())
        {
            // The chart runs in FILEMODE, hosted in a Form with a progress bar. A new EvmeLor is
            // passed for each test.
            var chart = new ZentaRio.EFIChart(0, ZentaRio.EFIChart.ChartMode.FILEMODE, form, null, new DorroLio.EvmeLor(), progress);
            form.Controls.Add(chart);
            try
            {
                // The data loaded is that of session 0, part 0, on the MAIN side.
                Assert.True(chart.LoadPartData(form, sessions[0], 0, sessions[0].parti[0], 0, CommonEnums.SIDE.MAIN, false));
                // The user shows both channels on the chart (channel manager); the export takes the shown ones.
                foreach (string guid in chart.SeriesData.GetACopyOfPrivateDictionary().Keys)
                    chart.SeriesData.SetSeriesVisible(guid, true);
                string csv = TempFile(".CSV");
                Assert.True(chart.ExportToCSVFile(false, csv, true));
                string[] lines = File.ReadAllLines(csv);
                // Trimming U+FEFF removes a byte-order mark if the export writes one. The
                // separator is a semicolon and decimals use a point, as in "0.1;900;21.5".
                Assert.Equal("Time;EngineSpeed;CoolantTemperature", lines[0].Trim('\uFEFF', ' '));
                Assert.Equal(new[] { "0;800;20", "0.1;900;21.5", "0.2;1000;23" }, new[] { lines[1].Trim(), lines[2].Trim(), lines[3].Trim() });
                // Zoomed in between two samples, the view holds none: the MDF export writes nothing (it threw).
                var mainChart = (Arction.WinForms.Charting.LightningChartUltimate)typeof(ZentaRio.EFIChart).GetField("mainChart", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(chart);
                // The range 0.12 to 0.18 s lies strictly between the samples at 0.1 and 0.2 s, so
                // no sample is in view.
                mainChart.ViewXY.XAxes[0].SetRange(0.12, 0.18);
                string mdf = TempFile(".MDF");
                // The export still returns the path it was given, so the file's absence is checked
                // on its own.
                Assert.Equal(mdf, chart.ExportToMDFFile(mdf, true));
                Assert.False(File.Exists(mdf));
            }
            finally
            {
                // StopWorker2 is in finally, so it runs whether or not an assertion failed.
                chart.StopWorker2();
            }
        }
    }

    [Fact]
    public void SeriesMaximumTypedInTheChartsGridReachesItsAxis()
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
                // The local function reads a private field when no arguments are given and calls a
                // private method otherwise. For that reason it cannot call a private method that
                // takes no parameters.
                object Member(string name, params object[] args) => args.Length == 0
                    ? typeof(ZentaRio.EFIChart).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(chart)
                    : typeof(ZentaRio.EFIChart).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(chart, args);
                var grid = (DataGridView)Member("seriesGrid");
                DataGridViewRow row = null;
                // The last row with that channel name wins. If none matches, row stays null and
                // the next line throws.
                foreach (DataGridViewRow r in grid.Rows)
                    if ((string)r.Cells["ChannelNameC"].Value == "EngineSpeed") row = r;
                string guid = (string)row.Cells["GUIDC"].Value;
                // The user's edit committed in the cell (ManageSeries' OK writes it the same way): under Mono the
                // chart's own rewrite of the cell raised its handler again without end (stack overflow).
                row.Cells["MaximumC"].Value = "2000";
                var mainChart = (Arction.WinForms.Charting.LightningChartUltimate)Member("mainChart");
                // GetAssignedYAxisIndex maps the series GUID to its Y axis, so the check reads the
                // axis that series is drawn against.
                Assert.Equal(2000, mainChart.ViewXY.YAxes[(int)Member("GetAssignedYAxisIndex", mainChart, guid)].Maximum);
                // The cell must still hold the string as typed after the chart has handled it.
                Assert.Equal("2000", row.Cells["MaximumC"].Value);
            }
            finally
            {
                chart.StopWorker2();
            }
        }
    }

    [Fact]
    public void MinimumAndMaximumBetweenCursorsPointAtTheirSamplesWithCursorTwoOnTheLeft()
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
                chart.SetAllSeriesVisible(true);
                object Field(string name) => typeof(ZentaRio.EFIChart).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(chart);
                ((DataGridView)Field("seriesGrid")).Columns["MinimumBetweenCursorsC"].Visible = true;
                // Two cursors, the second at the first sample (800) and the first at the last (1000).
                chart.SetCursorsCount(2);
                ((Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor)Field("primaryCursor")).ValueAtXAxis = 0.2;
                ((Arction.WinForms.Charting.Views.ViewXY.LineSeriesCursor)Field("Cursor2")).ValueAtXAxis = 0.0;
                // RefreshCursorValues is private, so it is invoked by reflection. It computes the
                // between-cursors figures from the cursor positions just set.
                typeof(ZentaRio.EFIChart).GetMethod("RefreshCursorValues", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(chart, new object[] { -1 });
                string guid = null;
                foreach (string g in chart.SeriesData.GetACopyOfPrivateDictionary().Keys)
                    if (chart.SeriesData.GetChannelFactoryName(g) == "EngineSpeed") guid = g;
                // The indices are sample positions whatever the cursor order: the minimum 800 is
                // at index 0 and the maximum 1000 is at index 2.
                Assert.Equal(new[] { 0, 2 }, new[] { chart.SeriesData.GetMinimumBetweenCursorsIndex(guid), chart.SeriesData.GetMaximumBetweenCursorsIndex(guid) });
            }
            finally
            {
                chart.StopWorker2();
            }
        }
    }

    [Fact]
    public void ToConstantSamplingRateKeepsTheSamplesOfA600HzLog()
    {
        // 600 samples a second become 500 (a 2 ms step): each new point takes the sample within a
        // millisecond of it (k * k at k / 600 s).
        var times = new double[12];
        // Row 1 is constant at 20, so only EngineSpeed (row 0) shows which samples were picked.
        var values = new double[2, 12];
        for (int k = 0; k < 12; k++) { times[k] = k / 600.0; values[0, k] = k * k; values[1, k] = 20; }
        // The custom times and values go through the same MDF writer and loader as the other
        // tests.
        Assert.True(Open(WriteMdfLog(times, values), out var sessions, out _));
        using (var form = new Form())
        using (var progress = new ProgressBar())
        {
            var chart = new ZentaRio.EFIChart(0, ZentaRio.EFIChart.ChartMode.FILEMODE, form, null, new DorroLio.EvmeLor(), progress);
            form.Controls.Add(chart);
            try
            {
                Assert.True(chart.LoadPartData(form, sessions[0], 0, sessions[0].parti[0], 0, CommonEnums.SIDE.MAIN, false));
                chart.SetAllSeriesVisible(true);
                // The conversion acts on the visible series, which is why all of them are shown
                // first.
                Assert.True(chart.ConvertToConstantSamplingRate());
                var mainChart = (Arction.WinForms.Charting.LightningChartUltimate)typeof(ZentaRio.EFIChart).GetField("mainChart", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(chart);
                string guid = null;
                foreach (string g in chart.SeriesData.GetACopyOfPrivateDictionary().Keys)
                    if (chart.SeriesData.GetChannelFactoryName(g) == "EngineSpeed") guid = g;
                // The last sample sits at 11/600 s (about 18.3 ms), so the 2 ms grid from 0 to 18
                // ms has 10 points where there were 12 samples. For example, 8 ms takes k = 5
                // (8.33 ms, 25), so 16 never appears. 18 ms takes k = 11 (121).
                Assert.Equal(new double[] { 0, 1, 4, 9, 25, 36, 49, 64, 81, 121 }, chart.GetYValuesFromGUID(mainChart, guid));
            }
            finally
            {
                chart.StopWorker2();
            }
        }
    }

    [Fact]
    public void ToConstantSamplingRateAsksItsQuestionOnALogWithUnevenTimes()
    {
        // The registry Path is saved so the finally block can restore it.
        object oldPath = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path");
        // applicationMenu is the static field the tests null out so the texts are read again.
        FieldInfo texts = typeof(LanguageAndUIStaticClass).GetField("applicationMenu", BindingFlags.NonPublic | BindingFlags.Static);
        var shown = new List<string>();
        // Answers the window's modal dialogs: the time column and the channels and range with OK, the question with No (its text kept).
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms)
            {
                // A form with a private msgbox_text field is treated as the message box. Its text
                // is recorded and it is closed with No.
                FieldInfo message = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                if (message != null)
                {
                    shown.Add((string)message.GetValue(f));
                    f.DialogResult = DialogResult.No;
                }
                else if (f.Modal)
                    (f.AcceptButton ?? (IButtonControl)f.Controls.Find("okButton", true)[0]).PerformClick();
                else continue;
                // The break handles at most one form per tick. Non-modal forms, such as the main
                // window, are skipped through continue.
                break;
            }
        };
        // A data folder with the tool's texts (lang) and the Common folder where it keeps its channel layouts.
        string data = TempFile("");
        Directory.CreateDirectory(Path.Combine(data, "Common"));
        Directory.CreateDirectory(Path.Combine(data, "lang"));
        foreach (string name in new[] { "WelneRex.SDBX", "MelsaVik.SDBX" })
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "lang", name), Path.Combine(data, "lang", name));
        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", data);
        // The registry now points to the temporary data folder, so nulling the cached field makes
        // the next read load texts from it.
        texts.SetValue(null, null);   // the texts are read again, from this data folder
        LanguageAndUIStaticClass.IndividuaLingua(0);
        timer.Start();
        try
        {
            // A CSV log whose times are not evenly spaced.
            string log = TempFile(".CSV");
            // The times step by 0.1 s and then by 0.15 s, so the log is not evenly sampled.
            File.WriteAllText(log, "Time;EngineSpeed;CoolantTemperature\n0;800;20\n0.1;900;21\n0.25;1000;22\n");
            using (var form = new WelneRex.FrmMDI(log))
            {
                // The Bootstrapper's static MainForm is set to this window by reflection. The
                // window is then reachable from wherever the tool reads MainForm.
                typeof(WelneRex.FrmMDI).Assembly.GetType("ChartingLauncher.Bootstrapper").GetField("MainForm").SetValue(null, form);
                T Field<T>(string name) => (T)typeof(WelneRex.FrmMDI).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Field<ZentaRio.EFIChart>("chart").SetAllSeriesVisible(true);   // the channel panel's Show all
                ToolStripMenuItem toConstant = Field<ToolStripMenuItem>("toConstantSamplingRateMenu");
                // The menu item must be enabled for a CSV log before it is clicked.
                Assert.True(toConstant.Enabled);
                // PerformClick runs the handler synchronously; every dialog it opens is answered
                // by the timer.
                toConstant.PerformClick();
                // Exactly one entry means the question was the only message box shown, and its
                // text is the one read from the copied files.
                Assert.Equal(new[] { "Ricampionare i canali visualizzati a una frequenza di campionamento costante? I dati in memoria saranno sostituiti." }, shown);
            }
        }
        finally
        {
            timer.Dispose();
            // An empty string is written back when no Path value existed before.
            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath ?? "");
            // The cache is cleared again so later code reads its texts from the restored path.
            texts.SetValue(null, null);
            Directory.Delete(data, true);
        }
    }
}
