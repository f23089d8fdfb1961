' Builds the grid view of one calibration table object in a calibration window, filling the shared
' display and default arrays and the on-screen filter grid from packed device data.
' PrepareObjectGrid first resets the window's panels and loads the object descriptor, stopping
' early if that load fails. It then sizes the content arrays and fills axis headers and body
' cells, with each body value read from memory and converted for display. Finally it sets toolbar
' buttons, layout sections, animation flags and search state. Both index arguments must be valid
' for the shared CalibrationMenus and Calibrations collections.
Imports CalneZa
Imports DorroLio

Namespace App.Calibration
Partial Module CalibrationGridHelper

	''' <summary>
	''' VettoreFinestraIndex picks the window in the shared global arrays, and IndexArray picks the
	''' object within that window's OGGETTI_ARRAY. InternalCall set to True skips the pre-confirm
	''' memo reset and the toolbar state update at the end.
	''' </summary>
	Public Sub PrepareObjectGrid(ByVal VettoreFinestraIndex As Integer, ByVal IndexArray As Integer, Optional ByVal InternalCall As Boolean = False)
		Dim locString As String
		Dim locX As Integer
		Dim locIndexX As ULong
		Dim locGraphValue As Double
		Dim locIndexBp2 As Integer
		Dim locIndexBp1 As Integer
		Dim locByteInString As Integer
		Dim locDecimals As Boolean = False
		Dim locForceDecimals As Boolean = True

        ' The flag is True only when the global ColumnCount is exactly 1, and it is set again on
        ' every call.
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.ProtonicReversal = AppState.CalibrationGlobals.ColumnCount = 1

        Call HideFilterGrid(VettoreFinestraIndex)

        Call SetBp3dPanel(VettoreFinestraIndex, False, "", "")

        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).LayOutVettore.RowStyles.Item(0).Height = 25
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).LayOutVettore.Refresh()


        ' If the descriptor load returns False, the sub exits before any array or grid change, so
        ' GiaLetto stays as it was.
        If LoadObjectDescriptor(VettoreFinestraIndex, IndexArray) = False Then
            Exit Sub
        End If

        With AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).OGGETTI_ARRAY(IndexArray)

            ' The breakpoint counts and the format of riga(2) go to the window here, before the
            ' content arrays are sized from the same counts.
            Call SetBreakpointCount(VettoreFinestraIndex, .Bp2Count, .Bp1Count, .riga(2).Format)

            Call PlaceholderHookB(VettoreFinestraIndex, True)

            Call ResetFilterHeaderHeight(VettoreFinestraIndex)

            ' Sizing from Bp2Count and Bp1Count runs before the loops below, which write to
            ' indices 0..Bp2Count and 0..Bp1Count of these arrays.
            CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count, AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).GridTotRows, AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).GridTotCols)

            Call ResetVectors(VettoreFinestraIndex)

            Call ColorTableHeaders(VettoreFinestraIndex, IndexArray)

            ' BUTTON04 is hidden and then reset, so each object load starts with that item in the
            ' same state.
            AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON04"), False)
            ToolbarHelpers.ToolbarItemHelper.ResetToolbarItem(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON04"))


            ' The flag is cleared on each load, and nothing later in this sub sets it again.
            AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).BPModificabileNelVettoreCorrente = False


        End With

        'Da eseguire per finestra vettore. Accede alle Globals

        With AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex)
            ' Row 0, columns 1..Bp1Count, gets axis labels equal to the zero-based index plus
            ' ZoomLevel. With ZoomLevel 1, column 1 shows 1 and column 4 shows 4.
            locIndexX = 0
            For locIndexBp1 = 0 To .OGGETTI_ARRAY(IndexArray).Bp1Count - 1
                locIndexX = locIndexBp1 + AppState.CalibrationGlobals.ZoomLevel
                locGraphValue = locIndexX
                ' The visible array and the default array get the same value, so a new grid starts
                ' with no difference between displayed and default.
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(VettoreFinestraIndex, 0, locIndexBp1 + 1) = locIndexX
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(VettoreFinestraIndex, 0, locIndexBp1 + 1) = locIndexX
                ' The last argument is 3 for the top header row, 4 for the left header column
                ' below, and 2 for body cells.
                Call SetCellDisplayValue(VettoreFinestraIndex, 0, locIndexBp1 + 1, locGraphValue, IndexArray, 3)
            Next
            locIndexX = 0
            ' Column 0, rows 1..Bp2Count, is filled the same way as the top header, with labels
            ' equal to the index plus ZoomLevel.
            For locIndexBp2 = 0 To .OGGETTI_ARRAY(IndexArray).Bp2Count - 1
                locIndexX = locIndexBp2 + AppState.CalibrationGlobals.ZoomLevel
                locGraphValue = locIndexX
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(VettoreFinestraIndex, locIndexBp2 + 1, 0) = locIndexX
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(VettoreFinestraIndex, locIndexBp2 + 1, 0) = locIndexX
                Call SetCellDisplayValue(VettoreFinestraIndex, locIndexBp2 + 1, 0, locGraphValue, IndexArray, 4)
            Next

            ' The body loops are 1-based, so cell (Bp2, Bp1) maps to grid row Bp2 and grid column
            ' Bp1, next to the headers at index 0.
            locIndexX = 0
            For locIndexBp2 = 1 To .OGGETTI_ARRAY(IndexArray).Bp2Count
                For locIndexBp1 = 1 To .OGGETTI_ARRAY(IndexArray).Bp1Count
                    ' locX is never assigned in this sub, so it holds its default zero and the
                    ' offset starts at 0.
                    locByteInString = locX
                    ' The offset is row-major: (Bp2-1)*Bp1Count + (Bp1-1). With Bp1Count 4, cell
                    ' (2,3) gives 4 + 2 = 6.
                    locByteInString = locByteInString + (locIndexBp2 - 1) * .OGGETTI_ARRAY(IndexArray).Bp1Count
                    locByteInString = locByteInString + (locIndexBp1 - 1)

                    ' Each cell takes 2 bytes from byte_inizio.QByte onward, so offset 6 reads at
                    ' QByte + 12.
                    If (ReadPackedValue(VettoreFinestraIndex, .OGGETTI_ARRAY(IndexArray), .OGGETTI_ARRAY(IndexArray).byte_inizio.QByte + locByteInString * 2,
                                   .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), locIndexX, locForceDecimals) = False) Then
                    End If
                    ' The display value comes from locIndexX through the riga(2) format, the
                    ' per-variable byte size and the sign flag. The arrays keep locIndexX itself.
                    locGraphValue = ConvertRawValue(locIndexX, .OGGETTI_ARRAY(IndexArray).riga(2), .OGGETTI_ARRAY(IndexArray).BytesSingolaVar, .OGGETTI_ARRAY(IndexArray).Signed)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(VettoreFinestraIndex, locIndexBp2, locIndexBp1) = locIndexX
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(VettoreFinestraIndex, locIndexBp2, locIndexBp1) = locIndexX
                    Call SetCellDisplayValue(VettoreFinestraIndex, locIndexBp2, locIndexBp1, locGraphValue, IndexArray, 2)

                Next
            Next


            ' The corner cell (0,0) gets the value colour and the fixed text " #\# ", not a header
            ' colour.
            Call AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, CalneZa.ECTConst.COLORE_VALORI)
            locString = " #\# "
            Call AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetCelltext(0, 0, locString, "")


            ' Header row and header column cells get the header colour, and the loop that follows
            ' gives every body cell the value colour.
            For locIndexBp1 = 1 To .OGGETTI_ARRAY(IndexArray).Bp1Count
                Call AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFilteredCellBackColor(0, locIndexBp1, CalneZa.ECTConst.COLORE_INTESTAZIONI)
            Next
            For locIndexBp2 = 1 To .OGGETTI_ARRAY(IndexArray).Bp2Count
                Call AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFilteredCellBackColor(locIndexBp2, 0, CalneZa.ECTConst.COLORE_INTESTAZIONI)
            Next
            For locIndexBp2 = 1 To AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).OGGETTI_ARRAY(IndexArray).Bp2Count
                For locIndexBp1 = 1 To AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).OGGETTI_ARRAY(IndexArray).Bp1Count
                    Call AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFilteredCellBackColor(locIndexBp2, locIndexBp1, CalneZa.ECTConst.COLORE_VALORI)
                Next
            Next


        End With

        ' GiaLetto is set only after the arrays and grid are filled, so an early exit at the
        ' descriptor load never marks the object as read.
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).OGGETTI_ARRAY(IndexArray).GiaLetto = True


        PlaceholderHookB(VettoreFinestraIndex, False)

        ' The scroll to Bp2 1 and the layout mode change here apply only when the vector flag is
        ' not set. The scroll is repeated unconditionally below.
        If IsVectorFlagSet(VettoreFinestraIndex) = False Then
            AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFirstDisplayedBp2(1)
            SetLayoutMode(VettoreFinestraIndex, True)
        End If

        UpdateChartVisibility(VettoreFinestraIndex, IndexArray)
        UpdateGroupBoxText(VettoreFinestraIndex, IndexArray)

        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_Filter.SetFirstDisplayedBp2(1)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(VettoreFinestraIndex, IndexArray, True, False)

        ' The memo of the modified object index is reset to 0 for the newly loaded object.
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).MEMO_indice_oggetto_modificato = 0


        'SELEZIONI DA MENU A TENDINA CONTESTUALE

        UpdateToolbarAvailability(VettoreFinestraIndex, IndexArray)

        'BUTTON11:	INCOLLA FORMATO ASCII
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON11"), False)
        'BUTTON12:	INCOLLA FORMATO ESADECIMALE
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON12"), True)
        'BUTTON13:	INCOLLA FORMATO BINARIO
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON13"), True)
        'BUTTON14:	INCOLLA FORMATO DELIMITATO
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON14"), True)
        'BUTTON21:	SELEZIONA OSCILLOSCOPIO
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON21"), False)
        'BUTTON03:	COLORA BYTES
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON03"), (AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).BasicCalibrationInfo.ReadOnlyFlag = False))

        ' BUTTON03 is shown only when the calibration is not read-only, but it is always disabled
        ' at this point.
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON03"), False)

        'Nascondo sezione
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_layout.RowStyles.Item(0).Height = 0
        ' A height and width of 0 for the first row and column hide that section of Grid_layout.
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).Grid_layout.ColumnStyles.Item(0).Width = 0

        'BUTTON26:	ZOOM SELEZIONATO
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON26"), False)
        'BUTTON40:	ZOOM EXTERN ANIMATION
        AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(VettoreFinestraIndex).ToolStripVettore.Items.Item("BUTTON40"), False)
        ' The external animation reference and both animation flags are cleared, so no animation
        ' carries over from the previous object.
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).extern_animation_referenceOK = False

        Call SetAnimationActive(VettoreFinestraIndex, False)
        Call SetAnimationRequested(VettoreFinestraIndex, False)

        Call CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(VettoreFinestraIndex)

        ' The last found Bp2/Bp1 positions return to 0, so a later search starts without a
        ' previous match.
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).LastBp2_trovato = 0
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).LastBp1_trovato = 0


        ' Chart visibility is updated a second time, after the toolbar and animation changes
        ' above.
        UpdateChartVisibility(VettoreFinestraIndex, IndexArray)

        ' locDecimals is still False here because nothing in this sub changes it.
        ApplyComparisonHighlight(VettoreFinestraIndex, True, locDecimals, False)

        ' Both stored grid X values are cleared to empty strings.
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).LastDatoX_Grid(1) = ""
        AppState.CalibrationGlobals.Calibrations(VettoreFinestraIndex).LastDatoX_Grid(2) = ""

        ' The corner colour in Vettore_colori matches the value colour given to grid cell (0,0)
        ' above.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(VettoreFinestraIndex, 0, 0) = ECTConst.COLORE_VALORI

        ' Only calls with InternalCall False reset the pre-confirm memo and refresh the toolbar
        ' state, and these run last, after the grid is fully built.
        If InternalCall = False Then
            Call ResetPreConfirmMemo(VettoreFinestraIndex)
            Call UpdateToolbarState(VettoreFinestraIndex, IndexArray)
        End If

    End Sub
End Module
End Namespace
