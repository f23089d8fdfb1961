' Turns an edit at a (row, col) position of a calibration grid into a write of one byte or one
' 16-bit word in that grid's memory buffer, then sends the same value to the vector display for
' that cell. Every writer starts from the descriptor's byte_inizio.QByte and adds an element
' index, doubled for words; the methods differ only in how row and col map to that index and which
' positions they skip. Word writers first split the value with SplitIntToBytes, using the LSBMSB
' setting of the device named in the grid's state, and return silently on a conversion error.
' Depending on the method, row 0 and column 0 map either to Bp1Count and Bp2Count blocks stored
' before the cells or to nothing. gridIndex selects the editor, the grid state, the buffer and the
' display together, and the buffer is always written before the display is updated. A small helper
' shows a text in a dialog.
Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' Writes one byte to a single-row vector at QByte + (col - 1). Row does not change where the
    ''' byte lands; it only picks the display cell to refresh. For example, col = 4 writes at QByte
    ''' + 3.
    ''' </summary>
    Public Sub WriteRowByteByValue(ByVal gridIndex As Integer, ByVal descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        ' Only the first byte of this 11-byte buffer is filled and copied.
        Dim buffer As Byte() = New Byte(10) {}

        ' Column 0 has no storage slot in this layout. Returning here means neither the buffer nor
        ' the display is touched.
        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor
            rowBase = 0
            ' CByte raises an OverflowException for values above 255, so an out-of-range value
            ' stops the method before anything is written or displayed.
            byteValue = CByte(value)
            buffer(0) = byteValue
            ' rowBase stays 0, so no row stride is added and every row shares the same address for
            ' a given column.
            CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
            ' The display is refreshed only after the buffer write, so the grid shows what memory
            ' now holds.
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
        End With
    End Sub

    ''' <summary>
    ''' Word version of the single-row write. Element col - 1 is scaled by 2 bytes, so col = 3
    ''' writes QByte + 4 and QByte + 5. Row is only passed on to the display.
    ''' </summary>
    Public Sub WriteRowWordChecked(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim wordValue As Integer
        ' Only 2 bytes of this buffer are copied into memory.
        Dim buffer As Byte() = New Byte(10) {}
        Dim address As Integer
        Dim convError As Boolean

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor
            rowBase = 0
            ' CInt raises an OverflowException when value exceeds Integer.MaxValue, before any
            ' splitting or writing happens.
            wordValue = CInt(value)
            ' Splits the integer into buffer bytes following the LSBMSB setting of the device
            ' named in this grid's state, looked up through the first server node of the grid's
            ' editor. convError reports a failure.
            SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
            ' On a conversion error neither memory nor display is changed, so the two stay in
            ' step.
            If convError Then Exit Sub

            address = .byte_inizio.QByte + (colIndex + rowBase) * 2
            CopyToMemoryBuffer(gridIndex, address, buffer, 2)
            ' The display receives the whole integer, not the split bytes.
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
        End With

    End Sub

    ''' <summary>
    ''' Uses the same addressing as WriteRowByteByValue: one byte at QByte + (col - 1) for any row,
    ''' with column 0 ignored.
    ''' </summary>
    Public Sub WriteRowByteAtStart(ByVal gridIndex As Integer, ByVal descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        Dim buffer As Byte() = New Byte(10) {}

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If


        With descriptor
            rowBase = 0
            byteValue = CByte(value)
            buffer(0) = byteValue
            CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
        End With

    End Sub

    ''' <summary>
    ''' Writes one byte into a row-major matrix with no leading blocks, at index (row - 1) *
    ''' Bp1Count + (col - 1). For example, Bp1Count = 5, row 2, col 3 gives QByte + 7.
    ''' </summary>
    Public Sub WriteCellByte(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim byteValue As Byte
        Dim buffer(10) As Byte

        With descriptor
            offset = 0

            ' A row or column of 0 or less falls outside the matrix, so both the write and the
            ' display update are skipped.
            If row > 0 And col > 0 Then
                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Word write into a single-row vector that ignores row 0 as well as column 0. Every other row
    ''' maps to QByte + (col - 1) * 2.
    ''' </summary>
    Public Sub WriteRowWordWhenSet(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim wordValue As Integer
        Dim buffer As Byte() = New Byte(10) {}
        Dim address As Integer
        Dim convError As Boolean

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor

            ' Case 0 is empty, so row 0 falls through to End Select with no write and no display
            ' update.
            Select Case row
                Case 0
                Case Else

                    rowBase = 0
                    wordValue = CInt(value)

                    SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                    If convError Then Exit Sub

                    address = .byte_inizio.QByte + (colIndex + rowBase) * 2

                    CopyToMemoryBuffer(gridIndex, address, buffer, 2)

                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Word write into a row-major matrix. The element index (row - 1) * Bp1Count + (col - 1) is
    ''' doubled to get the byte address. For example, Bp1Count = 5, row 2, col 3 gives index 7, so
    ''' bytes QByte + 14 and QByte + 15.
    ''' </summary>
    Public Sub WriteCellWord(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim wordValue As Integer
        Dim buffer(10) As Byte
        Dim address As Integer
        Dim convError As Boolean

        With descriptor
            offset = 0

            If row > 0 And col > 0 Then
                wordValue = CInt(value)


                SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                If convError Then Exit Sub

                ' offset stays 0, so the matrix starts directly at QByte with nothing stored
                ' before it.
                address = .byte_inizio.QByte + (((row - 1) * .Bp1Count + (col - 1) + offset) * 2)
                CopyToMemoryBuffer(gridIndex, address, buffer, 2)

                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Byte write for a single-row vector that skips row 0 and column 0. All other rows land on
    ''' QByte + (col - 1).
    ''' </summary>
    Public Sub WriteRowByteWhenSet(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        Dim buffer As Byte() = New Byte(10) {}

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If


        With descriptor

            Select Case row
                Case 0
                Case Else
                    rowBase = 0
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End Select

        End With
    End Sub


    ''' <summary>
    ''' Uses the same matrix addressing as WriteCellByte: one byte at QByte + (row - 1) * Bp1Count +
    ''' (col - 1), skipped when row or column is 0.
    ''' </summary>
    Public Sub WriteCellByteFromOne(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim byteValue As Byte
        Dim buffer(10) As Byte

        With descriptor
            offset = 0

            If row > 0 And col > 0 Then
                offset = 0
                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Single-row byte write that accepts every row, including row 0. Only column 0 is rejected, by
    ''' the check below.
    ''' </summary>
    Public Sub WriteRowByteLinear(ByVal gridIndex As Integer, ByVal descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        Dim buffer As Byte() = New Byte(10) {}

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor
            ' This Select has only Case Else, so it always runs and does not filter on col.
            Select Case col
                Case Else
                    rowBase = 0
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End Select

        End With

    End Sub

    ''' <summary>
    ''' Uses the same byte addressing as WriteCellByte; a row or column of 0 writes nothing.
    ''' </summary>
    Public Sub WriteCellByteIndexed(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim byteValue As Byte
        Dim buffer(10) As Byte

        With descriptor
            offset = 0

            If row > 0 And col > 0 Then
                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Word write for a single-row vector. Row 0 and column 0 are ignored; other rows write at
    ''' QByte + (col - 1) * 2.
    ''' </summary>
    Public Sub WriteRowWordGuarded(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim wordValue As Integer
        Dim buffer As Byte() = New Byte(10) {}
        Dim address As Integer
        Dim convError As Boolean
        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If


        With descriptor
            Select Case row
                Case 0
                Case Else
                    rowBase = 0
                    wordValue = CInt(value)

                    SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                    If convError Then Exit Sub

                    address = .byte_inizio.QByte + (colIndex + rowBase) * 2

                    CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
            End Select

        End With
    End Sub


    ''' <summary>
    ''' Same addressing as WriteCellWord: one word at element (row - 1) * Bp1Count + (col - 1). It
    ''' is skipped on row or column 0 and on a conversion error.
    ''' </summary>
    Public Sub WriteCellWordChecked(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim wordValue As Integer
        Dim buffer(10) As Byte
        Dim address As Integer
        Dim convError As Boolean

        With descriptor
            offset = 0

            If row > 0 And col > 0 Then
                wordValue = CInt(value)


                SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                If convError Then Exit Sub

                address = .byte_inizio.QByte + (((row - 1) * .Bp1Count + (col - 1) + offset) * 2)
                CopyToMemoryBuffer(gridIndex, address, buffer, 2)

                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Byte write whose layout depends on RangeCorrectionModeForEquiSpacedBP. Mode 0 holds two
    ''' vectors of Bp1Count bytes, with row 0 in the first and every other row in the second. Modes
    ''' 1 to 3 hold one vector and ignore row 0. Any other mode writes nothing.
    ''' </summary>
    Public Sub WriteRowByteByCorrectionMode(ByVal gridIndex As Integer, ByVal descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        Dim buffer As Byte() = New Byte(10) {}

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor

            Select Case .RangeCorrectionModeForEquiSpacedBP
                Case 0
                    Select Case row
                        Case 0
                            ' Row 0 uses the first Bp1Count bytes, starting at QByte.
                            rowBase = 0
                            byteValue = CByte(value)
                            buffer(0) = byteValue
                            CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                        Case Else
                            ' Skips the Bp1Count bytes used by row 0. For example, Bp1Count = 6,
                            ' row 1, col 2 gives QByte + 6 + 1 = QByte + 7.
                            rowBase = .Bp1Count
                            byteValue = CByte(value)
                            buffer(0) = byteValue
                            CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                    End Select
                ' These modes keep no row-0 block, so other rows start right at QByte.
                Case 1, 2, 3
                    Select Case row
                        Case 0
                            Exit Sub
                        Case Else
                            rowBase = 0
                            byteValue = CByte(value)
                            buffer(0) = byteValue
                            CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                    End Select
                ' Modes outside 0 to 3 leave memory and display untouched.
                Case Else
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Byte write for tables with leading blocks. First come Bp1Count bytes indexed by column for
    ''' row 0, then Bp2Count bytes indexed by row for column 0, then the row-major cells. The
    ''' Equispaziato and ThreeD_type flags choose between this layout, the same layout shifted by
    ''' one byte, and a cells-only layout.
    ''' </summary>
    Public Sub WriteByteByLayout(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim byteValue As Byte
        Dim buffer(10) As Byte


        With descriptor
            If .Equispaziato = False And .ThreeD_type = False Then
                offset = 0
                ' The corner cell (0, 0) has no storage in this layout.
                If row = 0 And col = 0 Then Exit Sub
                If row = 0 Then
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (col - 1) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                ElseIf col = 0 Then
                    ' Column-0 entries follow the Bp1Count row-0 bytes. For example, Bp1Count = 4,
                    ' row 3 gives QByte + 4 + 2 = QByte + 6.
                    offset = offset + .Bp1Count
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (row - 1) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                Else

                    ' Cells start after both leading blocks. For example, Bp1Count = 4, Bp2Count =
                    ' 3, row 2, col 3 gives offset 7 plus index 1 * 4 + 2 = 6, so QByte + 13.
                    offset = offset + .Bp1Count
                    offset = offset + .Bp2Count

                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                End If
            ElseIf .Equispaziato = False And .ThreeD_type = True Then
                ' With ThreeD_type set, one extra byte comes before the blocks, so every address
                ' here is one higher than in the branch above. In the same example the cell lands
                ' at QByte + 14.
                offset = 1
                If row = 0 And col = 0 Then Exit Sub
                If row = 0 Then
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (col - 1) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                ElseIf col = 0 Then

                    offset = offset + .Bp1Count
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (row - 1) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                Else

                    offset = offset + .Bp1Count
                    offset = offset + .Bp2Count

                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                End If
            Else
                ' This branch runs whenever Equispaziato is True, whatever ThreeD_type is. Only
                ' cells are stored, so row 0 or column 0 writes nothing.
                offset = 0
                If row = 0 Or col = 0 Then Exit Sub
                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Word write over two stacked vectors of Bp1Count words each; row 0 uses the first and any
    ''' other row the second. For example, Bp1Count = 6, row 1, col 2 gives element 7, so bytes
    ''' QByte + 14 and QByte + 15. Column 0 is ignored.
    ''' </summary>
    Public Sub WriteRowWordWhenIndexed(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim wordValue As Integer
        Dim buffer As Byte() = New Byte(10) {}
        Dim address As Integer
        Dim convError As Boolean
        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor
            Select Case row
                Case 0
                    rowBase = 0
                    wordValue = CInt(value)

                    SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                    If convError Then Exit Sub

                    address = .byte_inizio.QByte + (colIndex + rowBase) * 2

                    CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
                Case Else
                    ' Moves past the Bp1Count words of row 0; the sum is doubled below.
                    rowBase = .Bp1Count
                    wordValue = CInt(value)

                    SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                    If convError Then Exit Sub

                    address = .byte_inizio.QByte + (colIndex + rowBase) * 2


                    CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Word form of the leading-block layout: Bp1Count words for row 0, Bp2Count words for column
    ''' 0, then the row-major cells, with every element index doubled. Equispaziato is not checked
    ''' here, so there is no cells-only case.
    ''' </summary>
    Public Sub WriteWordByLayout(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim wordValue As Integer
        Dim buffer(10) As Byte
        Dim address As Integer
        Dim convError As Boolean
        With descriptor
            offset = 0
            If row = 0 And col = 0 Then Exit Sub
            ' ThreeD_type shifts everything by one element, which is two bytes in this word
            ' layout.
            If .ThreeD_type = True Then offset = 1
            If row = 0 Then
                wordValue = CInt(value)

                SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                If convError Then Exit Sub

                address = .byte_inizio.QByte + (col - 1 + offset) * 2

                CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
            ElseIf col = 0 Then
                offset = offset + .Bp1Count

                wordValue = CInt(value)


                SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                If convError Then Exit Sub


                ' Column-0 words follow the Bp1Count row-0 words, plus the extra ThreeD_type word
                ' when that flag is set.
                address = .byte_inizio.QByte + (row - 1 + offset) * 2

                CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
            Else
                offset = offset + .Bp1Count
                offset = offset + .Bp2Count

                wordValue = CInt(value)

                SplitIntToBytes(wordValue, buffer, AppContext.AppState.CalibEditors(gridIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppContext.AppState.GridStates(gridIndex).Base.Devicename).LSBMSB, convError)
                If convError Then Exit Sub

                ' For example, with ThreeD_type set, Bp1Count = 4, Bp2Count = 3, row 2, col 3:
                ' offset 8 and index 4 + 2 + 8 = 14, so bytes QByte + 28 and QByte + 29.
                address = .byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1) + offset) * 2


                CopyToMemoryBuffer(gridIndex, address, buffer, 2)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, wordValue)
            End If
        End With

    End Sub


    ''' <summary>
    ''' Byte form of WriteRowWordWhenIndexed: row 0 writes at QByte + (col - 1) and other rows at
    ''' QByte + Bp1Count + (col - 1). Column 0 is ignored.
    ''' </summary>
    Public Sub WriteRowByteWhenIndexed(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim colIndex As Integer
        Dim rowBase As Integer
        Dim byteValue As Byte
        Dim buffer As Byte() = New Byte(10) {}

        If col = 0 Then
            Exit Sub
        Else
            colIndex = col - 1
        End If

        With descriptor
            Select Case row
                Case 0
                    rowBase = 0
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
                Case Else
                    rowBase = .Bp1Count
                    byteValue = CByte(value)
                    buffer(0) = byteValue
                    CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + colIndex + rowBase), buffer, 1)
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Leading-block byte layout with no flag checks, matching the branch of WriteByteByLayout
    ''' where Equispaziato and ThreeD_type are both False. The corner cell (0, 0) is ignored.
    ''' </summary>
    Public Sub WriteByteByLayoutPlain(ByVal gridIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim offset As Integer
        Dim byteValue As Byte
        Dim buffer(10) As Byte

        With descriptor
            offset = 0
            If row = 0 And col = 0 Then Exit Sub

            If row = 0 Then
                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (col - 1) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            ElseIf col = 0 Then
                offset = offset + .Bp1Count

                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + (row - 1) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            Else

                ' Cells begin after Bp1Count + Bp2Count bytes, and rows are strided by Bp1Count.
                offset = offset + .Bp1Count
                offset = offset + .Bp2Count

                byteValue = CByte(value)
                buffer(0) = byteValue
                CopyToMemoryBuffer(gridIndex, (.byte_inizio.QByte + ((row - 1) * .Bp1Count + (col - 1)) + offset), buffer, 1)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(gridIndex, row, col, byteValue)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Shows an OK-only dialog over the main MDI window through MessageBoxHelper.ShowMessage. It
    ''' uses the shared message texts and titles for the current language index and passes the given
    ''' text as the only entry of the argument array.
    ''' </summary>
    Public Sub ShowErrorMessage(ByVal message As String)
        Dim args As String() = New String() {message}
        Dim ret = MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTexts, AppConstants.VectorDisplayHost.MessageTitles, AppContext.AppState.LanguageIndex, MsgBoxStyle.OkOnly, 33, args)
    End Sub

End Module
End Namespace
