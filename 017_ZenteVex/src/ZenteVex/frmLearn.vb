' Drives a form that sends learn commands over CAN to a selected device: it can reset learned
' values, and it can learn the minimum and maximum of a position. Load2 builds a device grid
' limited to learn-capable devices, restores the last chosen device and starts MyTimer. Each later
' change of selection reloads that device's memory map, and its rows with LearnEnable set decide
' which reset and adjustment choices the two combo boxes offer. Each combo item is paired by index
' with an entry in sCampoDB_Reset or sCampoDB_ReadParam, and the click handlers turn that entry
' into the memory-map column that holds the target address. Each command resolves that address,
' writes a request code, pauses, reads back the reply and compares it with the expected answer,
' which for numeric requests is the request plus 128. ChiusuraControllo runs the teardown: it
' saves the selection, stops the timer and then raises CloseMe.
Imports App.Notifications
Imports ApplicationContext
Imports ControlHelper
Imports DeviceAccess
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports DeviceSelection
Imports DeviceUiServices
Imports DongleStartup
Imports TalvaLor
Imports DorroLio
Imports JalriRia
Imports PriteVia
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports MessageTexts

Namespace ZenteVex
''' <summary>
''' Form for the learn workflow; Load2 prepares the grid and combos before calling Show, and
''' ChiusuraControllo announces closing through CloseMe.
''' </summary>
Public Class frmLearn

#Region "Dichiarazioni"

    ''' <summary>
    ''' Settings key derived from the menu id in Load2. salva_settaggi_learn and
    ''' carica_settaggi_learn both pair it with "Device", so a saved selection is found again only
    ''' while both use this same key.
    ''' </summary>
    Dim campochiaveTestoMaschera As String
    ''' <summary>
    ''' Raised last by ChiusuraControllo, after the settings are saved, MyTimer is stopped and the
    ''' selection handler is detached.
    ''' </summary>
    Public Event CloseMe()
    ''' <summary>
    ''' True only when a grid row is selected and its device has no children (ChildrenCount zero or
    ''' less); MyTimer_Tick reads it to decide whether the first Info item is shown.
    ''' </summary>
    Dim blnDisabilitaReset As Boolean
    ''' <summary>
    ''' Parallel to the TipoDiReset items: entry k holds the frmLearn text ID behind item k, such as
    ''' "ResetBoostLearn", or "Reset" when the fuel entry falls back to the general reset.
    ''' Reset1_Click wraps it as "XA_" &amp; id &amp; "Address".
    ''' </summary>
    Dim sCampoDB_Reset() As String
    ''' <summary>
    ''' Parallel to the TipoDiRegolazione items: entry k already holds the full memory-map column
    ''' name, for example "XA_ThrottlePositionLearnAddress", and is passed unchanged to the min and
    ''' max learn routines.
    ''' </summary>
    Dim sCampoDB_ReadParam() As String
#End Region

#Region "Load2"
    ''' <summary>
    ''' Entry point for the form: id_menu selects both the settings key and the title shown in the
    ''' MDI frame. The steps run in this order: language, title, empty lookup arrays, device list,
    ''' restored selection, control states, Show, selection handler, timer.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        ' Applica il linguaggio
        campochiaveTestoMaschera = EFIDbModule.Trasforma_CallerName(id_menu)

        ' Fills the form's control texts from the AppMenuFile table for the current LanguageCode,
        ' looked up by the form's Name.
        EvneZa.Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)

        ' Titolo frmMDI
        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        ' Shrinks both lookup arrays to a single slot. The fill routines only grow them with ReDim
        ' Preserve, so this is the only place where entries left from an earlier load are dropped.
        ReDim sCampoDB_Reset(0)
        ReDim sCampoDB_ReadParam(0)

        ' Stays empty until DisabilitaOggettiNonUtilizzabili finds learn rows for a leaf device;
        ' the tab list is refilled only there.
        ListaDestTab.Items.Clear()

        ' The grid must exist before carica_settaggi_learn runs, because that call selects a row
        ' within it.
        AGGIORNA_LISTA_DIR_learn()

        ' Recupera i settaggi relativi alla Device
        carica_settaggi_learn()

        ' Abilita e disabilita gli oggetti per i quali non ci sono dati disponibili
        DisabilitaOggettiNonUtilizzabili()

        ' Show comes after the control states are set, so the form first appears with controls
        ' that already match the restored device. The SelectionChanged handler is attached only
        ' after this, so the row selection made by carica_settaggi_learn does not fire it; the
        ' direct call above covers that case instead.
        Me.Show()

        ' Si associa alla modifiche delle selezioni nella lista
        AddHandler ListaDevice.SelectionChanged, AddressOf ListaDevice_SelectionChanged

        ' Avvia la scansione solo a maschera caricata
        MyTimer.Enabled = True

    End Sub
#End Region

#Region "ListaDevice_SelectionChanged"
    ''' <summary>
    ''' Each selection change rebuilds the reset and adjustment choices from the newly selected
    ''' device's memory map; ChiusuraControllo detaches this handler.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        DisabilitaOggettiNonUtilizzabili()
    End Sub
#End Region

