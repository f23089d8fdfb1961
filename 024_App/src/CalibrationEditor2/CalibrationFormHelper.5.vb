' Turns key presses and toolbar toggles into actions on the calibration editor window picked by
' calibIndex, reading and changing the shared per-window entries in
' CalibrationGlobals.CalibrationMenus and CalibrationGlobals.Calibrations. HandleCalibrationKey
' sorts a key by the grid layout, input focus and edit state, then either dispatches a toolbar
' command, moves the grid selection to a visible breakpoint, or changes the step used by the +/-
' commands. That step comes from module-level tick fields kept between calls, so a held key speeds
' up the longer it stays down. The two toolbar methods work like toggles. Each reads whether the
' 2D chart, the grid and the chart area are visible, then sets the check marks, the per-object
' chart flags and StripRC, then calls UpdateChartVisibility (or HideFilterGrid when no object is
' selected) and redraws.
Imports AppState
Imports App.Calibration
Imports ChartLayoutHelpers

Namespace CalibrationEditor2
Partial Module CalibrationFormHelper

    ''' <summary>
    ''' keyAction 0 is treated as KeyDown; any other value takes the else branches in the +/- and
    ''' backslash handling. The method can run several independent steps for one key: the +/- step,
    ''' arrow movement, the L command and the function-key table each have their own Select.
    ''' </summary>
    Public Sub HandleCalibrationKey(ByVal calibIndex As Integer,
                              ByVal objectIndex As Integer,
                              ByVal keyCode As Keys,
                              ByVal keyAction As Integer)
        ' calib and CalibrationGlobals.CalibrationMenus(calibIndex) are the same entry; some of
        ' the code below uses the local and some indexes the global again.
        Dim calib As DalmeTra.CalibC = CalibrationGlobals.CalibrationMenus(calibIndex)
        Dim pressedKey As Keys = keyCode
        Dim SpecialRow As Boolean
        Select Case pressedKey
            ' Escape only restores the panel layout and returns, so none of the handlers below
            ' ever sees it.
            Case System.Windows.Forms.Keys.Escape
                'Exit from full screen
                ApplyPanelVisibility(calibIndex)
                Exit Sub
        End Select
        ' SpecialRow becomes True when the first row or first column of Grid_layout has any size.
        ' In that layout the +/- stepping and the arrow movement are skipped, but L and the
        ' function keys still work.
        SpecialRow = False
        If CalibrationGlobals.CalibrationMenus(calibIndex).Grid_layout.RowStyles(0).Height > 0 Or CalibrationGlobals.CalibrationMenus(calibIndex).Grid_layout.ColumnStyles(0).Width > 0 Then
            SpecialRow = True
        End If

        ' +/- act on the values only when no direct-entry or correction text box has focus, so
        ' typing '+' or '-' into those boxes is not also sent as a command.
        If (Not SpecialRow And Not calib.Valore_input_diretto.Focused And
            Not calib.correzione_assoluta_valore.Focused And Not calib.correzione_percentuale_valore.Focused) Then
            ' My.Computer.Clock.TickCount counts milliseconds, so every time comparison below is
            ' in ms.
            Dim Ticks As Long = My.Computer.Clock.TickCount
            ' The step doubles for each 500 ms the key stays held, up to 128 after 3.5 s.
            Dim mSheTickCount As Integer = 500
            Select Case keyCode
                Case Keys.Oemplus, Keys.Add ' + sul tastierino numerico 
                    ' The key is ignored while the BUTTON01 toolbar item is hidden, matching what
                    ' the mouse can reach.
                    If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON01")) Then
                        If (keyAction = 0) Then
                            ' A gap of more than 100 ms since the last KeyDown starts a new burst.
                            ' The first press then measures 0 ms elapsed and gets step 1, while
                            ' auto-repeat events, which arrive closer together, keep the burst
                            ' start and let the step grow.
                            If ((Ticks - _baselineTicks) > 100) Then
                                'Critical value to no discard first KeyDown
                                _addBurstStartTick = Ticks
                            End If
                            Dim StepTmp As Integer = 1
                            ' Example: auto-repeat started 1200 ms ago. 1200 is not above 1500 but
                            ' is above 1000 (500*2), so StepTmp becomes 4. At 3600 ms it is above
                            ' 3500 and becomes 128.
                            If ((Ticks - _addBurstStartTick) > mSheTickCount * 7) Then
                                StepTmp = 128
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount * 6) Then
                                StepTmp = 64
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount * 5) Then
                                StepTmp = 32
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount * 4) Then
                                StepTmp = 16
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount * 3) Then
                                StepTmp = 8
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount * 2) Then
                                StepTmp = 4
                            ElseIf ((Ticks - _addBurstStartTick) > mSheTickCount) Then
                                StepTmp = 2
                            Else
                                StepTmp = 1
                            End If
                            ' On KeyDown the mode is set to 0 with the computed step in
                            ' DefaultMode; the other key action sets mode 12 and leaves
                            ' DefaultMode as it was.
                            CalibrationGridHelper.KeyRepeatMode = 0
                            CalibrationGridHelper.DefaultMode = StepTmp
                            ' Stored after the step is chosen, so the next event measures its gap
                            ' from this one and the burst test on the next call works.
                            _baselineTicks = Ticks
                        Else
                            CalibrationGridHelper.KeyRepeatMode = 12
                        End If
                        ' Dispatched on every key action, not only KeyDown, once the button is
                        ' visible.
                        DispatchButtonCommand(calibIndex, "BUTTON01")
                    End If
                ' Same scheme as '+', but with its own pair of tick fields, so '+' and '-' bursts
                ' are timed separately.
                Case Keys.OemMinus, Keys.Subtract '- sul tastierino numerico 
                    If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON02")) Then
                        If (keyAction = 0) Then
                            ' The threshold is the same 100 ms as for '+': a longer gap resets
                            ' _lastTickCheck so the first press gets step 1.
                            If ((Ticks - _lastSubtractPressTick) > 100) Then
                                'Critical value to no discard first KeyDown
                                _lastTickCheck = Ticks
                            End If
                            Dim StepTmp As Integer = 1
                            If ((Ticks - _lastTickCheck) > mSheTickCount * 7) Then
                                StepTmp = 128
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount * 6) Then
                                StepTmp = 64
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount * 5) Then
                                StepTmp = 32
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount * 4) Then
                                StepTmp = 16
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount * 3) Then
                                StepTmp = 8
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount * 2) Then
                                StepTmp = 4
                            ElseIf ((Ticks - _lastTickCheck) > mSheTickCount) Then
                                StepTmp = 2
                            Else
                                StepTmp = 1
                            End If

                            ' Same hand-off as for '+': mode 0 plus step on KeyDown, mode 12 on
                            ' the other action.
                            CalibrationGridHelper.KeyRepeatMode = 0
                            CalibrationGridHelper.DefaultMode = StepTmp
                            _lastSubtractPressTick = Ticks
                        Else
                            CalibrationGridHelper.KeyRepeatMode = 12
                        End If
                        DispatchButtonCommand(calibIndex, "BUTTON02")
                    End If
            End Select
        End If

        'Movimento con tastiera.
        If Not SpecialRow Then
            ' Arrow movement does not check text-box focus, only SpecialRow, and acts only while
            ' BPsInFaseEditazione is set.
            Select Case keyCode
                Case Keys.Left 'Freccia a sinistra
                    If CalibrationGlobals.Calibrations(calibIndex).BPsInFaseEditazione Then 'Spostamento nel movimento
                        ' Left/Right move along Bp1 only while no Bp2 index is selected (0 means
                        ' none, since indices are 1-based).
                        If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 = 0) Then
                            'Non sono editate le BP
                            If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 > CalibrationGridHelper.GetFirstBp1Visible(calibIndex, objectIndex)) Then
                                '-----------------------------------------------------'
                                'Movimento possibile

                                Dim PrevBp1Index_Base1 As Integer

                                ' Starts from the current index. If the search below finds no
                                ' visible Bp1, the same cell is selected again.
                                PrevBp1Index_Base1 = CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1

                                Dim lPreviousBPsIndexList As List(Of CalneZa.EvneZa.GridBPsIndexes)
                                Dim mCurrGridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes

                                ' Walks backwards and stops at the nearest visible Bp1. Example:
                                ' selected 5, column 4 filtered out, 3 visible, so 3 is selected.
                                For iTmp As Integer = CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 - 1 To CalibrationGridHelper.GetFirstBp1Visible(calibIndex, objectIndex) Step -1
                                    If CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.GetBp1IsVisible(iTmp) Then
                                        PrevBp1Index_Base1 = iTmp
                                        Exit For
                                    End If
                                Next

                                lPreviousBPsIndexList = New List(Of CalneZa.EvneZa.GridBPsIndexes)
                                ' Bp2 is set to 0 so the selection stays on the Bp1 axis only.
                                mCurrGridBPsIndexes.Bp2Index_Base1 = 0
                                mCurrGridBPsIndexes.Bp1Index_Base1 = PrevBp1Index_Base1
                                lPreviousBPsIndexList.Add(mCurrGridBPsIndexes)

                                ' One single-entry list replaces the selection for objectIndex.
                                CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.SetSelectedCells(objectIndex, lPreviousBPsIndexList)

                                '-----------------------------------------------------'
                            End If
                        End If
                    End If
                Case Keys.Right 'Freccia a destra
                    If CalibrationGlobals.Calibrations(calibIndex).BPsInFaseEditazione Then 'Spostamento nel movimento
                        If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 = 0) Then
                            'Non sono editate le BP
                            If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 < CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Bp1Count) Then
                                '-----------------------------------------------------'
                                'Movimento possibile

                                Dim NextBp1Index_Base1 As Integer

                                ' Right is bounded by the object's Bp1Count, so the loop below
                                ' never goes past the last 1-based index.
                                NextBp1Index_Base1 = CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1

                                Dim lNextBPsIndexList As List(Of CalneZa.EvneZa.GridBPsIndexes)
                                Dim mCurrGridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes

                                ' Forward search for the next visible Bp1. When every later column
                                ' is hidden, NextBp1Index_Base1 keeps the current value.
                                For iTmp As Integer = CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 + 1 To CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Bp1Count
                                    If CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.GetBp1IsVisible(iTmp) Then
                                        NextBp1Index_Base1 = iTmp
                                        Exit For
                                    End If
                                Next

                                lNextBPsIndexList = New List(Of CalneZa.EvneZa.GridBPsIndexes)
                                mCurrGridBPsIndexes.Bp2Index_Base1 = 0
                                mCurrGridBPsIndexes.Bp1Index_Base1 = NextBp1Index_Base1
                                lNextBPsIndexList.Add(mCurrGridBPsIndexes)

                                CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.SetSelectedCells(objectIndex, lNextBPsIndexList)
                                '-----------------------------------------------------'
                            End If
                        End If
                    End If
                ' Up/Down mirror Left/Right on the Bp2 axis and apply only while no Bp1 index is
                ' selected.
                Case Keys.Up 'Freccia in alto
                    If CalibrationGlobals.Calibrations(calibIndex).BPsInFaseEditazione Then 'Spostamento nel movimento 
                        If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 = 0) Then
                            'Non sono editate le BP
                            If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 > CalibrationGridHelper.GetFirstBp2Visible(calibIndex, objectIndex)) Then
                                '-----------------------------------------------------'
                                'Movimento possibile

                                Dim PrevBp2Index_Base1 As Integer

                                PrevBp2Index_Base1 = CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1

                                Dim lPreviousBPsIndexList As List(Of CalneZa.EvneZa.GridBPsIndexes)
                                Dim mCurrGridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes

                                ' Walks down to GetFirstBp2Visible and stops at the first visible
                                ' Bp2.
                                For iTmp As Integer = CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 - 1 To CalibrationGridHelper.GetFirstBp2Visible(calibIndex, objectIndex) Step -1
                                    If CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.GetBp2IsVisible(iTmp) Then
                                        PrevBp2Index_Base1 = iTmp
                                        Exit For
                                    End If
                                Next

                                lPreviousBPsIndexList = New List(Of CalneZa.EvneZa.GridBPsIndexes)
                                ' Bp1 is 0 here, the reverse of the Left/Right case, keeping the
                                ' selection on the Bp2 axis.
                                mCurrGridBPsIndexes.Bp2Index_Base1 = PrevBp2Index_Base1
                                mCurrGridBPsIndexes.Bp1Index_Base1 = 0
                                lPreviousBPsIndexList.Add(mCurrGridBPsIndexes)

                                CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.SetSelectedCells(objectIndex, lPreviousBPsIndexList)

                                '-----------------------------------------------------'
                            End If
                        End If
                    End If
                ' Down is bounded by Bp2Count. Like Right, it keeps the current index when no
                ' later Bp2 is visible.
                Case Keys.Down  'Freccia in basso
                    If CalibrationGlobals.Calibrations(calibIndex).BPsInFaseEditazione Then 'Spostamento nel movimento
                        If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp1_Selezionato_Base1 = 0) Then
                            'Non sono editate le BP
                            If (CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 < CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Bp2Count) Then
                                '-----------------------------------------------------'
                                'Movimento possibile

                                Dim NextBp2Index_Base1 As Integer

                                NextBp2Index_Base1 = CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1


                                Dim lNextBPsIndexList As List(Of CalneZa.EvneZa.GridBPsIndexes)
                                Dim mCurrGridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes

                                ' Forward search for the next visible Bp2 up to Bp2Count
                                ' inclusive.
                                For iTmp As Integer = CalibrationGlobals.CalibrationMenus(calibIndex).Bp2_Selezionato_Base1 + 1 To CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).Bp2Count
                                    If CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.GetBp2IsVisible(iTmp) Then
                                        NextBp2Index_Base1 = iTmp
                                        Exit For
                                    End If
                                Next

                                lNextBPsIndexList = New List(Of CalneZa.EvneZa.GridBPsIndexes)
                                mCurrGridBPsIndexes.Bp2Index_Base1 = NextBp2Index_Base1
                                mCurrGridBPsIndexes.Bp1Index_Base1 = 0
                                lNextBPsIndexList.Add(mCurrGridBPsIndexes)

                                CalibrationGlobals.CalibrationMenus(calibIndex).Grid_Filter.SetSelectedCells(objectIndex, lNextBPsIndexList)

                                '-----------------------------------------------------'
                            End If
                        End If
                    End If
            End Select

        End If

        ' L runs BUTTON303 only outside breakpoint editing, and SpecialRow does not affect it.
        If Not CalibrationGlobals.Calibrations(calibIndex).BPsInFaseEditazione Then
            Select Case keyCode
                Case Keys.L
                    DispatchButtonCommand(calibIndex, "BUTTON303")
            End Select
        End If

        ' These shortcuts run regardless of SpecialRow and focus, each guarded by the state of its
        ' toolbar or menu item.
        Select Case keyCode
            Case Keys.F6
                ' F6 and F7 are checked against MenuStrip2d and routed through
                ' HandleToolbarCommand. The other keys are checked against ToolStripVettore and go
                ' through DispatchButtonCommand.
                If calib.GetToolbarItemVisibility(calib.MenuStrip2d.Items("BUTTON16")) Then 'Ridisegno Grafico
                    'Modificare anche qui se modificato in CalibC.MenuStrip2d
                    HandleToolbarCommand(calibIndex, "BUTTON16")
                End If
            Case Keys.F7
                'Modificare anche qui se modificato in CalibC.MenuStrip2d
                If calib.GetToolbarItemVisibility(calib.MenuStrip2d.Items("BUTTON17")) Then 'Nuova Curva
                    HandleToolbarCommand(calibIndex, "BUTTON17")
                End If
            Case Keys.F9
                If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON04")) Then ' Reset
                    'Modificare anche qui se modificato in CalibC.ToolStripVettore_ItemClicked
                    DispatchButtonCommand(calibIndex, "BUTTON04")
                End If
            Case Keys.F8
                ' F8 and F11 test whether the item is enabled rather than visible, so a visible
                ' but disabled item blocks the shortcut.
                If calib.GetToolbarItemEnable(calib.ToolStripVettore.Items("BUTTON08")) Then ' applica J
                    'Modificare anche qui se modificato in CalibC.ToolStripVettore_ItemClicked
                    DispatchButtonCommand(calibIndex, "BUTTON08")
                End If
            Case Keys.F11
                If calib.GetToolbarItemEnable(calib.ToolStripVettore.Items("BUTTON09")) Then ' applica J
                    'Modificare anche qui se modificato in CalibC.ToolStripVettore_ItemClicked
                    DispatchButtonCommand(calibIndex, "BUTTON09")
                End If
            Case Keys.F12
                If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON20")) Then 'Cursor2
                    'Modificare anche qui se modificato in CalibC.ToolStripVettore_ItemClicked
                    DispatchButtonCommand(calibIndex, "BUTTON20")
                End If
            Case Keys.Delete
                If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON07")) Then 'Scancella
                    DispatchButtonCommand(calibIndex, "BUTTON07")
                End If
            Case Keys.Insert
                If calib.GetToolbarItemVisibility(calib.ToolStripVettore.Items("BUTTON05")) Then 'Aggiungi
                    DispatchButtonCommand(calibIndex, "BUTTON05")
                End If
            ' Backslash sends BUTTON18 on KeyDown and BUTTON19 on the other action, only while the
            ' 2D chart is shown, giving a press/release pair.
            Case Keys.OemBackslash  ' \
                If keyAction = 0 Then 'KeyDown
                    If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
                        HandleToolbarCommand(calibIndex, "BUTTON18")
                    End If
                Else
                    If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
                        HandleToolbarCommand(calibIndex, "BUTTON19")
                    End If
                End If

        End Select
        ' Clears only the local reference; the menu entry in CalibrationGlobals is untouched.
        calib = Nothing
    End Sub

    ''' <summary>
    ''' Exits at once when the calibration is not loaded. Otherwise it re-edits the current object
    ''' and then refreshes only the two table types handled below.
    ''' </summary>
    Public Sub ReloadCalibrationTable(ByVal calibIndex As Integer,
                                   ByVal tableChanged As Boolean)
        Dim objectIndex As Integer
        Dim tableType As Integer
        ' tableChanged is ByVal and set to False here, so ShowTimeDiagramTable always receives
        ' False whatever the caller passed.
        tableChanged = False

        If Not (CalibrationGlobals.Calibrations(calibIndex).CalibrazioneCaricata) Then
            Exit Sub
        End If

        ' Works on the object currently selected in the calibration, not on one chosen by the
        ' caller.
        objectIndex = CalibrationGlobals.Calibrations(calibIndex).indice_oggetto
        ' Runs before the table-type dispatch, so both table refresh paths see the object already
        ' set up for editing.
        CalibrationGridHelper.EditCalibrationObject(My.Forms.MainWindow, calibIndex, objectIndex)

        tableType = CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.TabelType

        ' Time-diagram tables are redrawn through ShowTimeDiagramTable, plain diagram tables
        ' through SendCalibrationCommand. Any other TabelType gets only the EditCalibrationObject
        ' call above.
        If tableType = DevExpressObjects.TabelTypes.TabTempoXDiagramma Then
            CalibrationGridHelper.ShowTimeDiagramTable(calibIndex, CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.TabelType, tableChanged, False)
        ElseIf tableType = DevExpressObjects.TabelTypes.TabXDiagramma Then
            CalibrationGridHelper.SendCalibrationCommand(calibIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the 2D vector view. The two early exits only sync the BUTTON11 check mark to the
    ''' current state; the rest flips the view and updates the flags and the Reset button.
    ''' </summary>
    Public Sub UpdateTwoDChartToolbar(ByVal calibIndex As Integer)
        Dim objectIndex As Integer = CalibrationGlobals.Calibrations(calibIndex).indice_oggetto

        ' When the 2D chart is shown without the grid, BUTTON11 is checked and nothing else
        ' changes.
        If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
            If Not CalibrationGridHelper.IsGridVisible(calibIndex) Then
                ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON11")) ' vettore 2d
                Exit Sub
            End If
        Else
            ' When neither the 2D chart nor the chart area is shown, BUTTON11 is cleared and
            ' nothing else changes.
            If Not ChartModeManager.IsChartAreaVisible(calibIndex) Then
                ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON11")) ' vettore 2d
                Exit Sub
            End If
        End If
        ' StripRC 1 is set on both toggle paths below before the chart is refreshed.
        CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).StripRC = 1
        '---------------------------------------------------------'
        If Not CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
            ' Turning 2D on: the 3D and table buttons are cleared so only BUTTON11 stays checked.
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON12")) ' vettore 3d
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON13")) ' Tabella 
            ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON11")) ' vettore 2d
            ' The per-object flag is written only when an object is selected (objectIndex not
            ' negative).
            If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = True
            ChartModeManager.RefreshChartStrip(calibIndex)
            ' Reset is hidden while the 2D view is being turned on.
            CalibrationGlobals.CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON04"), False) 'reset 
        Else
            ' Turning 2D off: Reset is shown again only if breakpoints are editable in the current
            ' vector, and then only when the calibration is not read-only.
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON11")) ' vettore 2d
            If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = False
            If CalibrationGlobals.Calibrations(calibIndex).BPModificabileNelVettoreCorrente Then CalibrationGlobals.CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON04"), Not CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.ReadOnlyFlag) 'reset 
        End If

        ' A negative objectIndex means no object, so the filter grid is hidden instead of
        ' recomputing chart visibility.
        If (objectIndex < 0) Then CalibrationGridHelper.HideFilterGrid(calibIndex) Else CalibrationGridHelper.UpdateChartVisibility(calibIndex, objectIndex)

        ' Is2DChartVisible is read again after UpdateChartVisibility, so the tool and redraw apply
        ' to the new state.
        If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
            ChartModeManager.ActivateChartTool(calibIndex, System.Windows.Forms.MouseButtons.Left)
            ChartModeManager.RedrawChart(calibIndex)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the chart-strip mode stored as StripRC 2 and keeps BUTTON12, BUTTON11, BUTTON13 and
    ''' BUTTON14 and the per-object flags in line with it.
    ''' </summary>
    Public Sub UpdateChartStripToolbar(ByVal calibIndex As Integer)
        Dim objectIndex As Integer = CalibrationGlobals.Calibrations(calibIndex).indice_oggetto

        ' When StripRC is 3 the table item is cleared and the flow goes on. With the grid hidden,
        ' any other StripRC only checks BUTTON12 and returns.
        If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
            If Not CalibrationGridHelper.IsGridVisible(calibIndex) Then
                ' StripRC 3 clears the table item and TwoDChartIsVisible, then goes on to the
                ' toggle below.
                If (CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).StripRC = 3) Then
                    ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON13")) ' Tabella
                    If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = False
                Else
                    ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON12")) ' vettore 3d
                    Exit Sub
                End If
            Else
                ' With the grid also visible, StripRC 3 is cleared the same way; other values fall
                ' through to the toggle unchanged.
                If (CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).StripRC = 3) Then
                    ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON13")) ' Tabella
                    If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = False
                End If
            End If
        Else
            ' Neither 2D chart nor chart area shown: BUTTON12 is cleared and the method stops.
            If Not ChartModeManager.IsChartAreaVisible(calibIndex) Then
                ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON12")) ' vettore 3d
                Exit Sub
            End If
        End If
        ' BUTTON14 and ThreeDChartIsVisible are always cleared on the paths that reach this point.
        ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON14"))
        If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).ThreeDChartIsVisible = False
        '---------------------------------------------------------'
        If Not CalibrationGridHelper.Is2DChartVisible(calibIndex) Or Not CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).StripRC = 2 Then
            ' Entered when the chart is hidden or StripRC is not yet 2. Example: StripRC 1 with
            ' the chart and grid visible switches to 2 and checks BUTTON12.
            CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).StripRC = 2
            ChartModeManager.RefreshChartStrip(calibIndex)
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON11")) ' vettore 2d
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON13")) ' Tabella
            ToolbarHelpers.ToolbarItemHelper.CheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON12")) ' vettore 3d
            If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = True
            ' As in the 2D toggle, Reset is hidden while this mode is being turned on.
            CalibrationGlobals.CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON04"), False) 'reset

        Else
            ' Reached only when the chart is visible and StripRC is already 2, so a second press
            ' turns the mode off. StripRC itself stays at 2.
            ToolbarHelpers.ToolbarItemHelper.UncheckItem(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON12")) ' vettore 3d
            If Not (objectIndex < 0) Then CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex).TwoDChartIsVisible = False
            ' Reset comes back under the same editable and not-read-only conditions as in
            ' UpdateTwoDChartToolbar.
            If CalibrationGlobals.Calibrations(calibIndex).BPModificabileNelVettoreCorrente Then CalibrationGlobals.CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON04"), Not CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.ReadOnlyFlag) 'reset 
        End If
        ' Same object check as the 2D toggle: no object hides the filter grid, otherwise chart
        ' visibility is recomputed.
        If (objectIndex < 0) Then CalibrationGridHelper.HideFilterGrid(calibIndex) Else CalibrationGridHelper.UpdateChartVisibility(calibIndex, objectIndex)

        ' Visibility is read again after the update, so the left-button tool and redraw follow the
        ' new state.
        If CalibrationGridHelper.Is2DChartVisible(calibIndex) Then
            ChartModeManager.ActivateChartTool(calibIndex, System.Windows.Forms.MouseButtons.Left)
            ChartModeManager.RedrawChart(calibIndex)
        End If
    End Sub
End Module
End Namespace
