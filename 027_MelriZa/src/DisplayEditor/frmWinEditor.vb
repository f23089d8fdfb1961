' Manages the in-place value editor that sits over a display control, the undo and redo snapshots
' of control settings, and the start of drag moves and resizes of selected controls. Each control
' key owns one ValueWriterClass in EditorsByKey, holding a text box and a slider;
' PlaceEditorControls creates or reuses it, and DisableOtherEditors and DestroyEditor turn it off
' or remove it. The undo and redo collections are keyed by FormStates(FormIndex).OperationIndex,
' which PushUndoState advances and CancelUndoState rolls back. The Begin* and Activate* methods
' use CalibrationTools.FlagBits, IsRunning and IsLocked as a shared mode flag, and the Start*
' methods reset them before aligning or sizing against a chosen control.
Imports TalvaLor
Imports MelriZa
Imports CalneZa
Imports App.DeviceStatus
Imports App.KnobControl
Imports MenuHelpers
Imports MelriZaCommon
Imports ApplicationRuntime
Imports PropertiesPanel

Namespace DisplayEditor
Partial Friend Class DisplayController
#Region " DECLARATIONS "
#End Region

#Region " DICHIARAZIONE FREEDOM "

    ''' <summary>
    ''' Opens the value editor for one control: it hides the form, leaves edit mode, clears the
    ''' selection, then creates or reuses the key's text box and slider. It places both over the
    ''' measure control and decides whether the slider is shown.
    ''' </summary>
    Public Sub PlaceEditorControls(ByRef MyctrlWin As CtrlWinClass)
        Dim PositionInformation As Rectangle
        Dim ValorePositionInformation As Rectangle
        Dim Modificato As Boolean

        Dim F_NewValueFromDevice As Font
        Dim CheckOneTimeAutoCenter As Boolean = False

        MyctrlWin.SmoothingLevel = 0

        FormController.HideForm(True)

        ' ToggleEditMode flips the mode, so it is called only when editing is on; the editor is
        ' therefore always placed with edit mode off.
        If FormStates(FormIndex).Modifica_Abilitata Then
            ToggleEditMode()
        End If

        DeselectAll()
        RefreshSelection(3, False)

        Dim myctrlTempo As Controllo_tipo_misura = GetMeasureControl(MyctrlWin.MyKeyInCollection, Modificato)

        ' The outer bounds of the measure control place the slider, and the text box is offset
        ' from them by the value child's own bounds.
        PositionInformation.X = myctrlTempo.Left
        PositionInformation.Y = myctrlTempo.Top
        PositionInformation.Width = myctrlTempo.Width
        PositionInformation.Height = myctrlTempo.Height

        ValorePositionInformation.X = myctrlTempo.MyValue.Left
        ValorePositionInformation.Y = myctrlTempo.MyValue.Top
        ValorePositionInformation.Width = myctrlTempo.MyValue.Width
        ValorePositionInformation.Height = myctrlTempo.MyValue.Height

        Dim New_ValueWriter As Boolean = False
        Dim ACurrentValueWriter As ValueWriterClass = Nothing


        ' One ValueWriterClass per control key. New_ValueWriter records whether it was just made,
        ' and later steps use it to run one-time setup only once.
        If (Not EditorsByKey.TryGetValue(MyctrlWin.MyKeyInCollection, ACurrentValueWriter)) Then
            ACurrentValueWriter = New ValueWriterClass(MyctrlWin.MyKeyInCollection)
            EditorsByKey.Add(MyctrlWin.MyKeyInCollection, ACurrentValueWriter)
            New_ValueWriter = True
        End If

        ACurrentValueWriter.Enabled = True

        Dim Freedom_TextBox As TextBox = EditorsByKey.Item(MyctrlWin.MyKeyInCollection).EditFreedomTextBox
        Dim Freedom_Slider As Controllo_SliderDouble = EditorsByKey.Item(MyctrlWin.MyKeyInCollection).EditFreedomSlider

        ' For a reused editor whose text box is hidden, the text is reloaded from the control, and
        ' the slider is re-centred on the current value further down.
        If Not New_ValueWriter Then
            If (Not Freedom_TextBox.Visible) Then
                Freedom_TextBox.Text = myctrlTempo.MyValueText
                CheckOneTimeAutoCenter = True
            End If
        Else
            ' The font is built from the family and size of the value child, so the text box
            ' matches the displayed value.
            F_NewValueFromDevice = New Font(myctrlTempo.MyValue.Font.FontFamily, myctrlTempo.MyValue.Font.Size)


            'TEXTBOX
            Freedom_TextBox.Name = "EditFreedom" & MyctrlWin.MyKeyInCollection
            Freedom_TextBox.TabStop = False
            Freedom_TextBox.Visible = False
            Freedom_TextBox.ForeColor = Color.White
            Freedom_TextBox.BackColor = Color.Blue
            Freedom_TextBox.Font = F_NewValueFromDevice
            Freedom_TextBox.Text = myctrlTempo.MyValueText

            ' Handlers are attached only when the editor is created. Reusing the editor attaches
            ' no second set, so each event fires its handler once.
            AddHandler Freedom_TextBox.DoubleClick, AddressOf OnTextBoxLeave
            AddHandler Freedom_TextBox.KeyPress, AddressOf OnTextBoxKeyPress
            AddHandler Freedom_TextBox.KeyDown, AddressOf OnCaretKeyDown
            AddHandler Freedom_TextBox.KeyUp, AddressOf OnTextBoxKeyUp
            AddHandler Freedom_TextBox.TextChanged, AddressOf OnTextBoxEnter
            AddHandler Freedom_TextBox.MouseWheel, AddressOf OnSliderMouseWheel
            AddHandler Freedom_TextBox.MouseDown, AddressOf OnTextBoxMiddleClick


            ' The whole text starts selected, so typing replaces the shown value.
            Freedom_TextBox.SelectionStart = 0
            Freedom_TextBox.SelectionLength = Freedom_TextBox.TextLength
            Freedom_TextBox.Tag = MyctrlWin.MyKeyInCollection
        End If

        ' The text box starts at the control's left plus the value's left edge, because
        ' ValorePositionInformation.X holds MyValue.Left. It takes the value's width and height.
        If Freedom_TextBox.Left <> PositionInformation.Left + ValorePositionInformation.Left Then
            Freedom_TextBox.Left = PositionInformation.Left + ValorePositionInformation.Left
        End If
        If Freedom_TextBox.Top <> PositionInformation.Top + ValorePositionInformation.Top Then
            Freedom_TextBox.Top = PositionInformation.Top + ValorePositionInformation.Top
        End If
        If Freedom_TextBox.Width <> ValorePositionInformation.Width Then
            Freedom_TextBox.Width = ValorePositionInformation.Width
        End If
        If Freedom_TextBox.Height <> ValorePositionInformation.Height Then
            Freedom_TextBox.Height = ValorePositionInformation.Height
        End If

        EditorsByKey.Item(MyctrlWin.MyKeyInCollection).EditFreedomTextBox = Freedom_TextBox

        ' Only a new text box is added to ContentPanel; a reused one is already there and is only
        ' brought to the front.
        If New_ValueWriter Then ContentPanel.Controls.Add(Freedom_TextBox)
        Freedom_TextBox.BringToFront()

        Freedom_TextBox.Visible = True
        Freedom_TextBox.BringToFront()
        Freedom_TextBox.Select()

        ' RefreshTimer runs while an editor is open; DisableOtherEditors switches it off again.
        RefreshTimer.Enabled = True

        Dim Show_sli As Boolean = False

        ' Show_sli starts False and is set by the conversion type. For 512, 768 or 1280 it becomes
        ' True only if the base name is non-empty and the filtered byte count is 1, 2, 4 or 8. For
        ' 1024 or any other type it stays False.
        Select Case MyctrlWin.CustomConversionANDType
            Case 512, 768, 1280
                'interrogo il flag ElfOriented per vedere se visualizzare o meno lo slider
                If MyctrlWin.DbMisBasePuro_get() <> "" Then
                    Dim NFV As Integer = AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(MyctrlWin, AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(MyctrlWin.DbMisBasePuro_get()).ElfOriented)
                    Select Case NFV
                        Case 1, 2, 4, 8
                            'visualizzo lo slider, pulsanti e possibilita poteziometro
                            Show_sli = True
                        Case Else
                            Show_sli = False
                    End Select
                End If

            Case 1024
                Show_sli = False
            ' For 0 or 256 the slider is shown unless DtbELFVarType is 3, in which case Show_sli
            ' keeps its False value.
            Case 0, 256
                'non nascondo lo slider se ho una check box a 3 stati
                Select Case MyctrlWin.DtbELFVarType
                    Case 3
                    Case Else
                        Show_sli = True
                End Select
            Case Else
                Show_sli = False
        End Select

        ' Even when the type allows a slider, it is shown only if the global ValueSliderEnabled
        ' equals 1, or, for controls with CustomSliderManagement, if their own SliderEnabled is
        ' set.
        If Show_sli Then
            If Not MyctrlWin.CustomSliderManagement Then
                Show_sli = (MelriZaCommonModule.ValueSliderEnabled = 1)
            Else
                Show_sli = MyctrlWin.SliderEnabled
            End If
        End If

        ' A reused slider keeps its range and is only moved to the scaled value when the text box
        ' was just re-opened.
        If Not New_ValueWriter Then
            If CheckOneTimeAutoCenter Then Freedom_Slider.SetSlidingFreedomValueDouble(MyctrlWin, MyctrlWin.Dato_ING_Scaled)
        Else

            ' A new slider is named and bound to this form index and control key before its events
            ' are wired.
            Freedom_Slider.Name = "Slif" & MyctrlWin.MyKeyInCollection
            Freedom_Slider.SetWindowIndexAndControlKey(FormIndex, MyctrlWin.MyKeyInCollection)

            Freedom_Slider.TabStop = False
            Freedom_Slider.Visible = False

            AddHandler Freedom_Slider.SD_MySlider_KeyPress, AddressOf OnSliderKeyPress
            AddHandler Freedom_Slider.SD_MySlider_ValueChanged, AddressOf OnSliderReleased

            AddHandler Freedom_Slider.GotFocus, AddressOf ApplySliderValue
            AddHandler Freedom_Slider.SD_MySlider_GotFocus, AddressOf OnSliderParentEvent
            AddHandler Freedom_Slider.LostFocus, AddressOf OnSliderFocusChanged

            ' If the min/max range cannot be set, the slider stays hidden whatever was decided
            ' above; otherwise it starts at the scaled value.
            If (Not Freedom_Slider.SetSlidingFreedomMinMaxDouble(MyctrlWin)) Then Show_sli = False Else Freedom_Slider.SetSlidingFreedomValueDouble(MyctrlWin, MyctrlWin.Dato_ING_Scaled)

        End If


        If Freedom_Slider.Left <> PositionInformation.Left Then Freedom_Slider.Left = PositionInformation.Left


        ' The slider goes one pixel above the control. Example: control Top 50 and slider Height
        ' 30 give 50-30-1 = 19. With control Top 10 the result is -21, so it drops below instead:
        ' with control Height 20 that is 10+20+1 = 31.
        Dim Calc As Integer = Freedom_Slider.Top
        If Calc <> (PositionInformation.Top - Freedom_Slider.Height - 1) Then Calc = PositionInformation.Top - Freedom_Slider.Height - 1
        If Calc < 0 Then Calc = PositionInformation.Top + PositionInformation.Height + 1
        If Freedom_Slider.Top <> Calc Then Freedom_Slider.Top = Calc

        If Freedom_Slider.Width <> PositionInformation.Width Then Freedom_Slider.Width = PositionInformation.Width
        ' The width follows the control but never goes under 100 pixels, so a narrow control still
        ' gets a usable slider.
        If Freedom_Slider.Width < 100 Then Freedom_Slider.Width = 100


        EditorsByKey.Item(MyctrlWin.MyKeyInCollection).EditFreedomSlider = Freedom_Slider

        If New_ValueWriter Then ContentPanel.Controls.Add(Freedom_Slider)
        Freedom_Slider.BringToFront()

        ' Visible changes only when the decision differs from the current state.
        If Freedom_Slider.Visible <> Show_sli Then
            Freedom_Slider.Visible = Show_sli
        End If
        Freedom_Slider.BringToFront()

    End Sub

    ''' <summary>
    ''' Turns off value editors in bulk. It stops the refresh timer and drops pending writes, then
    ''' goes through every editor whose control still exists. ForceDestroy_OnAbort removes each such
    ''' editor entirely. Otherwise the MyctrlWin editor is disabled and the ctrlwinSENDER editor is
    ''' left running. The others are disabled unless custom slider handling keeps a visible slider.
    ''' </summary>
    Public Sub DisableOtherEditors(Optional ByVal MyctrlWin As CtrlWinClass = Nothing, Optional ByVal ctrlwinSENDER As CtrlWinClass = Nothing, Optional ByVal ForceDestroy_OnAbort As Boolean = False)

        RefreshTimer.Enabled = False

        PendingWrites.Clear()

        ' Empty keys stand for a missing argument, so no editor key matches them.
        Dim ctrlsenderKey As String = ""
        If Not IsNothing(ctrlwinSENDER) Then
            ctrlsenderKey = ctrlwinSENDER.MyKeyInCollection
        End If

        Dim ctrlMysenderKey As String = ""
        If Not IsNothing(MyctrlWin) Then
            ctrlMysenderKey = MyctrlWin.MyKeyInCollection
        End If

        ' Nothing is done, and no keys are read, when no writer is enabled.
        If HasEnabledWriters() Then

            ' The loop runs over a copy of the keys because DestroyEditor removes dictionary
            ' entries, and removing from the dictionary while enumerating it would throw.
            Dim List_of_Freedoms As List(Of String) = EditorsByKey.Keys.ToList

            For Each value As String In List_of_Freedoms
                Dim bPresent As Boolean = False
                Dim ctrlwinSender_FromKeys As CtrlWinClass = CalibrationTools.FindControlByKey(value, bPresent)

                ' Editors whose control is no longer found are skipped and left exactly as they
                ' are.
                If bPresent Then

                    If ForceDestroy_OnAbort Then
                        EditorsByKey.Item(value).disabilitaOggettiFreedomAssociatiAlControllo()
                        DestroyEditor(value)

                    Else
                        ' If MyctrlWin and ctrlwinSENDER carry the same key, this branch wins and
                        ' the editor is disabled.
                        If value = ctrlMysenderKey Then
                            EditorsByKey.Item(value).disabilitaOggettiFreedomAssociatiAlControllo()
                        Else
                            If value = ctrlsenderKey Then
                                'non disabilito il freedom del controllo sender
                            Else
                                ' With CustomSliderManagement and SliderNonAutomaticDisabling, a
                                ' visible slider stays up and only its text box is hidden. A
                                ' hidden slider lets the whole editor be disabled.
                                If ctrlwinSender_FromKeys.CustomSliderManagement Then
                                    If ctrlwinSender_FromKeys.SliderNonAutomaticDisabling Then
                                        Dim To_Disable As Boolean = True
                                        Dim MyFreeSlider As Controllo_SliderDouble
                                        MyFreeSlider = EditorsByKey.Item(value).EditFreedomSlider
                                        If MyFreeSlider.Visible Then
                                            To_Disable = False
                                            EditorsByKey.Item(value).EditFreedomTextBox.Visible = False
                                        End If
                                        If To_Disable Then EditorsByKey.Item(value).disabilitaOggettiFreedomAssociatiAlControllo()

                                    Else
                                        EditorsByKey.Item(value).disabilitaOggettiFreedomAssociatiAlControllo()
                                    End If
                                Else
                                    EditorsByKey.Item(value).disabilitaOggettiFreedomAssociatiAlControllo()
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Removes both editor controls from ContentPanel and forgets the key, so the next
    ''' PlaceEditorControls for it builds a new writer and wires its handlers again. The key must be
    ''' present in EditorsByKey.
    ''' </summary>
    Private Sub DestroyEditor(ByVal value As String)

        ContentPanel.Controls.Remove(EditorsByKey.Item(value).EditFreedomTextBox)
        ContentPanel.Controls.Remove(EditorsByKey.Item(value).EditFreedomSlider)
        EditorsByKey.Remove(value)
    End Sub

    ''' <summary>
    ''' Reloads settings from the database into the selected controls, the AlignToDB-flagged ones,
    ''' or both. Each match gets an undo snapshot first. If the reload reports a change, the control
    ''' is laid out again and a redo snapshot is pushed; if not, the undo snapshot is withdrawn.
    ''' </summary>
    Public Sub ApplyChangesToSelection(ByVal AlignSelected As Boolean, ByVal AlignToDB As Boolean)
        ' Not binds before And, so this exits only when AlignSelected is requested and nothing is
        ' selected. HasSelection is evaluated in every case, because And does not short-circuit.
        If Not HasSelection() And AlignSelected Then Exit Sub

        Dim Modifica_avvenuta As Boolean = False
        Dim AtLeastOne As Boolean = False

        For Each ctrlWin_from_Collection As CtrlWinClass In ControlCache(FormIndex).Values

            'REALIZZO MODIFICA?
            If (ctrlWin_from_Collection.Selected And AlignSelected) _
            Or (ctrlWin_from_Collection.AlignToDB And AlignToDB) Then

                'realizzo modifica
                PushUndoState(ctrlWin_from_Collection)

                Dim ShowWarningMessage As Boolean = False
                ' ShowWarningMessage is set by the load and marks a control whose settings
                ' changed.
                CalibrationTools.LoadControlFromDatabase(ctrlWin_from_Collection, False, ShowWarningMessage)
                If ShowWarningMessage Then AtLeastOne = True
                '**** WARNING MESSAGE
                If ShowWarningMessage Then
                    ' The three text widths are zeroed before the relayout, so the knob range or
                    ' gauge scale recalculated by type is applied on freshly measured text.
                    ctrlWin_from_Collection.LarghezzaTesto1 = 0
                    ctrlWin_from_Collection.LarghezzaTesto2 = 0
                    ctrlWin_from_Collection.LarghezzaTestoV = 0
                    Select Case ctrlWin_from_Collection.tipo
                        Case 6
                            KnobController.RecalculateKnobRange(FormIndex, ctrlWin_from_Collection)
                        Case 5
                            ApplicationRuntime.PollingModule.ComputeGaugeScale(FormIndex, ctrlWin_from_Collection)
                    End Select
                    LayoutDisplayControl(True, ctrlWin_from_Collection, -1, False, True, True)


                    Select Case ctrlWin_from_Collection.tipo
                        Case 11, 13
                            RefreshMemoryDump(ctrlWin_from_Collection, False)
                    End Select

                    PushRedoState(ctrlWin_from_Collection)

                Else
                    ' The reload changed nothing, so the snapshot pushed above is removed and
                    ' OperationIndex rolls back.
                    CancelUndoState()

                End If

            End If
        Next
        ' The form-wide refresh, the Modified flag and the realignment of other displays run only
        ' if at least one control changed. The results of the two update calls are not used.
        If AtLeastOne Then
            'forza la veloce rinfrescata del controllo device diverso
            FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
            CalibrationTools.UpdateCommunicationEnabled(FormIndex)
            KnobController.HandleKnobLinkState()
            UpdateStatusItems()
            Modified = True
            If AlignSelected Then
                'reset old multiple selection
                PendingItems.Clear()
                RefreshSelection(3, False)
            End If

            'forza il riallineamento degli altri display
            If UpdateOutsideControls(True, False) Then
            End If

            If UpdateStackedControls(True) Then
            End If

        End If

    End Sub

    ''' <summary>
    ''' Starts a new undo step. OperationIndex goes up by one, and entries from position Count down
    ''' to the new index are removed before the clone is stored. Example: index 3 and 5 entries make
    ''' the new index 4; positions 5 and 4 are dropped, and the snapshot is added under key "4".
    ''' </summary>
    Public Sub PushUndoState(ByVal MyctrlWin As CtrlWinClass)
        FormStates(FormIndex).OperationCounter = FormStates(FormIndex).OperationIndex + 1
        FormStates(FormIndex).OperationIndex = FormStates(FormIndex).OperationCounter
        Dim MyMoViEdIt As New UndoRedoClass
        MyMoViEdIt.CtrlWinCfg = MyctrlWin.Clone
        Dim totitems As Integer = UndoCollection.Count
        ' Counting downwards keeps positions still to be removed from shifting. When Count is
        ' below the new index, nothing is removed.
        For numelem As Integer = totitems To FormStates(FormIndex).OperationIndex Step -1
            UndoCollection.Remove(numelem)
        Next
        ' Str puts a leading space before a positive number, so Trim is needed for the key to read
        ' "4" and not " 4".
        UndoCollection.Add(MyMoViEdIt, Trim(Str(FormStates(FormIndex).OperationIndex)))
    End Sub


    ''' <summary>
    ''' Must directly follow a PushUndoState: it removes the last entry and lowers OperationIndex by
    ''' one, undoing both effects of that push.
    ''' </summary>
    Public Sub CancelUndoState()
        UndoCollection.Remove(UndoCollection.Count)
        FormStates(FormIndex).OperationCounter = FormStates(FormIndex).OperationIndex - 1
        FormStates(FormIndex).OperationIndex = FormStates(FormIndex).OperationCounter
    End Sub

    ''' <summary>
    ''' Stores the state after a change under the current OperationIndex, after trimming the redo
    ''' entries from Count down to that index. Unlike PushUndoState, it does not move the index.
    ''' </summary>
    Public Sub PushRedoState(ByVal MyctrlWin As CtrlWinClass)
        Dim MyMoViEdIt As New UndoRedoClass
        MyMoViEdIt.CtrlWinCfg = MyctrlWin.Clone
        Dim totitems As Integer = RedoCollection.Count
        For numelem As Integer = totitems To FormStates(FormIndex).OperationIndex Step -1
            RedoCollection.Remove(numelem)
        Next
        ' If Add fails, for example on a duplicate key, the message goes to SuperDebugPrint and
        ' this step has no redo snapshot.
        Try
            RedoCollection.Add(MyMoViEdIt, Trim(Str(FormStates(FormIndex).OperationIndex)))
        Catch ex As System.Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' With a selection present, sets FlagBits 3 and IsRunning, hides the move handle and asks the
    ''' user for a destination control. The matching Start* method later resets the flags.
    ''' </summary>
    Public Sub ActivateControlMode()
        If Not HasSelection() Then Exit Sub
        'abilita modifiche
        CalibrationTools.FlagBits = 3
        CalibrationTools.IsRunning = True
        ShowMoveHandle(False)
        AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub

    ''' <summary>
    ''' Same as ActivateControlMode but with FlagBits 4.
    ''' </summary>
    Public Sub ActivateMoveMode()
        If Not HasSelection() Then Exit Sub
        CalibrationTools.FlagBits = 4
        CalibrationTools.IsRunning = True
        ShowMoveHandle(False)
        AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub
    ''' <summary>
    ''' Same as ActivateControlMode but with FlagBits 5.
    ''' </summary>
    Public Sub ActivateEditMode()
        If Not HasSelection() Then Exit Sub
        CalibrationTools.FlagBits = 5
        CalibrationTools.IsRunning = True
        ShowMoveHandle(False)
        AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub

    ''' <summary>
    ''' Ends the pick mode by clearing FlagBits and IsRunning, showing the handle and clearing the
    ''' status. It then aligns the selection's left edges to activectrlWin.
    ''' </summary>
    Public Sub StartEditingControl(ByVal activectrlWin As CtrlWinClass)
        CalibrationTools.FlagBits = 0
        CalibrationTools.IsRunning = False
        ShowMoveHandle(True)
        AppContext.ClearStatusText()

        AlignSelectedLeft(activectrlWin)

    End Sub

    ''' <summary>
    ''' Same reset as StartEditingControl, then aligns the selection's top edges to activectrlWin.
    ''' </summary>
    Public Sub StartValueEditing(ByVal activectrlWin As CtrlWinClass)
        CalibrationTools.FlagBits = 0
        CalibrationTools.IsRunning = False
        ShowMoveHandle(True)
        AppContext.ClearStatusText()

        AlignSelectedTop(activectrlWin)

    End Sub
    ''' <summary>
    ''' Same reset as StartEditingControl, then gives the selection the size of activectrlWin.
    ''' </summary>
    Public Sub StartSliderEditing(ByVal activectrlWin As CtrlWinClass)
        CalibrationTools.FlagBits = 0
        CalibrationTools.IsRunning = False
        ShowMoveHandle(True)
        AppContext.ClearStatusText()

        MatchSelectedSize(activectrlWin)


    End Sub

    ''' <summary>
    ''' Prepares a drag move of the whole selection. It records each control's offset from the
    ''' selection's bounding rectangle, covers that rectangle with FrontPictureBox and sets FlagBits
    ''' 1 with IsLocked. MoveSelectedItems then rebuilds positions from those offsets.
    ''' </summary>
    Public Sub BeginMoveSelection()
        ' No move starts in calibration communication mode, while either lock is held, or while a
        ' pick mode is running. Selection markers are hidden before the selection check, so they
        ' are hidden even when the method then exits for lack of a selection.
        If FormStates(FormIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then Exit Sub
        If IsLocked Then Exit Sub
        If CalibrationTools.IsLocked Then Exit Sub
        If CalibrationTools.IsRunning Then Exit Sub
        HideSelectionMarkers()
        If Not HasSelection() Then Exit Sub

        Dim MyX_del_rettangolo_dei_controlli_selezionati As Integer
        Dim MyY_del_rettangolo_dei_controlli_selezionati As Integer
        Dim MyLarg_del_rettangolo_dei_controlli_selezionati As Integer
        Dim MyHeig_del_rettangolo_dei_controlli_selezionati As Integer


        'resetta gli OverlapControl
        For Each ctrlwin As CtrlWinClass In ControlCache(FormIndex).Values
            ' The selected controls are hidden during the drag and made visible again in
            ' MoveSelectedItems.
            If ctrlwin.Selected Then
                Dim ctrl As System.Windows.Forms.Control = New System.Windows.Forms.Control
                Dim bFound As Boolean
                TryGetControl(ctrlwin.MyKeyInCollection, bFound, ctrl)
                If bFound Then
                    ctrl.Visible = False
                End If
            End If
        Next


        PendingItems.Clear()
        HideHighlight()

        ' MinLimitsSel fills the selection's bounding rectangle through its ByRef arguments.
        MinLimitsSel(MyX_del_rettangolo_dei_controlli_selezionati, MyY_del_rettangolo_dei_controlli_selezionati, MyLarg_del_rettangolo_dei_controlli_selezionati, MyHeig_del_rettangolo_dei_controlli_selezionati)

        For Each ctrlWin As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrlWin.Selected Then
                'punto di riferimento:  per ogni punto di riferimento
                ctrlWin.dx_vertice_selezione = ctrlWin.posx - MyX_del_rettangolo_dei_controlli_selezionati * AppContext.ScaleX
                ctrlWin.dy_vertice_selezione = ctrlWin.posy - MyY_del_rettangolo_dei_controlli_selezionati * AppContext.ScaleY
            End If
        Next

        ' FrontPictureBox covers the same rectangle that the hook bounds below describe.
        FrontPictureBox.Left = MyX_del_rettangolo_dei_controlli_selezionati
        FrontPictureBox.Top = MyY_del_rettangolo_dei_controlli_selezionati

        FrontPictureBox.Width = MyLarg_del_rettangolo_dei_controlli_selezionati
        FrontPictureBox.Height = MyHeig_del_rettangolo_dei_controlli_selezionati

        ' The hook bounds are the rectangle's edges: min from X and Y, max from X plus width and Y
        ' plus height.
        CalibrationTools.HookConfig.minx = MyX_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.miny = MyY_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.maxy = MyY_del_rettangolo_dei_controlli_selezionati + MyHeig_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.maxx = MyX_del_rettangolo_dei_controlli_selezionati + MyLarg_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.Offset = FormIndex

        FrontPictureBox.SendToBack()
        FrontPictureBox.Show()

        ' FlagBits 1 marks a move, unlike 2 for a resize. IsLocked blocks another
        ' BeginMoveSelection until it is released.
        CalibrationTools.FlagBits = 1
        CalibrationTools.IsLocked = True
        AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT"))

        ' Edit mode is switched on if it is off, the reverse of what PlaceEditorControls does.
        If Not FormStates(FormIndex).Modifica_Abilitata Then ToggleEditMode()
    End Sub

    ''' <summary>
    ''' Places each selected, line-compatible control at its stored offset plus the new origin.
    ''' Example: offset 100, actionX 150 and ScaleX 2 give posx 400. Each moved control is laid out
    ''' with the current FlagBits.
    ''' </summary>
    Public Sub MoveSelectedItems(ByVal actionX As Integer, ByVal actionY As Integer, Optional ByVal undorefresh As Boolean = False)

        For Each ctrlwincfg_temp As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrlwincfg_temp.Selected Then
                If AreLineSettingsCompatible(ctrlwincfg_temp) Then
                    If Not undorefresh Then PushUndoState(ctrlwincfg_temp)

                    If Not undorefresh Then
                        ' undorefresh leaves positions as they are and records no undo or redo
                        ' snapshot.
                        ctrlwincfg_temp.posx = ctrlwincfg_temp.dx_vertice_selezione + actionX * AppContext.ScaleX
                        ' posy is rebuilt the same way from dy_vertice_selezione and ScaleY.
                        ctrlwincfg_temp.posy = ctrlwincfg_temp.dy_vertice_selezione + actionY * AppContext.ScaleY
                    End If

                    Dim ctrl As System.Windows.Forms.Control = New System.Windows.Forms.Control
                    Dim bFound As Boolean
                    TryGetControl(ctrlwincfg_temp.MyKeyInCollection, bFound, ctrl)
                    ' The redo snapshot is taken only when the window control exists and was laid
                    ' out again.
                    If bFound Then
                        ctrl.Visible = True
                        LayoutDisplayControl(False, ctrlwincfg_temp, CalibrationTools.FlagBits, False, True, True)
                        If Not undorefresh Then PushRedoState(ctrlwincfg_temp)
                    End If

                End If


            End If

        Next

        Modified = True

        ' In undorefresh mode the selection is cleared afterwards. The active control and pending
        ' items are dropped only when ResolveKind is non-zero.
        If undorefresh Then
            DeselectAll()
            If ResolveKind() <> 0 Then
                FormController.ActiveControl = Nothing
                PendingItems.Clear()
            End If
        End If

        ' A non-zero ResolveKind refreshes the whole layout; zero instead realigns outside and
        ' stacked controls, ignoring their results.
        If ResolveKind() <> 0 Then

            RefreshLayout(False, False)

        Else

            If UpdateOutsideControls(True, False) Then
                'forza la veloce rinfrescata del controllo device diverso
            End If

            If UpdateStackedControls(True) Then
            End If
        End If

        RefreshSelection(3, False)

    End Sub

    ''' <summary>
    ''' Prepares a resize of the selection the same way BeginMoveSelection prepares a move, but
    ''' without its mode and lock checks and without hiding the selected controls.
    ''' </summary>
    Public Sub BeginResizeSelection()
        If Not HasSelection() Then Exit Sub

        PendingItems.Clear()

        Dim MyX_del_rettangolo_dei_controlli_selezionati As Integer = 0
        Dim MyY_del_rettangolo_dei_controlli_selezionati As Integer = 0
        Dim MyLarg_del_rettangolo_dei_controlli_selezionati As Integer = 0
        Dim MyHeig_del_rettangolo_dei_controlli_selezionati As Integer = 0

        MinLimitsSel(MyX_del_rettangolo_dei_controlli_selezionati, MyY_del_rettangolo_dei_controlli_selezionati, MyLarg_del_rettangolo_dei_controlli_selezionati, MyHeig_del_rettangolo_dei_controlli_selezionati)

        For Each ctrlWin As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrlWin.Selected Then
                'punto di riferimento:  per ogni punto di riferimento
                ctrlWin.dx_vertice_selezione = ctrlWin.posx - MyX_del_rettangolo_dei_controlli_selezionati * AppContext.ScaleX
                ctrlWin.dy_vertice_selezione = ctrlWin.posy - MyY_del_rettangolo_dei_controlli_selezionati * AppContext.ScaleY
            End If
        Next

        FrontPictureBox.Left = MyX_del_rettangolo_dei_controlli_selezionati
        FrontPictureBox.Top = MyY_del_rettangolo_dei_controlli_selezionati

        FrontPictureBox.Width = MyLarg_del_rettangolo_dei_controlli_selezionati
        FrontPictureBox.Height = MyHeig_del_rettangolo_dei_controlli_selezionati

        CalibrationTools.HookConfig.minx = MyX_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.miny = MyY_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.maxy = MyY_del_rettangolo_dei_controlli_selezionati + MyHeig_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.HookConfig.maxx = MyX_del_rettangolo_dei_controlli_selezionati + MyLarg_del_rettangolo_dei_controlli_selezionati
        CalibrationTools.Offset = FormIndex

        FrontPictureBox.SendToBack()
        FrontPictureBox.Show()

        ' FlagBits 2 marks a resize. IsLocked is set as in BeginMoveSelection, so a move cannot
        ' start while it lasts.
        CalibrationTools.FlagBits = 2
        CalibrationTools.IsLocked = True

        AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT"))
    End Sub
#End Region

End Class
End Namespace
