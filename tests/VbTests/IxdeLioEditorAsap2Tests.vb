Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit

' The device editor's ASAP2 item (014, IxdeLio2.exe): its export window (Asap2Export.ExportForm), opened
' in the editor started as the device list starts it, writes the device's ASAP2 description.
Public Class IxdeLioEditorAsap2Tests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", ".."))
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    Private Shared Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim field As FieldInfo = target.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(target)
        Return target.GetType().GetProperty(name, Flags).GetValue(target)
    End Function

    ''' <summary>Runs work on the window's thread: a dialog left open there fails the test instead of stopping the run.</summary>
    Private Shared Sub OnWindow(ByVal window As Form, ByVal work As Action)
        Dim pending As IAsyncResult = window.BeginInvoke(work)
        Assert.True(pending.AsyncWaitHandle.WaitOne(60000))
        window.EndInvoke(pending)
    End Sub

    <Fact>
    Public Sub TheExportWindowWritesTheDevicesA2l()
        Assert.Equal(0, data.Run("/CREATE PUMP 6"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("PUMP"), XmlReadMode.ReadSchema)
        device.Tables("CalibrationScalings").Rows.Add("SPEED", 0.25, 0.0, 0.0, 1.0)
        device.Tables("Channels").Rows.Add("pump_speed", "4000", "PumpSpeed", "PumpSpeed", "Pump speed", "Pump speed", 0, "rpm", 2, False, 0, "SPEED", 0.0, 16383.75, 0.0, 8000.0, "0.0", "", True)
        device.Tables("CalibrationValues").Rows.Add("idle_target", "MAIN", "2000", "IdleTarget", "IdleTarget", "Idle target", "Idle target", 1, "rpm", 2, 2, False, 0, "SPEED", 0.0, 16383.75, 500.0, 1500.0, "0.00", "", True)
        device.Tables.Add("CalibrationTypes").Columns.Add("ID")
        device.Tables("CalibrationTypes").Rows.Add("MAIN")
        For Each arrays As String In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes"}
            If Not device.Tables(arrays).Columns.Contains("CalibrationTypeID") Then device.Tables(arrays).Columns.Add("CalibrationTypeID")
            If Not device.Tables(arrays).Columns.Contains("ELFVarType") Then device.Tables(arrays).Columns.Add("ELFVarType", GetType(Integer))
        Next
        device.WriteXml(data.DeviceFile("PUMP"), XmlWriteMode.WriteSchema)
        Dim list As New DataSet
        list.ReadXml(Path.Combine(data.DataDir, "DEVICE", "Devices.xml"))
        Dim index As Integer = list.Tables("Devices").Rows.IndexOf(list.Tables("Devices").Select("DeviceName = 'PUMP'")(0))
        Dim a2l As String = Path.Combine(data.DataDir, "PUMP.a2l")

        ' The editor's start (EditorStart.Main "/EDIT n") on its own thread, its window then asked to open the ASAP2 export.
        Dim editor As Assembly = Assembly.LoadFrom(Path.Combine(Root, "Bin", "IxdeLio2.exe"))
        Dim start As New Thread(Sub() editor.GetType("IxdeLio.EditorStart").GetMethod("Main", Flags).Invoke(Nothing, {New String() {"/EDIT", CStr(index)}})) With {.IsBackground = True}
        start.SetApartmentState(ApartmentState.STA)
        start.Start()
        Dim ready As FieldInfo = editor.GetType("IxdeLio.StartupModule").GetField("ApplicationReady", Flags)
        Dim waited As New Stopwatch
        waited.Start()
        While Not CBool(ready.GetValue(Nothing)) AndAlso waited.ElapsedMilliseconds < 120000
            Thread.Sleep(200)
        End While
        Assert.True(CBool(ready.GetValue(Nothing)))
        Dim window As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.GetType().Name = "frmDeviceEditor")

        Dim export As Form = Nothing
        OnWindow(window, Sub()
                             Dim mode As Type = editor.GetType("IxdeLio.AppSettings+ExportMode")
                             export = CType(Activator.CreateInstance(editor.GetType("Asap2Export.ExportForm"), Flags, Nothing, {[Enum].Parse(mode, "Export")}, Nothing), Form)
                             export.Show(window)
                             CType(Member(export, "LABEL_SETTINGSFILE_NAME"), TextBox).Text = Path.Combine(data.DataDir, "Templates", "a2lgen.ini")
                             CType(Member(export, "LABEL_OUTPPUTNAME"), TextBox).Text = a2l
                         End Sub)
        ' The window is enabled a second after its load; what the editor's load left unsaved is saved first.
        Thread.Sleep(2500)
        OnWindow(window, Sub()
                             Dim save As Button = CType(Member(export, "COMMAND_save"), Button)
                             If save.Enabled Then save.PerformClick()
                             Dim exportButton As Button = CType(Member(export, "COMMAND_Export"), Button)
                             Assert.True(exportButton.Enabled)
                             exportButton.PerformClick()
                             export.Close()
                         End Sub)

        Dim text As String = File.ReadAllText(a2l)
        Assert.Contains("/begin MEASUREMENT pump_speed", text)
        Assert.Contains("/begin CHARACTERISTIC idle_target", text)
        ' Closing the export window keeps its files as the device's last ones (the device list's a2l names).
        Dim kept As New DataSet
        kept.ReadXml(Path.Combine(data.DataDir, "DEVICE", "Devices.xml"))
        Assert.Equal(a2l, CStr(kept.Tables("Devices").Rows(index)("a2lOutputFileName")))
        ' The window let go without its closing question: the editor's start then ends.
        OnWindow(window, Sub() window.Dispose())
        Assert.True(start.Join(30000))
    End Sub
End Class
