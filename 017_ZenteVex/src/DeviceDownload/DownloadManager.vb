Imports PriteVia

Namespace DeviceDownload
    ''' <summary>
    ''' Memory upload: reads a memory area of the ECU and writes it to a file.
    ''' </summary>
    Module DownloadManager

        ''' <summary>
        ''' Reads length bytes at address of device (blocks of maxBuffer bytes, the standard block
        ''' size unless lowSpeed), a second time when comparison is set (both reads must be equal),
        ''' and saves them: as text, one value of asciiBytes bytes a line, when hasAscii, else as
        ''' binary. The user chooses the file (name suggested), unless silent: then it goes to the
        ''' temp folder. data holds the bytes read; False when the area can't be read or saved.
        ''' </summary>
        Public Function SendMacroDownloadFlagEmulationAddressLenT(ByVal cpVersion As Integer, ByVal device As String, ByVal address As ULong, ByVal length As Long, ByVal comparison As Boolean, ByVal hasAscii As Boolean, ByVal name As String, ByVal asciiBytes As Integer, ByVal maxBuffer As Integer, ByVal lowSpeed As Boolean, ByRef data() As Byte, ByVal silent As Boolean) As Boolean
            If length <= 0 Then Return False
            If Not ReadArea(device, address, length, maxBuffer, lowSpeed, data) Then Return False
            If comparison Then
                Dim again(-1) As Byte
                If Not ReadArea(device, address, length, maxBuffer, lowSpeed, again) OrElse Not again.SequenceEqual(data) Then Return False
            End If

            Dim extension As String = If(hasAscii AndAlso asciiBytes > 0, "TXT", "BIN")
            Dim fileName As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), name & "." & extension)
            If Not silent Then
                If Not CalneZa.DialogModule.SalvaFile(frmMDI, fileName, MessageTexts.DialogTexts.GetText("SAVE_MEMORYUPLOAD_TITLE", "STANDARD_SAVE"), name, extension, "", StartupModule.LastUsedPath, False) Then Return False
            End If
            If hasAscii AndAlso asciiBytes > 0 Then
                DeviceExport.ExportHelpers.ExportBytesAsLines(asciiBytes, data, fileName)
            Else
                System.IO.File.WriteAllBytes(fileName, data)
            End If
            Return System.IO.File.Exists(fileName)
        End Function

        Private Function ReadArea(ByVal device As String, ByVal address As ULong, ByVal length As Long, ByVal maxBuffer As Integer, ByVal lowSpeed As Boolean, ByRef data() As Byte) As Boolean
            data = New Byte(CInt(length) - 1) {}
            Dim block As Long = If(maxBuffer > 0, maxBuffer, length)
            Dim offset As Long = 0
            While offset < length
                Dim size As Long = Math.Min(block, length - offset)
                Dim part(CInt(size) - 1) As Byte
                If StartupModule.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(Not lowSpeed, device, address + CULng(offset), size, part) <> 1 Then Return False
                Array.Copy(part, 0, data, CInt(offset), CInt(size))
                offset += size
            End While
            Return True
        End Function

    End Module
End Namespace
