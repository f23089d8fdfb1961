' Sets up the editor's shared services when the program starts and then hands control to the
' editor's own start routine. The Startup handler fills ApplicationModule's members in a fixed
' order: about box, settings, the two remoting starters, shared data, device scanner and
' CalibrationModifier. StartApplication comes after all of them. The framework creates the main
' form only after this handler returns.
Namespace My
''' <summary>
''' DalmeTra.exe's start (DalmeTra.exe [/ONLINE] [/LINE&lt;n&gt;]): the links to the device manager
''' and the charting tool, the device list, then CalibrationEditor.ApplicationModule.StartApplication;
''' /ONLINE opens the line to the ECU. The main window is CalibrationEditorUi.MainForm.
''' </summary>
Partial Friend Class MyApplication
    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
        CalibrationEditor.ApplicationModule.AboutDialog = New CalneZa.AboutBox(My.Application.Info)
        CalibrationEditor.ApplicationModule.GpsSettings = New CalneZa.ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)
        CalibrationEditor.ApplicationModule.RemoteDeviceStarter = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
        ' InitRemoting receives RemoteDeviceManagement, and the CalibrationModifier below is built
        ' from that same member only after this call.
        CalibrationEditor.ApplicationModule.RemoteDeviceStarter.InitRemoting(CalibrationEditor.ApplicationModule.RemoteDeviceManagement)
        CalibrationEditor.ApplicationModule.RemoteChartStarter = New RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass()
        CalibrationEditor.ApplicationModule.RemoteChartStarter.InitRemoting(CalibrationEditor.ApplicationModule.RemoteChartValues)
        CalibrationEditor.ApplicationModule.SharedData = New DorroLio.EvmeLor
        ' LocalSharedData is assigned from SharedData rather than constructed anew.
        CalibrationEditor.ApplicationModule.LocalSharedData = CalibrationEditor.ApplicationModule.SharedData
        CalibrationEditor.ApplicationModule.DeviceScanner = New TalvaLor.ECTScanForDevice
        CalibrationEditor.ApplicationModule.CalibrationEditor = New TalvaLor.CalibrationModifier(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, AppWindowState.CalibrationProgressMonitor.EditorWindowName, 1)
        CalibrationEditor.ApplicationModule.StartApplication()
        ' Each argument is trimmed and upper-cased, so " /online" also matches. With no arguments,
        ' Any returns False. The line to the ECU opens only after StartApplication.
        If e.CommandLine.Any(Function(a) UCase(Trim(a)) = "/ONLINE") Then Calibration.Utilities.CalibrationUtilities.InitializeAllCommunications(True)
    End Sub

    Protected Overrides Sub OnCreateMainForm()
        ' The framework calls this after the Startup handler, so the default MainForm instance is
        ' created once the setup above is done.
        Me.MainForm = My.Forms.MainForm
    End Sub
End Class
End Namespace
