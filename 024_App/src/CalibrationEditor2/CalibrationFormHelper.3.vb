' Toolbar, menu and panel handlers for the calibration editor. Each takes an instrument number
' that indexes the shared CalibrationGlobals.Calibrations state and the matching
' CalibrationGlobals.CalibrationMenus form, and acts on that instrument's selected object,
' indice_oggetto, where 0 means none is selected. Commands switch the external animation, change
' curve mode and 2D layout, or move the current Grid_Filter cell, and then redraw the charts. The
' panel and selection helpers keep the grid, the 3D chart cursor, the tree and the comparison
' window in step with that object. HandleToolbarCommand and ApplyPanelVisibility each set a flag
' on entry and clear it on exit, so a call that arrives while one of them is running returns at
' once.
Imports AppState

Namespace CalibrationEditor2
Partial Module CalibrationFormHelper
    ''' <summary>
    ''' Works as an on/off switch on extern_animation_requested. When the flag is set and an object
    ''' is selected, animation is switched off and the strip chart's marker is cleared. Otherwise
    ''' the request is raised. In both branches the BUTTON20 check state is set to match the new
    ''' flag.
    ''' </summary>
    Public Sub ToggleAnimation(ByVal NumeroStrumento As Int32)

        Dim indice_oggetto As Int32 = CalibrationGlobals.Calibrations(NumeroStrumento).indice_oggetto

        ' Both operands are evaluated because this is And, not AndAlso. With indice_oggetto = 0,
        ' control goes to the Else branch even when a request is pending, which leaves the flag
        ' True.
        If CalibrationGlobals.Calibrations(NumeroStrumento).extern_animation_requested And indice_oggetto > 0 Then

            CalibrationGlobals.Calibrations(NumeroStrumento).extern_animation_requested = False

            ' Chart cleanup runs only for strip-chart objects (StripRC > 0) and only once.
            ' SymbolClearingStatus is set inside the block and never cleared in this method, so a
            ' second switch-off skips it.
            If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC > 0 Then
                If Not CalibrationGlobals.Calibrations(NumeroStrumento).SymbolClearingStatus Then
                    CalibrationGlobals.Calibrations(NumeroStrumento).SymbolClearingStatus = True
                    ' The axis slot is resolved from the instrument and the object. Marking its
                    ' last plotted X value "no", together with clearing and hiding label 0,
                    ' removes the value readout from the strip chart.
                    CalibrationGlobals.Calibrations(NumeroStrumento).LastDatoX_Graph(ChartAnimation.ChannelAnimator.ResolveAxisSlot(NumeroStrumento, indice_oggetto)) = "no"
                    CalibrationGlobals.CalibrationMenus(NumeroStrumento).StripGrafico.Labels(0).Text = ""
                    CType(CalibrationGlobals.CalibrationMenus(NumeroStrumento).StripGrafico.Labels(0), Nevron.Chart.NContentPanel).Visible = False
                    Try
                        ' Moves the first constant line on the secondary Y axis 1000 units below
                        ' AssexGraficoMin; for example, a minimum of 0 puts it at -1000. Any
                        ' exception, such as the axis having no constant line, is only printed,
                        ' and the chart refresh still runs.
                        CType(CalibrationGlobals.CalibrationMenus(NumeroStrumento).StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.SecondaryY).ConstLines(0), Nevron.Chart.NValueAxisMarker).Value = CalibrationGlobals.Calibrations(NumeroStrumento).AssexGraficoMin - 1000
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try

                    CalibrationGlobals.CalibrationMenus(NumeroStrumento).StripGrafico.Refresh()
                End If

            End If

            ' This runs after the cleanup and also for objects that are not strip charts, so every
            ' switch-off highlights the last found cell.
            App.Calibration.CalibrationGridHelper.HighlightLastFoundCell(NumeroStrumento, indice_oggetto)
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).ToolStripVettore.Items("BUTTON20"))

        Else

            ' Raising the request clears LastDatoX_Grid(1) and (2) and zeroes both
            ' found-breakpoint indices. No value from an earlier run is carried into the new one.
            CalibrationGlobals.Calibrations(NumeroStrumento).extern_animation_requested = True
            CalibrationGlobals.Calibrations(NumeroStrumento).LastDatoX_Grid(1) = ""
            CalibrationGlobals.Calibrations(NumeroStrumento).LastDatoX_Grid(2) = ""
            CalibrationGlobals.Calibrations(NumeroStrumento).LastBp2_trovato = 0
            CalibrationGlobals.Calibrations(NumeroStrumento).LastBp1_trovato = 0
            ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).ToolStripVettore.Items("BUTTON20"))
        End If
    End Sub

    ''' <summary>
    ''' Dispatches a toolbar or menu key for the instrument's selected object. IsInitialized serves
    ''' as a busy flag. The call returns if the flag is already set or if indice_oggetto = 0.
    ''' Otherwise the flag is set for the dispatch and cleared afterwards, including for unknown
    ''' keys that fall to Case Else.
    ''' </summary>
    Public Sub HandleToolbarCommand(ByVal NumeroStrumento As Int32, ByVal se_c_e_command As String)

        Dim BP1, BP2 As Int32

        If App.Calibration.CalibrationGridHelper.IsInitialized Then

            Exit Sub
        End If

        Dim indice_oggetto As Int32 = CalibrationGlobals.Calibrations(NumeroStrumento).indice_oggetto

        If indice_oggetto = 0 Then

            Exit Sub
        End If

        App.Calibration.CalibrationGridHelper.IsInitialized = True

        ' BP1 and BP2 receive the current cell's breakpoint indices. The bounds checks below show
        ' that BP2 runs along the Bp1 axis (limited by Bp1Count, tested with GetBp1IsDisplayed)
        ' and BP1 along the Bp2 axis. Indices are 1-based: a decrement stops at 1 and an increment
        ' stops at the count.
        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetCurrentCellBPsIndexes(BP1, BP2)

        Select Case se_c_e_command

            ' Toggles the object's OneCurve flag and keeps the BUTTON15 check state equal to it.
            ' The chart mode is then refreshed so the new curve setting is drawn.
            Case "BUTTON15"
                'One curve

                If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).OneCurve Then

                    CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).OneCurve = False

                    ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).MenuStrip2d.Items("BUTTON15"))

                Else

                    CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).OneCurve = True

                    ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).MenuStrip2d.Items("BUTTON15"))
                End If
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)

            ' BUTTON32 is unchecked immediately, so it behaves as a push button and not a toggle;
            ' ColoriGrafico2d does the actual work.
            Case "BUTTON32"

                'Vertical/Orizzontal
                ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).MenuStrip2d.Items("BUTTON32"))
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).ColoriGrafico2d()

            ' BALH and BALV mirror each other. Each sets Vertical2DAlignment and saves it as "0"
            ' or "1" under Editor_2DChart_Alignment / Vertical. It then unchecks the opposite
            ' button and sets the split orientation before refreshing the chart mode, so only one
            ' of the two stays checked.
            Case "BALH"
                '1) CFG = 0
                CalibrationEditor.ApplicationModule.Vertical2DAlignment = False
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.EditorSection, "Editor_2DChart_Alignment", "Vertical", "0", False, False)

                '2) Resetta uichek button action
                ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).MenuStrip2d.Items("BALV"))
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).SplitGridE2D.Orientation = Orientation.Horizontal
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)

            Case "BALV"
                '1) CFG = 1
                CalibrationEditor.ApplicationModule.Vertical2DAlignment = True
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.EditorSection, "Editor_2DChart_Alignment", "Vertical", "1", False, False)

                '2) Resetta uichek button action
                ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(NumeroStrumento).MenuStrip2d.Items("BALH"))
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).SplitGridE2D.Orientation = Orientation.Vertical
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)

            ' StripRC 1 or 2 moves BP2 here, and any other value moves BP1. BUTTON16/17 test only
            ' StripRC = 2, which gives three mappings. For StripRC 2, up/down keys move BP2 and
            ' left/right keys move BP1. For StripRC 1, all four keys move BP2. For any other
            ' value, up/down move BP1 and left/right move BP2.
            Case "BUTTON18"

                'Shift Down sopra - con controllo estremi
                If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 2 Or CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 1 Then

                    ' Lower bound: with BP2 = 1 nothing moves, while with BP2 = 4 the cell goes to
                    ' (BP1, 3).
                    If BP2 > 1 Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1, BP2 - 1)
                        ' The visibility test uses the value BP2 held before the move. When the
                        ' grid reports that position as not displayed, SetFirstDisplayedBp1 is
                        ' called with -1.
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp1IsDisplayed(BP2) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp1(-1)
                        End If
                    End If

                Else

                    If BP1 > 1 Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1 - 1, BP2)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp2IsDisplayed(BP1) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp2(-1)
                        End If
                    End If
                End If
                ' The chart mode and chart visibility are refreshed after every navigation key,
                ' even when a bound stopped the move.
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)
                ChartVisibilityHelpers.ChartVisibilityService.UpdateVisibility(NumeroStrumento)

            Case "BUTTON19"
                'Shift Down sotto - con controllo estremi
                If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 2 Or CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 1 Then

                    ' Upper bound: with Bp1Count = 10, BP2 = 9 moves to 10, and BP2 = 10 stays
                    ' where it is.
                    If BP2 < CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp1Count Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1, BP2 + 1)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp1IsDisplayed(BP2) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp1(-1)
                        End If
                    End If

                Else

                    ' BP1 is bounded by Bp2Count, the count of the axis it indexes, and its
                    ' display state is tested with the Bp2 methods.
                    If BP1 < CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp2Count Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1 + 1, BP2)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp2IsDisplayed(BP1) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp2(-1)
                        End If
                    End If
                End If
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)
                ChartVisibilityHelpers.ChartVisibilityService.UpdateVisibility(NumeroStrumento)

            ' Same decrement as BUTTON18, but only StripRC = 2 selects the BP1 branch. StripRC 1
            ' falls to the Else and moves BP2.
            Case "BUTTON16"

                If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 2 Then

                    'Shift Right
                    If BP1 > 1 Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1 - 1, BP2)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp2IsDisplayed(BP1) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp2(-1)
                        End If
                    End If

                Else

                    'Shift Right
                    If BP2 > 1 Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1, BP2 - 1)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp1IsDisplayed(BP2) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp1(-1)
                        End If
                    End If
                End If
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)
                ChartVisibilityHelpers.ChartVisibilityService.UpdateVisibility(NumeroStrumento)

            ' Same bounds as BUTTON19 with the branches swapped: for StripRC 2, BP1 stops at
            ' Bp2Count; otherwise, BP2 stops at Bp1Count.
            Case "BUTTON17"

                If CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).StripRC = 2 Then

                    'Shift Left
                    If BP1 < CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp2Count Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1 + 1, BP2)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp2IsDisplayed(BP1) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp2(-1)
                        End If
                    End If

                Else

                    'Shift Left
                    If BP2 < CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp1Count Then

                        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, BP1, BP2 + 1)
                        If Not CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp1IsDisplayed(BP2) Then

                            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.SetFirstDisplayedBp1(-1)
                        End If
                    End If

                End If
                ChartLayoutHelpers.ChartModeManager.RefreshChartMode(NumeroStrumento)
                ChartVisibilityHelpers.ChartVisibilityService.UpdateVisibility(NumeroStrumento)

            Case Else

        End Select

        ' Clears the busy flag set before the dispatch, so the next command is accepted.
        App.Calibration.CalibrationGridHelper.IsInitialized = False

    End Sub

    ''' <summary>
    ''' Counts visible breakpoints on each axis over indices 1 to Count - 1, so the last index is
    ''' never counted. Returns True only when both axes have at least two visible. Example: Bp1Count
    ''' = 3 with indices 1 and 2 visible gives S1 = 2. Bp1Count = 2 allows at most S1 = 1, so the
    ''' result is False whatever is visible. A count of 0 or 1 skips the loop entirely.
    ''' </summary>
    Public Function HasEnoughVisibleBreakpoints(ByVal NumeroStrumento As Int32, ByVal indice_oggetto As Int32) As Boolean

        Dim S1 As Int16 = 0
        Dim S2 As Int16 = 0

        For [iS] = 1 To CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp1Count - 1

            If CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp1IsVisible([iS]) Then
                S1 += 1
            End If
        Next

        For [iS] = 1 To CalibrationGlobals.Calibrations(NumeroStrumento).OGGETTI_ARRAY(indice_oggetto).Bp2Count - 1

            If CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetBp2IsVisible([iS]) Then
                S2 += 1
            End If
        Next

        If S1 > 1 And S2 > 1 Then

            Return True
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' When the main split's Panel1 is collapsed and the vector flag is set, closes the object
    ''' editing view. It hides the modify menu and the filter grid, resets the filter, updates the
    ''' comparison window, clears the selected object and re-runs the tree selection code.
    ''' _isSyncing makes any call that arrives before this one finishes return at once.
    ''' </summary>
    Public Sub ApplyPanelVisibility(ByVal NumeroStrumento As Int32)
        If _isSyncing Then Exit Sub
        _isSyncing = True
        Dim indice_oggetto As Int32, finestra_confronto As Int32
        ' During an explicit load, only search visibility is rechecked and the form refreshed. The
        ' guard must be released here because this early exit skips the release at the end.
        If CalibrationGlobals.Calibrations(NumeroStrumento).richiesta_esplicita_di_caricamento Then
            CalibrationGlobals.CalibrationMenus(NumeroStrumento).VerificaVisiblityRicerca()
            CalibrationGlobals.CalibrationMenus(NumeroStrumento).Refresh()
            _isSyncing = False
            Exit Sub
        End If
        Dim fineRicerca As Boolean
        If App.Calibration.CalibrationGridHelper.IsVectorFlagSet(NumeroStrumento) Then
            If CalibrationGlobals.CalibrationMenus(NumeroStrumento).MainSplitContainer1.Panel1Collapsed Then
                indice_oggetto = CalibrationGlobals.Calibrations(NumeroStrumento).indice_oggetto
                ' The toolbar is updated for the item only while breakpoints are being edited.
                If App.Calibration.CalibrationGridHelper.IsEditingBPs(NumeroStrumento) Then
                    App.Calibration.CalibrationGridHelper.UpdateToolbarForItem(NumeroStrumento)
                End If
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).modificamenu_separator.Visible = False
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).modificamenu.Visible = False
                App.Calibration.CalibrationGridHelper.HideFilterGrid(NumeroStrumento)
                If CalibrationGlobals.Calibrations(NumeroStrumento).FormLoaded Then
                    ' The last found cell is highlighted only once the form has loaded and
                    ' BUTTON20 is visible.
                    If CalibrationGlobals.CalibrationMenus(NumeroStrumento).GetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(NumeroStrumento).ToolStripVettore.Items("BUTTON20")) Then App.Calibration.CalibrationGridHelper.HighlightLastFoundCell(NumeroStrumento, indice_oggetto)
                End If
                ' EditCalibrationObject and the highlight above still receive the current
                ' indice_oggetto. The index is reset to 0 only after the calls that take it as an
                ' argument.
                App.Calibration.CalibrationGridHelper.EditCalibrationObject(AppForms.AppRoot.MainForms.MainWindow, NumeroStrumento, indice_oggetto)
                App.Calibration.CalibrationGridHelper.SetFilterEnabled(NumeroStrumento, True)
                App.Calibration.CalibrationGridHelper.HideFilterGrid(NumeroStrumento)
                App.Calibration.CalibrationGridHelper.SetLayoutMode(NumeroStrumento, False)
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.ClearAll()
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).VerificaVisiblityRicerca()
                ' The comparison window is updated only when its index is 0 or more and its own
                ' vector flag is set. fineRicerca is passed with its default value False.
                finestra_confronto = CalibrationGlobals.Calibrations(NumeroStrumento).finestra_confronto
                If finestra_confronto >= 0 Then
                    If App.Calibration.CalibrationGridHelper.IsVectorFlagSet(finestra_confronto) Then App.Calibration.CalibrationGridHelper.ApplyComparisonHighlight(finestra_confronto, True, fineRicerca, False)
                End If
                ' Clearing indice_oggetto deselects the object. ReviewObjectPlacement, the tree
                ' reset and the selection-changed code all run with no object selected.
                CalibrationGlobals.Calibrations(NumeroStrumento).indice_oggetto = 0
                CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(NumeroStrumento, True, False)
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).Refresh()
                CalibrationUi.CalibrationStateReset.ResetTree(CalibrationGlobals.CalibrationMenus(NumeroStrumento).ElencoGruppiEOggettiTreeDEV)
                CalibrationGlobals.CalibrationMenus(NumeroStrumento).ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
            End If
        End If
        _isSyncing = False
    End Sub

    ''' <summary>
    ''' Returns False without any work during an explicit load. Otherwise it refreshes the compare
    ''' views and descriptors. It then returns the result of TrySelectTreeObject when the vector
    ''' flag is set, and True when it is not.
    ''' </summary>
    Public Function RefreshAndSelectObject(ByVal NumeroStrumento As Int32) As Boolean
        If CalibrationGlobals.Calibrations(NumeroStrumento).richiesta_esplicita_di_caricamento Then
            Return False
        End If
        Calibration.Comparison.ComparisonHelpers.RefreshCompareView(NumeroStrumento, True, False)
        ' A comparison window index of -1 is skipped, so only this instrument's compare view is
        ' refreshed.
        If CalibrationGlobals.Calibrations(NumeroStrumento).finestra_confronto <> -1 Then
            Calibration.Comparison.ComparisonHelpers.RefreshCompareView(CalibrationGlobals.Calibrations(NumeroStrumento).finestra_confronto, True, False)
        End If
        Calibration.Comparison.ComparisonHelpers.RefreshReferenceCompare(NumeroStrumento, True)
        ' Nodes(0) is read only when the tree has nodes, so an empty tree skips the descriptor
        ' load instead of raising an index error.
        If CalibrationGlobals.CalibrationMenus(NumeroStrumento).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then DescriptorReader.DescriptorLookup.LoadNodeDescriptors(NumeroStrumento, CalibrationGlobals.CalibrationMenus(NumeroStrumento).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
        If App.Calibration.CalibrationGridHelper.IsVectorFlagSet(NumeroStrumento) Then
            Return TrySelectTreeObject(NumeroStrumento)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Moves the 3D chart cursor to the grid's current cell. It returns early when no object is
    ''' selected, while Dentro_Grid_EnterCell is set, or before the form has loaded.
    ''' </summary>
    Public Sub SyncChart3dCursor(ByVal NumeroStrumento As Int32, ByRef c As DalmeTra.CalibC)

        Dim indice_oggetto As Int32 = CalibrationGlobals.Calibrations(NumeroStrumento).indice_oggetto

        If indice_oggetto = 0 Then

            Exit Sub
        End If

        If CalibrationGlobals.Calibrations(NumeroStrumento).Dentro_Grid_EnterCell Then

            Exit Sub
        End If

        If Not CalibrationGlobals.Calibrations(NumeroStrumento).FormLoaded Then
            Exit Sub
        End If

        App.Calibration.CalibrationGridHelper.RefreshCurrentSelection(NumeroStrumento)

        Dim BP1, BP2 As Int32

        ' The output arguments are passed as (BP2, BP1), the reverse of HandleToolbarCommand. Here
        ' BP1 holds the index along the Bp1 axis and is paired with GetFirstBp1Visible below.
        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetCurrentCellBPsIndexes(BP2, BP1)

        ' Only both indices being 0 counts as no current cell; a single 0 still updates the
        ' cursor.
        If BP2 = 0 And BP1 = 0 Then Exit Sub

        ' Chart indices are relative to the first visible breakpoint. With BP1 = 7 and the first
        ' visible Bp1 at 3, extern_current_x_index becomes 4. Both indices are set before
        ' Chart3d.Refresh so the redraw uses the new position.
        CalibrationGlobals.CalibrationMenus(NumeroStrumento).extern_current_x_index = BP1 - App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(NumeroStrumento, indice_oggetto)
        CalibrationGlobals.CalibrationMenus(NumeroStrumento).extern_current_z_index = BP2 - App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(NumeroStrumento, indice_oggetto)
        CalibrationGlobals.CalibrationMenus(NumeroStrumento).Chart3d.Refresh()

        ' Single-selection details are updated only when exactly one grid cell is selected.
        If CalibrationGlobals.CalibrationMenus(NumeroStrumento).Grid_Filter.GetOnlyOneSelected() Then

            App.Calibration.CalibrationGridHelper.UpdateSingleSelection(NumeroStrumento)

        End If

    End Sub
End Module
End Namespace
