' Dialog for picking a device, and optionally one or more of its channels or calibration entries,
' that writes the choice back into CurrentConfig and ColumnDefinitions. On load,
' InizializzazioneDevices builds the device grid and reselects the configured device. With channel
' selection on, it then runs the refresh chain AggiornaListaGruppi, AggiornaListaDescrittori,
' AggiornaListaCalibrazioni and AggiornaListaCanali, and each of these opens the selected device
' file through setCurrentDtb and reads the same data set. Data sets and views come from
' FormStates(DeviceChannelWindowIndex), or from a private copy held by this form when that index
' is negative. Device selection changes, descriptor changes and group-tree clicks rerun parts of
' that chain, and SelezioneOk or EsciAnnullando end the dialog.
Imports TalvaLor
Imports System.Windows.Forms
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class frmDeviceChannel
    Private SizeEtichetta() As Integer

    ''' <summary>
    ''' This is used only when DeviceChannelWindowIndex is negative. Otherwise the same state is taken from
    ''' FormStates(DeviceChannelWindowIndex).
    ''' </summary>
    Private update_controllo_da_vettore_DbDeviceDiverso As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type
    ''' <summary>
    ''' Line and bit rate of the first refreshable cached control whose device is known to the first
    ''' device's comm object, filled by AggiornaListaDevices. An empty string and 0 mean no
    ''' constraint, both when devices are listed and when SelezioneOk warns about a mismatch.
    ''' </summary>
    Private MachineLine As String = ""
    Private MachineBitRate As Integer = 0

    Private ReadOnly DeviceTable As Data.DataTable
    ''' <summary>
    ''' Channel or calibration view bound to ListaCanali by the last AggiornaListaCanali. It is the
    ''' same cached view GetDataView hands out, so its RowFilter is also overwritten by
    ''' AggiornaListaGruppi.
    ''' </summary>
    Private CurrentChannelBaseView As Data.DataView
    ''' <summary>
    ''' Working copy of the device's Groups table, pruned of groups with no visible channels and
    ''' disposed once the tree is built.
    ''' </summary>
    Private GroupsTable As Data.DataTable

    ''' <summary>
    ''' Tag of the group selected in Tree_gruppi. An empty string means no group filter, which is
    ''' what the root node gives because its Tag is never set.
    ''' </summary>
    Private CurrentGroupTag As String = ""

    ''' <summary>
    ''' BlockChangeParameter as it was when the dialog opened; the flag is cleared while the dialog
    ''' runs and put back from here in FormClosed.
    ''' </summary>
    Private bDeviceEncSelected As Boolean

    ''' <summary>
    ''' Names of the language-specific name and description columns, e.g. "VarNameL2" and "DescL2"
    ''' when ThresholdLevel is 2. They are set in InizializzazioneDevices before any grid or tree
    ''' reads them.
    ''' </summary>
    Private LangNameColumn As String
    Private LangDescColumn As String

    ''' <summary>
    ''' Descriptor, table index and category in use while the dialog is open. In calibration mode
    ''' they are copied from CurrentConfig, and SelezioneOk writes the chosen values back.
    ''' </summary>
    Private CurrentDescriptor As String
    Private CurrentTableIndex As Integer
    Private CurrentCategory As Integer

    ''' <summary>
    ''' FileName cell of the device row whose file the refresh methods load through setCurrentDtb;
    ''' set each time a device selection drives a refresh.
    ''' </summary>
    Private FileNameApertoDallUltimoRibaltamento As String

    ''' <summary>
    ''' Raised while AggiornaListaDescrittori refills the descriptor list, so
    ''' ListaDescrittori_SelectedIndexChanged ignores the selection changes that the refill causes.
    ''' </summary>
    Private bLoadingDescriptors As Boolean


#Region "Initialization"
    Public Sub New()
        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ReDim SizeEtichetta(0)

        ' Starts empty, so no device file is loaded until a device row drives a refresh.
        FileNameApertoDallUltimoRibaltamento = ""
    End Sub


    ''' <summary>
    ''' Releases the private data set and its cached views, empties the device grid and the search
    ''' box, and restores BlockChangeParameter to the value saved by InizializzazioneDevices. The
    ''' views are cleared before the data set is disposed. The private state is cleared whatever
    ''' DeviceChannelWindowIndex is, because this handler does not check it.
    ''' </summary>
    Private Sub frmDeviceChannel_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = Nothing
        update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = Nothing

        If update_controllo_da_vettore_DbDeviceDiverso.Dataset IsNot Nothing Then
            update_controllo_da_vettore_DbDeviceDiverso.Dataset.Dispose()
            update_controllo_da_vettore_DbDeviceDiverso = Nothing
        End If

        SplitDeviceChannel.Panel2Collapsed = True

        ListaDevice.Rows.Clear()
        ListaDevice.Columns.Clear()

        TestoDaRicercare.Text = ""

        AppContext.AppContext.BlockChangeParameter = bDeviceEncSelected

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Escape saves the column widths and closes without clearing CurrentConfig, unlike CancelB,
    ''' which goes through EsciAnnullando.
    ''' </summary>
    Private Sub frmDeviceChannel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ScriviSizeColonne()
                Me.Close()

        End Select
    End Sub


    ''' <summary>
    ''' The channel grid stays hidden until AggiornaListaCanali has bound it and laid it out. The
    ''' timer starts only after initialisation, so its tick can cancel the dialog once IsClosing or
    ''' IsImporting is true.
    ''' </summary>
    Private Sub frmDeviceChannel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ToolTip1.SetToolTip(TestoDaRicercare, Trim(AppContext.AppContext.LoadPhrase("ToolTip", "LIKEOPERATOR", Nothing)))


        ListaCanali.Visible = False

        InizializzazioneDevices()
        ReloadTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Restores each channel column's width from the settings store, under the key
    ''' TableName.DataPropertyName with setting ColumnSize. Only a successful read whose numeric
    ''' value is above zero is applied, e.g. a stored "120" gives a 120-pixel column. A missing or
    ''' "0" entry keeps the width the grid already has.
    ''' </summary>
    Public Sub LeggiSizeColonne()
        Dim column As System.Windows.Forms.DataGridViewColumn
        Dim Esito As Boolean
        Dim StringaLetta As String

        For Each column In ListaCanali.Columns
            StringaLetta = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, CurrentConfig.TableName & "." & column.DataPropertyName, "ColumnSize", Esito)
            If Esito Then
                If Val(StringaLetta) > 0 Then
                    column.Width = CInt(Val(StringaLetta))
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes every channel column's current width under the same key LeggiSizeColonne reads, e.g.
    ''' a 120-pixel FactoryName column of a table named Channels is stored as "120" under
    ''' "Channels.FactoryName". It runs on every exit path: Escape, cancel and confirm.
    ''' </summary>
    Public Sub ScriviSizeColonne()
        Dim column As System.Windows.Forms.DataGridViewColumn

        For Each column In ListaCanali.Columns
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, CurrentConfig.TableName & "." & column.DataPropertyName, "ColumnSize", Trim(Str(column.Width)), False, False)
        Next column
    End Sub


    ''' <summary>
    ''' Sets the dialog up in a fixed order: calibration choice, parameter lock, language, device
    ''' grid, reselection of the configured device, and then, with channel selection on, the refresh
    ''' chain and reselection of the previously chosen channel. Each step reads state an earlier one
    ''' set; e.g. the channel refresh needs a selected device row and the language column names.
    ''' </summary>
    Public Sub InizializzazioneDevices()
        SplitDeviceDescrittore.Panel2Collapsed = True
        SplitDescrittoreTabella.Panel2Collapsed = True

        Dim bDeviceRefreshable As Boolean
        bDeviceRefreshable = False

        ' A negative DeviceChannelWindowIndex means there is no FormStates entry. Otherwise a cached control
        ' with CtrlAggiornabile set keeps the configured calibration choice.
        If Not DeviceChannelWindowIndex < 0 Then
            If ControlCache.ContainsKey(DeviceChannelWindowIndex) Then
                For Each itemCtrlw As CtrlWinClass In ControlCache.Item(DeviceChannelWindowIndex).Values
                    If itemCtrlw.CtrlAggiornabile Then
                        bDeviceRefreshable = True
                        Exit For
                    End If
                Next
            End If
        End If

        ' Without a refreshable control the stored calibration choice is discarded, so the dialog
        ' starts from the first descriptor and table.
        If Not bDeviceRefreshable Then
            CurrentConfig.CalibrationDescriptor = ""
            CurrentConfig.CalibrationTableIndex = 0
            CurrentConfig.CalibrationCategory = 0
        End If

        ' In calibration mode the device grid is locked and the descriptor panel is shown. When a
        ' descriptor is already configured, the descriptor and table pickers are locked too, so
        ' only channels can change.
        If CurrentConfig.CalibrationMode Then
            ListaDevice.Enabled = False
            SplitDeviceDescrittore.Panel2Collapsed = False
            CurrentDescriptor = CurrentConfig.CalibrationDescriptor
            CurrentTableIndex = CurrentConfig.CalibrationTableIndex
            CurrentCategory = CurrentConfig.CalibrationCategory
            If Not CurrentConfig.CalibrationDescriptor = "" Then
                ListaDescrittori.Enabled = False
                ListaTabelle.Enabled = ListaDescrittori.Enabled
            End If
        End If

        SplitDeviceChannel.Panel2Collapsed = True

        ' The lock flag is saved and then cleared for the life of the dialog; FormClosed restores
        ' the saved value.
        bDeviceEncSelected = AppContext.AppContext.BlockChangeParameter
        AppContext.AppContext.BlockChangeParameter = False

        ' Called before any catalog or device data is read below.
        ApplicationRuntime.PollingModule.WaitForPendingWorker()


        CalneZa.EvneZa.Carico_lingua_form(AppContext.AppContext.LanguageData, OperatorName, Me, Me.Name, False)

        LangNameColumn = "VarNameL" & Trim(Str(ThresholdLevel))
        LangDescColumn = "DescL" & Trim(Str(ThresholdLevel))


        ' Single-row selection keeps SelectedRows(0) and SelectedCells(0) on one channel for the
        ' search helpers and SelezioneOk.
        ListaCanali.MultiSelect = False

        ' The device grid must exist before the configured device can be looked up in it below.
        AggiornaListaDevices()
        Me.Visible = True
        Me.Refresh()
        Dim bDeviceTrovato As Boolean
        Dim ADeviceName As String

        'seleziona il device attuale
        bDeviceTrovato = False

        ' With no configured device, a device name is fetched from the catalog and passed to
        ' RememberDevice. The lookup below then uses CurrentConfig.DeviceName as it stands after
        ' that call.
        If CurrentConfig.DeviceName = "" Then
            ADeviceName = AppContext.AppContext.DeviceCatalog.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID()
            If Not ADeviceName = "" Then
                ClientHelpers.ClientUtilityModule.RememberDevice(ADeviceName)
            End If
        End If

        ' Matching ignores case, e.g. "dev1" finds a row named "DEV1". Rows before the match are
        ' deselected, and the match is scrolled to the top.
        If CurrentConfig.DeviceName <> "" Then
            For Each adevicerow As DataGridViewRow In ListaDevice.Rows
                If UCase(CStr(adevicerow.Cells.Item("FileName").Value)) = UCase(CurrentConfig.DeviceName) Then
                    adevicerow.Selected = True
                    ListaDevice.FirstDisplayedScrollingRowIndex = adevicerow.Index
                    bDeviceTrovato = True
                    Exit For
                Else
                    adevicerow.Selected = False
                End If
            Next
        End If
        ' When the configured device is not listed, every device, channel and calibration setting
        ' is cleared and the grid is unlocked, so the user must pick a device again.
        If bDeviceTrovato = False Then
            ListaDevice.Enabled = True

            CurrentConfig.ChannelName = ""
            CurrentConfig.DeviceName = ""
            CurrentConfig.ChannelDescription = ""
            CurrentConfig.CalibrationDescriptor = ""
            CurrentConfig.CalibrationTableIndex = 0
            CurrentConfig.CalibrationCategory = 0
        Else
            ' When the device is found in calibration mode and a refreshable control exists, the
            ' device panel is hidden entirely. Otherwise the grid is unlocked and the calibration
            ' choice is reset.
            If CurrentConfig.CalibrationMode Then
                If bDeviceRefreshable Then
                    SplitDeviceChannel.Panel1Collapsed = True
                Else
                    ListaDevice.Enabled = True
                    CurrentConfig.CalibrationDescriptor = ""
                    CurrentConfig.CalibrationTableIndex = 0
                    CurrentConfig.CalibrationCategory = 0
                End If
            End If
        End If

        Me.Refresh()

        ' The channel side runs only when there is at least one device row. Row 0 is selected when
        ' nothing is, because the refresh methods read SelectedCells(0).
        If ListaDevice.Rows.Count > 0 Then
            If CurrentConfig.ChannelSelection Then
                SplitDeviceChannel.Panel2Collapsed = False
                If ListaDevice.SelectedCells.Count = 0 Then
                    ListaDevice.Rows(0).Selected = True
                End If
                FileNameApertoDallUltimoRibaltamento = CStr(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells.Item("FileName").Value)
                ' Order matters. AggiornaListaGruppi sets CurrentGroupTag and ElfOriented. The
                ' first descriptor pass fills the list and CurrentDescriptor, and
                ' AggiornaListaCalibrazioni derives the table list from that descriptor. The
                ' second pass runs with the tables known, and the channel grid comes last because
                ' its filter reads the descriptor text and the group tag.
                AggiornaListaGruppi()
                AggiornaListaDescrittori(0)
                AggiornaListaCalibrazioni()
                AggiornaListaDescrittori(ListaTabelle.SelectedIndex + 1)
                AggiornaListaCanali(ListaCanali)
                ' Reselects the channel chosen last time from ColumnDefinitions(0). ELF-oriented
                ' devices match by FactoryName, else by TabAdr kept in Alignment; other devices
                ' match by OffsetByte kept in Position, else by TabAdr. A negative stored value is
                ' skipped.
                If CurrentConfig.ElfOriented Then
                    If Not ColumnDefinitions(0).Name = "" Then
                        RicercaCanalePerNome(ColumnDefinitions(0).Name)
                    Else
                        If Not ColumnDefinitions(0).Alignment < 0 Then
                            RicercaCanalePerTabAdr(ColumnDefinitions(0).Alignment)
                        End If
                    End If
                Else

                    If Not ColumnDefinitions(0).Position < 0 Then
                        RicercaCanalePerOffsetByte(ColumnDefinitions(0).Position)
                    Else
                        If Not ColumnDefinitions(0).Alignment < 0 Then
                            RicercaCanalePerTabAdr(ColumnDefinitions(0).Alignment)
                        End If
                    End If
                End If
            End If

        End If
        Me.Refresh()
        'colore device
        If CurrentConfig.DeviceName <> "" Then


            For Each adevicerow As DataGridViewRow In ListaDevice.Rows
                If CStr(adevicerow.Cells.Item("FileName").Value) = CurrentConfig.DeviceName Then
                    ListaDevice.FirstDisplayedScrollingRowIndex = adevicerow.Index
                End If
            Next


        End If


        ' In calibration mode the first descriptor is selected when the list has items and none of
        ' them is selected yet.
        If CurrentConfig.CalibrationMode Then
            If ListaDescrittori.Items.Count > 0 Then
                If ListaDescrittori.SelectedIndex < 0 Then
                    ListaDescrittori.SelectedIndex = 0
                    ListaDescrittori.Text = ListaDescrittori.Items.Item(0).ToString
                End If
            End If
        End If

        Me.Refresh()
        ' The buttons appear and the form is enabled only after all of the above has finished.
        SelectB.Visible = True
        CancelB.Visible = True
        Me.Enabled = True
    End Sub
#End Region

#Region "Device Selection"

    ''' <summary>
    ''' True while AggiornaListaDevices rebuilds the grid, so ListaDevice_SelectionChanged ignores
    ''' the selection changes the rebuild causes.
    ''' </summary>
    Private bCreaDataGrid As Boolean


    ''' <summary>
    ''' Rebuilds ListaDevice from the catalog's Devices table. Only Main rows not marked Unsupported
    ''' are considered, and in calibration mode only devices with at least one calibration
    ''' descriptor. Rows that fit MachineLine and MachineBitRate, and with a DeviceFilter also the
    ''' EFI ID, go straight into the grid. Rows that fail go into the hidden ListaDevice_Scartati
    ''' and are later appended after the accepted ones. Multi-device rows expand to one grid row per
    ''' listed ID.
    ''' </summary>
    Public Sub AggiornaListaDevices()
        Dim strDescription As String
        Dim strdeviceEFIDID As String
        Dim strdeviceline As String
        Dim intDeviceBitRate As Integer
        Dim Image1 As Image
        Dim strdevicename As String

        strDescription = ""
        strdevicename = ""
        strdeviceline = ""
        strdeviceEFIDID = ""
        bCreaDataGrid = True

        '*********************
        If Not DeviceChannelWindowIndex < 0 Then
            If ControlCache.ContainsKey(DeviceChannelWindowIndex) Then
                For Each itemCtrlw As CtrlWinClass In ControlCache.Item(DeviceChannelWindowIndex).Values
                    If itemCtrlw.CtrlAggiornabile Then
                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.ContainsKey(itemCtrlw.DbMisBasePuro_get()) Then
                            MachineLine = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(itemCtrlw.DbMisBasePuro_get()).LineString_Application
                            MachineBitRate = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(itemCtrlw.DbMisBasePuro_get()).BitRate_Application
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        '*************************

        ListaDevice.Columns.Clear()
        ' Column names are fixed keys that other code reads; the headers come from language
        ' phrases. The hidden DeviceIndexColumn keeps the catalog row index, so later code can go
        ' back to the Devices table.
        ListaDevice.Columns.Add("FileName", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_NAME_COLUMN", Nothing)))
        ListaDevice.Columns.Item("FileName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        Dim EncryptionColumn As New DataGridViewImageColumn
        EncryptionColumn.Name = "EncryptionColumn"
        EncryptionColumn.HeaderText = "K"

        ListaDevice.Columns.Add(EncryptionColumn)
        ListaDevice.Columns.Item("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        ListaDevice.Columns.Item("EncryptionColumn").Width = 25
        ListaDevice.Columns.Item("EncryptionColumn").Resizable = DataGridViewTriState.False
        ' The lock column is shown only when the catalog reports an encrypted device.
        ListaDevice.Columns.Item("EncryptionColumn").Visible = AppContext.AppContext.DeviceCatalog.ThereAreEncryptedDevices()

        ListaDevice.Columns.Add("Description", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_DESCRIPTION_COLUMN", Nothing)))
        ListaDevice.Columns.Add("EFI ID", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_EFIID_COLUMN", Nothing)))
        ListaDevice.Columns.Item("EFI ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        ListaDevice.Columns.Add("Line", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_LINE_COLUMN", Nothing)))
        ListaDevice.Columns.Item("Line").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        ListaDevice.Columns.Add("BitRate", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_BITRATE_COLUMN", Nothing)))
        ListaDevice.Columns.Item("BitRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice.Columns.Add("DeviceIndexColumn", "")
        ListaDevice.Columns.Item("DeviceIndexColumn").Visible = False
        ListaDevice.Rows.Clear()

        ' Same columns in the same order as ListaDevice, so rows from this list can be copied into
        ' ListaDevice cell by cell.
        ListaDevice_Scartati.Columns.Clear()
        ListaDevice_Scartati.Columns.Add("FileName", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_NAME_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns.Item("FileName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        Dim EncryptionColumn_Scartati As New DataGridViewImageColumn
        EncryptionColumn_Scartati.Name = "EncryptionColumn"
        EncryptionColumn_Scartati.HeaderText = ""

        ListaDevice_Scartati.Columns.Add(EncryptionColumn_Scartati)
        ListaDevice_Scartati.Columns.Item("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        ListaDevice_Scartati.Columns.Item("EncryptionColumn").Width = 25
        ListaDevice_Scartati.Columns.Item("EncryptionColumn").Resizable = DataGridViewTriState.False
        ListaDevice_Scartati.Columns.Item("EncryptionColumn").Visible = AppContext.AppContext.DeviceCatalog.ThereAreEncryptedDevices()

        ListaDevice_Scartati.Columns.Add("Description", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_DESCRIPTION_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns.Add("EFI ID", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_EFIID_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns.Item("EFI ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        ListaDevice_Scartati.Columns.Add("Line", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_LINE_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns.Item("Line").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        ListaDevice_Scartati.Columns.Add("BitRate", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "DEVICE_BITRATE_COLUMN", Nothing)))
        ListaDevice_Scartati.Columns.Item("BitRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ListaDevice_Scartati.Columns.Add("DeviceIndexColumn", "")
        ListaDevice_Scartati.Columns.Item("DeviceIndexColumn").Visible = False
        ListaDevice_Scartati.Rows.Clear()

        Dim IDDevice As Integer
        Dim bMultiDevice As Boolean
        Dim arrIDCanMD() As String
        Dim arrIDAppMD() As String
        Dim bCheckIsSelectable As Boolean
        Dim bGoodBitRate As Boolean

        ' One pass over every catalog row. The IDDevice index is stored in each grid row the pass
        ' produces.
        For IDDevice = 0 To AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1

            strdevicename = UCase(CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("DeviceName")))
            Dim DeviceEFI As Integer
            DeviceEFI = AppContext.AppContext.DeviceCatalog.GetDevice_ToEcu_App_EFI_Id(IDDevice)
            strdeviceline = CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("Line"))
            intDeviceBitRate = CInt(Val(CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("BitRate"))))

            strDescription = CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("Description"))
            ' EFI ID shown in hex, e.g. 255 becomes "0xFF".
            strdeviceEFIDID = "0x" & Hex(DeviceEFI)


            ' Icon choice: chiave for encrypted devices with CP set, lock for other encrypted
            ' devices, emptyimage otherwise.
            If CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("Encrypted")) Then
                If CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("CP")) Then
                    Image1 = My.Resources.chiave
                Else
                    Image1 = My.Resources.lock
                End If
            Else
                Image1 = My.Resources.emptyimage

            End If

            If CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("Main")) Then
                If Not CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("Unsupported")) Then

                    bMultiDevice = CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("MultiDevice"))

                    ' Reset to empty so a single-device row never reuses IDs from an earlier
                    ' multi-device row.
                    ReDim arrIDCanMD(-1)
                    ReDim arrIDAppMD(-1)

                    If bMultiDevice = True Then
                        ' Each run of whitespace separates two IDs, so one grid row is added per
                        ' listed ID.
                        arrIDCanMD = System.Text.RegularExpressions.Regex.Split(CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("ToEcu_App_CAN_Id_MultiDevice")).Trim(), "\s+")
                        arrIDAppMD = System.Text.RegularExpressions.Regex.Split(CStr(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("App_CAN_Id_MultiDevice")).Trim(), "\s+")

                    End If

                    ' Outside calibration mode every Main, supported device is selectable.
                    bCheckIsSelectable = True


                    If CurrentConfig.CalibrationMode Then
                        ' In calibration mode a device qualifies when its Main, Setup and Learn
                        ' descriptor counts add up to more than zero, e.g. 0 + 2 + 0 passes and 0
                        ' + 0 + 0 does not.
                        Dim bNoChildren As Boolean = CInt(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("ChildrenCount")) < 0
                        Dim MainCalibrationDescriptors As Integer = CInt(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("MainCalibrationDescriptorsCount"))
                        Dim SetupCalibrationDescriptors As Integer = CInt(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("SetupCalibrationDescriptorsCount"))
                        Dim LearnCalibrationdecriptors As Integer = CInt(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(IDDevice).Item("LearnCalibrationDescriptorsCount"))
                        Dim bDeviceHaveCalibration As Boolean = (MainCalibrationDescriptors + SetupCalibrationDescriptors + LearnCalibrationdecriptors) > 0

                        bCheckIsSelectable = bDeviceHaveCalibration
                    End If

                    If bCheckIsSelectable = True Then

                        ' An empty MachineLine or a zero MachineBitRate accepts any value, e.g.
                        ' with MachineLine "" and MachineBitRate 500 only devices at bit rate 500
                        ' pass.
                        If (MachineLine = "" Or MachineLine = strdeviceline) And (MachineBitRate = 0 Or MachineBitRate = intDeviceBitRate) Then
                            ' Without a DeviceFilter every passing device is listed. With one,
                            ' only devices whose EFI ID equals CurrentConfig.DeviceEfiId are
                            ' listed, and the others are set aside.
                            If CurrentConfig.DeviceFilter = "" Then
                                bGoodBitRate = True

                                If bGoodBitRate Then
                                    If bMultiDevice = False Then
                                        ' The BitRate cell holds GetDevice_Applied_BitRate, not
                                        ' the catalog BitRate column compared above.
                                        ListaDevice.Rows.Add(strdevicename, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                    Else
                                        ' Each ID gets its own row named device#ID, with an EFI ID
                                        ' derived from that ID: the ValEsa result divided by 8 and
                                        ' rounded by CInt. E.g. 1600 gives 200, shown as 0xC8.
                                        For Each iDeviceID As String In arrIDCanMD
                                            Dim DeviceEfi_MD As Integer
                                            DeviceEfi_MD = CInt(CalneZa.StringModule.ValEsa(iDeviceID) / 8)

                                            strdeviceEFIDID = "0x" & Hex(DeviceEfi_MD)

                                            ListaDevice.Rows.Add(strdevicename & "#" & iDeviceID, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                        Next
                                    End If
                                End If
                            Else
                                If DeviceEFI = CurrentConfig.DeviceEfiId Then
                                    If bMultiDevice = False Then
                                        ListaDevice.Rows.Add(strdevicename, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                    Else
                                        For Each iDeviceID As String In arrIDCanMD
                                            Dim DeviceEfi_MD As Integer
                                            DeviceEfi_MD = CInt(CalneZa.StringModule.ValEsa(iDeviceID) / 8)

                                            strdeviceEFIDID = "0x" & Hex(DeviceEfi_MD)

                                            ListaDevice.Rows.Add(strdevicename & "#" & iDeviceID, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                        Next
                                    End If
                                Else
                                    'scarta dalla lista la macchina
                                    If bMultiDevice = False Then
                                        ListaDevice_Scartati.Rows.Add(strdevicename, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                    Else
                                        For Each iDeviceID As String In arrIDCanMD
                                            Dim DeviceEFI_MD As Integer

                                            DeviceEFI_MD = CInt(CalneZa.StringModule.ValEsa(iDeviceID) / 8)

                                            strdeviceEFIDID = "0x" & Hex(DeviceEFI_MD)

                                            ListaDevice_Scartati.Rows.Add(strdevicename & "#" & iDeviceID, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' Devices that fail the line or bit-rate test are kept as set-aside
                            ' rows only when a DeviceFilter is set; otherwise they are dropped.
                            If Not CurrentConfig.DeviceFilter = "" Then
                                If bMultiDevice = False Then
                                    ListaDevice_Scartati.Rows.Add(strdevicename, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                Else
                                    For Each iDeviceID As String In arrIDCanMD
                                        Dim DeviceEFI_MD As Integer

                                        DeviceEFI_MD = CInt(CalneZa.StringModule.ValEsa(iDeviceID) / 8)

                                        strdeviceEFIDID = "0x" & Hex(DeviceEFI_MD)

                                        ListaDevice_Scartati.Rows.Add(strdevicename & "#" & iDeviceID, Image1, strDescription, strdeviceEFIDID, strdeviceline, AppContext.AppContext.DeviceCatalog.GetDevice_Applied_BitRate(IDDevice), IDDevice)

                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Next


        ListaDevice_Scartati.Refresh()

        ' Appends the set-aside rows after the accepted ones, rebuilding each icon from its
        ' catalog row. Rows with an empty name are skipped.
        For irow As Integer = 0 To ListaDevice_Scartati.Rows.Count - 1

            strdevicename = CStr(ListaDevice_Scartati.Rows(irow).Cells("FileName").Value)
            If Not strdevicename = "" Then
                strDescription = CStr(ListaDevice_Scartati.Rows(irow).Cells("Description").Value)
                strdeviceline = CStr(ListaDevice_Scartati.Rows(irow).Cells("Line").Value)
                intDeviceBitRate = CInt(ListaDevice_Scartati.Rows(irow).Cells("BitRate").Value)
                strdeviceEFIDID = CStr(ListaDevice_Scartati.Rows(irow).Cells("EFI ID").Value)
                Dim iDev As Integer
                iDev = CInt(ListaDevice_Scartati.Rows(irow).Cells("DeviceIndexColumn").Value)

                If CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(iDev).Item("Encrypted")) Then
                    If CBool(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows(iDev).Item("CP")) Then
                        Image1 = My.Resources.chiave
                    Else
                        Image1 = My.Resources.lock
                    End If
                Else
                    Image1 = My.Resources.emptyimage

                End If
                ListaDevice.Rows.Add(strdevicename, Image1, strDescription, strdeviceEFIDID, strdeviceline, CStr(intDeviceBitRate), iDev)
                ' Set-aside rows are painted red when a DeviceFilter is set and both MachineLine
                ' and MachineBitRate are known. ListaDevice_SelectionChanged shows a message when
                ' a red row is selected.
                If Not CurrentConfig.DeviceFilter = "" Then
                    If Not MachineLine = "" And Not MachineBitRate = 0 Then
                        For ic As Integer = 0 To ListaDevice.Columns.Count - 1
                            ListaDevice.Rows.Item(ListaDevice.Rows.Count - 1).Cells(ic).Style.BackColor = Color.Red
                        Next
                    End If
                End If
            End If
        Next

        CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' Cleared only at the end, so selection events fired by the Rows.Add calls above are
        ' ignored.
        bCreaDataGrid = False
    End Sub

    Private Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        RicercaSecca_DeviceChannel()
    End Sub

    ''' <summary>
    ''' Enter in the search box runs the same search as the search button.
    ''' </summary>
    Private Sub TestoDaRicercare_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TestoDaRicercare.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                RicercaSecca_DeviceChannel()
        End Select
    End Sub

    Private Sub TestoDaRicercare_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestoDaRicercare.TextChanged
    End Sub


    ''' <summary>
    ''' Once IsClosing or IsImporting is set, the timer is disabled first so later ticks do not
    ''' repeat the cancel.
    ''' </summary>
    Private Sub ReloadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReloadTimer.Tick
        If IsClosing Or IsImporting Then
            ReloadTimer.Enabled = False
            EsciAnnullando()

        End If

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' When DeviceChannelWindowIndex is 0 or more, views come from FormStates. Otherwise they come from the local
    ''' data set. "Channels" selects the channel view, and any other name a calibration table view.
    ''' </summary>
    Private Function GetDataView(ByVal tabellaname As String) As Data.DataView

        If Not DeviceChannelWindowIndex < 0 Then

            If tabellaname = "Channels" Then
                ' ElfOriented decides the sort the view is built with, so it must be set before
                ' the first call for a data set.
                Return FormStates(DeviceChannelWindowIndex).CurrentChannelBaseView(CurrentConfig.ElfOriented)

            Else
                Return FormStates(DeviceChannelWindowIndex).CurrentCalibrationBaseView(tabellaname, CurrentConfig.ElfOriented)
            End If
        Else
            If tabellaname = "Channels" Then
                Return Protected_Simulated_CurrentChannelBaseView(CurrentConfig.ElfOriented)

            Else
                Return Protected_Simulated_CurrentCalibrationBaseView(tabellaname, CurrentConfig.ElfOriented)
            End If


        End If
    End Function

    ''' <summary>
    ''' Loads the named device file into the data set that CurrentDeviceDataSet returns, through the
    ''' FormStates entry or the private copy, and returns False when the file cannot be read.
    ''' Callers then skip their refresh; AggiornaListaGruppi also collapses the group panel.
    ''' </summary>
    Private Function setCurrentDtb(ByVal Dtbname As String, ByVal pdm As DorroLio.EvmeLor) As Boolean
        If Not DeviceChannelWindowIndex < 0 Then
            Return FormStates(DeviceChannelWindowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, Dtbname, pdm)
        Else
            Return Protected_Simulated_setCurrentDtb(Dtbname, pdm)
        End If
    End Function

    ''' <summary>
    ''' Returns the data set last loaded by setCurrentDtb in the same index mode. The private one is
    ''' Nothing after a failed load.
    ''' </summary>
    Private Function CurrentDeviceDataSet() As Data.DataSet
        If Not DeviceChannelWindowIndex < 0 Then
            Return FormStates(DeviceChannelWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset
        Else
            Return update_controllo_da_vettore_DbDeviceDiverso.Dataset
        End If

    End Function

    Private Function CurrentDeviceIsEncrypted() As Boolean
        If Not DeviceChannelWindowIndex < 0 Then
            Return FormStates(DeviceChannelWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted
        Else
            Return update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted
        End If
    End Function

    ''' <summary>
    ''' Reuses the loaded data set when the requested file has the same name without extension,
    ''' ignoring case, e.g. "dev1.xml" after "DEV1.XML". Otherwise it drops both cached views,
    ''' disposes the old data set and reads the new file. The views must go because they were built
    ''' on the old tables. On failure the data set is set to Nothing, so the next call reads again
    ''' instead of reusing it.
    ''' </summary>
    Private Function Protected_Simulated_setCurrentDtb(ByVal Dtbname As String, ByRef pdm As DorroLio.EvmeLor) As Boolean


        'vecchia chiave lista: file string
        If Not UCase(CalneZa.FileModule.GetFileWithoutExt(update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName)) = UCase(CalneZa.FileModule.GetFileWithoutExt(Dtbname)) Or update_controllo_da_vettore_DbDeviceDiverso.Dataset Is Nothing Then
            'svuoto la precedente datatable
            update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = Nothing
            update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = Nothing

            If update_controllo_da_vettore_DbDeviceDiverso.Dataset IsNot Nothing Then
                update_controllo_da_vettore_DbDeviceDiverso.Dataset.Dispose()
            End If

            update_controllo_da_vettore_DbDeviceDiverso.Dataset = New Data.DataSet
            Dim IsOpen, Erc As Boolean
            If pdm.MyReadXML_device_MACRO(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, update_controllo_da_vettore_DbDeviceDiverso.Dataset, pdm.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(Dtbname), IsOpen, 0, Erc, False, 0, 0, True, False, False, False) Then
                ' The stored name is what the comparison above reads on the next call.
                update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName = pdm.Xmlforce(Dtbname)
                Return True
            Else
                update_controllo_da_vettore_DbDeviceDiverso.Dataset = Nothing
                Return False
            End If
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Builds the channel view once per loaded data set, over all current rows with no filter. It
    ''' is sorted by FactoryName for ELF-oriented devices and by TabAdr otherwise. Later calls
    ''' return the same view until setCurrentDtb loads another file.
    ''' </summary>
    Public Function Protected_Simulated_CurrentChannelBaseView(ByVal elforiented As Boolean) As Data.DataView
        If update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View Is Nothing Then
            If elforiented Then
                update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = New Data.DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels"), "", "FactoryName", Data.DataViewRowState.CurrentRows)
            Else
                update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = New Data.DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels"), "", "TabAdr", Data.DataViewRowState.CurrentRows)
            End If
        End If
        Return update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View
    End Function

    Public Function Protected_Simulated_CurrentCalibrationBaseView(ByVal tabellaname As String, ByVal elforiented As Boolean) As Data.DataView
        ' The view is built only when a table name is given, sorted by FactoryName for ELF-oriented
        ' devices and by OffsetByte otherwise, as FormStates builds it. Once built, it is returned
        ' whatever table name is passed, until a reload clears it.
        If update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View Is Nothing Then
            If tabellaname <> "" Then
                update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = New Data.DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables(tabellaname), "", If(elforiented, "FactoryName", "OffsetByte"), Data.DataViewRowState.CurrentRows)
            End If
        End If
        Return update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View
    End Function


    ''' <summary>
    ''' In calibration mode, refills the descriptor list with CalibrationTypes IDs in category order
    ''' 1, 3, 2, then selects CurrentDescriptor. The pickers start disabled and are re-enabled only
    ''' when the current descriptor was not found or differs from the configured one, so a
    ''' configured descriptor stays locked.
    ''' </summary>
    Public Sub AggiornaListaDescrittori(ByVal Calibration1basedIndex As Integer)
        ListaDescrittori.Enabled = False
        ListaTabelle.Enabled = ListaDescrittori.Enabled

        If CurrentConfig.CalibrationMode Then

            Dim DS As New Data.DataSet
            If setCurrentDtb(FileNameApertoDallUltimoRibaltamento, AppContext.AppContext.DeviceCatalog) Then
                DS = CurrentDeviceDataSet()
                If DS.Tables.Contains("CalibrationTypes") Then
                    bLoadingDescriptors = True
                    ' With a refreshable cached control, CurrentDescriptor and CurrentCategory
                    ' stay as set. Otherwise they fall back to the first listed descriptor and
                    ' category 1, or "" when the list is empty.
                    Dim bHasConnctions As Boolean = False
                    If Not DeviceChannelWindowIndex < 0 Then
                        If ControlCache.ContainsKey(DeviceChannelWindowIndex) Then
                            For Each itemCtrlw As CtrlWinClass In ControlCache.Item(DeviceChannelWindowIndex).Values
                                If itemCtrlw.CtrlAggiornabile Then
                                    bHasConnctions = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ListaDescrittori.Items.Clear()
                    Dim aNewItem As Data.DataRow


                    For Each aNewItem In DS.Tables("CalibrationTypes").Select("Category = " & Trim(Str(1)))
                        ListaDescrittori.Items.Add(aNewItem.Item("ID"))
                    Next

                    For Each aNewItem In DS.Tables("CalibrationTypes").Select("Category = " & Trim(Str(3)))
                        ListaDescrittori.Items.Add(aNewItem.Item("ID"))
                    Next

                    For Each aNewItem In DS.Tables("CalibrationTypes").Select("Category = " & Trim(Str(2)))
                        ListaDescrittori.Items.Add(aNewItem.Item("ID"))
                    Next

                    If bHasConnctions = False Then
                        If ListaDescrittori.Items.Count > 0 Then
                            CurrentDescriptor = ListaDescrittori.Items(0).ToString
                        Else
                            CurrentDescriptor = ""
                        End If
                        CurrentCategory = 1
                    End If
                    Dim bSelezione As Boolean
                    bSelezione = False
                    For i As Integer = 0 To ListaDescrittori.Items.Count - 1
                        If ListaDescrittori.Items(i).ToString = CurrentDescriptor Then
                            ListaDescrittori.SelectedIndex = i
                            ListaDescrittori.Text = ListaDescrittori.Items(i).ToString
                            bSelezione = True
                            Exit For
                        End If
                    Next
                    If Not bSelezione Or Not ListaDescrittori.Text = CurrentConfig.CalibrationDescriptor Then
                        ListaDescrittori.Enabled = True
                        ListaTabelle.Enabled = ListaDescrittori.Enabled
                    End If
                    ' Cleared after the selection is set, so SelectedIndexChanged does not rerun
                    ' the refresh chain for it.
                    bLoadingDescriptors = False
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the group tree for the selected device and sets CurrentConfig.ElfOriented from the
    ''' main device, which GetDataView needs. In calibration mode with no descriptor chosen, groups
    ''' are listed as they are. Otherwise a group is dropped when no channel passes the current
    ''' filter together with a GroupID match. The tree is disabled during the rebuild, so selecting
    ''' a node in code does not trigger AfterSelect.
    ''' </summary>
    Public Sub AggiornaListaGruppi()
        Tree_gruppi.Enabled = False
        CurrentGroupTag = ""
        If setCurrentDtb(FileNameApertoDallUltimoRibaltamento, AppContext.AppContext.DeviceCatalog) Then

            Dim myDeviceMAIN As String
            Dim BDeviceIsMain As Boolean = False
            myDeviceMAIN = ""
            Dim DeviceDS As Data.DataSet = CurrentDeviceDataSet()
            ' Resolves the main device name for the loaded file into myDeviceMAIN; DevIDVAR is
            ' then looked up with that name.
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, IsGridVisible, BDeviceIsMain, True, True, DeviceDS, CurrentDeviceIsEncrypted(), AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FileNameApertoDallUltimoRibaltamento), myDeviceMAIN)
            Dim btabespcf As Boolean = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(myDeviceMAIN).ElfOriented
            CurrentConfig.ElfOriented = btabespcf
            Dim DS As Data.DataSet
            DS = CurrentDeviceDataSet()

            ' A missing or empty Groups table hides the group panel and leaves CurrentGroupTag
            ' empty, so channels are not filtered by group.
            If Not DS.Tables.Contains("Groups") Then

                Splitter_Gruppi_caanali.Panel1Collapsed = True
            Else
                If DS.Tables("Groups").Rows.Count = 0 Then

                    Splitter_Gruppi_caanali.Panel1Collapsed = True
                Else

                    GroupsTable = CurrentDeviceDataSet.Tables("Groups").Copy
                    CalneZa.DataSetUtilitiesModule.CopyTables(CurrentDeviceDataSet.Tables("Groups"), GroupsTable, "")
                    CalneZa.DataSetUtilitiesModule.DataTableSelect(GroupsTable, "Visible = True", "ID")
                    If CurrentConfig.CalibrationMode AndAlso ListaDescrittori.Text = "" Then

                    Else
                        Dim TimerInizio As Long
                        TimerInizio = My.Computer.Clock.TickCount
                        'Post filtraggio dei canali con selezione attuale: controlla per ogni gruppo presente il numero di canali dipendenti
                        'elimina i gruppi vuoti dalla lista
                        Dim aDataView As Data.DataView
                        ' Uses the shared cached view. Its RowFilter is reset here and overwritten
                        ' for each group below; AggiornaListaCanali resets it again before setting
                        ' its own filter.
                        aDataView = GetDataView(CurrentConfig.TableName)
                        aDataView.RowFilter = ""
                        Dim aDeviceIndex As Integer
                        aDeviceIndex = CInt(ListaDevice.Rows.Item(ListaDevice.SelectedCells.Item(0).RowIndex).Cells("DeviceIndexColumn").Value)
                        Dim EncryptedDevice As Boolean
                        Dim ProtectedDevice As Boolean
                        AppContext.AppContext.DeviceCatalog.GetDeviceIsEncrypted(aDeviceIndex, EncryptedDevice, ProtectedDevice)
                        Dim astrfilter As String
                        astrfilter = ""
                        ' Same conditions as the AggiornaListaCanali filter except the group. Open
                        ' = True comes first for encrypted devices, then odd types, or the
                        ' descriptor in calibration mode, or even types, then Validated for
                        ' ELF-oriented devices. E.g. an encrypted non-ELF device outside
                        ' calibration mode gives "(Open = True) AND ((Type % 2 = 0))".
                        If EncryptedDevice And GetDataView(CurrentConfig.TableName).Table.Columns.Contains("Open") Then
                            astrfilter = "(Open = True)"
                        End If


                        If CurrentConfig.OddTypesOnly Then
                            If Not astrfilter = "" Then
                                astrfilter = astrfilter & " AND "
                            End If
                            astrfilter = astrfilter & "(Type % 2 = 1)"

                        Else
                            If CurrentConfig.CalibrationMode Then
                                If Not astrfilter = "" Then
                                    astrfilter = astrfilter & " AND "
                                End If

                                astrfilter = astrfilter & "(CalibrationTypeID = '" & ListaDescrittori.Text & "')"

                            Else
                                If Not astrfilter = "" Then
                                    astrfilter = astrfilter & " AND "
                                End If
                                astrfilter = astrfilter & "((Type % 2 = 0))"
                            End If
                        End If
                        If btabespcf Then
                            If aDataView.Table.Columns.Contains("Validated") Then
                                'filtro per visualizzare solo le modifiche confermate
                                If Not astrfilter = "" Then
                                    astrfilter = astrfilter & " AND "
                                End If
                                astrfilter = astrfilter & "(Validated=true)"
                            End If
                        End If

                        Dim StrTrovato As String
                        StrTrovato = ""

                        ' Walks backward so that deleting a row does not shift rows still to be
                        ' visited. LIKE with % on both sides is a substring match, e.g. group ID
                        ' "1" matches a GroupID of "1.2".
                        For icorrentecontatore As Integer = (GroupsTable.Rows.Count - 1) To 0 Step -1
                            StrTrovato = astrfilter
                            Dim dri As Data.DataRow
                            dri = GroupsTable.Rows.Item(icorrentecontatore)
                            If Not StrTrovato = "" Then StrTrovato = StrTrovato & " AND "
                            StrTrovato = StrTrovato & "(GroupID LIKE '%" & CStr(dri.Item("ID")) & "%')"
                            'VERIFICA SE CI SONO CANALI CON LE SELEZIONI ATTUALI
                            aDataView.RowFilter = StrTrovato
                            If aDataView.Count = 0 Then
                                dri.Delete()
                            End If
                        Next icorrentecontatore
                    End If
                    ' AcceptChanges removes the deleted rows. Sorting by ID puts a parent ID such
                    ' as "1" before "1.2", so AddNode finds the parent already in the tree.
                    GroupsTable.AcceptChanges()
                    GroupsTable.DefaultView.Sort = "ID ASC"
                    Dim irowview As Data.DataTable
                    irowview = New Data.DataTable
                    irowview = GroupsTable.DefaultView.ToTable
                    GroupsTable.Dispose()

                    Tree_gruppi.Nodes.Clear()
                    ' The root node has key "0" and no tag, so selecting it sets CurrentGroupTag
                    ' to "" and shows the channels of all groups.
                    Tree_gruppi.Nodes.Add("0", Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "ALL", Nothing)))

                    For irow As Integer = 0 To irowview.Rows.Count - 1
                        AddNode(Tree_gruppi.Nodes("0"), irowview.Rows.Item(irow))
                    Next

                    If irowview.Rows.Count > 0 Then
                        Tree_gruppi.Nodes("0").ExpandAll()

                        ' Reselects the group saved in CurrentLanguage by the last SelezioneOk.
                        ' Only direct children of the root are searched, and the root is selected
                        ' when none matches.
                        Dim bselectedfound As Boolean
                        bselectedfound = False
                        For Each chilrendnode As TreeNode In Tree_gruppi.Nodes.Item(0).Nodes

                            If CStr(chilrendnode.Tag) = CurrentLanguage Then
                                Tree_gruppi.SelectedNode = chilrendnode
                                CurrentGroupTag = CurrentLanguage
                                bselectedfound = True
                                Exit For
                            End If
                        Next

                        If bselectedfound = False Then
                            Tree_gruppi.SelectedNode = Tree_gruppi.Nodes("0")
                        End If
                        Splitter_Gruppi_caanali.Panel1Collapsed = False
                    Else
                        Splitter_Gruppi_caanali.Panel1Collapsed = True
                    End If

                End If

            End If
        Else
            Splitter_Gruppi_caanali.Panel1Collapsed = True
        End If

        Tree_gruppi.Enabled = True
    End Sub

    ''' <summary>
    ''' Places a group under its deepest existing ancestor by walking the dotted ID prefixes, e.g.
    ''' "1.2.3" checks "1", then "1.2", then "1.2.3". Each prefix found anywhere below the current
    ''' node becomes the new parent. A node keyed and tagged with the full ID is added only at the
    ''' last segment, and only when no node carries that tag yet. A missing middle prefix adds no
    ''' node.
    ''' </summary>
    Public Sub AddNode(ByVal radice As TreeNode, ByVal riga As DataRow)
        Dim idgruppo As String = CStr(riga.Item("ID"))
        Dim testo As String = CStr(riga.Item(LangNameColumn))
        Dim icompletepath As String
        Dim arrIDGRUPPO() As String = Split(idgruppo, ".")
        icompletepath = arrIDGRUPPO(0)

        For iloop As Integer = 0 To UBound(arrIDGRUPPO)
            If iloop > 0 Then
                icompletepath = icompletepath & "." & arrIDGRUPPO(iloop)
            End If
            Dim bNodoEsiste As Boolean = False
            Dim newnode As TreeNode
            newnode = GetNodeByTag(radice, icompletepath)
            bNodoEsiste = (Not newnode Is Nothing)
            If bNodoEsiste Then
                radice = newnode
            End If


            If Not bNodoEsiste Then
                If iloop < UBound(arrIDGRUPPO) Then
                Else
                    Dim newtestonode As TreeNode
                    newtestonode = radice.Nodes.Add(idgruppo, testo)
                    newtestonode.Tag = idgruppo

                End If
            Else
                ' When the full ID already exists, a node tagged with the display text gets the ID
                ' as its tag if its own tag is empty.
                If iloop = UBound(arrIDGRUPPO) Then
                    Dim onode As TreeNode
                    onode = GetNodeByTag(radice, testo)
                    If CStr(onode.Tag) = "" Then
                        onode.Tag = idgruppo
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Binds ListaCanali to the device table named by CurrentConfig.TableName, filtered, ordered
    ''' and laid out for the current mode. The grid is hidden while this runs and shown only when
    ''' the table exists, so a missing table or a failed load leaves it hidden. Column widths are
    ''' restored last.
    ''' </summary>
    Public Sub AggiornaListaCanali(ByVal ControlloDataGridView As DBDataGridView)
        ListaCanali.Visible = False
        If setCurrentDtb(FileNameApertoDallUltimoRibaltamento, AppContext.AppContext.DeviceCatalog) Then


            Dim myDeviceMAIN As String
            Dim BDeviceIsMain As Boolean = False
            myDeviceMAIN = ""
            Dim DeviceDS As Data.DataSet = CurrentDeviceDataSet()
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, IsGridVisible, BDeviceIsMain, True, True, DeviceDS, CurrentDeviceIsEncrypted(), AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FileNameApertoDallUltimoRibaltamento), myDeviceMAIN)


            Dim btabespcf As Boolean = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(myDeviceMAIN).ElfOriented
            CurrentConfig.ElfOriented = btabespcf
            If CurrentDeviceDataSet.Tables.Contains(CurrentConfig.TableName) Then
                Dim currentDtb As Data.DataTable
                currentDtb = CurrentDeviceDataSet.Tables.Item(CurrentConfig.TableName)

                ' Resets the shared view's filter left over from AggiornaListaGruppi before the
                ' new filter is set.
                CurrentChannelBaseView = GetDataView(CurrentConfig.TableName)
                CurrentChannelBaseView.RowFilter = ""
                Dim replaceproperties(CurrentChannelBaseView.Table.Columns.Count - 1) As Boolean
                Dim icolumns As Integer
                Dim CurrentColumn As Data.DataColumn
                For icolumns = CurrentChannelBaseView.Table.Columns.Count - 1 To 0 Step -1
                    CurrentColumn = CurrentChannelBaseView.Table.Columns.Item(icolumns)
                    Select Case CurrentColumn.ColumnName
                        Case "FactoryName"
                            replaceproperties(icolumns) = True
                        Case LangNameColumn
                            replaceproperties(icolumns) = True
                        Case LangDescColumn
                            replaceproperties(icolumns) = True
                        Case "TabAdr"
                            replaceproperties(icolumns) = True
                        Case "Type"
                            replaceproperties(icolumns) = True
                        Case "Address"
                            If Not btabespcf Then
                                replaceproperties(icolumns) = False
                            Else
                                replaceproperties(icolumns) = True
                            End If
                        Case "OffsetByte"
                            If Not btabespcf Then
                                replaceproperties(icolumns) = True
                            Else
                                replaceproperties(icolumns) = False
                            End If
                        Case "NByte"
                            replaceproperties(icolumns) = True
                        Case "CalibrationTypeID"
                            replaceproperties(icolumns) = True
                        Case "GroupID"
                            replaceproperties(icolumns) = True
                        Case "Open"
                            replaceproperties(icolumns) = True
                        Case "Validated"
                            If btabespcf Then
                                replaceproperties(icolumns) = True
                            Else
                                replaceproperties(icolumns) = False
                            End If
                        Case Else
                            replaceproperties(icolumns) = False
                    End Select
                Next


                Dim aDeviceIndex As Integer
                ' Reads the catalog index of the selected device row, so a device row must be
                ' selected before this runs.
                aDeviceIndex = CInt(ListaDevice.Rows.Item(ListaDevice.SelectedCells.Item(0).RowIndex).Cells("DeviceIndexColumn").Value)
                Dim EncryptedDevice As Boolean
                Dim ProtectedDevice As Boolean
                AppContext.AppContext.DeviceCatalog.GetDeviceIsEncrypted(aDeviceIndex, EncryptedDevice, ProtectedDevice)
                Dim myfilter As String
                myfilter = ""


                ' Example of a full filter, for an ELF-oriented encrypted device in calibration
                ' mode with descriptor A1 and group G1: "(CalibrationTypeID = 'A1') AND
                ' (Validated=true) AND (GroupID LIKE '%G1%') AND (Open = True)".
                If CurrentConfig.OddTypesOnly Then
                    myfilter = "(Type % 2 = 1)"

                Else
                    If CurrentConfig.CalibrationMode Then
                        myfilter = "(CalibrationTypeID = '" & ListaDescrittori.Text & "')"
                    Else
                        myfilter = "((Type % 2 = 0))"
                    End If
                End If
                If btabespcf Then
                    If CurrentChannelBaseView.Table.Columns.Contains("Validated") Then
                        'filtro per visualizzare solo le modifiche confermate
                        If myfilter = "" Then
                            myfilter = "(Validated=true)"
                        Else
                            myfilter = myfilter & " AND (Validated=true)"
                        End If
                    End If
                End If

                ' A group tag that is no longer in the Groups table, or any tag on a device
                ' without a Groups table, is cleared before it reaches the filter.
                If Not CurrentGroupTag = "" Then
                    If CurrentDeviceDataSet.Tables.Contains("Groups") Then
                        If CurrentDeviceDataSet.Tables("Groups").Select("ID='" & CurrentGroupTag & "'").Length = 0 Then
                            CurrentGroupTag = ""
                        End If
                    Else
                        CurrentGroupTag = ""

                    End If
                End If
                If Not CurrentGroupTag = "" Then
                    If CurrentChannelBaseView.Table.Columns.Contains("GroupID") Then

                        If Not myfilter = "" Then
                            myfilter = myfilter & " AND "
                        End If
                        myfilter = myfilter & "(GroupID LIKE '%" & CurrentGroupTag & "%') "
                    End If
                End If

                If EncryptedDevice Then
                    If CurrentChannelBaseView.Table.Columns.Contains("Open") Then
                        If Not myfilter = "" Then
                            myfilter = myfilter & " AND "
                        End If
                        myfilter = myfilter & "(Open = True)"
                    End If
                End If
                'creazione datagridview
                CurrentChannelBaseView.RowFilter = myfilter
                ListaCanali.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                ' Rows are ordered by TabAdr when the table has that column; otherwise no order
                ' field is passed.
                Dim orderfields As New Generic.List(Of String)
                If CurrentChannelBaseView.Table.Columns.Contains("TabAdr") Then
                    orderfields.Add("TabAdr")
                End If

                DorroLio.EFIDbModule.CollegaViewAGriglia_conOrdinamento(CurrentChannelBaseView, ListaCanali, orderfields)

                ' Hides every bound column outside the known set. Address and Validated are
                ' visible only for ELF-oriented devices, though the layout below can hide them
                ' again.
                For idatagridview As Integer = 0 To ListaCanali.ColumnCount - 1

                    Select Case ListaCanali.Columns.Item(idatagridview).Name
                        Case "FactoryName"
                        Case LangNameColumn
                        Case LangDescColumn
                        Case "TabAdr"
                        Case "Type"
                        Case "Address"
                            If btabespcf Then
                                ListaCanali.Columns.Item("Address").Visible = True
                            Else
                                ListaCanali.Columns.Item("Address").Visible = False
                            End If
                        Case "NByte"
                        Case "CalibrationTypeID"
                        Case "GroupID"
                        Case "Open"
                        Case "Validated"
                            If btabespcf Then
                                ListaCanali.Columns.Item("Validated").Visible = True
                            Else
                                ListaCanali.Columns.Item("Validated").Visible = False
                            End If

                        Case Else
                            ListaCanali.Columns.Item(idatagridview).Visible = False
                    End Select
                Next

                Dim iLastDisplayIndex As Short
                If btabespcf Then
                    iLastDisplayIndex = 0
                Else
                    iLastDisplayIndex = 1
                End If
                Dim iInserterIndex As Integer = 0
                ' In multi-selection mode a Chk column takes display index 0, and the other
                ' columns follow from 1.
                If CurrentConfig.SingleSelection = False Then
                    Dim ChkColumn As New DataGridViewCheckBoxColumn
                    ChkColumn.Name = "Chk"
                    ChkColumn.HeaderText = ""
                    ChkColumn.Width = 30
                    ListaCanali.Columns.Add(ChkColumn)
                    ChkColumn.DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                End If

                ' ELF-oriented order: FactoryName, Address, OffsetByte (hidden), NByte, name,
                ' description, TabAdr, then Type and Validated, both hidden. OffsetByte, TabAdr
                ' and Validated are placed only when present; the other columns are expected to
                ' exist.
                If btabespcf Then
                    '----------------------------
                    ListaCanali.Columns.Item("FactoryName").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_SOURCENAME_COLUMN", Nothing))
                    ListaCanali.Columns.Item("FactoryName").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    '----------------------------
                    ListaCanali.Columns.Item("Address").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_ADDRESS_COLUMN", Nothing))
                    ListaCanali.Columns.Item("Address").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    If ListaCanali.Columns.Contains("OffsetByte") Then
                        ListaCanali.Columns.Item("OffsetByte").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_OFFSETBYTE_COLUMN", Nothing))
                        ListaCanali.Columns.Item("OffsetByte").DisplayIndex = iInserterIndex
                        ListaCanali.Columns.Item("OffsetByte").Visible = False
                        iInserterIndex = iInserterIndex + 1
                    End If

                    ListaCanali.Columns.Item("NByte").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_SIZE_COLUMN", Nothing))
                    ListaCanali.Columns.Item("NByte").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1


                    ListaCanali.Columns.Item(LangNameColumn).HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_LANGNAME_COLUMN", Nothing))
                    ListaCanali.Columns.Item(LangNameColumn).DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    ListaCanali.Columns.Item(LangDescColumn).HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_LANGDESCRIPTION_COLUMN", Nothing))
                    ListaCanali.Columns.Item(LangDescColumn).DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    If ListaCanali.Columns.Contains("TabAdr") Then
                        ListaCanali.Columns.Item("TabAdr").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_INDEX_COLUMN", Nothing))
                        ListaCanali.Columns.Item("TabAdr").DisplayIndex = iInserterIndex
                        iInserterIndex = iInserterIndex + 1
                    End If

                    ListaCanali.Columns.Item("Type").Visible = False
                    ListaCanali.Columns.Item("Type").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    If CurrentChannelBaseView.Table.Columns.Contains("Validated") Then
                        ListaCanali.Columns.Item("Validated").Visible = False
                        ListaCanali.Columns.Item("Validated").DisplayIndex = iInserterIndex
                        iInserterIndex = iInserterIndex + 1
                    End If
                Else



                    ' Order for other devices: TabAdr, FactoryName, OffsetByte, name, description,
                    ' then NByte and Type, both hidden.
                    If ListaCanali.Columns.Contains("TabAdr") Then
                        ListaCanali.Columns.Item("TabAdr").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_INDEX_COLUMN", Nothing))
                        ListaCanali.Columns.Item("TabAdr").DisplayIndex = iInserterIndex
                        iInserterIndex = iInserterIndex + 1
                    End If

                    ListaCanali.Columns.Item("FactoryName").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_SOURCENAME_COLUMN", Nothing))
                    ListaCanali.Columns.Item("FactoryName").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1
                    If ListaCanali.Columns.Contains("OffsetByte") Then
                        ListaCanali.Columns.Item("OffsetByte").HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_OFFSETBYTE_COLUMN", Nothing))
                        ListaCanali.Columns.Item("OffsetByte").DisplayIndex = iInserterIndex
                        iInserterIndex = iInserterIndex + 1
                    End If

                    ListaCanali.Columns.Item(LangNameColumn).HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_LANGNAME_COLUMN", Nothing))
                    ListaCanali.Columns.Item(LangNameColumn).DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1


                    ListaCanali.Columns.Item(LangDescColumn).HeaderText = Trim(AppContext.AppContext.LoadPhrase("frmDeviceChannel", "CHANNEL_LANGDESCRIPTION_COLUMN", Nothing))
                    ListaCanali.Columns.Item(LangDescColumn).DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1

                    ListaCanali.Columns.Item("NByte").Visible = False
                    ListaCanali.Columns.Item("NByte").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1
                    ListaCanali.Columns.Item("Type").Visible = False
                    ListaCanali.Columns.Item("Type").DisplayIndex = iInserterIndex
                    iInserterIndex = iInserterIndex + 1
                End If


                ' GroupID and Open only feed the filter and are never shown.
                If CurrentChannelBaseView.Table.Columns.Contains("GroupID") Then
                    ListaCanali.Columns.Item("GroupID").Visible = False
                End If

                If CurrentChannelBaseView.Table.Columns.Contains("Open") Then
                    ListaCanali.Columns.Item("Open").Visible = False
                End If

                ' Saved widths are applied after binding and layout.
                LeggiSizeColonne()
                ListaCanali.Visible = True
            End If
        End If

    End Sub


    ''' <summary>
    ''' Selects the first row whose FactoryName equals the given name, scrolls to it and returns
    ''' True. When no row matches, it returns False and changes nothing. The TabAdr and OffsetByte
    ''' variants below work the same way on those columns, which must exist in the grid.
    ''' </summary>
    Public Function RicercaCanalePerNome(ByVal ChannelName As String) As Boolean
        Dim binfounique As Boolean = False
        For Each arow As DataGridViewRow In ListaCanali.Rows
            If StrComp(CStr(arow.Cells.Item("FactoryName").Value), ChannelName) = 0 Then
                arow.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = arow.Index
                binfounique = True
                Exit For
            End If
        Next
        Return binfounique

    End Function
    Public Function RicercaCanalePerTabAdr(ByVal ChannelIndex As Integer) As Boolean
        Dim binfounique As Boolean = False
        For Each arow As DataGridViewRow In ListaCanali.Rows
            If CInt(arow.Cells.Item("TabAdr").Value) = ChannelIndex Then
                arow.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = arow.Index
                binfounique = True
                Exit For
            End If
        Next
        Return binfounique

    End Function

    Public Function RicercaCanalePerOffsetByte(ByVal OffsetByte As Integer) As Boolean
        Dim binfounique As Boolean = False
        For Each arow As DataGridViewRow In ListaCanali.Rows
            If CInt(arow.Cells.Item("OffsetByte").Value) = OffsetByte Then
                arow.Selected = True
                ListaCanali.FirstDisplayedScrollingRowIndex = arow.Index
                binfounique = True
                Exit For
            End If
        Next
        Return binfounique

    End Function

    ''' <summary>
    ''' Searches every cell of every row for uppercased, trimmed text that matches the search box
    ''' turned into a Like pattern. The search starts with the row after the current selection and
    ''' wraps around; e.g. with 5 rows and row 3 selected, rows 4, 0, 1, 2, 3 are tried. All rows
    ''' are deselected first, so nothing stays selected when nothing matches.
    ''' </summary>
    Public Sub RicercaSecca_DeviceChannel()
        Dim ripartenzaControllo As Integer
        Dim strMem As String
        Dim businrange As Boolean = False
        Dim strDaRicercare As String
        strDaRicercare = UCase(Trim(TestoDaRicercare.Text))
        strDaRicercare = DialogService.MessageBoxHelper.ToLikePattern(strDaRicercare)
        Dim ridx As Integer
        If ListaCanali.SelectedCells.Count > 0 Then
            ridx = ListaCanali.SelectedCells.Item(0).RowIndex + 1
        Else
            ridx = 0
        End If

        For kskip As Integer = 0 To ListaCanali.Rows.Count - 1
            ListaCanali.Rows(kskip).Selected = False
        Next

        For kGruppoRicerche As Integer = 0 To ListaCanali.Rows.Count - 1
            ' Wraps once: e.g. with 5 rows and start 4, k = 1 gives 5, which becomes 0. The clamps
            ' below leave any index already between 0 and Rows.Count - 1 unchanged.
            ripartenzaControllo = kGruppoRicerche + ridx
            If ripartenzaControllo > ListaCanali.Rows.Count - 1 Then
                ripartenzaControllo = ripartenzaControllo - ListaCanali.Rows.Count
            End If
            If ripartenzaControllo < 0 Then
                ripartenzaControllo = 0
            End If
            If ripartenzaControllo > ListaCanali.Rows.Count - 1 Then
                ripartenzaControllo = ListaCanali.Rows.Count - 1
            End If
            Dim drv As DataGridViewRow
            drv = ListaCanali.Rows.Item(ripartenzaControllo)
            For kColumns As Integer = 0 To ListaCanali.Columns.Count - 1
                strMem = UCase(Trim(Convert.ToString(ListaCanali.Rows.Item(ripartenzaControllo).Cells.Item(kColumns).Value)))
                If strMem Like strDaRicercare Then
                    drv.Selected = True
                    ListaCanali.FirstDisplayedScrollingRowIndex = ripartenzaControllo
                    businrange = True
                    Exit For
                End If
            Next
            If businrange Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Ignored while AggiornaListaGruppi rebuilds the tree. Otherwise the clicked group's tag, ""
    ''' for the root, becomes the filter, and calibrations and channels are refreshed.
    ''' </summary>
    Private Sub Tree_gruppi_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_gruppi.AfterSelect
        If Tree_gruppi.Enabled Then
            CurrentGroupTag = CStr(Tree_gruppi.SelectedNode.Tag)

            AggiornaListaCalibrazioni()

            AggiornaListaCanali(ListaCanali)
        End If
    End Sub