#Region "DisabilitaOggettiNonUtilizzabili"
    ' Abilita e disabilita gli oggetti per i quali non ci sono dati disponibili
    Private Sub DisabilitaOggettiNonUtilizzabili()

        ' Cancella il contenuto delle Combo relative ai tipi di Reset e di Regolazione
        TipoDiReset.Items.Clear()
        ' Both combos are cleared first, so no selection, a blank row, a parent row or a failed
        ' map load all end with empty combos, which the code below turns into disabled controls.
        TipoDiRegolazione.Items.Clear()

        ' Starts False and becomes True only for a selected leaf device, so MyTimer_Tick hides the
        ' Info item when there is no selection, a blank row or a parent.
        blnDisabilitaReset = False

        Dim blnP As Boolean
        Dim IsDevListConfirmedIfRequested As Boolean

        ' Only three outcomes are possible for SelectedDeviceName: empty when nothing is selected,
        ' empty when the row's ValueColumn is blank, and a device file path only for a selected
        ' leaf device.
        If ListaDevice.SelectedRows.Count = 0 Then
            StartupModule.SelectedDeviceName = ""
        ElseIf Trim(ListaDevice.SelectedRows(0).Cells("ValueColumn").Value) = "" Then
            StartupModule.SelectedDeviceName = ""  ' NULLA in LISTA!!!
        Else
            Dim ind As Integer = ListaDevice.SelectedRows(0).Index

            ' DeviceIndexColumn maps the grid row to its row in the shared Devices table. The two
            ' indexes can differ once rows have been hidden and removed from the grid.
            Dim theDev As Integer = ListaDevice.Rows(ind).Cells("DeviceIndexColumn").Value
            Dim ChildCount As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(theDev)("ChildrenCount"))
            ' A ChildrenCount of zero or below marks a single device. The learn routines apply the
            ' same test before sending anything.
            blnDisabilitaReset = ChildCount <= 0

            If ChildCount > 0 Then
                ' A parent node groups other devices, so no map is loaded and the combos stay
                ' empty.
                StartupModule.SelectedDeviceName = ""
            Else
                ' Path of the device file, with the multi-device id added when the helper requires
                ' it; it is stored in StartupModule, where other code can read it.
                StartupModule.SelectedDeviceName = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

                ' Holds the device's memory map for this refresh only. If the loader below returns
                ' False, the combos stay empty and the controls further down are disabled.
                Dim Ds_for_display_Map As New DataSet

                ' Dati Mappa: carica XML da file
                If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Ds_for_display_Map, _
                                                       StartupModule.SelectedDeviceName, blnP, 0, False, False, 0, 0, True, IsDevListConfirmedIfRequested, False, False) Then

                    Dim NomeTipoDevice As String = ""

                    DevicePropertyLoader.LoadDeviceProperties(Ds_for_display_Map, IsDevListConfirmedIfRequested, StartupModule.SelectedDeviceName, NomeTipoDevice)

                    ' Reperisco le righe delle variabili Learn
                    Dim rows2() As System.Data.DataRow = Ds_for_display_Map.Tables("MemoryMap").Select("LearnEnable = True")

                    ' N. di Tab destinazione Valori da salvare
                    ListaDestTab.Items.Clear()
                    ' Adds one entry per learn row: three LearnEnable rows give " 1", " 2" and "
                    ' 3", because Str puts a leading space before positive numbers. reset_Learn
                    ' later uses the selected index, not the text, to pick the row.
                    For I2 As Short = 0 To rows2.Length - 1
                        ListaDestTab.Items.Add(Str(I2 + 1))
                    Next

                    If ListaDestTab.Items.Count > 0 Then
                        ListaDestTab.SelectedIndex = 0
                        ' The text is set to "1", without the leading space that Str added to the
                        ' items.
                        ListaDestTab.Text = "1"
                    End If

                    ' Both fill routines receive the same learn rows, and each inspects only the
                    ' first row's columns to decide which choices exist.
                    CaricaTipiDiResetLearnDisponibili(TipoDiReset, rows2)
                    CaricaTipiDiRegolazioneMinimoMassimoDisponibili(TipoDiRegolazione, rows2)

                End If

                ' Reached whether or not the map loaded, so the dataset is released either way.
                Ds_for_display_Map.Dispose()
            End If
        End If

        ' The reset controls follow the reset combo alone: with no reset types, the combo, the tab
        ' list and the CMD1 button that starts reset_Learn are all disabled.
        If TipoDiReset.Items.Count = 0 Then
            TipoDiReset.Enabled = False
            ListaDestTab.Enabled = False
            CMD1.Enabled = False
        Else
            TipoDiReset.Enabled = True
            ListaDestTab.Enabled = True
            CMD1.Enabled = True

            ' With a single learn row there is nothing to choose, so the tab list and its caption
            ' _Testo_3 are hidden; index 0 is already selected.
            If ListaDestTab.Items.Count() = 1 Then
                Me.ListaDestTab.Visible = False
                Me._Testo_3.Visible = False
            Else
                Me.ListaDestTab.Visible = True
                Me._Testo_3.Visible = True
            End If
        End If

        ' The min and max controls follow the adjustment combo, and all six are enabled together
        ' when at least one position type exists.
        If TipoDiRegolazione.Items.Count = 0 Then
            TipoDiRegolazione.Enabled = False

            MinCommand.Enabled = False
            MinLabel_1.Enabled = False
            MinSetAndConfirm.Enabled = False

            MaxCommand.Enabled = False
            MaxLabel_2.Enabled = False
            MaxSetAndConfirm.Enabled = False
        Else
            TipoDiRegolazione.Enabled = True

            MinCommand.Enabled = True
            MinLabel_1.Enabled = True
            MinSetAndConfirm.Enabled = True

            MaxCommand.Enabled = True
            MaxLabel_2.Enabled = True
            MaxSetAndConfirm.Enabled = True
        End If
    End Sub
#End Region

