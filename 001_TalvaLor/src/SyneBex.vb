' Wraps the native ECU communication DLL (EcbClientDLL.dll) for the rest of the program. It
' connects to the DLL's server, reads the hardware permission bytes, and reads and writes ECU
' memory, static-table variables and raw CAN packets for devices kept in DevIDVAR. Most public
' operations follow the same order: wait on and set flg_in_use, configure the interface for the
' device's application or kernel side with a MYsetCANInterfaceParameters* method, call the DLL,
' then clear the flag directly or through ReturnWrapperForLockedStep. The *NoLock helpers do the
' same work without touching the flag, so a caller that already holds it can chain them:
' static-table start address, then table entry, then value. The constructor probes the DLL
' exports, which fixes which interface-setting call is used, and SCO_ApriServerComunicazione or
' SCO_InitComunicazione must succeed before device calls can work.
Option Explicit On

Imports System.Data
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices

Imports DorroLio.ZenbeDor
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.MathModule
Imports CalneZa.MessageModule
Imports CalneZa.FileModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.StringModule
Imports CalneZa.NetworkModule
Imports CalneZa.TimeModule
Imports CalneZa.EvneZa

''' <summary>
''' Disposing an instance does not close the server connection; LiberaClientEChiudiServer or
''' SCO_ChiudiServerComunicazione has to be called for that.
''' </summary>
Public Class SyneBex

    Implements IDisposable

    ''' <summary>
    ''' Only Dispose(Boolean) reads or sets this flag.
    ''' </summary>
    Protected disposed As Boolean = False

#Region "appoggio per debug di run"
    ''' <summary>
    ''' Written into every log line between the time and the function name, so that log lines from
    ''' several instances sharing ServerDebug.log can be told apart. Empty by default.
    ''' </summary>
    Public UID As String = ""
    ''' <summary>
    ''' Set from the constructor's debugfile argument. When True, each ecbObj_ call is appended to
    ''' ServerDebug.log twice: once by LOGFunctionCall with its arguments as they are before the
    ''' call, and once by ServerCallResult with its result.
    ''' </summary>
    Public log_is_enabled As Boolean
#End Region

    ' ultimo esito valido di ecbObj_interfaceIsPresent
    Private ultimoEsitoInterfaceIsPresent As Byte
    ''' <summary>
    ''' True when the DLL exports ecbObj_getErrorCodeLastOperation. Without that export, a failed
    ''' permission read is classed CAUSA_INDETERMINATA, and SCO_InterfacciaCollegata cannot restore
    ''' its last good result.
    ''' </summary>
    Private flgErrorMono As Boolean
    ''' <summary>
    ''' True when either newer interface-setting export exists. False makes every
    ''' MYsetCANInterfaceParameters* method fall back to ecbObj_setCANInterfaceParametersOLD, which
    ''' has no line selection and always reports the line as set.
    ''' </summary>
    Private g_supports_extended_baseId As Boolean
    ''' <summary>
    ''' True only when ecbObj_setCommIntefaceSettingsWithExtID exists. That call then replaces
    ''' ecbObj_setCommIntefaceSettings and also carries the extended-id flag and the upper 18 id
    ''' bits.
    ''' </summary>
    Private get_ext_id As Boolean
    ' lock comune a tutte le chiamate verso il server
    Private flg_in_use As Boolean
    ''' <summary>
    ''' Environment.TickCount of the last successful ETHERNET interface setting made by the
    ''' application-side or no-device method. For the next 2000 ms those methods skip the DLL call
    ''' for ETHERNET and report line and bit rate as set.
    ''' </summary>
    Private pippo2 As Long = 0

#Region "dichiarazione di strutture pubbliche per DLL"
    ''' <summary>
    ''' One remote server found by SCO_GetServerList: the two halves of one "name,ip" entry of the
    ''' DLL's list.
    ''' </summary>
    Public Structure PCType

        Public Name As String
        Public IP As String

    End Structure

    ''' <summary>
    ''' Flat packet form that ecbObj_readCanPkt fills ByRef: four id parts, the data length and
    ''' eight separate data fields. The read methods copy it field by field into TipoPacchettoCan,
    ''' whose data bytes are in an array.
    ''' </summary>
    Public Structure TipoPacchettoCan_Ext

        Dim Idr0 As Short
        Dim Idr1 As Short
        Dim Idr2 As Short
        Dim Idr3 As Short
        ''' <summary>
        ''' A packet with Nbytes 0 counts as empty in
        ''' SCO_GenericaScritturaELetturaPacchettoCan_nodevice, which keeps polling until it gets
        ''' one with data.
        ''' </summary>
        Dim Nbytes As Byte
        Dim aByte_B0 As Short
        Dim aByte_B1 As Short
        Dim aByte_B2 As Short
        Dim aByte_B3 As Short
        Dim aByte_B4 As Short
        Dim aByte_B5 As Short
        Dim aByte_B6 As Short
        Dim aByte_B7 As Short

    End Structure

    ''' <summary>
    ''' Packet form handed back to callers, with the eight data values in AByte(0..7). The id parts
    ''' and Nbytes are copied unchanged from the DLL's flat form.
    ''' </summary>
    Public Structure TipoPacchettoCan

        Dim Idr0 As Short
        Dim Idr1 As Short
        Dim Idr2 As Short
        Dim Idr3 As Short
        Dim Nbytes As Byte
        Dim AByte() As Short

        ''' <summary>
        ''' Must run before AByte is used, because a new structure starts with AByte = Nothing. The
        ''' read methods call it on every packet they build, so a failure result still carries eight
        ''' zero data values.
        ''' </summary>
        Sub Initialize()
            ReDim AByte(7)
        End Sub

    End Structure

    ''' <summary>
    ''' Element type of the first array given to
    ''' ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan. The array is passed ByRef from
    ''' element 1 as raw memory, so the field order and types are what the DLL reads.
    ''' </summary>
    Public Structure ID11BIT_SHARED_DeviceVarLocation

        Dim MemAddr As UInt32
        Dim MemAddrEnd As UInt32
        Dim idDevice As Byte
        Dim Value As Byte

    End Structure

    ''' <summary>
    ''' Element type of the second array of the same DLL call, passed the same way from element 1.
    ''' </summary>
    Public Structure ID11BIT_SHARED_DeviceShortInfoExtended
        Dim AllMyChannelsAreWorking As Short
        Dim idDevice As Byte
        Dim protVers As Byte
        Dim baseCANId As Integer
        Dim maskCANId As Integer
    End Structure

    ''' <summary>
    ''' Pairs a DevIDVAR key with a shared location record. Only the inner DLV structure has the
    ''' layout of the DLL's array elements.
    ''' </summary>
    Public Structure ID11BIT_NAMED_DeviceVarLocation
        Dim Devicename As String
        Dim DLV As ID11BIT_SHARED_DeviceVarLocation
    End Structure
    ''' <summary>
    ''' Pairs a DevIDVAR key with a shared short-info record, the same way the DLV pair does.
    ''' </summary>
    Public Structure ID11BIT_NAMED_DeviceShortInfoExtended
        Dim Devicename As String
        Dim DSIE As ID11BIT_SHARED_DeviceShortInfoExtended
    End Structure

    Public Structure ResetType
        Dim Command_St_Address As Integer
        Dim Command_ABS_Address As Integer
        Dim Command_ABS_Bytes As Integer
        Dim Command_Value As UInteger
        Dim Command_Generic_Address_Content As String
    End Structure

