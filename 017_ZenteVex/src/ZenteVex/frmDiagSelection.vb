' Implements a diagnostic panel in which the user picks a device from the ListaDevice tree,
' chooses an action group (TipoAzione 1, 2 or 3 through the INJ, IGN and MFIO buttons), and edits
' per-output ON time, OFF time and repeat count in DActionsGrid. Edits are written back to the
' device's TabDiagOUT table, and GoCommand runs a test that writes those values plus the command
' to the device, waits, reads back status and result, and fills ReportGrid and the Semaforo image.
' The methods share state through ReportDevice (the selected leaf device's file),
' TipoAzione/TipoAzione_string, ParRiga/ParCol, ContaRigheReport and ContaSCANAggPar. The host
' must call Load2 first, which builds the device list, the grids and the first selection. It must
' call ChiusuraControllo on exit, which sends a final reset write when any write happened, stores
' the selected device and raises CloseMe.
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports RemoteDeviceManagementInterface
Imports DiagnosticSession
Imports PriteVia

Namespace ZenteVex
Public Class frmDiagSelection
    Inherits System.Windows.Forms.UserControl
    '=======
    'EVENTS
    '=======
    Public Event CloseMe()
    '========
    'COSTANTI
    '========
    Public Const extern_noLed As Short = 0
    ''' <summary>
    ''' Led codes that ValoreReport accepts in its Led argument and stores in ReportGrid's hidden
    ''' column 6; the all-green check there compares against extern_LedVerde.
    ''' </summary>
    Public Const extern_LedVerde As Short = 1
    Public Const extern_LedRosso As Short = 2
    Public Const extern_LedArancio As Short = 3

    ''' <summary>
    ''' Indices that match the column order ApriReport builds: 0 to 3 are text, 4 is the image
    ''' column, 5 is the hidden result value that ValoreReport reveals on demand, and 6 is the
    ''' hidden led code.
    ''' </summary>
    Public Const ReportColonna_Scope As Integer = 0
    Public Const ReportColonna_OnTime As Integer = 1
    Public Const ReportColonna_OffTime As Integer = 2
    Public Const ReportColonna_Times As Integer = 3
    Public Const ReportColonna_StatusImage As Integer = 4
    Public Const ReportColonna_Value As Integer = 5
    Public Const ReportColonna_ImageValue As Integer = 6

    '========
    'VARIABLI
    '========

    Dim ContaSCANAggPar As Integer

    ''' <summary>
    ''' Caller key returned by Trasforma_CallerName in Load2; it is the key under which the selected
    ''' device is cleared, stored (ChiusuraControllo) and reselected (carica_settaggi_diag).
    ''' </summary>
    Private id_menu As String

    ''' <summary>
    ''' Switches DActionsGrid to action group 1; clicking the group that is already active does
    ''' nothing, so pending values are not reloaded.
    ''' </summary>
    Private Sub INJ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles INJ.Click

        If TipoAzione = 1 Then
            Exit Sub
        End If

        ' Must run before TipoAzione changes, because salva_record looks up the TabDiagOUT row by
        ' the current TipoAzione and the command in the current grid row; swapping the order would
        ' save the old group's edits against the new group's ID.
        salva_record()
        TipoAzione = 1
        TipoAzione_string = INJ.Text

        DActionsGrid.TopLeftHeaderCell.Value = INJ.Text
        Me.Device.Text = ""
        AGGIORNA_LISTA_AZIONI()

    End Sub

    ''' <summary>
    ''' Same flow as INJ_Click for action group 2: save pending edits under the old group, switch,
    ''' clear the label and reload the rows.
    ''' </summary>
    Private Sub IGN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IGN.Click

        If TipoAzione = 2 Then
            Exit Sub
        End If

        salva_record()

        TipoAzione = 2
        TipoAzione_string = IGN.Text

        DActionsGrid.TopLeftHeaderCell.Value = IGN.Text
        Device.Text = ""
        AGGIORNA_LISTA_AZIONI()

    End Sub


    ''' <summary>
    ''' Same flow as INJ_Click for action group 3.
    ''' </summary>
    Private Sub MFIO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MFIO.Click

        If TipoAzione = 3 Then
            Exit Sub
        End If

        salva_record()

        TipoAzione = 3
        TipoAzione_string = MFIO.Text

        DActionsGrid.TopLeftHeaderCell.Value = MFIO.Text
        Me.Device.Text = ""
        AGGIORNA_LISTA_AZIONI()

    End Sub

    ''' <summary>
    ''' Every finished cell edit is persisted at once, so the device XML follows the grid one edit
    ''' at a time.
    ''' </summary>
    Private Sub DActionsGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellEndEdit
        salva_record()
    End Sub

    ''' <summary>
    ''' Keeps the Device label in step with the selected output and remembers the cell for
    ''' controlla_tempi.
    ''' </summary>
    Private Sub DActionsGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellEnter

        EvidenziaDevice()

        ' ParRiga/ParCol hold the last entered cell; AGGIORNA_LISTA_AZIONI resets both to 1, the
        ' first data row, whenever the rows are rebuilt.
        ParRiga = DActionsGrid.CurrentCell.RowIndex
        ParCol = DActionsGrid.CurrentCell.ColumnIndex

    End Sub

    Private Sub DActionsGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DActionsGrid.Leave
        controlla_tempi()
    End Sub

    ''' <summary>
    ''' Wired to the control's Load event by its Handles clause; it zeroes ContaSCANAggPar, the
    ''' count of writes sent to the device, so Reset_ECU_dopo_Diag skips its closing write until a
    ''' test or reset has written something.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ContaSCANAggPar = 0
    End Sub

    ''' <summary>
    ''' Entry point the host calls after creating the control. It sets the title and language, fills
    ''' and filters the device list, restores the last selected device, prepares an empty action
    ''' grid and finally starts MyTimer, whose ticks keep trying SelezioneDevice.
    ''' </summary>
    Sub Load2(ByVal id_menu As String)

        Me.id_menu = EFIDbModule.Trasforma_CallerName(id_menu)


        EvneZa.Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)

        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)

        ' Fills ListaDevice before any selection logic runs; the later CountRows test and
        ' carica_settaggi_diag both depend on the rows it loads.
        AGGIORNA_LISTA_DIR_DIAG()

        ' Everything starts disabled; SelezioneDevice enables only the group buttons whose IDs
        ' exist in the selected device's TabDiagOUT, and AGGIORNA_LISTA_AZIONI enables the grid
        ' and GoCommand only when it loaded rows.
        GoCommand.Enabled = False

        INJ.Enabled = False
        IGN.Enabled = False
        MFIO.Enabled = False
        DActionsGrid.Enabled = False

        ' With no devices listed, message 99 is shown, but the method still continues and leaves
        ' the controls disabled.
        If ApplicationContext.ConfigLocations.CountRows(ListaDevice) = 0 Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
        End If

        'carico memorizzazione testatine colonne, color etc...
        carica_settaggi_diag()

        'carico liste per comando diag
        DActionsGrid.Columns.Clear()
        ' Three visible columns (ON time, OFF time, repeat count) plus a hidden fourth column;
        ' AGGIORNA_LISTA_AZIONI rebuilds the same layout each time it reloads.
        DActionsGrid.Columns.Add("0", _Testo_102.Text)
        DActionsGrid.Columns.Add("1", _Testo_103.Text)
        DActionsGrid.Columns.Add("2", _Testo_104.Text)
        DActionsGrid.Columns.Add("3", "")
        DActionsGrid.Columns(3).Visible = False

        Dim elemento_colonne As DataGridViewColumn
        For Each elemento_colonne In DActionsGrid.Columns
            elemento_colonne.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Row 0 is kept as a hidden placeholder so the header row shows; real outputs start at row
        ' 1, which is why GoCommand_Click and EvidenziaDevice ignore RowIndex 0.
        DActionsGrid.Rows.Clear()
        'alloco almeno una riga per fare apparire la riga di intestazione
        DActionsGrid.Rows.Add(2)
        DActionsGrid.Rows(0).Visible = False

        ReportDevice = ""

        ' Group 1 is the starting default, but SelezioneDevice overwrites it with the lowest group
        ' ID present in the selected device's table.
        TipoAzione = 1

        TipoAzione_string = INJ.Text
        DActionsGrid.TopLeftHeaderCell.Value = INJ.Text

        ' Applies the restored selection: resolves ReportDevice, enables the available group
        ' buttons and loads the action rows.
        SelezioneDevice()

        ' The timer starts last, so Timer1_Tick cannot call SelezioneDevice while Load2 is still
        ' building the grids.
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Shutdown sequence the host must run before removing the control; the order matters because
    ''' Reset_ECU_dopo_Diag needs ReportDevice and ContaSCANAggPar still intact, and CloseMe is
    ''' raised only after all cleanup.
    ''' </summary>
    Sub ChiusuraControllo()

        ' Turns off the main form's file watcher events before the reset write and settings update
        ' run.
        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False

        ' Sends the closing &HFF command write, but only when a device is selected and
        ' ContaSCANAggPar shows that writes were made.
        Reset_ECU_dopo_Diag()

        ' The stored selection is cleared first and rewritten below only when a row is selected,
        ' so closing with no selection leaves nothing stored under id_menu.
        DeviceProgramming.ProgrammingConstants.ClearSettings(id_menu, "Device")

        ' Saves the selected row's device file and unique ID under id_menu and "Device", the same
        ' pair carica_settaggi_diag passes to SelectDeviceRow on the next Load2.
        If ApplicationContext.ConfigLocations.CountRows(Me.ListaDevice) > 0 And Me.ListaDevice.SelectedRows.Count > 0 Then
            Dim RigaSelezionataSuGrid As Integer = ListaDevice.SelectedRows.Item(0).Index
            Dim DeviceIndex As Integer = Me.ListaDevice.Rows(RigaSelezionataSuGrid).Cells("DeviceIndexColumn").Value
            Dim DeviceFileFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, RigaSelezionataSuGrid)
            ApplicationContext.ConfigLocations.ResetCallbackMenuBack(id_menu, "Device", DeviceFileFullPath, StartupModule.SharedData.GetIdUnicoDaRiga(DeviceIndex))
        End If

        ' Disabling the list and MyTimer stops Timer1_Tick and ListaDevice_SelectionChanged from
        ' calling SelezioneDevice after the control has closed.
        ListaDevice.Enabled = False

        MyTimer.Enabled = False

        ' The main form's timer is switched back on if it was stopped, before the host is told to
        ' close.
        If Not AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled Then
            AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        End If

        RaiseEvent CloseMe()

    End Sub

    Public Sub controlla_tempi()

        Dim message_ricevuto As String
        Dim riga As Integer
        Dim col As Integer

        riga = ParRiga
        col = ParCol
        message_ricevuto = Trim(CStr(DActionsGrid.Rows(riga).Cells(col).Value))

        Select Case col
            Case DiagOffTimeGrid
        End Select

    End Sub

    ''' <summary>
    ''' Writes the current DActionsGrid row back to the device XML. It reloads the device, finds the
    ''' TabDiagOUT row with ID = TipoAzione and COMMAND = the row's hidden command, and compares
    ''' each of the three editable cells with the stored value. Each field that differs is
    ''' converted, stored, echoed back to the grid and saved with a separate MyWriteXML_device call,
    ''' so editing all three fields produces three writes.
    ''' </summary>
    Public Sub salva_record()

        Dim RigaCorrenteMemoria As Integer
        ' Uses the grid's current cell, so callers must run it while the edited row is still
        ' current, as the group buttons do before they rebuild the grid.
        RigaCorrenteMemoria = DActionsGrid.CurrentCell.RowIndex

        Dim Command As Integer
        Command = DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagonCommand).Value

        Dim Dmem As New DataSet

        Dim ReadXMLDevice_MacroOK As Boolean

        ' ReportDevice is the file path SelezioneDevice resolved; it is empty when no leaf device
        ' is selected.
        Dim DeviceFileFullPath As String = ReportDevice

        Dim TabDiagOUTFound As Boolean
        Dim DiagViewFound As Boolean = False
        Dim CommandProfilePhase_Append As Boolean = False
        Dim DeviceNameWasStillInXMLLogicName As Boolean
        Dim CommunicationErrorMessage As String

        ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                 StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                 Dmem, _
                 DeviceFileFullPath, _
                 DiagViewFound, _
                 0, _
                 CommandProfilePhase_Append, _
                 False, _
                 0, _
                 0, _
                 True, _
                 DeviceNameWasStillInXMLLogicName, _
                 False, _
                 False)

        If ReadXMLDevice_MacroOK Then

            CommunicationErrorMessage = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(Dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, CommunicationErrorMessage)

            ' The filter picks the stored entry for this group and command; with no match, nothing
            ' is written and the grid keeps the user's text.
            Dim TabDiagOutRows() As DataRow = Dmem.Tables("TabDiagOUT").Select("(ID=" & CStr(TipoAzione) & ") AND (COMMAND=" & Command & ")") 'per prendere la riga del file xml con tutti i dati relativi al comando su cui sono posizionato
            If TabDiagOutRows.Length > 0 Then
                TabDiagOUTFound = True
            End If
            If TabDiagOUTFound Then
                ' Values are compared as strings, so a cell that still shows the stored text
                ' causes no write.
                If CStr(TabDiagOutRows(0).Item("DiagONTimeBits")) <> CStr(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagonTimeGrid).Value) Then
                    Try
                        TabDiagOutRows(0).Item("DiagONTimeBits") = CStr(StringModule.RiduciStringaAULong(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagonTimeGrid).Value))
                    Catch

                    End Try
                    ' The grid is always reset to the stored value after the attempt: if
                    ' RiduciStringaAULong throws, the old value stays in the row and the user's
                    ' text is replaced by it; otherwise the cell shows the converted number.
                    DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagonTimeGrid).Value = TabDiagOutRows(0).Item("DiagONTimeBits")

                    ' The whole dataset is written back, using the device index derived from
                    ' ReportDevice.
                    StartupModule.SharedData.MyWriteXML_device(AppForms.AppContext.MainFormContainer.frmMDI, _
                               StartupModule.RemoteDeviceManager, _
                               Dmem, _
                               StartupModule.SharedData.GetDevice_Index(ReportDevice), _
                               False, _
                               False, _
                               "", _
                               False, _
                               False)

                End If

                ' Same compare, convert, echo and write steps for the OFF time.
                If CStr(TabDiagOutRows(0).Item("DiagOFFTimeBits")) <> CStr(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagOffTimeGrid).Value) Then
                    Try
                        TabDiagOutRows(0).Item("DiagOFFTimeBits") = CStr(StringModule.RiduciStringaAULong(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagOffTimeGrid).Value))
                    Catch

                    End Try
                    DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagOffTimeGrid).Value = TabDiagOutRows(0).Item("DiagOFFTimeBits")

                    StartupModule.SharedData.MyWriteXML_device(AppForms.AppContext.MainFormContainer.frmMDI, _
                                StartupModule.RemoteDeviceManager, _
                                Dmem, _
                                StartupModule.SharedData.GetDevice_Index(ReportDevice), _
                                False, _
                                False, _
                                "", _
                                False, _
                                False)

                End If
                ' Same compare, convert, echo and write steps for the repeat count, which is kept
                ' in DiagTimes and shown in StepsGrid.
                If CStr(TabDiagOutRows(0).Item("DiagTimes")) <> CStr(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(StepsGrid).Value) Then
                    Try
                        TabDiagOutRows(0).Item("DiagTimes") = CStr(StringModule.RiduciStringaAULong(DActionsGrid.Rows(RigaCorrenteMemoria).Cells(StepsGrid).Value))
                    Catch

                    End Try
                    DActionsGrid.Rows(RigaCorrenteMemoria).Cells(StepsGrid).Value = TabDiagOutRows(0).Item("DiagTimes")

                    StartupModule.SharedData.MyWriteXML_device(AppForms.AppContext.MainFormContainer.frmMDI, _
                                    StartupModule.RemoteDeviceManager, _
                                    Dmem, _
                                    StartupModule.SharedData.GetDevice_Index(ReportDevice), _
                                    False, _
                                    False, _
                                    "", _
                                    False, _
                                    False)

                End If

            End If
        End If
        ' The dataset is disposed on every path, including when the read or lookup failed.
        Dmem.Dispose()

    End Sub


    ''' <summary>
    ''' Rebuilds ReportGrid with seven columns whose order the ReportColonna_ constants describe,
    ''' and sets the title and a yellow Semaforo; with ReportVisibile False it does nothing at all.
    ''' </summary>
    Public Sub ApriReport(ByVal TitoloString As String, ByVal ReportVisibile As Boolean)

        If Not ReportVisibile Then
            Exit Sub
        End If

        Titolo.Text = TitoloString

        ' Columns 0 to 3 get localized headers TXT101 to TXT104; column 4 holds led images, and
        ' columns 5 and 6 start hidden.
        ReportGrid.Columns.Clear()
        ReportGrid.Columns.Add("0", DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText(Me.Name, "TXT101", Nothing))
        ReportGrid.Columns.Add("1", DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText(Me.Name, "TXT102", Nothing))
        ReportGrid.Columns.Add("2", DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText(Me.Name, "TXT103", Nothing))
        ReportGrid.Columns.Add("3", DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText(Me.Name, "TXT104", Nothing))

        Dim semaforoColumn As New DataGridViewImageColumn
        semaforoColumn.Name = "4"
        semaforoColumn.HeaderText = ""
        ReportGrid.Columns.Add(semaforoColumn)

        ' Column 5 receives the numeric result; ValoreReport makes it visible and renames its
        ' header when a test reports a result.
        Dim ValoreColonna As Integer = ReportGrid.Columns.Add("5", "")
        ReportGrid.Columns(ValoreColonna).Visible = False

        ' Column 6 stores each row's led code so ValoreReport can check whether all earlier rows
        ' are green.
        Dim ImageColonna As Integer = ReportGrid.Columns.Add("6", DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText(Me.Name, "", Nothing))
        ReportGrid.Columns(ImageColonna).Visible = False

        ReportGrid.Rows.Clear()
        'alloco almeno una riga per fare apparire la riga di intestazione
        ReportGrid.Rows.Add(1)
        ' A hidden placeholder row keeps the header visible on an empty report, as in
        ' DActionsGrid.
        ReportGrid.Rows(0).Visible = False

        For Each elemento_colonne As DataGridViewColumn In ReportGrid.Columns   'collezione delle colonne della datagrid
            elemento_colonne.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        Semaforo.Image = My.Resources.semaforogiallo16x16

    End Sub


    Public Sub AllineaASX(ByVal riga As Integer, ByVal colonna As Integer)

    End Sub

    ''' <summary>
    ''' Puts Contenuto in the header cell of report row Riga, creating the row when it does not
    ''' exist yet. When it creates row 0, it also copies the group name with the command number, and
    ''' the ON, OFF and repeat values of the current DActionsGrid row, so the report's first line
    ''' summarises what was sent.
    ''' </summary>
    Public Sub VoceReport(ByVal Riga As Integer, ByVal Contenuto As String, ByVal ReportVisibile As Boolean)
        If ReportVisibile Then
            ' A row is added only when Riga is past the end; the summary and blank image are
            ' written into the added row r, while the header text always goes to row Riga.
            If ReportGrid.Rows.Count < Riga + 1 Then
                Dim r As Integer
                r = ReportGrid.Rows.Add(1)
                ' Only a newly created row 0 gets the summary; an existing row 0 keeps its cells.
                If Riga = 0 Then
                    'nuovo formato
                    ReportGrid.Rows(r).Cells(0).Value = TipoAzione_string & " (" & CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(DiagonCommand).Value) & ")"
                    ReportGrid.Rows(r).Cells(1).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(DiagonTimeGrid).Value)
                    ReportGrid.Rows(r).Cells(2).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(DiagOffTimeGrid).Value)
                    ReportGrid.Rows(r).Cells(3).Value = CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).Cells(StepsGrid).Value)
                End If
                ' A blank image keeps the image column from showing the default missing-image
                ' glyph.
                ReportGrid.Rows(r).Cells(4).Value = My.Resources.emptyimage
            End If

            ReportGrid.Rows(Riga).HeaderCell.Value = Contenuto
            AllineaASX(Riga, 0)
        End If
    End Sub

    ''' <summary>
    ''' Fills the value side of report row Riga: optional text in column 0, the numeric result in
    ''' column 5 when DiagResultST is not -1, and a led image and code whose colour also drives the
    ''' Semaforo. extern_noLed matches no case and leaves the led and Semaforo untouched.
    ''' </summary>
    Public Sub ValoreReport(ByVal Riga As Integer, ByVal Testo As String, ByVal Led As Short, ByVal DiagResultST As Integer, ByVal RisultatoIntero As ULong, ByVal DiagResultResString As String, ByVal ReportVisibile As Boolean)

        'IMPOSTO OGGETTO GRID
        If ReportVisibile Then

            ' Adds only one row, so callers must fill rows in order, as AzioneTest does.
            If ReportGrid.Rows.Count < Riga + 1 Then
                ReportGrid.Rows.Add(1)
            End If

            If Trim(Testo) <> "" Then
                ReportGrid.Rows.Item(Riga).Cells(0).Value = Testo
                ReportGrid.Rows.Item(Riga).Cells(4).Value = My.Resources.emptyimage
            End If

            ' DiagResultST of -1 marks a device without a result variable; any other value reveals
            ' column 5, headed by DiagResultResString.
            If DiagResultST > -1 Then
                ReportGrid.Columns(5).HeaderText = DiagResultResString
                ReportGrid.Rows.Item(Riga).Cells(5).Value = RisultatoIntero.ToString.Trim
                ReportGrid.Columns(5).Visible = True
            End If

            Select Case Led
                Case extern_LedVerde
                    ReportGrid.Rows.Item(Riga).Cells(4).Value = My.Resources.ledverdeacceso
                    ReportGrid.Rows.Item(Riga).Cells(6).Value = extern_LedVerde
                    ' Semaforo turns green only when rows 1 to Riga-1 all hold the green code; row
                    ' 0 and the current row are not checked. For Riga = 1 the loop is empty, so
                    ' the first green entry turns it green; for Riga = 3, rows 1 and 2 must be
                    ' green. A row with no code converts to 0 and blocks the green light.
                    Dim Tutteverdi As Boolean = True
                    For Indice As Integer = 1 To Riga - 1
                        If CShort(ReportGrid.Rows(Indice).Cells(6).Value) <> extern_LedVerde Then
                            Tutteverdi = False
                            Exit For
                        End If
                    Next
                    If Tutteverdi Then
                        Semaforo.Image = My.Resources.semaforoverde16x16
                    End If
                ' One red entry turns the Semaforo red, and a later green entry turns it green
                ' again only if the check above passes.
                Case extern_LedRosso
                    ReportGrid.Rows.Item(Riga).Cells(4).Value = My.Resources.ledrossoacceso
                    ReportGrid.Rows.Item(Riga).Cells(6).Value = extern_LedRosso
                    Semaforo.Image = My.Resources.semafororosso16x16
                ' The orange code clears the row's text, shows the red led image, stores code 3
                ' and sets the Semaforo yellow.
                Case extern_LedArancio
                    ReportGrid.Rows.Item(Riga).Cells(0).Value = ""
                    ReportGrid.Rows.Item(Riga).Cells(4).Value = My.Resources.ledrossoacceso
                    ReportGrid.Rows.Item(Riga).Cells(6).Value = extern_LedArancio
                    Semaforo.Image = My.Resources.semaforogiallo16x16
            End Select

        End If

    End Sub

    '-------------------------
    Public Sub IniziaTest()

        Dim DataAggPar_String As String = ""

        ' Runs one diagnostic test for the current DActionsGrid row. MyTimer is stopped for the
        ' whole run and restarted at the end. The method writes the repeat count, the OFF time,
        ' the ON time and the command to device addresses in that order, waits long enough for the
        ' sequence to play, then reads status and optional result and appends report rows. A
        ' failed address lookup for the repeat count, OFF time or ON time shows a communication
        ' message and skips every later step.
        MyTimer.Enabled = False

        ' AzioneTest numbers report rows from this counter, so each test starts again at row 0.
        ContaRigheReport = 0

        Dim dmem As New DataSet

        Dim TabDiagOUTFound As Boolean

        Dim RigaCorrenteMemoria As Integer
        Dim RigaCorrenteGridImage As Integer

        RigaCorrenteMemoria = DActionsGrid.CurrentCell.RowIndex
        RigaCorrenteGridImage = DActionsGrid.CurrentCell.ColumnIndex

        Dim Command As Integer
        Dim Riga As Integer
        ' The hidden command cell picks the TabDiagOUT entry, and the header cell (the output
        ' number) is only used for the report title.
        Command = DActionsGrid.Rows(RigaCorrenteMemoria).Cells(DiagonCommand).Value
        Riga = DActionsGrid.Rows(RigaCorrenteMemoria).HeaderCell.Value
        ApriReport(TipoAzione_string & " (" & Trim(Str(Riga)) & ")", True)
        ' Clearing right after ApriReport removes its hidden placeholder row, so the first
        ' AzioneTest entry becomes row 0, which VoceReport fills with the command summary.
        ReportGrid.Rows.Clear()

        'cancello Semaforo/immagine
        Semaforo.Image = My.Resources.emptyimage
        ' Refreshes are forced because the busy wait below blocks the UI thread, and the cleared
        ' report would otherwise not be repainted before the test runs.
        ReportGrid.Refresh()
        Semaforo.Refresh()

        Dim ReadXMLDevice_MacroOK As Boolean

        Dim DeviceFileFullPath As String = ReportDevice

        Dim DiagViewFound As Boolean
        Dim CommandProfilePhase_Append As Boolean = False
        Dim DeviceNameWasStillInXMLLogicName As Boolean
        Dim CommunicationErrorMessage As String

        ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                 StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                 dmem, _
                 DeviceFileFullPath, _
                 DiagViewFound, _
                 0, _
                 CommandProfilePhase_Append, _
                 False, _
                 0, _
                 0, _
                 True, _
                 DeviceNameWasStillInXMLLogicName, _
                 False, _
                 False)

        If ReadXMLDevice_MacroOK Then
            CommunicationErrorMessage = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, CommunicationErrorMessage)
            Dim TabDiagOUT As DataTable = dmem.Tables("TabDiagOUT")
            ' Same lookup as salva_record: the row for the current group and command. With no
            ' match, nothing is sent and no report rows are added.
            Dim TabDiagOutRows() As DataRow = TabDiagOUT.Select("(ID=" & CStr(TipoAzione) & ") AND (COMMAND=" & Command & ")") 'per prendere la riga del file xml con tutti i dati relativi al comando su cui sono posizionato
            If TabDiagOutRows.Length > 0 Then
                TabDiagOUTFound = True
            End If

            If TabDiagOUTFound Then

                Dim CommandST As Integer
                Dim CommandOffset As Integer

                Dim DiagONTimeBits As UInteger
                Dim DiagONTimeBitsST As Integer

                Dim DiagOFFTimeBits As UInteger
                Dim DiagOFFTimeBitsST As Integer

                Dim DiagINTERVALTimes As UInteger
                Dim DiagTimesST As Integer

                Dim DiagStatusST As Integer

                Dim DiagResultST As Integer ' = -1 variabile non presente

                Dim DiagResultResString As String

                Dim DiagONTimeMult As Double
                Dim DiagOFFTimeMult As Double


                ' The values come from the device file, not from the grid; salva_record has
                ' already copied any edits there through CellEndEdit.
                CommandOffset = TabDiagOutRows(0)("CommandOffset")
                CommandST = TabDiagOutRows(0)("CommandST")

                DiagONTimeBits = TabDiagOutRows(0)("DiagONTimeBits")
                DiagONTimeBitsST = TabDiagOutRows(0)("DiagONTimeBitsST")

                DiagTimesST = TabDiagOutRows(0)("DiagTimesST")
                DiagINTERVALTimes = TabDiagOutRows(0)("DiagTimes")

                DiagOFFTimeBitsST = TabDiagOutRows(0)("DiagOFFTimeBitsST")
                DiagOFFTimeBits = TabDiagOutRows(0)("DiagOFFTimeBits")

                DiagStatusST = TabDiagOutRows(0)("DiagStatusST")

                ' DiagResultST and DiagResultRes are optional columns; when they are missing, -1
                ' and an empty string turn off the result column in ValoreReport.
                If TabDiagOUT.Columns.Contains("DiagResultST") Then
                    DiagResultST = TabDiagOutRows(0)("DiagResultST")
                Else
                    DiagResultST = -1         'OK non visualizzo risultati operazione di malfunzionamento
                End If


                If TabDiagOUT.Columns.Contains("DiagResultRes") Then
                    DiagResultResString = TabDiagOutRows(0)("DiagResultRes")
                Else
                    DiagResultResString = "" 'OK non visualizzo risultati operazione di malfunzionamento
                End If

                ' Val turns the multiplier text into a Double, giving 0 for non-numeric text,
                ' which drops that term from WaitTime.
                DiagONTimeMult = Val(TabDiagOutRows(0)("DiagONTimeMult"))
                DiagOFFTimeMult = Val(TabDiagOutRows(0)("DiagOFFTimeMult"))

                'questo serve per calcolare il ritardo per le operazioni di scrittura
                Dim WaitTime As Double
                ' Expected run time in milliseconds plus a 200 ms margin: ON time for every
                ' repetition and OFF time for the gaps between them. For example, ON 10 × mult 1 ×
                ' 3 times = 30, OFF 5 × mult 2 × (3 − 1) = 20, so WaitTime = 250.
                WaitTime = DiagONTimeBits * DiagONTimeMult * DiagINTERVALTimes
                WaitTime = WaitTime + DiagOFFTimeBits * DiagOFFTimeMult * (DiagINTERVALTimes - 1)
                WaitTime = WaitTime + 200

                Dim Objx As New TalvaLor.CtrlWinClass

                ' The device's key in the communication object (DevIDVAR), which the ECU calls below take; ReportDevice is its file.
                Dim DeviceKey As String = ""
                DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, DeviceKey)

                Dim VersioneCp As String = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).CpVersion
                Objx.DbMisBasePuro_set(DeviceKey)

                ' Each write follows the same pattern: set a static-table index, resolve it to a
                ' real address, then write the value at that address with the device's designed
                ' size and byte order, count the write and pause 100 ms.
                Objx.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AddressMicroWareUser
                Objx.VarAddressAndSize.VarSource.StaticTableIndex = TabDiagOutRows(0)("DiagTimesST")

                ' The first address is the one for DiagTimesST, so the repeat count is sent before
                ' the times and the command.
                StartupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(JalriRia.MainFormController._isDeviceMode, Objx)

                ' When the address does not resolve, the detailed message names the variable (here
                ' DiagTimes) and the nested Else chain stops every later write and the readback.
                If Not Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Then
                    StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceKey, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_DiagTimes_Address", StartupModule.LanguageCode, Nothing), False)
                Else
                    ' ContaSCANAggPar is incremented after each write, and ChiusuraControllo uses
                    ' it to decide whether a reset write is needed.
                    StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceKey, Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).ReadOnlyAddressValue, DiagINTERVALTimes, Objx.VarAddressAndSize.VarSource.VariableDesignedSize(JalriRia.MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).LSBMSB)
                    ContaSCANAggPar += 1
                    TimeModule.msPause(100)

                    ' The OFF time goes next, using the DiagOFFTimeBitsST index from the same
                    ' TabDiagOUT row.
                    Objx.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AddressMicroWareUser
                    Objx.VarAddressAndSize.VarSource.StaticTableIndex = TabDiagOutRows(0)("DiagOFFTimeBitsST")


                    StartupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(JalriRia.MainFormController._isDeviceMode, Objx)

                    If Not Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Then
                        StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceKey, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_DiagOFFTimeBits_Address", StartupModule.LanguageCode, Nothing), False)
                    Else
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceKey, Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).ReadOnlyAddressValue, DiagOFFTimeBits, Objx.VarAddressAndSize.VarSource.VariableDesignedSize(JalriRia.MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).LSBMSB)
                        ContaSCANAggPar += 1
                        TimeModule.msPause(100)

                        Objx.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AddressMicroWareUser
                        Objx.VarAddressAndSize.VarSource.StaticTableIndex = TabDiagOutRows(0)("DiagONTimeBitsST")


                        StartupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(JalriRia.MainFormController._isDeviceMode, Objx)

                        If Not Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Then
                            StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceKey, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_DiagONTimeBits_Address", StartupModule.LanguageCode, Nothing), False)
                        Else
                            StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceKey, Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).ReadOnlyAddressValue, DiagONTimeBits, Objx.VarAddressAndSize.VarSource.VariableDesignedSize(JalriRia.MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).LSBMSB)
                            ContaSCANAggPar += 1
                            TimeModule.msPause(100)

                            Objx.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AddressMicroWareUser
                            ' The command address is the row's CommandOffset added to CommandST,
                            ' and the command number itself is the value written there; the
                            ' command goes last, after its parameters are in place.
                            Objx.VarAddressAndSize.VarSource.StaticTableIndex = CommandOffset + CommandST

                            StartupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(JalriRia.MainFormController._isDeviceMode, Objx)

                            If Not Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Then
                                StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceKey, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_CommandVariable_Address", StartupModule.LanguageCode, Nothing), False)
                            Else
                                ' This write has no pause after it; the wait below begins right
                                ' away. The wait and readback also run when only the command
                                ' address failed to resolve.
                                StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceKey, Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).ReadOnlyAddressValue, Command, Objx.VarAddressAndSize.VarSource.VariableDesignedSize(JalriRia.MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).LSBMSB)
                                ContaSCANAggPar += 1

                            End If
                            Dim ValueOfResult As Integer
                            Dim ValueOfStatus As UInteger
                            Dim StatusCurrentInteger As Integer
                            Dim ResultCurrentUnsignedInteger As ULong

                            StatusCurrentInteger = 0
                            ResultCurrentUnsignedInteger = 0

                            ' Busy loop that blocks the UI thread until WaitTime milliseconds
                            ' pass, so the device can finish the sequence before status is read.
                            Dim Stopper As New Diagnostics.Stopwatch
                            Stopper.Start()
                            Do
                            Loop Until Stopper.ElapsedMilliseconds > WaitTime


                            ' The result is read only when the device defines a result position;
                            ' if the read returns False, the value stays 0.
                            If DiagResultST > -1 Then
                                If StartupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceKey, Trim(Str(DiagResultST)), ValueOfResult) Then
                                    ResultCurrentUnsignedInteger = ValueOfResult
                                End If
                            End If

                            ' Status comes from the DiagStatusST position; if the read returns
                            ' False, ValueOfStatus stays 0 and the test is reported as green
                            ' below.
                            If StartupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceKey, Trim(Str(DiagStatusST)), ValueOfStatus) Then

                                ' StatusCurrentInteger starts at 0, so a non-zero status adds one
                                ' red row with Textmsg(status), for example status 3 gives a red
                                ' row with the _Textmsg_3 text; status 0 adds nothing here.
                                If ValueOfStatus <> StatusCurrentInteger Then
                                    Dim LedColour As Short
                                    If ValueOfStatus = 0 Then
                                        LedColour = 1
                                    Else
                                        LedColour = 2
                                    End If
                                    AzioneTest(Trim(Textmsg(ValueOfStatus)), LedColour, DiagResultST, ResultCurrentUnsignedInteger, DiagResultResString)
                                    StatusCurrentInteger = ValueOfStatus
                                End If
                            End If
                            ' No row was added yet only when the status was 0 (or unread), so a
                            ' single green row with Textmsg(0) is added instead.
                            If ContaRigheReport = 0 Then
                                AzioneTest(Trim(Textmsg(ValueOfStatus)), extern_LedVerde, DiagResultST, ResultCurrentUnsignedInteger, DiagResultResString)
                            End If
                            ' A closing row with the _Textmsg_6 text and no led is always added,
                            ' and its DiagResultST of -1 leaves the result column as it was.
                            AzioneTest(Trim(_Textmsg_6.Text), extern_noLed, -1, 0, "")
                        End If
                    End If
                End If
            End If
        End If
        dmem.Dispose()

        ' The timer restarts even when the test stopped early or the device file could not be
        ' read.
        MyTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Appends one report row: the text goes to the header cell through VoceReport, and the led,
    ''' result and Semaforo go through ValoreReport. The first call after a reset of
    ''' ContaRigheReport writes row 0, the second row 1.
    ''' </summary>
    Public Sub AzioneTest(ByVal stringa As String, ByVal Led As Short, ByVal DiagResultST As Integer, ByVal RisultatoIntero As ULong, ByVal DiagResultResString As String)

        ContaRigheReport = ContaRigheReport + 1
        VoceReport(ContaRigheReport - 1, stringa, True)
        ValoreReport(ContaRigheReport - 1, "", Led, DiagResultST, RisultatoIntero, DiagResultResString, True)

    End Sub

    Dim GridEntered As Boolean

    Private Sub DActionsGrid_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DActionsGrid.Enter
        GridEntered = True
    End Sub

    Private Sub DActionsGrid_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellLeave
        controlla_tempi()
    End Sub

    ''' <summary>
    ''' True only while a device with no children is selected; Timer1_Tick shows the device status
    ''' bar item only in that case.
    ''' </summary>
    Dim IsLeafDeviceSelected As Boolean

    ''' <summary>
    ''' Periodic housekeeping. While the device list is usable and no action rows are loaded
    ''' (GoCommand disabled), it retries SelezioneDevice each tick, so a selection whose load failed
    ''' is tried again.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTimer.Tick

        If ListaDevice.Enabled Then
            If Me.ListaDevice.Rows.Count > 0 Then
                If Not Me.GoCommand.Enabled Then
                    SelezioneDevice()
                End If
            End If
        End If

        ' When CommonModuleAC.CheckDev returns False, an F5 key state reported by GetAsyncKeyState
        ' sets MainMenuNotifier.FlagSeven.
        If Not CommonModuleAC.CheckDev() Then
            If JalriRia.MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
                CommonModuleAC.SuperDebugPrint("F5 premuto")
                App.Notifications.MainMenuNotifier.FlagSeven = True
            End If
        End If
        ' The interval is adjusted on every tick, so the timer's period can change during the
        ' control's lifetime.
        StartupModule.AdjustTimerInterval(MyTimer)

        '===== PULIZIA INFO ST.BAR =====
        '===============================
        If Info.Items.Count > 0 Then

            ' The first Info item is shown and refreshed only for a leaf device with
            ' ConsistencyCheckEnabled = 1 and StatusFlagOne off; errors from toggling its
            ' visibility are ignored.
            If IsLeafDeviceSelected And StartupModule.ConsistencyCheckEnabled = 1 And Not App.Notifications.MainMenuNotifier.StatusFlagOne Then
                Try
                    Info.Items(0).Visible = True
                Catch

                End Try
                JalriRia.MainFormController.UpdateDeviceStatusBar(Info, StartupModule.CurrentDeviceId)
            Else

                Try
                    Info.Items(0).Visible = False
                Catch

                End Try
            End If
        End If
    End Sub


    Dim InCollapsing As Boolean
    ''' <summary>
    ''' Ends the lock set in ListaDevice_Collapsing: the cursor and the control's enabled state are
    ''' restored once the node has collapsed.
    ''' </summary>
    Private Sub ListaDevice_Collapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed

        InCollapsing = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The whole control is disabled and shows a wait cursor while a node collapses, so no clicks
    ''' reach it in the meantime.
    ''' </summary>
    Private Sub ListaDevice_Collapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        InCollapsing = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' A new selection reloads the actions and reapplies the grid's sort buttons and helper
    ''' settings.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListaDevice.SelectionChanged

        ' AGGIORNA_LISTA_DIR_DIAG and ChiusuraControllo disable ListaDevice, so selection changes
        ' while the list loads or after closing are ignored.
        If ListaDevice.Enabled Then
            SelezioneDevice()
            ConnectionServices.ConnectionManager.GenericControlEnableColumnListWithSortButton(ListaDevice)
            DeviceGridUtilities.DeviceGridHelper.AttachGridAndApply(ListaDevice)
        End If

    End Sub

    ''' <summary>
    ''' Resolves the selected ListaDevice row into ReportDevice and the available action groups,
    ''' then loads the action rows. Every control is disabled first, so each early exit (list
    ''' disabled, empty, nothing selected, or a device with children) leaves the panel unusable, and
    ''' every exit except the disabled-list one also clears ReportDevice.
    ''' </summary>
    Sub SelezioneDevice()

        IsLeafDeviceSelected = False


        GoCommand.Enabled = False
        INJ.Enabled = False
        IGN.Enabled = False
        MFIO.Enabled = False
        DActionsGrid.Enabled = False

        ' This exit leaves ReportDevice unchanged, unlike the exits below.
        If Not ListaDevice.Enabled Then
            Exit Sub
        End If

        If ApplicationContext.ConfigLocations.CountRows(Me.ListaDevice) = 0 Then
            ReportDevice = ""
            Exit Sub
        End If

        If ListaDevice.SelectedRows.Count = 0 Then
            ReportDevice = ""
            Exit Sub
        End If

        ' DeviceIndexColumn points to the row in the shared Devices table; a ChildrenCount of 0 or
        ' less marks a device that can be tested.
        Dim DeviceIndex As Integer = Me.ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value
        Dim ChildrenCount As Integer = StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex)("ChildrenCount")
        IsLeafDeviceSelected = ChildrenCount <= 0
        If ChildrenCount > 0 Then
            ReportDevice = ""
            Exit Sub
        End If

        ' The resolved file path is the key every later read and write in this control uses.
        ReportDevice = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, Me.ListaDevice.SelectedRows(0).Index)
        '------------------------------------------------------------------------------

        'ricevo il nome del file xml che in questo caso ha la stessa radice del file skin
        Dim dmem As New DataSet

        Dim ReadXMLDevice_MacroOK As Boolean

        Dim DeviceFileFullPath As String = ReportDevice

        Dim DiagViewFound As Boolean
        Dim CommunicationErrorMessage As String
        Dim DeviceNameWasStillInXMLLogicName As Boolean
        Dim CommandProfilePhase_Append As Boolean = False

        Dim TabDiagOUT As DataTable

        ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                 StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                 dmem, _
                 DeviceFileFullPath, _
                 DiagViewFound, _
                 0, _
                 CommandProfilePhase_Append, _
                 False, _
                 0, _
                 0, _
                 True, _
                 DeviceNameWasStillInXMLLogicName, _
                 False, _
                 False)

        If ReadXMLDevice_MacroOK Then

            CommunicationErrorMessage = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, CommunicationErrorMessage)
            ' Devices whose file has no TabDiagOUT table, or an empty one, keep every group button
            ' disabled and TipoAzione unchanged.
            If dmem.Tables.Contains("TabDiagOUT") Then
                TabDiagOUT = dmem.Tables("TabDiagOUT")
                If TabDiagOUT.Rows.Count > 0 Then

                    ' IDs are tested from 3 down to 1, and each match overwrites the default, so
                    ' the lowest ID present wins. For example, a table with IDs 2 and 3 enables
                    ' IGN and MFIO and ends with TipoAzione = 2.
                    If TabDiagOUT.Select("ID = 3").Length > 0 Then
                        MFIO.Enabled = True
                        TipoAzione = 3 'Default per autom.Se pulsante disattivato
                        TipoAzione_string = MFIO.Text
                        DActionsGrid.TopLeftHeaderCell.Value = MFIO.Text
                    End If
                    If TabDiagOUT.Select("ID = 2").Length > 0 Then
                        IGN.Enabled = True
                        TipoAzione = 2 'Default per autom.Se pulsante disattivato
                        TipoAzione_string = IGN.Text
                        DActionsGrid.TopLeftHeaderCell.Value = IGN.Text
                    End If
                    If TabDiagOUT.Select("ID = 1").Length > 0 Then
                        INJ.Enabled = True
                        TipoAzione = 1 'Default per autom.Se pulsante disattivato
                        TipoAzione_string = INJ.Text
                        DActionsGrid.TopLeftHeaderCell.Value = INJ.Text
                    End If

                End If
            End If

        End If

        dmem.Dispose()

        ' The label is cleared and the rows rebuilt for the chosen default group, even when no
        ' group was found.
        Device.Text = ""
        AGGIORNA_LISTA_AZIONI()

    End Sub

    ''' <summary>
    ''' Starts a test for the current output. It needs a data row with an output number, a server
    ''' connection that was not cancelled, and a successful device import. The control is disabled
    ''' and its timer suspended around IniziaTest.
    ''' </summary>
    Private Sub GoCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GoCommand.Click

        ' Row 0 is the hidden placeholder, and a blank header means no output was loaded into that
        ' row.
        If DActionsGrid.CurrentCell.RowIndex > 0 And Not Trim(CStr(DActionsGrid.Rows(DActionsGrid.CurrentCell.RowIndex).HeaderCell.Value)) = "" Then
        Else
            Exit Sub
        End If

        Dim Risp As MsgBoxResult
        ' Cancel from the connection prompt aborts before anything is sent.
        Risp = JalriRia.MainFormController.ConnectToServer(False)
        If Risp = MsgBoxResult.Cancel Then
            Exit Sub
        End If


        If Not DeviceAccess.DeviceHelpers.ImportSelectedDevice(ListaDevice, False) Then
            Exit Sub
        End If
        ' Disabling the control blocks further clicks during the blocking test; BusyIndicator
        ' suspends and resumes MyTimer around IniziaTest, which also toggles it.
        Me.Enabled = False
        DeviceUiServices.BusyIndicator.SuspendTimer(MyTimer)
        Call IniziaTest()

        DeviceUiServices.BusyIndicator.ResumeTimer(MyTimer)
        Me.Enabled = True
    End Sub


    ''' <summary>
    ''' Rebuilds DActionsGrid from the selected device's TabDiagOUT for the current TipoAzione. Each
    ''' output becomes a row starting at row 1, with its number in the header, the three editable
    ''' values and the hidden command. The column headers get the units from the first matching
    ''' entry. GoCommand and the grid are enabled only when at least one entry is shown.
    ''' </summary>
    Sub AGGIORNA_LISTA_AZIONI()

        Dim DiagONTimeRes As String
        Dim DiagOFFTimeRes As String
        Dim RigaGriglia As Short

        ' Disabled first, so an unreadable file or no matching entry leaves the grid and GoCommand
        ' unusable.
        GoCommand.Enabled = False

        DActionsGrid.Enabled = False

        DActionsGrid.Columns.Clear()
        DActionsGrid.Columns.Add("0", _Testo_102.Text)
        DActionsGrid.Columns.Add("1", _Testo_103.Text)
        DActionsGrid.Columns.Add("2", _Testo_104.Text)
        DActionsGrid.Columns.Add("3", "")
        DActionsGrid.Columns(3).Visible = False

        Dim elemento_colonne As DataGridViewColumn
        For Each elemento_colonne In DActionsGrid.Columns
            elemento_colonne.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        DActionsGrid.Rows.Clear()
        'alloco almeno una riga per fare apparire la riga di intestazione

        DActionsGrid.Rows.Add(2)
        DActionsGrid.Rows(0).Visible = False

        ' The remembered cell points to the first data row, since row 0 is hidden.
        ParRiga = 1
        ParCol = 1

        Dim dmem As New DataSet

        Dim ReadXMLDevice_MacroOK As Boolean

        Dim DeviceFileFullPath As String = ReportDevice
        Dim DiagViewFound As Boolean
        Dim CommandProfilePhase_Append As Boolean = False
        Dim DeviceNameWasStillInXMLLogicName As Boolean
        Dim CommunicationErrorMessage As String

        ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                 StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                 dmem, _
                 DeviceFileFullPath, _
                 DiagViewFound, _
                 0, _
                 CommandProfilePhase_Append, _
                 False, _
                 0, _
                 0, _
                 True, _
                 DeviceNameWasStillInXMLLogicName, _
                 False, _
                 False)

        If ReadXMLDevice_MacroOK Then

            CommunicationErrorMessage = ""
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, CommunicationErrorMessage)

            Dim TabDiagOUT As DataTable
            Dim TabDiagOutRows() As DataRow

            ReDim TabDiagOutRows(-1)


            If dmem.Tables.Contains("TabDiagOUT") Then

                TabDiagOUT = dmem.Tables("TabDiagOUT")

                ' With several entries, only those for the current group are shown, sorted by
                ' Output; a table with exactly one entry shows it whatever its ID, so a single ID
                ' 2 entry appears while TipoAzione is 1.
                If TabDiagOUT.Rows.Count > 1 Then

                    TabDiagOutRows = TabDiagOUT.Select("ID=" & Str(TipoAzione), "Output ASC")

                ElseIf TabDiagOUT.Rows.Count > 0 Then

                    ReDim TabDiagOutRows(0)
                    TabDiagOutRows(0) = TabDiagOUT.Rows(0)
                End If

            End If

            ' An empty selection, including a group with no entries, leaves the two placeholder
            ' rows and the controls disabled.
            If TabDiagOutRows.Length > 0 Then

                ' Units come from the first selected entry only, and are appended in brackets to
                ' the ON and OFF headers.
                DiagONTimeRes = TabDiagOutRows(0)("DiagONTimeRes")
                DActionsGrid.Columns(DiagonTimeGrid).HeaderText = _Testo_102.Text & " (" & DiagONTimeRes & ")"

                DiagOFFTimeRes = TabDiagOutRows(0)("DiagOFFTimeRes")
                DActionsGrid.Columns(DiagOffTimeGrid).HeaderText = _Testo_103.Text & " (" & DiagOFFTimeRes & ")"

                ' RigaGriglia starts at 0 and is incremented before use, so the first entry fills
                ' row 1, which already exists from Rows.Add(2), and each later entry adds one row.
                For x As Integer = 1 To TabDiagOutRows.Length

                    RigaGriglia = RigaGriglia + 1

                    If RigaGriglia > (DActionsGrid.Rows.Count) - 1 Then
                        DActionsGrid.Rows.Add(1)
                    End If

                    DActionsGrid.Rows(RigaGriglia).HeaderCell.Value = Trim(Str(TabDiagOutRows(x - 1)("Output")))
                    DActionsGrid.Rows(RigaGriglia).Cells(DiagonTimeGrid).Value = Trim(Str(TabDiagOutRows(x - 1)("DiagONTimeBits")))
                    DActionsGrid.Rows(RigaGriglia).Cells(DiagOffTimeGrid).Value = Trim(Str(TabDiagOutRows(x - 1)("DiagOFFTimeBits")))
                    DActionsGrid.Rows(RigaGriglia).Cells(StepsGrid).Value = Trim(Str(TabDiagOutRows(x - 1)("DiagTimes")))
                    DActionsGrid.Rows(RigaGriglia).Cells(DiagonCommand).Value = CStr(TabDiagOutRows(x - 1)("Command"))

                Next x

                ' EvidenziaDevice then updates the Device label from whatever cell is current
                ' after the rebuild.
                GoCommand.Enabled = True
                DActionsGrid.Enabled = True

                EvidenziaDevice()


            End If

        End If
        dmem.Dispose()

    End Sub


    ''' <summary>
    ''' Loads the device tree and hides leaf devices that cannot run diagnostics. A leaf stays
    ''' visible only when DtbHaDiagOut reports true and its file's TabDiagOUT has a DiagONTimeMult
    ''' column; devices with children are always shown. The list stays disabled during the load so
    ''' SelectionChanged does not fire SelezioneDevice midway.
    ''' </summary>
    Public Sub AGGIORNA_LISTA_DIR_DIAG()

        ListaDevice.Enabled = False

        StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, App.Notifications.MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, 0, DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), New String() {"DiagOut"}, New Object() {False}, False, Nothing)

        For r As Integer = 0 To ListaDevice.Rows.Count - 1

            Dim DeviceIndex As Integer = ListaDevice.Rows(r).Cells("DeviceIndexColumn").Value
            Dim ChildrenCount As Integer = StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex)("ChildrenCount")

            ' Same leaf test as SelezioneDevice: a ChildrenCount of 0 or less.
            If ChildrenCount = 0 Or ChildrenCount < 0 Then
                ' DtbHaDiagOut lets leaves without diagnostic outputs be hidden without opening
                ' their files.
                If StartupModule.SharedData.DtbHaDiagOut(DeviceIndex) Then

                    Dim dmem As New DataSet

                    Dim ReadXMLDevice_MacroOK As Boolean

                    Dim DeviceName As String = StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex)("DeviceName")

                    Dim DeviceFileFullPath As String = StartupModule.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(DeviceName)
                    Dim DiagViewFound As Boolean
                    Dim CommandProfilePhase_Append As Boolean = False
                    Dim DeviceNameWasStillInXMLLogicName As Boolean = False

                    ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                             StartupModule.RemoteDeviceManager, _
                             StartupModule.DeviceAlterMode, _
                             dmem, _
                             DeviceFileFullPath, _
                             DiagViewFound, _
                             0, _
                             CommandProfilePhase_Append, _
                             False, _
                             0, _
                             0, _
                             True, _
                             DeviceNameWasStillInXMLLogicName, _
                             False, _
                             False)

                    If ReadXMLDevice_MacroOK Then

                        ' DiagONTimeMult is required because IniziaTest reads it to compute the
                        ' wait time; when the file cannot be read, the row's visibility is left
                        ' unchanged.
                        If dmem.Tables("TabDiagOUT").Columns.Contains("DiagONTimeMult") Then
                            ListaDevice.Rows(r).Visible = True
                        Else
                            ListaDevice.Rows(r).Visible = False
                        End If
                    End If
                    dmem.Dispose()
                Else
                    ListaDevice.Rows(r).Visible = False
                End If
            Else
                ListaDevice.Rows(r).Visible = True
            End If
        Next

        ' Puts the current cell on the first displayed row, so a current cell exists once the list
        ' is enabled again.
        If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
            ListaDevice.CurrentCell = ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Cells("ValueColumn")
        End If

        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(Me.ListaDevice)

        ListaDevice.Enabled = True

    End Sub

    ''' <summary>
    ''' Reselects the device stored under id_menu and "Device" by ChiusuraControllo on a previous
    ''' close.
    ''' </summary>
    Sub carica_settaggi_diag()

        DeviceProgramming.ProgrammingConstants.SelectDeviceRow(ListaDevice, id_menu, "Device")

    End Sub


    ''' <summary>
    ''' Sends a final write of &amp;HFF to the address at the first TabDiagOUT row's CommandST
    ''' index, resolving that address for up to 2000 ms. It is skipped when no device is selected or
    ''' when ContaSCANAggPar is 0, meaning nothing was written since Load.
    ''' </summary>
    Sub Reset_ECU_dopo_Diag()
        Dim IdentificativoATA As String = ""

        If ReportDevice = "" Then
            Exit Sub
        End If

        If ContaSCANAggPar = 0 Then
            Exit Sub
        End If

        Dim dmem As New DataSet
        Dim ReadXMLDevice_MacroOK As Boolean
        Dim DeviceFileFullPath As String = ReportDevice
        Dim DiagViewFound As Boolean = False
        Dim CommandProfilePhase_Append As Boolean = False
        Dim DeviceNameWasStillInXMLLogicName As Boolean

        ReadXMLDevice_MacroOK = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                 StartupModule.RemoteDeviceManager, _
                 StartupModule.DeviceAlterMode, _
                 dmem, _
                 DeviceFileFullPath, _
                 DiagViewFound, _
                 0, _
                 CommandProfilePhase_Append, _
                 False, _
                 0, _
                 0, _
                 True, _
                 DeviceNameWasStillInXMLLogicName, _
                 False, _
                 False)

        If ReadXMLDevice_MacroOK Then
            Dim CommunicationErrorMessage As String
            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, CommunicationErrorMessage)
            If dmem.Tables.Contains("TabDiagOUT") Then

                Dim TabDiagOUT As DataTable = dmem.Tables("TabDiagOUT")

                Dim Objx As New TalvaLor.CtrlWinClass

                '------------------------devo mandare lo user se richiesto ed eventualmente resettare ECU
                If TabDiagOUT.Rows.Count > 0 Then
                    Dim ComandoOffset_in_Variabili_End_Of_Process As Integer
                    ' The address index comes from the first table row's CommandST alone, without
                    ' the CommandOffset that IniziaTest adds.
                    ComandoOffset_in_Variabili_End_Of_Process = TabDiagOUT.Rows(0)("CommandST")

                    ' The device's key in the communication object (DevIDVAR), which the ECU calls below take; ReportDevice is its file.
                    Dim DeviceKey As String = ""
                    DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(dmem, DeviceNameWasStillInXMLLogicName, ReportDevice, DeviceKey)

                    Dim VersioneCp As String = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).CpVersion
                    Objx.DbMisBasePuro_set(DeviceKey)
                    Objx.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.AddressMicroWareUser
                    Objx.VarAddressAndSize.VarSource.StaticTableIndex = ComandoOffset_in_Variabili_End_Of_Process

                    Dim Stopper As New Diagnostics.Stopwatch
                    Stopper.Start()
                    ' The address lookup is retried until it resolves or 2000 ms pass; when it
                    ' still fails, only the communication message is shown.
                    Do
                        StartupModule.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(JalriRia.MainFormController._isDeviceMode, Objx)
                    Loop Until Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Or Stopper.ElapsedMilliseconds > 2000
                    If Not Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).IsOK Then
                        StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceKey, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_DiagCommand_Address", StartupModule.LanguageCode, Nothing), False)
                    Else
                        StartupModule.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(DeviceKey, Objx.VarAddressAndSize.VarSource.FullAddressProperty(JalriRia.MainFormController._isDeviceMode).ReadOnlyAddressValue, &HFF, Objx.VarAddressAndSize.VarSource.VariableDesignedSize(JalriRia.MainFormController._isDeviceMode), StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey).LSBMSB)
                        ContaSCANAggPar += 1
                        TimeModule.msPause(100)
                    End If

                End If

            End If

        End If
        dmem.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the current group and output in the Device label, for example a header value of 4
    ''' gives the group text followed by "(4)". The hidden row 0 or a row with no output clears it,
    ''' and with no current cell the label is left as it was.
    ''' </summary>
    Public Sub EvidenziaDevice()

        If Me.DActionsGrid.CurrentCell Is Nothing Then
            Exit Sub
        End If
        Dim TabID As Integer
        Dim Riga As Integer
        Riga = DActionsGrid.CurrentCell.RowIndex

        If DActionsGrid.CurrentCell.RowIndex > 0 And Not Trim(CStr(DActionsGrid.Rows(Riga).HeaderCell.Value)) = "" Then
            TabID = DActionsGrid.Rows(Riga).HeaderCell.Value
            Device.Text = TipoAzione_string & " (" & Trim(Str(TabID)) & ")"
        Else
            Device.Text = ""
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Maps a status code to one of seven labels, _Textmsg_0 to _Textmsg_6; IniziaTest uses it for
    ''' the status row and always uses the _Textmsg_6 label for its closing row.
    ''' </summary>
    Function Textmsg(ByVal indice As Integer) As String

        Select Case indice
            Case 0
                Textmsg = _Textmsg_0.Text
            Case 1
                Textmsg = _Textmsg_1.Text
            Case 2
                Textmsg = _Textmsg_2.Text
            Case 3
                Textmsg = _Textmsg_3.Text
            Case 4
                Textmsg = _Textmsg_4.Text
            Case 5
                Textmsg = _Textmsg_5.Text
            Case 6
                Textmsg = _Textmsg_6.Text
            ' Codes outside 0 to 6 show the number followed by " ?", for example 9 gives "9 ?".
            Case Else
                Textmsg = "" & indice & " ?"
        End Select

    End Function


    ''' <summary>
    ''' The designer builds the child controls first; both grids then take their row height from
    ''' StartupModule.WriteRetryCount.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere eventuale codice di inizializzazione dopo la chiamata a InitializeComponent

        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount
        DActionsGrid.RowTemplate.Height = StartupModule.WriteRetryCount

    End Sub

    Private Sub Device_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Device.Click

    End Sub

    ''' <summary>
    ''' Right-clicks and other mouse releases on the list are handed to the shared grid context menu
    ''' helper.
    ''' </summary>
    Private Sub ListaDevice_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp

        DeviceGridUtilities.DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)

    End Sub

    Private Sub Info_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Info.ItemClicked

        ' Only status bar items that carry a tooltip start the confirm-and-scan flow.
        If e.ClickedItem.ToolTipText <> "" Then
            JalriRia.MainFormController.ConfirmAndScanDevices(e.ClickedItem)


        End If


    End Sub

    Private Sub DActionsGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DActionsGrid.CellContentClick

    End Sub

    Private Sub ReportGrid_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportGrid.CellContentClick

    End Sub
End Class
End Namespace
