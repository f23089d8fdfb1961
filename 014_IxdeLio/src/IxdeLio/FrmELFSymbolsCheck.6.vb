' Provides the symbol-check form's handlers for adding and deleting table rows, for counting rows
' whose names fail the check, and for keeping the size label and variable list in step with the
' controls. Add and delete follow the same sequence: they hide and disable CurrentTableGrid,
' change CurrentTable and commit with AcceptChanges, then resize the two per-row colour arrays to
' the new row count. They then recolour the rows, reselect a cell and refresh the UI from the
' data. While the grid is disabled, its CellEnter and Click handlers do nothing, so row changes
' made in the middle of an update do not trigger a refresh.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Windows.Forms.DataGridViewCellStyle
Imports CalneZa.FormAndControlModule
Imports System.Runtime.ExceptionServices
Imports TALDARIO
Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region " Variabili locali "

    ''' <summary>
    ''' While this is True, changing the tab page does not refresh the variable list.
    ''' </summary>
    Dim HasBeenScaled As Boolean
    ''' <summary>
    ''' Holds the value returned by CaricaRecord when a row is added.
    ''' </summary>
    Dim RowRugIndex As Integer
    Dim WaveTableUpImage() As Byte                      ' necessario perchè i contolli non consentono di usare indicizzatore multiplo da VB
    Dim WaveTableDownImage() As Byte                    ' necessario perchè i contolli non consentono di usare indicizzatore multiplo da VB
    ''' <summary>
    ''' Filled by ErrorCount: slot 0 is left unused and slots 1 to the error count hold the grid
    ''' indices of the rows that fail the check.
    ''' </summary>
    Dim NameErrorRows() As Integer

