Imports System.IO
Imports System.Reflection
Imports Xunit

' The device editor's ASAP2 item (014, IxdeLio2.exe): its export window (Asap2Export.ExportForm), opened over the
' editor's window as the item opens it, writes the device's ASAP2 description through the A2L generator.
Public Class IxdeLioEditorAsap2Tests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    <Fact>
    Public Sub TheExportWindowWritesTheDevicesA2l()
        Assert.Equal(0, data.Run("/CREATE PUMP 6"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("PUMP"), XmlReadMode.ReadSchema)
        device.Tables("CalibrationScalings").Rows.Add("SPEED", 0.25, 0.0, 0.0, 1.0)
        device.Tables("Channels").Rows.Add("pump_speed", "4000", "PumpSpeed", "PumpSpeed", "Pump speed", "Pump speed", 0, "rpm", 2, False, 0, "SPEED", 0.0, 16383.75, 0.0, 8000.0, "0.0", "", True)
        device.Tables("CalibrationValues").Rows.Add("idle_target", "MAIN", "2000", "IdleTarget", "IdleTarget", "Idle target", "Idle target", 1, "rpm", 2, 2, False, 0, "SPEED", 0.0, 16383.75, 500.0, 1500.0, "0.00", "", True)
        device.Tables("CalibrationTypes").Rows.Add("MAIN")
        ' The array tables as a device with arrays has them (the names check filters them by descriptor and ELF type).
        For Each arrays As String In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes"}
            If Not device.Tables(arrays).Columns.Contains("CalibrationTypeID") Then device.Tables(arrays).Columns.Add("CalibrationTypeID")
            If Not device.Tables(arrays).Columns.Contains("ELFVarType") Then device.Tables(arrays).Columns.Add("ELFVarType", GetType(Integer))
        Next
        device.WriteXml(data.DeviceFile("PUMP"), XmlWriteMode.WriteSchema)
        Dim a2l As String = Path.Combine(data.DataDir, "PUMP.a2l")

        Dim editorTests As New IxdeLioEditorSaveTests(data)
        Dim window As Form = editorTests.OpenWindow("PUMP")
        Dim editor As Assembly = window.GetType().Assembly
        Dim mode As Type = editor.GetType("IxdeLio.AppSettings+ExportMode")
        Dim export As Form = CType(Activator.CreateInstance(editor.GetType("Asap2Export.ExportForm"), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {[Enum].Parse(mode, "Export")}, Nothing), Form)
        export.Show(window)
        CType(editorTests.Member(export, "LABEL_SETTINGSFILE_NAME"), TextBox).Text = Path.Combine(data.DataDir, "Templates", "a2lgen.ini")
        CType(editorTests.Member(export, "LABEL_OUTPPUTNAME"), TextBox).Text = a2l
        ' The export window is enabled a second after its load; what the editor's load left unsaved is saved first.
        Dim shown As New Stopwatch
        shown.Start()
        While shown.ElapsedMilliseconds < 2500
            Application.DoEvents()
        End While
        Dim save As Button = CType(editorTests.Member(export, "COMMAND_save"), Button)
        If save.Enabled Then save.PerformClick()
        Dim exportButton As Button = CType(editorTests.Member(export, "COMMAND_Export"), Button)
        Assert.True(exportButton.Enabled)
        exportButton.PerformClick()
        export.Close()
        window.Close()

        Dim text As String = File.ReadAllText(a2l)
        Assert.Contains("/begin MEASUREMENT pump_speed", text)
        Assert.Contains("/begin CHARACTERISTIC idle_target", text)
        ' Closing the export window keeps its files as the device's last ones (the device list's a2l names).
        Dim kept As New DataSet
        kept.ReadXml(Path.Combine(data.DataDir, "DEVICE", "Devices.xml"))
        Assert.Equal(a2l, CStr(kept.Tables("Devices").Select("DeviceName = 'PUMP'")(0)("a2lOutputFileName")))
    End Sub

    <Fact>
    Public Sub WithNoDescriptorTheNamesCheckIsBuiltOverAllCalibrations()
        Assert.Equal(0, data.Run("/CREATE VALVE 6"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("VALVE"), XmlReadMode.ReadSchema)
        For Each arrays As String In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes"}
            If Not device.Tables(arrays).Columns.Contains("CalibrationTypeID") Then device.Tables(arrays).Columns.Add("CalibrationTypeID")
            If Not device.Tables(arrays).Columns.Contains("ELFVarType") Then device.Tables(arrays).Columns.Add("ELFVarType", GetType(Integer))
        Next
        device.WriteXml(data.DeviceFile("VALVE"), XmlWriteMode.WriteSchema)

        Dim editorTests As New IxdeLioEditorSaveTests(data)
        Dim window As Form = editorTests.OpenWindow("VALVE")
        Dim editor As Assembly = window.GetType().Assembly
        Dim export As Form = CType(Activator.CreateInstance(editor.GetType("Asap2Export.ExportForm"), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {[Enum].Parse(editor.GetType("IxdeLio.AppSettings+ExportMode"), "Export")}, Nothing), Form)
        export.Show(window)
        ' A device without descriptors exports all its calibrations, and its names check covers them all.
        Dim built As Boolean = editorTests.Member(export, "cuboidsChecker") IsNot Nothing AndAlso CType(editorTests.Member(export, "TABS_namesformat"), TabControl).Visible
        export.Close()
        CType(editorTests.Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Assert.True(built)
    End Sub

    <Fact>
    Public Sub ATabOfATableTheDeviceLacksIsSelectedWithoutAFault()
        Assert.Equal(0, data.Run("/CREATE GAUGE 6"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("GAUGE"), XmlReadMode.ReadSchema)
        device.Tables.Remove("CalibrationCuboids")
        For Each arrays As String In {"CalibrationCurves", "CalibrationMaps", "CalibrationSharedAxes"}
            If Not device.Tables(arrays).Columns.Contains("CalibrationTypeID") Then device.Tables(arrays).Columns.Add("CalibrationTypeID")
            If Not device.Tables(arrays).Columns.Contains("ELFVarType") Then device.Tables(arrays).Columns.Add("ELFVarType", GetType(Integer))
        Next
        device.WriteXml(data.DeviceFile("GAUGE"), XmlWriteMode.WriteSchema)

        Dim editorTests As New IxdeLioEditorSaveTests(data)
        Dim window As Form = editorTests.OpenWindow("GAUGE")
        Dim editor As Assembly = window.GetType().Assembly
        Dim export As Form = CType(Activator.CreateInstance(editor.GetType("Asap2Export.ExportForm"), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {[Enum].Parse(editor.GetType("IxdeLio.AppSettings+ExportMode"), "Export")}, Nothing), Form)
        export.Show(window)
        CType(editorTests.Member(export, "LABEL_SETTINGSFILE_NAME"), TextBox).Text = Path.Combine(data.DataDir, "Templates", "a2lgen.ini")
        CType(editorTests.Member(export, "LABEL_OUTPPUTNAME"), TextBox).Text = Path.Combine(data.DataDir, "GAUGE.a2l")
        Dim shown As New Stopwatch
        shown.Start()
        While shown.ElapsedMilliseconds < 2500
            Application.DoEvents()
        End While
        ' The cuboids' tab, on a device without cuboids: the page stays empty; saved, the device can be exported.
        CType(editorTests.Member(export, "TABS_namesformat"), TabControl).SelectedIndex = 4
        Dim save As Button = CType(editorTests.Member(export, "COMMAND_save"), Button)
        If save.Enabled Then save.PerformClick()
        Dim exportable As Boolean = CType(editorTests.Member(export, "COMMAND_Export"), Button).Enabled
        export.Close()
        CType(editorTests.Member(window, "salvaToolStripMenuItem"), ToolStripItem).PerformClick()
        window.Close()
        Assert.True(exportable)
    End Sub
End Class
