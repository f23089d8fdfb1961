' Writes an edited calibration table back into the raw calibration image and rebuilds the grids
' that display it. The single method reads engineering values from ValuesMatrix and turns each one
' into a raw integer with Ingtobin_X, using the conversion parameters of one descriptor row. It
' stores that integer in CalibrationContent at an offset from the descriptor's byte_inizio.QByte,
' then fills FormattedStringValuesMatrix with FORMATTA_VALORE text and BinaryValuesMatrix with
' SegnaBinario results. The descriptor's tipo picks the layout. One-dimensional tables keep the
' axis in row 0 and values in row 1; two-dimensional ones keep the first axis in row 0, the second
' axis in column 0, and cells from (1,1). Where an axis is virtual, equi-spaced or taken from
' another descriptor in OGGETTI_ARRAY, most layouts store no axis bytes of their own and place the
' cells at byte_inizio itself.
#Region " Option "

Option Explicit On
Option Strict On
Option Infer Off

#End Region


Imports System
Imports System.Data
Imports System.Text
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing


Partial Public Module ECTCalibrationMethods

    ''' <summary>
    ''' ValuesMatrix is the only input of engineering values: axis and cell numbers already in it
    ''' are encoded, while virtual and equi-spaced axes are generated here and written back into it.
    ''' CalibrationContent is patched in place and must already be long enough for every offset
    ''' used. A single-byte write past its end raises IndexOutOfRangeException.
    ''' Array.ConstrainedCopy raises ArgumentException and leaves the destination untouched for that
    ''' element. LSBMSB False stores multi-byte values most significant byte first; True keeps the
    ''' least significant byte first.
    ''' </summary>
    Public Sub SetIngMatrixOfCalibrationArray(ByVal ArrayDescriptorObject As OggettoDescrittoreClass, ByVal OGGETTI_ARRAY() As OggettoDescrittoreClass, ByRef CalibrationContent() As Byte, ByVal LSBMSB As Boolean, _
                                              ByRef ValuesMatrix(,) As Double, ByRef FormattedStringValuesMatrix(,) As String, ByRef BinaryValuesMatrix(,) As Long)
        Dim TmpStrFormat As String
        ' VirtualIndex counts elements, not bytes. It is the offset from byte_inizio at which cell
        ' values begin, left at 0 unless a branch stores its own axis bytes first.
        Dim VirtualIndex, Index1, RigaIndex, Index As Integer
        Dim ParamVarName As String
        ' var_dout holds the raw integer that Ingtobin_X returns for var_ding, and var_ding holds
        ' the engineering value being encoded.
        Dim var_dout As ULong
        Dim var_ding As Double

        With ArrayDescriptorObject

            ' Each group of tipo values shares one layout. Any tipo not listed, and the empty
            ' cases at the end, leave CalibrationContent and all three matrices as they were.
            Select Case .tipo

                ' Here row 0 holds only position numbers 1..N. The values in row 1 are packed with
                ' BytesSingolaVar bytes each from byte_inizio, with no axis block before them.
                Case Is = 60, 61

                    ' Preserve keeps the engineering values the caller put in ValuesMatrix, which
                    ' the loops below read. VB lets Preserve change only the last dimension, so
                    ' ValuesMatrix must arrive unallocated or already with two rows.
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ' The text and binary grids are reallocated without Preserve, so any earlier
                    ' contents are dropped and every cell shown is rebuilt by this call.
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ParamVarName = ""
                    ' Cell (0,0) is left as an empty header and cell (1,0) names the stored
                    ' quantity, taken from riga(3) in this layout.
                    FormattedStringValuesMatrix(0, 0) = ParamVarName
                    TmpStrFormat = " " & Trim(.riga(3).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)

                    For RigaIndex = 0 To .Bp1Count - 1
                        ' The axis row receives the position number in all three matrices. None of
                        ' it is encoded, so it costs no bytes in CalibrationContent.
                        ValuesMatrix(0, RigaIndex + 1) = RigaIndex + 1
                        FormattedStringValuesMatrix(0, RigaIndex + 1) = CStr(RigaIndex + 1)
                        BinaryValuesMatrix(0, RigaIndex + 1) = RigaIndex + 1
                        var_ding = ValuesMatrix(1, RigaIndex + 1)
                        ' The conversion for the stored values uses riga(3) parameters in this
                        ' layout, together with the descriptor's element width and signedness.
                        var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                        ' BitConverter gives the 8 bytes of the ULong in machine order, least
                        ' significant first on little-endian hosts. Resize keeps the first
                        ' BytesSingolaVar of them. For example, 0x1234 with width 2 becomes
                        ' {34,12}, and becomes {12,34} after the Reverse when LSBMSB is False.
                        Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                        Array.Resize(ba, .BytesSingolaVar)
                        If LSBMSB = False Then Array.Reverse(ba)
                        ' Element RigaIndex starts RigaIndex*BytesSingolaVar bytes after
                        ' byte_inizio. With width 2, the third value lands at QByte+4..QByte+5.
                        Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + (RigaIndex * .BytesSingolaVar), .BytesSingolaVar)
                        FormattedStringValuesMatrix(1, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                        BinaryValuesMatrix(1, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                    Next


                ' One-dimensional tables whose axis and values are stored one byte per element via
                ' CByte. Offsets therefore advance by 1 whatever BytesSingolaVar says.
                Case Is = 2, 62, 72 ' array monodimensionali con asse in ing

                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                    ' With shared axes the axis is encoded with the other descriptor's parameters,
                    ' width and signedness, and written at that descriptor's byte_inizio.
                    ' VirtualIndex is not set on this path, so it stays 0 and the values start at
                    ' this table's own byte_inizio.
                    If .ArrayConAssiCondivisi Then
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)

                        ' The loop runs over the shared descriptor's Bp1Count while the matrices
                        ' were sized from this table's Bp1Count. The shared count must therefore
                        ' not exceed it, or ValuesMatrix(0, RigaIndex + 1) goes out of range.
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex) = CByte(var_dout)
                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                        ParamVarName = " " & Trim(BpArrayDescriptorObject.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ParamVarName)

                        TmpStrFormat = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)

                    Else
                        ' A virtual axis gets the header "#", and its points are plain position
                        ' numbers rather than stored breakpoints.
                        If .BpVirtuali Then
                            ParamVarName = " # "
                        Else
                            ParamVarName = " " & Trim(.riga(3).VarName) & " "
                        End If
                        FormattedStringValuesMatrix(0, 0) = Trim(ParamVarName)
                        TmpStrFormat = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)

                        ' RangeCorrectionModeForEquiSpacedBP chooses between a stored axis (0) and
                        ' three ways of spreading N points over the one-byte raw range (1 to 3).
                        ' For any other value the axis row is left as passed in and VirtualIndex
                        ' stays 0.
                        Select Case ArrayDescriptorObject.RangeCorrectionModeForEquiSpacedBP

                            Case 0
                                ' Mode 0 stores the axis. Real breakpoints are encoded from row 0
                                ' into the bytes right after byte_inizio. Virtual ones become 1..N
                                ' in the grids and are never written.
                                For RigaIndex = 0 To .Bp1Count - 1
                                    If .BpVirtuali Then
                                        var_ding = CDbl(RigaIndex + 1)
                                        ValuesMatrix(0, RigaIndex + 1) = var_ding
                                        FormattedStringValuesMatrix(0, RigaIndex + 1) = CStr(var_ding)
                                        BinaryValuesMatrix(0, RigaIndex + 1) = CLng(var_ding)
                                    Else
                                        var_ding = ValuesMatrix(0, RigaIndex + 1)
                                        var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                        CalibrationContent(.byte_inizio.QByte + RigaIndex) = CByte(var_dout)
                                        FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                                        BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                                    End If
                                Next
                                ' Values follow the Bp1Count axis bytes. For a virtual axis this
                                ' is undone by the BpVirtuali check after the Select, since no
                                ' axis bytes were written.
                                VirtualIndex = .Bp1Count

                            Case Is = 1
                                With .riga(3)

                                    ' The span is the engineering distance between raw 0 and raw
                                    ' 255, read through Bintoing_X with the axis (riga(3))
                                    ' parameters as an unsigned single byte, split into Bp1Count
                                    ' equal steps.
                                    Dim div As Double = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / ArrayDescriptorObject.Bp1Count
                                    ' Mode 1 starts one step above the raw-0 value, so the last
                                    ' point reaches the raw-255 value. With ends 0 and 100 and N =
                                    ' 4, the step is 25 and the points are 25, 50, 75, 100.
                                    var_ding = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) + div
                                    For RigaIndex = 0 To ArrayDescriptorObject.Bp1Count - 1

                                        ValuesMatrix(0, RigaIndex + 1) = var_ding
                                        FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .Format)
                                        ' Equi-spaced axis points are encoded only to fill
                                        ' BinaryValuesMatrix, always as one unsigned byte. They
                                        ' are not written to CalibrationContent.
                                        BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(Ingtobin_X(var_ding, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)), ArrayDescriptorObject)
                                        var_ding += div

                                    Next
                                    ' No axis bytes exist in this mode, so values start at
                                    ' byte_inizio.
                                    VirtualIndex = 0

                                End With

                            Case Is = 2

                                With .riga(3)

                                    ' Mode 2 uses the same step as mode 1 but starts at the raw-0
                                    ' value. With ends 0 and 100 and N = 4 this gives 0, 25, 50,
                                    ' 75, so the raw-255 end is never reached.
                                    Dim step_size As Double = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / ArrayDescriptorObject.Bp1Count
                                    var_ding = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                                    For RigaIndex = 0 To ArrayDescriptorObject.Bp1Count - 1

                                        ValuesMatrix(0, RigaIndex + 1) = var_ding
                                        FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .Format)
                                        BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(Ingtobin_X(var_ding, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)), ArrayDescriptorObject)
                                        var_ding += step_size

                                    Next
                                    VirtualIndex = 0

                                End With

                            Case Is = 3

                                With .riga(3)

                                    ' Mode 3 divides the span by N-1 so both ends are included.
                                    ' With ends 0 and 100 and N = 4 the points are 0, 33.33,
                                    ' 66.67, 100. A Bp1Count of 1 divides by zero, which gives an
                                    ' infinite Double step rather than an exception.
                                    Dim step_size As Double = (Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / (ArrayDescriptorObject.Bp1Count - 1)
                                    var_ding = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                                    For RigaIndex = 0 To ArrayDescriptorObject.Bp1Count - 1

                                        ValuesMatrix(0, RigaIndex + 1) = var_ding
                                        FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .Format)
                                        BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(Ingtobin_X(var_ding, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)), ArrayDescriptorObject)
                                        var_ding += step_size

                                    Next
                                    VirtualIndex = 0

                                End With

                        End Select
                    End If
                    ' A virtual axis has no bytes, so values start at byte_inizio whatever an
                    ' earlier branch set.
                    If .BpVirtuali Then VirtualIndex = 0
                    For RigaIndex = 0 To .Bp1Count - 1
                        var_ding = ValuesMatrix(1, RigaIndex + 1)
                        ' Cell values use riga(2) parameters, while the axis uses riga(3).
                        var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        ' Single byte per value, at byte_inizio + VirtualIndex + RigaIndex. With a
                        ' stored axis of 5 points, the first value goes to QByte+5.
                        CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                        FormattedStringValuesMatrix(1, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                        BinaryValuesMatrix(1, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                    Next


                Case Is = 7, 67

                    ' asse condiviso - caso generale
                    '  1 2 3 4
                    ' |X|X|X|X|
                    ' |B|a|s|e| 
                    ' |:|X|X|X|
                    ' |A|X|X|X|
                    '
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ' The format and binary grids are rebuilt from scratch. The diagram above
                    ' shows the axis row followed by the value row.
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)

                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    If .ArrayConAssiCondivisi Then
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                        ' As in the other shared branches, the axis is encoded with the shared
                        ' descriptor's parameters and written into its own byte block.
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex) = CByte(var_dout)
                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                        ParamVarName = " " & Trim(BpArrayDescriptorObject.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ParamVarName)

                        TmpStrFormat = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)

                    Else
                        ' This layout has no virtual or equi-spaced option: the axis is always
                        ' taken from row 0 of ValuesMatrix and stored.
                        ParamVarName = " " & Trim(.riga(3).VarName) & " "
                        FormattedStringValuesMatrix(0, 0) = Trim(ParamVarName)
                        TmpStrFormat = " " & Trim(.riga(2).VarName) & " "
                        FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)
                        For RigaIndex = 0 To .Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                            CalibrationContent(.byte_inizio.QByte + RigaIndex) = CByte(var_dout)
                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    End If
                    ' Unlike the other layouts, the value block always starts Bp1Count bytes after
                    ' byte_inizio, even when the axis bytes were written to the shared
                    ' descriptor's block instead.
                    VirtualIndex = .Bp1Count
                    For RigaIndex = 0 To .Bp1Count - 1
                        var_ding = ValuesMatrix(1, RigaIndex + 1)
                        var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                        FormattedStringValuesMatrix(1, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                        BinaryValuesMatrix(1, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                    Next

                ' One-dimensional tables whose axis and values are stored BytesSingolaVar bytes
                ' per element, in the byte order chosen by LSBMSB.
                Case Is = 4, 64, 74 ' array monodimensionali con asse bp
                    ReDim Preserve ValuesMatrix(1, .Bp1Count)
                    ReDim FormattedStringValuesMatrix(1, .Bp1Count)
                    ReDim BinaryValuesMatrix(1, .Bp1Count)
                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)

                    If .BpVirtuali Then
                        ParamVarName = " # "
                    Else
                        ParamVarName = " " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = Trim(ParamVarName)
                    TmpStrFormat = " " & Trim(.riga(2).VarName) & " "
                    FormattedStringValuesMatrix(1, 0) = Trim(TmpStrFormat)

                    If .ArrayConAssiCondivisi Then
                        ' The shared axis is packed with the other descriptor's element width. Its
                        ' elements are therefore spaced by that width inside that descriptor's
                        ' block.
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                            Array.Resize(ba, BpArrayDescriptorObject.BytesSingolaVar)
                            If LSBMSB = False Then Array.Reverse(ba)
                            Array.ConstrainedCopy(ba, 0, CalibrationContent, BpArrayDescriptorObject.byte_inizio.QByte + (RigaIndex * BpArrayDescriptorObject.BytesSingolaVar), BpArrayDescriptorObject.BytesSingolaVar)

                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)

                        Next

                    Else
                        ' A virtual axis writes nothing. A stored one is packed element by element
                        ' from byte_inizio, so it takes Bp1Count*BytesSingolaVar bytes.
                        For RigaIndex = 0 To .Bp1Count - 1
                            If .BpVirtuali Then
                                var_ding = CDbl(RigaIndex + 1)
                                ValuesMatrix(0, RigaIndex + 1) = var_ding
                                FormattedStringValuesMatrix(0, RigaIndex + 1) = CStr(var_ding)
                                BinaryValuesMatrix(0, RigaIndex + 1) = CLng(var_ding)
                            Else
                                var_ding = ValuesMatrix(0, RigaIndex + 1)
                                var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                                Array.Resize(ba, .BytesSingolaVar)
                                If LSBMSB = False Then Array.Reverse(ba)
                                Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + (RigaIndex * .BytesSingolaVar), .BytesSingolaVar)

                                FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                                BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                            End If
                        Next
                        ' Only the non-shared path reserves axis space. After the shared path
                        ' VirtualIndex is still 0, so values start at byte_inizio.
                        VirtualIndex = .Bp1Count
                    End If

                    If .BpVirtuali Then VirtualIndex = 0
                    For RigaIndex = 0 To .Bp1Count - 1
                        var_ding = ValuesMatrix(1, RigaIndex + 1)
                        var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                        Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                        Array.Resize(ba, .BytesSingolaVar)
                        If LSBMSB = False Then Array.Reverse(ba)
                        ' VirtualIndex is an element count and is multiplied by the width. With
                        ' Bp1Count = 3 and width 2, the axis fills QByte..QByte+5 and values go to
                        ' QByte+6, +8 and +10.
                        Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + ((RigaIndex + VirtualIndex) * .BytesSingolaVar), .BytesSingolaVar)
                        FormattedStringValuesMatrix(1, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                        BinaryValuesMatrix(1, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                    Next


                ' Two-dimensional tables stored one byte per element. Breakpoints of the first
                ' axis (riga(3)) run along row 0, breakpoints of the second axis (riga(4)) down
                ' column 0, and cell values (riga(2)) fill rows 1..Bp2Count, columns 1..Bp1Count.
                Case Is = 3, 63, 73 ' matrici t123 o t12

                    ' Upper bounds are Bp2Count+1 and Bp1Count+1, so each grid has one more row
                    ' and column than the loops fill. Preserve still needs the incoming first
                    ' dimension to match.
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)

                    If Not .Equispaziato Then
                        ' Non-equi-spaced axes are laid out first axis, then second axis, then
                        ' cells. VirtualIndex accumulates the stored axis lengths so each block
                        ' follows the previous one.
                        VirtualIndex = 0
                        ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                        If .ArrayConAssiCondivisi Then
                            Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                            BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                            For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                                var_ding = ValuesMatrix(0, RigaIndex + 1)
                                var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                                ' On the shared path VirtualIndex is still 0 here, so the axis
                                ' lands at the start of the shared descriptor's block.
                                CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                                FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                                BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                            Next
                        Else
                            For RigaIndex = 0 To .Bp1Count - 1
                                If .BpVirtuali Then
                                    var_ding = CDbl(RigaIndex + 1)
                                    ValuesMatrix(0, RigaIndex + 1) = var_ding
                                    FormattedStringValuesMatrix(0, RigaIndex + 1) = CStr(var_ding)
                                    BinaryValuesMatrix(0, RigaIndex + 1) = CLng(var_ding)
                                Else
                                    var_ding = ValuesMatrix(0, RigaIndex + 1)
                                    var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                    CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                                    FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                                    BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                                End If
                            Next
                            ' The increment happens even for a virtual axis; the BpVirtuali check
                            ' before the cell loop resets it to 0.
                            VirtualIndex += .Bp1Count
                        End If
                        ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                        If .ArrayConAssiCondivisi Then
                            Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                            ' The second axis comes from the descriptor at Bp2SharedAxes_Index.
                            ' That descriptor's Bp1Count and riga(3) describe it, because it is
                            ' itself stored as a one-axis object.
                            BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                            For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                                var_ding = ValuesMatrix(RigaIndex + 1, 0)
                                var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                                CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                                FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                                BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                            Next
                        Else
                            For RigaIndex = 0 To .Bp2Count - 1
                                If .BpVirtuali Then
                                    var_ding = CDbl(RigaIndex + 1)
                                    ValuesMatrix(RigaIndex + 1, 0) = var_ding
                                    FormattedStringValuesMatrix(RigaIndex + 1, 0) = CStr(var_ding)
                                    BinaryValuesMatrix(RigaIndex + 1, 0) = CLng(var_ding)
                                Else
                                    var_ding = ValuesMatrix(RigaIndex + 1, 0)
                                    ' The own second axis is encoded with riga(4) parameters and
                                    ' written after the first axis's bytes.
                                    var_dout = Ingtobin_X(var_ding, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                                    CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                                    FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, .riga(4).Format)
                                    BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                                End If
                            Next
                            VirtualIndex += .Bp2Count
                        End If
                    Else
                        ' Equi-spaced matrices store no axis bytes: both axes are generated from
                        ' the raw 0..255 range of their rows and the cells begin at byte_inizio.
                        VirtualIndex = 0
                        'Calcola l'incremento del # degli step per tutte le colonne
                        ' Caso  equispaziato numero degli step
                        With .riga(3)
                            ' CInt rounds the engineering span to a whole number, using banker's
                            ' rounding, before dividing by N-1. A span of 99.6 with Bp1Count = 5
                            ' becomes 100/4 = 25, giving points 0, 25, 50, 75, 100 above the raw-0
                            ' value.
                            Dim cStepDiff As Double = CInt(Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / CDbl(ArrayDescriptorObject.Bp1Count - 1)
                            var_ding = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                            For RigaIndex = 0 To ArrayDescriptorObject.Bp1Count - 1
                                ValuesMatrix(0, RigaIndex + 1) = var_ding
                                FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .Format)
                                BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(Ingtobin_X(var_ding, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)), ArrayDescriptorObject)
                                var_ding += cStepDiff
                            Next
                            'ass2
                        End With
                        'caso eq
                        With .riga(4)
                            ' Same construction for the second axis down column 0, using riga(4)
                            ' and Bp2Count.
                            Dim cStepDiff As Double = CInt(Bintoing_X(255, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False) - Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)) / CDbl(ArrayDescriptorObject.Bp2Count - 1)
                            var_ding = Bintoing_X(0, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)
                            For RigaIndex = 0 To ArrayDescriptorObject.Bp2Count - 1
                                ValuesMatrix(RigaIndex + 1, 0) = var_ding
                                FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, .Format)
                                BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(Ingtobin_X(var_ding, .ParaDes1, .ParaDes2, .ParaDes3, .ParaDes4, 1, False)), ArrayDescriptorObject)
                                var_ding += cStepDiff
                            Next
                        End With
                    End If

                    ' A virtual axis pair stores nothing, so cells start at byte_inizio even
                    ' though the axis loops advanced VirtualIndex.
                    If .BpVirtuali Then VirtualIndex = 0
                    For Index1 = 1 To .Bp2Count
                        For RigaIndex = 1 To .Bp1Count
                            ' Cells are stored row by row with Bp1Count bytes per row. With
                            ' Bp1Count = 4, Bp2Count = 3 and both axes stored (VirtualIndex 7),
                            ' cell (2,3) goes to QByte+7+4+2 = QByte+13.
                            Index = .byte_inizio.QByte + VirtualIndex
                            Index += (Index1 - 1) * .Bp1Count
                            Index += (RigaIndex - 1)
                            var_ding = ValuesMatrix(Index1, RigaIndex)
                            var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                            CalibrationContent(Index) = CByte(var_dout)
                            FormattedStringValuesMatrix(Index1, RigaIndex) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                            BinaryValuesMatrix(Index1, RigaIndex) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Next

                    If .BpVirtuali Then
                        ' The corner header reads "second axis \ first axis". It is not trimmed
                        ' here, unlike the one-dimensional headers, so its padding spaces reach
                        ' the grid.
                        ParamVarName = " #\# "
                    Else
                        ParamVarName = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If
                    FormattedStringValuesMatrix(0, 0) = ParamVarName

                ' Two-dimensional tables stored one byte per element with no virtual or
                ' equi-spaced handling. Both axes always come from ValuesMatrix and are stored
                ' unless shared.
                Case Is = 8, 68 ' matrice asse condiviso 
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ' Starts at 0 so the first axis is written right at byte_inizio. Each own axis
                    ' then moves the cell block further along.
                    VirtualIndex = 0


                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    If .ArrayConAssiCondivisi Then
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Else
                        For RigaIndex = 0 To .Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                            CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                            ' In this layout the first-axis labels are trimmed.
                            FormattedStringValuesMatrix(0, RigaIndex + 1) = Trim(StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format))
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                        VirtualIndex += .Bp1Count
                    End If
                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    If .ArrayConAssiCondivisi Then
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(RigaIndex + 1, 0)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            CalibrationContent(BpArrayDescriptorObject.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                            FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Else

                        For RigaIndex = 0 To .Bp2Count - 1
                            var_ding = ValuesMatrix(RigaIndex + 1, 0)
                            var_dout = Ingtobin_X(var_ding, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                            CalibrationContent(.byte_inizio.QByte + RigaIndex + VirtualIndex) = CByte(var_dout)
                            ' In this layout each second-axis label gets a trailing backslash,
                            ' matching the "second \ first" corner header.
                            FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, .riga(4).Format) & "\"
                            BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                        VirtualIndex += .Bp2Count
                    End If
                    ' Same row-major, one-byte cell layout as types 3, 63 and 73. Because there is
                    ' no BpVirtuali reset here, VirtualIndex always reflects the own axes written
                    ' above.
                    For Index1 = 1 To .Bp2Count
                        For RigaIndex = 1 To .Bp1Count
                            Index = .byte_inizio.QByte + VirtualIndex
                            Index += (Index1 - 1) * .Bp1Count
                            Index += (RigaIndex - 1)
                            var_ding = ValuesMatrix(Index1, RigaIndex)
                            var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                            CalibrationContent(Index) = CByte(var_dout)
                            FormattedStringValuesMatrix(Index1, RigaIndex) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                            BinaryValuesMatrix(Index1, RigaIndex) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Next

                    ParamVarName = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    FormattedStringValuesMatrix(0, 0) = ParamVarName

                ' Two-dimensional tables stored BytesSingolaVar bytes per element in LSBMSB order.
                ' The layout is first axis, then second axis, then cells, all counted in elements.
                Case Is = 5, 65, 75 ' matrice t12
                    ReDim Preserve ValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim FormattedStringValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ReDim BinaryValuesMatrix(.Bp2Count + 1, .Bp1Count + 1)
                    ' Element offsets, not byte offsets, are kept in VirtualIndex. They are
                    ' multiplied by the width when the copy offset is formed.
                    VirtualIndex = 0

                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    If .ArrayConAssiCondivisi Then
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp1SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(0, RigaIndex + 1)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            ' Shared axes are packed at the shared descriptor's own block and
                            ' width, with no VirtualIndex. This table's cells then start at its
                            ' own byte_inizio.
                            Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                            Array.Resize(ba, BpArrayDescriptorObject.BytesSingolaVar)
                            If LSBMSB = False Then Array.Reverse(ba)
                            Array.ConstrainedCopy(ba, 0, CalibrationContent, BpArrayDescriptorObject.byte_inizio.QByte + (RigaIndex * BpArrayDescriptorObject.BytesSingolaVar), BpArrayDescriptorObject.BytesSingolaVar)

                            FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next

                    Else
                        For RigaIndex = 0 To .Bp1Count - 1
                            If .BpVirtuali Then
                                var_ding = CDbl(RigaIndex + 1)
                                ValuesMatrix(0, RigaIndex + 1) = var_ding
                                FormattedStringValuesMatrix(0, RigaIndex + 1) = CStr(var_ding)
                                BinaryValuesMatrix(0, RigaIndex + 1) = CLng(var_ding)
                            Else
                                var_ding = ValuesMatrix(0, RigaIndex + 1)
                                var_dout = Ingtobin_X(var_ding, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                                Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                                Array.Resize(ba, .BytesSingolaVar)

                                If LSBMSB = False Then Array.Reverse(ba)

                                ' With a virtual first axis VirtualIndex is 0 here, but this
                                ' branch is skipped for virtual axes, so stored first-axis
                                ' elements always begin at byte_inizio.
                                Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + ((RigaIndex + VirtualIndex) * .BytesSingolaVar), .BytesSingolaVar)

                                FormattedStringValuesMatrix(0, RigaIndex + 1) = StringModule.FORMATTA_VALORE(var_ding, .riga(3).Format)
                                BinaryValuesMatrix(0, RigaIndex + 1) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)

                            End If



                        Next
                        ' The increment counts elements even when the first axis was virtual; the
                        ' BpVirtuali check before the cell loop clears it.
                        VirtualIndex += .Bp1Count
                    End If
                    ' SETTA GLI ASSI SULLE CELLE RC(0,0), RC(0,1) e RC(0,2)
                    If .ArrayConAssiCondivisi Then
                        Dim BpArrayDescriptorObject As OggettoDescrittoreClass
                        BpArrayDescriptorObject = OGGETTI_ARRAY(ArrayDescriptorObject.Bp2SharedAxes_Index)
                        For RigaIndex = 0 To BpArrayDescriptorObject.Bp1Count - 1
                            var_ding = ValuesMatrix(RigaIndex + 1, 0)
                            var_dout = Ingtobin_X(var_ding, BpArrayDescriptorObject.riga(3).ParaDes1, BpArrayDescriptorObject.riga(3).ParaDes2, BpArrayDescriptorObject.riga(3).ParaDes3, BpArrayDescriptorObject.riga(3).ParaDes4, BpArrayDescriptorObject.BytesSingolaVar, BpArrayDescriptorObject.Signed)
                            Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                            Array.Resize(ba, BpArrayDescriptorObject.BytesSingolaVar)
                            If LSBMSB = False Then Array.Reverse(ba)
                            Array.ConstrainedCopy(ba, 0, CalibrationContent, BpArrayDescriptorObject.byte_inizio.QByte + (RigaIndex * BpArrayDescriptorObject.BytesSingolaVar), BpArrayDescriptorObject.BytesSingolaVar)

                            FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, BpArrayDescriptorObject.riga(3).Format)
                            BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Else
                        For RigaIndex = 0 To .Bp2Count - 1
                            If .BpVirtuali Then
                                var_ding = CDbl(RigaIndex + 1)
                                ValuesMatrix(RigaIndex + 1, 0) = var_ding
                                FormattedStringValuesMatrix(RigaIndex + 1, 0) = CStr(var_ding)
                                BinaryValuesMatrix(RigaIndex + 1, 0) = CLng(var_ding)
                            Else
                                var_ding = ValuesMatrix(RigaIndex + 1, 0)
                                ' The second axis uses riga(4) parameters and starts right after
                                ' the Bp1Count first-axis elements.
                                var_dout = Ingtobin_X(var_ding, .riga(4).ParaDes1, .riga(4).ParaDes2, .riga(4).ParaDes3, .riga(4).ParaDes4, .BytesSingolaVar, .Signed)
                                Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                                Array.Resize(ba, .BytesSingolaVar)
                                If LSBMSB = False Then Array.Reverse(ba)
                                Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + ((RigaIndex + VirtualIndex) * .BytesSingolaVar), .BytesSingolaVar)
                                FormattedStringValuesMatrix(RigaIndex + 1, 0) = StringModule.FORMATTA_VALORE(var_ding, .riga(4).Format)
                                BinaryValuesMatrix(RigaIndex + 1, 0) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                            End If
                        Next
                        ' After both own axes, VirtualIndex equals Bp1Count + Bp2Count elements,
                        ' where the cell block begins.
                        VirtualIndex += .Bp2Count
                    End If


                    ' Virtual axes occupy no bytes, so the cells begin at element 0.
                    If .BpVirtuali Then VirtualIndex = 0
                    For Index1 = 1 To .Bp2Count
                        For RigaIndex = 1 To .Bp1Count
                            ' Index is the element number from byte_inizio, laid out row by row
                            ' with Bp1Count elements per row. Unlike the one-byte matrices,
                            ' byte_inizio is added only when the byte offset is formed.
                            Index = VirtualIndex
                            Index += (Index1 - 1) * .Bp1Count
                            Index += (RigaIndex - 1)
                            var_ding = ValuesMatrix(Index1, RigaIndex)
                            var_dout = Ingtobin_X(var_ding, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                            Dim ba() As Byte = BitConverter.GetBytes(var_dout)
                            Array.Resize(ba, .BytesSingolaVar)
                            If LSBMSB = False Then Array.Reverse(ba)
                            ' The byte offset is element number times width. With Bp1Count = 3,
                            ' Bp2Count = 2, width 2 and stored axes (VirtualIndex 5), cell (2,1)
                            ' is element 5+3+0 = 8, at QByte+16.
                            Array.ConstrainedCopy(ba, 0, CalibrationContent, .byte_inizio.QByte + (Index * .BytesSingolaVar), .BytesSingolaVar)

                            FormattedStringValuesMatrix(Index1, RigaIndex) = StringModule.FORMATTA_VALORE(var_ding, .riga(2).Format)
                            BinaryValuesMatrix(Index1, RigaIndex) = SegnaBinario(CLng(var_dout), ArrayDescriptorObject)
                        Next
                    Next

                    If .BpVirtuali Then
                        ParamVarName = " #\# "
                    Else
                        ParamVarName = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
                    End If
                    ' Corner header "second axis \ first axis", or "#\#" for virtual axes, stored
                    ' untrimmed.
                    FormattedStringValuesMatrix(0, 0) = ParamVarName

                ' These types are accepted but do nothing, leaving the bytes and all three
                ' matrices unchanged.
                Case Is = 6
                Case Is = 66
                Case Is = 69
                Case Is = 70
                Case Is = 71
            End Select
        End With
    End Sub


End Module
