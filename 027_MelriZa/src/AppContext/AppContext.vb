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
    ''' <summary>The display editor's grid, in pixels.</summary>
    Public GridStep As Integer = 8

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
    Public fZmrxgv2bml As Boolean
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
End Module
End Namespace
