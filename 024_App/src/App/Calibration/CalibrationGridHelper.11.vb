' Reads calibration objects from a device and formats them for the grid, and writes edited grid
' values back as bytes. FormatObjectValue picks how to read and scale an object from its tipo code
' and returns display text. ClampAndWriteValue limits an edited value to the range its scaling
' allows, rounds it to what the binary width can hold, and converts it to a raw integer.
' ScriviParametroDSPUlong then sends that integer to one writer chosen by tipo. Each writer works
' out a byte address from byte_inizio, the 1-based row and column indices and Bp1Count, writes one
' or two bytes, and stores the value in Vettore_visualizzato.
Imports GallaNor
Imports CalneZa

Namespace App.Calibration
Partial Module CalibrationGridHelper


#Region "funzioni da SCANDEVICE"
    ''' <summary>
    ''' Ritorna il valore letto nella lista dei parametri in base al tipo
    ''' </summary>
    Public Function FormatObjectValue(ByVal index_device As Integer, ByVal rowgridindex As Integer) As String
        ' Four-byte read buffer (indices 0 to 3), so BitConverter.ToSingle and ToUInt32 can each
        ' read a full 32-bit value from index 0.
        Dim buffer(3) As Byte
        Dim buffer1 As Byte
        Dim valuelong As UInt32
        Dim value As Double
        Dim valuestring As String = ""
        Dim ReadSuccessfull As Boolean
        Dim Valuestring1 As String = ""
        Dim ReadOnlyValueString As String = ""
        Dim RepeatReadOperations As Boolean = True
        ' The device's calibration entry stays in scope for the whole Select, so .OGGETTI_ARRAY
        ' and .BasicCalibrationInfo below refer to Calibrations(index_device).
        With AppState.CalibrationGlobals.Calibrations(index_device)
            ' The object's tipo code decides how its value is read and formatted. Any code not
            ' listed returns an empty string.
            Select Case .OGGETTI_ARRAY(rowgridindex).tipo
                Case 6
                    ' Reads the object's byte range as text. The text comes back through
                    ' Valuestring1, which is what this case returns.
                    ReadSuccessfull = ReadRangeAsText(index_device, .OGGETTI_ARRAY(rowgridindex).byte_inizio.QByte, .OGGETTI_ARRAY(rowgridindex).lunghezza_in_bytes.QByte, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Valuestring1, ReadOnlyValueString, .OGGETTI_ARRAY(rowgridindex).GiaLetto, RepeatReadOperations)
                    Return Valuestring1

                Case 9
                    ' Reads the object's bytes into buffer, using the online flag, the device name
                    ' and the read-only start address of the selected table.
                    .Leggi_1_valore_per_oggetto(AppState2.CalibrationEditorModule.IsOnline, index_device, .OGGETTI_ARRAY(rowgridindex), buffer, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, RepeatReadOperations)
                    ' Only the first byte read is used for this type. It is widened to UInt32 and
                    ' then decoded with the object's bit length (QBit) and sign.
                    valuelong = buffer(0)
                    With CType(.OGGETTI_ARRAY(rowgridindex), OggettoDescrittoreClass)
                        ' Every case formats with the scaling and Format of riga(2).
                        value = .riga(2).Scaling.bintoing_edit_bit(valuelong, .lunghezza_in_bytes.QBit, .Signed)
                        Return FORMATTA_VALORE(value, .riga(2).Format)
                    End With

                Case 1
                    ' Same read as the previous case. Here the whole four-byte buffer can be used,
                    ' depending on the object's width.
                    .Leggi_1_valore_per_oggetto(AppState2.CalibrationEditorModule.IsOnline, index_device, .OGGETTI_ARRAY(rowgridindex), buffer, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, RepeatReadOperations)
                    With CType(.OGGETTI_ARRAY(rowgridindex), OggettoDescrittoreClass)
                        ' A 4-byte float object is decoded as an IEEE single. Any other object is
                        ' treated as a binary integer and scaled.
                        If .FloatValue And .BytesSingolaVar = 4 Then
                            ' The single value is scaled again by IngOrigToScaledIng_X_Double
                            ' before formatting, so the raw float is not shown directly.
                            value = BitConverter.ToSingle(buffer, 0) 'conversione da 32 bit floating point a Double
                            value = .riga(2).Scaling.IngOrigToScaledIng_X_Double(value)
                            Return FORMATTA_VALORE(value, .riga(2).Format)
                        Else
                            ' BitConverter reads the four bytes in the machine's byte order. Bytes
                            ' beyond the object's width still go into valuelong, so the
                            ' width-specific decode below picks the part it needs.
                            valuelong = BitConverter.ToUInt32(buffer, 0)
                            ' Objects of 2 or more bytes pass the full UInt32. A 1-byte object is
                            ' first narrowed to a Byte, so the Byte overload of Bintoing_X is
                            ' used.
                            If .BytesSingolaVar >= 2 Then
                                value = .riga(2).Scaling.Bintoing_X(valuelong, .BytesSingolaVar, .Signed)
                            Else
                                buffer1 = CType(valuelong, Byte)
                                value = .riga(2).Scaling.Bintoing_X(buffer1, .BytesSingolaVar, .Signed)
                            End If
                            Return FORMATTA_VALORE(value, .riga(2).Format)
                        End If
                    End With

                ' These types are not read from the device. Their value is taken from
                ' limiticalcolati at index tipo, so tipo 14 shows limiticalcolati(14).
                Case 12 To 20, 22 To 30
                    With CType(.OGGETTI_ARRAY(rowgridindex), OggettoDescrittoreClass)
                        value = CType(AppState.CalibrationGlobals.Calibrations(index_device).limiticalcolati(.tipo), Double)
                        Return FORMATTA_VALORE(value, .riga(2).Format)
                    End With

                ' Unlisted types give an empty string, which shows as an empty cell.
                Case Else
                    Return ""

            End Select


        End With
    End Function

    ''' <summary>
    ''' Takes an engineering value typed into the grid and limits it to the scaled range. It then
    ''' snaps it to a value the binary width can hold and writes it through ScriviParametroDSPUlong.
    ''' valscalingingresso is ByRef, so the caller gets back the final value. When RiallineaTutti is
    ''' set, the current grid cell is rewritten with Trim(Str(value)), which uses a period as the
    ''' decimal point. The breakpoint line is then copied once the With block is done.
    ''' </summary>
    Public Sub ClampAndWriteValue(ByVal index_device As Integer,
                                  ByVal indice_oggetto As Integer,
                                  ByVal rowgriglia As Integer,
                                  ByVal indicevettoredati As Integer,
                                  ByVal IndiceParametro As Integer,
                                  ByRef valscalingingresso As Double,
                                  ByVal RiallineaTutti As Boolean)


        Dim minlowervalue As Double
        Dim maxupervalue As Double


        ' Object indice_oggetto of the device is in scope for the limit calculation, the scaling
        ' round-trips and the write.
        With AppState.CalibrationGlobals.Calibrations(index_device).OGGETTI_ARRAY(indice_oggetto)

            'calcolo il valore min a cui limitare il valore
            minlowervalue = Double.MaxValue

            'calcolo il valore max a cui limitare il valore
            maxupervalue = Double.MinValue

            Dim minlimit As Double
            Dim maxlimit As Double
            Dim minbinlimit As ULong = 0
            Dim maxbinlimit As ULong = 0
            ' Works out the engineering limits for this object's scaling, byte width, sign and
            ' float flag. minlimit and maxlimit come back ByRef. The binary limits are also filled
            ' but not used here.
            MinMaxIngCalcolato(CType(.riga(rowgriglia).Scaling, ScaleConverter), CType(.BytesSingolaVar, Integer), CType(0, Byte), CType(.Signed, Boolean), .FloatValue, minlimit, maxlimit, minbinlimit, maxbinlimit)

            ' The two limits can come back in either order, so they are sorted. If the call gives
            ' 100 and -50, the range is -50 to 100.
            If minlimit < maxlimit Then
                minlowervalue = minlimit
                maxupervalue = maxlimit
            Else
                minlowervalue = maxlimit
                maxupervalue = minlimit
            End If


            ' Out-of-range input is first set to the nearest limit. With the range -50 to 100, an
            ' input of 120 becomes 100 before the round-trip.
            If valscalingingresso > maxupervalue Then
                valscalingingresso = maxupervalue

                ' Converting to binary and back snaps the value to the nearest value the object's
                ' width and scaling can hold.
                valscalingingresso = .riga(rowgriglia).Scaling.Bintoing_X(.riga(rowgriglia).Scaling.Ingtobin_X(valscalingingresso, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)

            ElseIf valscalingingresso < minlowervalue Then
                valscalingingresso = minlowervalue

                valscalingingresso = .riga(rowgriglia).Scaling.Bintoing_X(.riga(rowgriglia).Scaling.Ingtobin_X(valscalingingresso, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)
            Else
                ' An in-range value is snapped the same way. Rounding can still move it just past
                ' a limit, which the check below catches.
                valscalingingresso = .riga(rowgriglia).Scaling.Bintoing_X(.riga(rowgriglia).Scaling.Ingtobin_X(valscalingingresso, .BytesSingolaVar, .Signed, False), .BytesSingolaVar, .Signed)

                ' After snapping, the value is clamped to the sorted range again.
                If valscalingingresso > maxupervalue Or valscalingingresso < minlowervalue Then
                    If valscalingingresso > maxupervalue Then
                        valscalingingresso = maxupervalue
                    ElseIf valscalingingresso < minlowervalue Then
                        valscalingingresso = minlowervalue
                    End If
                End If

            End If

            'in tab edit imposto il valore nella cella corrente
            If RiallineaTutti Then AppState.CalibrationGlobals.CalibrationMenus(index_device).Grid_Filter.SetCurrentCellValue(Trim(Str(valscalingingresso)))

            ' The final engineering value is converted once more to the raw integer that the
            ' writers narrow to a byte or word.
            Dim value As ULong = .riga(rowgriglia).Scaling.Ingtobin_X(valscalingingresso, .BytesSingolaVar, .Signed, False)
            ' Passes the object itself, not a copy of the index, so the writer reads its tipo,
            ' byte_inizio and Bp1Count.
            ScriviParametroDSPUlong(index_device, AppState.CalibrationGlobals.Calibrations(index_device).OGGETTI_ARRAY(indice_oggetto), value, indicevettoredati, IndiceParametro)

            ' Records which object was changed last, for code that reads
            ' MEMO_indice_oggetto_modificato.
            AppState.CalibrationGlobals.Calibrations(index_device).MEMO_indice_oggetto_modificato = indice_oggetto
        End With


        ' Runs after the write and the grid cell update, so the copied breakpoint line already
        ' holds the clamped value.
        If RiallineaTutti Then CalibrationGridEditor.BreakpointGridEditor.CopyBreakpointLine(index_device, indicevettoredati, IndiceParametro)

    End Sub

    ''' <summary>
    ''' Scrive il valore di un parametro DSP a partire da un valore Unsigned di 64 bit
    ''' </summary>
    Public Sub ScriviParametroDSPUlong(ByVal indice_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        With objref
            ' Sends the raw value to the writer for the object's tipo. Types 6, 66, 69, 70 and 71,
            ' and any code not listed, write nothing.
            Select Case .tipo
                Case 60
                    WriteByteValue(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 61
                    WriteWordValue(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 2
                    WriteByteByRangeMode(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 3
                    WriteByteCellUnchecked(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 7
                    WriteByteCellInRow(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 8
                    WriteByteCellByDimension(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 4
                    WriteWordCellInCalibrationTable(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 5
                    WriteWordCellWithDeviceCheck(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 62
                    WriteByteParameter(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 63
                    WriteGridByte(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 67
                    WriteByteIfRowSet(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 68
                    WriteGridByteZeroed(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 64
                    WriteWordIfRowSelected(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 65
                    WriteGridWord(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 72
                    WriteByteByColumn(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 73
                    WriteGridByteSimple(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 74
                    WriteWordIfRowSet(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 75
                    WriteGridWordSimple(indice_device, objref, value, indicevettoredati, IndiceParametro)
                Case 6
                Case 66
                Case 69
                Case 70
                Case 71
            End Select

        End With

    End Sub

    ''' <summary>
    ''' Writes one byte for a 1-based column IndiceParametro, at byte_inizio plus column minus one.
    ''' The row index does not change the address.
    ''' </summary>
    Public Sub WriteByteValue(ByVal index_device As Integer, ByVal objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim valore_da_scrivere As Byte
        Dim start_byte As Integer
        Dim data(10) As Byte

        ' Column 0 is not a value column, so nothing is written.
        If IndiceParametro = 0 Then Exit Sub

        ' Converts the 1-based column to a byte offset. With QByte 100, column 3 is written at
        ' address 102.
        indice = IndiceParametro - 1

        With objref
            start_byte = 0

            ' The raw ULong is narrowed to a single byte, the width of this object's cells.
            valore_da_scrivere = CType(value, Byte)
            'imposto il primo byte
            data(0) = valore_da_scrivere
            'scrivo i byte
            WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
            ' Stores the written value at the same row and column in Vettore_visualizzato, so the
            ' stored value matches the device bytes.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
        End With

    End Sub

    ''' <summary>
    ''' Writes a two-byte word for a 1-based column at byte_inizio plus (column minus one) times 2.
    ''' The row index does not change the address.
    ''' </summary>
    Public Sub WriteWordValue(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim contatore_bytes_array As Integer
        Dim valorereale16 As Integer
        Dim ArrayByte(10) As Byte
        Dim indirizzo As Integer
        Dim checkread As Boolean

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            contatore_bytes_array = 0

            valorereale16 = CType(value, Integer)
            ' Splits the 16-bit value into two bytes in the order given by the device's LSBMSB
            ' setting.
            SplitWordToBytes(valorereale16, ArrayByte, AppState.CalibrationGlobals.Calibrations(index_device).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(index_device).BasicCalibrationInfo.Devicename).LSBMSB, checkread)
            ' When SplitWordToBytes sets checkread, the routine returns before anything is written
            ' or stored.
            If checkread Then
                Exit Sub
            End If
            ' contatore_bytes_array is 0 here, so with QByte 200 column 4 is written at 200 + 3 *
            ' 2 = 206.
            indirizzo = .byte_inizio.QByte + (indice + contatore_bytes_array) * 2
            'scrivo i byte
            WriteObjectBytes(index_device, indirizzo, ArrayByte, 2)
            ' The stored value is the integer passed to SplitWordToBytes, not the split bytes.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valorereale16
        End With

    End Sub

    ''' <summary>
    ''' Byte write at byte_inizio plus column minus one, with the same address rule and column-0
    ''' guard as WriteByteValue.
    ''' </summary>
    Public Sub WriteByteParameter(ByVal index_device As Integer, ByVal objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim valore_da_scrivere As Byte
        Dim start_byte As Integer
        Dim data(10) As Byte

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            start_byte = 0

            valore_da_scrivere = CType(value, Byte)
            'imposto il primo byte
            data(0) = valore_da_scrivere
            'scrivo i byte
            WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
        End With

    End Sub

    ''' <summary>
    ''' Writes one byte into a table of rows each Bp1Count bytes long, addressed by the 1-based row
    ''' indicevettoredati and column IndiceParametro.
    ''' </summary>
    Public Sub WriteGridByte(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim start_byte As Integer
        Dim valore_da_scrivere As Byte
        Dim data(10) As Byte

        With objref
            start_byte = 0
            ' Both indices are 1-based, so if either is 0 nothing is written. With QByte 100,
            ' Bp1Count 8, row 2 and column 3, the address is 100 + 8 + 2 = 110.
            If indicevettoredati > 0 And IndiceParametro > 0 Then
                valore_da_scrivere = CType(value, Byte)
                'imposto il primo byte
                data(0) = valore_da_scrivere
                'scrivo i byte
                WriteObjectBytes(index_device, .byte_inizio.QByte + ((indicevettoredati - 1) * .Bp1Count + (IndiceParametro - 1)) + start_byte, data, 1)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End If
        End With

    End Sub

    ''' <summary>
    ''' Word write addressed by column only. Row 0 is skipped, and any other row writes to the same
    ''' column address.
    ''' </summary>
    Public Sub WriteWordIfRowSelected(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim checkread As Boolean
        Dim indice As Integer
        Dim contatore_bytes_array As Integer
        Dim valorereale16 As Integer
        Dim ArrayByte(10) As Byte
        Dim indirizzo As Integer

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            ' Row 0 is a no-op. Every other row goes through the Case Else branch.
            Select Case indicevettoredati
                Case 0
                Case Else
                    contatore_bytes_array = 0

                    valorereale16 = CType(value, Integer)
                    SplitWordToBytes(valorereale16, ArrayByte, AppState.CalibrationGlobals.Calibrations(index_device).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(index_device).BasicCalibrationInfo.Devicename).LSBMSB, checkread)
                    If checkread Then
                        Exit Sub
                    End If
                    ' The address ignores indicevettoredati. Column 2 is written at QByte + 2
                    ' whichever non-zero row is passed.
                    indirizzo = .byte_inizio.QByte + (indice + contatore_bytes_array) * 2
                    'scrivo i byte
                    WriteObjectBytes(index_device, indirizzo, ArrayByte, 2)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valorereale16
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Writes a two-byte word into a row-by-column table. Each row holds Bp1Count words, so offsets
    ''' are counted in words and multiplied by 2.
    ''' </summary>
    Public Sub WriteGridWord(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim contatore_oggetti_ripetuti As Integer
        Dim valore_da_scrivere As Integer
        Dim data(10) As Byte
        Dim indirizzo As Integer
        Dim checkread As Boolean

        With objref
            contatore_oggetti_ripetuti = 0
            ' If either index is 0, nothing is written. Both must be 1-based positions.
            If indicevettoredati > 0 And IndiceParametro > 0 Then
                valore_da_scrivere = CType(value, Integer)
                SplitWordToBytes(valore_da_scrivere, data, AppState.CalibrationGlobals.Calibrations(index_device).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(index_device).BasicCalibrationInfo.Devicename).LSBMSB, checkread)
                If checkread Then
                    Exit Sub
                End If
                ' With QByte 100, Bp1Count 8, row 2 and column 3, the word offset is 8 + 2 = 10
                ' and the address is 120.
                indirizzo = .byte_inizio.QByte + ((indicevettoredati - 1) * .Bp1Count + (IndiceParametro - 1) + contatore_oggetti_ripetuti) * 2
                'scrivo i byte
                WriteObjectBytes(index_device, indirizzo, data, 2)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End If
        End With

    End Sub

    ''' <summary>
    ''' Byte write by column only, skipped when the row is 0.
    ''' </summary>
    Public Sub WriteByteIfRowSet(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim valore_da_scrivere As Byte
        Dim start_byte As Integer
        Dim data(10) As Byte

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            ' Row 0 is skipped. Any other row writes the same byte at QByte plus column minus one.
            Select Case indicevettoredati
                Case 0
                Case Else
                    start_byte = 0

                    valore_da_scrivere = CType(value, Byte)
                    'imposto il primo byte
                    data(0) = valore_da_scrivere
                    'scrivo i byte
                    WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Same row-by-column byte address as WriteGridByte, with both indices required to be above 0.
    ''' </summary>
    Public Sub WriteGridByteZeroed(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim start_byte As Integer
        Dim valore_da_scrivere As Byte
        Dim data(10) As Byte

        With objref
            start_byte = 0
            ' start_byte is set to 0 again here, so the address is the plain table offset.
            If indicevettoredati > 0 And IndiceParametro > 0 Then
                start_byte = 0
                valore_da_scrivere = CType(value, Byte)
                'imposto il primo byte
                data(0) = valore_da_scrivere
                'scrivo i byte
                WriteObjectBytes(index_device, .byte_inizio.QByte + ((indicevettoredati - 1) * .Bp1Count + (IndiceParametro - 1)) + start_byte, data, 1)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End If
        End With

    End Sub

    ''' <summary>
    ''' Byte write by column. Its Select holds only Case Else, so every non-zero column is written
    ''' at QByte plus column minus one, whatever the row.
    ''' </summary>
    Public Sub WriteByteByColumn(ByVal index_device As Integer, ByVal objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim valore_da_scrivere As Byte
        Dim start_byte As Integer
        Dim data(10) As Byte

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            ' The only branch is Case Else, which runs for every column that passes the guard
            ' above.
            Select Case IndiceParametro
                Case Else
                    start_byte = 0

                    valore_da_scrivere = CType(value, Byte)
                    'imposto il primo byte
                    data(0) = valore_da_scrivere
                    'scrivo i byte
                    WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Same row-by-column byte address as WriteGridByte. Nothing is written unless both indices are
    ''' above 0.
    ''' </summary>
    Public Sub WriteGridByteSimple(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim start_byte As Integer
        Dim valore_da_scrivere As Byte
        Dim data(10) As Byte

        With objref
            start_byte = 0
            ' With QByte 50, Bp1Count 4, row 3 and column 1, the address is 50 + 8 + 0 = 58.
            If indicevettoredati > 0 And IndiceParametro > 0 Then
                valore_da_scrivere = CType(value, Byte)
                'imposto il primo byte
                data(0) = valore_da_scrivere
                'scrivo i byte
                WriteObjectBytes(index_device, .byte_inizio.QByte + ((indicevettoredati - 1) * .Bp1Count + (IndiceParametro - 1)) + start_byte, data, 1)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End If
        End With

    End Sub

    ''' <summary>
    ''' Word write by column. Row 0 is skipped, and the address does not depend on the row.
    ''' </summary>
    Public Sub WriteWordIfRowSet(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim checkread As Boolean
        Dim indice As Integer
        Dim contatore_bytes_array As Integer
        Dim valorereale16 As Integer
        Dim ArrayByte(10) As Byte
        Dim indirizzo As Integer

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            ' Row 0 writes nothing. Other rows share one word per column.
            Select Case indicevettoredati
                Case 0
                Case Else
                    contatore_bytes_array = 0

                    valorereale16 = CType(value, Integer)
                    SplitWordToBytes(valorereale16, ArrayByte, AppState.CalibrationGlobals.Calibrations(index_device).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(index_device).BasicCalibrationInfo.Devicename).LSBMSB, checkread)
                    If checkread Then
                        Exit Sub
                    End If
                    ' With QByte 200 and column 1, the word is written at 200 whichever non-zero
                    ' row is given.
                    indirizzo = .byte_inizio.QByte + (indice + contatore_bytes_array) * 2
                    'scrivo i byte
                    WriteObjectBytes(index_device, indirizzo, ArrayByte, 2)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valorereale16
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Same row-by-column word address as WriteGridWord. Rows are Bp1Count words long.
    ''' </summary>
    Public Sub WriteGridWordSimple(ByVal index_device As Integer, ByRef objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim contatore_oggetti_ripetuti As Integer
        Dim valore_da_scrivere As Integer
        Dim data(10) As Byte
        Dim indirizzo As Integer
        Dim checkread As Boolean

        With objref
            contatore_oggetti_ripetuti = 0
            ' If either index is 0, nothing is written.
            If indicevettoredati > 0 And IndiceParametro > 0 Then
                valore_da_scrivere = CType(value, Integer)
                SplitWordToBytes(valore_da_scrivere, data, AppState.CalibrationGlobals.Calibrations(index_device).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(index_device).BasicCalibrationInfo.Devicename).LSBMSB, checkread)
                If checkread Then
                    Exit Sub
                End If
                ' Row 1, column 1 maps to QByte itself. Each further row moves the address by
                ' Bp1Count * 2 bytes.
                indirizzo = .byte_inizio.QByte + ((indicevettoredati - 1) * .Bp1Count + (IndiceParametro - 1) + contatore_oggetti_ripetuti) * 2
                'scrivo i byte
                WriteObjectBytes(index_device, indirizzo, data, 2)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
            End If
        End With

    End Sub

    ''' <summary>
    ''' Byte write whose address depends on the object's RangeCorrectionModeForEquiSpacedBP. Modes
    ''' other than 0 to 3 write nothing.
    ''' </summary>
    Public Sub WriteByteByRangeMode(ByVal index_device As Integer, ByVal objref As OggettoDescrittoreClass, ByVal value As ULong, ByVal indicevettoredati As Integer, ByVal IndiceParametro As Integer)

        Dim indice As Integer
        Dim valore_da_scrivere As Byte
        Dim start_byte As Integer
        Dim data(10) As Byte

        If IndiceParametro = 0 Then Exit Sub

        indice = IndiceParametro - 1

        With objref
            ' Mode 0 keeps row 0 and the other rows in two separate blocks. Modes 1 to 3 have a
            ' single block.
            Select Case .RangeCorrectionModeForEquiSpacedBP
                Case 0
                    ' In mode 0, row 0 is written at QByte plus column minus one.
                    Select Case indicevettoredati
                        Case 0
                            start_byte = 0

                            valore_da_scrivere = CType(value, Byte)
                            'imposto il primo byte
                            data(0) = valore_da_scrivere
                            'scrivo i byte
                            WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
                            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
                        Case Else
                            ' Every non-zero row in mode 0 shares a block that starts Bp1Count
                            ' bytes later. With Bp1Count 8 and column 2, row 0 is written at QByte
                            ' + 1 and row 5 at QByte + 9.
                            start_byte = .Bp1Count

                            valore_da_scrivere = CType(value, Byte)
                            'imposto il primo byte
                            data(0) = valore_da_scrivere
                            'scrivo i byte
                            WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
                            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
                    End Select
                ' In modes 1, 2 and 3, row 0 is not written. Other rows write at QByte plus column
                ' minus one, with no row offset.
                Case 1, 2, 3
                    Select Case indicevettoredati
                        Case 0
                            Exit Sub
                        Case Else
                            start_byte = 0

                            valore_da_scrivere = CType(value, Byte)
                            'imposto il primo byte
                            data(0) = valore_da_scrivere
                            'scrivo i byte
                            WriteObjectBytes(index_device, .byte_inizio.QByte + indice + start_byte, data, 1)
                            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(index_device, indicevettoredati, IndiceParametro) = valore_da_scrivere
                    End Select
            End Select
        End With

    End Sub

#End Region

End Module
End Namespace
