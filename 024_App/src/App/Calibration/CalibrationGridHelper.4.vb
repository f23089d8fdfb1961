' Keeps an in-memory image of a calibration table (Tabella_array_0based) in step with device
' memory, which is reached through each entry's ECTCommObj. For a CALIBRATION_TABLE, writes only
' update the image and mark the table modified. For a RAMDATA_TABLE, WriteTableBytes locks the
' link, logs the old bytes in StepChangedBufferInfo and writes in chunks of at most 8 bytes. It
' then reads back until the data matches or 500 ms pass. Reads come either one byte at a time or
' as a range, where ReadTableRange hands DownloadMemoryBlock a block size and copies the result
' into the image. Device buffers are indexed from 1 with element 0 unused, while DatoInDato_Byte
' and the image are indexed from 0.
Option Strict Off
Option Explicit On

Imports TalvaLor
Imports ECTCheckSumProvider
Imports CalneZa
Imports AppState
Imports AppState2
Imports App.Calibration2

Namespace App.Calibration
Partial Module CalibrationGridHelper

#Region "Funzioni Scrittura Tabelle Calibrazione..."
    ' ritorna TRUE se già letto contatore ritornato uguale a quello richiesto e valori con la scrittura
    Function WriteTableBytes(ByVal idxBackground As Integer, _
      ByVal offset_from_start_tab_in_bytes As Integer, _
        ByVal DatoInDato_Byte() As Byte, _
            ByVal NumBytes As Integer, _
              ByVal EseguiWren As Boolean, ByVal MaxBytesPerWrite As Integer) As Boolean
        ' success starts False, so a RAMDATA write that cannot get the client lock, or whose
        ' old-value read fails, returns False and leaves the image untouched; any table type other
        ' than the two handled below also returns False.
        Dim abs_address As ULong
        Dim MaxBytesTentativi As Boolean
        Dim mappaAperta As Boolean
        Dim success As Boolean
        Dim DatoInByte() As Byte
        Dim idxLoop0_based As Integer
        Dim deltaTime As Double
        Dim mapReopenFlag As Boolean = True

        ' Requested chunk sizes above 8 are reduced to 8, so no single write message carries more
        ' than 8 data bytes.
        If MaxBytesPerWrite > 8 Then MaxBytesPerWrite = 8

        ' A CALIBRATION_TABLE gets no device write here: success is set at once and only the local
        ' image is updated at the end.
        Select Case Calibrations(idxBackground).BasicCalibrationInfo.TabelType
            Case TableType.CALIBRATION_TABLE
                success = True
            Case TableType.RAMDATA_TABLE
                abs_address = Calibrations(idxBackground).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + offset_from_start_tab_in_bytes
                ' The offline check comes before locking, so an offline call returns False without
                ' touching the lock, the write enable or the change log.
                If IsOnline = False Then Return False

                ' Everything that follows runs only when the lock call returns 1, and the lock is
                ' released at the end of this block whether or not the write verified.
                If Calibrations(idxBackground).ECTCommObj.SCO_Client_LockForMe = 1 Then
                    If EseguiWren Then Calibrations(idxBackground).ECTCommObj.SCO_EnWren()

                    Dim StartIndex As Integer = Calibrations(idxBackground).StepChangedBufferInfo.Length
                    ' Grows the change log by NumBytes entries; StartIndex points at the first new
                    ' one, so the before and after values of this call land in the same slots.
                    ReDim Preserve Calibrations(idxBackground).StepChangedBufferInfo(Calibrations(idxBackground).StepChangedBufferInfo.Length + NumBytes - 1)

                    Dim OldValue_as_byte() As Byte = New Byte() {}

                    ' The current device bytes are read first so each log entry gets its value
                    ' before the write; the returned buffer is indexed from 1, hence idx0Based +
                    ' 1.
                    If ReadTableBytes(idxBackground, offset_from_start_tab_in_bytes, NumBytes, OldValue_as_byte) = True Then

                        Dim idx0Based As Integer = 0
                        For idxLoop0_based = StartIndex To Calibrations(idxBackground).StepChangedBufferInfo.Length - 1
                            Calibrations(idxBackground).StepChangedBufferInfo(idxLoop0_based).offset = offset_from_start_tab_in_bytes + idx0Based
                            Calibrations(idxBackground).StepChangedBufferInfo(idxLoop0_based).valueBefore = OldValue_as_byte(idx0Based + 1)
                            idx0Based += 1
                        Next

                        ' Small writes go out as one message; DatoInByte is sized NumBytes + 1
                        ' because the write call takes data starting at index 1.
                        If Not NumBytes > MaxBytesPerWrite Then
                            ReDim DatoInByte(NumBytes)

                            For idxLoop0_based = 1 To NumBytes
                                DatoInByte(idxLoop0_based) = DatoInDato_Byte(idxLoop0_based - 1)
                            Next

                            Calibrations(idxBackground).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(Calibrations(idxBackground).BasicCalibrationInfo.Devicename, abs_address, DatoInByte, 1, NumBytes)
                            ' The pause scales with the byte count, e.g. a delay of 5 and 3 bytes
                            ' waits 15 ms.
                            msPause(CShort(Calibrations(idxBackground).BasicCalibrationInfo.DD_ByteUpdateDelay) * NumBytes)
                        Else
                            ' Only chunk sizes 2, 4 and 8 are split into multi-byte messages; any
                            ' other size is written one byte per message.
                            Select Case MaxBytesPerWrite
                                Case 2, 4, 8

                                    Dim wholeMessagesNum0based As Integer, lastMessagesNum0Based As Integer, numOfElement As Integer
                                    wholeMessagesNum0based = 0
                                    idxLoop0_based = 0

                                    Do Until idxLoop0_based >= NumBytes

                                        ReDim DatoInByte(0 To MaxBytesPerWrite)

                                        numOfElement = MaxBytesPerWrite
                                        ' The last chunk is cut to what remains, e.g. NumBytes 10
                                        ' with chunk size 4 writes 4, 4 and 2 bytes at offsets 0,
                                        ' 4 and 8 from abs_address.
                                        If idxLoop0_based + numOfElement > NumBytes Then
                                            numOfElement = NumBytes - idxLoop0_based
                                        End If

                                        For lastMessagesNum0Based = 1 To numOfElement
                                            idxLoop0_based += 1
                                            DatoInByte(lastMessagesNum0Based) = DatoInDato_Byte(idxLoop0_based - 1)
                                        Next

                                        Calibrations(idxBackground).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(Calibrations(idxBackground).BasicCalibrationInfo.Devicename, CULng(abs_address + wholeMessagesNum0based), DatoInByte, 1, CInt(numOfElement))
                                        wholeMessagesNum0based += numOfElement
                                        ' The wait uses the full chunk size even for a shorter
                                        ' final chunk.
                                        msPause(CShort(Calibrations(idxBackground).BasicCalibrationInfo.DD_ByteUpdateDelay) * MaxBytesPerWrite)
                                    Loop

                                Case Else

                                    ' One-byte path: element 1 is overwritten and sent for each
                                    ' byte, with the address stepping by one each time.
                                    ReDim DatoInByte(1)

                                    For idxLoop0_based = 1 To NumBytes
                                        DatoInByte(1) = DatoInDato_Byte(idxLoop0_based - 1)

                                        Calibrations(idxBackground).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(Calibrations(idxBackground).BasicCalibrationInfo.Devicename, CULng(abs_address + (idxLoop0_based - 1)), DatoInByte, 1, 1)
                                        msPause(CShort(Calibrations(idxBackground).BasicCalibrationInfo.DD_ByteUpdateDelay))
                                    Next

                            End Select
                        End If

                        ' Extra settle delay before the first read-back.
                        msPause(CShort(Calibrations(idxBackground).BasicCalibrationInfo.DD_ByteUpdateDelay))

                        deltaTime = My.Computer.Clock.TickCount

                        ' Each pass reads NumBytes from the same address, stores every returned
                        ' byte as valueAfter in the log, and clears success on any mismatch or
                        ' short read; the loop exits on a full match or once about 500 ms have
                        ' passed since the timer was last set.
                        Do

                            success = True

                            Dim RetBytes_Zero_based() As Byte = New Byte() {}

                            If Calibrations(idxBackground).ECTCommObj.SCO_ReadCAN_versioni(IsOnline, Calibrations(idxBackground).BasicCalibrationInfo.Devicename, abs_address, NumBytes, RetBytes_Zero_based, MaxBytesTentativi) = NumBytes Then
                                For idxLoop0_based = 1 To NumBytes
                                    If Not RetBytes_Zero_based(idxLoop0_based) = DatoInDato_Byte(idxLoop0_based - 1) Then success = False
                                    Calibrations(idxBackground).StepChangedBufferInfo(StartIndex + idxLoop0_based - 1).valueAfter = RetBytes_Zero_based(idxLoop0_based)
                                Next
                            Else
                                success = False
                            End If
                            If success = True Then Exit Do

                            ' On a failure, if a mapping-open field is configured, the mapping is
                            ' reopened; a successful reopen restarts the 500 ms window and clears
                            ' mapReopenFlag, so no further reopen is tried.
                            If mapReopenFlag Then
                                If Not Calibrations(idxBackground).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = "" Then
                                    If CalibrationAccess.VerifyPasswordAndOpenMapping(idxBackground, Calibrations(idxBackground).BasicCalibrationInfo.Devicename, Calibrations(idxBackground).BasicCalibrationInfo.Calibration1BasedIndex, Calibrations(idxBackground).BasicCalibrationInfo.ContenutoCampoPerAperturaMappa, Calibrations(idxBackground).BasicCalibrationInfo.IndirizzoAssolutoWwTabSelezionata, mappaAperta, False) = True Then
                                        deltaTime = My.Computer.Clock.TickCount
                                        mapReopenFlag = False
                                    End If
                                End If
                            End If
                        Loop While My.Computer.Clock.TickCount - deltaTime < 500.0R
                    Else
                        ' Reached when the old values cannot be read; nothing is written to the
                        ' device.
                        success = False
                    End If

                    ' Write enable is cleared only if this call set it, keeping SCO_EnWren and
                    ' SCO_DisWren paired.
                    If EseguiWren Then
                        Calibrations(idxBackground).ECTCommObj.SCO_DisWren()
                    End If

                    Calibrations(idxBackground).ECTCommObj.SCO_Client_UnLockForMe()
                End If
        End Select

        ' The image is updated only after a verified device write or for a CALIBRATION_TABLE, so
        ' on failure it keeps its previous bytes.
        If success Then
            If Calibrations(idxBackground).BasicCalibrationInfo.TabelType = TableType.CALIBRATION_TABLE Or _
            Calibrations(idxBackground).BasicCalibrationInfo.TabelType = TableType.RAMDATA_TABLE Then
                SetTableModified(idxBackground, True)

            End If
            For idxLoop0_based = 1 To NumBytes
                Calibrations(idxBackground).Tabella_array_0based(offset_from_start_tab_in_bytes + idxLoop0_based - 1) = DatoInDato_Byte(idxLoop0_based - 1)
            Next
        End If
        Return success
    End Function

    Function ReadTableBytes(ByVal idxProg As Integer, _
 ByVal offset_from_start_tab_inbytes As Integer, _
 ByVal num_bytes As Integer, _
ByRef array_read_0based() As Byte) As Boolean
        Dim MaxBytesTentativi As Boolean
        ' True only when the device returns exactly num_bytes from the table start plus the
        ' offset; array_read_0based receives data from index 1, which is how WriteTableBytes reads
        ' it.
        Return If(Calibrations(idxProg).ECTCommObj.SCO_ReadCAN_versioni(IsOnline, Calibrations(idxProg).BasicCalibrationInfo.Devicename, Calibrations(idxProg).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + offset_from_start_tab_inbytes, num_bytes, array_read_0based, MaxBytesTentativi) = num_bytes, True, False)

    End Function

    Sub StoreTableBytes(ByVal idxProg As Integer, _
        ByVal offset_from_start_tab_in_bytes As Integer, _
          ByVal DatoInDato_Byte() As Byte, _
      ByVal NumBytes As Integer)
        Dim idxLoop0_based As Integer

        ' Local-only counterpart of WriteTableBytes: marks the table modified and copies NumBytes
        ' bytes into the image at the offset, with no device access.
        SetTableModified(idxProg, True)

        For idxLoop0_based = 1 To NumBytes
            Calibrations(idxProg).Tabella_array_0based(offset_from_start_tab_in_bytes + idxLoop0_based - 1) = DatoInDato_Byte(idxLoop0_based - 1)
        Next
    End Sub

    Function GetTableByte(ByVal iscalibration As Boolean, ByVal idxBackground As Integer, _
                 ByVal holderUniqueName As String, ByVal BaseAddress As ULong, ByVal offset_from_start_tab_inbytes As Long, ByVal Forza_read_from_uc As Boolean, ByVal Persist_In_array0b As Boolean, _
                  ByRef riuscito As Boolean, ByRef base0_array As Byte()) As Byte
        riuscito = False
        Dim testo As Byte
        Dim BuffRet As Byte

        ' For a CALIBRATION_TABLE, or when Forza_read_from_uc is set, the byte comes from
        ' base0_array rather than the device; base0_array must not be Nothing, since UBound is
        ' called on it.
        If Calibrations(idxBackground).BasicCalibrationInfo.TabelType = TableType.CALIBRATION_TABLE Or Forza_read_from_uc Then
            If offset_from_start_tab_inbytes <= UBound(base0_array) Then
                BuffRet = base0_array(offset_from_start_tab_inbytes)
                riuscito = True

            Else
                ' An offset past the end grows the array; the new slot holds 0, so 0 is returned
                ' with riuscito set True.
                ReDim Preserve base0_array(offset_from_start_tab_inbytes)

                BuffRet = base0_array(offset_from_start_tab_inbytes)
                riuscito = True
            End If
        ElseIf Calibrations(idxBackground).RICEVI_BYTE(iscalibration, holderUniqueName, BaseAddress + offset_from_start_tab_inbytes, testo) = True Then

            BuffRet = testo

            ' Device bytes are kept in base0_array only on request, growing the array first when
            ' the offset lies past its end.
            If Persist_In_array0b = True Then
                If UBound(base0_array) < CInt(offset_from_start_tab_inbytes) Then
                    ReDim Preserve base0_array(offset_from_start_tab_inbytes)
                End If
                base0_array(offset_from_start_tab_inbytes) = testo
            End If
            riuscito = True
        Else
            ' On a failed device read the result is 0 and riuscito is False, so callers must check
            ' riuscito to tell a real 0 from a failure.
            BuffRet = 0
            riuscito = False

        End If

        Return BuffRet
    End Function

    ' ritorna TRUE se valori ritornati in val_return
    Function ReadValueFromBytes(ByVal idxProg As Integer, _
  ByVal offset_from_start_tab_inbytes As Long, _
  ByRef val_return As Byte) As Boolean

        ' Offsets above num_bytes_tabella are rejected with False; an offset equal to it passes
        ' this test.
        If offset_from_start_tab_inbytes > Calibrations(idxProg).BasicCalibrationInfo.num_bytes_tabella Then
            Return False
        End If
        ' Any exception while indexing the image is logged and val_return becomes 0, and True is
        ' still returned.
        Try
            val_return = Calibrations(idxProg).Tabella_array_0based(offset_from_start_tab_inbytes)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            val_return = 0
        End Try

        Return True

    End Function

    Function ReadTableRange(ByVal idxProg As Integer, _
             ByVal offset_start_tab_inbytes As Long, _
          ByVal offset_stop_tab_inbytes As Long, _
      ByVal offset_from_start_buffer_inbyte As Integer) As Boolean
        Dim idxLoop0_based, num_bytes_da_leggere As Integer

        Dim abs_address_from_here As ULong = Calibrations(idxProg).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + offset_start_tab_inbytes

        ' Both offsets are inclusive: start 10 and stop 19 give 10 bytes.
        num_bytes_da_leggere = (offset_stop_tab_inbytes - offset_start_tab_inbytes) + 1

        ' Zero occurs only when stop is one below start, which counts as an empty range.
        If num_bytes_da_leggere = 0 Then Return True
        ' Index 0 is unused; DownloadMemoryBlock replaces this array with one sized to the bytes
        ' it received.
        Dim val_return(0 To num_bytes_da_leggere) As Byte

        ' A block size of 0 or less is replaced: tables over 4096 bytes are fetched in one block
        ' covering the whole range, smaller ones in 128-byte blocks.
        If offset_from_start_buffer_inbyte <= 0 Then
            If Calibrations(idxProg).BasicCalibrationInfo.num_bytes_tabella > 4096 Then
                offset_from_start_buffer_inbyte = num_bytes_da_leggere
            Else
                offset_from_start_buffer_inbyte = 128
            End If
        End If

        If DownloadMemoryBlock(idxProg, Calibrations(idxProg).BasicCalibrationInfo.Devicename, abs_address_from_here, num_bytes_da_leggere, offset_from_start_buffer_inbyte, True, val_return) = False Then
            Return False
        End If

        ' val_return(1) lands at offset_start_tab_inbytes in the image, val_return(2) at the next
        ' offset, and so on up to the count received.
        For idxLoop0_based = 1 To UBound(val_return)
            Calibrations(idxProg).Tabella_array_0based(offset_start_tab_inbytes + idxLoop0_based - 1) = val_return(idxLoop0_based)
        Next

        Return True

    End Function

    'Funzione riutilizzabile per nuovi moduli
    Function DownloadMemoryBlock(ByVal idxProg As Integer, ByVal devicename As String, _
ByVal abs_address As ULong, _
ByVal num_bytes_to_read As Integer,
ByVal offset_from_start_buffer_inbyte As Integer, _
ByVal BasicCalibrationInfo As Boolean, ByRef val_return As Byte()) As Boolean
        ' Reads num_bytes_to_read bytes from abs_address in blocks of
        ' offset_from_start_buffer_inbyte bytes and returns them in val_return indexed from 1; a
        ' failed or short block makes it return False with val_return unchanged.
        Dim num_blocchi As Integer
        Dim num_bytes_resto As Integer
        Dim num_bytes_da_chiedere_in_blocco As Integer

        Dim val_temp() As Byte = New Byte() {}
        Dim idxText, idxBuffer, idxBufferInBytes As Integer
        DownloadMemoryBlock = False
        Dim Bycol(1) As Byte

        ' A zero block size cannot split the read, so the function returns False.
        If offset_from_start_buffer_inbyte = 0 Then
            Exit Function
        End If

        If abs_address < 0 Or num_bytes_to_read <= 0 Then
            Exit Function
        End If

        num_bytes_da_chiedere_in_blocco = offset_from_start_buffer_inbyte

        ' Full blocks plus a remainder: 300 bytes with block size 128 give 2 blocks of 128 and a
        ' remainder of 44.
        num_blocchi = CInt(Int(num_bytes_to_read / num_bytes_da_chiedere_in_blocco))
        num_bytes_resto = num_bytes_to_read - num_bytes_da_chiedere_in_blocco * num_blocchi

        Dim bRet As Boolean

        ' Bycol collects all blocks from index 1 onward; idxBuffer counts the bytes copied so far.
        ReDim Bycol(0 To num_bytes_to_read)

        For idxBufferInBytes = 1 To num_blocchi

            ' Each block must return 1 from the download call and a buffer whose upper bound
            ' equals the block size, i.e. exactly that many bytes from index 1; otherwise the
            ' function returns False.
            bRet = Calibrations(idxProg).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(BasicCalibrationInfo, devicename, abs_address, num_bytes_da_chiedere_in_blocco, val_temp) = 1

            If bRet = False Then Exit Function

            idxText = UBound(val_temp)

            If idxText <> num_bytes_da_chiedere_in_blocco Then
                bRet = False
                Exit Function
            End If

            ' ConstrainedCopy either copies the whole block or throws without changing Bycol, so a
            ' partly copied block is never kept.
            Array.ConstrainedCopy(val_temp, 1, Bycol, idxBuffer + 1, idxText)
            idxBuffer += idxText

            ' The device address advances by one block after each successful block.
            abs_address += num_bytes_da_chiedere_in_blocco

        Next idxBufferInBytes

        'Any remainder bytes
        If num_bytes_resto > 0 Then

            bRet = Calibrations(idxProg).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(BasicCalibrationInfo, devicename, abs_address, num_bytes_resto, val_temp) = 1
            If bRet = False Then Exit Function

            idxText = UBound(val_temp)
            If idxText <> num_bytes_resto Then
                bRet = False
                Exit Function
            End If
            Array.ConstrainedCopy(val_temp, 1, Bycol, idxBuffer + 1, idxText)

            idxBuffer += idxText

        End If

        ' val_return is rebuilt as 0 to idxBuffer, so its upper bound equals the byte count
        ' received, which ReadTableRange uses as its copy limit.
        ReDim val_return(0 To idxBuffer)
        Array.ConstrainedCopy(Bycol, 1, val_return, 1, idxBuffer)

        ' Reaching this line means every block and the remainder succeeded; early exits keep the
        ' False set at entry.
        DownloadMemoryBlock = bRet

    End Function

#End Region

End Module
End Namespace