#Region "CaricaTipiDiResetLearnDisponibili"
    ''' <summary>
    ''' Fills ctrl with the reset types the selected device supports. The candidates are the rows of
    ''' the frmLearn text table whose ID contains "Reset". A candidate is listed when the first
    ''' learn row has a non-empty "XA_" &amp; ID &amp; "Address" column. The displayed text comes
    ''' from the column named by LanguageCode, and the ID goes into sCampoDB_Reset at the same
    ''' index. An empty righe leaves the combo empty.
    ''' </summary>
    Public Sub CaricaTipiDiResetLearnDisponibili(ByRef ctrl As ComboBox, ByRef righe() As System.Data.DataRow)

        ctrl.Items.Clear()

        Dim chiave As String

        ' Reperisco tutti i tipi di reset
        If righe.Length > 0 Then
            ' The row order of the text table sets the order of the combo items.
            For Each dr As DataRow In DialogTexts.AppMenuFile.Tables("frmLearn").Rows
                ' The ID serves both for the substring test and for building the column name.
                chiave = CStr(dr("ID"))

                ' test per individuare i possibili reset (ID = Reset***)
                If InStr(chiave, "Reset") > 0 Then

                    ' confronto i campi del dataset delle variabili LEARN
                    ' con il nome del possibile reset
                    Dim trovatoCampoId As Boolean = (righe(0).Table.Columns.Contains("XA_" & chiave & "Address"))

                    Dim trovatoCampoIniziatoFAB As Boolean
                    ' The value is read only when the column exists, because reading a missing
                    ' column from a DataRow throws.
                    If trovatoCampoId Then
                        trovatoCampoIniziatoFAB = (CStr(righe(0)("XA_" & chiave & "Address")) <> "")
                    End If

                    ' Controlli sull'address (colonna presente e valorizzata)
                    If (trovatoCampoId) And (trovatoCampoIniziatoFAB) Then

                        ' Infine carico il tipo di Reset
                        ctrl.Items.Add(CStr(dr(StartupModule.LanguageCode)))

                        ' Grows the parallel array to cover the new item's index. Example: when
                        ' the third item is added, Items.Count is 3, the array is resized to 0..2
                        ' if it is smaller, and entry 2 receives the ID. It never shrinks here,
                        ' but only indexes below the item count are ever read.
                        If UBound(sCampoDB_Reset) < ctrl.Items.Count - 1 Then ReDim Preserve sCampoDB_Reset(ctrl.Items.Count - 1)
                        sCampoDB_Reset(ctrl.Items.Count - 1) = chiave
                    ElseIf chiave = "ResetFuelLearn" Then
                        ' Fallback: when the fuel reset has no address of its own, the item still
                        ' shows the fuel text but maps to the general "Reset", so reset_Learn
                        ' receives "XA_ResetAddress".
                        chiave = "Reset"

                        ' Controlli sull'address (colonna presente e valorizzata)
                        If righe(0).Table.Columns.Contains("XA_" & chiave & "Address") AndAlso CStr(righe(0)("XA_" & chiave & "Address")) <> "" Then

                            ' Infine carico il tipo di Reset
                            ctrl.Items.Add(CStr(dr(StartupModule.LanguageCode)))

                            If UBound(sCampoDB_Reset) < ctrl.Items.Count - 1 Then ReDim Preserve sCampoDB_Reset(ctrl.Items.Count - 1)
                            sCampoDB_Reset(ctrl.Items.Count - 1) = chiave

                        End If
                    End If
                End If
            Next
        End If

        ' Seleziono il primo elemento
        If ctrl.Items.Count > 0 Then
            ' Selecting index 0 keeps SelectedIndex valid for the click handler, which uses it to
            ' index the parallel array.
            ctrl.SelectedIndex = 0
            ctrl.Text = ctrl.Items.Item(0).ToString
        End If
    End Sub
#End Region

#Region "CaricaTipiDiRegolazioneMinimoMassimoDisponibili"
    ''' <summary>
    ''' Fills ctrl with position types: frmLearn text rows whose ID contains "Position" and whose
    ''' "XA_" &amp; ID &amp; "Address" column exists and is non-empty in the first learn row.
    ''' AndAlso reads the value only when the column exists. The full column name of each item goes
    ''' into sCampoDB_ReadParam at the same index.
    ''' </summary>
    Public Sub CaricaTipiDiRegolazioneMinimoMassimoDisponibili(ByRef ctrl As ComboBox, ByRef righe() As System.Data.DataRow)

        ctrl.Items.Clear()

        Dim chiave As String

        ' Reperisco tutti i tipi di regolazione
        If righe.Length > 0 Then
            For Each dr As DataRow In DialogTexts.AppMenuFile.Tables("frmLearn").Rows
                chiave = CStr(dr("ID"))

                ' test per individuare le possibili posizioni (ID = ***Position***),
                ' che devono necessariamente avere l'indirizzo valido
                If InStr(chiave, "Position") > 0 AndAlso righe(0).Table.Columns.Contains("XA_" & chiave & "Address") AndAlso CStr(righe(0)("XA_" & chiave & "Address")) <> "" Then

                    ' Infine carico il tipo di Regolazione
                    ctrl.Items.Add(CStr(dr(StartupModule.LanguageCode)))

                    ' Same grow-only pattern as the reset array; entry k pairs with combo item k.
                    If UBound(sCampoDB_ReadParam) < ctrl.Items.Count - 1 Then ReDim Preserve sCampoDB_ReadParam(ctrl.Items.Count - 1)
                    sCampoDB_ReadParam(ctrl.Items.Count - 1) = "XA_" & chiave & "Address"

                End If
            Next
        End If

        ' Seleziono il primo elemento
        If ctrl.Items.Count > 0 Then
            ' Setting SelectedIndex raises TipoDiRegolazione_SelectedIndexChanged, which enables
            ' the min and max controls. DisabilitaOggettiNonUtilizzabili then sets them again from
            ' the item count.
            ctrl.SelectedIndex = 0
            ctrl.Text = ctrl.Items.Item(0).ToString
        End If
    End Sub
#End Region

#Region "TipoDiRegolazione - SelectedIndexChanged"
    ''' <summary>
    ''' Any new choice of adjustment type makes both learn directions available.
    ''' </summary>
    Private Sub TipoDiRegolazione_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TipoDiRegolazione.SelectedIndexChanged
        MinLabel_1.Enabled = True
        MinSetAndConfirm.Enabled = True
        MinCommand.Enabled = True

        MaxLabel_2.Enabled = True
        MaxSetAndConfirm.Enabled = True
        MaxCommand.Enabled = True
    End Sub
#End Region