#End Region


    ''' <summary>
    ''' Double-click confirms only in single-selection mode; in multi-selection mode rows are picked
    ''' with the Chk column.
    ''' </summary>
    Private Sub ListaCanali_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaCanali.DoubleClick
        If CurrentConfig.SingleSelection Then
            SelezioneOk()
        End If
    End Sub

    Private Sub ListaDevice_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub

    ''' <summary>
    ''' Toggles the Chk cell by hand on each content click and colours a checked row gold, or an
    ''' unchecked row back to the window colour. Clicks on the header row, index -1, are ignored.
    ''' </summary>
    Private Sub ListaCanali_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaCanali.CellContentClick
        If Not CurrentConfig.SingleSelection Then
            If ListaCanali.Columns.Item(e.ColumnIndex).Name = "Chk" AndAlso e.RowIndex >= 0 Then
                ListaCanali.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = Not CBool(ListaCanali.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value)
                If CBool(ListaCanali.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value) Then
                    ListaCanali.Rows.Item(e.RowIndex).DefaultCellStyle.BackColor = Color.Gold

                Else
                    ListaCanali.Rows.Item(e.RowIndex).DefaultCellStyle.BackColor = SystemColors.Window

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancels: clears every device, channel and calibration field of CurrentConfig and leaves
    ''' ColumnDefinitions as one reset entry, so callers see no selection. Column widths are still
    ''' saved.
    ''' </summary>
    Public Sub EsciAnnullando()
        CurrentConfig.ChannelName = ""
        CurrentConfig.DeviceName = ""
        CurrentConfig.ChannelDescription = ""
        CurrentConfig.CalibrationDescriptor = ""
        CurrentConfig.CalibrationTableIndex = 0
        CurrentConfig.CalibrationCategory = 0
        ColumnDefinitions = New ColumnDefinition(0) {}
        ColumnDefinitions(0).Reset()
        ScriviSizeColonne()

        Me.Close()
    End Sub

    Private Sub CancelB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelB.Click
        EsciAnnullando()
    End Sub

    Private Sub SelectB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectB.Click
        SelezioneOk()

    End Sub

    ''' <summary>
    ''' Confirms the dialog, but returns without closing when nothing is picked. That means no
    ''' checked Chk row in multi-selection, no selected channel row in single selection, or no
    ''' selected device row without channel selection. A line or bit-rate mismatch with the machine
    ''' only shows a message and does not stop the confirmation.
    ''' </summary>
    Public Sub SelezioneOk()
        Dim selectedLine As String
        Dim selectedBitRate As Integer
        If CurrentConfig.ChannelSelection Then
            If Not CurrentConfig.SingleSelection Then
                Dim Esci As Boolean = False
                If ListaCanali.Visible Then
                    'controllo se c'è una check selezionata nella lista
                    For i As Integer = 0 To ListaCanali.Rows.Count - 1
                        If CBool(ListaCanali.Rows(i).Cells("Chk").Value) Then
                            Esci = True
                            Exit For
                        End If
                    Next
                End If
                If Not Esci Then
                    Exit Sub
                End If
            Else
                If ListaCanali.SelectedRows.Count = 0 Then
                    Exit Sub
                End If
            End If
        Else
            If ListaDevice.SelectedRows.Count = 0 Then
                Exit Sub
            End If
        End If
        ' Reads the selected device row. In channel mode the checks above look only at the channel
        ' grid, not at the device grid.
        selectedLine = CStr(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells("Line").Value)
        selectedBitRate = CInt(Val(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells("BitRate").Value))

        ' Shows message 196 when a known machine line differs from the device's line. Message 195
        ' below follows when a known bit rate differs, e.g. machine 500 against device 250. Both
        ' are OK-only notices.
        If Not MachineLine = "" And Not selectedLine = MachineLine Then
            Dim aDeviceName() As String
            ReDim aDeviceName(-1)
            Dim aResult As Microsoft.VisualBasic.MsgBoxResult
            aResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 196, aDeviceName)
        End If
        If MachineBitRate > 0 And Not selectedBitRate = MachineBitRate Then
            Dim aDeviceName() As String
            ReDim aDeviceName(-1)
            Dim aResult As Microsoft.VisualBasic.MsgBoxResult
            aResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 195, aDeviceName)
        End If


        ' Remembers the device name uppercased and without its extension, e.g. "dev1.xml" becomes
        ' "DEV1".
        ClientHelpers.ClientUtilityModule.RememberDevice(UCase(IO.Path.GetFileNameWithoutExtension(UCase(CStr(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells.Item("FileName").Value)))))
        ' The calibration fields are copied from the pickers in every mode.
        CurrentConfig.CalibrationDescriptor = ListaDescrittori.Text
        CurrentConfig.CalibrationTableIndex = ListaTabelle.SelectedIndex
        CurrentConfig.CalibrationCategory = CurrentCategory
        If CurrentConfig.ChannelSelection Then
            If Not CurrentConfig.SingleSelection Then
                ' Builds ColumnDefinitions from the checked rows in grid order, growing the array
                ' by one entry per row from index -1, so three checked rows give entries 0 to 2.
                ' Each entry is reset and then filled. Name comes from FactoryName; Position,
                ' Offset and Alignment come from OffsetByte, NByte and TabAdr when those columns
                ' exist. Label and Tooltip come from the language columns.
                Dim idxarray As Integer = -1
                If ListaCanali.Visible Then
                    For i As Integer = 0 To ListaCanali.Rows.Count - 1
                        If CBool(ListaCanali.Rows(i).Cells("Chk").Value) Then
                            idxarray = idxarray + 1
                            ReDim Preserve ColumnDefinitions(idxarray)
                            ColumnDefinitions(idxarray).Reset()
                            ColumnDefinitions(idxarray).Name = CStr(ListaCanali.Rows(i).Cells("FactoryName").Value)
                            If ListaCanali.Columns.Contains("OffsetByte") Then
                                ColumnDefinitions(idxarray).Position = CInt(ListaCanali.Rows(i).Cells("OffsetByte").Value)
                            End If
                            If ListaCanali.Columns.Contains("NByte") Then
                                ColumnDefinitions(idxarray).Offset = CInt(ListaCanali.Rows(i).Cells("NByte").Value)
                            End If
                            If ListaCanali.Columns.Contains("TabAdr") Then
                                ColumnDefinitions(idxarray).Alignment = CInt(CStr(ListaCanali.Rows(i).Cells("TabAdr").Value))
                            End If
                            ColumnDefinitions(idxarray).Label = CStr(ListaCanali.Rows(i).Cells(LangNameColumn).Value)
                            ColumnDefinitions(idxarray).Tooltip = CStr(ListaCanali.Rows(i).Cells(LangDescColumn).Value)
                        End If
                    Next
                End If
            Else
                ' Single selection: one entry built from the selected row and filled the same way.
                ReDim ColumnDefinitions(0)
                ColumnDefinitions(0).Reset()
                ColumnDefinitions(0).Name = CStr(ListaCanali.SelectedRows(0).Cells("FactoryName").Value)
                If ListaCanali.Columns.Contains("OffsetByte") Then
                    ColumnDefinitions(0).Position = CInt(ListaCanali.SelectedRows(0).Cells("OffsetByte").Value)
                End If
                If ListaCanali.Columns.Contains("NByte") Then
                    ColumnDefinitions(0).Offset = CInt(ListaCanali.SelectedRows(0).Cells("NByte").Value)
                End If
                If ListaCanali.Columns.Contains("TabAdr") Then
                    ColumnDefinitions(0).Alignment = CInt(CStr(ListaCanali.SelectedRows(0).Cells("TabAdr").Value))
                End If
                ColumnDefinitions(0).Label = CStr(ListaCanali.SelectedRows(0).Cells(LangNameColumn).Value)
                ColumnDefinitions(0).Tooltip = CStr(ListaCanali.SelectedRows(0).Cells(LangDescColumn).Value)

            End If
        End If

        ScriviSizeColonne()
        ' Saves the selected group so that AggiornaListaGruppi can reselect it next time.
        CurrentLanguage = CurrentGroupTag

        Me.Close()


    End Sub

#Region "Click, double click, select etc..."
    Private Sub ListaDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.DoubleClick
        If Not CurrentConfig.ChannelSelection Then
            SelezioneOk()
        End If
    End Sub

    ''' <summary>
    ''' Ignored while AggiornaListaDevices rebuilds the grid. Selecting a red, set-aside row shows
    ''' message 96. With the channel panel open, choosing a device other than the configured one
    ''' clears the stored calibration choice. The same refresh chain and channel reselection as in
    ''' InizializzazioneDevices then follow.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged
        If bCreaDataGrid Then Exit Sub
        Dim strMessage() As String
        ReDim strMessage(-1)
        If ListaDevice.SelectedCells.Count > 0 Then
            If ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells.Item("FileName").Style.BackColor = Color.Red Then
                Dim aResult As Microsoft.VisualBasic.MsgBoxResult
                aResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.OkOnly, 96, strMessage)


            End If
        End If

        If SplitDeviceChannel.Panel2Collapsed = False AndAlso ListaDevice.SelectedCells.Count > 0 Then

            If Not CStr(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells.Item("FileName").Value) = CurrentConfig.DeviceName Then
                CurrentConfig.CalibrationDescriptor = ""
                CurrentConfig.CalibrationTableIndex = 0
                CurrentConfig.CalibrationCategory = 0

            End If
            FileNameApertoDallUltimoRibaltamento = CStr(ListaDevice.Rows(ListaDevice.SelectedCells.Item(0).RowIndex).Cells.Item("FileName").Value)
            AggiornaListaGruppi()
            AggiornaListaDescrittori(0)
            AggiornaListaCalibrazioni()
            AggiornaListaDescrittori(ListaTabelle.SelectedIndex + 1)
            AggiornaListaCanali(ListaCanali)
            If CurrentConfig.ElfOriented Then
                If Not ColumnDefinitions(0).Name = "" Then
                    RicercaCanalePerNome(ColumnDefinitions(0).Name)

                Else
                    If Not ColumnDefinitions(0).Alignment < 0 Then
                        RicercaCanalePerTabAdr(ColumnDefinitions(0).Alignment)

                    End If
                End If
            Else
                If Not ColumnDefinitions(0).Position < 0 Then
                    RicercaCanalePerOffsetByte(ColumnDefinitions(0).Position)

                Else
                    If Not ColumnDefinitions(0).Alignment < 0 Then
                        RicercaCanalePerTabAdr(ColumnDefinitions(0).Alignment)

                    End If
                End If

            End If

            If CurrentConfig.CalibrationMode Then
                If ListaDescrittori.Items.Count > 0 Then
                    If ListaDescrittori.SelectedIndex < 0 Then
                        ListaDescrittori.SelectedIndex = 0
                        ListaDescrittori.Text = ListaDescrittori.Items.Item(0).ToString
                    End If
                End If
            End If
        End If
    End Sub


