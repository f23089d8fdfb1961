' Decides whether one descriptor in OGGETTI_ARRAY of calibration Index can be compared with
' descriptor K1 of calibration CompareIndex. The checks run in order: the comparison setting, then
' layout attributes, then a set of type codes accepted outright, then equal scaling on rows 1 to
' 4. Only when scaling differs does it read each stored raw value of the source object, convert it
' with the source row's scaling and require it to lie within that row's MinEdit..MaxEdit on the
' compare descriptor. The first value out of range returns False; reaching the end returns True.
#Region "Imports"

Imports CalneZa
Imports DorroLio
Imports DevComponents.DotNetBar
Imports RemoteDeviceManagementInterface
Imports AppState.CalibrationGlobals
Imports AppState2
Imports App.Calibration

#End Region  ' Imports

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

    ''' <summary>
    ''' verifica se l'oggetto della tabella è compatibile con l'oggetto della tabella confronto
    ''' </summary>
    ''' <param name="Index">Indice tabella selezionata</param>
    ''' <param name="CompareIndex">Indice tabella confronto</param>
    ''' <param name="AxeX">Indice oggetto descrittore tabella</param>
    ''' <param name="K1">Indice oggetto descrittore tabella confronto</param>
    ''' <returns>Booleano</returns>
    ''' <remarks>verifica se è possibile compattare assi comuni con la 
    ''' tabella confronto</remarks>
    Public Function AreObjectsCompatible(ByVal Index As Integer, ByVal CompareIndex As Integer, ByVal AxeX As Integer, ByVal K1 As Integer) As Boolean

        '----------------------------------------------------------------------
        ' se la confronto è disabilitata , esce con false 
        '----------------------------------------------------------------------
        If (Calibrations(Index).finestra_confronto <= -1) Or (Calibrations(Index).memberCompareMode = 0) Then Return False

        '----------------------------------------------------------------------
        ' esce comunque se :
        ' 1) lunghezza in bytes o in bit diversa
        ' 2) tipo in dim diverso
        ' 3) tipo base-punto diverso 
        ' 4) equispaziatura diversa 
        ' 5) signed diverso 
        ' 6) 3D type diverso
        ' 7) bytes singola variabile diversi
        '----------------------------------------------------------------------
        If (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).lunghezza_in_bytes.QByte = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).lunghezza_in_bytes.QByte)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).lunghezza_in_bytes.QBit = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).lunghezza_in_bytes.QBit)) Then Return False

        ' Every attribute below must match exactly between source descriptor AxeX and compare
        ' descriptor K1. VB's Or does not short-circuit, so all six comparisons are evaluated even
        ' when the first already differs. The type code itself (tipo) is not compared here.
        If (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).tipondim = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).tipondim)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).tipoBP = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).tipoBP)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).Equispaziato = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Equispaziato)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).Signed = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Signed)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).ThreeD_type = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).ThreeD_type)) Or _
           (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).BytesSingolaVar = Calibrations(CompareIndex).OGGETTI_ARRAY(K1).BytesSingolaVar)) Then

            ' Any mismatch in layout ends the check, and no calibration data is read.
            Return False

        End If

        ' This check runs after the layout checks and before the scaling check. The listed codes
        ' are accepted without reading any value.
        Select Case Calibrations(Index).OGGETTI_ARRAY(AxeX).tipo
            ' Ranges such as 12 To 20 include both ends, so codes 12 and 20 both return True here.
            Case 6, 10, 12 To 20, 22 To 30, 50 To 52
                ' For these codes the source values are never range-checked against the compare
                ' descriptor, even if the two scalings differ.
                Return True
        End Select

        '----------------------------------------------------------------------
        ' se gli "ingegneristici" (scaling) sono uguali non serve altro,
        ' altrimenti verifica che i valori rientrino nei limiti della 
        ' tabella confronto
        '----------------------------------------------------------------------
        Dim localeq As Boolean = True
        ' Only rows 1 to 4 of riga are compared. The loop stops at the first row whose Scaling
        ' differs, leaving localeq False.
        For KKK As Integer = 1 To 4
            ' IsEqual is called on the source row's Scaling and given the compare row's Scaling.
            ' How two scalings count as equal is left to that method.
            If (Not (Calibrations(Index).OGGETTI_ARRAY(AxeX).riga(KKK).Scaling.IsEqual(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(KKK).Scaling))) Then
                localeq = False
                Exit For
            End If
        Next
        ' With all four scalings equal, the per-value range checks below are skipped entirely.
        If localeq Then Return True

        ' The layout is chosen only from the source descriptor's tipo. The compare descriptor's
        ' rows are then read by the same row numbers: row 2 for body values, rows 3 and 4 for
        ' breakpoint lists, and row 1 for the leading value of 3D objects.
        Select Case Calibrations(Index).OGGETTI_ARRAY(AxeX).tipo

            '------------------------------------------------------------------
            ' variabile singola (qualsiasi formato)
            '------------------------------------------------------------------
            Case 9
                ' Only the low byte of the buffer ends up in this value for this case.
                Dim bintoingVal As UInteger
                ' New Byte(3) {} creates four elements, indices 0 to 3, which is the width the
                ' read call is given.
                Dim byteValToRead As Byte() = New Byte(3) {}
                Dim bintoing As Double
                Dim calValid As Boolean = True
                ' The buffer is handed to Leggi_1_valore_per_oggetto together with the online
                ' flag, the device name and the selected table's absolute start address. What is
                ' checked afterwards is the content of that buffer once the call returns.
                Call Calibrations(Index).Leggi_1_valore_per_oggetto(CalibrationEditorModule.IsOnline, Index, _
                                                Calibrations(Index).OGGETTI_ARRAY(AxeX), _
                                                byteValToRead, _
                                                Calibrations(Index).BasicCalibrationInfo.Devicename, _
                                                Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                                calValid)
                ' Only byte 0 is used. A buffer of {52, 1, 0, 0} gives 52, not 308.
                bintoingVal = byteValToRead(0)

                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    ' This case converts with bintoing_edit_bit, using the bit length QBit and the
                    ' sign flag, rather than the byte-based conversion used by case 1.
                    bintoing = .riga(2).Scaling.bintoing_edit_bit(bintoingVal, .lunghezza_in_bytes.QBit, .Signed)
                    ' Both comparisons are strict, so the range is inclusive. A value exactly
                    ' equal to MinEdit or MaxEdit passes.
                    If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                        bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                End With

            '------------------------------------------------------------------
            ' parametro variabile singola (segnato - senza segno 1-4 byte)
            '------------------------------------------------------------------
            Case 1
                ' This case assembles the raw value from all four buffer bytes instead of byte 0
                ' alone.
                Dim bintoingVal As UInteger
                Dim byteValToRead As Byte() = New Byte(3) {}
                Dim bintoing As Double
                Dim calValid As Boolean = True

                ' Same read as case 9: the buffer passed in is what gets decoded below.
                Call Calibrations(Index).Leggi_1_valore_per_oggetto(CalibrationEditorModule.IsOnline, Index, _
                                                Calibrations(Index).OGGETTI_ARRAY(AxeX), _
                                                byteValToRead, _
                                                Calibrations(Index).BasicCalibrationInfo.Devicename, _
                                                Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                                calValid)
                ' BitConverter.ToUInt32 uses the machine's byte order. On a little-endian machine,
                ' {1, 2, 0, 0} gives 1 + 2×256 = 513.
                bintoingVal = BitConverter.ToUInt32(byteValToRead, 0)

                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    ' Variables of two or more bytes pass the full 32-bit raw value to Bintoing_X
                    ' together with their byte count.
                    If (.BytesSingolaVar >= 2) Then
                        bintoing = .riga(2).Scaling.Bintoing_X(bintoingVal, .BytesSingolaVar, .Signed)
                    Else
                        ' In Visual Basic, CType to Byte keeps values from 0 to 255. With default
                        ' overflow checking, a larger value such as 513 raises OverflowException
                        ' instead of truncating.
                        Dim b As Byte = CType(bintoingVal, Byte)
                        bintoing = .riga(2).Scaling.Bintoing_X(b, .BytesSingolaVar, .Signed)
                    End If

                    ' The range test uses row 2 of K1, the same row whose Scaling was used for the
                    ' conversion.
                    If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                        bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                End With

            '------------------------------------------------------------------
            ' curva con asse x
            '------------------------------------------------------------------
            Case 2
                ' Offset, in elements, from byte_inizio to the first body value. It equals
                ' Bp1Count when breakpoints are stored ahead of the body and stays 0 when they are
                ' computed.
                Dim xaxeD As Integer = 0
                ' Declared as Byte, so each breakpoint and body element in this case is read as
                ' one byte of Tabella_array_0based.
                Dim byteValToRead As Byte
                Dim bintoing As Double

                With Calibrations(Index).OGGETTI_ARRAY(AxeX)

                    ' Mode 0 reads stored breakpoints. Modes 1 to 3 generate evenly spaced
                    ' breakpoints from row 3's scaling instead of reading them. Any other mode
                    ' checks no breakpoints and leaves xaxeD at 0.
                    Select Case .RangeCorrectionModeForEquiSpacedBP
                        Case 0
                            ' With Bp1Count 0 the loop runs zero times (0 To -1), so no breakpoint
                            ' is checked.
                            For xaxeL As Integer = 0 To .Bp1Count - 1
                                ' Breakpoints are consecutive single bytes starting at
                                ' byte_inizio.QByte.
                                byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL)
                                ' Breakpoints are converted with row 3 and checked against row 3
                                ' of K1.
                                bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(3), .BytesSingolaVar, .Signed))
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                            Next
                            ' The body follows the breakpoints. With byte_inizio.QByte 20 and
                            ' Bp1Count 8, breakpoints occupy 20–27 and the body starts at 28.
                            xaxeD = .Bp1Count

                        Case 1
                            Dim val0 As Double = .riga(3).Scaling.Bintoing_X(2, .BytesSingolaVar, .Signed) - .riga(3).Scaling.Bintoing_X(1, .BytesSingolaVar, .Signed)
                            ' Upper clamp: the row 3 value of raw 255 in the descriptor's own
                            ' width and sign. Generated breakpoints above it are cut down to it
                            ' before the range test.
                            Dim max As Double = .riga(3).Scaling.Bintoing_X(255, .BytesSingolaVar, .Signed)
                            ' Span between raw 0 and raw 255, converted as one unsigned byte. The
                            ' generated breakpoints are spread over this span.
                            Dim minbyte As Double = .riga(3).Scaling.Bintoing_X(255, 1, False) - .riga(3).Scaling.Bintoing_X(0, 1, False)
                            ' Mode 1 divides the span into Bp1Count equal steps. Bp1Count 0 gives
                            ' an infinite or NaN step in Double arithmetic without an exception,
                            ' and the loop then does not run.
                            Dim qq11_slope As Double = minbyte / .Bp1Count
                            ' Mode 1 starts one step above the base. If the raw 0 and raw 255
                            ' conversions give 0 and 100 and Bp1Count is 4, the step is 25 and the
                            ' values checked are 25, 50, 75 and 100.
                            bintoing = .riga(3).Scaling.Bintoing_X(0, 1, False) + qq11_slope

                            For io As Integer = 0 To .Bp1Count - 1
                                ' The clamp is applied before the range test, so a generated value
                                ' above max is tested as max.
                                If bintoing > max Then
                                    bintoing = max
                                End If
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                                ' The step is added after the test, so the last increment is never
                                ' tested.
                                bintoing = bintoing + qq11_slope
                            Next
                            ' Generated breakpoints occupy no bytes, so the body starts at
                            ' byte_inizio.QByte.
                            xaxeD = 0

                        Case 2
                            Dim val0 As Double = .riga(3).Scaling.Bintoing_X(2, .BytesSingolaVar, .Signed) - .riga(3).Scaling.Bintoing_X(1, .BytesSingolaVar, .Signed)
                            Dim max As Double = .riga(3).Scaling.Bintoing_X(255, .BytesSingolaVar, .Signed)
                            Dim minbyte As Double = .riga(3).Scaling.Bintoing_X(255, 1, False) - .riga(3).Scaling.Bintoing_X(0, 1, False)
                            ' Mode 2 uses the same step as mode 1 but starts at the base value
                            ' itself.
                            Dim qq11_slope As Double = minbyte / .Bp1Count
                            ' With base 0, span 100 and Bp1Count 4, mode 2 checks 0, 25, 50 and
                            ' 75. The top of the span is never reached.
                            bintoing = .riga(3).Scaling.Bintoing_X(0, 1, False)
                            For io As Integer = 0 To .Bp1Count - 1
                                If bintoing > max Then
                                    bintoing = max
                                End If
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then
                                    Return False
                                End If
                                bintoing = bintoing + qq11_slope
                            Next io
                            ' As in mode 1, no bytes are consumed by generated breakpoints.
                            xaxeD = 0

                        Case 3
                            Dim val0 As Double = (.riga(3).Scaling.Bintoing_X(2, .BytesSingolaVar, .Signed) - .riga(3).Scaling.Bintoing_X(1, .BytesSingolaVar, .Signed))
                            Dim max As Double = .riga(3).Scaling.Bintoing_X(255, .BytesSingolaVar, .Signed)
                            Dim minbyte As Double = .riga(3).Scaling.Bintoing_X(255, 1, False) - .riga(3).Scaling.Bintoing_X(0, 1, False)
                            ' Mode 3 divides by Bp1Count − 1, so both ends of the span are
                            ' checked. With base 0, span 100 and Bp1Count 5, the values are 0, 25,
                            ' 50, 75 and 100. With Bp1Count 1 the Double division gives infinity,
                            ' but only the base value is tested because the step is added after
                            ' the test.
                            Dim qq11_slope As Double = minbyte / (.Bp1Count - 1)
                            bintoing = .riga(3).Scaling.Bintoing_X(0, 1, False)
                            For io As Integer = 0 To .Bp1Count - 1
                                If bintoing > max Then
                                    bintoing = max
                                End If
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then
                                    Return False
                                End If
                                bintoing = bintoing + qq11_slope
                            Next io
                            ' Mode 3 also reads no bytes for breakpoints.
                            xaxeD = 0
                    End Select

                    ' The body is Bp1Count single bytes starting xaxeD elements after
                    ' byte_inizio.QByte. Each is converted with row 2 and tested against row 2 of
                    ' K1.
                    For j As Integer = 0 To .Bp1Count - 1
                        ' Example: byte_inizio.QByte 20 with stored breakpoints (xaxeD 8) reads
                        ' body bytes 28 onward. With generated breakpoints (xaxeD 0) it reads from
                        ' 20.
                        byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + j + xaxeD)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next

                End With

            ' Type 72 has only a one-byte-per-element body of Bp1Count values. No breakpoints are
            ' read, and xaxeD stays 0 throughout.
            Case 72
                Dim xaxeD As Integer = 0
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For j As Integer = 0 To .Bp1Count - 1
                        Dim byteValToRead As Byte
                        Dim bintoing As Double

                        ' Reads start directly at byte_inizio.QByte because xaxeD is 0.
                        byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + j + xaxeD)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            '-------------------------------------------------------------------
            ' mappa con assi
            '-------------------------------------------------------------------
            Case 3
                Dim bintoing As Double
                Dim byteValToRead As Byte
                ' Running offset, in bytes, from byte_inizio.QByte past the stored leading data.
                ' It ends up where the body grid begins.
                Dim byteCounter As Integer

                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    ' Stored breakpoints are read from the table only when the object is not
                    ' equispaced. Otherwise they are generated as in mode 3 of case 2.
                    If (Not (.Equispaziato)) Then
                        If (Not (.ThreeD_type)) Then
                            ' Without the 3D leading value, the first breakpoint list begins at
                            ' byte_inizio.QByte itself.
                            byteCounter = 0

                            For xaxeL As Integer = 0 To .Bp1Count - 1
                                ' First breakpoint list: Bp1Count single bytes, converted and
                                ' tested with row 3.
                                byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                                bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(3), .BytesSingolaVar, .Signed))
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                            Next
                            ' Moves the offset past the first list, so the second list starts
                            ' right after it.
                            byteCounter = byteCounter + .Bp1Count

                            For xaxeL As Integer = 0 To .Bp2Count - 1
                                ' Second breakpoint list: Bp2Count single bytes, converted and
                                ' tested with row 4.
                                byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                                bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(4), .BytesSingolaVar, .Signed))
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MaxEdit) Then Return False
                            Next
                            ' The body starts after both lists. With byte_inizio.QByte 100,
                            ' Bp1Count 4 and Bp2Count 3, the lists occupy 100–106 and the body
                            ' starts at 107.
                            byteCounter = byteCounter + .Bp2Count
                        Else ' Not (.ThreeD_type) 
                            ' The 3D layout has one leading byte at byte_inizio.QByte, so both
                            ' breakpoint lists are shifted by one.
                            byteCounter = 1
                            ' The leading byte is converted with row 1 and tested against row 1 of
                            ' K1.
                            byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte)
                            ' The leading value is checked before the breakpoint lists, so a
                            ' failure here skips all further reads.
                            bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(1), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(1).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(1).MaxEdit) Then Return False

                            ' First list, starting at byte_inizio.QByte + 1.
                            For xaxeL As Integer = 0 To .Bp1Count - 1
                                byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                                bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(3), .BytesSingolaVar, .Signed))
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                            Next
                            ' Offset now covers the leading byte plus the first list.
                            byteCounter = byteCounter + .Bp1Count

                            ' Second list, starting 1 + Bp1Count bytes after byte_inizio.QByte.
                            For xaxeL As Integer = 0 To .Bp2Count - 1
                                byteValToRead = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                                bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(4), .BytesSingolaVar, .Signed))
                                If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MinEdit Or _
                                    bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MaxEdit) Then Return False
                            Next
                            ' With byte_inizio.QByte 100, Bp1Count 4 and Bp2Count 3, the 3D body
                            ' starts at 108, one byte later than in the non-3D layout.
                            byteCounter = byteCounter + .Bp2Count
                        End If ' Not (.ThreeD_type) 
                    Else
                        ' Equispaced breakpoints are generated rather than stored, so the body
                        ' starts at byte_inizio.QByte.
                        byteCounter = 0
                        Dim val0 As Double = .riga(3).Scaling.Bintoing_X(2, .BytesSingolaVar, .Signed) - .riga(3).Scaling.Bintoing_X(1, .BytesSingolaVar, .Signed)
                        ' Upper clamp for the generated first-axis values, taken from row 3 at raw
                        ' 255.
                        Dim max As Double = .riga(3).Scaling.Bintoing_X(255, .BytesSingolaVar, .Signed)
                        Dim minbyte As Double = .riga(3).Scaling.Bintoing_X(255, 1, False) - .riga(3).Scaling.Bintoing_X(0, 1, False)
                        ' Both ends of the span are included, as in mode 3 of case 2. With span
                        ' 100 and Bp1Count 5 the step is 25.
                        Dim qq11_slope As Double = minbyte / (.Bp1Count - 1)
                        ' Generation starts at the row 3 value of raw 0, read as one unsigned
                        ' byte.
                        bintoing = .riga(3).Scaling.Bintoing_X(0, 1, False)
                        For bpri As Integer = 0 To (.Bp1Count - 1)
                            If bintoing > max Then
                                bintoing = max
                            End If
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                            ' The step is added after the test, so Bp1Count values are checked in
                            ' total.
                            bintoing = bintoing + qq11_slope
                        Next bpri

                        ' The second axis repeats the generation with row 4, its own clamp and its
                        ' own span.
                        val0 = .riga(4).Scaling.Bintoing_X(2, .BytesSingolaVar, .Signed) - .riga(4).Scaling.Bintoing_X(1, .BytesSingolaVar, .Signed)
                        max = .riga(4).Scaling.Bintoing_X(255, .BytesSingolaVar, .Signed)
                        minbyte = .riga(4).Scaling.Bintoing_X(255, 1, False) - .riga(4).Scaling.Bintoing_X(0, 1, False)
                        ' The step divides by Bp2Count − 1. With Bp2Count 1 the Double division
                        ' gives infinity, but only the base value is tested.
                        qq11_slope = minbyte / (.Bp2Count - 1)
                        bintoing = .riga(4).Scaling.Bintoing_X(0, 1, False)
                        For bpry As Integer = 0 To (.Bp2Count - 1)
                            If bintoing > max Then
                                bintoing = max
                            End If
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MaxEdit) Then Return False
                            bintoing = bintoing + qq11_slope
                        Next bpry
                    End If ' Not (.Equispaziato) 

                    ' The body is a Bp2Count × Bp1Count grid of single bytes, stored row by row.
                    ' All Bp1Count values of one second-axis row come before the next row.
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            ' The grid base is byte_inizio.QByte plus the bytes used by any stored
                            ' leading data and breakpoints.
                            Dim tmp As Integer = .byte_inizio.QByte + byteCounter
                            ' Skips the earlier complete rows. Row yaxeL begins (yaxeL − 1) ×
                            ' Bp1Count bytes after the grid base.
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            ' Example: grid base 107 and Bp1Count 4; cell yaxeL 2, xaxeL 3 reads
                            ' byte 107 + 4 + 2 = 113.
                            tmp = tmp + (xaxeL - 1)
                            byteValToRead = Calibrations(Index).Tabella_array_0based(tmp)
                            ' Every cell is converted with row 2 and must lie within row 2 of K1.
                            bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            '-------------------------------------------------------------------
            ' mappa numerica
            '-------------------------------------------------------------------
            Case 73
                ' Type 73 is a bare grid with no stored breakpoints or leading value, so
                ' byteCounter stays 0 and the grid starts at byte_inizio.QByte.
                Dim byteCounter As Integer = 0
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            ' Same row-major addressing as case 3, with the grid base equal to
                            ' byte_inizio.QByte.
                            Dim tmp As Integer = .byte_inizio.QByte + byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)

                            Dim byteValToRead As Byte
                            Dim bintoing As Double

                            ' One byte per cell, converted with row 2 and tested against row 2 of
                            ' K1.
                            byteValToRead = Calibrations(Index).Tabella_array_0based(tmp)
                            bintoing = (CalibrationGridHelper.ConvertRawValue(byteValToRead, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Case 4 reads its elements through ReadPackedValue at two-byte steps instead of
            ' indexing Tabella_array_0based directly.
            Case 4
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim readFlag As Boolean
                ' Here the counter is in elements, not bytes. It is multiplied by 2 together with
                ' the loop index when forming addresses.
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        ' Address of breakpoint xaxeL is byte_inizio.QByte + 2·xaxeL. The value
                        ' placed in rawValue is what gets converted next.
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + xaxeL * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        ' Breakpoints use row 3 for conversion and for the range test.
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                    ' The body follows Bp1Count two-byte breakpoints. With byte_inizio.QByte 40
                    ' and Bp1Count 3, breakpoints sit at 40, 42 and 44, and the body at 46, 48 and
                    ' 50.
                    byteCounter = .Bp1Count

                    ' The body has Bp1Count elements, the same count as the breakpoints.
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        ' Body values use row 2, like every other body in this method.
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Type 74 is the body-only packed form: Bp1Count two-byte elements from
            ' byte_inizio.QByte, with no breakpoints.
            Case 74
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim readFlag As Boolean
                ' Stays 0, so the address reduces to byte_inizio.QByte + 2·xaxeL.
                Dim byteCounter As Integer = 0
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        ' Only row 2 is checked for this type.
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Case 5 is the packed, two-byte-per-element counterpart of the map layout. It has an
            ' optional 3D leading value, two breakpoint lists and a row-major grid.
            Case 5
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim readFlag As Boolean
                ' Counts elements. Each address below is byte_inizio.QByte + 2 × (index +
                ' byteCounter).
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    ' When ThreeD_type is set, one leading element at byte_inizio.QByte is read,
                    ' converted with row 1 and tested against row 1 of K1.
                    If .ThreeD_type Then
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(1), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(1).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(1).MaxEdit) Then Return False
                        ' The leading element takes one slot, so the first breakpoint list starts
                        ' two bytes later.
                        byteCounter = 1
                    End If

                    ' First breakpoint list, Bp1Count elements checked with row 3.
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                    ' Example: 3D with Bp1Count 4 gives byteCounter 5, so the second list starts
                    ' at byte_inizio.QByte + 10.
                    byteCounter = byteCounter + .Bp1Count

                    ' Second breakpoint list, Bp2Count elements checked with row 4.
                    For xaxeL As Integer = 0 To .Bp2Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(4), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MaxEdit) Then Return False
                    Next
                    ' The grid starts after the leading element and both lists. The count is 1 +
                    ' Bp1Count + Bp2Count with 3D, or Bp1Count + Bp2Count without.
                    byteCounter = byteCounter + .Bp2Count

                    ' Grid cells are addressed row by row, Bp1Count cells per row, each two bytes
                    ' wide.
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            ' tmp counts elements from byte_inizio.QByte. With byteCounter 9,
                            ' Bp1Count 4, yaxeL 2 and xaxeL 1, tmp is 13 and the byte address is
                            ' byte_inizio.QByte + 26.
                            Dim tmp As Integer = byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)
                            If Not (CalibrationGridHelper.ReadPackedValue(CompareIndex, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                                   .byte_inizio.QByte + tmp * 2,
                                                                   Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                                   Calibrations(CompareIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                                   rawValue, readFlag)) Then
                            End If
                            ' Grid values use row 2 of the source for conversion and row 2 of K1
                            ' for the limits.
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Type 75 is the packed grid alone: Bp2Count × Bp1Count two-byte cells from
            ' byte_inizio.QByte, with no breakpoints or leading value.
            Case 75
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer = 0
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            ' byteCounter stays 0, so tmp is just the cell's element index in
                            ' row-major order.
                            Dim tmp As Integer = byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)
                            If Not (CalibrationGridHelper.ReadPackedValue(CompareIndex, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                                   .byte_inizio.QByte + tmp * 2,
                                                                   Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                                   Calibrations(CompareIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                                   rawValue, readFlag)) Then
                            End If
                            ' Each cell is converted with row 2 and tested against row 2 of K1.
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Case 7 reads single bytes from the table into a ULong. It checks Bp1Count
            ' breakpoints with row 3 and then Bp1Count body values with row 2.
            Case 7
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        ' The byte is widened to ULong so the same ConvertRawValue call shape as
                        ' the packed cases can be used.
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                    ' The body starts immediately after the Bp1Count breakpoint bytes.
                    byteCounter = .Bp1Count

                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        ' Example: byte_inizio.QByte 30 and Bp1Count 5 read breakpoints 30–34 and
                        ' body 35–39.
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Case 8 follows the non-3D stored-breakpoint layout of case 3: two single-byte lists,
            ' then a one-byte-per-cell grid.
            Case 8
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        ' First list uses row 3 and starts at byte_inizio.QByte.
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = byteCounter + .Bp1Count

                    For xaxeL As Integer = 0 To .Bp2Count - 1
                        ' Second list uses row 4 and starts right after the first list.
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(4), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(4).MaxEdit) Then Return False
                    Next
                    ' The grid base is byte_inizio.QByte + Bp1Count + Bp2Count.
                    byteCounter = byteCounter + .Bp2Count

                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            ' Same row-major addressing as case 3. With base offset 7 and Bp1Count
                            ' 4, cell (2, 3) is byte_inizio.QByte + 7 + 4 + 2.
                            Dim tmp As Integer = .byte_inizio.QByte + byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)
                            rawValue = Calibrations(Index).Tabella_array_0based(tmp)
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Case 60 checks only Bp1Count single-byte breakpoints with row 3. No body is read for
            ' this type.
            Case 60
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                End With

            ' Case 61 is the packed form of case 60: Bp1Count two-byte breakpoints checked with
            ' row 3, and nothing else.
            Case 61
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(3).MaxEdit) Then Return False
                    Next
                End With

            ' Case 62 takes its breakpoints from another descriptor in the same calibration, found
            ' through Bp1SharedAxes_Index. The compare side resolves its own shared descriptor the
            ' same way from K1.
            Case 62
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim axisRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    ' The shared axis descriptor supplies its own start, count, width, sign and
                    ' row 3 scaling for the axis check.
                    Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                    ' Limits come from the compare calibration's shared axis descriptor, not from
                    ' K1 itself.
                    Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                    byteCounter = 0
                    ' The loop length is the shared axis's Bp1Count, which is independent of the
                    ' Bp1Count of the object being checked.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        ' The stride is the axis's BytesSingolaVar. With a start of 10 and 2-byte
                        ' values, the addresses are 10, 12 and 14.
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               axisRawValue, readFlag)) Then
                        End If
                        ' The conversion uses the axis descriptor's row 3, width and sign.
                        bintoing = (CalibrationGridHelper.ConvertRawValue(axisRawValue, xAxis.riga(3), xAxis.BytesSingolaVar, xAxis.Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The body then holds the object's own Bp1Count single bytes from
                    ' byte_inizio.QByte, checked with row 2.
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Case 63 resolves two shared axes, one through Bp1SharedAxes_Index and one through
            ' Bp2SharedAxes_Index, on both the source and the compare side.
            Case 63
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim xRawValue As ULong
                Dim yRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                Dim yAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp2SharedAxes_Index)
                Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                Dim compareYAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp2SharedAxes_Index)
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    ' Shared x axis: xAxis.Bp1Count values at a stride of xAxis.BytesSingolaVar,
                    ' tested against compareXAxis row 3.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               xRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(xRawValue, xAxis.riga(3), xAxis.BytesSingolaVar, xAxis.Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' Shared y axis: its length is yAxis.Bp1Count, and values are tested against
                    ' compareYAxis row 3.
                    For yaxeL As Integer = 0 To yAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, yAxis,
                                                               yAxis.byte_inizio.QByte + yaxeL * yAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               yRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(yRawValue, yAxis.riga(3), yAxis.BytesSingolaVar, yAxis.Signed))
                        If (bintoing < compareYAxis.riga(3).MinEdit Or _
                            bintoing > compareYAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' No axis bytes belong to the object itself, so its Bp2Count × Bp1Count
                    ' single-byte grid starts at byte_inizio.QByte.
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            Dim tmp As Integer = .byte_inizio.QByte + byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)
                            ' One byte per cell, converted with row 2 and tested against row 2 of
                            ' K1.
                            rawValue = Calibrations(Index).Tabella_array_0based(tmp)
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Case 64 combines a shared x axis with the object's own packed body.
            Case 64
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim axisRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    ' The shared axis is checked exactly as in case 62, against compareXAxis row
                    ' 3.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               axisRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(axisRawValue, xAxis.riga(3), xAxis.BytesSingolaVar, xAxis.Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The body holds Bp1Count two-byte elements at byte_inizio.QByte + 2·xaxeL,
                    ' with byteCounter staying 0.
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                               .byte_inizio.QByte + (xaxeL + byteCounter) * 2,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               rawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Case 65 combines two shared axes with a packed grid of the object's own.
            Case 65
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim xRawValue As ULong
                Dim yRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                Dim yAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp2SharedAxes_Index)
                Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                Dim compareYAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp2SharedAxes_Index)
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    ' The x axis is read at its own stride and checked against compareXAxis row 3.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               xRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(xRawValue, xAxis.riga(3), xAxis.BytesSingolaVar, xAxis.Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The y axis is read at its own stride, with length yAxis.Bp1Count, and
                    ' checked against compareYAxis row 3.
                    For yaxeL As Integer = 0 To yAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, yAxis,
                                                               yAxis.byte_inizio.QByte + yaxeL * yAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               yRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(yRawValue, yAxis.riga(3), yAxis.BytesSingolaVar, yAxis.Signed))
                        If (bintoing < compareYAxis.riga(3).MinEdit Or _
                            bintoing > compareYAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The grid is Bp2Count × Bp1Count two-byte cells in row-major order from
                    ' byte_inizio.QByte.
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            Dim tmp As Integer = byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            ' Example: with Bp1Count 4, cell (3, 2) has tmp 9 and is read at
                            ' byte_inizio.QByte + 18.
                            tmp = tmp + (xaxeL - 1)
                            If Not (CalibrationGridHelper.ReadPackedValue(Index, Calibrations(Index).OGGETTI_ARRAY(AxeX),
                                                                   .byte_inizio.QByte + tmp * 2,
                                                                   Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                                   Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                                   rawValue, readFlag)) Then
                            End If
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' Case 67 has a shared x axis and a single-byte body of Bp1Count values.
            Case 67
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim axisRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    ' Unlike the other shared-axis cases, byteCounter is not reset here. It is
                    ' only used in the body loop and is set to 0 before it.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               axisRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(axisRawValue, xAxis.riga(3), xAxis.BytesSingolaVar, xAxis.Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' Body bytes start at byte_inizio.QByte and are tested against row 2 of K1.
                    For xaxeL As Integer = 0 To .Bp1Count - 1
                        rawValue = Calibrations(Index).Tabella_array_0based(.byte_inizio.QByte + xaxeL + byteCounter)
                        bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                        If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                            bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                    Next
                End With

            ' Case 68 has two shared axes and a single-byte grid.
            Case 68
                Dim bintoing As Double
                Dim rawValue As ULong
                Dim xRawValue As ULong
                Dim yRawValue As ULong
                Dim readFlag As Boolean
                Dim byteCounter As Integer
                Dim xAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp1SharedAxes_Index)
                Dim yAxis As OggettoDescrittoreClass = Calibrations(Index).OGGETTI_ARRAY(Calibrations(Index).OGGETTI_ARRAY(AxeX).Bp2SharedAxes_Index)
                Dim compareXAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp1SharedAxes_Index)
                Dim compareYAxis As OggettoDescrittoreClass = Calibrations(CompareIndex).OGGETTI_ARRAY(Calibrations(CompareIndex).OGGETTI_ARRAY(K1).Bp2SharedAxes_Index)
                With Calibrations(Index).OGGETTI_ARRAY(AxeX)
                    byteCounter = 0
                    ' The shared x axis is read at xAxis.BytesSingolaVar stride, and its values
                    ' are tested against compareXAxis row 3.
                    For xaxeL As Integer = 0 To xAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, xAxis,
                                                               xAxis.byte_inizio.QByte + xaxeL * xAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               xRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(xRawValue, .riga(3), .BytesSingolaVar, .Signed))
                        If (bintoing < compareXAxis.riga(3).MinEdit Or _
                            bintoing > compareXAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The shared y axis is read at yAxis.BytesSingolaVar stride, and its values
                    ' are tested against compareYAxis row 3.
                    For yaxeL As Integer = 0 To yAxis.Bp1Count - 1
                        If Not (CalibrationGridHelper.ReadPackedValue(Index, yAxis,
                                                               yAxis.byte_inizio.QByte + yaxeL * yAxis.BytesSingolaVar,
                                                               Calibrations(Index).BasicCalibrationInfo.Devicename,
                                                               Calibrations(Index).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                                               yRawValue, readFlag)) Then
                        End If
                        bintoing = (CalibrationGridHelper.ConvertRawValue(yRawValue, .riga(4), .BytesSingolaVar, .Signed))
                        If (bintoing < compareYAxis.riga(3).MinEdit Or _
                            bintoing > compareYAxis.riga(3).MaxEdit) Then Return False
                    Next
                    byteCounter = 0

                    ' The grid starts at byte_inizio.QByte, one byte per cell, row by row.
                    For yaxeL As Integer = 1 To .Bp2Count
                        For xaxeL As Integer = 1 To .Bp1Count
                            Dim tmp As Integer = .byte_inizio.QByte + byteCounter
                            tmp = tmp + (yaxeL - 1) * .Bp1Count
                            tmp = tmp + (xaxeL - 1)
                            rawValue = Calibrations(Index).Tabella_array_0based(tmp)
                            bintoing = (CalibrationGridHelper.ConvertRawValue(rawValue, .riga(2), .BytesSingolaVar, .Signed))
                            If (bintoing < Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MinEdit Or _
                                bintoing > Calibrations(CompareIndex).OGGETTI_ARRAY(K1).riga(2).MaxEdit) Then Return False
                        Next
                    Next
                End With

            ' The codes listed here perform no value check and reach the final Return True. Any
            ' tipo not matched by either Select also ends at Return True.
            Case 6, 66, 69, 70, 71

        End Select  ' Case tipo

        ' init ok 
        Return True
    End Function

End Module
End Namespace
