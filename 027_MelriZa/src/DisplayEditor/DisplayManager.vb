' Builds the editor's on-screen widgets from CtrlWinClass descriptors and routes their mouse
' events back to those descriptors. BuildControl chooses a widget class from the descriptor's tipo
' code, positions it from scaled coordinates, and wires DoubleClick and MouseDown on the widget
' and on its inner parts. It then registers the widget in ControlsByKey and ContentPanel. Handlers
' on inner parts climb the Parent chain to the outer widget. The outer widget's handler reads
' CtrlWinKey and resolves the descriptor with CalibrationTools.FindControlByKey, then selects it,
' raises a popup request, opens the command panel, places an inline value editor or toggles a
' command. Most of these paths first check the FormStates entry chosen by FormIndex, which must
' report the form as fully loaded.
Imports TalvaLor
Imports MelriZa
Imports DevComponents.DotNetBar
Imports App.DeviceStatus
Imports App.KnobControl
Imports AccessControl
Imports PotentiometerCalibration
Imports MainWindow
Imports DialogService
Imports MelriZaCommon

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Index into MelriZaCommonModule.FormStates that every loaded, frozen and edit-enabled check
    ''' in this class reads. It is also passed to the constructor of the calibration array widget.
    ''' </summary>
    Public FormIndex As Short

    ''' <summary>
    ''' Dispatches on b.tipo. Codes 3, 7, 8, 9, 10 and 12 return without creating anything, and a
    ''' code matched by no Case also creates nothing. Every created widget except the calibration
    ''' array is placed at the descriptor's posx/posy divided by the global scale factors and
    ''' rounded by CInt. For example, posx 300 with ScaleX 1.5 gives Left 200.
    ''' </summary>
    Public Sub BuildControl(ByVal b As CtrlWinClass)
        Select Case b.tipo
            ' Codes 103, 1, 2 and 11 share the measure widget. The handlers that later decide
            ' between a command, an inline edit and the command panel tell these codes apart by
            ' tipo.
            Case Is = 103, 1, 2, 11
                Dim measureControl As New Controllo_tipo_misura With {.TabStop = False, .CtrlWinKey = b.MyKeyInCollection, .Left = CInt(b.posx / AppContext.AppContext.ScaleX), .Top = CInt(b.posy / AppContext.AppContext.ScaleY)}
                ' The title and auxiliary text forward double clicks to OnMeterDoubleClick. The
                ' value text has its own route through ProcessValueEdit, so a double click on the
                ' value can start an inline edit instead of opening the panel.
                AddHandler measureControl.DoubleClick, AddressOf Me.OnMeterDoubleClick
                AddHandler measureControl.MyTitle.DoubleClick, AddressOf Me.OnTitleTextDoubleClick
                AddHandler measureControl.MyValue.DoubleClick, AddressOf Me.OnValueTextDoubleClick
                AddHandler measureControl.MyAuxiliaryText.DoubleClick, AddressOf Me.OnAuxTextDoubleClick
                AddHandler measureControl.MouseDown, AddressOf Me.OnMeterMouseDown
                AddHandler measureControl.MyTitle.MouseDown, AddressOf Me.OnTitleTextMouseDown
                AddHandler measureControl.MyValue.MouseDown, AddressOf Me.OnValueTextMouseDown
                AddHandler measureControl.MyAuxiliaryText.MouseDown, AddressOf Me.OnAuxTextMouseDown
                ' The widget is registered under the same key it stores in CtrlWinKey. Handlers
                ' read that key back to find the descriptor, and a descriptor key can find its
                ' widget again.
                ControlsByKey.Add(measureControl, b.MyKeyInCollection)
                ' The widget becomes visible only once it is added to ContentPanel, and its
                ' Left/Top are measured inside that panel.
                ContentPanel.Controls.Add(measureControl)
            Case Is = 13
                Dim dumpControl = New Controllo_tipo_memorydump With {.TabStop = False, .CtrlWinKey = b.MyKeyInCollection, .Left = CInt(b.posx / AppContext.AppContext.ScaleX), .Top = CInt(b.posy / AppContext.AppContext.ScaleY)}
                With dumpControl
                    ' The dump title shows the descriptor's CustomTitle. The measure widget's
                    ' texts are not set here.
                    .MyMemoryDumpTitle.Text = b.CustomTitle
                    AddHandler .DoubleClick, AddressOf Me.OnMemoryDumpDoubleClick
                    AddHandler .MyLayout.DoubleClick, AddressOf Me.OnLayoutDoubleClick
                    AddHandler .MyMemoryDumpTitle.DoubleClick, AddressOf Me.OnDumpTitleDoubleClick
                    AddHandler .MyDump.DoubleClick, AddressOf Me.OnDataGridDoubleClick
                    AddHandler .MouseDown, AddressOf Me.OnMemoryDumpMouseDown
                    AddHandler .MyLayout.MouseDown, AddressOf Me.OnDumpLayoutMouseDown
                    AddHandler .MyMemoryDumpTitle.MouseDown, AddressOf Me.OnLabelMouseDown
                    AddHandler .MyDump.MouseDown, AddressOf Me.OnDataGridMouseDown
                    ControlsByKey.Add(dumpControl, b.MyKeyInCollection)
                    ContentPanel.Controls.Add(dumpControl)
                End With

            Case Is = 6
                ' Each rebuild resets the descriptor's stored last potentiometer value string to
                ' the literal NONE.
                b.LastF4ValorePotComeStringa_ING = "NONE"
                Dim potControl = New Controllo_tipo_potenziometro With {.TabStop = False, .CtrlWinKey = b.MyKeyInCollection, .Left = CInt(b.posx / AppContext.AppContext.ScaleX), .Top = CInt(b.posy / AppContext.AppContext.ScaleY)}
                With potControl
                    .MyPotTitle.Text = b.CustomTitle
                    ' The initial value text is 0.0. When UMisEn is nonzero the auxiliary text is
                    ' appended as a suffix, so a CustomAuxiliaryText of bar shows 0.0 bar.
                    If b.UMisEn <> 0 Then
                        .MyValueText = "0.0 " + b.CustomAuxiliaryText
                    Else
                        .MyValueText = "0.0"
                    End If
                    ' Inner parts of the potentiometer are wired one by one: layout, side grid,
                    ' cursor layout, title, value and cursor. This lets a click on any of them
                    ' reach the potentiometer-level handlers.
                    AddHandler .DoubleClick, AddressOf Me.HandlePotentiometerClick
                    AddHandler .MyLayout.DoubleClick, AddressOf Me.EditorIndicator_Click
                    AddHandler .MySideGrid.DoubleClick, AddressOf Me.ForwardGridClick
                    AddHandler .MyCursorLayout.DoubleClick, AddressOf Me.TableLayoutPanel_MClick
                    AddHandler .MyPotTitle.DoubleClick, AddressOf Me.ForwardLabelClick
                    AddHandler .MyPotValue.DoubleClick, AddressOf Me.ForwardTextBoxClick
                    AddHandler .MyCursor.DoubleClick, AddressOf Me.ForwardGaugeClick
                    AddHandler .MouseDown, AddressOf Me.HandlePotentiometerMouseDown
                    AddHandler .MyLayout.MouseDown, AddressOf Me.EditorIndicator_MouseDown
                    AddHandler .MySideGrid.MouseDown, AddressOf Me.ForwardGridMouseDown
                    AddHandler .MyCursorLayout.MouseDown, AddressOf Me.ForwardPanelMouseDown
                    AddHandler .MyPotTitle.MouseDown, AddressOf Me.ForwardLabelMouseDown
                    AddHandler .MyPotValue.MouseDown, AddressOf Me.ForwardTextBoxMouseDown
                    AddHandler .MyCursor.MouseDown, AddressOf Me.HandleGaugeMouseDown
                    ControlsByKey.Add(potControl, b.MyKeyInCollection)
                    ContentPanel.Controls.Add(potControl)
                    ' After a potentiometer is added while the knob link is communicating, a
                    ' duplicate variable in the calibration table stops the link. The flag is
                    ' cleared before HandleKnobLinkState runs, so that call sees the link as off.
                    ' The pot command is then switched off and message 97 is shown as a warning.
                    If KnobController.IsCommunicating = True Then
                        If CalibrationTableTools.HasDuplicateVariable() Then
                            KnobController.IsCommunicating = False
                            KnobController.HandleKnobLinkState()
                            MainWindowModule.SetPotCommandOff()
                            DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.Exclamation, 97, Nothing)
                        End If
                    End If

                End With

            Case Is = 4
                ' The LED starts with coloreled_interno set to -1 before any state has been
                ' applied to it.
                Dim ledControl = New Controllo_tipo_led With {.coloreled_interno = -1, .TabStop = False, .CtrlWinKey = b.MyKeyInCollection, .Left = CInt(b.posx / AppContext.AppContext.ScaleX), .Top = CInt(b.posy / AppContext.AppContext.ScaleY)}
                With ledControl
                    AddHandler .MyTitle.DoubleClick, AddressOf Me.OnLedTitleDoubleClick
                    AddHandler .MouseDown, AddressOf Me.HandleLedMouseDown
                    AddHandler .MyLed.MouseDown, AddressOf Me.ForwardLedMouseDown
                    AddHandler .DoubleClick, AddressOf Me.HandleLedClick
                    AddHandler .MyLed.DoubleClick, AddressOf Me.ForwardLedClick
                    AddHandler .MyTitle.MouseDown, AddressOf Me.OnLedTitleMouseDown
                    ControlsByKey.Add(ledControl, b.MyKeyInCollection)
                    ContentPanel.Controls.Add(ledControl)
                End With

            Case Is = 5
                Dim gaugeControl = New Controllo_tipo_Gauge With {.TabStop = False, .CtrlWinKey = b.MyKeyInCollection, .Left = CInt(b.posx / AppContext.AppContext.ScaleX), .Top = CInt(b.posy / AppContext.AppContext.ScaleY)}
                With gaugeControl

                    ' The gauge exposes custom events for its inner gauge instead of child
                    ' controls. Its mouse-down and double-click reach this class through
                    ' MyGauge_MouseDown_Event and MyGauge_DoubleClick_Event.
                    AddHandler .MouseDown, AddressOf Me.HandleGaugeMouseDownFromChild
                    AddHandler .MyGauge_MouseDown_Event, AddressOf Me.OnGaugeMouseDownEvent
                    AddHandler .DoubleClick, AddressOf Me.GaugeMtype_Click
                    AddHandler .MyGauge_DoubleClick_Event, AddressOf Me.ForwardGaugeClickToHandler

                    ControlsByKey.Add(gaugeControl, b.MyKeyInCollection)
                    ContentPanel.Controls.Add(gaugeControl)
                End With

            ' Type 3 produces no widget in this builder.
            Case Is = 3
                Return

            Case Is = 7
                Return

            ' Types 8, 9, 10 and 12 likewise produce no widget here.
            Case Is = 8, 9, 10, 12
                Return

            Case Is = 104, 105
                ' The condition is constant, so the block always runs for codes 104 and 105.
                If True Then

                    ' The calibration array receives FormIndex at construction. Unlike the other
                    ' widgets it ignores posx/posy: it is set to 0,0 and docked to the top of the
                    ' panel.
                    Dim arrayControl As New Controllo_tipo_CalibrationArray(FormIndex)
                    With arrayControl
                        .CtrlWinKey = b.MyKeyInCollection
                        .Left = 0
                        .Top = 0
                        ' Only mouse-down and key-down are wired here. A double click on the array
                        ' reaches none of the handlers in this class.
                        AddHandler .CalibrationArray_MouseDown_SWFMEA, AddressOf OnArrayMouseDown
                        AddHandler .KeyDownPre, AddressOf Me.HandleKeyDown
                        .Dock = DockStyle.Top
                        ControlsByKey.Add(arrayControl, b.MyKeyInCollection)
                        ContentPanel.Controls.Add(arrayControl)
                        ' The layout is refreshed only after the array has been docked and added,
                        ' so the refresh sees it in ContentPanel.
                        Me.RefreshLayoutForMode(True)
                    End With
                End If
                Return
        End Select
    End Sub


