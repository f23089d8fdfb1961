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
        ' The device list of the data folder, as a device change reloads it (RefreshAllDevices); the pages' devices are looked up in it.
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), False, True, False)
        ' The profile (the registry's UserName without its .USR; DEFAULT when none), under which the
        ' settings and the workspace are kept.
        ClientHelpers.ClientUtilityModule.LastDeviceName = CStr(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("UserName", "DEFAULT"))
        If ClientHelpers.ClientUtilityModule.LastDeviceName.ToUpper().EndsWith(".USR") Then ClientHelpers.ClientUtilityModule.LastDeviceName = ClientHelpers.ClientUtilityModule.LastDeviceName.Substring(0, ClientHelpers.ClientUtilityModule.LastDeviceName.Length - 4)
        If ClientHelpers.ClientUtilityModule.LastDeviceName = "" Then ClientHelpers.ClientUtilityModule.LastDeviceName = "DEFAULT"
        LoadOptions()
        ' One free window slot (AllocateDisplaySlot reuses or grows them).
        MelriZaCommonModule.FormStates = {New DisplayFormStateClass()}
        AppContext.AppContext.RunningFromExe = True
        ' When the main window is first shown: the workspace the main menu handed over
        ' (Workspace\~Import_Display, deleted at the close) and the fixed area saved at the last close.
        MelriZaCommonModule.CFG_AUTORESTORE = True
        MelriZaCommonModule.ValidationPassed = True
        ' A page is saved with its XML (.WDBX) beside its database.
        AppContext.AppContext.ExportDataWindowEnabled = True
        ' The main menu is told when the program runs and ends (ProgressValue 1, 2 once the main
        ' window is shown, then the update timer's and the end's notices).
        If Not ProcessAndWindowModule.MainManuModuleIsNOTRunning() Then MelriZaCommonModule.ProgressValue = 1
        Return online
    End Function

    ''' <summary>Connects the communication server; the line is online when it answers.</summary>
    Public Sub ConnectCommunicationLine()
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
    End Sub
    ''' <summary>A profile setting as the options form saves it; defaultValue when it was never saved.</summary>
    Private Function ProfileSetting(ByVal section As String, ByVal element As String, ByVal defaultValue As Integer) As Integer
        Dim found As Boolean
        Dim value As String = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, section, element, found)
        Return If(found, CInt(Val(value)), defaultValue)
    End Function

    ''' <summary>The options the options form (frmSetCom) saved in the profile and the program's settings, read back at the start.</summary>
    Friend Sub LoadOptions()
        MelriZaCommonModule.LearnEnabled = ProfileSetting("Learn", "Enabled", 0)
        MelriZaCommonModule.DisplayPreviewEnable = ProfileSetting("DisplayPreviewImage", "Enabled", 0)
        MelriZaCommonModule.DisplayPreviewImageMaxSize = ProfileSetting("DisplayPreviewImage", "MaxSize", 150)
        MelriZaCommonModule.DockedTabsEnabled = ProfileSetting("DockedTabs", "Enabled", 0)
        MelriZaCommonModule.EditorShowAllBP = ProfileSetting("EditorShowAllBP", "Enabled", 0)
        MelriZaCommonModule.EditorDynamicEditPoint = ProfileSetting("Editor_Dynamic_Edit_Point", "Enabled", 0)
        MelriZaCommonModule.ConfirmChangesOnline = ProfileSetting("ConfirmCalibrationArrayChange_Online", "Enabled", 0)
        MelriZaCommonModule.ConfirmChangesOffline = ProfileSetting("ConfirmCalibrationArrayChange_Offline", "Enabled", 0)
        MelriZaCommonModule.ValueSliderEnabled = ProfileSetting("ValueSlider", "Enabled", 0)
        MelriZaCommonModule.SliderValueMaxChangeStep = ProfileSetting("SliderValueMaxChangeStep", "Value", 0)
        MelriZaCommonModule.ImmediateValueChanges = ProfileSetting("MouseOrSliderDrivenChangesToAValueInTheEditBoxAreAppliedImmediately", "Enabled", 0)
        MelriZaCommonModule.QuickPropertyAccessEnabled = ProfileSetting("QuickPropertyAccess", "Enabled", 0)
        MelriZaCommonModule.DefaultDatabaseSynchronizationMode = ProfileSetting("DefaultDatabaseSynchronizationMode", "Enabled", 0)
        MelriZaCommonModule.DisablePotAfterStore = ProfileSetting("DisablePotAfterStore", "Enabled", 0)
        MelriZaCommonModule.PotSideGridColumns = ProfileSetting("Pot", "SideGridColumnCount", MelriZaCommonModule.PotSideGridColumns)
        ' The knob box: serial (0) or TCP (1) on its port.
        App.KnobControl.KnobController.ConnectionMode = ProfileSetting("ExternalKnobs", "Type", 0)
        App.KnobControl.KnobController.TcpPort = ProfileSetting("ExternalKnobs", "Port", 2020)
        App.KnobControl.KnobController.IsEnabled = True
        With AppContext.AppContext.GeneralSettings
            MelriZaCommonModule.ComPort = CInt(Val(.GetGeneralSetting("SerialPortAddress", "0").settingValue))
            MelriZaCommonModule.BaudRate = CInt(Val(.GetGeneralSetting("SerialPortBaudRate", "0").settingValue))
            MelriZaCommonModule.AsapComPort = CInt(Val(.GetGeneralSetting("ASAPSerialPortAddress", "0").settingValue))
            MelriZaCommonModule.AsapBaudRate = CInt(Val(.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue))
            MelriZaCommonModule.SerialPortsEnable = .GetGeneralSetting("SerialPortsEnable", Boolean.FalseString).settingValue = Boolean.TrueString
            RuntimeOptions.LOG_SAVE_CUSTOM = .GetGeneralSetting("CustomLogFileName", Boolean.FalseString).settingValue = Boolean.TrueString
            RuntimeOptions.CancellaChannelsTagNotInRecording = .GetGeneralSetting("RemoveDuplicateChannelsFromRecording", Boolean.FalseString).settingValue = Boolean.TrueString
            ApplicationRuntime.PollingModule.UseAsyncReads = .GetGeneralSetting("Async", Boolean.FalseString).settingValue = Boolean.TrueString
        End With
    End Sub
End Module
End Namespace
