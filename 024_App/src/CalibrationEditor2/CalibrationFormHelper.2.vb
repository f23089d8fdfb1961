' Manages the breakpoint header strips of a calibration editor child window. It builds a one-row
' or one-column grid listing the bp1 or bp2 header values, evens out those values by linear
' interpolation and writes them back to the main grid, and assigns a toolbar button to an enabled
' or disabled group. All state lives in CalibrationGlobals, indexed by IdObject: CalibrationMenus
' holds the window's controls and Calibrations holds the object data. Whether Grid_layout's first
' row and first column have a non-zero size records whether a strip is open; BuildBpGrids opens or
' closes one, and RefreshBpHeaders acts only while both are closed. ProtonicReversal swaps which
' strip shows bp1 and which shows bp2.
Imports CalneZa
Imports AppState
Imports App.Calibration
Imports CalibrationGridEditor
Imports ChartLayoutHelpers
Imports ChartVisibilityHelpers
Imports ToolbarHelpers


Namespace CalibrationEditor2
Partial Module CalibrationFormHelper


#Region "MDI child bp headers"



    '''''''''''''''''''''
    ' MDI child toolbar button group
    '''''''''''''''''''''
    Public Sub UpdateToolbarButton(ByVal IdObject As System.Int32)
        Dim toolbar_item As ToolStripItem

        ' The same BUTTON201 item is fetched in both branches, and only the group it joins
        ' differs: the always-enabled group while dynamic point editing is off, the
        ' always-disabled group while it is on.
        If CalibrationGridHelper.DynamicEditPointEnabled = False Then
            toolbar_item = CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON201")

            'definizione del gruppo che è sempre abilitato
            ToolbarItemHelper.ToolBarAlwaysEnabledGroup(toolbar_item)
        Else
            toolbar_item = CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON201")

            'definizione del gruppo che è sempre disabilitato
            ToolbarItemHelper.ToolBarAlwaysDisabledGroup(toolbar_item)
        End If
    End Sub

    '''''''''''''''''''''
    ' MDI child set bp1 bp2 header labels 
    '''''''''''''''''''''
    Public Sub RefreshBpHeaders(ByVal IdObject As System.Int32, ByVal indice_bp1 As Int32)

        Dim w1 As Int32

        ' A non-zero first row height or first column width means a header strip opened by
        ' BuildBpGrids is showing, so nothing is recomputed while a strip is open.
        If CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height > 0 Or CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width > 0 Then Exit Sub

        Dim bp1_numelem_rel As Int32
        Dim bp2_numelem_rel As Int32

        ' The current cell's bp1 and bp2 positions come back through ByRef arguments. A position
        ' of 0 picks which breakpoint set gets interpolated, and bp1 takes precedence when both
        ' are 0.
        CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetCurrentCellBPsIndexes(bp1_numelem_rel, bp2_numelem_rel)

        ' Starts empty and is resized to the breakpoint count of the chosen set before it is
        ' filled.
        Dim myaaa() As Double = New Double() {}

        ' The layout sizes are already known to be zero here, so the branch depends only on which
        ' index is 0. If neither index is 0, the method exits before touching any other state.
        If bp1_numelem_rel = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0 Then

            If CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.ProtonicReversal Then
                ' Both ProtonicReversal branches run the same read, interpolate and write sequence
                ' on the bp1 headers.
                Array.Resize(myaaa, CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    ' Headers are numbered from 1 while the array starts at 0, hence w1 - 1. Val
                    ' parses leading numeric text with a period as decimal separator, so header
                    ' text that is not numeric becomes 0.
                    myaaa(w1 - 1) = Val(CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp1HeaderText(w1))
                Next

                ' Replaces the interior values with even steps between the first and last header;
                ' fewer than three breakpoints are left unchanged.
                InterpolateValues(myaaa)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    ' Written back with up to 10 significant decimals and a period separator,
                    ' which is the format Val reads back on the next pass.
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetBp1HeaderText(w1, StringModule.NUM_to_STRINGA_decimali_significativi(myaaa(w1 - 1), 10, "."))
                Next

            Else
                Array.Resize(myaaa, CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    myaaa(w1 - 1) = Val(CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp1HeaderText(w1))
                Next

                InterpolateValues(myaaa)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetBp1HeaderText(w1, StringModule.NUM_to_STRINGA_decimali_significativi(myaaa(w1 - 1), 10, "."))
                Next
            End If

        ElseIf bp2_numelem_rel = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0 Then

            If CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.ProtonicReversal Then
                ' The same read, interpolate and write sequence as for bp1, applied to the bp2
                ' headers and Bp2Count of object indice_bp1.
                Array.Resize(myaaa, CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                    myaaa(w1 - 1) = Val(CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp2HeaderText(w1))
                Next

                InterpolateValues(myaaa)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetBp2HeaderText(w1, StringModule.NUM_to_STRINGA_decimali_significativi(myaaa(w1 - 1), 10, "."))
                Next

            Else
                Array.Resize(myaaa, CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                    myaaa(w1 - 1) = Val(CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp2HeaderText(w1))
                Next

                InterpolateValues(myaaa)

                For w1 = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetBp2HeaderText(w1, StringModule.NUM_to_STRINGA_decimali_significativi(myaaa(w1 - 1), 10, "."))
                Next
            End If

        Else
            ' Neither index is 0, so no header is rewritten and none of the refreshes below runs.
            Exit Sub
        End If

        ' Moves the current cell to bp1/bp2 position (1, 1) of object indice_bp1, so that the
        ' grid, breakpoint and chart refreshes below run against that cell after the headers
        ' changed.
        CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetCurrentCellCoordinates(indice_bp1, 1, 1)

        Call CalibrationGridHelper.UpdateGridValues(IdObject)
        Call BreakpointGridEditor.UpdateBreakpointVisibility(IdObject, indice_bp1, True, False)
        Call CalibrationGridHelper.UpdateChartVisibility(IdObject, indice_bp1)
        Call CalibrationGridHelper.RefreshSelectionWithoutEvents(IdObject)

        ' Restores the bp1/bp2 positions captured at the start, one of which is 0, then refreshes
        ' the charts again for that position.
        CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.SetCurrentCellCoordinates(indice_bp1, bp1_numelem_rel, bp2_numelem_rel)

        Call CalibrationGridHelper.UpdateChartVisibility(IdObject, indice_bp1)

        ' Clears selchange_proibito on the calibration object before the selection change may be
        ' reapplied below.
        CalibrationGlobals.Calibrations(IdObject).selchange_proibito = False

        ' Selection, chart mode, chart visibility and toolbar state are re-derived only when
        ' IsVectorFlagSet reports the flag as set for this object.
        If CalibrationGridHelper.IsVectorFlagSet(IdObject) Then
            Call CalibrationGridHelper.ApplySelectionChange(IdObject)
            Call ChartModeManager.RefreshChartMode(IdObject)
            Call ChartVisibilityService.RefreshChartVisibility(IdObject)
            Call CalibrationGridHelper.UpdateToolbarState(IdObject, indice_bp1)
        End If

        ' The last steps, in this order, show the object's window and then call
        ' LoadObjectFromDatabase for the same IdObject.
        Call ShowObjectWindow(IdObject, True)
        Call LoadObjectFromDatabase(IdObject)

    End Sub

    ''' <summary>
    ''' Linear resample in place. The first and last elements are kept, and each interior element
    ''' becomes the previous element plus (last - first) / (n - 1). For example, {0, 7, 3, 10} gets
    ''' a step of 10 / 3 and becomes {0, 3.333, 6.667, 10}. Each value builds on the one before it,
    ''' so rounding error accumulates along the array. Endpoints in descending order give a negative
    ''' step.
    ''' </summary>
    Public Sub InterpolateValues(ByRef vect() As Double)
        Dim salto As Double

        ' With fewer than three elements there is no interior value to change, and an empty array
        ' would otherwise fail on vect(-1).
        If vect.Length < 3 Then Exit Sub

        Dim range As Double = vect(vect.Length - 1) - vect(0)

        salto = range / (vect.Length - 1)

        For ww0 As Int32 = 1 To vect.Length - 2
            vect(ww0) = vect(ww0 - 1) + salto
        Next

    End Sub

    '''''''''''''''''''''
    ' MDI child bp1 bp2 headers set procedure
    '''''''''''''''''''''
    Public Sub BuildBpGrids(ByVal IdObject As System.Int32, ByVal indice_bp1 As Int32)

        Dim k As Int32

        Dim bp1_numelem_rel As Int32
        Dim bp2_numelem_rel As Int32

        ' The current cell positions decide what is built. Bp1 position 0 builds a bp1 strip;
        ' otherwise bp2 position 0 builds a bp2 strip; otherwise any open strip is collapsed.
        Call CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetCurrentCellBPsIndexes(bp1_numelem_rel, bp2_numelem_rel)

        ' A strip is built only while both strip sizes are zero. If one is already open, control
        ' falls through to the final Else, which collapses it, so repeated calls on the same cell
        ' toggle the strip on and off.
        If bp1_numelem_rel = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0 Then

            ' With ProtonicReversal, bp1 goes into the vertical Column0 grid; without it, bp1 goes
            ' into the horizontal Row0 grid. Bp2 takes the other grid.
            If CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.ProtonicReversal Then

                ' Clearing rows and columns first discards the list the grid showed before, so the
                ' rebuilt grid holds exactly Bp1Count rows.
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows.Clear()
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Clear()

                Dim index As Int32 = 0

                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Add(index, index)
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Item(index).SortMode = DataGridViewColumnSortMode.NotSortable
                ' Rows.Add with a count adds that many empty rows in one call. The loop below then
                ' fills them, numbered from 1, with the header texts.
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows.Add(CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count)

                For k = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    ' Row headers show the breakpoint number counted from 1, and the single cell
                    ' holds that breakpoint's header text from Grid_Filter.
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows(k - 1).HeaderCell.Value = k.ToString
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows(k - 1).Cells(0).Value = CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp1HeaderText(k)
                Next

                Call CalibrationGridHelper.ResetColumnZeroHeaderHeight(IdObject)

                'set the cell 0,1 dimension on the basis of the default font size
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0
                ' The width scales with the font relative to size 8: 140 at 8 pt, 175 at 10 pt.
                ' Zeroing the row height first keeps only this strip open.
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 140 * (CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Font.Size / 8)

                'the label which indicates that this BP is not selected is not displayed
                CalibrationGlobals.CalibrationMenus(IdObject).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON40"), False)

            Else

                ' Horizontal form: one column per breakpoint and a single row holding their header
                ' texts.
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows.Clear()
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Clear()

                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                For k = 0 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count - 1
                    ' Columns.Add takes a name and header text, both first set to the index
                    ' counted from 0. The loop below replaces the header text with the number
                    ' counted from 1.
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Add(k, k)
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Item(k).SortMode = DataGridViewColumnSortMode.NotSortable
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                ' A single row carries all breakpoint values side by side.
                CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows.Add(1)

                For k = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp1Count
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns(k - 1).HeaderText = k.ToString
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows(0).Cells(k - 1).Value = CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp1HeaderText(k)
                Next

                Call CalibrationGridHelper.ResetRowZeroHeaderHeight(IdObject)

                'set the cell 0,1 dimension on the basis of the default font size
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0

                ' The height is the column header height plus the one data row plus a fixed margin
                ' of 40. For example, a 23-pixel header and a 22-pixel row give 85.
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.ColumnHeadersHeight + CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows(0).Height + 40

                'the label which indicates that this BP is not selected is not displayed
                CalibrationGlobals.CalibrationMenus(IdObject).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON40"), False)

            End If

        Else

            ' Reached when the bp1 position is not 0 or a strip is open. The bp2 strip is built
            ' only if the bp2 position is 0 and both sizes are still zero.
            If bp2_numelem_rel = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0 And CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0 Then

                ' Placement is reversed for bp2: with ProtonicReversal it goes into the horizontal
                ' Row0 grid, sized by Bp2Count.
                If CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.ProtonicReversal Then

                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows.Clear()
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Clear()

                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    For k = 0 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count - 1
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Add(k, k)
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns.Item(k).SortMode = DataGridViewColumnSortMode.NotSortable
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows.Add(1)

                    For k = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Columns(k - 1).HeaderText = k.ToString
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows(0).Cells(k - 1).Value = CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp2HeaderText(k)
                    Next

                    Call CalibrationGridHelper.ResetRowZeroHeaderHeight(IdObject)

                    'set the cell 0,1 dimension on the basis of the default font size
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0

                    ' Same height rule as for the bp1 row strip: column header height, plus one
                    ' row, plus 40.
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.ColumnHeadersHeight + CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Row0.Rows(0).Height + 40

                    'the label which indicates that this BP is not selected is not displayed
                    CalibrationGlobals.CalibrationMenus(IdObject).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON40"), False)

                Else
                    'The BP2 header is on the Column0

                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows.Clear()
                    ' Without ProtonicReversal, the bp2 list is built in Column0 exactly as bp1 is
                    ' in the reversed case, sized by Bp2Count.
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Clear()

                    Dim index As Int32 = 0

                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Add(index, index)
                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Columns.Item(index).SortMode = DataGridViewColumnSortMode.NotSortable

                    CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows.Add(CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count)

                    For k = 1 To CalibrationGlobals.Calibrations(IdObject).OGGETTI_ARRAY(indice_bp1).Bp2Count
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows(k - 1).HeaderCell.Value = k.ToString
                        CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Rows(k - 1).Cells(0).Value = CalibrationGlobals.CalibrationMenus(IdObject).Grid_Filter.GetBp2HeaderText(k)
                    Next

                    Call CalibrationGridHelper.ResetColumnZeroHeaderHeight(IdObject)

                    'set the cell 0,1 dimension on the basis of the default font size
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0
                    ' Same font-based width as for the bp1 column strip, for example 140 at 8 pt.
                    CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 140 * (CalibrationGlobals.CalibrationMenus(IdObject).BPGrid_Column0.Font.Size / 8)

                    'the label which indicates that this BP is not selected is not displayed
                    CalibrationGlobals.CalibrationMenus(IdObject).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON40"), False)

                End If
            Else

                ' Collapses both strips, which also lets RefreshBpHeaders run again. BUTTON40,
                ' hidden whenever a strip opens, is shown again only when IsReady is true.
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.RowStyles(0).Height = 0
                CalibrationGlobals.CalibrationMenus(IdObject).Grid_layout.ColumnStyles(0).Width = 0
                CalibrationGlobals.CalibrationMenus(IdObject).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdObject).ToolStripVettore.Items("BUTTON40"), CalibrationGlobals.IsReady)

            End If


        End If


    End Sub


#End Region



End Module
End Namespace
