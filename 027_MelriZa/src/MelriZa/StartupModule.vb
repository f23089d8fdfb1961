Imports CalneZa

Namespace MelriZa
''' <summary>
''' The start of the display program (MelriZa.exe /ONLINE, as the main menu starts it): the menu
''' language and texts, the device-database server and the communication server, as the other
''' tools reach them.
''' </summary>
Module StartupModule
    ''' <summary>The program's id among the suite's tools (its CalibrationModifier's AppID, the sender id of the main menu's suspend and resume messages).</summary>
    Public Const ApplicationID As Integer = 3

    ''' <summary>Fills the globals; True when the main menu asked for the communication line (/ONLINE).</summary>
    Public Function Start(ByVal args As IEnumerable(Of String)) As Boolean
        Dim online As Boolean = args.Any(Function(a) UCase(Trim(a)) = "/ONLINE")
        ' The language of the menu texts (L0, L1...), which the code passes as OperatorName.
        MelriZaCommonModule.OperatorName = "L" & CStr(Val(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Default Language", 1)))
        EvneZa.CaricaFileMenu("MelriZa", AppContext.AppContext.LanguageData)
        EvneZa.CaricaFileMenu("MelsaVik", AppContext.AppContext.CommonMenu)
        AppContext.AppContext.RemotingHost = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
        AppContext.AppContext.RemotingHost.InitRemoting(AppContext.AppContext.RemoteDeviceManager)
        AppContext.AppContext.ModalDialogForm = New CalneZa.AboutBox(My.Application.Info)
        AppContext.AppContext.GridFilterService = New TalvaLor.CalibrationModifier(AppContext.AppContext.RemoteDeviceManager, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), ApplicationID)
        AppContext.AppContext.Devices = TalvaLor.EvneZa.GetIps(False)
        ' One free window slot (AllocateDisplaySlot reuses or grows them).
        MelriZaCommonModule.FormStates = {New DisplayFormStateClass()}
        AppContext.AppContext.RunningFromExe = True
        Return online
    End Function

    ''' <summary>Connects the communication server; the line is online when it answers.</summary>
    Public Sub ConnectCommunicationLine()
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
    End Sub
End Module
End Namespace
