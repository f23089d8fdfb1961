' Turns the display editor's context-menu commands into actions: inserting an object, changing the
' selection, switching an editing mode, opening a modal dialog or saving the database. Insertion
' commands pass an object type and the stored drag start point to RebuildControls. Selection
' commands mark items in the ControlCache of the current FormIndex and then call RefreshSelection.
' Each modal dialog is bracketed by saving AppContext.IsModalOpen, setting it True and restoring
' the saved value. ArrangeCalibrationItems removes calibration curves and maps, refreshes the
' state that depends on them and, in calibration mode, stacks the remaining controls in one
' column.
Imports TalvaLor

Namespace DisplayEditor
Partial Friend Class DisplayController
    ''' <summary>
    ''' Insertion point for every object created from the menu. They are only read here, so whatever
    ''' values they hold when a command arrives become the new object's position.
    ''' </summary>
    Private _dragStartX, _dragStartY As Integer

    ''' <summary>
    ''' Command strings that match no case fall through the Select and do nothing.
    ''' </summary>
    Public Sub HandlePopupCommand(ByVal command As String)
        Select Case command
            ' The insertion cases differ only in the enum type they pass. All of them place the
            ' object at the same stored drag point.
            Case "WINEDITOR_POPUP_TEXT" : RebuildControls(enumDisplayObjectType.TIPO_TESTO, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_MEASURE" : RebuildControls(enumDisplayObjectType.TIPO_MISURE, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_LED" : RebuildControls(enumDisplayObjectType.TIPO_LED_DI_STATO, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_GAUGE" : RebuildControls(enumDisplayObjectType.TIPO_GAUGE, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_POT" : RebuildControls(enumDisplayObjectType.TIPO_CONTROLLO, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_MEMORYADDRESS" : RebuildControls(enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_MEMORYDUMP" : RebuildControls(enumDisplayObjectType.TIPO_MEMORY_DUMP, _dragStartX, _dragStartY)
            Case "WINEDITOR_POPUP_CALIBRATIONVALUE" : RebuildControls(enumDisplayObjectType.TIPO_CALIBRATION_VALUE, _dragStartX, _dragStartY)

            Case "WINEDITOR_POPUP_CALIBRATIONCURVE" : RebuildControls(enumDisplayObjectType.TIPO_CALIBRATION_CURVE, _dragStartX, _dragStartY)

            Case "WINEDITOR_POPUP_CALIBRATIONMAP" : RebuildControls(enumDisplayObjectType.TIPO_CALIBRATION_MAP, _dragStartX, _dragStartY)

            Case "WINEDITOR_POPUP_PROPERTIES"
                ' ToggleEditMode runs only while Modifica_Abilitata is False, so the toggle is not
                ' applied when editing is already enabled.
                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = False Then ToggleEditMode()

                RefreshSelection(2, False)

            Case "WINEDITOR_POPUP_RGBCOLOR"
                PickColor()

            Case "WINEDITOR_POPUP_SELECTALL"
                ' Marks every cached item as selected. Nothing has to be cleared first, because
                ' all items end up selected.
                For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    item.Selected = True
                Next
                RefreshSelection(3, False)


            ' Builds a reference name from the active control. It then adds to the selection every
            ' item with the same name and the same DbMisCompleto. Items that don't match keep
            ' whatever selection state they already had.
            Case "WINEDITOR_POPUP_SELECTBYFACTORYNAME"
                Dim referenceName As String = ""
                Select Case PropertiesPanel.FormController.ActiveControl.tipo

                    ' For memory items, the name is what ExtractParenthesizedText returns from
                    ' CustomTitle. If that is empty, the whole title is used only when it starts
                    ' with "0x" in either case, because UCase compares it against "0X". Otherwise
                    ' the name stays "".
                    Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, enumDisplayObjectType.TIPO_MEMORY_DUMP
                        referenceName = App.DeviceStatus.CalibrationTools.ExtractParenthesizedText(PropertiesPanel.FormController.ActiveControl.CustomTitle)
                        If referenceName = "" Then
                            If UCase(PropertiesPanel.FormController.ActiveControl.CustomTitle).StartsWith("0X") Then
                                referenceName = PropertiesPanel.FormController.ActiveControl.CustomTitle
                            End If
                        End If
                    Case Else
                        ' Every other type is named by the FactoryName of its variable source.
                        referenceName = PropertiesPanel.FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                End Select
                For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    Dim itemName As String = ""
                    Select Case item.tipo

                        ' Uses the same derivation as the reference name, so memory items and
                        ' variable items are compared like for like.
                        Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, enumDisplayObjectType.TIPO_MEMORY_DUMP
                            itemName = App.DeviceStatus.CalibrationTools.ExtractParenthesizedText(item.CustomTitle)
                            If itemName = "" Then
                                If UCase(item.CustomTitle).StartsWith("0X") Then
                                    itemName = item.CustomTitle
                                End If
                            End If
                        Case Else
                            itemName = item.VarAddressAndSize.VarSource.FactoryName
                    End Select
                    ' The database string is compared without regard to case, while the name must
                    ' match exactly. The active control always matches itself. When the reference
                    ' name is "", every memory item with no derivable name and the same database
                    ' also matches.
                    If item.DbMisCompleto_get().ToUpper = PropertiesPanel.FormController.ActiveControl.DbMisCompleto_get.ToUpper And itemName = referenceName Then
                        item.Selected = True
                    End If
                Next

                RefreshSelection(3, False)


            Case "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE"
                ' Gathers the controls lying outside the window and then starts moving them as one
                ' selection.
                UpdateOutsideControls(False, False)
                BeginMoveSelection()

            Case "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE"
                ' Same as above, but for controls hidden beneath other controls.
                UpdateStackedControls(False)
                BeginMoveSelection()


            Case "WINEDITOR_POPUP_RESIZEWINDOW"
                FitChildFormToControls()


            Case "WINEDITOR_POPUP_DELETE"
                ArrangeCalibrationItems()

            Case "WINEDITOR_POPUP_COPY"
                BeginResizeSelection()

            Case "WINEDITOR_POPUP_MOVE"
                BeginMoveSelection()

            Case "WINEDITOR_POPUP_ALIGN_SELECTION"
                ArrangeControls()

            Case "WINEDITOR_POPUP_ALIGNX"
                ActivateControlMode()

            Case "WINEDITOR_POPUP_ALIGNY"
                ActivateMoveMode()

            Case "WINEDITOR_POPUP_REDIM"
                ActivateEditMode()

            Case "WINEDITOR_POPUP_SIZERESET"
                ResetSelectedControls()

            Case "WINEDITOR_POPUP_RESET_PROPERTIES"
                ApplyChangesToSelection(True, True)

            Case "WINEDITOR_POPUP_SAMPLINGHANDLING"
                ShowRefreshIntervalDialog()

            Case "WINEDITOR_POPUP_SAMPLINGVALUELIST"
                ShowSamplingValueList()

            Case "WINEDITOR_POPUP_UNDO"
                ReloadAndFocus()

            Case "WINEDITOR_POPUP_REDO"
                RedoAndFocus()

            Case "WINEDITOR_POPUP_ENABLE"
                ToggleEditMode()
            Case "WINEDITOR_POPUP_SEND_TO_CHART"
                ChartPane.RefreshModeDisplay(True, MelriZaCommonModule.FormStates(FormIndex).Multiple_Track)


            Case "WINEDITOR_POPUP_LOGENABLE"
                UpdateStatusStrip()

            Case "WINEDITOR_POPUP_INFO"
                ' Builds the report lines before the info dialog opens.
                App.DeviceStatus.CalibrationTools.BuildReportLines(FormIndex)
                ' The previous flag value is restored rather than False, so a dialog opened while
                ' another modal is active leaves the flag as it found it.
                Dim previousModal As Boolean = AppContext.AppContext.IsModalOpen
                AppContext.AppContext.IsModalOpen = True
                My.Forms.frmInfoECU.ShowDialog(My.Forms.frmMDI)
                AppContext.AppContext.IsModalOpen = previousModal

            Case "WINEDITOR_POPUP_CONTAINER_PROPERTIES"
                Dim previousModal As Boolean = AppContext.AppContext.IsModalOpen
                AppContext.AppContext.IsModalOpen = True
                With New MelriZa.frmWprop
                    .windowindex = FormIndex
                    .ShowDialog(My.Forms.frmMDI)
                End With
                AppContext.AppContext.IsModalOpen = previousModal

            Case "WINEDITOR_POPUP_SORT"
                ' Sorting needs at least two active updatable controls. With zero or one, the
                ' command does nothing. The controls are renumbered before the sort dialog opens.
                If App.DeviceStatus.CalibrationTools.CountActiveUpdatableControls(FormIndex) >= 2 Then
                    App.DeviceStatus.CalibrationTools.RenumberControlsOrder(FormIndex)
                    Dim previousModal As Boolean = AppContext.AppContext.IsModalOpen
                    AppContext.AppContext.IsModalOpen = True
                    My.Forms.frmChannelSort.ShowDialog(My.Forms.frmMDI)
                    AppContext.AppContext.IsModalOpen = previousModal

                    ' Layout and selection are refreshed only when ResolveKind returns True. The
                    ' strip-chart and log updates below run either way.
                    If ResolveKind() Then
                        RefreshLayout(False, False)
                        RefreshSelection(3, False)
                    End If
                    If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then ChartPane.EnterDisplayMode(False, MelriZaCommonModule.FormStates(FormIndex).Multiple_Track)
                    If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then LogService.UpdateLogState(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)
                End If

            Case "WINEDITOR_POPUP_SAVE"
                ' The three save commands differ only in the two flags. The second argument is
                ' True only for save-and-freeze, and the third is True only for save-as.
                App.DeviceStatus.CalibrationTools.OpenOrSaveDatabase(FormIndex, False, False)

            Case "WINEDITOR_POPUP_SAVE_AS"
                App.DeviceStatus.CalibrationTools.OpenOrSaveDatabase(FormIndex, False, True)

            Case "WINEDITOR_POPUP_SAVE_AND_FREEZE"
                App.DeviceStatus.CalibrationTools.OpenOrSaveDatabase(FormIndex, True, False)


            Case "WINEDITOR_POPUP_EXIT"
                CloseWindow()

        End Select
    End Sub

    ''' <summary>
    ''' Marks calibration curves and maps as selected on top of any existing selection, then removes
    ''' everything selected. Non-calibration items that were already selected are removed too.
    ''' </summary>
    Public Sub ArrangeCalibrationItems()
        For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            Select Case item.tipo
                Case enumDisplayObjectType.TIPO_CALIBRATION_CURVE, enumDisplayObjectType.TIPO_CALIBRATION_MAP
                    item.Selected = True
            End Select
        Next
        ' The empty branch means nothing is removed or re-laid out when no item is selected. The
        ' log and selection refresh at the end still run.
        If Not HasSelection() Then
        Else
            RemoveSelectedControls()
            ' After removal, communication, knob link, status items, learn database, sampling
            ' rates and checkboxes are refreshed, because they all depend on which controls
            ' remain.
            App.DeviceStatus.CalibrationTools.UpdateCommunicationEnabled(FormIndex)
            App.KnobControl.KnobController.HandleKnobLinkState()
            UpdateStatusItems()
            App.DeviceStatus.CalibrationTools.SelectLearnDatabase()
            App.DeviceStatus.CalibrationTools.UpdateLearnCheckbox()
            App.DeviceStatus.CalibrationTools.BuildRequestedSamplingRates()
            App.DeviceStatus.CalibrationTools.UpdateEngineCheckbox()
            Modified = True
            ' In calibration mode the remaining controls are stacked in a single column. Column
            ' stays 0, so every posx becomes 0. Each posy is posY times GridStep, where posY
            ' starts at 0 and grows by each control's height plus one, then goes through
            ' SnapToNearestEightValue. For example, a first control of height 20 gives 21 before
            ' snapping.
            If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Dim posY As Integer = 0
                Dim column As Integer = 0
                Dim startY As Integer = posY
                Dim maxWidth As Integer = 0
                For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    ' Positions are written only when they differ from the target value.
                    If item.posx <> column * AppContext.AppContext.GridStep Then item.posx = column * AppContext.AppContext.GridStep
                    If item.posy <> posY * AppContext.AppContext.GridStep Then item.posy = posY * AppContext.AppContext.GridStep
                    ' The item is laid out before its control's size is read, so the height used
                    ' for the next offset reflects the new position.
                    LayoutDisplayControl(True, item, -1, False, True, True)
                    Dim foundControl As New System.Windows.Forms.Control
                    Dim found As Boolean
                    ' The found flag is not checked. Width and height are read from whatever
                    ' foundControl holds after the lookup.
                    TryGetControl(item.MyKeyInCollection, found, foundControl)
                    If foundControl.Width > maxWidth Then maxWidth = foundControl.Width
                    posY = posY + foundControl.Height + 1
                    posY = App.DeviceStatus.CalibrationTools.SnapToNearestEightValue(posY)
                Next
            End If
        End If
        ' Runs whether or not anything was removed.
        If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then LogService.UpdateLogState(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)
        RefreshSelection(3, False)
    End Sub


    Public Sub RedoAndFocus()
        ' After the redo, the log state is updated and focus goes back to ContentPanel so keyboard
        ' input reaches the editor.
        Redo()
        If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then LogService.UpdateLogState(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)
        ContentPanel.Focus()
    End Sub

    Public Sub ReloadAndFocus()
        ' Mirrors RedoAndFocus, but steps back with Undo.
        Undo()
        If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then LogService.UpdateLogState(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)

        ContentPanel.Focus()


    End Sub

    Public Function HasItems() As Boolean
        ' True when the current window's cache holds at least one control.
        Return MelriZaCommonModule.ControlCache(FormIndex).Values.Count > 0
    End Function

    Public Function HasNamedItems() As Boolean
        For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            ' Returns True at the first non-text item whose database string is not empty. Text
            ' items never count, whatever their database string.
            If item.tipo <> enumDisplayObjectType.TIPO_TESTO AndAlso item.DbMisCompleto_get <> "" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Compares the Integer argument with each selected item's tipo and returns on the first match.
    ''' With no selection, the result is False.
    ''' </summary>
    Public Function IsAnySelectedOfType(ByVal tipo As Integer) As Boolean
        For Each item As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            If item.Selected Then
                If item.tipo = tipo Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The colour read into Foreground is discarded. Only whether TryReadSelectedColor succeeded is
    ''' returned.
    ''' </summary>
    Function ChooseColor() As Boolean
        Dim Foreground As Color
        Return TryReadSelectedColor(Foreground)
    End Function


End Class
End Namespace