#End Region

#Region "Configuration Methods"

    ''' <summary>
    ''' Ignored while AggiornaListaDescrittori fills the list, and when no device is listed. A new
    ''' descriptor refreshes groups, tables and channels only when both channel selection and
    ''' calibration mode are on. They run in that order because each reads CurrentDescriptor or the
    ''' descriptor text.
    ''' </summary>
    Private Sub ListaDescrittori_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaDescrittori.SelectedIndexChanged
        If bLoadingDescriptors Then Exit Sub
        '*******************************************************************************
        If Not ListaDevice.Rows.Count = 0 Then

            If CurrentConfig.ChannelSelection And CurrentConfig.CalibrationMode Then


                CurrentDescriptor = ListaDescrittori.Text

                AggiornaListaGruppi()
                AggiornaListaCalibrazioni()

                AggiornaListaCanali(ListaCanali)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills the table picker for the current descriptor. The descriptor's Category in
    ''' CalibrationTypes selects the MemoryMap rows with that CalibrationType, and the picker lists
    ''' "1" to n. CurrentTableIndex is kept when in range, else 0 is used; e.g. 3 tables and index 5
    ''' give "1". The picker is shown only with more than one table. Nothing changes for the
    ''' Channels table, an unknown descriptor or a failed load, and without matching MemoryMap rows
    ''' the list keeps its old items.
    ''' </summary>
    Public Sub AggiornaListaCalibrazioni()
        Dim indelimitatoredescrittori As Integer
        If CurrentConfig.TableName = "Channels" Then
        Else
            If setCurrentDtb(FileNameApertoDallUltimoRibaltamento, AppContext.AppContext.DeviceCatalog) Then
                SplitDescrittoreTabella.Panel2Collapsed = True
                Dim DS As Data.DataSet
                DS = CurrentDeviceDataSet()
                If DS.Tables.Contains("CalibrationTypes") Then

                    Dim afilterrow As Data.DataRow() = DS.Tables("CalibrationTypes").Select("ID = '" & CurrentDescriptor & "'")
                    If afilterrow.Length > 0 Then
                        indelimitatoredescrittori = CInt(afilterrow(0)("Category"))
                        Dim arrMemoryMap As Data.DataRow() = DS.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(indelimitatoredescrittori)))


                        If arrMemoryMap.Length > 0 Then
                            ListaTabelle.Items.Clear()
                            For idxcontatore As Integer = 0 To arrMemoryMap.Length - 1
                                ListaTabelle.Items.Add(Trim(Str(idxcontatore + 1)))

                            Next

                            If CurrentTableIndex >= 0 And CurrentTableIndex < ListaTabelle.Items.Count Then
                                ListaTabelle.SelectedIndex = CurrentTableIndex
                            Else
                                ListaTabelle.SelectedIndex = 0
                            End If
                            ListaTabelle.Text = Trim(Str(ListaTabelle.SelectedIndex + 1))
                            CurrentTableIndex = ListaTabelle.SelectedIndex
                            CurrentCategory = indelimitatoredescrittori

                        End If

                        If arrMemoryMap.Length > 1 Then
                            SplitDescrittoreTabella.Panel2Collapsed = False
                        Else
                            SplitDescrittoreTabella.Panel2Collapsed = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region
