' Handles keyboard input, activation, movement and resizing for one display editor window
' identified by FormIndex, and exposes the window's position and size whether or not a child form
' exists. A key press first passes a time-based debounce. It then goes through the editing
' shortcuts, the Tab, Escape, Delete and Enter handling, and either digit shortcuts or forwarding
' to an editor. Last, it reaches pointer movement and the main window's handler. Activation state
' in _isActive gates resize logging, while move and deactivate events call SyncChildBounds, which
' compares cached bounds to decide whether to relayout and rebuild the export workspace. The
' geometry accessors pick the native or metro child form by ActiveWindowProvider.IsMetroStyle and
' fall back to stored fields when there is no child form.
Imports B = TalvaLor
Imports C = CalneZa

Namespace DisplayEditor
    Partial Friend Class DisplayController

#Region "VARIABILI"

        ''' <summary>
        ''' Set by OnActivated and cleared by OnDeactivated; only OnHostResizedWhenActive reads it,
        ''' so that handler logs bounds only while this window is active.
        ''' </summary>
        Private _isActive As Boolean
        ''' <summary>
        ''' Tick count of the most recent key press, whether it was accepted or not; HandleKeyDown
        ''' compares the next press against this value plus _defaultDelay.
        ''' </summary>
        Private _lastKeyTick As Long
        ''' <summary>
        ''' Last child left seen by SyncChildBounds; with the next three fields it lets
        ''' SyncChildBounds skip all work when nothing has changed.
        ''' </summary>
        Private _cachedLeft As Integer 'Position_x
        Private _cachedTop As Integer 'Position_y
        ''' <summary>
        ''' Compared with ContentPanel.Width in SyncChildBounds; any mismatch counts as a size
        ''' change and can trigger a layout refresh.
        ''' </summary>
        Private _cachedWidth As Integer 'Size_x
        Private _cachedHeight As Integer 'Size_y
        ''' <summary>
        ''' Left edge used by GetChildLeft, SetChildLeft and GetChildRight when ChildForm is
        ''' Nothing.
        ''' </summary>
        Private _dragStartX2 As Integer 'Left
        ''' <summary>
        ''' Width stored and returned by the width accessors when there is no child form;
        ''' GetChildRight also adds it to the fallback left.
        ''' </summary>
        Private _fallbackWidth As Integer 'Width
        ''' <summary>
        ''' Height stored and returned by the height accessors when there is no child form;
        ''' GetChildBottom adds it to _dragStartY.
        ''' </summary>
        Private _fallbackHeight As Integer 'Height

#End Region