#End Region

    ''' <summary>
    ''' Checks every grid row with RecordConErroreNomeELFCheck and returns how many fail;
    ''' FirstErrorIndexBase0 receives the first failing index, or -1 if none fail. For example, with
    ''' five rows where rows 1 and 3 fail, it returns 2, sets FirstErrorIndexBase0 to 1 and leaves
    ''' NameErrorRows as {0, 1, 3}.
    ''' </summary>
    Public Function ErrorCount(ByRef FirstErrorIndexBase0 As Integer) As Integer

        ErrorCount = 0
        FirstErrorIndexBase0 = -1
        ' Sized to the row count plus one so that even an all-failing grid fits, because the
        ' counter is incremented before it is used as the index.
        ReDim NameErrorRows(CurrentTableGrid.Rows.Count)
        For i = 0 To CurrentTableGrid.Rows.Count - 1
            Dim OldName As String = ""
            If RecordConErroreNomeELFCheck(i, OldName) Then
                ErrorCount += 1
                NameErrorRows(ErrorCount) = i
                If FirstErrorIndexBase0 = -1 Then
                    FirstErrorIndexBase0 = i
                End If
            End If
        Next
        ' Shrinks the array to the error count, keeping the entries; with no errors it keeps only
        ' the unused slot 0.
        If ErrorCount > 0 Then
            ReDim Preserve NameErrorRows(ErrorCount)
        Else
            ReDim NameErrorRows(0)
        End If
        Return ErrorCount

    End Function

    Private Sub ArrayPortionScrollbar_Scroll(sender As Object, e As ScrollEventArgs) Handles ArrayPortionScrollbar.Scroll

        If ArrayPortionScrollbar.Enabled Then
            ' The label shows the element size multiplied by the scroll position, for example 4 ×
            ' 10 gives "40". Trim removes the leading space that Str adds to non-negative numbers.
            SizeLab.Text = Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value))
            SistemaAspettoArrayPortionScrollBarESize()
        End If

    End Sub

    Private Sub NewName_Enter(sender As Object, e As EventArgs)

        ' Refreshes the variable list using whatever text the name box holds on entry.
        Dim NomeCercato As String = NewName.Text
        AggiornaListaVariabili(NomeCercato, False)

    End Sub

    Private Sub ListsTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListsTabControl.SelectedIndexChanged

        ' Mono raises the event while the search mode's switch clears the pages (no page selected).
        If Not HasBeenScaled AndAlso ListsTabControl.SelectedTab IsNot Nothing Then
            Dim NomeCercato As String = NewName.Text
            AggiornaListaVariabili(NomeCercato, False)
        End If

    End Sub

    Private Sub CurrentTableGrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles CurrentTableGrid.CellEnter

        ' The add and delete handlers disable the grid while they change rows, so this refresh
        ' only runs for user navigation.
        If CurrentTableGrid.Enabled Then AggiornaUIDaDatabase(False)

    End Sub

    Private Sub CurrentTableGrid_Click(sender As Object, e As EventArgs) Handles CurrentTableGrid.Click

        If CurrentTableGrid.Enabled Then AggiornaUIDaDatabase(False)

    End Sub

    Private Sub Aggiungi_Click(sender As Object, e As EventArgs) Handles Aggiungi.Click

        Dim ErroriPresenti As Integer
        ' The grid stays hidden and disabled while the row is added, so its events do not refresh
        ' the UI on a half-updated table.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        CurrentTableGrid.Enabled = False
        CurrentTableGrid.Visible = False
        Dim IndiceSezione As Integer = DataModule.CurrentSectionIndex
        Dim IsCalibration, IsCalibrationTable As Boolean
        ' The five calibration table names set both calibration flags passed to CaricaRecord;
        ' every other table clears them.
        Select Case CurrentTable.TableName
            Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationTypes"
                IsCalibration = True
                IsCalibrationTable = True
            Case Else
                IsCalibration = False
                IsCalibrationTable = False
        End Select
        RowRugIndex = CaricaRecord(CurrentTable, "", "", "", "", "", 1, 1, "", "", IndiceSezione, 0.0, "", 0, 1, False, 0, True, "", IsCalibration, IsCalibrationTable, False, False)
        ' Commits the new row so the table holds no pending Added state.
        CurrentTable.AcceptChanges()
        SetChangedflag(True)
        ' The two colour-state arrays hold one byte per table row. They are rebuilt after every add or
        ' delete so their length matches the row count.
        ReDim PreviousErrorArrayRowColored(CurrentTable.Rows.Count - 1)
        ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)
        CurrentTableGrid.Visible = True
        CurrentTableGrid.Enabled = True
        CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)
        AggiornaColoriRighe()
        ' Selects the last grid row in the first visible column, which is where the code expects
        ' the added row to appear.
        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ModificaInterfacciaInBaseAPresenzaErrori(ErroriPresenti)
        AggiornaUIDaDatabase(False)
        NameSearchGroupVisibility()

    End Sub

    Private Sub EliminaSelezionati_Click(sender As Object, e As EventArgs) Handles EliminaSelezionati.Click

        ' Saves the current row index before deleting, or 0 if no cell is current, so a nearby row
        ' can be reselected afterwards.
        Dim RigaCorrente As Integer = If(CurrentTableGrid.CurrentCell Is Nothing, 0, CurrentTableGrid.CurrentCell.RowIndex)
        Dim ErroriPresenti As Integer

        ' With no selected rows, message 14 is shown and nothing is deleted.
        If CurrentTableGrid.SelectedRows.Count = 0 Then
            Dim ParametriVuoti() As String = {""}
            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 14, ParametriVuoti)
        Else
            Dim Parametri() As String = {""}
            Dim RigheDaEliminare As New List(Of DataGridViewRow)
            Dim NomiProtetti As New List(Of String)
            For Each Riga As DataGridViewRow In CurrentTableGrid.SelectedRows
                Dim NomeSimbolo As String = CStr(Riga.Cells("FactoryName").Value)
                ' Rows for which VerificaSeRecordEModificabile returns True are kept and reported
                ' by name; only the others are queued for deletion.
                If Not CalibrationValueProxy.VerificaSeRecordEModificabile(NomeSimbolo) Then
                    RigheDaEliminare.Add(Riga)
                Else
                    NomiProtetti.Add(NomeSimbolo)
                End If
            Next
            If NomiProtetti.Count > 0 Then
                Parametri = New String() {}
                ReDim Parametri(0)
                ' All protected names go into one comma-separated parameter for message 94.
                Parametri(0) = Join(NomiProtetti.ToArray(), ", ")
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 94, Parametri)
            End If
            ' If every selected row was protected, message 95 is shown and the handler returns
            ' without asking for confirmation.
            If RigheDaEliminare.Count = 0 Then
                Parametri = New String() {}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 95, Parametri)
                Exit Sub
            End If
            ReDim Parametri(0)
            Parametri(0) = CStr(RigheDaEliminare.Count)
            ' Asks for confirmation, passing the number of rows to delete, with No as the default
            ' button.
            If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, Parametri) = MsgBoxResult.Yes Then
                CalneZa.MessageModule.WriteLog("eliminazione - inizio", True)
                Me.Refresh()
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                CurrentTableGrid.Enabled = False
                CurrentTableGrid.Visible = False
                UpdateProgressBar.Maximum = RigheDaEliminare.Count
                UpdateProgressBar.Value = 0
                UpdateProgressBar.Visible = True
                Me.Refresh()
                If CurrentTable.Columns.Contains("TabAdr") Then
                    CalneZa.MessageModule.WriteLog("eliminazione - inizio eliminazione righe", False)
                    ' The bound DataRows are collected before any Delete call, because deleting a
                    ' row removes it from the grid's view and would shift the grid rows still
                    ' being read.
                    Dim RigheDati(RigheDaEliminare.Count - 1) As DataRow
                    Dim IndiceRiga As Integer = -1
                    For Each RigaGriglia As DataGridViewRow In RigheDaEliminare
                        IndiceRiga += 1
                        RigheDati(IndiceRiga) = CType(RigaGriglia.DataBoundItem, DataRowView).Row
                    Next
                    CalneZa.MessageModule.WriteLog("eliminazione - fine lista righe", False)
                    For i = 0 To UBound(RigheDati)
                        RigheDati(i).Delete()
                        UpdateProgressBar.Value = i + 1
                        UpdateProgressBar.Refresh()
                    Next
                    CalneZa.MessageModule.WriteLog("eliminazione - fine eliminazione righe", False)
                    CurrentTable.AcceptChanges()
                    CalneZa.MessageModule.WriteLog("eliminazione - acceptchanges finito", False)
                    For i = 0 To CurrentTableGrid.Rows.Count - 1
                        ' After the commit, TabAdr is renumbered to match each row's grid
                        ' position, writing only cells that differ. For example, deleting the row
                        ' with TabAdr 1 from 0,1,2,3 leaves 0,2,3, which becomes 0,1,2.
                        If Not CInt(CurrentTableGrid.Rows(i).Cells("TabAdr").Value) = i Then
                            CurrentTableGrid.Rows(i).Cells("TabAdr").Value = i
                        End If
                    Next
                    CalneZa.MessageModule.WriteLog("eliminazione - rinumerazione tabadr terminata", False)
                    SetChangedflag(True)
                Else
                    CalneZa.MessageModule.WriteLog("eliminazione - inizio eliminazione righe", False)
                    ' Same collect-then-delete order as the TabAdr branch, but with no progress
                    ' updates and no renumbering.
                    Dim RigheDati(RigheDaEliminare.Count - 1) As DataRow
                    Dim IndiceRiga As Integer = -1
                    For Each RigaGriglia As DataGridViewRow In RigheDaEliminare
                        IndiceRiga += 1
                        RigheDati(IndiceRiga) = CType(RigaGriglia.DataBoundItem, DataRowView).Row
                    Next
                    CalneZa.MessageModule.WriteLog("eliminazione - fine lista righe", False)
                    For i = 0 To UBound(RigheDati)
                        RigheDati(i).Delete()
                    Next
                    CalneZa.MessageModule.WriteLog("eliminazione - fine eliminazione righe", False)
                    CurrentTable.AcceptChanges()
                    SetChangedflag(True)
                End If
                CalneZa.MessageModule.WriteLog("eliminazione - righe dtb  " & Str(CurrentTable.Rows.Count), False)
                CalneZa.MessageModule.WriteLog("eliminazione - righe grid " & Str(CurrentTableGrid.Rows.Count), False)
                ' Resized to the new row count, as after an add, before the rows are recoloured.
                ReDim PreviousErrorArrayRowColored(CurrentTable.Rows.Count - 1)
                ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)
                UpdateProgressBar.Visible = False
                CurrentTableGrid.Enabled = True
                CurrentTableGrid.Visible = True
                CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)
                AggiornaColoriRighe()
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        End If
        CalneZa.MessageModule.WriteLog("eliminazione - fine modifica", False)
        CurrentTableGrid.Refresh()
        ModificaInterfacciaInBaseAPresenzaErrori(ErroriPresenti)
        ' Reselects the saved row index if it still exists, otherwise the last row. For example,
        ' with ten rows, row 9 current and three rows deleted, row 6 is selected. An empty grid
        ' gets no selection.
        If RigaCorrente < CurrentTableGrid.Rows.Count Then
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(RigaCorrente).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        Else
            If CurrentTableGrid.Rows.Count > 0 Then
                CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            End If
        End If
        AggiornaUIDaDatabase(False)
        NameSearchGroupVisibility()
        CalneZa.MessageModule.WriteLog("eliminazione - fine operazioni conclusive", False)

    End Sub

End Class
End Namespace
