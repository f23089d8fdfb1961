' Holds the state for one programming session and routes each request either to a binary transfer
' or to a calibration transfer. The constructor stores the shared communication object, the
' device-description object, and the message and menu datasets. Every later call reuses these. For
' a binary, OmniBinary reads the target device's XML, looks up the file's extension or logical
' unit name in its MemoryMap table, and uses that row's ToDeviceVia value to choose among an
' in-process transfer, an external application and the pseudoprogrammer. Files with extension HDR,
' CPT, HDP or CRP skip that lookup and go straight to the pseudoprogrammer. The public
' ExternalApplication fields are written during routing and keep their values between calls when a
' row has no ExtApp_FileName.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports DevComponents.DotNetBar2

Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Transport names filled once by the constructor in the order CAN, K-LINE, ETHERNET and passed
    ''' unchanged to every DeviceProperties lookup in OmniBinary.
    ''' </summary>
    Private _deviceNameList As List(Of String)
    Private _childProcess As Process
    Private _processExited As Boolean
    ''' <summary>
    ''' Set during routing in OmniBinary. It is True on the pseudoprogrammer routes and False when a
    ''' MemoryMap row supplies an external application (ToDeviceVia 4, or 2 with a non-empty
    ''' ExtApp_FileName).
    ''' </summary>
    Public ExternalApplicationIsPseudoprogrammer As Boolean
    ''' <summary>
    ''' Full path of the external program, taken from the MemoryMap row through
    ''' BriraLix.TranslatedFileName. It is overwritten only when the row has a non-empty
    ''' ExtApp_FileName; otherwise the value from an earlier call stays.
    ''' </summary>
    Public ExternalApplication As String
    ''' <summary>
    ''' Command-line text from ExtApp_Parameters with every "{d}" replaced by the target device file
    ''' path. For example, "-dev {d}" with target "unit.xml" becomes "-dev unit.xml".
    ''' </summary>
    Public ExternalApplication_Parameters As String
    Private BitRateCode As Byte = 0
    Private DefaultBitRate As Byte = 1
    Protected disposed As Boolean = False
    Private _isInitialized As Boolean
    Private OfflineAddressing As Boolean = True

    ''' <summary>
    ''' Numeric codes for progress messages (Messaggio_) and error results (ERRORE_). The values are
    ''' not contiguous, so check every existing value before adding a new code rather than taking
    ''' the previous one plus one.
    ''' </summary>
    Public Const Messaggio_Dispositivo_Index As Integer = 0
    Public Const Messaggio_SpegnereChiave_Index As Integer = 1
    Public Const Messaggio_AccendereChiave_Index As Integer = 2
    Public Const Messaggio_AzzeramentoFlash_Index As Integer = 3
    Public Const Messaggio_TrasmissioneInCorso_Index As Integer = 4
    Public Const Messaggio_Avanzamento_Index As Integer = 5
    Public Const Messaggio_PremereEsc_Index As Integer = 6
    Public Const Messaggio_SpegnereEAccendereChiave_Index As Integer = 7
    Public Const Messaggio_AbilitazioneWren_Index As Integer = 8
    Public Const Messaggio_SimulazioneSpegnimento_Index As Integer = 9
    Public Const Messaggio_TrasmissioneOk_Index As Integer = 10
    Public Const ERRORE_Errore_in_ricezione_ENQ As Integer = 11
    Public Const ERRORE_Errore_in_ricezione_ACK As Integer = 12
    Public Const ERRORE_Programmazione_interrotta_da_utente As Integer = 13
    Public Const ERRORE_OperazioniConDeviceAusiliario As Integer = 14
    Public Const ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati As Integer = 16
    Public Const ERRORE_Indirizzo_di_scrittura_fuori_limiti As Integer = 18
    Public Const ERRORE_Scrittura_dati_fallita As Integer = 19
    Public Const ERRORE_Time_Out_Nessun_Checksum_ricevuto As Integer = 20
    Public Const ERRORE_Errore_di_Checksum As Integer = 21
    Public Const ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri As Integer = 22
    Public Const Messaggio_ErroreApplicazione_Index As Integer = 23
    Public Const Messaggio_DisabilitazioneWren_Index As Integer = 24
    Public Const Messaggio_ResetCan_Index As Integer = 25
    ''' <summary>
    ''' Codes 31 to 33 are declared ahead of 26 to 28; each message is identified by its value, not
    ''' by its position in this list.
    ''' </summary>
    Public Const Messaggio_AttesaAccensione_Index As Integer = 31
    Public Const Messaggio_TempoRimastoAlloSpegnimento_Index As Integer = 32
    Public Const Messaggio_DeviceSpento_Index As Integer = 33
    Public Const ERRORE_Timeout_Aspettando_key_on As Integer = 26
    Public Const ERRORE_Timeout_Aspettando_key_off As Integer = 27
    Public Const ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off As Integer = 28
    Public Const ERRORE_Trasmissione_Interrotta_per_errore_CAN As Integer = 34
    Public Const ERRORE_Errore_Ricevuto_NACK As Integer = 50
    Public Const ERRORE_Errore_Imprevisto As Integer = 51

    ''' <summary>
    ''' Device-description object from the caller; OmniBinary loads each device XML file into a
    ''' DataSet through its MyReadXML_general.
    ''' </summary>
    Private _sharedData As EvmeLor
    Private ProgressForm As ProgressWindow
    Private _progressBar As CalneZa.BarForm
    ''' <summary>
    ''' This dataset, MenuDataSet and _languageCode are always passed together to
    ''' Filtered_Gestione_MsgBox, along with a numeric message id such as 192, 194, 195 or 196.
    ''' </summary>
    Private MessageDataSet As System.Data.DataSet
    Private MenuDataSet As System.Data.DataSet
    Private _languageCode As String
    ''' <summary>
    ''' Assigned only in the constructor, from a language code of the form L followed by a number;
    ''' for example, "L7" yields 7.
    ''' </summary>
    Private ErrorCode As Integer
    ''' <summary>
    ''' Shared communication object; the external-launch routes read DevIDVAR(S).ProtocolType from
    ''' it to pick the protocol argument.
    ''' </summary>
    Private _communication As SyneBex
    Private _remotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface
    Private _windowState As FormWindowState
    Public Const PACCHETTI_IN_1_WRITEFILE As Short = 200
    Public extern_ErroreCanUsb As Boolean
    Public extern_logFlag As Boolean
    ''' <summary>
    ''' Declared with upper bound 12, so it has thirteen slots, indexes 0 through 12.
    ''' </summary>
    Public MeseInglese(12) As String
    Public LastSerialNumberStart As Integer

    ''' <summary>
    ''' Win32 entry points. IsWindow tests whether a handle still refers to an existing window.
    ''' GetLocalTime fills a SYSTEMTIME with the local clock. PostMessageA queues a message without
    ''' waiting for it to be handled. GetKeyState reports a virtual key's state, with the high bit
    ''' set while the key is down.
    ''' </summary>
    Private Declare Function IsWindow Lib "user32" (ByVal p0 As IntPtr) As Integer

    Private Declare Sub GetLocalTime Lib "kernel32" (ByRef p0 As SYSTEMTIME)


    Private Declare Function PostMessageA Lib "user32" Alias "PostMessageA" ( _
                    ByVal p0            As IntPtr, _
                    ByVal p1            As Integer, _
                    ByVal p2            As Integer, _
                    ByVal p3            As Integer) As IntPtr


    Private Declare Function GetKeyState Lib "user32" ( _
                    ByVal p0            As Integer) As Short


    ''' <summary>
    ''' Entry point of bingen.dll returning a Short status; parIni_IN and flagCrypt_OUT are passed
    ''' ByRef, so the library works on the caller's variables rather than on copies.
    ''' </summary>
    Private Declare Function BinaryGenerator Lib "bingen.dll" Alias "binaryGenerator" ( _
                    ByRef parIni_IN     As Integer, _
                    ByVal ecuInfo_IN    As String, _
                    ByVal fileNameIn_IN As String, _
                    ByVal fileNameOut_OUT As String, _
                    ByRef flagCrypt_OUT As Byte) As Short

    ''' <summary>
    ''' Same call as BinaryGenerator with an explicit parIni_IN_Size ahead of the ByRef parIni_IN,
    ''' so the library receives a count alongside the reference it reads.
    ''' </summary>
    Private Declare Function binaryGeneratorV2 Lib "bingen.dll" ( _
                    ByVal parIni_IN_Size As Integer, _
                    ByRef parIni_IN     As Integer, _
                    ByVal ecuInfo_IN    As String, _
                    ByVal fileNameIn_IN As String, _
                    ByVal fileNameOut_OUT As String, _
                    ByRef flagCrypt_OUT As Byte) As Short

    Private Declare Function IsGoodInterface Lib "bingen.dll" Alias "isGoodInterface" () As Short
    Private Declare Function dongleContainKeys Lib "bingen.dll" () As Short
    Private Declare Function dongleIsConnected Lib "bingen.dll" () As Short


    ''' <summary>
    ''' The status code goes in p0, and maxsize tells the library how many characters p1 can hold,
    ''' so p1 should be preallocated to at least that length before the call.
    ''' </summary>
    Private Declare Sub BinaryGeneratorGetErrorMsg Lib "bingen.dll" Alias "binaryGenerator_getErrorMsg" ( _
                    ByVal p0            As Short, _
                    ByVal p1            As String, _
                    ByVal maxsize       As Short)

    Public Event freed()

    ''' <summary>
    ''' Only stores references and builds the transport list; no device or file is touched here.
    ''' In_LinguaSel must not be Nothing, because its Length is read straight away.
    ''' </summary>
    Public Sub New(ByVal applicationid As String, ByVal In_ApplicationMenu As System.Data.DataSet, ByVal In_CommonMenu As System.Data.DataSet, ByVal In_LinguaSel As String, ByVal in_ECTCommObj As SyneBex, ByVal in_ECTDevicesXMLClassObj As EvmeLor, ByVal in_MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface)
        _isInitialized = False
        _communication = in_ECTCommObj
        _remotableInterface = in_MyRemotableInterface
        MessageDataSet = In_ApplicationMenu
        MenuDataSet = In_CommonMenu
        _languageCode = In_LinguaSel
        ' A code such as "L12" gives ErrorCode 12. A lone "L" fails the Length test and is
        ' skipped, while non-numeric text after "L", such as "LX", makes CInt throw.
        If _languageCode.Length > 1 And _languageCode.StartsWith("L") Then
            ErrorCode = CInt(_languageCode.Substring("L".Length, _languageCode.Length - "L".Length))
        End If
        _sharedData = in_ECTDevicesXMLClassObj
        _deviceNameList = New List(Of String)
        _deviceNameList.Add("CAN")
        _deviceNameList.Add("K-LINE")
        _deviceNameList.Add("ETHERNET")
    End Sub

    'aggiunta procedura che viene lanciata quando programmo da linea di comando
    'il file binario
    '-----------------------------------------------
    Public Function OmniProgram(owner As Form, MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface,
                                  ByVal DaLineaDiComando As Boolean,
                                  ByVal NomeCompletoFileBinario As String, ByVal BINGEN_ContenutoFileBinario As String, ByVal BINGEN_SizeFileBinario As UInt32, ByVal BINGEN_LogicalUnitFileBinario As String, ByVal BINGEN_Filler As Byte,
                                  ByVal NomeCompletoFileTabella As String, ByVal TipologiaCalibrazione As Integer, ByVal IndiceCalibrazioneTarget0Based As Integer, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer,
                                  ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni As Instruction(), ByVal enviro As KeyValue(), ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer
        Dim retVal As Integer
        retVal = 1
        ' A binary path or a logical unit name takes priority, and the calibration table is then
        ' ignored. TipologiaCalibrazione and IndiceCalibrazioneTarget0Based reach only the
        ' calibration branch. With all three names empty nothing runs and the default 1 is
        ' returned.
        If NomeCompletoFileBinario <> "" Or BINGEN_LogicalUnitFileBinario <> "" Then
            retVal = OmniBinary(owner, MyRemotableInterface, DaLineaDiComando,
                                  NomeCompletoFileBinario, BINGEN_ContenutoFileBinario, BINGEN_SizeFileBinario, BINGEN_LogicalUnitFileBinario, BINGEN_Filler,
                                  NomeCompletoFileTabella, NomeCompletoFileDeviceTarget, NomeCompletoFileDeviceAux, CodiceInterfacciaCan, PROGRAMMER_ID, ForcedIP, SerialeECU, CRP_output_is_ignored, istruzioni, enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        ElseIf NomeCompletoFileTabella <> "" Then
            retVal = OmniCalibration(owner, MyRemotableInterface, DaLineaDiComando,
                                  NomeCompletoFileTabella, TipologiaCalibrazione, IndiceCalibrazioneTarget0Based, NomeCompletoFileDeviceTarget, NomeCompletoFileDeviceAux, CodiceInterfacciaCan, PROGRAMMER_ID, ForcedIP, SerialeECU, CRP_output_is_ignored, istruzioni, enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns 0 after a successful in-process transfer (ToDeviceVia 1 or 3), 1 when nothing was
    ''' done, or the result of LanciaPseudoProgrammerOAltro. NomeCompletoFileBinario and
    ''' BINGEN_ContenutoFileBinario are reassigned below, which does not affect the caller because
    ''' they are ByVal.
    ''' </summary>
    Public Function OmniBinary(owner As Form, MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface,
                                  ByVal DaLineaDiComando As Boolean,
                                  ByVal NomeCompletoFileBinario As String, ByVal BINGEN_ContenutoFileBinario As String, ByVal BINGEN_SizeFileBinario As UInt32, ByVal BINGEN_LogicalUnitFileBinario As String, ByVal BINGEN_filler As Byte,
                                   ByVal NomeCompletoFileCalibrazione As String, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer,
                                  ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni As Instruction(), ByVal enviro As CommonModuleAC.KeyValue(), ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer

        '-----------------------------------------------
        Dim retVal As Integer
        Dim res As Boolean
        Dim proceduraOK As Boolean
        Dim tipoProtocollo As String = ""

        retVal = 1
        ' Auxiliary device dataset; with no aux file it stays empty and tipoProtocollo stays "".
        ' Both are still handed to the firmware transfer on routes 1 and 3.
        Dim MyDevice_MainDs As System.Data.DataSet = New DataSet()
        If NomeCompletoFileDeviceAux <> "" Then
            ' Only after a successful read of the aux XML are its main device properties,
            ' including tipoProtocollo, filled in.
            If _sharedData.MyReadXML_general(MyRemotableInterface, MyDevice_MainDs, NomeCompletoFileDeviceAux, res, proceduraOK) = True Then
                Dim IsInPb1 As Boolean

                DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, IsInPb1, False, False, MyDevice_MainDs, proceduraOK, tipoProtocollo, NomeCompletoFileDeviceAux)
            End If
        End If

        ' The type key is the upper-cased extension of the binary file, so "fw\app.hex" gives
        ' "HEX". When only a logical unit name is given, that name becomes the key, and it is
        ' upper-cased wherever it is compared.
        Dim fileUc As String
        If NomeCompletoFileBinario <> "" Then
            fileUc = UCase(FileModule.GetFileExtWithoutDot(NomeCompletoFileBinario))
        Else
            fileUc = BINGEN_LogicalUnitFileBinario
        End If

        Dim ToDeviceVia As Integer = 0
        Dim nomeFile As String = ""

        Dim MyDevice_ds As DataSet = New DataSet
        Select Case UCase(fileUc)
            ' These four extensions never load the target XML and go to the pseudoprogrammer with
            ' protocol 1. ToDeviceVia is set to 22, the same value as the pseudoprogrammer route
            ' below, but only the launch result is returned.
            Case "HDR", "CPT", "HDP", "CRP"
                ToDeviceVia = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                ExternalApplicationIsPseudoprogrammer = True
                Dim abilitazioneCaricaProgrammer As Boolean = False
                ' Same readiness check as routes 22 and 2. Message 195 is shown when the registry
                ' has no pseudoprogrammer FileName, and message 194 when PseudoProgrammerIsRunning
                ' is True; in both cases nothing is launched and 1 is returned.
                If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                    Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 195)
                Else
                    If Me.PseudoProgrammerIsRunning = True Then
                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 194)
                    Else
                        abilitazioneCaricaProgrammer = True
                    End If
                End If
                If abilitazioneCaricaProgrammer = True Then
                    nomeFile = NomeCompletoFileBinario
                    ' The same file name is passed for both file arguments, and the protocol is
                    ' fixed at 1 on this route.
                    retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, 1, ForcedIP)
                End If
                Return retVal

            Case Else
                ' If the target XML cannot be read, the whole block is skipped and the default 1
                ' is returned.
                If _sharedData.MyReadXML_general(MyRemotableInterface, MyDevice_ds, NomeCompletoFileDeviceTarget, proceduraOK, res) = True Then

                    Dim IsInPb1 As Boolean
                    Dim S As String = ""
                    ' S receives the device key that DevIDVAR(S) uses later to supply the protocol
                    ' type for external launches.
                    DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, IsInPb1, False, False, MyDevice_ds, res, S, NomeCompletoFileDeviceTarget)

                    ' MemoryMap must exist in the target XML, because Select is called on it
                    ' directly; the row whose ID equals the type key decides the route.
                    Dim tabMemoryMap As DataTable = MyDevice_ds.Tables("MemoryMap")
                    Dim foundRale As DataRow() = tabMemoryMap.Select("ID='" & UCase(fileUc) & "'")
                    ' When no row matches, the type key is shown in message 192 and 1 is returned.
                    ' That return is what lets every route below read foundRale(0).
                    If foundRale.Length > 0 Then
                        ' The route comes from the row; for example, a row with ID HEX and
                        ' ToDeviceVia 2 sends .hex files through the conversion and launch path.
                        ToDeviceVia = foundRale(0)("ToDeviceVia")
                    Else
                        Select Case UCase(fileUc)
                            Case "HDR", "CPT", "HDP", "CRP"
                                ToDeviceVia = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                            Case Else
                                Dim messaggio(0) As String
                                messaggio(0) = fileUc
                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 192, messaggio)
                                Return 1
                        End Select
                    End If

                    ' Routes 1 and 3 run the in-process transfer, 4 launches a configured external
                    ' program, 22 the pseudoprogrammer, and 2 converts the file and then launches
                    ' either one. Any other value leaves retVal at 1.
                    Select Case ToDeviceVia

                        ' Returns 0 only when Gestione_frmTrasTable_GO_FIRMWARE_BOTH reports True;
                        ' the aux dataset and its tipoProtocollo travel with the target data.
                        Case 1
                            If Gestione_frmTrasTable_GO_FIRMWARE_BOTH(owner, NomeCompletoFileDeviceTarget, MyDevice_ds, MyDevice_MainDs, NomeCompletoFileBinario, NomeCompletoFileCalibrazione, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, tipoProtocollo, TestIdDeviceModificato, NuovoValoreTestIddevice) = True Then
                                retVal = 0
                            End If

                        ' Identical to route 1; both values lead to the same transfer call.
                        Case 3
                            If Gestione_frmTrasTable_GO_FIRMWARE_BOTH(owner, NomeCompletoFileDeviceTarget, MyDevice_ds, MyDevice_MainDs, NomeCompletoFileBinario, NomeCompletoFileCalibrazione, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, tipoProtocollo, TestIdDeviceModificato, NuovoValoreTestIddevice) = True Then
                                retVal = 0
                            End If


                        Case 4
                            ExternalApplicationIsPseudoprogrammer = False

                            Dim besscen As Boolean
                            ' ExternalApplication is refreshed only when the row has a non-empty
                            ' ExtApp_FileName; otherwise the path left by an earlier call is
                            ' checked and launched.
                            If tabMemoryMap.Columns.Contains("ExtApp_FileName") = True Then
                                If StringaNonNull(foundRale(0), "ExtApp_FileName") <> "" Then
                                    ExternalApplication = BriraLix.TranslatedFileName(foundRale(0)("ExtApp_FileName"))
                                    ExternalApplication_Parameters = StringaNonNull(foundRale(0), "ExtApp_Parameters")
                                    ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)
                                End If
                            End If


                            ' The existence test runs on the final path. A missing file shows
                            ' message 196 with the path and leaves retVal at 1.
                            besscen = System.IO.File.Exists(ExternalApplication)
                            If besscen = False Then
                                Dim messaggio(0) As String
                                messaggio(0) = ExternalApplication
                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 196, messaggio)
                            End If
                            If besscen = True Then
                                nomeFile = NomeCompletoFileBinario
                                ' Unlike the pseudoprogrammer routes, the protocol argument here
                                ' is the target device's ProtocolType, looked up through S.
                                retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, _communication.DevIDVAR(S).ProtocolType, ForcedIP)
                            End If

                        Case 22 ' trasmissione pseudoprogrammer-CPU
                            ' Routes 22 and 2 need a PrgProgrammerHeader table in the target XML;
                            ' without it nothing happens and 1 is returned.
                            If MyDevice_ds.Tables.Contains("PrgProgrammerHeader") = True Then

                                ExternalApplicationIsPseudoprogrammer = True
                                Dim abilitazioneCaricaProgrammer As Boolean = False
                                If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                    Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 195)
                                Else
                                    If Me.PseudoProgrammerIsRunning = True Then
                                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 194)
                                    Else
                                        abilitazioneCaricaProgrammer = True
                                    End If
                                End If
                                If abilitazioneCaricaProgrammer = True Then
                                    nomeFile = NomeCompletoFileBinario
                                    retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, 1, ForcedIP)
                                End If
                            End If

                        Case 2
                            If MyDevice_ds.Tables.Contains("PrgProgrammerHeader") = True Then

                                ExternalApplicationIsPseudoprogrammer = True
                                ' A non-empty ExtApp_FileName turns this route into an
                                ' external-application launch; without one the pseudoprogrammer is
                                ' used, and the readiness check below follows that flag.
                                If tabMemoryMap.Columns.Contains("ExtApp_FileName") = True Then
                                    If StringaNonNull(foundRale(0), "ExtApp_FileName") <> "" Then
                                        ExternalApplication = BriraLix.TranslatedFileName(foundRale(0)("ExtApp_FileName"))
                                        ExternalApplication_Parameters = StringaNonNull(foundRale(0), "ExtApp_Parameters")
                                        ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                        ExternalApplicationIsPseudoprogrammer = False
                                    End If
                                End If

                                Dim abilitazioneCaricaProgrammer As Boolean = False
                                ' The pseudoprogrammer needs its registry FileName and must not
                                ' already be running. An external application only needs its file
                                ' to exist, or message 196 is shown.
                                If ExternalApplicationIsPseudoprogrammer = True Then
                                    If RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 195)
                                    Else
                                        If Me.PseudoProgrammerIsRunning = True Then
                                            Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 194)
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
                                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 196, messaggio)
                                    End If
                                End If

                                If abilitazioneCaricaProgrammer = True Then

                                    Dim saltaDecodifica As Boolean = False
                                    ' With a logical unit name the binary is not read from disk.
                                    ' Its content is written to tmp.<unit> in the temporary
                                    ' directory, and that file replaces NomeCompletoFileBinario
                                    ' for the rest of the route.
                                    If BINGEN_LogicalUnitFileBinario <> "" Then
                                        NomeCompletoFileBinario = FileModule.GetTemporaryDirectory & "\" & "tmp" & "." & BINGEN_LogicalUnitFileBinario
                                        ' Collapses the doubled backslash produced when the
                                        ' temporary directory already ends with one.
                                        NomeCompletoFileBinario = Replace(NomeCompletoFileBinario, "\\", "\")

                                        'pensandoci solo situazione testuale
                                        Dim fillerLen As Integer = CInt(BINGEN_SizeFileBinario - 1)

                                        ' fillerLen is the last index of a buffer of exactly
                                        ' BINGEN_SizeFileBinario bytes. UInt32 minus Integer
                                        ' widens to Long, so a size of 0 gives -1 rather than
                                        ' wrapping around; that value takes the Else branch and
                                        ' writes an empty file.
                                        If fillerLen >= 0 Then
                                            ' Content is trimmed and then cut to the size; for
                                            ' example, size 4 with "ABCDEF" keeps "ABCD".
                                            BINGEN_ContenutoFileBinario = Trim(BINGEN_ContenutoFileBinario)

                                            If Strings.Len(BINGEN_ContenutoFileBinario) > BINGEN_SizeFileBinario Then
                                                If BINGEN_SizeFileBinario = 0 Then
                                                    BINGEN_ContenutoFileBinario = ""
                                                Else
                                                    BINGEN_ContenutoFileBinario = Strings.Left(BINGEN_ContenutoFileBinario, BINGEN_SizeFileBinario)
                                                End If
                                            End If

                                            ' ASCII gives one byte per character, so the character
                                            ' count equals the byte count and the fill loop can
                                            ' start at Strings.Len.
                                            Dim byteArrayContent As Byte() = New System.Text.ASCIIEncoding().GetBytes(BINGEN_ContenutoFileBinario)
                                            ' Resizes to exactly the size and fills the tail with
                                            ' BINGEN_filler. For example, size 6, content "AB" and
                                            ' filler 255 give bytes 65, 66, 255, 255, 255, 255,
                                            ' with the loop running from 2 to 5.
                                            ReDim Preserve byteArrayContent(fillerLen)
                                            For iiu As Integer = Strings.Len(BINGEN_ContenutoFileBinario) To fillerLen
                                                byteArrayContent(iiu) = BINGEN_filler
                                            Next

                                            ' The old temporary file is removed first, so the
                                            ' result holds exactly these bytes.
                                            If System.IO.File.Exists(NomeCompletoFileBinario) = True Then
                                                System.IO.File.Delete(NomeCompletoFileBinario)
                                            End If
                                            System.IO.File.WriteAllBytes(NomeCompletoFileBinario, byteArrayContent)
                                        Else
                                            If System.IO.File.Exists(NomeCompletoFileBinario) = True Then
                                                System.IO.File.Delete(NomeCompletoFileBinario)
                                            End If
                                            ' Opening for Output and closing at once leaves a
                                            ' zero-length file at the path.
                                            Dim frvf As Integer = FreeFile()
                                            FileOpen(frvf, NomeCompletoFileBinario, OpenMode.Output)
                                            FileClose(frvf)
                                        End If
                                    End If

                                    ' Files with the four pseudoprogrammer extensions are launched
                                    ' as they are. Any other file is first converted by
                                    ' Gestione_frmTrasTable_SAVE_FIRMWARE_NK into tmp.xxx in the
                                    ' temporary directory, and only a True result lets the launch
                                    ' go ahead.
                                    Select Case UCase(FileModule.GetFileExtWithoutDot(NomeCompletoFileBinario))
                                        Case "HDR", "CPT", "HDP", "CRP"
                                            nomeFile = NomeCompletoFileBinario
                                            saltaDecodifica = True
                                        Case Else
                                            nomeFile = FileModule.GetTemporaryDirectory & "\" & "tmp.xxx"

                                            Call StringModule.SostituisciStringa(nomeFile, "\\", "\")
                                            ' The source is NomeCompletoFileBinario, possibly the
                                            ' tmp.<unit> file written above, and the output path
                                            ' is nomeFile; SerialeECU goes in as Int32 via
                                            ' StringModule.StringToInt32.
                                            If Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner, DaLineaDiComando, CalneZa.StringModule.StringToInt32(SerialeECU), MyDevice_ds, MyDevice_MainDs,
                                                                NomeCompletoFileDeviceTarget, NomeCompletoFileBinario, nomeFile, False, CRP_output_is_ignored) = True Then
                                                saltaDecodifica = True
                                            End If
                                    End Select

                                    If saltaDecodifica = True Then
                                        ' Launches either the original file or the converted
                                        ' tmp.xxx, with the target device's protocol type.
                                        retVal = LanciaPseudoProgrammerOAltro(owner, nomeFile, nomeFile, enviro, PROGRAMMER_ID, _communication.DevIDVAR(S).ProtocolType, ForcedIP)
                                    End If

                                End If

                            End If
                        Case Else

                    End Select

                    ' Releases the target dataset once routing on this path has finished.
                    MyDevice_ds.Dispose()
                End If

        End Select

        ' Early returns above hand back their own result; reaching this line gives 0, 1 or the
        ' launch result.
        Return retVal
    End Function

End Class
