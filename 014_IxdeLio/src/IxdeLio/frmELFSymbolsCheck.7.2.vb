' Supports a form that checks symbol names in a grid bound to the current table and lets the user
' search, delete or resize entries. AggiornaColoriRighe classifies each row's FactoryName into
' RowFlags, and RinfrescoColoriGriglia paints only the cells whose flag differs from the cached
' value in RowSelection. Both arrays are indexed by grid row, so they are resized after deletions
' and RowSelection is cleared after sorting to force a full repaint. The array-size controls tie a
' byte count in SizeLab to an element count on ArrayPortionScrollbar and colour the label when the
' two disagree.
Imports IxdeLio.SessionHelpers
Imports AppState
Imports LanguageCatalog
Imports MessageHelper
Imports CalneZa.FormAndControlModule

Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region "Variabili confizualiz grafica"

#End Region


    ''' <summary>
    ''' Sets RowFlags to 1 for a valid name, 2 for a name NomeErrato rejects and 3 for a valid name
    ''' that appears on more than one row. For example, names A, B, A give flags 3, 1, 3. The
    ''' duplicate scan compares every pair, so its cost grows with the square of the row count.
    ''' RowFlags must already hold at least one entry per grid row.
    ''' </summary>
    Public Sub AggiornaColoriRighe()
        Dim i As Integer
        Dim rC As Integer
        Dim FName() As String
        Dim currCursor As Cursor

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub
        currCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        rC = CurrentTableGrid.Rows.Count
        ' Snapshot of the names, so the pairwise comparison below reads an array rather than grid
        ' cells.
        ReDim FName(rC - 1)
        For i = 0 To rC - 1
            FName(i) = CurrentTableGrid.Rows(i).Cells("FactoryName").Value
        Next i
        For i = 0 To rC - 1
            If NomeErrato(CStr(CurrentTableGrid.Rows(i).Cells("FactoryName").Value)) Then
                RowFlags(i) = 2
            Else
                RowFlags(i) = 1
            End If
        Next i
        For i = 0 To rC - 1
            If RowFlags(i) = 1 Then
                For k As Integer = 0 To rC - 1
                    If k <> i Then
                        ' A match also overwrites the other row's flag with 3, even when that row
                        ' was flagged 2.
                        If FName(i) = FName(k) Then
                            RowFlags(i) = 3
                            RowFlags(k) = 3
                        End If
                    End If
                Next k
            End If
        Next i
        RinfrescoColoriGriglia()
        Cursor.Current = currCursor
    End Sub

    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO.KeyDown
        Dim oldProgr As Integer
        Dim i As Integer
        Dim ricerca As String
        Dim indice As Integer = -1

        ' Only Enter does anything, and that branch replaces this value with the current cell's
        ' row, or 0 when there is none.
        oldProgr = CurrentRowIndex
        Select Case e.KeyCode
            Case Keys.Enter
                If CurrentTableGrid.CurrentCell IsNot Nothing Then
                    oldProgr = CurrentTableGrid.CurrentCell.RowIndex
                Else
                    oldProgr = 0
                End If
                ' Both the pattern and each name are upper-cased, so the Like match ignores case.
                ricerca = ArraySettings.PreparaPatternRicerca(UCase(Trim(RICERCATO.Text)))
                ' Searches forward from the row after the current one, then wraps to the top. With
                ' 5 rows and the current row 3, the order is 4, then 0 through 3, so the current
                ' row is tried last.
                For i = oldProgr + 1 To CurrentTableGrid.Rows.Count - 1
                    If UCase(CStr(CurrentTableGrid.Rows(i).Cells("FactoryName").Value)) Like ricerca Then
                        indice = i
                        ' Skips the wrap-around loop once a match is found below the current row.
                        GoTo TROVA
                    End If
                Next i
                For i = 0 To oldProgr
                    If UCase(CStr(CurrentTableGrid.Rows(i).Cells("FactoryName").Value)) Like ricerca Then
                        indice = i
                        Exit For
                    End If
                Next i
