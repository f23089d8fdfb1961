' Lets the display editor work with the controls of the current form (FormIndex) in ControlCache:
' read or write an RGB colour spread over selected controls, count the selection, delete controls,
' step through undo/redo, and rebuild the dependent UI afterwards. A deletion records an undo
' state before the change and a redo state after it, and Undo and Redo replay those stored
' configurations through the same remove-then-rebuild steps. Each edit ends in ResetState, which
' refreshes status strip, calibration tools, knobs and selection in a fixed order. ConfirmSave
' decides before closing whether unsaved changes or a moved window need a save prompt.
Imports TalvaLor
Imports CalneZa
Imports MelriZa
Imports MelriZaCommon
Imports App.DeviceStatus
Imports App.KnobControl
Imports PropertiesPanel

Namespace DisplayEditor
Partial Friend Class DisplayController




    ''' <summary>
    ''' Returns True only when exactly three controls are selected and they are the RED, GREEN and
    ''' BLUE channels of type 2; any extra selected control raises the count and gives False. b is
    ''' assigned even on a False result, except when a channel value fails the byte conversion,
    ''' which returns at once. Example: values 255, 128 and 0 give RGB 255 + 128*256 = 33023, which
    ''' FromOle turns back into Color (255, 128, 0).
    ''' </summary>
    Public Function TryReadSelectedColor(ByRef b As System.Drawing.Color) As Boolean
        Dim rr As Byte
        Dim gg As Byte
        Dim bb As Byte
        Dim retval As Boolean = False
        Dim counter As Integer = 0
        Dim red, green, blue As Boolean
        red = False
        green = False
        blue = False

        ' Every selected control is counted, whatever its type, so the count check below also
        ' rejects mixed selections.
        For Each ctrl1 As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrl1.Selected Then
                counter = counter + 1
                If ctrl1.tipo = 2 Then
                    ' The match ignores case. If two selected controls share a channel name, the
                    ' later one overwrites the byte and the missing channel then makes the result
                    ' False.
                    If ctrl1.CustomAuxiliaryText.ToUpper = "RED" Then
                        red = True
                        Try
                            ' CByte rounds fractions to the nearest even integer and throws on
                            ' values below 0 or above 255, which ends up in the False return.
                            rr = CByte(ctrl1.Dato_ING_Scaled)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            Return False
                        End Try
                    End If
                    If ctrl1.CustomAuxiliaryText.ToUpper = "GREEN" Then
                        green = True
                        Try
                            gg = CByte(ctrl1.Dato_ING_Scaled)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            Return False
                        End Try
                    End If
                    If ctrl1.CustomAuxiliaryText.ToUpper = "BLUE" Then
                        blue = True
                        Try
                            bb = CByte(ctrl1.Dato_ING_Scaled)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            Return False
                        End Try
                    End If
                End If
            End If
        Next
        b = Drawing.ColorTranslator.FromOle(RGB(rr, gg, bb))
        ' With two RED controls and one GREEN, counter is 3 but blue stays False, so the result is
        ' False.
        retval = (counter = 3) And red And green And blue
        Return retval
    End Function

    ''' <summary>
    ''' Unlike TryReadSelectedColor, it does not require all three channels: each selected type 2
    ''' channel control gets its own component of b as a decimal string (for example "128"),
    ''' recorded through PushHistory.
    ''' </summary>
    Public Sub ApplyColorToSelected(b As Color)
        For Each ctrl1 As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrl1.Selected Then
                If ctrl1.tipo = 2 Then
                    If ctrl1.CustomAuxiliaryText.ToUpper = "RED" Then
                        PushHistory(ctrl1, b.R.ToString())
                    End If
                    If ctrl1.CustomAuxiliaryText.ToUpper = "GREEN" Then
                        PushHistory(ctrl1, b.G.ToString())
                    End If
                    If ctrl1.CustomAuxiliaryText.ToUpper = "BLUE" Then
                        PushHistory(ctrl1, b.B.ToString())
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stops at the first selected control. It has no ContainsKey guard, so it assumes ControlCache
    ''' already holds an entry for FormIndex.
    ''' </summary>
    Public Function HasSelection() As Boolean
        For Each ctrl1 As CtrlWinClass In ControlCache(FormIndex).Values
            If ctrl1.Selected Then Return True
        Next
        Return False
    End Function
    Public Function CountSelected() As Short
        ' The counter is a Short, so it can count at most 32767 selected controls.
        Dim Count As Short = 0
        ' This returns 0 when no controls are cached for FormIndex.
        If ControlCache.ContainsKey(FormIndex) Then
            For Each ctrl1 As CtrlWinClass In ControlCache(FormIndex).Values
                If ctrl1.Selected Then Count += 1
            Next
        End If

        Return Count
    End Function
    ''' <summary>
    ''' The undo state is pushed before the control is changed, and the redo state after
    ''' CtrlAggiornabile is set to False. Undo and Redo treat a stored configuration with
    ''' CtrlAggiornabile False as a removal, so this order is what lets a deletion be undone and
    ''' redone. The WinForms control is looked up by MyKeyInCollection and taken out of both
    ''' ContentPanel and ControlsByKey.
    ''' </summary>
    Public Sub RemoveControl(ByVal CtrlToDelete As CtrlWinClass)

        PushUndoState(CtrlToDelete)
        CtrlToDelete.CtrlAggiornabile = False


        Dim ctrlw0 As Control = CType(ControlsByKey(CtrlToDelete.MyKeyInCollection), Control)
        ContentPanel.Controls.Remove(ctrlw0)
        ControlsByKey.Remove(CtrlToDelete.MyKeyInCollection)
        PushRedoState(CtrlToDelete)
        CalibrationTools.RequestCalibrationIfConfigured(CtrlToDelete)
        CalibrationTools.RemoveComponentFromWindow(CtrlToDelete)
    End Sub

    Public Sub RemoveSelectedControls()
        Dim ctrl As CtrlWinClass = Nothing
        Dim continua As Boolean

        ' Each pass rescans the cache from the start and removes one selected control, so
        ' RemoveControl never runs while the enumeration is open. The loop ends when a full scan
        ' finds nothing selected (continua False); an empty cache leaves ctrl as Nothing.
        Do
            ctrl = Nothing
            continua = False
            For Each x In ControlCache(FormIndex).Keys
                ControlCache(FormIndex).TryGetValue(x, ctrl)
                If ctrl.Selected Then
                    continua = True
                    Exit For
                End If
            Next

            If Not ctrl Is Nothing And continua Then
                RemoveControl(ctrl)
            End If
        Loop While Not ctrl Is Nothing And continua

        ResetState(False)
        End Sub
    ''' <summary>
    ''' Shared tail of every edit. It rebuilds status and calibration state, the undo/redo menu and
    ''' the learn and engine options, then clears focus and PendingItems. Only then does it
    ''' optionally select the first editable control, so that selection is not wiped by the
    ''' RefreshSelection call before it.
    ''' </summary>
    Public Sub ResetState(selectFirst As Boolean)

        UpdateDeviceStatusStrip()

        CalibrationTools.UpdateCommunicationEnabled(FormIndex)

        CalibrationTools.RefreshWindowControls(FormIndex)

        KnobController.HandleKnobLinkState()

        UpdateStatusItems()

        CalibrationTools.RefreshUpdatableState()

        UpdateUndoRedoMenu()

        CalibrationTools.SelectLearnDatabase()
        CalibrationTools.UpdateLearnCheckbox()
        CalibrationTools.BuildRequestedSamplingRates()
        CalibrationTools.UpdateEngineCheckbox()
        ' A layout refresh runs only when ResolveKind returns a value other than 0.
        If ResolveKind() <> 0 Then RefreshLayout(False, False)
        FormController.ActiveControl = Nothing
        PendingItems.Clear()
        RefreshSelection(3, False)


        If selectFirst Then SelectFirstEditableByOrder()
        ' The Boolean results of both updates are not used; they are called only for their side
        ' effects.
        If UpdateOutsideControls(True, False) Then
        End If
        If UpdateStackedControls(True) Then
        End If


    End Sub
    ''' <summary>
    ''' Replays the undo entry at OperationIndex, then moves the index down by one. Redo moves it up
    ''' first and then reads the redo entry. From index 2, Undo uses entry "2" and leaves index 1,
    ''' and Redo returns to 2 and uses redo entry "2", so both read the same operation number.
    ''' </summary>
    Public Sub Undo()
        Dim created As Boolean
        If FormStates(FormIndex).OperationIndex > 0 Then
        PrepareOperation()
        Dim ctrlw0 As Control
        ' Str puts a leading space before positive numbers, and Trim strips it, so index 3 becomes
        ' the key "3". The stored configuration is cloned, and its GUID is cleared so it can be
        ' rebuilt.
        Dim newctrl As CtrlWinClass = CType(CType(UndoCollection(Trim(Str(FormStates(FormIndex).OperationIndex))), UndoRedoClass).CtrlWinCfg.Clone, CtrlWinClass)
        newctrl.CalibrazionePassaggio.ECTObjectGUID = "".ToCharArray
        Dim ctrlw1 As Control
        ' An updatable configuration means the control must exist after this step. Any current
        ' instance with the same key is removed first, so the rebuild does not leave two controls
        ' under one key.
        If newctrl.CtrlAggiornabile Then
            If HasControlWithKey(newctrl.MyKeyInCollection) Then
                ctrlw0 = CType(ControlsByKey(newctrl.MyKeyInCollection), Control)
                ContentPanel.Controls.Remove(ctrlw0)
                ControlsByKey.Remove(newctrl.MyKeyInCollection)
                CalibrationTools.RequestCalibrationIfConfigured(newctrl)
                CalibrationTools.RemoveComponentFromWindow(newctrl)
            End If
            ControlCache(FormIndex).Add(newctrl.ID, newctrl)
            BuildControl(newctrl)

            ctrlw1 = New Control
            TryGetControl(newctrl.MyKeyInCollection, created, ctrlw1)
            ' The display is laid out only if TryGetControl finds the built control. Type 6
            ' controls also get their knob range and settings applied again.
            If created Then
                ctrlw1.Visible = True
                LayoutDisplayControl(False, newctrl, -1, False, True, True)
                FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()


                Select Case newctrl.tipo
                    Case 6
                        KnobController.ApplyKnobRange(FormIndex, newctrl)
                        ApplyKnobSettings(newctrl)
                End Select
            End If
        Else
                ' A non-updatable configuration is the state recorded after a deletion, so the
                ' control is removed again.
                ctrlw0 = CType(ControlsByKey(newctrl.MyKeyInCollection), Control)
                ContentPanel.Controls.Remove(ctrlw0)
                ControlsByKey.Remove(newctrl.MyKeyInCollection)
                CalibrationTools.RequestCalibrationIfConfigured(newctrl)
                CalibrationTools.RemoveComponentFromWindow(newctrl)
            End If


            FormStates(FormIndex).OperationIndex = FormStates(FormIndex).OperationIndex - 1
            UpdateUndoRedoMenu()
            ResetState(False)

        End If

    End Sub
    Public Sub RefreshView()
        ClearControls()
    End Sub
    ''' <summary>
    ''' Runs before every undo or redo: it closes other editors, clears and refreshes the selection,
    ''' and hides the form through FormController.
    ''' </summary>
    Public Sub PrepareOperation()

        DisableOtherEditors(Nothing, Nothing, True)
        DeselectAll()
        RefreshSelection(3, False)
        FormController.HideForm(True)
    End Sub
    Public Sub Redo()
        Dim created As Boolean
        ' Redo is possible only while OperationIndex is below OperationCounter, the number of
        ' recorded operations.
        If FormStates(FormIndex).OperationIndex < FormStates(FormIndex).OperationCounter Then
        PrepareOperation()
        FormStates(FormIndex).OperationIndex = FormStates(FormIndex).OperationIndex + 1
        Dim ctrlw0 As Control
        Dim newctrl As CtrlWinClass = CType(CType(RedoCollection(Trim(Str(FormStates(FormIndex).OperationIndex))), UndoRedoClass).CtrlWinCfg.Clone, CtrlWinClass)
        newctrl.CalibrazionePassaggio.ECTObjectGUID = "".ToCharArray
        Dim ctrlw1 As Control
        If newctrl.CtrlAggiornabile Then
            If HasControlWithKey(newctrl.MyKeyInCollection) Then
                ctrlw0 = CType(ControlsByKey(newctrl.MyKeyInCollection), Control)
                ContentPanel.Controls.Remove(ctrlw0)
                ControlsByKey.Remove(newctrl.MyKeyInCollection)
                CalibrationTools.RequestCalibrationIfConfigured(newctrl)
                CalibrationTools.RemoveComponentFromWindow(newctrl)
            End If
            ControlCache(FormIndex).Add(newctrl.ID, newctrl)
            BuildControl(newctrl)

            ctrlw1 = New Control
            TryGetControl(newctrl.MyKeyInCollection, created, ctrlw1)
            If created Then
                ctrlw1.Visible = True
                LayoutDisplayControl(True, newctrl, -1, False, True, True)
                FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()


                Select Case newctrl.tipo
                    Case 6
                        KnobController.ApplyKnobRange(FormIndex, newctrl)
                        ApplyKnobSettings(newctrl)
                End Select
            End If
        Else
                ctrlw0 = CType(ControlsByKey(newctrl.MyKeyInCollection), Control)
                ContentPanel.Controls.Remove(ctrlw0)
                ControlsByKey.Remove(newctrl.MyKeyInCollection)
                CalibrationTools.RequestCalibrationIfConfigured(newctrl)
                CalibrationTools.RemoveComponentFromWindow(newctrl)
            End If


            UpdateUndoRedoMenu()
            ResetState(False)

        End If

    End Sub
    ''' <summary>
    ''' Status strip item i is tied to LineConfigs(i), with index 0 skipped. Item i is shown only if
    ''' some updatable control's DbMisBasePuro_get equals that line's label.
    ''' </summary>
    Public Sub UpdateStatusItems()
        Dim i As Integer
        Dim ctrl As CtrlWinClass
        Dim found As Boolean

        For i = 1 To UBound(LineConfigs)
            found = False
            For Each ctrl In ControlCache(FormIndex).Values
                If ctrl.CtrlAggiornabile Then
                    If ctrl.DbMisBasePuro_get = LineConfigs(i).label Then
                        found = True
                        Exit For
                    End If
                End If
            Next
            If Not found Then
                LineConfigs(i).IsVisible = False
                CType(ContentPanel.Controls("info"), StatusStrip).Items(i).Visible = False
            Else
                LineConfigs(i).IsVisible = True
                CType(ContentPanel.Controls("info"), StatusStrip).Items(i).Visible = True
            End If

        Next

        ' Each matching updatable control gets CommIdListIndex set to its line. If labels repeat,
        ' the highest matching i wins, and controls with no matching label keep their previous
        ' value.
        For i = 1 To UBound(LineConfigs)
            For Each ctrl In ControlCache(FormIndex).Values
                If ctrl.CtrlAggiornabile Then
                    If ctrl.DbMisBasePuro_get = LineConfigs(i).label Then
                        ctrl.CommIdListIndex = i
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' cancelled becomes True only when the user answers Cancel.
    ''' </summary>
    Public Sub ConfirmSave(isDiagnosticMode As Boolean, ByRef cancelled As Boolean)
        Dim leftPos As Integer
        Dim topPos As Integer
        Dim widthVal As Integer
        Dim heightVal As Integer
        Dim risultato As MsgBoxResult
        '
        cancelled = False

        ' Geometry is checked only when nothing is modified, and outside diagnostic mode or in
        ' calibration submode. The stored placement comes from the database path plus ".CDB" in
        ' calibration mode and ".WDB" otherwise.
        If (Not Modified And (Not isDiagnosticMode Or _
        (FormStates(FormIndex).Sottomodalita_comunicazione = _
        DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE))) Then
            Dim RequestHeader As String
            If FormStates(FormIndex).Sottomodalita_comunicazione = _
                DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                RequestHeader = ".CDB"
            Else
                RequestHeader = ".WDB"
            End If

            If CalibrationTools.ReadWindowPlacement(Trim(FormStates(FormIndex).Databasepath) _
            + "\" + Trim(FormStates(FormIndex).DatabaseName) _
             + RequestHeader, leftPos, topPos, widthVal, heightVal) Then
                ' If any of the four stored values differs from the current child geometry,
                ' calibration mode saves at once without asking. Other modes set Modified instead,
                ' so the prompt below appears.
                If topPos <> ItemControllers(FormIndex).GetChildTop() Or _
                    leftPos <> ItemControllers(FormIndex).GetChildLeft() Or _
                    heightVal <> ItemControllers(FormIndex).GetChildHeight() Or _
                    widthVal <> ItemControllers(FormIndex).GetChildWidth() _
                    Then
                    If FormStates(FormIndex).Sottomodalita_comunicazione = _
                        DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                        CalibrationTools.OpenOrSaveDatabase(FormIndex, False, False)
                    Else
                        Modified = True
                    End If

                End If
            End If

        End If

        ' A frozen form never prompts. Answering Yes saves through OpenOrSaveDatabase, and No
        ' leaves the data unsaved.
        If Modified And Not FormStates(FormIndex).Frozen Then
            Dim options As MsgBoxStyle
            ' Cancel is offered only when neither MelriZaCommonModule.IsClosing nor a fallback
            ' screen is set. With Yes/No, cancelled always stays False.
            If (MelriZaCommonModule.IsClosing Or Not _fallbackScreen Is Nothing) Then
                options = MsgBoxStyle.YesNo
            Else
                options = MsgBoxStyle.YesNoCancel

            End If
            ' Every branch that fills the array uses the same " (folder)" text. It stays empty
            ' only when there is no ChildForm and no fallback screen.
            Dim objrepname(-1) As String
            If Not ChildForm Is Nothing Then
                If Not ActiveWindowProvider.IsLoadedDisplayResidentInDbInternal Then
                    ReDim objrepname(0)
                    objrepname(0) = " (" & _backgroundFolder & ")"
                Else
                    ReDim objrepname(0)
                    objrepname(0) = " (" & _backgroundFolder & ")"
                End If
            Else
                If Not _fallbackScreen Is Nothing Then
                    ReDim objrepname(0)
                    objrepname(0) = " (" & _backgroundFolder & ")"
                End If
            End If

            risultato = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, options, 9, objrepname)
            If risultato = MsgBoxResult.Yes Then
                CalibrationTools.OpenOrSaveDatabase(FormIndex, False, False)

            End If

            If risultato = MsgBoxResult.Cancel Then
                cancelled = True
            Else
            End If
        Else
        End If

    End Sub
End Class
End Namespace
