' Turns a raw byte buffer into a text file with one decimal value per line, and counts devices
' whose memory upload is flagged. Values are read as 2-byte or 4-byte signed integers using
' BitConverter's platform byte order, or as single bytes for any other width.
Imports PriteVia

Namespace DeviceExport
Module ExportHelpers

#Region "rawtxt File Generation"
    Public Sub ExportBytesAsLines(ByVal bytesPerValue As Int32, ByVal data As Byte(), ByVal filePath As String)
        ' A zero width would make the loop step zero, so that case writes nothing and leaves any
        ' existing file untouched.
        If bytesPerValue <> 0 Then
            Try
                Dim shortValue As Int16
                Dim intValue As Integer
                Dim lines As New List(Of String)
                ' If the length is not a multiple of the width, the last Array.Copy throws and the
                ' empty Catch swallows it, so no file is written.
                For offset = 0 To data.Length - 1 Step bytesPerValue
                    Select Case bytesPerValue
                        Case 2
                            Dim shortBytes As Byte() = New Byte(2 - 1) {}
                            Array.Copy(data, offset, shortBytes, 0, 2)
                            shortValue = BitConverter.ToInt16(shortBytes, 0)
                            ' Str puts a leading space before non-negative numbers, which Trim
                            ' removes; on a little-endian machine bytes 01 00 give " 1" and then
                            ' "1".
                            lines.Add(Str(shortValue).Trim())
                            Exit Select
                        Case 4
                            Dim intBytes As Byte() = New Byte(4 - 1) {}
                            Array.Copy(data, offset, intBytes, 0, 4)
                            intValue = BitConverter.ToInt32(intBytes, 0)
                            lines.Add(Str(intValue).Trim())
                            Exit Select
                        ' Any other width, such as 3, still steps by that width but writes only
                        ' the first byte of each group; 6 bytes would give bytes 0 and 3.
                        Case Else
                            lines.Add(Str(data(offset)).Trim())
                            Exit Select
                    End Select
                Next

                System.IO.File.WriteAllLines(filePath, lines.ToArray())
            Catch
            End Try
        End If
    End Sub
#End Region

#Region "MemoryUploadSummary"
    Public Function CountUploadedDevices() As Int32
        Dim uploadedCount As Integer = 0

        ' Rows of the Devices table and entries of DtbHaMemoryUpload are matched by position, so
        ' the flag list needs at least as many entries as there are rows.
        For i As Integer = 0 To StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows.Count - 1
            If StartupModule.SharedData.DtbHaMemoryUpload(i) = True Then
                uploadedCount = uploadedCount + 1
            End If
        Next

        Return uploadedCount
    End Function
#End Region

End Module
End Namespace
