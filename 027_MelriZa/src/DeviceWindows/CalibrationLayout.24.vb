' Handles the per-window behaviour of a calibration/display layout. It sets the screen background
' from the logging state and turns a control's raw value into an On/Off/Undefined command state,
' which it also applies to the control. It builds display-format masks, reads and writes title and
' window state on whichever child-form type is active, and runs the close sequence. It also
' handles mouse input for rubber-band selection, marker moves and the context menu. All methods
' share the entry AppContext.AppState.WindowStates(WindowIndex). The _isReadOnly flag links
' OnMouseDown, OnMouseMove and OnMouseUp into one drag: down sets both corners, move updates the
' second corner, and up finalises the selection.
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Read by OnFormClosing, through AppContext.AppState.Layouts(WindowIndex), and passed to
    ''' RestartLogging when the window's logging was enabled before closing.
    ''' </summary>
    Public LogRestartFlag As Boolean

    Public Sub UpdateBackColor()
        ' The screen uses the logger's background colour only while logging is running and this
        ' window has logging enabled. Otherwise, and for calibration windows whose first own
        ' control has tipo 104 or 105, it uses WhiteSmoke.
        If (Logging.ChannelLogger.IsLogging And AppContext.AppState.WindowStates(WindowIndex).LogEnable) Then
            Dim line_calibration_view As Boolean = False
            Select Case AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    If AppContext.AppState.WindowStates(WindowIndex).QuantitaOggettiFinestra > 0 Then
                        For Each win As TalvaLor.CtrlWinClass In AppContext.AppState.WindowControls
                            If win.windowindex = WindowIndex Then
                                Select Case win.tipo
                                    Case 104, 105
                                        line_calibration_view = True
                                    Case Else

                                End Select
                                ' Leaves the loop at the first control that belongs to this
                                ' window, whatever its tipo. So only that control decides whether
                                ' WhiteSmoke is used.
                                Exit For
                            End If
                        Next
                    End If
            End Select
            If line_calibration_view Then
                Me.Screen.BackColor = System.Drawing.Color.WhiteSmoke
            Else
                Me.Screen.BackColor = CalneZa.FormAndControlModule.GetNETColorFromInt(Logging.ChannelLogger.LogBackColor)
            End If
        Else
            Me.Screen.BackColor = System.Drawing.Color.WhiteSmoke
        End If
    End Sub

    ''' <summary>
    ''' Every exit path calls ApplyCommandState with the same value it returns, so the control and
    ''' the caller stay in step. A disabled command, or aggiorna_gui = True, always gives Undefined
    ''' before any value is parsed.
    ''' </summary>
    Public Function GetCommandState(ByVal win As TalvaLor.CtrlWinClass, ByVal datohex As String, ByVal aggiorna_gui As Boolean) As BitOperation

        If win.CommandEnabled = False Then
            Me.ApplyCommandState(win, BitOperation.Undefined)
            Return BitOperation.Undefined
        End If
        If aggiorna_gui Then
            Me.ApplyCommandState(win, BitOperation.Undefined)
            Return BitOperation.Undefined
        End If
        Dim conversion_type = win.CustomConversionANDType
        ' With no BitSequence, the state comes from comparing whole values. Types 0, 256, 512 and
        ' 1280 parse the strings directly, 768 first converts them from binary with BIN_TO_ESA,
        ' and any other type is Undefined.
        If win.BitSequence = "" Then
            Select Case conversion_type
                Case 0, 256, 512, 1280
                    Dim valueeng As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(datohex)
                    Dim value_on As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(win.CommandValue_ON)
                    Dim value_off As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(win.CommandValue_OFF)
                    ' This is an exact Double comparison. A value equal to neither CommandValue_ON
                    ' nor CommandValue_OFF gives Undefined, and if ON and OFF parse to the same
                    ' number, On wins.
                    If valueeng = value_on Then
                        Me.ApplyCommandState(win, BitOperation.On)
                        Return BitOperation.On
                    ElseIf valueeng = value_off Then
                        Me.ApplyCommandState(win, BitOperation.Off)
                        Return BitOperation.Off
                    Else
                        Me.ApplyCommandState(win, BitOperation.Undefined)
                        Return BitOperation.Undefined
                    End If
                Case 768
                    Dim valueeng As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CalneZa.StringModule.BIN_TO_ESA(datohex))
                    Dim value_on As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CalneZa.StringModule.BIN_TO_ESA(win.CommandValue_ON))
                    Dim value_off As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CalneZa.StringModule.BIN_TO_ESA(win.CommandValue_OFF))
                    If valueeng = value_on Then
                        Me.ApplyCommandState(win, BitOperation.On)
                        Return BitOperation.On
                    ElseIf valueeng = value_off Then
                        Me.ApplyCommandState(win, BitOperation.Off)
                        Return BitOperation.Off
                    Else
                        Me.ApplyCommandState(win, BitOperation.Undefined)
                        Return BitOperation.Undefined
                    End If
                Case Else
                    Me.ApplyCommandState(win, BitOperation.Undefined)
                    Return BitOperation.Undefined
            End Select
        End If
        ' Reached only when BitSequence is non-empty, and type 1024 never takes part in bit
        ' testing.
        If (conversion_type = 1024) Then
            Me.ApplyCommandState(win, BitOperation.Undefined)
            Return BitOperation.Undefined
        End If
        ' The bit test reads win.DatoHex_Originale, not the datohex argument. The text is prefixed
        ' with "0x" before ValEsa parses it.
        Dim value As UInteger = CalneZa.StringModule.ValEsa("0x" & win.DatoHex_Originale)
        Dim areBitOn As Boolean = True
        Try
            ' Each comma-separated entry is converted with CByte and passed to bit_on with the
            ' value. For example, "5,7" tests 5 and then 7, and the first False stops the loop
            ' with Off. An entry such as "x" or "300" makes CByte throw, which is caught here and
            ' also gives Off.
            Dim words() As String = Split(win.BitSequence, ",")
            For Each w In words
                If CalneZa.MathModule.bit_on(value, CByte(w)) = False Then
                    areBitOn = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            areBitOn = False
        End Try
        If areBitOn Then
            Me.ApplyCommandState(win, BitOperation.On)
            Return BitOperation.On
        Else
            Me.ApplyCommandState(win, BitOperation.Off)
            Return BitOperation.Off
        End If
    End Function

    Public Sub ClearEntries()
        ' Drops queued updates before hiding the highlight, so nothing pending is shown on the
        ' cleared view.
        PendingUpdates.Clear()
        Me.HideHighlight()
    End Sub

    ''' <summary>
    ''' Returns a mask that has the same length as CustomFormat for types 512/1280 ("D") and 1024
    ''' ("M"), and CustomFormat unchanged for any other type. Type 768 is handled differently: see
    ''' below.
    ''' </summary>
    Public Function BuildDisplayFormat(ByVal win As TalvaLor.CtrlWinClass) As String
        Dim out As String = ""
        Dim tipo = win.tipo
        Select Case win.CustomConversionANDType
            Case 512, 1280
                out = New String("D"c, win.CustomFormat.Length)
            Case 1024
                out = New String("M"c, win.CustomFormat.Length)
            Case 768
                ' Type 768 treats every 10 format characters as one byte, giving 8 "0" characters
                ' per byte followed by 2 "." per byte. For example, length 20 gives 2 bytes, so 16
                ' zeros then "....". CInt rounds halves to even, so length 15 (1.5) gives 2 bytes
                ' and length 25 (2.5) also gives 2.
                Dim num_of_bytes As Integer = CInt(win.CustomFormat.Length / 10)
                out = out & New String("0"c, num_of_bytes * 8) & New String("."c, num_of_bytes * 2)
            Case Else
                out = win.CustomFormat
        End Select
        Return out
    End Function

    Public Sub OpenTaggedFile(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender is converted to a DotNetBar ButtonItem, so a different sender type fails
        ' here. The file path comes from its Tag.
        Dim button As DevComponents.DotNetBar.ButtonItem = sender
        Dim myPath As String = CStr(button.Tag)
        If System.IO.File.Exists(myPath) Then
            ' The path is wrapped in double quotes before being passed on, so a path with spaces
            ' stays one argument. A missing file does nothing.
            Logging.ChannelLogger.OpenFile("""" & myPath & """")
        End If
    End Sub

    Private Sub SelectWindowOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Common.WindowManager.SelectWindow(WindowIndex)
    End Sub

    Public Sub UpdateSelectionLayout()
        ' Marker mode applies only outside calibration mode. There, edit mode is switched on when
        ' it is off, and the selection box is sized to the marker bounds.
        If Common.WindowManager.IsMarkerMode And AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            If AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata = False Then
                Me.ToggleEditMode()
            End If

            Me._selectionBox.Left = Common.WindowManager.MarkerBounds.MinX
            Me._selectionBox.Top = Common.WindowManager.MarkerBounds.MinY
            Me._selectionBox.Width = Common.WindowManager.MarkerBounds.MaxX - Common.WindowManager.MarkerBounds.MinX
            Me._selectionBox.Height = Common.WindowManager.MarkerBounds.MaxY - Common.WindowManager.MarkerBounds.MinY
            Me.SetTopMarkerVisible(True)
        Else
            ' Outside marker mode, an existing selection is rebuilt, and with no selected controls
            ' the property panel is hidden instead.
            If Me.CountSelectedControls() > 0 Then
                Me.RebuildSelection(3, False)
            Else
                FormManagement.FormManager.HideProperties(False)
            End If
        End If
    End Sub

    Private Sub CancelSelectionOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.CancelSelection()
    End Sub

    Public Sub CancelSelection()
        ' In marker mode, cancelling only ends marker mode and leaves the current selection and
        ' property panel untouched.
        If Common.WindowManager.IsMarkerMode Then
            Common.WindowManager.EndMarkerMode()
        Else
            Me.EndValueEdit()
            Me.ClearSelection()
            Me.RebuildSelection(3, False)
            FormManagement.FormManager.RemoveProperties()
            FormManagement.FormManager.HideProperties(True)
        End If
    End Sub

    Public Sub SetWindowState(ByVal newstate As System.Windows.Forms.FormWindowState)
        If Me.ChildForm IsNot Nothing Then
            Try
                ' The child form is one of two types, chosen by UseMetroStyle. If the cast does
                ' not match, it throws, the message is only debug-printed, and the state is left
                ' unchanged.
                If Appearance.AppearanceSettings.UseMetroStyle = False Then
                    CType(Me.ChildForm, MelriZa.ChildForm_NATIVE).WindowState = newstate
                Else
                    CType(Me.ChildForm, MelriZa.ChildForm_METRO).WindowState = newstate
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    Public Function GetWindowState() As System.Windows.Forms.FormWindowState
        If Me.ChildForm IsNot Nothing Then
            Try
                If Appearance.AppearanceSettings.UseMetroStyle = False Then
                    Return CType(Me.ChildForm, MelriZa.ChildForm_NATIVE).WindowState
                Else
                    Return CType(Me.ChildForm, MelriZa.ChildForm_METRO).WindowState
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
        ' Normal is returned when there is no child form or when the cast fails.
        Return System.Windows.Forms.FormWindowState.Normal
    End Function

    Public Sub SetTitle(ByVal s As String)
        ' The title is formatted by WindowManager first. It goes to the child form when one
        ' exists, else to FallbackPanel, and is dropped when neither exists.
        s = Common.WindowManager.FormatTitle(s)
        If Me.ChildForm IsNot Nothing Then
            If Appearance.AppearanceSettings.UseMetroStyle = False Then
                CType(Me.ChildForm, MelriZa.ChildForm_NATIVE).Text = s
            Else
                CType(Me.ChildForm, MelriZa.ChildForm_METRO).Text = s
            End If
        ElseIf Me.FallbackPanel IsNot Nothing Then
            Me.FallbackPanel.Text = s
        End If
    End Sub

    Public Function GetTitle() As String
        If Me.ChildForm IsNot Nothing Then
            If Appearance.AppearanceSettings.UseMetroStyle = False Then
                Return CType(Me.ChildForm, MelriZa.ChildForm_NATIVE).Text
            Else
                Return CType(Me.ChildForm, MelriZa.ChildForm_METRO).Text
            End If
        ElseIf Me.FallbackPanel IsNot Nothing Then
            Return Me.FallbackPanel.Text
        End If
        Return ""
    End Function

    Public Sub SelectWindowOnEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Common.WindowManager.SelectWindow(WindowIndex)
    End Sub

    Public Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Gauge updates and the main cycle timer are switched off for the whole close sequence.
        ' Their previous values are restored at the end on both paths, cancelled or not.
        Dim saveGPTS As Boolean = Gauges.GaugeSettings.UpdatesEnabled
        Gauges.GaugeSettings.UpdatesEnabled = False
        Dim enabled_status = AppContext2.AppContext.MainWindow.GetCycleTimer().Enabled
        AppContext2.AppContext.MainWindow.GetCycleTimer().Enabled = False

        CalneZa.TimeModule.msPause(10)
        AddressResolver.AddressResolver.SuspendPolling()
        ' Records whether logger channels 0 and 1 are active, as states greater than 0, before
        ' this window is torn down.
        Common.WindowManager.PrimaryChannelActive = Logging.ChannelLogger.GetChannelState(0) > 0
        Common.WindowManager.SecondaryChannelActive = Logging.ChannelLogger.GetChannelState(1) > 0

        'salvo stato
        Dim restore_log As Boolean = AppContext.AppState.WindowStates(Me.WindowIndex).LogEnable
        ' Both logging flags are captured before azzera() resets the window state further down.
        ' Reading them after the reset would lose the values RestartLogging needs.
        Dim restore_kbv As Boolean = AppContext.AppState.Layouts(Me.WindowIndex).LogRestartFlag
        Me.EndValueEdit()
        Me.ClearSelection()
        FormManagement.FormManager.RemoveProperties()
        FormManagement.FormManager.HideProperties(True)

        ' Polling is suspended above and switched off here, and this method does not switch it
        ' back on, on either path.
        AddressResolver.AddressResolver.PollingActive = False
        Dim ask_confirm As Boolean = True
        ' e.Cancel is passed in and read afterwards. If it is True, the window stays open and only
        ' a refresh is done.
        ConfirmSaveChanges(ask_confirm, e.Cancel)
        If e.Cancel = True Then
            Common.WindowManager.RefreshWindows()
            e.Cancel = True
        Else
            Me.ClearWindow(False)
            Dim periphericals_configuration As List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione) = New List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
            periphericals_configuration = Me.GetCalibrationEditData()

            ' Every calibration edit entry returned by GetCalibrationEditData is sent one by one
            ' through SendCalibrationData with the argument 1100, after the window has been
            ' cleared.
            For Each op As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione In periphericals_configuration
                CalibrationWriter.DelayHelper.SendCalibrationData(op, 1100, Nothing)
            Next

            AppContext.AppState.WindowStates(WindowIndex).Current_X_Position = 0
            AppContext.AppState.WindowStates(WindowIndex).Current_Y_Position = 0

            If Common.WindowManager.IsMarkerMode Or Common.WindowManager.IsMoveMode Then Common.WindowManager.ExitEditModes()

            ' The image is detached from Screen before it is disposed, so the control no longer
            ' refers to a disposed image.
            If (_backgroundImage IsNot Nothing) Then
                Me.Screen.BackgroundImage = Nothing
                _backgroundImage.Dispose()
            End If

            AppContext.AppState.WindowStates(WindowIndex).StatoDatiModificati = False
            AppContext.AppState.WindowStates(WindowIndex).ultimo_dtb_aperto = ""

            Dim messaggio_appropriato As Boolean = False

            ' The window entry is reset and marked unloaded, with an undefined sub-mode, before
            ' the status and the window list are refreshed.
            AppContext.AppState.WindowStates(WindowIndex).azzera()
            AppContext.AppState.WindowStates(WindowIndex).Loaded = False
            AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_INDEFINITA
            AppContext.AppState.WindowStates(WindowIndex).Loaded = False

            Common.WindowManager.UpdateStatus(messaggio_appropriato)

            Common.WindowManager.RefreshWindows()

            ' Logging is restarted only if this window had it enabled, using the LogRestartFlag
            ' captured earlier.
            If restore_log Then Logging.ChannelLogger.RestartLogging(restore_kbv)

            ControlValidation.BitMaskHelper.Reset()
        End If

        Gauges.GaugeSettings.UpdatesEnabled = saveGPTS
        AppContext2.AppContext.MainWindow.GetCycleTimer().Enabled = enabled_status
    End Sub

    Public Sub OnRepaintRequested(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Does nothing while repaint is globally suspended or this window's EditFreedomFlag is
        ' set. Otherwise it toggles edit mode only in display or calibration sub-mode.
        If AppContext.AppState.SuspendRepaint Then Return
        If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag Then Return
        Select Case AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
            MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                Me.ToggleEditMode()
        End Select
    End Sub

    Public Sub OnPaintStripChart(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Only the strip-chart sub-mode redraws the chart, and other sub-modes ignore the paint
        ' event.
        Select Case AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                Me.StripChart.Redraw()
        End Select
    End Sub

    Public Sub OnMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Common.WindowManager.SelectWindow(WindowIndex)
        ' Clicking anywhere selects this window first and ends any value edit in progress when
        ' EditFreedomFlag is set.
        If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag Then Me.EndValueEdit()

        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            ' A left click in marker mode (outside calibration) applies the selection at the click
            ' point through the editor form. Otherwise, unless move mode is active, it starts a
            ' rubber-band drag.
            If Common.WindowManager.IsMarkerMode And AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Me.ApplySelection(AppContext2.AppContext.EditorForm, e.X, e.Y)
            Else
                If Common.WindowManager.IsMoveMode Then Exit Sub
                ' _isReadOnly marks the drag as in progress for OnMouseMove and OnMouseUp. Both
                ' corners start at the click point, so the box begins at zero size.
                Me._isReadOnly = True
                AppContext.AppState.WindowStates(WindowIndex).X_Punto1_areasel = e.X
                AppContext.AppState.WindowStates(WindowIndex).Y_Punto1_areasel = e.Y
                AppContext.AppState.WindowStates(WindowIndex).X_Punto2_areasel = e.X
                AppContext.AppState.WindowStates(WindowIndex).Y_Punto2_areasel = e.Y
                Me._selectionBox.Top = e.Y
                Me._selectionBox.Left = e.X
                Me._selectionBox.Width = 0
                Me._selectionBox.Height = 0
                Me._selectionBox.SendToBack()
                Me._selectionBox.Show()
            End If
        ElseIf (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' The context menu opens only when no drag, marker mode or move mode is active. It
            ' also requires SelectWindow to return True, and only in display or calibration
            ' sub-mode.
            If Me._isReadOnly = False And Common.WindowManager.IsMarkerMode = False And Common.WindowManager.IsMoveMode = False Then
                Dim is_console_mode As Boolean = Common.WindowManager.SelectWindow(WindowIndex)
                If is_console_mode = False Then Exit Sub
                Select Case AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                    MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' The popup coordinates are stored before the menu is rebuilt and shown at
                        ' the same point.
                        Me.PopupX = e.X
                        Me.PopupY = e.Y

                        Me.RefreshContextMenu()
                        Me.ShowContextMenu(e.X, e.Y)
                End Select
            End If
        End If

    End Sub

    Public Sub OnMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Common.WindowManager.SelectWindow(WindowIndex)
        ' Ends a drag started by OnMouseDown: it fixes the second corner, leaves marker mode and
        ' selects the controls inside the area. With no drag in progress, a mouse-up only selects
        ' the window.
        If Me._isReadOnly Then
            Me._isReadOnly = False

            AppContext.AppState.WindowStates(WindowIndex).X_Punto2_areasel = e.X
            AppContext.AppState.WindowStates(WindowIndex).Y_Punto2_areasel = e.Y

            Common.WindowManager.EndMarkerMode()

            Me.SelectControlsInArea()

        End If
    End Sub

    Public Sub OnMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only stores the wheel delta in shared state. Nothing else reacts to it here.
        AppContext.AppState.WheelDelta = e.Delta
    End Sub

    Public Sub OnMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me._isReadOnly Then

            AppContext.AppState.WindowStates(WindowIndex).X_Punto2_areasel = e.X
            AppContext.AppState.WindowStates(WindowIndex).Y_Punto2_areasel = e.Y

            Me._selectionBox.SendToBack()
            ' The box is normalised so that dragging in any direction works. For example, corner 1
            ' at (50,40) and corner 2 at (20,70) give Left 20, Top 40, Width 30, Height 30.
            Me._selectionBox.Top = CalneZa.MathModule.MinOfInt(AppContext.AppState.WindowStates(WindowIndex).Y_Punto1_areasel, AppContext.AppState.WindowStates(WindowIndex).Y_Punto2_areasel)
            Me._selectionBox.Left = CalneZa.MathModule.MinOfInt(AppContext.AppState.WindowStates(WindowIndex).X_Punto1_areasel, AppContext.AppState.WindowStates(WindowIndex).X_Punto2_areasel)
            Me._selectionBox.Width = Math.Abs(AppContext.AppState.WindowStates(WindowIndex).X_Punto2_areasel - AppContext.AppState.WindowStates(WindowIndex).X_Punto1_areasel)
            Me._selectionBox.Height = Math.Abs(AppContext.AppState.WindowStates(WindowIndex).Y_Punto2_areasel - AppContext.AppState.WindowStates(WindowIndex).Y_Punto1_areasel)

        Else
            ' Without a drag, marker mode (outside calibration) moves the marker. It then shows
            ' the pointer position, converted by ToScaleX/ToScaleY, in the status bar.
            If Common.WindowManager.IsMarkerMode And AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Me.MoveMarker(e.X, e.Y)
                Dim steptext As String = Resources2.StringKeys.GetText("StatusBar_frmWinEditor", "DESTPOINT") & " " & Common.WindowManager.ToScaleX(e.X + 0).ToString & ", " & Common.WindowManager.ToScaleY(e.Y + 0).ToString
                AppContext2.AppContext.SetStatusText(steptext)
            End If
        End If
    End Sub

End Class
End Namespace