#Region "frmLearn Disposed"
    ''' <summary>
    ''' Teardown to run when the form closes. The order matters: the watcher events are stopped, and
    ''' the selection is saved while the grid still holds it. Next, MyTimer is stopped so Tick no
    ''' longer runs, and MainTime is restarted if it was off. Finally the selection handler is
    ''' detached, and only then is CloseMe raised.
    ''' </summary>
    Public Sub ChiusuraControllo()

        ' Stops file-change events from the MDI form's watcher while this form shuts down.
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False

        ' Salvataggio dei settaggi
        salva_settaggi_learn()
        ' Disabilita la scansione
        MyTimer.Enabled = False

        ' Riabilita il timer principale
        If Not AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled Then
            ' Set only when the timer is off, so a running MainTime is left as it is.
            AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        End If

        ' si disassocia da elenco device
        RemoveHandler ListaDevice.SelectionChanged, AddressOf ListaDevice_SelectionChanged

        RaiseEvent CloseMe()

    End Sub
#End Region

#Region "salva_settaggi_learn"
    ''' <summary>
    ''' Stores the current selection for carica_settaggi_learn. The previous settings are always
    ''' cleared first, so when no row is selected nothing is stored for the next load.
    ''' </summary>
    Public Sub salva_settaggi_learn()

        ' Cancella i settaggi precedenti
        ProgrammingConstants.ClearSettings(campochiaveTestoMaschera, "Device")

        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub

        ' Salva il device da memorizzare
        Dim iDevId As Integer
        ' Grid index of the selected row; it feeds the path helper, while theDev indexes the
        ' shared Devices table to get the unique id.
        iDevId = ListaDevice.SelectedRows(0).Index
        Dim theDev As Integer = ListaDevice.Rows(iDevId).Cells("DeviceIndexColumn").Value
        Dim multiDevIDstr As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, iDevId)

        ' Saves both the device path, with the multi-device id when needed, and the device's
        ' unique id, under the same key pair that carica_settaggi_learn reads.
        If ConfigLocations.CountRows(ListaDevice) > 0 And ListaDevice.SelectedRows.Count > 0 Then
            ConfigLocations.ResetCallbackMenuBack(campochiaveTestoMaschera, "Device", multiDevIDstr, _
                                                StartupModule.SharedData.GetIdUnicoDaRiga(theDev))
        End If
    End Sub
#End Region

#Region "carica_settaggi_learn"
    ''' <summary>
    ''' Restores the grid selection saved by salva_settaggi_learn under the same key and "Device".
    ''' Load2 calls it after the grid is built and before the selection handler is attached.
    ''' </summary>
    Public Sub carica_settaggi_learn()

        ' Seleziona il device dell'ultima visita
        ProgrammingConstants.SelectDeviceRow(Me.ListaDevice, campochiaveTestoMaschera, "Device")
    End Sub
#End Region

