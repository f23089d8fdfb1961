Imports CalneZa
Imports AppState.CalibrationGlobals

Namespace App.Calibration
''' <summary>
''' The calibration table's bytes: read from the table, or from the ECU for an on-line page not yet
''' read (TalvaLor.Calibration reads them through SyneBex), and written into the table and, on
''' line, into the ECU at the table's start address plus the offset.
''' </summary>
Partial Module CalibrationGridHelper

    Private Function TableStart(ByVal calIndex As Integer) As ULong
        With Calibrations(calIndex).BasicCalibrationInfo
            If .IndirizzoAssolutoInizioTabSelezionata Is Nothing Then Return 0
            Return .IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
        End With
    End Function

    ''' <summary>One byte of the table at offset (read from the ECU when it has not been read yet).</summary>
    Public Function ReadByteValue(ByVal online As Boolean, ByVal calIndex As Integer, ByVal deviceName As String, ByVal tableStartAddress As ULong, ByVal offset As Long, ByVal alreadyRead As Boolean, ByVal storeInTable As Boolean, ByRef ok As Boolean, ByRef table As Byte()) As Short
        Return Calibrations(calIndex).Leggi_byte_da_tabella(online, deviceName, tableStartAddress, offset, alreadyRead, storeInTable, ok, table)
    End Function

    ''' <summary>The bytes firstByte..lastByte (inclusive) of an on-line page are read from the ECU into the table.</summary>
    Public Function ReadMemBlock(ByVal calIndex As Integer, ByVal firstByte As ULong, ByVal lastByte As ULong, ByVal maxBlock As Integer) As Boolean
        With Calibrations(calIndex)
            If .BasicCalibrationInfo.TabelType <> 1 OrElse Not AppState2.CalibrationEditorModule.IsOnline Then Return True
            If maxBlock <= 0 Then maxBlock = 256
            Dim position As ULong = firstByte
            While position <= lastByte
                Dim count As Integer = CInt(Math.Min(CULng(maxBlock), lastByte - position + 1UL))
                Dim buffer() As Byte = Nothing
                If Not .ECTCommObj.SCO_ReadNBytesCAN(True, .BasicCalibrationInfo.Devicename, TableStart(calIndex) + position, count, buffer) Then Return False
                If CLng(position) + count - 1 > UBound(.Tabella_array_0based) Then ReDim Preserve .Tabella_array_0based(CInt(position) + count - 1)
                For i As Integer = 0 To count - 1
                    .Tabella_array_0based(CInt(position) + i) = buffer(i + 1)
                Next
                position += CULng(count)
            End While
        End With
        Return True
    End Function

    Public Function ReadCalibrationRange(ByVal calIndex As Integer, ByVal firstByte As ULong, ByVal lastByte As ULong, ByVal maxBlock As Integer) As Boolean
        Return ReadMemBlock(calIndex, firstByte, lastByte, maxBlock)
    End Function
    Public Function LeggiStatoCalibrazioneCompleta(ByVal calIndex As Integer, ByVal firstByte As ULong, ByVal lastByte As ULong, ByVal maxBlock As Integer) As Boolean
        Return ReadMemBlock(calIndex, firstByte, lastByte, maxBlock)
    End Function
    Public Function FindStoredTable(ByVal calIndex As Integer, ByVal firstByte As ULong, ByVal lastByte As ULong, ByVal maxBlock As Integer) As Boolean
        Return ReadMemBlock(calIndex, firstByte, lastByte, maxBlock)
    End Function

    ''' <summary>One value of the object (its BytesSingolaVar bytes at address) into buffer, as stored.</summary>
    Public Function ReadEcuBytes(ByVal calIndex As Integer, ByVal descriptor As OggettoDescrittoreClass, ByRef buffer As Byte(), ByVal address As ULong) As Boolean
        Dim count As Integer = Math.Max(1, CInt(descriptor.BytesSingolaVar))
        ReDim buffer(count - 1)
        Dim ok As Boolean = True
        For i As Integer = 0 To count - 1
            buffer(i) = CByte(ReadByteValue(AppState2.CalibrationEditorModule.IsOnline, calIndex, Calibrations(calIndex).BasicCalibrationInfo.Devicename, TableStart(calIndex), CLng(address) + i, descriptor.GiaLetto, True, ok, Calibrations(calIndex).Tabella_array_0based))
            If Not ok Then Return False
        Next
        Return True
    End Function
    Public Function ReadSocket(ByVal calIndex As Integer, ByVal descriptor As OggettoDescrittoreClass, ByRef buffer As Byte(), ByVal address As ULong) As Boolean
        Return ReadEcuBytes(calIndex, descriptor, buffer, address)
    End Function
    Public Function LeggiArray(ByVal calIndex As Integer, ByVal descriptor As OggettoDescrittoreClass, ByRef buffer As Byte(), ByVal address As ULong) As Boolean
        Return ReadEcuBytes(calIndex, descriptor, buffer, address)
    End Function

    ''' <summary>count bytes at the ECU address (1-based in data) of an on-line device.</summary>
    Public Function ECTReadVARFromMemoryDM(ByVal calIndex As Integer, ByVal deviceName As String, ByVal address As ULong, ByVal count As Integer, ByRef bytesRead As Integer, ByVal online As Boolean, ByRef data As Byte()) As Boolean
        bytesRead = 0
        If Not Calibrations(calIndex).ECTCommObj.SCO_ReadNBytesCAN(online, deviceName, address, count, data) Then Return False
        bytesRead = count
        Return True
    End Function

    ''' <summary>
    ''' count bytes of data into the table at offset, the table marked changed; on line they are sent
    ''' to the ECU too when sendNow, each byte with its value before and after in the step of the
    ''' change notice.
    ''' </summary>
    Private Function WriteTableBytes(ByVal calIndex As Integer, ByVal offset As ULong, ByVal data As Byte(), ByVal count As Integer, ByVal sendNow As Boolean) As Boolean
        With Calibrations(calIndex)
            If CLng(offset) + count - 1 > UBound(.Tabella_array_0based) Then Return False
            Dim online As Boolean = sendNow AndAlso AppState2.CalibrationEditorModule.IsOnline AndAlso .BasicCalibrationInfo.TabelType = 1
            For i As Integer = 0 To count - 1
                If online Then .StepChangedBufferInfo = .StepChangedBufferInfo.Concat({New EvneZa.ModifiedByteInfo With {.offset = CInt(offset) + i, .valueBefore = Calibrations(calIndex).Tabella_array_0based(CInt(offset) + i), .valueAfter = data(i)}}).ToArray()
                .Tabella_array_0based(CInt(offset) + i) = data(i)
            Next
            IsTableModified(calIndex) = True
            If online Then
                .ECTCommObj.WriteCAN_XBasedBuffer(.BasicCalibrationInfo.Devicename, TableStart(calIndex) + offset, data, 0, count)
                AppWindowState.CalibrationProgressMonitor.SendCommand(calIndex, True, 1300, TableStart(calIndex) + offset, count)
            End If
        End With
        Return True
    End Function

    Public Function SendChangedByte(ByVal calIndex As Integer, ByVal offset As ULong, ByVal data As Byte(), ByVal count As Integer, ByVal immediate As Boolean, ByVal pageSize As Integer) As Boolean
        Return WriteTableBytes(calIndex, offset, data, count, immediate)
    End Function
    Public Function ModificaBytesLocali(ByVal calIndex As Integer, ByVal offset As ULong, ByVal data As Byte(), ByVal count As Integer, ByVal sendNow As Boolean, ByVal pageSize As Integer) As Boolean
        Return WriteTableBytes(calIndex, offset, data, count, sendNow)
    End Function
    Public Function Write_WideBand_ArrayByte(ByVal calIndex As Integer, ByVal offset As ULong, ByVal data As Byte(), ByVal count As Integer) As Boolean
        Return WriteTableBytes(calIndex, offset, data, count, True)
    End Function
    Public Function WriteObjectBytes(ByVal calIndex As Integer, ByVal offset As ULong, ByVal data As Byte(), ByVal count As Integer) As Boolean
        Return WriteTableBytes(calIndex, offset, data, count, True)
    End Function

    ''' <summary>The grid value (row, column) of the object written back to its bytes, most significant byte as the device keeps it.</summary>
    Public Sub WriteEcuValue(ByVal calIndex As Integer, ByVal descriptor As OggettoDescrittoreClass, ByVal value As ULong, ByVal row As Integer, ByVal col As Integer)
        Dim size As Integer = Math.Max(1, CInt(descriptor.BytesSingolaVar))
        Dim data(size - 1) As Byte
        For i As Integer = 0 To size - 1
            data(i) = CByte((value >> (8 * i)) And &HFFUL)
        Next
        With Calibrations(calIndex)
            If Not .ECTCommObj Is Nothing AndAlso Not .ECTCommObj.DevIDVAR(.BasicCalibrationInfo.Devicename).LSBMSB Then Array.Reverse(data)
        End With
        Dim offset As ULong = descriptor.byte_inizio.QByte + CULng(((row - 1) * Math.Max(1, descriptor.Bp1Count) + (col - 1)) * size)
        WriteTableBytes(calIndex, offset, data, size, True)
    End Sub

End Module
End Namespace
