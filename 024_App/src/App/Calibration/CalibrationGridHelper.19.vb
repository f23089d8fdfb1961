' Re-validates the numbers typed into a calibration object's grid, and loads a device calibration
' table into an editor slot. UpdateGridValues parses each cell and clamps it to the range its data
' type can hold, narrowed by the row's edit limits. It converts the value to raw binary and back
' through the row's Scaling object, stores the raw value in the shared Vettore_visualizzato array,
' and rewrites the cell when the quantized value formats differently. It covers the data matrix,
' the breakpoint row and, for two-dimensional objects, breakpoint column 0. LoadCalibrationTable2
' reads a DataSet through the slot's device XML object, checks its version and passes it to
' LoadDeviceCalibrationData; database-sourced tables then also get their inputs locked and
' checksum labels shown. Both work on state in CalibrationGlobals indexed by num_oggetto.
Imports AppState
Imports CalneZa

Namespace App.Calibration
Partial Module CalibrationGridHelper


    ''' <summary>
    ''' Works in up to three passes over the grid of slot num_oggetto: matrix cells, breakpoint row,
    ''' breakpoint column. Each pass follows the same pipeline: get the riga descriptor, compute the
    ''' allowed range, then parse, clamp, store raw, re-convert and redisplay each cell. Cells the
    ''' user left in range still get quantized, so afterwards the grid shows exactly what the raw
    ''' array will hold.
    ''' </summary>
    Public Sub UpdateGridValues(ByVal num_oggetto As Integer)

        Dim QL As Integer
        Dim ind_oggetto As Integer
        Dim old_min As Double
        Dim old_max As Double
        Dim max As Double
        Dim min As Double
        ' ritorno receives raw values when a single variable is wider than one byte; ritouteraw
        ' receives them when BytesSingolaVar is 1.
        Dim ritorno As ULong
        Dim ritouteraw As Byte
        Dim s As String
        Dim riga As Integer
        Dim gColMax As Integer
        Dim g_col As Integer
        Dim iriga As Integer
        Dim valore As Double

        ind_oggetto = CalibrationGlobals.Calibrations(num_oggetto).indice_oggetto
        ' An index of 0 means no object is selected in this slot, so the grid is left untouched.
        If ind_oggetto = 0 Then Exit Sub

        ' Only one- and two-dimensional objects (tipondim 1 or 2) have cells handled here; any
        ' other value leaves without changing anything.
        Select Case CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).tipondim

            Case 1

            Case 2

            Case Else
                Exit Sub
        End Select

        'RIEMPIE IL GRID CON LA MATRICE
        'SULLE RIGHE '***********************************************************
        If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).AsseCondiviso = False Then

            ' The matrix is processed only when the axis is not shared. GetDataTypeCode with (1,
            ' 1) chooses which riga entry supplies the Scaling, Format and MinEdit/MaxEdit used
            ' for the matrix cells.
            riga = GetDataTypeCode(num_oggetto, ind_oggetto, 1, 1)
            ' Records this object as the one last modified; each section sets it again before it
            ' writes raw values.
            CalibrationGlobals.Calibrations(num_oggetto).MEMO_indice_oggetto_modificato = ind_oggetto

            min = System.Double.MaxValue
            max = -System.Double.MaxValue

            ' Fills old_min and old_max with the engineering values at the two ends of the raw
            ' range, derived from byte width, QBit, sign and float flag. Their order depends on
            ' the scaling, so they are sorted below.
            MinMaxIngCalcolato(CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).lunghezza_in_bytes.QBit, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).FloatValue, old_min, old_max, 0, 0)

            ' For example, old_min = 100 and old_max = -50 give min = -50 and max = 100.
            If old_min < old_max Then
                min = old_min
                max = old_max
            Else
                min = old_max
                max = old_min
            End If

            ' Edit limits narrow the range only when MinEdit is strictly below MaxEdit; equal
            ' limits (such as both 0) or inverted ones leave the type range in force. With the
            ' range -50..100 and MinEdit = 0, MaxEdit = 80, the result is 0..80.
            If Not (CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit) And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then

                If min < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit Then min = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit
                If max > CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then max = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit
            End If

            ' Matrix cells start at row 1 and column 1; row 0 and column 0 hold the axes and are
            ' handled in the later sections.
            For iriga = 1 To CalibrationGlobals.Calibrations(num_oggetto).GridTotRows
                For g_col = 1 To CalibrationGlobals.Calibrations(num_oggetto).GridTotCols
                    ' The cell text is parsed as typed, so anything the user entered is reduced to
                    ' a number before range checks.
                    valore = ParseNumericValue(CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(iriga, g_col))
                    ' In this section a clamped value is written back to the cell at once; in the
                    ' axis sections the clamped value reaches the cell only through the format
                    ' comparison further down.
                    If valore > max Then
                        valore = max
                        SetCellDisplayValue(num_oggetto, iriga, g_col, valore, ind_oggetto, riga)
                    End If
                    If valore < min Then
                        valore = min
                        SetCellDisplayValue(num_oggetto, iriga, g_col, valore, ind_oggetto, riga)
                    End If
                    ' The same Ingtobin_X result is kept in a Byte for one-byte variables and in a
                    ' ULong otherwise. Both branches then store it and convert it back in the same
                    ' way.
                    If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar = 1 Then
                        ' Engineering to raw conversion of the clamped value; the last argument is
                        ' passed as False in every call in this method.
                        ritouteraw = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar,
                            CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                        ' The raw array uses the same row and column indexes as the grid, so grid
                        ' cell (iriga, g_col) maps to Vettore_visualizzato(num_oggetto, iriga,
                        ' g_col).
                        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, iriga, g_col) = ritouteraw
                        ' Converting the raw value back yields the value the raw encoding can
                        ' actually represent, which can differ from the typed number by the
                        ' scaling resolution. That quantized value is what gets displayed.
                        valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritouteraw, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar,
                            CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                    Else
                        ritorno = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore,
                            CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, iriga, g_col) = ritorno
                        valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritorno,
                            CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                    End If

                    ' The cell is rewritten only when its trimmed text differs from the formatted
                    ' quantized value, so cells already showing the exact value are not touched.
                    If FORMATTA_VALORE(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Format) <> Trim$(CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(iriga, g_col)) Then
                        Call SetCellDisplayValue(num_oggetto, iriga, g_col, valore, ind_oggetto, riga)
                    End If

                    ' The tooltip is refreshed for every matrix cell, whether or not its text
                    ' changed.
                    Call UpdateCellToolTip(num_oggetto, iriga, g_col, riga)
                Next g_col
            Next iriga

        End If
        'END RIEMPIE IL GRID CON LA MATRICE
        'SULLE RIGHE '***********************************************************


        'RIEMPIE IL GRID CON LA MATRICE
        'SULLE COLONNE '***********************************************************
        If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Equispaziato = False And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).ArrayConAssiCondivisi = False And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BpVirtuali = False Then

            ' QL picks the grid row holding the breakpoints: row 0 normally, row 1 when
            ' AsseCondiviso is set. The same value is also passed to GetDataTypeCode to choose the
            ' descriptor.
            QL = 0
            If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).AsseCondiviso = True Then QL = 1 ' asse x condiviso a sx
            Select Case CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).tipondim

                Case 1


                    ' For one-dimensional objects the breakpoint row is row QL, validated against
                    ' the riga entry chosen by (QL, 1).
                    riga = GetDataTypeCode(num_oggetto, ind_oggetto, QL, 1)
                    CalibrationGlobals.Calibrations(num_oggetto).MEMO_indice_oggetto_modificato = ind_oggetto

                    min = System.Double.MaxValue
                    max = -System.Double.MaxValue

                    MinMaxIngCalcolato(CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).lunghezza_in_bytes.QBit, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).FloatValue, old_min, old_max, 0, 0)

                    If old_min < old_max Then
                        min = old_min
                        max = old_max
                    Else
                        min = old_max
                        max = old_min
                    End If

                    If Not (CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit) And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then

                        If min < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit Then min = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit
                        If max > CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then max = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit
                    End If

                    ' Axis values occupy columns 1 to GridTotCols of row QL; column 0 is not part
                    ' of this pass.
                    gColMax = CalibrationGlobals.Calibrations(num_oggetto).GridTotCols
                    For g_col = 1 To gColMax

                        ' The text is read once into s for the "MAX" test and parsing; the
                        ' comparison below reads the cell again.
                        s = CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(QL, g_col)

                        ' Cells whose text contains "MAX" anywhere are skipped completely: no
                        ' clamping, no raw value stored, no tooltip update.
                        If InStr(s, "MAX") = 0 Then
                            valore = ParseNumericValue(s)
                            ' Out-of-range values are clamped silently here. The cell is rewritten
                            ' only if the formatted clamped value then differs from its text.
                            If valore > max Then valore = max
                            If valore < min Then valore = min

                            If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar = 1 Then

                                ritouteraw = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                                ' The raw breakpoint is stored at row QL, matching the grid row it
                                ' was read from.
                                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, QL, g_col) = ritouteraw

                                valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritouteraw, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                            Else
                                ritorno = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, QL, g_col) = ritorno
                                valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritorno, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                            End If

                            ' As in the matrix pass, the cell is rewritten only when the formatted
                            ' quantized value differs from its trimmed text.
                            If FORMATTA_VALORE(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Format) <> Trim$(CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(QL, g_col)) Then
                                Call SetCellDisplayValue(num_oggetto, QL, g_col, valore, ind_oggetto, riga)
                            End If

                            Call UpdateCellToolTip(num_oggetto, QL, g_col, riga)
                        End If
                    Next g_col

                ' Since only tipondim 1 and 2 get past the first Select, this branch handles
                ' two-dimensional objects; their breakpoint row is always row 0, whatever QL is.
                Case Else

                    ' The descriptor for the row-0 axis of a two-dimensional object is chosen with
                    ' (0, 1).
                    riga = GetDataTypeCode(num_oggetto, ind_oggetto, 0, 1)
                    CalibrationGlobals.Calibrations(num_oggetto).MEMO_indice_oggetto_modificato = ind_oggetto

                    min = System.Double.MaxValue
                    max = -System.Double.MaxValue

                    MinMaxIngCalcolato(CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).lunghezza_in_bytes.QBit, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).FloatValue, old_min, old_max, 0, 0)

                    If old_min < old_max Then
                        min = old_min
                        max = old_max
                    Else
                        min = old_max
                        max = old_min
                    End If

                    If Not (CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit) And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then

                        If min < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit Then min = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit
                        If max > CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then max = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit
                    End If

                    gColMax = CalibrationGlobals.Calibrations(num_oggetto).GridTotCols
                    For g_col = 1 To gColMax

                        ' Reads row 0 directly; QL plays no part for two-dimensional objects.
                        s = CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(0, g_col)

                        If InStr(s, "MAX") = 0 Then
                            valore = ParseNumericValue(s)
                            If valore > max Then valore = max
                            If valore < min Then valore = min

                            If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar = 1 Then

                                ritouteraw = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                                ' The raw value lands in row 0 of the raw array, mirroring the
                                ' grid position.
                                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, 0, g_col) = ritouteraw

                                valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritouteraw, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                            Else
                                ritorno = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, 0, g_col) = ritorno
                                valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritorno, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                            End If

                            If FORMATTA_VALORE(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Format) <> Trim$(CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(0, g_col)) Then
                                ' Row 0 cells are redrawn only when their text no longer matches
                                ' the quantized value.
                                Call SetCellDisplayValue(num_oggetto, 0, g_col, valore, ind_oggetto, riga)
                            End If

                            Call UpdateCellToolTip(num_oggetto, 0, g_col, riga)
                        End If
                    Next g_col

            End Select
            'END RIEMPIE IL GRID CON LA MATRICE
            'SULLE COLONNE '***********************************************************


            'RIEMPIE IL GRID CON L'ASSE y PER IL 2D
            'SULLE COLONNE '***********************************************************
            If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).tipondim = 2 Then

                ' The column-0 axis pass sits inside the same condition as the row pass, so it
                ' runs only when the object is not Equispaziato, ArrayConAssiCondivisi or
                ' BpVirtuali. Its descriptor is chosen with (1, 0).
                riga = GetDataTypeCode(num_oggetto, ind_oggetto, 1, 0)
                CalibrationGlobals.Calibrations(num_oggetto).MEMO_indice_oggetto_modificato = ind_oggetto

                min = System.Double.MaxValue
                max = -System.Double.MaxValue

                ' The range for column-0 values is computed from this descriptor's own Scaling, so
                ' it can differ from the row axis and matrix ranges.
                MinMaxIngCalcolato(CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).lunghezza_in_bytes.QBit, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).FloatValue, old_min, old_max, 0, 0)

                If old_min < old_max Then
                    min = old_min
                    max = old_max
                Else
                    min = old_max
                    max = old_min
                End If


                ' The same narrowing rule as above: it applies only when MinEdit is below MaxEdit.
                If Not (CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit) And CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then

                    If min < CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit Then min = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MinEdit
                    If max > CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit Then max = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).MaxEdit
                End If

                ' gColMax holds the row count here, because this pass walks down column 0 over
                ' rows 1 to GridTotRows.
                gColMax = CalibrationGlobals.Calibrations(num_oggetto).GridTotRows
                For iriga = 1 To gColMax

                    ' Column 0 is read for each row; cell (0, 0) is not visited by any pass.
                    s = CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(iriga, 0)
                    If InStr(s, "MAX") = 0 Then
                        valore = ParseNumericValue(s)

                        If valore > max Then valore = max
                        If valore < min Then valore = min

                        If CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar = 1 Then
                            ritouteraw = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                            ' The raw value is stored at column 0 of the raw array, matching the
                            ' grid cell.
                            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, iriga, 0) = ritouteraw
                            valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritouteraw, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                        Else
                            ritorno = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Ingtobin_X(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed, False)
                            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(num_oggetto, iriga, 0) = ritorno
                            valore = CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Scaling.Bintoing_X(ritorno, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).BytesSingolaVar, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).Signed)
                        End If

                        If FORMATTA_VALORE(valore, CalibrationGlobals.Calibrations(num_oggetto).OGGETTI_ARRAY(ind_oggetto).riga(riga).Format) <> Trim$(CalibrationGlobals.CalibrationMenus(num_oggetto).Grid_Filter.GetCelltext(iriga, 0)) Then
                            ' The cell is redrawn only when the formatted quantized value differs
                            ' from its trimmed text.
                            Call SetCellDisplayValue(num_oggetto, iriga, 0, valore, ind_oggetto, riga)
                        End If
                        ' Tooltips update only for column-0 cells that passed the "MAX" test.
                        Call UpdateCellToolTip(num_oggetto, iriga, 0, riga)

                    End If


                Next iriga

            End If
            'END RIEMPIE IL GRID CON l'ASSE y PER IL 2D
            'SULLE COLONNE '***********************************************************

        End If

    End Sub


    ''' <summary>
    ''' Loads the calibration table for slot num_oggetto, choosing the source by
    ''' BasicCalibrationInfo.TabelType. idxOggetto has a default of 0, so callers may omit it.
    ''' </summary>
    Public Sub LoadCalibrationTable2(ByVal num_oggetto As Integer, Optional ByVal idxOggetto As Integer = 0)
        ' Only TabelType 0 and 1 are handled; any other value returns without reading anything.
        Select Case (CalibrationGlobals.Calibrations(num_oggetto).BasicCalibrationInfo.TabelType)


            Case 0 ' viene estratta dal file XML e va calibrata da 0
                Dim path_tabella As String
                Dim name_tabella As String
                Dim ext_tabella As String
                path_tabella = ""     'percorso della tabella completo di estensione
                name_tabella = ""     'nome della tabella senza path
                ext_tabella = ""  ' estensione della tabella

                ' Splits the slot's file_tabella into folder, bare name and extension, which come
                ' back through the three variables initialised above.
                Call FileModule.dividi_nome_file(CalibrationGlobals.Calibrations(num_oggetto).file_tabella, path_tabella, name_tabella, ext_tabella)

                Dim tabella_letta As New DataSet
                Dim fileletto As Boolean
                Dim ScrivinelloStorico As Boolean

                'APRE IL FILE XML O DA DATABASE DELLA TABELLA CHE DEVE ESSERE UPDATATA

                Dim ritornoDB As Boolean
                Dim ritornoletturacalib As Boolean
                Dim ritornofreezecalib As Boolean
                Dim startbyte As Byte
                Dim lunghezza As Byte
                'LETTURA FILE XML O DA DATABASE DELLA TABELLA
                With CalibrationGlobals.Calibrations(num_oggetto)
                    ' Reads the table into tabella_letta through the slot's device XML object,
                    ' using the main window, remote device management, the current device and the
                    ' selected device's full path. Not IsDirty is passed as a flag. The status
                    ' outputs are discarded; only a True return lets the rest of this branch run.
                    If .CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow,
                                                                        CalibrationEditor.ApplicationModule.RemoteDeviceManagement,
                                                                        CalibrationEditor.ApplicationModule.CurrentAlterDevice,
                                                                        tabella_letta,
                                                                        .Device_selezionato_fullPathDeviceName,
                                                                        fileletto,
                                                                        0,
                                                                        ritornoDB,
                                                                        ritornoletturacalib,
                                                                        startbyte,
                                                                        lunghezza,
                                                                        Not CalibrationEditor.ApplicationModule.IsDirty,
                                                                        ritornofreezecalib,
                                                                        ScrivinelloStorico,
                                                                        False) = True Then

                        ' The DataSet is loaded only if its version passes IsVersionCompatible;
                        ' otherwise nothing further happens for this slot.
                        If CalibrationFiles.CalibrationLoader.IsVersionCompatible(tabella_letta, False) Then

                            ' LoadDeviceCalibrationData is expected to set CalibrazioneCaricata,
                            ' which the next check reads.
                            Call LoadDeviceCalibrationData(num_oggetto, tabella_letta)

                            If .CalibrazioneCaricata = True Then

                                ' Panel visibility changes only when the load succeeded and the
                                ' vector flag is set for this slot.
                                If IsVectorFlagSet(num_oggetto) Then

                                    CalibrationEditor2.CalibrationFormHelper.ApplyPanelVisibility(num_oggetto)
                                End If
                            End If
                        End If

                    End If
                End With
                ' The DataSet is disposed whether or not the read or load succeeded.
                tabella_letta.Dispose()

            Case 1 ' cal x 0 arriva da db

                ' In this branch the table name comes from NomeInCalibrazione rather than from a
                ' file path.
                Dim name_tabella As String = "" ' nome della tabella senza path
                Dim tabella_letta As New DataSet

                'APRE IL FILE XML O DA DATABASE DELLA TABELLA CHE DEVE ESSERE UPDATATA

                name_tabella = CalibrationGlobals.Calibrations(num_oggetto).NomeInCalibrazione

                'LETTURA FILE XML O DA DATABASE DELLA TABELLA
                Dim fileletto As Boolean
                Dim ritornoCalibrazione As Boolean
                Dim ritornoDB As Boolean
                Dim startbyte As Byte
                Dim lunghezza As Byte
                Dim ritornofreezecalib As Boolean
                Dim ScrivinelloStorico As Boolean

                With CalibrationGlobals.Calibrations(num_oggetto)

                    ' Same read call as the TabelType 0 branch; here the calibration status output
                    ' goes into ritornoCalibrazione.
                    If .CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow,
                                                                        CalibrationEditor.ApplicationModule.RemoteDeviceManagement,
                                                                        CalibrationEditor.ApplicationModule.CurrentAlterDevice,
                                                                        tabella_letta,
                                                                        .Device_selezionato_fullPathDeviceName,
                                                                        fileletto,
                                                                        0,
                                                                        ritornoDB,
                                                                        ritornoCalibrazione,
                                                                        startbyte,
                                                                        lunghezza,
                                                                        Not CalibrationEditor.ApplicationModule.IsDirty,
                                                                        ritornofreezecalib,
                                                                        ScrivinelloStorico,
                                                                        False) = True Then

                        If CalibrationFiles.CalibrationLoader.IsVersionCompatible(tabella_letta, False) Then

                            ' After a successful load, the steps below fill the menu, lock inputs
                            ' and show checksums in that order, all gated on CalibrazioneCaricata.
                            Call LoadDeviceCalibrationData(num_oggetto, tabella_letta)

                            If CalibrationGlobals.Calibrations(num_oggetto).CalibrazioneCaricata Then

                                ' Opens the loaded DataSet into this slot's menu; the final True
                                ' is a mode flag for OpenCalibrationFromDatabase.
                                Call CalibrationFiles.CalibrationLoader.OpenCalibrationFromDatabase(tabella_letta, num_oggetto, CalibrationGlobals.CalibrationMenus(num_oggetto), True)
                                ' Makes Closemenu2 of the slot's menu visible once a database
                                ' calibration is open.
                                CalibrationGlobals.CalibrationMenus(num_oggetto).Closemenu2.Visible = True

                                ' Switches the slot's inputs to read-only after the calibration
                                ' has been opened.
                                Call CalibrationFiles.CalibrationLoader.SetInputsReadOnly(num_oggetto)


                                ' A fresh descriptor and two indexes are handed to
                                ' LoadAndVerifyChecksum, which is expected to fill them for
                                ' ShowChecksumLabels.
                                Dim tabella As New CalneZa.OggettoDescrittoreClass
                                Dim ind_tabella As Integer
                                Dim ind_oggettointabella As Integer

                                ' The False argument is a mode flag for the checksum step.
                                Call LoadAndVerifyChecksum(num_oggetto, tabella, ind_tabella, ind_oggettointabella, False)

                                ' Shows the checksum labels using the descriptor and indexes from
                                ' the previous call, so the two calls must stay in this order.
                                Call ShowChecksumLabels(num_oggetto, tabella, ind_tabella, ind_oggettointabella)

                            End If
                        End If
                    End If

                End With

                ' The DataSet is disposed after the With block, regardless of outcome.
                tabella_letta.Dispose()
                ' Unlike the TabelType 0 branch, panel visibility here depends only on the vector
                ' flag. It runs even when the read, version check or load did not succeed.
                If IsVectorFlagSet(num_oggetto) Then

                    Call CalibrationEditor2.CalibrationFormHelper.ApplyPanelVisibility(num_oggetto)


                End If

        End Select

    End Sub
End Module
End Namespace