#Region "Reset_Learn"

    ''' <summary>
    ''' Sends a reset request to the selected leaf device. campochiave is a memory-map column name
    ''' of the form "XA_..Address", and its value in the row chosen by ListaDestTab gives the target
    ''' address. The general reset writes a fixed code and checks the returned bytes against
    ''' AnswerToLearnReset. Every other key writes a numbered code, expects that code plus 128 back,
    ''' and then writes 0. Nothing is sent for a parent device or when the map fails to load.
    ''' </summary>
    Public Sub reset_Learn(ByVal campochiave As String)

        Dim blnP As Boolean
        Dim AddressDellaRispostaDaConfrontare As UInt64
        Dim AddressDiInvioLearn As UInt32
        Dim IsDevListConfirmedIfRequested As Boolean
        Dim StatoLettura As Integer

        Dim MymultiDevIDx As String = ""

        ' Holds the address and size of the learn variable for this call; it is prepared with
        ' DbMisBasePuro_set before the address is resolved through it.
        Dim obj As New CtrlWinClass

        Dim sAnswerToLearnReset As String
        Dim OK_stringa As Boolean
        Dim index As Integer

        Dim indice As Integer = ListaDevice.SelectedRows(0).Index

        ' Controlla se il device selezionato è unico... altrimenti il learn Reset non è ammesso
        Dim theDev As Integer = ListaDevice.Rows(indice).Cells("DeviceIndexColumn").Value

        ' Same single-device test as DisabilitaOggettiNonUtilizzabili: a ChildrenCount above zero
        ' means a parent, and the method then does nothing.
        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(theDev)("ChildrenCount")) <= 0 Then

            Dim multiDevIDx As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)
            Dim NuovoDataset As New DataSet

            ' Dati Mappa: carica XML da file
            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, NuovoDataset, _
                                                multiDevIDx, blnP, 0, False, False, 0, 0, True, IsDevListConfirmedIfRequested, False, False) Then

                ' MymultiDevIDx, passed here, is the device id used for every CAN access below.
                DevicePropertyLoader.LoadDeviceProperties(NuovoDataset, IsDevListConfirmedIfRequested, multiDevIDx, MymultiDevIDx)

                ' Expected answer for the general reset, read from the first TabCan row; it is
                ' compared byte by byte with the reply further down.
                sAnswerToLearnReset = CStr(NuovoDataset.Tables("TabCan").Rows(0)("AnswerToLearnReset"))

                ' acquisisco la corrispondente revisione di versione del programma
                Dim VersProg As String
                VersProg = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).CpVersion

                ' Reperisco le righe delle variabili Learn
                Dim rows2() As System.Data.DataRow = NuovoDataset.Tables("MemoryMap").Select("LearnEnable = true")

                ' Mi assicuro che posso fare dei test sulle righe restituite
                If rows2.Length > 0 Then

                    ' Only the first learn row decides whether the key has an address at all, as
                    ' in CaricaTipiDiResetLearnDisponibili.
                    Dim CampoVuoto As Boolean = (CStr(rows2(0)(campochiave)) = "")

                    ' Se il campo del Learn carburante non è definito si usa il reset generale
                    If ListaDestTab.SelectedIndex < rows2.Length AndAlso (Not CampoVuoto OrElse campochiave = "XA_ResetFuelLearnAddress") Then

                        ' Riga della Combo Tab in cui recupero la Tab su cui scrivere
                        Dim ActualRow2 As System.Data.DataRow = rows2(ListaDestTab.SelectedIndex)

                        ' CampoVuoto can only be True here for the fuel key, because the condition
                        ' above lets an empty field through only for that key. The general reset
                        ' address then takes its place. Example: with the fuel field empty, the
                        ' request goes through the general reset path with its fixed code.
                        If CampoVuoto Then
                            campochiave = "XA_ResetAddress"
                        End If

                        ' Reperisco l'indirizzo della variabile da testare
                        obj.DbMisBasePuro_set(MymultiDevIDx)

                        ' Converts the text address in the chosen row into an absolute address for
                        ' the current device mode, sized by the variable's designed size. IsOK on
                        ' the result reports whether the address could be resolved.
                        obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode) = _
                            StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormController._isDeviceMode, MymultiDevIDx, "", "", CStr(ActualRow2(campochiave)), _
                                                                  obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode))

                        ' When the address cannot be resolved, the learn-reset communication error
                        ' is shown and nothing is written.
                        If Not obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).IsOK Then
                            ' ERRORE
                            StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(MymultiDevIDx, DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_LearnReset_Address", StartupModule.LanguageCode, Nothing), False)
                        Else

                            ' Reperisco la domanda da impostare sull'interfaccia CAN
                            Select Case campochiave
                                ' The general reset writes the fixed code &H5352 to the resolved
                                ' address and is later judged by the byte comparison, not by code
                                ' plus 128.
                                Case "XA_ResetAddress"
                                    ' Scrivo la richiesta sulle interfacce CAN presenti
                                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                              &H5352&, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                              )

                                Case "XA_ResetFuelLearnAddress"
                                    ' Fuel codes start at 3 and step with the selected tab. Tab "
                                    ' 1" (index 0) sends 3; tab " 2" sends 4, and the reply must
                                    ' then be 132.
                                    AddressDiInvioLearn = 3 + ListaDestTab.SelectedIndex

                                    ' Scrivo la richiesta sulle interfacce CAN presenti
                                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                              AddressDiInvioLearn, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                              )

                                Case "XA_ResetBoostLearnAddress"
                                    ' Boost codes start at 6: tab index 0 sends 6 and expects 134
                                    ' back.
                                    AddressDiInvioLearn = 6 + ListaDestTab.SelectedIndex

                                    ' Scrivo la richiesta sulle interfacce CAN presenti
                                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                              AddressDiInvioLearn, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                              )

                                Case "XA_ResetKnockLearnAddress"
                                    ' Knock codes start at 9: tab index 0 sends 9 and expects 137
                                    ' back.
                                    AddressDiInvioLearn = 9 + ListaDestTab.SelectedIndex

                                    ' Scrivo la richiesta sulle interfacce CAN presenti
                                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                              AddressDiInvioLearn, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                              )
                            End Select

                            ' Gives the controller 150 ms to handle the request before its state
                            ' is read back.
                            TimeModule.msPause(150)

                            ' Richiedo lo stato alla macchina
                            Dim rispostaLearn() As Byte = {}

                            ' Reads the same address back. The reply is then judged from
                            ' AddressDellaRispostaDaConfrontare or from the bytes in
                            ' rispostaLearn, both passed to this call.
                            StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormController._isDeviceMode, MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StatoLettura, AddressDellaRispostaDaConfrontare, rispostaLearn)

                            Select Case campochiave
                                Case "XA_ResetAddress"
                                    ' Reset effettuato correttamente se la risposta coincide con quella attesa
                                    OK_stringa = True

                                    ' Compares the expected answer in reverse order. For a
                                    ' three-character answer, character 1 is matched with byte 3,
                                    ' character 2 with byte 2 and character 3 with byte 1, so byte
                                    ' 0 is never checked. The first mismatch ends the loop; an
                                    ' empty expected answer leaves OK_stringa True.
                                    For index = 1 To Len(sAnswerToLearnReset)
                                        If rispostaLearn(Len(sAnswerToLearnReset) - index + 1) <> Asc(Mid(sAnswerToLearnReset, index, 1)) Then
                                            OK_stringa = False
                                            Exit For
                                        End If
                                    Next

                                    ' Message 26 follows a matching reply and 27 any other; the
                                    ' numbered resets use the same pair.
                                    If OK_stringa Then
                                        Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 26, Nothing)
                                    Else
                                        Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 27, Nothing)
                                    End If

                                ' Every key other than the general reset ends here: the reply must
                                ' equal the sent code plus 128, and the request is then cleared
                                ' with 0.
                                Case Else
                                    Dim sParams As String() = {}

                                    ' With more than one tab, the tab number is passed to the
                                    ' message: index 1 gives " ( 2)", including Str's leading
                                    ' space.
                                    If ListaDestTab.Items.Count > 1 Then
                                        ReDim sParams(0)
                                        sParams(0) = " (" & Str(ListaDestTab.SelectedIndex + 1) & ")"
                                    End If

                                    ' La risposta attesa è la richiesta + &H80
                                    If AddressDellaRispostaDaConfrontare = AddressDiInvioLearn + 128 Then
                                        Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 26, sParams)
                                    Else
                                        Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 27, sParams)
                                    End If

                                    ' Azzero la richiesta
                                    AddressDiInvioLearn = 0

                                    ' Writes 0 to the same address to clear the numbered request,
                                    ' whatever the result was.
                                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                      AddressDiInvioLearn, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                      )
                            End Select
                        End If
                    End If
                End If
            End If

            ' Disposed only on the leaf-device path, the only path on which it was created.
            NuovoDataset.Dispose()
        End If
    End Sub
#End Region

#Region "ok_apprendimento_minimo"
    ''' <summary>
    ''' Learns the minimum of the position named by campochiave, a full "XA_..Address" column taken
    ''' from sCampoDB_ReadParam. The address comes from the first learn row, and the request code
    ''' depends on the position. The reply must equal the code plus 128, and the request is then
    ''' cleared with 0. A matching reply enables both the min and max controls; a mismatch leaves
    ''' them as they were.
    ''' </summary>
    Public Sub ok_apprendimento_minimo(ByVal campochiave As String)

        Dim recommand As UInt16
        Dim blnP As Boolean
        Dim IsDevListConfirmedIfRequested As Boolean
        Dim AddressDellaRispostaDaConfrontare As UInt64
        Dim StatoLettura As Integer

        Dim MymultiDevIDx As String = ""

        Dim obj As New CtrlWinClass

        Dim blnMin As Boolean

        Dim indice As Integer = ListaDevice.SelectedRows(0).Index

        ' Controlla se il device selezionato è unico... altrimenti il learn non è ammesso
        Dim theDev As Integer = ListaDevice.Rows(indice).Cells("DeviceIndexColumn").Value

        ' Parent devices are skipped, as in reset_Learn.
        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(theDev)("ChildrenCount")) <= 0 Then

            Dim multiDevIDx As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)
            Dim NuovoDataset As New DataSet

            ' Dati Mappa: carica XML da file
            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, NuovoDataset, _
                                                multiDevIDx, blnP, 0, False, False, 0, 0, True, IsDevListConfirmedIfRequested, False, False) Then

                DevicePropertyLoader.LoadDeviceProperties(NuovoDataset, IsDevListConfirmedIfRequested, multiDevIDx, MymultiDevIDx)

                ' acquisisco la corrispondente revisione di versione del programma
                Dim VersProg As String
                VersProg = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).CpVersion

                Dim tb As System.Data.DataTable
                tb = NuovoDataset.Tables("MemoryMap")

                ' Reperisco le righe delle variabili Learn
                Dim rows() As System.Data.DataRow = tb.Select("LearnEnable=True")

                ' The column must exist and hold an address in the first learn row; otherwise
                ' nothing is sent and no message appears. AndAlso keeps the value from being read
                ' when the column is missing.
                If tb.Columns.Contains(campochiave) AndAlso CStr(rows(0)(campochiave)) <> "" Then ' se la colonna è prevista

                    obj.DbMisBasePuro_set(MymultiDevIDx)

                    obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode) = _
                        StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormController._isDeviceMode, MymultiDevIDx, "", "", CStr(rows(0)(campochiave)), _
                                                              obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode))

                    ' When the address cannot be resolved, the min-learn communication error is
                    ' shown and nothing is written.
                    If Not obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).IsOK Then
                        ' ERRORE
                        StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(MymultiDevIDx, DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_MinLearn_Address", StartupModule.LanguageCode, Nothing), False)
                    Else

                        ' Reperisco la domanda da impostare sull'interfaccia CAN
                        Select Case campochiave
                            ' Minimum codes are 1 for throttle, 20 for exhaust valve and 22 for
                            ' power chamber; any other key keeps recommand at its default of 0.
                            Case "XA_ThrottlePositionLearnAddress"
                                recommand = 1
                            Case "XA_ExhaustValvePositionAddress"
                                recommand = 20
                            Case "XA_PowerChamberPositionAddress"
                                recommand = 22
                        End Select

                        ' Scrivo la richiesta sulle interfacce CAN presenti
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                recommand, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                 )

                        ' Waits 100 ms, less than the 150 ms used for resets, before reading the
                        ' state.
                        TimeModule.msPause(100)

                        ' Richiedo lo stato alla macchina
                        Dim rispostaLearn() As Byte = {}

                        StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormController._isDeviceMode, MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                            obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StatoLettura, AddressDellaRispostaDaConfrontare, rispostaLearn)

                        ' La risposta attesa è la richiesta + &H80
                        If AddressDellaRispostaDaConfrontare = recommand + 128 Then
                            ' Example: throttle sends 1, so a reply of 129 counts as success and
                            ' shows message 65; any other reply shows 66.
                            blnMin = True

                            Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 65, Nothing)
                        Else
                            blnMin = False

                            Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 66, Nothing)
                        End If

                        ' Azzero la richiesta
                        recommand = 0
                        ' The request is cleared with 0 on success and on failure alike.
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                  recommand, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                  )

                        ' Se la risposta è corretta abilito i tasti
                        If blnMin Then
                            ' A successful minimum enables both directions, not only the min
                            ' controls.
                            MinLabel_1.Enabled = True
                            MinSetAndConfirm.Enabled = True
                            MinCommand.Enabled = True

                            MaxLabel_2.Enabled = True
                            MaxSetAndConfirm.Enabled = True
                            MaxCommand.Enabled = True
                        End If

                    End If
                End If
            End If

            ' Disposed only on the leaf-device path, the only path on which it was created.
            NuovoDataset.Dispose()
        End If
    End Sub
