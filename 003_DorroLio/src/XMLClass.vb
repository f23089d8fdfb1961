' Loads and saves DataSets as XML files for device and general data. A file can be in a protected
' form that may carry a password, and device files can carry a CRC16 trailer comment. Every reader
' and writer opens its file through MyFileOpen and retries for up to five seconds while the open
' fails, then reports IsLocked when it gives up. The device reader tells a plain file from a
' protected one by its header and gets protected content from the BriraLix ProtectedFile routines.
' It checks the CRC comment against the native crc16 result and asks for the password when the
' file holds one. The device writer appends the optional password comment and the CRC comment
' after the XML, then passes the finished file back through the ProtectedFile routines;
' CheckAutorizzazioni fills the shared UtenteConAbilitazioni field that the readers consult for
' protected files that have no password.
Imports System.IO.IsolatedStorage
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms, TalvaLor
Imports ecu = CalneZa.EvneZa
Imports com = CalneZa.CommonModuleAC
Imports ecs = CalneZa.BriraLix
Imports fi = CalneZa.FileModule
Imports xe = CalneZa.EvneZa
Imports strmod = CalneZa.StringModule
Namespace Global.DorroLio

''' <summary>
''' Holds no open files between calls: each public method opens and closes its own stream, and the
''' only shared state is the permission result written by CheckAutorizzazioni.
''' </summary>
Public Class XMLClass
    Implements IDisposable

#Region "variabili private module-level"
     ''' <summary>
     ''' The first member is fixed at 1 and the rest follow in order, so ToEcu_Kernel_CAN_Id is 2,
     ''' App_CAN_Id is 3 and Kernel_CAN_Id is 4.
     ''' </summary>
     Enum CANK_ID
        ToEcu_App_CAN_Id = 1
        ToEcu_Kernel_CAN_Id
        App_CAN_Id
        Kernel_CAN_Id
    End Enum
    ''' <summary>
    ''' Written only by CheckAutorizzazioni, which resets it to False first; both readers call
    ''' CheckAutorizzazioni immediately before testing it, so they never act on a result from an
    ''' earlier call.
    ''' </summary>
    Private UtenteConAbilitazioni As Boolean

#End Region

    ''' <summary>
    ''' Passing the first array element by reference hands the native routine a pointer to the start
    ''' of the buffer, and length says how many bytes it covers; the two CRC bytes come back through
    ''' crc_b1 and crc_b2.
    ''' </summary>
    Private Declare Sub crc16 Lib "efiskN.dll" (ByRef buffer As Byte, ByVal length As Integer, ByRef crc_b1 As Byte, ByRef crc_b2 As Byte)

