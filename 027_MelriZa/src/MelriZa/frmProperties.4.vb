' Wires the property-page grids of the form to shared event handlers and keeps those pages sized
' and torn down. Each handler first checks _isLoaded, and some also check WaitPlease,
' FormController.IsLocked and InUse, so grid events fired while pages are rebuilt or hidden rows
' are touched do nothing. Clicks, Enter and cell entry go to AzioneSuCellaGriglia_Valore and
' AzioneSuPulsanteGriglia_Comando. Leaving, ending an edit or validating a cell runs validazione
' and then Aggiorna_ControdaModificare_Da_Interfaccia_Properties. EliminaContenitoriProperty sets
' _isLoaded around the removal of every grid and tab so these handlers stay silent meanwhile.
Imports System.IO.Ports
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports CalneZa
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports TalvaLor.BaseClass_VB
Imports App.DeviceStatus
Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Grid of the "Pot" tab; RisistemaColonne resizes it and EliminaContenitoriProperty removes it
    ''' with the other grids.
    ''' </summary>
    Private _potGrid As DBDataGridView

    ''' <summary>
    ''' Handlers are added without any removal, so calling this twice on the same grid makes each
    ''' event run its handler twice.
    ''' </summary>
    Public Sub AddPropertyPageHandlers(ByVal LocalGrid As DBDataGridView)
        ' Only rows present at call time get the taller minimum height; for a font 15 pixels high
        ' each row is at least 15 × 1.4 = 21 pixels.
        For k As Integer = 0 To LocalGrid.RowCount - 1
            LocalGrid.Rows(k).MinimumHeight = LocalGrid.Font.GetHeight * 1.4
        Next
        AddHandler LocalGrid.CellClick, AddressOf OnGridCellClick
        AddHandler LocalGrid.CellEnter, AddressOf OnGridCellEnter
        AddHandler LocalGrid.KeyDown, AddressOf OnGridKeyDown
        AddHandler LocalGrid.CellLeave, AddressOf OnGridCellLeave
        AddHandler LocalGrid.CellValidating, AddressOf OnGridCellValidating

        AddHandler LocalGrid.CellEndEdit, AddressOf OnGridCellEndEdit
        AddHandler LocalGrid.CurrentCellDirtyStateChanged, AddressOf OnGridDirtyStateChanged

    End Sub

    Private Sub OnGridCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' While _isLoaded is True, as during EliminaContenitoriProperty, grid events are ignored.
        If _isLoaded Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), e.RowIndex) Then Exit Sub
        ' A click performs the row's command action.
        AzioneSuPulsanteGriglia_Comando(CType(sender, DBDataGridView), e.RowIndex, e.ColumnIndex)
    End Sub
    Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If _isLoaded Then Exit Sub
        ' The grid may have no current row, so the InUse check below could not read its index.
        If CType(sender, DBDataGridView).CurrentRow Is Nothing Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), CType(sender, DBDataGridView).CurrentRow.Index) Then Exit Sub

        ' Enter performs both the value action and the command action on the current cell,
        ' covering with one key what entering and clicking the cell do separately.
        If e.KeyCode = Keys.Enter Then
            AzioneSuCellaGriglia_Valore(CType(sender, DBDataGridView), CType(sender, DBDataGridView).CurrentRow.Index, CType(sender, DBDataGridView).CurrentCell.ColumnIndex)
            AzioneSuPulsanteGriglia_Comando(CType(sender, DBDataGridView), CType(sender, DBDataGridView).CurrentRow.Index, CType(sender, DBDataGridView).CurrentCell.ColumnIndex)
        End If

    End Sub

    Private Sub OnGridCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If _isLoaded Then Exit Sub
        ' The existing note at the leave handler explains IsLocked; cell entry skips the value
        ' action for the same reason.
        If PropertiesPanel.FormController.IsLocked Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), e.RowIndex) Then Exit Sub
        ' Entering a cell with the mouse or arrows performs only the value action, not the
        ' command.
        AzioneSuCellaGriglia_Valore(CType(sender, DBDataGridView), e.RowIndex, e.ColumnIndex)
    End Sub

    Private Sub OnGridCellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If _isLoaded Then Exit Sub
        ' While WaitPlease is set, leaving a cell does not validate, but ending an edit
        ' (OnGridCellEndEdit) still does; nor while the pages are being filled (IsLocked), when a
        ' combo cell's first read under Mono can move the current cell.
        If WaitPlease Then Exit Sub
        If PropertiesPanel.FormController.IsLocked Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), e.RowIndex) Then Exit Sub

        ' Validation and update run only when the active window's item controller has at least one
        ' selected item. The count uses ActiveControl.windowindex, while the calls below use
        ' CalibrationTools.GetActiveWindowIndex.
        If MelriZaCommonModule.ItemControllers(CInt(PropertiesPanel.FormController.ActiveControl.windowindex)).CountSelected() > 0 Then
            Dim Ok As Boolean
            ' The result in Ok is not read, so a failed check here does not keep focus in the
            ' cell.
            validazione(CalibrationTools.GetActiveWindowIndex(), Ok)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
        End If
    End Sub
    Private Sub OnGridCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If _isLoaded Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), e.RowIndex) Then Exit Sub
        ' Same check and steps as leaving a cell, but without the WaitPlease and IsLocked checks,
        ' so a committed edit is always validated.
        If MelriZaCommonModule.ItemControllers(CInt(PropertiesPanel.FormController.ActiveControl.windowindex)).CountSelected() > 0 Then
            Dim Ok As Boolean
            validazione(CalibrationTools.GetActiveWindowIndex(), Ok)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
        End If
    End Sub
    Private Sub OnGridCellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        If _isLoaded Then Exit Sub
        If WaitPlease Then Exit Sub
        If Not InUse(CType(sender, DBDataGridView), e.RowIndex) Then Exit Sub
        If MelriZaCommonModule.ItemControllers(CInt(PropertiesPanel.FormController.ActiveControl.windowindex)).CountSelected() > 0 Then
            ' e.Cancel is passed where the other handlers pass the local Ok flag. If validazione
            ' sets it to True, the grid cancels the cell change and keeps the cell in edit.
            validazione(CalibrationTools.GetActiveWindowIndex(), e.Cancel)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
        End If
    End Sub
    Private Sub OnGridDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If _isLoaded Then Exit Sub
        ' Tracks whether the current cell holds an edit not yet committed.
        If CType(sender, DBDataGridView).IsCurrentCellDirty Then
            _isCellDirty = True
        Else
            _isCellDirty = False
        End If

        ' apply_command is disabled while such an edit is pending and enabled again once the cell
        ' is no longer dirty.
        apply_command.Enabled = Not (_isCellDirty)

    End Sub

    ''' <summary>
    ''' Ridimensiona tutte le colonne secondo un paramentro
    ''' </summary>
    Public Sub RisistemaColonne()
        ' A negative index means there is no active window, so nothing is resized.
        If CalibrationTools.GetActiveWindowIndex() < 0 Then Exit Sub
        Try
            If Prop.SelectedIndex >= 0 And Prop.SelectedIndex < Prop.TabPages.Count Then
                Dim campo As String = Prop.TabPages.Item(Prop.SelectedIndex).Name
                ' The grid is chosen by the selected tab's Name; for example, tab "Pot" resizes
                ' only _potGrid. Unknown names and grids not yet created are skipped.
                Select Case campo
                    Case "MainSettings"
                        If _mainGrid IsNot Nothing Then
                            _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Scaling"
                        If _scalingGrid IsNot Nothing Then
                            _scalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _scalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Look"
                        If _appearanceGrid IsNot Nothing Then
                            _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Led"
                        If _ledGrid IsNot Nothing Then
                            _ledGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _ledGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Gauge"
                        If _limitsGrid IsNot Nothing Then
                            _limitsGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _limitsGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Pot"
                        If _potGrid IsNot Nothing Then
                            _potGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _potGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Command"
                        If _commandGrid IsNot Nothing Then
                            _commandGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _commandGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "CustomSliderSettingsP"
                        If _sliderGrid IsNot Nothing Then
                            _sliderGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _sliderGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case Else

                End Select
            End If
        Catch ex As Exception
            ' Any exception from sizing is only printed, so the form keeps running.
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Elimina degli eventuali contenitori di proprietà già in uso
    ''' </summary>
    Public Sub EliminaContenitoriProperty()
        ' Setting _isLoaded first mutes every grid handler while controls and tabs are removed.
        _isLoaded = True

        ' The current WaitPlease value is saved and restored, so a caller that already had it set
        ' keeps it set afterwards.
        Dim savewaitplease As Boolean = WaitPlease
        WaitPlease = True
        Me.Controls.Remove(_mainGrid)
        Me.Controls.Remove(_scalingGrid)
        Me.Controls.Remove(_appearanceGrid)
        Me.Controls.Remove(_ledGrid)
        Me.Controls.Remove(_limitsGrid)
        Me.Controls.Remove(_potGrid)
        Me.Controls.Remove(_commandGrid)
        Me.Controls.Remove(_sliderGrid)
        If Prop.TabPages.Count > 0 Then
            ' Tabs are removed from the last to the first so each RemoveAt index stays valid; with
            ' 3 tabs it removes index 2, then 1, then 0.
            For i As Integer = Prop.TabPages.Count To 1 Step -1
                ' Rimuovi la tab corrente
                Prop.TabPages.RemoveAt(i - 1)
            Next
        End If
        WaitPlease = savewaitplease
        _isLoaded = False
    End Sub

    ''' <summary>
    ''' Verifica se la riga selezionata è abilita.
    ''' </summary>
    Public Function InUse(dg As DBDataGridView, rindex As Integer) As Boolean
        ' Header cells report index -1 and are never treated as in use.
        If rindex < 0 Then
            Return False
        End If
        If dg.Rows.Count = 0 Then
            Return False
        End If
        ' Hidden rows count as not in use, so their events are ignored.
        If Not dg.Rows.Item(rindex).Visible Then
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