#Region "EVENTI"
        ''' <summary>
        ''' Dispatches a key press for this window. Whatever branch runs, MovePointerByKey and the
        ''' main window's handler receive the key at the end, unless the debounce rejects the press
        ''' first.
        ''' </summary>
        Public Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

            'Se scatta prima del timeout non faccio nulla
            Dim t As Long
            Dim t1 As Long
            t = Environment.TickCount
            ' The stamp is updated before the check, so every press restarts the waiting period,
            ' even a rejected one. With a delay of 200 ms, presses at 0, 150 and 300 ms are
            ' handled, dropped (150 < 200) and dropped (300 < 350).
            t1 = _lastKeyTick + _defaultDelay
            _lastKeyTick = t
            If t < t1 Then Exit Sub

            ' Undo, redo and the Ctrl+C action are honoured only while editing is enabled on this
            ' form; the same key still goes on through the Select below.
            If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then
                If e.KeyCode = Keys.Z AndAlso e.Control Then ReloadAndFocus()
                If e.KeyCode = Keys.Y AndAlso e.Control Then Redo()
                If e.KeyCode = Keys.C AndAlso e.Control Then BeginResizeSelection()
            End If

            Select Case e.KeyCode
                Case Keys.Tab : ChildForm_KeyTab()

                ' Escape works in priority order. A locked or running calibration is reset first.
                ' Otherwise open writers are disabled. Only when neither applies is this window
                ' requested for closing (ActiveWindowProvider.WindowToClose, which the main loop closes).
                Case Keys.Escape
                    If App.DeviceStatus.CalibrationTools.IsLocked Or App.DeviceStatus.CalibrationTools.IsRunning Then
                        App.DeviceStatus.CalibrationTools.ResetUpdateState()
                    ElseIf HasEnabledWriters() Then
                        DisableOtherEditors(Nothing, Nothing, False)
                    Else
                        ActiveWindowProvider.WindowToClose = FormIndex
                    End If

                Case Keys.Delete
                    ' Deletion needs editing enabled, no writer open and calibration neither
                    ' locked nor running; only then is the same command as the popup's delete item
                    ' issued.
                    If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then
                        If Not HasEnabledWriters() Then
                            If Not App.DeviceStatus.CalibrationTools.IsLocked And Not App.DeviceStatus.CalibrationTools.IsRunning Then
                                HandlePopupCommand("WINEDITOR_POPUP_DELETE")
                            End If
                        End If
                    End If

                Case Keys.Enter
                    ' Enter acts only when exactly one control is selected; the loop toggles that
                    ' control's command and stops.
                    If CountSelected() = 1 Then
                        For Each ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
                            If ctrl.Selected Then
                                ToggleCommand(ctrl)
                                Exit For
                            End If
                        Next
                    End If

                Case Else
                    ' With no writer open, digit keys act as command shortcuts. Each
                    ' command-enabled control whose shortcut index matches the pressed digit, from
                    ' the top row or the numeric pad, has its command toggled. There is no Exit
                    ' For, so several controls sharing an index all toggle on one press.
                    If Not HasEnabledWriters() Then
                        For Each ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
                            If ctrl.CommandEnabled Then
                                If ctrl.CommandShortCutIndex > 0 Then
                                    Dim ShortCutNum As Integer = CInt(ctrl.CommandShortCutIndex)
                                    ' Indexes above 9 pass the greater-than-zero test but no key
                                    ' can ever match them.
                                    If ShortCutNum >= 1 AndAlso ShortCutNum <= 9 Then
                                        Select Case e.KeyCode
                                            Case Keys.D1, Keys.NumPad1
                                                If ctrl.CommandShortCutIndex = 1 Then ToggleCommand(ctrl)

                                            Case Keys.D2, Keys.NumPad2
                                                If ctrl.CommandShortCutIndex = 2 Then ToggleCommand(ctrl)

                                            Case Keys.D3, Keys.NumPad3
                                                If ctrl.CommandShortCutIndex = 3 Then ToggleCommand(ctrl)

                                            Case Keys.D4, Keys.NumPad4
                                                If ctrl.CommandShortCutIndex = 4 Then ToggleCommand(ctrl)

                                            Case Keys.D5, Keys.NumPad5
                                                If ctrl.CommandShortCutIndex = 5 Then ToggleCommand(ctrl)

                                            Case Keys.D6, Keys.NumPad6
                                                If ctrl.CommandShortCutIndex = 6 Then ToggleCommand(ctrl)

                                            Case Keys.D7, Keys.NumPad7
                                                If ctrl.CommandShortCutIndex = 7 Then ToggleCommand(ctrl)

                                            Case Keys.D8, Keys.NumPad8
                                                If ctrl.CommandShortCutIndex = 8 Then ToggleCommand(ctrl)

                                            Case Keys.D9, Keys.NumPad9
                                                If ctrl.CommandShortCutIndex = 9 Then ToggleCommand(ctrl)

                                        End Select
                                    Else
                                    End If

                                End If
                            End If
                        Next
                    Else
                        'Richiamo la funzione che lo propaga al controllo
                        Try
                            ' While a writer is open, the key goes to the panel's active control
                            ' when its name starts with EditFreedom. If there is no active
                            ' control, the exception raised here is only logged.
                            Dim bh As Control = ContentPanel.ActiveControl
                            If bh.Name.StartsWith("EditFreedom") Then OnCaretKeyDown(bh, e)
                        Catch ex As Exception
                            C.CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try

                    End If
            End Select

            ' Runs after every branch, Escape included, so pointer movement and the main window's
            ' key handling see every key that passed the debounce.
            MovePointerByKey(CInt(e.KeyCode))

            MainWindow.MainWindowModule.HandleKeyDown(sender, e)

        End Sub
        ''' <summary>
        ''' No key has a case yet, so releasing a key does nothing.
        ''' </summary>
        Public Sub HandleKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

            Select Case e.KeyCode

            End Select
        End Sub

