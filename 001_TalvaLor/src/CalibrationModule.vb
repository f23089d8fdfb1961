' Saves a memory buffer to disk in a format chosen by the destination file's extension. The
' formats are an XML dataset holding the buffer as Base64, raw bytes or a table text file, HEX, or
' Motorola S-records. SalvaBuffer does the writing for each format. For HEX and S-records it first
' dumps the buffer to Bin.tmp in the temp folder and converts from that file. SalvaBufferSRecord
' first pads or trims the buffer to a start/stop address range and picks an address-space index.
' That index comes from the extension, the end address and a file index, and the user may change
' it. It then calls SalvaBuffer with the index plus 2.
Imports CalneZa
Imports GallaNor.MemDeclaration
Imports DorroLio.EFIDbModule
Imports System.IO.Path
Public Module CalibrationModule

#Region "Salva"

    ''' <summary>
    ''' Native converters take a source path, a destination path and four 32-bit values. They return
    ''' 0 on success or an error code, which data2s19_getError writes as text into a
    ''' caller-allocated string of the given size.
    ''' </summary>
    Private Declare Function data2s19_tab2SRecord Lib "lib_data2s19.dll" (ByVal p0 As String, ByVal p1 As String, ByVal p2 As UInt32, ByVal p3 As UInt32, ByVal p4 As UInt32, ByVal p5 As UInt32) As Int32

    Private Declare Function data2s19_bin2SRecord Lib "lib_data2s19.dll" (ByVal p0 As String, ByVal p1 As String, ByVal p2 As UInt32, ByVal p3 As UInt32, ByVal p4 As UInt32, ByVal p5 As UInt32) As Int32

    Private Declare Sub data2s19_getError Lib "lib_data2s19.dll" (ByVal errorCode As Int32, ByVal error_string As String, ByVal size As Int32)

    ''' <summary>
    ''' Writes the buffer in the format chosen by the extension. Returns False for an unknown
    ''' extension, a failed XML write or a failed conversion; errormessage is set only for XML
    ''' write and conversion failures.
    ''' </summary>
    Public Function SalvaBuffer(ByVal StartAddressRAM As ULong, ByVal filedestinazione As String, ByVal BufferTabella_Scaricata() As Byte, ByVal sizeAddressSpace_in As Int32, ByVal Binary_Format As Boolean, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal DescriptorName As String, ByRef errormessage As String) As Boolean

        ' The old file is removed before the extension is checked, so an unknown extension also
        ' leaves no file behind and returns False.
        If IO.File.Exists(filedestinazione) Then My.Computer.FileSystem.DeleteFile(filedestinazione)

        Dim nomefilewithoutext As String = FileModule.GetFileWithoutExt(filedestinazione)
        ' The cases below are upper-case and Select Case compares as binary text by default, so a
        ' match depends on the casing GetExtension returns.
        Dim extension As String = "." & FileModule.GetExtension(filedestinazione)


        Select Case extension

            Case ".LRNX", ".ECFX", ".TABX"     '--------BENCH x-------------
                Try

                    ' The whole buffer becomes one Base64 string in the Data column, so it
                    ' round-trips byte for byte through the XML.
                    Dim s As String = Convert.ToBase64String(BufferTabella_Scaricata)

                    Dim ds1 As New DataSet()
                    ' WriteXml uses the DataSetName as the root element, so the root takes the
                    ' destination file name without its extension.
                    ds1.DataSetName = GetFileNameWithoutExtension(filedestinazione)
                    Dim mydt As DataTable = ds1.Tables.Add("CDFA")
                    Dim s1 As String = ""

                    mydt.Columns.Add(AggiungiCampo("DeviceName", 10, Nothing))
                    mydt.Columns.Add(AggiungiCampo("Descriptor", 10, Nothing))
                    mydt.Columns.Add(AggiungiCampo("Notes", 10, Nothing))
                    mydt.Columns.Add(AggiungiCampo("Data", 10, Nothing))


                    Dim myrow1 As DataRow = mydt.NewRow
                    ' Only the file name of the device path is stored; the directory part is
                    ' dropped.
                    myrow1("DeviceName") = GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired)
                    myrow1("Descriptor") = DescriptorName
                    myrow1("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(s1))
                    myrow1("Data") = s

                    mydt.Rows.Add(myrow1)

                    ' WriteSchema puts the column definitions in the file so it reads back as the
                    ' same table. Exceptions are printed, and the function returns False.
                    ds1.WriteXml(filedestinazione, XmlWriteMode.WriteSchema)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    errormessage = ex.Message
                    Return False 'errore
                End Try

            Case ".LRN", ".ECF", ".TAB" 'bench con file di testo trasportati in bin perchè FF
                ' When Binary_Format is False the bytes are handed to ScriviFileTabellaDaBuffer
                ' instead; SalvaBufferSRecord always passes False.
                If Binary_Format Then My.Computer.FileSystem.WriteAllBytes(filedestinazione, BufferTabella_Scaricata, False) Else ScriviFileTabellaDaBuffer(filedestinazione, BufferTabella_Scaricata)

            Case ".BIN"
                My.Computer.FileSystem.WriteAllBytes(filedestinazione, BufferTabella_Scaricata, False)

            Case ".HEX"

                Dim sizeAddress As UInt32 = sizeAddressSpace_in
                Dim StartAddressRealRAM32 As UInt32 = StartAddressRAM

                Dim spazio As String = Space(255)
                ' The converter reads from a file path, so the buffer is dumped to a fixed temp
                ' file that each call overwrites.
                Dim FullPathSorgente As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
                My.Computer.FileSystem.WriteAllBytes(FullPathSorgente, BufferTabella_Scaricata, False)

                Dim res1 As Integer = Bin2Hex(FullPathSorgente, filedestinazione, StartAddressRealRAM32)
                If res1 <> 0 Then
                    ' Only the numeric code is reported, e.g. code 5 gives " (5)"; Str adds a
                    ' leading space that Trim removes.
                    errormessage = " (" & Trim(Str(res1)) & ")"

                    Return False 'errore
                End If


            Case ".S19"
                Dim sizeAddress As UInt32 = sizeAddressSpace_in
                Dim StartAddressRealRAM32 As UInt32 = StartAddressRAM

                Dim res1 As Integer
                Dim errormessage_old As String = Space(255)
                Dim l As Integer = 255

                Dim FullPathSorgente As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"

                My.Computer.FileSystem.WriteAllBytes(FullPathSorgente, BufferTabella_Scaricata, False)

                ' S19, S28 and S37 all call the same converter; the S-record type produced follows
                ' the sizeAddressSpace_in the caller passes, not this branch.
                res1 = data2s19_bin2SRecord(FullPathSorgente, filedestinazione, sizeAddress, StartAddressRealRAM32, 0, 0)

                If res1 <> 0 Then
                    data2s19_getError(res1, errormessage_old, l)
                    ' The converter's text is cleaned by PULISCI_STRINGA, and the numeric code is
                    ' appended in parentheses, as in "message (3)".
                    errormessage = PULISCI_STRINGA(errormessage_old, False) & " (" & Trim(Str(res1)) & ")"
                    Return False 'errore
                End If


            Case ".S28"

                Dim sizeAddress As UInt32 = sizeAddressSpace_in
                Dim StartAddressRealRAM32 As UInt32 = StartAddressRAM

                Dim res1 As Integer
                Dim errormessage_old As String = Space(255)
                Dim l As Integer = 255


                Dim FullPathSorgente As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
                My.Computer.FileSystem.WriteAllBytes(FullPathSorgente, BufferTabella_Scaricata, False)

                res1 = data2s19_bin2SRecord(FullPathSorgente, filedestinazione, sizeAddress, StartAddressRealRAM32, 0, 0)

                If res1 <> 0 Then
                    data2s19_getError(res1, errormessage_old, l)
                    errormessage = PULISCI_STRINGA(errormessage_old, False) & " (" & Trim(Str(res1)) & ")"
                    Return False 'errore
                End If


            Case ".S37"


                Dim sizeAddress As UInt32 = sizeAddressSpace_in
                Dim StartAddressRealRAM32 As UInt32 = StartAddressRAM

                Dim res1 As Integer
                Dim errormessage_old As String = Space(255)
                Dim l As Integer = 255


                Dim FullPathSorgente As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Bin.tmp"
                My.Computer.FileSystem.WriteAllBytes(FullPathSorgente, BufferTabella_Scaricata, False)

                res1 = data2s19_bin2SRecord(FullPathSorgente, filedestinazione, sizeAddress, StartAddressRealRAM32, 0, 0)

                If res1 <> 0 Then
                    data2s19_getError(res1, errormessage_old, l)
                    errormessage = PULISCI_STRINGA(errormessage_old, False) & " (" & Trim(Str(res1)) & ")"
                    Return False 'errore
                End If


            Case Else
                Return False
        End Select

        ' This is reached only when the chosen branch did not return False.
        Return True
    End Function

#End Region


    ''' <summary>
    ''' The result is False both when the user cancels the address-space prompt and when saving
    ''' fails. ErroreDuranteIlSalvataggio is True only in the second case.
    ''' </summary>
    Public Function SalvaBufferSRecord(ByVal Estensione As String, _
                            ByVal StartAddressFlash As ULong, _
                            ByVal StopAddressFlash As ULong, _
                            ByVal Buffer_in() As Byte, _
                            ByVal riempimento As Byte, _
                            ByVal nuovo_nome_completo As String, _
                            ByVal FileIndex As Int32, _
                            ByRef SizeAddressSpaceIndex As Int32, _
                            ByRef ErroreDuranteIlSalvataggio As Boolean, _
                            ByRef ErrorMessage As String, _
                            ByVal ApplicationMenu As DataSet, _
                            ByVal LinguaSel As String, _
                            Optional ByVal domandaPerModificareAddressSpaceIndex As Boolean = False) As Boolean

        Dim annullato As Boolean

        Dim Buffer() As Byte = New Byte(Buffer_in.Length - 1) {}
        Buffer = Buffer_in
        ' Length of the Start..Stop range; e.g. Start 4096, Stop 4351 gives 256 bytes.
        Dim sizeTabZoom As Integer = StopAddressFlash - StartAddressFlash + 1

        'controllo dimensione tabella zoomata 20.05.05
        ReDim Preserve Buffer(sizeTabZoom - 1)

        'riempimento
        For i As Integer = Buffer_in.Length To (sizeTabZoom - 1)
            ' Input shorter than the range is padded, e.g. 200 input bytes in a 256-byte range
            ' fill 200..255 with riempimento. Longer input was already cut by the ReDim above, and
            ' then this loop does not run.
            Buffer(i) = riempimento
        Next

        ErroreDuranteIlSalvataggio = False

        Dim oggetto As New OggettoDescrittoreClass

        If StartAddressFlash >= 0 Then

            Dim addrSpaceCustomNumberEstensione, addrSpaceCustomNumberAddress As Integer
            addrSpaceCustomNumberEstensione = 0 : addrSpaceCustomNumberAddress = 0

            ' For .HEX no index is computed, and SizeAddressSpaceIndex keeps the value the caller
            ' passed in.
            If UCase("." & Estensione) <> ".HEX" Then
                Select Case UCase("." & Estensione)
                    Case ".S19"
                        addrSpaceCustomNumberEstensione = 0
                    Case ".S28"
                        addrSpaceCustomNumberEstensione = 1
                    Case ".S37"
                        addrSpaceCustomNumberEstensione = 2
                End Select

                ' These limits are the 16-bit and 24-bit address ranges. A start of 65536 with 256
                ' bytes ends at 65792, which needs index 1.
                If (StartAddressFlash + sizeTabZoom) > 65536 Then
                    addrSpaceCustomNumberAddress = 1
                End If

                If (StartAddressFlash + sizeTabZoom) > 16777216 Then
                    addrSpaceCustomNumberAddress = 2
                End If

                ' The extension's index is raised to what the end address needs, so S19 with an
                ' address needing index 1 becomes 1.
                If addrSpaceCustomNumberEstensione < addrSpaceCustomNumberAddress Then
                    addrSpaceCustomNumberEstensione = addrSpaceCustomNumberAddress
                End If
                ' FileIndex wins only if it is at least the index the address needs and at most 2.
                ' For example, FileIndex 2 with need 1 gives 2, while FileIndex 0 with need 1 is
                ' ignored.
                If FileIndex >= addrSpaceCustomNumberAddress And FileIndex <= 2 Then
                    addrSpaceCustomNumberEstensione = FileIndex
                End If

                SizeAddressSpaceIndex = addrSpaceCustomNumberEstensione
                ' When prompting is requested, the index returned by CustomAddressSpace replaces
                ' the computed one, and annullato reports whether the user cancelled.
                If domandaPerModificareAddressSpaceIndex Then SizeAddressSpaceIndex = CustomAddressSpace(ApplicationMenu, LinguaSel, addrSpaceCustomNumberEstensione, addrSpaceCustomNumberAddress, annullato)
            End If

            'uscita senza salvataggio
            If annullato Then Return False

            'salvataggio
            If Not SalvaBuffer(StartAddressFlash, nuovo_nome_completo, Buffer, SizeAddressSpaceIndex + 2, False, "", "", ErrorMessage) Then
                ' Index 0, 1 or 2 becomes 2, 3 or 4 as sizeAddressSpace_in. Empty device and
                ' descriptor names are passed because the S-record branches do not use them.
                ErroreDuranteIlSalvataggio = True

                Return False
            End If

        Else
            Return False
        End If

        Return True

    End Function
End Module
