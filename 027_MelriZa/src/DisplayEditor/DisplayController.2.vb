' Handles mouse and context-menu work on a display editor canvas. While the shared
' CalibrationTools session is locked and the form is not in calibration submode, mouse moves over
' the front picture call MoveMarker, and a left click calls ShowPopupAt. ShowPopupAt snaps the
' point to a grid and moves or pastes the selected controls there, either within this form or from
' the form whose index is CalibrationTools.Offset. Right-click requests go through
' RaisePopupRequest, which rebuilds the menu with ResetPopupState and then shows it. The other
' members build a file-count menu from ControlCache and set the undo/redo items from the form
' state's OperationIndex and OperationCounter.
Imports System.Windows.Forms
Imports MelriZaCommon
Imports System.Math
Imports TalvaLor
Imports MelriZa
Imports App.DeviceStatus
Imports CalneZa.MessageModule
Namespace DisplayEditor
Partial Friend Class DisplayController
#Region "Screen"
    ''' <summary>
    ''' Only the left button acts. e.X and e.Y are relative to FrontPictureBox, so its Left and Top
    ''' are added to get coordinates in its parent.
    ''' </summary>
    Private Sub PictureMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If CalibrationTools.IsLocked And MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then ShowPopupAt(AppContext.AppContext.MainForm, FrontPictureBox.Left + e.X, FrontPictureBox.Top + e.Y)
        End If
    End Sub
    Private Sub PictureMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' This controller's own lock stops marker tracking here, but PictureMouseDown does not
        ' check it.
        If IsLocked = True Then Exit Sub
        If CalibrationTools.IsLocked And MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            MoveMarker(FrontPictureBox.Left + e.X, FrontPictureBox.Top + e.Y)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing on a frozen form. When the source form (Offset) differs from this one and
    ''' FlagBits is 1 or 2, every selected item must pass AllSelectedCompatible, or message 197 is
    ''' shown and nothing changes.
    ''' </summary>
    Public Sub ShowPopupAt(ByVal owner As Form, ByVal x As Integer, ByVal y As Integer)
        If MelriZaCommonModule.FormStates(FormIndex).Frozen = True Then Exit Sub
        Dim snappedX As Integer
        Dim snappedY As Integer
        ' Gestione del menu' con click destro
        If FormIndex <> CalibrationTools.Offset Then
            Select Case CalibrationTools.FlagBits
                Case 1, 2
                    If Not AllSelectedCompatible() Then
                        Dim messageArgs(-1) As String
                        MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.Exclamation, 197, messageArgs)
                        Exit Sub
                    End If
            End Select
        End If
        ' The front picture is hidden and the shared lock is released before placing, so later
        ' mouse moves no longer reach MoveMarker.
        SetFrontPictureVisible(False)
        CalibrationTools.IsLocked = False
        AppContext.AppContext.ResetInteraction()
        snappedX = CalibrationTools.SnapToNearestEightMultiple(x + 0)
        snappedY = CalibrationTools.SnapToNearestEightValue(y + 0)
        Select Case CalibrationTools.FlagBits
            ' FlagBits 1 acts as a move. Within the same form the items are moved. Across forms
            ' they are pasted here and removed from the source, which gives a cut and paste. Edit
            ' mode is switched on first if it is off.
            Case 1
                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = False Then ToggleEditMode()
                If FormIndex = CalibrationTools.Offset Then
                    MoveSelectedItems(snappedX, snappedY, False)
                Else
                    ' The array is declared with upper bound -1, so the key loop runs zero times
                    ' when no keys come back.
                    Dim pastedKeys(-1) As String
                    PasteSelectedControls(snappedX, snappedY, pastedKeys)
                    MelriZaCommonModule.ItemControllers(CalibrationTools.Offset).RemoveSelectedControls()
                    For keyIndex As Integer = 0 To UBound(pastedKeys)
                        ' Each pasted key selects the first control in this form's cache with that
                        ' key. Exit For ends the inner scan at the match.
                        For Each ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
                            If ctrl.MyKeyInCollection = pastedKeys(keyIndex) Then ctrl.Selected = True : Exit For
                        Next
                    Next
                    RefreshSelection(3, False)
                    ' The source form is flagged as modified because its controls were removed.
                    MelriZaCommonModule.ItemControllers(CalibrationTools.Offset).Modified = True
                    CalibrationTools.ActivateWindowByIndex(FormIndex)
                End If
            ' FlagBits 2 acts as a copy. The items are pasted here and only deselected in the
            ' source, so the originals stay.
            Case 2
                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = False Then ToggleEditMode()
                Dim pastedKeys(-1) As String
                PasteSelectedControls(snappedX, snappedY, pastedKeys)
                MelriZaCommonModule.ItemControllers(CalibrationTools.Offset).DeselectAll()
                For keyIndex As Integer = 0 To UBound(pastedKeys)
                    For Each ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
                        If ctrl.MyKeyInCollection = pastedKeys(keyIndex) Then ctrl.Selected = True : Exit For
                    Next
                Next
                ' The active control and pending items are reset here. When the two forms differ,
                ' the same is done for the source form below.
                PropertiesPanel.FormController.ActiveControl = Nothing
                PendingItems.Clear()
                RefreshSelection(3, False)
                If FormIndex <> CalibrationTools.Offset Then
                    PropertiesPanel.FormController.ActiveControl = Nothing
                    MelriZaCommonModule.ItemControllers(CalibrationTools.Offset).PendingItems.Clear()
                    MelriZaCommonModule.ItemControllers(CalibrationTools.Offset).RefreshSelection(3, False)
                    CalibrationTools.ActivateWindowByIndex(FormIndex)
                End If
        End Select
        ' Runs for every FlagBits value, including values that match no Case.
        CalibrationTools.ResetLoadedWindows()
    End Sub
    ''' <summary>
    ''' Three locks block the menu: this controller's lock, the shared CalibrationTools lock and a
    ''' running session. The menu opens only in display or calibration submode.
    ''' </summary>
    Public Sub RaisePopupRequest(ByVal sender As System.Object, ByVal x As Integer, ByVal y As Integer)
        If IsLocked = True Then Exit Sub
        If CalibrationTools.IsLocked = True Then Exit Sub
        If CalibrationTools.IsRunning = True Then Exit Sub
        ' gestione click destro
        Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                 MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                ResetPopupState()
                ShowContextMenu(x, y)
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region
    Public Sub OnRecentItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Tag holds the upper-case file name without extension, as set by
        ' BuildRecentFilesMenu.
        Dim fileName As String = CStr(CType(sender, ToolStripMenuItem).Tag)
        SelectByFileName(fileName)
    End Sub
    ''' <summary>
    ''' Lists the distinct database file names used by this form's controls, with a use count, in
    ''' order of first appearance. Controls with tipo 1 or an empty name are skipped. For example,
    ''' "c:\a\Line1.mdb", "Line1.xyz" and "b.mdb" give "LINE1 [2]" and "B [1]".
    ''' </summary>
    Public Sub BuildRecentFilesMenu(ByVal menu As ToolStripMenuItem)
        menu.DropDownItems.Clear()
        Dim counts(-1) As FileCount
        For Each ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
            If ctrl.tipo = 1 Then Continue For
            If ctrl.DbMisCompleto_get() = "" Then Continue For
            Dim fileName As String = UCase(System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get()))
            ' Both branches append a new entry in the same way. The search only runs once the
            ' array has entries.
            If counts.Length > 0 Then
                Dim found As Integer = -1
                For index As Integer = 0 To counts.Length - 1
                    If counts(index).FileName = fileName Then
                        found = index
                        Exit For
                    End If
                Next
                If found = -1 Then
                    Dim entry As FileCount
                    ' ReDim Preserve with counts.Length as the new upper bound grows the array by
                    ' one slot, and the new last slot is then filled.
                    entry.FileName = fileName : entry.Occurrences = 1 : ReDim Preserve counts(counts.Length)
                    counts(counts.Length - 1) = entry
                Else
                    counts(found).Occurrences += 1
                End If
            Else
                Dim entry As FileCount
                entry.FileName = fileName : entry.Occurrences = 1 : ReDim Preserve counts(counts.Length)
                counts(counts.Length - 1) = entry
            End If
        Next
        ' If no file was found, lastIndex is -1, and the menu stays empty after the Clear above.
        Dim lastIndex As Integer = counts.Length - 1
        For i As Integer = 0 To lastIndex
            menu.DropDownItems.Add(counts(i).FileName & " [" & CStr(counts(i).Occurrences) & "]")
            ' The Tag and Click handler go on the item just added, which is the last one in
            ' DropDownItems.
            menu.DropDownItems(menu.DropDownItems.Count - 1).Tag = counts(i).FileName
            AddHandler menu.DropDownItems(menu.DropDownItems.Count - 1).Click, AddressOf OnRecentItemClick
        Next
    End Sub
    ''' <summary>
    ''' Does nothing while locked or while any writer is enabled. The menu opens at the current
    ''' screen cursor position, not at x and y.
    ''' </summary>
    Public Sub ShowContextMenu(ByVal x As Integer, ByVal y As Integer)
        If IsLocked = True Then Exit Sub ' disabilita i popup
        If HasEnabledWriters() = True Then Exit Sub
        ContentPanel.ContextMS.Show(Cursor.Position)
    End Sub
    Public Sub UpdateUndoRedoMenu()
        ' The item lookups by name below need the menu items to exist, so an empty menu is left
        ' alone.
        If ContentPanel.ContextMS.Items.Count = 0 Then Exit Sub
        Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                 DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CONFIGURAZIONE_STAZIONE
                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = True Then
                    If MelriZaCommonModule.FormStates(FormIndex).OperationIndex = 0 Then
                        'il primo elemento di operation table e` "empty"
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled() = False
                    End If
                    ' Example: with OperationIndex 2 and OperationCounter 5, both redo and undo
                    ' are enabled. With index 5 and counter 5, redo is disabled. If the index is
                    ' above the counter, neither redo branch runs and redo keeps its previous
                    ' state.
                    If MelriZaCommonModule.FormStates(FormIndex).OperationIndex < MelriZaCommonModule.FormStates(FormIndex).OperationCounter Then
                        'le azioni che possono ancora essere ripetute sono nella tabella di ripristino
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled() = True
                    End If
                    If MelriZaCommonModule.FormStates(FormIndex).OperationIndex = MelriZaCommonModule.FormStates(FormIndex).OperationCounter Then
                        'non ci sono azioni che possono ancora essere ripetute
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled() = False
                    End If
                    If MelriZaCommonModule.FormStates(FormIndex).OperationIndex > 0 Then
                        'le azioni che possono ancora essere annullate sono nella tabella di ripristino
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled() = True
                    End If
                Else
                    ' When editing is off, both actions are disabled but stay visible.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled() = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled() = False
                End If
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
            ' Calibration submode hides undo, redo and their separator. Any other submode leaves
            ' the items unchanged.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False
                Exit Sub
        End Select
    End Sub
    ''' <summary>
    ''' Builds the menu and then updates it. RaisePopupRequest calls this just before
    ''' ShowContextMenu.
    ''' </summary>
    Public Sub ResetPopupState()
        BuildContextMenu()
        UpdateContextMenu()
    End Sub
End Class
End Namespace
