' Editing operations for one window's controls, all working over the shared
' AppContext.AppState.AllControls collection filtered by this window's WindowIndex and, mostly, by
' the Selected flag. Three selected RGB controls can be read or written as one Color, and selected
' controls can be counted, removed or realigned to the database. Inline value editing places a
' text box and an optional slider over a control, and PrepareUndoRedo ends it before history is
' replayed. Undo and redo rebuild controls from cloned snapshots indexed by the per-window
' OperationIndex and finish with RefreshView, which recomputes status rows, symbols and selection.
' ConfirmSaveChanges checks geometry and data changes and may ask the user, reporting a cancel
' through its ByRef flag.
Imports CalneZa.CommonModuleAC
Imports TalvaLor, DorroLio

Namespace DeviceWindows
    Partial Friend Class CalibrationLayout

        ''' <summary>
        ''' Builds a Color from the selected COLORRGB controls tagged RED, GREEN and BLUE
        ''' (case-insensitive) and returns True only when exactly three controls in this window are
        ''' selected and all three channels were found; zone is assigned even when the result is
        ''' False, with any missing channel left at 0.
        ''' </summary>
        Public Function TryReadSelectedColor(ByRef zone As Color) As Boolean
            Dim result As Boolean = False
            ' Counts every selected control in the window, whatever its type, so a fourth selected
            ' control of any kind makes the result False.
            Dim nControlsMatched As Integer = 0

            Dim redFound As Boolean = False, greenFound As Boolean = False, blueFound As Boolean = False
            Dim valueRed As Byte, valueGreen As Byte, valueBlue As Byte

            For Each c As CtrlWinClass In AppContext.AppState.AllControls
                If c.windowindex = WindowIndex Then
                    If c.Selected Then
                        nControlsMatched = nControlsMatched + 1
                        If c.tipo = CtrlWinClass.CONTROLTIPO.COLORRGB Then
                            If c.CustomAuxiliaryText.ToUpper = "RED" Then
                                redFound = True
                                Try
                                    ' CByte rounds the scaled value and throws for anything
                                    ' outside 0..255, e.g. 255.4 gives 255 but 256 throws; the
                                    ' catch then returns False without touching zone.
                                    valueRed = CByte(c.Dato_ING_Scaled)
                                Catch ex As System.Exception
                                    SuperDebugPrint(ex.Message)
                                    Return False
                                End Try

                            End If
                            If c.CustomAuxiliaryText.ToUpper = "GREEN" Then
                                greenFound = True
                                Try
                                    valueGreen = CByte(c.Dato_ING_Scaled)
                                Catch ex As System.Exception
                                    SuperDebugPrint(ex.Message)
                                    Return False
                                End Try
                            End If
                            If c.CustomAuxiliaryText.ToUpper = "BLUE" Then
                                blueFound = True
                                Try
                                    valueBlue = CByte(c.Dato_ING_Scaled)
                                Catch ex As System.Exception
                                    SuperDebugPrint(ex.Message)
                                    Return False
                                End Try
                            End If

                        End If
                    End If
                End If
            Next
            ' RGB packs the channels into an OLE color integer, which FromOle turns back into a
            ' Color, e.g. 10, 20, 30 yields R=10, G=20, B=30.
            zone = ColorTranslator.FromOle(RGB(valueRed, valueGreen, valueBlue))
            result = (nControlsMatched = 3) And redFound And greenFound And blueFound

            Return result
        End Function


        ''' <summary>
        ''' Inverse of TryReadSelectedColor: each selected COLORRGB control tagged RED, GREEN or
        ''' BLUE gets the matching channel written as decimal text, e.g. "128", through
        ''' ChangeControlValue; untagged or other-type selected controls are left alone.
        ''' </summary>
        Public Sub ApplySelectedColor(ByVal color As Color)
            For Each c As CtrlWinClass In AppContext.AppState.AllControls
                If c.windowindex = WindowIndex Then
                    If c.Selected Then
                        If c.tipo = CtrlWinClass.CONTROLTIPO.COLORRGB Then
                            If c.CustomAuxiliaryText.ToUpper = "RED" Then
                                ChangeControlValue(c, color.R.ToString)
                            End If
                            If c.CustomAuxiliaryText.ToUpper = "GREEN" Then
                                ChangeControlValue(c, color.G.ToString)
                            End If
                            If c.CustomAuxiliaryText.ToUpper = "BLUE" Then
                                ChangeControlValue(c, color.B.ToString)
                            End If

                        End If
                    End If
                End If
            Next


        End Sub


        ''' <summary>
        ''' Stops at the first selected control in this window, so the cost is at most one pass.
        ''' </summary>
        Public Function HasSelectedControl() As Boolean
            For Each c As CtrlWinClass In AppContext.AppState.AllControls
                If c.windowindex = WindowIndex Then
                    If c.Selected Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' Unlike HasSelectedControl, this always walks the whole collection to count selected
        ''' controls in the window.
        ''' </summary>
        Public Function CountSelectedControls() As Short
            Dim mynNumber As Short = 0
            For Each c As CtrlWinClass In AppContext.AppState.AllControls
                If c.windowindex = WindowIndex Then
                    If c.Selected Then
                        mynNumber = CShort(mynNumber + 1)
                    End If
                End If
            Next
            Return mynNumber
        End Function

        ''' <summary>
        ''' Order matters: the control leaves the array and is marked not updatable before its
        ''' on-screen control is looked up by MyKeyInCollection, removed from Screen and from
        ''' ControlsByKey, recorded in history and finally disposed.
        ''' </summary>
        Public Sub RemoveControl(ByVal c As CtrlWinClass)
            RemoveControlFromArray(c)
            c.CtrlAggiornabile = False

            ' Requires that ControlsByKey holds an entry for the key; the cast assumes it is a
            ' WinForms Control.
            Dim ctrl As Control = CType(ControlsByKey.Item(c.MyKeyInCollection), Control)
            Screen.Controls.Remove(ctrl)
            ControlsByKey.Remove(c.MyKeyInCollection)
            RecordRedo(c)
            Common.WindowManager.DisposeControl(c)
        End Sub

        ''' <summary>
        ''' Removes each selected control of this window, then refreshes once at the end rather than
        ''' per control.
        ''' </summary>
        Public Sub RemoveSelectedControls()
            For Each x As CtrlWinClass In AppContext.AppState.AllControls
                If x.windowindex = WindowIndex Then
                    If x.Selected Then
                        RemoveControl(x)
                    End If
                End If

            Next
            RefreshView(False)
        End Sub


        ''' <summary>
        ''' Recomputes everything derived from the window's control set; callers run it after
        ''' adding, removing or restoring controls so indexes, status rows, images and symbols match
        ''' the new set.
        ''' </summary>
        Public Sub RefreshView(ByVal focusEditor As Boolean)
            RecalculateMaxIndex(WindowIndex)
            Common.WindowManager.CheckUpdatableControls(WindowIndex)
            Common.WindowManager.RedetermineImages(WindowIndex)
            ControlValidation.BitMaskHelper.SortVisibleControls()
            UpdateGroupStatus()
            Common.WindowManager.SetZoneRegions()
            UpdateCustomSymbols()
            Common.WindowManager.UpdateThresholdSymbols()
            Common.WindowManager.UpdateSymbolDrawing()
            Common.WindowManager.UpdatePollingFunctions()
            Common.WindowManager.UpdateGaugeZones()
            ' A nonzero display mode also forces the window's controls to be rebuilt.
            If GetDisplayMode() <> 0 Then
                RebuildWindowControls(False, False)
            End If

            ' Clearing the selected window and pending updates before RebuildSelection keeps stale
            ' selection data from being redrawn.
            FormManagement.FormManager.SelectedWindow = Nothing
            PendingUpdates.Clear()
            RebuildSelection(3, False)
            If focusEditor Then
                FocusFirstEditor()
            End If

            If SelectOutsideControls(True, False) Then

            End If
            If SelectStackedControls(True) Then

            End If
        End Sub


        ''' <summary>
        ''' Nothing happens at OperationIndex 0; otherwise the snapshot stored under the current
        ''' index is replayed and the index drops by one, so index N means N recorded operations are
        ''' in effect.
        ''' </summary>
        Public Sub UndoLastOperation()
            If AppContext.AppState.DisplayStates(WindowIndex).OperationIndex > 0 Then

                PrepareUndoRedo()

                Dim tmpctrl As CtrlWinClass
                ' Str puts a leading space before positive numbers and Trim removes it, so index 3
                ' looks up key "3"; the entry is cloned so the stored snapshot is not changed by
                ' what follows.
                tmpctrl = CType(_undoHistory.Item(Trim(Str(AppContext.AppState.DisplayStates(WindowIndex).OperationIndex))), MelriZa.UndoRedoClass).CtrlWinCfg.Clone()
                ' The device object GUID is cleared on the restored copy.
                tmpctrl.CalibrazionePassaggio.ECTObjectGUID = ""
                Dim addflag As Boolean
                ' An updatable snapshot is reinserted: any live control already using the key is
                ' removed and disposed first, so AllControls.Add and BuildControl do not meet an
                ' existing entry for it.
                If tmpctrl.CtrlAggiornabile Then
                    If HasKeyInWindow(tmpctrl.MyKeyInCollection) Then
                        Dim ctrl As Control = CType(ControlsByKey.Item(tmpctrl.MyKeyInCollection), Control)
                        Screen.Controls.Remove(ctrl)
                        ControlsByKey.Remove(tmpctrl.MyKeyInCollection)
                        Common.WindowManager.DisposeControl(tmpctrl)
                    End If
                    AppContext.AppState.AllControls.Add(tmpctrl, tmpctrl.MyKeyInCollection)
                    BuildControl(tmpctrl.MyKeyInCollection)
                    Dim ctlwin As New Control
                    ' addflag reports whether a built control exists for the key; only then is it
                    ' shown, arranged and, for calibration tables, re-enabled and clicked.
                    TryGetControl(tmpctrl.MyKeyInCollection, addflag, ctlwin)
                    If addflag Then
                        ctlwin.Visible = True

                        '----------aggiornamento variabili DA Display-----------------
                        ArrangeControl(False, tmpctrl, -1, False, True, True)
                        AppContext.AppState.DisplayStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
                        Select Case tmpctrl.tipo
                            Case CtrlWinClass.CONTROLTIPO.TABELLACALIBRAZIONE
                                ControlValidation.BitMaskHelper.EnableChildrenByWriteStatus(WindowIndex, tmpctrl)
                                OnControlClicked(tmpctrl)


                            Case Else


                        End Select
                    End If
                Else
                    Dim ctrl As Control = CType(ControlsByKey.Item(tmpctrl.MyKeyInCollection), Control)
                    Screen.Controls.Remove(ctrl)
                    ControlsByKey.Remove(tmpctrl.MyKeyInCollection)
                    Common.WindowManager.DisposeControl(tmpctrl)
                End If
                AppContext.AppState.DisplayStates(WindowIndex).OperationIndex = CShort(AppContext.AppState.DisplayStates(WindowIndex).OperationIndex - 1)
                UpdateUndoRedoItems()
                RefreshView(False)

            End If
        End Sub


        ''' <summary>
        ''' Discards pending entries through ClearEntries.
        ''' </summary>
        Public Sub CancelEdit()

            ClearEntries()
        End Sub
        ''' <summary>
        ''' Run before every undo or redo: ends inline value editing, clears and redraws the
        ''' selection and hides the properties panel so none of them point at a control about to be
        ''' replaced.
        ''' </summary>
        Public Sub PrepareUndoRedo()
            EndValueEdit()

            ClearSelection()
            RebuildSelection(3, False)
            FormManagement.FormManager.HideProperties(True)
        End Sub
        ''' <summary>
        ''' Mirror of UndoLastOperation with one difference in order: the index is raised first and
        ''' the redo snapshot at the new index is replayed, e.g. at index 2 of 4 redo applies entry
        ''' "3" and leaves index 3.
        ''' </summary>
        Public Sub Redo()
            ' OperationCounter is the upper bound; at index equal to the counter there is nothing
            ' to redo.
            If AppContext.AppState.DisplayStates(WindowIndex).OperationIndex < AppContext.AppState.DisplayStates(WindowIndex).OperationCounter Then
                PrepareUndoRedo()
                AppContext.AppState.DisplayStates(WindowIndex).OperationIndex = CShort(AppContext.AppState.DisplayStates(WindowIndex).OperationIndex + CShort(1))

                Dim tmpctrl As CtrlWinClass
                tmpctrl = CType(_redoHistory.Item(Trim(Str(AppContext.AppState.DisplayStates(WindowIndex).OperationIndex))), MelriZa.UndoRedoClass).CtrlWinCfg.Clone()
                tmpctrl.CalibrazionePassaggio.ECTObjectGUID = ""
                Dim addflag As Boolean
                If tmpctrl.CtrlAggiornabile Then
                    If HasKeyInWindow(tmpctrl.MyKeyInCollection) Then
                        Dim ctrl As Control = CType(ControlsByKey.Item(tmpctrl.MyKeyInCollection), Control)
                        Screen.Controls.Remove(ctrl)
                        ControlsByKey.Remove(tmpctrl.MyKeyInCollection)
                        Common.WindowManager.DisposeControl(tmpctrl)
                    End If
                    AppContext.AppState.AllControls.Add(tmpctrl, tmpctrl.MyKeyInCollection)
                    BuildControl(tmpctrl.MyKeyInCollection)
                    Dim ctlwin As New Control
                    TryGetControl(tmpctrl.MyKeyInCollection, addflag, ctlwin)
                    If addflag Then
                        ctlwin.Visible = True

                        '----------aggiornamento variabili DA Display-----------------
                        ArrangeControl(True, tmpctrl, -1, False, True, True)
                        AppContext.AppState.DisplayStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

                        Select Case tmpctrl.tipo
                            Case CtrlWinClass.CONTROLTIPO.TABELLACALIBRAZIONE
                                ControlValidation.BitMaskHelper.EnableChildrenByWriteStatus(WindowIndex, tmpctrl)
                                OnControlClicked(tmpctrl)


                            Case Else


                        End Select
                    End If
                Else
                    Dim ctrl As Control = CType(ControlsByKey.Item(tmpctrl.MyKeyInCollection), Control)
                    Screen.Controls.Remove(ctrl)
                    ControlsByKey.Remove(tmpctrl.MyKeyInCollection)
                    Common.WindowManager.DisposeControl(tmpctrl)
                End If
                UpdateUndoRedoItems()
                RefreshView(False)
            End If
        End Sub


        ''' <summary>
        ''' For each status row from index 1 (index 0 is skipped) the row is marked used, and its
        ''' status strip item made visible, only if some updatable control in this window has that
        ''' row's measure; an empty StatusRows array with upper bound 0 runs neither loop.
        ''' </summary>
        Public Sub UpdateGroupStatus()
            Dim ii As Integer
            Dim nready As Short

            For ii = 1 To UBound(StatusRows)

                nready = 0

                For Each x As CtrlWinClass In AppContext.AppState.AllControls
                    If x.windowindex = WindowIndex Then
                        If x.CtrlAggiornabile Then
                            If x.DbMisBasePuro_get = StatusRows(ii).Measure Then
                                nready = 1
                                Exit For
                            End If
                        End If
                    End If
                Next
                If nready = 0 Then
                    StatusRows(ii).Used = False
                    ' Assumes the screen holds a StatusStrip named "info" whose item indexes line
                    ' up with StatusRows.
                    CType(Screen.Controls("info"), StatusStrip).Items(ii).Visible = False
                Else
                    StatusRows(ii).Used = True
                    CType(Screen.Controls("info"), StatusStrip).Items(ii).Visible = True
                End If
            Next

            ' Second pass tags each matching control with its row index; if one measure appears in
            ' several rows, the last row wins.
            For ii = 1 To UBound(StatusRows)
                For Each x As CtrlWinClass In AppContext.AppState.AllControls
                    If x.windowindex = WindowIndex Then
                        If x.CtrlAggiornabile Then
                            If x.DbMisBasePuro_get = StatusRows(ii).Measure Then
                                x.CommIdListIndex = ii
                            End If
                        End If
                    End If
                Next
            Next


        End Sub


        ''' <summary>
        ''' abortop is set True only when the user picks Cancel, which is offered only when
        ''' SaveConfigConfirmation is off; callers should stop their operation when it comes back
        ''' True.
        ''' </summary>
        Public Sub ConfirmSaveChanges(ByVal NoChildCancel As Boolean, ByRef abortop As Boolean)
            Dim result As MsgBoxResult
            Dim st1 As Integer
            Dim st2 As Integer
            Dim st3 As Integer
            Dim st4 As Integer

            abortop = False
            ' The geometry check runs only when data is not already marked modified, and when
            ' NoChildCancel is False or the window is in calibration mode; Not binds tighter than
            ' And, and VB's And evaluates both sides.
            If Not AppContext.AppState.DisplayStates(WindowIndex).StatoDatiModificati And (Not NoChildCancel Or AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                Dim ext As String
                Select Case AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ext = ".CDB"
                    Case Else
                        ext = ".WDB"
                End Select
                ' Reads the stored window bounds from the database file; the comparison below
                ' treats st1..st4 as left, top, width and height.
                If Common.WindowManager.ReadScreenBounds(Trim(AppContext.AppState.DisplayStates(WindowIndex).Databasepath) + "\" + Trim(AppContext.AppState.DisplayStates(WindowIndex).DatabaseName) + ext, st1, st2, st3, st4) Then
                    ' Any bound difference counts, e.g. stored left 10 against current left 12:
                    ' calibration windows are saved at once with no prompt, other windows are only
                    ' flagged modified so the prompt below appears.
                    If st2 <> AppContext.AppState.Layouts(WindowIndex).get_Top() Or st1 <> AppContext.AppState.Layouts(WindowIndex).get_Left() Or st4 <> AppContext.AppState.Layouts(WindowIndex).get_Height() Or st3 <> AppContext.AppState.Layouts(WindowIndex).get_Width() Then
                        If AppContext.AppState.DisplayStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            Common.WindowManager.SaveDisplay(WindowIndex, False, False)
                        Else
                            AppContext.AppState.DisplayStates(WindowIndex).StatoDatiModificati = True
                        End If

                    End If

                End If
            End If


            ' A frozen window never prompts, even with modified data.
            If AppContext.AppState.DisplayStates(WindowIndex).StatoDatiModificati And (Not AppContext.AppState.DisplayStates(WindowIndex).Frozen) Then
                Dim mstyle As MsgBoxStyle
                If Common.WindowManager.SaveConfigConfirmation Then
                    mstyle = MsgBoxStyle.YesNo
                Else
                    mstyle = MsgBoxStyle.YesNoCancel
                End If
                Dim nameString() As String

                nameString = New String() {}
                ' The window title in parentheses is passed to the message; the child form is cast
                ' to the native or Metro type by the MetroUI setting, falling back to the panel's
                ' text, else an empty array.
                If ChildForm IsNot Nothing Then
                    If Not Appearance.AppearanceSettings.MetroUI Then

                        nameString = New String() {" (" + CType(ChildForm, MelriZa.ChildForm_NATIVE).Text + ")"}
                    Else
                        nameString = New String() {" (" + CType(ChildForm, MelriZa.ChildForm_METRO).Text + ")"}
                    End If
                Else
                    If FallbackPanel IsNot Nothing Then
                        nameString = New String() {" (" + FallbackPanel.Text + ")"}

                    End If
                End If

                result = MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.WarningGenericCode, AppContext2.AppContext.VarModifiedMessage, AppContext2.AppContext.VarModifiedMessageTitle, AppContext.AppState.DialogOwner, mstyle, 9, nameString)
                ' Yes saves; No leaves the data unsaved and abortop False.
                If result = MsgBoxResult.Yes Then
                    Common.WindowManager.SaveDisplay(WindowIndex, False, False)
                End If
                If result = MsgBoxResult.Cancel Then
                    abortop = True
                    Exit Sub
                End If

            End If


        End Sub


        ''' <summary>
        ''' Opens inline value editing on a control: clears selection and properties, sets
        ''' EditFreedomFlag (which EndValueEdit checks), keeps a clone in EditedControl with
        ''' smoothing off and overlays a text box on the control's value label.
        ''' </summary>
        Public Sub BeginValueEdit(ByRef c As CtrlWinClass)
            Dim myrectcontrolmove As Rectangle
            Dim myrecttextmove As Rectangle
            Dim isFound As Boolean

            FormManagement.FormManager.HideProperties(True)
            ClearSelection()
            RebuildSelection(3, False)
            AppContext.AppState.DisplayStates(WindowIndex).EditFreedomFlag = True

            EditedControl = c.Clone()
            EditedControl.SmoothingLevel = 0

            Dim facepro As Font
            Dim textpro As String

            ' isFound is not checked; the measure's geometry is used as returned.
            Dim ect As MelriZa.Controllo_tipo_misura = GetMeasure(c.MyKeyInCollection, isFound)
            myrectcontrolmove.X = ect.Left
            myrectcontrolmove.Y = ect.Top
            myrectcontrolmove.Width = ect.Width
            myrectcontrolmove.Height = ect.Height
            myrecttextmove.X = ect.MyValue.Left
            myrecttextmove.Y = ect.MyValue.Top
            myrecttextmove.Width = ect.MyValue.Width
            myrecttextmove.Height = ect.MyValue.Height
            facepro = New Font(ect.MyValue.Font.FontFamily, ect.MyValue.Font.Size)
            textpro = ect.MyValueText

            ' The value label's position is relative to its control, so the offsets are added,
            ' e.g. control at (100,50) and label at (10,5) put the text box at (110,55).
            _valueTextBox.Left = myrectcontrolmove.Left + myrecttextmove.Left
            _valueTextBox.Top = myrectcontrolmove.Top + myrecttextmove.Top
            _valueTextBox.Width = myrecttextmove.Width
            _valueTextBox.Height = myrecttextmove.Height
            _valueTextBox.Font = facepro
            _valueTextBox.Text = textpro
            ' Selecting the whole text lets typing replace the old value at once.
            _valueTextBox.SelectionStart = 0
            _valueTextBox.SelectionLength = _valueTextBox.TextLength
            _valueTextBox.Visible = True
            _valueTextBox.BringToFront()
            _valueTextBox.Select()
            _pollTimer.Enabled = True

            Dim isSpecialSlGDM As Boolean = False
            ' Picks slider mode by conversion type: 0, 256 and 1536 follow ValueSliderMode = 1;
            ' 512, 768 and 1280 do so only when the variable filters to 1, 2, 4 or 8 bytes; 1024
            ' and all other types never show the slider.
            Select Case c.CustomConversionANDType
                Case 512, 768, 1280
                    ' With an empty base measure the flag keeps its initial False.
                    If c.DbMisBasePuro_get <> "" Then
                        Dim nBytes As Integer = AppContext2.AppContext.CommDevices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(c, AppContext2.AppContext.CommDevices(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).ElfOriented)
                        Select Case nBytes
                            Case 1, 2, 4, 8
                                ' This assigns the result of comparing ValueSliderMode with 1, not
                                ' a second assignment.
                                isSpecialSlGDM = AppContext.AppState.ValueSliderMode = 1
                            Case Else
                                isSpecialSlGDM = False
                        End Select
                    End If
                Case 1024
                    isSpecialSlGDM = False
                Case 0, 256, 1536
                    isSpecialSlGDM = AppContext.AppState.ValueSliderMode = 1
                Case Else
                    isSpecialSlGDM = False
            End Select

            ' The slider sits one pixel above the control, or one pixel below it when that would
            ' go off the top, e.g. a 20-high slider over a control at top 10 would land at -11, so
            ' it goes to top+height+1.
            _valueSlider.Left = myrectcontrolmove.Left
            _valueSlider.Top = myrectcontrolmove.Top - _valueSlider.Height - 1
            If _valueSlider.Top < 0 Then
                _valueSlider.Top = myrectcontrolmove.Top + myrectcontrolmove.Height + 1
            End If
            _valueSlider.Width = myrectcontrolmove.Width
            ' Keeps the slider at least 100 wide under narrow controls.
            If _valueSlider.Width < 100 Then
                _valueSlider.Width = 100
            End If
            ' If the control gives no usable min/max the slider stays hidden; otherwise its value
            ' is set even when the mode check keeps it hidden.
            If Not _valueSlider.SetSlidingFreedomMinMaxDouble(c) Then
                isSpecialSlGDM = False
            Else
                _valueSlider.SetSlidingFreedomValueDouble(c, c.Dato_ING_Scaled)
            End If
            _valueSlider.Visible = isSpecialSlGDM
            _valueSlider.BringToFront()
        End Sub


        ''' <summary>
        ''' The poll timer and queue are always reset, but the edit widgets are hidden only when an
        ''' edit was open, so repeated calls do no harm.
        ''' </summary>
        Public Sub EndValueEdit()
            _pollTimer.Enabled = False
            _bookQueue.Clear()
            If AppContext.AppState.DisplayStates(WindowIndex).EditFreedomFlag Then
                AppContext.AppState.DisplayStates(WindowIndex).EditFreedomFlag = False
                _valueTextBox.Visible = False
                _valueSlider.Visible = False
            End If
        End Sub


        ''' <summary>
        ''' Re-aligns controls to the database: selected ones when bySelection is set, or those
        ''' flagged AlignToDB when byAlign is set; it returns early only in the selection case with
        ''' nothing selected.
        ''' </summary>
        Public Sub ApplyToSelection(ByVal bySelection As Boolean, ByVal byAlign As Boolean)
            If Not HasSelectedControl() And bySelection Then
                Return
            End If

            Dim titleChanged As Boolean = False
            Dim anyAligned As Boolean = False
            Dim o As CtrlWinClass

            For Each o In AppContext.AppState.AllControls
                If o.windowindex = WindowIndex Then
                    ' And binds tighter than Or, so this reads (Selected And bySelection) Or
                    ' (AlignToDB And byAlign).
                    If o.Selected And bySelection Or o.AlignToDB And byAlign Then
                        RemoveControlFromArray(o)
                        Dim aligned As Boolean = False
                        Common.WindowManager.AlignControlToDb(o, False, aligned)
                        ' anyAligned stays True once any control aligns and decides whether the
                        ' window-wide refresh below runs.
                        anyAligned = anyAligned Or aligned
                        If aligned Then
                            ' Text widths are zeroed so ArrangeControl works them out again for
                            ' the aligned control.
                            o.LarghezzaTesto1 = 0
                            o.LarghezzaTesto2 = 0
                            o.LarghezzaTestoV = 0
                            Select Case o.tipo
                                Case CtrlWinClass.CONTROLTIPO.TABELLACALIBRAZIONE
                                    ControlValidation.BitMaskHelper.RefreshCalibrationTable(WindowIndex, o)
                                Case 5
                                    AddressResolver.AddressResolver.RefreshAddress(WindowIndex, o)
                            End Select

                            ArrangeControl(True, o, -1, False, True, True)

                            Select Case o.tipo
                                ' For type values 11 and 13 the title is rebuilt from the address
                                ' after arranging, so it reflects the new position.
                                Case 11, 13
                                    RefreshTitleFromAddress(o, False, titleChanged)
                            End Select
                            RecordRedo(o)
                        Else
                            ' A control that failed to align calls Undo instead of being recorded.
                            Undo()
                        End If
                    End If
                End If
            Next

            ' The refresh runs once after the loop rather than per control, and marks the window's
            ' data as modified so ConfirmSaveChanges will prompt.
            If anyAligned Then
                AppContext.AppState.DisplayStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
                Common.WindowManager.CheckUpdatableControls(WindowIndex)
                ControlValidation.BitMaskHelper.SortVisibleControls()
                UpdateGroupStatus()
                AppContext.AppState.DisplayStates(WindowIndex).StatoDatiModificati = True
                ' Selection is redrawn only when it drove the operation.
                If bySelection Then
                    PendingUpdates.Clear()
                    RebuildSelection(3, False)
                End If
                If SelectOutsideControls(True, False) Then

                End If
                If SelectStackedControls(True) Then

                End If
            End If
        End Sub

    End Class
End Namespace