#Region "TreeView"

#Region "Gestione Gruppi"

    ''' <summary>
    ''' Depth-first search that returns the first node at any depth below ParentNode whose tag, as
    ''' text, equals GroupTag, or Nothing when none does. A node with no tag compares as "", so a
    ''' GroupTag of "" matches the first untagged node.
    ''' </summary>
    Public Function GetNodeByTag(ByVal ParentNode As TreeNode, ByVal GroupTag As String) As TreeNode
        Dim myNode As TreeNode

        For Each myNodeChildren As TreeNode In ParentNode.Nodes
            If CStr(myNodeChildren.Tag) = GroupTag Then
                Return myNodeChildren
            End If
            If myNodeChildren.Nodes.Count > 0 Then
                myNode = GetNodeByTag(myNodeChildren, GroupTag)
                If Not myNode Is Nothing Then Return myNode
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Appends every node below ParentNode to lista in depth-first order, each parent before its
    ''' children. Nodes are added to lista; it is not cleared first.
    ''' </summary>
    Public Sub GetNodeCollection(ByVal ParentNode As TreeNode, ByRef lista As Generic.List(Of TreeNode))

        For Each myNodeChildren As TreeNode In ParentNode.Nodes
            lista.Add(myNodeChildren)
            If myNodeChildren.Nodes.Count > 0 Then
                GetNodeCollection(myNodeChildren, lista)
            End If
        Next

    End Sub

#End Region


#End Region


End Class
End Namespace
