Imports TalvaLor, DorroLio

Namespace AppContext
''' <summary>
''' What the display program's windows and modules share: the main window (the owner of the
''' dialogs), the device-database server, the device list with its settings, the way the devices
''' are opened, and the communication server (element 0 is the one the program talks through).
''' </summary>
Module AppContext
    ''' <summary>The main window; its constructor sets it.</summary>
    Public MainForm As MelriZa.frmMDI
    ''' <summary>The device-database server (ipc://EFIECTIPCPort/EFIECTXMLServer).</summary>
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    ''' <summary>The device list (DEVICE\*.XML) and the settings database.</summary>
    Public DeviceCatalog As New EvmeLor()
    Public AlterDeviceMode As EvmeLor.AlterDeviceEnum
    Public Devices As List(Of ECTServerNode)
    ''' <summary>The program's own settings (ELVENO Technology\ECT\MelriZa\MelriZa.MDBX in the user's data folder), as the other tools keep theirs.</summary>
    Public GeneralSettings As New CalneZa.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "MelriZa")

    ''' <summary>The menu texts and messages (lang\MelriZa.SDBX).</summary>
    Public LanguageData As New DataSet

    ''' <summary>The text ID of table form in the language chosen (MelriZaCommonModule.OperatorName); the ID itself when missing.</summary>
    Public Function LoadPhrase(ByVal form As String, ByVal ID As String, ByVal arg() As String) As String
        Return CalneZa.EvneZa.GetMenuItem(LanguageData, form, MelriZaCommonModule.OperatorName, ID, ID, arg)
    End Function

    ''' <summary>A message in the main window's status bar (SBL_Message); ClearStatusText empties it.</summary>
    Public Sub SetStatusText(ByVal text As String)
        If MainForm IsNot Nothing Then MainForm.SBL_Message.Text = text
    End Sub
    Public Sub ClearStatusText()
        SetStatusText("")
    End Sub

    ''' <summary>The screen's scale against the pages' design (positions are stored divided by it).</summary>
    Public ScaleX As Double = 1
    Public ScaleY As Double = 1
    ''' <summary>Page units a pixel of the display editor (a position is the pixel times it; the editor snaps pixels to 8).</summary>
    Public GridStep As Integer = 1

    ''' <summary>Polling of the ECU on; switched off while a write or a scan runs.</summary>
    Public PollingEnabled As Boolean = True
    Public FromOffsetUpdaterEnabled As Boolean = True
    Public IsModalOpen As Boolean
    Public Frozen As Boolean
    Public FormLoaded As Boolean
    Public FormFirstLoaded As Boolean
    Public FixedScreenVisibile As Boolean
    Public LockSDI As Boolean
    Public ActiveMdiChildLocked As Boolean
    Public OFFLINE As Boolean
    Public IsHandled As Boolean
    Public IsWorkerCompleting As Boolean
    Public PrintState As Boolean
    Public ChannelDialogMode As Boolean
    Public BlockChangeParameter As Boolean
    Public FindDevSelectOnlyOpen As Boolean
    Public AggiornaOutputMChannel As Boolean
    Public Show_Error_Connection_Readings As Boolean
    Public SKIP_OPERATORLEVEL_MACRO_BoolVal As Boolean
    Public Enable_disable_ControlForColorChangeManagement As Boolean
    Public testoobby As Boolean
    Public InStripChartLogging As Boolean
    Public Q8PrxqlCDJL As Boolean
    Public Chart3DVertical As Boolean
    Public AxisRight As Boolean
    Public UseSplitterLayout As Boolean
    Public PasswordNotOk As Boolean
    Public ExportDataWindowEnabled As Boolean
    ''' <summary>Set by the start of MelriZa.exe; the workspace is written only then.</summary>
    Public RunningFromExe As Boolean
    Public LastBeepTick As Integer
    Public LastSuccessfulReadTicks As Integer
    Public LastActionTicks As Integer
    ''' <summary>The graphics of the main window, made on its first paint.</summary>
    Public gGraphic As Graphics
    ''' <summary>The calibration-table checks and writes (table passwords, modified arrays).</summary>
    Public GridFilterService As CalibrationModifier
    ''' <summary>The display windows shown as forms, by window index (ChildForm_NATIVE or ChildForm_METRO).</summary>
    Public ChildForms() As Form
    Public Q8pic4HomeDevice As Boolean
    ''' <summary>The alarm on the ECU's channels (frmAlarm, the toolbar's alarm button).</summary>
    Public AlarmManager As New MelriZa.AlarmManager()
    ''' <summary>The properties window of the control being edited (FormController opens it).</summary>
    Public PropertyController As MelriZa.frmProperties
    ''' <summary>The texts every tool shares (lang\MelsaVik.SDBX), the common menu of the message boxes.</summary>
    Public CommonMenu As New DataSet
    ''' <summary>The device scanner of the device-database server (descriptors, devices seen by the node).</summary>
    Public DescriptorService As New ECTScanForDevice
    ''' <summary>The IPC client of the device-database server, ended when the program closes.</summary>
    Public RemotingHost As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    ''' <summary>The About box.</summary>
    Public ModalDialogForm As CalneZa.AboutBox
    ''' <summary>Set while a dialog changes a property silently (no redraw of the strip chart).</summary>
    Public gSilent As Boolean
    Public Const TwipsPerPixel As Integer = 15
    ''' <summary>Samples per second of the last completed reading round, and what the status label adds to it.</summary>
    Public MeasuredSamplingRate As Double
    Public SamplingRateSuffix As String = ""

    ''' <summary>A command, a knob scan or a version read waits while a dialog is open or the window has not yet been shown.</summary>
    Public Function IsCommandBlocked() As Boolean
        Return IsModalOpen OrElse Not FormLoaded
    End Function

    ''' <summary>Stores the measured rate and shows it (PollingModule.UpdateSamplingRateDisplay).</summary>
    Public Sub SetSamplingRate(ByVal rate As Double)
        MeasuredSamplingRate = rate
        ApplicationRuntime.PollingModule.UpdateSamplingRateDisplay()
    End Sub

    ''' <summary>The communication state (1 on line, 4 off line) as PollingModule keeps it.</summary>
    Public Sub SetCommState(ByVal state As Short)
        ApplicationRuntime.PollingModule.CommState = state
    End Sub

    ''' <summary>The communication-line button shows the state: green on line, red off line.</summary>
    Public Sub RefreshConnectionState()
        If MainForm Is Nothing Then Exit Sub
        If ApplicationRuntime.PollingModule.CommState = 1 Then
            MainForm.CommunicationLine.Image = My.Resources.qon
        Else
            MainForm.CommunicationLine.Image = My.Resources.i16c_semafororosso16_161
        End If
    End Sub

    ''' <summary>After the line is closed the sampling rate is no longer measured.</summary>
    Public Sub ClearDeviceData()
        MeasuredSamplingRate = 0
        If MainForm IsNot Nothing Then MainForm.SBL_SAMPLINGRATE.Text = "-"
    End Sub

    ''' <summary>The main menu changed language (WM_ECTDN_LANGUAGE): the texts are read in the new one.</summary>
    Public Sub PutTrendToWindow(ByVal language As Short)
        MelriZaCommonModule.OperatorName = "L" & CStr(language)
        If MainForm IsNot Nothing Then CalneZa.EvneZa.Carico_lingua_form(LanguageData, MelriZaCommonModule.OperatorName, MainForm, MainForm.Name, False)
    End Sub

    ''' <summary>The calibration editor changed the common calibration parameters: every calibration array lays itself out again on the next reading.</summary>
    Public Sub RestartReadProcessor()
        If MelriZaCommonModule.FormStates Is Nothing Then Exit Sub
        For windowIndex As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                For Each control As CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    If control.tipo = 104 Or control.tipo = 105 Then control.CalibrationArray_Reset_Layout = True
                Next
            End If
        Next
    End Sub

    ''' <summary>A new page of the main window: its container of docked windows, found by the tab's name.</summary>
    Public Sub AddPageContainer(ByVal pageKey As String)
        Dim page As New MelriZa.UserControlTabContainer With {.PageKey = pageKey, .Name = pageKey, .Dock = DockStyle.Fill, .Visible = False}
        MelriZaCommonModule.TabContainers.Add(page)
        MainForm.Controls.Add(page)
    End Sub

    ''' <summary>The title of display window windowIndex, with which its calibration parameters are read.</summary>
    Public Function GetDeviceName(ByVal windowIndex As Integer) As String
        If ChildForms Is Nothing OrElse windowIndex > UBound(ChildForms) OrElse ChildForms(windowIndex) Is Nothing Then Return ""
        Return ChildForms(windowIndex).Text
    End Function

    ''' <summary>After the options dialog: the learn and engine buttons follow the options.</summary>
    Public Sub ApplyOptions()
        App.DeviceStatus.CalibrationTools.UpdateLearnCheckbox()
        App.DeviceStatus.CalibrationTools.UpdateEngineCheckbox()
    End Sub

    ''' <summary>A reading of a potentiometer's table failed: the status bar says so.</summary>
    Public Sub NotifyReadFailure()
        SetStatusText(LoadPhrase("frmMDI", "READFAIL", Nothing))
    End Sub
    ''' <summary>The empty page database a new .WDB page is copied from (next to MelriZa.exe).</summary>
    Public EmptyWindowDatabaseFile As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "EmptyWindow.WDB")
    ''' <summary>The editor's popup offers gauges.</summary>
    Public GagesEnabled As Boolean = True

    ''' <summary>Why a control shows no value, as its tooltip's second line.</summary>
    Public Function ErrorReasonTexts(ByVal reason As TalvaLor.DisplayErrorReason) As String
        Return LoadPhrase("frmMDI", reason.ToString(), Nothing)
    End Function

    ''' <summary>After a window is loaded the side panel of the fixed screens is drawn again.</summary>
    Public Sub RedrawSplitterPot()
        MainWindow.MainWindowModule.SideSplitter.Invalidate()
    End Sub

    ''' <summary>The channels to read changed: the read plan is built again at the next reading.</summary>
    Public Sub GetListaVariabiliRicampiona()
        ApplicationRuntime.PollingModule.ScanStage = 0
    End Sub

    ''' <summary>The calibration array has redrawn its grid: no output-channel update is pending.</summary>
    Public Sub ClearMatrixUpdateRequest()
        AggiornaOutputMChannel = False
    End Sub

    ''' <summary>The editor's placement of a new control ended: the pointer is the plain one again.</summary>
    Public Sub ResetInteraction()
        If MainForm IsNot Nothing Then MainForm.Cursor = Cursors.Default
    End Sub
End Module
End Namespace
