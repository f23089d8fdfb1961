' Shows a set of on/off options, keeps them in sync with the global flags in StartupModule, and
' writes them to the user settings file. Load2 sets the language texts and title, then calls the
' load routine. The load routine forces some flags to 0 or 1 and ticks the checkboxes while
' Loading is True. After that, every checkbox change calls Gestione_frmSetCom_SAVE. It copies all
' checkbox states back into StartupModule, saves each one through Salva_Settaggi, and refreshes
' menu visibility. ChiusuraControllo shuts down the form's background activity before raising
' CloseMe.
Imports PriteVia

Namespace ZenteVex
Public Class frmSetCom
    ''' <summary>
    ''' Set from the menu id in Load2 through Trasforma_CallerName.
    ''' </summary>
    Private Screen_name As String
    ''' <summary>
    ''' Raised only by ChiusuraControllo; the form itself does not close, so whoever subscribes
    ''' decides what closing means.
    ''' </summary>
    Public Event CloseMe()
    ''' <summary>
    ''' True only while Gestione_frmSetCom_LOAD_FRMSETCOM assigns checkbox states. Those assignments
    ''' fire CheckedChanged, and every handler calls SAVE, which exits early while this is set.
    ''' </summary>
    Private Loading As Boolean
    ''' <summary>
    ''' Order matters: the file watcher is stopped and MainTime is running again before CloseMe
    ''' fires, so subscribers see the main form already restored. MainTime is only switched on when
    ''' it is off, never toggled.
    ''' </summary>
    Public Sub ChiusuraControllo()
        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        If Not frmMDI.MainTime.Enabled Then frmMDI.MainTime.Enabled = True
        RaiseEvent CloseMe()
    End Sub
    ''' <summary>
    ''' id_menu is used twice: once to derive Screen_name and once as the key for the localized
    ''' title in frmMainMenu. The checkbox load runs last, after the texts are in place.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)
        Screen_name = DorroLio.EFIDbModule.Trasforma_CallerName(id_menu)
        ' Loads this form's language texts for the current LanguageCode, matched by the form's
        ' Name.
        CalneZa.EvneZa.Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, True)
        'Titolo
        frmMDI.Title.Text = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)
        ''''Carico stato dei controlli e checkboxes
        Gestione_frmSetCom_LOAD_FRMSETCOM()
    End Sub
    ''' <summary>
    ''' Reads StartupModule flags into the checkboxes. Fourteen flags are first forced into 0 or 1
    ''' and then shown as checked when equal to 1. The other seven, plus ShowActiveDevice from the
    ''' file, are shown as checked when nonzero, with no forcing.
    ''' </summary>
    Public Sub Gestione_frmSetCom_LOAD_FRMSETCOM()
        ' Must come before the first Checked assignment. Without it, setting NameAndDateChange
        ' would trigger SAVE while the other boxes still held their old states. SAVE would then
        ' overwrite, for example, LearnEnabled with an unticked 0 before it is shown, so the wrong
        ' value would be both loaded and persisted.
        Loading = True
        ' True only when the value is neither 0 nor 1. For example, LearnEnabled = 2 or -1 becomes
        ' 0, so the box below shows unticked; 0 and 1 pass through unchanged.
        If StartupModule.LearnEnabled <> 0 And StartupModule.LearnEnabled <> 1 Then _
            StartupModule.LearnEnabled = 0
        If StartupModule.SetupMapEnabled <> 0 And StartupModule.SetupMapEnabled <> 1 Then _
            StartupModule.SetupMapEnabled = 0

        ' Made visible on every load, whatever state the designer left it in.
        CustomToolsCheckBox.Visible = True

        ' Same rule as above for each of the following flags: anything outside 0 and 1 is replaced
        ' with 0 in the global itself, not just for display.
        If StartupModule.CustomToolsEnabled <> 0 And StartupModule.CustomToolsEnabled <> 1 Then _
            StartupModule.CustomToolsEnabled = 0
        If StartupModule.Md5CalculationEnabled <> 0 And StartupModule.Md5CalculationEnabled <> 1 Then _
            StartupModule.Md5CalculationEnabled = 0
        If StartupModule.Md5CheckCommandEnabled <> 0 And StartupModule.Md5CheckCommandEnabled <> 1 Then _
            StartupModule.Md5CheckCommandEnabled = 0
        If StartupModule.HdpCrpEnabled <> 0 And StartupModule.HdpCrpEnabled <> 1 Then _
            StartupModule.HdpCrpEnabled = 0
        If StartupModule.HdpCrpShowDeviceNameEnabled <> 0 And StartupModule.HdpCrpShowDeviceNameEnabled <> 1 Then _
            StartupModule.HdpCrpShowDeviceNameEnabled = 0
        If StartupModule.HdpCrpIncludeDeviceNameEnabled <> 0 And StartupModule.HdpCrpIncludeDeviceNameEnabled <> 1 Then _
            StartupModule.HdpCrpIncludeDeviceNameEnabled = 0
        If StartupModule.NkftEnabled <> 0 And StartupModule.NkftEnabled <> 1 Then _
            StartupModule.NkftEnabled = 0
        If StartupModule.CrpOutputEnabled <> 0 And StartupModule.CrpOutputEnabled <> 1 Then _
            StartupModule.CrpOutputEnabled = 0
        If StartupModule.MemoryAreasReadingEnabled <> 0 And StartupModule.MemoryAreasReadingEnabled <> 1 Then _
            StartupModule.MemoryAreasReadingEnabled = 0
        If StartupModule.ResetDiagEnabled <> 0 And StartupModule.ResetDiagEnabled <> 1 Then _
            StartupModule.ResetDiagEnabled = 0
        If StartupModule.OutputDiagnosisEnabled <> 0 And StartupModule.OutputDiagnosisEnabled <> 1 Then _
            StartupModule.OutputDiagnosisEnabled = 0
        If StartupModule.CounterResetEnabled <> 0 And StartupModule.CounterResetEnabled <> 1 Then _
            StartupModule.CounterResetEnabled = 0

        ' These seven flags are not forced to 0 or 1, so any nonzero value counts as ticked. For
        ' example, EncryptionVisible = 5 shows ticked, and the next SAVE stores the helper's value
        ' for True in its place.
        NameAndDateChange.Checked = StartupModule.NameAndDateChangeEnabled <> 0
        NameAndDateChangeConfirmation.Checked = StartupModule.NameAndDateChangeConfirmationEnabled <> 0
        continuouslyReadECUID.Checked = StartupModule.ConsistencyCheckEnabled <> 0
        VisualizzaStatoCriptatura.Checked = StartupModule.EncryptionVisible <> 0
        RemovableDrivesDetectionCheckBox.Checked = StartupModule.RemovableDrivesDetectionEnabled <> 0
        NetworkDrivesDetectionCheckBox.Checked = StartupModule.NetworkDrivesDetectionEnabled <> 0
        AutomaticallySelectTheSameDeviceInAllPages.Checked = StartupModule.ResetOptionFlag <> 0
        ' After the forcing above, testing = 1 is the same as testing <> 0 for these fourteen
        ' flags.
        _LEARNENABLE_0.Checked = StartupModule.LearnEnabled = 1
        _setupmap_0.Checked = StartupModule.SetupMapEnabled = 1
        CustomToolsCheckBox.Checked = StartupModule.CustomToolsEnabled = 1
        calculateMD5ofDownloadedCalibrations.Checked = StartupModule.Md5CalculationEnabled = 1
        ShowMD5VerificationCommand.Checked = StartupModule.Md5CheckCommandEnabled = 1
        _HDRCRPManagement_0.Checked = StartupModule.HdpCrpEnabled = 1
        ShowDeviceName.Checked = StartupModule.HdpCrpShowDeviceNameEnabled = 1
        IncludeDeviceNameInCRPFiles.Checked = StartupModule.HdpCrpIncludeDeviceNameEnabled = 1
        NewKernelFilesTransmission.Checked = StartupModule.NkftEnabled = 1
        _CRPenable_0.Checked = StartupModule.CrpOutputEnabled = 1
        LetturaMemoriaEnabled.Checked = StartupModule.MemoryAreasReadingEnabled = 1
        _ResetDiagEnable_0.Checked = StartupModule.ResetDiagEnabled = 1
        _DiagnosiOutput_0.Checked = StartupModule.OutputDiagnosisEnabled = 1
        _CounterReset_0.Checked = StartupModule.CounterResetEnabled = 1
        ' This option has no StartupModule field and is read straight from the user settings file.
        ' Val turns the stored text into a number: "1" ticks the box, while "0" or non-numeric
        ' text gives 0 and leaves it unticked.
        showActiveDeviceCheck.Checked = Val(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ShowActiveDevice", "Enabled", False)) <> 0

        ' From here on, checkbox changes made by the user reach SAVE.
        Loading = False

    End Sub

    ''' <summary>
    ''' Writes every option on every call, not just the one that changed. For each option it updates
    ''' the StartupModule global first, then saves that global's text form to the user file under
    ''' its section, with key "Enabled".
    ''' </summary>
    Public Sub Gestione_frmSetCom_SAVE()
        ' Skips everything during loading, so programmatic checkbox assignments neither change
        ' globals nor write the file.
        If Loading Then Exit Sub

        ' TrueToOne converts the checkbox state into the stored flag. The load routine reads these
        ' fourteen flags back by comparing them with 1.
        StartupModule.LearnEnabled = CalneZa.MathModule.TrueToOne(_LEARNENABLE_0.Checked)
        ' The section name here ("Learn") is what future loads of the settings file will look up;
        ' renaming it would orphan values already saved.
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Learn", "Enabled", CStr(StartupModule.LearnEnabled), False, False)
        StartupModule.SetupMapEnabled = CalneZa.MathModule.TrueToOne(_setupmap_0.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SetupMap", "Enabled", CStr(StartupModule.SetupMapEnabled), False, False)
        StartupModule.CustomToolsEnabled = CalneZa.MathModule.TrueToOne(CustomToolsCheckBox.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CustomTools", "Enabled", CStr(StartupModule.CustomToolsEnabled), False, False)
        StartupModule.Md5CalculationEnabled = CalneZa.MathModule.TrueToOne(calculateMD5ofDownloadedCalibrations.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CalculateMD5", "Enabled", CStr(StartupModule.Md5CalculationEnabled), False, False)
        StartupModule.Md5CheckCommandEnabled = CalneZa.MathModule.TrueToOne(ShowMD5VerificationCommand.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MD5CheckCommand", "Enabled", CStr(StartupModule.Md5CheckCommandEnabled), False, False)
        StartupModule.HdpCrpEnabled = CalneZa.MathModule.TrueToOne(_HDRCRPManagement_0.Checked)
        ' The section names in the file differ from the field names, e.g. HdpCrpEnabled is stored
        ' under "HDP_CRP". Search by section name, not field name, when tracing a setting.
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP", "Enabled", CStr(StartupModule.HdpCrpEnabled), False, False)
        StartupModule.HdpCrpShowDeviceNameEnabled = CalneZa.MathModule.TrueToOne(ShowDeviceName.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_ShowDeviceName", "Enabled", CStr(StartupModule.HdpCrpShowDeviceNameEnabled), False, False)
        StartupModule.HdpCrpIncludeDeviceNameEnabled = CalneZa.MathModule.TrueToOne(IncludeDeviceNameInCRPFiles.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDP_CRP_IncludeDeviceNameInCRP", "Enabled", CStr(StartupModule.HdpCrpIncludeDeviceNameEnabled), False, False)
        StartupModule.NkftEnabled = CalneZa.MathModule.TrueToOne(NewKernelFilesTransmission.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NKFT", "Enabled", CStr(StartupModule.NkftEnabled), False, False)
        StartupModule.CrpOutputEnabled = CalneZa.MathModule.TrueToOne(_CRPenable_0.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CRPOutput", "Enabled", CStr(StartupModule.CrpOutputEnabled), False, False)
        StartupModule.ResetDiagEnabled = CalneZa.MathModule.TrueToOne(_ResetDiagEnable_0.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ResetDiag", "Enabled", CStr(StartupModule.ResetDiagEnabled), False, False)
        StartupModule.OutputDiagnosisEnabled = CalneZa.MathModule.TrueToOne(_DiagnosiOutput_0.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "OutputDiagnosis", "Enabled", CStr(StartupModule.OutputDiagnosisEnabled), False, False)
        StartupModule.CounterResetEnabled = CalneZa.MathModule.TrueToOne(_CounterReset_0.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "CounterReset", "Enabled", CStr(StartupModule.CounterResetEnabled), False, False)

        ' The remaining options go through BoolToInt01 instead of TrueToOne. These are the ones
        ' the load routine reads back with <> 0 rather than = 1.
        StartupModule.NameAndDateChangeEnabled = CalneZa.MathModule.BoolToInt01(NameAndDateChange.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChange", "Enabled", CStr(StartupModule.NameAndDateChangeEnabled), False, False)

        StartupModule.NameAndDateChangeConfirmationEnabled = CalneZa.MathModule.BoolToInt01(NameAndDateChangeConfirmation.Checked)
        ' The confirmation option is saved from its checkbox state even while that checkbox is
        ' disabled.
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(StartupModule.NameAndDateChangeConfirmationEnabled), False, False)

        StartupModule.ConsistencyCheckEnabled = CalneZa.MathModule.BoolToInt01(continuouslyReadECUID.Checked)
        ' The box named continuouslyReadECUID feeds ConsistencyCheckEnabled, stored under section
        ' "ConsistencyCheckDeviceFirmware".
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ConsistencyCheckDeviceFirmware", "Enabled", CStr(StartupModule.ConsistencyCheckEnabled), False, False)

        StartupModule.EncryptionVisible = CalneZa.MathModule.BoolToInt01(VisualizzaStatoCriptatura.Checked)
        ' The only option saved under key "Visible" instead of "Enabled".
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "Encryption", "Visible", CStr(StartupModule.EncryptionVisible), False, False)

        StartupModule.RemovableDrivesDetectionEnabled = CalneZa.MathModule.BoolToInt01(RemovableDrivesDetectionCheckBox.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "RemovableDrivesDetection", "Enabled", CStr(StartupModule.RemovableDrivesDetectionEnabled), False, False)

        StartupModule.NetworkDrivesDetectionEnabled = CalneZa.MathModule.BoolToInt01(NetworkDrivesDetectionCheckBox.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "NetworkDrivesDetection", "Enabled", CStr(StartupModule.NetworkDrivesDetectionEnabled), False, False)

        ' ResetOptionFlag is stored under section "AutomaticallySelectTheSameDeviceInAllPages",
        ' not under its own name.
        StartupModule.ResetOptionFlag = CalneZa.MathModule.BoolToInt01(AutomaticallySelectTheSameDeviceInAllPages.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "AutomaticallySelectTheSameDeviceInAllPages", "Enabled", CStr(StartupModule.ResetOptionFlag), False, False)

        ' Saved through BoolToInt01, but forced to 0 or 1 and compared with 1 when loaded.
        StartupModule.MemoryAreasReadingEnabled = CalneZa.MathModule.BoolToInt01(LetturaMemoriaEnabled.Checked)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "MemoryAreasReading", "Enabled", CStr(StartupModule.MemoryAreasReadingEnabled), False, False)

        ' Written only to the file, with no StartupModule field, which matches how the load
        ' routine reads it straight from the file.
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "ShowActiveDevice", "Enabled", CStr(CalneZa.MathModule.BoolToInt01(showActiveDeviceCheck.Checked)), False, False)

        ' Runs after all globals are updated, so menu visibility reflects the full new set of
        ' flags.
        App.MenuNavigation.MenuNavigator.UpdateMenuVisibility()
    End Sub

    ''' <summary>
    ''' Every checkbox handler from here on routes to SAVE; the Loading guard inside SAVE is what
    ''' keeps them quiet during load.
    ''' </summary>
    Private Sub _setupmap_0_CheckedChanged(sender As Object, e As EventArgs) Handles _setupmap_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _HDRCRPManagement_0_CheckedChanged(sender As Object, e As EventArgs) Handles _HDRCRPManagement_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub NewKernelFilesTransmission_CheckedChanged(sender As Object, e As EventArgs) Handles NewKernelFilesTransmission.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _CRPenable_0_CheckedChanged(sender As Object, e As EventArgs) Handles _CRPenable_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _ResetDiagEnable_0_CheckedChanged(sender As Object, e As EventArgs) Handles _ResetDiagEnable_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _DiagnosiOutput_0_CheckedChanged(sender As Object, e As EventArgs) Handles _DiagnosiOutput_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub _CounterReset_0_CheckedChanged(sender As Object, e As EventArgs) Handles _CounterReset_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub showActiveDeviceCheck_CheckedChanged(sender As Object, e As EventArgs) Handles showActiveDeviceCheck.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' The confirmation box is usable only while the main option is ticked. This line runs even
    ''' during loading, since only SAVE checks Loading. CheckedChanged fires only on an actual
    ''' change, so loading a value equal to the current state leaves Enabled as it was.
    ''' </summary>
    Private Sub NameAndDateChange_CheckedChanged(sender As Object, e As EventArgs) Handles NameAndDateChange.CheckedChanged
        NameAndDateChangeConfirmation.Enabled = NameAndDateChange.Checked
        Gestione_frmSetCom_SAVE()
    End Sub


    Private Sub NameAndDateChangeConfirmation_CheckedChanged(sender As Object, e As EventArgs) Handles NameAndDateChangeConfirmation.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub MyTimer_Tick(sender As Object, e As EventArgs) Handles MyTimer.Tick

    End Sub

    ''' <summary>
    ''' Ticking this updates ConsistencyCheckEnabled through SAVE.
    ''' </summary>
    Private Sub continuouslyReadECUID_CheckedChanged(sender As Object, e As EventArgs) Handles continuouslyReadECUID.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub LetturaMemoriaEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles LetturaMemoriaEnabled.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as ResetOptionFlag.
    ''' </summary>
    Private Sub AutomaticallySelectTheSameDeviceInAllPages_CheckedChanged(sender As Object, e As EventArgs) Handles AutomaticallySelectTheSameDeviceInAllPages.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as HdpCrpShowDeviceNameEnabled.
    ''' </summary>
    Private Sub ShowDeviceName_CheckedChanged(sender As Object, e As EventArgs) Handles ShowDeviceName.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub


    ''' <summary>
    ''' Stored as HdpCrpIncludeDeviceNameEnabled.
    ''' </summary>
    Private Sub IncludeDeviceNameInCRPFiles_CheckedChanged(sender As Object, e As EventArgs) Handles IncludeDeviceNameInCRPFiles.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as EncryptionVisible, under key "Visible".
    ''' </summary>
    Private Sub VisualizzaStatoCriptatura_CheckedChanged(sender As Object, e As EventArgs) Handles VisualizzaStatoCriptatura.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as RemovableDrivesDetectionEnabled; the network-drive box has its own handler below.
    ''' </summary>
    Private Sub RemovableDrivesDetectionCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles RemovableDrivesDetectionCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub calculateMD5ofDownloadedCalibrations_CheckedChanged(sender As Object, e As EventArgs) Handles calculateMD5ofDownloadedCalibrations.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as CustomToolsEnabled. The box is forced visible on each load, so this handler can
    ''' always be reached once loading ends.
    ''' </summary>
    Private Sub CustomToolsCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles CustomToolsCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    Private Sub ShowMD5VerificationCommand_CheckedChanged(sender As Object, e As EventArgs) Handles ShowMD5VerificationCommand.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as LearnEnabled, under section "Learn".
    ''' </summary>
    Private Sub _LEARNENABLE_0_CheckedChanged(sender As Object, e As EventArgs) Handles _LEARNENABLE_0.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

    ''' <summary>
    ''' Stored as NetworkDrivesDetectionEnabled, read back on load with &lt;&gt; 0 without being
    ''' forced to 0 or 1.
    ''' </summary>
    Private Sub NetworkDrivesDetectionCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles NetworkDrivesDetectionCheckBox.CheckedChanged
        Gestione_frmSetCom_SAVE()
    End Sub

End Class
End Namespace
