' Decodes one calibration array out of a raw calibration byte image into three parallel grids:
' engineering values, display strings and raw binary values. The array's descriptor selects the
' layout through its tipo code. In every handled layout, row 0 and column 0 hold breakpoint axes,
' cell (0, 0) holds a header label and the other cells hold the stored values. Each raw number is
' converted with Bintoing_X using the parameters of the descriptor's riga entry for that role,
' formatted with FORMATTA_VALORE, and kept in raw form through SegnaBinario. Axes are read from
' bytes at the array's start, taken from another descriptor in OGGETTI_ARRAY, numbered 1..n when
' virtual, or computed as equally spaced points. Offset counts the axis elements that precede the
' values in storage.
Imports System.IO.File
Imports DevComponents.DotNetBar
Imports System.Math
Partial Public Module ECTCalibrationMethods

    ''' <summary>
    ''' Fills the three ByRef grids for the array described by ArrayDescriptorObject, reading from
    ''' CalibrationContent. For the handled tipo codes the grids are reallocated, so whatever the
    ''' caller passed in is replaced. The engineering value, the string and the binary value at a
    ''' given index always describe the same cell. OGGETTI_ARRAY is read only when the descriptor
    ''' uses shared axes, and then only at the Bp1SharedAxes_Index and Bp2SharedAxes_Index
    ''' positions. LSBMSB reaches only the GetBinValueOfCalibrationarray calls. The byte-by-byte
    ''' reads index CalibrationContent directly and do not use it.
    ''' </summary>
    Public Sub GetIngMatrixOfCalibrationArray(ByVal ArrayDescriptorObject As OggettoDescrittoreClass, _
                                              ByVal OGGETTI_ARRAY() As OggettoDescrittoreClass, _
                                              ByVal CalibrationContent() As Byte, _
                                              ByVal LSBMSB As Boolean, _
                                              ByRef ValuesMatrix(,) As Double, _
                                              ByRef FormattedStringValuesMatrix(,) As String, _
                                              ByRef BinaryValuesMatrix(,) As Long)

        ' Number of axis elements stored ahead of the values, so the value loops can skip past
        ' them. For the byte-wise layouts this count is also a byte count. For the layouts read
        ' through GetBinValueOfCalibrationarray it is multiplied by BytesSingolaVar. It starts at
        ' 0, which is the Integer default, and every branch that does not assign it leaves it
        ' there.
        Dim Offset As Integer

        With ArrayDescriptorObject

            ' The tipo groups are 60/61 (1D array without an axis), 2/62/72 (1D lookup table),
            ' 7/67 (1D table that always has a stored axis), 4/64/74 (1D table with multi-byte
            ' reads), 3/63/73 (2D byte-wise map), 8/68 (2D byte-wise map without virtual or
            ' equispaced options) and 5/65/75 (2D map with multi-byte reads). The 2D and 3D codes
            ' 6, 66, 69, 70 and 71, and any code not listed, do nothing.
            Select Case .tipo
                ' Without an axis, row 0 holds the ordinals 1..Bp1Count and row 1 holds the
                ' values. Unlike the other 1D cases, the values are converted and labelled with
                ' riga(3) rather than riga(2).
                Case 60, 61
                    '1D-ARRAY
                    ReDim ValuesMatrix(1, .Bp1Count)
                    ' ReDim (1, Bp1Count) gives two rows and Bp1Count + 1 columns. Column 0 holds
                    ' the labels, so Bp1Count = 4 yields a 2×5 grid with data in columns 1..4.
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong

                    ValoreFormattato = ""
                    ' The corner cell over the ordinal row stays an empty label. The cell below it
                    ' carries the value row's name.
                    FormattedStringValuesMatrix(0, 0) = ValoreFormattato
                    ValoreFormattato = " " & Trim(.riga(3).VarName) & " "
                    ' The name is padded with spaces and then trimmed, so the stored label is just
                    ' the trimmed name.
                    FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)

                    For i As Integer = 0 To (.Bp1Count - 1)
                        ValuesMatrix(0, i + 1) = i + 1
                        ' The integer is stored through implicit conversion, so the ordinal
                        ' appears as the plain string "1", "2" and so on.
                        FormattedStringValuesMatrix(0, i + 1) = i + 1
                        BinaryValuesMatrix(0, i + 1) = i + 1

                        ' Element i starts i × BytesSingolaVar bytes after QByte. With 2-byte
                        ' elements and QByte 50, element 3 is read from byte 56 in the order set
                        ' by LSBMSB.
                        GetBinValueOfCalibrationarray(ArrayDescriptorObject, _
                                                      CalibrationContent, _
                                                      (.byte_inizio.QByte + i * .BytesSingolaVar), _
                                                      LSBMSB, _
                                                      ValoreBinario)
                        ' The raw value is converted with the four conversion parameters of
                        ' riga(3), together with the element width and sign flag. Those three
                        ' arguments determine how Bintoing_X interprets the raw number.
                        ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, i + 1) = ValoreDecimale
                        FormattedStringValuesMatrix(1, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                        BinaryValuesMatrix(1, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                    Next
                ' 1D lookup table stored one byte per element. The axis comes from a shared
                ' descriptor, from virtual ordinals or from the stored bytes, or it is synthesised
                ' according to RangeCorrectionModeForEquiSpacedBP. The values always follow in row
                ' 1, converted with riga(2).
                Case 2, 62, 72 '0A
                    '1D-LOOKUP TABLE
                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong

                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' With shared axes, row 0 comes from the descriptor at Bp1SharedAxes_Index and
                    ' Offset is left at 0. The values then start at this array's own QByte,
                    ' because its storage contains no axis bytes.
                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ' A shared axis point is read here as a single byte at the shared
                            ' descriptor's QByte + i. It is converted with that descriptor's own
                            ' riga(3) parameters, width and sign.
                            ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                        ValoreFormattato = " " & Trim(OggettoAsseBp.riga(3).VarName) & " "
                        ' The axis header comes from the shared descriptor's riga(3) name. The
                        ' value header comes from this array's riga(2) name.
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreFormattato)

                        ValoreFormattato = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)
                    Else
                        ' With virtual breakpoints the axis header is "#", because the axis only
                        ' holds ordinals.
                        If .BpVirtuali Then
                            ValoreFormattato = " # "
                        Else
                            ValoreFormattato = " " & Trim(.riga(3).VarName) & " "
                        End If
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreFormattato)

                        ValoreFormattato = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)

                        ' Mode 0 reads a stored axis, or generates ordinals when the breakpoints
                        ' are virtual. Modes 1 to 3 compute the axis from the converted span of an
                        ' 8-bit axis, raw 0 to raw 255, and store no axis bytes. For any other
                        ' mode no branch runs: row 0 keeps its default zeros and empty strings,
                        ' and Offset stays 0.
                        Select Case .RangeCorrectionModeForEquiSpacedBP
                            Case 0
                                'ASSI EQUISPAZIATI => BPVIRTUALI = FALSE MA CORREZIONE RANGE DISABILITATA
                                '------------------------------------------------------------------------
                                For i As Integer = 0 To (.Bp1Count - 1)
                                    ' Virtual breakpoints consume no bytes. The raw and
                                    ' engineering axis values are both just i + 1.
                                    If .BpVirtuali Then
                                        ValoreDecimale = i + 1
                                        ValuesMatrix(0, i + 1) = ValoreDecimale
                                        FormattedStringValuesMatrix(0, i + 1) = ValoreDecimale
                                        BinaryValuesMatrix(0, i + 1) = CLng(ValoreDecimale)
                                    Else
                                        ' Stored axis bytes are consecutive from QByte, one byte
                                        ' per breakpoint. Afterwards Offset becomes Bp1Count,
                                        ' which puts the values right after them.
                                        ValoreBinario = CalibrationContent(.byte_inizio.QByte + i)
                                        ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                        ValuesMatrix(0, i + 1) = ValoreDecimale
                                        FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                                        BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                                    End If
                                Next
                                '------------------------------------------------------------------------
                                Offset = .Bp1Count
                            Case 1
                                'ASSI EQUISPAZIATI => BPVIRTUALI = FALSE MA CORREZIONE RANGE IMPOSTATA A 1
                                '------------------------------------------------------------------------
                                With .riga(3)
                                    ' The following With block reads riga(3) members, so
                                    ' ArrayDescriptorObject is named explicitly wherever the
                                    ' array's own fields are needed inside it.
                                    Dim delta As Double
                                    Dim temp As Double
                                    ' Mode 1 spreads the span over Bp1Count steps and starts one
                                    ' step above raw 0, so the last point lands exactly on the
                                    ' raw-255 value. If raw 0 converts to 0 and raw 255 to 255,
                                    ' Bp1Count = 4 gives delta 63.75 and points 63.75, 127.5,
                                    ' 191.25 and 255.
                                    delta = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / ArrayDescriptorObject.Bp1Count
                                    temp = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) + delta
                                    For i As Integer = 0 To (ArrayDescriptorObject.Bp1Count - 1)
                                        ValuesMatrix(0, i + 1) = temp
                                        FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(temp, .Format)
                                        ' The binary axis is obtained by converting the computed
                                        ' engineering value back through Ingtobin_X as a 1-byte
                                        ' unsigned value, so no byte is read for it.
                                        BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(Ingtobin_X(temp, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False, False)), ArrayDescriptorObject)
                                        temp += delta
                                    Next
                                    ' Computed axes occupy no storage, so the values begin at
                                    ' QByte.
                                    Offset = 0
                                End With
                                '------------------------------------------------------------------------
                            Case 2
                                'ASSI EQUISPAZIATI => BPVIRTUALI = FALSE MA CORREZIONE RANGE IMPOSTATA A 2
                                '------------------------------------------------------------------------
                                With .riga(3)
                                    Dim delta As Double
                                    Dim temp As Double
                                    ' Mode 2 uses the same step as mode 1 but starts at raw 0. The
                                    ' last point therefore falls one step short of the raw-255
                                    ' value: with the same 0-to-255 conversion and four points, it
                                    ' gives 0, 63.75, 127.5 and 191.25.
                                    delta = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / ArrayDescriptorObject.Bp1Count
                                    temp = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                                    For i As Integer = 0 To (ArrayDescriptorObject.Bp1Count - 1)
                                        ValuesMatrix(0, i + 1) = temp
                                        FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(temp, .Format)
                                        BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(Ingtobin_X(temp, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False, False)), ArrayDescriptorObject)
                                        temp += delta
                                    Next
                                    Offset = 0
                                End With
                                '------------------------------------------------------------------------
                            Case 3
                                'ASSI EQUISPAZIATI => BPVIRTUALI = FALSE MA CORREZIONE RANGE IMPOSTATA A 3
                                '------------------------------------------------------------------------
                                With .riga(3)
                                    Dim delta As Double
                                    Dim temp As Double
                                    ' Mode 3 divides the span by Bp1Count − 1, so the first point
                                    ' sits on the raw-0 value and the last on the raw-255 value.
                                    ' With the 0-to-255 conversion and four points, delta is 85
                                    ' and the points are 0, 85, 170 and 255. It needs at least two
                                    ' breakpoints, because the divisor is Bp1Count − 1.
                                    delta = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / (ArrayDescriptorObject.Bp1Count - 1)
                                    temp = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                                    For i As Integer = 0 To (ArrayDescriptorObject.Bp1Count - 1)
                                        ValuesMatrix(0, i + 1) = temp
                                        FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(temp, .Format)
                                        BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(Ingtobin_X(temp, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False, False)), ArrayDescriptorObject)
                                        temp += delta
                                    Next
                                    Offset = 0
                                End With
                        End Select
                    End If

                    ' Virtual breakpoints never store axis bytes. Mode 0 sets Offset to Bp1Count
                    ' even for them, so it is reset here and the values are read from QByte.
                    If .BpVirtuali Then Offset = 0 '0A
                    For i As Integer = 0 To (.Bp1Count - 1)
                        ' Each value is read as one byte at QByte + Offset + i. With QByte 100,
                        ' Bp1Count 5 and a stored axis, the axis uses bytes 100–104 and the values
                        ' use bytes 105–109.
                        ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                        ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, i + 1) = ValoreDecimale
                        FormattedStringValuesMatrix(1, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                        BinaryValuesMatrix(1, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                    Next

                ' This 1D variant has no virtual or equispaced options. The axis comes from the
                ' shared descriptor or from the first Bp1Count bytes, and row 1 holds the riga(2)
                ' values.
                Case 7, 67
                    '1D-NOASSCOND
                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong

                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        ' The shared axis is read byte-wise from the descriptor at
                        ' Bp1SharedAxes_Index, using that descriptor's own count and riga(3)
                        ' conversion.
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                        ValoreFormattato = " " & Trim(OggettoAsseBp.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreFormattato)

                        ValoreFormattato = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)
                    Else
                        ' With an own axis, the axis header comes from riga(3) and the value
                        ' header from riga(2).
                        ValoreFormattato = " " & Trim(.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ValoreFormattato)

                        ValoreFormattato = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)
                        For i As Integer = 0 To (.Bp1Count - 1)
                            ' Axis byte i sits at QByte + i, one byte per breakpoint.
                            ValoreBinario = CalibrationContent(.byte_inizio.QByte + i)
                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    End If

                    ' Here Offset is set to Bp1Count whether or not the axis is shared. The values
                    ' therefore always start Bp1Count bytes after QByte. With QByte 40 and
                    ' Bp1Count 6, they occupy bytes 46–51.
                    Offset = .Bp1Count
                    For i As Integer = 0 To (.Bp1Count - 1)
                        ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                        ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, i + 1) = ValoreDecimale
                        FormattedStringValuesMatrix(1, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                        BinaryValuesMatrix(1, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                    Next

                ' This 1D layout reads every stored number through GetBinValueOfCalibrationarray,
                ' so elements can span BytesSingolaVar bytes in the order set by LSBMSB. All
                ' addresses are computed in whole elements and then scaled by the element width.
                Case 4, 64, 74 '0A
                    '1D-ASSCOND OR ASSEFISSO
                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong

                    ReDim ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' The headers are set before the axis is filled. A virtual axis gets "#",
                    ' otherwise the riga(3) name is used. The value row is labelled from riga(2).
                    If .BpVirtuali Then
                        ValoreFormattato = " # "
                    Else
                        ValoreFormattato = " " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = Trim(ValoreFormattato)

                    ValoreFormattato = " " & Trim(.riga(2).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(ValoreFormattato)
                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)

                            ' The shared axis descriptor is passed in place of this array's
                            ' descriptor, so its own width governs the read. Its element i starts
                            ' at its QByte + i × its BytesSingolaVar.
                            GetBinValueOfCalibrationarray(OggettoAsseBp, _
                                                          CalibrationContent, _
                                                          (OggettoAsseBp.byte_inizio.QByte + i * OggettoAsseBp.BytesSingolaVar), _
                                                          LSBMSB, _
                                                          ValoreBinario)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(ValoreBinario, ArrayDescriptorObject)
                        Next
                    Else
                        ' With an own axis, each breakpoint is either a virtual ordinal or a
                        ' stored element of BytesSingolaVar bytes.
                        For i As Integer = 0 To (.Bp1Count - 1)
                            If .BpVirtuali Then
                                ValoreDecimale = i + 1
                                ValuesMatrix(0, i + 1) = ValoreDecimale
                                FormattedStringValuesMatrix(0, i + 1) = ValoreDecimale
                                BinaryValuesMatrix(0, i + 1) = CLng(ValoreDecimale)
                            Else
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, _
                                                              (.byte_inizio.QByte + i * .BytesSingolaVar), _
                                                              LSBMSB, _
                                                              ValoreBinario)
                                ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, i + 1) = ValoreDecimale
                                FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                                BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                            End If
                        Next

                        ' Offset is set only for an own axis. In the shared case it stays 0, so
                        ' the values start at QByte.
                        Offset = .Bp1Count
                    End If

                    ' Virtual breakpoints take no storage, so this clears the Offset set at the
                    ' end of the own-axis branch.
                    If .BpVirtuali Then Offset = 0 '0A
                    For i As Integer = 0 To (.Bp1Count - 1)
                        'codice nuovo per il 16 bit
                        GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, _
                                                      (.byte_inizio.QByte + (i + Offset) * .BytesSingolaVar), _
                                                      LSBMSB, _
                                                      ValoreBinario)
                        ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        ValuesMatrix(1, i + 1) = ValoreDecimale
                        FormattedStringValuesMatrix(1, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                        BinaryValuesMatrix(1, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                    Next

                ' 2D byte-wise map. The grid has Bp2Count + 1 rows and Bp1Count + 1 columns. Row 0
                ' holds the X axis (riga(3)), column 0 holds the Y axis (riga(4)), and cell (i, j)
                ' holds the riga(2) value for Y point i and X point j.
                Case 3, 63, 73
                    '2D-ASSCOND
                    ReDim ValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim BinaryValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)

                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong
                    ' A non-equispaced map takes its axes from shared descriptors, from virtual
                    ' ordinals or from stored bytes. An equispaced map computes both axes and
                    ' stores none.
                    If Not .Equispaziato Then
                        Offset = 0
                        ' The same flag governs both axes, so either both come from shared
                        ' descriptors or both are local. With shared axes Offset stays 0
                        ' throughout.
                        If .ArrayConAssiCondivisi Then
                            Dim OggettoAsseBp As OggettoDescrittoreClass
                            OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                                ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i + Offset)
                                ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                                ValuesMatrix(0, i + 1) = ValoreDecimale
                                FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                                BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                            Next
                        Else
                            For i As Integer = 0 To (.Bp1Count - 1)
                                If .BpVirtuali Then
                                    ValoreDecimale = i + 1
                                    ValuesMatrix(0, i + 1) = ValoreDecimale
                                    FormattedStringValuesMatrix(0, i + 1) = ValoreDecimale
                                    BinaryValuesMatrix(0, i + 1) = CLng(ValoreDecimale)
                                Else
                                    ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                                    ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(0, i + 1) = ValoreDecimale
                                    FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                                    BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                                End If
                            Next
                            ' A local X axis always advances Offset by Bp1Count, even when its
                            ' points were virtual ordinals. The Y axis bytes are read after it.
                            Offset += .Bp1Count
                        End If

                        If .ArrayConAssiCondivisi Then
                            Dim OggettoAsseBp As OggettoDescrittoreClass
                            ' The Y axis uses the descriptor at Bp2SharedAxes_Index. Its point
                            ' count is that descriptor's Bp1Count, and its values are converted
                            ' with that descriptor's riga(3).
                            OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                            For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                                ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i + Offset)
                                ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                                ValuesMatrix(1 + i, 0) = ValoreDecimale
                                FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                                BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                            Next
                        Else
                            For i As Integer = 0 To (.Bp2Count - 1)
                                If .BpVirtuali Then
                                    ValoreDecimale = i + 1
                                    ValuesMatrix(1 + i, 0) = ValoreDecimale
                                    FormattedStringValuesMatrix(1 + i, 0) = ValoreDecimale
                                    BinaryValuesMatrix(1 + i, 0) = CLng(ValoreDecimale)
                                Else
                                    ' Local Y axis bytes follow the X axis bytes and are converted
                                    ' with riga(4).
                                    ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                                    ValoreDecimale = Bintoing_X(ValoreBinario, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                                    ValuesMatrix(1 + i, 0) = ValoreDecimale
                                    FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, .riga(4).Format)
                                    BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                                End If
                            Next
                            ' After both local axes, Offset equals Bp1Count + Bp2Count, which is
                            ' where the map values begin.
                            Offset += .Bp2Count
                        End If

                    Else 'elsAsse equispaziato
                        '----------------------------------------------
                        Offset = 0
                        With .riga(3)
                            Dim delta As Double
                            Dim temp As Double
                            ' The converted 8-bit span is rounded to an integer by CInt before it
                            ' is divided by Bp1Count − 1. The X axis therefore runs from the raw-0
                            ' value in equal steps. With a span of 255 and six points, delta is 51
                            ' and, if raw 0 converts to 0, the points are 0, 51, 102, 153, 204 and
                            ' 255. At least two X points are needed, because of the Bp1Count − 1
                            ' divisor.
                            delta = CInt(Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / (ArrayDescriptorObject.Bp1Count - 1)
                            temp = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                            For i As Integer = 0 To (ArrayDescriptorObject.Bp1Count - 1)
                                ValuesMatrix(0, i + 1) = temp
                                FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(temp, .Format)
                                BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(Ingtobin_X(temp, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False, False)), ArrayDescriptorObject)
                                temp += delta
                            Next
                        End With

                        With .riga(4)
                            Dim delta As Double
                            Dim temp As Double
                            ' The Y axis is built the same way from riga(4)'s conversion, with the
                            ' span divided by Bp2Count − 1.
                            delta = CInt(Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / (ArrayDescriptorObject.Bp2Count - 1)
                            temp = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                            For i As Integer = 0 To (ArrayDescriptorObject.Bp2Count - 1)
                                ValuesMatrix(1 + i, 0) = temp
                                FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(temp, .Format)
                                BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(Ingtobin_X(temp, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False, False)), ArrayDescriptorObject)
                                temp += delta
                            Next
                        End With
                    End If

                    ' Virtual axes store no bytes, so the values start at QByte even though the
                    ' local-axis branch advanced Offset.
                    If .BpVirtuali Then Offset = 0 '0A

                    ' Values are stored row by row along Y, with X varying fastest. Cell (i, j) is
                    ' at QByte + Offset + (i − 1) × Bp1Count + (j − 1). With QByte 0, Bp1Count 3
                    ' and Bp2Count 2 after local axes, Offset is 5 and cell (2, 3) is byte 10.
                    For i As Integer = 1 To .Bp2Count
                        For j As Integer = 1 To .Bp1Count
                            Dim PunteggioDiLettura As Integer
                            PunteggioDiLettura = .byte_inizio.QByte + Offset
                            PunteggioDiLettura += ((i - 1) * .Bp1Count)
                            PunteggioDiLettura += (j - 1)
                            ValoreBinario = CalibrationContent(PunteggioDiLettura)

                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)

                            ValuesMatrix(i, j) = ValoreDecimale
                            FormattedStringValuesMatrix(i, j) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                            BinaryValuesMatrix(i, j) = SegnaBinario(ValoreBinario, ArrayDescriptorObject)
                        Next
                    Next

                    If .BpVirtuali Then
                        ' With virtual axes, the corner label marks both axes as ordinals.
                        ValoreFormattato = " #\# "
                    Else
                        ValoreFormattato = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If
                    ' The corner label keeps its surrounding spaces. It reads as "Y name \ X
                    ' name", the rows being Y and the columns X.
                    FormattedStringValuesMatrix(0, 0) = ValoreFormattato

                ' This 2D byte-wise map uses the same addressing as the 3/63/73 case, but has no
                ' virtual-breakpoint or equispaced handling. Both axes are always either shared or
                ' read from the stored bytes.
                Case 8, 68
                    '2D-ASSFISSO-SHORTHAND
                    ReDim ValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim BinaryValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)


                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong


                    Offset = 0
                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)

                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i + Offset)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Else
                        For i As Integer = 0 To (.Bp1Count - 1)
                            ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            ' Local X axis strings are trimmed after formatting. The shared-axis
                            ' strings and the Y axis strings are not.
                            FormattedStringValuesMatrix(0, i + 1) = Trim(FORMATTA_VALORE(ValoreDecimale, .riga(3).Format))
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                        ' After the local X axis, the Y axis bytes start Bp1Count bytes after
                        ' QByte.
                        Offset += .Bp1Count

                    End If

                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        ' The shared Y axis is read byte-wise from the descriptor at
                        ' Bp2SharedAxes_Index, using that descriptor's Bp1Count and riga(3).
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ValoreBinario = CalibrationContent(OggettoAsseBp.byte_inizio.QByte + i + Offset)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(1 + i, 0) = ValoreDecimale
                            FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Else
                        For i As Integer = 0 To (.Bp2Count - 1)
                            ValoreBinario = CalibrationContent(.byte_inizio.QByte + i + Offset)
                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                            ValuesMatrix(1 + i, 0) = ValoreDecimale
                            ' Local Y axis labels get a trailing backslash, so a formatted value
                            ' such as "1.5" is shown as "1.5\".
                            FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, .riga(4).Format) & "\"
                            BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                        ' Offset now equals Bp1Count + Bp2Count for local axes and stays 0 for
                        ' shared ones. It is not reset for any other condition.
                        Offset += .Bp2Count

                    End If

                    ' Cell (i, j) is the byte at QByte + Offset + (i − 1) × Bp1Count + (j − 1),
                    ' with X varying fastest.
                    For i As Integer = 1 To .Bp2Count
                        For j As Integer = 1 To .Bp1Count
                            Dim PunteggioDiLettura As Integer
                            PunteggioDiLettura = .byte_inizio.QByte + Offset
                            PunteggioDiLettura += ((i - 1) * .Bp1Count)
                            PunteggioDiLettura += (j - 1)
                            ValoreBinario = CalibrationContent(PunteggioDiLettura)

                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)

                            ValuesMatrix(i, j) = ValoreDecimale
                            FormattedStringValuesMatrix(i, j) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                            BinaryValuesMatrix(i, j) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Next


                    ' The corner label is always built from the riga(4) and riga(3) names, with
                    ' surrounding spaces kept.
                    ValoreFormattato = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "

                    FormattedStringValuesMatrix(0, 0) = ValoreFormattato

                ' 2D map whose every stored number goes through GetBinValueOfCalibrationarray.
                ' Axis and value positions are counted in elements and scaled by BytesSingolaVar,
                ' so multi-byte elements in either byte order are supported.
                Case 5, 65, 75
                    '2D-ASSFISSI O ASSCOND
                    ReDim ValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)
                    ReDim BinaryValuesMatrix(1 + .Bp2Count, 1 + .Bp1Count)

                    Dim ValoreFormattato As String
                    Dim ValoreDecimale As Double
                    Dim ValoreBinario As ULong

                    Offset = 0
                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ' Shared X axis element i starts at the shared descriptor's QByte + i
                            ' × its BytesSingolaVar, and that descriptor's width and byte order
                            ' govern the read.
                            GetBinValueOfCalibrationarray(OggettoAsseBp, CalibrationContent, OggettoAsseBp.byte_inizio.QByte + i * OggettoAsseBp.BytesSingolaVar, LSBMSB, ValoreBinario)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(0, i + 1) = ValoreDecimale
                            FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Else
                        For i As Integer = 0 To (.Bp1Count - 1)
                            If .BpVirtuali Then
                                ValoreDecimale = i + 1
                                ValuesMatrix(0, i + 1) = ValoreDecimale
                                FormattedStringValuesMatrix(0, i + 1) = ValoreDecimale
                                BinaryValuesMatrix(0, i + 1) = CLng(ValoreDecimale)
                            Else
                                ' Own axis elements are addressed in BytesSingolaVar-sized steps,
                                ' as the values below: the axes fill BytesSingolaVar × (Bp1Count +
                                ' Bp2Count) bytes and the values follow right after them.
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, _
                                                              (.byte_inizio.QByte + (i + Offset) * .BytesSingolaVar), _
                                                              LSBMSB, _
                                                              ValoreBinario)
                                ValoreDecimale = Bintoing_X(ValoreBinario, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                ValuesMatrix(0, i + 1) = ValoreDecimale
                                FormattedStringValuesMatrix(0, i + 1) = FORMATTA_VALORE(ValoreDecimale, .riga(3).Format)
                                BinaryValuesMatrix(0, i + 1) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                            End If
                        Next
                        ' Offset advances by Bp1Count for a local X axis even when its points are
                        ' virtual. The virtual case is undone before the values are read.
                        Offset += .Bp1Count
                    End If

                    If .ArrayConAssiCondivisi Then
                        Dim OggettoAsseBp As OggettoDescrittoreClass
                        OggettoAsseBp = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For i As Integer = 0 To (OggettoAsseBp.Bp1Count - 1)
                            ' The shared Y axis is read from the descriptor at
                            ' Bp2SharedAxes_Index, element by element, with that descriptor's
                            ' width and riga(3) conversion.
                            GetBinValueOfCalibrationarray(OggettoAsseBp, CalibrationContent, OggettoAsseBp.byte_inizio.QByte + i * OggettoAsseBp.BytesSingolaVar, LSBMSB, ValoreBinario)
                            ValoreDecimale = Bintoing_X(ValoreBinario, OggettoAsseBp.riga(3).ParaDes1, OggettoAsseBp.riga(3).ParaDes2, OggettoAsseBp.riga(3).ParaDes3, OggettoAsseBp.riga(3).ParaDes4, OggettoAsseBp.BytesSingolaVar, OggettoAsseBp.Signed)
                            ValuesMatrix(1 + i, 0) = ValoreDecimale
                            FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, OggettoAsseBp.riga(3).Format)
                            BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Else
                        For i As Integer = 0 To (.Bp2Count - 1)
                            If .BpVirtuali Then
                                ValoreDecimale = i + 1
                                ValuesMatrix(1 + i, 0) = ValoreDecimale
                                FormattedStringValuesMatrix(1 + i, 0) = ValoreDecimale
                                BinaryValuesMatrix(1 + i, 0) = CLng(ValoreDecimale)
                            Else
                                ' Local Y axis element i is element Bp1Count + i of this array,
                                ' converted with riga(4).
                                GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, _
                                                              (.byte_inizio.QByte + (i + Offset) * .BytesSingolaVar), _
                                                              LSBMSB, _
                                                              ValoreBinario)
                                ValoreDecimale = Bintoing_X(ValoreBinario, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                                ValuesMatrix(1 + i, 0) = ValoreDecimale
                                FormattedStringValuesMatrix(1 + i, 0) = FORMATTA_VALORE(ValoreDecimale, .riga(4).Format)
                                BinaryValuesMatrix(1 + i, 0) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                            End If
                        Next
                        ' With local axes, Offset ends as Bp1Count + Bp2Count elements. With
                        ' shared axes it stays 0, so the values start at QByte.
                        Offset += .Bp2Count

                    End If

                    ' Virtual axes occupy no storage, so the value grid starts at element 0.
                    If .BpVirtuali Then Offset = 0 '0A
                    For i As Integer = 1 To .Bp2Count
                        For j As Integer = 1 To .Bp1Count
                            Dim PunteggioDiLettura As Integer
                            ' PunteggioDiLettura counts elements, not bytes. It is scaled by
                            ' BytesSingolaVar only when the address is passed on. With 2-byte
                            ' elements, Bp1Count 3 and Bp2Count 2 after local axes, cell (2, 1) is
                            ' element 5 + 3 + 0 = 8, which starts at QByte + 16.
                            PunteggioDiLettura = Offset
                            PunteggioDiLettura += ((i - 1) * .Bp1Count)
                            PunteggioDiLettura += (j - 1)

                            GetBinValueOfCalibrationarray(ArrayDescriptorObject, CalibrationContent, _
                                                          (.byte_inizio.QByte + PunteggioDiLettura * .BytesSingolaVar), _
                                                          LSBMSB, _
                                                          ValoreBinario)

                            ValoreDecimale = Bintoing_X(ValoreBinario, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)

                            ValuesMatrix(i, j) = ValoreDecimale
                            FormattedStringValuesMatrix(i, j) = FORMATTA_VALORE(ValoreDecimale, .riga(2).Format)
                            BinaryValuesMatrix(i, j) = SegnaBinario(CLng(ValoreBinario), ArrayDescriptorObject)
                        Next
                    Next


                    ' The corner label is " #\# " for virtual axes, otherwise "Y name \ X name",
                    ' stored with its surrounding spaces.
                    If .BpVirtuali Then
                        ValoreFormattato = " #\# "
                    Else
                        ValoreFormattato = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = ValoreFormattato

                ' This case and the 66, 69, 70 and 71 cases that follow contain no statements. For
                ' these codes the three ByRef grids are neither reallocated nor filled, so the
                ' caller keeps whatever it passed in.
                Case 6
                    '2D-NOASSFISSI

                Case 66
                    '2D-NOASSCOND

                Case 69
                    '3D-ASSCOND

                Case 70
                    '3D-ASSFISSO

                Case 71
                    '3D-NOASSFISSO

            End Select

        End With

    End Sub

End Module