#Region " COMANDI TASTIERA "

        ''' <summary>
        ''' Moves the selection with Tab to the next control of type 6 in write order, or to the
        ''' previous one with Shift, wrapping at the ends. It does nothing until the form has fully
        ''' loaded, while Ctrl is held, or unless exactly one control is selected and that control
        ''' is of type 6.
        ''' </summary>
        Private Sub ChildForm_KeyTab()
            C.CommonModuleAC.SuperDebugPrint("ChildForm_KeyTab")
            If Not MelriZaCommonModule.FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
            If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
            ' Order numbers are renumbered first, so the OrdineScritturaPerLogStoreEChart values
            ' read below are current.
            App.DeviceStatus.CalibrationTools.RenumberControlsOrder(FormIndex)

            Dim xCount As Integer = 0
            Dim CtrlSelezionato As B.CtrlWinClass = Nothing
            Dim OrdineScritturaDiControlloSelezionato As Integer
            ' Counts the selected controls; when only one is selected, the last assignments hold
            ' that control and its write order.
            For Each Ctrl In MelriZaCommonModule.ControlCache(FormIndex).Values
                If Ctrl.Selected Then
                    CtrlSelezionato = Ctrl
                    xCount = xCount + 1
                    OrdineScritturaDiControlloSelezionato = CtrlSelezionato.OrdineScritturaPerLogStoreEChart

                End If
            Next
            If xCount = 1 Then
                'Eseguo il codice solo se è selezionato un singolo controllo

                'Faccio lo step 
                If CtrlSelezionato.tipo = 6 Then

                    Dim CtrlSelezionatoDaAbilitare As B.CtrlWinClass = Nothing
                    ' Maps write order to cache key for every updatable control of type 6, with
                    ' the SortedDictionary keeping orders ascending. Add throws on a repeated
                    ' order, so these orders must be distinct.
                    Dim ListaCtrlAbilitatiALogStore As New SortedDictionary(Of Integer, Integer)
                    Dim SortedList_AbilitatiALogStore As List(Of Integer)
                    For Each StrumentiLogAbilitatiALog As Integer In MelriZaCommonModule.ControlCache(FormIndex).Keys
                        Dim CtrlWinClass_TEMP As New B.CtrlWinClass
                        MelriZaCommonModule.ControlCache(FormIndex).TryGetValue(StrumentiLogAbilitatiALog, CtrlWinClass_TEMP)
                        If CtrlWinClass_TEMP.CtrlAggiornabile Then
                            If CtrlWinClass_TEMP.tipo = 6 Then
                                Call ListaCtrlAbilitatiALogStore.Add(CtrlWinClass_TEMP.OrdineScritturaPerLogStoreEChart, StrumentiLogAbilitatiALog)
                            End If
                        End If
                    Next
                    ' With fewer than two candidates there is nowhere to move, so the selection
                    ' stays as it is.
                    If ListaCtrlAbilitatiALogStore.Keys.Count < 2 Then Exit Sub
                    SortedList_AbilitatiALogStore = New List(Of Integer)(ListaCtrlAbilitatiALogStore.Keys)
                    ' Shift walks the sorted orders from highest to lowest and takes the entry
                    ' right after the current one, which is the next lower order. Example: with
                    ' orders 2, 5 and 9 and 5 selected, Shift picks 2 and plain Tab picks 9.
                    If My.Computer.Keyboard.ShiftKeyDown Then
                        Dim AbilitatoTrovato As Boolean = False
                        For o = ListaCtrlAbilitatiALogStore.Count To 1 Step -1
                            If AbilitatoTrovato Then
                                Dim index As Integer = SortedList_AbilitatiALogStore(o - 1)
                                Try
                                    Dim chiave As Integer
                                    ListaCtrlAbilitatiALogStore.TryGetValue(index, chiave)
                                    MelriZaCommonModule.ControlCache(FormIndex).TryGetValue(chiave, CtrlSelezionatoDaAbilitare)
                                Catch ex As Exception
                                    C.CommonModuleAC.SuperDebugPrint(ex.Message)
                                    CtrlSelezionatoDaAbilitare = Nothing
                                End Try
                                Exit For
                            End If
                            If SortedList_AbilitatiALogStore(o - 1) = OrdineScritturaDiControlloSelezionato Then AbilitatoTrovato = True
                        Next

                        ' No lower order followed the current one, either because it was the
                        ' lowest or because it is not among the candidates. The search then wraps
                        ' to the highest order that differs from the current one; with orders 2, 5
                        ' and 9 and 2 selected, this gives 9.
                        If CtrlSelezionatoDaAbilitare Is Nothing Then
                            For o = ListaCtrlAbilitatiALogStore.Count To 1 Step -1
                                Dim index As Integer = SortedList_AbilitatiALogStore(o - 1)
                                If index <> OrdineScritturaDiControlloSelezionato Then
                                    Try
                                        Dim chiave As Integer
                                        ListaCtrlAbilitatiALogStore.TryGetValue(index, chiave)
                                        MelriZaCommonModule.ControlCache(FormIndex).TryGetValue(chiave, CtrlSelezionatoDaAbilitare)
                                    Catch ex As Exception
                                        C.CommonModuleAC.SuperDebugPrint(ex.Message)
                                        CtrlSelezionatoDaAbilitare = Nothing
                                    End Try
                                    Exit For
                                End If
                            Next
                        End If

                    Else
                        Dim AbilitatoTrovato As Boolean = False
                        ' Plain Tab walks upward and takes the order right after the current one.
                        For o = 1 To ListaCtrlAbilitatiALogStore.Count
                            If AbilitatoTrovato Then
                                Dim index As Integer = SortedList_AbilitatiALogStore(o - 1)
                                Try
                                    Dim chiave As Integer
                                    ListaCtrlAbilitatiALogStore.TryGetValue(index, chiave)
                                    MelriZaCommonModule.ControlCache(FormIndex).TryGetValue(chiave, CtrlSelezionatoDaAbilitare)
                                Catch ex As Exception
                                    C.CommonModuleAC.SuperDebugPrint(ex.Message)
                                    CtrlSelezionatoDaAbilitare = Nothing
                                End Try
                                Exit For
                            End If
                            If SortedList_AbilitatiALogStore(o - 1) = OrdineScritturaDiControlloSelezionato Then AbilitatoTrovato = True
                        Next
                        ' When the current order is the highest or absent, no successor was found,
                        ' and the search wraps to the lowest order that differs from it; with
                        ' orders 2, 5 and 9 and 9 selected, this gives 2.
                        If CtrlSelezionatoDaAbilitare Is Nothing Then
                            'Ricominciamo dal primo
                            For o = 1 To ListaCtrlAbilitatiALogStore.Count

                                Dim index As Integer = SortedList_AbilitatiALogStore(o - 1)
                                If index <> OrdineScritturaDiControlloSelezionato Then
                                    Try
                                        Dim chiave As Integer
                                        ListaCtrlAbilitatiALogStore.TryGetValue(index, chiave)
                                        MelriZaCommonModule.ControlCache(FormIndex).TryGetValue(chiave, CtrlSelezionatoDaAbilitare)
                                    Catch ex As Exception
                                        C.CommonModuleAC.SuperDebugPrint(ex.Message)
                                        CtrlSelezionatoDaAbilitare = Nothing
                                    End Try
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' The target must belong to this window and still be of type 6 before the
                    ' selection moves. Pending items are cleared and the selection redrawn before
                    ' focus goes to the target's potentiometer editor and then to its cursor.
                    If CtrlSelezionatoDaAbilitare IsNot Nothing AndAlso CtrlSelezionatoDaAbilitare.windowindex = FormIndex AndAlso CtrlSelezionatoDaAbilitare.tipo = 6 Then
                        CtrlSelezionato.Selected = False
                        CtrlSelezionatoDaAbilitare.Selected = True
                        PendingItems.Clear()

                        RefreshSelection(3, False)
                        Try
                            Dim bFreedom_TEMP As Boolean = False
                            Dim xEditor_TEMP As MelriZa.Controllo_tipo_potenziometro = FindPotentiometer(CtrlSelezionatoDaAbilitare.MyKeyInCollection, bFreedom_TEMP)
                            ' If FindPotentiometer returns Nothing, this call raises an exception
                            ' that is only logged, and the new selection stays in place.
                            xEditor_TEMP.Focus()
                            CType(xEditor_TEMP.MyCursor, Control).Focus()
                        Catch ex As Exception
                            C.CommonModuleAC.SuperDebugPrint(ex.Message)
                            C.CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    End If
                End If
            End If
        End Sub