#Region "lettura dbXML"


    Private Declare Function CreateFileA Lib "kernel32" (ByVal p1 As String, ByVal p2 As Long, ByVal p3 As Long, ByVal p4 As Long, ByVal p5 As Long, ByVal p6 As Long, ByVal p7 As Long) As Long

    Private Declare Function CloseHandle Lib "kernel32" (ByVal p1 As Long) As Long


    ''' <summary>
    ''' Returns True only when the file exists, opens within five seconds, parses into a fresh
    ''' DataSet and passes the formal table and memory-map checks. ModificatoDevicesXML becomes True
    ''' when the detected encryption or password state differs from the Orig_ flags the caller
    ''' passes, or when the user enters the right password. The checksum outputs, checksumresult and
    ''' the two device flags are written only on the paths that reach them, so callers should preset
    ''' the flags.
    ''' </summary>
    Public Function MyReadXML_device_NOSERVER(ByVal ownerform As Form, ByRef db As DataSet, _
                ByVal XMLFIleName As String, ByRef IsLocked As Boolean, _
                ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, _
                ByVal Separator As Integer, ByRef checksumexists As Boolean, _
                ByRef checksumresult As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, _
                ByVal Orig_DeviceIsEncryptedFlag As Boolean, ByVal Orig_DeviceIsPPFlag As Boolean, _
                ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, ByVal aptu As Boolean) As Boolean


        Dim tempstring As String
        ' Receives the trimmed password found in the file tail; it stays empty unless a
        ' 32-character CP comment was found.
        Dim priorItemPass As String = ""
        ''
        ''
        db = New DataSet()
        ModificatoDevicesXML = False
        ModificatoDevice = False
        ' Receives from VerificaMemoryMap whether it altered the memory map while checking it.
        Dim dataset_changed As Boolean = False
        Dim t1 As Integer
        Dim t2 As Integer = My.Computer.Clock.TickCount
        IsLocked = False
        checksumexists = False


        ' A missing file returns False at once, with IsLocked and the other reset outputs left
        ' False.
        If File.Exists(XMLFIleName) Then


            Dim fs As System.IO.FileStream = Nothing
            t1 = My.Computer.Clock.TickCount

            ' MyFileOpen returns True when the open fails, so this loop retries with no pause
            ' until the open succeeds or more than 5000 ms of tick count have passed.
            While MyFileOpen(XMLFIleName, fs, System.IO.FileMode.Open, IO.FileAccess.Read)
                If My.Computer.Clock.TickCount - t1 > 5000 Then
                    ecu.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & XMLFIleName, True)
                    IsLocked = True
                    Return False
                End If
            End While

            ' Starts at one byte and is resized below: to the marker length for the header test,
            ' or to the whole file when the file is shorter than the marker.
            Dim buffer_clear(0) As Byte
            Dim EncryptedFileFlag As Boolean = False

            Try
                fs.Position = 0
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - can't set stream position:" & XMLFIleName, True)
            End Try

            Dim my_string As String = ""

            'converto a stringa e guardo se parte con "<?xml"
            Try
                ' Only as many bytes as the 28-byte marker string are read for the header test. A
                ' shorter file is read whole and my_string stays empty, so such a file can only be
                ' handled as plain XML.
                If fs.Length >= "ENCRYPTED by EFILibCrypt.dll".Length Then
                    ReDim Preserve buffer_clear("ENCRYPTED by EFILibCrypt.dll".Length - 1) 'codificato
                    fs.Read(buffer_clear, 0, "ENCRYPTED by EFILibCrypt.dll".Length)
                    my_string = System.Text.Encoding.UTF8.GetString(buffer_clear)
                Else
                    ReDim Preserve buffer_clear(CInt(fs.Length) - 1)
                    fs.Read(buffer_clear, 0, CInt(fs.Length))
                End If
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - can't get stream header:" & XMLFIleName, True)
            End Try

            ' An exact match of the leading bytes with the marker selects the protected path;
            ' anything else must look like XML.
            If my_string = "ENCRYPTED by EFILibCrypt.dll" Then 'codificato
                EncryptedFileFlag = True
            Else
                ' At least 4 bytes are needed so the byte-order-mark test below can index bytes 0
                ' to 3; a shorter file is closed and rejected.
                If buffer_clear.Length < 4 Then
                    Try
                        fs.Close()
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                Else
                    Dim tempchar As Byte
                    Dim charini As Integer = 0
                    ' Skips a UTF-8 byte order mark (EF BB BF) so that the test sees the first
                    ' real character, which must be '<' (60). For example, the bytes EF BB BF 3C
                    ' give charini 3 and tempchar 60, so the file passes.
                    If buffer_clear(0) = 239 And buffer_clear(1) = 187 And buffer_clear(2) = 191 Then charini = 3
                    tempchar = buffer_clear(charini)
                    If tempchar <> 60 Then
                        ecu.InstantErrorLog("Device XML read - Can't read db (buffer(0) != 60):" & XMLFIleName, True)
                        Try
                            fs.Close()
                        Catch ex As Exception
                            com.SuperDebugPrint("catch: " & ex.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                        End Try
                        Return False
                    End If
                End If
            End If


            If EncryptedFileFlag Then

                ' The protected path rereads the whole file through ProtectedFile_readAllBytes and
                ' discards the header bytes; fs stays open only so its length can be compared and
                ' so it can be closed later.
                Call ecs.ProtectedFile_initialize()

                ReDim buffer_clear(0)
                Call ecs.ProtectedFile_readAllBytes(XMLFIleName, buffer_clear)
                ''
                ''
                If buffer_clear.Length <> fs.Length Then ' dif buffer e raw data  => fine stream presenza pwd
                    DeviceIsEncryptedFlag = True
                    ' The tail length is chosen to fit the trailer: the CP comment with its
                    ' 32-character padded password (43 bytes), a CRLF (2 bytes) and the CRC
                    ' comment (18 bytes) add up to 63. Shorter content skips the password search.
                    If buffer_clear.Length > 63 Then
                        Dim stringaProv As String = ""
                        Try
                            ' The tail holds the password and CRC comments, whose line ends differ (LF under Mono):
                            ' the whole tail is searched for the password.
                            stringaProv = System.Text.Encoding.UTF8.GetString(buffer_clear, buffer_clear.Length - 63, 63)
                            Dim a_Pav_inFile As String = ""
                            Try
                                Call strmod.EstrapolaStringaFraDelimitatori(1, stringaProv, "<!--CP[", "]-->", a_Pav_inFile, 0, 0, False)
                            Catch ex As Exception
                                com.SuperDebugPrint("catch: " & ex.Message)
                            End Try
                            ' Only a 32-character value counts as a password, which matches the
                            ' PadRight(32) in the writer. Trim then drops the padding, so a stored
                            ' 'abc' followed by 29 spaces compares equal to 'abc' typed at the
                            ' prompt.
                            If Len(a_Pav_inFile) = 32 Then
                                DeviceIsPPFlag = True
                                priorItemPass = Trim(a_Pav_inFile)
                            End If
                        Catch ex As Exception
                            com.SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If

                    ' Compares the state found in the file with the state the caller recorded, so
                    ' that the caller learns that the devices list needs to be saved again.
                    If DeviceIsEncryptedFlag <> Orig_DeviceIsEncryptedFlag Or DeviceIsPPFlag <> Orig_DeviceIsPPFlag Then
                        ModificatoDevicesXML = True
                    End If
                    ' A protected file without a password opens only for a user whose permission
                    ' bit is set; otherwise the stream is closed, the failure is logged and the
                    ' read returns False.
                    If Not DeviceIsPPFlag Then
                        Call CheckAutorizzazioni()
                        If Not UtenteConAbilitazioni Then
                            ecu.InstantErrorLog("Device XML read - Can't read encrypted db:" & XMLFIleName, True)
                            Try
                                fs.Close()
                            Catch ex As Exception
                                com.SuperDebugPrint("catch: " & ex.Message)
                                ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                            End Try
                            Return False
                        End If
                    End If
                End If
                ''
                Dim X As New MemoryStream(buffer_clear)
                X.Flush()
                X.Position = 0
                Dim D As New XmlDocument()
                Try
                    D.Load(X)
                    X.Close()
                Catch ex As Exception
                    X.Close()
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try

                Try
                    db.ReadXml(New XmlNodeReader(D))
                Catch ex As Exception
                    ' On this path a ReadXml failure hands the caller db as Nothing.
                    db = Nothing
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try
            Else 'not CLEAR

                Dim X As MemoryStream
                Dim D As System.Xml.XmlDocument 'XMLDocument
                Try
                    ' Only the header has been read so far, so the plain branch sizes the buffer
                    ' to the full file and rereads it from position 0.
                    ReDim buffer_clear(CInt(fs.Length) - 1)
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - Can't size buffer" & Str(fs.Length) & vbCrLf & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try
                Try
                    fs.Position = 0
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - Can't move stream position:" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try
                Try
                    fs.Read(buffer_clear, 0, CInt(fs.Length))
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - Can't read buffer" & Str(fs.Length) & vbCrLf & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try

                Try
                    fs.Position = 0
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - Can't move stream position:" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try

                ''
                X = New MemoryStream(buffer_clear)
                X.Flush()
                X.Position = 0
                D = New System.Xml.XmlDocument()
                Try
                    D.Load(X)
                    X.Close()
                Catch ex As Exception
                    X.Close()
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try

                Try
                    db.ReadXml(New XmlNodeReader(D))
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - LoadXml - Can't read db:" & XMLFIleName, True)
                    Try
                        fs.Close()
                    Catch ex1 As Exception
                        com.SuperDebugPrint("catch: " & ex1.Message)
                        ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                    End Try
                    Return False
                End Try
            End If

            ' Closing the stream releases the file; the CRC and the checks below work only on the
            ' buffer and the loaded DataSet.
            Try
                fs.Close()
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - can't close stream:" & XMLFIleName, True)
                Return False
            End Try
            'il lock viene rilasciato con la chiusura
            ''''''''''''''''''''''
            ''compute checksum'''
            ''''''''''''''''''''''
            Dim length_notins As Integer
            Dim calc_b1, calc_b2 As Byte
            ' length_notins is 20: a CRLF (2), then '<!--CRC[0x' (10), four hex digits and ']-->'
            ' (4), so the CRC covers everything before the trailer. For example, a 1000-byte
            ' buffer is checksummed over its first 980 bytes.
            length_notins = Len(vbCrLf & "<!--CRC[0x" & "0000" & "]-->")
            Try
                ' On the protected path this is the content returned by
                ' ProtectedFile_readAllBytes, so the CRC is computed over those bytes and not over
                ' the raw file.
                crc16(buffer_clear(0), buffer_clear.Length - length_notins, calc_b1, calc_b2)
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - error in crc16 dll:" & XMLFIleName, True)
                Return False
            End Try
            checksumresult = False
            ' The last 20 bytes are searched for the CRC comment. For files of 20 bytes or fewer,
            ' checksumexists and checksumresult stay False.
            If buffer_clear.Length > 20 Then
                tempstring = ""
                Dim tempstring1 As String
                Try
                    tempstring = System.Text.Encoding.UTF8.GetString(buffer_clear, buffer_clear.Length - 20, 20)
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - can't get crc string:" & XMLFIleName, True)
                    Return False
                End Try
                Dim start_, len_ As Integer
                tempstring1 = ""
                Try
                    Call strmod.EstrapolaStringaFraDelimitatori(1, tempstring, "<!--CRC[0x", "]-->", tempstring1, start_, len_, False)
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - can't get crc from string:" & XMLFIleName, True)
                    Return False
                End Try
                ' Only a four-digit value counts. The first two hex digits give byte 1 and the
                ' last two give byte 2; for example, 'A35F' gives 0xA3 and 0x5F, which are
                ' compared with calc_b1 and calc_b2. A missing or mismatched trailer does not fail
                ' the read; checksumresult just stays False.
                If Len(tempstring1) = 4 Then


                    checksumexists = True
                    Dim cb1, cb2 As Byte

                    Try
                        cb1 = CByte(Val("&H" & Left(tempstring1, 2)))
                        cb2 = CByte(Val("&H" & Right(tempstring1, 2)))
                        checksum_b1_value = cb1
                        checksum_b2_value = cb2
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - can't get crc b1 and b2:" & XMLFIleName, True)
                        Return False
                    End Try
                    If cb1 = calc_b1 And cb2 = calc_b2 Then
                        checksumresult = True
                    End If
                End If
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''verifica formale campi delle tabelle del dataset''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Try
                ' A failure in either validation helper fails the whole read, even though the
                ' DataSet is already loaded.
                Call CalneZa.DataSetUtilitiesModule.VerificaFormaleCampiDelleTabelleDelDataset(db)
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - can't verify db:" & XMLFIleName, True)
                Return False
            End Try
            ''''''''''''''''''''''''''''''''''''''''''
            ''Verifica formale memory map''
            ''''''''''''''''''''''''''''''''''''''''''
            Try
                Call EFIDbModule.VerificaMemoryMap(db, dataset_changed)
            Catch ex As Exception
                com.SuperDebugPrint("catch: " & ex.Message)
                ecu.InstantErrorLog("Device XML read - can't verify memory map:" & XMLFIleName, True)
                Return False
            End Try
            ''''''''''''''''''''''''''''''''''''''''''
            ''password''
            ''''''''''''''''''''''''''''''''''''''''''
            t1 = My.Computer.Clock.TickCount
            ' The password is asked for only when the file carries one and aptu is True. Without
            ' aptu the read still succeeds and DeviceIsPPFlag stays True for the caller.
            If DeviceIsPPFlag Then
                If aptu Then
                    Dim priorItemPest = ""
                    Dim parolaOk As Boolean
                    ' A wrong entry reopens the prompt with the last entry filled in. The right
                    ' entry clears both flags and marks both modified so the caller can save the
                    ' file unprotected. Cancelling ends the loop with the flags unchanged, and the
                    ' read still returns True.
                    While True
                        Dim cmdsPAR As New CalneZa.CommonModuleAC.FrmCustomInputBox_var_type
                        With cmdsPAR
                            .Prompt = "Password:"
                            .titolo = "Password"
                            .default_Renamed = priorItemPest
                            .defaultLength = Len(priorItemPest)
                            .cancel = False
                            .multiline = False
                            .ParolaMode = True
                        End With
                        Dim myFrmcustominputbox = New CalneZa.frmCustomInputBox
                        myFrmcustominputbox.frmCustomInputBox_var = cmdsPAR
                        myFrmcustominputbox.caricoValori(Nothing, "")
                        myFrmcustominputbox.ShowDialog()
                        priorItemPest = RTrim(myFrmcustominputbox.frmCustomInputBox_var.Risultato)
                        ' Holds the dialog's cancel field, so True here means the user cancelled
                        ' the prompt.
                        parolaOk = myFrmcustominputbox.frmCustomInputBox_var.cancel
                        myFrmcustominputbox.Dispose()
                        If Not parolaOk Then
                            If priorItemPest <> priorItemPass Then
                                Continue While
                            Else
                                DeviceIsEncryptedFlag = False
                                DeviceIsPPFlag = False
                                ModificatoDevicesXML = True
                                ModificatoDevice = True
                            End If
                        End If
                        Exit While
                    End While
                End If
            End If
            ''''''
            If db.Tables.Contains("CalibrationScalings") Then
                If db.Tables("CalibrationScalings").CaseSensitive Then
                    db.Tables("CalibrationScalings").CaseSensitive = False
                End If
            End If
            If db.Tables.Contains("Groups") Then
                If db.Tables("Groups").CaseSensitive Then
                    db.Tables("Groups").CaseSensitive = False
                End If
            End If
            If db.Tables.Contains("Increments") Then
                If db.Tables("Increments").CaseSensitive Then
                    db.Tables("Increments").CaseSensitive = False
                End If
            End If

            t1 = My.Computer.Clock.TickCount
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads any DataSet file: a first byte of '&lt;' (after an optional byte order mark) means
    ''' plain XML, and anything else goes to the ProtectedFile routines. Unlike the device reader,
    ''' it does no CRC, formal or memory-map checks and never prompts; DeviceIsPPFlag only reports
    ''' whether a 32-character password comment was found.
    ''' </summary>
    Public Function MyReadXML_general_NOSERVER(ByRef Db As DataSet, ByVal filename As String, ByRef IsLocked As Boolean, ByRef DeviceIsPPFlag As Boolean) As Boolean
        'verifica integrità
        'legge data set ( o data table?) e lo carica in memoria
        'lo fa dalla stream.
        '
        ''''''''SEZIONE LETTURA DATASET da file) ''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Db = New DataSet()
        ' Always True, so a header that is not XML is always tried as a protected file instead of
        ' being rejected.
        Dim ConvertiVersoCriptato As Boolean = True
        DeviceIsPPFlag = False
        IsLocked = False
        If File.Exists(filename) Then
            Dim t1 As Integer
            Dim fs As System.IO.FileStream = Nothing
            t1 = My.Computer.Clock.TickCount

            While MyFileOpen(filename, fs, System.IO.FileMode.Open, IO.FileAccess.Read)
                If My.Computer.Clock.TickCount - t1 > 5000 Then
                    ecu.InstantErrorLog("Device XML read - Can't open stream - file is locked:" & filename, True)
                    IsLocked = True
                    Return False
                End If
            End While

            ' The first four bytes are enough for the byte-order-mark test plus one character;
            ' files of 4 bytes or fewer take the else branch at the end and are closed and
            ' reported as failed.
            Dim file_read(3) As Byte
            If fs.Length > 4 Then
                fs.Read(file_read, 0, 4)

                Dim tempchar As Byte
                Dim charini As Integer = 0
                If file_read(0) = 239 And file_read(1) = 187 And file_read(2) = 191 Then charini = 3
                tempchar = file_read(charini)
                If tempchar <> 60 Then
                    If Not ConvertiVersoCriptato Then
                        Return False
                    Else
                        Call ecs.ProtectedFile_initialize()
                        ReDim file_read(0)
                        Call ecs.ProtectedFile_readAllBytes(filename, file_read)
                        ''
                        If file_read.Length <> fs.Length Then ' dif buffer e raw data  => fine stream presenza pwd
                            If file_read.Length > 63 Then
                                Dim stringaProv As String = ""
                                Try
                                    ' The tail holds the password and CRC comments, whose line ends differ (LF under Mono):
                                    ' the whole tail is searched for the password.
                                    stringaProv = System.Text.Encoding.UTF8.GetString(file_read, file_read.Length - 63, 63)
                                    Dim a_Pav_inFile As String = ""
                                    Try
                                        Call strmod.EstrapolaStringaFraDelimitatori(1, stringaProv, "<!--CP[", "]-->", a_Pav_inFile, 0, 0, False)
                                    Catch ex As Exception
                                        com.SuperDebugPrint("catch: " & ex.Message)
                                    End Try
                                    If Len(a_Pav_inFile) = 32 Then
                                        DeviceIsPPFlag = True
                                    End If
                                Catch ex As Exception
                                    com.SuperDebugPrint("catch: " & ex.Message)
                                End Try
                            End If
                            ' Without a password, protected content opens only for a user whose
                            ' permission bit is set.
                            If Not DeviceIsPPFlag Then
                                Call CheckAutorizzazioni()
                                If Not UtenteConAbilitazioni Then
                                    ecu.InstantErrorLog("Device XML read - Can't read encrypted db:" & filename, True)
                                    Try
                                        fs.Close()
                                    Catch ex As Exception
                                        com.SuperDebugPrint("catch: " & ex.Message)
                                        ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                                    End Try
                                    Return False
                                End If
                            End If

                        End If
                        ''
                        Dim X As MemoryStream = New MemoryStream(file_read)
                        X.Flush()
                        X.Position = 0
                        Dim D As System.Xml.XmlDocument = New XmlDocument()
                        Try
                            D.Load(X)
                            X.Close()
                        Catch ex As Exception
                            X.Close()
                            com.SuperDebugPrint("catch: " & ex.Message)
                            ecu.InstantErrorLog("Device XML read - Can't create XmlDocument from string derived by stream buffer:" & filename, True)
                            Try
                                fs.Close()
                            Catch ex1 As Exception
                                com.SuperDebugPrint("catch: " & ex1.Message)
                                ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                            End Try
                            Return False
                        End Try
                        ''
                        Try
                            Db.ReadXml(New XmlNodeReader(D))
                        Catch ex As Exception
                            ' A ReadXml failure hands the caller Db as Nothing.
                            Db = Nothing
                            com.SuperDebugPrint("catch: " & ex.Message)
                            ecu.InstantErrorLog("Device XML read - Can't read db (funzione readXMl):" & filename, True)
                            Try
                                fs.Close()
                            Catch ex1 As Exception
                                com.SuperDebugPrint("catch: " & ex1.Message)
                                ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                            End Try
                            Return False
                        End Try
                    End If
                Else
                    Dim X As MemoryStream
                    Dim D As XmlDocument 'XMLDocument
                    Try
                        ' On the plain path only four bytes have been read, so the buffer is sized
                        ' to the whole file and the file is reread from position 0.
                        ReDim file_read(CInt(fs.Length) - 1)
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't size buffer" & Str(fs.Length) & vbCrLf & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try
                    Try
                        fs.Position = 0
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't move stream position:" & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try
                    Try
                        fs.Read(file_read, 0, CInt(fs.Length))
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't read buffer" & Str(fs.Length) & vbCrLf & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try

                    Try
                        fs.Position = 0
                    Catch ex As Exception
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't move stream position:" & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try

                    X = New MemoryStream(file_read)
                    X.Flush()
                    X.Position = 0
                    D = New System.Xml.XmlDocument()
                    Try
                        D.Load(X)
                        X.Close()
                    Catch ex As Exception
                        X.Close()
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't create XmlDocument from string derived by stream buffer:" & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try

                    Try
                        Db.ReadXml(New XmlNodeReader(D))
                    Catch ex As Exception
                        Db = Nothing
                        com.SuperDebugPrint("catch: " & ex.Message)
                        ecu.InstantErrorLog("Device XML read - Can't read db (funzione readXMl):" & filename, True)
                        Try
                            fs.Close()
                        Catch ex1 As Exception
                            com.SuperDebugPrint("catch: " & ex1.Message)
                            ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                        End Try
                        Return False
                    End Try
                End If
                Try
                    fs.Close()
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                    Return False
                End Try

                ' True is returned only after the stream has closed without error.
                Return True
            Else
                Try
                    fs.Close()
                Catch ex As Exception
                    com.SuperDebugPrint("catch: " & ex.Message)
                    ecu.InstantErrorLog("Device XML read - can't close stream:" & filename, True)
                End Try
            End If
        End If
        ' Reached when the file does not exist or is 4 bytes or shorter.
        Return False
    End Function

   
#End Region

#Region "scrittura dbXML"

#Region "implementazioni - common"


    ''' <summary>
    ''' Writes a copy of db_in, so the caller's DataSet is not touched by the write. FileMode.Create
    ''' truncates any existing file on open. MyEncoding is a code page number passed to
    ''' Encoding.GetEncoding, and True is returned only after the writer and the stream have both
    ''' closed.
    ''' </summary>
    Public Function MyWriteXML_general_NOSERVER(ByVal db_in As DataSet, ByVal Filename As String, ByVal xmlwm As XmlWriteMode, ByRef IsLocked As Boolean, ByVal MyEncoding As Integer) As Boolean
        Dim done As Boolean = False
        Dim db As DataSet = db_in.Copy
        Dim t1 As Integer
        IsLocked = False
        '''''''''''''''SEZIONE SALVATAGGIO DATASET SU FILE''''''''''''''''''
        'no server
        Dim fs As System.IO.FileStream = Nothing
        t1 = My.Computer.Clock.TickCount

        ' Retries the create-and-open with no pause until it succeeds or more than 5000 ms have
        ' passed, then reports IsLocked.
        While MyFileOpen(Filename, fs, System.IO.FileMode.Create, IO.FileAccess.ReadWrite)
            If My.Computer.Clock.TickCount - t1 > 5000 Then
                ecu.InstantErrorLog("Common XML write - Can't open stream - file is locked:" & Filename, True)
                IsLocked = True
                Return done
            End If
        End While

        Dim tw As XmlTextWriter
        ' serve Lock su doc scrittura
        ' Lock(),Unlock()
        ' The parameters indicate a range 
        ' of bytes that should be denied
        ' other processes.
        Try
            ' Locks the first byte for the duration of the write so that other processes that try
            ' to lock it are refused; the lock is released before the writer closes.
            fs.Lock(0, 1)

            tw = New XmlTextWriter(fs, System.Text.Encoding.GetEncoding(MyEncoding))
            tw.Formatting = Xml.Formatting.Indented
            ' Writes the XML declaration with standalone set to yes before the DataSet content.
            tw.WriteStartDocument(True)
            'al momento per scrivere il documento completo
            '(quello derivante dal db) utilizzo questa funzione con  newmode
            db.WriteXml(tw, xmlwm)
            tw.Flush()
            ' Unlock the range of bytes, 
            ' allow other processes access.
            fs.Unlock(0, 1)
            tw.Close()
            fs.Close()
            done = True
        Catch ex As Exception
            com.SuperDebugPrint("catch: " & ex.Message)
            ecu.InstantErrorLog("Common XML write - Can't write db:" & Filename, True)
            Try
                ' On failure only the stream is closed, and done stays False.
                fs.Close()
            Catch ex1 As Exception
                com.SuperDebugPrint("catch: " & ex1.Message)
            End Try
        End Try
        Return done
    End Function

#End Region

#Region "implementazioni - device"

    ''' <summary>
    ''' Writes the DataSet as indented XML in code page 1252, then an optional password comment and
    ''' a CRC comment, and finally passes the file through the ProtectedFile routines when a
    ''' password is set. A True criptato returns False before the file is opened. The trailer's
    ''' checksum bytes are returned to the caller, and the two device flags report whether
    ''' protection was applied.
    ''' </summary>
    Public Function MyWriteXML_device_WithoutNullFields_NOSERVER(ByVal ownerform As Form, ByVal db As DataSet, ByVal XMLfilename As String, ByVal xmlwm As XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean

        If criptato Then Return False

        Dim aPav As String = ""

        IsLocked = False

        Dim fs As System.IO.FileStream = Nothing
        Dim t1 As Integer
        t1 = My.Computer.Clock.TickCount

        ' Unlike the other open loops, a read-only file fails at once with a message box instead
        ' of after five seconds.
        While MyFileOpen(XMLfilename, fs, System.IO.FileMode.Create, IO.FileAccess.ReadWrite)
            If fi.IsFileReadOnly(XMLfilename) Then
                MsgBox("" & vbCrLf & "Can't save the file:" & vbCrLf & XMLfilename & vbCrLf & vbCrLf & "The file is read-only.", MsgBoxStyle.Critical, "Error")
                IsLocked = True
                Return False
            ElseIf My.Computer.Clock.TickCount - t1 > 5000 Then
                ecu.InstantErrorLog("Device XML write - Can't open stream - file is locked:" & XMLfilename, True)
                IsLocked = True
                Return False
            End If
        End While

        ' serve Lock su doc scrittura
        ' Lock(),Unlock()
        ' The parameters indicate a range 
        ' of bytes that should be denied
        ' other processes.
        Dim buffer_clear() As Byte
        Try
        fs.Lock(0, 1)

        ' Code page 1252 is fixed here, whatever encoding the general writer would use.
        Dim tw As XmlTextWriter = New XmlTextWriter(fs, System.Text.Encoding.GetEncoding(1252))
        tw.Formatting = Xml.Formatting.Indented
        tw.WriteStartDocument(True)
        'al momento per scrivere il documento completo
        '(quello derivante dal db) utilizzo questa funzione con  newmode
        db.WriteXml(tw, xmlwm)
        ' With aptu, an empty aptuP prompts for the password twice, while a non-empty aptuP is
        ' used as it is without prompting. Without aptu no password comment is written.
        If aptu Then
            If aptuP = "" Then
                ' Repeats until a non-empty password is entered; cancelling clears aPav and leaves
                ' the loop.
                Do
                    Dim cmdsPAR As New CalneZa.CommonModuleAC.FrmCustomInputBox_var_type
                    With cmdsPAR
                        .Prompt = "Input password:"
                        .titolo = "Password"
                        .default_Renamed = aPav
                        .defaultLength = Len(aPav)
                        .cancel = False
                        .multiline = False
                        .ParolaMode = True
                    End With
                    Dim myFrmcustominputbox = New CalneZa.frmCustomInputBox
                    myFrmcustominputbox.frmCustomInputBox_var = cmdsPAR
                    myFrmcustominputbox.caricoValori(Nothing, "")
                    myFrmcustominputbox.ShowDialog()
                    aPav = RTrim(myFrmcustominputbox.frmCustomInputBox_var.Risultato)
                    Dim parolaOk = myFrmcustominputbox.frmCustomInputBox_var.cancel
                    myFrmcustominputbox.Dispose()

                    If parolaOk Then
                        aPav = ""
                        Exit Do
                    End If
                Loop Until aPav <> ""
                If aPav <> "" Then
                    Dim apav1 = ""
                    ' The confirmation must match the first entry. A mismatch shows a message and
                    ' asks again, and cancelling clears aPav so that no password comment is
                    ' written.
                    Do
                        Dim cmdsPAR As New CalneZa.CommonModuleAC.FrmCustomInputBox_var_type
                        With cmdsPAR
                            .Prompt = "Input password again:"
                            .titolo = "Password"
                            .default_Renamed = apav1
                            .defaultLength = Len(apav1)
                            .cancel = False
                            .multiline = False
                            .ParolaMode = True
                        End With
                        Dim myFrmcustominputbox = New CalneZa.frmCustomInputBox
                        myFrmcustominputbox.frmCustomInputBox_var = cmdsPAR
                        myFrmcustominputbox.caricoValori(Nothing, "")
                        myFrmcustominputbox.ShowDialog()
                        apav1 = RTrim(myFrmcustominputbox.frmCustomInputBox_var.Risultato)
                        Dim parolaOk = myFrmcustominputbox.frmCustomInputBox_var.cancel
                        myFrmcustominputbox.Dispose()
                        '
                        '
                        If parolaOk Then
                            aPav = ""
                            Exit Do
                        End If

                        If apav1 = aPav Then
                            Exit Do
                        Else
                            MsgBox("Passwords do not match!", MsgBoxStyle.Exclamation, "!")
                        End If
                    Loop
                End If
            Else
                aPav = aptuP
            End If
            If aPav <> "" Then
                ' Padding to 32 characters gives the comment the fixed length that the readers'
                ' 63-byte tail search and 32-character test rely on.
                tw.WriteComment("CP[" & aPav.PadRight(32) & "]")
            End If
        End If

        tw.Flush()
        ' The stream was opened ReadWrite so that the bytes written so far, including any CP
        ' comment, can be read back for the CRC. The read leaves the position at the end, so the
        ' CRC comment is appended after those bytes.
        fs.Position = 0
        ReDim buffer_clear(CInt(fs.Length) - 1)
        fs.Read(buffer_clear, 0, CInt(fs.Length))
        ' The CRC covers every byte written before the trailer, which is the same range the device
        ' reader gets by leaving out the last 20 bytes.
        Call crc16(buffer_clear(0), buffer_clear.Length, checksum_b1_value, checksum_b2_value)

        ' Each byte is written as two uppercase hex digits, padded with a leading zero; for
        ' example, 0x0A and 0xF3 give 'CRC[0x0AF3]'.
        tw.WriteComment("CRC[0x" & Right("00" & Hex(checksum_b1_value), 2) & Right("00" & Hex(checksum_b2_value), 2) & "]")


        tw.Flush()
        ' Unlock the range of bytes, 
        ' allow other processes access.
        fs.Unlock(0, 1)
        tw.Close()
        fs.Close()
        Catch ex As Exception
            com.SuperDebugPrint("catch: " & ex.Message)
            ecu.InstantErrorLog("Device XML write - Can't write db:" & XMLfilename, True)
            Try
                fs.Close()
            Catch ex1 As Exception
                com.SuperDebugPrint("catch: " & ex1.Message)
            End Try
            Return False
        End Try

        ' After the plain file is closed, a password causes the bytes from
        ' ProtectedFile_readAllBytes to be written back through ProtectedFile_writeAllBytes on the
        ' same file, and both device flags are set True.
        If aPav <> "" Then
            Call ecs.ProtectedFile_initialize()
            ReDim buffer_clear(0)
            Call ecs.ProtectedFile_readAllBytes(XMLfilename, buffer_clear)
            Call ecs.ProtectedFile_writeAllBytes(XMLfilename, buffer_clear)
            DeviceIsEncryptedFlag = True
            DeviceIsPPFlag = True
        Else
            DeviceIsEncryptedFlag = False
            DeviceIsPPFlag = False
        End If

        Return True
    End Function

#End Region

#End Region

    '********************************************************************
    Public Sub CheckAutorizzazioni()

        ' Starts at False, so a failed start, a failed read or a cleared bit all leave the user
        ' without rights.
        UtenteConAbilitazioni = False

        Dim cpi As Short
        Dim bpi As Byte

        Dim ECTCommObj As New SyneBex("127.0.0.1", False)
        If Not ECTCommObj Is Nothing Then
            Dim ci_sono_init_in_corso = False
            ' When the object reports no earlier permission read, communication is started here
            ' and stopped again after the read. If starting fails, communication is stopped and
            ' the method returns with the field still False.
            If ECTCommObj.RisultatoLetturaAutorizzazioni = False Then
                ci_sono_init_in_corso = True
                If Not AttivaComunicazione(ECTCommObj) Then
                    DisattivaComunicazione(ECTCommObj)
                    Exit Sub
                End If
            End If

            ' The permission read fills this 32-byte buffer; only one bit of it is examined below.
            Dim buffer(31) As Byte
            Dim successo As Boolean = ECTCommObj.SCO_LeggiAutorizzazioni(buffer, False)

            If ci_sono_init_in_corso Then
                DisattivaComunicazione(ECTCommObj)
            End If

            ' Only a successful read can change the field; a failed read keeps the False set at
            ' the start.
            If successo Then
                cpi = 14
                bpi = 1
                If CalneZa.MathModule.valore_dei_bit(buffer(cpi + 1), bpi, bpi, False) = 1 Then
                    UtenteConAbilitazioni = True
                Else
                    UtenteConAbilitazioni = False
                End If
            End If

        End If

    End Sub

#Region "Communication"
    ''' <summary>
    ''' Starts the server and initialises communication only if that succeeds; a failure in either
    ''' step gives False.
    ''' </summary>
    Function AttivaComunicazione(ByVal ECTCommObj As SyneBex) As Boolean
        Dim result As Boolean = False
        If ECTCommObj.LanciaServer() Then
            result = ECTCommObj.SCO_InitComunicazione("")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Frees the client and shuts the server down; CheckAutorizzazioni calls it only when it
    ''' started communication itself.
    ''' </summary>
    Sub DisattivaComunicazione(ByVal ECTCommObj As SyneBex)
        ECTCommObj.LiberaClientEChiudiServer()
    End Sub
#End Region


#Region "métodos privati"
    ''' <summary>
    ''' Returns True when the constructor throws for any reason and False once the stream is open,
    ''' so the callers' While loops repeat while opening fails. On failure, stream keeps whatever it
    ''' held before.
    ''' </summary>
    Private Function MyFileOpen(ByVal FileName As String, _
                ByRef stream As System.IO.FileStream, _
                ByVal fileMode As System.IO.FileMode, _
                ByVal fileAccess As System.IO.FileAccess) As Boolean

        Try
            stream = New System.IO.FileStream(FileName, fileMode, fileAccess)

        Catch ex As Exception
            Return True
        End Try
        Return False

    End Function

#End Region

    ''' <summary>
    ''' Set by Dispose(Boolean) so that repeated calls can be told apart from the first one.
    ''' </summary>
    Protected disposed As Boolean = False
    ''' <summary>
    ''' Only records disposal: the class holds no streams or handles between calls, so there is
    ''' nothing to release.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then

        End If

        disposed = True

    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' Called after Dispose(True), so the garbage collector skips finalization for this object.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Whether the interface's permission key gives this user its rights (byte 15, bit 1), read again through
    ''' CheckAutorizzazioni: False without a connection to the communication server or without the right.
    ''' </summary>
    Public ReadOnly Property UtenteAbilitato As Boolean
        Get
            CheckAutorizzazioni()
            Return UtenteConAbilitazioni
        End Get
    End Property

End Class
End Namespace