#End Region

    Public Enum PROGRAMMER_ID As Integer
        ECT = 1
        LCT = 2
        TCT = 3
        ZCT = 4
        WEBCONT = 5
        LDAS32 = 10
        EFINET = 20
    End Enum

    ''' <summary>
    ''' Reason codes kept in RisultatoLetturaAutorizzazioni_RagioneFallimento.
    ''' SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni maps the DLL error codes -1000, 0, -1
    ''' and -2 to DLL, CHECKSUM_ERRATA, COMUNICAZIONE and SERVER. The alias members share those
    ''' values, so a comparison against either name gives the same answer.
    ''' </summary>
    Public Enum RAGIONE_FALLIMENTO As Integer
        NESSUNA = 0
        COMUNICAZIONE = -1
        SERVER = -2
        DLL = -1000
        CAUSA_INDETERMINATA = 100
        CHECKSUM_ERRATA = 101
        ' The programmer's (017) names: an unknown cause, the network, and causes this client never
        ' detects (serial port, locked PC, software dongle).
        SCONOSCIUTO = CAUSA_INDETERMINATA
        RETE = COMUNICAZIONE
        PORTA_SERIALE = 102
        PC_BLOCCATO = 103
        SOFTDOG = 104
        ' The calibration editor's names of the same reasons (its messages 1400-1404 are the ASAP3 server's for
        ' NESSUNA, COMUNICAZIONE, SERVER, CHECKSUM_ERRATA and DLL).
        COMUNICAZIONE_OK = NESSUNA
        INDECISO = CAUSA_INDETERMINATA
        CANCELLATO_DAUTENTE = 111
        NESSUNA_USB_KEY = COMUNICAZIONE
        USB_KEY_NON_LEGGIBILE = SERVER
        AUTORIZZAZIONE_INVALIDA = CHECKSUM_ERRATA
        ERRORE_AUTORIZZAZIONE = DLL
    End Enum

    ''' <summary>
    ''' True when the last permission read returned a nonzero Byte, which is converted implicitly to
    ''' Boolean. Svalida_RisultatoLetturaAutorizzazioni resets it on close or on a lost connection,
    ''' and that makes the next connection check read the permissions again.
    ''' </summary>
    Public RisultatoLetturaAutorizzazioni As Boolean
    ''' <summary>
    ''' Meaningful only when RisultatoLetturaAutorizzazioni is False. NESSUNA is also the value
    ''' after construction, after a close and after a successful read.
    ''' </summary>
    Public RisultatoLetturaAutorizzazioni_RagioneFallimento As RAGIONE_FALLIMENTO
    ''' <summary>
    ''' Each read fills 31 bytes starting at element 1, so element 0 is never written by the reads
    ''' in this class. SCO_LeggiAutorizzazioni hands this same array object to its caller.
    ''' </summary>
    Private mem_PwKey_filtered(0 To 31) As Byte ' memorizza le autorizzazioni lette durante l'accensione
    ''' <summary>
    ''' Per-device settings and state, keyed by device name. The per-device methods index it
    ''' directly, so a name that was never added throws KeyNotFoundException. Most of them screen
    ''' out an empty name first.
    ''' </summary>
    Public DevIDVAR As New Dictionary(Of String, DeviceMapClass)
    ''' <summary>
    ''' Server address. The constructor sets it, SCO_ApriServerComunicazione replaces it from the
    ''' registry on each open, and LanciaServer compares it with the loopback address.
    ''' </summary>
    Private oIp As String

    ''' <summary>
    ''' Key of the virtual device. Its IDEFI ids are set to IDInterfacciaParallela.
    ''' </summary>
    Public Const VirtualDeviceName_InterfacciaParallela As String = "_PPCI_244_"
    Public Const IDInterfacciaParallela As Byte = 244

    ''' <summary>
    ''' Client id received from ecbObj_GetID, or 0 when there is none. SCO_InitComunicazione needs
    ''' it above 0, and LiberaClientEChiudiServer closes the connection only when it is at least 1.
    ''' </summary>
    Private lotmobjclientid As Short
    ''' <summary>
    ''' True only after openCommunication and GetID have both succeeded. Reset by the open attempt
    ''' and by a close. SCO_Server_CheckCodiceInterfacciaCan does nothing while it is False.
    ''' </summary>
    Private lotmobjisclientconnectedtoserver As Boolean
    ''' <summary>
    ''' Set by SCO_EnWren whatever the DLL returned. SCO_DisWren sends the disable only while it is
    ''' set, then clears it.
    ''' </summary>
    Private flg_wren_ena As Boolean

#Region "dichiarazioni DLL"
    Private Declare Sub GetLocalTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)
    ''' <summary>
    ''' Declare statements without a charset marshal String arguments as ANSI. Buffers are passed
    ''' ByRef as a single element, so the DLL works on consecutive bytes from that element onward.
    ''' Callers pass index 1 of one-based arrays or index 0 of zero-based ones, and the array must
    ''' extend far enough past that element.
    ''' </summary>
    Private Declare Function ecbObj_getCANBitRateList Lib "EcbClientDLL.dll" (ByRef OptionCount As Integer) As IntPtr
    Private Declare Function ecbObj_listaServerRemotiAttivi Lib "EcbClientDLL.dll" (ByRef numServers As Integer) As IntPtr
    ''' <summary>
    ''' interfaceIsPresent, IsMyTurn and isConnected (in SCO_IlClientEstConnessoAlServer) are
    ''' compared with exactly 1. The other Byte results are taken as success whenever they are
    ''' nonzero.
    ''' </summary>
    Private Declare Function ecbObj_interfaceIsPresent Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_readHwPermissionKeyWithFlag Lib "EcbClientDLL.dll" (ByRef arrayAutorizzazioni As Byte, ByVal dimArrayAutorizzazioni As Integer, ByVal realRead As Byte) As Byte
    Private Declare Function ecbObj_identificazioneInterfaccia Lib "EcbClientDLL.dll" (ByRef versioneFW_OUT As Integer, ByRef numSeriale_OUT As Integer, ByRef codiceCliente_OUT As Integer) As Byte
    Private Declare Function ecbObj_isConnected Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_getErrorCodeLastOperation Lib "EcbClientDLL.dll" (ByRef subCode As Integer) As Integer
    Private Declare Function ecbObj_openCommunication Lib "EcbClientDLL.dll" (ByVal ipAddress As String, ByVal port As UShort) As Byte
    Private Declare Function ecbObj_closeCommunication Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_GetID Lib "EcbClientDLL.dll" (ByVal clientName As String, ByRef client_Id As Short) As Byte
    Private Declare Function ecbObj_SetLock Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_SetUnlock Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_IsMyTurn Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_enableWrenCAN Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_disableWrenCAN Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_setSpacingTransmissionTime Lib "EcbClientDLL.dll" (ByVal spt As Integer) As Byte
    Private Declare Function ecbObj_clearBufferInterface Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_readCanPkt Lib "EcbClientDLL.dll" (ByRef canpkt As TipoPacchettoCan_Ext) As Byte
    ''' <summary>
    ''' Bound to the DLL's ecbObj_setCANInterfaceParameters export. It is used only when neither
    ''' newer setting export exists.
    ''' </summary>
    Private Declare Function ecbObj_setCANInterfaceParametersOLD Lib "EcbClientDLL.dll" Alias "ecbObj_setCANInterfaceParameters" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte) As Byte
    Private Declare Function ecbObj_setCommIntefaceSettings Lib "EcbClientDLL.dll" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte, ByVal outBus As Byte, ByRef busSet As Byte) As Byte
    ''' <summary>
    ''' Same as ecbObj_setCommIntefaceSettings plus an extended-id flag (0 or 1) and the upper 18
    ''' bits of a 29-bit id.
    ''' </summary>
    Private Declare Function ecbObj_setCommIntefaceSettingsWithExtID Lib "EcbClientDLL.dll" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte, ByVal outBus As Byte, ByRef busSet As Byte, ByVal ExtendedIDFlag As Byte, ByVal extID_18BitsMSB As Integer) As Byte
    Private Declare Function ecbObj_getStaticTableStartAddress Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal cpVersion As Short, ByRef startAddress As UInteger, ByVal letturaDiretta As Boolean) As Byte
    Private Declare Function ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan Lib "EcbClientDLL.dll" (ByRef varLocation As ID11BIT_SHARED_DeviceVarLocation, ByRef dimVarLocation As Integer, ByRef shortInfo As ID11BIT_SHARED_DeviceShortInfoExtended, ByVal dimShortInfo As Integer) As Byte
    Private Declare Function ecbObj_Set1_8BytesArrayToRealAddress Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal address As UInteger, ByRef buffer As Byte, ByVal nByte As Byte, ByVal cpVersion As Short) As Byte
    Private Declare Function ecbObj_Get1_8BytesArrayFromRealAddress Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal address As UInteger, ByVal nByte As Short, ByVal cpVersion As Short, ByVal flag As Boolean, ByRef buffer As Byte) As Byte
    Private Declare Function ecbObj_scritturaPacchettoCan Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal comandoLunghezza As Byte, ByVal lunghezza As Integer, ByRef buffer As Byte) As Byte
    Private Declare Function ecbObj_writeBufferToCAN Lib "EcbClientDLL.dll" (ByVal id As Integer, ByVal extendedIdFlag As Byte, ByRef buffer As Byte, ByVal lunghezza As Integer, ByVal flags As Integer) As Byte
    Private Declare Function ecbObj_letturaBloccoMemoriaECU Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal address As UInteger, ByVal lunghezza As Integer, ByVal bloccoStandard As Boolean, ByRef buffer As Byte) As Byte
    Private Declare Function ecbObj_sendCanPkts Lib "EcbClientDLL.dll" (ByVal idCANBase As Byte, ByVal sizeBuff As Integer, ByRef buffer As Byte, ByVal flags As Byte) As Byte
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal lpProcName As String) As UIntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean
#End Region

    ''' <summary>
    ''' Probes the DLL with FunctionExists_in_DLL once, so the choice of setting call and of
    ''' error-code support stays fixed for the object's life. It then registers the virtual
    ''' parallel-interface device and clears the permission result. No connection is opened here.
    ''' </summary>
    Public Sub New(ip As String, debugfile As Boolean)
        log_is_enabled = debugfile
        g_supports_extended_baseId = False

        get_ext_id = False
        If FunctionExists_in_DLL("EcbClientDLL.dll", "ecbObj_setCommIntefaceSettings") Then
            g_supports_extended_baseId = True
        End If
        ' This test can only add to the previous one: when the WithExtID export exists, both flags
        ' are True.
        If FunctionExists_in_DLL("EcbClientDLL.dll", "ecbObj_setCommIntefaceSettingsWithExtID") Then
            g_supports_extended_baseId = True
            get_ext_id = True
        End If
        If FunctionExists_in_DLL("EcbClientDLL.dll", "ecbObj_getErrorCodeLastOperation") Then
            flgErrorMono = True
        Else
            flgErrorMono = False
        End If
        Me.oIp = ip
        Me.InizializzaVariabiliComunicazioneParallela()
        Me.Svalida_RisultatoLetturaAutorizzazioni()

    End Sub
    Public ReadOnly Property Server_IP As String
        Get
            Return oIp
        End Get
    End Property

    ''' <summary>
    ''' Appends the servers found to ServerList without clearing it first. The DLL returns "name,ip"
    ''' entries joined by ';' and a count, and the count only decides whether the text is parsed.
    ''' For "A,x;B,y" two PCType items are added. An entry that does not split into exactly two
    ''' parts on commas is skipped. An exception is logged, and nothing is added after it.
    ''' </summary>
    Public Sub SCO_GetServerList(ServerList As List(Of PCType))
        Dim numServers As Integer
        Dim StrList As String

        ' Busy-waits while another call holds flg_in_use, for at most 10000 ms by the clock tick
        ' count, then sets the flag whether or not it was released. Most public methods below open
        ' with this same pattern.
        If flg_in_use Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        StrList = ""
        Try
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_listaServerRemotiAttivi", New Object() {numServers})
            End If
            ' The DLL fills numServers through ByRef, and PtrToStringAnsi copies the native ANSI
            ' text into a managed string.
            StrList = Marshal.PtrToStringAnsi(ecbObj_listaServerRemotiAttivi(numServers))
            SendDebugMessage(1, "server list: " & StrList)
            SendDebugMessage(1, "server count: " & numServers.ToString)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_listaServerRemotiAttivi", New Object() {StrList})
            End If
        Catch ex As Exception
            SuperDebugPrint("Catch: " & ex.Message)
            SendDebugMessage(1, "Error : " & ex.Message)
        End Try

        If (numServers > 0) Then
            Dim servers() As String = Split(StrList, ";")
            For li = 0 To servers.Length - 1
                Dim items() As String = Split(servers(li), ",")
                If (items.Length = 2) Then
                    Dim pcinfo As New PCType
                    pcinfo.Name = items(0)
                    pcinfo.IP = items(1)
                    ServerList.Add(pcinfo)
                End If
            Next
        End If

        flg_in_use = False

    End Sub

    ''' <summary>
    ''' Returns 1 when IndirizzoTabStatica holds a usable static-table start address, otherwise 0
    ''' with the address initialized. It runs under its caller's lock
    ''' (GetIndirizzoInizioTabStaticaNoLock). As side effects it refreshes the device's application
    ''' line and bit-rate states, SourceError, SourceErrorText and AddressMapLocation.
    ''' </summary>
    Private Function LeggiIndirizzoInizioTabStatica(On_Line_mode As Boolean, devicename As String, LetturaDiretta As Boolean, ByRef IndirizzoTabStatica As AddressS, Optional DoRead32ByteID As Boolean = True) As Short

        Dim AddressCAN_LettoDirect As UInt32
        Dim oEsito As Byte
        Dim barate As Byte
        Dim busSet As Byte
        Dim ris As Short

        ' An empty name touches no device state and returns 0.
        If (devicename = "") Then
            IndirizzoTabStatica.Initialize()
            ris = 0
        Else
            ' The interface must be set to the application side before the DLL call. If either the
            ' line or the bit rate could not be set, the address is left initialized.
            Call MYsetCANInterfaceParametersApplication(devicename, barate, busSet)
            DevIDVAR(devicename).LineState_Application = (busSet <> 0)
            DevIDVAR(devicename).BitRateState_Application = (barate <> 0)
            If (DevIDVAR(devicename).LineState_Application = False) Or (DevIDVAR(devicename).BitRateState_Application = False) Then
                IndirizzoTabStatica.Initialize()
                ris = 0
            Else
                DevIDVAR(devicename).SourceError = 0
                DevIDVAR(devicename).SourceErrorText = ""

                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_getStaticTableStartAddress", New Object() {DevIDVAR(devicename).AskBaseCANId_Application_IDEFI, DevIDVAR(devicename).CpVersion, AddressCAN_LettoDirect, LetturaDiretta})
                End If
                ' The DLL signals failure either by returning 0 or by leaving UInt32.MaxValue as
                ' the address, and both cases give an initialized address.
                oEsito = ecbObj_getStaticTableStartAddress(CByte(DevIDVAR(devicename).AskBaseCANId_Application_IDEFI), DevIDVAR(devicename).CpVersion, AddressCAN_LettoDirect, LetturaDiretta)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_getStaticTableStartAddress", New Object() {CStr(oEsito), Hex(AddressCAN_LettoDirect)})
                End If

                If (oEsito = 0) Then
                    IndirizzoTabStatica.Initialize()
                Else
                    If Not (AddressCAN_LettoDirect = UInt32.MaxValue) Then
                        IndirizzoTabStatica.SetAddress(AddressCAN_LettoDirect)
                    Else
                        IndirizzoTabStatica.Initialize()
                    End If

                End If

                ' Success is judged from IsOK after SetAddress, not from oEsito directly.
                If (IndirizzoTabStatica.IsOK = False) Then
                    ris = 0
                Else
                    ' AddressMapLocation chooses how GetIndirizzoRealeDaRiferimentoNoLock resolves
                    ' a reference. 0 means table indexes only. 2 means an ELF device, where
                    ' non-numeric names are also looked up in the device map.
                    If Not (DevIDVAR(devicename).ElfOriented) Then
                        DevIDVAR(devicename).SourceError = 0
                        DevIDVAR(devicename).SourceErrorText = ""
                        DevIDVAR(devicename).AddressMapLocation = 0
                    Else
                        'il programma è elf oriented
                        DevIDVAR(devicename).SourceError = 0
                        DevIDVAR(devicename).SourceErrorText = ""
                        DevIDVAR(devicename).AddressMapLocation = 2
                        ' With DoRead32ByteID False the firmware id is not checked, and the
                        ' address counts as good.
                        If Not (DoRead32ByteID) Then
                            GoTo ELF_SOURCE_EVALUATION
                        End If

                        ' Firmware check: the id text is read from SourceIDAddress for
                        ' SourceIDSize bytes, cleaned by PULISCI_STRINGA and compared with
                        ' SourceIDValue. SourceError 1 means a mismatch or an empty id read, with
                        ' the text read kept in SourceErrorText. SourceError 2 means the map gives
                        ' no id location. Each of these cases returns 0.
                        If DevIDVAR(devicename).SourceIDAddress >= 0 And DevIDVAR(devicename).SourceIDSize > 0 Then
                            Dim StrCodiceFirmwareDevice As String = ""
                            If (ReadSWNameStringNoLock(devicename, DevIDVAR(devicename).SourceIDAddress, DevIDVAR(devicename).SourceIDSize, StrCodiceFirmwareDevice) = True) Then
                                StrCodiceFirmwareDevice = PULISCI_STRINGA(StrCodiceFirmwareDevice, False)
                            End If
                            ' Offline, a readable id is not compared, and execution falls through
                            ' to success.
                            If (On_Line_mode) Then
                                If (StrCodiceFirmwareDevice <> "") Then
                                    If (DevIDVAR(devicename).SourceIDValue <> StrCodiceFirmwareDevice) Then
                                        'fw diverso dalla mappa caricata
                                        DevIDVAR(devicename).SourceError = 1
                                        DevIDVAR(devicename).SourceErrorText = StrCodiceFirmwareDevice
                                        IndirizzoTabStatica.Initialize()
                                        ris = 0
                                        GoTo uscita
                                    Else
                                        DevIDVAR(devicename).SourceError = 0
                                        DevIDVAR(devicename).SourceErrorText = ""
                                    End If
                                Else
                                    'non riesco a leggere fw
                                    DevIDVAR(devicename).SourceError = 1
                                    DevIDVAR(devicename).SourceErrorText = StrCodiceFirmwareDevice

                                    IndirizzoTabStatica.Initialize()
                                    ris = 0
                                    GoTo uscita
                                End If
                            End If
                        Else
                            'identificativo firmware non disponibile
                            DevIDVAR(devicename).SourceError = 2
                            IndirizzoTabStatica.Initialize()

                            ris = 0
                            GoTo uscita

                        End If
                    End If

' Reached by non-ELF devices and by ELF devices whose id check passed or was skipped.
ELF_SOURCE_EVALUATION:
                    ris = 1
                End If
            End If
        End If
' The firmware-error exits jump here with ris already 0.
uscita:
        Return ris

    End Function

    ''' <summary>
    ''' Registers clientName with the server. On a nonzero DLL result it stores the id in
    ''' lotmobjclientid as well as in client_ID and returns 1, otherwise 0. An exception shows a
    ''' message box with Err's number and description and returns 0.
    ''' </summary>
    Private Function GetClientID(ByRef clientName As String, ByRef client_ID As Short) As Short

        Dim idRicevuto As Short

        Try
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_GetID", New Object() {clientName, idRicevuto})
            End If
            ' The DLL fills idRicevuto; the log line before the call shows its value before the
            ' call.
            Dim oEsito As Byte = ecbObj_GetID(clientName, idRicevuto)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_GetID", New Object() {CStr(oEsito)})
            End If

            If (oEsito <> 0) Then
                lotmobjclientid = idRicevuto
                client_ID = idRicevuto
                Return 1
            End If
            Return 0
        Catch ex As Exception
            MsgBox("Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, "!")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Opens the server connection and registers this client. The outcome shows only in
    ''' lotmobjisclientconnectedtoserver and lotmobjclientid, which SCO_InitComunicazione checks.
    ''' The permission bytes are read here, so later SCO_LeggiAutorizzazioni calls can answer from
    ''' mem_PwKey_filtered.
    ''' </summary>
    Public Sub SCO_ApriServerComunicazione(ClientNameModifier As String)

        Dim ClientName As String
        Dim ris As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio

        oIp = CaricaIPClientDaRegistro("")

        lotmobjisclientconnectedtoserver = False

        ris = 0
        ' The reachability test comes first, so an unreachable address fails without the DLL's
        ' open attempt. The port passed to ecbObj_openCommunication is always 55162.
        If VerificaSeIPRaggiungibile(oIp, 1000) Then
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_openCommunication", New Object() {oIp, 55162})
            End If
            ris = ecbObj_openCommunication(oIp, 55162)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_openCommunication", New Object() {"R" & CStr(ris).Trim})
            End If
        Else
            SendDebugMessage(0, "Server IP is unreacheable!")
        End If
        ' ris is a Byte used as a Boolean, so any nonzero open result counts as opened.
        If ris Then
            ClientName = My.Application.Info.Title
            If ClientNameModifier <> "" Then
                ClientName = ClientName & " " & ClientNameModifier
            End If
            Dim idToSend As String = CurrentMachineName() & ", " & ClientName & " " & Trim(Str(My.Application.Info.Version.Major)) & "." & Trim(Str(My.Application.Info.Version.Minor)) & "." & Trim(Str(My.Application.Info.Version.Build)) & "." & Trim(Str(My.Application.Info.Version.Revision))
            ' GetClientID gets lotmobjclientid itself as its ByRef id and also assigns it, so on
            ' success the received id ends up in that field by both routes.
            If GetClientID(idToSend, lotmobjclientid) = 0 Then
                SendDebugMessage(0, "GetClientID method failed")
                lotmobjclientid = 0
            Else
                lotmobjisclientconnectedtoserver = True
                SendDebugMessage(0, "Client successfully connected to Server running on IP: " & oIp)
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_readHwPermissionKeyWithFlag", New Object() {mem_PwKey_filtered(1), 31, 1})
                End If
                Dim byteread As Byte
                ' Asks for 31 bytes written from element 1 onward, with realRead 1. The Byte
                ' result becomes RisultatoLetturaAutorizzazioni: nonzero gives True.
                byteread = ecbObj_readHwPermissionKeyWithFlag(mem_PwKey_filtered(1), 31, 1)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" & CStr(byteread).Trim})
                End If
                RisultatoLetturaAutorizzazioni = byteread
                ' The failure reason is classified right after the read, before any other DLL
                ' call.
                SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()

            End If
        Else
            SendDebugMessage(0, "openCommunication method failed")
        End If

        flg_in_use = False
        'sezione critica fine

    End Sub

    ''' <summary>
    ''' Sets the reason from RisultatoLetturaAutorizzazioni. Success gives NESSUNA. A failure gives
    ''' CAUSA_INDETERMINATA when the DLL has no error-code export, otherwise the mapped code. A code
    ''' other than -1000, 0, -1 and -2 leaves the previous reason in place. Every caller runs it
    ''' immediately after ecbObj_readHwPermissionKeyWithFlag.
    ''' </summary>
    Public Sub SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
        If Not (RisultatoLetturaAutorizzazioni) Then
            ' abbiamo un errore
            If Not (flgErrorMono) Then
                RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.CAUSA_INDETERMINATA
            Else
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_getErrorCodeLastOperation", New Object() {})
                End If
                Dim myresult As Integer
                Dim subCode As Integer = 0
                myresult = ecbObj_getErrorCodeLastOperation(subCode)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_getErrorCodeLastOperation", New Object() {"E" & CStr(myresult).Trim})
                End If
                Select Case myresult
                    Case -1000
                        'problema DLL
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.DLL
                    Case 0
                        'checksum errata
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.CHECKSUM_ERRATA
                    Case -1
                        'problema comunicazione
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.COMUNICAZIONE
                    Case -2
                        'problema server
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.SERVER
                End Select
            End If
        Else
            ' tutto ok
            RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.NESSUNA
        End If
    End Sub
    ''' <summary>
    ''' Closes only when ecbObj_isConnected is nonzero, and returns False when not connected,
    ''' otherwise the close result as a Boolean. The permission result and the connected flag are
    ''' reset whether or not the close succeeded. lotmobjclientid is not changed here.
    ''' </summary>
    Public Function SCO_ChiudiServerComunicazione() As Boolean

        Dim ris As Byte

        ' acquisisce il lock
        If (flg_in_use) Then

            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio

        SCO_ChiudiServerComunicazione = False

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_isConnected", New Object() {})
        End If
        ris = ecbObj_isConnected()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_isConnected", New Object() {"R" & CStr(ris).Trim})
        End If
        If (ris) Then
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_closeCommunication", New Object() {})
            End If
            ris = ecbObj_closeCommunication()
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_closeCommunication", New Object() {"R" & CStr(ris).Trim})
            End If
            Svalida_RisultatoLetturaAutorizzazioni()
            lotmobjisclientconnectedtoserver = False

            SCO_ChiudiServerComunicazione = ris

        End If
        flg_in_use = False
        'sezione critica fine
    End Function

    ''' <summary>
    ''' Returns the permission state to "not read, no failure", the same state as after
    ''' construction. On a live connection, the next SCO_IlClientEstConnessoAlServer then reads the
    ''' permissions again.
    ''' </summary>
    Public Sub Svalida_RisultatoLetturaAutorizzazioni()
        RisultatoLetturaAutorizzazioni = False
        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.NESSUNA
    End Sub

    ''' <summary>
    ''' Reads NByte bytes at a 32-bit address into RetrievedBytes1BasedArray, which is resized to
    ''' 0..NByte with the data from index 1. Example: NByte 4 gives five elements, with the data in
    ''' 1..4. Returns NByte on success. Returns -1 offline, for NByte of 0 or less, when the
    ''' interface setting fails or when the read fails. Returns 0 for an empty device name, without
    ''' taking the lock.
    ''' </summary>
    Public Function SCO_ReadCAN_ArrayBytes_Versioni(On_Line_mode As Boolean, DeviceName As String, AddToReadFrom As ULong, ByRef RetrievedBytes1BasedArray() As Byte, NByte As Integer) As Short

        Dim RB As Byte
        Dim BS As Byte

        If (AddToReadFrom = 0) Then SuperDebugPrint("Cèps")

        If DeviceName = "" Then
            SCO_ReadCAN_ArrayBytes_Versioni = 0
            Exit Function
        End If

        If flg_in_use Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        If On_Line_mode Then
            If ((AddToReadFrom < 0) Or (NByte <= 0)) Then
                SCO_ReadCAN_ArrayBytes_Versioni = -1
            Else
                ' ReDim discards the caller's contents, and index 0 stays 0.
                ReDim RetrievedBytes1BasedArray(NByte)
                Dim esito As Byte

                Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
                DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
                DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
                If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
                    SCO_ReadCAN_ArrayBytes_Versioni = -1
                Else
                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(AddToReadFrom), CShort(NByte), DevIDVAR(DeviceName).CpVersion, False, RetrievedBytes1BasedArray(1)})
                    End If
                    ' CUInt and CShort throw OverflowException for an address above
                    ' UInt32.MaxValue or an NByte above 32767.
                    esito = ecbObj_Get1_8BytesArrayFromRealAddress(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(AddToReadFrom), CShort(NByte), DevIDVAR(DeviceName).CpVersion, False, RetrievedBytes1BasedArray(1))
                    If Me.log_is_enabled Then
                        Me.ServerCallResult("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {"R" & CStr(esito).Trim})
                    End If
                    If esito Then
                        SCO_ReadCAN_ArrayBytes_Versioni = CShort(NByte)
                    Else
                        SCO_ReadCAN_ArrayBytes_Versioni = -1
                    End If
                End If
            End If
        Else
            SCO_ReadCAN_ArrayBytes_Versioni = -1
        End If
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Writes NByte bytes starting at BytesToWrite(StartIndex) to a 32-bit address, so buffers of
    ''' any base work. Only the bit-rate state gates the write; the line state is stored but not
    ''' checked. The DLL result is only logged, so the caller cannot see whether the write failed.
    ''' An empty device name does nothing.
    ''' </summary>
    Public Sub SCO_WriteCAN_ArrayBytes_Versioni(DeviceName As String, AddToWrite As ULong, BytesToWrite() As Byte, StartIndex As Integer, NByte As Byte)

        Dim RB As Byte
        Dim BS As Byte

        If DeviceName <> "" Then
            If flg_in_use Then
                Dim oldtimerstart As Long = My.Computer.Clock.TickCount
                Dim intpolooptime As Long
                Do While (flg_in_use = True)
                    intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                    If (intpolooptime > 10000) Then
                        Exit Do
                    End If
                Loop
            End If
            flg_in_use = True

            Dim esito As Byte

            Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
            DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
            DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
            If DevIDVAR(DeviceName).BitRateState_Application Then
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(AddToWrite), BytesToWrite(StartIndex), NByte, DevIDVAR(DeviceName).CpVersion})
                End If
                esito = ecbObj_Set1_8BytesArrayToRealAddress(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(AddToWrite), BytesToWrite(StartIndex), NByte, DevIDVAR(DeviceName).CpVersion)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" & CStr(esito).Trim})
                End If
            End If
            flg_in_use = False
        End If

    End Sub

    ''' <summary>
    ''' Same as the Byte overload, except that NByte is narrowed with CByte, which throws outside
    ''' 0..255. WriteCAN_numero_versioni and WriteCAN_XBasedBuffer reach this overload because they
    ''' pass Integer counts.
    ''' </summary>
    Public Sub SCO_WriteCAN_ArrayBytes_Versioni(DeviceName As String, AddToWrite As ULong, BytesToWrite() As Byte, StartIndex As Integer, NByte As Integer)

        Dim RB As Byte
        Dim BS As Byte

        If DeviceName <> "" Then
            If flg_in_use Then
                Dim oldtimerstart As Long = My.Computer.Clock.TickCount
                Dim intpolooptime As Long
                Do While (flg_in_use = True)
                    intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                    If (intpolooptime > 10000) Then
                        Exit Do
                    End If
                Loop
            End If
            flg_in_use = True

            Dim esito As Byte

            Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
            DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
            DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
            If DevIDVAR(DeviceName).BitRateState_Application Then
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(AddToWrite), BytesToWrite(StartIndex), CByte(NByte), DevIDVAR(DeviceName).CpVersion})
                End If
                esito = ecbObj_Set1_8BytesArrayToRealAddress(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(AddToWrite), BytesToWrite(StartIndex), CByte(NByte), DevIDVAR(DeviceName).CpVersion)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" & CStr(esito).Trim})
                End If
            End If
            flg_in_use = False
        End If

    End Sub

    ''' <summary>
    ''' Writes Value into the variable named or indexed by Riferimento. Address and size are
    ''' resolved through the static table within a single hold of the lock. Nothing is written for
    ''' an empty name or when the bit rate could not be set.
    ''' </summary>
    Public Sub SCO_WriteCAN_St_Versioni(on_line_mode As Boolean, DeviceName As String, Riferimento As String, Value As ULong)

        Dim RB As Byte
        Dim BS As Byte

        If DeviceName <> "" Then
            If flg_in_use Then
                Dim oldtimerstart As Long = My.Computer.Clock.TickCount
                Dim intpolooptime As Long
                Do While (flg_in_use = True)
                    intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                    If (intpolooptime > 10000) Then
                        Exit Do
                    End If
                Loop
            End If
            flg_in_use = True

            Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
            DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
            DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
            If DevIDVAR(DeviceName).BitRateState_Application = False Then
            Else
                Call Scrivitutto2_6(on_line_mode, DeviceName, Riferimento, Value)
            End If
            flg_in_use = False
        End If

    End Sub

    ''' <summary>
    ''' Called with flg_in_use already held, so it resolves the reference with the NoLock method. An
    ''' unresolved reference, or a size outside 1..8, writes nothing, and the write result is only
    ''' logged.
    ''' </summary>
    Private Sub Scrivitutto2_6(on_line_mode As Boolean, DeviceName As String, Riferimento As String, valore As ULong)
        Dim IndRealeStr As New AddressS
        Dim NByteTotali As Integer

        If (GetIndirizzoRealeDaRiferimentoNoLock(on_line_mode, DeviceName, Riferimento, IndRealeStr, NByteTotali)) Then
            If ((NByteTotali > 0) And (NByteTotali <= 8)) Then
                Dim esito As Byte
                ' Element 0 is not used; the DLL gets the bytes from buffer(1) onward.
                Dim buffer(0 To NByteTotali) As Byte
                Dim i As Integer
                ' BitConverter.GetBytes gives eight bytes, least significant first. The loop
                ' writes the low NByteTotali of them, most significant first, from buffer(1)
                ' onward. For valore 0x1234 and 2 bytes, buffer(1) = 0x12 and buffer(2) = 0x34.
                ' For an LSBMSB device the bytes are then reversed, least significant first.
                Dim varappoggio() As Byte = BitConverter.GetBytes(valore)

                'copio il dato nel buffer
                For i = NByteTotali - 1 To 0 Step -1
                    buffer(NByteTotali - i) = varappoggio(i)
                Next i
                If DevIDVAR(DeviceName).LSBMSB Then
                    Array.Reverse(buffer, 1, NByteTotali)
                End If
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(IndRealeStr.ReadOnlyAddressValue), buffer(1), CByte(NByteTotali), DevIDVAR(DeviceName).CpVersion})
                End If
                esito = ecbObj_Set1_8BytesArrayToRealAddress(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(IndRealeStr.ReadOnlyAddressValue), buffer(1), CByte(NByteTotali), DevIDVAR(DeviceName).CpVersion)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" & CStr(esito).Trim})
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Locked wrapper around ReadCANBytesNoLock. Returns nbyte or 0, with CANRxBuffer resized to
    ''' 0..nbyte and errore set. The read runs as the argument of ReturnWrapperForLockedStep, so the
    ''' flag clears only after it has finished. An empty name returns 0 without taking the lock and
    ''' leaves errore unchanged.
    ''' </summary>
    Public Function SCO_ReadCAN_versioni(on_line_mode As Boolean, DeviceName As String, AddToRead As ULong, nbyte As Integer, ByRef CANRxBuffer() As Byte, ByRef errore As Boolean) As Short
        If DeviceName <> "" Then
            If flg_in_use Then
                Dim oldtimerstart As Long = My.Computer.Clock.TickCount
                Dim intpolooptime As Long
                Do While (flg_in_use = True)
                    intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                    If (intpolooptime > 10000) Then
                        Exit Do
                    End If
                Loop
            End If
            flg_in_use = True

            SCO_ReadCAN_versioni = CShort(ReturnWrapperForLockedStep(ReadCANBytesNoLock(on_line_mode, DeviceName, AddToRead, nbyte, CANRxBuffer, errore)))
        Else
            SCO_ReadCAN_versioni = 0
        End If

    End Function

    ''' <summary>
    ''' Reads nbyte bytes into a one-based CANRxBuffer (0..nbyte). Success returns nbyte with errore
    ''' False. Offline mode, nbyte of 0 or less, a failed interface setting or a failed read each
    ''' return 0 with errore True. With bad arguments or offline, the buffer becomes two zero bytes
    ''' (0..1). An empty name returns 0 and changes neither errore nor the buffer.
    ''' </summary>
    Private Function ReadCANBytesNoLock(on_line_mode As Boolean, DeviceName As String, AddToRead As ULong, nbyte As Integer, ByRef CANRxBuffer() As Byte, ByRef errore As Boolean) As Short

        Dim RB As Byte
        Dim BS As Byte

        If (AddToRead = 0) Then SuperDebugPrint("Cèps")
        If DeviceName = "" Then
            ReadCANBytesNoLock = 0
        Else
            If on_line_mode Then
                If ((AddToRead >= 0) And (nbyte > 0)) Then
                    ReDim CANRxBuffer(nbyte)
                    Dim esito As Byte

                    Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
                    DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
                    DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
                    ' This check comes after the ReDim, so this failure hands back a zeroed buffer
                    ' of the requested size.
                    If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
                        ReadCANBytesNoLock = 0
                        errore = True
                        GoTo scr05_exit
                    End If
                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(AddToRead), CShort(nbyte), DevIDVAR(DeviceName).CpVersion, False, CANRxBuffer(1)})
                    End If
                    ' The DLL writes nbyte bytes from CANRxBuffer(1) onward.
                    ' GetIndirizzoRealeDaRiferimentoNoLock and ReadDataCANNoLock rely on this
                    ' one-based layout.
                    esito = ecbObj_Get1_8BytesArrayFromRealAddress(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(AddToRead), CShort(nbyte), DevIDVAR(DeviceName).CpVersion, False, CANRxBuffer(1)) 'invio la richiesta
                    If Me.log_is_enabled Then
                        ' The dump lists the received bytes in decimal.
                        Dim DumpString As String = "  Bytes:"
                        For b = 1 To nbyte
                            DumpString = DumpString & " " & CStr(CANRxBuffer(b))
                        Next
                        Me.ServerCallResult("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {"R" & CStr(esito).Trim, DumpString})
                    End If
                    If esito Then
                        ReadCANBytesNoLock = CShort(nbyte)
                        errore = False
                    Else
                        ReadCANBytesNoLock = 0
                        errore = True
                    End If
                Else
                    ReDim CANRxBuffer(1)
                    ReadCANBytesNoLock = 0
                    errore = True
                End If
            Else
                ReDim CANRxBuffer(1)
                ReadCANBytesNoLock = 0
                errore = True
            End If
        End If
scr05_exit:

    End Function

    ''' <summary>
    ''' Sends ecbObj_enableWrenCAN under the lock. The result is only logged, and flg_wren_ena is
    ''' set even when the result is 0.
    ''' </summary>
    Public Sub SCO_EnWren()

        Dim ris As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_enableWrenCAN", New Object() {})
        End If
        ris = ecbObj_enableWrenCAN()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_enableWrenCAN", New Object() {"R" & CStr(ris).Trim})
        End If
        flg_wren_ena = True
        ' sezione critica fine

        flg_in_use = False

    End Sub

    ''' <summary>
    ''' Sends the disable only if SCO_EnWren ran since the last disable, so repeated calls make at
    ''' most one DLL call.
    ''' </summary>
    Public Sub SCO_DisWren()
        Dim ris As Byte

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        If (flg_wren_ena) Then
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_disableWrenCAN", New Object() {})
            End If
            ris = ecbObj_disableWrenCAN()
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_disableWrenCAN", New Object() {"R" & CStr(ris).Trim})
            End If
            flg_wren_ena = False
        End If

        ' sezione critica fine

        flg_in_use = False

    End Sub

    ''' <summary>
    ''' Reads IN_LunghezzaTotale bytes from IN_Indirizzo with one DLL block read into
    ''' OUT_Vettore_dati_letti_in_ECU, from element 1 onward. Returns 1 on success. Returns 0 when
    ''' the interface setting fails, when the length is zero, or after two failed attempts.
    ''' </summary>
    Public Function SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(IN_DimBloccoLetturaStandard As Boolean, DeviceName As String, IN_Indirizzo As ULong, IN_LunghezzaTotale As Long, ByRef OUT_Vettore_dati_letti_in_ECU() As Byte) As Short

        SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0

        Dim esito As Byte
        Dim RB As Byte
        Dim BS As Byte

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        ' The array must not be Nothing, because its Length is read before any check. If its size
        ' differs it is re-created as 0..length and the old contents are lost; for example, length
        ' 16 gives 17 elements with the data in 1..16.
        If OUT_Vettore_dati_letti_in_ECU.Length <> IN_LunghezzaTotale + 1 Then
            ReDim OUT_Vettore_dati_letti_in_ECU(CInt(IN_LunghezzaTotale))
        End If

        Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
        DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
        DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
        If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
            SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0

        Else
            If (IN_LunghezzaTotale = 0) Then
                SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
            Else
                Dim k As Integer
                ' Two attempts at most, with a 500 ms pause only after the first failure.
                For k = 0 To 1
                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_letturaBloccoMemoriaECU", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(IN_Indirizzo), CInt(IN_LunghezzaTotale), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(1)})
                    End If
                    Dim j As Integer = 0
                    ' j is 0 on both attempts, so a retry starts again at IN_Indirizzo with the
                    ' full length. IN_DimBloccoLetturaStandard goes to the DLL as its
                    ' bloccoStandard flag.
                    esito = ecbObj_letturaBloccoMemoriaECU(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(IN_Indirizzo + j), CInt(IN_LunghezzaTotale - j), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(1 + j))

                    If Me.log_is_enabled Then
                        Me.ServerCallResult("ecbObj_letturaBloccoMemoriaECU", New Object() {"R" & CStr(esito).Trim})
                    End If
                    If (esito = 0) Then
                        SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
                        If k = 0 Then
                            msPause(500)
                        End If
                    Else
                        SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 1
                        Exit For
                    End If
                Next k

            End If
        End If

        flg_in_use = False
    End Function

    ''' <summary>
    ''' Same as the Base1 version but for a zero-based array, with the data in 0..length-1.
    ''' Array.Resize keeps the existing bytes up to the new length. A zero length resizes the array
    ''' to empty and returns 0 without reading.
    ''' </summary>
    Public Function SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(IN_DimBloccoLetturaStandard As Boolean, DeviceName As String, IN_Indirizzo As ULong, IN_LunghezzaTotale As Long, ByRef OUT_Vettore_dati_letti_in_ECU() As Byte) As Short

        SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0

        Dim esito As Byte
        Dim RB As Byte
        Dim BS As Byte

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        If OUT_Vettore_dati_letti_in_ECU.Length <> IN_LunghezzaTotale Then
            Array.Resize(OUT_Vettore_dati_letti_in_ECU, CInt(IN_LunghezzaTotale))
        End If

        Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
        DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
        DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
        If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
            SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
        Else
            If (IN_LunghezzaTotale = 0) Then
                SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
            Else
                Dim k As Integer
                For k = 0 To 1
                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_letturaBloccoMemoriaECU", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(IN_Indirizzo), CInt(IN_LunghezzaTotale), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(0)})
                    End If
                    Dim j As Integer = 0
                    esito = ecbObj_letturaBloccoMemoriaECU(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(IN_Indirizzo + j), CInt(IN_LunghezzaTotale - j), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(j))

                    If Me.log_is_enabled Then
                        Me.ServerCallResult("ecbObj_letturaBloccoMemoriaECU", New Object() {"R" & CStr(esito).Trim})
                    End If
                    If (esito = 0) Then
                        SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
                        If k = 0 Then
                            msPause(500)
                        End If
                    Else
                        SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 1
                        Exit For
                    End If
                Next k
            End If
        End If

        flg_in_use = False

    End Function

    ''' <summary>
    ''' Asks the server for exclusive use and returns 0 if ecbObj_SetLock fails. Otherwise it polls
    ''' SCO_ServerIsAccessible for up to 5000 ms of wall-clock time; that method does not touch
    ''' flg_in_use, so it can run while the flag is held. Returns 1 when the turn comes. On timeout
    ''' the server lock is released again with ecbObj_SetUnlock and 0 is returned.
    ''' </summary>
    Public Function SCO_Client_LockForMe() As Short

        Dim ris As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_SetLock", New Object() {})
        End If
        ris = ecbObj_SetLock()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_SetLock", New Object() {"R" & CStr(ris).Trim})
        End If
        If (ris = 0) Then
            SCO_Client_LockForMe = 0
        Else

            SCO_Client_LockForMe = 0
            Dim startTime As DateTime = DateTime.Now
            Dim Span As TimeSpan
            ' The body runs before the time test, so a turn that is already granted is seen on the
            ' first check.
            Do
                If SCO_ServerIsAccessible() Then
                    SCO_Client_LockForMe = 1
                    Exit Do
                End If

                Span = DateTime.Now.Subtract(startTime)
            Loop While Span.TotalMilliseconds <= 5000


            If SCO_Client_LockForMe = 0 Then
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_SetUnlock", New Object() {})
                End If
                ecbObj_SetUnlock()
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_SetUnlock", New Object() {"R" & CStr(ris).Trim})
                End If
            End If
        End If
        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Returns 1 when ecbObj_SetUnlock reports success, otherwise 0. This is independent of the
    ''' local flg_in_use flag, which is taken and released around the call.
    ''' </summary>
    Public Function SCO_Client_UnLockForMe() As Short
        Dim ris As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_SetUnlock", New Object() {})
        End If
        ris = ecbObj_SetUnlock()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_SetUnlock", New Object() {"R" & CStr(ris).Trim})
        End If
        If (ris = 0) Then
            SCO_Client_UnLockForMe = 0
        Else
            SCO_Client_UnLockForMe = 1
        End If

        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Sends one packet on the device's kernel-side setup. The interface is set with the kernel bit
    ''' rate, the kernel answer id and the Extended_CAN_Id_MS18BITS_Kernel_ToECU bits, then the
    ''' packet goes out with AskBaseCANId_Kernel_IDEFI. Only the kernel bit-rate state gates the
    ''' send, and the result is 1 or 0. TrasBuf is zero-based: the DLL starts reading at TrasBuf(0).
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettoCan_ker(ByRef DeviceName As String, ByRef ComandoLunghezza As Byte, ByRef lunghezza As Integer, ByRef TrasBuf() As Byte) As Short

        Dim RB As Byte
        Dim BS As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToECU, RB, BS)

        DevIDVAR(DeviceName).LIneState_Kernel = (BS <> 0)
        DevIDVAR(DeviceName).BitRateState_Kernel = (RB <> 0)
        If (DevIDVAR(DeviceName).BitRateState_Kernel) Then
            Dim esito As Byte
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_scritturaPacchettoCan", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI, ComandoLunghezza, lunghezza, TrasBuf(0)})
            End If
            esito = ecbObj_scritturaPacchettoCan(CByte(DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI), ComandoLunghezza, lunghezza, TrasBuf(0))
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_scritturaPacchettoCan", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                SCO_GenericaScritturaPacchettoCan_ker = 1
            Else
                SCO_GenericaScritturaPacchettoCan_ker = 0
            End If
        Else
            SCO_GenericaScritturaPacchettoCan_ker = 0
        End If


        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Application-side counterpart of the kernel send. It needs both line and bit rate set and
    ''' sends with AskBaseCANId_Application_IDEFI.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettoCan_app(DeviceName As String, ByRef ComandoLunghezza As Byte, ByRef Lunghezza As Integer, ByRef TrasBuf() As Byte) As Short

        Dim RB As Byte
        Dim BS As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
        DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
        DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
        If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
            SCO_GenericaScritturaPacchettoCan_app = 0
        Else
            Dim esito As Byte
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_scritturaPacchettoCan", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, ComandoLunghezza, Lunghezza, TrasBuf(0)})
            End If
            esito = ecbObj_scritturaPacchettoCan(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), ComandoLunghezza, Lunghezza, TrasBuf(0))
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_scritturaPacchettoCan", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                SCO_GenericaScritturaPacchettoCan_app = 1
            Else
                SCO_GenericaScritturaPacchettoCan_app = 0
            End If
        End If
        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Sends SizeBuff bytes of Buff from index 0 as packets through ecbObj_sendCanPkts (flags 0),
    ''' on the kernel-side setup. Only BitRateState_Kernel is updated and checked; the kernel line
    ''' state keeps its previous value.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettiCan(DeviceName As String, SizeBuff As Integer, ByRef Buff() As Byte) As Short

        Dim RB As Byte
        Dim BS As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToECU, RB, BS)

        DevIDVAR(DeviceName).BitRateState_Kernel = (RB <> 0)
        If (DevIDVAR(DeviceName).BitRateState_Kernel) Then
            Dim esito As Byte
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_sendCanPkts", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI, SizeBuff, Buff(0), 0})
            End If
            esito = ecbObj_sendCanPkts(CByte(DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI), SizeBuff, Buff(0), 0)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_sendCanPkts", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                SCO_GenericaScritturaPacchettiCan = 1
            Else
                SCO_GenericaScritturaPacchettiCan = 0
            End If
        Else
            SCO_GenericaScritturaPacchettiCan = 0
        End If

        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Sends one packet to a raw CAN id that has no DevIDVAR entry, and changes no device state.
    ''' The interface is set from the arguments (answer id 0, MyMask), then TrasBuf goes out from
    ''' index 0 with the id and an extended flag of 1 or 0. Returns 1 on success, and 0 when the
    ''' line or bit rate could not be set or the send failed.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettoCan_nodevice(bitrate As Integer, MyMask As Integer, linestring As String, flag_id_esteso As Boolean, id As UInt32, Lunghezza As Integer, ByVal TrasBuf() As Byte) As Short

        Dim busSET As Byte
        Dim barate As Byte
        Dim mbaudrate As Integer
        Dim extended_CAN_Id_MS18BITS As Integer

        ' acquisisce il lock
        If (flg_in_use) Then
            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio

        extended_CAN_Id_MS18BITS = 0
        ' A 29-bit id is split for the interface setting: bits 11..28 become the upper part.
        ' Example: 0x12345678 masked with 0x1FFFF800 gives 0x12345000, and shifted right by 11
        ' gives 0x2468A.
        If (flag_id_esteso) Then
            Dim idbase As Integer = CInt(id And &H7FFUI)
            extended_CAN_Id_MS18BITS = (id And &H1FFFF800UI) >> 11
        Else
            mbaudrate = CInt(id)
            extended_CAN_Id_MS18BITS = 0
        End If

        ' configures CAN parameters
        MYsetCANInterfaceParameters_nodevice(bitrate, 0, MyMask, linestring, flag_id_esteso, extended_CAN_Id_MS18BITS, barate, busSET)


        Dim linea_settata As Boolean
        Dim bitrate_settato As Boolean
        linea_settata = (busSET <> 0)
        bitrate_settato = (barate <> 0)

        If (linea_settata = False) Or (bitrate_settato = False) Then
            SCO_GenericaScritturaPacchettoCan_nodevice = 0
        Else
            Dim esito As Byte
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_writeBufferToCAN", New Object() {CInt(id), flag_id_esteso, TrasBuf(0), Lunghezza, 0})
            End If
            Dim idflag As Byte = 0
            If (flag_id_esteso) Then idflag = 1
            esito = ecbObj_writeBufferToCAN(CInt(id), idflag, TrasBuf(0), Lunghezza, 0)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_writeBufferToCAN", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                SCO_GenericaScritturaPacchettoCan_nodevice = 1
            Else
                SCO_GenericaScritturaPacchettoCan_nodevice = 0
            End If
        End If


        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Sends one packet as the no-device send does, then waits for an answer. The interface is set
    ''' to receive on AnswerBaseCANId before the send, so the answer can be read afterwards. Returns
    ''' 1 only when the send and the last read call both succeeded, with the answer in
    ''' pacchettoLetto.
    ''' </summary>
    Public Function SCO_GenericaScritturaELetturaPacchettoCan_nodevice(bitrate As Integer, AnswerBaseCANId As UInt32, MyMask As Integer, linestring As String, flag_id_esteso As Boolean, id As UInt32, Lunghezza As Integer, ByVal TrasBuf() As Byte, ByVal timeout As UInt32, ByRef pacchettoLetto As TipoPacchettoCan) As Short

        Dim busSET As Byte
        Dim barate As Byte
        Dim mbaudrate As Integer
        Dim extended_CAN_Id_MS18BITS As Integer

        ' acquisisce il lock
        If (flg_in_use) Then
            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio

        extended_CAN_Id_MS18BITS = 0
        If (flag_id_esteso) Then
            Dim idbase As Integer = CInt(id And &H7FFUI)
            extended_CAN_Id_MS18BITS = (id And &H1FFFF800UI) >> 11
        Else
            mbaudrate = CInt(id)
            extended_CAN_Id_MS18BITS = 0
        End If

        ' configures CAN parameters
        MYsetCANInterfaceParameters_nodevice(bitrate, AnswerBaseCANId, MyMask, linestring, flag_id_esteso, extended_CAN_Id_MS18BITS, barate, busSET)


        Dim linea_settata As Boolean
        Dim bitrate_settato As Boolean
        linea_settata = (busSET <> 0)
        bitrate_settato = (barate <> 0)

        If (linea_settata = False) Or (bitrate_settato = False) Then
            SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 0
        Else
            Dim esito As Byte

            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_writeBufferToCAN", New Object() {CInt(id), flag_id_esteso, TrasBuf(0), Lunghezza, 0})
            End If
            Dim idflag As Byte = 0
            If (flag_id_esteso) Then idflag = 1
            esito = ecbObj_writeBufferToCAN(CInt(id), idflag, TrasBuf(0), Lunghezza, 0)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_writeBufferToCAN", New Object() {"R" & CStr(esito).Trim})
            End If

            Dim esito_pacchetto_letto As Byte = 0
            If (esito) Then
                ' attende un pacchetto di risposta entro il timeout
                Dim watch As New Stopwatch
                watch.Start()

                ' The read runs at least once, even with a timeout of 0. The timeout is measured
                ' in Stopwatch milliseconds from just before the first read.
                Do
                    Dim pacchettoLetto_ext As New TipoPacchettoCan_Ext
                    Dim uscita As New TipoPacchettoCan
                    uscita.Initialize()
                    Dim uscita_su_error As New TipoPacchettoCan
                    uscita_su_error.Initialize()

                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_readCanPkt", New Object() {})
                    End If
                    esito_pacchetto_letto = ecbObj_readCanPkt(pacchettoLetto_ext)
                    If Me.log_is_enabled Then
                        Me.ServerCallResult("ecbObj_readCanPkt", New Object() {"R" & CStr(esito).Trim})
                    End If
                    If (esito_pacchetto_letto) Then
                        ' la chiamata che ha letto il pacchetto ha avuto esito buono
                        If (pacchettoLetto_ext.Nbytes > 0) Then
                            uscita.Idr0 = pacchettoLetto_ext.Idr0
                            uscita.Idr1 = pacchettoLetto_ext.Idr1
                            uscita.Idr2 = pacchettoLetto_ext.Idr2
                            uscita.Idr3 = pacchettoLetto_ext.Idr3
                            uscita.Nbytes = pacchettoLetto_ext.Nbytes
                            uscita.AByte(0) = pacchettoLetto_ext.aByte_B0
                            uscita.AByte(1) = pacchettoLetto_ext.aByte_B1
                            uscita.AByte(2) = pacchettoLetto_ext.aByte_B2
                            uscita.AByte(3) = pacchettoLetto_ext.aByte_B3
                            uscita.AByte(4) = pacchettoLetto_ext.aByte_B4
                            uscita.AByte(5) = pacchettoLetto_ext.aByte_B5
                            uscita.AByte(6) = pacchettoLetto_ext.aByte_B6
                            uscita.AByte(7) = pacchettoLetto_ext.aByte_B7
                            pacchettoLetto.Initialize()
                            pacchettoLetto = uscita
                            Exit Do
                        Else
                            'pacchetto vuoto
                            pacchettoLetto = uscita_su_error
                        End If
                    Else
                        pacchettoLetto = uscita_su_error
                    End If
                Loop While (watch.ElapsedMilliseconds < timeout)

                watch.Stop()

            End If

            ' The result tests the send and the last read call, not whether a packet with data
            ' arrived. After a timeout, pacchettoLetto holds the initialized empty packet. If the
            ' send fails, pacchettoLetto is left as the caller passed it.
            If (esito <> 0) And (esito_pacchetto_letto <> 0) Then
                SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 1
            Else
                SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 0
            End If
        End If


        ' sezione critica fine
        flg_in_use = False

    End Function

    ''' <summary>
    ''' Reads one pending packet without waiting, after setting the application side. Returns it
    ''' copied into TipoPacchettoCan, or an initialized empty packet when the bit rate could not be
    ''' set or the read failed. Every path releases the lock through ReturnWrapperForLockedStep,
    ''' because the function ends right after each of them.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_app(DeviceName As String) As TipoPacchettoCan


        Dim pacchettoLetto As New TipoPacchettoCan_Ext
        Dim uscita As New TipoPacchettoCan
        uscita.Initialize()
        Dim uscita_su_error As New TipoPacchettoCan
        uscita_su_error.Initialize()


        Dim esito As Byte
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        uscita.Initialize()
        uscita_su_error.Initialize()

        Call MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        ' LineSet is not used here; only the bit-rate result gates the read.
        DevIDVAR(DeviceName).BitRateState_Application = (BaudrateChanged <> 0)
        If (DevIDVAR(DeviceName).BitRateState_Application) Then

            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_readCanPkt", New Object() {})
            End If
            esito = ecbObj_readCanPkt(pacchettoLetto)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_readCanPkt", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                ' la chiamata che ha letto il pacchetto ha avuto esito buono
                uscita.Idr0 = pacchettoLetto.Idr0
                uscita.Idr1 = pacchettoLetto.Idr1
                uscita.Idr2 = pacchettoLetto.Idr2
                uscita.Idr3 = pacchettoLetto.Idr3
                uscita.Nbytes = pacchettoLetto.Nbytes
                uscita.AByte(0) = pacchettoLetto.aByte_B0
                uscita.AByte(1) = pacchettoLetto.aByte_B1
                uscita.AByte(2) = pacchettoLetto.aByte_B2
                uscita.AByte(3) = pacchettoLetto.aByte_B3
                uscita.AByte(4) = pacchettoLetto.aByte_B4
                uscita.AByte(5) = pacchettoLetto.aByte_B5
                uscita.AByte(6) = pacchettoLetto.aByte_B6
                uscita.AByte(7) = pacchettoLetto.aByte_B7
                SCO_GenericaLetturaPacchettoCan_app = ReturnWrapperForLockedStep(uscita)
            Else
                SCO_GenericaLetturaPacchettoCan_app = ReturnWrapperForLockedStep(uscita_su_error)
            End If
        Else
            SCO_GenericaLetturaPacchettoCan_app = ReturnWrapperForLockedStep(uscita_su_error)
        End If
        ' sezione critica fine

    End Function

    ''' <summary>
    ''' Sets the interface to receive on AnswerBaseCANId and reads one pending packet, in the same
    ''' way as the application read. An extended id is split into its low 11 bits and bits 11..28; a
    ''' standard id is used whole. Only the bit-rate result gates the read, and no device state
    ''' changes.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_nodevice(BitRate As Integer, AnswerBaseCANId As UInt32, MyMask As Integer, LineString As String, flag_id_esteso As Boolean) As TipoPacchettoCan

        Dim pacchettoLetto As New TipoPacchettoCan_Ext
        Dim uscita As New TipoPacchettoCan
        uscita.Initialize()
        Dim uscita_su_error As New TipoPacchettoCan
        uscita_su_error.Initialize()

        Dim esito As Byte

        Dim busSET As Byte
        Dim barate As Byte
        Dim idbase As Integer
        Dim extended_CAN_Id_MS18BITS As Integer

        ' acquisisce il lock
        If (flg_in_use) Then
            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio

        uscita.Initialize()
        uscita_su_error.Initialize()

        idbase = 0
        extended_CAN_Id_MS18BITS = 0

        ' configures CAN parameters
        If (flag_id_esteso) Then
            idbase = CInt(AnswerBaseCANId And &H7FFUI)
            extended_CAN_Id_MS18BITS = (AnswerBaseCANId And &H1FFFF800UI) >> 11
        Else
            idbase = CInt(AnswerBaseCANId)
            extended_CAN_Id_MS18BITS = 0
        End If
        MYsetCANInterfaceParameters_nodevice(BitRate, CUInt(idbase), MyMask, LineString, flag_id_esteso, extended_CAN_Id_MS18BITS, barate, busSET)


        If (barate <> 0) Then

            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_readCanPkt", New Object() {})
            End If
            esito = ecbObj_readCanPkt(pacchettoLetto)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_readCanPkt", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                ' la chiamata che ha letto il pacchetto ha avuto esito buono
                uscita.Idr0 = pacchettoLetto.Idr0
                uscita.Idr1 = pacchettoLetto.Idr1
                uscita.Idr2 = pacchettoLetto.Idr2
                uscita.Idr3 = pacchettoLetto.Idr3
                uscita.Nbytes = pacchettoLetto.Nbytes
                uscita.AByte(0) = pacchettoLetto.aByte_B0
                uscita.AByte(1) = pacchettoLetto.aByte_B1
                uscita.AByte(2) = pacchettoLetto.aByte_B2
                uscita.AByte(3) = pacchettoLetto.aByte_B3
                uscita.AByte(4) = pacchettoLetto.aByte_B4
                uscita.AByte(5) = pacchettoLetto.aByte_B5
                uscita.AByte(6) = pacchettoLetto.aByte_B6
                uscita.AByte(7) = pacchettoLetto.aByte_B7
                SCO_GenericaLetturaPacchettoCan_nodevice = ReturnWrapperForLockedStep(uscita)
            Else
                SCO_GenericaLetturaPacchettoCan_nodevice = ReturnWrapperForLockedStep(uscita_su_error)
            End If

        Else
            SCO_GenericaLetturaPacchettoCan_nodevice = ReturnWrapperForLockedStep(uscita_su_error)
        End If

        ' sezione critica fine

    End Function

    ''' <summary>
    ''' Kernel-side read. Unlike the kernel sends, it sets the interface with the
    ''' Extended_CAN_Id_MS18BITS_Kernel_ToPC bits instead of the ToECU ones.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_ker(DeviceName As String) As TipoPacchettoCan

        Dim pacchettoLetto As New TipoPacchettoCan_Ext
        Dim uscita As New TipoPacchettoCan
        uscita.Initialize()
        Dim uscita_su_error As New TipoPacchettoCan
        uscita_su_error.Initialize()

        Dim esito As Byte
        Dim barate As Byte
        Dim busSET As Byte

        ' acquisisce il lock
        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True
        ' sezione critica inizio

        uscita.Initialize()
        uscita_su_error.Initialize()

        Call MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToPC, barate, busSET)

        DevIDVAR(DeviceName).BitRateState_Kernel = (barate <> 0)
        If (DevIDVAR(DeviceName).BitRateState_Kernel) Then

            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_readCanPkt", New Object() {})
            End If
            esito = ecbObj_readCanPkt(pacchettoLetto)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_readCanPkt", New Object() {"R" & CStr(esito).Trim})
            End If
            If (esito) Then
                ' la chiamata che ha letto il pacchetto ha avuto esito buono
                uscita.Idr0 = pacchettoLetto.Idr0
                uscita.Idr1 = pacchettoLetto.Idr1
                uscita.Idr2 = pacchettoLetto.Idr2
                uscita.Idr3 = pacchettoLetto.Idr3
                uscita.Nbytes = pacchettoLetto.Nbytes
                uscita.AByte(0) = pacchettoLetto.aByte_B0
                uscita.AByte(1) = pacchettoLetto.aByte_B1
                uscita.AByte(2) = pacchettoLetto.aByte_B2
                uscita.AByte(3) = pacchettoLetto.aByte_B3
                uscita.AByte(4) = pacchettoLetto.aByte_B4
                uscita.AByte(5) = pacchettoLetto.aByte_B5
                uscita.AByte(6) = pacchettoLetto.aByte_B6
                uscita.AByte(7) = pacchettoLetto.aByte_B7
                SCO_GenericaLetturaPacchettoCan_ker = ReturnWrapperForLockedStep(uscita)
            Else
                SCO_GenericaLetturaPacchettoCan_ker = ReturnWrapperForLockedStep(uscita_su_error)
            End If
        Else
            SCO_GenericaLetturaPacchettoCan_ker = ReturnWrapperForLockedStep(uscita_su_error)
        End If

        ' sezione critica fine

    End Function

    ''' <summary>
    ''' True only when ecbObj_IsMyTurn returns exactly 1. It neither waits on nor sets flg_in_use,
    ''' so code that holds the flag can call it directly; SCO_Client_LockForMe and
    ''' GetIndirizzoInizioTabStaticaNoLock do so.
    ''' </summary>
    Public Function SCO_ServerIsAccessible() As Boolean

        Dim isMineFlag As Byte

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_IsMyTurn", New Object() {})
        End If
        isMineFlag = ecbObj_IsMyTurn()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_IsMyTurn", New Object() {"R" & CStr(isMineFlag).Trim})
        End If
        Return (isMineFlag = 1)

    End Function

    ''' <summary>
    ''' Checks the connection and keeps the permission cache in step with it. If not connected, it
    ''' resets the permission result. If connected with no valid permissions, it reads them. With
    ''' forceread and valid permissions, it reads them again only when the server grants this
    ''' client's turn. Returns the connection state, not the permission result.
    ''' </summary>
    Public Function SCO_IlClientEstConnessoAlServer(Optional forceread As Boolean = False) As Boolean

        Dim ris As Byte
        Dim esito As Boolean

        ' acquisisce il lock
        If (flg_in_use) Then
            ' waiting for lock release, or max time has come
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    GoTo fuoriloop
                End If
            Loop
        End If
fuoriloop:
        flg_in_use = True
        ' sezione critica inizio


        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_isConnected", New Object() {})
        End If
        ris = ecbObj_isConnected()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_isConnected", New Object() {"R" & CStr(ris).Trim})
        End If
        ' Only exactly 1 counts as connected here, while SCO_ChiudiServerComunicazione accepts any
        ' nonzero value.
        esito = (ris = 1)
        If Not (esito) Then
            Me.Svalida_RisultatoLetturaAutorizzazioni()
        Else
            If Not (RisultatoLetturaAutorizzazioni) Then
                'sono connesso ma devo ricercare le autorizzazioni
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_readHwPermissionKeyWithFlag", New Object() {mem_PwKey_filtered(1), 31, 1})
                End If
                Dim byteread As Byte
                byteread = ecbObj_readHwPermissionKeyWithFlag(mem_PwKey_filtered(1), 31, 1)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" & CStr(byteread).Trim})
                End If
                RisultatoLetturaAutorizzazioni = byteread
                SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
            Else
                If forceread Then
                    'se richiesto, tento un'ulteriore lettura reale passando per la verifica di risposta del server
                    If SCO_ServerIsAccessible() = True Then
                        If Me.log_is_enabled Then
                            Me.LOGFunctionCall("ecbObj_readHwPermissionKeyWithFlag", New Object() {mem_PwKey_filtered(1), 31, 1})
                        End If
                        Dim byteread As Byte
                        byteread = ecbObj_readHwPermissionKeyWithFlag(mem_PwKey_filtered(1), 31, 1)
                        If Me.log_is_enabled Then
                            Me.ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" & CStr(byteread).Trim})
                        End If
                        RisultatoLetturaAutorizzazioni = byteread
                        SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
                    End If
                End If
            End If
        End If

        ' sezione critica fine
        Return ReturnWrapperForLockedStep(esito)
    End Function

    ''' <summary>
    ''' Reports whether the interface is present, without taking the lock. When the DLL answers
    ''' anything but 1 and the last error code is -2 (the code mapped to SERVER), the stored
    ''' previous result is reported instead. Example: previous result 1, now 0 with code -2, returns
    ''' True. The stored value starts at 0, so the same case on the first call returns False.
    ''' </summary>
    Public Function SCO_InterfacciaCollegata() As Boolean

        Dim ris As Byte

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_interfaceIsPresent", New Object() {})
        End If
        ris = ecbObj_interfaceIsPresent()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_interfaceIsPresent", New Object() {"R" & CStr(ris).Trim})
        End If
        If (ris <> 1) Then 'andata in errore
            If (flgErrorMono) Then
                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_getErrorCodeLastOperation", New Object() {})
                End If
                Dim myresult As Integer
                Dim subCode As Integer = 0
                myresult = ecbObj_getErrorCodeLastOperation(subCode)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_getErrorCodeLastOperation", New Object() {"E" & CStr(myresult).Trim})
                End If

                If (myresult = -2) Then
                    'ripristina l'ultimo valore valido
                    ris = ultimoEsitoInterfaceIsPresent
                End If

            End If
        End If
        'mi salvo il risultato ultimo per poterlo ripristinare in caso di errore
        ultimoEsitoInterfaceIsPresent = ris

        Return (ris = 1)
    End Function

    ''' <summary>
    ''' Fills the diagnostic flags that MessaggioProblemaComunicazione turns into text. The checks
    ''' run in order: connection, server turn, interface presence (skipped for an ETHERNET
    ''' application line), a forced re-read of the static-table start, line states, bit-rate states,
    ''' start address, then the ELF firmware check. A failed connection, line or bit-rate check
    ''' returns at once. The later outputs then stay as preset here, or, for LineStatus and
    ''' BitRateStatus, as the caller passed them.
    ''' </summary>
    Public Sub AnalisiProblemiDiComunicazione(DeviceName As String, ByRef InterfaceIsPresent As Boolean, ByRef ClientIsConnectedToServer As Boolean, ByRef DialogueWithServerIsAllowed As Boolean, ByRef LineStatus As Boolean, ByRef BitRateStatus As Boolean, ByRef StaticTableStartAddressStatus As Boolean, ByRef ELFStatus As Boolean, ByRef ELFError As String)

        Dim esito As Boolean

        InterfaceIsPresent = True
        DialogueWithServerIsAllowed = True
        StaticTableStartAddressStatus = True
        ELFStatus = True
        ELFError = ""

        esito = SCO_IlClientEstConnessoAlServer(False)
        If (esito) Then
            ClientIsConnectedToServer = True
        Else
            ClientIsConnectedToServer = False
            Exit Sub
        End If

        DialogueWithServerIsAllowed = SCO_ServerIsAccessible()

        If (DialogueWithServerIsAllowed) Then
            'verifico se modalità ethernet
            Select Case DevIDVAR(DeviceName).LineString_Application
                Case "ETHERNET"
                    ' nessuna verifica dell'interfaccia fisica
                Case Else
                    InterfaceIsPresent = SCO_InterfacciaCollegata()
            End Select

            If (DeviceName <> "") Then
                Dim indtabstatica As New AddressS

                ' The forced read refreshes the application line and bit-rate states and the
                ' SourceError used below. The stored StaticTableStartAddress is tested afterwards,
                ' not this returned copy.
                indtabstatica = SCO_get_indirizzo_inizio_tab_statica(True, DeviceName, True, True)

                ' Line and bit rate must both be set on the application side and on the kernel
                ' side. The kernel states are whatever the last kernel-side call left.
                If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).LIneState_Kernel = False) Then
                    'linea non settata
                    LineStatus = False
                    Exit Sub
                End If
                LineStatus = True

                If (DevIDVAR(DeviceName).BitRateState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Kernel = False) Then
                    'baudrate non settati
                    BitRateStatus = False
                    Exit Sub
                End If
                BitRateStatus = True

                If (Not (DevIDVAR(DeviceName).StaticTableStartAddress.IsOK)) Then
                    StaticTableStartAddressStatus = False
                Else
                    StaticTableStartAddressStatus = True
                End If

                If Not (DevIDVAR(DeviceName).ElfOriented) Then
                    ELFStatus = True
                    ELFError = ""
                Else
                    ' A firmware error comes with the start address left initialized by
                    ' LeggiIndirizzoInizioTabStatica. The address flag is therefore set back to
                    ' True, so that only the firmware error is reported.
                    If (DevIDVAR(DeviceName).SourceError > 0) Then
                        ' abbiamo problemi con il codice firmware
                        StaticTableStartAddressStatus = True
                        ELFError = ""
                        Select Case DevIDVAR(DeviceName).SourceError
                            Case 1
                                ' Example: map id "A1" against ECU id "B2" gives "DEV FW ID:A1"
                                ' and "ECU FW ID:B2" on two lines.
                                ELFError &= "DEV FW ID:" & DevIDVAR(DeviceName).SourceIDValue & vbCrLf & "ECU FW ID:" & DevIDVAR(DeviceName).SourceErrorText
                            Case 2
                                ELFError &= "DEV FW ID ?"
                        End Select
                    Else
                        ELFError = ""
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the permission result and hands back the permission bytes. With a valid cached
    ''' result and no forced read, the cache is used. Otherwise the DLL reads again into
    ''' mem_PwKey_filtered(1..31) and the reason is updated. In both cases arrayAutorizzazioni is
    ''' set to mem_PwKey_filtered itself, the same array object, so later reads show through and the
    ''' caller's writes change the cache.
    ''' </summary>
    Public Function SCO_LeggiAutorizzazioni(ByRef arrayAutorizzazioni() As Byte, ForzaLetturaReale As Boolean) As Boolean

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        If (RisultatoLetturaAutorizzazioni = True) And (ForzaLetturaReale = False) Then
            ' leggo le memorizzazioni effettuate al login
            arrayAutorizzazioni = mem_PwKey_filtered
        Else
            ' Clears the caller's array before the read, so arrayAutorizzazioni must not be
            ' Nothing. After an earlier call that array is the cache itself.
            System.Array.Clear(arrayAutorizzazioni, 0, arrayAutorizzazioni.Length)
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_readHwPermissionKeyWithFlag", New Object() {mem_PwKey_filtered(1), 31, 1})
            End If
            Dim byteread As Byte
            byteread = ecbObj_readHwPermissionKeyWithFlag(mem_PwKey_filtered(1), 31, 1)
            arrayAutorizzazioni = mem_PwKey_filtered
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" & CStr(byteread).Trim})
            End If
            RisultatoLetturaAutorizzazioni = byteread
            SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
        End If

        SCO_LeggiAutorizzazioni = ReturnWrapperForLockedStep(RisultatoLetturaAutorizzazioni)
    End Function
    ''' <summary>
    ''' Locked wrapper: returns True with the value of the variable referenced by Riferimento.
    ''' Returns False otherwise, and valoreTrovato is then unchanged.
    ''' </summary>
    Public Function SCO_get_valore_da_posizione_tab_statica(on_line_mode As Boolean, DeviceName As String, Riferimento As String, ByRef valoreTrovato As ULong) As Boolean

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        SCO_get_valore_da_posizione_tab_statica = ReturnWrapperForLockedStep(GetValoreDaPosizioneTabStaticaNoLock(on_line_mode, DeviceName, Riferimento, valoreTrovato))

    End Function

    ''' <summary>
    ''' Two steps under the caller's lock: resolve address and size with
    ''' GetIndirizzoRealeDaRiferimentoNoLock, then read and convert with ReadDataCANNoLock. Only
    ''' sizes 1, 2, 4 and 8 give a nonzero value. Other sizes that read correctly still return True
    ''' with 0.
    ''' </summary>
    Private Function GetValoreDaPosizioneTabStaticaNoLock(on_line_mode As Boolean, DeviceName As String, Riferimento As String, ByRef valoreTrovato As ULong) As Boolean

        Dim AssAddress As New AddressS
        Dim LetturaDiValore As ULong
        Dim NByteTotali As Integer
        Dim numbyteletti As Integer

        If DeviceName = "" Then
            GetValoreDaPosizioneTabStaticaNoLock = False
        Else
            GetValoreDaPosizioneTabStaticaNoLock = False
            If (GetIndirizzoRealeDaRiferimentoNoLock(on_line_mode, DeviceName, Riferimento, AssAddress, NByteTotali) = True) Then
                'trovato l'indirizzo assoluto della variabile, leggo direttamente la variabile
                Dim buffer(0 To -1) As Byte
                If (ReadDataCANNoLock(on_line_mode, DeviceName, AssAddress.ReadOnlyAddressValue(), NByteTotali, numbyteletti, LetturaDiValore, buffer) = True) Then
                    valoreTrovato = LetturaDiValore
                    GetValoreDaPosizioneTabStaticaNoLock = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads Nbyte bytes at an absolute address and converts them the same way. It calls
    ''' ReadDataCANNoLock directly, without waiting on or setting flg_in_use.
    ''' </summary>
    Public Function SCO_get_valore_da_indirizzo_assoluto(on_line_mode As Boolean, DeviceName As String, indirizzo_della_variabile As ULong, Nbyte As Integer, ByRef valoreTrovato As ULong) As Boolean

        Dim NByteTotali As Integer
        Dim LetturaDiValore As ULong
        Dim buffer(0 To -1) As Byte

        If (ReadDataCANNoLock(on_line_mode, DeviceName, indirizzo_della_variabile, Nbyte, NByteTotali, LetturaDiValore, buffer)) Then
            valoreTrovato = LetturaDiValore
            Return (True)
        End If
        Return (False)

    End Function

    ''' <summary>
    ''' Locked wrapper around GetIndirizzoRealeDaRiferimentoNoLock, with SoloMisureBase left at its
    ''' default True.
    ''' </summary>
    Public Function SCO_get_indirizzo_reale_da_Riferimento(on_line_mode As Boolean, DeviceName As String, Riferimento As String, ByRef IndirizzoReale As AddressS, ByRef Nbyte As Integer) As Boolean

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        Return ReturnWrapperForLockedStep(GetIndirizzoRealeDaRiferimentoNoLock(on_line_mode, DeviceName, Riferimento, IndirizzoReale, Nbyte))

    End Function

    ''' <summary>
    ''' Turns a reference into an absolute address and a byte count, within the caller's lock,
    ''' according to the device's AddressMapLocation. Any other AddressMapLocation value returns
    ''' False with Nbyte 0. SoloMisureBase is passed on as DoRead32ByteID when the table start has
    ''' to be read.
    ''' </summary>
    Private Function GetIndirizzoRealeDaRiferimentoNoLock(on_line_mode As Boolean, DeviceName As String, Riferimento As String, ByRef IndirizzoReale As AddressS, ByRef Nbyte As Integer, Optional SoloMisureBase As Boolean = True) As Boolean

        Dim erroreLettura As Boolean

        If DeviceName = "" Then
            Return (False)
        End If

        Dim numbyteletti As Integer = 0
        Dim bufferappoggio(0 To -1) As Byte

        GetIndirizzoRealeDaRiferimentoNoLock = False
        Nbyte = 0

        Select Case (DevIDVAR(DeviceName).AddressMapLocation)
            Case 0
                ' The start comes from the cache unless the cache is not OK; ForcedRead is False
                ' here.
                Dim IndiceTabella As AddressS = GetIndirizzoInizioTabStaticaNoLock(on_line_mode, DeviceName, False, SoloMisureBase)
                If Not (IndiceTabella.IsOK) Then
                    Exit Function
                End If

                ' Val reads the leading number, so "12" and "12abc" both give index 12.
                Dim Indice As Integer = CInt(Val(Riferimento))

                ' Each table entry is 6 bytes. Example: table start 0x1000 and index 3 read 6
                ' bytes at 0x1012 into bufferappoggio(1..6).
                If ReadCANBytesNoLock(on_line_mode, DeviceName, IndiceTabella.ReadOnlyAddressValue + Indice * 6, 6, bufferappoggio, erroreLettura) > 0 Then
                    IndirizzoReale = IndirizzoCalcoloProtetto(bufferappoggio, DevIDVAR(DeviceName).GetStaticTableAddressSize, DevIDVAR(DeviceName).LSBMSB, DevIDVAR(DeviceName).ForceTSAddressToMSBLSB)

                    If Not (IndirizzoReale.IsOK()) Then
                        Exit Function
                    End If

                    GetIndirizzoRealeDaRiferimentoNoLock = True

                    ' The byte right after the address holds the size in its low 7 bits. Example:
                    ' with a 4-byte address, bufferappoggio(1..4) is the address and
                    ' bufferappoggio(5) = 0x84 gives Nbyte 4. With a 2-byte address the size is in
                    ' bufferappoggio(3).
                    Nbyte = bufferappoggio(DevIDVAR(DeviceName).GetStaticTableAddressSize + 1) And &H7F
                End If
            Case 2
                ' On an ELF device a numeric reference still means a table index, and only a
                ' non-numeric one is looked up in the device map.
                Dim CampValue As Boolean = IsNumeric(Riferimento)
                If (CampValue) Then
                    'riferimento numerico: indice nella tabella statica
                    Dim IndiceTabella As AddressS = GetIndirizzoInizioTabStaticaNoLock(on_line_mode, DeviceName, False, SoloMisureBase)
                    If Not (IndiceTabella.IsOK) Then
                        Exit Function
                    End If

                    Dim Indice As Integer = CInt(Val(Riferimento))

                    If ReadCANBytesNoLock(on_line_mode, DeviceName, IndiceTabella.ReadOnlyAddressValue + Indice * 6, 6, bufferappoggio, erroreLettura) > 0 Then
                        IndirizzoReale = IndirizzoCalcoloProtetto(bufferappoggio, DevIDVAR(DeviceName).GetStaticTableAddressSize, DevIDVAR(DeviceName).LSBMSB, DevIDVAR(DeviceName).ForceTSAddressToMSBLSB)

                        If Not (IndirizzoReale.IsOK()) Then
                            Exit Function
                        End If

                        GetIndirizzoRealeDaRiferimentoNoLock = True

                        Nbyte = bufferappoggio(DevIDVAR(DeviceName).GetStaticTableAddressSize + 1) And &H7F
                    End If
                Else
                    'devo leggere il valore relativo da dump
                    Dim relative_address As Integer = -1
                    ' GetVariableMapAT fills relative_address, extreme_dump (used as the absolute
                    ' address) and Nbyte. IndirizzoReale gets the address even when the lookup
                    ' fails. Success needs relative_address of at least 0 and Nbyte above 0.
                    Dim extreme_dump As ULong
                    ' verifico se la variabile è presente nel dump relativo
                    DevIDVAR(DeviceName).GetVariableMapAT(Riferimento, "", "", relative_address, extreme_dump, Nbyte, numbyteletti)
                    IndirizzoReale.SetAddress(extreme_dump)
                    If relative_address >= 0 And Nbyte > 0 Then
                        GetIndirizzoRealeDaRiferimentoNoLock = True
                    End If
                End If
        End Select

    End Function
    ''' <summary>
    ''' Copies bytes StartByte..EndByte of a table starting at Byteiniziotabella into row
    ''' indice_finestra of local_tabella_array, at the same column indexes. It reads 8-byte blocks
    ''' while at least 8 bytes remain, then single bytes. Each read takes and releases the lock on
    ''' its own through SCO_ReadCAN_versioni. Returns True only if every read succeeded.
    ''' </summary>
    Public Function Download_From_ECU_Memory_bytes(on_line_mode As Boolean, DeviceName As String, Byteiniziotabella As ULong, StartByte As ULong, EndByte As Long, ByRef local_tabella_array(,) As Byte, indice_finestra As Short) As Boolean

        Dim read_flag As Boolean

        If (StartByte = 0) Then SuperDebugPrint("Come è potuto succedere?")

        Download_From_ECU_Memory_bytes = False
        ' A runtime error, for example a column index beyond the array, jumps to the exit with the
        ' result still False.
        On Error GoTo Download_From_ECU_Memory_bytes_error

        Dim i As Long
        Dim address_param As ULong
        Dim CNTR_error_General_Purpose As Short
        Dim byte_counter_param As Long
        Dim double_pkt_param As Long
        Dim TotalDB_NByte As Long
        Dim total_pkt As Long
        Dim control_buff_rx() As Byte

        CNTR_error_General_Purpose = 10
        address_param = Byteiniziotabella
        address_param = address_param + StartByte

        TotalDB_NByte = EndByte - StartByte + 1
        byte_counter_param = 0
        double_pkt_param = StartByte
        ' Example: StartByte 2 and EndByte 20 give 19 bytes. Blocks are read at counters 0 and 8,
        ' the loop stops at 16, and 3 single reads fill columns 18..20.
        While (byte_counter_param <= TotalDB_NByte - 8)

            ReDim control_buff_rx(-1)
            If (SCO_ReadCAN_versioni(on_line_mode, DeviceName, address_param, 8, control_buff_rx, read_flag) <> 8) Then
                CNTR_error_General_Purpose = 11
                Exit While
            End If

            address_param = address_param + 8
            byte_counter_param = byte_counter_param + 8

            For i = 1 To 8
                local_tabella_array(indice_finestra, double_pkt_param) = control_buff_rx(i)
                double_pkt_param = double_pkt_param + 1
            Next i
        End While

        ' coda: byte restanti letti uno alla volta
        total_pkt = TotalDB_NByte - byte_counter_param
        ' Each remaining byte is read as a one-byte request; the data are at index 1 of the
        ' returned buffer.
        For i = 1 To total_pkt
            Dim tail_buff_rx(-1) As Byte
            If (SCO_ReadCAN_versioni(on_line_mode, DeviceName, address_param, 1, tail_buff_rx, read_flag) <> 1) Then
                CNTR_error_General_Purpose = 11
                Exit For
            End If
            address_param = address_param + 1
            byte_counter_param = byte_counter_param + 1
            local_tabella_array(indice_finestra, double_pkt_param) = tail_buff_rx(1)
            double_pkt_param = double_pkt_param + 1
        Next i

        ' 10 is the "no failure" value set at the start, and 11 marks a failed read, which makes
        ' the result False.
        If ((CNTR_error_General_Purpose = 0) Or (CNTR_error_General_Purpose = 10)) Then
            Return True
        End If
        Return False

Download_From_ECU_Memory_bytes_exit:
        Exit Function

Download_From_ECU_Memory_bytes_error:
        Resume Download_From_ECU_Memory_bytes_exit

    End Function

    ''' <summary>
    ''' Splits DatatoWrite into NByte bytes, in the order chosen by lsbmsb, and writes them with the
    ''' Integer overload in one call. An NByte outside 1..8 writes nothing, and every exception is
    ''' swallowed.
    ''' </summary>
    Public Sub WriteCAN_numero_versioni(DeviceName As String, AddToWrite As ULong, DatatoWrite As ULong, NByte As Integer, lsbmsb As Boolean)
        Try
            Dim StrByteToWrite(0 To NByte) As Byte
            Dim startindex As Integer = 0

            If NETsplitNumberToArrayOfBytes(DatatoWrite, CByte(NByte), startindex, StrByteToWrite, lsbmsb) Then
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, AddToWrite, StrByteToWrite, startindex, NByte)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Puts the NByte low bytes of Value into Buffer from index 1 (the one-based buffers of the
    ''' CAN writes), least significant first when lsbmsb is set, most significant first otherwise;
    ''' StartIndex gets 1. False for a size outside 1..8.
    ''' </summary>
    Private Function NETsplitNumberToArrayOfBytes(ByVal Value As ULong, ByVal NByte As Byte, ByRef StartIndex As Integer, ByRef Buffer() As Byte, ByVal lsbmsb As Boolean) As Boolean
        If NByte < 1 Or NByte > 8 Then Return False
        StartIndex = 1
        ReDim Preserve Buffer(NByte)
        For i As Integer = 0 To NByte - 1
            ' Byte i is bits 8i..8i+7 of Value. Example: Value 0x0A0B0C with NByte 3 gives b 0x0C,
            ' 0x0B, 0x0A. With lsbmsb the bytes go to Buffer(1), (2), (3); without it they go to
            ' Buffer(3), (2), (1), so Buffer(1) is 0x0A.
            Dim b As Byte = CByte((Value >> (8 * i)) And &HFFUL)
            If lsbmsb Then Buffer(1 + i) = b Else Buffer(NByte - i) = b
        Next
        Return True
    End Function

    ''' <summary>The name this client gives the server for its machine.</summary>
    Private Function CurrentMachineName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' Writes a hex text. ONEBASED_BUFFER_FROM_HEX turns it into NByte bytes in the device's byte
    ''' order, then the bytes are written from index 1 in blocks.
    ''' </summary>
    Public Sub WriteCAN_Hex_versioni(DeviceName As String, AddToWrite As ULong, DataToWriteHexString As String, NByte As Integer, Optional Blocksize As Integer = 4, Optional msPause As Integer = 20)
        Dim StringBuffToWrite() As Byte = ONEBASED_BUFFER_FROM_HEX(DeviceName, DataToWriteHexString, NByte)
        WriteCAN_XBasedBuffer(DeviceName, AddToWrite, StringBuffToWrite, 1, NByte, Blocksize, msPause)
    End Sub

    ''' <summary>
    ''' Writes NByte bytes from XBasedDataBuffer(StartIndex) in blocks of Blocksize bytes, each
    ''' block to the next address, pausing msPause milliseconds after each block. Example: NByte 10
    ''' with Blocksize 4 writes 4 bytes at AddToWrite, 4 at +4 and 2 at +8. Each block takes and
    ''' releases the lock separately.
    ''' </summary>
    Public Sub WriteCAN_XBasedBuffer(DeviceName As String, AddToWrite As ULong, XBasedDataBuffer() As Byte, StartIndex As Integer, NByte As Integer, Optional Blocksize As Integer = 4, Optional msPause As Integer = 20)

        ' Tested before Blocksize is clamped, so a Blocksize above 8 still lets a write no longer
        ' than it go through as one call.
        If (NByte <= Blocksize) Then
            SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, AddToWrite, XBasedDataBuffer, StartIndex, NByte)
            Exit Sub
        End If
        ' Block size is kept within 1..8 and the pause within 0..1000 ms.
        If Blocksize < 1 Then Blocksize = 1
        If Blocksize > 8 Then Blocksize = 8
        If msPause < 0 Then msPause = 0
        If msPause > 1000 Then msPause = 1000
        Dim bytetosend As Integer = NByte
        Dim j As Integer = 1
        Do
            Dim NewAddress As ULong
            NewAddress = AddToWrite + j - 1
            If (bytetosend > Blocksize) Then
                Dim localbuffer(0 To Blocksize - 1) As Byte
                ' Each block is copied into its own zero-based buffer, passed with start index 0.
                Array.ConstrainedCopy(XBasedDataBuffer, StartIndex + j - 1, localbuffer, 0, Blocksize)
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, NewAddress, localbuffer, 0, Blocksize)
                ' The pause also follows the last block.
                Thread.Sleep(msPause)
                bytetosend = bytetosend - Blocksize
                j = j + Blocksize
            ElseIf bytetosend <= 0 Then
                Exit Do
            Else
                Dim localbuffer(0 To bytetosend - 1) As Byte
                Array.ConstrainedCopy(XBasedDataBuffer, StartIndex + j - 1, localbuffer, 0, bytetosend)
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, NewAddress, localbuffer, 0, bytetosend)
                Thread.Sleep(msPause)
                j = j + bytetosend
                bytetosend = 0
            End If
        Loop While bytetosend > 0

    End Sub

    ''' <summary>
    ''' Turns hex text into a one-based array of nbyte bytes (0..nbyte) in the device's byte order.
    ''' Everything up to and including the first "0X" is dropped, case-insensitively. A character
    ''' that is not hex makes CByte throw.
    ''' </summary>
    Public Function ONEBASED_BUFFER_FROM_HEX(devicename As String, DataToWriteString As String, nbyte As Integer) As Byte()


        DataToWriteString = UCase(DataToWriteString)
        DataToWriteString = Trim(DataToWriteString)
        If InStr(DataToWriteString, "0X") <> 0 Then
            DataToWriteString = Mid(DataToWriteString, InStr(DataToWriteString, "0X") + 2)
        End If

        ' Left-pads with zeros and keeps the rightmost nbyte*2 digits, so longer text loses its
        ' leading digits. Example: "12345" with nbyte 2 becomes "2345".
        DataToWriteString = New String("0"c, nbyte * 2) & DataToWriteString
        DataToWriteString = Right(DataToWriteString, nbyte * 2)
        Dim StrByteToWrite(0 To nbyte) As Byte

        Dim k As Short

        ' Example: "0x1A2B" with nbyte 3 becomes "001A2B". MSB-first devices get 00, 1A, 2B in
        ' elements 1..3; LSBMSB devices get 2B, 1A, 00, because the pairs are taken from the right
        ' end.
        If Not (DevIDVAR(devicename).LSBMSB) Then
            Dim j As Short
            k = 0
            For j = 1 To Len(DataToWriteString) Step 2
                k = CShort(k + 1)
                StrByteToWrite(k) = CByte("&H" & Mid(DataToWriteString, j, 2))
            Next j
        Else
            Dim j As Short
            k = 0
            For j = Len(DataToWriteString) - 1 To 0 Step -2
                k = CShort(k + 1)
                StrByteToWrite(k) = CByte("&H" & Mid(DataToWriteString, j, 2))
            Next j
        End If

        Return StrByteToWrite

    End Function

    ''' <summary>
    ''' Locked wrapper: reads NByte bytes into CANRxBuffer. For 1, 2, 4 or 8 bytes it also returns
    ''' their unsigned value in the device's byte order.
    ''' </summary>
    Public Function SCO_ReadDataCAN(on_line_mode As Boolean, DeviceName As String, AddToRead As ULong, NByte As Integer, ByRef NByteLetti As Integer, ByRef valoreTrovato As ULong, ByRef CANRxBuffer() As Byte) As Boolean
        If DeviceName = "" Then
            Return (False)
        End If

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        Return ReturnWrapperForLockedStep(ReadDataCANNoLock(on_line_mode, DeviceName, AddToRead, NByte, NByteLetti, valoreTrovato, CANRxBuffer))

    End Function

    ''' <summary>
    ''' Reads and converts under the caller's lock. False with value 0 means a read error or a short
    ''' read. True means the bytes are in CANRxBuffer(1..NByte), with a value only for sizes 1, 2, 4
    ''' and 8; any other size gives 0.
    ''' </summary>
    Private Function ReadDataCANNoLock(on_line_mode As Boolean, DeviceName As String, AddToRead As ULong, NByte As Integer, ByRef NByteLetti As Integer, ByRef valoreTrovato As ULong, ByRef CANRxBuffer() As Byte) As Boolean

        NByteLetti = 0
        If (AddToRead < 0) Then
            valoreTrovato = 0
            Return (False)
        End If

        Dim erroreLettura As Boolean

        NByteLetti = ReadCANBytesNoLock(on_line_mode, DeviceName, AddToRead, NByte, CANRxBuffer, erroreLettura)
        If (NByteLetti <= 0) Or (erroreLettura) Then
            valoreTrovato = 0
            Return (False)
        End If

        ' A read that returns fewer bytes than asked counts as failure.
        If (NByte <> NByteLetti) Then
            valoreTrovato = 0
            Return (False)
        End If


        If (NByte <= 8) Then
            Dim myvar(0 To -1) As Byte
            Array.Resize(myvar, NByte)
            Array.ConstrainedCopy(CANRxBuffer, 1, myvar, 0, NByte)

            ' BitConverter reads in the machine's byte order, little-endian on x86 and x64, so
            ' MSB-first data are reversed first. Example: bytes 0x12, 0x34 give 0x1234 on an
            ' MSB-first device and 0x3412 on an LSBMSB one.
            If Not (DevIDVAR(DeviceName).LSBMSB) Then
                Array.Reverse(myvar)
            End If

            Try
                Select Case NByte
                    Case 1
                        valoreTrovato = myvar(0)
                    Case 2
                        valoreTrovato = BitConverter.ToUInt16(myvar, 0)
                    Case 4
                        valoreTrovato = BitConverter.ToUInt32(myvar, 0)
                    Case 8
                        valoreTrovato = BitConverter.ToUInt64(myvar, 0)
                    ' Sizes 3, 5, 6 and 7 give no value but still return True.
                    Case Else
                        valoreTrovato = 0

                End Select
            Catch ex As Exception
                valoreTrovato = 0
                Return (False)
            End Try
        Else
            'buffer piu grande di 8 byte: non viene convertito in ulong
            valoreTrovato = 0
        End If


        Return (True)

    End Function

    ''' <summary>
    ''' Passes ForcePositiveAbsolute 256 ^ size, the count of values the control's byte size can
    ''' hold (65536 for 2 bytes), together with the signedness of its conversion type.
    ''' </summary>
    Public Function ForcePositive(signedbin As Double, Contro As CtrlWinClass) As ULong
        Return (ForcePositiveAbsolute(signedbin, CULng(256 ^ Contro.VarAddressAndSize.VarSource.CustomSize(True)), IsSigned(Contro.CustomConversionANDType)))
    End Function

    ''' <summary>
    ''' Converts a raw value to engineering units through the control's CustomScaling, with the size
    ''' and signedness taken from the control.
    ''' </summary>
    Public Function Bintoing_X(valorebin As ULong, Contro As CtrlWinClass) As Double
        Return (Contro.CustomScaling.Bintoing_X(valorebin, Contro.VarAddressAndSize.VarSource.CustomSize(True), IsSigned(Contro.CustomConversionANDType)))
    End Function

    ''' <summary>
    ''' Converts back to raw, with the size from NumeroByteFiltratoPerVarPotenziometro, so a tipo 6
    ''' control without a stored size uses the size found there.
    ''' </summary>
    Public Function Ingtobin_X(valoreing As Double, Contro As CtrlWinClass, elforiented As Boolean) As ULong
        Return (Contro.CustomScaling.Ingtobin_X(valoreing, NumeroByteFiltratoPerVarPotenziometro(Contro, elforiented), IsSigned(Contro.CustomConversionANDType)))
    End Function

    ''' <summary>
    ''' Byte size used for a control. For tipo other than 6 it is CustomSize(True) unchanged. For
    ''' tipo 6 a size of 0 falls back to DtbNByte on non-ELF devices, then to 1. When such a
    ''' fallback was used, the smallest size whose range holds both custom limits is searched for.
    ''' </summary>
    Public Function NumeroByteFiltratoPerVarPotenziometro(contro As CtrlWinClass, elforiented As Boolean) As Integer

        Dim nbyte As Integer
        If (contro.tipo = 6) Then

            Dim originaltipobyteTemp As Boolean = False

            If (elforiented) Then
                nbyte = contro.VarAddressAndSize.VarSource.CustomSize(True)
            Else
                nbyte = contro.VarAddressAndSize.VarSource.CustomSize(True)
                If (nbyte = 0) Then
                    originaltipobyteTemp = True
                    nbyte = CInt(contro.DtbNByte)
                    If (nbyte = 0) Then nbyte = 1
                End If

            End If
            If (nbyte = 0) Then
                originaltipobyteTemp = True
                nbyte = 1
            End If


            ' The structural limits are set on the control that Clone returns, and both custom
            ' limits are converted with each trial size.
            If (originaltipobyteTemp) Then
                'potenziometro senza dimensione definita nel DB: cerco la dimensione minima che contiene i limiti
                Dim i_control As Integer
                For i_control = 1 To 30
                    Dim localcontrol As CtrlWinClass = CType(contro.Clone, CtrlWinClass)
                    localcontrol.PotMinStrutturale_ING_scaled = 0
                    If (IsSigned(localcontrol.CustomConversionANDType)) Then
                        ' Structural range for n bytes: -256^n/2 .. 256^n/2 - 1 when signed, 0 ..
                        ' 256^n - 1 when unsigned. One signed byte gives -128..127.
                        localcontrol.PotMinStrutturale_ING_scaled = -CDbl(CalneZa.EvneZa.SafePot(256, nbyte)) / 2
                    End If
                    localcontrol.PotMaxStrutturale_ING_scaled = CDbl(CalneZa.EvneZa.SafePot(256, nbyte)) - 1


                    If (IsSigned(localcontrol.CustomConversionANDType)) Then
                        localcontrol.PotMaxStrutturale_ING_scaled = CalneZa.EvneZa.SafePot(256, nbyte) / 2 - 1
                    End If


                    Dim mylimiteventoalto As Double = localcontrol.CustomScaling.Bintoing_X(CalneZa.EvneZa.ForcePositive(localcontrol.PotMinStrutturale_ING_scaled, nbyte, IsSigned(localcontrol.CustomConversionANDType)), nbyte, IsSigned(localcontrol.CustomConversionANDType))
                    Dim mylimitepressoterrapressione As Double = localcontrol.CustomScaling.Bintoing_X(CalneZa.EvneZa.ForcePositive(localcontrol.PotMaxStrutturale_ING_scaled, nbyte, IsSigned(localcontrol.CustomConversionANDType)), nbyte, IsSigned(localcontrol.CustomConversionANDType))
                    Dim mylimitevento As Double
                    Dim mylimitepressoterra As Double

                    mylimitevento = localcontrol.CustomScaling.Bintoing_X(localcontrol.PotLimMinCustom_NOT_scaled, nbyte, IsSigned(localcontrol.CustomConversionANDType))
                    mylimitepressoterra = localcontrol.CustomScaling.Bintoing_X(localcontrol.PotLimMaxCustom_NOT_scaled, nbyte, IsSigned(localcontrol.CustomConversionANDType))


                    ' The size is kept when both custom limits fall inside the converted
                    ' structural range.
                    If (mylimitevento >= mylimiteventoalto) And (mylimitevento <= mylimitepressoterrapressione) And (mylimitepressoterra >= mylimiteventoalto) And (mylimitepressoterra <= mylimitepressoterrapressione) Then
                        'ok
                        Exit For
                    End If
                    ' Sizes double, 1 to 2 to 4, and 4 is final even if the limits still do not
                    ' fit.
                    If (nbyte = 4) Then
                        Exit For
                    Else
                        nbyte = nbyte * 2
                    End If
                Next i_control

            End If

        Else
            nbyte = contro.VarAddressAndSize.VarSource.CustomSize(True)
        End If
        Return (nbyte)
    End Function

    ''' <summary>
    ''' Holds a field's text together with the ScaleConverter used for it; both start as empty
    ''' values, not Nothing.
    ''' </summary>
    Public Class TimeLeftType

        Public Property FieldContent As String = ""
        Public Property Scaling As ScaleConverter = New ScaleConverter()

    End Class

    ''' <summary>
    ''' Locked wrapper around ReadSWNameStringNoLock. An empty name returns False without taking the
    ''' lock.
    ''' </summary>
    Public Function SCO_ReadSWNAmeString(on_line_mode As Boolean, DeviceName As String, address As ULong, nByte As Integer, ByRef Nome As String) As Boolean

        If (DeviceName = "") Then
            Return (False)
        End If

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True


        Return ReturnWrapperForLockedStep(ReadSWNameStringNoLock(DeviceName, address, nByte, Nome))

    End Function

    ''' <summary>
    ''' Reads nByte bytes at address with one block read and decodes them as ASCII into Nome. Nome
    ''' is "" on every failure. This is the firmware-id read used by LeggiIndirizzoInizioTabStatica,
    ''' inside that caller's lock.
    ''' </summary>
    Private Function ReadSWNameStringNoLock(DeviceName As String, address As ULong, nByte As Integer, ByRef Nome As String) As Boolean
        Nome = ""
        If nByte = 0 Or address < 0 Then
            Return (False)
        End If

        Dim myvar(0 To nByte) As Byte
        Dim RB As Byte
        Dim BS As Byte
        Dim esito As Byte

        Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)
        DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
        ' LineState_Application is not refreshed here, so the check uses the value left by the
        ' last call that set it.
        If (DevIDVAR(DeviceName).LineState_Application = False) Or (DevIDVAR(DeviceName).BitRateState_Application = False) Then
            Return (False)
        End If

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_letturaBloccoMemoriaECU", New Object() {DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(address), nByte, False, myvar(1)})
        End If
        ' The block read uses bloccoStandard False and puts the data in myvar(1..nByte).
        esito = ecbObj_letturaBloccoMemoriaECU(CByte(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI), CUInt(address), nByte, False, myvar(1))
        If Me.log_is_enabled Then
            Dim DumpString As String = ""
            For bb = 1 To UBound(myvar)
                DumpString = DumpString & " " & Hex(myvar(bb)).PadLeft(2, "0"c)
            Next
            Me.ServerCallResult("ecbObj_letturaBloccoMemoriaECU", New Object() {"R" & CStr(esito).Trim, DumpString})
        End If
        If (esito = 0) Then Return (False)
        Dim myascii As New System.Text.ASCIIEncoding
        ' ASCIIEncoding turns bytes above 0x7F into '?'; zero bytes stay in the string as NUL
        ' characters.
        Nome = myascii.GetString(myvar, 1, nByte)
        Return (True)

    End Function

    ''' <summary>
    ''' Reads Nbyte bytes into OneBasedReturnBuffer(1..Nbyte) as whole frames of
    ''' FrameSizeCalculation's size, then one tail read. Each read goes through
    ''' SCO_ReadCAN_versioni, which takes the lock on its own. Any failed read returns False, with
    ''' the buffer partly filled. An empty name and Nbyte 0 return False at once.
    ''' </summary>
    Public Function SCO_ReadNBytesCAN(on_line_mode As Boolean, DeviceName As String, StartAddress As ULong, Nbyte As Integer, ByRef OneBasedReturnBuffer() As Byte) As Boolean

        Dim IndiceScrittura As Short = 0
        Dim lecture As Boolean

        If DeviceName = "" Then
            Return (False)
        End If
        If StartAddress = -1 Then
            Return (False)
        End If
        If Nbyte = 0 Then
            Return (False)
        End If

        ReDim OneBasedReturnBuffer(0 To Nbyte)

        ' Calculation of frame size
        Dim FrameSize As Integer = FrameSizeCalculation(CShort(Nbyte))

        ' Example: Nbyte 13 gives one 8-byte frame and a 5-byte tail read. Nbyte 7 gives one
        ' 4-byte frame and a 3-byte tail read.
        Dim tottabelledalleggere As Short = CShort(Nbyte \ FrameSize)
        Dim tottoilresto As Short = CShort(Nbyte - tottabelledalleggere * FrameSize)
        ' in ogni caso avverrà una lettura
        If (tottabelledalleggere = 0) Then
            tottabelledalleggere = 1
            tottoilresto = 0
        End If

        ' Passed ByRef to each read, which resizes it to that read's size.
        Dim twobytesstring(0 To FrameSize) As Byte

        Dim pqy As Short
        For pqy = 0 To tottabelledalleggere - 1
            ' Reading data
            If (SCO_ReadCAN_versioni(on_line_mode, DeviceName, StartAddress, FrameSize, twobytesstring, lecture) <= 0) Then ' ERROR
                Return (False)
            End If

            ' Combining buffer
            Dim i As Integer
            For i = 1 To FrameSize
                IndiceScrittura = CShort(IndiceScrittura + 1)
                OneBasedReturnBuffer(IndiceScrittura) = twobytesstring(i)
            Next i

            ' Changing assolute address
            StartAddress = StartAddress + FrameSize
        Next pqy

        If tottoilresto > 0 Then
            If (SCO_ReadCAN_versioni(on_line_mode, DeviceName, StartAddress, tottoilresto, twobytesstring, lecture) <= 0) Then
                Return (False)
            End If
            ' Combining tail
            Dim i As Integer
            For i = 1 To tottoilresto
                IndiceScrittura = CShort(IndiceScrittura + 1)
                OneBasedReturnBuffer(IndiceScrittura) = twobytesstring(i)
            Next i
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Keeps a read to a size of 1, 2, 4 or 8 bytes where possible: 3 gives 2, 5..7 give 4, above 8
    ''' gives 8, and any other value is returned unchanged.
    ''' </summary>
    Public Function FrameSizeCalculation(Nbyte As Short) As Integer

        Dim FrameSize As Integer
        If (Nbyte > 8) Then
            FrameSize = 8
        Else
            Select Case Nbyte
                Case 3
                    FrameSize = 2
                Case 5, 6, 7
                    FrameSize = 4
                Case Else
                    FrameSize = Nbyte
            End Select
        End If
        Return (FrameSize)
    End Function

    ''' <summary>
    ''' Has the control's address object recompute its address and size through this instance, for
    ''' the control's base measurement from DbMisBasePuro_get.
    ''' </summary>
    Public Sub SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(on_line_mode As Boolean, ByRef contro As CtrlWinClass)
        contro.VarAddressAndSize.RicalcolaIndirizzoASize(Me, contro.DbMisBasePuro_get(), on_line_mode)
    End Sub

    ''' <summary>
    ''' Locked wrapper that returns the device's static-table start address, re-reading it when
    ''' forced or when the cache is not OK.
    ''' </summary>
    Public Function SCO_get_indirizzo_inizio_tab_statica(on_line_mode As Boolean, DeviceName As String, ForcedRead As Boolean, Optional DoRead32ByteID As Boolean = True) As AddressS

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        Return ReturnWrapperForLockedStep(GetIndirizzoInizioTabStaticaNoLock(on_line_mode, DeviceName, ForcedRead, DoRead32ByteID))

    End Function
    ''' <summary>
    ''' The start address is cached in DevIDVAR(DeviceName).StaticTableStartAddress. Online, it is
    ''' re-read when not OK or when ForcedRead is set, and a failed read clears it. Offline always
    ''' clears the cache, so later online calls read again. An empty name gets a fresh initialized
    ''' address.
    ''' </summary>
    Private Function GetIndirizzoInizioTabStaticaNoLock(on_line_mode As Boolean, DeviceName As String, ForcedRead As Boolean, Optional DoRead32ByteID As Boolean = True) As AddressS
        Dim IndstarttabstatT As New AddressS

        If (DeviceName = "") Then
            IndstarttabstatT.Initialize()
            Return (IndstarttabstatT)
        End If

        If on_line_mode Then
            If Not (DevIDVAR(DeviceName).StaticTableStartAddress.IsOK) Or (ForcedRead) Then
                If (LeggiIndirizzoInizioTabStatica(on_line_mode, DeviceName, False, IndstarttabstatT, DoRead32ByteID) = 1) Then
                    DevIDVAR(DeviceName).StaticTableStartAddress = IndstarttabstatT
                Else
                    DevIDVAR(DeviceName).StaticTableStartAddress.Initialize()
                    ' After a failed read, if the server does not grant this client's turn, it
                    ' waits 50 ms before returning.
                    If Not (SCO_ServerIsAccessible()) Then
                        'attendo il piccolo delay occorrente allo sblocco del server.
                        Thread.Sleep(50)
                    End If
                End If
            End If
        Else
            DevIDVAR(DeviceName).StaticTableStartAddress.Initialize()
        End If

        Return (DevIDVAR(DeviceName).StaticTableStartAddress)

    End Function

    ''' <summary>
    ''' Opens the connection and reports success only when this client is both connected and
    ''' registered with an id above 0. Any exception gives False.
    ''' </summary>
    Public Function SCO_InitComunicazione(ClientNameModifier As String) As Boolean
        SCO_InitComunicazione = False

        Try
            ' Avvia comunicazione
            Call SCO_ApriServerComunicazione(ClientNameModifier)

            If ((lotmobjisclientconnectedtoserver = True) AndAlso (lotmobjclientid > 0)) Then
                SCO_InitComunicazione = True
            End If

        Catch ex As Exception
            SCO_InitComunicazione = False
        End Try

    End Function

    ''' <summary>
    ''' Creates the virtual parallel-interface device once and sets its fixed ids, bit rates, CAN
    ''' lines and IDEFI ids on every call, overwriting any changes. AddressMapLocation 0 makes its
    ''' references table indexes.
    ''' </summary>
    Public Sub InizializzaVariabiliComunicazioneParallela()
        ' questi dati devono essere definiti arbitrariamente all'interno del programma
        If Not (DevIDVAR.ContainsKey(VirtualDeviceName_InterfacciaParallela)) Then
            Dim DSoggVirtuale As New DeviceMapClass
            DevIDVAR.Add(VirtualDeviceName_InterfacciaParallela, DSoggVirtuale)
        End If
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Application = 1952
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AnswerBaseCANId_Application = 1952
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Kernel = 1952
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AnswerBaseCANId_Kernel = 1952
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).BitRate_Application = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).BitRate_Kernel = 1000

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).Applied_BitRate_Application = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).Applied_BitRate_Kernel = 1000

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).LineString_Application = "CAN"
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).LineString_Kernel = "CAN"

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Kernel_IDEFI = IDInterfacciaParallela
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Application_IDEFI = IDInterfacciaParallela

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AddressMapLocation = 0
    End Sub

    ''' <summary>
    ''' libera il client e chiude la connessione con il server
    ''' </summary>
    Public Function LiberaClientEChiudiServer() As Boolean

        ' Closes only for a registered client. The id is cleared before the close, so a second
        ' call returns False. The result is that of SCO_ChiudiServerComunicazione.
        If (lotmobjclientid >= 1) Then
            lotmobjclientid = 0
            LiberaClientEChiudiServer = SCO_ChiudiServerComunicazione()
            Exit Function
        End If

        Return (False)

    End Function

    ''' <summary>
    ''' Starts the local server program only when OldEcbClientDll() is True and the server address
    ''' is the loopback one. Otherwise it returns True without doing anything. The executable path
    ''' and window name come from the registry. If no window of that name exists, the file is run,
    ''' then the window is polled for up to 5000 ms.
    ''' </summary>
    Public Function LanciaServer() As Boolean

        Dim ClasseCOM As String = GetEcuComServerRegistryValue("Class")
        Dim ModServerWinName As String = GetEcuComServerRegistryValue("WinName")
        Dim ModServerFileName As String = GetEcuComServerRegistryValue("FileName")


        If OldEcbClientDll() = True And oIp = "127.0.0.1" Then
            ' if connecting to a remote ip no way local executable can be open.

            If (ProcessDefinedByWindowNameExists(ModServerWinName) = False) Then
                If System.IO.File.Exists(ModServerFileName) Then
                    Call ExecProcess(ModServerFileName, "", False)
                    Call msPause(1000)
                Else
                    SendDebugMessage(0, "Can't find server executable file name")
                    Return False
                End If
            End If
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Do
                If (ProcessDefinedByWindowNameExists(ModServerWinName) = True) Then
                    SendDebugMessage(0, ModServerWinName & " up and running")
                    Return True
                End If
            Loop While My.Computer.Clock.TickCount - oldtimerstart < 5000

            SendDebugMessage(0, "Could not find server window")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sets the application side for one device and ANDs its bit-rate and line results into the
    ''' caller's accumulators. A caller that starts both at True and calls this per device learns
    ''' whether all of them succeeded. The device's stored states are also refreshed.
    ''' </summary>
    Public Sub SetLineAndBitRatePerLetturaFinestra(DeviceName As String, ByRef risultato_linea_globale As Boolean, ByRef risultato_bitrate_globale As Boolean)

        Dim RB As Byte
        Dim BS As Byte

        If (flg_in_use) Then

            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long

            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop

        End If

        flg_in_use = True

        Call MYsetCANInterfaceParametersApplication(DeviceName, RB, BS)

        DevIDVAR(DeviceName).BitRateState_Application = (RB <> 0)
        risultato_bitrate_globale = risultato_bitrate_globale And DevIDVAR(DeviceName).BitRateState_Application


        DevIDVAR(DeviceName).LineState_Application = (BS <> 0)
        risultato_linea_globale = risultato_linea_globale And DevIDVAR(DeviceName).LineState_Application

        flg_in_use = False

    End Sub

    ''' <summary>
    ''' Passes both arrays from element 1, so they are one-based with the counts given.
    ''' dimVetMyDevMemAddrLocat is ByRef and may be changed by the DLL. Returns the DLL's result
    ''' byte.
    ''' </summary>
    Public Function LetturaDatiConsistentiFinestreAttiveWithMaskCan(ByRef ID11BIT_myDevMemVARLocat() As ID11BIT_SHARED_DeviceVarLocation, ByRef dimVetMyDevMemAddrLocat As Integer, ByRef ID11BIT_myDevShortInfo() As ID11BIT_SHARED_DeviceShortInfoExtended, dimVetMyDevShortInfo As Integer) As Byte

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan", New Object() {ID11BIT_myDevMemVARLocat(1), dimVetMyDevMemAddrLocat, ID11BIT_myDevShortInfo(1), dimVetMyDevShortInfo})
        End If
        Dim risaf As Byte = ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan(ID11BIT_myDevMemVARLocat(1), dimVetMyDevMemAddrLocat, ID11BIT_myDevShortInfo(1), dimVetMyDevShortInfo)
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan", New Object() {"R" & CStr(risaf).Trim})
        End If

        Return ReturnWrapperForLockedStep(risaf)

    End Function


    ''' <summary>
    ''' Asks the device to activate a map by writing to the variable named in
    ''' ContenutoCampoPerAperturaMappa, then polls that variable for up to 4000 ms. Example:
    ''' IndiceMappa 2 writes 2008 and waits for 1901. Returns False only on that timeout. An empty
    ''' input or an unresolvable name returns True without writing.
    ''' </summary>
    Public Function ApriMappa(DeviceName As String, ContenutoCampoPerAperturaMappa As String, IndiceMappa As Integer, on_line_mode As Boolean) As Boolean

        Dim r_esito As Boolean = True

        If (DeviceName = "") Then Return (r_esito)
        If (ContenutoCampoPerAperturaMappa = "") Then Return (r_esito)

        Dim ElfName As String = ""
        Dim IndirizzoS_Letto As ULong
        If Not (DorroLio.ZenbeDor.GetOfflineAddressFromContent(DevIDVAR(DeviceName).ElfOriented, ContenutoCampoPerAperturaMappa, ElfName, IndirizzoS_Letto)) Then Return (r_esito)

        If Not (StoElfNameValidoTollerante(ElfName)) Then Return (r_esito)

        Dim ValoreLetto As ULong

        ValoreLetto = 1900
        ValoreLetto = ValoreLetto + 107 + (IndiceMappa - 1)
        SCO_WriteCAN_St_Versioni(on_line_mode, DeviceName, ElfName, ValoreLetto)

        ' attendo che la mappa richiesta risulti attiva
        Dim oldtimerstart As Long = My.Computer.Clock.TickCount
        Do
            If ((My.Computer.Clock.TickCount - oldtimerstart) > 4000) Then
                r_esito = False
                Exit Do
            End If
            ' A failed read leaves ValoreLetto unchanged, so while reads fail the loop runs until
            ' the time limit.
            SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, ElfName, ValoreLetto)
        Loop While (ValoreLetto <> 1900 + (IndiceMappa - 1))

        Return r_esito

    End Function

    ''' <summary>
    ''' Updates server timing for writing commands to the flash memory
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SCO_Tempo_Scrittura_Flash_uSec(ByRef pausaInterPacchettoCAN As Integer)

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_setSpacingTransmissionTime", New Object() {pausaInterPacchettoCAN})
        End If
        ' Sent without taking flg_in_use; the result is only logged.
        Dim risaf As Byte = ecbObj_setSpacingTransmissionTime(pausaInterPacchettoCAN)
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_setSpacingTransmissionTime", New Object() {"R" & CStr(risaf).Trim})
        End If

    End Sub

    Public Sub SCO_ResetBufferInterface()

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_clearBufferInterface", New Object() {})
        End If
        ' Sent without taking flg_in_use; the result is only logged.
        Dim risaf As Byte = ecbObj_clearBufferInterface()
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_clearBufferInterface", New Object() {"R" & CStr(risaf).Trim})
        End If

    End Sub

    ''' <summary>
    ''' Reads the reference text from column AddressField of Riga and resolves it. A missing column
    ''' gives Nbytes 0 and an initialized address. A DBNull value makes CStr throw.
    ''' </summary>
    Public Function IndirizzoSToAssoluto(on_line_mode As Boolean, DeviceName As String, NomeTabellaDb As String, NomeDescrittore As String, Riga As DataRow, AddressField As String, ByRef Nbytes As Integer) As AddressS
        Dim myaddress As New AddressS


        If Riga.Table.Columns.Contains(AddressField) Then
            Dim Riferimento As String = CStr(Riga.Item(AddressField))
            myaddress = IndirizzoSToAssolutoDaContenuto(on_line_mode, DeviceName, NomeTabellaDb, NomeDescrittore, Riferimento, Nbytes)
        Else
            Nbytes = 0
            myaddress.Initialize()
        End If

        Return (myaddress)

    End Function

    ''' <summary>
    ''' Resolves a map-field content to an absolute address. Content without a reference gives the
    ''' absolute address from the content. A non-numeric reference is looked up in the device map. A
    ''' numeric one is resolved through the static table (taking the lock), with IsOK set from that
    ''' result. An invalid reference ("" or "-1") returns the initialized address. Nbytes is set
    ''' only by the lookups.
    ''' </summary>
    Public Function IndirizzoSToAssolutoDaContenuto(on_line_mode As Boolean, DeviceName As String, NomeTabellaDb As String, NomeDescrittore As String, Contenuto As String, ByRef Nbytes As Integer) As AddressS

        Dim Riferimento As String = ""
        Dim indirizzoassoluto As ULong = 0
        Dim indirizzoelf As Integer = 0

        Dim outaddress As New AddressS
        outaddress.Initialize()

        Call DorroLio.ZenbeDor.GetOfflineAddressFromContent(DevIDVAR(DeviceName).ElfOriented, Contenuto, Riferimento, indirizzoassoluto)
        If (Riferimento = "") Then
            'indirizzo assoluto da file mappa
            outaddress.SetAddress(indirizzoassoluto)
            Return (outaddress)
        End If

        'Verifico se ho a che fare con un riferimento ELF da dump
        If StoElfNameValidoTollerante(Riferimento) Then
            If Not (IsNumeric(Riferimento)) Then
                ' Trasformo variabile simbolica in indirizzi
                Dim relative_address As Integer = -1
                DevIDVAR(DeviceName).GetVariableMapAT(Riferimento, NomeTabellaDb, NomeDescrittore, relative_address, indirizzoassoluto, Nbytes, indirizzoelf)

                ' A variable found with no size leaves the address initialized.
                If relative_address >= 0 And indirizzoassoluto >= 0 And Nbytes > 0 Then
                    outaddress.SetAddress(indirizzoassoluto)
                ElseIf relative_address >= 0 And indirizzoassoluto >= 0 And Nbytes <= 0 Then
                    ' Incoerenza: la variabile è presente ma senza dimensione
                End If
            Else
                'ho una variabile numerica
                indirizzoelf = CInt(Val(Riferimento))
                If indirizzoelf >= 0 Then
                    Dim valore_letturadue As Boolean = SCO_get_indirizzo_reale_da_Riferimento(on_line_mode, DeviceName, Trim(CStr(indirizzoelf)), outaddress, Nbytes)
                    outaddress.SetOK(valore_letturadue)
                End If
            End If
        End If

        Return (outaddress)

    End Function

    ''' <summary>
    ''' Start address from column StartAddressField. Text with v(...) or e(...) content is treated
    ''' as a value and resolved by ValoreSToAssoluto, with IsOK set from its result. Any other text
    ''' is treated as an address reference. A missing column gives an initialized address with IsOK
    ''' False.
    ''' </summary>
    Public Function Get_XA_AMMStartAddress(on_line_mode As Boolean, DeviceName As String, Riga As DataRow, StartAddressField As String) As AddressS
        Dim r_address As New AddressS
        Dim risultatoS As String = ""

        If Riga.Table.Columns.Contains(StartAddressField) Then
            risultatoS = CStr(Riga.Item(StartAddressField))

            ' estraggo il contenuto della stringa contenuta dentro v()
            Dim bc As String = ""
            Dim d As Integer
            Dim f As Integer
            EstrapolaStringaFraDelimitatori(1, risultatoS, "v(", ")", bc, d, f, True)

            If (bc <> "") Or (d = 3) Or (f = Len(risultatoS) - 1) Then
                Dim myndd As ULong = 0
                r_address.SetOK(ValoreSToAssoluto(on_line_mode, DeviceName, Riga, StartAddressField, myndd))
                r_address.SetAddress(myndd)
                Return (r_address)
            End If

            bc = ""
            EstrapolaStringaFraDelimitatori(1, risultatoS, "e(", ")", bc, d, f, True)
            If (bc <> "") Or (d = 3) Or (f = Len(risultatoS) - 1) Then
                Dim myndd As ULong = 0
                r_address.SetOK(ValoreSToAssoluto(on_line_mode, DeviceName, Riga, StartAddressField, myndd))
                r_address.SetAddress(myndd)
                Return (r_address)
            End If

            Dim Nbyteletti As Integer
            r_address = IndirizzoSToAssoluto(on_line_mode, DeviceName, "", "", Riga, StartAddressField, Nbyteletti)

        Else
            r_address.Initialize()
            r_address.SetOK(False)
        End If

        Return (r_address)

    End Function

    ''' <summary>
    ''' Resolves a column's value expression. e(...) content gives an offline value straight from
    ''' the text. v(...) content names a static-table variable whose value is read from the device
    ''' (taking the lock). Anything else, or a failed step, returns False.
    ''' </summary>
    Public Function ValoreSToAssoluto(on_line_mode As Boolean, DeviceName As String, Riga As DataRow, AddressValueField As String, ByRef valoreTrovato As ULong) As Boolean


        Dim Riferimento As String
        Dim delim1 As Integer
        Dim delim2 As Integer
        Dim bc As String
        If Riga.Table.Columns.Contains(AddressValueField) Then
            Riferimento = CStr(Riga.Item(AddressValueField))
            ' estraggo il contenuto della stringa contenuta dentro e(
            bc = ""
            EstrapolaStringaFraDelimitatori(1, Riferimento, "e(", ")", bc, delim1, delim2, True)
            If bc <> "" Then
                Dim offlinerif As String = ""
                Return (ReturnWrapperForLockedStep(DorroLio.ZenbeDor.GetOfflineAddressFromContent(DevIDVAR(DeviceName).ElfOriented, bc, offlinerif, valoreTrovato)))
            Else
                bc = ""
                EstrapolaStringaFraDelimitatori(1, Riferimento, "v(", ")", bc, delim1, delim2, True)
            End If
            If bc <> "" Then
                Dim elfname As String = ""
                Dim indirizzo_sorgente As ULong
                Dim valoreTrovato_asis As ULong
                If DorroLio.ZenbeDor.GetOfflineAddressFromContent(DevIDVAR(DeviceName).ElfOriented, bc, elfname, indirizzo_sorgente) Then
                    If StoElfNameValidoTollerante(elfname) Then
                        If (SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, elfname, valoreTrovato_asis)) Then
                            valoreTrovato = valoreTrovato_asis
                            Return (True)
                        Else
                            Return (False)
                        End If

                    Else
                        Return (False)
                    End If
                End If
            End If

        End If
        Return (False)
    End Function

    ''' <summary>
    ''' Table length for a row. An e(...) length field is a constant. A v(...) field names a
    ''' static-table variable read from the device. Without a length field, the length is Stop -
    ''' (Start + 1); example: start 0x100 and stop 0x110 give 15. Returns True only for a length
    ''' above 0.
    ''' </summary>
    Public Function GetLunghezzaTabella(on_line_mode As Boolean, riga As DataRow, DeviceName As String, StartAddressField As String, ByVal StopAddressField As String, ByVal LengthAddressValueField As String, ByRef LunghezzaTrovata As Integer) As Boolean

        Dim Delimitatore1 As Integer
        Dim Delimitatore2 As Integer
        Dim Label_ABSRead As Long
        Dim Label_offset As Long
        Dim NOT_SO_STRING_VALUE As ULong


        ' In caso di lunghezza determinata da una variabile questa funzione cercherà di valorizzare il campo della lunghezza.
        LunghezzaTrovata = 0

        If riga.Table.Columns.Contains(LengthAddressValueField) Then
            ' estraggo il contenuto della stringa contenuta dentro e(
            Dim RiferimentoCampoLunghezza As String = CStr(riga.Item(LengthAddressValueField))
            Dim bc As String = ""
            EstrapolaStringaFraDelimitatori(1, RiferimentoCampoLunghezza, "e(", ")", bc, Delimitatore1, Delimitatore2, True)
            If bc <> "" Then
                Dim NOT_SO_BUFFER_OFF As String = ""
                GetOfflineValueFromContent(bc, NOT_SO_BUFFER_OFF, Label_ABSRead)
                LunghezzaTrovata = CInt(Label_ABSRead)
                Return LunghezzaTrovata > 0

            End If
            ' estraggo il contenuto della stringa contenuta dentro v(
            bc = ""
            EstrapolaStringaFraDelimitatori(1, RiferimentoCampoLunghezza, "v(", ")", bc, Delimitatore1, Delimitatore2, True)
            If bc <> "" Then
                Dim NOT_SO_BUFFER_ADDRESS As String = ""
                GetOfflineValueFromContent(bc, NOT_SO_BUFFER_ADDRESS, Label_offset)
                LunghezzaTrovata = CInt(Label_offset)
                ' Qui in ogni caso campo lunghezza è definito con la notazione v()
                If StoElfNameValidoTollerante(NOT_SO_BUFFER_ADDRESS) Then
                    ' il campo lunghezza si riferisce ad una variabile della tabella statica
                    If (SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, NOT_SO_BUFFER_ADDRESS, NOT_SO_STRING_VALUE)) Then
                        Try
                            ' A value above Int32.MaxValue makes CInt throw; it is caught and
                            ' gives length 0.
                            LunghezzaTrovata = CInt(NOT_SO_STRING_VALUE)
                        Catch
                            LunghezzaTrovata = 0
                        End Try
                        Return LunghezzaTrovata > 0
                    Else
                        Return False
                    End If
                Else
                    'non è un elfname valido
                    Return False
                End If
            End If

        End If

        ' se non c'è un campo lunghezza si ricalcola da indirizzo di inizio e di fine
        If LunghezzaTrovata = 0 And riga.Table.Columns.Contains(StartAddressField) And riga.Table.Columns.Contains(StopAddressField) Then
            Dim StartIndirizzoReale As AddressS = Get_XA_AMMStartAddress(on_line_mode, DeviceName, riga, StartAddressField)

            If Not (StartIndirizzoReale.IsOK) Then
                Return False
            End If

            Dim StopIndirizzoReale As AddressS = Get_XA_AMMStartAddress(on_line_mode, DeviceName, riga, StopAddressField)

            If Not (StopIndirizzoReale.IsOK) Then
                Return False
            End If

            LunghezzaTrovata = CInt(StopIndirizzoReale.ReadOnlyAddressValue - (StartIndirizzoReale.ReadOnlyAddressValue + 1))
        End If

        Return LunghezzaTrovata > 0

    End Function

    ''' <summary>
    ''' Any reference except "" and "-1" counts, numbers included; "0" is valid.
    ''' </summary>
    Public Function StoElfNameValidoTollerante(Riferimento As String) As Boolean

        If (Riferimento = "-1") Then
            Return (False)
        End If

        Return (Riferimento <> "")

    End Function

    ''' <summary>
    ''' Stricter check that depends on the device kind. For an ELF device the reference must be
    ''' non-numeric and not empty ("-1" fails as numeric). For other devices it must be numeric with
    ''' Val above -1, so "5" passes and "abc" fails.
    ''' </summary>
    Public Function StoElfNameValidoRigido(DeviceName As String, Riferimento As String) As Boolean

        If DeviceName = "" Then
            Return False
        End If

        If (DevIDVAR(DeviceName).ElfOriented) Then
            If Riferimento = "-1" Then
                Return (False)
            End If
            If (IsNumeric(Riferimento)) Then
                Return (False)
            End If
        Else
            If (IsNumeric(Riferimento)) Then
                Return (Val(Riferimento) > -1)
            End If

            Return (False)
        End If

        Return (Riferimento <> "")

    End Function

    ''' <summary>
    ''' First row of table "TabCan", or "" when the column is absent. A missing table or an empty
    ''' one throws.
    ''' </summary>
    Public Function ContenutoCampoCsiFromOpenedDatabase(ByRef db As DataSet) As String
        If (db.Tables("TabCan").Columns.Contains("XA_MapDcp")) Then
            Return (CStr(db.Tables("TabCan").Rows(0).Item("XA_MapDcp")))
        Else
            Return ("")
        End If
    End Function

    ''' <summary>
    ''' As above, converted with Val and CByte: non-numeric text gives 0, and a value above 255
    ''' throws OverflowException.
    ''' </summary>
    Public Function ProtocolVersionFromOpenedDatabase(ByRef db As DataSet) As Byte
        If (db.Tables("TabCan").Columns.Contains("ProtocolVersion")) Then
            Return (CByte(Val(db.Tables("TabCan").Rows(0).Item("ProtocolVersion"))))
        Else
            Return (0)
        End If
    End Function

    Public Function ContenutoCampoGetPassSt(db As DataSet) As String
        If (db.Tables("TabCan").Columns.Contains("XA_MapSwitch")) Then
            Return (CStr(db.Tables("TabCan").Rows(0).Item("XA_MapSwitch")))
        Else
            Return ("")
        End If
    End Function

    ''' <summary>
    ''' Reads the column text of Riga and resolves it with GetOfflineAddressFromContent;
    ''' File_Address defaults to -1.
    ''' </summary>
    Public Function GetOffLineAddressFromDbAndField(ElfOriented As Boolean, Riga As DataRow, Campo As String, ByRef St_Address As String, ByRef Abs_Address As ULong, Optional ByRef File_Address As Long = -1) As Boolean
        Return (DorroLio.ZenbeDor.GetOfflineAddressFromContent(ElfOriented, CStr(Riga.Item(Campo)), St_Address, Abs_Address, File_Address))
    End Function

    ''' <summary>
    ''' Resolves the flag word's address into IndirizzoAssolutoWwTab1 and checks it. For secondary
    ''' lines (CalibrationType other than 1) and for tab-id rows with ToDeviceVia other than 0, the
    ''' check applies only to non-ELF devices: the table's XA_AMMStartAddress must lie 36 or 64
    ''' bytes after the word. Example: word 0x2000 and start 0x2040 give True. Tab-id rows with
    ''' ToDeviceVia 0 need only a nonzero size. ELF devices in the first two cases give False.
    ''' </summary>
    Public Function GetParolaFlagDaIndirizzoAssolutoInizioTab1(rigaTabellaCorrente As DataRow, DeviceName As String, stringaletturaParola As String, ParolaLatoECUStileE4 As Boolean, ByRef IndirizzoAssolutoWwTab1 As AddressS) As Boolean

        Dim NBytetemp As Integer

        If (CInt(rigaTabellaCorrente.Item("CalibrationType")) <> 1) Then
            'linea secondaria

            If (DevIDVAR(DeviceName).ElfOriented = False) Then
                IndirizzoAssolutoWwTab1 = IndirizzoSToAssolutoDaContenuto(True, DeviceName, "", "", stringaletturaParola, NBytetemp)
                If (NBytetemp = 0) Then Return (False)  ' It should NOT happen

                ' Attraverso rigaCorrente recupero lo start della tabella
                Dim rigamotore() As DataRow = New DataRow() {rigaTabellaCorrente}
                Dim AddressCiClibXa_AmmStartAddress As New AddressS
                AddressCiClibXa_AmmStartAddress.Initialize()
                If rigamotore.Length > 0 Then
                    AddressCiClibXa_AmmStartAddress = Get_XA_AMMStartAddress(True, DeviceName, rigamotore(0), "XA_AMMStartAddress")
                End If

                If AddressCiClibXa_AmmStartAddress.IsOK() Then
                    Dim startdiff3byte As Long = CLng(AddressCiClibXa_AmmStartAddress.ReadOnlyAddressValue) - CLng(IndirizzoAssolutoWwTab1.ReadOnlyAddressValue)
                    If startdiff3byte = 36 Then
                        ' old style
                        Return (True)
                    End If
                    If startdiff3byte = 64 Then
                        Return (True)
                    End If
                End If
            End If

        Else ' tab id


            If CInt(rigaTabellaCorrente.Item("ToDeviceVia")) = 0 Then

                Dim ParolaFlag As Boolean = False

                If ((ParolaFlag And Not ParolaLatoECUStileE4)) Then
                    ' The flag byte pointed by indirizzos.XA_AMMStartAddress is not 00 or ff on the ECU side.
                    Return (False)
                End If

                IndirizzoAssolutoWwTab1 = IndirizzoSToAssolutoDaContenuto(True, DeviceName, "", "", stringaletturaParola, NBytetemp)
                If (NBytetemp = 0) Then
                    ' It should NOT happen
                    Return (False)
                End If

                Return True

            Else

                If (DevIDVAR(DeviceName).ElfOriented = False) Then
                    IndirizzoAssolutoWwTab1 = IndirizzoSToAssolutoDaContenuto(True, DeviceName, "", "", stringaletturaParola, NBytetemp)
                    If (NBytetemp = 0) Then
                        ' It should NOT happen
                        Return (False)
                    End If

                    ' Attraverso rigaCorrente voglio recuperare lo start della tabella calibrazione
                    Dim rigamotore() As DataRow = New DataRow() {rigaTabellaCorrente}
                    Dim AddressCiClibXa_AmmStartAddress As New AddressS
                    AddressCiClibXa_AmmStartAddress.Initialize()
                    If rigamotore.Length > 0 Then
                        AddressCiClibXa_AmmStartAddress = Get_XA_AMMStartAddress(True, DeviceName, rigamotore(0), "XA_AMMStartAddress")
                    End If
                    If AddressCiClibXa_AmmStartAddress.IsOK() Then
                        Dim startdiff3byte As Long = CLng(AddressCiClibXa_AmmStartAddress.ReadOnlyAddressValue) - CLng(IndirizzoAssolutoWwTab1.ReadOnlyAddressValue)
                        If startdiff3byte = 36 Then
                            ' old style
                            Return (True)
                        End If
                        If startdiff3byte = 64 Then
                            Return (True)
                        End If
                    End If
                End If

            End If

        End If

        Return (False)

    End Function

    ''' <summary>
    ''' Same conversion as ReadDataCANNoLock for an already filled one-based buffer:
    ''' Buffer(1..NByte) in the given byte order. OkValue is False, with 0, for NByte of 0 or less
    ''' and for sizes other than 1, 2, 4 and 8. Buffer must hold at least NByte+1 elements.
    ''' </summary>
    Public Function GeneralReadDataFromBuffer(Buffer() As Byte, NByte As Integer, LSBMSB As Boolean, ByRef OkValue As Boolean) As ULong

        Dim ValoreDaRitornare As ULong
        OkValue = True


        If (NByte > 0) Then
            Dim myvar(0 To NByte - 1) As Byte
            Array.Copy(Buffer, 1, myvar, 0, NByte)
            If Not (LSBMSB) Then
                Array.Reverse(myvar)
            End If

            Select Case NByte
                Case 1
                    ValoreDaRitornare = myvar(0)
                Case 2
                    ValoreDaRitornare = BitConverter.ToUInt16(myvar, 0)
                Case 4
                    ValoreDaRitornare = BitConverter.ToUInt32(myvar, 0)
                Case 8
                    ValoreDaRitornare = BitConverter.ToUInt64(myvar, 0)
                Case Else
                    ValoreDaRitornare = 0
                    OkValue = False
            End Select
        Else
            OkValue = False
        End If

        Return (ValoreDaRitornare)

    End Function


#Region "stile SO_"
    ''' <summary>
    ''' Fills the outputs only when the client is connected and the DLL call succeeds; otherwise
    ''' they keep the caller's values. CodiceInterfacciaCan receives the DLL's second out parameter,
    ''' declared numSeriale_OUT.
    ''' </summary>
    Public Sub SCO_Server_CheckCodiceInterfacciaCan(ByRef CodiceInterfacciaCan As Integer, Optional ByRef FWVersion As Integer = 0, Optional ByRef CustomCode As Integer = 0)

        Dim locfwversion As Integer
        Dim loccustomcode As Integer
        Dim locInterfCode As Integer
        Dim risident As Byte

        If Not (lotmobjisclientconnectedtoserver) Then Exit Sub

        If (flg_in_use) Then
            Dim oldtimerstart As Long = My.Computer.Clock.TickCount
            Dim intpolooptime As Long
            Do While (flg_in_use = True)
                intpolooptime = My.Computer.Clock.TickCount - oldtimerstart
                If (intpolooptime > 10000) Then
                    Exit Do
                End If
            Loop
        End If
        flg_in_use = True

        If Me.log_is_enabled Then
            Me.LOGFunctionCall("ecbObj_identificazioneInterfaccia", New Object() {locfwversion, locInterfCode, loccustomcode})
        End If
        risident = ecbObj_identificazioneInterfaccia(locfwversion, locInterfCode, loccustomcode)
        If Me.log_is_enabled Then
            Me.ServerCallResult("ecbObj_identificazioneInterfaccia", New Object() {"R" & CStr(risident).Trim})
        End If
        If (risident) Then
            CodiceInterfacciaCan = locInterfCode
            FWVersion = locfwversion
            CustomCode = loccustomcode
        End If

        flg_in_use = False
    End Sub

    ''' <summary>
    ''' rilascia il lock e restituisce il valore ricevuto
    ''' </summary>
    ''' <param name="returnedValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReturnWrapperForLockedStep(returnedValue As Object) As Object
        ' The argument is evaluated before this call, so the locked work passed in has finished
        ' when the flag clears. Callers rely on implicit conversion of the Object result to their
        ' own return type.
        flg_in_use = False
        Return (returnedValue)
    End Function

    ''' <summary>
    ''' Runs AnalisiProblemiDiComunicazione and shows one message box listing a localized line for
    ''' each failed check, looked up for language key "L" plus the number (2 gives "L2"). With
    ''' IgnoraProblemaDiMancataComunicazione, no box is shown only when interface, connection,
    ''' server turn and firmware checks all passed; line, bit-rate and start-address failures are
    ''' still shown. When nothing failed and there is no extra text, the UnknownError line is shown.
    ''' </summary>
    Public Sub MessaggioProblemaComunicazione(DeviceName As String, CommonMenu As DataSet, Selected_Language As Integer, MessaggioAggiuntivo As String, Optional IgnoraProblemaDiMancataComunicazione As Boolean = False)

        Dim InterfaceIsPresent As Boolean = True
        Dim ClientIsConnectedToServer As Boolean = True
        Dim DialogueWithServerIsAllowed As Boolean = True
        Dim LineStatus As Boolean = True
        Dim BitRateStatus As Boolean = True
        Dim StaticTableStartAddressStatus As Boolean = True
        Dim ELFStatus As Boolean = True
        Dim ELFError As String = ""
        Dim comm_message As String
        Dim hwmessage As String

        AnalisiProblemiDiComunicazione(DeviceName, InterfaceIsPresent, ClientIsConnectedToServer, DialogueWithServerIsAllowed, LineStatus, BitRateStatus, StaticTableStartAddressStatus, ELFStatus, ELFError)

        If IgnoraProblemaDiMancataComunicazione Then
            If InterfaceIsPresent And ClientIsConnectedToServer And DialogueWithServerIsAllowed And ELFStatus And ELFError = "" Then
                Exit Sub
            End If
        End If

        comm_message = ""
        hwmessage = "L" & Trim(Str(Selected_Language))

        Dim title As String = GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "Title", "")

        If Not (InterfaceIsPresent) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "InterfaceIsPresent", "")


        If Not (ClientIsConnectedToServer) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "ClientIsConnectedToServer", "")
        If Not (DialogueWithServerIsAllowed) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "DialogueWithServerIsAllowed", "")
        If Not (LineStatus) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "LineStatus", "")
        If Not (BitRateStatus) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "BitRateStatus", "")
        If Not (StaticTableStartAddressStatus) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "StaticTableStartAddressStatus", "")
        If Not (ELFStatus) Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "ELFStatus", "")
        If (ELFError <> "") Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "ELFError", "", New String() {ELFError})

        If MessaggioAggiuntivo <> "" Then
            comm_message = comm_message & vbCrLf & MessaggioAggiuntivo
        End If

        If comm_message = "" Then comm_message = comm_message & vbCrLf & GetMenuItem(CommonMenu, "CommunicationErrorMessages", hwmessage, "UnknownError", "")

        Call MsgBox(comm_message, MsgBoxStyle.Exclamation, title)

    End Sub

    ''' <summary>
    ''' Sets the DLL interface to the device's application-side line, bit rate and answer id, and
    ''' reports nonzero BaudrateChanged and LineSet when they took effect. Which of the three DLL
    ''' calls is used depends on the flags fixed in the constructor. The mask passed is always 0.
    ''' </summary>
    Public Sub MYsetCANInterfaceParametersApplication(DeviceName As String, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)

        Dim baudrateactualvalue As Integer
        Dim BaseCANIdactualvalue As Integer
        Dim sorgentelinea As Byte

        If g_supports_extended_baseId Then

            LineSet = 0
            baudrateactualvalue = DevIDVAR(DeviceName).BitRate_Application
            BaseCANIdactualvalue = DevIDVAR(DeviceName).AnswerBaseCANId_Application
            sorgentelinea = 0


            Select Case DevIDVAR(DeviceName).LineString_Application
                Case "ETHERNET"
                    'qui forziamo linea e baudrate (x semplicita)
                    sorgentelinea = 4
                Case "CAN"
                    sorgentelinea = 0
                Case "K-LINE"
                    sorgentelinea = 1
                    Select Case baudrateactualvalue
                        Case 9600
                            baudrateactualvalue = 125
                        Case 19200
                            baudrateactualvalue = 250
                        Case 38400
                            baudrateactualvalue = 500
                        Case 57600
                            baudrateactualvalue = 1000
                    End Select
                    BaseCANIdactualvalue = DevIDVAR(DeviceName).AnswerBaseCANId_Application * 8
            End Select


            Dim risaf As Byte
            If get_ext_id = True Then

                Dim use_extended_CAN_Id_MS18BITS As Byte = &H0
                If DevIDVAR(DeviceName).App_Extended_CAN_Id_Flag = True Then
                    use_extended_CAN_Id_MS18BITS = &H1
                End If

                Dim setsettX As Boolean = True
                ' TickCount is an Int32 that wraps to negative values, and masking the difference
                ' to 32 bits gives the true elapsed time. Example: pippo2 2147483000 and a wrapped
                ' TickCount of -2147483000 give 1296 ms, so the setting is skipped.
                If ((sorgentelinea = 4) AndAlso (((CLng(Environment.TickCount) - pippo2) And &HFFFFFFFFL) < 2000)) Then setsettX = False

                If setsettX Then
                    If Me.log_is_enabled Then
                        Me.LOGFunctionCall("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {BaseCANIdactualvalue, 0S, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Application})
                    End If
                    risaf = ecbObj_setCommIntefaceSettingsWithExtID(BaseCANIdactualvalue, 0, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Application)
                    If Me.log_is_enabled Then
                        Me.ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" & CStr(risaf).Trim})
                    End If
                    If (risaf = 1) AndAlso (sorgentelinea = 4) Then
                        pippo2 = Environment.TickCount
                    End If
                Else
                    ' During the skip window the earlier ETHERNET setting is taken as still in
                    ' force, so success is reported without a DLL call.
                    risaf = 1
                    LineSet = 1
                    BaudrateChanged = 1
                End If

            Else

                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_setCommIntefaceSettings", New Object() {BaseCANIdactualvalue, 0S, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet})
                End If
                risaf = ecbObj_setCommIntefaceSettings(BaseCANIdactualvalue, 0, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" & CStr(risaf).Trim})
                End If

            End If

            ' A failed DLL call zeroes both outputs, whatever the DLL left in them.
            If (risaf = 0) Then
                BaudrateChanged = 0
                LineSet = 0
            End If

        Else

            ' The old call has no line selection, so the line is always reported as set and its
            ' return value is ignored.
            LineSet = 1
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_setCANInterfaceParametersOLD", New Object() {DevIDVAR(DeviceName).AnswerBaseCANId_Application, 0S, DevIDVAR(DeviceName).BitRate_Application, BaudrateChanged})
            End If
            Dim risaf As Byte = ecbObj_setCANInterfaceParametersOLD(DevIDVAR(DeviceName).AnswerBaseCANId_Application, 0, DevIDVAR(DeviceName).BitRate_Application, BaudrateChanged)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" & CStr(risaf).Trim})
            End If

        End If

        ' An ETHERNET line always reports the bit rate as set, even after a failed call.
        If (DevIDVAR(DeviceName).LineString_Application = "ETHERNET") Then
            ' caso ethernet
            BaudrateChanged = 1
        End If

    End Sub
    ''' <summary>
    ''' Same as the application-side setting but driven entirely by the arguments, with no device
    ''' state touched; MyMask is passed only by the WithExtID call. An AnswerBaseCANId above
    ''' Int32.MaxValue, or above it after the K-LINE multiplication by 8, ends the method early,
    ''' leaving BaudrateChanged as passed.
    ''' </summary>
    Public Sub MYsetCANInterfaceParameters_nodevice(BitRate As Integer, AnswerBaseCANId As UInt32, MyMask As Integer, LineString As String, Extended_CAN_Id_Flag As Boolean, Extended_CAN_Id_MS18BITS As Integer, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)

        Dim baudrateactualvalue As Integer
        Dim BaseCANIdactualvalue As Integer
        Dim sorgentelinea As Byte

        ' routine senza dispositivo: non tocca le variabili di stato

        If g_supports_extended_baseId Then

            LineSet = 0
            baudrateactualvalue = BitRate

            Try
                BaseCANIdactualvalue = CInt(AnswerBaseCANId)
            Catch
                Exit Sub
            End Try
            sorgentelinea = 0


            Select Case LineString
                Case "ETHERNET"
                    'qui forziamo linea e baudrate (x semplicita)
                    sorgentelinea = 4
                Case "CAN"
                    sorgentelinea = 0
                Case "K-LINE"
                    sorgentelinea = 1
                    Select Case baudrateactualvalue
                        Case 9600
                            baudrateactualvalue = 125
                        Case 19200
                            baudrateactualvalue = 250
                        Case 38400
                            baudrateactualvalue = 500
                        Case 57600
                            baudrateactualvalue = 1000
                    End Select
                    Try
                        BaseCANIdactualvalue = CInt(AnswerBaseCANId) * 8
                    Catch
                        Exit Sub
                    End Try
            End Select


            Dim risaf As Byte
            If get_ext_id = True Then

                Dim use_extended_CAN_Id_MS18BITS As Byte = &H0
                If Extended_CAN_Id_Flag = True Then
                    use_extended_CAN_Id_MS18BITS = &H1
                End If

                If Me.log_is_enabled Then
                    ' Logged before the ETHERNET skip test, so a skipped setting still appears in
                    ' the log with result 1.
                    Me.LOGFunctionCall("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {BaseCANIdactualvalue, MyMask, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, Extended_CAN_Id_MS18BITS})
                End If

                Dim setsettX As Boolean = True
                If ((sorgentelinea = 4) AndAlso (((CLng(Environment.TickCount) - pippo2) And &HFFFFFFFFL) < 2000)) Then setsettX = False
                If setsettX Then
                    risaf = ecbObj_setCommIntefaceSettingsWithExtID(BaseCANIdactualvalue, MyMask, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, Extended_CAN_Id_MS18BITS)
                    If (risaf = 1) AndAlso (sorgentelinea = 4) Then
                        pippo2 = Environment.TickCount
                    End If
                Else
                    risaf = 1
                    LineSet = 1
                    BaudrateChanged = 1
                End If

                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" & CStr(risaf).Trim})
                End If

            Else

                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_setCommIntefaceSettings", New Object() {BaseCANIdactualvalue, 0S, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet})
                End If
                risaf = ecbObj_setCommIntefaceSettings(BaseCANIdactualvalue, 0, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" & CStr(risaf).Trim})
                End If

            End If

            If (risaf = 0) Then
                BaudrateChanged = 0
                LineSet = 0
            End If

        Else

            LineSet = 1
            Dim locvalue As Integer
            Try
                locvalue = CInt(AnswerBaseCANId)
            Catch
                Exit Sub
            End Try

            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_setCANInterfaceParametersOLD", New Object() {AnswerBaseCANId, 0S, BitRate, BaudrateChanged})
            End If
            Dim risaf As Byte = ecbObj_setCANInterfaceParametersOLD(locvalue, 0, BitRate, BaudrateChanged)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" & CStr(risaf).Trim})
            End If

        End If


        If (LineString = "ETHERNET") Then
            ' caso ethernet
            BaudrateChanged = 1
        End If

    End Sub

    ''' <summary>
    ''' Kernel-side setting from the device's kernel bit rate, answer id and line, with the upper 18
    ''' id bits supplied by the caller (the ToECU bits for sends, the ToPC bits for reads). Unlike
    ''' the other two setting methods it has no ETHERNET skip window.
    ''' </summary>
    Public Sub MYsetCANInterfaceParametersKernel(DeviceName As String, MS18bits As Integer, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)

        Dim baudrateactualvalue As Integer
        Dim BaseCANIdactualvalue As Integer
        Dim sorgentelinea As Byte

        If g_supports_extended_baseId Then

            LineSet = 0
            baudrateactualvalue = DevIDVAR(DeviceName).BitRate_Kernel
            BaseCANIdactualvalue = DevIDVAR(DeviceName).AnswerBaseCANId_Kernel
            sorgentelinea = 0

            Select Case DevIDVAR(DeviceName).LineString_Kernel
                Case "ETHERNET"
                    'qui forziamo linea e baudrate (x semplicita)
                    sorgentelinea = 4
                Case "CAN"
                    sorgentelinea = 0
                Case "K-LINE"
                    sorgentelinea = 1
                    Select Case baudrateactualvalue
                        Case 9600
                            baudrateactualvalue = 125
                        Case 19200
                            baudrateactualvalue = 250
                        Case 38400
                            baudrateactualvalue = 500
                        Case 57600
                            baudrateactualvalue = 1000
                    End Select
                    BaseCANIdactualvalue = DevIDVAR(DeviceName).AnswerBaseCANId_Kernel * 8
            End Select


            Dim risaf As Byte
            If get_ext_id = True Then

                Dim use_extended_CAN_Id_MS18BITS As Byte = &H0
                If DevIDVAR(DeviceName).Kernel_Extended_CAN_Id_Flag Then use_extended_CAN_Id_MS18BITS = &H1

                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {BaseCANIdactualvalue, 0S, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, MS18bits})
                End If
                risaf = ecbObj_setCommIntefaceSettingsWithExtID(BaseCANIdactualvalue, 0, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet, use_extended_CAN_Id_MS18BITS, MS18bits)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" & CStr(risaf).Trim})
                End If


            Else

                If Me.log_is_enabled Then
                    Me.LOGFunctionCall("ecbObj_setCommIntefaceSettings", New Object() {BaseCANIdactualvalue, 0S, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet})
                End If
                risaf = ecbObj_setCommIntefaceSettings(BaseCANIdactualvalue, 0, baudrateactualvalue, BaudrateChanged, sorgentelinea, LineSet)
                If Me.log_is_enabled Then
                    Me.ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" & CStr(risaf).Trim})
                End If


            End If

            If (risaf = 0) Then
                BaudrateChanged = 0
                LineSet = 0
            End If

            ' Only a debug trace; the zero BaudrateChanged still reaches the caller.
            If (BaudrateChanged = 0) Then SuperDebugPrint("impossibile settare baudrate K")

        Else

            LineSet = 1
            If Me.log_is_enabled Then
                Me.LOGFunctionCall("ecbObj_setCANInterfaceParametersOLD", New Object() {DevIDVAR(DeviceName).AnswerBaseCANId_Kernel, 0S, DevIDVAR(DeviceName).BitRate_Kernel, BaudrateChanged})
            End If
            Dim risaf As Byte = ecbObj_setCANInterfaceParametersOLD(DevIDVAR(DeviceName).AnswerBaseCANId_Kernel, 0, DevIDVAR(DeviceName).BitRate_Kernel, BaudrateChanged)
            If Me.log_is_enabled Then
                Me.ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" & CStr(risaf).Trim})
            End If

        End If

        If (DevIDVAR(DeviceName).LineString_Kernel = "ETHERNET") Then
            ' caso ethernet
            BaudrateChanged = 1
        End If

    End Sub

#End Region

#Region "IDisposable Members"

    ''' <summary>
    ''' Only records that disposal happened. No DLL resource or server connection is released here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then

        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Appends "hh:mm:ss.fff UID name(arg, arg)" to ServerDebug.log in the log directory, using
    ''' local time. Only String, Byte, Short, UShort, Integer, UInteger and Boolean values are
    ''' printed; anything else, such as ULong, Long or a structure, appears as "?". ByRef outputs
    ''' show their values from before the call. A failed write is only traced.
    ''' </summary>
    Private Sub LOGFunctionCall(functionName As String, args As Object())
        Dim filename = Directory_Log_File_ECT() & "\ServerDebug.log"
        Dim timeString As String
        Dim g As SYSTEMTIME
        GetLocalTime(g)
        timeString = VB6_Formatxx(g.wHour, "00") & ":" & VB6_Formatxx(g.wMinute, "00") & ":" & VB6_Formatxx(g.wSecond, "00") & "." & VB6_Formatxx(g.wMilliseconds, "000")
        Dim strarguments As String = ""
        For i = 0 To UBound(args)
            Dim astr As String
            If (TypeOf args(i) Is String) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is Byte) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is Short) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is UShort) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is Integer) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is UInteger) Then
                astr = CStr(args(i))
            ElseIf (TypeOf args(i) Is Boolean) Then
                astr = CStr(args(i))
            Else
                astr = "?"
            End If
            strarguments = strarguments & astr
            If (i < UBound(args)) Then
                strarguments = strarguments & ", "
            End If
        Next
        strarguments = "(" & strarguments & ")"

        Try
            System.IO.File.AppendAllText(filename, timeString & " " & UID & " " & functionName & strarguments & vbCrLf)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same line format as LOGFunctionCall, with three spaces after the time and " = (results)"
    ''' after the name.
    ''' </summary>
    Public Sub ServerCallResult(functionName As String, arg As Object())
        Dim filename = Directory_Log_File_ECT() & "\ServerDebug.log"
        Dim timeString As String
        Dim g As SYSTEMTIME
        GetLocalTime(g)
        timeString = VB6_Formatxx(g.wHour, "00") & ":" & VB6_Formatxx(g.wMinute, "00") & ":" & VB6_Formatxx(g.wSecond, "00") & "." & VB6_Formatxx(g.wMilliseconds, "000")
        Dim strarguments As String = ""
        For i = 0 To UBound(arg)
            Dim astr As String
            If (TypeOf arg(i) Is String) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is Byte) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is Short) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is UShort) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is Integer) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is UInteger) Then
                astr = CStr(arg(i))
            ElseIf (TypeOf arg(i) Is Boolean) Then
                astr = CStr(arg(i))
            Else
                astr = "?"
            End If
            strarguments = strarguments & astr
            If (i < UBound(arg)) Then
                strarguments = strarguments & ", "
            End If
        Next
        strarguments = "(" & strarguments & ")"

        Try
            System.IO.File.AppendAllText(filename, timeString & "   " & UID & " " & functionName & " = " & strarguments & vbCrLf)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the byte contents before and after a write, given as two hex texts of nbyte bytes
    ''' each. Returns one entry per byte with offset OffsetIniziale + i and both values. Example on
    ''' an MSB-first device: offset 10, "0102" against "01FF" gives (10, 1, 1) and (11, 2, 0xFF).
    ''' nbyte 0 returns an empty array.
    ''' </summary>
    Public Function GetChangedBufferInfo(devicename As String, nbyte As Integer, OffsetIniziale As Integer, TestoEsaPrimaDiScrittura As String, TestoEsaDaInviareAScrittura As String) As ModifiedByteInfo()

        ' confronta il testo esadecimale prima e dopo la scrittura

        Dim resultbit() As ModifiedByteInfo = New ModifiedByteInfo() {}
        Dim DataBeforeWriteBuffer() As Byte = ONEBASED_BUFFER_FROM_HEX(devicename, TestoEsaPrimaDiScrittura, nbyte)
        Dim DataToWriteBuffer() As Byte = ONEBASED_BUFFER_FROM_HEX(devicename, TestoEsaDaInviareAScrittura, nbyte)

        If DataBeforeWriteBuffer.Length < 2 Then
            Return (resultbit)
        End If

        If DataBeforeWriteBuffer.Length <> DataToWriteBuffer.Length Then
            ' Both buffers come from ONEBASED_BUFFER_FROM_HEX with the same nbyte, so their
            ' lengths already match; the resize keeps them equal.
            ReDim Preserve DataBeforeWriteBuffer(DataToWriteBuffer.Length - 1)
        End If

        ReDim resultbit(DataBeforeWriteBuffer.Length - 2)
        For i As Integer = 0 To resultbit.Length - 1
            resultbit(i).offset = OffsetIniziale + i
            resultbit(i).valueBefore = DataBeforeWriteBuffer(i + 1)
            resultbit(i).valueAfter = DataToWriteBuffer(i + 1)
        Next i

        Return resultbit

    End Function

    ''' <summary>
    ''' Restituisce l'indirizzo assoluto calcolato su CANRxBuffer.
    ''' </summary>
    ''' <param name="CANRxBuffer"></param>
    ''' <param name="AddressSize"></param>
    ''' <param name="datainv"></param>
    ''' <param name="ForceTSAddressToMSBLSB"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IndirizzoCalcoloProtetto(CANRxBuffer() As Byte, AddressSize As Integer, datainv As Boolean, ForceTSAddressToMSBLSB As Boolean) As AddressS

        Dim XAStartAddress As New AddressS()

        ' Reverses the first AddressSize bytes from index 1 in place, changing the caller's
        ' buffer, unless the device is LSBMSB and ForceTSAddressToMSBLSB is off. Example: bytes 12
        ' 34 56 78 on an MSB-first device give 0x12345678; kept as they are, they give 0x78563412.
        If (Not (datainv) Or (ForceTSAddressToMSBLSB)) Then
            Array.Reverse(CANRxBuffer, 1, AddressSize)
        End If

        Dim indirizzolocale As ULong

        If (AddressSize = 4) Then
            indirizzolocale = BitConverter.ToUInt32(CANRxBuffer, 1)
        ElseIf (AddressSize = 2) Then
            indirizzolocale = BitConverter.ToUInt16(CANRxBuffer, 1)
        Else
            ' Any address size other than 2 or 4 gives address 0.
            indirizzolocale = 0
        End If

        XAStartAddress.SetAddress(indirizzolocale)

        Return (XAStartAddress)

    End Function

    ''' <summary>
    ''' The IEEE float of NByte bytes (4 or 8) in the 1-based Buffer, read as GeneralReadDataFromBuffer reads integers.
    ''' </summary>
    Public Function GeneralReadFloatDataFromBuffer(Buffer() As Byte, NByte As Integer, LSBMSB As Boolean, ByRef OkValue As Boolean) As Double
        ' Skip(1) drops element 0, so MathModule's routine receives the data starting at
        ' Buffer(1).
        Return MathModule.GeneralReadFloatDataFromBuffer(Buffer.Skip(1).ToArray(), NByte, LSBMSB, OkValue)
    End Function

End Class