#End Region


        ''' <summary>
        ''' While calibration is locked, makes the calibration tools activate this window, unless
        ''' the form is already in the calibration communication sub-mode.
        ''' </summary>
        Public Sub HandleCalibrationMode(ByVal sender As Object, ByVal e As System.EventArgs)
            If App.DeviceStatus.CalibrationTools.IsLocked = True Then
                If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then Exit Sub
                App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(FormIndex)
            End If
        End Sub

        ''' <summary>
        ''' Shows the child form's bounds in the status bar after a resize. Only non-metro child
        ''' forms are logged, since LogChildFormBounds casts to ChildForm_NATIVE.
        ''' </summary>
        Public Sub OnHostResized(ByVal sender As Object, ByVal e As System.EventArgs)
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    LogChildFormBounds()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same as OnHostResized, but only while _isActive is set.
        ''' </summary>
        Public Sub OnHostResizedWhenActive(ByVal sender As Object, ByVal e As System.EventArgs)
            If _isActive = True Then
                If ChildForm IsNot Nothing Then
                    If ActiveWindowProvider.IsMetroStyle = False Then
                        LogChildFormBounds()
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Writes the corners and size of a real child form to the status bar, or clears the status
        ''' bar otherwise. Example: Left 10, Top 20, Width 300 and Height 200 give " x1: 10 y1: 20
        ''' x2: 310 y2: 220 dx: 300 dy: 200". When RealChild is set, ChildForm must be a
        ''' ChildForm_NATIVE instance.
        ''' </summary>
        Public Sub LogChildFormBounds()
            If Not MelriZaCommonModule.FormStates(FormIndex).RealChild Then
                AppContext.AppContext.ClearStatusText()
            Else
                AppContext.AppContext.SetStatusText(" x1: " & CType(ChildForm, MelriZa.ChildForm_NATIVE).Left.ToString & " y1: " & CType(ChildForm, MelriZa.ChildForm_NATIVE).Top.ToString & " x2: " & (CType(ChildForm, MelriZa.ChildForm_NATIVE).Left + CType(ChildForm, MelriZa.ChildForm_NATIVE).Width).ToString & " y2: " & (CType(ChildForm, MelriZa.ChildForm_NATIVE).Top + CType(ChildForm, MelriZa.ChildForm_NATIVE).Height).ToString & " dx: " & CType(ChildForm, MelriZa.ChildForm_NATIVE).Width.ToString & " dy: " & CType(ChildForm, MelriZa.ChildForm_NATIVE).Height.ToString)
            End If
        End Sub

        Public Sub OnActivated(ByVal sender As Object, ByVal e As System.EventArgs)
            _isActive = True

        End Sub

        ''' <summary>
        ''' Every move goes through SyncChildBounds, which decides for itself whether anything
        ''' changed.
        ''' </summary>
        Public Sub OnHostMoved(ByVal sender As Object, ByVal e As System.EventArgs)

            SyncChildBounds()

        End Sub

        ''' <summary>
        ''' Clears the active flag, syncs the bounds once more and removes any bounds text left by
        ''' LogChildFormBounds.
        ''' </summary>
        Public Sub OnDeactivated(ByVal sender As Object, ByVal e As System.EventArgs)
            _isActive = False

            SyncChildBounds()
            AppContext.AppContext.ClearStatusText()

        End Sub

#End Region

#Region "PROCEDURE"


        ''' <summary>
        ''' Compares the cached position with this form's item controller and the cached size with
        ''' ContentPanel; when all four values match, it returns at once.
        ''' </summary>
        Public Sub SyncChildBounds()

            If _cachedLeft = MelriZaCommonModule.ItemControllers(FormIndex).GetChildLeft() And _cachedTop = MelriZaCommonModule.ItemControllers(FormIndex).GetChildTop() And _cachedWidth = ContentPanel.Width And _cachedHeight = ContentPanel.Height Then
                Exit Sub
            End If
            ' Left and top are stored before the size check. A pure move therefore skips the
            ' layout refresh but still rebuilds the export workspace below.
            _cachedLeft = MelriZaCommonModule.ItemControllers(FormIndex).GetChildLeft()
            _cachedTop = MelriZaCommonModule.ItemControllers(FormIndex).GetChildTop()

            ' A size change refreshes the layout only when the surface in use is visible: the
            ' native or metro child form, or the fallback screen when there is no child form.
            If _cachedWidth <> ContentPanel.Width Or _cachedHeight <> ContentPanel.Height Then
                If ChildForm IsNot Nothing Then
                    If ActiveWindowProvider.IsMetroStyle = False Then
                        If CType(ChildForm, MelriZa.ChildForm_NATIVE).Visible Then
                            RefreshLayoutForMode(True)
                        End If
                    Else
                        If CType(ChildForm, MelriZa.ChildForm_METRO).Visible Then
                            RefreshLayoutForMode(True)
                        End If
                    End If
                Else
                    If _fallbackScreen IsNot Nothing Then
                        If _fallbackScreen.Visible Then
                            RefreshLayoutForMode(True)
                        End If
                    End If
                End If
            End If
            ' Reached on any change of position or size.
            DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()

        End Sub

        ''' <summary>
        ''' Returns False and leaves bmp unassigned when there is no content panel; otherwise both
        ''' the result and the bitmap come from TryCapture.
        ''' </summary>
        Public Function TryCaptureScreen(ByRef bmp As Bitmap) As Boolean
            If ContentPanel IsNot Nothing Then
                Return TryCapture(ContentPanel, bmp)
            Else
                Return False
            End If
        End Function

        Public Function HasChildForm() As Boolean
            If ChildForm IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

#Region "Compatibilita"

        ''' <summary>
        ''' This and the following accessors use the native or metro child form chosen by
        ''' IsMetroStyle, and fall back to stored fields when ChildForm is Nothing; here the
        ''' fallback top is _dragStartY.
        ''' </summary>
        Public Function GetChildTop() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Top
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Top
                End If
            Else
                Return _dragStartY
            End If
        End Function

        Public Sub SetChildTop(ByVal value As Integer)
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Top = value
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Top = value
                End If
            End If
            ' Written even when a child form exists, unlike in SetChildLeft, so the fallback top
            ' always holds the last value set.
            _dragStartY = value

        End Sub

        Public Function GetChildBottom() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Bottom
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Bottom
                End If
            Else
                ' The fallback bottom is top plus height; for example, a top of 40 and a height of
                ' 300 give 340.
                Return _dragStartY + _fallbackHeight
            End If
        End Function

        Public Function GetChildLeft() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Left
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Left
                End If
            Else
                Return _dragStartX2
            End If
        End Function

        Public Sub SetChildLeft(ByVal value As Integer)
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Left = value
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Left = value
                End If
            Else
                _dragStartX2 = value
            End If
        End Sub

        Public Function GetChildRight() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Right
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Right
                End If
            Else
                ' The fallback right is left plus width; for example, a left of 15 and a width of
                ' 500 give 515.
                Return _dragStartX2 + _fallbackWidth
            End If
        End Function
        Public Function GetChildWidth() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Width
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Width
                End If
            Else
                Return _fallbackWidth
            End If
        End Function

        Public Sub SetChildWidth(ByVal value As Integer)
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Width = value
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Width = value
                End If
            Else
                _fallbackWidth = value
            End If
        End Sub

        Public Function GetChildHeight() As Integer
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    Return CType(ChildForm, MelriZa.ChildForm_NATIVE).Height
                Else
                    Return CType(ChildForm, MelriZa.ChildForm_METRO).Height
                End If
            Else
                Return _fallbackHeight
            End If
        End Function

        Public Sub SetChildHeight(ByVal value As Integer)
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Height = value
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Height = value
                End If
            Else
                _fallbackHeight = value
            End If
        End Sub

        ''' <summary>
        ''' With no child form, _fallbackScreen must exist, since it is refreshed directly.
        ''' </summary>
        Public Sub RefreshChild()
            If ChildForm IsNot Nothing Then
                If ActiveWindowProvider.IsMetroStyle = False Then
                    CType(ChildForm, MelriZa.ChildForm_NATIVE).Refresh()
                Else
                    CType(ChildForm, MelriZa.ChildForm_METRO).Refresh()
                End If
            Else
                _fallbackScreen.Refresh()
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