TROVA:
                ' se trova nome simile ..............
                If indice >= 0 Then
                    CurrentRowIndex = indice
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(indice).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
                Else
                    ' With no match, the current position is kept.
                    CurrentRowIndex = oldProgr
                End If
        End Select
    End Sub

    Private Sub OnDeleteErroneousRowsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles EliminaErrori.Click
        Dim risposta As MsgBoxResult
        Dim errvalue As String()
        Dim vari As Integer
        Dim errori As Integer
        Dim currentRowCount As Integer
        Dim RowsRemoved As Integer
        Dim vettoreErrori As List(Of String)
        Dim vettoreNomiMisConSpazi As List(Of String)
        Dim nomeSenzaSpazi As String

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub
        errvalue = New String() {""}
        ' Asks for confirmation with No as the default button. Nothing is deleted unless the
        ' answer is Yes.
        risposta = MyMsgBox(TitoloMessaggi, LinguaCorrente, ProjectContext.OwnerForm, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, 4, errvalue)
        If risposta = MsgBoxResult.Yes Then
            Cursor.Current = Cursors.WaitCursor
            CurrentTableGrid.Enabled = False
            ' The grid stays hidden and disabled while bound rows are deleted, and the progress
            ' bar is shown instead.
            CurrentTableGrid.Visible = False
            ' errori is passed here and later to ModificaInterfacciaInBaseAPresenzaErrori.
            UpdateProgressBar.Maximum = ErrorCount(errori)
            UpdateProgressBar.Value = 0
            UpdateProgressBar.Visible = True
            Refresh()
            currentRowCount = CurrentTableGrid.CurrentCell.RowIndex
            vettoreErrori = New List(Of String)
            vettoreNomiMisConSpazi = New List(Of String)
            ' Walks bottom-up so that deleting a row does not shift the indices of rows still to
            ' be visited.
            For vari = CurrentTableGrid.Rows.Count - 1 To 0 Step -1
                nomeSenzaSpazi = ""
                If RecordConErroreNomeELFCheck(vari, nomeSenzaSpazi) Then
                    ' Erroneous names that contain spaces are not deleted. They are collected and
                    ' reported afterwards in message 94.
                    If Not ArraySettings.ContieneSpazi(nomeSenzaSpazi) Then 'nome senza spazi
                        CType(CurrentTableGrid.Rows(vari).DataBoundItem, DataRowView).Row.Delete()
                        RowsRemoved += 1
                        ' Keeps the bar's value within its Maximum when more rows are removed than
                        ' were counted.
                        If RowsRemoved <= UpdateProgressBar.Maximum Then UpdateProgressBar.Value = RowsRemoved
                        vettoreErrori.Add(nomeSenzaSpazi)
                    Else
                        vettoreNomiMisConSpazi.Add(nomeSenzaSpazi)
                    End If
                End If
            Next
            If vettoreNomiMisConSpazi.Count > 0 Then
                'msg ci sono nomi con spazi quindi non sono stati cancellati record con questi nomi
                ReDim errvalue(-1)
                ReDim errvalue(0)
                errvalue(0) = Join(vettoreNomiMisConSpazi.ToArray(), ", ")
                MyMsgBox(TitoloMessaggi, LinguaCorrente, ProjectContext.OwnerForm, MsgBoxStyle.OkOnly, 94, errvalue)
            End If
            If vettoreErrori.Count = 0 Then 'no errori
                ReDim errvalue(-1)
                MyMsgBox(TitoloMessaggi, LinguaCorrente, ProjectContext.OwnerForm, MsgBoxStyle.OkOnly, 96, errvalue)
            Else
                ' Commits the row deletions to the current table.
                ProjectContext.CurrentTable.AcceptChanges()
                If ArraySettings.TabAdrSequenziale Then
                    For vari = 0 To CurrentTableGrid.Rows.Count - 1
                        ' Renumbers TabAdr to the row's 0-based position. After rows 0, 1, 2 lose
                        ' row 1, the survivors get TabAdr 0 and 1.
                        If CInt(CurrentTableGrid.Rows(vari).Cells("TabAdr").Value) <> vari Then
                            CurrentTableGrid.Rows(vari).Cells("TabAdr").Value = vari
                        End If
                    Next
                    ProjectContext.CurrentTable.AcceptChanges()
                End If
                ArraySettings.ImpostaDatiModificati(True)
                ' Resizes both flag arrays to the new row count, which zeroes them. Since 0 never
                ' equals a flag value, every row is repainted by AggiornaColoriRighe.
                ReDim RowFlags(ProjectContext.CurrentTable.Rows.Count - 1)
                ReDim RowSelection(ProjectContext.CurrentTable.Rows.Count - 1)
            End If
            UpdateProgressBar.Visible = False
            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True
            CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)
            AggiornaColoriRighe()
            ModificaInterfacciaInBaseAPresenzaErrori(errori)
            If CurrentTableGrid.Rows.Count > 0 Then
                ' Restores the cursor to the same row index, or to the last row when that index is
                ' now past the end. For example, index 9 with 8 rows left selects row 7.
                If currentRowCount < CurrentTableGrid.Rows.Count Then CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(currentRowCount).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex) Else CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            End If
            Cursor.Current = Cursors.Default
            AggiornaUIDaDatabase(False)
        End If
        NameSearchGroupVisibility()
    End Sub

    Private Sub OnErrorBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BarErrori.GotFocus
        Dim oldindex As Integer
        If BarErrori.Maximum = 0 Then
            ' ErrorRowIndices maps a scrollbar position to the grid row of the corresponding
            ' error.
            oldindex = ErrorRowIndices(BarErrori.Value)
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(oldindex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        End If
    End Sub

    Private Sub OnErrorBarScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles BarErrori.Scroll
        Dim oldindex As Integer
        oldindex = ErrorRowIndices(BarErrori.Value)
        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(oldindex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
    End Sub

    ''' <summary>
    ''' Returns the integer between the last "[" and the last "]" in Name, or 0 otherwise. "Var[12]"
    ''' gives 12, while "Var[x]" and "Var" give 0. IsNumeric accepts decimals, and CInt rounds them.
    ''' </summary>
    Public Function GetCurrentIndex(Name As String) As Integer
        Dim i1 As Integer, i2 As Integer
        Dim stri As String
        Dim valore As Integer

        Dim result As Integer = 0
        i1 = Name.LastIndexOf("[")
        i2 = Name.LastIndexOf("]")
        If i1 > -1 And i2 > -1 And i1 < i2 Then
            stri = Name.Substring(i1 + 1, i2 - i1 - 1)
            If IsNumeric(stri) Then
                valore = CInt(stri)
                Return valore
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Sets the scrollbar to count elements from CurrentIndex to the end of the array. It converts
    ''' the stored byte size into an element count on that scrollbar. The scrollbar is disabled
    ''' first, and VerificaAbilitazioneArrayPortionScrollBar decides its final state.
    ''' </summary>
    Public Sub SistemaSizeArray(NbyteSingleValue As Integer, Nbyte As Integer, ArrayElementsCount As Integer, CurrentIndex As Integer, nbyteDatabase As Integer)
        Dim DiffArrayMax As Integer

        ArrayPortionScrollbar.Enabled = False
        ArraySettings.NbyteSingleValueArray = NbyteSingleValue
        ArrayPortionScrollbar.Minimum = 1
        DiffArrayMax = ArrayElementsCount - CurrentIndex
        ' Keeps Maximum at least equal to Minimum (1), so the assignments to Value below stay in
        ' range.
        If DiffArrayMax < 1 Then DiffArrayMax = 1
        ArrayPortionScrollbar.Maximum = DiffArrayMax
        ArrayPortionScrollbar.SmallChange = 1
        ArrayPortionScrollbar.LargeChange = 1
        ' A stored size below one element is raised to one element.
        If nbyteDatabase < NbyteSingleValue Then
            nbyteDatabase = NbyteSingleValue
        End If
        If NbyteSingleValue > 0 Then
            If nbyteDatabase Mod NbyteSingleValue <> 0 Then
                ' CInt rounds half to even, so sizes snap to the nearest multiple. With 4-byte
                ' elements, 10 bytes becomes 8 (2.5 rounds to 2) and 14 becomes 16 (3.5 rounds to
                ' 4).
                nbyteDatabase = CInt(nbyteDatabase / NbyteSingleValue) * NbyteSingleValue
            End If
        End If
        SizeLab.Text = Trim(Str(nbyteDatabase))
        If NbyteSingleValue > 0 Then
            ' Element count clamped to the remaining elements. With 20 elements, index 5 and 8
            ' bytes of 4-byte values, Maximum is 15 and Value is 2.
            If CInt(nbyteDatabase / NbyteSingleValue) <= DiffArrayMax Then
                ArrayPortionScrollbar.Value = CInt(nbyteDatabase / NbyteSingleValue)
            Else
                ArrayPortionScrollbar.Value = DiffArrayMax
            End If
        Else
            ArrayPortionScrollbar.Value = DiffArrayMax
        End If
        SistemaAspettoArrayPortionScrollBarESize()
        If ArrayElementsCount > 0 Then
            ArrayPortionScrollbar.Refresh()
            SizeLab.Visible = True
        Else
            SizeLab.Visible = True
        End If
        VerificaAbilitazioneArrayPortionScrollBar()
    End Sub

#Region "Nuova gestione scrollbar"

    ''' <summary>
    ''' Colours SizeLab by how the selected portion compares with what is available.
    ''' </summary>
    Public Sub SistemaAspettoArrayPortionScrollBarESize()

        Select Case ProjectContext.CurrentTable.TableName
            Case "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes", "CalibrationTypes"
                ' For calibration structure tables, orange means fewer elements are selected than
                ' remain after the current index.
                If ArrayPortionScrollbar.Value < ArrayPortionScrollbar.Maximum Then
                    SizeLab.BackColor = Color.Orange
                Else
                    SizeLab.BackColor = Color.White
                End If
            Case "CalibrationValues"
                SizeLab.BackColor = Color.White
            Case Else
                SizeLab.BackColor = Color.White
        End Select
        ' Red overrides the other colours when the label's byte count exceeds element size times
        ' Maximum. With 4 bytes and Maximum 15, any value over 60 turns red.
        If Val(SizeLab.Text) > ArraySettings.NbyteSingleValueArray * ArrayPortionScrollbar.Maximum Then
            SizeLab.BackColor = Color.Red
        End If

    End Sub

#End Region

    Private Sub OnRowColorsRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentTableGrid.Sorted
        ' Sorting reorders rows, so the cached colours no longer match. Clearing RowSelection to
        ' zeros forces every cell to be restyled.
        ReDim RowSelection(ProjectContext.CurrentTable.Rows.Count - 1)
        AggiornaColoriRighe()
    End Sub

    ''' <summary>
    ''' Paints FactoryName red, white or orange for flags 2, 1 and 3, skipping rows whose cached
    ''' flag in RowSelection already matches. Both arrays must hold at least one entry per grid row.
    ''' </summary>
    Public Sub RinfrescoColoriGriglia()
        Dim indice As Integer
        For indice = 0 To CurrentTableGrid.Rows.Count - 1
            If RowSelection(indice) <> RowFlags(indice) Then
                Select Case RowFlags(indice)
                    Case 2 'Errore verniciatura
                        CurrentTableGrid.Rows(indice).Cells("FactoryName").Style.BackColor = Color.Red
                    Case 1
                        CurrentTableGrid.Rows(indice).Cells("FactoryName").Style.BackColor = Color.White
                    Case 3
                        CurrentTableGrid.Rows(indice).Cells("FactoryName").Style.BackColor = Color.Orange
                End Select
                RowSelection(indice) = RowFlags(indice)
            End If
        Next indice
    End Sub
    Private Sub OnGridVisibleChanged(sender As Object, e As EventArgs) Handles CurrentTableGrid.VisibleChanged
        ' Reapplies colours whenever the grid becomes visible again. Because of the cache, only
        ' rows whose flag changed are restyled.
        If CurrentTableGrid.Visible Then
            RinfrescoColoriGriglia()
        End If
    End Sub

    Private Sub OnReloadMultiClick(sender As Object, e As EventArgs) Handles aggiungi_selezione_variabili_elf.Click
        ' Reloads the data, then updates the visibility of the name-search controls.
        CaricaMulti()
        NameSearchGroupVisibility()
    End Sub

End Class
End Namespace
