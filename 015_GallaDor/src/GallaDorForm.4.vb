' Links a loaded DataSet (MyDataSet) to two grids: a list of table names (LIstaTabelle) and the
' data grid (Tabella). CaricaDatabase fills MyDataSet either from an XML file with an inline
' schema or from a container opened through EFITBaseNET, and AggiornaListaTabelle then rebuilds
' the sorted name list from it. ChiudiDatabase can save first, and then AzzeraDatiEInterfaccia
' clears the dataset, file name, password strings and grids. Pressing Enter in the search box
' walks the selected table cell by cell from the current position, wraps around, and moves the
' grid's current cell to the first match. Several handlers only raise events (TableCellChanged,
' TableSelectionChanged, TableScroll) so that other code can react to edits, selection and
' scrolling.
Imports System.Text
Imports DevComponents.DotNetBar.SuperGrid
Imports DorroLio.EFIDbModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.FileModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.StringModule
Imports ECTSCLibrary2.XML

Partial Public Class GallaDorForm
    Inherits UserControl

    ''' <summary>
    ''' A VB array bound is an upper index, so this array has 1001 slots, indices 0 to 1000.
    ''' </summary>
    Public TabelAttributesArray(1000) As TableAttributes
    Dim _keyBuffer(100) As Byte
    ''' <summary>
    ''' Starts at -1, which lies outside any zero-based grid index.
    ''' </summary>
    Public SelectedColumn As Integer = -1
    Public SelectedRow As Integer = -1
    ''' <summary>
    ''' Holds the text typed at the password prompt when a protected WDB/CDB container is opened;
    ''' Criptok_Modificata starts equal to it, and both are set to "" on a failed load or a reset.
    ''' </summary>
    Public Criptok_Originale As String = ""
    Public Criptok_Modificata As String = ""
    Public DifferentRowsList As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Raises TableCellChanged only when a table is selected in the list, its cleaned name exists
    ''' in MyDataSet and RowEdit is a valid row of that table; ColEdit is passed on unchecked. With
    ''' a 5-row table, RowEdit 4 raises the event and RowEdit 5 does not.
    ''' </summary>
    Public Sub ScriviDaEditADtb(RowEdit As Integer, ColEdit As Integer)

        If LIstaTabelle.PrimaryGrid.Rows.Count <> 0 AndAlso LIstaTabelle.PrimaryGrid.SelectedRowCount <> 0 Then
            Dim NomeTabella As String
            Dim CurrentSelectedRow As GridRow
            ' Takes the first selected row and fetches it again from Rows through its RowIndex.
            CurrentSelectedRow = CType(LIstaTabelle.PrimaryGrid.Rows(CType(LIstaTabelle.PrimaryGrid.GetSelectedRows()(0), GridRow).RowIndex), GridRow)
            ' The cell text goes through NomeTabellaPulito before the lookup, so the dataset is
            ' searched with that form of the name.
            NomeTabella = NomeTabellaPulito(CurrentSelectedRow.Cells.Item("TableName").Value.ToString)
            If MyDataSet.Tables.Contains(NomeTabella) = True Then
                If RowEdit >= 0 AndAlso RowEdit < MyDataSet.Tables(NomeTabella).Rows.Count Then
                    RaiseEvent TableCellChanged(RowEdit, ColEdit)
                End If

            End If
        End If

    End Sub

    Private Sub OnTableListSelectionChanged(sender As Object, e As EventArgs) Handles Tabella.SelectionChanged

        If MyDataSet.Tables.Contains(NomeTabellaSelezionata) = True Then
            ' Record removal is allowed only when the selected table has rows and the grid has at
            ' least one selected row; if the table name is not in the dataset, the menu item is
            ' disabled.
            ELVENOXdbMainMenuRemoveRecord.Enabled = MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0 And Tabella.SelectedRows.Count > 0
        Else
            ELVENOXdbMainMenuRemoveRecord.Enabled = False

        End If

        CleanTableListWrongSelections()

        RaiseEvent TableSelectionChanged()

    End Sub

    Sub CleanTableListWrongSelections()
        Dim LocalCount As Integer
        LocalCount = LIstaTabelle.PrimaryGrid.SelectedRowCount

    End Sub
    Sub AllineaTopLeftTabelle(TopVar As Integer, LeftVar As Integer)

        ' Both targets must be valid indices; otherwise the grid keeps its current scroll
        ' position.
        If TopVar >= 0 AndAlso TopVar < Tabella.Rows.Count AndAlso LeftVar >= 0 AndAlso LeftVar < Tabella.Columns.Count Then

            ' The property is set only when it differs, so the grid is not asked to scroll when it
            ' is already aligned.
            If (Tabella.FirstDisplayedScrollingRowIndex <> TopVar) Then

                ' Setting the first displayed row or column can throw, for instance when the
                ' target is hidden, so the failure is swallowed and the grid keeps its position.
                Try

                    ' QUESTA RIGA PUO DARE LA SOLLEVAZIONE DI UNA ECCEZIONE
                    Tabella.FirstDisplayedScrollingRowIndex = TopVar

                Catch ex As Exception

                End Try

            End If

            If Tabella.FirstDisplayedScrollingColumnIndex <> LeftVar Then

                Try

                    ' QUESTA RIGA PUO DARE LA SOLLEVAZIONE DI UNA ECCEZIONE
                    Tabella.FirstDisplayedScrollingColumnIndex = LeftVar

                Catch ex As Exception

                End Try

            End If

        End If
    End Sub

    Private Sub OnTableScrolled(sender As Object, e As ScrollEventArgs) Handles Tabella.Scroll

        ' Forwards scrolling to listeners, which can then call AllineaTopLeftTabelle to align
        ' another view.
        RaiseEvent TableScroll()

    End Sub

    Sub New()

        InitializeComponent()

        ' Each highlight colour is cached next to its integer form from GetIntColorFromNET: red
        ' goes with _lessColorIndex and moccasin with _bigDifferenceColorIndex.
        _defaultBackColor = Tabella.DefaultCellStyle.BackColor
        _defaultBackColorValue = GetIntColorFromNET(_defaultBackColor)
        _incompleteColor = Color.Red
        _lessColorIndex = GetIntColorFromNET(_incompleteColor)
        _addedColor = Color.Moccasin
        _bigDifferenceColorIndex = GetIntColorFromNET(_addedColor)
        _goldColor = Color.Gold
        _goldColorValue = GetIntColorFromNET(_goldColor)
        _grayColor = Color.Gray
        _grayColorValue = GetIntColorFromNET(_grayColor)

        ' The tooltip lists the wildcards of the VB Like operator, which the Enter-key search
        ' uses.
        Dim FilterInfo As String = "? Any single character" & vbNewLine &
         "* zero or more characters" & vbNewLine &
         "# Any single digit (0–9)"
        ' The handler is attached to the inner control of the search box so that key previews
        ' reach RICERCATO_Testo_PreviewKeyDown.
        AddHandler RICERCATO_Testo.Control.PreviewKeyDown, AddressOf RICERCATO_Testo_PreviewKeyDown

        RICERCATO_Testo.ToolTipText = FilterInfo

        ' The export menu item is shown only when CheckDev returns True.
        ExportToSymbolDatabaseToolStripMenuItem.Visible = CheckDev()

    End Sub

    ''' <summary>
    ''' Serve a fare funzionare i tasti cursore...altrimenti si perde il focus dal controllo al posto
    ''' </summary>
    Sub RICERCATO_Testo_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)

        ' Marking every key as an input key keeps arrow keys inside the text box instead of moving
        ' focus to the next control.
        e.IsInputKey = True

    End Sub

    ''' <summary>
    ''' Esegue il comando di cerca da tastiera
    ''' </summary>
    Private Sub OnSearchKeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Testo.KeyDown
        Dim StringToSearch As String
        Dim Riga As Integer
        Dim Colonna As Integer
        Dim SaveRiga As Integer
        Dim SaveColonna As Integer
        Dim TempIndex As Integer
        Riga = -1
        Colonna = -1
        ' The search returns silently when there is no selected table name, no dataset, or no such
        ' table in the dataset.
        If NomeTabellaSelezionata Is Nothing OrElse NomeTabellaSelezionata = "" Then
            Exit Sub

        End If

        If MyDataSet Is Nothing Then
            Exit Sub

        End If

        If MyDataSet.Tables.Contains(NomeTabellaSelezionata) = False Then
            Exit Sub

        End If

        'qui non è necessario il ciclo di attesa ed il rollback,
        'ma controllo che il dataset sia caricato e che contenga la tabella e che essa sia non vuota
        If MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count = 0 Then
            Exit Sub

        End If

        ' Only the Enter key starts a search; other keys fall through with no effect.
        Select Case e.KeyCode
            Case Keys.Enter
                ' The start position is saved because the loops below overwrite the shared
                ' IndiceRecordCorrenteBase0/IndiceFieldCorrenteBase0, and it must be restored when
                ' nothing matches.
                SaveRiga = IndiceRecordCorrenteBase0
                SaveColonna = IndiceFieldCorrenteBase0
                TempIndex = IndiceRecordCorrenteBase0
                ' The pattern is trimmed and upper-cased, and each cell is upper-cased as well, so
                ' matching ignores case; RegolarizzaPerLike prepares the text for the Like
                ' operator.
                StringToSearch = RegolarizzaPerLike(UCase(Trim(RICERCATO_Testo.Text)))
                ' Vado alla colonna successiva nel resto della riga attuale come posizione di partenza della ricerca
                IndiceFieldCorrenteBase0 = IndiceFieldCorrenteBase0 + 1
                While IndiceFieldCorrenteBase0 <= MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                    ' DBNull cells are skipped, and other values are compared as strings through
                    ' CStr.
                    If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0))) Like StringToSearch Then
                        Riga = CInt(IndiceRecordCorrenteBase0)
                        Colonna = CInt(IndiceFieldCorrenteBase0)
                        GoTo esci

                    Else
                        IndiceFieldCorrenteBase0 = IndiceFieldCorrenteBase0 + 1

                    End If

                End While

                ' Scan order for 3 rows and 4 columns starting at cell (1,2): (1,3), then all of
                ' row 2, then all of row 0, then (1,0) and (1,1).
                IndiceRecordCorrenteBase0 = IndiceRecordCorrenteBase0 + 1
                ' Poi vado a cercare nelle righe successive
                While IndiceRecordCorrenteBase0 <= MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count - 1
                    IndiceFieldCorrenteBase0 = 0
                    While IndiceFieldCorrenteBase0 <= MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                        If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0))) Like StringToSearch Then
                            Riga = CInt(IndiceRecordCorrenteBase0)
                            Colonna = CInt(IndiceFieldCorrenteBase0)
                            GoTo esci
                        Else
                            IndiceFieldCorrenteBase0 = IndiceFieldCorrenteBase0 + 1
                        End If
                    End While
                    IndiceRecordCorrenteBase0 = IndiceRecordCorrenteBase0 + 1

                End While
                ' Poi ricomincio dal primo record del dataset
                IndiceRecordCorrenteBase0 = 0
                While IndiceRecordCorrenteBase0 <= TempIndex - 1
                    IndiceFieldCorrenteBase0 = 0

                    While IndiceFieldCorrenteBase0 <= MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                        If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0))) Like StringToSearch Then
                            Riga = CInt(IndiceRecordCorrenteBase0)
                            Colonna = CInt(IndiceFieldCorrenteBase0)
                            GoTo esci
                        Else
                            IndiceFieldCorrenteBase0 = IndiceFieldCorrenteBase0 + 1
                        End If
                    End While
                    IndiceRecordCorrenteBase0 = IndiceRecordCorrenteBase0 + 1

                End While
                ' Last pass covers the starting row left of the starting column; the starting cell
                ' itself is never tested, so repeated Enter presses move on to the next match.
                IndiceRecordCorrenteBase0 = TempIndex
                IndiceFieldCorrenteBase0 = 0
                While IndiceFieldCorrenteBase0 <= SaveColonna - 1
                    If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0).Item(IndiceFieldCorrenteBase0))) Like StringToSearch Then
                        Riga = CInt(IndiceRecordCorrenteBase0)
                        Colonna = CInt(IndiceFieldCorrenteBase0)
                        ' Exit While falls through to esci, where the match found here is applied.
                        Exit While

                    Else
                        IndiceFieldCorrenteBase0 = IndiceFieldCorrenteBase0 + 1

                    End If

                End While

esci:
                ' On a match, the indices point at it and the grid's current cell moves there; the
                ' grid indexer takes the column first and then the row.
                If Riga >= 0 And Colonna >= 0 Then
                    IndiceRecordCorrenteBase0 = Riga
                    IndiceFieldCorrenteBase0 = Colonna

                    Tabella.CurrentCell = Tabella.Item(Colonna, Riga)

                Else
                    ' No match anywhere leaves the position where it was before Enter.
                    IndiceRecordCorrenteBase0 = SaveRiga
                    IndiceFieldCorrenteBase0 = SaveColonna

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Returns the control to its empty state: the container object is disposed, the dataset and
    ''' file state are cleared, and the list and grid are hidden.
    ''' </summary>
    Sub AzzeraDatiEInterfaccia()

        Attivo = False

        If Not _baseDatabase Is Nothing Then
            _baseDatabase.Dispose()

        End If

        ' AZZERO LA STRUTTURA DATI CENTRALE
        MyDataSet = Nothing
        ' The default encoding is used until a later XML load reads the file's own encoding.
        MyDataSet_Encoding = Encoding.Default

        OtherChanges = False
        DatabaseFileName = ""
        Criptok_Originale = ""
        Criptok_Modificata = ""

        ' e tutto quello che da esso deriva
        nomelab.Text = ""
        nomelab.Visible = False
        LIstaTabelle.PrimaryGrid.Rows.Clear()
        LIstaTabelle.Visible = False

        ' Clearing the bindings can throw; the message is only logged, and the grid is hidden
        ' anyway.
        Try
            If Tabella.DataSource IsNot Nothing Then
                Tabella.DataBindings.Clear()

            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)

        End Try
        Tabella.Visible = False

        UserModifyingRowFlag = False


    End Sub


    ''' <summary>
    ''' Linear scan of MyDataSet table names using the = operator; returns False when there is no
    ''' dataset, no name matches, or the scan throws.
    ''' </summary>
    Function EFIDtbTableExists(NomeTabella As String) As Boolean

        Dim loTab As DataTable

        Try
            If MyDataSet IsNot Nothing Then
                For Each loTab In MyDataSet.Tables
                    If loTab.TableName = NomeTabella Then
                        Return True

                    End If

                Next

            End If

        Catch
            ' Nulla da gestire

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Rebuilds the name list from its own current rows in sorted order, with the given font and a
    ''' row height from AltezzaRigaMg; it does not restore the previous selection.
    ''' </summary>
    Sub RiordinaListaTabelle(fonte As Font)

        ' The style is copied from the font so that each New Font(fonte, transfont) gives every
        ' row its own font object with the same face and style.
        Dim transfont As FontStyle = New FontStyle
        transfont = fonte.Style

        Dim Hmassimo As Integer = AltezzaRigaMg(fonte)

        Dim NomeTabelle As List(Of String)

        NomeTabelle = New List(Of String)
        For i As Integer = 0 To LIstaTabelle.PrimaryGrid.Rows.Count - 1

            NomeTabelle.Add(CStr(CType(LIstaTabelle.PrimaryGrid.Rows(i), GridRow).Cells.Item("TableName").Value))

        Next

        ' List.Sort uses the default string comparer, so the order follows the current culture.
        NomeTabelle.Sort()

        ' qui faccio repulisti della lista tabella generalizzata e poi
        LIstaTabelle.PrimaryGrid.Rows.Clear()

        'ricostruisco nuova con l'ordine scelto

        For i As Integer = 0 To NomeTabelle.Count - 1

            Dim NewRow As GridRow

            NewRow = LIstaTabelle.PrimaryGrid.NewRow()
            NewRow.Cells.Item("TableName").Value = NomeTabelle.Item(i)
            NewRow.CellStyles.Default.Font = New Font(fonte, transfont)
            NewRow.RowHeight = Hmassimo
            LIstaTabelle.PrimaryGrid.Rows.Add(NewRow)

        Next i

    End Sub

    ''' <summary>
    ''' Rebuilds the name list from MyDataSet and keeps the user's selection by name: the name
    ''' selected before the rebuild is selected again, otherwise the first row is selected. If
    ''' MyDataSet is Nothing, the list stays empty.
    ''' </summary>
    Sub AggiornaListaTabelle(fonte As Font)

        Dim Tab As Integer
        Dim NomeTabella As String = ""
        Dim SelectedRowLocal As GridRow

        Dim transfont As FontStyle = New FontStyle
        transfont = fonte.Style
        LIstaTabelle.PrimaryGrid.CellStyles.Default.Font = New Font(fonte, transfont)

        ' Guadare se ne ho qualcuno selezionato
        If LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
            SelectedRowLocal = CType(LIstaTabelle.PrimaryGrid.GetSelectedRows().Item(0), GridRow)
            ' The raw cell text is stored and compared later against the raw text of the new rows.
            NomeTabella = SelectedRowLocal.Cells.Item("TableName").Value.ToString

        End If

        'svuoto l'elenco
        LIstaTabelle.PrimaryGrid.Rows.Clear()
        ' ChangeFont runs after the rows are cleared, so the new columns and default row height
        ' use the new font before any rows are added.
        ChangeFont(fonte)

        Dim Hmassimo As Integer = AltezzaRigaMg(fonte)

        ' -- DA QUI RIFERIMENTO CODICE PER POPOLARE ELENCO TABELLE: BEGIN --
        ' Cicla su tutte le tabelle e crea un elenco in ordine alfabetico
        LIstaTabelle.PrimaryGrid.DefaultRowHeight = Hmassimo

        If MyDataSet IsNot Nothing Then

            ' Prelevo i nomi dalle tabelle e li ordino
            Dim NomeTabelle As List(Of String)

            NomeTabelle = New List(Of String)
            For Tab = 0 To MyDataSet.Tables.Count - 1
                Dim NomeTabella1 As String

                NomeTabella1 = MyDataSet.Tables(Tab).TableName
                NomeTabelle.Add(NomeTabella1)

            Next Tab

            NomeTabelle.Sort()

            ' Popolo elenco tabelle
            For s As Integer = 0 To NomeTabelle.Count - 1
                Dim NomeTabella1 As String

                NomeTabella1 = NomeTabelle(s)

                Dim NewRow As GridRow

                NewRow = LIstaTabelle.PrimaryGrid.NewRow()
                NewRow.Cells.Item("TableName").Value = NomeTabella1
                NewRow.CellStyles.Default.Font = New Font(fonte, transfont)
                NewRow.RowHeight = Hmassimo
                LIstaTabelle.PrimaryGrid.Rows.Add(NewRow)

            Next

            ' Ora riseleziono quella in precedenza selezionata
            If NomeTabella <> "" Then
                Dim loRow As GridRow
                For Each row As Object In LIstaTabelle.PrimaryGrid.Rows
                    loRow = CType(row, GridRow)
                    If loRow.Cells.Item("TableName").Value.ToString = NomeTabella Then
                        ' Selects exactly one row (count 1) at that index and scrolls it into
                        ' view.
                        LIstaTabelle.PrimaryGrid.SetSelectedRows(loRow.RowIndex, 1, True)
                        loRow.EnsureVisible()

                    End If

                Next

            Else
                If LIstaTabelle.PrimaryGrid.Rows.Count > 0 Then
                    LIstaTabelle.PrimaryGrid.SetSelectedRows(0, 1, True)

                End If

            End If

            ' -- DA QUI RIFERIMENTO CODICE PER POPOLARE ELENCO TABELLE: END --

        End If


    End Sub

    ''' <summary>
    ''' Applies the font to the list control, its default cell style, and every column's header and
    ''' cell styles, and sets the default row height measured for that font.
    ''' </summary>
    Sub ChangeFont(ByVal Fonte As Font)

        Dim transfont As FontStyle = New FontStyle
        transfont = Fonte.Style
        LIstaTabelle.Font = New Font(Fonte, transfont)
        LIstaTabelle.PrimaryGrid.CellStyles.Default.Font = New Font(Fonte, transfont)

        Dim Hmassimo As Integer = AltezzaRigaMg(Fonte)

        LIstaTabelle.PrimaryGrid.DefaultRowHeight = Hmassimo

        Dim RN As GridColumn
        For Each RN In LIstaTabelle.PrimaryGrid.Columns
            RN.HeaderStyles.Default.Font = New Font(Fonte, transfont)
            RN.CellStyles.Default.Font = New Font(Fonte, transfont)

        Next

    End Sub ' sub change font

    ''' <summary>
    ''' Row height is the measured height of "Mg", a sample with both a tall letter and a descender,
    ''' plus 4 pixels, raised to diciottino when smaller. For example, a measured 13.6 gives
    ''' CInt(17.6) = 18 before that floor.
    ''' </summary>
    Private Function AltezzaRigaMg(ByVal fonte As Font) As Integer

        ' The Graphics object is disposed as soon as the measurement is taken.
        Dim GraficaTemp As Graphics = Tabella.CreateGraphics()
        Dim Hmassimax As SizeF = DimensionestringaGenerico(GraficaTemp, "Mg", fonte)
        GraficaTemp.Dispose()
        Dim Hmassimo As Integer = CInt(Hmassimax.Height + 4)
        If Hmassimo < diciottino Then
            Hmassimo = diciottino

        End If

        Return Hmassimo

    End Function


    ''' <summary>
    ''' Carica il contenitore EFI
    ''' </summary>
    Function CaricaDatabase(in_DatabaseFileName As String) As Boolean

        Dim Versione As Integer

        CaricaDatabase = False

        Dim tmp1 As String = ""
        Dim tmp2 As String = ""
        Dim Estensione As String = ""
        ' tmp2 from the split file name later becomes the DataSetName of a WDB/CDB load.
        dividi_nome_file(in_DatabaseFileName, tmp1, tmp2, Estensione)

        Select Case UCase(Estensione)
            Case "XML", "SDBX", "PRLX", "DLIX"
                MyDataSet = New DataSet()
                Try
                    ' The file's encoding is read before parsing and kept in MyDataSet_Encoding,
                    ' which ChiudiDatabase passes back to SuperSalvaDatabase when saving.
                    MyDataSet_Encoding = GetXmlEncoding(in_DatabaseFileName)
                    MyDataSet = New DataSet()
                    ' ReadSchema builds the tables from the schema written inside the file.
                    MyDataSet.ReadXml(in_DatabaseFileName, XmlReadMode.ReadSchema)

                    If MyDataSet IsNot Nothing Then

                        VerificaFormaleCampiDelleTabelleDelDataset(MyDataSet)

                        AddFillertoDataset(MyDataSet)

                        ' Accepting changes after VerificaFormaleCampiDelleTabelleDelDataset and
                        ' AddFillertoDataset leaves the rows they touched in the Unchanged state
                        ' rather than as pending edits.
                        MyDataSet.AcceptChanges()

                        nomelab.Text = in_DatabaseFileName
                        DatabaseFileName = in_DatabaseFileName

                        CaricaDatabase = True
                        OtherChanges = False

                    End If

                Catch ex As Exception
                    ' On a parse failure the file name is still recorded and whatever was read is
                    ' accepted, but the result stays False, so the file is removed from the MRU
                    ' list.
                    DatabaseFileName = in_DatabaseFileName

                    SuperDebugPrint(ex.Message)
                    Criptok_Originale = ""
                    Criptok_Modificata = ""
                    MyDataSet.AcceptChanges()

                    OtherChanges = False

                End Try

            Case "WDB", "CDB"

                ' The password prompt appears only when IsEdbPP returns True for the file;
                ' otherwise an empty password is used.
                If IsEdbPP(in_DatabaseFileName, Versione) = True Then
                    Criptok_Originale = InputBox("Password:", "Input Password")
                    Criptok_Modificata = Criptok_Originale

                Else
                    Criptok_Originale = ""
                    Criptok_Modificata = ""

                End If


                _baseDatabase = New DorroLio.EFITBaseNET
                ' The container is loaded with the password, and only on success is a new DataSet
                ' filled from it.
                If _baseDatabase.EFIDtbLoad(in_DatabaseFileName, Criptok_Originale) = True Then

                    nomelab.Text = in_DatabaseFileName

                    MyDataSet = New DataSet()
                    MyDataSet.DataSetName = tmp2
                    Dim NomeTabellaVuota() As String = {}
                    CaricaDatabaseTestoInDataSet(_baseDatabase, NomeTabellaVuota, MyDataSet)

                    AddFillertoDataset(MyDataSet)

                    MyDataSet.AcceptChanges()

                    DatabaseFileName = in_DatabaseFileName

                    CaricaDatabase = True
                    OtherChanges = False

                Else
                    ' A failed container load disposes the object and clears both password
                    ' strings.
                    If Not _baseDatabase Is Nothing Then
                        _baseDatabase.Dispose()

                    End If
                    Criptok_Originale = ""
                    Criptok_Modificata = ""
                    If MyDataSet IsNot Nothing Then
                        MyDataSet.AcceptChanges()
                    End If
                    OtherChanges = False

                End If

            Case Else
                ' Any other extension only shows a message; the result stays False.
                MsgBox("Unrecognized extension in file: '" & in_DatabaseFileName & "'")

        End Select

        ' The MRU list gains a file that loaded and loses one that failed.
        If CaricaDatabase = True Then
            AddMRU(in_DatabaseFileName)

        Else
            RemoveMRU(in_DatabaseFileName)

        End If

        OpenDatabase.Owner.Hide()

    End Function

    Sub AddMRU(in_DatabaseFileName As String)

        MruList.Add(in_DatabaseFileName)

    End Sub

    Sub RemoveMRU(in_DatabaseFileName As String)

        MruList.Remove(in_DatabaseFileName)

    End Sub

    Sub ChiudiDatabase()

        ' The save prompt defaults to No through DefaultButton2; on Yes the data is saved with the
        ' encoding kept at load, and then the post-save steps run. The reset happens whether or
        ' not the user saves.
        If IsDatabaseModified() = True Then
            If MsgBox("Database '" & DatabaseFileName & "' has changed." & vbNewLine &
                      "Do you want to save the changes?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                SuperSalvaDatabase(DatabaseFileName, MyDataSet, MyDataSet_Encoding)
                SalvaDatabase_Completamento(DatabaseFileName)

            End If

        End If
        AzzeraDatiEInterfaccia()

    End Sub
    ''' <summary>
    ''' Da lanciare dopo il salvataggio: procedure accessorie
    ''' </summary>
    ''' <param name="LocalDatabaseFileName"></param>
    Public Sub SalvaDatabase_Completamento(LocalDatabaseFileName As String)

        ' Mantenimento posizione
        MemoPosizione(Tabella)

        ' pulizia bandierine modificate
        MyDataSet.AcceptChanges()
        ' Runs after the position is stored and the change flags are accepted, so the saved data
        ' counts as unmodified before the grid position is restored.
        nomelab.Text = LocalDatabaseFileName
        OtherChanges = False

        ' Rieseguo caricamento righe modificate / posizionamento
        RestorePosizione(Tabella)
        ' Difference highlighting is raised again for the restored view of the table selected in
        ' the list.
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)

    End Sub


End Class
