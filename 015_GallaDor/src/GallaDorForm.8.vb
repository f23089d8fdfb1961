' Hosts a grid of table rows and a list of tables, passes their clicks, selection changes and
' scrolls on as the control's own events, and writes copies of the loaded dataset in older version
' formats. Both export routines stop early if the dataset uses a feature the target version cannot
' hold. When SalvaSecco accepts the file name, they copy MyDataSet, clean the copy, stamp its
' Version row and save it with SuperSalvaDatabase. The 4.10 export also drops shared axes, shifts
' curve and map type codes, copies scaling values into channel columns through
' GetScalingParameters, and rebuilds CalibrationGroups before saving.
Imports CalneZa

Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Background for list rows of tables that exist and have both schema and content; GrigioChiaro
    ''' below is for tables that do not exist. Neither is assigned in this file.
    ''' </summary>
    Private GrigioOld As Color
    Private GrigioChiaro As Color

    ''' <summary>
    ''' Each click handler below raises its specific event first and GeneralClick second; the scroll
    ''' handler raises no GeneralClick.
    ''' </summary>
    Public Event GeneralClick As Generale_ClickkaEventHandler
    Public Event TableListClick As ListaTabelle_ClickkaEventHandler
    Public Event TableListMouseClick As ListaTabelle_MouseClickkaEventHandler
    Public Event TableListScroll As ListaTabelle_ScrollaEventHandler

    Public Event TableCellMouseClick As Tabella_CellMouseClickkaEventHandler
    Public Event TableColumnHeaderMouseClick As Tabella_ColumnHeaderMouseClickkaEventHandler
    Public Event TableRowHeaderMouseClick As Tabella_RowHeaderMouseClickkaEventHandler

    ''' <summary>
    ''' Raised only after RefreshTableView, when the list selection moves to a different table.
    ''' </summary>
    Public Event TableLoaded2 As TableLoadedEventHandler

    'Richiesto da Progettazione Windows Form

    ' Tabella e lista delle tabelle

    Public Sub Porta11o12a10()
        ' Both checks run before any file name is asked for, so nothing is written when the target
        ' cannot hold K Line or shared axes.
        If DatabaseContieneRiferimentiALineaK() Then
            MsgBox("Can't export to version 4.10 because the device uses K Line.")
            Exit Sub
        End If
        If DatabaseContieneAssiCondivisi() Then
            MsgBox("Can't export to version 4.10 because the device uses shared axes.")
            Exit Sub
        End If
        Dim NomeFile As String = ""
        NomeFile = DatabaseFileName
        If SalvaSecco(NomeFile) Then
            Dim NuovoDataSet As DataSet = New DataSet
            ' The export works on a copy, so MyDataSet keeps its current version and tables; the
            ' empty DataSet made on the line above is just replaced.
            NuovoDataSet = MyDataSet.Copy()
            DataSetUtilitiesModule.CleanUpDataset(NuovoDataSet)
            If NuovoDataSet.Tables.Contains("Version") Then
                ' Only the first Version row is stamped; Build and Revision are both set to 999.
                NuovoDataSet.Tables("Version").Rows(0)("Minor") = "10"
                NuovoDataSet.Tables("Version").Rows(0)("Build") = "999"
                NuovoDataSet.Tables("Version").Rows(0)("Revision") = "999"
            End If
            If NuovoDataSet.Tables.Contains("CalibrationSharedAxes") Then
                ' Shared axes were already refused above, so this only removes the empty or unused
                ' table and, below, its validation column.
                NuovoDataSet.Tables.Remove("CalibrationSharedAxes")
            End If
            If NuovoDataSet.Tables.Contains("ValidationResult") AndAlso NuovoDataSet.Tables("ValidationResult").Columns.Contains("CalibrationSharedAxesValidationResult") Then
                NuovoDataSet.Tables("ValidationResult").Columns.Remove("CalibrationSharedAxesValidationResult")
            End If
            If NuovoDataSet.Tables.Contains("CalibrationCurves") Then
                For Each RigaCurva As DataRow In NuovoDataSet.Tables("CalibrationCurves").Rows
                    ' Codes above 60 are shifted down by 60: a type of 63 is saved as 3, while 60
                    ' itself stays 60.
                    If CInt(RigaCurva("Type")) > 60 Then
                        RigaCurva("Type") = CInt(RigaCurva("Type")) - 60
                    End If
                Next
            End If
            If NuovoDataSet.Tables.Contains("CalibrationMaps") Then
                For Each RigaMappa As DataRow In NuovoDataSet.Tables("CalibrationMaps").Rows
                    If CInt(RigaMappa("Type")) > 60 Then
                        RigaMappa("Type") = CInt(RigaMappa("Type")) - 60
                    End If
                Next
            End If
            If NuovoDataSet.Tables.Contains("Channels") Then
                Dim Campo As DataColumn
                ' The four scaling columns are added together, keyed on the absence of G1 alone.
                If Not NuovoDataSet.Tables("Channels").Columns.Contains("G1") Then
                    Campo = AggiungiCampo("G1", 7)
                    NuovoDataSet.Tables("Channels").Columns.Add(Campo)
                    Campo = AggiungiCampo("O1", 7)
                    NuovoDataSet.Tables("Channels").Columns.Add(Campo)
                    Campo = AggiungiCampo("G2", 7)
                    NuovoDataSet.Tables("Channels").Columns.Add(Campo)
                    Campo = AggiungiCampo("O2", 7)
                    NuovoDataSet.Tables("Channels").Columns.Add(Campo)
                End If
                For Each RigaCanale As DataRow In NuovoDataSet.Tables("Channels").Rows
                    Dim G1 As Double = 0
                    Dim G2 As Double = 0
                    Dim O1 As Double = 0
                    Dim O2 As Double = 0
                    ' The result is not checked, so a channel whose scaling ID matches no
                    ' CalibrationScalings row, or several, gets 0 in all four columns.
                    GetScalingParameters(RigaCanale, "Channel_ScalingID", G1, O1, G2, O2)
                    RigaCanale("G1") = G1
                    RigaCanale("O1") = O1
                    RigaCanale("G2") = G2
                    RigaCanale("O2") = O2
                Next
            End If
            ' Done last, on the already converted copy, so the saved file carries a freshly built
            ' CalibrationGroups table.
            RicostruisciCalibrationGroupsPerRetroCompatibility(NuovoDataSet)
            SuperSalvaDatabase(NomeFile, NuovoDataSet, MyDataSet_Encoding)
        End If
    End Sub

    ''' <summary>
    ''' Only K Line is refused here; shared axes and scaling data stay as they are, and only the
    ''' Version row changes.
    ''' </summary>
    Public Sub Porta12a11()
        If DatabaseContieneRiferimentiALineaK() Then
            MsgBox("Can't export to version 4.11 because the device uses K Line.")
            Exit Sub
        End If
        Dim NomeFile As String = ""
        NomeFile = DatabaseFileName
        If SalvaSecco(NomeFile) Then
            Dim NuovoDataSet As DataSet = New DataSet
            NuovoDataSet = MyDataSet.Copy()
            DataSetUtilitiesModule.CleanUpDataset(NuovoDataSet)
            If NuovoDataSet.Tables.Contains("Version") Then
                NuovoDataSet.Tables("Version").Rows(0)("Minor") = "11"
                NuovoDataSet.Tables("Version").Rows(0)("Build") = "999"
                NuovoDataSet.Tables("Version").Rows(0)("Revision") = "999"
            End If
            SuperSalvaDatabase(NomeFile, NuovoDataSet, MyDataSet_Encoding)
        End If
    End Sub

    ''' <summary>
    ''' Reads the two gain and offset pairs for a row, returning True when it found them. If the
    ''' row's table has the scalingid column, it looks the ID up in CalibrationScalings, doubling
    ''' single quotes for the Select filter (an ID of A'1 becomes ID = 'A''1'). Exactly one match
    ''' fills the outputs. Zero or several matches leave the outputs untouched and return False.
    ''' Without that column, the row's own G1, O1, G2 and O2 columns are read instead, if all four
    ''' exist.
    ''' </summary>
    Public Function GetScalingParameters(ByVal riga As DataRow, ByVal scalingid As String, ByRef g1 As Double, ByRef o1 As Double, ByRef g2 As Double, ByRef o2 As Double) As Boolean
        If riga.Table.Columns.Contains(scalingid) Then
            Dim Trovate() As DataRow = riga.Table.DataSet.Tables("CalibrationScalings").Select("ID = '" & Replace(CStr(riga(scalingid)), "'", "''") & "'")
            If Trovate.Length = 1 Then
                g1 = CDbl(Trovate(0)("G1"))
                o1 = CDbl(Trovate(0)("O1"))
                g2 = CDbl(Trovate(0)("G2"))
                o2 = CDbl(Trovate(0)("O2"))
                GetScalingParameters = True
            Else
                GetScalingParameters = False
            End If
        ElseIf riga.Table.Columns.Contains("G1") And riga.Table.Columns.Contains("O1") And riga.Table.Columns.Contains("G2") And riga.Table.Columns.Contains("O2") Then
            g1 = CDbl(riga("G1"))
            o1 = CDbl(riga("O1"))
            g2 = CDbl(riga("G2"))
            o2 = CDbl(riga("O2"))
            GetScalingParameters = True
        Else
            GetScalingParameters = False
        End If
    End Function

    ''' <summary>
    ''' Rebuilds CalibrationGroups as the cross product of CalibrationTypes and Groups: 3 types and
    ''' 4 groups give 12 rows. The table is created with seven columns if missing and always emptied
    ''' first. Every Groups column with a matching name is copied. Columns without a match are only
    ''' debug-printed.
    ''' </summary>
    Public Sub RicostruisciCalibrationGroupsPerRetroCompatibility(ByVal datasetto As DataSet)
        Dim IDTipo As String
        If datasetto.Tables.Contains("Groups") Then
            If Not datasetto.Tables.Contains("CalibrationGroups") Then
                Dim NuovaTabella As DataTable = datasetto.Tables.Add("CalibrationGroups")
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("Visible", 1, Nothing))
            End If
            datasetto.Tables("CalibrationGroups").Rows.Clear()
            For Each RigaTipo As DataRow In datasetto.Tables("CalibrationTypes").Rows
                IDTipo = CStr(RigaTipo("ID"))
                For Each RigaGruppo As DataRow In datasetto.Tables("Groups").Rows
                    Dim NuovaRiga As DataRow = datasetto.Tables("CalibrationGroups").NewRow()
                    For Each Colonna As DataColumn In RigaGruppo.Table.Columns
                        If datasetto.Tables("CalibrationGroups").Columns.Contains(Colonna.ColumnName) Then
                            NuovaRiga(Colonna.ColumnName) = RigaGruppo(Colonna.ColumnName)
                        Else
                            SuperDebugPrint(Colonna.ColumnName)
                        End If
                    Next
                    ' Set after the column copy, so it overrides any CalibrationTypeID value
                    ' coming from the group row.
                    NuovaRiga("CalibrationTypeID") = IDTipo
                    datasetto.Tables("CalibrationGroups").Rows.Add(NuovaRiga)
                Next
            Next
            ' Marks the rebuilt rows, and every other pending change in the dataset, as unchanged.
            datasetto.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' In DataColumn LIKE patterns, [ opens a bracket set, so wrapping it as [[] matches it
    ''' literally: a[b becomes a[[]b. No other wildcard character is escaped.
    ''' </summary>
    Public Function RegolarizzaPerLike(ByVal stringa As String) As String
        Return Replace(stringa, "[", "[[]")
    End Function

    Public Sub UpdateFont(ByVal fonte As Font)
        ' Row height is diciottino: 18 pixels at 96 dpi, scaled with the screen when the form is
        ' built. At 144 dpi the factor is 1.5 and the height is 27.
        FormAndControlModule.ChangeFont(Me, fonte, diciottino)
    End Sub

    Private Sub OnDataError(e As Object, o As DataGridViewDataErrorEventArgs) Handles Tabella.DataError
        ' Cancelling the edit makes the grid drop the value that failed instead of keeping the
        ' cell in error.
        MsgBox(o.Exception.Message, MsgBoxStyle.Critical, "!")
        Tabella.CancelEdit()
    End Sub

    ''' <summary>
    ''' Although named for value changes, this is wired to CellEndEdit, so it runs whenever an edit
    ''' ends, even if the value is the same.
    ''' </summary>
    Private Sub OnTableCellValueChanged(e As Object, o As DataGridViewCellEventArgs) Handles Tabella.CellEndEdit
        VerificaModificaCella(o.RowIndex, o.ColumnIndex)
    End Sub
    Private Sub VerificaModificaCella(ByVal Riga As Integer, ByVal Colonna As Integer)
        SuperDebugPrint("VerificaModificaCella")
        Dim ContenutoAttuale As String = ""
        Try
            ' Reading into a String can throw, for example on a DBNull cell value; any such
            ' failure is treated as empty text.
            ContenutoAttuale = Tabella.Rows(Riga).Cells(Colonna).Value
        Catch
            ContenutoAttuale = ""
        End Try
        ' Equal to _currentFileName means nothing is written. Otherwise the cell is written back
        ' through ScriviDaEditADtb, bracketed by MemoPosizione and RestorePosizione on Tabella.
        If ContenutoAttuale = _currentFileName Then
        Else
            OtherChanges = True
            MemoPosizione(Tabella)
            ScriviDaEditADtb(Riga, Colonna)
            RestorePosizione(Tabella)
        End If

    End Sub

    Private Sub OnTableCellMouseClick(e As Object, o As DataGridViewCellMouseEventArgs) Handles Tabella.CellMouseClick
        RaiseEvent TableCellMouseClick(o)
        RaiseEvent GeneralClick()
    End Sub

    Private Sub OnColumnHeaderMouseClick(e As Object, o As DataGridViewCellMouseEventArgs) Handles Tabella.ColumnHeaderMouseClick
        RaiseEvent TableColumnHeaderMouseClick(o)
        RaiseEvent GeneralClick()
    End Sub

    Private Sub OnRowHeaderMouseClick(e As Object, o As DataGridViewCellMouseEventArgs) Handles Tabella.RowHeaderMouseClick
        RaiseEvent TableRowHeaderMouseClick(o)
        RaiseEvent GeneralClick()
    End Sub

    Private Sub OnExportClick(e As Object, o As EventArgs) Handles ExportToSymbolDatabaseToolStripMenuItem.Click
        ExportToSymbolDatabaseCode()
    End Sub

    Private Sub OnOpenRecentDatabase(e As Object, o As EventArgs) Handles databasemenu.Click
        ' Each click builds a new MRU and replaces MruList with it, passing the product name,
        ' OpenDatabase and 10.
        MruList = New MRU(My.Application.Info.ProductName, OpenDatabase, 10)
    End Sub

    Private Sub OnTableListSelectionChanged(e As Object, o As DevComponents.DotNetBar.SuperGrid.GridEventArgs) Handles LIstaTabelle.SelectionChanged
        ' A disabled list raises no events and loads nothing.
        If LIstaTabelle.Enabled = True Then
            If LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
                Dim RigaSelezionata As Integer = CType(LIstaTabelle.PrimaryGrid.GetSelectedRows.Item(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex
                ' Skips negative indexes and the row already recorded as selected. TableLoaded2
                ' comes after RefreshTableView, so its handlers see the newly loaded table.
                If RigaSelezionata >= 0 And RigaSelezionata <> IndiceRigaSelezionataNellaGridDelleTabelle Then
                    CType(LIstaTabelle.PrimaryGrid.Rows(RigaSelezionata), DevComponents.DotNetBar.SuperGrid.GridRow).Cells(0).SetActive()
                    RaiseEvent TableListClick()
                    RaiseEvent GeneralClick()
                    RefreshTableView(False, True)
                    RaiseEvent TableLoaded2()
                End If
            End If
        End If

    End Sub

    Private Sub OnTableListClick(e As Object, o As EventArgs) Handles LIstaTabelle.Click
        If LIstaTabelle.Enabled = True Then
            RaiseEvent TableListClick()
            RaiseEvent GeneralClick()
        End If
    End Sub

    ''' <summary>
    ''' Wired to MouseDown despite its name, so it fires on the press rather than on a full click.
    ''' </summary>
    Private Sub OnTableListMouseClick(e As Object, o As MouseEventArgs) Handles LIstaTabelle.MouseDown
        If LIstaTabelle.Enabled = True Then
            RaiseEvent TableListMouseClick(o)
            RaiseEvent GeneralClick()
        End If
    End Sub

    Private Sub OnGridCellValueChanged(e As Object, o As DevComponents.DotNetBar.SuperGrid.GridCellValueChangedEventArgs) Handles LIstaTabelle.CellValueChanged

        Dim MyGridRow As DevComponents.DotNetBar.SuperGrid.GridRow = LIstaTabelle.PrimaryGrid.Rows.Item(o.GridCell.RowIndex)
        ' Only Schema or Content edits recolor the row. A missing table gets GrigioChiaro. One
        ' that exists but lacks schema or content gets _incompleteColor: Exists True, Schema True,
        ' Content False is incomplete. One with both gets GrigioOld.
        If o.GridCell.GridColumn.Name = "Schema" Or o.GridCell.GridColumn.Name = "Content" Then

            ' A cell whose value is Nothing converts to False here.
            Dim ThisTableExists As Boolean = CType(MyGridRow.Cells("Exists").Value, Boolean)
            Dim ThisTableHasSchema As Boolean = CType(MyGridRow.Cells("Schema").Value, Boolean)
            Dim ThisTableHasContent As Boolean = CType(MyGridRow.Cells("Content").Value, Boolean)
            If ThisTableExists = True Then
                If ThisTableHasSchema = False Or ThisTableHasContent = False Then
                    ' Color1 and Color2 are set together so the row's gradient is flat. They are
                    ' assigned only when the color differs, which avoids a needless restyle.
                    If MyGridRow.CellStyles.Default.Background.Color1 = _incompleteColor Then
                    Else
                        MyGridRow.CellStyles.Default.Background.Color1 = _incompleteColor
                        MyGridRow.CellStyles.Default.Background.Color2 = _incompleteColor
                    End If

                Else
                    If MyGridRow.CellStyles.Default.Background.Color1 = GrigioOld Then
                    Else
                        MyGridRow.CellStyles.Default.Background.Color1 = GrigioOld
                        MyGridRow.CellStyles.Default.Background.Color2 = GrigioOld
                    End If
                End If
            Else
                If MyGridRow.CellStyles.Default.Background.Color1 = GrigioChiaro Then
                    ' Stesso Colore, lascio lo stesso
                Else
                    MyGridRow.CellStyles.Default.Background.Color1 = GrigioChiaro
                    MyGridRow.CellStyles.Default.Background.Color2 = GrigioChiaro
                End If
            End If
        End If

    End Sub

    Private Sub OnGridScroll(e As Object, o As DevComponents.DotNetBar.SuperGrid.GridScrollEventArgs) Handles LIstaTabelle.Scroll
        ' The scroll is passed on with the original sender and arguments, and without a
        ' GeneralClick.
        RaiseEvent TableListScroll(e, o)
    End Sub


    Private Sub OnIgnoredEvent(e As Object, o As EventArgs) Handles RICERCATO_Testo.Click

    End Sub

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Owned components are released only on an explicit dispose. The base class is
            ' disposed in every case through the Finally block.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