#End Region

#Region "ok_apprendimento_massimo"
    ''' <summary>
    ''' Same sequence as ok_apprendimento_minimo but for the maximum: it uses different codes,
    ''' messages 67 and 68, and the max-learn communication error text.
    ''' </summary>
    Public Sub ok_apprendimento_massimo(ByVal campochiave As String)

        Dim AddressDellaRispostaDaConfrontare As UInt64   ' sarà Response=Request+&H80
        Dim blnP As Boolean
        Dim Recommand As UInt16
        Dim IsDevListConfirmedIfRequested As Boolean
        Dim StatoLettura As Integer

        Dim MymultiDevIDx As String = ""

        Dim obj As New CtrlWinClass

        Dim blnMax As Boolean

        Dim indice As Integer = ListaDevice.SelectedRows(0).Index

        ' Controlla se il device selezionato è unico... altrimenti il learn non è ammesso
        Dim theDev As Integer = ListaDevice.Rows(indice).Cells("DeviceIndexColumn").Value

        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(theDev)("ChildrenCount")) <= 0 Then

            Dim multiDevIDx As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)
            Dim NuovoDataset As New DataSet

            ' Dati Mappa: carica XML da file
            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, NuovoDataset, _
                                                multiDevIDx, blnP, 0, False, False, 0, 0, True, IsDevListConfirmedIfRequested, False, False) Then

                DevicePropertyLoader.LoadDeviceProperties(NuovoDataset, IsDevListConfirmedIfRequested, multiDevIDx, MymultiDevIDx)

                ' acquisisco la corrispondente revisione di versione del programma
                Dim VersProg As String
                VersProg = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).CpVersion

                Dim tb As System.Data.DataTable
                Dim rows() As System.Data.DataRow

                tb = NuovoDataset.Tables("MemoryMap")

                ' Reperisco le righe delle variabili Learn
                rows = tb.Select("LearnEnable=True")

                ' The first learn row supplies the address; a missing column or an empty value
                ' ends the method without any message.
                If tb.Columns.Contains(campochiave) AndAlso CStr(rows(0)(campochiave)) <> "" Then ' trovo la colonna corrispondente

                    obj.DbMisBasePuro_set(MymultiDevIDx)

                    obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode) = _
                        StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MainFormController._isDeviceMode, MymultiDevIDx, "", "", CStr(rows(0)(campochiave)), _
                                                              obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode))

                    If Not obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).IsOK Then
                        ' ERRORE
                        StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(MymultiDevIDx, DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_MaxLearn_Address", StartupModule.LanguageCode, Nothing), False)
                    Else

                        ' Reperisco la domanda da impostare sull'interfaccia CAN
                        Select Case campochiave
                            ' Maximum codes are the minimum codes plus 1: 2 for throttle, 21 for
                            ' exhaust valve and 23 for power chamber. Any other key sends 0.
                            Case "XA_ThrottlePositionLearnAddress"
                                Recommand = 2
                            Case "XA_ExhaustValvePositionAddress"
                                Recommand = 21
                            Case "XA_PowerChamberPositionAddress"
                                Recommand = 23
                        End Select

                        ' Scrivo la richiesta sulle interfacce CAN presenti
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                Recommand, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                 )

                        TimeModule.msPause(100)

                        ' Richiedo lo stato alla macchina
                        Dim rispostaLearn() As Byte = {}

                        StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormController._isDeviceMode, MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                            obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StatoLettura, AddressDellaRispostaDaConfrontare, rispostaLearn)

                        ' Example: exhaust valve sends 21, so only a reply of 149 shows message
                        ' 67; any other reply shows 68.
                        If AddressDellaRispostaDaConfrontare = Recommand + 128 Then

                            blnMax = True

                            Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 67, Nothing)

                        Else

                            blnMax = False

                            Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 68, Nothing)

                        End If

                        ' Azzero la richiesta
                        Recommand = 0
                        ' Cleared with 0 whatever the result.
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(MymultiDevIDx, obj.VarAddressAndSize.VarSource.FullAddressProperty(MainFormController._isDeviceMode).ReadOnlyAddressValue, _
                                                                  Recommand, obj.VarAddressAndSize.VarSource.VariableDesignedSize(MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(MymultiDevIDx).LSBMSB _
                                                                  )

                        ' Se la risposta è corretta abilito i tasti
                        If blnMax Then
                            ' As for the minimum, a success enables both directions.
                            MinLabel_1.Enabled = True
                            MinSetAndConfirm.Enabled = True
                            MinCommand.Enabled = True

                            MaxLabel_2.Enabled = True
                            MaxSetAndConfirm.Enabled = True
                            MaxCommand.Enabled = True
                        End If

                    End If
                End If
            End If

            NuovoDataset.Dispose()
        End If
    End Sub
#End Region

#Region "Aggiorna_lista_dir_Learn"
    ''' <summary>
    ''' Rebuilds the device grid for this form, keeping it disabled while it is rebuilt. Leaf
    ''' devices stay only when their Learn flag in the shared Devices table is True, while parent
    ''' rows always stay visible. Hidden rows are then removed from the grid.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_DIR_learn()

        ' Avvio la costruzione delle liste
        ListaDevice.Enabled = False

        ' Fills ListaDevice from the shared device data, with column titles taken from the Common
        ' texts in the current language.
        StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, _
                                                        MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, _
                                                            0, DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), _
                                                                DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), New String() {"Learn"}, _
                                                                    New Object() {False}, False, Nothing)

        ' Imposto la visibilità delle righe in base alla configurazione dei device

        For k As Integer = 0 To ListaDevice.Rows.Count - 1

            ' Maps the grid row to the shared Devices table, as in
            ' DisabilitaOggettiNonUtilizzabili.
            Dim myTheDev As Integer = ListaDevice.Rows(k).Cells("DeviceIndexColumn").Value
            Dim ChildCount As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(myTheDev)("ChildrenCount"))

            ' A count of zero or below marks a leaf device, matching the <= 0 test used elsewhere.
            If ChildCount = 0 Or ChildCount < 0 Then
                ListaDevice.Rows(k).Visible = CBool(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(myTheDev)("Learn"))
            Else
                ListaDevice.Rows(k).Visible = True ' Il relativo device deve essere visibile se ha dei figli...
            End If

        Next

        ' rimuovo le righe invisibili
        StartupModule.SharedData.EliminaNodiRigheInvisibili(ListaDevice)
        ' Called after rows are removed, so it works on the reduced row count.
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' Evidenzio la linea corrente
        If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
            ' FirstDisplayedScrollingRowIndex is -1 when no row is shown, so an empty grid gets no
            ' current cell.
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells("ValueColumn")
        End If

        ListaDevice.Enabled = True
    End Sub
