' Lets the user edit serial-port, knob-connection and editor options. Load fills the two port
' lists, and Gestione_frmSetCom_LOAD_FRMSETCOM then copies values from MelriZaCommonModule,
' RuntimeOptions, PollingModule and the knob controller into the controls while the form is
' disabled; every change handler checks that state so the programmatic assignments are not written
' back. While the dialog is open, the COM and baud controls write straight into
' MelriZaCommonModule, but nothing is persisted until OK runs Gestione_frmSetCom_EXIT. Port, baud,
' serial-enable, async and log options go to the general settings, and the rest are saved per
' device through DeviceCatalog.Salva_Settaggi under LastDeviceName. Cancel, Escape and the closing
' timer all go through Gestione_frmSetCom_CANCEL, which reloads the four port and baud values from
' the general settings to undo live edits.
Imports CalneZa

Namespace MelriZa
''' <summary>
''' Classe di tipo form utilizzata per settare alcuni settaggi chiave per le connessioni dei dispositivi da parte di utente
''' </summary>
''' <remarks></remarks>
Public Class frmSetCom

    'variabile utilizzata per capire se il form è caricato
    Dim FormCaricato As Boolean

    ''' <summary>
    ''' Evento al caricamento della form
    '''  carica le impostazioni nella form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSetCom_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Carico_lingua_form(AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, Me, Me.Name, True)
        ' Both lists are rebuilt on each load, so index 0 is the " -" placeholder that the load
        ' routine selects whenever the stored port cannot be shown.
        ListaCOM_AMC.Items.Clear()
        ListaCOM_ASAP.Items.Clear()
        ListaCOM_AMC.Items.Add(" -")
        ListaCOM_ASAP.Items.Add(" -")
        ' Only names beginning with COM are listed, and each goes into both lists, so the main and
        ' ASAP lists offer the same choices.
        For Each i As String In My.Computer.Ports.SerialPortNames
            If i.StartsWith("COM") Then
                ListaCOM_AMC.Items.Add(i)
                ListaCOM_ASAP.Items.Add(i)
            End If
        Next
        If Not MelriZaCommonModule.EnableAdvancedSerialSettings Then f6.Visible = False
        If MelriZaCommonModule.EnableProgrammerMode Then RuntimeOptions.ActivateProgrammerMode()
        ' Called after the lists are filled, because the load routine selects the stored port by
        ' matching the list items by name.
        Gestione_frmSetCom_LOAD_FRMSETCOM()
        FormCaricato = True
    End Sub

    ''' <summary>
    ''' Evento per la ricezione della pressione dei tasti, attualmente utilizzato solo per sapere quando viene premuto il tasto "escape" che termina il form e ritorna il controllo alla form chiamante
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MelriZa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' KeyPreview is on, so the form sees Escape whichever control has focus. It closes
                ' only once Load has finished, and it closes through the cancel routine so the
                ' port and baud indexes are restored.
                If FormCaricato Then Gestione_frmSetCom_CANCEL()
        End Select
    End Sub

    ''' <summary>
    ''' funzione che abilita o disabilita i controlli riguardanti le impostazioni delle seriali 
    ''' </summary>
    ''' <param name="valore">se valore = vero abilita tutti i controlli se invece è falso li disabilita</param>
    ''' <remarks></remarks>
    Public Sub AbilitaDisabilitaSeriali(ByVal valore As Boolean)
        ' The two port lists and all eight baud radios are switched together; the
        ' EnableSerialPorts checkbox itself is not touched, so the user can turn them back on.
        ListaCOM_AMC.Enabled = valore
        ListaCOM_ASAP.Enabled = valore
        BaudRate_0.Enabled = valore
        BaudRate_1.Enabled = valore
        BaudRateASAP_0.Enabled = valore
        BaudRateASAP_1.Enabled = valore
        BaudRateASAP_2.Enabled = valore
        BaudRateASAP_3.Enabled = valore
        BaudRateASAP_4.Enabled = valore
        BaudRateASAP_5.Enabled = valore
        Verifica_abilitazioni_porte_seriali()
    End Sub

    ''' <summary>
    ''' Gestisce il cambiamento della selezione della com per la porta asap
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_CHANGE_COM_ASAP(ByVal index As Integer)
        ' Public and callable directly, but it does nothing while the form is disabled during
        ' population, so the list selections made by the load routine do not overwrite the stored
        ' port. The value is persisted only by Gestione_frmSetCom_EXIT and undone by
        ' Gestione_frmSetCom_CANCEL.
        If Not Me.Enabled Then Exit Sub
        MelriZaCommonModule.AsapComPort = index
        Verifica_abilitazioni_porte_seriali()
    End Sub

    ''' <summary>
    ''' Gestisce il cambiamento della selezione del baud per la porta asap
    ''' </summary>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_CHANGE_BAUD_ASAP(ByVal index As Integer)
        If Not Me.Enabled Then Exit Sub
        ' Changes MelriZaCommonModule at once, so the rest of the program sees the new index
        ' before OK; Cancel reloads the saved one.
        MelriZaCommonModule.AsapBaudRate = index
    End Sub

    ''' <summary>
    ''' Gestisce il cambiamento della selezione della com 
    ''' <param name="index">porta selezionata</param>
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_CHANGE_COM(ByVal index As Integer)
        ' Stores the zero-based index produced by the list handler, -1 for the placeholder, into
        ' the shared module field right away.
        If Not Me.Enabled Then Exit Sub
        MelriZaCommonModule.ComPort = index
        Verifica_abilitazioni_porte_seriali()
    End Sub

    ''' <summary>
    ''' Gestisce il cambiamento della selezione del baud
    ''' <param name="index">baud selezionato</param>
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_CHANGE_BAUD(ByVal index As Integer)
        If Not Me.Enabled Then Exit Sub
        MelriZaCommonModule.BaudRate = index
    End Sub

    ''' <summary>
    ''' Gestisce la chiusura del form dopo che è stato premuto il pulsante ok
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_EXIT()
        '------------------------------------------
        Dim prevval As Double
        '------------------------------------------
        AppContext.AppContext.GeneralSettings.SetGeneralSetting("SerialPortAddress", New JalroTec(MelriZaCommonModule.ComPort.ToString))
        ' The four port and baud values are written from the module fields that the change
        ' handlers already updated, not from the controls, and are stored as their decimal text.
        AppContext.AppContext.GeneralSettings.SetGeneralSetting("SerialPortBaudRate", New JalroTec(MelriZaCommonModule.BaudRate.ToString))
        AppContext.AppContext.GeneralSettings.SetGeneralSetting("ASAPSerialPortAddress", New JalroTec(MelriZaCommonModule.AsapComPort.ToString))
        AppContext.AppContext.GeneralSettings.SetGeneralSetting("ASAPSerialPortBaudRate", New JalroTec(MelriZaCommonModule.AsapBaudRate.ToString))
        ' From here, checkbox states become integer flags in MelriZaCommonModule and are saved per
        ' device through Salva_Settaggi, unlike the serial values above, which go to the general
        ' settings.
        MelriZaCommonModule.LearnEnabled = BoolToInt01(learnEnable.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Learn", "Enabled", MelriZaCommonModule.LearnEnabled, False, False)
        RuntimeOptions.LOG_SAVE_CUSTOM = CustomLogSaveCheck.Checked
        RuntimeOptions.CancellaChannelsTagNotInRecording = RemoveDuplicateChannelsFromRecordingCheck.Checked
        ' The boolean is stored as the text of Boolean.TrueString or Boolean.FalseString, the same
        ' form used below for Async and SerialPortsEnable.
        If RuntimeOptions.LOG_SAVE_CUSTOM Then
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("CustomLogFileName", New JalroTec(Boolean.TrueString))
        Else
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("CustomLogFileName", New JalroTec(Boolean.FalseString))
        End If
        If RuntimeOptions.CancellaChannelsTagNotInRecording Then
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("RemoveDuplicateChannelsFromRecording", New JalroTec(Boolean.TrueString))
        Else
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("RemoveDuplicateChannelsFromRecording", New JalroTec(Boolean.FalseString))
        End If
        ApplicationRuntime.PollingModule.UseAsyncReads = AsyncCheck.Checked
        If ApplicationRuntime.PollingModule.UseAsyncReads Then AppContext.AppContext.GeneralSettings.SetGeneralSetting("Async", New JalroTec(Boolean.TrueString)) Else AppContext.AppContext.GeneralSettings.SetGeneralSetting("Async", New JalroTec(Boolean.FalseString))

        MelriZaCommonModule.DisplayPreviewEnable = BoolToInt01(DisplayPreviewEnable.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "DisplayPreviewImage", "Enabled", MelriZaCommonModule.DisplayPreviewEnable, False, False)
        MelriZaCommonModule.DockedTabsEnabled = BoolToInt01(ActivateDockedTabs.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "DockedTabs", "Enabled", MelriZaCommonModule.DockedTabsEnabled, False, False)
        EditorManager.RefreshOpenEditors()
        ' From here, several options are saved only when the checkbox differs from the current
        ' module value, so an unchanged option causes no save and no editor refresh.
        If MelriZaCommonModule.EditorShowAllBP <> (BoolToInt01(showAllBpCheck.Checked)) Then
            MelriZaCommonModule.EditorShowAllBP = (BoolToInt01(showAllBpCheck.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "EditorShowAllBP", "Enabled", MelriZaCommonModule.EditorShowAllBP, False, False)
            EditorManager.RefreshOpenEditors()
        End If

        If MelriZaCommonModule.EditorDynamicEditPoint <> (BoolToInt01(IlPuntoDiModificaSegueIlPuntoDiLavoro.Checked)) Then
            MelriZaCommonModule.EditorDynamicEditPoint = (BoolToInt01(IlPuntoDiModificaSegueIlPuntoDiLavoro.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor_Dynamic_Edit_Point", "Enabled", MelriZaCommonModule.EditorDynamicEditPoint, False, False)
            EditorManager.RefreshOpenEditors()
        End If

        If MelriZaCommonModule.ConfirmChangesOnline <> (BoolToInt01(F8online.Checked)) Then
            MelriZaCommonModule.ConfirmChangesOnline = (BoolToInt01(F8online.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ConfirmCalibrationArrayChange_Online", "Enabled", MelriZaCommonModule.ConfirmChangesOnline, False, False)
            EditorManager.RefreshOpenEditors()
        End If
        If MelriZaCommonModule.ConfirmChangesOffline <> (BoolToInt01(F8offline.Checked)) Then
            MelriZaCommonModule.ConfirmChangesOffline = (BoolToInt01(F8offline.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ConfirmCalibrationArrayChange_Offline", "Enabled", MelriZaCommonModule.ConfirmChangesOffline, False, False)
            EditorManager.RefreshOpenEditors()
        End If
        If MelriZaCommonModule.ValueSliderEnabled <> (BoolToInt01(ValueSliderEnable.Checked)) Then
            MelriZaCommonModule.ValueSliderEnabled = (BoolToInt01(ValueSliderEnable.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ValueSlider", "Enabled", MelriZaCommonModule.ValueSliderEnabled, False, False)
        End If
        ' MaxModPerc was loaded from the module value after it was clamped to 1 to 100, so a
        ' difference here means the user moved it.
        If MaxModPerc.Value <> MelriZaCommonModule.SliderValueMaxChangeStep Then
            MelriZaCommonModule.SliderValueMaxChangeStep = MaxModPerc.Value
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "SliderValueMaxChangeStep", "Value", MelriZaCommonModule.SliderValueMaxChangeStep, False, False)
        End If
        If MelriZaCommonModule.ImmediateValueChanges <> (BoolToInt01(MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Checked)) Then
            MelriZaCommonModule.ImmediateValueChanges = (BoolToInt01(MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Checked))
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "MouseOrSliderDrivenChangesToAValueInTheEditBoxAreAppliedImmediately", "Enabled", MelriZaCommonModule.ImmediateValueChanges, False, False)
        End If

        ' These two, like the preview, docked-tab and pot flags, are saved on every OK whether or
        ' not they changed.
        MelriZaCommonModule.QuickPropertyAccessEnabled = BoolToInt01(QuickPropertyAccess.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "QuickPropertyAccess", "Enabled", MelriZaCommonModule.QuickPropertyAccessEnabled, False, False)
        MelriZaCommonModule.DefaultDatabaseSynchronizationMode = BoolToInt01(DefaultDbAlignment.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "DefaultDatabaseSynchronizationMode", "Enabled", MelriZaCommonModule.DefaultDatabaseSynchronizationMode, False, False)
        ' Val reads the leading number of the text and gives 0 when there is none, so anything
        ' outside 1 to 500 falls back to 150. For example, "abc" gives 0 and becomes 150, and
        ' "600" becomes 150, while "200.7" passes and CInt rounds it to 201.
        prevval = Val(DisplayPreviewImageMaxSize.Text)
        If prevval <= 0 Or prevval > 500 Then
            prevval = 150
            MelriZaCommonModule.DisplayPreviewImageMaxSize = CInt(prevval)
        Else
            MelriZaCommonModule.DisplayPreviewImageMaxSize = CInt(prevval)
        End If

        ' Str puts a leading space before positive numbers, so Trim removes it before the size is
        ' saved as text.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "DisplayPreviewImage", "MaxSize", Trim(Str(MelriZaCommonModule.DisplayPreviewImageMaxSize)), False, False)
        MelriZaCommonModule.DisablePotAfterStore = BoolToInt01(PotOffAfterStore.Checked)
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "DisablePotAfterStore", "Enabled", MelriZaCommonModule.DisablePotAfterStore, False, False)

        ' Only the flag is saved here; the lists and baud radios were already enabled or disabled
        ' by EnableSerialPorts_CheckedChanged.
        MelriZaCommonModule.SerialPortsEnable = EnableSerialPorts.Checked
        If MelriZaCommonModule.SerialPortsEnable Then
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("SerialPortsEnable", New JalroTec(Boolean.TrueString))
        Else
            AppContext.AppContext.GeneralSettings.SetGeneralSetting("SerialPortsEnable", New JalroTec(Boolean.FalseString))
        End If

        ' The radios map to ConnectionMode 1 for TCP and 0 otherwise, the same mapping the load
        ' routine uses to check serialcomtype or tcptype.
        App.KnobControl.KnobController.ConnectionMode = BoolToInt01(tcptype.Checked)

        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ExternalKnobs", "Type", App.KnobControl.KnobController.ConnectionMode, False, False)


        ' CInt throws on a number beyond Integer range, for example "99999999999", and the catch
        ' falls back to 2020; text with no digits gives 0 instead, which the range check below
        ' handles.
        Try
            App.KnobControl.KnobController.TcpPort = CInt(Val(TCPPORT.Text))
        Catch expE As Exception
            SuperDebugPrint(expE.Message)
            App.KnobControl.KnobController.TcpPort = 2020
        End Try

        ' Ports outside 1024 to 49151 are replaced by 2020, so "80" is saved as 2020 while "5000"
        ' is kept.
        If App.KnobControl.KnobController.TcpPort < 1024 Or App.KnobControl.KnobController.TcpPort > 49151 Then App.KnobControl.KnobController.TcpPort = 2020
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "ExternalKnobs", "Port", App.KnobControl.KnobController.TcpPort, False, False)

        ' The cached controls are laid out again only when the column count has actually changed.
        If MelriZaCommonModule.PotSideGridColumns <> PotSideGridColumnCount.Value Then
            MelriZaCommonModule.PotSideGridColumns = PotSideGridColumnCount.Value
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Pot", "SideGridColumnCount", MelriZaCommonModule.PotSideGridColumns, False, False)
            'Rigeneriamo gli strumenti
            For Each columns1 As Dictionary(Of Integer, TalvaLor.CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
                ' ControlCache holds dictionaries of CtrlWinClass. Only entries marked
                ' CtrlAggiornabile with tipo 6 are re-laid out, through the ItemControllers entry
                ' at their windowindex.
                For Each ee5 As TalvaLor.CtrlWinClass In columns1.Values
                    If ee5.CtrlAggiornabile = True Then
                        If ee5.tipo = 6 Then
                            MelriZaCommonModule.ItemControllers(ee5.windowindex).LayoutDisplayControl(True, ee5, -1, False, True, True)
                        End If
                    End If
                Next
            Next
        End If
        ' Closing comes last, after every value has been written and saved.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Gestisce la procedura di cancellazione
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_CANCEL()
        Dim existcom As Integer
        Dim existbaud As Integer
        Dim asapexistcom As Integer
        Dim asapexistbaud As Integer

        ' A missing setting reads as the default "0", and text that does not parse leaves
        ' TryParse's result at 0, so either case restores index 0.
        Integer.TryParse(AppContext.AppContext.GeneralSettings.GetGeneralSetting("SerialPortAddress", "0").settingValue, existcom)
        Integer.TryParse(AppContext.AppContext.GeneralSettings.GetGeneralSetting("SerialPortBaudRate", "0").settingValue, existbaud)
        Integer.TryParse(AppContext.AppContext.GeneralSettings.GetGeneralSetting("ASAPSerialPortAddress", "0").settingValue, asapexistcom)
        Integer.TryParse(AppContext.AppContext.GeneralSettings.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue, asapexistbaud)
        'rollback dei radio button eventualmente utilizzati
        MelriZaCommonModule.ComPort = existcom
        MelriZaCommonModule.BaudRate = existbaud
        MelriZaCommonModule.AsapComPort = asapexistcom
        MelriZaCommonModule.AsapBaudRate = asapexistbaud
        ' Only the four port and baud values need restoring, because the other options leave the
        ' controls only in Gestione_frmSetCom_EXIT.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Gestisce il caricamento della form delle opzioni 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Gestione_frmSetCom_LOAD_FRMSETCOM()

        'gestione disabilitazione seriali
        Dim vall As Integer

        ' Disabling the form is the signal every change handler checks. The assignments below
        ' raise CheckedChanged and SelectedIndexChanged, and without this guard those handlers
        ' would write values back into MelriZaCommonModule while it is being read.
        Me.Enabled = False

        ' Runs before the port checks below, which index SerialPortsAvailable.
        EditorManager.FindSerialPortsAvaliables(MelriZaCommonModule.SerialPortsAvailable)

        ' Any of these flags that is not 0 or 1 is reset to 0, so a stored 2 or -1 shows as
        ' unchecked.
        If MelriZaCommonModule.LearnEnabled <> 0 And MelriZaCommonModule.LearnEnabled <> 1 Then MelriZaCommonModule.LearnEnabled = 0
        If MelriZaCommonModule.AuxiliaryFlag <> 0 And MelriZaCommonModule.AuxiliaryFlag <> 1 Then MelriZaCommonModule.AuxiliaryFlag = 0
        If MelriZaCommonModule.DisplayPreviewEnable <> 0 And MelriZaCommonModule.DisplayPreviewEnable <> 1 Then MelriZaCommonModule.DisplayPreviewEnable = 0
        If MelriZaCommonModule.DockedTabsEnabled <> 0 And MelriZaCommonModule.DockedTabsEnabled <> 1 Then MelriZaCommonModule.DockedTabsEnabled = 0
        If MelriZaCommonModule.DisablePotAfterStore <> 0 And MelriZaCommonModule.DisablePotAfterStore <> 1 Then MelriZaCommonModule.DisablePotAfterStore = 0
        If App.KnobControl.KnobController.ConnectionMode <> 0 And App.KnobControl.KnobController.ConnectionMode <> 1 Then App.KnobControl.KnobController.ConnectionMode = 0
        If MelriZaCommonModule.EditorShowAllBP <> 0 And MelriZaCommonModule.EditorShowAllBP <> 1 Then MelriZaCommonModule.EditorShowAllBP = 0

        PotSideGridColumnCount.Value = MelriZaCommonModule.PotSideGridColumns
        learnEnable.Checked = (MelriZaCommonModule.LearnEnabled <> 0)
        ActivateDockedTabs.Checked = (MelriZaCommonModule.DockedTabsEnabled <> 0)
        ' The docked-tabs option can be changed only while no page is open.
        ActivateDockedTabs.Enabled = (App.DeviceStatus.CalibrationTools.CountPendingPages() = 0)
        ActivateDockedTabs.Visible = True
        DisplayPreviewEnable.Checked = (MelriZaCommonModule.DisplayPreviewEnable <> 0)
        ' Trim strips the leading space that Str gives positive numbers.
        DisplayPreviewImageMaxSize.Text = Trim(Str(MelriZaCommonModule.DisplayPreviewImageMaxSize))
        PotOffAfterStore.Checked = (MelriZaCommonModule.DisablePotAfterStore <> 0)
        EnableSerialPorts.Checked = MelriZaCommonModule.SerialPortsEnable
        ' ConnectionMode was normalized to 0 or 1 above, so exactly one of the two radios ends up
        ' checked.
        serialcomtype.Checked = (App.KnobControl.KnobController.ConnectionMode = 0)
        tcptype.Checked = (App.KnobControl.KnobController.ConnectionMode = 1)

        TCPPORT.Text = CStr(App.KnobControl.KnobController.TcpPort)
        showAllBpCheck.Checked = (MelriZaCommonModule.EditorShowAllBP = 1)
        ' ConfirmChangesOffline, ConfirmChangesOnline, ImmediateValueChanges and
        ' ValueSliderEnabled are not normalized above, so only a value of exactly 1 shows as
        ' checked.
        F8offline.Checked = (MelriZaCommonModule.ConfirmChangesOffline = 1)
        F8online.Checked = (MelriZaCommonModule.ConfirmChangesOnline = 1)
        MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Checked = (MelriZaCommonModule.ImmediateValueChanges = 1)
        ValueSliderEnable.Checked = (MelriZaCommonModule.ValueSliderEnabled = 1)

        ' The value is clamped into 1 to 100 before MaxModPerc receives it; for example, 0 becomes
        ' 1 and 250 becomes 100. The clamped value stays in the module even if OK is never
        ' pressed.
        If MelriZaCommonModule.SliderValueMaxChangeStep < 1 Then MelriZaCommonModule.SliderValueMaxChangeStep = 1
        If MelriZaCommonModule.SliderValueMaxChangeStep > 100 Then MelriZaCommonModule.SliderValueMaxChangeStep = 100
        MaxModPerc.Value = MelriZaCommonModule.SliderValueMaxChangeStep
        AsyncCheck.Checked = ApplicationRuntime.PollingModule.UseAsyncReads
        CustomLogSaveCheck.Checked = RuntimeOptions.LOG_SAVE_CUSTOM
        RemoveDuplicateChannelsFromRecordingCheck.Checked = RuntimeOptions.CancellaChannelsTagNotInRecording
        QuickPropertyAccess.Checked = (MelriZaCommonModule.QuickPropertyAccessEnabled = 1)
        DefaultDbAlignment.Checked = (MelriZaCommonModule.DefaultDatabaseSynchronizationMode = 1)

        ' MelriZaCommonModule.ComPort holds the COM number minus one, and -1 means no port. For example, a
        ' stored 2 gives vall 3 and the item "COM3". The bound check keeps vall inside
        ' SerialPortsAvailable before it is indexed.
        vall = MelriZaCommonModule.ComPort + 1
        ' Three cases fall back to the placeholder and -1: an index past the end of
        ' SerialPortsAvailable, a port marked unavailable, or no list entry with its name. For
        ' example, a stored 4 gives vall 5, and with UBound 3 the list shows " -".
        If (vall > UBound(MelriZaCommonModule.SerialPortsAvailable)) Then
            ListaCOM_AMC.SelectedIndex = 0
            MelriZaCommonModule.ComPort = -1
        Else

            If MelriZaCommonModule.SerialPortsAvailable(vall) = False Then
                ListaCOM_AMC.SelectedIndex = 0
                MelriZaCommonModule.ComPort = -1
            Else
                Dim ESITO As Boolean
                ESITO = False
                For Each qqe In ListaCOM_AMC.Items
                    ' Str(vall) carries a leading space, so Trim is needed for "COM" &
                    ' Trim(Str(3)) to equal "COM3".
                    If qqe.ToString = "COM" & Trim(Str(vall)) Then
                        ListaCOM_AMC.SelectedItem = qqe
                        ESITO = True
                        Exit For
                    End If
                Next
                ' The port was flagged available but no list entry matched it, so the placeholder
                ' is shown instead.
                If ESITO = False Then
                    ListaCOM_AMC.SelectedIndex = 0
                    MelriZaCommonModule.ComPort = -1
                End If
            End If
        End If

        ' Values other than 0 and 1 leave both radios unchecked and the stored value unchanged.
        Select Case MelriZaCommonModule.BaudRate
            Case 0
                BaudRate_0.Checked = True
            Case 1
                BaudRate_1.Checked = True
        End Select

        '--- seriali per asap ---

        vall = MelriZaCommonModule.AsapComPort + 1
        ' Same three-way check as the main port, against the same SerialPortsAvailable array.
        If (vall > UBound(MelriZaCommonModule.SerialPortsAvailable)) Then
            ListaCOM_ASAP.SelectedIndex = 0
            MelriZaCommonModule.AsapComPort = -1
        Else
            If MelriZaCommonModule.SerialPortsAvailable(vall) = False Then
                ListaCOM_ASAP.SelectedIndex = 0
                MelriZaCommonModule.AsapComPort = -1
            Else
                Dim ESITO1 As Boolean
                ESITO1 = False
                For Each qqe In ListaCOM_ASAP.Items
                    If qqe.ToString = "COM" & Trim(Str(vall)) Then
                        ListaCOM_ASAP.SelectedItem = qqe
                        ESITO1 = True
                        Exit For
                    End If
                Next
                If ESITO1 = False Then
                    ListaCOM_ASAP.SelectedIndex = 0
                    MelriZaCommonModule.AsapComPort = -1
                End If
            End If
        End If

        ' Only 0 to 5 select a radio; any other value leaves all six unchecked.
        Select Case MelriZaCommonModule.AsapBaudRate
            Case 0
                BaudRateASAP_0.Checked = True
            Case 1
                BaudRateASAP_1.Checked = True
            Case 2
                BaudRateASAP_2.Checked = True
            Case 3
                BaudRateASAP_3.Checked = True
            Case 4
                BaudRateASAP_4.Checked = True
            Case 5
                BaudRateASAP_5.Checked = True
        End Select

        Verifica_abilitazioni_porte_seriali()
        ' Runs while the form is still disabled, so it only sets the controls' enabled state and
        ' triggers no handler writes.
        AbilitaDisabilitaSeriali(MelriZaCommonModule.SerialPortsEnable)
        ' Re-enabled last, so from here on user changes reach the handlers.
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Funzione utilizzata per verificare quali porte seriali possono essere abilitate dopo che un utente ne ha scelta una, se una porta è idle sarà selezionabile e dunque abilitata
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Verifica_abilitazioni_porte_seriali()

    End Sub

    'eventi generati dai possibili cambiamenti sulla GUI della form

    Private Sub BaudRate_0_Click(sender As Object, e As EventArgs) Handles BaudRate_0.CheckedChanged
        ' CheckedChanged also fires when the load routine sets the radio; the Enabled check stops
        ' those writes, and the change method checks again.
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD(0)
    End Sub

    Private Sub BaudRate_1_Click(sender As Object, e As EventArgs) Handles BaudRate_1.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD(1)
    End Sub

    ''' <summary>
    ''' Each ASAP radio passes its own position, 0 to 5, as the baud index, matching the Select Case
    ''' in the load routine.
    ''' </summary>
    Private Sub BaudRateASAP_0_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_0.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(0)
    End Sub

    Private Sub BaudRateASAP_1_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_1.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(1)
    End Sub

    Private Sub BaudRateASAP_2_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_2.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(2)
    End Sub

    Private Sub BaudRateASAP_3_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_3.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(3)
    End Sub

    Private Sub BaudRateASAP_4_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_4.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(4)
    End Sub

    Private Sub BaudRateASAP_5_Click(sender As Object, e As EventArgs) Handles BaudRateASAP_5.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        Gestione_frmSetCom_CHANGE_BAUD_ASAP(5)
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Gestione_frmSetCom_EXIT()
    End Sub

    ''' <summary>
    ''' Unlike OK, this saves nothing; it restores the four port and baud values and closes.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Gestione_frmSetCom_CANCEL()
    End Sub

    Private Sub ListaCOM_AMC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaCOM_AMC.SelectedIndexChanged
        If Not Me.Enabled Then Exit Sub
        Dim mystring As String
        Dim segmento1 As Integer
        Dim int1, int2 As Integer
        mystring = ""
        ' The "@" appended to the item text marks the end, so the text between "COM" and it is
        ' extracted: "COM3" gives "3", Val gives 3, and index 2 is stored. If the extracted text
        ' is empty, Val gives 0 and the index is -1, the no-port value.
        EstrapolaStringaFraDelimitatori(1, ListaCOM_AMC.SelectedItem.ToString & "@", "COM", "@", mystring, int1, int2, False)
        segmento1 = CInt(Val(mystring))
        Gestione_frmSetCom_CHANGE_COM(segmento1 - 1)
    End Sub

    Private Sub ListaCOM_ASAP_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaCOM_ASAP.SelectedIndexChanged
        If Not Me.Enabled Then Exit Sub
        Dim mystring As String
        Dim segmento1 As Integer
        Dim int1, int2 As Integer
        mystring = ""
        ' Same extraction as the main port list; the result is stored as the ASAP port.
        EstrapolaStringaFraDelimitatori(1, ListaCOM_ASAP.SelectedItem.ToString & "@", "COM", "@", mystring, int1, int2, False)
        segmento1 = CInt(Val(mystring))
        Gestione_frmSetCom_CHANGE_COM_ASAP(segmento1 - 1)
    End Sub

    Private Sub EnableSerialPorts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableSerialPorts.CheckedChanged
        If Not Me.Enabled Then Exit Sub
        ' Only switches the controls; the flag itself is saved in Gestione_frmSetCom_EXIT.
        AbilitaDisabilitaSeriali(EnableSerialPorts.Checked)
    End Sub

    ''' <summary>
    ''' Gestione temporale della chiusura del form 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' When the application is closing or shutting down, the dialog closes through the cancel
        ' path, so unsaved edits are dropped and the port values are restored.
        If (MelriZaCommonModule.IsClosing = True Or MelriZaCommonModule.ShutdownRequested = True) Then
            Gestione_frmSetCom_CANCEL()
        End If
    End Sub

    ''' <summary>
    ''' checkbox cambiato 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub showAllBpCheck_CheckedChanged(sender As Object, e As EventArgs) Handles showAllBpCheck.CheckedChanged
    End Sub

    Private Sub QuickPropertyAccess_CheckedChanged(sender As Object, e As EventArgs) Handles QuickPropertyAccess.CheckedChanged
    End Sub

    Private Sub AsyncCheck_CheckedChanged(sender As Object, e As EventArgs) Handles AsyncCheck.CheckedChanged
    End Sub

    Private Sub mainPage_Click(sender As Object, e As EventArgs) Handles mainPage.Click
    End Sub

    Private Sub CommandButton_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub DisplayPreviewEnable_CheckedChanged(sender As Object, e As EventArgs) Handles DisplayPreviewEnable.CheckedChanged
    End Sub

    Private Sub ActivateDockedTabs_CheckedChanged(sender As Object, e As EventArgs) Handles ActivateDockedTabs.CheckedChanged
    End Sub

    Private Sub QuickPropertyAccess_CheckedChanged_1(sender As Object, e As EventArgs)
    End Sub

    Private Sub PotSideGridColumnCount_ValueChanged(sender As Object, e As EventArgs) Handles PotSideGridColumnCount.ValueChanged
    End Sub

    Private Sub IlPuntoDiModificaSegueIlPuntoDiLavoro_CheckedChanged(sender As Object, e As EventArgs) Handles IlPuntoDiModificaSegueIlPuntoDiLavoro.CheckedChanged
    End Sub

    Private Sub F8online_CheckedChanged(sender As Object, e As EventArgs) Handles F8online.CheckedChanged
    End Sub

    Private Sub ValueSliderEnable_CheckedChanged(sender As Object, e As EventArgs) Handles ValueSliderEnable.CheckedChanged

    End Sub

    Private Sub MaxModPerc_ValueChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED_CheckedChanged(sender As Object, e As EventArgs) Handles MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.CheckedChanged

    End Sub

    Private Sub PanelloComandi_Paint(sender As Object, e As PaintEventArgs) Handles PanelloComandi.Paint

    End Sub
End Class
End Namespace
