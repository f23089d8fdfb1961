' Handles keyboard input and host-window geometry for a calibration layout shown either in a child
' form or in a fallback panel. The child form is cast to the native or the Metro type according to
' a global appearance flag. OnChildKeyDown drops keys that come too quickly after the last one,
' then runs edit shortcuts, Tab cycling, Escape, Delete, Enter and digit shortcuts against the
' shared AppContext.AppState control list, filtered by this layout's WindowIndex. The position,
' size, visibility and enabled members forward to the hosted form when there is one and otherwise
' use Stored fields or the panel. PlaceWindow sizes the form, runs HandleResize and wires the
' resize events to OnResizeBegin and OnResizeEnd.
Imports MelriZa
Imports TalvaLor, DorroLio
Imports CalneZa.CommonModuleAC

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Entry point for key presses in the layout's window. The debounce runs first, edit shortcuts
    ''' run next, and the Select Case picks one action per key; UpdateKeyState and the gauge
    ''' notification at the end then run for every key that passed the debounce.
    ''' </summary>
    Public Sub OnChildKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim TickCount As Long = Environment.TickCount
        ' The earliest tick at which a new key is accepted. For example, with an interval of 100,
        ' a key at tick 1050 after one at 1000 is dropped, while one at 1100 or later is handled.
        Dim TempTickCount As Long = LastKeyTick + MinKeyInterval
        ' LastKeyTick is updated before the check, so a dropped key also restarts the window:
        ' auto-repeat faster than MinKeyInterval keeps every repeat after the first one dropped.
        LastKeyTick = TickCount

        If TickCount < TempTickCount Then
            Exit Sub
        End If

        ' Ctrl+Z, Ctrl+Y and Ctrl+C only act while editing is enabled. The same key still goes on
        ' to the Select Case below, where it lands in Case Else.
        If AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata = True Then
            SuperDebugPrint("ChildForm_KeyDown " & e.KeyCode.ToString)
            If e.KeyCode = Keys.Z AndAlso e.Control Then FocusAfterUndo()
            If e.KeyCode = Keys.Y AndAlso e.Control Then FocusAfterRedo()
            If e.KeyCode = Keys.C AndAlso e.Control Then ShowMoveSelectionBox()
        End If

        Select Case e.KeyCode
            Case Keys.Tab
                ChildForm_KeyTab()

            Case Keys.Escape 'Chiude le cose aperte che si possono chiudere premendo ESC
                ' An open edit box or numpad takes priority, so Escape closes it without touching
                ' value editing or window focus.
                If (Common.WindowManager.KB_editboxOpened Or Common.WindowManager.KB_numpadOpened) Then
                    Common.WindowManager.EsciNumPadOEsciEditBox()
                Else
                    ' With no box open, Escape ends a value edit in progress; otherwise it marks
                    ' this window as the one in focus.
                    If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = True Then
                        EndValueEdit()
                    Else
                        Appearance.AppearanceSettings.FinestraInFocus = WindowIndex
                    End If
                End If

            Case Keys.Delete 'Cancella il configuratore (finestra root)
                ' Delete goes through the same popup command as the editor menu, and only while
                ' editing is enabled, no value is being edited and no edit box or numpad is open.
                If AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata Then
                    If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = False Then
                        If Common.WindowManager.KB_editboxOpened = False And Common.WindowManager.KB_numpadOpened = False Then
                            HandlePopupCommand("WINEDITOR_POPUP_DELETE")
                        End If
                    End If
                End If

            Case Keys.Enter
                ' Enter acts only when CountSelectedControls reports exactly one selection. The
                ' loop then toggles the first selected control that belongs to this window.
                If CountSelectedControls() = 1 Then
                    For Each p As CtrlWinClass In AppContext.AppState.WindowControls
                        If p.windowindex = WindowIndex Then
                            If p.Selected = True Then
                                ToggleCommand(p)
                                Exit For
                            End If
                        End If
                    Next
                End If

            Case Else
                ' Outside value editing, keys 1 to 9 on the main row or the numeric keypad act as
                ' command shortcuts. During value editing the key goes to HandleKeyDown instead.
                If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = False Then

                    ' The loop does not stop at a match, so every command-enabled control in this
                    ' window whose shortcut index equals the digit is toggled. For example,
                    ' NumPad3 toggles all controls with index 3.
                    For Each p As CtrlWinClass In AppContext.AppState.WindowControls
                        If p.windowindex = WindowIndex Then
                            If p.CommandEnabled = True Then
                                If p.CommandShortCutIndex > 0 Then
                                    Dim ll As Integer = p.CommandShortCutIndex
                                    ' Indexes outside 1 to 9 have no key, so such controls are
                                    ' skipped.
                                    If ll >= 1 AndAlso ll <= 9 Then

                                        Select Case e.KeyCode
                                            Case Keys.D1, Keys.NumPad1
                                                If p.CommandShortCutIndex = 1 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D2, Keys.NumPad2
                                                If p.CommandShortCutIndex = 2 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D3, Keys.NumPad3
                                                If p.CommandShortCutIndex = 3 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D4, Keys.NumPad4
                                                If p.CommandShortCutIndex = 4 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D5, Keys.NumPad5
                                                If p.CommandShortCutIndex = 5 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D6, Keys.NumPad6
                                                If p.CommandShortCutIndex = 6 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D7, Keys.NumPad7
                                                If p.CommandShortCutIndex = 7 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D8, Keys.NumPad8
                                                If p.CommandShortCutIndex = 8 Then
                                                    ToggleCommand(p)
                                                End If
                                            Case Keys.D9, Keys.NumPad9
                                                If p.CommandShortCutIndex = 9 Then
                                                    ToggleCommand(p)
                                                End If
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    Next

                Else
                    HandleKeyDown(sender, e)
                End If

        End Select

        UpdateKeyState(e.KeyCode)
        Gauges.GaugeSettings.OnWinEditorButtonKeyDownForKBState(sender, e)

    End Sub
    Public Sub IgnoreKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode

        End Select

    End Sub
    ''' <summary>
    ''' Moves the selection from the single selected type-6 control to the next type-6 control in
    ''' this window, or to the previous one when Shift is held. Both directions wrap around, and the
    ''' new control and its cursor receive focus.
    ''' </summary>
    Private Sub ChildForm_KeyTab()

        SuperDebugPrint("ChildForm_KeyTab")

        ' Tab is ignored until the window has finished loading. Ctrl+Tab is also ignored, which
        ' leaves that combination to other handlers.
        If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub

        If My.Computer.Keyboard.CtrlKeyDown = True Then Exit Sub

        Common.WindowManager.ResetWindowFocus(WindowIndex)

        Dim numero_trovati As Integer
        Dim ctrl_trovato As CtrlWinClass = Nothing

        Dim lastindex_preso As Integer
        ' The control list is indexed from 1, and that same index is stored in the dictionary
        ' below to fetch the control again. The last selected control's order value marks the
        ' starting point.
        For i As Integer = 1 To AppContext.AppState.WindowControls.Count
            Dim LL As CtrlWinClass = AppContext.AppState.WindowControls(i)
            If LL.windowindex = WindowIndex Then '-- tab non saltava tra gli oggetti validi
                If LL.Selected = True Then
                    ctrl_trovato = LL
                    numero_trovati += 1
                    lastindex_preso = ctrl_trovato.OrdineScritturaPerLogStoreEChart
                End If
            End If
        Next

        ' Cycling needs a single starting point, so nothing happens with zero or several selected
        ' controls.
        If numero_trovati <> 1 Then Exit Sub


        If ctrl_trovato.tipo = 6 Then

            Dim ctrl_nuovo As CtrlWinClass = Nothing
            ' Maps each updatable type-6 control's order value to its list index, so the keys give
            ' tab order sorted ascending. Order values must be unique within the window, because
            ' Add throws on a duplicate key.
            Dim dicti As New SortedDictionary(Of Integer, Integer)

            For i As Integer = 1 To AppContext.AppState.WindowControls.Count
                Dim LL As CtrlWinClass = AppContext.AppState.WindowControls(i)
                If LL.windowindex = WindowIndex Then
                    If LL.CtrlAggiornabile = True Then
                        If LL.tipo = 6 Then
                            dicti.Add(LL.OrdineScritturaPerLogStoreEChart, i)
                        End If
                    End If
                End If
            Next

            ' With fewer than two candidates there is nothing to move to.
            If dicti.Keys.Count < 2 Then Exit Sub
            Dim lst As New List(Of Integer)(dicti.Keys)

            If My.Computer.Keyboard.ShiftKeyDown = True Then
                'shift+tab = back+tab!
                Dim ss As Boolean = False
                Dim lcount As Integer = dicti.Count
                ' Walks the order keys from highest to lowest and takes the key right after the
                ' current one. With orders 10, 20 and 30 and the current control at 20, this picks
                ' 10.
                For kp As Integer = lcount To 1 Step -1
                    Dim thisord As Integer = lst.Item(kp - 1)
                    If ss = True Then
                        Dim index As Integer
                        Try
                            dicti.TryGetValue(thisord, index)

                            ctrl_nuovo = AppContext.AppState.WindowControls(index)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            ctrl_nuovo = Nothing
                        End Try
                        Exit For
                    Else
                        If thisord = lastindex_preso Then
                            ss = True
                        End If
                    End If
                Next
                ' No key came after the current one: it was the lowest, or it is missing from the
                ' dictionary (for example, not updatable). The selection then wraps to the highest
                ' key that differs from it, so with the current control at 10 this picks 30.
                If ctrl_nuovo Is Nothing Then
                    For kp As Integer = lcount To 1 Step -1
                        Dim thisord As Integer = lst.Item(kp - 1)
                        If thisord <> lastindex_preso Then
                            Dim index As Integer
                            Try
                                ' The key comes from the dictionary itself, so TryGetValue finds
                                ' it. The Try guards only the list lookup, and a failure leaves
                                ' ctrl_nuovo as Nothing so that no move happens.
                                dicti.TryGetValue(thisord, index)

                                ctrl_nuovo = AppContext.AppState.WindowControls(index)
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                ctrl_nuovo = Nothing
                            End Try
                            Exit For
                        End If
                    Next
                End If
            Else
                'Tab + avanti
                Dim ss As Boolean = False
                ' Same walk as for Shift+Tab, in ascending order. With orders 10, 20 and 30 and
                ' the current control at 20, this picks 30.
                For kp As Integer = 1 To dicti.Count
                    Dim thisord As Integer = lst.Item(kp - 1)
                    If ss = True Then
                        Dim index As Integer
                        Try
                            dicti.TryGetValue(thisord, index)

                            ctrl_nuovo = AppContext.AppState.WindowControls(index)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            ctrl_nuovo = Nothing
                        End Try
                        Exit For
                    Else
                        If thisord = lastindex_preso Then
                            ss = True
                        End If
                    End If
                Next

                ' Wrap-around for the forward direction: with the current control at 30, the scan
                ' from the lowest key picks 10.
                If ctrl_nuovo Is Nothing Then
                    Dim lcount As Integer = dicti.Count
                    For kp As Integer = 1 To lcount
                        Dim thisord As Integer = lst.Item(kp - 1)
                        If thisord <> lastindex_preso Then
                            Dim index As Integer
                            Try
                                dicti.TryGetValue(thisord, index)

                                ctrl_nuovo = AppContext.AppState.WindowControls(index)
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                ctrl_nuovo = Nothing
                            End Try
                            Exit For
                        End If
                    Next
                End If
            End If

            'Entriamo qua con un ctrl preso dalla collection
            'Posso deselezionare il precedente e passare agli altri
            If ctrl_nuovo Is Nothing = False Then

                ' Both checks hold for any control taken from the dictionary, since only this
                ' window's type-6 controls were added to it.
                If ctrl_nuovo.windowindex = WindowIndex Then

                    If ctrl_nuovo.tipo = 6 Then

                        ctrl_trovato.Selected = False
                        ctrl_nuovo.Selected = True

                        ' Pending updates are discarded before the selection is rebuilt, so none
                        ' of them applies after the selection has changed.
                        PendingUpdates.Clear()

                        RebuildSelection(3, False)

                        Try
                            Dim ZZ As Controllo_tipo_potenziometro
                            Dim bb As Boolean
                            ' The potentiometer is looked up by the control's collection key and
                            ' focused first, and then its cursor is focused so that it holds
                            ' keyboard input. A failed lookup or cast is only logged.
                            ZZ = GetPotentiometer(ctrl_nuovo.MyKeyInCollection, bb)
                            ZZ.Focus()

                            CType(ZZ.MyCursor, Control).Focus()
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            SuperDebugPrint(ex.Message)
                        End Try
                    End If
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Closes an open edit box when the display mode is checked. In calibration sub-mode the box
    ''' stays open.
    ''' </summary>
    Public Sub OnDisplayModeCheck(ByVal sender As Object, ByVal e As System.EventArgs)
        If Common.WindowManager.KB_editboxOpened Then
            If AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then Exit Sub
            Common.WindowManager.CloseEditBox(WindowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Any value edit in progress ends as soon as the user starts resizing the window.
    ''' </summary>
    Public Sub OnResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs)
        If ChildForm Is Nothing Then
        Else
            If AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
            End If
        End If
        EndValueEdit()

    End Sub
    ''' <summary>
    ''' After a resize, the layout is redone only if the host (the form, or the fallback panel when
    ''' there is no form) is visible. The layout is saved in every case, including when no host
    ''' exists.
    ''' </summary>
    Public Sub OnResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs)
        If ChildForm Is Nothing Then
            If FallbackPanel Is Nothing Then
            Else
                If FallbackPanel.Visible = True Then
                    HandleResize(True)
                End If
            End If
        Else
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim x As ChildForm_NATIVE = ChildForm
                If x.Visible = True Then
                    HandleResize(True)
                End If
            Else
                Dim x As ChildForm_METRO = ChildForm
                If x.Visible = True Then
                    HandleResize(True)
                End If
            End If
        End If
        WindowLayout.LayoutStore.SaveLayout()
    End Sub

    ''' <summary>
    ''' Fills bmp from the Screen control through TryCaptureControl and returns its result. Without
    ''' a Screen it returns False and does not touch bmp.
    ''' </summary>
    Public Function CaptureBitmap(ByRef bmp As Bitmap) As Boolean


        If Screen Is Nothing = False Then
            Return TryCaptureControl(Screen, bmp)
        End If
        Return False
    End Function

    Public Function HasHostedForm() As Boolean

        If (Not ChildForm Is Nothing) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reads the form's Top when there is a form, and StoredTop otherwise. The setter records
    ''' StoredTop in both cases, while the Left, Width and Height setters only record their Stored
    ''' value when there is no form.
    ''' </summary>
    Public Property Top() As Integer
        Get
            If ChildForm Is Nothing = False Then
                ' The appearance flag must match the actual type of ChildForm, because the same
                ' branching is used for every cast in this file.
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = ChildForm
                    Return x.Top
                Else
                    Dim x As ChildForm_METRO = ChildForm
                    Return x.Top
                End If
            Else
                Return StoredTop
            End If

        End Get
        Set(ByVal value As Integer)
            If ChildForm Is Nothing = False Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = ChildForm
                    x.Top = value
                Else
                    Dim x As ChildForm_METRO = ChildForm
                    x.Top = value
                End If
            End If
            StoredTop = value
        End Set
    End Property

    ''' <summary>
    ''' Without a form, the bottom edge is computed from the stored values. For example, StoredTop
    ''' 40 and StoredHeight 300 give 340.
    ''' </summary>
    Public Function GetBottom() As Integer

        If ChildForm Is Nothing = False Then
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim x As ChildForm_NATIVE = ChildForm
                Return x.Bottom
            Else
                Dim x As ChildForm_METRO = ChildForm
                Return x.Bottom
            End If
        Else
            Return StoredTop + StoredHeight
        End If

    End Function


    Public Property Left() As Integer
        Get
            If ChildForm Is Nothing = False Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = ChildForm
                    Return x.Left
                Else
                    Dim x As ChildForm_METRO = ChildForm
                    Return x.Left
                End If
            Else
                Return StoredLeft
            End If

        End Get
        Set(ByVal value As Integer)
            If ChildForm Is Nothing = False Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = ChildForm
                    x.Left = value
                Else
                    Dim x As ChildForm_METRO = ChildForm
                    x.Left = value
                End If
            Else
                StoredLeft = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Without a form, the right edge is StoredLeft plus StoredWidth. For example, 120 and 500 give
    ''' 620.
    ''' </summary>
    Public Function GetRight() As Integer
        If ChildForm Is Nothing = False Then
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim x As ChildForm_NATIVE = ChildForm
                Return x.Right
            Else
                Dim x As ChildForm_METRO = ChildForm
                Return x.Right
            End If
        Else
            Return StoredLeft + StoredWidth
        End If
    End Function

    Public Property Width() As Integer
        Get
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    Return x.Width
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    Return x.Width
                End If
            Else
                Return StoredWidth
            End If
        End Get
        Set(ByVal value As Integer)
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    x.Width = value
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    x.Width = value
                End If
            Else
                StoredWidth = value
            End If
        End Set
    End Property
    Public Property Height() As Integer
        Get
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    Return x.Height
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    Return x.Height
                End If
            Else
                Return StoredHeight
            End If
        End Get
        Set(ByVal value As Integer)
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    x.Height = value
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    x.Height = value
                End If
            Else
                StoredHeight = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Redraws the hosted form or, when there is no form, the fallback panel, which must then
    ''' exist.
    ''' </summary>
    Public Sub RefreshHost()

        If (Not ChildForm Is Nothing) Then
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                x.Refresh()
            Else
                Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                x.Refresh()
            End If
        Else
            FallbackPanel.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Hides and refreshes the form before changing its bounds, and shows, enables and selects it
    ''' again unless hidden is True. The layout is always run after this, and the resize and icon
    ''' wiring is redone.
    ''' </summary>
    Public Sub PlaceWindow(ByVal hidden As Boolean, ByVal newLeft As Integer, ByVal newTop As Integer, ByVal newWidth As Integer, ByVal newHeight As Integer, Optional ByVal applyBounds As Boolean = True)
        If (Not ChildForm Is Nothing) Then
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim y As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                y.Visible = False
                y.Refresh()

                If applyBounds = True Then
                    ' Horizontal values are divided by DpiScaleX and vertical values by DpiScale.
                    ' For example, newLeft 300 with DpiScaleX 1.5 becomes 200, and CInt rounds the
                    ' result to the nearest whole number.
                    y.Left = CInt(newLeft / AppContext2.AppContext.DpiScaleX)
                    y.Top = CInt(newTop / AppContext2.AppContext.DpiScale)
                    y.Width = CInt(newWidth / AppContext2.AppContext.DpiScaleX)
                    y.Height = CInt(newHeight / AppContext2.AppContext.DpiScale)
                End If
                ' The border is set to Sizable on every call, so the user can resize the form and
                ' trigger the handlers wired below.
                y.FormBorderStyle = FormBorderStyle.Sizable

                If hidden = True Then
                Else
                    ' Any error while showing or selecting the form is only logged. It does not
                    ' stop the layout or the handler wiring that follow.
                    Try
                        y.Visible = True
                        y.Enabled = True
                        y.Select()
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else
                Dim y As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                y.Visible = False
                y.Refresh()

                If applyBounds = True Then
                    y.Left = CInt(newLeft / AppContext2.AppContext.DpiScaleX)
                    y.Top = CInt(newTop / AppContext2.AppContext.DpiScale)
                    y.Width = CInt(newWidth / AppContext2.AppContext.DpiScaleX)
                    y.Height = CInt(newHeight / AppContext2.AppContext.DpiScale)
                End If
                y.FormBorderStyle = FormBorderStyle.Sizable

                If hidden = True Then
                Else
                    Try
                        y.Visible = True
                        y.Enabled = True
                        y.Select()
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If

        Else
            If Not (FallbackPanel Is Nothing) Then
            End If

        End If

        ' HandleResize(False) runs after the bounds are set, so the layout uses the form's new
        ' size.
        HandleResize(False)

        If (Not ChildForm Is Nothing) Then
            If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                Dim y As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                ' Handlers are removed before being added, so repeated calls to PlaceWindow keep
                ' a single subscription.
                RemoveHandler y.ResizeBegin, AddressOf OnResizeBegin
                RemoveHandler y.ResizeEnd, AddressOf OnResizeEnd
                AddHandler y.ResizeBegin, AddressOf OnResizeBegin
                AddHandler y.ResizeEnd, AddressOf OnResizeEnd
            Else
                Dim y As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                RemoveHandler y.ResizeBegin, AddressOf OnResizeBegin
                RemoveHandler y.ResizeEnd, AddressOf OnResizeEnd
                AddHandler y.ResizeBegin, AddressOf OnResizeBegin
                AddHandler y.ResizeEnd, AddressOf OnResizeEnd
            End If
        Else
            ' Without a form, Screen must not be Nothing, or RemoveHandler throws.
            RemoveHandler Screen.Resize, AddressOf OnScreenResize
            AddHandler Screen.Resize, AddressOf OnScreenResize
        End If

        ' The window icon is reapplied on every placement, after the resize events are wired.
        ApplyWindowIcon()

    End Sub


    ''' <summary>
    ''' With a form, visibility is read from the form itself. With only the fallback panel, the
    ''' getter returns StoredVisible rather than the panel's own Visible property, and with neither
    ''' host it returns False.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    Return x.Visible
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    Return x.Visible
                End If
            ElseIf (Not FallbackPanel Is Nothing) Then
                Return StoredVisible
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    x.Visible = value
                    ' Showing the form also brings it to the front of its siblings; hiding it does
                    ' not change the z-order.
                    If value = True Then
                        x.BringToFront()
                    End If
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    x.Visible = value
                    If value = True Then
                        x.BringToFront()
                    End If
                End If
            Else
                If Not (FallbackPanel Is Nothing) Then
                End If
            End If
            ' StoredVisible is updated in all cases, so the getter follows the last value set
            ' while only the fallback panel exists.
            StoredVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike Visible, Enabled reads and writes the fallback panel's own property when there is no
    ''' form. With neither a form nor a panel, the getter returns False and the setter does nothing.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    Return x.Enabled
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    Return x.Enabled
                End If
            ElseIf (Not FallbackPanel Is Nothing) Then
                Return FallbackPanel.Enabled
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (Not ChildForm Is Nothing) Then
                If Appearance.AppearanceSettings.CustomMetroLookFlag = False Then
                    Dim x As ChildForm_NATIVE = CType(ChildForm, ChildForm_NATIVE)
                    x.Enabled = value
                Else
                    Dim x As ChildForm_METRO = CType(ChildForm, ChildForm_METRO)
                    x.Enabled = value
                End If
            ElseIf (Not FallbackPanel Is Nothing) Then
                FallbackPanel.Enabled = value
            Else
            End If
        End Set
    End Property

End Class
End Namespace
