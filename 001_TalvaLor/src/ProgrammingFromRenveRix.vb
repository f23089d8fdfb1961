' The members of Programming that only the older copy (004_RenveRix) held and that the tools call:
' the constructor, OmniProgram/OmniBinary, SendMapFromPCToECU, ScritturaMemoriaAPagine and the SAVE_*_NK routines.
Imports CalneZa
Imports CalneZa.FileModule
Imports CalneZa.DataBaseModule
Imports CalneZa.EvneZa
Imports CalneZa.DeviceModule
Imports CalneZa.TimeModule
Imports CalneZa.StringModule
Imports CalneZa.ECTCalibrationMethods
Imports DorroLio, DorroLio.EvmeLor

Partial Public Class Programming

    ''' <summary>
    ''' Progress window of SendMapFromPCToECU. That method creates and shows it at its start, hides
    ''' it while the key prompts are open, and closes, disposes and clears it at its end.
    ''' ScritturaMemoriaAPagine does not use this field; it works on the bar passed to it as a
    ''' parameter.
    ''' </summary>
    Private _progressBar As CalneZa.BarForm
    ''' <summary>
    ''' Win32 GetKeyState: the high bit (&amp;H8000) of the result is set while the key is held
    ''' down. The key-area loop in SendMapFromPCToECU uses this to poll for ESC.
    ''' </summary>
    Private Declare Function GetKeyState Lib "user32" (ByVal p0 As Integer) As Short
    ''' <summary>
    ''' Win32 PostMessage queues a message to a window and returns without waiting for it to be
    ''' handled.
    ''' </summary>
    Private Declare Function PostMessageA Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Only stores the shared objects and fills the device name list. No device or file is
    ''' touched here.
    ''' </summary>
    Public Sub New(ByVal In_ApplicationMenu As System.Data.DataSet, ByVal In_CommonMenu As System.Data.DataSet, ByVal In_LinguaSel As String, ByVal in_ECTCommObj As SyneBex, ByVal in_ECTDevicesXMLClassObj As EvmeLor, ByVal in_MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
        _communication = in_ECTCommObj
        _applicationMenu = In_ApplicationMenu
        _commonMenu = In_CommonMenu
        ' The language selection string is also the title of every message and input box that this
        ' class opens through Filtered_Gestione_MsgBox and Filtered_Gestione_InputBox.
        DialogTitle = In_LinguaSel
        ' A language code of "L" followed by digits also sets LanguageCode. For example, "L12"
        ' sets it to 12. A non-numeric suffix makes CInt throw.
        If In_LinguaSel.Length > 1 And In_LinguaSel.StartsWith("L") Then
            LanguageCode = CInt(In_LinguaSel.Substring("L".Length, In_LinguaSel.Length - "L".Length))
        End If
        _sharedData = in_ECTDevicesXMLClassObj
        OnBitRate = 1
        ' This list is passed as is to every device property lookup below.
        _deviceNames = New List(Of String)
        _deviceNames.Add("CAN")
        _deviceNames.Add("K-LINE")
        _deviceNames.Add("ETHERNET")
    End Sub

    'aggiunta procedura che viene lanciata quando programmo da linea di comando
    'il file binario
    '-----------------------------------------------
    Public Function OmniProgram(owner As Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                                  ByVal AlterParameter As AlterDeviceEnum, ByVal DaLineaDiComando As Boolean,
                                  ByVal NomeCompletoFileBinario As String, ByVal BINGEN_ContenutoFileBinario As String, ByVal BINGEN_SizeFileBinario As UInt32, ByVal BINGEN_LogicalUnitFileBinario As String, ByVal BINGEN_Filler As Byte,
                                  ByVal NomeCompletoFileCalibrazioneInBinario As String, ByVal NomeCompletoFileTabella As String, ByVal TipologiaCalibrazione As Integer, ByVal IndiceCalibrazioneTarget0Based As Integer, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer,
                                  ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni As Instruction(), ByVal enviro As KeyValue(), ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer
        ' 1 means nothing was programmed and 0 means success. A binary file or logical unit
        ' takes precedence over a calibration table. With none given, the call returns 1
        ' without doing anything.
        Dim retVal As Integer
        retVal = 1
        If NomeCompletoFileBinario <> "" Or BINGEN_LogicalUnitFileBinario <> "" Then
            retVal = OmniBinary(owner, MyRemotableInterface, AlterParameter, DaLineaDiComando,
                                  NomeCompletoFileBinario, BINGEN_ContenutoFileBinario, BINGEN_SizeFileBinario, BINGEN_LogicalUnitFileBinario, BINGEN_Filler,
                                  NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileTabella, NomeCompletoFileDeviceTarget, NomeCompletoFileDeviceAux, CodiceInterfacciaCan, PROGRAMMER_ID, ForcedIP, SerialeECU, CRP_output_is_ignored, istruzioni, enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        ElseIf NomeCompletoFileTabella <> "" Then
            retVal = OmniCalibration(owner, MyRemotableInterface, AlterParameter, DaLineaDiComando,
                                  NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileTabella, TipologiaCalibrazione, IndiceCalibrazioneTarget0Based, NomeCompletoFileDeviceTarget, NomeCompletoFileDeviceAux, CodiceInterfacciaCan, PROGRAMMER_ID, ForcedIP, SerialeECU, CRP_output_is_ignored, istruzioni, enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Routes one binary or logical unit to the transfer path chosen by the file extension and
    ''' the device memory map. Returns 0 on success and 1 otherwise. Some paths can also return
    ''' the result of the launched program.
    ''' </summary>
    Public Function OmniBinary(owner As Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                                  ByVal AlterParameter As AlterDeviceEnum, ByVal DaLineaDiComando As Boolean,
                                  ByVal NomeCompletoFileBinario As String, ByVal BINGEN_ContenutoFileBinario As String, ByVal BINGEN_SizeFileBinario As UInt32, ByVal BINGEN_LogicalUnitFileBinario As String, ByVal BINGEN_filler As Byte,
                                   ByVal NomeCompletoFileCalibrazioneInBinario As String, ByVal NomeCompletoFileCalibrazione As String, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer,
                                  ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni As Instruction(), ByVal enviro As CommonModuleAC.KeyValue(), ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer

        '-----------------------------------------------
        Dim retVal As Integer
        ' res is filled by the reads and property lookups below. From the target read it is passed
        ' on to the transfer routine and, on route 2, as DeviceIsEncrypted of the save routine.
        Dim res As Boolean
        Dim proceduraOK As Boolean
        Dim tipoProtocollo As String = ""

        retVal = 1
        ' Only the auxiliary device read fills this. The target goes into its own MyDevice_ds
        ' further down, so tipoProtocollo, which routes 1 and 3 hand to the built-in transfer,
        ' only ever comes from the auxiliary file.
        Dim MyDevice_MainDs As System.Data.DataSet = New DataSet()
        ' The auxiliary device is read first so that MyDevice_MainDs and tipoProtocollo are
        ' filled before the target. With no auxiliary file, both stay empty.
        If NomeCompletoFileDeviceAux <> "" Then
            If _sharedData.MyReadXML_general(MyRemotableInterface, AlterParameter, MyDevice_MainDs, NomeCompletoFileDeviceAux, res, proceduraOK) = True Then
                Dim IsInPb1 As Boolean

                DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNames, False, IsInPb1, False, False, MyDevice_MainDs, proceduraOK, tipoProtocollo, NomeCompletoFileDeviceAux)
            End If
        End If

        Dim fileUc As String
        ' The uppercased extension of the binary decides the route. Without a file name, the
        ' logical unit name is used in its place.
        If NomeCompletoFileBinario <> "" Then
            fileUc = UCase(FileModule.GetFileExtWithoutDot(NomeCompletoFileBinario))
        Else
            fileUc = BINGEN_LogicalUnitFileBinario
        End If

        Dim ToDeviceVia As Integer = 0
        Dim nomeFile As String = ""

        Dim MyDevice_ds As DataSet = New DataSet
        Select Case UCase(fileUc)
            ' These four extensions go straight to the pseudo-programmer without reading the
            ' target device. The constant used here has value 22, the same code as the
            ' pseudo-programmer route handled further down.
            Case "HDR", "CPT", "HDP", "CRP"
                ToDeviceVia = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                ExternalApplicationIsPseudoprogrammer = True
                Dim abilitazioneCaricaProgrammer As Boolean = False
                ' Nothing is launched when no pseudo-programmer is configured in the registry
                ' (message 195) or one is already running (message 194). In that case the
                ' function returns 1.
                If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 195)
                Else
                    If Me.PseudoProgrammerIsRunning = True Then
                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 194)
                    Else
                        abilitazioneCaricaProgrammer = True
                    End If
                End If
                If abilitazioneCaricaProgrammer = True Then
                    nomeFile = NomeCompletoFileBinario
                    retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, 1, ForcedIP)
                End If
                ' This path returns before the target device file is read.
                Return retVal

            Case Else
                ' When the target device file cannot be read, nothing below runs: no message is
                ' shown and the call returns 1.
                If _sharedData.MyReadXML_general(MyRemotableInterface, AlterParameter, MyDevice_ds, NomeCompletoFileDeviceTarget, proceduraOK, res) = True Then

                    Dim IsInPb1 As Boolean
                    Dim S As String = ""
                    DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNames, False, IsInPb1, False, False, MyDevice_ds, res, S, NomeCompletoFileDeviceTarget)

                    Dim tabMemoryMap As DataTable = MyDevice_ds.Tables("MemoryMap")
                    ' The file extension is matched against the ID column of the device
                    ' MemoryMap table. Only the first matching row is used, and its
                    ' ToDeviceVia picks the transfer route.
                    Dim foundRale As DataRow() = tabMemoryMap.Select("ID='" & UCase(fileUc) & "'")
                    If foundRale.Length > 0 Then
                        ' The column value is an Object converted to Integer. Routes 4 and 2 can
                        ' only be reached through this assignment, so foundRale(0) always exists
                        ' where those routes read it; route 22 can also come from the fallback
                        ' below.
                        ToDeviceVia = foundRale(0)("ToDeviceVia")
                    Else
                        Select Case UCase(fileUc)
                            Case "HDR", "CPT", "HDP", "CRP"
                                ToDeviceVia = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                            Case Else
                                Dim messaggio(0) As String
                                messaggio(0) = fileUc
                                ' An extension that the device's memory map does not list is
                                ' reported with message 192 and ends the call with 1.
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 192, messaggio)
                                Return 1
                        End Select
                    End If

                    ' Routes: 1 and 3 use the built-in transfer, 4 an external program, and 22
                    ' the pseudo-programmer. Route 2 uses the pseudo-programmer or an external
                    ' program after building a temporary file. Any other value does nothing
                    ' and leaves the result at 1.
                    Select Case ToDeviceVia

                        ' Routes 1 and 3 make the same call, passing the binary, the calibration
                        ' in binary and the calibration table together. Only a True result turns
                        ' the return value into 0.
                        Case 1
                            If Gestione_frmTrasTable_GO_FIRMWARE_BOTH(owner, NomeCompletoFileDeviceTarget, MyDevice_ds, res, NomeCompletoFileBinario, NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileCalibrazione, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, tipoProtocollo, TestIdDeviceModificato, NuovoValoreTestIddevice) = True Then
                                retVal = 0
                            End If

                        Case 3
                            If Gestione_frmTrasTable_GO_FIRMWARE_BOTH(owner, NomeCompletoFileDeviceTarget, MyDevice_ds, res, NomeCompletoFileBinario, NomeCompletoFileCalibrazioneInBinario, NomeCompletoFileCalibrazione, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, tipoProtocollo, TestIdDeviceModificato, NuovoValoreTestIddevice) = True Then
                                retVal = 0
                            End If


                        Case 4
                            ExternalApplicationIsPseudoprogrammer = False

                            Dim besscen As Boolean
                            ' The external program is taken from the memory map only when the
                            ' column exists and is not empty. Otherwise the
                            ' ExternalApplication value already held by this instance is used.
                            If tabMemoryMap.Columns.Contains("ExtApp_FileName") = True Then
                                If StringaNonNull(foundRale(0), "ExtApp_FileName") <> "" Then
                                    ExternalApplication = BriraLix.TranslatedFileName(foundRale(0)("ExtApp_FileName"))
                                    ExternalApplication_Parameters = StringaNonNull(foundRale(0), "ExtApp_Parameters")
                                    ' "{d}" in the parameter string is replaced with the full
                                    ' path of the target device file. For example, "-d {d}"
                                    ' becomes "-d " followed by that path.
                                    ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)
                                End If
                            End If


                            ' File.Exists returns False for an empty or Nothing path. A
                            ' missing program is reported with message 196 and nothing is
                            ' launched.
                            besscen = System.IO.File.Exists(ExternalApplication)
                            If besscen = False Then
                                Dim messaggio(0) As String
                                messaggio(0) = ExternalApplication
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 196, messaggio)
                            End If
                            If besscen = True Then
                                nomeFile = NomeCompletoFileBinario
                                ' The protocol type comes from the device ID read into S from
                                ' the target device file.
                                retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, _communication.DevIDVAR(S).ProtocolType, ForcedIP)
                            End If

                        Case 22 ' trasmissione pseudoprogrammer-CPU
                            ' Route 22 acts only when the device file has a
                            ' PrgProgrammerHeader table. Without it, the result stays 1.
                            If MyDevice_ds.Tables.Contains("PrgProgrammerHeader") = True Then

                                ExternalApplicationIsPseudoprogrammer = True
                                Dim abilitazioneCaricaProgrammer As Boolean = False
                                If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 195)
                                Else
                                    If Me.PseudoProgrammerIsRunning = True Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 194)
                                    Else
                                        abilitazioneCaricaProgrammer = True
                                    End If
                                End If
                                If abilitazioneCaricaProgrammer = True Then
                                    nomeFile = NomeCompletoFileBinario
                                    retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, 1, ForcedIP)
                                End If
                            End If

                        ' Like route 22, route 2 needs the PrgProgrammerHeader table. Without it
                        ' the result stays 1 and no message is shown.
                        Case 2
                            If MyDevice_ds.Tables.Contains("PrgProgrammerHeader") = True Then

                                ' The pseudo-programmer is the default here. A program named
                                ' in the memory map row replaces it, and then only that
                                ' program's file has to exist.
                                ExternalApplicationIsPseudoprogrammer = True
                                If tabMemoryMap.Columns.Contains("ExtApp_FileName") = True Then
                                    If StringaNonNull(foundRale(0), "ExtApp_FileName") <> "" Then
                                        ExternalApplication = BriraLix.TranslatedFileName(foundRale(0)("ExtApp_FileName"))
                                        ExternalApplication_Parameters = StringaNonNull(foundRale(0), "ExtApp_Parameters")
                                        ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                        ExternalApplicationIsPseudoprogrammer = False
                                    End If
                                End If

                                Dim abilitazioneCaricaProgrammer As Boolean = False
                                If ExternalApplicationIsPseudoprogrammer = True Then
                                    If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 195)
                                    Else
                                        If Me.PseudoProgrammerIsRunning = True Then
                                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 194)
                                        Else
                                            abilitazioneCaricaProgrammer = True
                                        End If
                                    End If
                                Else
                                    If System.IO.File.Exists(ExternalApplication) = True Then
                                        abilitazioneCaricaProgrammer = True
                                    Else
                                        Dim messaggio(0) As String
                                        messaggio(0) = ExternalApplication
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 196, messaggio)
                                    End If
                                End If

                                If abilitazioneCaricaProgrammer = True Then

                                    Dim saltaDecodifica As Boolean = False
                                    ' A logical unit name replaces the binary path with a
                                    ' generated file, so from here on NomeCompletoFileBinario
                                    ' names tmp.<unit> in the temporary directory. The extension
                                    ' test below then sees the unit name: a unit of HDR is sent as
                                    ' it is, and any other unit is converted first.
                                    If BINGEN_LogicalUnitFileBinario <> "" Then
                                        ' Doubled backslashes are collapsed, so a temporary
                                        ' directory ending in "\" still gives a valid path.
                                        NomeCompletoFileBinario = FileModule.GetTemporaryDirectory & "\" & "tmp" & "." & BINGEN_LogicalUnitFileBinario
                                        NomeCompletoFileBinario = Replace(NomeCompletoFileBinario, "\\", "\")

                                        'pensandoci solo situazione testuale
                                        Dim fillerLen As Integer = CInt(BINGEN_SizeFileBinario - 1)

                                        ' BINGEN_SizeFileBinario is UInt32, so the subtraction
                                        ' widens to Long before CInt. A size of 0 gives
                                        ' fillerLen = -1 and takes the empty-file branch
                                        ' instead of failing. A size of 8 gives fillerLen = 7,
                                        ' the last index of an 8-byte array.
                                        If fillerLen >= 0 Then
                                            ' Leading and trailing spaces are trimmed before the
                                            ' length check, so they never count toward the size
                                            ' or reach the file.
                                            BINGEN_ContenutoFileBinario = Trim(BINGEN_ContenutoFileBinario)

                                            If Strings.Len(BINGEN_ContenutoFileBinario) > BINGEN_SizeFileBinario Then
                                                If BINGEN_SizeFileBinario = 0 Then
                                                    BINGEN_ContenutoFileBinario = ""
                                                Else
                                                    ' Text longer than the size is cut, so the file is
                                                    ' never longer than BINGEN_SizeFileBinario bytes.
                                                    BINGEN_ContenutoFileBinario = Strings.Left(BINGEN_ContenutoFileBinario, BINGEN_SizeFileBinario)
                                                End If
                                            End If

                                            ' ASCII encoding gives one byte per character, so
                                            ' the byte count equals Strings.Len. The filler loop
                                            ' relies on that to start right after the text.
                                            ' Characters outside ASCII are written as '?'.
                                            Dim byteArrayContent As Byte() = New System.Text.ASCIIEncoding().GetBytes(BINGEN_ContenutoFileBinario)
                                            ' Worked example: size 8, content "AB12", filler
                                            ' &HFF. The array is resized to 8 bytes, and indexes
                                            ' 4 to 7 become &HFF, giving 41 42 31 32 FF FF FF
                                            ' FF.
                                            ReDim Preserve byteArrayContent(fillerLen)
                                            For iiu As Integer = Strings.Len(BINGEN_ContenutoFileBinario) To fillerLen
                                                byteArrayContent(iiu) = BINGEN_filler
                                            Next

                                            If System.IO.File.Exists(NomeCompletoFileBinario) = True Then
                                                System.IO.File.Delete(NomeCompletoFileBinario)
                                            End If
                                            System.IO.File.WriteAllBytes(NomeCompletoFileBinario, byteArrayContent)
                                        Else
                                            If System.IO.File.Exists(NomeCompletoFileBinario) = True Then
                                                System.IO.File.Delete(NomeCompletoFileBinario)
                                            End If
                                            ' With a size of 0, an empty file is still created,
                                            ' so the transfer below always has a file to open.
                                            Dim frvf As Integer = FreeFile()
                                            FileOpen(frvf, NomeCompletoFileBinario, OpenMode.Output)
                                            FileClose(frvf)
                                        End If
                                    End If

                                    ' Files with these extensions are sent as they are. Any
                                    ' other file is first converted into tmp.xxx in the
                                    ' temporary directory, and it is sent only if that
                                    ' conversion succeeds.
                                    Select Case UCase(FileModule.GetFileExtWithoutDot(NomeCompletoFileBinario))
                                        Case "HDR", "CPT", "HDP", "CRP"
                                            nomeFile = NomeCompletoFileBinario
                                            saltaDecodifica = True
                                        Case Else
                                            ' tmp.xxx is only the starting name. nomeFile is
                                            ' passed ByRef as NomeFinaleImposto and res as
                                            ' DeviceIsEncrypted, so after the save nomeFile holds
                                            ' whatever final name the save routine set.
                                            nomeFile = FileModule.GetTemporaryDirectory & "\" & "tmp.xxx"

                                            Call StringModule.SostituisciStringa(nomeFile, "\\", "\")
                                            ' The ECU serial text is converted to Int32 before
                                            ' the call.
                                            If Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner, DaLineaDiComando, CalneZa.StringModule.StringToInt32(SerialeECU), MyDevice_ds, res,
                                                                NomeCompletoFileDeviceTarget, NomeCompletoFileBinario, nomeFile, False, CRP_output_is_ignored) = True Then
                                                saltaDecodifica = True
                                            End If
                                    End Select

                                    ' When set, this means nomeFile holds a file ready to
                                    ' send. If it is still False, nothing is launched and the
                                    ' result stays 1.
                                    If saltaDecodifica = True Then
                                        retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, _communication.DevIDVAR(S).ProtocolType, ForcedIP)
                                    End If

                                End If

                            End If
                        Case Else

                    End Select

                    ' The target device dataset is disposed only on the path where the device
                    ' file was read.
                    MyDevice_ds.Dispose()
                End If

        End Select

        Return retVal
    End Function

    ''' <summary>
    ''' Writes the binary file into ECU memory page by page, reading each page back to check it.
    ''' When IndirizzoAssolutoWw is valid, it then writes a 32-value key block built from an
    ''' 8-character string, four bytes at a time, also read back. The caller must already hold the
    ''' communication lock (SCO_Client_LockForMe = 1), and the lock is released on every path past
    ''' the entry check. Returns True only when the final result is 0 or the success index; on
    ''' failure it first waits for the user to close the progress bar.
    ''' </summary>
    Public Function SendMapFromPCToECU(owner As Form, NomeFileBinario As String, NomeFileCalibrazioneOriginale As String, DeviceName As String, IndirizzoAssolutoInizioTabSelezionata As AddressS, LunghezzaMassimaTabella As Long, IndirizzoAssolutoWw As AddressS, Pagesize As Integer, Intervalloms As Double, PausaFLAG As Boolean, programmer_id As Int32) As Boolean
        Dim CpVersion As Integer = _communication.DevIDVAR(DeviceName).CpVersion

        Dim I As Int16
        Dim IndirizzoInizioAreaNK As New AddressS

        Dim RisultatoProgramming As Int16

        Dim WWIndex As Int32

        Dim WWid As ULong
        Dim WWStatus As Int16
        Dim WWValue(32) As Int16
        ' WWKey uses indexes 1 to 8; index 0 stays 0.
        Dim WWKey(8) As Int16

        ' Counts consecutive failed read-backs of the key block and is reset after each matching
        ' group of four. It is also passed ByRef to ScritturaMemoriaAPagine, which leaves its
        ' total of mismatched bytes there for the progress message.
        Dim Ripetizione_Errore As Int32

        Dim attensionestring As String
        Dim risposta() As String

        Dim msec As Double

        Dim showparymsgstss As String = ""

        Dim SBufferToFile() As Byte
        ' Base-1 transmit buffer: indexes 1 to 4 carry one group of the key block, and index 0 is
        ' never set.
        Dim WWBuffer(7) As Byte

        SendMapFromPCToECU = False

        ReDim risposta(-1)
        ' Receive buffer for the key block read-back, sized from a status constant. Only indexes 1
        ' to 4 are copied out after each read.
        ReDim SBufferToFile(ERRORE_Errore_in_ricezione_ENQ - 1)

        ' Ends at once with False when the table start address is not valid or the lock is not
        ' held by this client. This happens before the progress bar exists and without calling
        ' SCO_Client_UnLockForMe.
        If Not IndirizzoAssolutoInizioTabSelezionata.IsOK OrElse _communication.SCO_Client_LockForMe <> 1 Then Exit Function

        _progressBar = New BarForm("")

        _progressBar.Show()
        _progressBar.Refresh()
        ' Without PausaFLAG, msec stays 0. That 0 is both the pause handed to the page writer and
        ' the P: value printed in the messages.
        If PausaFLAG Then msec = Intervalloms

        Dim outpath As String = ""
        Dim outname As String = ""
        Dim outext As String = ""
        ' Only outname is used below, as the quoted label in the progress messages.
        dividi_nome_file(NomeFileBinario, outpath, outname, outext)

        Dim sDummy As String
        Dim tmpstring() As String

        ' Starting at the success index means that, when the key block step is skipped, the status
        ' left by the page writer alone decides the outcome.
        RisultatoProgramming = Messaggio_TrasmissioneOk_Index

        ' The static table start address is only checked here, not used. If it cannot be read, the
        ' communication problem message is shown and the call returns False after closing the bar
        ' and releasing the lock.
        If Not _communication.SCO_get_indirizzo_inizio_tab_statica(StaticTableMode, DeviceName, False).IsOK Then

            _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, "", False)

        Else

            Dim lmax As ULong = LunghezzaMassimaTabella

            ' This rounds the length up to a whole number of pages; a Pagesize of 0 makes the
            ' integer division throw. Worked numbers: a maximum of 1000 with 64-byte pages gives
            ' 15.625 against 15, so lmax becomes 16 * 64 = 1024.
            If lmax / Pagesize <> lmax \ Pagesize Then lmax = (lmax \ Pagesize + 1) * Pagesize

            ' A rounded-up value is never below the maximum, so this cap always brings lmax back
            ' to LunghezzaMassimaTabella. In the example, 1024 returns to 1000.
            If lmax > LunghezzaMassimaTabella Then lmax = LunghezzaMassimaTabella

            Dim IndirizzoFineCalibrazione As Long

            ' CInt rounds halves to even. Worked numbers: 48-byte pages give 128 / 48 = 2.67,
            ' rounded to 3, so 144; 64-byte pages give 128.
            IndirizzoFineCalibrazione = CInt(128 / Pagesize) * Pagesize

            Dim dimfilebinario As Long
            ' FileLen, like ReadAllBytes below, throws if the binary file does not exist.
            dimfilebinario = FileLen(NomeFileBinario)

            ' The bar counts bytes: the page writer moves it to the relative offset written so
            ' far, up to lmax.
            _progressBar.SetMax(lmax, False)

            _progressBar.MyMessageVisibility(True)

            _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, """" & outname & """"))

            System.Windows.Forms.Application.DoEvents()

            Dim Bufferletto() As Byte
            ' The whole file is read. ReDim Preserve then sets it to lmax + 1 elements, which cuts
            ' a longer file and pads a shorter one with zeros.
            Bufferletto = System.IO.File.ReadAllBytes(NomeFileBinario)

            ReDim Preserve Bufferletto(lmax)
            Dim I1 As Integer
            ' Every byte moves up one place, giving the base-1 layout the page writer reads from
            ' index 1. Going downward moves each byte before it is overwritten, and index 0 keeps
            ' its old value. Worked numbers: file A B C with lmax 4 becomes A B C 0 0, then A A B
            ' C 0.
            For I1 = lmax - 1 To 0 Step -1

                Bufferletto(I1 + 1) = Bufferletto(I1)

            Next I1

            ' The same address is passed as both calibration start and area start, so the page
            ' writer computes no leading single-byte alignment writes and starts with whole pages
            ' from index 1.
            If ScritturaMemoriaAPagine(_progressBar, DeviceName, IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, lmax, Bufferletto, PausaFLAG, msec, Pagesize, outname, Ripetizione_Errore, RisultatoProgramming) Then

                If Not (_progressBar Is Nothing) Then

                    _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, """" & outname & """" & vbCrLf & "P:" & Str(msec) & " Err:" & Str(Ripetizione_Errore)))

                    System.Windows.Forms.Application.DoEvents()

                End If

                ' A one-second pause follows the pages before the key area is touched or the
                ' result is reported.
                msPause(1000)

                ' Without a valid key area address, the key block step is skipped and the page
                ' writer's status stands.
                If Not (IndirizzoAssolutoWw.IsOK) Then

                    _progressBar.Refresh()
                    msPause(1000)

                Else

                    Ripetizione_Errore = 0
                    ' Programmer 20 uses a fixed built-in string and skips both prompts. Every
                    ' other programmer asks the user, with the bar hidden in the meantime.
                    If programmer_id = 20 Then
                        attensionestring = "SME1P3WC"
                    Else

                        _progressBar.Visible = False

Messaggio_Attension:

                        tmpstring = New String() {}

                        Dim EscapeFlag As Boolean

                        ' First prompt (input message 2). An empty answer or Escape falls back to
                        ' the same fixed string as programmer 20 and skips the confirmation.
                        sDummy = Trim(Filtered_Gestione_InputBox(owner, _applicationMenu, _commonMenu, DialogTitle, 2, tmpstring, "", "", EscapeFlag, True))

                        If sDummy = "" Or EscapeFlag Then

                            attensionestring = "SME1P3WC"
                            GoTo salta

                        End If

                        ' An answer of more than 8 characters after trimming shows the error
                        ' message, and the first prompt is asked again.
                        If Len(sDummy) > 8 Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, Nothing)
                            GoTo Messaggio_Attension
                        End If

                        ' Shorter answers are padded with spaces and uppercased to exactly 8
                        ' characters, so Mid$ below always finds eight characters. For example,
                        ' "ab" becomes "AB" followed by six spaces.
                        attensionestring = UCase(Left(sDummy & Space(8), 8))

Messaggio_Digitazione:

                        tmpstring = {}

                        ' Confirmation prompt (input message 8). Escape is not tested here, and an
                        ' empty answer becomes eight spaces. The first answer was not empty, so an
                        ' empty confirmation never matches and leads back to the first prompt.
                        showparymsgstss = Trim(Filtered_Gestione_InputBox(owner, _applicationMenu, _commonMenu, DialogTitle, 8, tmpstring, "", "", EscapeFlag, True))

                        If Len(showparymsgstss) > 8 Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, Nothing)
                            GoTo Messaggio_Digitazione
                        End If

                        ' Both answers are normalized the same way, so the comparison ignores
                        ' letter case: "abc" confirmed as "ABC" matches.
                        showparymsgstss = UCase(Left(showparymsgstss & Space(8), 8))
                        If showparymsgstss <> attensionestring Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 29, Nothing)
                        End If

                        ' A mismatch, after message 29, restarts from the first prompt, not from
                        ' the confirmation.
                        If showparymsgstss <> attensionestring Then GoTo Messaggio_Attension
salta:

                        ' salta is reached both after a confirmed pair and after the fall-back to
                        ' the fixed string.
                        _progressBar.Visible = True

                    End If

                    ' Seeds Rnd from the seconds since midnight, so each run fills the block with
                    ' different values.
                    Randomize(DateAndTime.Timer)

                    WWStatus = 0
                    For WWIndex = 0 To 31
                        ' Slots 0 to 31 first get random filler. Rnd()*255 lies between 0 and just
                        ' under 255 and converts to Int16 by rounding, so each value is 0 to 255
                        ' and later fits a Byte.
                        WWValue(WWIndex) = Rnd() * 255
                    Next WWIndex

                    For WWIndex = 1 To 8
                        ' Eight random keys are summed into WWStatus. Even 16 terms of 255 each
                        ' total only 4080, well inside Int16.
                        WWKey(WWIndex) = Rnd() * 255
                        WWStatus = WWStatus + WWKey(WWIndex)
                    Next WWIndex

                    ' Each of the eight characters is XORed with its own key and stored at a fixed
                    ' slot, and the stored value is added to WWStatus. A character code up to 255
                    ' XOR a key up to 255 stays in 0 to 255.
                    WWValue(27) = Asc(Mid$(attensionestring, 1, 1)) Xor WWKey(1)
                    WWStatus = WWStatus + WWValue(27)

                    WWValue(4) = Asc(Mid$(attensionestring, 2, 1)) Xor WWKey(2)
                    WWStatus = WWStatus + WWValue(4)

                    WWValue(17) = Asc(Mid$(attensionestring, 3, 1)) Xor WWKey(3)
                    WWStatus = WWStatus + WWValue(17)

                    WWValue(23) = Asc(Mid$(attensionestring, 4, 1)) Xor WWKey(4)
                    WWStatus = WWStatus + WWValue(23)

                    WWValue(7) = Asc(Mid$(attensionestring, 5, 1)) Xor WWKey(5)
                    WWStatus = WWStatus + WWValue(7)

                    WWValue(30) = Asc(Mid$(attensionestring, 6, 1)) Xor WWKey(6)
                    WWStatus = WWStatus + WWValue(30)

                    WWValue(18) = Asc(Mid$(attensionestring, 7, 1)) Xor WWKey(7)
                    WWStatus = WWStatus + WWValue(18)

                    WWValue(15) = Asc(Mid$(attensionestring, 8, 1)) Xor WWKey(8)
                    WWStatus = WWStatus + WWValue(15)

                    ' The keys themselves go into eight further fixed slots, replacing the filler
                    ' there. None of these slots is one of the character slots.
                    WWValue(1) = WWKey(1)
                    WWValue(26) = WWKey(2)
                    WWValue(10) = WWKey(3)
                    WWValue(31) = WWKey(4)
                    WWValue(19) = WWKey(5)
                    WWValue(3) = WWKey(6)
                    WWValue(21) = WWKey(7)
                    WWValue(16) = WWKey(8)

                    ' And binds tighter than Xor, so this stores 255 minus the low byte of
                    ' WWStatus. Worked numbers: a total of 1000 (&H3E8) keeps &HE8 and stores
                    ' &H17. The slot index comes from a status constant.
                    WWValue(ERRORE_Programmazione_interrotta_da_utente) = WWStatus And 255 Xor 255

                    ' The block is written from the key area's start address, and the address
                    ' advances four bytes per group.
                    WWid = IndirizzoAssolutoWw.ReadOnlyAddressValue

                    WWIndex = 0
                    Ripetizione_Errore = 0

                    _progressBar.MyNumberVisibility(False)

                    _progressBar.SetMessage(GetMessaggio_frmStato(2, 4, "") & vbCrLf & GetMessaggio_frmStato(2, 3, " ...") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))

                    Do

                        '   uscita con il tasto ESC
                        If (GetKeyState(&H1B) And &H8000) <> 0 Then
                            ' Holding ESC ends the loop with the same status constant that the
                            ' page writer sets when its bar is escaped.
                            RisultatoProgramming = ERRORE_Errore_in_ricezione_ENQ
                            Exit Do
                        End If

                        ' Four consecutive slots go into indexes 1 to 4 of the base-1 buffer. They
                        ' are written with start 1 and length 4 and read back after 150 ms.
                        WWBuffer(1) = WWValue(WWIndex)
                        WWBuffer(2) = WWValue(WWIndex + 1)
                        WWBuffer(3) = WWValue(WWIndex + 2)
                        WWBuffer(4) = WWValue(WWIndex + 3)

                        _communication.SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, WWid, WWBuffer, 1, 4)
                        msPause(150)

                        _communication.SCO_ReadCAN_ArrayBytes_Versioni(StaticTableMode, DeviceName, WWid, SBufferToFile, 4)
                        Dim sendbuffer(-1) As Byte
                        ReDim sendbuffer(4)

                        ' The four read-back bytes are copied into a fresh base-1 array for the
                        ' comparison.
                        For I = 1 To 4

                            sendbuffer(I) = SBufferToFile(I)

                        Next I

                        ' Any of the four bytes differing counts as one failure of the whole
                        ' group.
                        If (WWValue(WWIndex) <> sendbuffer(1)) Or (WWValue(WWIndex + 1) <> sendbuffer(2)) Or (WWValue(WWIndex + 2) <> sendbuffer(3)) Or (WWValue(WWIndex + 3) <> sendbuffer(4)) Then

                            Ripetizione_Errore = Ripetizione_Errore + 1
                            ' Continue Do jumps to the Loop Until test with WWIndex unchanged, so
                            ' the same group is written again, and the 21st consecutive failure
                            ' ends the loop. attensionestring always has 8 characters here, so the
                            ' result then becomes 15.
                            If Ripetizione_Errore <= 20 Then Continue Do
                            If Len(attensionestring) > 0 Then RisultatoProgramming = 15
                            Exit Do
                        End If

                        ' A matching group clears the failure count, so the limit of 20 applies to
                        ' consecutive failures.
                        Ripetizione_Errore = 0

                        WWIndex = WWIndex + 4
                        WWid = WWid + 4

                    Loop Until WWIndex >= Messaggio_TempoRimastoAlloSpegnimento_Index
                End If

            End If
            ' Shows the message for the final status; on success this is the success text.
            _progressBar.SetMessage(GetMessaggio_frmStato(2, RisultatoProgramming, ""))

            ' Both 0 and the success index count as success. Any other status shows its error, and
            ' a frame timeout also gets the communication problem message.
            If RisultatoProgramming <> 0 And RisultatoProgramming <> Messaggio_TrasmissioneOk_Index Then

                _progressBar.SetMessage(GetMessaggio_frmStato(2, RisultatoProgramming, "") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))

                If RisultatoProgramming = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati Then

                    _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, LanguageCode, "", False)

                End If

                ' The bar is enabled, and the call blocks while pumping window messages until the
                ' user escapes the bar. Only then does the failure path return False.
                _progressBar.Abilitazione(True)

                Do While Not (_progressBar.EscapeInProgressBar)

                    System.Windows.Forms.Application.DoEvents()

                Loop

            Else
                SendMapFromPCToECU = True

            End If

        End If

        ' Runs on both outcomes once the entry check has passed: the bar is released and the lock
        ' checked on entry is freed.
        _progressBar.Close()
        _progressBar.Dispose()
        _progressBar = Nothing
        _communication.SCO_Client_UnLockForMe()

    End Function
    ''' <summary>
    ''' Writes Lent bytes of tabletosend to consecutive addresses from IndirizzoAssolutoInizioArea,
    ''' reading each chunk back and comparing it, and rewrites any chunk that differs. tabletosend
    ''' is base-1: the byte for relative offset r sits at index r + 1. errore ends at the success
    ''' index or at the failure's code, and errcount holds the total of mismatched bytes. Returns
    ''' True only when all Lent bytes were verified. The bar parameter may be Nothing, which turns
    ''' off cancellation, progress updates and DoEvents.
    ''' </summary>
    Public Function ScritturaMemoriaAPagine(ProgramInterfaceCalibrationObject As BarForm, devicename As String, IndirizzoInizioCalibrazione As ULong, IndirizzoAssolutoInizioArea As ULong, Lent As ULong,
                                                                         tabletosend() As Byte, Pausaflag As Boolean, PausaMilli As Double, PageSize As Int32, MemoryName As String, ByRef errcount As Int32, ByRef errore As Int16, Optional ByRef ChangedBufferInfo() As CalneZa.EvneZa.ModifiedByteInfo = Nothing, Optional ByVal ChangedBufferInfoOffset As Integer = 0) As Boolean

        Dim J1 As Int32

        Dim K2 As Int32

        Dim PacketParams(7) As Byte
        Dim PacketLength As Int32

        Dim k1 As Int32
        Dim TrueIndAA As ULong
        Dim TrueIndAR As Int32

        Dim Pagesize_resto As Int32
        Dim Temp_soft_size As Int32

        Dim BufferLetto() As Byte
        Dim BufferDaVerificare() As Byte

        Dim ComparisonIndex As Int32

        Dim ScritturaFalita As Boolean

        Dim inizio_pty As Int32
        Dim soft_size As Int32

        ' This buffer is resized to Temp_soft_size + 1 before each short write.
        ReDim BufferDaVerificare(ERRORE_Errore_in_ricezione_ENQ - 1)

        ' TrueIndAA is the device address of the next chunk. TrueIndAR is the count of bytes sent,
        ' which is also the base-1 index just before the next byte.
        TrueIndAA = IndirizzoAssolutoInizioArea
        TrueIndAR = 0

        ' ComparisonIndex counts verified bytes only. It advances with TrueIndAA on success, while
        ' TrueIndAR is wound back on failure, so at comparison time both point at the chunk start.
        ComparisonIndex = 0

        '   dimensione del frammento dopo il quale si aggiorna la barra di avanzamento
        If Lent >= 640 Then

            ' Progress granularity depends on the total length: 640 bytes or more update every 128
            ' bytes, 256 or more every 32, 128 or more every 16, and shorter areas every page.
            soft_size = 128

        ElseIf Lent >= 256 Then

            soft_size = 32

        ElseIf Lent >= 128 Then

            soft_size = 16

        Else

            soft_size = PageSize

        End If

        ' soft_size is raised to at least one page and then made a multiple of it; the / gives a
        ' Double that rounds back to Int32. Worked numbers: 128 with 48-byte pages gives 2.67,
        ' rounded to 3, so 144. A PageSize of 0 makes the division infinite, and the conversion
        ' throws.
        If soft_size < PageSize Then soft_size = PageSize
        soft_size = soft_size / PageSize
        soft_size = soft_size * PageSize


        ' When soft_size ends at 0, nothing is written and the function returns False without
        ' setting errore or errcount.
        If soft_size <> 0 Then

            errcount = 0

            Temp_soft_size = PageSize

            inizio_pty = 0

            ' The distance from the calibration start to the area start decides how many
            ' single-byte writes come first to reach a page boundary. Worked numbers: 5 bytes past
            ' the start with 8-byte pages gives 8 - 5 = 3 single bytes; 16 bytes past gives 8,
            ' which the next test turns into 0. An area start below the calibration start makes
            ' the unsigned subtraction overflow.
            inizio_pty = CInt(IndirizzoAssolutoInizioArea - IndirizzoInizioCalibrazione)

            inizio_pty = PageSize - (inizio_pty Mod PageSize)

            If inizio_pty = PageSize Then

                inizio_pty = 0

            End If

            ReDim BufferLetto(-1)

            ' The test sits at the end of the loop, so the body runs at least once, even for Lent
            ' = 0.
            Do

                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                    ' Escaping the bar cancels with the status constant and leaves the loop early,
                    ' so the final test returns False.
                    If ProgramInterfaceCalibrationObject.EscapeInProgressBar Then

                        errore = ERRORE_Errore_in_ricezione_ENQ

                        Exit Do
                    End If

                End If

                ' While alignment bytes remain, each round sends one byte; after that, each round
                ' sends a whole page.
                If (inizio_pty > 0) Then

                    Temp_soft_size = 1
                    inizio_pty = inizio_pty - 1

                Else

                    Temp_soft_size = PageSize

                End If

                ' A chunk that would pass Lent is replaced by a 2-byte write when the remainder is
                ' even and a 1-byte write when it is odd. Worked numbers: Lent 13, 8 sent, page 8:
                ' 5 left gives 1 byte, then 4 left gives 2, then 2 left gives 2, ending exactly at
                ' 13.
                If (TrueIndAR + Temp_soft_size > Lent) Then

                    If ((Lent - TrueIndAR) Mod 2) = 0 Then

                        Temp_soft_size = 2

                    Else

                        Temp_soft_size = 1

                    End If

                End If

                ' Up to four bytes go in one direct write from a base-1 buffer. Page sizes of 4 or
                ' less always take this path.
                If Temp_soft_size <= 4 Then

                    If (BufferDaVerificare.Length <> Temp_soft_size + 1) Then ReDim BufferDaVerificare(Temp_soft_size)

                    For k1 = 1 To Temp_soft_size

                        BufferDaVerificare(k1) = tabletosend(TrueIndAR + k1)

                    Next k1

                    _communication.SCO_WriteCAN_ArrayBytes_Versioni(devicename, TrueIndAA, BufferDaVerificare, 1, Temp_soft_size)

                    TrueIndAR = TrueIndAR + Temp_soft_size

                Else

                    ' Larger chunks use packets. A 5-byte announce packet (&HE5) carries the
                    ' address with the most significant byte first (&H00012345 gives 00 01 23 45)
                    ' and the length as a Byte, so a chunk above 255 bytes cannot be stored there
                    ' and the assignment throws. Then come 8-byte data packets (&HE8) and one
                    ' packet for any remainder.
                    PacketLength = 5

                    '---------------------scrivo l'indirizzo fisico complessivo.....---------------
                    PacketParams(0) = (TrueIndAA \ 16777216) And 255
                    PacketParams(1) = (TrueIndAA \ 65536) And 255
                    PacketParams(2) = (TrueIndAA \ 256) And 255
                    PacketParams(3) = (TrueIndAA) And 255
                    '---------------------- fine scrittura indirizzo fisico complessivo.....---------------

                    PacketParams(4) = Temp_soft_size

                    ' *************************************************** prima di iniziare.. dillo al dispositivo...
                    _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE5, PacketLength, PacketParams)

                    ' A 1 ms pause separates the announce packet from the first data packet.
                    DoubleMsPause(1)

                    'Se la dimensione del frammento non é un multiplo di 8, si determina il resto, che verrà utilizzato
                    'per creare la coda

                    Pagesize_resto = Temp_soft_size Mod 8

                    ' Whole 8-byte packets are taken from tabletosend; with 20-byte pages, that is
                    ' two packets and a 4-byte remainder.
                    For J1 = 1 To Temp_soft_size - Pagesize_resto Step 8

                        PacketLength = 8
                        PacketParams(0) = tabletosend(TrueIndAR + 1)
                        PacketParams(1) = tabletosend(TrueIndAR + 2)
                        PacketParams(2) = tabletosend(TrueIndAR + 3)
                        PacketParams(3) = tabletosend(TrueIndAR + 4)
                        PacketParams(4) = tabletosend(TrueIndAR + 5)
                        PacketParams(5) = tabletosend(TrueIndAR + 6)
                        PacketParams(6) = tabletosend(TrueIndAR + 7)
                        PacketParams(7) = tabletosend(TrueIndAR + 8)

                        _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE8, PacketLength, PacketParams)
                        TrueIndAR = TrueIndAR + 8

                    Next J1


                    If Pagesize_resto > 0 Then
                        ' The remainder packet carries its byte count in the low bits of the
                        ' command: 224 Or 4 gives 228, and the packet carries 4 bytes.
                        PacketLength = Pagesize_resto

                        For K2 = 1 To Pagesize_resto

                            PacketParams(K2 - 1) = tabletosend(TrueIndAR + K2)

                        Next K2

                        _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, 224 Or Pagesize_resto, Pagesize_resto, PacketParams)
                        TrueIndAR = TrueIndAR + Pagesize_resto

                    End If

                End If


                ' The optional pause comes after the write and before the read-back.
                If Pausaflag Then
                    DoubleMsPause(PausaMilli)
                End If

                ' BufferLetto is base-1 like tabletosend. It is resized only when the chunk length
                ' changes.
                If BufferLetto.Length <> Temp_soft_size + 1 Then ReDim BufferLetto(Temp_soft_size)

                ' A return of 1 means the Temp_soft_size bytes at TrueIndAA were read. Any other
                ' value is treated as a timeout and ends the write with False.
                If _communication.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, devicename, TrueIndAA, Temp_soft_size, BufferLetto) = 1 Then

                    errore = Messaggio_TrasmissioneOk_Index

                    ScritturaFalita = False
                    For K2 = 1 To Temp_soft_size

                        ' Each differing byte marks the chunk for rewrite and adds to errcount.
                        ' errcount is never reset inside the loop, so more than 500 mismatched
                        ' bytes in total end the write with the auxiliary-device status and False.
                        If BufferLetto(K2) <> tabletosend(ComparisonIndex + K2) Then
                            ScritturaFalita = True
                            errore = ERRORE_OperazioniConDeviceAusiliario

                            errcount = errcount + 1
                            If errcount > 500 Then Exit Do

                        End If

                        If ChangedBufferInfo IsNot Nothing AndAlso ChangedBufferInfo.Length > 0 Then
                            ' Records the value read back for each byte, wrong ones included, at
                            ' its 0-based position plus ChangedBufferInfoOffset. TrueIndAR has
                            ' already moved past the chunk, so TrueIndAR - Temp_soft_size is the
                            ' chunk start. Worked numbers: offset 0 and an 8-byte chunk ending at
                            ' 16 put K2 = 1 into entry 8.
                            ChangedBufferInfo(ChangedBufferInfoOffset + TrueIndAR - Temp_soft_size + K2 - 1).valueAfter = BufferLetto(K2)
                        End If

                    Next K2

                Else
                    ScritturaFalita = True
                    errore = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati
                    Exit Do

                End If

                If Not ScritturaFalita Then

                    ComparisonIndex = ComparisonIndex + Temp_soft_size
                    TrueIndAA = TrueIndAA + Temp_soft_size


                    ' The bar updates only when the count of bytes sent is an exact multiple of
                    ' soft_size. For example, a 1000-byte area with 64-byte pages updates every
                    ' 128 bytes.
                    If (TrueIndAR Mod soft_size) = 0 Then

                        If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                            ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, """" & MemoryName & """" & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf & GetMessaggio_frmStato(4, 2, ""))
                            ProgramInterfaceCalibrationObject.UpdateNumber(TrueIndAR, -1)

                        End If
                    End If

                Else

                    '   errore: si ripete il frammento

                    TrueIndAR = TrueIndAR - Temp_soft_size

                    ' After the rollback, the bar shows the offset to be rewritten. TrueIndAA and
                    ' ComparisonIndex were not advanced, so the next round writes from the same
                    ' address again.
                    If Not (ProgramInterfaceCalibrationObject Is Nothing) Then

                        ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, """" & MemoryName & """" & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf & GetMessaggio_frmStato(4, 2, ""))
                        ProgramInterfaceCalibrationObject.UpdateNumber(TrueIndAR, -1)

                    End If

                End If

                ' DoEvents keeps the bar's window responsive between chunks.
                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                    System.Windows.Forms.Application.DoEvents()
                End If

            Loop Until TrueIndAR >= Lent


            ' Success needs both conditions: all Lent bytes sent and the last verification
            ' matching. A loop left by ESC, a timeout or too many mismatches always fails one of
            ' them, because errore then holds that failure's code.
            If TrueIndAR >= Lent And errore = Messaggio_TrasmissioneOk_Index Then
                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                    ProgramInterfaceCalibrationObject.UpdateNumber(Lent, -1)
                    System.Windows.Forms.Application.DoEvents()
                End If
                ScritturaMemoriaAPagine = True

            Else

                ScritturaMemoriaAPagine = False

            End If

        End If


    End Function
    ''' <summary>
    ''' Short form called from OmniBinary. It is never silent, and it gets a new error list that the
    ''' caller never sees.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner As Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Tras_database As DataSet, DeviceIsEncrypted As Boolean, NomeCompletoFileDeviceTarget As String, NomeCompletoFileBinario As String, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, CRP_output_is_ignored As Integer) As Boolean
        Return Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner, DaLineaDiComando, SerialNumber_DaEsterno, Tras_database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, NomeCompletoFileBinario, CRP_output_is_ignored, False, NomeFinaleImposto, Protetto, New List(Of String))
    End Function

    ''' <summary>
    ''' The programmer's (017) form: silent saves without asking, and errorList collects what
    ''' went wrong.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner As Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Tras_database As DataSet, DeviceIsEncrypted As Boolean, NomeCompletoFileDeviceTarget As String, NomeCompletoFileBinario As String, CRP_output_is_ignored As Integer, silent As Boolean, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, ByRef errorList As List(Of String)) As Boolean

        Dim filename As String
        Dim pathname As String

        Dim exten As String
        Dim estensione_nuovo_file As String
        Gestione_frmTrasTable_SAVE_FIRMWARE_NK = False
        filename = ""
        pathname = ""
        exten = ""
        estensione_nuovo_file = ""

        filename = NomeCompletoFileBinario
        Call dividi_nome_file(filename, pathname, exten, estensione_nuovo_file)
        ' Only the third part of the name is uppercased here; the map routine passes the matching
        ' part unchanged.
        estensione_nuovo_file = UCase(estensione_nuovo_file)


        Dim convertedfilename As String


        ' ASCII or XML calibration text is first converted to a base-0 binary, tmp.bin, in the
        ' temporary directory, with doubled backslashes collapsed as in OmniBinary.
        If (CalibrationASCIIFormatOrXML(filename)) Then

            convertedfilename = GetTemporaryDirectory() & "\tmp.bin"
            SostituisciStringa(convertedfilename, "\\", "\")

            If Not ConvertiTabellaInBinarioBase0(filename, convertedfilename) Then
                ' A failed conversion shows message 219 and returns False without saving.
                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 219, Nothing)
                Gestione_frmTrasTable_SAVE_FIRMWARE_NK = False
                Exit Function
            End If


        Else

            ' Any other file is saved as it is.
            convertedfilename = filename

        End If


        ' Both save routines clear LastSerialNumberStart just before calling Salva_NK.
        LastSerialNumberStart = 0

        ' The second of the two Boolean arguments is False here and True in the map routine. The
        ' two zeros take the places of the map routine's calibration type and 0-based index. The
        ' result is True only when Salva_NK returns True.
        If Salva_NK(owner, DaLineaDiComando, SerialNumber_DaEsterno, Tras_database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, convertedfilename, pathname, exten, estensione_nuovo_file, "SAVE_FIRMWARETOFILENK_TITLE", NomeFinaleImposto, Protetto, errorList, False, False, 0, 0, CRP_output_is_ignored, silent) Then Gestione_frmTrasTable_SAVE_FIRMWARE_NK = True

    End Function


    ''' <summary>
    ''' Map counterpart of the firmware save. It has the same conversion step, shows message 208 on
    ''' a failed conversion, and passes the calibration type and 0-based index on to Salva_NK.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_MAP_NK(owner As Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Tras_Database As DataSet, DeviceIsEncrypted As Boolean, NomeCompletoFileDeviceTarget As String, NomeCompletoFileCalibrazione As String, CalibrationType As Integer, IndiceCalibrazioneTarget0Based As Integer, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, ByRef errorList As List(Of String), CRP_output_is_ignored As Integer, Optional silent As Boolean = False) As Boolean

        Dim nomepath As String
        Dim estensione As String
        Dim estensione_nuovo_file As String
        Gestione_frmTrasTable_SAVE_MAP_NK = False

        nomepath = ""
        estensione = ""
        estensione_nuovo_file = ""


        ' The three name parts go to Salva_NK in the order dividi_nome_file returns them, as in
        ' the firmware routine, but here the third part is not uppercased.
        dividi_nome_file(NomeCompletoFileCalibrazione, nomepath, estensione_nuovo_file, estensione)


        Dim convertedfilename As String


        If (CalibrationASCIIFormatOrXML(NomeCompletoFileCalibrazione)) Then

            convertedfilename = GetTemporaryDirectory() & "\tmp.bin"
            SostituisciStringa(convertedfilename, "\\", "\")

            If Not ConvertiTabellaInBinarioBase0(NomeCompletoFileCalibrazione, convertedfilename) Then
                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 208, Nothing)
                Gestione_frmTrasTable_SAVE_MAP_NK = False
                Exit Function

            End If

        Else

            convertedfilename = NomeCompletoFileCalibrazione

        End If

        'Se tutto è andato bene, salvo il file

        LastSerialNumberStart = 0
        ' Salva_NK gets the map title key, True as its second Boolean argument and the calibration
        ' type and index. Only its True result makes this routine return True.
        If Salva_NK(owner, DaLineaDiComando, SerialNumber_DaEsterno, Tras_Database, DeviceIsEncrypted, NomeCompletoFileDeviceTarget, convertedfilename, nomepath, estensione_nuovo_file, estensione, "SAVE_MAPTOFILENK_TITLE", NomeFinaleImposto, Protetto, errorList, False, True, CalibrationType, IndiceCalibrazioneTarget0Based, CRP_output_is_ignored, silent) Then Gestione_frmTrasTable_SAVE_MAP_NK = True

    End Function

End Class