#End Region

#Region "Reset1_Click"
    ''' <summary>
    ''' Starts the selected reset. The server connection and the device import must both succeed,
    ''' and then the dongle is checked. Without a valid dongle, an authorization message appears
    ''' only when an interface is connected or the device uses Ethernet. With a valid dongle, the
    ''' form is disabled while reset_Learn runs.
    ''' </summary>
    Private Sub Reset1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMD1.Click

        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub

        ' Dispongo sicuramente di un device connesso e selezionato
        If DeviceHelpers.ImportSelectedDevice(ListaDevice, False) = True Then

            ' Refreshes DongleValid, which the next line reads.
            CommandFlags.CheckDongle(True)

            If Not CommandFlags.DongleValid Then

                ' Or evaluates both sides. Without a connected interface or an Ethernet device, an
                ' invalid dongle ends the click with no message.
                If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or _
                    MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then

                    Dim myArr(0) As String

                    myArr(0) = "Learn"

                    DeviceGridHelper.ShowAuthorizationFailureMessage(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, myArr)

                End If

            Else

                ' Disabling the whole form blocks further clicks while the CAN exchange and its
                ' pause run; BusyIndicator is given MyTimer between Start and Stop.
                Me.Enabled = False

                BusyIndicator.Start(MyTimer)
                ' The ID from sCampoDB_Reset at the combo's index becomes a column name:
                ' "ResetKnockLearn" gives "XA_ResetKnockLearnAddress".
                reset_Learn("XA_" & sCampoDB_Reset(TipoDiReset.SelectedIndex) & "Address")

                BusyIndicator.Stop(MyTimer)

                Me.Enabled = True

            End If
        End If

    End Sub

