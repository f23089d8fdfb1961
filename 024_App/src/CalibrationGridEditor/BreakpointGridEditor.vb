Imports GallaNor
Imports CalneZa
Imports AppState
Imports App.Calibration
Imports CalibrationEditor
Imports CalibrationEditor2
Imports MessageDisplay
Imports CalibrationFiles
Imports AppForms
Imports Calibration.Comparison
Imports Localization
Imports DescriptorReader

Namespace CalibrationGridEditor
''' <summary>
''' Holds no fields of its own; every routine works on the globals in CalibrationGlobals and
''' ApplicationModule.ContentArray for the device chosen by IdxDevice and the object chosen by
''' index_descr or indice_oggetto.
''' </summary>
Module BreakpointGridEditor

    ''' <summary>
    ''' Removes the breakpoint line under the selected axis cell without changing the table size:
    ''' the line is overwritten with a copy of another line so that, once sorted, it joins the block
    ''' of duplicates in front of the first visible line and is hidden by
    ''' UpdateBreakpointVisibility. It acts only on a cell in row 0 or column 0 and only while more
    ''' than one line of that axis is visible, then places the cursor on a nearby visible line and
    ''' refreshes the toolbar.
    ''' </summary>
    Public Sub DeleteBreakpoint(ByVal IdxDevice As Integer)
        Dim curr_bp1_index As Integer = 0
        Dim curr_bp2_index As Integer = 0
        Dim vettore_flag As Boolean
        Dim index_descr As Integer
        Dim row, col As Integer
        '
        index_descr = CalibrationGlobals.Calibrations(IdxDevice).indice_oggetto
        If index_descr = 0 Then
            Exit Sub
        End If
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetCurrentCellBPsIndexes(curr_bp1_index, curr_bp2_index)
        ' A data cell has both indices non-zero and the top-left corner has both zero; only a cell
        ' with exactly one zero index names a single breakpoint line, so both other cases leave
        ' without change.
        If curr_bp1_index <> 0 And curr_bp2_index <> 0 Then
            Exit Sub
        End If
        If curr_bp1_index = 0 And curr_bp2_index = 0 Then
            Exit Sub
        End If
        '
        Dim display_filename As Boolean = False
        Dim nuovo_indice_parziale_bp1 As Integer
        Dim nuovo_indice_parziale_bp2 As Integer
        Dim indice_parziale_bp1 As Integer
        Dim indice_parziale_bp2 As Integer
        Dim old_curr_row As Integer
        Dim old_curr_col As Integer
        Dim curr_col As Integer
        '
        indice_parziale_bp2 = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
        indice_parziale_bp1 = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
        '
        If curr_bp2_index = 0 Then
            ' Column 0 is selected, so row curr_bp1_index is the line to remove. When the first
            ' visible row already equals Bp2Count only the last row is left on show, and removing
            ' it would leave the axis empty, so nothing happens.
            If indice_parziale_bp2 = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count Then
                Exit Sub
            End If
            '
            If indice_parziale_bp2 = curr_bp1_index Then
                ' Deleting the first visible row: every row from 1 up to the selected one is
                ' overwritten with the next row, so that next breakpoint becomes the leading
                ' duplicate. Example: row breakpoints 10,20,30,40 with row 1 selected and first
                ' visible 1 → rows 20,20,30,40, and after sorting only the second 20 is shown.
                nuovo_indice_parziale_bp2 = curr_bp1_index + 1
                For row = 1 To nuovo_indice_parziale_bp2 - 1
                    For col = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count
                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, nuovo_indice_parziale_bp2, col)
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, row, col, index_descr, False)
                    Next
                Next
            Else
                ' Any other row is overwritten with row 1, which holds the lowest breakpoint after
                ' the last sort, so the sort moves it to the front. Example: 10,20,30,40 deleting
                ' row 3 → 10,20,10,40 → sorted 10,10,20,40, first visible row 2.
                nuovo_indice_parziale_bp2 = 1
            End If
            '
            For col = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count
                ' The copy spans columns 0..Bp1Count, so the breakpoint and all its data move
                ' together; after the first branch this repeats its copy for the selected row and
                ' changes nothing further.
                ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, nuovo_indice_parziale_bp2, col)
                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, curr_bp1_index, col, index_descr, False)
            Next
            '
        Else
            ' Same rules on the column axis: row 0 is selected, column curr_bp2_index is removed,
            ' the first visible column is compared with Bp1Count and each copy spans rows
            ' 0..Bp2Count.
            If indice_parziale_bp1 = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count Then
                Exit Sub
            End If
            '
            If indice_parziale_bp1 = curr_bp2_index Then
                ' Deleting the first visible column: columns 1 up to it take the next column's
                ' breakpoint and data. Example: column breakpoints 5,15,25 with column 1 selected
                ' → 15,15,25, and only the second 15 stays visible.
                nuovo_indice_parziale_bp1 = curr_bp2_index + 1
                For col = 1 To nuovo_indice_parziale_bp1 - 1
                    For row = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count
                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, nuovo_indice_parziale_bp1)
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, row, col, index_descr, False)
                    Next
                Next
            Else
                ' Any other column is overwritten with column 1, the lowest breakpoint after the
                ' last sort, so it lands among the leading duplicates once sorted.
                nuovo_indice_parziale_bp1 = 1
            End If
            '
            For row = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count
                ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, curr_bp2_index) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, nuovo_indice_parziale_bp1)
                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, row, curr_bp2_index, index_descr, False)
            Next
        End If
        '
        Call RebuildSortedGrid(IdxDevice, index_descr, True, False)
        ' Sorting runs before the visibility pass because the visibility pass only treats lines
        ' equal to position 1 as duplicates; both passes update the shown cells here since
        ' update_display is True and check_only False.
        Call UpdateBreakpointVisibility(IdxDevice, index_descr, True, False)
        vettore_flag = CalibrationGridHelper.IsVectorFlagSet(IdxDevice)
        ' display_filename is handed to ApplyComparisonHighlight; only when it is True afterwards
        ' is the object recorded in MEMO_indice_oggetto_modificato.
        Call CalibrationGridHelper.ApplyComparisonHighlight(IdxDevice, vettore_flag, display_filename, False)
        If display_filename Then
            CalibrationGlobals.Calibrations(IdxDevice).MEMO_indice_oggetto_modificato = index_descr
        End If
        '
        old_curr_row = curr_bp1_index
        ' Picks the new cursor on the same axis: the target starts at the first visible line and
        ' then walks forward while each line is visible and not past the deleted index. Example:
        ' columns 4..8 visible after deleting column 3 → the walk stops at once and the cursor
        ' lands on column 4; deleting column 6 with 4..8 visible → column 6.
        old_curr_col = curr_bp2_index
        If old_curr_row = 0 Then
            old_curr_col = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
            curr_col = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count
            ' A first visible index of 0 skips the walk and keeps 0 as the target; the walk reads
            ' GetFirstBp1Visible after the rebuild, so it reflects the line just removed.
            If CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) > 0 Then
                For index_row = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) To curr_col
                    If index_row <= curr_bp2_index And CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp1IsVisible(index_row) Then
                        old_curr_col = index_row
                    Else
                        Exit For
                    End If
                Next
            End If
        Else
            ' Row-axis case of the same walk: the column stays 0 and the row moves to the last
            ' visible row reachable from the first visible one without passing the deleted row.
            old_curr_row = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
            curr_col = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count
            If CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) > 0 Then
                For index_col = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) To curr_col
                    If index_col <= curr_bp1_index And CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp2IsVisible(index_col) Then
                        old_curr_row = index_col
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.AzzeraColoreBpSelezionato(index_descr)
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetCurrentCellCoordinates(index_descr, old_curr_row, old_curr_col)
        ' UpdateToolbarButtons reads the current cell, so it must run after
        ' SetCurrentCellCoordinates has placed the cursor.
        Call UpdateToolbarButtons(IdxDevice, index_descr)
        '
    End Sub

    ''' <summary>
    ''' Inserts one or more breakpoints on the axis of the selected axis cell and fills their data
    ''' by linear interpolation between the neighbouring lines. Each new value is written into
    ''' position 1 of that axis, its data line is rebuilt from the two lines whose breakpoints
    ''' bracket it, and the sort and visibility passes then move it to its place. With
    ''' param_update_display_primario False one value is asked for; with True the user gives a count
    ''' (up to the number of lines before the first visible one), a start value and a step.
    ''' Cancelling any prompt returns before any cell is written.
    ''' </summary>
    Public Sub InterpolateBreakpointValues(ByVal IdxDevice As Integer, Optional ByVal param_update_display_primario As Boolean = False)

        Dim nome_variabile As String
        Dim indice_scala As Integer
        Dim index_descr As Integer
        Dim curr_bp1_index As Integer = 0
        Dim curr_bp2_index As Integer = 0
        '
        index_descr = CalibrationGlobals.Calibrations(IdxDevice).indice_oggetto
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetCurrentCellBPsIndexes(curr_bp1_index, curr_bp2_index)
        ' Same guard as DeleteBreakpoint: only a cell with exactly one zero index names a
        ' breakpoint line.
        If curr_bp1_index <> 0 And curr_bp2_index <> 0 Then
            Exit Sub
        End If
        If curr_bp1_index = 0 And curr_bp2_index = 0 Then
            Exit Sub
        End If
        '
        Dim nuovo_valore As Double
        Dim valByte As Byte
        Dim valULong As ULong
        Dim elem_rif_intero As Integer
        Dim nr_bp2 As Integer
        Dim nr_bp1 As Integer
        Dim old_val_bp1 As Integer
        Dim old_val_bp2 As Integer
        Dim new_bp1_index As Integer = 0
        Dim new_bp2_index As Integer = 0
        Dim index_elemento_nuovo_bp1 As Integer = 0
        Dim index_elemento_nuovo_bp2 As Integer = 0
        Dim display_filename As Boolean = False
        Dim vettore_flag As Boolean
        Dim oggetto_modificato As Boolean = False
        Dim fondo_scala_1 As Double
        Dim fondo_scala_2 As Double
        Dim min_val As Double = 0
        Dim max_val As Double = 0
        ' First visible row and column before the insertion; they are the fallback neighbour and
        ' bound the lines rewritten when the new value is the smallest.
        Dim indice_parziale_bp2 As Integer = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
        Dim indice_parziale_bp1 As Integer = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
        nr_bp2 = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count
        nr_bp1 = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count
        ' old_val_bp1/old_val_bp2 keep the selected cell: it supplies the prompt's starting value
        ' and decides the cursor's axis at the end.
        old_val_bp1 = curr_bp1_index
        old_val_bp2 = curr_bp2_index
        ' The target moves to position 1 of the same axis: row 0 selected means column 1, column 0
        ' selected means row 1. Example: cursor (0,5) → target (0,1); cursor (4,0) → target (1,0).
        ' The second test cannot fire after the first has set curr_bp2_index to 1.
        If curr_bp1_index = 0 Then curr_bp2_index = 1
        If curr_bp2_index = 0 Then curr_bp1_index = 1
        ' The code returned here indexes .riga, whose Scaling, MinEdit, MaxEdit, VarName, Format
        ' and Unita are used for every conversion and prompt below.
        indice_scala = CalibrationGridHelper.GetDataTypeCode(IdxDevice, index_descr, curr_bp1_index, curr_bp2_index)
        '
        Dim row, col As Integer
        Dim index_row, index_col As Integer
        Dim i As Integer
        Dim ok_new_elem_bp1 As Boolean
        Dim ok_new_elem_bp2 As Boolean
        Dim perc As Double
        Dim fondo_scala As Double
        Dim nr_nuovi_bp As Integer
        Dim valore_input As Double
        Dim delta As Double = 0
        Dim new_val_bp1 As Integer
        Dim new_val_bp2 As Integer
        Dim dummy_val As Integer

        ' Builds the accepted engineering range in fondo_scala_1 (low) and fondo_scala_2 (high):
        ' MinMaxIngCalcolato computes a minimum and maximum from the scaling, byte size, bit
        ' length, sign and float flag, the two are put in order, and the range is then narrowed to
        ' MinEdit..MaxEdit. Example: computed −40..215 with MinEdit 0 and MaxEdit 150 → 0..150.
        With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)
            fondo_scala_1 = Double.MaxValue
            fondo_scala_2 = Double.MinValue
            Dim scal As ScaleConverter = .riga(indice_scala).Scaling
            Dim byteDescr As Byte = .BytesSingolaVar
            Dim lung As Byte = .lunghezza_in_bytes.QBit
            Dim signed As Boolean = .Signed
            Dim FloatValue As Boolean = .FloatValue
            Dim minEd As Double
            Dim maxEd As Double
            Dim min_raw As ULong = 0
            Dim max_raw As ULong = 0
            '
            Call EvneZa.MinMaxIngCalcolato(scal, byteDescr, lung, signed, FloatValue, min_val, max_val, min_raw, max_raw)
            '
            If min_val < max_val Then
                ' The computed extremes can come out in either order, so the smaller always goes
                ' to fondo_scala_1.
                fondo_scala_1 = min_val
                fondo_scala_2 = max_val
            Else
                fondo_scala_1 = max_val
                fondo_scala_2 = min_val
            End If

            minEd = .riga(indice_scala).MinEdit
            maxEd = .riga(indice_scala).MaxEdit

            ' Each edit limit only narrows the range: a MinEdit below the computed minimum, or a
            ' MaxEdit above the computed maximum, leaves the computed value.
            If fondo_scala_1 < minEd Then
                fondo_scala_1 = minEd
            End If

            If fondo_scala_2 > maxEd Then
                fondo_scala_2 = maxEd
            End If

            nome_variabile = .riga(indice_scala).VarName

        End With

        Dim max_nr_bp As Integer
        Dim ok_chiuso As Boolean = False
        Dim ok_chiuso_delta As Boolean = False
        Dim max_delta As Double

        ' Single insertion: one breakpoint with step 0, so the loop below writes exactly the
        ' entered value.
        If Not param_update_display_primario Then
            nr_nuovi_bp = 1
            '
            With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)

                ' The selected breakpoint's raw value is turned into engineering units as the
                ' prompt's default; one-byte objects use the byte prompt, wider ones the integer
                ' prompt after masking to the low 32 bits.
                If .BytesSingolaVar = 1 Then
                    valByte = CByte(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, old_val_bp1, old_val_bp2))
                    nuovo_valore = .riga(indice_scala).Scaling.Bintoing_X(valByte, .BytesSingolaVar, .Signed)
                    Call CalibrationGridHelper.PromptForByteValue(CalibrationGlobals.CalibrationMenus(IdxDevice), nuovo_valore, "", .DescrizioneOggetto(CalibrationGlobals.LanguageId + 1), CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), .riga(indice_scala).VarName, .riga(indice_scala).Format, .riga(indice_scala).Unita, .riga(indice_scala).Scaling, fondo_scala_1, fondo_scala_2, .Signed, display_filename, False, "")
                Else
                    valULong = CULng(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, old_val_bp1, old_val_bp2) And &HFFFFFFFFL)
                    nuovo_valore = .riga(indice_scala).Scaling.Bintoing_X(valULong, .BytesSingolaVar, .Signed)
                    Call CalibrationGridHelper.PromptForIntegerValue(CalibrationGlobals.CalibrationMenus(IdxDevice), nuovo_valore, "", .DescrizioneOggetto(CalibrationGlobals.LanguageId + 1), CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), .riga(indice_scala).VarName, .riga(indice_scala).Format, .riga(indice_scala).Unita, .riga(indice_scala).Scaling, fondo_scala_1, fondo_scala_2, .Signed, display_filename, False, "")
                End If

                ' The value left in nuovo_valore after the prompt is taken as the new breakpoint;
                ' display_filename True at this point ends the method before any cell is written.
                If display_filename Then
                    Exit Sub
                End If
                valore_input = nuovo_valore
                nr_nuovi_bp = 1
                delta = 0
            End With
        Else
            ' max_nr_bp counts the lines in front of the first visible one on the chosen axis,
            ' which are the slots a multiple insertion can fill. Example: first visible column 4 →
            ' at most 3 new breakpoints.
            If curr_bp1_index = 0 Then
                max_nr_bp = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) - 1
            Else
                max_nr_bp = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) - 1
            End If
            ' Asks for the count again until it is not above max_nr_bp; ok_chiuso True leaves at
            ' once. Val of an empty or non-numeric entry is 0, which passes the check and makes
            ' the insertion loop run zero times.
            Do
                nr_nuovi_bp = CInt(Val(MessageService.ShowInputMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, 17, New String() {" (1 : " & Trim(Str(max_nr_bp)) & ")"}, "1", "1234567890", ok_chiuso, False)))
                If ok_chiuso Then
                    Exit Sub
                End If
            Loop While nr_nuovi_bp > max_nr_bp

            With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)

                If .BytesSingolaVar = 1 Then
                    valByte = CByte(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, old_val_bp1, old_val_bp2))
                    nuovo_valore = .riga(indice_scala).Scaling.Bintoing_X(valByte, .BytesSingolaVar, .Signed)
                    ' Start-value prompt as in single mode, prefixed with the localized INP19
                    ' text.
                    Call CalibrationGridHelper.PromptForByteValue(CalibrationGlobals.CalibrationMenus(IdxDevice), nuovo_valore, LanguageStrings.GetLocalizedString("InputBox", "INP19", Nothing) & vbCrLf, .DescrizioneOggetto(CalibrationGlobals.LanguageId + 1), CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), .riga(indice_scala).VarName, .riga(indice_scala).Format, .riga(indice_scala).Unita, .riga(indice_scala).Scaling, fondo_scala_1, fondo_scala_2, .Signed, display_filename, False, "")
                Else
                    valULong = CULng(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, old_val_bp1, old_val_bp2) And &HFFFFFFFFL)
                    nuovo_valore = .riga(indice_scala).Scaling.Bintoing_X(valULong, .BytesSingolaVar, .Signed)
                    Call CalibrationGridHelper.PromptForIntegerValue(CalibrationGlobals.CalibrationMenus(IdxDevice), nuovo_valore, LanguageStrings.GetLocalizedString("InputBox", "INP19", Nothing) & vbCrLf, .DescrizioneOggetto(CalibrationGlobals.LanguageId + 1), CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), .riga(indice_scala).VarName, .riga(indice_scala).Format, .riga(indice_scala).Unita, .riga(indice_scala).Scaling, fondo_scala_1, fondo_scala_2, .Signed, display_filename, False, "")
                End If

                If display_filename Then
                    Exit Sub
                End If
                valore_input = nuovo_valore
            End With

            ' With more than one breakpoint a step is needed. max_delta is the step that puts the
            ' last value exactly on the upper limit: (fondo_scala_2 − start) / (n − 1). Example:
            ' start 100, upper 400, n 4 → 100.
            If nr_nuovi_bp > 1 Then
                max_delta = (fondo_scala_2 - valore_input) / (nr_nuovi_bp - 1)
                '
                Do
                    ' The step is asked again until the last value start + (n − 1)·delta lies
                    ' within fondo_scala_1..fondo_scala_2; the shown maximum is only a hint, and a
                    ' negative step is accepted while it stays above the lower limit. Example:
                    ' start 100, n 4, limits 0..400: delta 120 gives 460 and is refused, delta −30
                    ' gives 10 and is accepted.
                    delta = Val(MessageService.ShowInputMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, 18, New String() {" (max = " & StringModule.NUM_to_STRINGA_decimali_significativi(max_delta, CShort(3), ".") & ")"}, "", "1234567890.-", ok_chiuso_delta, False))
                    If ok_chiuso_delta Then
                        Exit Sub
                    End If
                Loop While (valore_input + (nr_nuovi_bp - 1) * delta < fondo_scala_1 Or valore_input + (nr_nuovi_bp - 1) * delta > fondo_scala_2)
            End If
        End If

        ' Each pass writes one breakpoint into position 1 and rebuilds its data line; the sort at
        ' the end of the pass moves it into order, so position 1 again holds the lowest breakpoint
        ' before the next pass.
        For i = 1 To nr_nuovi_bp

            With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)
                ' Engineering value of the i-th breakpoint: start, start + delta, start + 2·delta…
                ' Example: start 100, delta 50, n 3 → 100, 150, 200.
                nuovo_valore = valore_input + (i - 1) * delta                                           'VALORE DA ASSEGNARE

                Dim scale As ScaleConverter = .riga(indice_scala).Scaling
                Dim valore_ing As Double = nuovo_valore
                Dim byteDescr As Byte = .BytesSingolaVar
                Dim signed As Boolean = .Signed
                Dim fOverflowed As Boolean = False

                ' Converted to the raw integer that the array stores; this raw value is also the
                ' reference for the neighbour search, which compares raw Integer values.
                elem_rif_intero = CInt(scale.Ingtobin_X(valore_ing, byteDescr, signed, fOverflowed))

                ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, curr_bp2_index) = elem_rif_intero

                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, curr_bp1_index, curr_bp2_index, index_descr, False)

                ' Neighbour search on the column axis: row 0 is scanned from column 2 (column 1 is
                ' the new value itself) while breakpoints are below the new one.
                ' index_elemento_nuovo_bp2 ends on the last smaller breakpoint and new_bp2_index
                ' on the column after it, or on the last column when every breakpoint is smaller.
                ' Example: new 25 in column 1, then 10,10,20,30 → lower column 4 (20), upper
                ' column 5 (30).
                If curr_bp1_index = 0 Then                      'BP1 CONSTANT
                    ok_new_elem_bp2 = False
                    For col = 2 To nr_bp1
                        If ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, col) < elem_rif_intero Then
                            ok_new_elem_bp2 = True
                            index_elemento_nuovo_bp2 = col
                            If col < nr_bp1 Then
                                new_bp2_index = col + 1
                            Else
                                new_bp2_index = nr_bp1
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    ' No breakpoint after column 1 is below the new one: both neighbours become
                    ' the first visible column, so the interpolation copies that column's data.
                    If Not ok_new_elem_bp2 Then
                        new_bp2_index = indice_parziale_bp1
                        index_elemento_nuovo_bp2 = indice_parziale_bp1
                    End If
                Else                        'BP2 CONSTANT
                    ok_new_elem_bp1 = False
                    For row = 2 To nr_bp2
                        If ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, curr_bp2_index) < elem_rif_intero Then
                            ok_new_elem_bp1 = True
                            index_elemento_nuovo_bp1 = row
                            If row < nr_bp2 Then
                                new_bp1_index = row + 1
                            Else
                                new_bp1_index = nr_bp2
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    If Not ok_new_elem_bp1 Then
                        new_bp1_index = indice_parziale_bp2
                        index_elemento_nuovo_bp1 = indice_parziale_bp2
                    End If
                End If

                ' Linear interpolation across the new line. perc is the breakpoint gap between the
                ' upper and lower neighbour and fondo_scala the fraction of that gap covered by
                ' the new value; each data cell becomes lower + (upper − lower)·fraction, rounded
                ' by CInt. Example: neighbours 20 and 30, new 25 → fraction 0.5; data 100 and 200
                ' → 150.
                If curr_bp1_index = 0 Then
                    'BP2 MUTUA
                    perc = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, new_bp2_index) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_elemento_nuovo_bp2)
                    ' A gap of 0.001 or less (equal neighbours, including the fallback case) would
                    ' divide by almost zero, so the fraction is set to 1; a fraction of exactly 1
                    ' selects the averaging formula, which for equal neighbours copies their data
                    ' unchanged.
                    If Math.Abs(perc) > 0.001 Then
                        'REINTERPOLO
                        fondo_scala = (ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, curr_bp2_index) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_elemento_nuovo_bp2)) / perc
                    Else
                        fondo_scala = 1
                    End If

                    ' Only data rows 1..nr_bp2 are rebuilt; row 0 of the target column keeps the
                    ' breakpoint just written.
                    For row = 1 To nr_bp2
                        If fondo_scala = 1 Then
                            'METODO VECCHIO
                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, curr_bp2_index) = CInt((ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, index_elemento_nuovo_bp2) + ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, new_bp2_index)) / 2)
                        Else
                            'METODO NUOVO
                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, curr_bp2_index) = CInt(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, index_elemento_nuovo_bp2) + (ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, new_bp2_index) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, index_elemento_nuovo_bp2)) * fondo_scala)
                        End If
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, row, curr_bp2_index, index_descr, False)
                    Next
                    ' When no breakpoint was below the new one, the new column, breakpoint
                    ' included, is copied into every column from 2 up to the one before the first
                    ' visible; these then form a block of equal leading lines, and the visibility
                    ' pass shows only the last of them.
                    If Not ok_new_elem_bp2 Then
                        For index_col = 1 To indice_parziale_bp1 - 1
                            If Not index_col = curr_bp2_index Then
                                For index_row = 0 To nr_bp2
                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, curr_bp2_index)
                                Next
                            End If
                        Next
                    End If

                Else
                    'BP1 MUTUA
                    perc = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, new_bp1_index, 0) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_elemento_nuovo_bp1, 0)
                    ' Row-axis interpolation: the breakpoints in column 0 give the gap and
                    ' fraction, and the cells in columns 1..nr_bp1 of the target row are rebuilt
                    ' from the two bracketing rows with the same two formulas.
                    If Math.Abs(perc) > 0.001 Then
                        'REINTERPOLO
                        fondo_scala = (ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, curr_bp2_index) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_elemento_nuovo_bp1, 0)) / perc
                    Else
                        fondo_scala = 1 'PER AGGIORNARE CELLE CASO PARTICOLARE COSTANTE
                    End If

                    For col = 1 To nr_bp1
                        If fondo_scala = 1 Then
                            'METODO VECCHIO
                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, col) = CInt((ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_elemento_nuovo_bp1, col) + ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, new_bp1_index, col)) / 2)
                        Else
                            'METODO NUOVO
                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, col) = CInt(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_elemento_nuovo_bp1, col) + (ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, new_bp1_index, col) - ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_elemento_nuovo_bp1, col)) * fondo_scala)
                        End If
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, curr_bp1_index, col, index_descr, False)
                    Next
                    ' When no breakpoint was below the new one, every row from 2 up to the one
                    ' before the first visible takes a full copy of the new row, so they all
                    ' become duplicates of it.
                    If Not ok_new_elem_bp1 Then
                        For index_row = 1 To indice_parziale_bp2 - 1
                            If Not index_row = curr_bp1_index Then
                                For index_col = 0 To nr_bp1
                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, curr_bp1_index, index_col)
                                Next
                            End If
                        Next
                    End If
                End If
            End With

            ' Sort then visibility, in that order, inside the loop, with shown cells updated so
            ' each inserted line is in place before the next one is written.
            Call RebuildSortedGrid(IdxDevice, index_descr, True, False)
            Call UpdateBreakpointVisibility(IdxDevice, index_descr, True, False)

        Next

        ' oggetto_modificato, separate from the prompt's display_filename, receives
        ' ApplyComparisonHighlight's flag; True records the object in
        ' MEMO_indice_oggetto_modificato.
        vettore_flag = CalibrationGridHelper.IsVectorFlagSet(IdxDevice)
        Call CalibrationGridHelper.ApplyComparisonHighlight(IdxDevice, vettore_flag, oggetto_modificato, False)
        If oggetto_modificato Then
            CalibrationGlobals.Calibrations(IdxDevice).MEMO_indice_oggetto_modificato = index_descr
        End If
        '
        new_val_bp1 = old_val_bp1
        ' Cursor placement as in DeleteBreakpoint, but the walk stops at Count − 1, so it never
        ' reaches the last line by itself. Example: columns 3..6 visible of 6 with the cursor on 6
        ' → walk 3, 4, 5 and the cursor lands on 5.
        new_val_bp2 = old_val_bp2
        '
        If new_val_bp1 = 0 Then
            ' Column axis: the row stays 0 and the column starts at the first visible one.
            new_val_bp2 = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
            dummy_val = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count - 1
            If CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) > 0 Then
                For index_row = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) To dummy_val
                    If index_row <= old_val_bp2 And CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp1IsVisible(index_row) Then
                        new_val_bp2 = index_row
                    Else
                        Exit For
                    End If
                Next
            End If
        Else
            ' Row axis: the column stays as selected and the row walks from the first visible one
            ' up to Bp2Count − 1 while rows are visible and not past the old row.
            new_val_bp1 = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
            dummy_val = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count - 1
            If CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) > 0 Then
                For index_col = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) To dummy_val
                    If index_col <= old_val_bp1 And CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp2IsVisible(index_col) Then
                        new_val_bp1 = index_col
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.AzzeraColoreBpSelezionato(index_descr)
        '
        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetCurrentCellCoordinates(index_descr, new_val_bp1, new_val_bp2)
        ' Runs last because it reads the cursor just set.
        Call UpdateToolbarButtons(IdxDevice, index_descr)
    End Sub

    ''' <summary>
    ''' Turns the lines in front of the selected axis line into full copies of it, but only when the
    ''' selected line is the first visible one on its axis; data cells, objects with BpVirtuali set
    ''' and lines further along change nothing. The copy spans the whole line, breakpoint included.
    ''' Example: first visible row 3 selected → rows 1 and 2 take row 3's breakpoint and data across
    ''' columns 0..Bp1Count.
    ''' </summary>
    Public Sub CopyBreakpointLine(ByVal IdxDevice As Integer, ByVal val_bp1 As Integer, ByVal val_bp2 As Integer)
        ' Both indices positive means a data cell; a corner cell (both zero) goes to the row
        ' branch with row 0 and copies nothing, since the loop 1 To −1 is empty.
        If val_bp1 > 0 And val_bp2 > 0 Then
            Exit Sub
        End If
        '
        Dim i, j As Integer
        Dim index_descr As Integer
        '
        index_descr = CalibrationGlobals.Calibrations(IdxDevice).indice_oggetto
        If CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BpVirtuali Then
            Exit Sub
        End If
        '
        Dim indice_parziale_bp1 As Integer
        Dim indice_parziale_bp2 As Integer
        indice_parziale_bp2 = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
        indice_parziale_bp1 = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
        ' val_bp2 = 0 means a cell in column 0, so the line is row val_bp1; otherwise it is column
        ' val_bp2.
        If val_bp2 = 0 Then ' eliminazione di una riga (BP1)
            If val_bp1 = indice_parziale_bp2 Then
                For i = 1 To val_bp1 - 1
                    For j = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count
                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, i, j) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, val_bp1, j)
                    Next
                Next
            End If
        Else ' eliminazione di una colonna (BP2)
            ' Column version: columns 1 up to the selected one take its values in rows
            ' 0..Bp2Count.
            If val_bp2 = indice_parziale_bp1 Then
                For i = 1 To val_bp2 - 1
                    For j = 0 To CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count
                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, j, i) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, j, val_bp2)
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Treats every line whose breakpoint equals the one in position 1 as a duplicate: the last
    ''' such line becomes the first visible (Primo_Bp1_Visibile, Primo_Bp2_Visibile) and each
    ''' earlier line's data is overwritten with its data. Returns True when a data cell was
    ''' rewritten or, on the display path in mode 0, when a first visible index changed. With
    ''' update_display False or check_only True the arrays and Primo_* fields still change but the
    ''' grid, colours, toolbar and cursor do not, which lets ReadTableWithVisibility use it as a
    ''' silent check. Objects outside tipondim 1 and 2, the listed tipo codes and equispaced tipo
    ''' 2/3 objects return False unchanged.
    ''' </summary>
    Public Function UpdateBreakpointVisibility(ByVal IdxDevice As Integer, ByVal index_descr As Integer, Optional ByVal update_display As Boolean = True, Optional ByVal check_only As Boolean = False) As Boolean

        Dim old_first_bp2 As Integer = 0
        Dim old_first_bp1 As Integer = 0
        Dim start_address As Integer = 0
        Dim end_address As Integer = 0
        Dim bp1_start_address As Integer = 0
        Dim bp1_end_address As Integer = 0
        Dim data_start_address As Integer = 0
        Dim data_end_address As Integer = 0
        Dim bp2_start_address As Integer = 0
        Dim bp2_end_address As Integer = 0
        Dim curr_bp1_index As Integer = 0
        Dim curr_bp2_index As Integer = 0
        Dim bp_modificato As Boolean = False

        ' Display path only: keeps the first visible indices for the change test at the end, gives
        ' up when BPModificabileNelVettoreCorrente is False, hides BUTTON05-07 and clears
        ' insert_delete_bp; the branches below set the flag again only in CalibrationModeFlags 0.
        If update_display And Not check_only Then
            old_first_bp2 = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr)
            old_first_bp1 = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr)
            If Not CalibrationGlobals.Calibrations(IdxDevice).BPModificabileNelVettoreCorrente Then
                Return bp_modificato
            End If
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
            CalibrationGlobals.Calibrations(IdxDevice).insert_delete_bp = False
        End If

        ' Index 0 names no object; this comes after the display reset, so the buttons are still
        ' hidden.
        If index_descr = 0 Then
            Return bp_modificato
        End If

        Dim nr_bp1 As Integer
        Dim nr_bp2 As Integer
        Dim valore_rif As Integer
        Dim index_row As Integer
        Dim index_col As Integer
        Dim prev_index As Integer
        Dim k As Integer

        With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)

            ' Only tipondim 1 and 2 are processed; any other object returns False.
            Select Case .tipondim
                Case 1, 2
                Case Else
                    Return bp_modificato
            End Select

            ' These tipo codes are left out of the visibility pass entirely.
            Select Case .tipo
                Case 60, 61, 72 To 75
                    Return bp_modificato
            End Select

            Select Case .tipondim

                Case 1                      'UNA DIMENSIONE
                    ' An equispaced tipo 2 object is returned unchanged; the same rule is applied
                    ' to tipo 3 in the two-dimensional case.
                    If .tipo = 2 Then
                        If .Equispaziato Then
                            Return bp_modificato
                        End If
                    End If
                    ' CalibrationModeFlags 0 hides duplicate lines; any other value keeps them on
                    ' show and paints them LightGray instead, with black for the rest.
                    If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                        If update_display And Not check_only Then
                            CalibrationGlobals.Calibrations(IdxDevice).insert_delete_bp = True
                        End If
                    End If
                    If update_display And Not check_only Then
                        If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                            ' Column 1 is first made visible (or black); the loop hides it again
                            ' if column 2 duplicates it.
                            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1Visible(1, True)
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1ForeColor(1, Color.Black)
                        End If
                    End If
                    CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)
                    nr_bp1 = .Bp1Count
                    .Primo_Bp1_Visibile = 1
                    ' The reference is the first column breakpoint, row 0 column 1. Each later
                    ' column equal to it hides its predecessor and becomes the first visible one,
                    ' and row 1 of all earlier columns takes its data. Example: row 0 =
                    ' 10,10,10,20,30 → Primo_Bp1_Visibile 3, columns 1 and 2 hidden, their data
                    ' set to column 3's.
                    valore_rif = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, 1)
                    For index_col = 2 To nr_bp1
                        If ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_col) = valore_rif Then
                            If update_display And Not check_only Then
                                If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1Visible(index_col - 1, False)
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1Visible(index_col, True)
                                    .Primo_Bp1_Visibile = index_col
                                Else
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1ForeColor(index_col - 1, Color.LightGray)
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1ForeColor(index_col, Color.Black)
                                End If
                            End If
                            ' Set outside the display test as well, so a silent call still leaves
                            ' Primo_Bp1_Visibile correct for later GetFirstBp1Visible use.
                            .Primo_Bp1_Visibile = index_col
                            For prev_index = 1 To index_col - 1
                                ' A one-dimensional object has a single data row, row 1, so the
                                ' inner loop runs once.
                                For index_row = 1 To 1
                                    ' The copy does not depend on the flags, so even a check-only
                                    ' call changes Vettore_visualizzato; bp_modificato reports
                                    ' that some cell actually differed.
                                    If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, prev_index) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) Then
                                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, prev_index) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col)
                                        bp_modificato = True
                                        If update_display And Not check_only Then
                                            Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_row, prev_index, index_descr, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            ' A column that is not a duplicate is always made visible (or black),
                            ' undoing any earlier hiding.
                            If update_display And Not check_only Then
                                If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1Visible(index_col, True)
                                Else
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1ForeColor(index_col, Color.Black)
                                End If
                            End If
                        End If
                    Next
                    If update_display And Not check_only Then
                        ' Refreshes the shown value of the first visible breakpoint; for tipo 7
                        ' every column breakpoint is refreshed.
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, 0, .Primo_Bp1_Visibile, index_descr, True)
                        If .tipo = 7 Then
                            For k = 1 To nr_bp1
                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, 0, k, index_descr, True)
                            Next
                        End If
                    End If

                ' Rows first, then columns, with the 1D rule: rows are compared in column 0
                ' against row 1, columns in row 0 against column 1. Results go into bp2_visibili
                ' and bp1_visibili and are applied only where they differ from the grid's current
                ' state.
                Case 2      'DUE DIMENSIONI
                    If .tipo = 3 Then
                        If .Equispaziato Then
                            Return bp_modificato
                        End If
                    End If
                    If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                        If update_display And Not check_only Then
                            CalibrationGlobals.Calibrations(IdxDevice).insert_delete_bp = True
                        End If
                    End If
                    CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)
                    nr_bp1 = .Bp1Count
                    nr_bp2 = .Bp2Count
                    ' Reference for the row axis: the breakpoint of row 1 in column 0.
                    valore_rif = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, 0)
                    ' Sized one past nr_bp2 so every row index from 1 to nr_bp2 exists; the last
                    ' row and row 1 start visible and the loop sets every row from 2 on, clearing
                    ' a row only when the next one duplicates the reference.
                    Dim bp2_visibili(nr_bp2 + 1) As Boolean
                    bp2_visibili(nr_bp2) = True
                    bp2_visibili(1) = True
                    ' Every axis cell is set black first; later only lines whose computed
                    ' visibility differs from the grid get a colour, so without this reset a line
                    ' greyed in an earlier call would stay grey.
                    If update_display And Not check_only Then
                        For k = 1 To nr_bp1
                            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1ForeColor(k, Color.Black)
                        Next
                        For k = 1 To nr_bp2
                            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetAllBp1CellOfBp2ForeColor(k, Color.Black)
                        Next
                    End If
                    .Primo_Bp2_Visibile = 1
                    For index_row = 2 To nr_bp2
                        If ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, 0) = valore_rif Then
                            bp2_visibili(index_row - 1) = False
                            bp2_visibili(index_row) = True
                            .Primo_Bp2_Visibile = index_row
                            ' All data cells (columns 1..nr_bp1) of each earlier row are
                            ' overwritten with the duplicate row's values; bp_modificato records
                            ' any real change.
                            For prev_index = 1 To index_row - 1
                                For index_col = 1 To nr_bp1
                                    If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, prev_index, index_col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) Then
                                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, prev_index, index_col) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col)
                                        bp_modificato = True
                                        If update_display And Not check_only Then
                                            Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, prev_index, index_col, index_descr, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            bp2_visibili(index_row) = True
                        End If
                    Next
                    If update_display And Not check_only Then
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, .Primo_Bp2_Visibile, 0, index_descr, True)
                        For k = 1 To nr_bp2
                            ' Only rows whose computed state differs from GetBp2IsVisible are
                            ' touched: mode 0 changes their visibility, other modes recolour the
                            ' whole row black or LightGray.
                            If Not CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp2IsVisible(k) = bp2_visibili(k) Then
                                If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp2Visible(k, bp2_visibili(k))
                                Else
                                    If bp2_visibili(k) Then
                                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetAllBp1CellOfBp2ForeColor(k, Color.Black)
                                    Else
                                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetAllBp1CellOfBp2ForeColor(k, Color.LightGray)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Columns are handled after rows have been rewritten, so a hidden column
                    ' receives data that already includes the row copies.
                    valore_rif = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, 1)
                    ' Same layout as bp2_visibili: column 1 and the last column start visible,
                    ' each later column is set by the loop.
                    Dim bp1_visibili(nr_bp1 + 1) As Boolean
                    bp1_visibili(nr_bp1) = True
                    bp1_visibili(1) = True
                    .Primo_Bp1_Visibile = 1
                    For index_col = 2 To nr_bp1
                        If ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_col) = valore_rif Then
                            bp1_visibili(index_col - 1) = False
                            bp1_visibili(index_col) = True
                            .Primo_Bp1_Visibile = index_col
                            For prev_index = 1 To index_col - 1
                                For index_row = 1 To nr_bp2
                                    If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, prev_index) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) Then
                                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, prev_index) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col)
                                        bp_modificato = True
                                        If update_display And Not check_only Then
                                            Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_row, prev_index, index_descr, False)
                                        End If
                                    End If
                                Next
                            Next
                        Else
                            bp1_visibili(index_col) = True
                        End If
                    Next
                    If update_display And Not check_only Then
                        Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, 0, .Primo_Bp1_Visibile, index_descr, True)
                        For k = 1 To nr_bp1
                            ' Applies column visibility the same way, recolouring whole columns in
                            ' modes other than 0.
                            If Not CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp1IsVisible(k) = bp1_visibili(k) Then
                                If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetBp1Visible(k, bp1_visibili(k))
                                Else
                                    If bp1_visibili(k) Then
                                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetAllBp2CellOfBp1ForeColor(k, Color.Black)
                                    Else
                                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetAllBp2CellOfBp1ForeColor(k, Color.LightGray)
                                    End If
                                End If
                            End If
                        Next
                        ' For tipo 8 every breakpoint on both axes is refreshed.
                        If .tipo = 8 Then
                            For k = 1 To nr_bp2
                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, k, 0, index_descr, True)
                            Next
                            For k = 1 To nr_bp1
                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, 0, k, index_descr, True)
                            Next
                        End If
                    End If

            End Select

        End With

        If update_display And Not check_only Then
            ' Mode 0 only: a cursor in a hidden row or column moves to the first visible one,
            ' keeping the other index; a cursor in the hidden corner moves to the first visible
            ' row and column. Example: first visible row 3, column 2 and cursor (1,0) → (3,0).
            If CalibrationGridHelper.CalibrationModeFlags = 0 Then
                CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetCurrentCellBPsIndexes(curr_bp1_index, curr_bp2_index)
                If curr_bp2_index < CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) And curr_bp1_index < CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) Then
                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetCurrentCellCoordinates(index_descr, CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr), CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr))
                ElseIf curr_bp1_index < CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) Then
                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetCurrentCellCoordinates(index_descr, CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr), curr_bp2_index)
                ElseIf curr_bp2_index < CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) Then
                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.SetCurrentCellCoordinates(index_descr, curr_bp1_index, CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr))
                End If
                ' On this path a moved first visible index also counts as a change, even when no
                ' data cell had to be copied.
                If Not old_first_bp2 = CalibrationGridHelper.GetFirstBp2Visible(IdxDevice, index_descr) Then
                    bp_modificato = True
                End If
                If Not old_first_bp1 = CalibrationGridHelper.GetFirstBp1Visible(IdxDevice, index_descr) Then
                    bp_modificato = True
                End If
            End If
        End If

        Return bp_modificato

    End Function

    ''' <summary>
    ''' Checks every object of the device against the stored bytes: ReadTableWithSorting reports
    ''' objects whose lines are out of order and ReadTableWithVisibility those whose hidden lines
    ''' differ from their first visible line. With Visualizza_tutti_aggiornamenti True objects are
    ''' only listed and the user is asked what to do; with False each is written back through
    ''' WriteChangedValues, reloaded and listed as corrected. The lists drive the warning messages,
    ''' the FixArrays item and a tree reload, and DaRiordinare / DaRiassegnareInBpNascosti mark
    ''' objects still pending.
    ''' </summary>
    Public Sub ReviewObjectPlacement(ByVal IdxDevice As Integer, ByVal Visualizza_tutti_aggiornamenti As Boolean, ByVal VisualizzaAvvertimenti As Boolean)

        ' RebuildSortedGrid returns early while BPModificabileNelVettoreCorrente is False, so the
        ' flag is forced True for the scan and its earlier value is put back at the end.
        Dim obj_vis As Boolean = CalibrationGlobals.Calibrations(IdxDevice).BPModificabileNelVettoreCorrente     'mem ex-valore
        Dim obj_mod As Boolean
        CalibrationGlobals.Calibrations(IdxDevice).BPModificabileNelVettoreCorrente = True

        ' Pending and corrected names for each check: sorting uses messages 49 (pending) and 47
        ' (corrected), hidden lines use 50 (pending) and 48 (corrected).
        Dim num_oggetti_modificati_visualizza_tutti As New List(Of String)
        Dim num_oggetti_modificati_nascondi_tutti As New List(Of String)
        Dim num_oggetti_modificati_visualizza_tutti_solo_bse As New List(Of String)
        Dim num_oggetti_modificati_nascondi_tutti_solo_bse As New List(Of String)

        Dim start_address As Integer = 0
        Dim end_address As Integer = 0
        Dim bp1_start_address As Integer = 0
        Dim bp1_end_address As Integer = 0
        Dim data_start_address As Integer = 0
        Dim data_end_address As Integer = 0
        Dim bp2_start_address As Integer = 0
        Dim bp2_end_address As Integer = 0

        ' Objects are numbered 1..num_oggetti; the address variables are filled by the read
        ' functions and reused for WriteChangedValues on the same object.
        For j = 1 To CalibrationGlobals.Calibrations(IdxDevice).num_oggetti

            ' Both pending flags are cleared first so only the checks below can set them.
            CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiordinare = False
            CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiassegnareInBpNascosti = False

            ' Visualizza_tutti_aggiornamenti goes in as PostDataRef, which the read function
            ' passes to the sort as check_only.
            obj_mod = ReadTableWithSorting(IdxDevice, j, Visualizza_tutti_aggiornamenti, start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)
            If obj_mod Then
                Dim nomeOggetto As String = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
                CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiordinare = True
                If Visualizza_tutti_aggiornamenti Then
                    num_oggetti_modificati_visualizza_tutti.Add(nomeOggetto)
                Else
                    ' Correction mode: the table is marked modified before the write.
                    Call CalibrationGlobals.SetTableModified(IdxDevice, True)

                    ' Arguments are the bp1, data and bp2 ranges in that order; every cell where
                    ' Vettore_visualizzato differs from Vettore_default is written, then the
                    ' selection is saved, the object reloaded into the form and its DaRiordinare
                    ' flag cleared.
                    If WriteChangedValues(IdxDevice, j, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address) Then
                        Call CalibrationFormHelper.SaveGridSelection(IdxDevice)
                        Call CalibrationGridHelper.LoadCalibrationObject(AppRoot.MainForms.MainWindow, IdxDevice, j, True)
                        Call CalibrationFormHelper.ApplyObjectChange(IdxDevice, j, True)
                        CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiordinare = False
                        num_oggetti_modificati_visualizza_tutti_solo_bse.Add(nomeOggetto)
                    Else
                        num_oggetti_modificati_visualizza_tutti.Add(nomeOggetto)
                    End If

                End If
            End If

            ' The hidden-line check runs second, after any sorting correction of the same object
            ' has been written, and fills the address variables again.
            obj_mod = ReadTableWithVisibility(IdxDevice, j, Visualizza_tutti_aggiornamenti, start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

            If obj_mod Then
                Dim nomeOggetto As String = CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DisplayIdentifierOggetto(CalibrationGlobals.LanguageId + 1)
                CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiassegnareInBpNascosti = True

                If Visualizza_tutti_aggiornamenti Then
                    num_oggetti_modificati_nascondi_tutti.Add(nomeOggetto)
                Else
                    Call CalibrationGlobals.SetTableModified(IdxDevice, True)

                    ' Same write and reload as for sorting, clearing DaRiassegnareInBpNascosti
                    ' instead.
                    If WriteChangedValues(IdxDevice, j, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address) Then
                        Call CalibrationFormHelper.SaveGridSelection(IdxDevice)
                        Call CalibrationGridHelper.LoadCalibrationObject(AppRoot.MainForms.MainWindow, IdxDevice, j, True)
                        Call CalibrationFormHelper.ApplyObjectChange(IdxDevice, j, True)
                        CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(j).DaRiassegnareInBpNascosti = False
                        num_oggetti_modificati_nascondi_tutti_solo_bse.Add(nomeOggetto)
                    Else
                        num_oggetti_modificati_nascondi_tutti.Add(nomeOggetto)
                    End If

                End If
            End If

        Next

        ' Warnings are shown only when asked for; each message lists the object names, one per
        ' line.
        If VisualizzaAvvertimenti Then
            If num_oggetti_modificati_visualizza_tutti_solo_bse.Count > 0 Then
                Call MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 47, New String() {String.Join(vbCrLf, num_oggetti_modificati_visualizza_tutti_solo_bse.ToArray)})
            End If

            If num_oggetti_modificati_visualizza_tutti.Count > 0 Then
                Call MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 49, New String() {String.Join(vbCrLf, num_oggetti_modificati_visualizza_tutti.ToArray)})
            End If

            If num_oggetti_modificati_nascondi_tutti_solo_bse.Count > 0 Then
                Call MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 48, New String() {String.Join(vbCrLf, num_oggetti_modificati_nascondi_tutti_solo_bse.ToArray)})
            End If

            If num_oggetti_modificati_nascondi_tutti.Count > 0 Then
                Call MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 50, New String() {String.Join(vbCrLf, num_oggetti_modificati_nascondi_tutti.ToArray)})
            End If

            ' In report mode with pending objects the user is asked, with device key, descriptor
            ' name and byte sizes, whether to continue: Yes keeps the lists and shows message 52
            ' unless ReferenceCalibrationType; No resets the view and empties every list, which
            ' also hides FixArrays below.
            If (num_oggetti_modificati_visualizza_tutti.Count > 0 Or num_oggetti_modificati_nascondi_tutti.Count > 0) And Visualizza_tutti_aggiornamenti Then

                Dim parms2() As String = {CalibrationGlobals.Calibrations(IdxDevice).Device_selezionato_DeviceKey, CalibrationGlobals.Calibrations(IdxDevice).nome_descrittore, CStr(CalibrationGlobals.Calibrations(IdxDevice).BasicCalibrationInfo.num_bytes_descrittore), CalibrationGlobals.Calibrations(IdxDevice).NomeInCalibrazione, CStr(CalibrationGlobals.Calibrations(IdxDevice).BasicCalibrationInfo.num_bytes_tabella)}

                Select Case MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo, 51, parms2)

                    Case MsgBoxResult.Yes

                        If Not CalibrationGlobals.Calibrations(IdxDevice).ReferenceCalibrationType Then
                            Call MessageService.ShowMessage(AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 52, Nothing)
                        End If
                    Case MsgBoxResult.No
                        Call CalibrationLoader.ResetCalibrationView(IdxDevice)
                        num_oggetti_modificati_visualizza_tutti.Clear()
                        num_oggetti_modificati_nascondi_tutti.Clear()
                        num_oggetti_modificati_visualizza_tutti_solo_bse.Clear()
                        num_oggetti_modificati_nascondi_tutti_solo_bse.Clear()
                End Select

            End If

        End If

        ' FixArrays stays visible while any object is still pending on either check.
        CalibrationGlobals.CalibrationMenus(IdxDevice).FixArrays.Visible = (num_oggetti_modificati_visualizza_tutti.Count > 0 Or num_oggetti_modificati_nascondi_tutti.Count > 0)

        If num_oggetti_modificati_visualizza_tutti.Count > 0 Or num_oggetti_modificati_nascondi_tutti.Count > 0 Then
            ' In report mode the tree is reloaded only when something is pending; in correction
            ' mode it is always reloaded and the menus refreshed.
            If Visualizza_tutti_aggiornamenti Then

                If CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                    Call DescriptorLookup.ReleaseTreeNodes(IdxDevice, CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
                End If
                Call ComparisonHelpers.ReloadSelectedNode(IdxDevice)
                CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Refresh()

            End If
        End If

        If Not Visualizza_tutti_aggiornamenti Then
            If CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                Call DescriptorLookup.ReleaseTreeNodes(IdxDevice, CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            End If
            Call ComparisonHelpers.ReloadSelectedNode(IdxDevice)
            CalibrationGlobals.CalibrationMenus(IdxDevice).ElencoGruppiEOggettiTreeDEV.Refresh()
            Call ComparisonHelpers.RefreshMenus(True)
        End If

        ' Restores the flag saved on entry.
        CalibrationGlobals.Calibrations(IdxDevice).BPModificabileNelVettoreCorrente = obj_vis            'update ex-valore

    End Sub

    ''' <summary>
    ''' Loads one object's breakpoints and data from the bytes ReadEcuBytes returns into both
    ''' Vettore_visualizzato and Vettore_default, then runs UpdateBreakpointVisibility without
    ''' display. True means a hidden line's data differed from its first visible line and was
    ''' overwritten in Vettore_visualizzato only; Vettore_default keeps the bytes as read, so
    ''' WriteChangedValues finds those cells. String object types and objects whose bp1 range is not
    ''' longer than zero give False, and the address arguments are filled by AreeDiMemoriaPerXYZ for
    ''' the caller.
    ''' </summary>
    Public Function ReadTableWithVisibility(ByVal IdxDevice As Integer, ByVal index_descr As Integer, ByVal PostDataRef As Boolean, ByRef start_address As Integer, ByRef end_address As Integer, ByRef bp1_start_address As Integer, ByRef bp1_end_address As Integer, ByRef data_start_address As Integer, ByRef data_end_address As Integer, ByRef bp2_start_address As Integer, ByRef bp2_end_address As Integer) As Boolean

        Dim result As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim ULngBuff As UInteger

        Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipondim

            Case 1                      'UNA DIMENSIONE
                Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo
                    ' String-vector types are not loaded and keep result False.
                    Case 62, 64, 67, 72, 74 ' ingredscal
                        'vettore di stringhe
                    Case Else
                        CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                        If (bp1_end_address - bp1_start_address) > 0 Then

                            ' Sizes the array before filling: 2 rows (breakpoints, data) and as
                            ' many columns as the bp1 range has bytes plus one, enough for one
                            ' column per element at any BytesSingolaVar.
                            Call ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(2, bp1_end_address - bp1_start_address + 1, CalibrationGlobals.Calibrations(IdxDevice).GridTotRows, CalibrationGlobals.Calibrations(IdxDevice).GridTotCols)

                            ' Four bytes, the widest element this routine reads;
                            ' CalcolavaloreDaArray turns them into one value.
                            Dim BufferBytes(3) As Byte

                            j = 0

                            ' Offsets are added to byte_inizio.QByte and step by BytesSingolaVar;
                            ' j counts elements from 1 so column 0 stays free. Example: range 0..7
                            ' with 2-byte elements reads offsets 0, 2, 4, 6 into columns 1-4. A
                            ' failed read leaves that cell unchanged but still advances j.
                            For i = bp1_start_address To bp1_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ' Both arrays get the same value, so any later difference
                                    ' between them is a correction to be written.
                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 0, j) = CInt(ULngBuff)

                                End If
                            Next

                            j = 0

                            ' Data elements go to row 1 in the same column as their breakpoint.
                            For i = data_start_address To data_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 1, j) = CInt(ULngBuff)

                                End If
                            Next

                            ' update_display False: only the arrays and Primo_* fields change;
                            ' PostDataRef is passed as check_only.
                            result = UpdateBreakpointVisibility(IdxDevice, index_descr, False, PostDataRef)

                        End If
                End Select

            Case 2      'DUE DIMENSIONI

                Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo

                    ' String-vector types of the two-dimensional kind, skipped as in the 1D case.
                    Case 63, 65, 68, 73, 75 ' ingredscal
                        'vettore di stringhe

                    Case Else
                        CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                        'BP1 AND BP2 ------------------------------------------------------------------------------
                        If (bp1_end_address - bp1_start_address) > 0 Then

                            ' Rows from the bp2 range byte length plus one, columns from the bp1
                            ' range byte length plus one.
                            Call ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(bp2_end_address - bp2_start_address + 1, bp1_end_address - bp1_start_address + 1, CalibrationGlobals.Calibrations(IdxDevice).GridTotRows, CalibrationGlobals.Calibrations(IdxDevice).GridTotCols)

                            Dim BufferBytes(3) As Byte
                            Dim k As Integer = 0
                            Dim nr_righe As Integer
                            Dim nr_colonne As Integer

                            j = 0

                            ' bp1 breakpoints go across row 0, starting at column 1.
                            For i = bp1_start_address To bp1_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 0, j) = CInt(ULngBuff)

                                End If
                            Next

                            k = 0
                            ' bp2 breakpoints go down column 0, starting at row 1, counted by k.
                            For i = bp2_start_address To bp2_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                k = k + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, k, 0) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, k, 0) = CInt(ULngBuff)

                                End If
                            Next

                            ' Element counts per axis: bytes in the range divided by
                            ' BytesSingolaVar. Example: bp1 range 0..7 with 2-byte elements → (1 +
                            ' 7) / 2 = 4 columns.
                            nr_colonne = CInt((1 + bp1_end_address - bp1_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar)
                            nr_righe = CInt((1 + bp2_end_address - bp2_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar)

                            ' The data block is read row by row: all columns of row 1, then row 2,
                            ' and so on; the address advances after every cell, read or not, so a
                            ' failed read does not shift later cells.
                            i = data_start_address
                            For row = 1 To nr_righe
                                For col = 1 To nr_colonne

                                    If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                        ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, col) = CInt(ULngBuff)
                                        ApplicationModule.ContentArray.Vettore_default(IdxDevice, row, col) = CInt(ULngBuff)

                                    End If

                                    i = i + CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                Next
                            Next

                            ' As in the 1D case, the silent visibility pass decides the result.
                            result = UpdateBreakpointVisibility(IdxDevice, index_descr, False, PostDataRef)

                        End If
                End Select

        End Select

        Return result

    End Function

    ''' <summary>
    ''' Loads an object like ReadTableWithVisibility and then runs RebuildSortedGrid instead of the
    ''' visibility pass; True means sorting moved at least one value in Vettore_visualizzato, while
    ''' Vettore_default keeps the bytes as read for WriteChangedValues. tipo 60 and 61 differ: only
    ''' the bp1 range is read, into row 1, and RebuildSortedGrid sorts that single row.
    ''' </summary>
    Public Function ReadTableWithSorting(ByVal IdxDevice As Integer, ByVal index_descr As Integer, ByVal PostDataRef As Boolean, ByRef start_address As Integer, ByRef end_address As Integer, ByRef bp1_start_address As Integer, ByRef bp1_end_address As Integer, ByRef data_start_address As Integer, ByRef data_end_address As Integer, ByRef bp2_start_address As Integer, ByRef bp2_end_address As Integer) As Boolean

        Dim result As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim ULngBuff As UInteger

        Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipondim

            Case 1                      'UNA DIMENSIONE
                Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo
                    Case 62, 64, 67, 72, 74 ' ingredscal
                        'vettore di stringhe
                    Case 60, 61     'succ.sost.
                        ' For tipo 60 and 61 the only range read is bp1; no data range is loaded.
                        CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                        If (bp1_end_address - bp1_start_address) > 0 Then

                            Call ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(2, bp1_end_address - bp1_start_address + 1, CalibrationGlobals.Calibrations(IdxDevice).GridTotRows, CalibrationGlobals.Calibrations(IdxDevice).GridTotCols)

                            Dim BufferBytes(3) As Byte

                            j = 0

                            For i = bp1_start_address To bp1_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ' Row 1, not row 0, because RebuildSortedGrid reads and sorts
                                    ' row 1 for these two types.
                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 1, j) = CInt(ULngBuff)

                                End If
                            Next

                            ' update_display False: the sort only changes the arrays; PostDataRef
                            ' goes in as check_only.
                            result = RebuildSortedGrid(IdxDevice, index_descr, False, PostDataRef)

                        End If
                    Case Else
                        ' Other one-dimensional objects: bp1 into row 0 and data into row 1, as in
                        ' ReadTableWithVisibility.
                        CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                        If (bp1_end_address - bp1_start_address) > 0 Then

                            Call ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(2, bp1_end_address - bp1_start_address + 1, CalibrationGlobals.Calibrations(IdxDevice).GridTotRows, CalibrationGlobals.Calibrations(IdxDevice).GridTotCols)

                            Dim BufferBytes(3) As Byte

                            j = 0

                            For i = bp1_start_address To bp1_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 0, j) = CInt(ULngBuff)

                                End If
                            Next

                            j = 0

                            For i = data_start_address To data_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 1, j) = CInt(ULngBuff)

                                End If
                            Next

                            result = RebuildSortedGrid(IdxDevice, index_descr, False, PostDataRef)

                        End If
                End Select

            Case 2      'DUE DIMENSIONI

                Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo

                    Case 63, 65, 68, 73, 75 ' ingredscal
                        'vettore di stringhe

                    Case Else
                        CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                        'BP1 AND BP2 ------------------------------------------------------------------------------
                        If (bp1_end_address - bp1_start_address) > 0 Then

                            ' Two-dimensional load identical to ReadTableWithVisibility: bp1
                            ' across row 0, bp2 down column 0, data row by row.
                            Call ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(bp2_end_address - bp2_start_address + 1, bp1_end_address - bp1_start_address + 1, CalibrationGlobals.Calibrations(IdxDevice).GridTotRows, CalibrationGlobals.Calibrations(IdxDevice).GridTotCols)

                            Dim BufferBytes(3) As Byte
                            Dim k As Integer = 0
                            Dim nr_righe As Integer
                            Dim nr_colonne As Integer

                            j = 0

                            For i = bp1_start_address To bp1_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                j = j + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, j) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, 0, j) = CInt(ULngBuff)

                                End If
                            Next

                            k = 0
                            For i = bp2_start_address To bp2_end_address Step CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                k = k + 1

                                If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                    ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                    ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, k, 0) = CInt(ULngBuff)
                                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, k, 0) = CInt(ULngBuff)

                                End If

                            Next

                            ' Element counts per axis from the byte ranges, as in
                            ' ReadTableWithVisibility.
                            nr_colonne = CInt((1 + bp1_end_address - bp1_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar)
                            nr_righe = CInt((1 + bp2_end_address - bp2_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar)

                            i = data_start_address
                            For row = 1 To nr_righe
                                For col = 1 To nr_colonne

                                    If CalibrationGridHelper.ReadEcuBytes(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), BufferBytes, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).byte_inizio.QByte + i) = True Then 'prelevo valore dal file ecu

                                        ULngBuff = MathModule.CalcolavaloreDaArray(BufferBytes) 'Trasforma il valore da vettore di bytes in variabile

                                        ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, row, col) = CInt(ULngBuff)
                                        ApplicationModule.ContentArray.Vettore_default(IdxDevice, row, col) = CInt(ULngBuff)

                                    End If

                                    i = i + CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).BytesSingolaVar

                                Next
                            Next

                            ' Sorts rows and then columns without touching the screen.
                            result = RebuildSortedGrid(IdxDevice, index_descr, False, PostDataRef)

                        End If

                End Select

        End Select

        Return result

    End Function

    ''' <summary>
    ''' Writes out every array cell where Vettore_visualizzato differs from Vettore_default and
    ''' copies the new value into Vettore_default, so a repeated call writes nothing more. A last
    ''' address pair longer than zero counts as two-dimensional; ReviewObjectPlacement passes the
    ''' bp1, data and bp2 ranges, so that pair is the bp2 range. Returns True in every case.
    ''' Example: 2D, 1-byte elements, bp1 range 0..7, bp2 range 0..4 → rows 0..5 and columns 0..8
    ''' are compared.
    ''' </summary>
    Public Function WriteChangedValues(ByVal IdxDevice As Integer, ByVal num_oggetto As Integer, ByVal bp1_start_address As Integer, ByVal bp1_end_address As Integer, ByVal bp2_start_address As Integer, ByVal bp2_end_address As Integer, ByVal bp_lower_address As Integer, ByVal bp_upper_address As Integer) As Boolean

        Dim j As Integer = 0
        Dim i As Integer = 0
        Dim nr_righe, nr_colonne As Integer

        If (bp_upper_address - bp_lower_address) > 0 Then 'vettore bidimensionale
            ' Array rows come from the last pair's element count (stored in nr_colonne) and array
            ' columns from the bp1 pair (stored in nr_righe).
            nr_colonne = CInt((1 + bp_upper_address - bp_lower_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(num_oggetto).BytesSingolaVar)
            nr_righe = CInt((1 + bp1_end_address - bp1_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(num_oggetto).BytesSingolaVar)
        Else                                                      'vettore monodimensionale
            ' One-dimensional: array rows 0 and 1 (breakpoints and data) across columns 0..element
            ' count.
            nr_colonne = 1
            nr_righe = CInt((1 + bp1_end_address - bp1_start_address) / CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(num_oggetto).BytesSingolaVar)
        End If

        'riga
        For j = 0 To nr_righe
            'colonna
            For i = 0 To nr_colonne
                ' i is the first array index (row) and j the second (column), so the outer loop
                ' walks columns.
                If ApplicationModule.ContentArray.Vettore_default(IdxDevice, i, j) <> ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, i, j) Then
                    ApplicationModule.ContentArray.Vettore_default(IdxDevice, i, j) = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, i, j)
                    ' The raw Integer is masked to its low 32 bits before the conversion to ULong;
                    ' WriteEcuValue is given the cell coordinates, not an address.
                    Call CalibrationGridHelper.WriteEcuValue(IdxDevice, CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(num_oggetto), CULng(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, i, j) And &HFFFFFFFFL), i, j)
                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Sorts an object's lines by breakpoint using a DataGridView created here and never shown:
    ''' each grid row carries one whole line of Vettore_visualizzato plus a Decimal key column, the
    ''' grid is sorted ascending on the key and moved values are written back. Returns True when any
    ''' cell changed; shown cells are updated only with update_display True and check_only False.
    ''' Two-dimensional objects are sorted by rows first and then by columns, each move carrying a
    ''' breakpoint with its data. String types return False, and so does any other type except 60/61
    ''' while BPModificabileNelVettoreCorrente is False.
    ''' </summary>
    Public Function RebuildSortedGrid(ByVal IdxDevice As Integer, ByVal index_descr As Integer, ByVal update_display As Boolean, ByVal check_only As Boolean) As Boolean

        Dim start_address As Integer = 0
        Dim end_address As Integer = 0
        Dim bp1_start_address As Integer = 0
        Dim bp1_end_address As Integer = 0
        Dim data_start_address As Integer = 0
        Dim data_end_address As Integer = 0
        Dim bp2_start_address As Integer = 0
        Dim bp2_end_address As Integer = 0
        Dim update_xyz As Boolean = False
        Dim index_col As Integer
        Dim index_row As Integer
        Dim RowsCount As Integer
        Dim ColsCount As Integer
        Dim dgvFromArrayView As System.Windows.Forms.DataGridView
        Dim col_type As Type
        Dim index As Integer
        Dim colVal As Integer
        Dim colSort As Integer

        ' tipo 60 and 61 are sorted even when BPModificabileNelVettoreCorrente is False.
        Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo
            Case 60, 61
            Case Else
                If Not CalibrationGlobals.Calibrations(IdxDevice).BPModificabileNelVettoreCorrente Then
                    Return update_xyz
                End If
        End Select

        Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo
            Case 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                Return update_xyz
        End Select

        ' Created on every call and disposed before returning; it only serves as a sort engine.
        dgvFromArrayView = New System.Windows.Forms.DataGridView

        With CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr)

            Select Case .tipo
                ' tipo 60 and 61 keep their values in row 1 only, so one Integer value column and
                ' the key column are enough. Example: row 1 = 30,10,20 → 10,20,30, all three cells
                ' rewritten and the result True.
                Case 60, 61
                    CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)
                    dgvFromArrayView.Rows.Clear()
                    dgvFromArrayView.Columns.Clear()

                    ' Element count from the bp1 range, one grid row per element.
                    RowsCount = CInt((1 + bp1_end_address - bp1_start_address) / .BytesSingolaVar)
                    ColsCount = 0

                    'Crea Colonne
                    For index = 0 To ColsCount

                        col_type = GetType(Integer)    'Int32 infatti integer è un vero e proprio alias di int32

                        dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                        dgvFromArrayView.Columns(index).ValueType = col_type

                    Next

                    ' The last column is the sort key, typed Decimal. It holds
                    ' EvneZa.Segnato of the breakpoint, computed from its byte width and
                    ' Signed flag. The raw value columns are not changed by it.
                    index = ColsCount + 1
                    'TIPO daFISSO
                    col_type = GetType(Decimal)

                    dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                    dgvFromArrayView.Columns(index).ValueType = col_type

                    'ADD ROWS
                    dgvFromArrayView.Rows.Add(RowsCount)
                    '
                    'ADD FROM ARR
                    '
                    colVal = 0
                    colSort = 1
                    For index_row = 1 To RowsCount
                        dgvFromArrayView.Rows(index_row - 1).Cells(colVal).Value = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, index_row)
                        ' The key is computed from the same row 1 value, so ordering follows
                        ' Segnato's value rather than the raw Integer.
                        dgvFromArrayView.Rows(index_row - 1).Cells(colSort).Value = EvneZa.Segnato(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 1, index_row), .BytesSingolaVar, .Signed)
                    Next
                    '
                    'SORT
                    '
                    dgvFromArrayView.Sort(dgvFromArrayView.Columns(colSort), System.ComponentModel.ListSortDirection.Ascending)
                    '
                    'UPDATE XYZ_DAT_DISPLAYED
                    '
                    For index_row = 1 To RowsCount
                        index_col = 1
                        ' Val and CInt turn the cell back into the Integer stored earlier; only
                        ' differing cells are written, so a line already in order leaves
                        ' update_xyz False.
                        If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_col, index_row) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(colVal).Value)) Then
                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_col, index_row) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(colVal).Value))
                            If update_display And Not check_only Then
                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_col, index_row, index_descr, False)
                            End If
                            update_xyz = True
                        End If
                    Next

                Case Else

                    Select Case .tipondim
                        ' Each grid row is one array column: its breakpoint (row 0) and data (row
                        ' 1) in cells 0 and 1, keyed on the breakpoint, so data follows its
                        ' breakpoint. Example: breakpoints 30,10,20 with data 3,1,2 → 10,20,30 and
                        ' 1,2,3.
                        Case 1                      'UNA DIMENSIONE
                            CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                            If (bp1_end_address - bp1_start_address) > 0 Then

                                dgvFromArrayView.Rows.Clear()
                                dgvFromArrayView.Columns.Clear()

                                RowsCount = CInt((1 + bp1_end_address - bp1_start_address) / .BytesSingolaVar)
                                ColsCount = 1

                                'Crea Colonne
                                For index = 0 To ColsCount

                                    col_type = GetType(Integer)

                                    dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                    dgvFromArrayView.Columns(index).ValueType = col_type

                                Next

                                index = ColsCount + 1
                                'TIPO daFISSO
                                col_type = GetType(Decimal)

                                dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                dgvFromArrayView.Columns(index).ValueType = col_type

                                'ADD ROWS
                                dgvFromArrayView.Rows.Add(RowsCount)
                                '
                                'ADD FROM ARR
                                '
                                For index_row = 1 To RowsCount

                                    For index_col = 0 To ColsCount
                                        dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_col, index_row)
                                    Next

                                    ' Key from the row 0 breakpoint only; the data cell does not
                                    ' affect the order.
                                    dgvFromArrayView.Rows(index_row - 1).Cells(ColsCount + 1).Value = EvneZa.Segnato(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_row), .BytesSingolaVar, .Signed)

                                Next
                                '
                                'SORT
                                '
                                colSort = ColsCount + 1
                                dgvFromArrayView.Sort(dgvFromArrayView.Columns(colSort), System.ComponentModel.ListSortDirection.Ascending)
                                '
                                'UPDATE XYZ_DAT_DISPLAYED
                                '
                                For index_row = 1 To RowsCount
                                    ' Writes back both rows, breakpoint and data, wherever the
                                    ' sorted order differs.
                                    For index_col = 0 To ColsCount

                                        If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_col, index_row) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value)) Then
                                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_col, index_row) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value))
                                            If update_display And Not check_only Then
                                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_col, index_row, index_descr, False)
                                            End If
                                            update_xyz = True
                                        End If
                                    Next
                                Next
                            End If

                        ' First pass: grid row r holds array row r, cells 0..ColsCount being its
                        ' column-0 breakpoint and its data, keyed on the column-0 value, so whole
                        ' rows are reordered.
                        Case 2      'DUE DIMENSIONI
                            CalibrationGlobals.Calibrations(IdxDevice).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr), start_address, end_address, bp1_start_address, bp1_end_address, data_start_address, data_end_address, bp2_start_address, bp2_end_address)

                            'BP1 AND BP2 ------------------------------------------------------------------------------
                            If (bp1_end_address - bp1_start_address) > 0 Then

                                'SORT BY ROWS
                                '
                                'SETUP TABLE

                                dgvFromArrayView.Rows.Clear()
                                dgvFromArrayView.Columns.Clear()

                                ' RowsCount from the bp2 range and ColsCount from the bp1 range,
                                ' both in elements.
                                RowsCount = CInt((1 + bp2_end_address - bp2_start_address) / .BytesSingolaVar)
                                '
                                ColsCount = CInt((1 + bp1_end_address - bp1_start_address) / .BytesSingolaVar)

                                'Crea Colonne
                                For index = 0 To ColsCount

                                    col_type = GetType(Integer)

                                    dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                    dgvFromArrayView.Columns(index).ValueType = col_type

                                Next

                                index = ColsCount + 1
                                'TIPO daFISSO
                                col_type = GetType(Decimal)

                                dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                dgvFromArrayView.Columns(index).ValueType = col_type

                                'ADD ROWS
                                dgvFromArrayView.Rows.Add(RowsCount)
                                '
                                'ADD FROM ARR
                                '

                                For index_row = 1 To RowsCount

                                    For index_col = 0 To ColsCount
                                        dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col)
                                    Next

                                    ' Key from column 0, the row's breakpoint.
                                    dgvFromArrayView.Rows(index_row - 1).Cells(ColsCount + 1).Value = EvneZa.Segnato(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, 0), .BytesSingolaVar, .Signed)

                                Next
                                '
                                'SORT
                                '
                                colSort = ColsCount + 1
                                dgvFromArrayView.Sort(dgvFromArrayView.Columns(colSort), System.ComponentModel.ListSortDirection.Ascending)
                                '
                                'UPDATE XYZ_DAT_DISPLAYED
                                '
                                For index_row = 1 To RowsCount

                                    For index_col = 0 To ColsCount

                                        ' Rows 1..RowsCount are written back in every column
                                        ' 0..ColsCount, row 0 is not involved in this pass.
                                        If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value)) Then

                                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = CInt(Val(dgvFromArrayView.Rows(index_row - 1).Cells(index_col).Value))

                                            If update_display And Not check_only Then
                                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_row, index_col, index_descr, False)
                                            End If

                                            update_xyz = True

                                        End If

                                    Next

                                Next

                                'SORT BY COLS
                                '
                                'SETUP TABLE
                                '
                                dgvFromArrayView.Rows.Clear()
                                dgvFromArrayView.Columns.Clear()

                                ' Second pass, transposed: grid row c holds array column c from
                                ' row 0 to RowsCount, keyed on its row-0 breakpoint, so whole
                                ' columns are reordered after the rows are already in place.
                                RowsCount = CInt((1 + bp2_end_address - bp2_start_address) / .BytesSingolaVar)
                                '
                                ColsCount = CInt((1 + bp1_end_address - bp1_start_address) / .BytesSingolaVar)

                                'Crea Colonne
                                For index = 0 To RowsCount

                                    col_type = GetType(Integer)

                                    dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                    dgvFromArrayView.Columns(index).ValueType = col_type

                                Next

                                index = RowsCount + 1
                                'TIPO daFISSO
                                col_type = GetType(Decimal)

                                dgvFromArrayView.Columns.Add("C" & Trim(Str(index)), "C" & Trim(Str(index)))
                                dgvFromArrayView.Columns(index).ValueType = col_type

                                'ADD ROWS
                                dgvFromArrayView.Rows.Add(ColsCount)
                                '
                                'ADD FROM ARR
                                '

                                For index_col = 1 To ColsCount

                                    For index_row = 0 To RowsCount
                                        dgvFromArrayView.Rows(index_col - 1).Cells(index_row).Value = ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col)
                                    Next

                                    ' Key from row 0, the column's breakpoint.
                                    dgvFromArrayView.Rows(index_col - 1).Cells(RowsCount + 1).Value = EvneZa.Segnato(ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, 0, index_col), .BytesSingolaVar, .Signed)

                                Next
                                '
                                'SORT
                                '
                                colSort = RowsCount + 1
                                dgvFromArrayView.Sort(dgvFromArrayView.Columns(colSort), System.ComponentModel.ListSortDirection.Ascending)
                                '
                                'UPDATE XYZ_DAT_DISPLAYED
                                '
                                For index_row = 0 To RowsCount

                                    ' Columns 1..ColsCount are written back for every row
                                    ' 0..RowsCount; column 0, sorted in the first pass, is left as
                                    ' it is.
                                    For index_col = 1 To ColsCount

                                        If Not ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = CInt(Val(dgvFromArrayView.Rows(index_col - 1).Cells(index_row).Value)) Then

                                            ApplicationModule.ContentArray.Vettore_visualizzato(IdxDevice, index_row, index_col) = CInt(Val(dgvFromArrayView.Rows(index_col - 1).Cells(index_row).Value))

                                            If update_display And Not check_only Then
                                                Call CalibrationGridHelper.UpdateScaledValue(IdxDevice, index_row, index_col, index_descr, False)
                                            End If

                                            update_xyz = True

                                        End If

                                    Next

                                Next

                            End If

                    End Select

            End Select

        End With

        ' Disposes the grid; its rows and columns are rebuilt on every call.
        dgvFromArrayView.Dispose()

        Return update_xyz

    End Function

    ''' <summary>
    ''' Sets visibility and enabled state of BUTTON05, 06, 07, 26 and 40 on ToolStripVettore for the
    ''' current cell of the given object, and sets row 0 height and column 0 width of Grid_layout to
    ''' 0 in every branch that touches it. Buttons appear only for a cell on one axis while
    ''' IsEditingBPs is True, and BUTTON40 also follows CalibrationGlobals.IsReady.
    ''' </summary>
    Public Sub UpdateToolbarButtons(ByVal IdxDevice As Integer, ByVal index_descr As Integer)

        Dim curr_bp1_index As Integer = 0
        Dim curr_bp2_index As Integer = 0
        Dim exc_show_filter As Boolean

        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetCurrentCellBPsIndexes(curr_bp1_index, curr_bp2_index)
        exc_show_filter = False

        ' These are exactly the tipo codes RebuildSortedGrid skips or handles apart; for them, as
        ' in CalibrationModeFlags 1, BUTTON05-07 stay hidden.
        Select Case CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipo
            Case 60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                exc_show_filter = True
        End Select

        ' And binds tighter than Or, so this reads (both non-zero) Or (both zero): a data cell or
        ' the corner, where every button is hidden.
        If curr_bp2_index <> 0 And curr_bp1_index <> 0 Or curr_bp2_index = 0 And curr_bp1_index = 0 Then

            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
            CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), False)
            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), False)

        Else

            ' Mode 1 or a special type: BUTTON05-07 are hidden, only BUTTON26 and BUTTON40 can
            ' appear.
            If CalibrationGridHelper.CalibrationModeFlags = 1 Or exc_show_filter Then

                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)

                If CalibrationGridHelper.IsEditingBPs(IdxDevice) Then

                    ' Column-axis cell (row 0): BUTTON26 is shown for any dimension; a row-axis
                    ' cell shows it only for two-dimensional objects.
                    If (curr_bp1_index = 0) Then

                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), True)
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), CalibrationGlobals.IsReady)

                    Else

                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0

                        If CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipondim = 2 Then
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), True)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), CalibrationGlobals.IsReady)
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), False)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), False)
                        End If

                    End If

                End If

            Else

                If CalibrationGridHelper.IsEditingBPs(IdxDevice) Then

                    ' Row-axis cell. BUTTON05 and 06 are enabled only while row 1 is hidden, that
                    ' is while at least one line exists in front of the first visible row, the
                    ' slots InterpolateBreakpointValues can fill.
                    If (curr_bp2_index = 0) Then

                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), True)
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), True)

                        If Not CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp2IsVisible(1) Then
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), True)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), True)
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
                        End If

                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), True)
                        ' BUTTON07 is enabled only when row Bp2Count − 1 is visible;
                        ' UpdateBreakpointVisibility always marks the last row visible, so this
                        ' means at least two rows are shown.
                        If (CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count > 1) Then

                            If CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp2IsVisible(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp2Count - 1) Then
                                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), True)
                            Else
                                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
                            End If

                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)

                        End If

                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0

                        ' On a row-axis cell BUTTON26 and BUTTON40 are offered only for
                        ' two-dimensional objects.
                        If CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).tipondim = 2 Then
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), True)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), CalibrationGlobals.IsReady)
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), False)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), False)
                        End If


                    Else

                        ' Column-axis cell: same rules with column 1 for BUTTON05/06 and column
                        ' Bp1Count − 1 for BUTTON07; BUTTON26 is shown for any dimension.
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), True)
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), True)

                        If Not CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp1IsVisible(1) Then
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), True)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), True)
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
                        End If

                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), True)
                        If (CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count > 1) Then
                            If CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_Filter.GetBp1IsVisible(CalibrationGlobals.Calibrations(IdxDevice).OGGETTI_ARRAY(index_descr).Bp1Count - 1) Then
                                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), True)
                            Else
                                CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
                            End If
                        Else
                            CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
                        End If

                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), True)
                        CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), CalibrationGlobals.IsReady)

                    End If

                Else
                    ' mostra azzera o tutto
                    CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON05"), False)
                    ' Not editing breakpoints: every button is hidden and the layout row and
                    ' column collapsed, as for a data cell.
                    CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON06"), False)
                    CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON07"), False)
                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.RowStyles.Item(0).Height = 0
                    CalibrationGlobals.CalibrationMenus(IdxDevice).Grid_layout.ColumnStyles.Item(0).Width = 0
                    CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON26"), False)
                    CalibrationGlobals.CalibrationMenus(IdxDevice).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(IdxDevice).ToolStripVettore.Items("BUTTON40"), False)

                End If

            End If

        End If

    End Sub

End Module
End Namespace
