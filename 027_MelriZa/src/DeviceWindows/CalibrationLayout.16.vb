' Handles the context-menu commands of a window editor and the checks that decide its state.
' HandlePopupCommand turns each menu command string into a call on this class or on WindowManager,
' StripChart and the dialog forms. Most editing commands end with RebuildSelection, or with a
' channel-log refresh when LogEnable is set for this window. All of the code works on the shared
' AppState.WindowCollection and only touches entries whose windowindex equals this window's
' WindowIndex. The query functions at the end scan the same collection.
Imports AppContext
Imports Common
Imports ControlValidation
Imports FormManagement
Imports Logging
Imports UiServices.MainForms

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Public flag. The logging calls in this file do not read it directly: they pass the
    ''' same-named member read through AppState.dg(WindowIndex).
    ''' </summary>
    Public StatoRipristinoPassword As Boolean

#Region "Context Menu"
    ''' <summary>
    ''' Dispatches one menu command string; an unknown string matches no case and does nothing. Each
    ''' insertion command passes PopulateChannelWindow a fixed numeric code together with the stored
    ''' PopupX/PopupY, so the new item is placed where the menu was opened.
    ''' </summary>
    Public Sub HandlePopupCommand(ByVal DispMDIChildWinCommand As String)
        Select Case DispMDIChildWinCommand
            Case "WINEDITOR_POPUP_TEXT"
                PopulateChannelWindow(1, PopupX, PopupY)
            Case "WINEDITOR_POPUP_MEASURE"
                PopulateChannelWindow(2, PopupX, PopupY)
            Case "WINEDITOR_POPUP_LED"
                PopulateChannelWindow(4, PopupX, PopupY)
            Case "WINEDITOR_POPUP_GAUGE"
                PopulateChannelWindow(5, PopupX, PopupY)
            Case "WINEDITOR_POPUP_POT"
                PopulateChannelWindow(6, PopupX, PopupY)
            Case "WINEDITOR_POPUP_MEMORYADDRESS"
                PopulateChannelWindow(11, PopupX, PopupY)
            Case "WINEDITOR_POPUP_MEMORYDUMP"
                PopulateChannelWindow(13, PopupX, PopupY)
            Case "WINEDITOR_POPUP_CALIBRATIONVALUE"
                PopulateChannelWindow(103, PopupX, PopupY)
            Case "WINEDITOR_POPUP_CALIBRATIONCURVE"
                PopulateChannelWindow(104, PopupX, PopupY)
            Case "WINEDITOR_POPUP_CALIBRATIONMAP"
                PopulateChannelWindow(105, PopupX, PopupY)
            Case "WINEDITOR_POPUP_PROPERTIES"
                ' ToggleEditMode flips the editing state, so it is called only when editing is
                ' off; an unconditional call would switch editing off on a window that already
                ' allowed it.
                If Not AppState.ds(WindowIndex).Modifica_Abilitata Then ToggleEditMode()
                RebuildSelection(2, False)
                Exit Sub
            Case "WINEDITOR_POPUP_RGBCOLOR"
                PickColor()
                Exit Sub
            Case "WINEDITOR_POPUP_SELECTALL"
                Dim ctrl As TalvaLor.CtrlWinClass
                ' Marks every item of this window as selected, leaving items of other windows
                ' alone; RebuildSelection then refreshes the selection from these flags.
                For Each ctrl In AppState.WindowCollection
                    If ctrl.windowindex = WindowIndex Then
                        ctrl.Selected = True
                    End If
                Next
                RebuildSelection(3, False)
            Case "WINEDITOR_POPUP_SELECTBYFACTORYNAME"
                Dim selectString As String = ""
                ' The match key depends on the item type. For types 11 and 13 it is the
                ' GetInterestingString result of the custom title, or else the raw title only when
                ' it starts with "0X" in any case. For every other type it is the source factory
                ' name.
                Select Case FormManager.SelectedWindow.tipo
                    Case 11, 13
                        selectString = WindowManager.GetInterestingString(FormManager.SelectedWindow.CustomTitle)
                        If selectString = "" Then
                            If UCase(FormManager.SelectedWindow.CustomTitle).StartsWith("0X") Then selectString = FormManager.SelectedWindow.CustomTitle
                        End If
                    Case Else
                        selectString = FormManager.SelectedWindow.VarAddressAndSize.VarSource.FactoryName
                End Select
                Dim ctrl As TalvaLor.CtrlWinClass
                Dim testString As String
                For Each ctrl In AppState.WindowCollection
                    If ctrl.windowindex = WindowIndex Then
                        testString = ""
                        Select Case ctrl.tipo
                            Case 11, 13
                                testString = WindowManager.GetInterestingString(ctrl.CustomTitle)
                                If testString = "" Then
                                    If UCase(ctrl.CustomTitle).StartsWith("0X") Then testString = ctrl.CustomTitle
                                End If
                            Case Else
                                testString = ctrl.VarAddressAndSize.VarSource.FactoryName
                        End Select
                        ' Both tests must hold. DbMisCompleto_get is compared ignoring case, but
                        ' the key is compared exactly. A selected title "0x1A00" with no
                        ' interesting string gives key "0x1A00", which does not match another item
                        ' titled "0X1A00". Two type-11 items with no usable title both get "" and
                        ' so match each other.
                        If ctrl.DbMisCompleto_get().ToUpper = FormManager.SelectedWindow.DbMisCompleto_get().ToUpper And testString = selectString Then
                            ctrl.Selected = True
                        End If
                    End If
                Next
                RebuildSelection(3, False)
            Case "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE"
                ' Selects items lying outside the window area, or items stacked behind others, and
                ' then opens the selection box so that they can be moved.
                SelectOutsideControls(False, False)
                ShowSelectionBox()
            Case "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE"
                SelectStackedControls(False)
                ShowSelectionBox()
            Case "WINEDITOR_POPUP_RESIZEWINDOW"
                ResizeChildForm()
                Exit Sub
            Case "WINEDITOR_POPUP_DELETE"
                ' The delete command goes through LayoutCalibrationWindows, which removes the
                ' current selection and then re-stacks what remains.
                LayoutCalibrationWindows()
                Exit Sub
            Case "WINEDITOR_POPUP_COPY"
                ShowMoveSelectionBox()
                Exit Sub
            Case "WINEDITOR_POPUP_MOVE"
                ShowSelectionBox()
                Exit Sub
            Case "WINEDITOR_POPUP_ALIGN_SELECTION"
                AutoAlignItems()
                Exit Sub
            Case "WINEDITOR_POPUP_ALIGNX"
                EnterPlacementMode3()
                Exit Sub
            Case "WINEDITOR_POPUP_ALIGNY"
                EnterPlacementMode4()
                Exit Sub
            Case "WINEDITOR_POPUP_REDIM"
                EnterPlacementMode5()
                Exit Sub
            Case "WINEDITOR_POPUP_SIZERESET"
                RefreshSelectedItems()
                Exit Sub
            Case "WINEDITOR_POPUP_RESET_PROPERTIES"
                ApplyToSelection(True, True)
                Exit Sub
            Case "WINEDITOR_POPUP_SAMPLINGHANDLING"
                ShowRefreshIntervalDialog()
                Exit Sub
            Case "WINEDITOR_POPUP_SAMPLINGVALUELIST"
                ShowSamplingValueList()
                Exit Sub
            Case "WINEDITOR_POPUP_UNDO"
                FocusAfterUndo()
                Exit Sub
            Case "WINEDITOR_POPUP_REDO"
                FocusAfterRedo()
                Exit Sub
            Case "WINEDITOR_POPUP_ENABLE"
                ToggleEditMode()
                Exit Sub
            Case "WINEDITOR_POPUP_SEND_TO_CHART"
                StripChart.MeasureSendToChart(True, AppState.ds(WindowIndex).Multiple_Track)
            Case "WINEDITOR_POPUP_LOGENABLE"
                RefreshStatusIcons()
                Exit Sub
            Case "WINEDITOR_POPUP_INFO"
                WindowManager.Win_infoECU(WindowIndex)
                ' DisplayPicturesformMode is saved, forced to True while the modal dialog is open,
                ' and then restored to its earlier value. The same pattern is used by the
                ' container-properties and sort commands.
                Dim s As Boolean = AppContext2.AppContext.DisplayPicturesformMode
                AppContext2.AppContext.DisplayPicturesformMode = True
                FormHost.frmInfoECU.ShowDialog(FormHost.MainForm)
                AppContext2.AppContext.DisplayPicturesformMode = s
                Exit Sub
            Case "WINEDITOR_POPUP_CONTAINER_PROPERTIES"
                Dim s As Boolean = AppContext2.AppContext.DisplayPicturesformMode
                AppContext2.AppContext.DisplayPicturesformMode = True
                Dim f As New MelriZa.frmWprop
                f.windowindex = WindowIndex
                f.ShowDialog(FormHost.MainForm)
                AppContext2.AppContext.DisplayPicturesformMode = s
                Exit Sub
            Case "WINEDITOR_POPUP_SORT"
                ' Sorting is offered only when MDIChildWin_AllCtrlInfo reports at least 2 for this
                ' window. After the sort dialog closes, the controls are rebuilt if GetDisplayMode
                ' is true. The strip chart is re-sent in strip-chart submode, and the log list is
                ' refreshed so the new order is picked up.
                If WindowManager.MDIChildWin_AllCtrlInfo(WindowIndex) >= 2 Then
                    WindowManager.Channel_List_Add(WindowIndex)
                    Dim s As Boolean = AppContext2.AppContext.DisplayPicturesformMode
                    AppContext2.AppContext.DisplayPicturesformMode = True
                    FormHost.frmChannelSort.ShowDialog(FormHost.MainForm)
                    AppContext2.AppContext.DisplayPicturesformMode = s
                    If GetDisplayMode() Then
                        RebuildWindowControls(False, False)
                        RebuildSelection(3, False)
                    End If
                    If AppState.ds(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                        StripChart.sendStripChartCmd(False, AppState.ds(WindowIndex).Multiple_Track)
                    End If

                    If AppState.ds(WindowIndex).LogEnable Then ChannelLogger.frmCsv_LogItemAdding(AppState.dg(WindowIndex).StatoRipristinoPassword)

                End If

                Exit Sub
            Case "WINEDITOR_POPUP_SAVE"
                WindowManager.WindowEditorSave(WindowIndex, False, False)
                Exit Sub
            Case "WINEDITOR_POPUP_SAVE_AS"
                WindowManager.WindowEditorSave(WindowIndex, False, True)
                Exit Sub
            Case "WINEDITOR_POPUP_SAVE_AND_FREEZE"
                WindowManager.WindowEditorSave(WindowIndex, True, False)
                Exit Sub
            Case "WINEDITOR_POPUP_EXIT"
                CloseWindow()
                Exit Sub
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Adds every type 104 and 105 item of this window to the existing selection, then removes all
    ''' selected items. It runs the window, group, menu, toolbar, status bar and window-list
    ''' refreshes and marks the data as modified.
    ''' </summary>
    Public Sub LayoutCalibrationWindows()
        Dim ctrl As TalvaLor.CtrlWinClass
        Dim ctrlType As Short
        For Each ctrl In AppState.WindowCollection
            If ctrl.windowindex = WindowIndex Then
                ctrlType = ctrl.tipo
                Select Case ctrlType
                    Case 104, 105
                        ctrl.Selected = True
                End Select
            End If
        Next

        Dim posY, posX, startY, maxWidth As Integer
        Dim item As TalvaLor.CtrlWinClass
        Dim shownControl As Control
        Dim found As Boolean
        ' If nothing ended up selected, the removal and re-layout are skipped, but the log refresh
        ' and RebuildSelection below still run.
        If HasSelectedControl() Then
            RemoveSelectedControls()
            WindowManager.UpdateWindowItems(WindowIndex)
            BitMaskHelper.ClearMask()
            UpdateGroupStatus()
            WindowManager.RefreshMenus()
            WindowManager.RefreshToolbars()
            WindowManager.RefreshStatusBar()
            WindowManager.RefreshWindowList()
            AppState.ds(WindowIndex).StatoDatiModificati = True
            ' Only in calibration submode are the remaining items stacked in a single column at x
            ' = 0. Positions are kept unscaled in posX/posY and multiplied by DpiScale when
            ' stored.
            If AppState.ds(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                posY = 0
                posX = 0
                startY = posY
                maxWidth = 0
                For Each item In AppState.WindowCollection
                    If item.windowindex = WindowIndex Then
                        ' Positions are written only when they differ, which avoids assigning a
                        ' value the item already holds.
                        If Not item.posx = posX * AppContext2.AppContext.DpiScale Then item.posx = posX * AppContext2.AppContext.DpiScale
                        If Not item.posy = posY * AppContext2.AppContext.DpiScale Then item.posy = posY * AppContext2.AppContext.DpiScale
                        ArrangeControl(True, item, -1, False, True, True)
                        shownControl = New Control
                        ' The found flag is not checked; the height of whatever shownControl holds
                        ' after the lookup is used to advance posY.
                        TryGetControl(item.MyKeyInCollection, found, shownControl)
                        If shownControl.Width > maxWidth Then maxWidth = shownControl.Width
                        ' Each item starts one pixel below the previous one, and the result is
                        ' passed through SnapToGrid. For example, a first item 20 high moves posY
                        ' from 0 to SnapToGrid(21) for the next item.
                        posY = posY + shownControl.Height + 1
                        posY = WindowManager.SnapToGrid(posY)
                    End If
                Next
            End If
        End If
        If AppState.ds(WindowIndex).LogEnable Then ChannelLogger.frmCsv_LogItemAdding(AppState.dg(WindowIndex).StatoRipristinoPassword)
        RebuildSelection(3, False)
    End Sub

    ''' <summary>
    ''' Redo and FocusAfterUndo below follow the same order: apply the history step, refresh the
    ''' channel log if logging is on, then return focus to Screen.
    ''' </summary>
    Public Sub FocusAfterRedo()
        Redo()
        If AppState.ds(WindowIndex).LogEnable Then ChannelLogger.frmCsv_LogItemAdding(AppState.dg(WindowIndex).StatoRipristinoPassword)
        Screen.Focus()
    End Sub

    Public Sub FocusAfterUndo()
        Undo()
        If AppState.ds(WindowIndex).LogEnable Then ChannelLogger.frmCsv_LogItemAdding(AppState.dg(WindowIndex).StatoRipristinoPassword)
        Screen.Focus()
    End Sub

    ''' <summary>
    ''' Returns True as soon as any collection entry belongs to this window, and False for an empty
    ''' collection.
    ''' </summary>
    Public Function HasWindow() As Boolean
        Dim ctrl As TalvaLor.CtrlWinClass
        For Each ctrl In AppState.WindowCollection
            If ctrl.windowindex = WindowIndex Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Like HasWindow, but entries of type 1 and entries with an empty DbMisCompleto_get do not
    ''' count.
    ''' </summary>
    Public Function HasNamedWindow() As Boolean
        Dim ctrl As TalvaLor.CtrlWinClass
        For Each ctrl In AppState.WindowCollection
            If ctrl.windowindex = WindowIndex Then
                If (Not ctrl.tipo = 1) Then
                    If (ctrl.DbMisCompleto_get <> "") Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Counts selected entries of this window with the given type; any count above zero gives True.
    ''' </summary>
    Public Function HasSelectedOfType(ByVal ctrlType As Integer) As Boolean
        Dim cont As Integer = 0
        Dim ctrl As TalvaLor.CtrlWinClass
        For Each ctrl In AppState.WindowCollection
            If ctrl.windowindex = WindowIndex Then
                If ctrl.Selected Then
                    If ctrl.tipo = ctrlType Then
                        cont += 1
                    End If
                End If
            End If
        Next
        If cont > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The result is exactly what TryReadSelectedColor returns. The color it reads is discarded
    ''' here.
    ''' </summary>
    Public Function SelectedControlsHaveSameBackColor() As Boolean
        Dim color As Color
        Return TryReadSelectedColor(color)
    End Function


End Class
End Namespace