#End Region

#Region "MinCommand_Click"
    ''' <summary>
    ''' Same connection, import and dongle checks as Reset1_Click, followed by
    ''' ok_apprendimento_minimo for the chosen position.
    ''' </summary>
    Private Sub MinCommand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MinCommand.Click

        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub

        ' Dispongo sicuramente di un device connesso e selezionato
        If DeviceHelpers.ImportSelectedDevice(ListaDevice, False) = True Then

            CommandFlags.CheckDongle(True)

            If Not CommandFlags.DongleValid Then

                If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or _
                    MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then

                    Dim myArr(0) As String

                    myArr(0) = "Learn"

                    DeviceGridHelper.ShowAuthorizationFailureMessage(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, myArr)

                End If

            Else

                Me.Enabled = False
                BusyIndicator.Start(MyTimer)

                ' sCampoDB_ReadParam already holds the full column name, so no prefix or suffix is
                ' added here.
                ok_apprendimento_minimo(sCampoDB_ReadParam(TipoDiRegolazione.SelectedIndex))

                BusyIndicator.Stop(MyTimer)

                Me.Enabled = True
            End If
        End If
    End Sub
#End Region

#Region "MaxCommand_Click"
    ''' <summary>
    ''' Same connection, import and dongle checks as Reset1_Click, followed by
    ''' ok_apprendimento_massimo for the chosen position.
    ''' </summary>
    Private Sub MaxCommand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MaxCommand.Click

        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub

        ' Dispongo sicuramente di un device connesso e selezionato
        If DeviceHelpers.ImportSelectedDevice(ListaDevice, False) = True Then

            CommandFlags.CheckDongle(True)

            If Not CommandFlags.DongleValid Then

                If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or _
                    MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then

                    Dim myArr(0) As String

                    myArr(0) = "Learn"

                    DeviceGridHelper.ShowAuthorizationFailureMessage(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, myArr)

                End If

            Else

                Me.Enabled = False
                BusyIndicator.Start(MyTimer)

                ' Same parallel-array lookup as MinCommand_Click, here for the maximum.
                ok_apprendimento_massimo(sCampoDB_ReadParam(TipoDiRegolazione.SelectedIndex))

                BusyIndicator.Stop(MyTimer)
                Me.Enabled = True

            End If
        End If
    End Sub
#End Region

#Region "MyTimer_Tick"
    ''' <summary>
    ''' Periodic work while the form is open: an F5 check when CheckDev returns False, an adjustment
    ''' of the timer interval, and the visibility of the first Info status item.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyTimer.Tick

        If CommonModuleAC.CheckDev() = False Then
            ' GetAsyncKeyState returns a nonzero value when F5 is down or was pressed since the
            ' last query; either case sets FlagSeven.
            If MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then   ' richiede il tasto F5 premuto
                CommonModuleAC.SuperDebugPrint("F5 premuto")
                MainMenuNotifier.FlagSeven = True
            End If
        End If

        ' The interval can change on any tick, as decided by AdjustTimerInterval.
        StartupModule.AdjustTimerInterval(MyTimer)

        If Info.Items.Count > 0 Then

            ' All three conditions must hold: a selected leaf device, consistency checking set to
            ' 1, and StatusFlagOne False. And and Not evaluate every operand.
            If (blnDisabilitaReset And _
                    StartupModule.ConsistencyCheckEnabled = 1) And Not MainMenuNotifier.StatusFlagOne Then

                ' Any exception raised while changing the item's visibility is ignored.
                Try
                    Info.Items(0).Visible = True
                Catch
                End Try

                ' The status bar is refreshed only on the path where the item is visible.
                MainFormController.UpdateDeviceStatusBar(Info, StartupModule.CurrentDeviceId)

            Else
                Try
                    Info.Items(0).Visible = False
                Catch
                End Try
            End If

        End If

    End Sub
#End Region

#Region "New"
    ''' <summary>
    ''' Designer setup runs first; the row template height is then taken from
    ''' StartupModule.WriteRetryCount, before Load2 adds any rows.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount

    End Sub

#End Region

    Private Sub ListaDevice_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        ' Passes the mouse event on, so the helper receives the button and position.
        DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)

    End Sub

    Private Sub Info_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles Info.ItemClicked
        ' Only items that carry a tooltip start the confirm-and-scan; all others are ignored.
        If e.ClickedItem.ToolTipText <> "" Then
            MainFormController.ConfirmAndScanDevices(e.ClickedItem)
        End If
    End Sub

    Private Sub ListaDevice_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub
End Class
End Namespace
