' Loads one calibration vector object into the filter grid of a calibration menu, with breakpoints
' on grid row 0 and values on grid row 1. The object's descriptor gives the start offset,
' breakpoint count, sign and byte width. Raw bytes are read from the calibration's byte table and
' converted through the scaling rows of the descriptor. Each raw byte goes into both the displayed
' and the default vector arrays, and the converted value is shown in the grid. Breakpoints are
' either read from the table or generated as evenly spaced values, depending on the descriptor's
' range mode. Toolbar, animation, chart and tracking state are then reset for the newly shown
' object.
Imports CalneZa

Namespace App.Calibration
    Partial Module CalibrationGridHelper

        ''' <summary>
        ''' calIndex picks both the calibration and its menu, and objIndex picks the descriptor in
        ''' that calibration's OGGETTI_ARRAY. noReset skips only the final pre-confirm reset and
        ''' toolbar-state update.
        ''' </summary>
        Public Sub LoadObjectTable(calIndex As Integer, objIndex As Integer, Optional noReset As Boolean = False)
            ' ProtonicReversal is True only when the global RowCount is exactly 1.
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.RowCount = 1)
            HideFilterGrid(calIndex)
            SetBp3dPanel(calIndex, False, "", "")
            ' A height of zero collapses the first row of the vector layout, and Refresh applies
            ' the change at once.
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).LayOutVettore.RowStyles(0).Height = 0.0F
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).LayOutVettore.Refresh()
            LoadObjectDescriptor(calIndex, objIndex)
            ClearAnimationChannelTitles(calIndex)
            Dim maxValue As Double
            Dim cellText As String
            Dim i As Integer
            Dim rawByte As Byte
            Dim value As Double
            Dim valueOffset As Integer
            Dim range As Double
            Dim stepValue As Double
            Dim highlightFlag As Boolean
            Dim factoryName As String
            Dim descriptor As OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)
            ' The breakpoint count for axis 1 comes from Bp1Count, and the display format comes
            ' from descriptor row 2, the value row.
            SetBreakpointCount(calIndex, 1, DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count, DirectCast(descriptor.riga(2), RigaClass).Format)
            PlaceholderHookA(calIndex, True)
            PlaceholderHookB(calIndex, True)
            ResetFilterHeaderHeight(calIndex)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
            ' Header cell (0,0) names the breakpoint row from descriptor row 3, and cell (1,0)
            ' below names the value row from row 2. Both names are trimmed and padded with one
            ' space on each side.
            cellText = " " & Trim(DirectCast(descriptor.riga(3), RigaClass).VarName) & " "
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetCelltext(0, 0, cellText, "")
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)
            cellText = " " & Trim(DirectCast(descriptor.riga(2), RigaClass).VarName) & " "
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetCelltext(1, 0, cellText, "")
            ' This sizes the view vectors with Bp1Count columns before the loops below write
            ' columns 1 to Bp1Count into them.
            CalibrationEditor.ApplicationModule.VectorView.Dimensioni_vettore_visualizzato(1, DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count, AppState.CalibrationGlobals.Calibrations(calIndex).GridTotRows, AppState.CalibrationGlobals.Calibrations(calIndex).GridTotCols)
            ResetVectors(calIndex)
            ColorTableHeaders(calIndex, objIndex)
            Dim toolItem As ToolStripItem
            ' Any mode other than 0 to 3 runs no branch. In that case no breakpoint cells are
            ' filled, BUTTON04 is left as it was, and valueOffset keeps its default of 0.
            Select Case DirectCast(descriptor, OggettoDescrittoreClass).RangeCorrectionModeForEquiSpacedBP
                Case 0
                    ' Mode 0 reads breakpoints from memory, so they can be edited. BUTTON04 is
                    ' shown unless the calibration is read-only.
                    AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04"), Not AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.ReadOnlyFlag)
                    toolItem = AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04")
                    ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolItem)
                    AppState.CalibrationGlobals.Calibrations(calIndex).BPModificabileNelVettoreCorrente = True
                    For i = 0 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1
                        Try
                            ' Each breakpoint is read as a single byte at QByte + i.
                            rawByte = AppState.CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(DirectCast(descriptor, OggettoDescrittoreClass).byte_inizio.QByte + i)
                        Catch ex As Exception
                            ' An index past the end of the table is logged and read as 0, so a bad
                            ' offset shows zeros instead of ending the load.
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                            rawByte = 0
                        End Try
                        value = ConvertRawValue(rawByte, descriptor.riga(3), DirectCast(descriptor, OggettoDescrittoreClass).BytesSingolaVar, DirectCast(descriptor, OggettoDescrittoreClass).Signed)
                        ' Column 0 is the header, so element i goes to column i + 1. The displayed
                        ' and default arrays start out equal.
                        CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(calIndex, 0, i + 1) = rawByte
                        CalibrationEditor.ApplicationModule.VectorView.Vettore_default(calIndex, 0, i + 1) = rawByte
                        SetCellDisplayValue(calIndex, 0, i + 1, value, objIndex, 3)
                    Next
                    ' In mode 0 the values are stored right after the breakpoints. For example,
                    ' with QByte=100 and Bp1Count=8, breakpoints are at 100..107 and values at
                    ' 108..115.
                    valueOffset = DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count
                Case 1
                    AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04"), False)
                    toolItem = AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04")
                    ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolItem)
                    AppState.CalibrationGlobals.Calibrations(calIndex).BPModificabileNelVettoreCorrente = False
                    ' maxValue scales raw 255 at the object's own width and sign, and it caps
                    ' every generated breakpoint. range and the start value below use a 1-byte
                    ' unsigned scale.
                    maxValue = descriptor.riga(3).Scaling.Bintoing_X(255UL, CInt(DirectCast(descriptor, OggettoDescrittoreClass).BytesSingolaVar), DirectCast(descriptor, OggettoDescrittoreClass).Signed)
                    range = descriptor.riga(3).Scaling.Bintoing_X(255UL, 1, False) - descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False)
                    stepValue = range / DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count
                    ' Mode 1 starts one step above the minimum. With scaling 0→0, 255→255 and
                    ' Bp1Count=5, the step is 51 and the breakpoints are 51, 102, 153, 204, 255.
                    value = descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False) + stepValue
                    For i = 0 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1
                        If value > maxValue Then value = maxValue
                        SetCellDisplayValue(calIndex, 0, i + 1, value, objIndex, 3)
                        value += stepValue
                    Next
                    ' Generated breakpoints take no bytes, so values start at QByte itself.
                    valueOffset = 0
                Case 2
                    AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04"), False)
                    toolItem = AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04")
                    ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolItem)
                    AppState.CalibrationGlobals.Calibrations(calIndex).BPModificabileNelVettoreCorrente = False
                    maxValue = descriptor.riga(3).Scaling.Bintoing_X(255UL, CInt(DirectCast(descriptor, OggettoDescrittoreClass).BytesSingolaVar), DirectCast(descriptor, OggettoDescrittoreClass).Signed)
                    range = descriptor.riga(3).Scaling.Bintoing_X(255UL, 1, False) - descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False)
                    stepValue = range / DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count
                    ' Mode 2 starts at the minimum with the same step as mode 1. In the same
                    ' example this gives 0, 51, 102, 153, 204, so the top of the range is never
                    ' reached.
                    value = descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False)
                    For i = 0 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1
                        If value > maxValue Then value = maxValue
                        SetCellDisplayValue(calIndex, 0, i + 1, value, objIndex, 3)
                        value += stepValue
                    Next
                    valueOffset = 0
                Case 3
                    AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04"), False)
                    toolItem = AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON04")
                    ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolItem)
                    AppState.CalibrationGlobals.Calibrations(calIndex).BPModificabileNelVettoreCorrente = False
                    maxValue = descriptor.riga(3).Scaling.Bintoing_X(255UL, CInt(DirectCast(descriptor, OggettoDescrittoreClass).BytesSingolaVar), DirectCast(descriptor, OggettoDescrittoreClass).Signed)
                    range = descriptor.riga(3).Scaling.Bintoing_X(255UL, 1, False) - descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False)
                    ' Mode 3 divides by Bp1Count - 1 so the ends are included: 0, 63.75, 127.5,
                    ' 191.25, 255 for five points. With a single breakpoint only the minimum is
                    ' shown, because the loop ends before the step is used.
                    stepValue = range / (DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1)
                    value = descriptor.riga(3).Scaling.Bintoing_X(0UL, 1, False)
                    For i = 0 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1
                        If value > maxValue Then value = maxValue
                        SetCellDisplayValue(calIndex, 0, i + 1, value, objIndex, 3)
                        value += stepValue
                    Next
                    valueOffset = 0
            End Select
            ' Values are read the same way as mode 0 breakpoints, shifted by valueOffset, and
            ' converted through descriptor row 2.
            For i = 0 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count - 1
                Try
                    rawByte = AppState.CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(DirectCast(descriptor, OggettoDescrittoreClass).byte_inizio.QByte + i + valueOffset)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    rawByte = 0
                End Try
                ' ConvertRawValue receives the byte width and sign, but it is given only the
                ' single byte read here.
                value = ConvertRawValue(rawByte, descriptor.riga(2), DirectCast(descriptor, OggettoDescrittoreClass).BytesSingolaVar, DirectCast(descriptor, OggettoDescrittoreClass).Signed)
                CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(calIndex, 1, i + 1) = rawByte
                CalibrationEditor.ApplicationModule.VectorView.Vettore_default(calIndex, 1, i + 1) = rawByte
                SetCellDisplayValue(calIndex, 1, i + 1, value, objIndex, 2)
            Next
            ' Breakpoint cells take the header color and value cells take the value color, over
            ' columns 1 to Bp1Count.
            For i = 1 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count
                AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
            Next
            For i = 1 To DirectCast(descriptor, OggettoDescrittoreClass).Bp1Count
                AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
            Next
            ' GiaLetto marks the descriptor as loaded. Setting the local to Nothing clears only
            ' this reference, not the entry in OGGETTI_ARRAY.
            DirectCast(descriptor, OggettoDescrittoreClass).GiaLetto = True
            descriptor = Nothing
            ' This closes the PlaceholderHookB(calIndex, True) call made before the grid was
            ' filled.
            PlaceholderHookB(calIndex, False)
            If Not IsVectorFlagSet(calIndex) Then SetLayoutMode(calIndex, True)
            UpdateGroupBoxText(calIndex, objIndex)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).InfoAssiCondivisi.Text = ""
            ' Scrolls the grid back to the first breakpoint column.
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).Grid_Filter.SetFirstDisplayedBp1(1)
            CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(calIndex, objIndex, True, False)
            AppState.CalibrationGlobals.Calibrations(calIndex).MEMO_indice_oggetto_modificato = 0
            UpdateToolbarAvailability(calIndex, objIndex)
            ' BUTTON11 is shown and BUTTON12, 13, 14 and 21 are hidden. BUTTON03 is shown unless
            ' the calibration is read-only, but it starts disabled.
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON11"), True)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON12"), False)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON13"), False)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON14"), False)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON21"), False)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON03"), Not AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.ReadOnlyFlag)
            AppState.CalibrationGlobals.CalibrationMenus(calIndex).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON03"), False)
            factoryName = DirectCast(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).riga(3), RigaClass).StatTabOFactoryName
            ' VB's Or and And evaluate both sides, so StoElfNameValidoRigido is called even when
            ' TabelType is 0. Animation is allowed for TabelType 0, or for TabelType 1 when
            ' channel 1's base name and row 3's factory name pass that check.
            If AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 0 Or (AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And AppState.CalibrationGlobals.Calibrations(calIndex).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(calIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), factoryName)) Then
                AppState.CalibrationGlobals.Calibrations(calIndex).extern_animation_referenceOK = True
                SetAnimationActive(calIndex, True)
                SetAnimationRequested(calIndex, True)
                ' Both branches refresh the toolbar button after setting the flags, so the button
                ' always matches the final animation state.
                CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(calIndex)
            Else
                AppState.CalibrationGlobals.Calibrations(calIndex).extern_animation_referenceOK = False
                SetAnimationActive(calIndex, False)
                SetAnimationRequested(calIndex, False)
                CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(calIndex)
            End If
            ' Clears the last-found breakpoint positions and re-initializes both animation channel
            ' sources, so tracking starts over for the new object.
            AppState.CalibrationGlobals.Calibrations(calIndex).LastBp2_trovato = 0
            AppState.CalibrationGlobals.Calibrations(calIndex).LastBp1_trovato = 0
            AppState.CalibrationGlobals.Calibrations(calIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
            AppState.CalibrationGlobals.Calibrations(calIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
            UpdateChartVisibility(calIndex, objIndex)
            ' highlightFlag is never assigned before this call, so it passes its default of False.
            ApplyComparisonHighlight(calIndex, True, highlightFlag, False)
            ' Clears the last X data remembered for grid channels 1 and 2.
            AppState.CalibrationGlobals.Calibrations(calIndex).LastDatoX_Grid(1) = ""
            AppState.CalibrationGlobals.Calibrations(calIndex).LastDatoX_Grid(2) = ""
            ' Sets the color of the header cell (0,0) in the view's color array to match the grid.
            CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calIndex, 0, 0) = ECTConst.COLORE_VALORI
            ' With the default noReset=False, the pre-confirm memo and toolbar state are reset.
            ' Passing True keeps them as they were.
            If Not noReset Then
                ResetPreConfirmMemo(calIndex)
                UpdateToolbarState(calIndex, objIndex)
            End If
        End Sub

    End Module
End Namespace
