' Handles the end of a drag of selected controls onto this window, the right-click context menu,
' and a drop-down of measurement file names used on this window. State is shared through
' AppContext.AppState.MyScadaPagesStatus(WindowIndex), the global ControlCollection and
' Common.WindowManager, whose EditOperation and ActiveWindowIndex choose the drop behaviour.
' OnDisplayModeChanged leads to RefreshContextMenu and then ShowContextMenu. FillFileNameMenu tags
' each item it creates so that OnRecentFileClicked can pass the name to SelectByFileName.
Imports TalvaLor, DorroLio
Imports CalneZa
Imports MelriZa.DisplayFormStateClass

Namespace DeviceWindows

	Partial Friend Class CalibrationLayout

        Public Sub ApplySelection(ByVal b As System.Windows.Forms.Form, ByVal e As Integer, ByVal i As Integer)
            Dim j As Integer
            Dim k As Integer
            Dim s As Byte
            Dim y() As String

            ' A frozen window ignores the drop entirely, and the dragging state is left untouched.
            If AppContext.AppState.MyScadaPagesStatus(WindowIndex).Frozen Then Exit Sub

            ' The compatibility check runs only when dropping from another (active) window, and
            ' only for edit operations 1 and 2; a failure shows message 197 with no arguments and
            ' aborts before any state changes.
            If Not (WindowIndex = Common.WindowManager.ActiveWindowIndex) Then
                s = Common.WindowManager.EditOperation
                Select Case s
                    Case 1, 2
                        If Not AllSelectedCompatible() Then
                            y = New String() {}
                            MessageServices.MessageBoxService.ShowMessage( _
                                    AppContext2.AppContext.MessageCaption, _
                                    AppContext2.AppContext.MessageButtons, _
                                    AppContext2.AppContext.MessageDefaultButton, _
                                    AppContext.AppState.AutoHideMessage, _
                                    MsgBoxStyle.Exclamation, _
                                    197, _
                                    y)
                            Exit Sub
                        End If
                End Select
            End If

            SetTopMarkerVisible(False)

            ' From here the drop is accepted, so the drag flag and mouse mode are reset before the
            ' target coordinates are computed.
            Common.WindowManager.IsDragging = False
            AppContext2.AppContext.SetMouseMode()
            ' The drop point is converted to logical coordinates; j and k are the position handed
            ' to the move or copy.
            j = Common.WindowManager.ToLogicalX(e + 0)
            k = Common.WindowManager.ToLogicalY(i + 0)
            Select Case Common.WindowManager.EditOperation

                ' Operation 1 enables editing if needed, then moves the controls within the same
                ' window. From another window it copies them here and removes them from the
                ' source, giving a cross-window move.
                Case 1
                    If Not (AppContext.AppState.MyScadaPagesStatus(WindowIndex).Modifica_Abilitata) Then
                        ToggleEditMode()
                    End If
                    If WindowIndex = Common.WindowManager.ActiveWindowIndex Then
                        MoveSelectedControls(j, k, False)
                    Else
                        Dim control As CtrlWinClass
                        Dim RecordSel() As String = {}
                        ' RecordSel receives the keys of the new copies. Each key flags only the
                        ' first control with that key, and an empty array gives UBound -1, so the
                        ' loop does nothing.
                        CopySelectedControls(j, k, RecordSel)
                        AppContext.AppState.WindowCollection(Common.WindowManager.ActiveWindowIndex).RemoveSelectedControls()
                        Dim g As Integer
                        For g = 0 To UBound(RecordSel)
                            For Each control In AppContext.AppState.ControlCollection
                                If control.MyKeyInCollection = RecordSel(g) Then
                                    control.Selected = True
                                    Exit For
                                End If
                            Next
                        Next
                        RebuildSelection(3, False)
                        ' The source window lost controls, so its data is marked modified before
                        ' this window is redrawn.
                        AppContext.AppState.MyScadaPagesStatus(Common.WindowManager.ActiveWindowIndex).StatoDatiModificati = True
                        Common.WindowManager.RefreshWindow(WindowIndex)
                    End If
                ' Operation 2 always copies, even within one window. The source keeps its
                ' controls, and only its selection is cleared.
                Case 2
                    If Not (AppContext.AppState.MyScadaPagesStatus(WindowIndex).Modifica_Abilitata) Then
                        ToggleEditMode()
                    End If

                    Dim k2 As CtrlWinClass
                    Dim RecordSel() As String = {}
                    CopySelectedControls(j, k, RecordSel)
                    AppContext.AppState.WindowCollection(Common.WindowManager.ActiveWindowIndex).ClearSelection()
                    Dim s1 As Integer
                    For s1 = 0 To UBound(RecordSel)
                        For Each k2 In AppContext.AppState.ControlCollection
                            If k2.MyKeyInCollection = RecordSel(s1) Then
                                k2.Selected = True
                                Exit For
                            End If
                        Next
                    Next
                    ' The selected window and this window's pending updates are reset before the
                    ' selection is rebuilt with the newly flagged copies.
                    FormManagement.FormManager.SelectedWindow = Nothing
                    PendingUpdates.Clear()
                    RebuildSelection(3, False)
                    ' When the source is another window, the same reset and rebuild are applied to
                    ' it, and this window is refreshed.
                    If Not (WindowIndex = Common.WindowManager.ActiveWindowIndex) Then
                        FormManagement.FormManager.SelectedWindow = Nothing
                        AppContext.AppState.WindowCollection(Common.WindowManager.ActiveWindowIndex).PendingUpdates.Clear()
                        AppContext.AppState.WindowCollection(Common.WindowManager.ActiveWindowIndex).RebuildSelection(3, False)
                        Common.WindowManager.RefreshWindow(WindowIndex)
                    End If
            End Select
            ' This runs for every operation value that got past the checks, including values
            ' matched by no case.
            Common.WindowManager.UpdateMenuState()

        End Sub

        Public Sub OnDisplayModeChanged(ByVal b As Object, ByVal e As Integer, ByVal i As Integer)
            ' The menu opens only when the window is editable, no drag is in progress, the menu
            ' system is idle, and the page is in display or calibration submode.
            If Not _isReadOnly And Not Common.WindowManager.IsDragging And Not Common.WindowManager.IsMenuBusy _
            Then
                Select Case AppContext.AppState.MyScadaPagesStatus(WindowIndex).Sottomodalita_comunicazione
                    Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' The menu is rebuilt before being shown so its items reflect the current
                        ' state.
                        RefreshContextMenu()
                        ShowContextMenu(e, i)
                End Select
            End If
        End Sub

        Public Sub OnRecentFileClicked(ByVal b As Object, ByVal e As EventArgs)
            Dim k As String
            Dim pippo As ToolStripMenuItem

            ' Late-bound conversion of the sender; the Tag holds the name stored by
            ' FillFileNameMenu.
            pippo = b

            k = pippo.Tag

            Call SelectByFileName(k)
        End Sub

        Public Sub FillFileNameMenu(ByVal b As System.Windows.Forms.ToolStripMenuItem)
            Dim e As CtrlWinClass
            Dim i() As LabelIndexPair
            Dim j As Integer
            Dim k, s As Integer
            Dim s1 As String
            Dim elem As LabelIndexPair

            ' Old items are cleared on every call, so each new item carries exactly one Click
            ' handler.
            b.DropDownItems.Clear()

            ' This starts from a zero-length array so that Length can be tested before the first
            ' append.
            ReDim i(-1)
            For Each e In AppContext.AppState.ControlCollection
                If e.windowindex = WindowIndex Then
                    If Not (e.tipo = 1) Then
                        If (e.DbMisCompleto_get <> "") Then
                            ' Names are compared in upper case without folder or extension. For
                            ' example, "C:\x\Flow.db", "flow.csv" and "Temp.db" give "FLOW [2]"
                            ' and "TEMP [1]".
                            s1 = UCase(System.IO.Path.GetFileNameWithoutExtension(e.DbMisCompleto_get))
                            If i.Length > 0 Then
                                ' cerca prima se c'è già una voce corrispondente alla misura corrente
                                j = -1
                                ' A linear search finds an existing entry; a new name appends one
                                ' element, keeping first-seen order.
                                For s = 0 To i.Length - 1
                                    If i(s).FileName = s1 Then
                                        j = s
                                        Exit For
                                    End If
                                Next
                                If j = -1 Then
                                    elem.FileName = s1
                                    elem.UseCount = 1
                                    ReDim Preserve i(i.Length)
                                    i(i.Length - 1) = elem
                                Else
                                    i(j).UseCount += 1
                                End If
                            Else
                                elem.FileName = s1
                                elem.UseCount = 1
                                ReDim Preserve i(i.Length)
                                i(i.Length - 1) = elem
                            End If
                        End If
                    End If
                End If
            Next

            For k = 0 To i.Length - 1
                b.DropDownItems.Add(i(k).FileName & " [" & i(k).UseCount & "]")
                ' The tag stores the bare name without the count, which is what SelectByFileName
                ' receives.
                b.DropDownItems.Item(b.DropDownItems.Count - 1).Tag = i(k).FileName
                AddHandler b.DropDownItems.Item(b.DropDownItems.Count - 1).Click, AddressOf OnRecentFileClicked
            Next
        End Sub

        Public Sub ShowContextMenu(ByVal b As Integer, ByVal e As Integer)
            ' Both coordinate arguments are ignored; the menu opens at the current cursor position
            ' unless the window is read-only or EditFreedomFlag is set.
            If _isReadOnly Then Exit Sub
            If AppContext.AppState.MyScadaPagesStatus(WindowIndex).EditFreedomFlag Then Exit Sub
            Screen.ContextMS.Show(System.Windows.Forms.Cursor.Position)
        End Sub

        Public Sub UpdateUndoRedoItems()
            ' An empty menu is skipped, so the lookups by item name below never run against
            ' missing items.
            Select Case Screen.ContextMS.Items.Count
                Case 0
                Case Else
                    Select Case AppContext.AppState.MyScadaPagesStatus(WindowIndex).Sottomodalita_comunicazione
                        Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE_VISUALIZZAZIONE, DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                            ' With editing on, undo is enabled only when OperationIndex > 0, and
                            ' redo only when it is below OperationCounter. For example, index 2 of
                            ' 5 enables both, and 5 of 5 enables only undo. An index above the
                            ' counter leaves redo unchanged.
                            If AppContext.AppState.MyScadaPagesStatus(WindowIndex).Modifica_Abilitata Then
                                If AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationIndex = 0 Then
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Enabled = False
                                End If
                                If AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationIndex < AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationCounter Then
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Enabled = True
                                End If
                                If AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationIndex = AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationCounter Then
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Enabled = False
                                End If
                                If AppContext.AppState.MyScadaPagesStatus(WindowIndex).OperationIndex > 0 Then
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Enabled = True
                                End If
                            Else
                                ' Without editing, both items stay visible but disabled.
                                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Enabled = False
                                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Enabled = False
                            End If
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Visible = True
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Visible = True
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
                            Exit Select
                        ' Plain calibration submode hides undo, redo and their separator; any
                        ' other submode leaves them untouched.
                        Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Visible = False
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Visible = False
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False

                    End Select
            End Select
        End Sub

        Public Sub RefreshContextMenu()
            ' Build comes first so the update applies to the freshly created items.
            BuildContextMenu()
            UpdateContextMenu()
        End Sub

    End Class

End Namespace
