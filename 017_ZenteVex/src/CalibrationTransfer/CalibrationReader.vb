Imports PriteVia

Namespace CalibrationTransfer
    ''' <summary>
    ''' Reads a calibration table out of the ECU's memory through the communication server.
    ''' </summary>
    Module CalibrationReader

        ''' <summary>
        ''' Reads length bytes at address of device in blocks of at most maxBuffer bytes (the whole
        ''' table in one block when maxBuffer is 0), showing the progress in bar. buffer holds the
        ''' bytes read; False when a block can't be read.
        ''' </summary>
        Public Function ReadCalibrationRam(ByVal device As String, ByVal address As ULong, ByVal length As Integer, ByVal maxBuffer As Integer, ByVal cpVersion As Integer, ByVal bar As ProgressBar, ByRef buffer() As Byte, ByVal onlyMd5 As Boolean) As Boolean
            If length <= 0 Then Return False
            buffer = New Byte(length - 1) {}
            Dim block As Integer = If(maxBuffer > 0, maxBuffer, length)
            If bar IsNot Nothing Then
                bar.Minimum = 0
                bar.Maximum = length
                bar.Value = 0
            End If
            Dim offset As Integer = 0
            While offset < length
                Dim size As Integer = Math.Min(block, length - offset)
                Dim part(size - 1) As Byte
                If StartupModule.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(True, device, address + CULng(offset), size, part) <> 1 Then Return False
                Array.Copy(part, 0, buffer, offset, size)
                offset += size
                If bar IsNot Nothing Then
                    bar.Value = offset
                    Application.DoEvents()
                End If
            End While
            Return True
        End Function

    End Module
End Namespace
