' These routines react when a device's editor moves to a different calibration object. They record
' the object, rebuild the breakpoint grid, restore selection, charts and toolbar, optionally open
' the object's window, and then reload descriptor and checksum data. All state is read from and
' written to AppState.CalibrationGlobals, where Calibrations and CalibrationMenus are indexed per
' device by Indice_dispositivo. TrySelectTreeObject is the entry point from the object tree: it
' resolves the node's index, checks access, and then hands off to ApplyObjectChange. SyncBpHeaders
' copies breakpoint header texts between the side breakpoint grids and Grid_Filter around a grid
' refresh.
Imports App.Calibration
Imports App.Calibration2
Imports Calibration.Comparison

Namespace CalibrationEditor2
Partial Module CalibrationFormHelper

    ''' <summary>
    ''' The object index is stored as the last modified object before any grid work, and the grid is
    ''' then rebuilt under the vector flag. Selection, charts and toolbar are redone only when that
    ''' flag is set. The dialog, the database load and the comparison run whatever the flag is.
    ''' </summary>
    Sub ApplyObjectChange(ByVal Indice_dispositivo As Integer, ByVal IndiceOggetto As Integer, ByVal VisualizzaDialog As Boolean)
        Dim gestito As Boolean
        AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).MEMO_indice_oggetto_modificato = IndiceOggetto

        ' The flag is read once and drives both grid calls and the block below, so all of them see
        ' the same state.
        gestito = CalibrationGridHelper.IsVectorFlagSet(Indice_dispositivo)

        CalibrationGridEditor.BreakpointGridEditor.RebuildSortedGrid(Indice_dispositivo, IndiceOggetto, gestito, False)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(Indice_dispositivo, IndiceOggetto, gestito, False)

        If gestito Then

            CalibrationGridHelper.ProcessObjectCalibrationPoints(Indice_dispositivo, IndiceOggetto)
            CalibrationGridHelper.RefreshSelectionWithoutEvents(Indice_dispositivo)
            AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.AzzeraColoreBpSelezionato(IndiceOggetto)
            ' The forced refresh flag and the emptied entries 1 and 2 are set just before
            ' ApplySelectionChange runs, so they are in place when it reads them.
            AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).MandatoryGridRefresh = True
            AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).LastDatoX_Grid(1) = ""
            AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).LastDatoX_Grid(2) = ""
            CalibrationGridHelper.ApplySelectionChange(Indice_dispositivo)
            ChartLayoutHelpers.ChartModeManager.UpdateChartMode(Indice_dispositivo)
            ChartVisibilityHelpers.ChartVisibilityService.RefreshChartVisibility(Indice_dispositivo)
            CalibrationGridHelper.UpdateToolbarState(Indice_dispositivo, IndiceOggetto)
            CalibrationGridHelper.RefreshObjectDisplay(Indice_dispositivo)

            ' This puts the current cell back at the row and column kept in
            ' SituazioneArrayCalibrazione for this device.
            AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetCurrentCellCoordinates(IndiceOggetto, _
                                                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).SituazioneArrayCalibrazione.Currow, _
                                                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).SituazioneArrayCalibrazione.CurCol)

            ' ClearSelection also drops the current cell's selection, so the cell is captured
            ' first and then reselected. This leaves it as the only selected cell. Nothing is
            ' reselected when there is no current cell.
            Dim tempCell As DataGridViewCell = AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.CurrentCell
            AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.ClearSelection()
            If Not IsNothing(tempCell) Then
                tempCell.Selected = True
                AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.CurrentCell = tempCell
            End If

            ' The saved set of selected cells is reapplied last, on top of the single reselected
            ' cell.
            AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetSelectedCells(IndiceOggetto, AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).SituazioneArrayCalibrazione.Selezionati)
        End If

        If VisualizzaDialog Then
            ShowObjectWindow(Indice_dispositivo, gestito)
        End If
        LoadObjectFromDatabase(Indice_dispositivo)

        ' The comparison uses the device's indice_oggetto field, which this routine does not
        ' assign, rather than the IndiceOggetto argument.
        ComparisonHelpers.CompareWithReference(Indice_dispositivo, AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).indice_oggetto, True)
    End Sub

    ''' <summary>
    ''' Returns at once when the device has no current object (index 0). The object is loaded only
    ''' when the table type's column flag is off and the vector dimensions do not check out. The
    ''' follow-up selection and toolbar refreshes run only when gestito is true.
    ''' </summary>
    Sub ShowObjectWindow(ByVal Indice_dispositivo As Integer, ByVal gestito As Boolean)
        Dim iCal As Integer
        iCal = AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).indice_oggetto
        If iCal = 0 Then Exit Sub

        If Not CalibrationGridHelper.ColumnEnabledFlags(AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.TabelType) Then
            If Not CalibrationGridHelper.AreVectorDimensionsValid(Indice_dispositivo, iCal) Then
                ' Because 0 has already returned, this test only rules out negative indexes.
                If iCal > 0 Then
                    CalibrationGridHelper.LoadCalibrationObject(MainWindow, Indice_dispositivo, iCal, False)
                    If gestito Then Call CalibrationGridHelper.RefreshSelectionWithoutEvents(Indice_dispositivo)
                    If gestito Then Call CalibrationGridHelper.UpdateToolbarState(Indice_dispositivo, iCal)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while ScrollSyncEnabled is set. Header texts are pushed from the side grids
    ''' into Grid_Filter, the grid is refreshed with the current cell parked at (1,1), and the texts
    ''' are then copied back. A current cell that is neither in row 0 nor in column 0 skips both
    ''' copy loops.
    ''' </summary>
    Sub SyncBpHeaders(ByVal Indice_dispositivo As Integer)
        If ScrollSyncEnabled Then Exit Sub
        Dim iRow As Integer
        Dim iCol As Integer
        Dim iCal As Integer
        'find current object index
        iCal = AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).indice_oggetto
        If iCal = 0 Then Exit Sub

        ' iRow and iCol receive the current cell's breakpoint indexes. Row 0 selects the first
        ' breakpoint axis and column 0 the second.
        AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.GetCurrentCellBPsIndexes(iRow, iCol)

        ' ProtonicReversal decides which side grid holds breakpoint axis 1. With it set, and a
        ' Bp1Count of 3, headers 1 to 3 take cell 0 of BPGrid_Column0 rows 0 to 2. Without it,
        ' they take cells 0 to 2 of row 0 in BPGrid_Row0.
        If iRow = 0 Then
            If AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.ProtonicReversal Then
                'IDX1
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetBp1HeaderText(i, _
                        CType(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Column0.Rows(i - 1).Cells(0).Value, String))
                Next
            Else

                'IDY1
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetBp1HeaderText(i, _
                        CType(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Row0.Rows(0).Cells(i - 1).Value, String))
                Next
            End If
        ElseIf iCol = 0 Then
            If AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.ProtonicReversal Then
                'IDY2
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp2Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetBp2HeaderText(i, _
                            CType(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Row0.Rows(0).Cells(i - 1).Value, String))
                Next
            Else
                'IDX2
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp2Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetBp2HeaderText(i, _
                            CType(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Column0.Rows(i - 1).Cells(0).Value, String))
                Next

            End If
        End If

        ' The current cell is parked at (1,1) while values, breakpoint visibility and charts
        ' refresh. The original coordinates are restored further down.
        Call AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetCurrentCellCoordinates(iCal, 1, 1)

        CalibrationGridHelper.UpdateGridValues(Indice_dispositivo)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(Indice_dispositivo, iCal, True, False)

        Call CalibrationGridHelper.UpdateChartVisibility(Indice_dispositivo, iCal)

        Call CalibrationGridHelper.RefreshSelectionWithoutEvents(Indice_dispositivo)

        ' Chart visibility is recomputed a second time because the current cell has moved back to
        ' the position it had on entry.
        Call AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.SetCurrentCellCoordinates(iCal, iRow, iCol)
        Call CalibrationGridHelper.UpdateChartVisibility(Indice_dispositivo, iCal)

        ' selchange_proibito is cleared only after all the cell moves above have been made.
        AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).selchange_proibito = False

        If CalibrationGridHelper.IsVectorFlagSet(Indice_dispositivo) Then

            Call CalibrationGridHelper.ApplySelectionChange(Indice_dispositivo)
            Call ChartLayoutHelpers.ChartModeManager.UpdateChartMode(Indice_dispositivo)
            ChartVisibilityHelpers.ChartVisibilityService.RefreshChartVisibility(Indice_dispositivo)
            CalibrationGridHelper.UpdateToolbarState(Indice_dispositivo, iCal)
        End If


        ' This reverse copy writes Grid_Filter's header texts back into the same side grid cells,
        ' using the same ProtonicReversal mapping as the first pass.
        If iRow = 0 Then
            If AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.ProtonicReversal Then
                'IDX1
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Column0.Rows(i - 1).Cells(0).Value = AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.GetBp1HeaderText(i)
                Next
            Else
                'IDY1
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Row0.Rows(0).Cells(i - 1).Value = AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.GetBp1HeaderText(i)
                Next
            End If

        ElseIf iCol = 0 Then
            If AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.ProtonicReversal Then
                'IDY2
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp2Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Row0.Rows(0).Cells(i - 1).Value = AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.GetBp2HeaderText(i)
                Next
            Else
                'IDX2
                For i = 1 To _
                    AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(iCal).Bp2Count
                    AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).BPGrid_Column0.Rows(i - 1).Cells(0).Value = AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).Grid_Filter.GetBp2HeaderText(i)
                Next
            End If
        End If
        ' The vector flag is not checked here; gestito is passed as True.
        ShowObjectWindow(Indice_dispositivo, True)
        LoadObjectFromDatabase(Indice_dispositivo)

    End Sub


    ''' <summary>
    ''' A fresh descriptor is filled, along with the point and page indexes, by
    ''' LoadAndVerifyChecksum. Only after that are all three passed to ShowChecksumLabels, so the
    ''' order of the two calls matters.
    ''' </summary>
    Sub LoadObjectFromDatabase(ByVal Indice_dispositivo As Integer)
        Dim POint_idx As Integer, Page_idx As Integer
        Dim objCalDescriptorPD As CalneZa.OggettoDescrittoreClass
        objCalDescriptorPD = New CalneZa.OggettoDescrittoreClass

        CalibrationGridHelper.LoadAndVerifyChecksum(Indice_dispositivo, objCalDescriptorPD, POint_idx, Page_idx, False)
        CalibrationGridHelper.ShowChecksumLabels(Indice_dispositivo, objCalDescriptorPD, POint_idx, Page_idx)
    End Sub

    ''' <summary>
    ''' Returns False when no node is selected, when the node's index is 0, when the vector flag is
    ''' clear, or when access verification fails. It returns True once the object change has been
    ''' applied.
    ''' </summary>
    Function TrySelectTreeObject(ByVal Indice_dispositivo As Integer) As Boolean
        Dim indice_oggetto As Integer
        Dim gestito As Boolean, selection_agree As Boolean
        Dim passwordVerified As Boolean

        If AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
            TrySelectTreeObject = False
            Exit Function
        End If
        ' The node's DataKey must be a GridRowKey; its ManagementIndex is the object index used
        ' from here on.
        indice_oggetto = CType(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DescriptorReader.DescriptorLookup.GridRowKey).ManagementIndex


        If indice_oggetto = 0 Then
            TrySelectTreeObject = False
        Else
            If CalibrationGridHelper.IsVectorFlagSet(Indice_dispositivo) Then

                ' The current grid selection is saved before anything switches to the new object.
                SaveGridSelection(Indice_dispositivo)

                ' Only table type 1 needs the password check and mapping open. If that fails, the
                ' function returns False before any object state changes.
                If AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.TabelType = 1 Then
                    If Not CalibrationAccess.VerifyPasswordAndOpenMapping(Indice_dispositivo, AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.Calibration1BasedIndex, AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa, AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, _
                        passwordVerified, False) Then TrySelectTreeObject = False : Exit Function
                End If

                TrySelectTreeObject = True

                ' The object is marked as not yet read, so it is treated as unread when the object
                ' change is applied below.
                AppState.CalibrationGlobals.Calibrations(Indice_dispositivo).OGGETTI_ARRAY(indice_oggetto).GiaLetto = False


                ' The checked states of BUTTON20 and BUTTON04 are captured before entering the
                ' cell. If BUTTON20 flips during EnterGridCell, ToggleAnimation runs. The toolbar
                ' update depends on BUTTON04's state from before the entry.
                selection_agree = ToolbarHelpers.ToolbarItemHelper.IsItemChecked(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ToolStripVettore.Items("BUTTON20"))
                gestito = ToolbarHelpers.ToolbarItemHelper.IsItemChecked(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ToolStripVettore.Items("BUTTON04"))
                Call CalibrationGridHelper.SyncReferenceCalibrationSelection(Indice_dispositivo)
                Call CalibrationGridHelper.EnterGridCell(Indice_dispositivo, AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ElencoGruppiEOggettiTreeDEV.SelectedNode, True)
                If selection_agree <> ToolbarHelpers.ToolbarItemHelper.IsItemChecked(AppState.CalibrationGlobals.CalibrationMenus(Indice_dispositivo).ToolStripVettore.Items("BUTTON20")) Then ToggleAnimation(Indice_dispositivo)
                If gestito Then Call CalibrationGridHelper.UpdateToolbarForItem(Indice_dispositivo)

                ' The change is applied with the dialog enabled, so the object window logic runs
                ' for tree selections.
                ApplyObjectChange(Indice_dispositivo, indice_oggetto, True)

                TrySelectTreeObject = True
            Else
                TrySelectTreeObject = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets the main window's minimum width to 350 per loaded editor window and keeps its minimum
    ''' height. For example, three windows give 1050. With no windows the width is 350, the same as
    ''' with one window.
    ''' </summary>
    Sub AdjustFormMinimumWidth()
        If ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows() > 0 Then
            Dim tsize2 As Size
            tsize2 = MainWindow.MinimumSize
            tsize2.Width = (ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows()) * 350
            MainWindow.MinimumSize = tsize2
        Else
            Dim tsize2 As Size
            tsize2 = MainWindow.MinimumSize
            tsize2.Width = 350
            MainWindow.MinimumSize = tsize2
        End If
    End Sub

End Module
End Namespace