#Region "****************************** EVENTO INNESCATO SU MOUSE DOWN ***********************"

    ''' <summary>
    ''' Dump grid mouse-down climbs grid, then TableLayoutPanel, then memory-dump widget. e is
    ''' forwarded unchanged, so its X/Y stay relative to the grid that was clicked.
    ''' </summary>
    Public Sub OnDataGridMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        Try
            ' Either cast in this chain throws InvalidCastException if a parent is not of the
            ' expected type. Only this grid route swallows that exception; the label and layout
            ' routes let it propagate.
            Call OnDumpLayoutMouseDown(CType(b, DataGridView).Parent, e)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The label's Parent must be the dump's TableLayoutPanel, because OnDumpLayoutMouseDown casts
    ''' it to that type.
    ''' </summary>
    Public Sub OnLabelMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        OnDumpLayoutMouseDown(CType(b, LabelX).Parent, e)
    End Sub

    '*****************************


    Public Sub OnDumpLayoutMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        OnMemoryDumpMouseDown(CType(b, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' The memory dump is gated by CanHandleMouse, while OnMeterMouseDown checks the form-loaded
    ''' flag instead. A right click raises a popup; any other button just selects the descriptor.
    ''' </summary>
    Public Sub OnMemoryDumpMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        If Not CanHandleMouse() Then Return

        ' The widget's CtrlWinKey is the bridge back to the descriptor stored in CalibrationTools.
        Dim key = CType(b, Controllo_tipo_memorydump).CtrlWinKey
        Dim selected = CalibrationTools.FindControlByKey(key, False)
        Dim isFound As Boolean

        If e.Button = System.Windows.Forms.MouseButtons.Right Then

            ' Selecting only when nothing is selected lets a right click over an existing
            ' selection keep it as the target of the popup.
            If CountSelected() = 0 Then SelectControl(selected)

            Dim relatedControl As New System.Windows.Forms.Control
            ' isFound alone decides whether a popup is raised. When no widget is registered for
            ' the key, the right click does nothing beyond the selection above.
            Call TryGetControl(selected.MyKeyInCollection, isFound, relatedControl)
            If isFound Then
                ' The popup position is the widget's Left plus the click offset. For example, Left
                ' 120 and e.X 15 give 135 in ContentPanel coordinates.
                RaisePopupRequest(b, relatedControl.Left + e.X, relatedControl.Top + e.Y)
            End If

        Else
            SelectControl(selected)
        End If

    End Sub

    ''' <summary>
    ''' Double clicks on the dump's grid and title climb to the layout and then to
    ''' OnMemoryDumpDoubleClick, following the same parent chain as mouse-down.
    ''' </summary>
    Public Sub OnDataGridDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        OnLayoutDoubleClick(CType(b, DataGridView).Parent, e)
    End Sub

    Public Sub OnDumpTitleDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        OnLayoutDoubleClick(CType(b, LabelX).Parent, e)
    End Sub

    Public Sub OnLayoutDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        OnMemoryDumpDoubleClick(CType(b, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Ignores double clicks until the form is fully loaded, then opens the command panel for the
    ''' dump's descriptor.
    ''' </summary>
    Public Sub OnMemoryDumpDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        With MelriZaCommonModule.FormStates(FormIndex)
            If Not .FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return
        End With

        Dim key As String = CType(b, Controllo_tipo_memorydump).CtrlWinKey
        Dim selected = CalibrationTools.FindControlByKey(key, False)
        Call OpenCommandPanel(selected)

    End Sub

    ''' <summary>
    ''' Opens the command and programming panel by selecting b and refreshing the selection in mode
    ''' 2. The refresh runs only after every gate has passed.
    ''' </summary>
    Public Sub OpenCommandPanel(ByVal b As CtrlWinClass)
        '-------------------------------------
        'APRE IL PANNELLO COMANDI E PROGRAMMAZIONE
        '***********************************************************
        '*******************************************************
        '-------------------------------------
        If Not MelriZaCommonModule.FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return

        ' While any inline value writer is enabled, the panel does not open, so an edit in
        ' progress is not disturbed.
        If HasEnabledWriters() Then Return

        ' And evaluates both sides, and the method returns only when editing is off and
        ' PrintQuality is 0. For example, with editing off and PrintQuality 1 it continues, and
        ' the next line switches edit mode on before selecting.
        If Not MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata And MelriZaCommonModule.PrintQuality = 0 Then Return
        If Not MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then ToggleEditMode()

        SelectControl(b)
        RefreshSelection(2, False)

    End Sub

#End Region

#Region "******************************* DOPPIO CLICK ***************************************"
    '*******************************************************************
    '*******************************************************************
    '******************DOPPIO CLICK *****************************************
    '*******************************************************************
    Public Sub OnCommandImageMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        ' The picture box's Parent must be a measure widget, whose key yields the descriptor and
        ' its command image settings.
        Dim c As Controllo_tipo_misura = CType(CType(b, PictureBox).Parent, Controllo_tipo_misura)
        Dim ctrlKey As String = c.CtrlWinKey
        Dim key As String = ctrlKey
        Dim selected = CalibrationTools.FindControlByKey(key, False)

        ' Only clicks near the image centre count. For type 0 the hit box is CommandSize square.
        ' For other types its half width shrinks to 48 percent of CommandSize/2. For example, with
        ' CommandSize 40 and a 100-pixel-wide image, type 0 accepts X 30 to 70 and other types
        ' accept about 40.4 to 59.6.
        If selected.CommandImage_Type = 0 Then
            If Math.Abs((e.X - CType(b, PictureBox).Width / 2)) > ((selected.CommandSize / 2) * 1) Then Return
            If Math.Abs((e.Y - CType(b, PictureBox).Height / 2)) > ((selected.CommandSize / 2) * 1) Then Return
        Else
            If Math.Abs((e.X - CType(b, PictureBox).Width / 2)) > ((selected.CommandSize / 2) * CDbl(48 / 100)) Then Return
            If Math.Abs((e.Y - CType(b, PictureBox).Height / 2)) > ((selected.CommandSize / 2) * 1) Then Return
        End If

        ' Only the left button toggles the command. Any click inside the hit box, of either
        ' button, is still forwarded below, so it also selects or opens the popup.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ToggleCommand(selected)
        End If

        OnMeterMouseDown(CType(b, PictureBox).Parent, e)

    End Sub

#Region "****************************** COMANDO SIMPLE ON OFF ***************************************"

    ''' <summary>
    ''' Toggles an on/off command on b once every gate passes: the form is loaded, calibration is
    ''' neither locked nor running, commands are permitted, the grid is visible, and the last read
    ''' of b succeeded. Nothing happens unless b.CommandEnabled is set.
    ''' </summary>
    Public Sub ToggleCommand(ByVal b As CtrlWinClass)
        '-------------------------
        With MelriZaCommonModule.FormStates(FormIndex)
            If Not .FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return
        End With
        If CalibrationTools.IsLocked Then Return

        If CalibrationTools.IsRunning Then Return

        If Not EditPermissions.CanSendCommands Then Return

        If Not MelriZaCommonModule.IsGridVisible Then Return

        If Not b.RisultatoUltimaLettura Then Return

        If b.CommandEnabled Then
            ' Open inline writers are closed first, so a command and an inline edit are never
            ' active at the same time.
            If HasEnabledWriters() Then Call DisableOtherEditors(b, Nothing, False)

            'GESTIONE COMANDO ON/OFF
            If CStr(b.BitSequence) = "" Then
                Dim commandValue As String = ""
                Dim Send_Selection_Data As String = ""

                ' With both ON and OFF values set, the next value is the opposite of
                ' LastAssignedSwitchStatus: 1 sends OFF and 0 sends ON. Any other status sends
                ' nothing. When ON is empty, neither branch runs and nothing is pushed.
                If CStr(b.CommandValue_ON) <> "" And CStr(b.CommandValue_OFF.Trim) <> "" Then
                    If b.LastAssignedSwitchStatus = 1 Then
                        commandValue = b.CommandValue_OFF
                        PushHistory(b, commandValue)

                    ElseIf b.LastAssignedSwitchStatus = 0 Then
                        commandValue = b.CommandValue_ON
                        PushHistory(b, commandValue)

                    Else
                        'NON FARE NULLA
                    End If

                ElseIf CStr(b.CommandValue_ON) <> "" And CStr(b.CommandValue_OFF.Trim) = "" Then
                    ' With only an ON value, every toggle sends ON whatever the current status.
                    commandValue = b.CommandValue_ON
                    PushHistory(b, commandValue)
                End If

            Else
                ' With a bit sequence the command is applied to individual bits through
                ' ApplyBitFlags instead of sending a whole value. It uses the same 1 to off and 0
                ' to on mapping, and other statuses do nothing.
                Dim bitSequence As String = b.BitSequence
                If b.LastAssignedSwitchStatus = 1 Then
                    ApplyBitFlags(b, bitSequence, BitOperation.SETATO_OFF)

                ElseIf b.LastAssignedSwitchStatus = 0 Then
                    ApplyBitFlags(b, bitSequence, BitOperation.SETATO_ON)

                End If
            End If

        End If

    End Sub

#End Region

#End Region

#Region "****************************** EVENTO INNESCATO SU MOUSE DOWN ***********************"

    '***********************************************************
    '******************** GESTIONE EVENTI IN MOUSE DOWN ************************
    Public Sub OnTitleTextMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        OnMeterMouseDown(CType(b, TextBox).Parent, e)
    End Sub

    ''' <summary>
    ''' Mouse-downs on the measure widget's text boxes are forwarded to OnMeterMouseDown, which
    ''' requires the text box's Parent to be the measure widget.
    ''' </summary>
    Public Sub OnAuxTextMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        OnMeterMouseDown(CType(b, TextBox).Parent, e)
    End Sub

    Public Sub OnValueTextMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        OnMeterMouseDown(CType(b, TextBox).Parent, e)
    End Sub

    ''' <summary>
    ''' The LED title forwards to HandleLedMouseDown with its parent LED widget.
    ''' </summary>
    Public Sub OnLedTitleMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        HandleLedMouseDown(CType(b, TextBox).Parent, e)
    End Sub


    ''' <summary>
    ''' The calibration array reacts only to the right button, with a popup at its own Left plus the
    ''' click offset. It does not select or look up a descriptor, and left clicks are ignored.
    ''' </summary>
    Public Sub OnArrayMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        If Not CanHandleMouse() Then Return

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim relatedControl As System.Windows.Forms.Control = CType(b, System.Windows.Forms.Control)
            RaisePopupRequest(b, relatedControl.Left + e.X, relatedControl.Top + e.Y)

        End If
    End Sub

    ''' <summary>
    ''' Measure widget mouse-down: a right click selects if nothing is selected, then raises a popup
    ''' at the widget position. Any other button manages inline editors before selecting the
    ''' descriptor.
    ''' </summary>
    Public Sub OnMeterMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU MOUSE DOWN 
        'e VIENE PASSATO IL BOTTONE SINISTRO O DESTRO DEL MOUSE
        '-------------------------------------------------
        With MelriZaCommonModule.FormStates(FormIndex)
            If Not .FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return
        End With
        Dim key = CType(b, Controllo_tipo_misura).CtrlWinKey
        Dim selected = CalibrationTools.FindControlByKey(key, False)
        Dim isFound As Boolean

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then SelectControl(selected)

            Dim relatedControl As New System.Windows.Forms.Control
            Call TryGetControl(selected.MyKeyInCollection, isFound, relatedControl)
            If isFound Then
                RaisePopupRequest(b, relatedControl.Left + e.X, relatedControl.Top + e.Y)
            End If

        Else
            ' When writers are open and this descriptor's editor text box is visible, the click is
            ' ignored, so clicking inside an active edit keeps it. Otherwise the other editors are
            ' closed and, when CanEditValue allows it, an editor is placed on this descriptor.
            If HasEnabledWriters() Then
                Dim isEditorVisible As Boolean = False
                If Me.EditorsByKey.ContainsKey(selected.MyKeyInCollection) Then
                    Dim editorTextBox = EditorsByKey(selected.MyKeyInCollection).EditFreedomTextBox
                    isEditorVisible = editorTextBox.Visible
                End If
                If isEditorVisible Then Return

                Call DisableOtherEditors(Nothing, selected, False)

                If Me.CanEditValue(selected) Then
                    Call PlaceEditorControls(selected)
                End If
            End If
            ' Selection happens on every non-right click that reached this point, whether or not
            ' an editor was placed.
            SelectControl(selected)

        End If

    End Sub
#End Region

#Region "****************************** MOSTRA COMANDI ***************************************"

    Public Sub OnTitleTextDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        OnMeterDoubleClick(CType(b, TextBox).Parent, e)
    End Sub


    Public Sub OnAuxTextDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        OnMeterDoubleClick(CType(b, TextBox).Parent, e)
    End Sub


    Public Sub OnLedTitleDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        HandleLedClick(CType(b, TextBox).Parent, e)
    End Sub

#End Region

#Region "******************************* DOPPIO CLICK MISURA MY VALUE *******************************"
    ''' <summary>
    ''' A double click on the value text goes to ProcessValueEdit, which may start an inline edit
    ''' before it falls back to the command panel.
    ''' </summary>
    Public Sub OnValueTextDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        'SUB INNESCATA SU DOPPIO CLICK
        '-------------------------------------------------
        Dim ctrlKey = CType(CType(b, TextBox).Parent, Controllo_tipo_misura).CtrlWinKey
        Dim key As String = ctrlKey
        Dim selected = CalibrationTools.FindControlByKey(key, False)

        Call ProcessValueEdit(selected)
    End Sub

    ''' <summary>
    ''' Returns True only when every gate passes for a descriptor without a command. The gates are:
    ''' form loaded and not frozen, value edits and commands permitted, calibration neither locked
    ''' nor running, grid visible, and last read successful. In addition, tipo must be 2, 11 or 103
    ''' and BitSequence must be empty.
    ''' </summary>
    Public Function CanEditValue(ByVal b As CtrlWinClass) As Boolean
        '------------------------------
        '------------------------------------------
        If Not MelriZaCommonModule.FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return False

        If MelriZaCommonModule.FormStates(FormIndex).Frozen Then Return False

        If Not EditPermissions.CanEditValues Then Return False

        If CalibrationTools.IsLocked Then Return False

        If CalibrationTools.IsRunning Then Return False

        If Not EditPermissions.CanSendCommands Then Return False

        If Not MelriZaCommonModule.IsGridVisible Then Return False

        If Not b.RisultatoUltimaLettura Then Return False

        ' Command descriptors are excluded because their clicks are handled by ToggleCommand
        ' instead.
        If b.CommandEnabled Then Return False
        'GESTIONE COMANDO
        Select Case b.tipo
            Case Is = 2, 11, 103
                ' For types 2, 11 or 103 with a non-empty BitSequence, the Select ends without a
                ' Return and the function yields its default False.
                If CStr(b.BitSequence) = "" Then
                    Return True
                End If
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Double click on a measure value. When CanEditValue allows it, an editor is placed if the
    ''' writer is disabled, or the other editors are closed if it is already enabled; either way the
    ''' method then returns. Otherwise it falls back to the command panel. For example, a type 1
    ''' measure is never editable here, so a double click opens the panel.
    ''' </summary>
    Public Sub ProcessValueEdit(ByVal b As CtrlWinClass)
        '-------------------------------------
        'COMANDO RAPIDO IN DOPPIO CLICK 
        'SE ESISTE SI APRE IL PANNELLO VALORI DI MISURA
        '-------------------------------------

        If Not MelriZaCommonModule.FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Return
        If MelriZaCommonModule.FormStates(FormIndex).Frozen Then Return
        If Not EditPermissions.CanEditValues Then Return

        If CalibrationTools.IsLocked Then Return

        If CalibrationTools.IsRunning Then Return

        Dim isWriterEnabled As Boolean = False
        Dim writer As ValueWriterClass = Nothing
        ' A descriptor with no registered writer is treated as having a disabled writer, so
        ' editable descriptors get one placed.
        If Not Me.EditorsByKey.TryGetValue(b.MyKeyInCollection, writer) Then
            isWriterEnabled = False
        Else
            isWriterEnabled = writer.Enabled
        End If

        If Me.CanEditValue(b) Then
            If Not isWriterEnabled Then
                PlaceEditorControls(b)
            Else
                DisableOtherEditors(b, Nothing, False)
            End If

            Return
        End If


        Call OpenIfPresent(b)
    End Sub

    ''' <summary>
    ''' Guards OpenCommandPanel against a Nothing descriptor, for instance when a key lookup found
    ''' none.
    ''' </summary>
    Public Sub OpenIfPresent(ByVal b As CtrlWinClass)
        '-------------------------------------
        '-------------------------------------------------------------
        If b IsNot Nothing Then
            OpenCommandPanel(b)
        End If
    End Sub

#End Region

#Region "******************************* DOPPIO CLICK PULSANTE *******************************"
    '*******************************************************************
    '*******************************************************************
    '******************DOPPIO CLICK *****************************************
    '*******************************************************************
    Public Sub OnMeterDoubleClick(ByVal b As Object, ByVal e As EventArgs)
        '-------------------------------------------------
        Dim selected As CtrlWinClass = Nothing
        ' The title and auxiliary texts also reach this handler through their parent. The panel
        ' opens only if the key resolves to a descriptor.
        Dim ctrlKey As String = CType(b, Controllo_tipo_misura).CtrlWinKey
        selected = CalibrationTools.FindControlByKey(ctrlKey, False)
        If selected IsNot Nothing Then Call OpenCommandPanel(selected)

    End Sub

#End Region

End Class
End Namespace
