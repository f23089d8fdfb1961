' Holds the table-viewing logic of a user control. It declares the events the control raises and
' sets up DPI-scaled sizes, the MRU list, the dataset and the remote sharing object, then opens
' databases picked from the MRU list. Selecting a row in LIstaTabelle drives RefreshTableView,
' which binds the matching DataTable to the Tabella grid, hides the filler column and restores the
' column display order and row height. SetEqualColor paints cells and records a colour index in
' ColoriLoc so that unchanged cells are skipped. After a sort, the grid values are copied back
' into MyDataSet and ColoriLoc is reset.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data
Imports CalneZa.CommonModuleAC

Partial Public Class GallaDorForm

    Inherits System.Windows.Forms.UserControl

#Region "Eventi"

    ''' <summary>
    ''' Back colour that SetEqualColor gives to cells whose difference code is 0.
    ''' </summary>
    Private _equalColor As Color

    Public Event DatabaseClosed As DatabaseClosedEventHandler

    Public Event AddMRU_Event As AddMRU_EventEventHandler

    Public Event RemoveMRU_Event As RemoveMRU_EventEventHandler

    Public Event EvidenziaDifferenzeTabella_event As EvidenziaDifferenzeTabella_eventEventHandler

    Public Event OperazioniDiCaricamento_event As OperazioniDiCaricamento_eventEventHandler

    Public Event MostraTabelleDiverseInLista_event As MostraTabelleDiverseInLista_eventEventHandler

    Public Event ClonePOP_event As ClonePOP_eventEventHandler

    Public Event CloneSelectedAreaPOP_event As CloneSelectedAreaPOP_eventEventHandler

#End Region

    ''' <summary>
    ''' The Or evaluates both sides. If MyDataSet is Nothing, reading HasChanges throws, so the
    ''' result falls back to OtherChanges alone.
    ''' </summary>
    Public Function DtbHasChanged() As Boolean
        Try
            DtbHasChanged = MyDataSet.HasChanges Or OtherChanges
        Catch
            DtbHasChanged = OtherChanges
        End Try

    End Function

    ''' <summary>
    ''' Runs on the ControlAdded event, not on Load, and each run rebuilds the MRU list, the dataset
    ''' and the remote sharing object.
    ''' </summary>
    Private Sub InitializeForm(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded
        With CreateGraphics()
            ' 96 DPI is the baseline. At 144 DPI the factor is 1.5, so a base size of 16 becomes
            ' 24.
            Dim DpiXScalingFactor As Double = .DpiX / 96
            sedicino = sedicino_base * DpiXScalingFactor
            diciottino = diciottino_base * DpiXScalingFactor
            ventolino = ventolino_base * DpiXScalingFactor
        End With

        ' The OpenFile event of this object is handled by OpenDatabaseFile below.
        MruList = New CalneZa.MRU(My.Application.Info.ProductName, OpenDatabase, 10)

        _pendingStatusText = ""

        ' Leaves a single empty slot and discards any earlier entries.
        ReDim ProgramSettings.Dt(0)

        MyDataSet = New DataSet
        MyDataSet_Encoding = System.Text.Encoding.Default()

        'Creo l'oggetto di gestione remota dello sharing
        _deviceStartStop = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
        _deviceStartStop.InitRemoting(_remoteDeviceInterface)

        FileDialogModule.SaveDialogUtilities.SharedStatus = New DorroLio.EvmeLor
        LIstaTabelle.PrimaryGrid.Rows.Clear()

    End Sub


    ''' <summary>
    ''' AperturaDatabase_in_corso stays True for the whole load and is cleared after either the
    ''' success branch or the cleanup branch.
    ''' </summary>
    Private Sub OpenDatabaseFile(path As String) Handles MruList.OpenFile
        AperturaDatabase_in_corso = True

        If CaricaDatabase(path) Then
            RaiseEvent OperazioniDiCaricamento_event()
        Else
            'operazioni di cleanup superiori come la CleanCursors
            OperazioniDiAnnullamentoCaricamento()
        End If
        AperturaDatabase_in_corso = False
    End Sub


    Private Sub CaptureClickedCell(sender As Object, e As DataGridViewCellCancelEventArgs) Handles Tabella.CellBeginEdit
        Try
            ' Assigning a Nothing or DBNull cell value to a String, or using an invalid index,
            ' throws here, so the catch stores an empty name instead.
            _currentFileName = Tabella.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        Catch
            _currentFileName = ""
        End Try
    End Sub

    Private Sub HandleGeneralClickFirst(ByVal sender As Object, ByVal e As EventArgs) Handles nomelab.Click
        'EVENTO CHE INTERCETTA LA CLASSE DI UN SINGOLO INDIZIO (semplice label) E RILANCIA UN EVENTO PERSONALE
        RaiseEvent Generale_Clickka()
    End Sub

    ''' <summary>
    ''' Clicks on the label, the layout panel and the group box are all forwarded as the same
    ''' Generale_Clickka event.
    ''' </summary>
    Private Sub HandleGeneralClickSecond(ByVal sender As Object, ByVal e As EventArgs) Handles LayoutPanel.Click
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub HandleGeneralClickThird(ByVal sender As Object, ByVal e As EventArgs) Handles IdGroupBox.Click
        RaiseEvent Generale_Clickka()
    End Sub

#Region "Switch tabella sorgente / destinazione"

#End Region

    ''' <summary>
    ''' Does nothing unless a row is selected in LIstaTabelle. If the selected name matches
    ''' NomeTabellaSelezionata, the current column display order is kept. A different table starts
    ''' with no saved order.
    ''' </summary>
    Private Sub RefreshTableView(Optional ByVal SortSelectedCellsColumns As Boolean = False, Optional ByVal SetItVisible As Boolean = True)
        Dim CurrentOrderLocal As String = ""
        If LIstaTabelle.PrimaryGrid.SelectedRowCount <> 0 Then
            IndiceRigaSelezionataNellaGridDelleTabelle = DirectCast(LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex
            'SE NON è CAMBIATO QUALCOSA DI FONDO PER CUI IL VECCHIO INDICE CESERVE, IN QUESTO MODO SALVO L'ORDINE DI VISUALIZZ AZIONE DELLE COLONNE
            If NomeTabellaSelezionata = NomeTabellaPulito(LIstaTabelle.PrimaryGrid.Rows(IndiceRigaSelezionataNellaGridDelleTabelle).Cells("TableName").Value.ToString) Then
                CurrentOrderLocal = CurrentDisplayOrder()
            Else
                NomeTabellaSelezionata = NomeTabellaPulito(LIstaTabelle.PrimaryGrid.Rows(IndiceRigaSelezionataNellaGridDelleTabelle).Cells("TableName").Value.ToString)
                CurrentOrderLocal = ""
            End If
            If EFIDtbTableExists(NomeTabellaSelezionata) Then

                ''NOTA importante, avendo la griglia SORT forzata lato programmazione,
                '' abbiamo il valore DataPropertyName che continua a dare informazione utile sulla vera colonna da cui proviene il campo.
                _isLoadingTable = True
                ' Stays empty unless SortSelectedCellsColumns is set. The backward loop collects
                ' each column name once, so cells in columns A, B, A give B, A if SelectedCells
                ' lists them in that order.
                Dim ListaColonneGrid As New List(Of String)
                If SortSelectedCellsColumns Then
                    'METODO 2 SU TUTTE LE CELLE PER LISTA COLONNE
                    For ii As Integer = Tabella.SelectedCells.Count - 1 To 0 Step -1
                        Dim actualCell As DataGridViewCell = Tabella.SelectedCells(ii)
                        If Not ListaColonneGrid.Contains(Tabella.Columns(actualCell.ColumnIndex).Name) Then ListaColonneGrid.Add(Tabella.Columns(actualCell.ColumnIndex).Name)
                    Next
                End If

                DorroLio.EFIDbModule.CollegaTabellaAGriglia_conOrdinamento(MyDataSet.Tables(NomeTabellaSelezionata), Tabella, ListaColonneGrid)

                For Each dgc As DataGridViewColumn In Tabella.Columns
                    ' Every column gets programmatic sorting. The filler column is also locked and
                    ' hidden.
                    dgc.SortMode = DataGridViewColumnSortMode.Programmatic
                    If dgc.DataPropertyName = "_ELVENO_SF_FILLER_" Then dgc.ReadOnly = True : dgc.Visible = False
                Next

                For Each irow As DataGridViewRow In Tabella.Rows
                    ' Rows whose filler flag is True become read-only. This assumes the filler
                    ' column exists and holds non-null values, because CBool on DBNull throws.
                    If CBool(irow.Cells("_ELVENO_SF_FILLER_").Value) = True Then irow.ReadOnly = True
                Next

                ' _isLoadingTable stays True only while the grid is being bound and adjusted.
                _isLoadingTable = False

                'Aggiorno la mappa dei colori
                RidimensionaMappaColoriTabellaCorrente()

                If CurrentOrderLocal <> "" Then
                    Dim VectorCurrentDisplayOrder() As String = Split(CurrentOrderLocal, ",")
                    ' The saved order is applied only when it has one entry per column. For
                    ' example, "2,0,1" on three columns gives UBound 2 = 3 - 1, and column 0 moves
                    ' to display position 2. Val turns a non-numeric entry into 0.
                    If UBound(VectorCurrentDisplayOrder) = Tabella.Columns.Count - 1 Then
                        For wut = 0 To Tabella.Columns.Count - 1
                            Try
                                Tabella.Columns(wut).DisplayIndex = Val(VectorCurrentDisplayOrder(wut))
                            Catch ex As Exception
                                'Verificare se si verifica
                            End Try
                        Next
                    End If
                End If
                ' Stores the order that results after restoring, which is not the order saved
                ' before.
                _pendingStatusText = CurrentDisplayOrder()
                Tabella.Visible = SetItVisible
                With Tabella
                    ' The template height only affects rows created later, so existing rows are
                    ' resized one by one.
                    Dim DesiredHeightRow_ As Integer = AltezzaRigaMg(Tabella.Font)
                    Tabella.RowTemplate.Height = DesiredHeightRow_

                    For Each RigaLoc As DataGridViewRow In Tabella.Rows
                        RigaLoc.Height = DesiredHeightRow_
                    Next
                End With
            Else
                Try
                    ' When the table is not in the database, the bindings are cleared and the grid
                    ' is hidden.
                    If Not Tabella.DataSource Is Nothing Then Tabella.DataBindings.Clear()
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    'giusto per evitare ripercussioni quando l'elemento non è visibile per qualche motivo, cosě non esplode
                    'in exception di NON definiti dal DataSource / dataBindings in generale
                End Try
                Tabella.Visible = False
            End If

            ' Cleared whenever a table row was selected, whether or not the table exists.
            UserModifyingRowFlag = False

        End If

    End Sub

    ''' <summary>
    ''' The list is disabled while the selection changes. An out-of-range index skips everything
    ''' except re-enabling it. The selected row must be set before RefreshTableView, which reads the
    ''' first selected row.
    ''' </summary>
    Public Sub EseguiCaricamentoTabella_Programmatico(ByVal IndiceRigaTabella As Integer, Optional ByVal SortSelectedCellsColumns As Boolean = False, Optional ByVal SetItVisible As Boolean = True)
        LIstaTabelle.Enabled = False

        If ((IndiceRigaTabella >= 0) And (LIstaTabelle.PrimaryGrid.Rows.Count > IndiceRigaTabella)) Then

            LIstaTabelle.PrimaryGrid.ClearSelectedCells()
            LIstaTabelle.PrimaryGrid.ClearSelectedRows()

            LIstaTabelle.PrimaryGrid.SetSelectedRows(IndiceRigaTabella, 1, True)
            LIstaTabelle.PrimaryGrid.Rows(IndiceRigaTabella).Cells(0).SetActive()
            LIstaTabelle.PrimaryGrid.Rows(IndiceRigaTabella).EnsureVisible()
            RefreshTableView(SortSelectedCellsColumns, SetItVisible)
            CleanTableListWrongSelections()
        End If
        LIstaTabelle.Enabled = True

    End Sub

    ''' <summary>
    ''' Codes map as follows: 0 to _equalColor, -1 to _incompleteColor, 3 to _addedColor, 1 or 2 to
    ''' _goldColor, 4 to _grayColor. Any other code is ignored. ColoriLoc is indexed column first,
    ''' then row, and a cell's Style is written only when its stored index differs, so a repeated
    ''' call with the same code changes nothing.
    ''' </summary>
    Public Sub SetEqualColor(ByVal Ir As Integer, ByVal Ic As Integer, ByVal Differenza As Short)
        'Ir= row index
        'Ic= column index
        Select Case Differenza
            Case 0
                If ColoriLoc(Ic, Ir) <> _defaultBackColorValue Then
                    Tabella.Rows(Ir).Cells(Ic).Style.BackColor = _equalColor
                    ColoriLoc(Ic, Ir) = _defaultBackColorValue
                End If
            Case -1
                If ColoriLoc(Ic, Ir) <> _lessColorIndex Then
                    Tabella.Rows(Ir).Cells(Ic).Style.BackColor = _incompleteColor
                    ColoriLoc(Ic, Ir) = _lessColorIndex
                End If
            Case 3
                If ColoriLoc(Ic, Ir) <> _bigDifferenceColorIndex Then
                    Tabella.Rows(Ir).Cells(Ic).Style.BackColor = _addedColor
                    ColoriLoc(Ic, Ir) = _bigDifferenceColorIndex
                End If
            Case 1, 2
                If ColoriLoc(Ic, Ir) <> _goldColorValue Then
                    Tabella.Rows(Ir).Cells(Ic).Style.BackColor = _goldColor
                    ColoriLoc(Ic, Ir) = _goldColorValue
                End If
            Case 4
                If ColoriLoc(Ic, Ir) <> _grayColorValue Then
                    Tabella.Rows(Ir).Cells(Ic).Style.BackColor = _grayColor
                    ColoriLoc(Ic, Ir) = _grayColorValue
                End If
        End Select
    End Sub

    Private Sub HandleTableSorted(sender As Object, e As EventArgs) Handles Tabella.Sorted
        CopiaDaGraficaADataTable()
        ' Grid values are pushed into the DataTable before the sorted column is read. The sort
        ' mode of that column is then toggled and left as Automatic.
        Dim MyColOrder As Integer = Tabella.SortedColumn.Index
        'TRUCCHETTO PER REIMPOSTARE LE COLONNE DI SISTEMA!!!!!!
        Tabella.Columns(MyColOrder).SortMode = DataGridViewColumnSortMode.Programmatic
        Tabella.Columns(MyColOrder).SortMode = DataGridViewColumnSortMode.Automatic

        RaiseEvent TableSorted()
    End Sub

    ''' <summary>
    ''' Needs a row selected in LIstaTabelle. Grid cells are matched to DataTable cells by position.
    ''' For example, if sorting moved source row 5 to grid row 0, DataTable row 0 receives that
    ''' data, so the stored row order follows the grid.
    ''' </summary>
    Public Sub CopiaDaGraficaADataTable()
        Dim j, i As Integer
        'Ricerco la tabella selezionata

        Dim NomeTabella As String = NomeTabellaPulito(LIstaTabelle.PrimaryGrid.Rows(DirectCast(LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex).Cells("TableName").Value.ToString)

        Tabella.Visible = False
        Dim DT As DataTable = MyDataSet.Tables(NomeTabella).Copy
        Dim righe, colonne As Integer
        righe = DT.Rows.Count
        colonne = DT.Columns.Count

        ' The loops run from 1 and subtract 1 at every index, so they cover rows 0 to righe - 1.
        For i = 1 To righe
            'Rimetto le modifiche grafiche nella tabella temporanea
            For j = 1 To colonne
                DT.Rows(i - 1).Item(j - 1) = Tabella.Rows(i - 1).Cells(j - 1).Value
            Next j
        Next i

        ' A second pass copies the values from the working copy into the live table in MyDataSet.
        For i = 1 To righe
            'Se è stata effettuata una cancellazione e una reinserzione la riga non sarà vuota e dovrebbe essere sovrascritta senza controllo sulle confidence
            For j = 1 To colonne
                MyDataSet.Tables(NomeTabella).Rows(i - 1).Item(j - 1) = DT.Rows(i - 1).Item(j - 1)
            Next j
        Next i

        ' Resets the colour map after the rows have been moved, because the old indices no longer
        ' match their cells.
        RiassegnaStringheEColori()

        Tabella.Visible = True
    End Sub

    ''' <summary>
    ''' Sets ColoriLoc to the default index for every cell of the selected table, which assumes
    ''' ColoriLoc is at least that large. Cell styles are left as they are, so a later SetEqualColor
    ''' with code 0 is skipped while any other code repaints.
    ''' </summary>
    Public Sub RiassegnaStringheEColori()
        Dim i, j As Integer
        Dim NomeTabella As String = NomeTabellaPulito(LIstaTabelle.PrimaryGrid.Rows(((DirectCast(LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow)).RowIndex)).Cells("TableName").Value.ToString)
        Dim righe, colonne As Integer
        righe = MyDataSet.Tables(NomeTabella).Rows.Count
        colonne = MyDataSet.Tables(NomeTabella).Columns.Count


        For i = 0 To righe - 1
            For j = 0 To colonne - 1
                ColoriLoc(j, i) = _defaultBackColorValue
            Next j
        Next i
    End Sub
End Class
