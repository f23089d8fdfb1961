/*
 * Runs the A2L generator library end to end on device files built in temporary directories, then
 * checks the text it writes. MakeDevice reads the template device with its schema, adds a scaling,
 * a channel and a calibration value, and saves the result as ENGINE.XML in a fresh directory. Some
 * tests then reload that file, change or add records with AddRecord, and save it again before
 * calling A2lgenDoA2L. Flat collapses the output's whitespace so one assertion can match a whole
 * block. Failures are checked through the return code, A2lgenGetError and ENGINE_error.log beside
 * the output.
 */
using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using lib_a2lgen_DN;
using Xunit;

public class A2lGeneratorTests
{
    /// <summary>
    /// Resolved from the test binaries' directory, three levels up. The template device, a2lgen.ini
    /// and the a2lgen_* settings files all come from here.
    /// </summary>
    static readonly string Templates = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates");

    // A device made from the shipped template, with one channel, one calibration value and their scaling added.
    static string MakeDevice(string valueScaling)
    {
        // A new GUID-named directory per call keeps each test's ENGINE.XML, .a2l and error log
        // apart from other runs.
        string dir = Path.Combine(Path.GetTempPath(), "a2lgen_tests_" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        var ds = new DataSet();
        // ReadSchema gives the tables their columns and types, so the positional Rows.Add values
        // below must follow the template's column order.
        ds.ReadXml(Path.Combine(Templates, "template.XML"), XmlReadMode.ReadSchema);
        // Scaling SPEED with 0.25 as its second field. The expected COEFFS end in -0.250000, the
        // inverse of physical = raw * 0.25.
        ds.Tables["CalibrationScalings"].Rows.Add("SPEED", 0.25, 0.0, 0.0, 1.0);
        // Address "4000" is written as ECU_ADDRESS 0x4000. The limits 0 to 16383.75 are 65535 *
        // 0.25, the full UWORD range after scaling.
        ds.Tables["Channels"].Rows.Add("engine_speed", "4000", "EngineSpeed", "EngineSpeed", "Engine speed", "Engine speed", 0, "rpm", 2, false, 0, "SPEED", 0.0, 16383.75, 0.0, 8000.0, "0.0", "", true);
        // The value's scaling is the parameter, so a test can name a scaling the device lacks. 500
        // and 1500 become the CHARACTERISTIC limits, 0 and 16383.75 its EXTENDED_LIMITS.
        ds.Tables["CalibrationValues"].Rows.Add("idle_target", "MAIN", "2000", "IdleTarget", "IdleTarget", "Idle speed target", "Idle speed target", 1, "rpm", 2, 2, false, 0, valueScaling, 0.0, 16383.75, 500.0, 1500.0, "0.00", "", true);
        string device = Path.Combine(dir, "ENGINE.XML");
        ds.WriteXml(device, XmlWriteMode.WriteSchema);
        return device;
    }

    /// <summary>
    /// The trailing newline of the output also becomes one space, which is why the last assertion
    /// ends in "/end PROJECT ".
    /// </summary>
    static string Flat(string text) => Regex.Replace(text, @"\s+", " ");

    // A record of the device's table, each field its empty value as the device editor fills a new record, then the given ones.
    static void AddRecord(DataTable table, params (string, object)[] fields)
    {
        var row = table.NewRow();
        // Convert.ChangeType turns the int 0 into the column's own numeric type, so a double
        // column gets 0.0.
        foreach (DataColumn column in table.Columns)
            row[column] = column.DataType == typeof(string) ? "" : column.DataType == typeof(bool) ? (object)false : Convert.ChangeType(0, column.DataType);
        // Named fields override the defaults. A name the table has no column for makes the DataRow
        // indexer throw.
        foreach (var field in fields)
            row[field.Item1] = field.Item2;
        table.Rows.Add(row);
    }

    [Fact]
    public void DeviceAndIniGiveMeasurementAndCharacteristicWithNamesAddressesAndConversion()
    {
        string device = MakeDevice("SPEED");
        string a2l = Path.ChangeExtension(device, ".a2l");

        // Returns 0 on success. The fourth argument is 1 here and 0 in the axis tests.
        int code = new Lib_a2lgen_DN().A2lgenDoA2L(Path.Combine(Templates, "a2lgen.ini"), device, a2l, 1, 0);

        // On failure the assertion message is the error log's text, so the cause shows in the test
        // report.
        Assert.True(code == 0, File.ReadAllText(Path.Combine(Path.GetDirectoryName(a2l), "ENGINE_error.log")));
        string text = Flat(File.ReadAllText(a2l));
        Assert.Contains("/begin A2ML", text);
        Assert.Contains("/begin MOD_COMMON \"\" BYTE_ORDER MSB_LAST /end MOD_COMMON", text);
        // raw = 4 * physical: the COEFFS invert physical = raw * G1 (0.25)
        Assert.Contains("/begin COMPU_METHOD engine_speed.CONV \"Engine speed\" RAT_FUNC \"%3.1\" \"rpm\" COEFFS 0 -1.000000 0.000000 0 0.000000 -0.250000 /end COMPU_METHOD", text);
        // The channel's scaling gives the MEASUREMENT its UWORD limits 0 to 16383.75.
        Assert.Contains("/begin MEASUREMENT engine_speed \"Engine speed\" UWORD engine_speed.CONV 0 0 0.000000 16383.750000 FORMAT \"%3.1\" ECU_ADDRESS 0x4000 DISPLAY_IDENTIFIER EngineSpeed", text);
        // A calibration value's conversion is named with ".val.CONV" and has an empty long
        // identifier, unlike the channel's.
        Assert.Contains("/begin COMPU_METHOD idle_target.val.CONV \"\" RAT_FUNC \"%4.2\" \"rpm\" COEFFS 0 -1.000000 0.000000 0 0.000000 -0.250000 /end COMPU_METHOD", text);
        Assert.Contains("/begin CHARACTERISTIC idle_target \"Idle speed target\" VALUE 0x2000 ValueUnsignedWord 0 idle_target.val.CONV 500.000000 1500.000000 EXTENDED_LIMITS 0.000000 16383.750000 FORMAT \"%4.2\" DISPLAY_IDENTIFIER IdleTarget", text);
        Assert.Contains("/begin RECORD_LAYOUT ValueUnsignedWord", text);
        // Checks that the module and project are closed at the very end of the file.
        Assert.EndsWith("/end MODULE /end PROJECT ", text);
    }

    [Fact]
    public void ChannelWithoutScalingGetsTheIdentityConversionAndItsDataTypesLimits()
    {
        string device = MakeDevice("SPEED");
        var ds = new DataSet();
        ds.ReadXml(device, XmlReadMode.ReadSchema);
        // With no scaling, the conversion is the identity (last coefficient -1) and the limits
        // become 0 to 65535. The record's own 16383.75 is not used.
        ds.Tables["Channels"].Rows[0]["Channel_ScalingID"] = "";
        ds.WriteXml(device, XmlWriteMode.WriteSchema);
        string a2l = Path.ChangeExtension(device, ".a2l");

        Assert.Equal(0, new Lib_a2lgen_DN().A2lgenDoA2L(Path.Combine(Templates, "a2lgen.ini"), device, a2l, 1, 0));

        string text = Flat(File.ReadAllText(a2l));
        Assert.Contains("/begin COMPU_METHOD engine_speed.CONV \"Engine speed\" RAT_FUNC \"%3.1\" \"rpm\" COEFFS 0 -1.000000 0.000000 0 0.000000 -1.000000 /end COMPU_METHOD", text);
        Assert.Contains("/begin MEASUREMENT engine_speed \"Engine speed\" UWORD engine_speed.CONV 0 0 0.000000 65535.000000 FORMAT", text);
    }

    [Fact]
    public void SharedAxisConvertsByItsBreakPointScalingNotItsCalibrationType()
    {
        string device = MakeDevice("SPEED");
        var ds = new DataSet();
        ds.ReadXml(device, XmlReadMode.ReadSchema);
        // The axis names SPEED for its breakpoints and MAIN as its calibration type. The expected
        // COEFFS carry SPEED's 0.25, and BreakPoint1_Count 5 becomes the AXIS_PTS point count.
        AddRecord(ds.Tables["CalibrationSharedAxes"], ("FactoryName", "axis_rpm"), ("Address", "5000"), ("CalibrationTypeID", "MAIN"), ("BreakPoint1_ScalingID", "SPEED"), ("BreakPoint1_Format", "0"), ("Type", 60), ("NByte", 5), ("BreakPoint1_Count", 5), ("Exportable", true));
        ds.WriteXml(device, XmlWriteMode.WriteSchema);
        string a2l = Path.ChangeExtension(device, ".a2l");

        Assert.Equal(0, new Lib_a2lgen_DN().A2lgenDoA2L(Path.Combine(Templates, "a2lgen.ini"), device, a2l, 0, 0));

        string text = Flat(File.ReadAllText(a2l));
        Assert.Contains("/begin COMPU_METHOD axis_rpm.bkp.CONV \"Conversione bkp\" RAT_FUNC \"%1.0\" \"\" COEFFS 0 -1.000000 0.000000 0 0.000000 -0.250000 /end COMPU_METHOD", text);
        Assert.Contains("/begin AXIS_PTS axis_rpm \"\" 0x5000 NO_INPUT_QUANTITY Com_Axis_Byte 0 axis_rpm.bkp.CONV 5", text);
    }

    [Fact]
    public void AxesOnATextTableThatNoScalingNamesConvertByThatTable()
    {
        string device = MakeDevice("SPEED");
        string dir = Path.GetDirectoryName(device);
        var ds = new DataSet();
        ds.ReadXml(device, XmlReadMode.ReadSchema);
        // A curve whose one breakpoint axis names GEARS, which has no CalibrationScalings row.
        AddRecord(ds.Tables["CalibrationCurves"], ("FactoryName", "gear_gain"), ("Address", "6000"), ("CalibrationTypeID", "MAIN"), ("Var_ScalingID", "SPEED"), ("BreakPoint1_ScalingID", "GEARS"), ("Type", 2), ("NByte", 4), ("BreakPoint1_Count", 2), ("Exportable", true));
        // A map naming GEARS for both axes, so both bkpX and bkpY conversions must resolve to the
        // table.
        AddRecord(ds.Tables["CalibrationMaps"], ("FactoryName", "gear_map"), ("Address", "7000"), ("CalibrationTypeID", "MAIN"), ("Var_ScalingID", "SPEED"), ("BreakPoint1_ScalingID", "GEARS"), ("BreakPoint2_ScalingID", "GEARS"), ("Type", 3), ("NByte", 4), ("BreakPoint1_Count", 2), ("BreakPoint2_Count", 2), ("Exportable", true));
        ds.WriteXml(device, XmlWriteMode.WriteSchema);
        // The generator's settings name a text table GEARS, which the device's scalings lack.
        foreach (string file in Directory.GetFiles(Templates, "a2lgen_*"))
            File.Copy(file, Path.Combine(dir, Path.GetFileName(file)));
        // The text table's definition, placed beside the copied ini so that its relative SOURCE
        // name can find it.
        File.WriteAllText(Path.Combine(dir, "gears.a2l"), "/begin COMPU_VTAB GEARS \"Gears\" TAB_VERB 2\n0 \"N\"\n1 \"D\"\n/end COMPU_VTAB\n");
        // The template ini with a [COMPU_VTAB] section appended; the template's own copy is left
        // unchanged.
        File.WriteAllText(Path.Combine(dir, "a2lgen.ini"), File.ReadAllText(Path.Combine(Templates, "a2lgen.ini")) + "\n[COMPU_VTAB]\nSOURCE=gears.a2l\n");
        string a2l = Path.ChangeExtension(device, ".a2l");

        // Uses the copied ini, not the template, so the extra section is read.
        Assert.Equal(0, new Lib_a2lgen_DN().A2lgenDoA2L(Path.Combine(dir, "a2lgen.ini"), device, a2l, 0, 0));

        string text = Flat(File.ReadAllText(a2l));
        // A curve's axis conversion gets the ".bkp" suffix; a map's two axes get ".bkpX" and
        // ".bkpY".
        Assert.Contains("/begin COMPU_METHOD gear_gain.bkp.CONV \"Conversione bkp\" TAB_VERB \"%3.0\" \"\" COMPU_TAB_REF GEARS /end COMPU_METHOD", text);
        Assert.Contains("/begin COMPU_METHOD gear_map.bkpX.CONV \"Conversione bkpX\" TAB_VERB \"%3.0\" \"\" COMPU_TAB_REF GEARS /end COMPU_METHOD", text);
        Assert.Contains("/begin COMPU_METHOD gear_map.bkpY.CONV \"Conversione bkpY\" TAB_VERB \"%3.0\" \"\" COMPU_TAB_REF GEARS /end COMPU_METHOD", text);
        // The referenced table itself is also written into the output.
        Assert.Contains("/begin COMPU_VTAB GEARS", text);
    }

    [Fact]
    public void MissingDeviceFileGivesCode5AndItsText()
    {
        var lib = new Lib_a2lgen_DN();
        string missing = Path.Combine(Path.GetTempPath(), "a2lgen_no_such_device.XML");

        // The output path is empty; the missing device is reported before any output would be
        // needed.
        int code = lib.A2lgenDoA2L(Path.Combine(Templates, "a2lgen.ini"), missing, "", 0, 0);
        string message = "";
        // Fills message with the text for the returned code.
        lib.A2lgenGetError(code, ref message, 255);

        Assert.Equal(5, code);
        Assert.Equal("Error: Device file does not exist!!!", message);
        // No .a2l appears beside the missing device path.
        Assert.False(File.Exists(Path.ChangeExtension(missing, ".a2l")));
    }

    [Fact]
    public void ScalingTheDeviceLacksIsLoggedWithTheVariableAndGivesCode9()
    {
        // NO_SUCH_SCALING is not among the device's scalings, so idle_target's conversion cannot
        // be resolved.
        string device = MakeDevice("NO_SUCH_SCALING");
        string a2l = Path.ChangeExtension(device, ".a2l");
        var lib = new Lib_a2lgen_DN();

        // Code 9 stands for "see the log". The output file is still written, as the next
        // assertions read it.
        int code = lib.A2lgenDoA2L(Path.Combine(Templates, "a2lgen.ini"), device, a2l, 1, 0);
        string message = "";
        lib.A2lgenGetError(code, ref message, 255);

        Assert.Equal(9, code);
        Assert.Equal("Check error log file for details!!!", message);
        Assert.Contains("Var_ScalingID >NO_SUCH_SCALING< not found!!! Variable name : idle_target", File.ReadAllText(Path.Combine(Path.GetDirectoryName(a2l), "ENGINE_error.log")));
        // The value whose scaling failed is left out of the output.
        Assert.DoesNotContain("/begin CHARACTERISTIC idle_target", File.ReadAllText(a2l));
        // The value's conversion is not left open: every block begun is ended.
        string text = File.ReadAllText(a2l);
        // Every "/begin" keyword in the output has a matching "/end".
        Assert.Equal(Regex.Matches(text, @"/begin\b").Count, Regex.Matches(text, @"/end\b").Count);
    }
}
