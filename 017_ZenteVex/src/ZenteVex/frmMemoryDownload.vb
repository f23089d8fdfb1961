' Lists the devices that have memory download addresses in a tree grid, shows the download address
' types of the selected leaf device, and starts a memory download of the chosen type. Load2 sets
' the caller menu key, fills the grid through ImpostaFrmMemoryDownLoad, restores the earlier
' selected row and starts the timer. Selection changes then flow through
' AggiornaSettaggiDeviceFrmMemoryDownLoad into AggiornaSettaggiTipiFrmMemoryDownLoad, which fills
' Tipi. The download button reads the selected row and the Tipi index through
' RicavoImpostazioniDeviceDaDatabase and passes the values to DownloadManager. The grid's Enabled
' state works as a guard: code that changes the selection disables the grid first, so
' SelectionChanged does not run again in the middle of that change.
Imports DorroLio.EvmeLor
Imports DorroLio.EFIDbModule
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports PriteVia
Imports MessageTexts
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports JalriRia
Imports DeviceSelection
Imports DeviceAccess
Imports DongleStartup
Imports ControlHelper
Imports ConnectionServices
Imports App.Notifications

Namespace ZenteVex
Public Class frmMemoryDownload
    Delegate Sub CloseMeEventHandler()
    Public Event CloseMe As CloseMeEventHandler
    ''' <summary>
    ''' Menu key produced by Trasforma_CallerName; ClearSettings, SelectDeviceRow and
    ''' ResetCallbackMenuBack all use it to store and restore this form's selected device row.
    ''' </summary>
    Private Caller_Id_menu As String
    ''' <summary>
    ''' Set by AggiornaSettaggiTipiFrmMemoryDownLoad when the selected device has no children. The
    ''' timer reads it to decide whether the first Info item is shown.
    ''' </summary>
    Private IsLeaf As Boolean
    'RICHIAMATA DIRETTAMENTE 
    Public Sub Load2(ByVal id_menu As String)
        ' Must be set before ImpostaFrmMemoryDownLoad, because that method restores the saved row
        ' through SelectDeviceRow using this key.
        Caller_Id_menu = Trasforma_CallerName(id_menu)

        ImpostaFrmMemoryDownLoad()
        Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Name, False)
        'aggiorno Titolo MDI
        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        ' The timer starts only after the grid and the language texts are ready, because each tick
        ' updates the Info status strip.
        MyTimer.Enabled = True
    End Sub
    'FUNZIONE CHE CHIUDE IL FORM
    Public Sub ChiusuraControllo()
        ' Turns off the MDI file watcher events and clears the stored device settings for this
        ' menu before the new selection is saved below.
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False
        ProgrammingConstants.ClearSettings(Caller_Id_menu, "Device")

        Dim ActRow As Integer
        Dim DaRiga As Integer
        Dim strFileDaRiga As String = ""
        ' With no selected row, DaRiga stays 0 and strFileDaRiga stays empty. The condition below
        ' also requires a selection, so those defaults are never stored.
        If ListaDevice.SelectedRows.Count > 0 Then
            ActRow = ListaDevice.SelectedRows(0).Index
            DaRiga = ListaDevice.Rows(ActRow).Cells("DeviceIndexColumn").Value
            strFileDaRiga = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ActRow)
        End If
        'VEDO A QUALE RIGA è APPLICATO IL COMANDO 
        If ApplicationContext.ConfigLocations.CountRows(ListaDevice) > 0 And ListaDevice.SelectedRows.Count > 0 Then
            ' Stores the file path and the unique id of the selected row under this menu key, so
            ' the next opening can select the same device again.
            ApplicationContext.ConfigLocations.ResetCallbackMenuBack(Caller_Id_menu, "Device", strFileDaRiga, StartupModule.SharedData.GetIdUnicoDaRiga(DaRiga))
        End If
        ' Disabling the grid makes ListaDevice_SelectionChanged ignore any selection changes that
        ' happen while the form closes.
        ListaDevice.Enabled = False
        MyTimer.Enabled = False
        ' Hands timing back to the MDI main timer after this form's own timer is stopped.
        If Not AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled Then AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        RaiseEvent CloseMe()
    End Sub

    ''' <summary>
    ''' Returns the selected index of the list. When nothing is selected and the list has items, it
    ''' selects the first item as a side effect and returns 0. An empty list returns -1.
    ''' </summary>
    Public Function GetIndiceListaSelezionato(ByRef Lista As ListBox) As Integer
        Dim indice As Integer = 0
        indice = Lista.SelectedIndex
        If (indice = -1) AndAlso (Lista.Items.Count > 0) Then
            Lista.SelectedIndex = 0
            indice = 0
        End If

        Return indice
    End Function
    ' AggiornaSettaggiDeviceFrmMemoryDownLoad
    Public Sub AggiornaSettaggiDeviceFrmMemoryDownLoad()
        Dim DaRiga As Integer
        ' The grid is disabled while rows are selected and deselected here, so SelectionChanged
        ' does not call this method again. It is enabled again only when a row ends up selected.
        ListaDevice.Enabled = False
        ''PER EVIDENZIARE IL RECORD DEL SELECTED DEVICE
        'evidenzio la riga in cui mi trovo 
        ProgrammingConstants.ClearSettings(Caller_Id_menu, "Device")
        'evidenzio la riga in cui mi trovo 
        Dim SelectedRow As DataGridViewRow
        Dim ActRow As Integer
        If ListaDevice.SelectedRows.Count <> 0 Then
            If ListaDevice.SelectedRows(0).Index >= 0 Then
                ListaDevice.SelectedRows(0).Selected = True
            End If
            ActRow = ListaDevice.SelectedRows(0).Index
        Else
            ' With no selection, the first row in the visible scroll area is made current. Setting
            ' CurrentCell selects that row, and it becomes ActRow.
            If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells(ListaDevice.FirstDisplayedScrollingColumnIndex)
                ListaDevice.SelectedRows(0).Selected = True
                ActRow = ListaDevice.SelectedRows(0).Index
            End If
        End If


        ' Deselects every selected row except ActRow. For example, with rows 2 and 5 selected and
        ' ActRow 2, only row 5 is cleared.
        If ListaDevice.SelectedRows.Count <> 0 Then
            For Each SelectedRow In ListaDevice.SelectedRows
                DaRiga = SelectedRow.Index
                If DaRiga <> ActRow Then
                    ListaDevice.Rows(DaRiga).Selected = False
                End If
            Next SelectedRow
            'aggiornamento della lista dei tipi e dei comandi selezionabili
            AggiornaSettaggiTipiFrmMemoryDownLoad(ActRow)

            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

            ListaDevice.Enabled = True
        End If

    End Sub
    '
    'RIEMPIE LA LISTA Tipi CON LA LISTA DEI DEVICE CUI SONO ASSOCIATI 
    Public Sub AggiornaSettaggiTipiFrmMemoryDownLoad(ByVal IndListControl As Integer)
        Dim visible_status As Boolean
        Dim ii As Integer
        Dim ds As DataSet

        ' The button stays disabled while the list is rebuilt, so a click cannot use an outdated
        ' Tipi selection.
        DownloadCommand.Enabled = False
        Dim DeviceKey As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, IndListControl)
        ' The position in the Devices table is found from the device file key, not from the grid's
        ' DeviceIndexColumn cell.
        Dim indexDevice As Integer = StartupModule.SharedData.GetDevice_Index(DeviceKey)
        Tipi.Items.Clear()
        Dim ChildCount As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(indexDevice).Item("ChildrenCount"))

        ' A ChildrenCount of zero or less marks a leaf device. Only leaf devices have their own
        ' download addresses; a parent node leaves Tipi empty and the button disabled.
        IsLeaf = (ChildCount <= 0)
        If (IsLeaf = True) Then

            'settaggi sul TIPO DOWNLOAD ADDRESSESê
            'possiedi degli indirizzi sui quali posso fare memoryDownload.....
            ds = New DataSet
            Dim bool_for_get_last_applied_filter_in_blob As Boolean

            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                                                               StartupModule.RemoteDeviceManager, _
                                                               StartupModule.DeviceAlterMode, _
                                                               ds, _
                                                               DeviceKey, _
                                                               visible_status, _
                                                               0, _
                                                               False, _
                                                               False, _
                                                               0, _
                                                               0, _
                                                               True, _
                                                               bool_for_get_last_applied_filter_in_blob, _
                                                               False, _
                                                               False) Then

                Dim DeviceKeyDesc As String = ""   'inizializzo la variabile prima di usarla come parametro out 
                ' DeviceKeyDesc receives the output of LoadDeviceProperties; that value is not
                ' used further in this method.
                DevicePropertyLoader.LoadDeviceProperties(ds, bool_for_get_last_applied_filter_in_blob, DeviceKey, DeviceKeyDesc)

                If (ds.Tables.Contains("TabDownloadAddresses")) Then
                    Dim ds_dt As DataTable = ds.Tables("TabDownloadAddresses")

                    Dim iileng = ds_dt.Rows.Count
                    If (iileng > 0) Then
                        For ii = 0 To iileng - 1
                            Tipi.Items.Add(ds_dt.Rows(ii)("Description"))
                        Next ii
                        ' Selecting the first type means RicavoImpostazioniDeviceDaDatabase finds
                        ' a valid index without the user picking one.
                        Tipi.SelectedIndex = 0
                    End If

                End If

            End If
            ' If reading the XML fails or the table is missing, Tipi stays empty and the
            ' expression below disables the button.
            ds.Dispose()

            DownloadCommand.Enabled = (Tipi.Items.Count > 0)
        Else

            DownloadCommand.Enabled = False

        End If

    End Sub


    ''' <summary>
    ''' Reads the download settings for the selected grid row and the selected Tipi entry, and
    ''' returns them through the ByRef parameters. It needs at least one selected row. For a parent
    ''' device, or when the XML read fails, the parameters keep the values the caller passed in.
    ''' </summary>
    Public Sub RicavoImpostazioniDeviceDaDatabase(ByRef CpVersion As Integer, _
                                                  ByRef DeviceKey As String, _
                                                  ByRef Indirizzo_assoluto As AddressS, _
                                                  ByRef LenT As Long, _
                                                  ByRef ComparisonFlag As Boolean,
                                                  ByRef EsisteCampoASCII As Boolean, _
                                                 ByRef NomeDiDefault As String,
                                                 ByRef bytes As Integer, _
                                                  ByRef MaxDownloadBuffer As Integer, _
                                                  ByRef LowSpeed As Boolean)
        Dim ActRow As Integer
        ActRow = ListaDevice.SelectedRows(0).Index
        Dim Id_unico_della_riga As String = ListaDevice.Rows(ActRow).Cells("ValueColumn").Value
        Dim DaRiga As Integer = ListaDevice.Rows(ActRow).Cells("DeviceIndexColumn").Value
        Dim filetoread As String

        Dim bool_for_get_last_applied_filter_in_blob As Boolean
        Dim visible_status As Boolean

        ' Here the Devices row comes straight from the DeviceIndexColumn cell, while
        ' AggiornaSettaggiTipiFrmMemoryDownLoad looks it up from the file key.
        Dim ChildCount As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DaRiga).Item("ChildrenCount"))
        If (ChildCount <= 0) Then
            filetoread = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ActRow)
            'device foglia 
            'settaggi sul TIPO DOWNLOAD ADDRESSESê
            'possiedi degli indirizzi sui quali posso fare memoryDownload.....
            Dim ds As New DataSet

            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                                                               StartupModule.RemoteDeviceManager, _
                                                               StartupModule.DeviceAlterMode, _
                                                               ds, _
                                                               filetoread, _
                                                               visible_status, _
                                                               0, _
                                                               False, _
                                                               False, _
                                                               0, _
                                                               0, _
                                                               True, _
                                                               bool_for_get_last_applied_filter_in_blob, _
                                                               False, _
                                                               False) Then


                Dim tbCan As DataTable = ds.Tables("TabCan")

                ' Older device files may lack this column. It is added to the open dataset and set
                ' to False on the first row, so the CBool below always finds a value.
                If Not tbCan.Columns.Contains("LowSpeedDownload") Then
                    Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(ds, "TabCan", "LowSpeedDownload", 1, 0, Nothing)
                    tbCan.Rows(0).Item("LowSpeedDownload") = False
                End If

                LowSpeed = CBool(tbCan.Rows(0).Item("LowSpeedDownload"))


                ' DeviceKey is filled here from the device file. The next lines use it to look up
                ' the device in the communication object.
                DevicePropertyLoader.LoadDeviceProperties(ds, bool_for_get_last_applied_filter_in_blob, filetoread, DeviceKey)


                CpVersion = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).CpVersion

                Dim tb As DataTable = ds.Tables("TabDownloadAddresses")
                ' The row of TabDownloadAddresses is chosen by the Tipi index. This works because
                ' both were filled in the same row order by AggiornaSettaggiTipiFrmMemoryDownLoad.
                Dim indice As Integer = GetIndiceListaSelezionato(Tipi)
                If tb.Rows.Count > indice Then
                    LenT = CLng(tb.Rows(indice)("Size"))
                    NomeDiDefault = CStr(tb.Rows(indice)("Type"))
                    Indirizzo_assoluto = New AddressS 'inizializzo senza size
                    Dim OutErrorMessage As Integer
                    Dim IndirizzoOk As Boolean = StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormController._isDeviceMode, DeviceKey, False, True).IsOK
                    ' Converts the XA_StartAddress field of the chosen row into an absolute
                    ' address for this device; any error code is written to OutErrorMessage.
                    Indirizzo_assoluto = StartupModule.ServerNodes(0).ECTCommObj.IndirizzoSToAssoluto(MainFormController._isDeviceMode, _
                                                                                       DeviceKey, _
                                                                                       "", "", _
                                                                                       tb.Rows(indice), _
                                                                                       "XA_StartAddress", _
                                                                                       OutErrorMessage)

                    ' The buffer size comes from the row when the column exists. A value of zero
                    ' or less becomes 1024 with a beep, and a missing column gives 8192.
                    If tb.Columns.Contains("MaxDownloadBuffer") Then
                        MaxDownloadBuffer = CInt(tb.Rows(indice)("MaxDownloadBuffer"))
                        If MaxDownloadBuffer <= 0 Then MaxDownloadBuffer = 1024 : Beep()
                    Else
                        MaxDownloadBuffer = 8192  'default
                    End If

                    ' The ASCII column is optional. When it is missing, bytes is 0 and
                    ' EsisteCampoASCII tells the download code that the field is absent.
                    EsisteCampoASCII = tb.Columns.Contains("ASCII")
                    If EsisteCampoASCII Then
                        bytes = CShort(tb.Rows(indice)("ASCII"))
                    Else
                        bytes = 0
                    End If
                    ComparisonFlag = CBool(tb.Rows(indice)("Comparison"))

                End If

            End If
            ds.Dispose()
        End If
    End Sub
    Private Sub DownloadCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DownloadCommand.Click
        Dim CpVersion As Integer
        Dim DeviceKey As String = ""
        Dim indirizzoS As New AddressS
        Dim Len As Long
        Dim ComparisonFlag As Boolean
        Dim EsisteCampoASCII As Boolean
        Dim KeyDescription As String = ""
        Dim bytes As Integer
        Dim MaxDownloadBuffer As Integer
        Dim LowSpeed As Boolean

        ' The download stops when the user cancels the server connection or the selected device
        ' cannot be imported.
        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub
        If Not (DeviceHelpers.ImportSelectedDevice(ListaDevice, False)) Then Exit Sub

        CommandFlags.RefreshFlagEmulation(True)

        ' While the ECU runs in emulation no download happens here: a warning is shown, and only
        ' when an interface is connected or the device is on Ethernet.
        If CommandFlags.FlagEmulationIsActivated Then
            If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then
                DeviceGridHelper.ShowAuthorizationFailureMessage(DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, {"Memory download"})
            End If
        Else
            ' The form, the MDI bar and the timer are disabled during the read and the download,
            ' so no other command or tick runs at the same time. They are enabled again at the end
            ' of this block.
            Me.Enabled = False
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = False
            MyTimer.Enabled = False
            RicavoImpostazioniDeviceDaDatabase(CpVersion, DeviceKey, indirizzoS, Len, ComparisonFlag, EsisteCampoASCII, KeyDescription, bytes, MaxDownloadBuffer, LowSpeed)
            Dim ValueConferma As MsgBoxResult = MsgBoxResult.Yes
            ' With an empty key description the user must confirm (message 83). On Yes, the name
            ' becomes a random file name without its extension, for example an "x.y" name reduced
            ' to "x".
            If KeyDescription.Trim = "" Then
                ValueConferma = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo, 83, Nothing)
                KeyDescription = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName)
            End If
            If ValueConferma = MsgBoxResult.Yes Then

                ' An empty byte array is passed; the last argument is False.
                Dim TempByte(-1) As Byte

                ' Passes the read-only value of the absolute address, not the AddressS object
                ' itself, to the download call.
                DeviceDownload.DownloadManager.SendMacroDownloadFlagEmulationAddressLenT(CpVersion, _
                                                                                       DeviceKey, _
                                                                                       indirizzoS.ReadOnlyAddressValue(), _
                                                                                       Len, _
                                                                                       ComparisonFlag, _
                                                                                       EsisteCampoASCII, _
                                                                                       KeyDescription, _
                                                                                       bytes, _
                                                                                       MaxDownloadBuffer, _
                                                                                       LowSpeed, _
                                                                                       TempByte, _
                                                                                       False)

            End If
            MyTimer.Enabled = True
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True
            Me.Enabled = True
            ' Brings this child form back to the front after the download, since dialogs may have
            ' covered it.
            Me.BringToFront()
        End If
    End Sub

    'IMPOSTO LA MASCHERA IN CUI SOLLO LISTATI I DEVICE DOWNLOADABLE 
    Public Function ImpostaFrmMemoryDownLoad() As Boolean
        Dim esiteRigheInvisibili As Boolean = False
        ListaDevice.Enabled = False

        StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, _
                                                                           StartupModule.RemoteDeviceManager, _
                                                                           StartupModule.DeviceAlterMode, _
                                                                           MainMenuNotifier.ProgrammerMessageManagerName(), _
                                                                           ListaDevice, _
                                                                           0, _
                                                                           DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), _
                                                                           DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), _
                                                                           DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), _
                                                                           {"DownloadAddresses"}, _
                                                                           {False}, _
                                                                           False, _
                                                                           Nothing)

        Dim i As Integer
        Dim DRow As Integer
        For i = 0 To ListaDevice.Rows.Count - 1
            DRow = ListaDevice.Rows(i).Cells("DeviceIndexColumn").Value

            Dim lenChild As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DRow).Item("ChildrenCount"))

            ' A leaf's visibility comes from its DownloadAddresses flag. Parent rows are always
            ' kept visible, so their visible children remain reachable in the tree.
            If ((lenChild = 0) Or (lenChild < 0)) Then
                ListaDevice.Rows(i).Visible = CBool(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DRow).Item("DownloadAddresses"))

            Else
                'il MultiDevice altrimenti non sara visibile anche se ha un figlio visibile
                ListaDevice.Rows(i).Visible = True
            End If
        Next

        'tolgo righe non visibili
        StartupModule.SharedData.EliminaNodiRigheInvisibili(ListaDevice)
        ' With no rows left the grid stays disabled and the method returns False. Otherwise the
        ' previous selection for this menu is restored before the type list is refreshed.
        If ApplicationContext.ConfigLocations.CountRows(ListaDevice) <> 0 Then
            'carico le impostazioni della vecchia dataGrid
            ProgrammingConstants.SelectDeviceRow(ListaDevice, Caller_Id_menu, "Device")
            CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
            ListaDevice.Enabled = True
            AggiornaSettaggiDeviceFrmMemoryDownLoad()
            esiteRigheInvisibili = True
        End If
        Return esiteRigheInvisibili
    End Function

    Private Sub MyTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTimer.Tick
        ' When CheckDev returns False and F5 is currently held down, the tick sets
        ' MainMenuNotifier.FlagSeven.
        If (Not CheckDev()) AndAlso (MainFormController.GetAsyncKeyState(Keys.F5) <> 0) Then
            'devo gestire il F5
            SuperDebugPrint("F5 premuto")
            'è mancato tempo per fare i test.
            'La butto li.
            'non è detto che funzioni su tutte le postazioni
            MainMenuNotifier.FlagSeven = True
        End If

        StartupModule.AdjustTimerInterval(MyTimer)

        ' The first Info item is shown and updated only for a leaf device, with
        ' ConsistencyCheckEnabled equal to 1 and StatusFlagOne not set; otherwise it is hidden.
        ' Errors while changing its visibility are ignored.
        If Info.Items.Count > 0 Then
            If IsLeaf And (StartupModule.ConsistencyCheckEnabled = 1) And (Not MainMenuNotifier.StatusFlagOne) Then
                Try : Info.Items(0).Visible = True : Catch : End Try
                MainFormController.UpdateDeviceStatusBar(Info, StartupModule.CurrentDeviceId)
            Else
                Try : Info.Items(0).Visible = False : Catch : End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pairs with ListaDevice_Collapsing: the form is enabled again and the cursor restored once
    ''' the node has collapsed.
    ''' </summary>
    Private Sub ListaDevice_CollapsedDown(ByVal sender As System.Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed

        Me.Cursor = Cursors.Default
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Blocks input and shows a wait cursor while a tree node collapses.
    ''' </summary>
    Private Sub ListaDevice_Collapsing(ByVal sender As System.Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor

    End Sub
    ''' <summary>
    ''' Runs only when the grid is enabled, so selection changes made by code that has disabled the
    ''' grid are skipped.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        If ListaDevice.Enabled Then
            AggiornaSettaggiDeviceFrmMemoryDownLoad()
            ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(ListaDevice)
            DeviceGridHelper.AttachGridAndApply(ListaDevice)
        End If
    End Sub
    ''' <summary>
    ''' After InitializeComponent, the grid row height is taken from StartupModule.WriteRetryCount.
    ''' </summary>
    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount
    End Sub

    ''' <summary>
    ''' Opens the grid's context menu on mouse up through DeviceGridHelper.
    ''' </summary>
    Private Sub ListaDevice_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp

        DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub

    Private Sub Info_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked

        ' Only items with tooltip text start the confirm-and-scan; items without tooltip text do
        ' nothing.
        If e.ClickedItem.ToolTipText <> "" Then

            MainFormController.ConfirmAndScanDevices(e.ClickedItem)

        End If

    End Sub

End Class
End Namespace
