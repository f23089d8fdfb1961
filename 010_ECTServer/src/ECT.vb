' Provides a client facade that connects to one of the configured communication server nodes and
' works on devices through that node's communication object. For a device it can read and write
' channels, calibration variables and raw memory areas, and it can also send CAN packets. Each
' public read or write method follows the same path: AcquireLock, a private helper, then
' ReleaseLock. A helper upper-cases the device name and calls ResolveDevice, which loads or reuses
' the single cached device dataset. It then initializes entries of the shared channels array for
' the requested names and reads or writes through activeServerNode.ECTCommObj. ConnectECServer
' must succeed first, because most paths need activeServerNode and several also require
' communicationStarted to be True.
Imports System.IO
Imports System.Reflection
Imports TalvaLor
Imports TalvaLor.SyneBex
Imports TalvaLor.EvneZa
Imports DorroLio.EvmeLor
Imports DorroLio.EFIDbModule
Imports CalneZa
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.MathModule
Imports CalneZa.MessageModule
Imports CalneZa.StringModule
Imports CalneZa.RegistryUtilityModule
Imports RemoteDeviceManagementInterface

''' <summary>
''' Instances keep mutable state between calls: the chosen server node, one cached device dataset
''' and the reusable channels array that every helper reads from index 0 upward.
''' </summary>
Public Class ECT

#Region "declarations"

#Region "Constructors"
   ''' <summary>
   ''' Each constructor forwards to InitMe, with every omitted flag passed as False; debugfile
   ''' reaches GetIps, and the other two flags reach the device list loader.
   ''' </summary>
   Public Sub New()
      InitMe(False, False, False)
   End Sub

   Public Sub New(ByVal debugfile As Boolean)
      InitMe(debugfile, False, False)
   End Sub

   Public Sub New(ByVal debugfile As Boolean, ByVal OnlyExistingXML As Boolean)
      InitMe(debugfile, OnlyExistingXML, False)
   End Sub

   Public Sub New(ByVal debugfile As Boolean, ByVal OnlyExistingXML As Boolean, ByVal OscilloscopeEnabled As Boolean)
      InitMe(debugfile, OnlyExistingXML, OscilloscopeEnabled)
   End Sub

#End Region

   'Strutture private
   Private Structure DeviceReadState
      ''' <summary>
      ''' One-based indexes into memoryCells marking the first and last byte of this device after
      ''' ReadMemoryWindows; FillChannelBuffer scans only this window.
      ''' </summary>
      Public FirstIndex As Integer
      Public LastIndex As Integer
      ''' <summary>
      ''' Taken from the server's AllMyChannelsAreWorking reply, or set True for a device with
      ''' nothing queued; while it is False, TryGetChannelBuffer gives no data for any channel of
      ''' the device.
      ''' </summary>
      Public AllChannelsWorking As Boolean
      ''' <summary>
      ''' Running count of byte entries AddAddressRange has queued for this device; it sizes the
      ''' device's share of the location array.
      ''' </summary>
      Public RangeCount As Integer
      Public ProtocolVersion As Byte
      ''' <summary>
      ''' Filled from the device's AnswerBaseCANId_Application in AddAddressRange and sent in the
      ''' device info, multiplied by 8 on non-CAN lines.
      ''' </summary>
      Public BaseCanId As Integer
      Public MaskCanId As Integer
   End Structure

   Private Structure MemoryCell
      ''' <summary>
      ''' One byte read back from a device, kept with its absolute address; memoryCells stores these
      ''' from index 1.
      ''' </summary>
      Public Address As UInteger
      Public Value As Byte
   End Structure

   Private Structure DeviceAddressRange
      ''' <summary>
      ''' One queued byte to read: StartAddress is that byte's address and EndAddress is the last
      ''' byte of the channel it belongs to.
      ''' </summary>
      Public DeviceName As String
      Public StartAddress As UInteger
      Public EndAddress As UInteger
   End Structure

   ''' <summary>
   ''' Set by ConnectECServer to the assembly that called it. Its Guid attribute is kept only if the
   ''' signature check passes, and when it equals the fixed value compared in the memory-area
   ''' methods, the rights check is skipped.
   ''' </summary>
   Private callingAssembly As System.Reflection.Assembly
   Private callingAssemblyGuid As String

   'interne
   Private staticTableReadForced As Boolean
   ''' <summary>
   ''' When True, AcquireLock and ReleaseLock ask the server to lock and unlock around each call;
   ''' when False both return 1 without contacting the server.
   ''' </summary>
   Private lockForMeEnabled As Boolean 'Locker
   ''' <summary>
   ''' Tracks a lock taken through LockForMe_Permanent, kept apart from the per-call lock.
   ''' </summary>
   Private permanentLock As Boolean

   ''' <summary>
   ''' Mode handed to the device loader each time a device dataset is read.
   ''' </summary>
   Private alterDeviceMode As AlterDeviceEnum = AlterDeviceEnum.LoadDevice_AlwaysOpenThem

   '2015.03.03
   Private channels(0) As OnTheFlyChannel

   ''' <summary>
   ''' Per-byte read requests built by AddAddressRange, one-based; addressRangeCount is the last
   ''' used index.
   ''' </summary>
   Private addressRanges() As DeviceAddressRange
   Private addressRangeCount As Integer
   ''' <summary>
   ''' Bytes returned by ReadMemoryWindows, one-based and grouped by device in request order.
   ''' </summary>
   Private memoryCells() As MemoryCell

   ''' <summary>
   ''' Reused output of FillChannelBuffer: element 0 holds the size (0 when it is 256 or more) and
   ''' elements 1..size hold the channel bytes.
   ''' </summary>
   Private readBuffer() As Byte = {}

   ''' <summary>
   ''' Line names used only as an argument to DeviceProperties in ResolveDevice; filled by
   ''' InitLineTypes.
   ''' </summary>
   Private lineTypes As List(Of String)

   'WG_DATABASE
   Private sharedData As DorroLio.EvmeLor

   'WG_SERVER
   Private serverNodes As List(Of ECTServerNode)

   'Current ServerNode
   Private activeServerNode As ECTServerNode

   ' Class Object to be used to start the remote device manager server
   Private remoteDeviceManager As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
   ''' <summary>
   ''' Remote device management interface set up through InitRemoting and passed to every
   ''' device-database load.
   ''' </summary>
   Private remoteDeviceInterface As IRemoteDeviceManagementInterface

   ' communication started
   Private communicationStarted As Boolean = False

   'ELF
   Private deviceDataSet As System.Data.DataSet

   ''' <summary>
   ''' Open-descriptors flag returned by the last device load; when True the list builders add an
   ''' (Open=true) filter.
   ''' </summary>
   Private openCalibrationDescs As Boolean = False
   ''' <summary>
   ''' Base name and key of the device cached in deviceDataSet; ResolveDevice compares against them
   ''' to avoid reloading, and both are emptied when a load fails.
   ''' </summary>
   Private loadedDeviceBaseName As String = ""
   Private loadedDeviceKey As String = ""

   'scaricamento a velocità limitata
   Private lowSpeedDownload As Boolean = False

#End Region

#Region "IniConstructor"

   ''' <summary>
   ''' Builds the server node list, starts remoting for the device manager interface and loads the
   ''' shared device list; line types are filled before any device can be resolved.
   ''' </summary>
   Private Sub InitMe(ByVal debugFile As Boolean, ByVal onlyExistingXml As Boolean, ByVal oscilloscopeEnabled As Boolean)

      ' Static table reads start forced; ForcestaticTableRead can change this before a device is
      ' resolved, since the value is passed to DeviceProperties on each load.
      staticTableReadForced = True

      lockForMeEnabled = False

      ' An empty node list is only logged; ConnectECServer then finds no matching IP and returns
      ' False.
      serverNodes = GetIps(debugFile)

      If serverNodes.Count = 0 Then
         SendDebugMessage(0, "Server nodes list count = 0")
      End If

      ' init remote device manager interface
      remoteDeviceManager = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
      remoteDeviceManager.InitRemoting(remoteDeviceInterface)

      ' init database
      sharedData = New DorroLio.EvmeLor
      InitLineTypes()
      ' The device list is loaded with LoadDevice_AlwaysOpenThem, the message manager name and the
      ' remote interface set up just above.
      sharedData.LoadDeviceList(Nothing, remoteDeviceInterface, AlterDeviceEnum.LoadDevice_AlwaysOpenThem, GetMessageManagerName(), False, onlyExistingXml, oscilloscopeEnabled)

      communicationStarted = False

   End Sub

#End Region

#Region "Properties"

   Public Function Version() As String
      ' Returns the version of the assembly that contains this class, not the caller's version.
      Version = [GetType]().Assembly.GetName().Version.ToString
   End Function

   ''' <summary>
   ''' Read by ResolveDevice and passed to DeviceProperties each time a device dataset is loaded.
   ''' </summary>
   Public Property ForcestaticTableRead() As Boolean
      Get
         Return staticTableReadForced
      End Get
      Set(ByVal Value As Boolean)
         staticTableReadForced = Value
      End Set
   End Property


   Public Property LockForMe_Permanent() As Boolean
      Get
         Return permanentLock
      End Get
      Set(ByVal Value As Boolean)
         ' Setting True asks the server for a lock only when none is held, and records it only
         ' when the server answers 1. Setting False releases only a held lock, and a failed unlock
         ' leaves permanentLock True. Both use activeServerNode directly, so ConnectECServer must
         ' have picked a node first.
         If Value Then
            If Not permanentLock Then
               If activeServerNode.ECTCommObj.SCO_Client_LockForMe = 1 Then
                  permanentLock = True
                  Exit Property
               End If
            End If
         Else
            If permanentLock Then
               If activeServerNode.ECTCommObj.SCO_Client_UnLockForMe = 1 Then
                  permanentLock = False
               End If
            End If
         End If
      End Set
   End Property

   ''' <summary>
   ''' Only decides whether later calls lock on the server through AcquireLock and ReleaseLock;
   ''' setting it locks nothing by itself.
   ''' </summary>
   Public Property LockForMe() As Boolean
      Get
         Return lockForMeEnabled
      End Get
      Set(ByVal Value As Boolean)
         lockForMeEnabled = Value
      End Set
   End Property

#End Region

#Region "nuove superinterface"

   ''' <summary>
   ''' Records the caller's assembly identity, then picks the first configured node whose trimmed
   ''' server IP equals ip and starts communication with it. The ip argument itself is not trimmed,
   ''' so a value with surrounding spaces matches no node.
   ''' </summary>
   Public Function ConnectECServer(ByVal ip As String, Optional ByVal ClientNameModifier As String = "") As Boolean

      Dim currentOK As Boolean = False

      ' GetCallingAssembly returns the assembly of the code that called this method, so the
      ' identity belongs to the direct caller.
      callingAssembly = System.Reflection.Assembly.GetCallingAssembly
      Dim customAttributes() As Object = callingAssembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)

      ' Without a Guid attribute the identity stays empty and never matches the fixed value in the
      ' memory-area methods.
      If customAttributes.Length > 0 Then
         callingAssemblyGuid = CStr(customAttributes(0).value)
      Else
         callingAssemblyGuid = ""
      End If

      Dim pathname As String = callingAssembly.Location

      ' An assembly that fails CheckSignature loses its identity, so it goes through the rights
      ' check even when its Guid matches.
      If Not ECTSCLibrary.Sig.CheckSignature(pathname) Then
         callingAssemblyGuid = ""
      End If

      'cerco la posizione del server attesa
      For Each serverNode As ECTServerNode In serverNodes
         '2SERVER
         If serverNode.ECTCommObj IsNot Nothing Then
            If serverNode.ECTCommObj.Server_IP.Trim = ip Then
               currentOK = True
               ' activeServerNode is set before communication starts, so it stays set even when
               ' StartServerCommunication returns False.
               activeServerNode = serverNode
               Return StartServerCommunication(activeServerNode, ClientNameModifier)
            End If
         End If
      Next

      If Not currentOK Then
         SendDebugMessage(0, ip & " is missing in the server nodes list")
      End If

      Return False

   End Function

   ''' <summary>
   ''' Closes communication with the active node; returns False if communication was never started.
   ''' </summary>
   Public Function DisconnectECServer() As Boolean

      Return CloseCommunication()

   End Function

   ''' <summary>
   ''' Asks the active node whether this client is connected, passing forcereadparameter straight
   ''' through.
   ''' </summary>
   Public Function IsConnectedToECServer(ByVal forcereadparameter As Boolean) As Boolean
      Return IsClientConnected(forcereadparameter)
   End Function

   Public Function ServerIP() As String

      ' Returns an empty string when no node has been chosen or the node has no communication
      ' object.
      If activeServerNode Is Nothing Then
         Return ""
      End If

      If activeServerNode.ECTCommObj Is Nothing Then
         Return ""
      Else
         Return activeServerNode.ECTCommObj.Server_IP.Trim
      End If
   End Function

   Public Function IsEFIInterfaceConnected() As Boolean

      ' Reports the node's interface-connected state, or False when no node or communication
      ' object is set.
      If activeServerNode Is Nothing Then
         Return False
      End If

      If activeServerNode.ECTCommObj Is Nothing Then
         Return False
      Else
         Return activeServerNode.ECTCommObj.SCO_InterfacciaCollegata
      End If
   End Function


#End Region

#Region "nuove interface lettura"
   ''' <summary>
   ''' Same pattern as every public read or write: the helper runs only when AcquireLock returns 1,
   ''' and ReleaseLock follows before returning. With LockForMe off, AcquireLock always returns 1.
   ''' </summary>
   Public Function ReadStaticTableAddress(ByVal DeviceName As String, ByRef address As Long) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadStaticTableAddressCore(DeviceName, address)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#Region "procedure note solo per la lettura del canale"

   ''' <summary>
   ''' The helper returns the address as text from a freshly initialized channels(0), and VB
   ''' converts it back into the Long argument when the call returns.
   ''' </summary>
   Public Function ReadChannelAttributes(ByVal DeviceName As String, ByVal channelname As String, ByRef address As Long, ByRef Size As Integer, ByRef signedtype As Boolean, ByRef floattype As Boolean) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadChannelAttributesCore(DeviceName, channelname, address, Size, signedtype, floattype)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function

#Region "normal"

#Region "stringa"
   ''' <summary>
   ''' result is '#' when resolution, channel setup or the read fails.
   ''' </summary>
   Public Function ReadChannelValue(ByVal DeviceName As String, ByVal channelname As String, ByRef result As String) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadChannelStringCore(DeviceName, channelname, result)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#Region "numerici"
   ''' <summary>
   ''' result is 0 when resolution, channel setup or the read fails.
   ''' </summary>
   Public Function ReadChannelDoubleValue(ByVal DeviceName As String, ByVal channelname As String, ByRef result As Double) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadChannelDoubleCore(DeviceName, channelname, result)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#End Region

#Region "array"

#Region "stringa"
   Public Function ReadChannelValue(ByVal DeviceName As String, ByVal channelname As String(), ByRef result As String()) As Boolean

      Try
         ' A Nothing array makes Length throw, which is caught and reported as False before any
         ' lock is taken. The lengths must be equal because each result slot pairs with the
         ' channel at the same index.
         If channelname.Length <> result.Length Then
            'il numero delle variabili NON COINCIDE con il numero della lista dei risultati
            Return False
         End If
      Catch ex As Exception
         Return False
      End Try

      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadChannelStringArrayCore(DeviceName, channelname, result)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function
#End Region

#Region "numerici"
   ''' <summary>
   ''' Same length rule as the string-array overload; failed slots come back as 0.
   ''' </summary>
   Public Function ReadChannelDoubleValue(ByVal DeviceName As String, ByVal channelname As String(), ByRef result As Double()) As Boolean

      Try
         If channelname.Length <> result.Length Then
            'il numero delle variabili NON COINCIDE con il numero della lista dei risultati
            Return False
         End If
      Catch ex As Exception
         Return False
      End Try

      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadChannelDoubleArrayCore(DeviceName, channelname, result)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function
#End Region

#End Region

#End Region

#Region "procedure note solo per la lettura di una calibration variable"

#Region "normal"
   ''' <summary>
   ''' The numeric result of the shared helper is discarded; stringResult is '#' on failure.
   ''' </summary>
   Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByRef stringResult As String) As Boolean
      If AcquireLock() = 1 Then
         Dim doubleResult As Double = 0
         Dim ris As Boolean = ReadCalibrationVariableCore(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleResult)
         ReleaseLock()
         Return ris
      End If
      Return False

   End Function

#End Region

#Region "numerici"
   ''' <summary>
   ''' The text result of the shared helper is discarded; doubleResult is 0 on failure.
   ''' </summary>
   Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByRef doubleResult As Double) As Boolean
      If AcquireLock() = 1 Then
         Dim stringResult As String = ""
         Dim ris As Boolean = ReadCalibrationVariableCore(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleResult)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#Region "array"

#Region "normal"
   ''' <summary>
   ''' There is no length check here. ReadChannelArray enlarges stringResult to the number of names
   ''' when it is shorter, and leaves any elements past that count untouched.
   ''' </summary>
   Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String(), ByRef stringResult As String()) As Boolean

      If AcquireLock() = 1 Then
         Dim doubleResult As Double() = {}
         Dim ris As Boolean = ReadCalibrationVariableArrayCore(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleResult)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function
#End Region

#Region "numerici"
   ''' <summary>
   ''' The text array starts empty, is grown inside ReadChannelArray and is then dropped.
   ''' </summary>
   Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String(), ByRef doubleResult As Double()) As Boolean
      If AcquireLock() = 1 Then
         Dim stringResult As String() = {}
         Dim ris As Boolean = ReadCalibrationVariableArrayCore(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleResult)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#End Region

#Region "look up table"
   ''' <summary>
   ''' Writes areasize bytes of buffer starting at address. The two optional values go to
   ''' WriteCAN_XBasedBuffer as the maximum bytes per message and the pause in milliseconds between
   ''' messages.
   ''' </summary>
   Public Function WriteMemoryArea(ByVal DeviceName As String, ByVal address As ULong, ByVal areasize As Integer, ByVal buffer() As Byte, Optional ByVal maxSizeOfSingleWritingOperation_1to8 As Integer = 4, Optional ByVal pauseInMsBetweenTwoWritingOperations_0to1000 As Integer = 20) As Boolean

      If AcquireLock() = 1 Then

         ' Any caller whose recorded Guid differs from this fixed value must hold the write right,
         ' which is bit 2 of rights(12).
         If callingAssemblyGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then

            ' rights starts empty. If ReadRights returns before resizing it, for example because
            ' communication has not started, rights(12) throws and the Catch denies the write.
            Dim rights(-1) As Byte
            ReadRights(rights)
            Try
               Dim rightsIndex As Integer = 11
               Dim bitIndex As Integer = 2
               ' When valore_dei_bit returns 0 for that bit, the lock is released and False is
               ' returned without touching the device.
               Dim espressione As Integer = valore_dei_bit(rights(rightsIndex + 1), bitIndex, bitIndex, False)
               If espressione = 0 Then
                  ReleaseLock()
                  Return False
               End If
            Catch ex As Exception
               ReleaseLock()
               Return False
            End Try

         End If

         Dim ris As Boolean = WriteMemoryAreaCore(DeviceName, address, areasize, buffer, maxSizeOfSingleWritingOperation_1to8, pauseInMsBetweenTwoWritingOperations_0to1000)
         ReleaseLock()
         Return ris

      End If

      Return False

   End Function


   ''' <summary>
   ''' Reads need bit 0 of rights(12) instead of bit 2; the bypass and denial rules are otherwise
   ''' the same as in WriteMemoryArea.
   ''' </summary>
   Public Function ReadMemoryArea(ByVal DeviceName As String, ByVal address As ULong, ByVal areasize As UInteger, ByRef result() As Byte) As Boolean

      If AcquireLock() = 1 Then

         If callingAssemblyGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then

            Dim rights(-1) As Byte
            ReadRights(rights)
            Try

               Dim rightsIndex As Integer = 11
               Dim bitIndex As Integer = 0

               Dim espressione As Integer = valore_dei_bit(rights(rightsIndex + 1), bitIndex, bitIndex, False)

               If espressione = 0 Then
                  ReleaseLock()
                  Return False
               End If

            Catch ex As Exception
               ReleaseLock()
               Return False
            End Try

         End If

         Dim ris As Boolean = ReadMemoryAreaCore(DeviceName, address, areasize, result)
         ReleaseLock()
         Return ris

      End If

      Return False
   End Function

   ''' <summary>
   ''' Reads areasize bytes starting at the named channel's own address, so the caller needs only
   ''' the channel name.
   ''' </summary>
   Public Function ReadMemoryArea(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal areasize As UInteger, ByRef result() As Byte) As Boolean

      If AcquireLock() = 1 Then

         If callingAssemblyGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then

            Dim rights(-1) As Byte
            ReadRights(rights)

            Try

               Dim rightsIndex As Integer = 11
               Dim bitIndex As Integer = 0

               Dim espressione As Integer = valore_dei_bit(rights(rightsIndex + 1), bitIndex, bitIndex, False)

               If espressione = 0 Then
                  ReleaseLock()
                  Return False
               End If

            Catch ex As Exception
               ReleaseLock()
               Return False
            End Try
         End If

         Dim ris As Boolean = ReadChannelMemoryAreaCore(DeviceNameWithOrWithoutElf, channelname, areasize, result)
         ReleaseLock()
         Return ris

      End If

      Return False

   End Function
#End Region

#End Region

#Region "procedure note solo per la scrittura del canale"

#Region "normal"

   ''' <summary>
   ''' The out-of-range, format and size flags are computed but dropped; the six-argument overload
   ''' returns them.
   ''' </summary>
   Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal value As String) As Boolean

      If AcquireLock() = 1 Then
         Dim ris As Boolean = WriteChannelSimple(DeviceNameWithOrWithoutElf, channelname, value)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function

#End Region

#Region "array"

   ''' <summary>
   ''' values(i) is written to channelname(i), so values needs at least as many entries as there are
   ''' names.
   ''' </summary>
   Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String(), ByVal value As String()) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = WriteChannelArraySimple(DeviceNameWithOrWithoutElf, channelname, value)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function

#End Region

#Region "return the flag OutOfRange"

#Region "normal"

   ''' <summary>
   ''' The flags are reset to False inside the helper before conversion, so they describe only this
   ''' call.
   ''' </summary>
   Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal value As String, ByRef OutOfRange As Boolean, ByRef InvalidFormat As Boolean, ByRef InvalidVariableSize As Boolean) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = WriteChannelCore(DeviceNameWithOrWithoutElf, channelname, value, OutOfRange, InvalidFormat, InvalidVariableSize)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function

#End Region

#End Region

#End Region

#Region "ecuutility"

#Region "procedure note solo per la scrittura di una calibration variable"

#Region "normal"

   ''' <summary>
   ''' Writes one calibration variable found under descriptorName; the conversion flags are
   ''' discarded.
   ''' </summary>
   Public Function WriteCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal CalibrationVariablename As String, ByVal value As String) As Boolean

      If AcquireLock() = 1 Then
         Dim ris As Boolean = WriteCalibrationVariableSimple(DeviceName, descriptorName, CalibrationVariablename, value)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function

#End Region

#Region "array"

   ''' <summary>
   ''' Array form: value(i) goes to CalibrationVariablename(i).
   ''' </summary>
   Public Function WriteCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal CalibrationVariablename As String(), ByVal value As String()) As Boolean
      If AcquireLock() = 1 Then
         Dim ris As Boolean = WriteCalibrationVariableArraySimple(DeviceName, descriptorName, CalibrationVariablename, value)
         ReleaseLock()
         Return ris
      End If
      Return False
   End Function
#End Region

#End Region

#End Region

#Region "controllare le autorizzazioni"
   ''' <summary>
   ''' Returns False with rightsArray unchanged when communication has not started; otherwise
   ''' rightsArray is resized to 32 bytes before the server fills it.
   ''' </summary>
   Public Function CheckRights(ByRef rightsArray As Byte()) As Boolean

      If AcquireLock() = 1 Then
         Dim ris As Boolean = ReadRights(rightsArray)
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function
#End Region

#Region "can messages"
   ''' <summary>
   ''' Sends a raw CAN packet that is not tied to any device; the result is True only when the
   ''' server answers 1.
   ''' </summary>
   Public Function WriteCANMessage(ByVal BitRate As Integer, ByVal MyMask As Integer, ByVal Extended_CAN_Id_Flag As Boolean, ByVal LineString As String, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte) As Boolean

      If AcquireLock() = 1 Then
         Dim ris As Boolean = CBool(WriteCanPacket(BitRate, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray))
         ReleaseLock()
         Return ris
      End If

      Return False

   End Function

   ''' <summary>
   ''' Turns per-call locking on for this exchange whatever LockForMe says, then restores the
   ''' previous setting, so the send and the reply happen while the server lock is held.
   ''' </summary>
   Public Function WriteReadCANMessage(ByVal BitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal Extended_CAN_Id_Flag As Boolean, ByVal LineString As String, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte, ByVal rx_timeout As UInteger, ByRef rx_id0 As Int16, ByRef rx_id1 As Int16, ByRef rx_id2 As Int16, ByRef rx_id3 As Int16, ByRef rx_length As Byte, ByRef rx_bytearray() As Int16) As Boolean

      Dim ris As Boolean = False

      Dim oldLockForMe As Boolean = lockForMeEnabled
      lockForMeEnabled = True

      If AcquireLock() = 1 Then
         ris = WriteReadCanPacket(BitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray, rx_timeout, rx_id0, rx_id1, rx_id2, rx_id3, rx_length, rx_bytearray)
         ReleaseLock()
      Else
         ris = False
      End If

      lockForMeEnabled = oldLockForMe

      Return ris

   End Function

   ''' <summary>
   ''' Unlike the write-read form, this call locks on the server only when LockForMe is set.
   ''' </summary>
   Public Function ReadCANMessage(ByVal BitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_ID_flag As Boolean, ByRef id0 As Int16, ByRef id1 As Int16, ByRef id2 As Int16, ByRef id3 As Int16, ByRef length As Byte, ByRef bytearray() As Int16) As Boolean

      If AcquireLock() = 1 Then
         Dim Ris As Boolean = ReadCanPacket(BitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_ID_flag, id0, id1, id2, id3, length, bytearray)
         ReleaseLock()
         Return Ris
      End If

      Return False

   End Function

#End Region

#Region "procedure note per richiedere informazioni a ecviwer.ini o al database"


   ''' <summary>
   ''' The list and settings methods below skip AcquireLock entirely.
   ''' </summary>
   Public Function GetDeviceListXML(ByRef devicelistxml As String) As Boolean
      Return BuildDeviceListXml(devicelistxml)
   End Function

   Public Function GetGainAndOffsetScalingListXML(ByVal deviceName As String, ByRef scalingList As String) As Boolean
      Return BuildScalingListXml(deviceName, scalingList)
   End Function

   Public Function GetChannelListXML(ByVal deviceName As String, ByRef channelList As String) As Boolean
      Return BuildChannelListXml(deviceName, channelList)
   End Function

   ''' <summary>
   ''' descriptorName receives the ID of the first validated category-1 calibration type, which is
   ''' also used to filter the list.
   ''' </summary>
   Public Function GetFirstMainCalibrationValueListXML(ByVal deviceName As String, ByRef calibrationValueList As String, ByRef descriptorName As String) As Boolean
      Return BuildCalibrationValueListXml(deviceName, calibrationValueList, descriptorName)
   End Function

   Public Function GetCurrentProfileName(ByRef ectprofilename As String) As Boolean
      Return ReadProfileName(ectprofilename)
   End Function

   Public Function GetLastSelectedDeviceName(ByRef DeviceName As String, ByRef fulldevicename As String) As Boolean
      Return ReadLastSelectedDevice(DeviceName, fulldevicename)
   End Function

   Public Function GetCurrentLanguageIndex(ByRef ectlanguagecode As Integer) As Boolean
      Return ReadLanguageIndex(ectlanguagecode)
   End Function

   ''' <summary>
   ''' Returns the device's byte-order flag, or False when the device cannot be resolved.
   ''' </summary>
   Public Function GetLSBMSB(ByVal DeviceName As String) As Boolean
      Return ReadLsbMsb(DeviceName)
   End Function

#End Region


#Region "function note minori"

   ''' <summary>
   ''' Resolving can load the device dataset as a side effect; unknown devices give False.
   ''' </summary>
   Public Function DeviceIsElfOriented(ByVal DeviceName As String) As Boolean
      Dim DevKey As String = ""
      If ResolveDevice(DeviceName, DevKey) Then
         Return activeServerNode.ECTCommObj.DevIDVAR(DevKey).ElfOriented
      End If
      Return False
   End Function

   ''' <summary>
   ''' Serializes the whole shared devices DataSet as XML; any exception gives False with an empty
   ''' string.
   ''' </summary>
   Private Function BuildDeviceListXml(ByRef devicelistxml As String) As Boolean

      devicelistxml = ""

      Dim ris As Boolean

      Try
         Dim x As System.Data.DataSet = sharedData.DevicesDataSet
         Dim sw As New StringWriter
         x.WriteXml(sw)
         devicelistxml = sw.ToString
      Catch ex As Exception
         Return False
      End Try
      ris = True

      Return ris

   End Function

   ''' <summary>
   ''' Builds a DataSet named after the device key that holds one 'Scalings' table: the gain and
   ''' offset rows of type 1 from CalibrationScalings, sorted by ID.
   ''' </summary>
   Private Function BuildScalingListXml(ByVal deviceName As String, ByRef scalingList As String) As Boolean

      scalingList = ""

      Dim ris As Boolean
      Dim DeviceKey As String = ""

      If ResolveDevice(deviceName, DeviceKey) Then

         If deviceDataSet.Tables.Contains("CalibrationScalings") Then

            Dim x As New System.Data.DataSet
            x.DataSetName = DeviceKey
            ' Clone copies the schema only; CopyTables then adds just the rows that match the
            ' filter.
            Dim z1 As DataTable = deviceDataSet.Tables("CalibrationScalings").Clone
            CopyTables(deviceDataSet.Tables("CalibrationScalings"), z1, "Type = 1")
            Dim ListaColonneScalings_campigain_gain_offset() As String

            ' The third gain/offset pair is listed only when the table has a G3 column, so devices
            ' with two pairs still serialize.
            If deviceDataSet.Tables("CalibrationScalings").Columns.Contains("G3") Then
               ListaColonneScalings_campigain_gain_offset = {"ID", "G1", "O1", "G2", "O2", "G3", "O3"}
            Else
               ListaColonneScalings_campigain_gain_offset = {"ID", "G1", "O1", "G2", "O2"}
            End If

            Dim zScalings_campigain_gain_offset As DataTable = SelectDistinct(z1, ListaColonneScalings_campigain_gain_offset)
            zScalings_campigain_gain_offset.TableName = "Scalings"
            SortDataTable(zScalings_campigain_gain_offset, "ID", " ASC")

            x.Tables.Add(zScalings_campigain_gain_offset)

            Try
               Dim sw As New StringWriter
               x.WriteXml(sw)
               scalingList = sw.ToString
            Catch ex As Exception
               Return False
            End Try

         Else
            Return False
         End If

      Else
         Return False
      End If

      ris = True
      Return ris

   End Function

   ''' <summary>
   ''' Lists the device's channels with renamed columns. ELF-oriented devices keep only validated
   ''' rows, leave out TabAdr and sort by FactoryName; the others sort by TabAdr.
   ''' </summary>
   Private Function BuildChannelListXml(ByVal deviceName As String, ByRef channelList As String) As Boolean
      channelList = ""

      Dim ris As Boolean
      Dim DeviceKey As String = ""

      If ResolveDevice(deviceName, DeviceKey) Then

         Dim ElfOriented As Boolean = activeServerNode.ECTCommObj.DevIDVAR(DeviceKey).ElfOriented

         If deviceDataSet.Tables.Contains("Channels") Then

            Dim x As New System.Data.DataSet
            x.DataSetName = DeviceKey
            Dim z1 As DataTable = deviceDataSet.Tables("Channels").Clone

            Dim filtro3 As String = ""

            If ElfOriented Then
               filtro3 = "(Validated=true)"
            End If

            ' With both conditions the filter is '(Validated=true) And (Open=true)'; with neither
            ' it stays empty and is passed as it is.
            If openCalibrationDescs Then

               If filtro3 <> "" Then filtro3 += " And "
               filtro3 += "(Open=true)"

            End If

            CopyTables(deviceDataSet.Tables("Channels"), z1, filtro3)

            Dim ListaColonneChannels() As String
            If ElfOriented Then
               ListaColonneChannels = {"FactoryName", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Channel_ScalingID", "NByte", "Unit"}
            Else
               ListaColonneChannels = {"TabAdr", "FactoryName", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Channel_ScalingID", "NByte", "Unit"}
            End If
            Dim zChannels As DataTable = SelectDistinct(z1, ListaColonneChannels)
            zChannels.TableName = "Channels"

            ' Renames columns in the output copy only: Channel_ScalingID, MinGraph, MaxGraph and
            ' NByte become ScalingID, Minimum, Maximum and Size.
            For Each iColumn As DataColumn In zChannels.Columns
               Select Case iColumn.ColumnName
                  Case "Channel_ScalingID"
                     iColumn.ColumnName = "ScalingID"
                  Case "MinGraph"
                     iColumn.ColumnName = "Minimum"
                  Case "MaxGraph"
                     iColumn.ColumnName = "Maximum"
                  Case "NByte"
                     iColumn.ColumnName = "Size"
               End Select
            Next

            If ElfOriented Then
               SortDataTable(zChannels, "FactoryName", " ASC")
            Else
               SortDataTable(zChannels, "TabAdr", " ASC")
            End If
            x.Tables.Add(zChannels)

            Try
               Dim sw As New StringWriter
               x.WriteXml(sw)
               channelList = sw.ToString
            Catch ex As Exception
               Return False
            End Try
         Else
            Return False
         End If
      Else
         Return False
      End If
      ris = True

      Return ris

   End Function

   ''' <summary>
   ''' Produces a list only for ELF-oriented devices that have a CalibrationTypes table with a
   ''' validated category-1 type. Every other case returns False, though descriptorName stays filled
   ''' when only the CalibrationValues table is missing.
   ''' </summary>
   Private Function BuildCalibrationValueListXml(ByVal deviceName As String, ByRef calibrationValueList As String, ByRef descriptorName As String) As Boolean
      calibrationValueList = ""
      descriptorName = ""

      Dim ris As Boolean
      Dim DeviceKey As String = ""

      If ResolveDevice(deviceName, DeviceKey) Then

         Dim ElfOriented As Boolean = activeServerNode.ECTCommObj.DevIDVAR(DeviceKey).ElfOriented

         If ElfOriented Then
            If deviceDataSet.Tables.Contains("CalibrationTypes") Then

               Dim righe() As DataRow
               righe = deviceDataSet.Tables("CalibrationTypes").Select("Category = 1 AND Validated = true")
               If righe.Length > 0 Then

                  ' The first matching row's ID becomes the descriptor, so row order decides when
                  ' several rows match.
                  descriptorName = righe(0)("ID")

                  If deviceDataSet.Tables.Contains("CalibrationValues") Then

                     Dim x As New System.Data.DataSet
                     x.DataSetName = DeviceKey
                     Dim z1 As DataTable = deviceDataSet.Tables("CalibrationValues").Clone


                     Dim filtro2 As String = ""

                     ' Inside this branch the device is always ELF-oriented, so the filter starts
                     ' non-empty and the Type and CalibrationTypeID clauses are always appended.
                     If ElfOriented Then
                        filtro2 = "(Validated=true)"
                     End If

                     If openCalibrationDescs Then
                        If filtro2 <> "" Then filtro2 += " AND "
                        filtro2 += "(Open=true)"
                     End If

                     If filtro2 <> "" Then
                        filtro2 += " AND "
                        filtro2 += "(Type=1)"
                     End If

                     If filtro2 <> "" Then
                        filtro2 += " AND "
                        ' Single quotes are doubled for DataTable filter syntax, so descriptor A'B
                        ' gives (CalibrationTypeID='A''B'). Without the Open clause the full
                        ' filter reads (Validated=true) AND (Type=1) AND
                        ' (CalibrationTypeID='...').
                        filtro2 = filtro2 & "(CalibrationTypeID='" & descriptorName.Replace("'", "''") & "')"
                     End If

                     CopyTables(deviceDataSet.Tables("CalibrationValues"), z1, filtro2)

                     Dim ListaColonneCalibrationValues() As String = {"FactoryName", "OffsetByte", "Type", "Var_MinEdit", "Var_MaxEdit", "Var_Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Var_ScalingID", "NByte"}
                     Dim zCalibrationValues As DataTable = SelectDistinct(z1, ListaColonneCalibrationValues)
                     zCalibrationValues.TableName = "CalibrationValues"

                     ' Same output renaming as the channel list, plus Var_Format becomes Format.
                     For Each iColumn As DataColumn In zCalibrationValues.Columns
                        Select Case iColumn.ColumnName
                           Case "Var_ScalingID"
                              iColumn.ColumnName = "ScalingID"
                           Case "Var_MinEdit"
                              iColumn.ColumnName = "Minimum"
                           Case "Var_MaxEdit"
                              iColumn.ColumnName = "Maximum"
                           Case "NByte"
                              iColumn.ColumnName = "Size"
                           Case "Var_Format"
                              iColumn.ColumnName = "Format"
                        End Select
                     Next

                     SortDataTable(zCalibrationValues, "FactoryName", " ASC")

                     x.Tables.Add(zCalibrationValues)

                     Try
                        Dim sw As New StringWriter
                        x.WriteXml(sw)
                        calibrationValueList = sw.ToString
                     Catch ex As Exception
                        Return False
                     End Try
                  Else
                     Return False
                  End If
               Else
                  Return False
               End If
            Else
               Return False
            End If
         Else
            Return False
         End If
      Else
         Return False
      End If

      ris = True
      Return ris

   End Function

   Private Function GetMessageManagerName() As String
      Return "ELVENO_ECTDN_SERVER_MSG_MANAGER"
   End Function

   Private Sub InitLineTypes()
      lineTypes = New List(Of String)
      lineTypes.Add("CAN")
      lineTypes.Add("K-LINE")
      lineTypes.Add("ETHERNET")
   End Sub

   ''' <summary>
   ''' The name is upper-cased first, so '_testdevice@efi_' also returns False without resolving.
   ''' </summary>
   Private Function ReadLsbMsb(ByVal deviceName As String) As Boolean
      deviceName = deviceName.ToUpper
      If deviceName = "_TESTDEVICE@EFI_" Then Return False
      Dim DevKey As String = ""
      If ResolveDevice(deviceName, DevKey) Then
         Return activeServerNode.ECTCommObj.DevIDVAR(DevKey).LSBMSB
      End If
      Return False
   End Function

   ''' <summary>
   ''' Reloads deviceDataSet only when DeviceBaseName differs, ignoring case, from the cached base
   ''' name; otherwise it returns True at once.
   ''' </summary>
   Private Function LoadDeviceDataSet(ByVal deviceName As String, ByVal DevKey As String, ByVal DeviceBaseName As String) As Boolean

      Dim elfFlag As Boolean
      Dim openDescs As Boolean

      'devo ricaricare la struttura della variabile membro come base solo se l'ultimo file richiesto era diverso da quello attuale
      If loadedDeviceBaseName.ToLower <> DeviceBaseName.ToLower Then

         ' The previous dataset is disposed first, so only one device dataset is held at a time.
         If deviceDataSet IsNot Nothing Then

            deviceDataSet.Dispose()
            deviceDataSet = Nothing

         End If

         'lo ricarico
         deviceDataSet = New System.Data.DataSet
         ' Reads the device's complete-form file into the new dataset; openDescs comes back from
         ' this call and becomes the open-descriptors flag.
         If Not sharedData.MyReadXML_device_MACRO(Nothing, remoteDeviceInterface, alterDeviceMode, deviceDataSet, sharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(deviceName), elfFlag, 0, False, False, 0, 0, True, openDescs, False, False) Then
            ' On failure the cache names are left as they were, and ResolveDevice then clears
            ' them.
            Return False
         Else
            openCalibrationDescs = openDescs
            loadedDeviceKey = DevKey
            loadedDeviceBaseName = DeviceBaseName

            'INIZIO  AGGIUNTA LowSpeedDownload per scaricamento a velocità limitata
            Dim t As DataTable = deviceDataSet.Tables("TabCan")
            ' A TabCan table without a LowSpeedDownload column gets one, with row 0 set to False,
            ' so the read below always finds a value; TabCan must have at least one row.
            If Not t.Columns.Contains("LowSpeedDownload") Then
               Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(deviceDataSet, "TabCan", "LowSpeedDownload", 1, 0, Nothing)
               t.Rows(0)("LowSpeedDownload") = False
            End If

            ' Only row 0 counts; DownloadMemory passes this flag to every memory download.
            lowSpeedDownload = t.Rows(0)("LowSpeedDownload")
            'FINE  AGGIUNTA LowSpeedDownload per scaricamento a velocità limitata
            Return True
         End If
      End If

      'il DS era già stato caricato
      Return True

   End Function

   ''' <summary>
   ''' Maps a device name to its device key and makes sure that device's dataset is the cached one.
   ''' Checks run in order: cached base name, cached key, existence in the device database, then the
   ''' base name from the complete-form path; only when all of them miss is the dataset loaded.
   ''' </summary>
   Private Function ResolveDevice(ByVal deviceName As String, ByRef DevKey As String) As Boolean

      deviceName = deviceName.ToUpper.Trim

      ' The upper-cased name may match either the base name or the key here, so a call with the
      ' key after one with the base name hits the cache without touching the database.
      If deviceDataSet IsNot Nothing Then
         'già caricato in precedenza
         If loadedDeviceBaseName.ToUpper = deviceName Then
            DevKey = loadedDeviceKey
            Return True
         End If
         If loadedDeviceKey.ToUpper = deviceName Then
            DevKey = loadedDeviceKey
            Return True
         End If
      End If

      ' Unknown devices fail here with an empty key and leave the cache untouched.
      If sharedData.GetDevice_BaseIndex(deviceName) = -1 Then
         DevKey = ""
         Return False
      End If

      ' The key comes from the base-form file name and the cache name from the complete-form file
      ' name, both without extension and upper-cased, so names that share a complete form share
      ' the cached dataset.
      DevKey = System.IO.Path.GetFileNameWithoutExtension(sharedData.GetDevice_MainDevice_BaseFormFullPath_FromUnknown(deviceName)).ToUpper
      Dim DeviceBaseName As String = System.IO.Path.GetFileNameWithoutExtension(sharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(deviceName)).ToUpper

      'gia' caricato... in precedenza
      If deviceDataSet IsNot Nothing Then
         If loadedDeviceBaseName.ToUpper = DeviceBaseName Then
            DevKey = loadedDeviceKey
            Return True
         End If
      End If

      'lo devo caricare....
      If Not LoadDeviceDataSet(deviceName, DevKey, DeviceBaseName) Then
         'c'e' stato un errore di caricamento dell'ELF.... forzo un errore

         'lo dispongo
         deviceDataSet.Dispose()
         ' A failed load drops the partly read dataset and clears the cache state, so the next
         ' call loads from scratch.
         deviceDataSet = Nothing
         'azzero le variabili di stato
         openCalibrationDescs = False
         loadedDeviceKey = ""
         loadedDeviceBaseName = ""

         'errore
         Return False

      Else

         Dim caratteristiche As String = ""
         Dim propertiesFlag As Boolean = False
         If activeServerNode IsNot Nothing Then
            ' After a successful load, device properties are fetched through the node's
            ' communication object using the forced static-table flag and the open-descriptors
            ' flag.
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(sharedData, activeServerNode.ECTCommObj, lineTypes, True, propertiesFlag, True, staticTableReadForced, deviceDataSet, openCalibrationDescs, sharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(deviceName), caratteristiche)
            Return True
         Else
            ' Without an active node this returns False, but the dataset just loaded stays cached,
            ' so a repeated call with the same name passes the cache checks above.
            Return False
         End If

      End If

   End Function

   ''' <summary>
   ''' ReDim without Preserve discards the earlier channel objects, so a single-channel call always
   ''' builds and initializes a fresh channel.
   ''' </summary>
   Private Function InitSingleChannel(ByVal deviceName As String, ByVal DevKey As String, ByVal ECTChannelName As String) As Boolean
      ReDim channels(0)
      Return InitChannel(0, deviceName, DevKey, ECTChannelName)
   End Function

   ''' <summary>
   ''' Creates the channel object at index if it is missing, and re-initializes it only when its
   ''' name or device key differs from the request; a repeated request reuses the earlier decoding.
   ''' </summary>
   Private Function InitChannel(ByVal index As Integer, ByVal deviceName As String, ByVal DevKey As String, ByVal ECTChannelName As String) As Boolean

      Dim DecodeERROR As Boolean = False

      If activeServerNode Is Nothing Then
         'non c'e' un server.. client
         Return False
      End If

      If channels(index) Is Nothing Then
         channels(index) = New OnTheFlyChannel(activeServerNode.ECTCommObj)
      End If

      ' A leading '*' is dropped only when the rest is numeric: '*42' becomes '42', while '*A' and
      ' '*' stay as given.
      If ECTChannelName.StartsWith("*") And ECTChannelName.Length > 1 Then
         If IsNumeric(ECTChannelName.Substring(1)) Then
            ECTChannelName = ECTChannelName.Substring(1)
         End If
      End If

      If channels(index).TemporaryChannelID <> ECTChannelName Or channels(index).GetDeviceName <> DevKey Then
         'aperto ma necessita un altra inizializzazione....
         Dim ElfOriented As Boolean = activeServerNode.ECTCommObj.DevIDVAR(DevKey).ElfOriented
         Dim myClassID As String = sharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceName)
         If channels(index).InitAsChannel(ECTChannelName, deviceDataSet, myClassID, ElfOriented, communicationStarted) Then
            ' A channel that initializes but reports a size of zero or less counts as a decode
            ' error.
            If channels(index).GetNBytes <= 0 Then
               DecodeERROR = True
            End If
         Else
            'non lo ho forzato lo ha inizializzato il file dati... ma tanto può generare errore
            DecodeERROR = True
         End If
      End If

      Return Not DecodeERROR

   End Function

   ''' <summary>
   ''' ReDim Preserve keeps the channel objects at indexes that still exist, so a name repeated at
   ''' the same position is not decoded again. Every name is tried even after one fails, and the
   ''' result is False if any of them failed.
   ''' </summary>
   Private Function InitChannels(ByVal deviceName As String, ByVal DevKey As String, ByVal ECTChannelName() As String) As Boolean

      Dim DecodeERROR As Boolean = False

      'aggiorniamo i riferimenti in memoria
      ReDim Preserve channels(ECTChannelName.Length - 1)

      For sc1 As Integer = 0 To ECTChannelName.Length - 1
         If Not InitChannel(sc1, deviceName, DevKey, ECTChannelName(sc1)) Then
            DecodeERROR = True
         End If
      Next

      Return Not DecodeERROR

   End Function

   ''' <summary>
   ''' Unlike InitSingleChannel it does not resize channels; it reuses or re-initializes the object
   ''' at index 0.
   ''' </summary>
   Private Function InitSingleCalibrationVariable(ByVal deviceName As String, ByVal DevKey As String, ByVal DescriptorName As String, ByVal CalibrationVariableName As String) As Boolean
      Return InitCalibrationVariable(0, deviceName, DevKey, DescriptorName, CalibrationVariableName)
   End Function

   ''' <summary>
   ''' Same reuse rules as InitChannels, but each entry is decoded as a calibration value under
   ''' DescriptorName.
   ''' </summary>
   Private Function InitCalibrationVariables(ByVal deviceName As String, ByVal DevKey As String, ByVal DescriptorName As String, ByVal CalibrationVariableName() As String) As Boolean

      Dim DecodeERROR As Boolean = False

      'aggiorniamo i riferimenti in memoria
      ReDim Preserve channels(CalibrationVariableName.Length - 1)

      For sc1 As Integer = 0 To CalibrationVariableName.Length - 1

         If Not InitCalibrationVariable(sc1, deviceName, DevKey, DescriptorName, CalibrationVariableName(sc1)) Then
            DecodeERROR = True
         End If

      Next

      Return Not DecodeERROR

   End Function

   ''' <summary>
   ''' Mirrors InitChannel but decodes the name as a calibration value under DescriptorName; the
   ''' reuse test compares the variable name and the device key.
   ''' </summary>
   Private Function InitCalibrationVariable(ByVal index As Integer, ByVal deviceName As String, ByVal DevKey As String, ByVal DescriptorName As String, ByVal CalibrationVariableName As String) As Boolean

      Dim DecodeERROR As Boolean = False

      If activeServerNode Is Nothing Then
         'non c'e' un server.. client
         Return False
      End If

      If channels(index) Is Nothing Then
         channels(index) = New OnTheFlyChannel(activeServerNode.ECTCommObj)
      End If

      If channels(index).TemporaryChannelID <> CalibrationVariableName Or channels(index).GetDeviceName <> DevKey Then

         'aperto ma necessita un altra inizializzazione....
         Dim ElfOriented As Boolean = activeServerNode.ECTCommObj.DevIDVAR(DevKey).ElfOriented
         Dim myClassID As String = sharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceName)
         If channels(index).InitAsELFOrientedCalibrationValue(DescriptorName, CalibrationVariableName, deviceDataSet, myClassID, ElfOriented, communicationStarted) Then
            If channels(index).GetNBytes <= 0 Then
               DecodeERROR = True
            End If
         Else
            'non lo ho forzato lo ha inizializzato il file dati... ma tanto può generare errore
            DecodeERROR = True
         End If
      End If

      Return Not DecodeERROR

   End Function

#End Region

#Region "function note communication"

   ''' <summary>
   ''' LanciaServer runs on every call, while initialization runs only while communicationStarted is
   ''' False; once communication is up, later calls return True after the launch step.
   ''' </summary>
   Private Function StartServerCommunication(ByVal serverNode As ECTServerNode, ByVal ClientNameModifier As String) As Boolean

      Try
         ' A False from LanciaServer stops here, but an exception is only logged and
         ' initialization is still tried.
         If Not serverNode.ECTCommObj.LanciaServer Then
            Return False
         End If
      Catch ex As Exception
         SendDebugMessage(0, "An error occurred while trying to launch ECUCommServer")
      End Try

      If Not communicationStarted Then

         Try
            ' ClientNameModifier is passed to the server's initialization; an exception leaves
            ' communicationStarted False and leads to the False return below.
            communicationStarted = serverNode.ECTCommObj.SCO_InitComunicazione(ClientNameModifier)
         Catch ex As Exception
            SendDebugMessage(0, "An error occurred while trying to initi communication")
         End Try

         '2014.10.16
         If Not communicationStarted Then
            SendDebugMessage(0, "Communication not initialized")
            Return False
         End If

         Dim ipTxt As String = ""
         If serverNode.ECTCommObj IsNot Nothing Then
            ipTxt = serverNode.ECTCommObj.Server_IP
         End If

         SendDebugMessage(0, "communication has been started between ECTSERVER and communication server at " & ipTxt)
      End If

      Return True

   End Function

   Private Function CloseCommunication() As Boolean

      ' communicationStarted is cleared whatever the node returns, so the next ConnectECServer
      ' initializes again.
      Dim ris As Boolean = False

      'se la comm non era aperta... CIAONE!!!!
      If Not communicationStarted Then
         Return False
      End If

      If activeServerNode Is Nothing Then
         ris = False
      Else
         Try
            ris = activeServerNode.CloseCommunicationWithTheNode
         Catch
            ris = False
         End Try
      End If

      LogMessage("communication has been closed")

      communicationStarted = False

      Return ris

   End Function

   Private Function IsClientConnected(ByVal forcereadparameter As Boolean) As Boolean

      ' Returns False when no node has been chosen.
      If activeServerNode Is Nothing Then
         Return False
      End If

      'torna true o false
      Return activeServerNode.ECTCommObj.SCO_IlClientEstConnessoAlServer(forcereadparameter)

   End Function

#End Region

#Region "function note per la lettura/scrittura della memoria"

#Region "stats"

   ''' <summary>
   ''' An address is available only after communication has started; otherwise address is left
   ''' unchanged and the result is False.
   ''' </summary>
   Private Function ReadStaticTableAddressCore(ByVal deviceName As String, ByRef address As Long) As Boolean

      deviceName = deviceName.ToUpper

      Dim devkey As String = ""
      If ResolveDevice(deviceName, devkey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If GetStaticTableStartAddress(devkey, address) Then
            Return True
         Else
            Return False
         End If
      End If
      Return False

   End Function

#End Region

#Region "canale"

   ''' <summary>
   ''' The address comes back as text from the channel's read-only address value.
   ''' </summary>
   Private Function ReadChannelAttributesCore(ByVal deviceName As String, ByVal channelName As String, ByRef addressText As String, ByRef size As Integer, ByRef signedType As Boolean, ByRef floatType As Boolean) As Boolean

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleChannel(deviceName, DevKey, channelName) Then

            addressText = channels(0).GetFullAddress.ReadOnlyAddressValue
            size = channels(0).GetNBytes
            signedType = channels(0).GetValueIsSigned
            floatType = channels(0).GetValueIsFloat

            Return True

         Else
            Return False
         End If
      End If
      Return False

   End Function

   Private Function ReadChannelStringCore(ByVal deviceName As String, ByVal channelName As String, ByRef result As String) As Boolean

      deviceName = deviceName.ToUpper

      ' '#' is the failure marker, kept by every path that does not read a value.
      result = "#"
      Dim numericResult As Double = 0

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleChannel(deviceName, DevKey, channelName) Then
            If ReadSingleChannel(result, numericResult) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If

      Return False

   End Function

   Private Function ReadChannelDoubleCore(ByVal deviceName As String, ByVal channelName As String, ByRef result As Double) As Boolean

      deviceName = deviceName.ToUpper
      Dim textResult As String = "#"
      result = 0

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleChannel(deviceName, DevKey, channelName) Then
            If ReadSingleChannel(textResult, result) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If

      Return False

   End Function
#End Region

#Region "array"

   ''' <summary>
   ''' When channel setup fails, every result slot becomes '#'; when resolution fails, result is
   ''' left as passed.
   ''' </summary>
   Private Function ReadChannelStringArrayCore(ByVal DeviceName As String, ByVal channelname() As String, ByRef result() As String) As Boolean

      DeviceName = DeviceName.ToUpper

      Dim DeviceKey As String = ""
      Dim ris As Boolean
      Dim newdoublelist(-1) As Double

      If ResolveDevice(DeviceName, DeviceKey) Then

         'e se parlassimo solo quello che usiamo effettivamente?

         If InitChannels(DeviceName, DeviceKey, channelname) Then
            ris = ReadChannelArray(result, newdoublelist)
         Else
            For sc1 As Integer = 0 To result.Length - 1
               result(sc1) = "#"
            Next
            ris = False
         End If

      Else
         ris = False
      End If

      Return ris

   End Function
#End Region
   ''' <summary>
   ''' Numeric twin of the string-array helper: slots become 0 when channel setup fails.
   ''' </summary>
   Private Function ReadChannelDoubleArrayCore(ByVal DeviceName As String, ByVal channelname() As String, ByRef result() As Double) As Boolean

      DeviceName = DeviceName.ToUpper

      Dim DeviceKey As String = ""
      Dim ris As Boolean
      Dim newstringlist(-1) As String

      If ResolveDevice(DeviceName, DeviceKey) Then

         'e se parlassimo solo quello che usiamo effettivamente?

         If InitChannels(DeviceName, DeviceKey, channelname) Then
            ris = ReadChannelArray(newstringlist, result)
         Else
            For sc1 As Integer = 0 To result.Length - 1
               result(sc1) = 0
            Next
            ris = False
         End If

      Else
         ris = False
      End If

      Return ris

   End Function

#Region "calibration variable"

#Region "normal"
   Private Function ReadCalibrationVariableCore(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByRef stringResult As String, ByRef doubleResult As Double) As Boolean

      deviceName = deviceName.ToUpper
      ' Both outputs are preset to the failure values 0 and '#' before resolution.
      doubleResult = 0
      stringResult = "#"

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleCalibrationVariable(deviceName, DevKey, descriptorName, calibrationVariableName) Then
            If ReadSingleChannel(stringResult, doubleResult) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If

      Return False

   End Function
#End Region

#Region "array"

#Region "normal"
   ''' <summary>
   ''' The output arrays are left untouched when resolution or setup fails.
   ''' </summary>
   Private Function ReadCalibrationVariableArrayCore(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationVariableNames() As String, ByRef stringResults() As String, ByRef doubleResults() As Double) As Boolean

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then

         'e se parlassimo solo quello che usiamo effettivamente?

         If InitCalibrationVariables(deviceName, DevKey, descriptorName, calibrationVariableNames) Then
            Return ReadChannelArray(stringResults, doubleResults)
         Else
            Return False
         End If

      End If

      Return False

   End Function

#End Region
#End Region

#End Region

#Region "see modtk60"

   ''' <summary>
   ''' Resolves only to obtain the device key; no channel is involved, and the buffer is written as
   ''' given.
   ''' </summary>
   Private Function WriteMemoryAreaCore(ByVal deviceName As String, ByVal address As ULong, ByVal areaSize As Integer, ByVal buffer() As Byte, ByVal maxSize As Integer, ByVal pauseMs As Integer) As Boolean

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         Return WriteBuffer(DevKey, address, areaSize, buffer, maxSize, pauseMs)
      End If

      Return False

   End Function

   Private Function ReadMemoryAreaCore(ByVal deviceName As String, ByVal address As ULong, ByVal areaSize As UInteger, ByRef result() As Byte) As Boolean

      deviceName = deviceName.ToUpper

      ' result is emptied first, so any failure returns an empty array.
      ReDim result(-1)

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         Return DownloadMemory(DevKey, address, areaSize, result)
      End If

      Return False

   End Function
#End Region

   ''' <summary>
   ''' Fails when the channel cannot be decoded; otherwise it downloads areaSize bytes from the
   ''' channel's address, whatever the channel's own size.
   ''' </summary>
   Private Function ReadChannelMemoryAreaCore(ByVal deviceName As String, ByVal channelName As String, ByVal areaSize As UInteger, ByRef result() As Byte) As Boolean

      deviceName = deviceName.ToUpper

      ReDim result(-1)

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then

         If InitSingleChannel(deviceName, DevKey, channelName) Then
            Return DownloadMemory(DevKey, channels(0).GetFullAddress.ReadOnlyAddressValue, areaSize, result)
         End If

         Return False

      End If

      Return False

   End Function

#End Region

#Region "cpp"

   ''' <summary>
   ''' Reads channels(0) straight from the device and formats the value by channel type. It returns
   ''' the server's read result, which can be True while the text is '#' because decoding failed.
   ''' </summary>
   Private Function ReadSingleChannel(ByRef textValue As String, ByRef numericValue As Double) As Boolean

      Dim readTimestamp As ULong
      Dim readStatus As Integer

      textValue = "#"
      numericValue = 0

      Dim buffer() As Byte = {}

      If activeServerNode Is Nothing Then
         Return False
      End If

      ' The server fills buffer with the channel's bytes; the status and timestamp are not used
      ' further.
      Dim readOk As Boolean = activeServerNode.ECTCommObj.SCO_ReadDataCAN(communicationStarted, channels(0).GetDeviceName, channels(0).GetFullAddress.ReadOnlyAddressValue, channels(0).GetNBytes, readStatus, readTimestamp, buffer)

      If readOk Then

         channels(0).AssegnaValoreDaBuffer(buffer)

         ' GetUEsitoUltimaLettura reports whether the assigned buffer decoded; when it is False
         ' both outputs stay at '#' and 0.
         If channels(0).GetUEsitoUltimaLettura Then

            Select Case channels(0).GetChannelType
               ' Type 1280 is shown as hex in the device's byte order, and types 512 and 768 use
               ' False as the order flag, with 768 then turned into a binary digit string. Type
               ' 1024 gives the channel's text, and every other type gives both text and number.
               Case 1280
                  Dim hexText As String = FromOneBasedByteArrayToHexString(channels(0).GetNBytes, activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB, buffer)
                  textValue = "0x" & hexText
                  numericValue = 0
               Case 512
                  Dim hexText As String = FromOneBasedByteArrayToHexString(channels(0).GetNBytes, False, buffer)
                  textValue = "0x" & hexText
                  numericValue = 0
               Case 768
                  Dim hexText As String = FromOneBasedByteArrayToHexString(channels(0).GetNBytes, False, buffer)
                  textValue = BIN_FROM_HEX(hexText)
                  numericValue = 0
               Case 1024
                  textValue = channels(0).GetUltimoValoreStringaLetto
                  numericValue = 0
               Case Else
                  textValue = channels(0).GetUltimoValoreStringaLetto
                  numericValue = channels(0).GetUltimoValoreNumericoLetto
            End Select

         Else
            textValue = "#"
            numericValue = 0
         End If

      Else
         ' A failed read clears the channel's stored value.
         channels(0).AzzeraValore()
         textValue = "#"
         numericValue = 0
      End If

      Return readOk

   End Function

   ''' <summary>
   ''' Reads every entry of channels with one request per device. Each valid channel queues its
   ''' bytes in addressRanges, ReadMemoryWindows sends the requests and fills memoryCells, and then
   ''' each channel's bytes are copied back and decoded. It always returns True; per-channel
   ''' failures show up as '#' and 0.
   ''' </summary>
   Private Function ReadChannelArray(ByRef stringValues() As String, ByRef doubleValues() As Double) As Boolean

      Dim ris As Boolean = True

      ' State from the previous call is discarded; 2001 range slots are allocated up front, and
      ' AddAddressRange grows the array when needed.
      ReDim memoryCells(0)
      ReDim addressRanges(2000)

      Dim readStates As New Dictionary(Of String, DeviceReadState)

      addressRangeCount = 0

      ' The output arrays are only enlarged, never shrunk; because they are ByRef all the way from
      ' the public method, the caller sees the resized array.
      If stringValues.Length < channels.Length Then
         Array.Resize(stringValues, channels.Length)
      End If

      If doubleValues.Length < channels.Length Then
         Array.Resize(doubleValues, channels.Length)
      End If

      For sc1 As Integer = 0 To channels.Length - 1
         stringValues(sc1) = "#"
         doubleValues(sc1) = 0
         ' Invalid channels queue nothing and are later reported as '#' and 0.
         If channels(sc1).IsValid Then
            AddAddressRange(readStates, channels(sc1).GetDeviceName, addressRanges, addressRangeCount, channels(sc1).GetFullAddress.ReadOnlyAddressValue, channels(sc1).GetNBytes)
         End If
      Next

      ReadMemoryWindows(addressRangeCount, readStates, memoryCells)

      For sc1 As Integer = 0 To channels.Length - 1

         If channels(sc1).IsValid Then

            If TryGetChannelBuffer(readStates, memoryCells, channels(sc1).GetDeviceName, channels(sc1).GetFullAddress.ReadOnlyAddressValue, channels(sc1).GetNBytes, readBuffer) Then

               channels(sc1).AssegnaValoreDaBuffer(readBuffer)

               If channels(sc1).GetUEsitoUltimaLettura Then
                  If channels(sc1).GetValueIsString Then
                     stringValues(sc1) = channels(sc1).GetUltimoValoreStringaLetto
                     doubleValues(sc1) = 0
                  Else
                     Dim numericValue As Double = channels(sc1).GetUltimoValoreNumericoLetto
                     ' Formats with up to six decimals and no grouping, then turns a comma decimal
                     ' separator into a dot: 12.5 gives '12.5' in any culture, and 3 gives '3'.
                     stringValues(sc1) = Replace(Format(numericValue, "##############0.######"), ",", ".")
                     doubleValues(sc1) = numericValue
                  End If
               Else
                  stringValues(sc1) = "#"
                  doubleValues(sc1) = 0
               End If

            Else
               channels(sc1).AzzeraValore()
               stringValues(sc1) = "#"
               doubleValues(sc1) = 0
            End If

         Else
            channels(sc1).AzzeraValore()
            stringValues(sc1) = "#"
            doubleValues(sc1) = 0
         End If

      Next

      Return ris

   End Function

#Region "stats"

   ''' <summary>
   ''' Returns False without asking the node until communication has started.
   ''' </summary>
   Private Function GetStaticTableStartAddress(ByVal deviceKey As String, ByRef address As Long) As Boolean

      Dim ris As Boolean = False

      If communicationStarted Then

         If activeServerNode Is Nothing Then
            Return False
         End If

         Dim retAddress As CalneZa.AddressS
         retAddress = activeServerNode.ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(communicationStarted, deviceKey, False, True)
         If retAddress.IsOK Then
            address = retAddress.ReadOnlyAddressValue
            ris = True
         End If

      End If

      Return ris

   End Function

#End Region

#Region "lookups"

   ''' <summary>
   ''' Gives data only when the device's read was reported complete; the key exists because
   ''' AddAddressRange registered the device of every valid channel.
   ''' </summary>
   Private Function TryGetChannelBuffer(ByRef readStates As Dictionary(Of String, DeviceReadState), ByRef cells() As MemoryCell, ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByRef buffer() As Byte) As Boolean

      If address < 0 Then
         Return False
      End If

      If readStates(deviceKey).AllChannelsWorking Then
         FillChannelBuffer(readStates, cells, deviceKey, address, size, buffer)
         Return True
      End If

      Return False

   End Function

   ''' <summary>
   ''' Searches the device's window for the cell at the channel's start address and copies size
   ''' consecutive cells into buffer(1..size). If the address is not found, buffer stays all zeros
   ''' with length size + 1.
   ''' </summary>
   Private Sub FillChannelBuffer(ByRef readStates As Dictionary(Of String, DeviceReadState), ByRef cells() As MemoryCell, ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByRef buffer() As Byte)

      ReDim buffer(size)

      Dim sc1 As Long
      Dim sc2 As Long
      Dim lastCell As Long = UBound(cells)

      Dim firstCell As Long = readStates(deviceKey).FirstIndex
      For sc1 = firstCell To readStates(deviceKey).LastIndex
         If cells(sc1).Address = address Then
            ' The size prefix must fit in one byte: size 4 gives buffer(0) = 4, while size 300
            ' gives 0.
            If size < 256 Then
               buffer(0) = CByte(size)
            Else
               buffer(0) = 0
            End If
            For sc2 = 1 To size
               ' Copying stops at the last cell, and the remaining buffer bytes stay 0.
               If sc1 + sc2 - 1 <= lastCell Then
                  buffer(sc2) = cells(sc1 + sc2 - 1).Value
               End If
            Next
            Exit Sub
         End If
      Next

   End Sub

   ''' <summary>
   ''' Queues one range entry per byte: address 0x2000 with size 3 adds (0x2000,0x2002),
   ''' (0x2001,0x2002) and (0x2002,0x2002). rangeCount is shared by all devices and is incremented
   ''' before use, so entries start at index 1.
   ''' </summary>
   Private Sub AddAddressRange(ByRef readStates As Dictionary(Of String, DeviceReadState), ByVal deviceKey As String, ByRef ranges() As DeviceAddressRange, ByRef rangeCount As Integer, ByVal address As ULong, ByVal size As Integer)
      If Not readStates.ContainsKey(deviceKey) Then
         ' A new device starts from a zeroed state.
         readStates.Add(deviceKey, Nothing)
      End If
      ' When this device's running count plus size exceeds the upper bound, the bound becomes
      ' twice the old bound plus size, so 2000 becomes 4005 for size 5.
      If readStates(deviceKey).RangeCount + size > UBound(ranges) Then
         ReDim Preserve ranges(UBound(ranges) * 2 + size)
      End If
      Dim sc1 As Long
      Dim c8 As Long

      c8 = readStates(deviceKey).RangeCount + 1
      Dim imax As Long = c8 + size - 1
      For sc1 = c8 To imax

         rangeCount += 1

         ranges(rangeCount).StartAddress = address + (sc1 - c8)
         ranges(rangeCount).EndAddress = address + (imax - c8)
         ranges(rangeCount).DeviceName = deviceKey

      Next

      Dim currentState As DeviceReadState

      ' A structure read from a Dictionary is a copy, so the state is changed in a local variable
      ' and stored back.
      currentState = readStates(deviceKey)
      currentState.BaseCanId = activeServerNode.ECTCommObj.DevIDVAR(deviceKey).AnswerBaseCANId_Application
      currentState.RangeCount = readStates(deviceKey).RangeCount + size
      readStates(deviceKey) = currentState

   End Sub

   ''' <summary>
   ''' Gathers each device's queued bytes into one request per device, then rebuilds cells so that
   ''' each device's bytes sit in one contiguous one-based window described by FirstIndex and
   ''' LastIndex.
   ''' </summary>
   Private Sub ReadMemoryWindows(ByVal rangeCount As Integer, ByRef readStates As Dictionary(Of String, DeviceReadState), ByRef cells() As MemoryCell)

      Dim locationCount As Integer = 0
      Dim deviceCount As Integer = 0

      'ciascun device si puo' avere più canali richiesti
      'poichè una istruzione opera su un singolo canale in maniera atomica, raccolgo le richieste per Device le sommo
      'per poi effettuare una unica richiesta atomica per device
      'Questo procedimento permette un notevole incremento delle prestazioni di accesso sequenziale alla memoria in
      'ECUCOMMSERVER e il conseguente aumento della durata di conservazione dei dati memorizzati


      Dim rangeIndex As Integer
      Dim locationIndex As Integer = 1
      Dim deviceIndex As Short
      Dim oldkey As String = ""
      deviceIndex = 1

      '1buffer
      Dim varLocations As ID11BIT_NAMED_DeviceVarLocation() = New ID11BIT_NAMED_DeviceVarLocation(0) {}
      '2device
      Dim deviceInfos As ID11BIT_NAMED_DeviceShortInfoExtended() = New ID11BIT_NAMED_DeviceShortInfoExtended(0) {}

      ' The keys are copied first because readStates entries are reassigned inside the loop, and
      ' assigning through the indexer while enumerating Keys would throw.
      Dim deviceKeys As New List(Of String)
      For Each s As String In readStates.Keys
         deviceKeys.Add(s)
      Next
      For Each s As String In deviceKeys

         ' For each device with queued bytes, varLocations grows by that device's byte count and
         ' deviceInfos by one slot; index 0 of both stays unused.
         If readStates(s).RangeCount > 0 Then

            'incremento la taglia del vettore della memoria
            ReDim Preserve varLocations(UBound(varLocations) + readStates(s).RangeCount)
            ReDim Preserve deviceInfos(deviceIndex)

            'chiave come ECUNAME

            For rangeIndex = 1 To rangeCount

               ' Every queued byte of this device is copied in queue order, so one device's
               ' locations are contiguous.
               If addressRanges(rangeIndex).DeviceName = s Then
                  varLocations(locationIndex).Devicename = s
                  varLocations(locationIndex).DLV.idDevice = activeServerNode.ECTCommObj.DevIDVAR(s).AskBaseCANId_Application_IDEFI
                  varLocations(locationIndex).DLV.MemAddr = addressRanges(rangeIndex).StartAddress
                  varLocations(locationIndex).DLV.MemAddrEnd = addressRanges(rangeIndex).EndAddress
                  varLocations(locationIndex).DLV.Value = 0

                  locationCount = locationCount + 1

                  locationIndex = locationIndex + 1
               End If

            Next

            'accodo le informazioni sul device conscio della progressiva richiesta
            deviceInfos(deviceIndex).Devicename = s
            ' Non-CAN lines get the base id multiplied by 8, so 0x10 becomes 0x80; CAN lines use
            ' it unchanged.
            deviceInfos(deviceIndex).DSIE.idDevice = activeServerNode.ECTCommObj.DevIDVAR(s).AskBaseCANId_Application_IDEFI

            '18:46 11/02/2016
            If activeServerNode.ECTCommObj.DevIDVAR(s).LineString_Application = "CAN" Then
               deviceInfos(deviceIndex).DSIE.baseCANId = readStates(s).BaseCanId
            Else
               deviceInfos(deviceIndex).DSIE.baseCANId = readStates(s).BaseCanId * 8
            End If

            deviceInfos(deviceIndex).DSIE.maskCANId = readStates(s).MaskCanId
            deviceInfos(deviceIndex).DSIE.protVers = readStates(s).ProtocolVersion
            ' Cleared here; the server's reply sets it for each device.
            deviceInfos(deviceIndex).DSIE.AllMyChannelsAreWorking = 0
            deviceIndex = deviceIndex + 1
         Else
            '2014.05.15 inserite le seguenti due istruzioni che precedentmente non vi erano
            Dim currentState As DeviceReadState

            ' A device with nothing to read counts as working, so lookups for it do not fail.
            currentState = readStates(s)
            currentState.AllChannelsWorking = True
            readStates(s) = currentState

         End If

      Next

      ' Trims the location array to exactly the used range 1..locationCount.
      ReDim Preserve varLocations(locationCount)
      ' Slot 0 is unused, so the upper bound equals the number of devices with bytes queued.
      deviceCount = UBound(deviceInfos)

      ' Nothing is sent when no bytes or no devices are queued, and cells stays as the caller
      ' sized it.
      If Not (locationCount = 0 Or deviceCount = 0) Then

         ReadDeviceWindows(varLocations, locationCount, deviceInfos, deviceCount)

         If locationCount > 0 Then
            ReDim cells(locationCount)
            oldkey = ""
            deviceIndex = 0
            For locationIndex = 1 To locationCount
               Dim newkey As String = varLocations(locationIndex).Devicename
               ' Devices appear in the same order in varLocations and deviceInfos, so the n-th new
               ' key pairs with deviceInfos(n).
               If oldkey <> newkey Then
                  oldkey = newkey
                  deviceIndex = deviceIndex + 1
                  Dim firstState As DeviceReadState = readStates(newkey)
                  firstState.FirstIndex = locationIndex 'punta al primo delle occorrenze della chiave all'interno dell'array
                  If deviceIndex <= UBound(deviceInfos) Then
                     firstState.AllChannelsWorking = deviceInfos(deviceIndex).DSIE.AllMyChannelsAreWorking <> 0
                  End If
                  readStates(newkey) = firstState
               End If
               cells(locationIndex).Address = varLocations(locationIndex).DLV.MemAddr
               cells(locationIndex).Value = varLocations(locationIndex).DLV.Value
               Dim lastState As DeviceReadState = readStates(newkey)
               lastState.LastIndex = locationIndex 'punta all'ultimo delle occorrenze della chiave all'interno dell'array
               readStates(newkey) = lastState
            Next
         End If
      End If
   End Sub

   ''' <summary>
   ''' Sends one request per device: it copies that device's locations into a one-based shared
   ''' array, lets the node read them, and writes the returned values back into varLocations in the
   ''' same order.
   ''' </summary>
   Private Sub ReadDeviceWindows(ByRef varLocations() As ID11BIT_NAMED_DeviceVarLocation, ByRef locationCount As Integer, ByRef deviceInfos() As ID11BIT_NAMED_DeviceShortInfoExtended, ByVal deviceCount As Integer)

      For sc3 As Integer = 1 To deviceCount

         '2014.01.29
         Dim shortInfoExtendedArray(1) As ID11BIT_SHARED_DeviceShortInfoExtended

         shortInfoExtendedArray(1) = deviceInfos(sc3).DSIE

         ' Sized to the whole location array so any single device fits; only entries 1..foundCount
         ' are sent.
         Dim varLocationArray(UBound(varLocations)) As ID11BIT_SHARED_DeviceVarLocation

         Dim foundCount As Integer = 0
         For sc4 As Integer = 1 To locationCount
            If varLocations(sc4).Devicename = deviceInfos(sc3).Devicename Then
               foundCount = foundCount + 1
               varLocationArray(foundCount) = varLocations(sc4).DLV
            End If
         Next

         Dim canSendMessage As Boolean = True
         Dim canSendTable As Boolean = True

         ' The node sets line and bit rate for the device and reports through the two flags
         ' whether the request may be sent.
         activeServerNode.ECTCommObj.SetLineAndBitRatePerLetturaFinestra(deviceInfos(sc3).Devicename, canSendMessage, canSendTable)

         If canSendMessage And canSendTable Then

            'dirige la richiesta
            activeServerNode.ECTCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(varLocationArray, foundCount, shortInfoExtendedArray, 1)

         Else
            ' When the node refuses, the device is marked as not working and its values stay 0.
            shortInfoExtendedArray(1).AllMyChannelsAreWorking = 0

         End If

         'richiesta di lettura

         deviceInfos(sc3).DSIE = shortInfoExtendedArray(1)

         foundCount = 0
         For sc4 As Integer = 1 To locationCount
            If varLocations(sc4).Devicename = deviceInfos(sc3).Devicename Then
               foundCount = foundCount + 1
               varLocations(sc4).DLV = varLocationArray(foundCount)
            End If
         Next

      Next

   End Sub

#End Region
#Region "canale/dati"
#Region "scrittura lo faccio in multipacchetto"
   ''' <summary>
   ''' Converts each valid channel's value to bytes, sorts all bytes by address, groups consecutive
   ''' addresses into messages of at most 4 bytes, and writes them to the loaded device. Returns
   ''' True if at least one channel produced bytes. A channel that fails conversion is skipped while
   ''' the others are still written, and its flags stay set for the caller.
   ''' </summary>
   Private Function WriteChannels(ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      'visto che la scrittura non parte in concorrenza, la gestisco direttamente qui e non richiamo una lower class
      Dim msgLen As Integer
      'limitato dalla capacità fisica del firmware (max 72 su eth)
      msgLen = 4

      Dim WaitMs As Integer = 0

      If activeServerNode Is Nothing Then
         Return False
      End If

      'init
      Dim msgWritten As Boolean = False

      ' Add throws when two channels place a byte at the same address, so overlapping channels
      ' cannot be written in one call.
      Dim supAddr As New SortedDictionary(Of Long, Byte) 'tiene l'ordine degli indirizzi di memoria

      Dim sc1 As Integer
      Dim numChToWrite As Integer
      Dim singleVal As Double

      For sc1 = 0 To channels.Length - 1

         If channels(sc1).IsValid Then

            Dim hexValue As String = ""

            'converto in binario per essere scritto
            If ConvertValueToHex(channels(sc1), values(sc1), singleVal, hexValue, outOfRange, invalidFormat, invalidVariableSize) Then

               ' The converted hex becomes a one-based buffer of the channel's size, read as
               ' currentBuffer(1..n).
               Dim currentBuffer() As Byte = activeServerNode.ECTCommObj.ONEBASED_BUFFER_FROM_HEX(loadedDeviceKey, hexValue, channels(sc1).GetNBytes)
               Dim channelAddress As AddressS = channels(sc1).GetFullAddress
               If channelAddress.IsOK Then

                  msgWritten = True

                  numChToWrite = channels(sc1).GetNBytes
                  For sc2 As Integer = 1 To numChToWrite
                     Dim Offset As Long
                     Offset = channelAddress.ReadOnlyAddressValue + (sc2 - 1)
                     supAddr.Add(Offset, currentBuffer(sc2))
                  Next

               End If

            End If

         End If

      Next

      If supAddr.Count > 0 Then

         Dim Start As New Dictionary(Of Long, List(Of Byte))
         Dim currentList As New List(Of Byte)
         Dim startAddr As Long = -1
         Dim oldAddr As Long = -1

         For Each Item As KeyValuePair(Of Long, Byte) In supAddr
            Dim currentAddress As Long = Item.Key
            Dim currentByte As Byte = Item.Value

            If startAddr = -1 Then
               startAddr = currentAddress
            End If

            ' A byte joins the current group while addresses stay consecutive. A group closes at 4
            ' bytes, or right after its first byte when it starts at an odd address, so
            ' 0x101..0x104 gives a 1-byte group at 0x101 and a 3-byte group at 0x102. A gap closes
            ' the group and starts a new one.
            If currentList.Count = 0 Or currentAddress = oldAddr + 1 Then
               currentList.Add(currentByte)
               If currentList.Count = msgLen Or startAddr Mod 2 = 1 Then
                  Start.Add(startAddr, currentList)
                  currentList = New List(Of Byte)
                  startAddr = -1
               End If
            Else
               Start.Add(startAddr, currentList)
               currentList = New List(Of Byte)
               startAddr = currentAddress
               currentList.Add(currentByte)
            End If

            oldAddr = currentAddress

         Next

         ' Flushes the last open group.
         If currentList.Count > 0 Then
            Start.Add(startAddr, currentList)
            currentList = New List(Of Byte)
            startAddr = -1
         End If

         supAddr.Clear()

         ' The public Write methods already hold the lock.
         For Each Item As KeyValuePair(Of Long, List(Of Byte)) In Start
            Dim bytearray() As Byte = Item.Value.ToArray
            ' Each group is written at its start address with the same 4-byte limit and no pause.
            activeServerNode.ECTCommObj.WriteCAN_XBasedBuffer(loadedDeviceKey, Item.Key, bytearray, 0, bytearray.Length, msgLen, WaitMs)
         Next

         Start.Clear()

      End If

      Return msgWritten

   End Function

   ''' <summary>
   ''' Accepts only 4-byte and 8-byte channels. The value is unscaled to the raw float, turned into
   ''' bytes, reversed when LSBMSB is False, copied into a one-based buffer, and formatted as hex in
   ''' the device's byte order.
   ''' </summary>
   Private Function FloatValueToHex(ByVal channel As OnTheFlyChannel, ByVal value As Double, ByRef sizeError As Boolean) As String

      sizeError = False

      Dim buffer() As Byte
      Select Case channel.GetNBytes

         Case 4
            Dim singleVal As Single
            singleVal = CSng(value)
            singleVal = (channel.GetDtbScalingOrFormula.scaling).IngToIng_Scaled_to_Orig_X_Single(singleVal, False)
            ' BitConverter produces bytes in the machine's byte order.
            buffer = BitConverter.GetBytes(singleVal)

         Case 8
            Dim doubleVal As Double
            doubleVal = CDbl(value)
            doubleVal = (channel.GetDtbScalingOrFormula.scaling).IngToIng_Scaled_to_Orig_X_Double(doubleVal, False)
            buffer = BitConverter.GetBytes(doubleVal)

         Case Else
            sizeError = True
            Return "0"

      End Select

      If activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB = False Then
         Array.Reverse(buffer)
      End If

      ' Element 0 stays 0 because FromOneBasedByteArrayToHexString reads from index 1.
      Dim oldBuffer(channel.GetNBytes) As Byte

      Array.Copy(buffer, 0, oldBuffer, 1, channel.GetNBytes)

      Dim ris As String = ""
      ' With no device loaded the result is an empty string, which the caller turns into '0x'.
      If loadedDeviceKey <> "" Then
         ris = FromOneBasedByteArrayToHexString(channel.GetNBytes, activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB, oldBuffer)
      End If
      Return ris

   End Function

#End Region

   ''' <summary>
   ''' Chooses an encoding by channel kind (signed, type 1280, 512, 768, 1024, float, then other
   ''' unsigned) and sets hexValue with a 0x prefix and, for most kinds, numericValue. It then
   ''' rejects hex longer than the channel's bytes allow and, for signed or type-0 non-float
   ''' channels, values outside MinEdit..MaxEdit. The flags are only ever set to True here.
   ''' </summary>
   Private Function ConvertValueToHex(ByVal channel As OnTheFlyChannel, ByVal inputValue As String, ByRef numericValue As Double, ByRef hexValue As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      If channel.GetValueIsSigned Then

         Dim laL As String

         laL = inputValue
         ' A comma decimal is turned into a dot because Val reads only dots, so '-1,5' parses as
         ' -1.5 rather than -1.
         SostituisciStringa(laL, ",", ".")

         numericValue = Val(laL)
         Dim binValue As ULong = channel.GetDtbScalingOrFormula.scaling.Ingtobin_X(numericValue, channel.GetNBytes, True, False)
         ' The raw value is accepted only if converting it back keeps the sign of the input;
         ' otherwise hexValue keeps the value the caller passed in.
         If Math.Sign(channel.GetDtbScalingOrFormula.scaling.Bintoing_X(binValue, channel.GetNBytes, True)) = Math.Sign(numericValue) Then
            hexValue = "0x" & HEX_From_Dec(binValue)
         End If

      ElseIf channel.GetChannelType = 1280 Then

         Dim laL As String

         Try
            ' Val reads the leading number and Hex formats it, so '255' gives '0xFF'; Val also
            ' accepts '&HFF'.
            laL = "0x" & Hex(Val(inputValue))
         Catch
            invalidFormat = True
            Return False
         End Try

         ' Fewer than three characters means there are no digits after the prefix.
         If Len(laL) < 3 Then
            invalidFormat = True
            Return False
         End If

         If Len(laL) > 1 Then
            If Left(UCase(laL), 2) <> "0X" Then
               invalidFormat = True
               Return False
            End If
         End If

         'mi occupo solo dei dati in esadecimale
         If caratteri_proibiti(UCase(Right(laL, Len(laL) - 2)), "0123456789ABCDEF") Then
            invalidFormat = True
            Return False
         End If

         ' For type 1280 the digits are kept unchanged and numericValue is not updated.
         Dim s_parametroaString As String = Right(laL, Len(laL) - 2)

         hexValue = "0x" & s_parametroaString

      ElseIf channel.GetChannelType = 512 Then

         Dim laL As String

         Try
            laL = "0x" & Hex(Val(inputValue))
         Catch
            invalidFormat = True
            Return False
         End Try

         If Len(laL) < 3 Then
            invalidFormat = True
            Return False
         End If

         If Len(laL) > 1 Then
            If Left(UCase(laL), 2) <> "0X" Then
               invalidFormat = True
               Return False
            End If
         End If

         'mi occupo solo dei dati in esadecimale
         If caratteri_proibiti(UCase(Right(laL, Len(laL) - 2)), "0123456789ABCDEF") Then
            invalidFormat = True
            Return False
         End If

         Dim s_parametroaString As String = Right(laL, Len(laL) - 2)

         If loadedDeviceKey <> "" Then
            '2014.10.21
            If activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB Then
               ' With LSBMSB set, byte pairs are reversed, so '1234' becomes '3412'.
               s_parametroaString = SwapBytes(s_parametroaString)
            End If
         End If

         hexValue = "0x" & s_parametroaString

         ' numericValue is read back from the hex after any swap.
         numericValue = ValEsa(hexValue)

      ElseIf channel.GetChannelType = 768 Then

         'disposto a trattamento come stringa naturale
         'se ho 3 byte si tagliano eventuali superiori a 23bit

         Dim laL As String

         Try
            laL = "0x" & Hex(Val(inputValue))
         Catch
            invalidFormat = True
            Return False
         End Try

         ' Type 768 has no prefix or digit checks beyond this one.
         If laL = "" Then
            invalidFormat = True
            Return False
         End If

         Dim s_parametroaString As String = Right(laL, Len(laL) - 2)

         If loadedDeviceKey <> "" Then
            '2014.10.21
            If activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB Then
               s_parametroaString = SwapBytes(s_parametroaString)
            End If
         End If

         hexValue = "0x" & s_parametroaString

         numericValue = ValEsa(hexValue)

      ElseIf channel.GetChannelType = 1024 Then

         ' Each character becomes the hex of its code, padded on the right with '0' to twice the
         ' byte count, so 'AB' on a 4-byte channel gives '41420000'. Longer text is not cut here
         ' and fails the length check below.
         Dim source As String = inputValue
         Dim destination As String = ""
         Dim espressione As Short

         For espressione = 1 To Len(source)
            destination = destination & Hex(Asc(Mid(source, espressione, 1)))
         Next

         'taglia attesa
         Dim str_attesa As Integer
         str_attesa = channel.GetNBytes * 2 'canale

         If Len(destination) < str_attesa Then
            destination = destination.PadRight(str_attesa, "0"c)
         End If

         'scambio dei byte per consentire la lettura del MSB
         If loadedDeviceKey <> "" Then
            '2014.10.21
            If activeServerNode.ECTCommObj.DevIDVAR(loadedDeviceKey).LSBMSB Then
               destination = SwapBytes(destination)
            End If
         End If

         hexValue = "0x" & destination

      Else

         'tiriamo fuori parte del formato della variabile
         If channel.GetValueIsFloat Then

            Dim laL As String = Trim(inputValue)
            SostituisciStringa(laL, ",", ".")
            numericValue = Val(laL)

            Dim sizeError As Boolean
            ' sizeError marks channels that are neither 4 nor 8 bytes.
            hexValue = "0x" & FloatValueToHex(channel, numericValue, sizeError)
            If sizeError Then
               invalidVariableSize = True
               Return False
            End If

         Else
            Dim laL As String = Trim(inputValue)
            SostituisciStringa(laL, ",", ".")
            numericValue = ValTollerante_EsaDecSeparatori(laL, False)

            Dim e As String = HEX_From_Dec(channel.GetDtbScalingOrFormula.scaling.Ingtobin_X(numericValue, channel.GetNBytes, False, False))
            ' An empty conversion result is reported as an invalid format.
            If e = "" Then
               invalidFormat = True
               Return False
            End If
            hexValue = "0x" & e

         End If

      End If

      ' Allows two hex digits per byte plus the prefix, so a 2-byte channel accepts '0xFFFF' but
      ' rejects '0x10000'.
      If Len(hexValue) > channel.GetNBytes * 2 + 2 Then
         invalidFormat = True
         Return False
      Else

         If Not channel.GetValueIsFloat Then
            If (channel.GetValueIsSigned) Or (channel.GetChannelType = 0) Then
               'verifica limiti
               Dim rawValue As ULong = ValEsa(hexValue)
               ' The hex is converted back to an engineering value and compared with the channel's
               ' edit limits.
               Dim scaledValue As Double = channel.GetDtbScalingOrFormula.scaling.Bintoing_X(rawValue, channel.GetNBytes, IsSigned(channel.GetChannelType))
               If scaledValue < channel.MinEdit Or scaledValue > channel.MaxEdit Then
                  outOfRange = True
                  Return False
               End If

            End If
         End If
      End If

      Return True

   End Function

   ''' <summary>
   ''' Reverses the order of two-digit pairs read from the left; with an odd length the last digit
   ''' is dropped, so 'ABC' gives 'AB'.
   ''' </summary>
   Private Function SwapBytes(ByVal hexText As String) As String

      Dim s As String = ""

      For t As Integer = 0 To hexText.Length - 2 Step 2
         s = hexText.Substring(t, 2) & s
      Next

      Return s

   End Function

#End Region

#Region "note autorizzazioni"

   ''' <summary>
   ''' Reads the 32-byte rights array; it needs communication started and a connected client,
   ''' rechecked with a forced read.
   ''' </summary>
   Private Function ReadRights(ByRef rights() As Byte) As Boolean

      If Not communicationStarted Then
         Return False
      End If

      ReDim rights(31)

      If activeServerNode Is Nothing Then
         Return False
      End If

      If Not activeServerNode.ECTCommObj.SCO_IlClientEstConnessoAlServer(True) Then
         Return False
      End If

      If Not activeServerNode.ECTCommObj.SCO_LeggiAutorizzazioni(rights, True) Then
         Return False
      End If

      Return True

   End Function

#End Region

#Region "note can"

   ''' <summary>
   ''' Returns a boxed Boolean, which WriteCANMessage converts with CBool.
   ''' </summary>
   Private Function WriteCanPacket(ByVal bitRate As Integer, ByVal mask As Integer, _
                                ByVal lineString As String, _
                                ByVal extendedId As Boolean, _
                                ByVal id As UInteger, _
                                ByVal length As Integer, _
                                ByVal bytes() As Byte) As Object

      Return activeServerNode.ECTCommObj.SCO_GenericaScritturaPacchettoCan_nodevice(bitRate, mask, lineString, extendedId, id, length, bytes) = 1

   End Function

   ''' <summary>
   ''' The output arguments are filled only when the server reports success.
   ''' </summary>
   Private Function WriteReadCanPacket(ByVal bitRate As Integer, ByVal answerBaseCanId As UInteger, ByVal mask As Integer, ByVal lineString As String, ByVal extendedId As Boolean, ByVal id As UInteger, ByVal length As Integer, ByVal bytes() As Byte, ByVal timeout As UInteger, ByRef id0 As Int16, ByRef id1 As Int16, ByRef id2 As Int16, ByRef id3 As Int16, ByRef rxLength As Byte, ByRef rxBytes() As Int16) As Boolean

      Dim pkViaggio As TipoPacchettoCan
      pkViaggio.Initialize()
      Dim valReturn As Boolean = activeServerNode.ECTCommObj.SCO_GenericaScritturaELetturaPacchettoCan_nodevice(bitRate, answerBaseCanId, mask, lineString, extendedId, id, length, bytes, timeout, pkViaggio) = 1
      If valReturn Then
         id0 = pkViaggio.Idr0
         id1 = pkViaggio.Idr1
         id2 = pkViaggio.Idr2
         id3 = pkViaggio.Idr3
         rxLength = pkViaggio.Nbytes
         rxBytes = pkViaggio.AByte
      End If

      Return valReturn

   End Function

   ''' <summary>
   ''' Always returns True; the outputs hold the packet exactly as the server returned it.
   ''' </summary>
   Private Function ReadCanPacket(ByVal bitRate As Integer, ByVal answerBaseCanId As UInteger, ByVal mask As Integer, ByVal lineString As String, ByVal extendedId As Boolean, ByRef id0 As Int16, ByRef id1 As Int16, ByRef id2 As Int16, ByRef id3 As Int16, ByRef length As Byte, ByRef bytes() As Int16) As Boolean
      Dim pkViaggio As TipoPacchettoCan
      pkViaggio.Initialize()
      pkViaggio = activeServerNode.ECTCommObj.SCO_GenericaLetturaPacchettoCan_nodevice(bitRate, answerBaseCanId, mask, lineString, extendedId)
      id0 = pkViaggio.Idr0
      id1 = pkViaggio.Idr1
      id2 = pkViaggio.Idr2
      id3 = pkViaggio.Idr3
      length = pkViaggio.Nbytes
      bytes = pkViaggio.AByte
      Return True
   End Function

#End Region

#Region "elf"

   ''' <summary>
   ''' Decodes the single channel and writes the value through WriteChannels; the flags are cleared
   ''' first so they describe only this write.
   ''' </summary>
   Private Function WriteChannelCore(ByVal deviceName As String, ByVal channelName As String, ByVal value As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      outOfRange = False
      invalidFormat = False
      invalidVariableSize = False

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleChannel(deviceName, DevKey, channelName) Then
            Dim v(0) As String
            v(0) = value
            If WriteChannels(v, outOfRange, invalidFormat, invalidVariableSize) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If
      Return False

   End Function

   ''' <summary>
   ''' Array write path: values(i) belongs to channelNames(i).
   ''' </summary>
   Private Function WriteChannelArrayCore(ByVal deviceName As String, ByVal channelNames() As String, ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      outOfRange = False
      invalidFormat = False
      invalidVariableSize = False

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitChannels(deviceName, DevKey, channelNames) Then
            If WriteChannels(values, outOfRange, invalidFormat, invalidVariableSize) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If
      Return False

   End Function
#Region "begin"
   ''' <summary>
   ''' These wrappers drop the three conversion flags and return only the write result.
   ''' </summary>
   Private Function WriteChannelSimple(ByVal p1 As String, ByVal p2 As String, ByVal p3 As String) As Boolean
      Dim outOfRange As Boolean, invalidFormat As Boolean, invalidVariableSize As Boolean
      Return WriteChannelCore(p1, p2, p3, outOfRange, invalidFormat, invalidVariableSize)
   End Function

   Private Function WriteChannelArraySimple(ByVal p1 As String, ByVal p2() As String, ByVal p3() As String) As Boolean
      Dim outOfRange As Boolean, invalidFormat As Boolean, invalidVariableSize As Boolean
      Return WriteChannelArrayCore(p1, p2, p3, outOfRange, invalidFormat, invalidVariableSize)
   End Function

   Private Function WriteCalibrationVariableSimple(ByVal p1 As String, ByVal p2 As String, ByVal p3 As String, ByVal p4 As String) As Boolean
      Dim outOfRange As Boolean, invalidFormat As Boolean, invalidVariableSize As Boolean
      Return WriteCalibrationVariableCore(p1, p2, p3, p4, outOfRange, invalidFormat, invalidVariableSize)
   End Function

   Private Function WriteCalibrationVariableArraySimple(ByVal p1 As String, ByVal p2 As String, ByVal p3() As String, ByVal p4() As String) As Boolean
      Dim outOfRange As Boolean, invalidFormat As Boolean, invalidVariableSize As Boolean
      Return WriteCalibrationVariableArrayCore(p1, p2, p3, p4, outOfRange, invalidFormat, invalidVariableSize)
   End Function
#End Region
   ''' <summary>
   ''' Decodes one calibration variable under descriptorName and writes the value through
   ''' WriteChannels.
   ''' </summary>
   Private Function WriteCalibrationVariableCore(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByVal value As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      outOfRange = False
      invalidFormat = False
      invalidVariableSize = False

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitSingleCalibrationVariable(deviceName, DevKey, descriptorName, calibrationVariableName) Then
            Dim v(0) As String
            v(0) = value
            If WriteChannels(v, outOfRange, invalidFormat, invalidVariableSize) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If
      Return False

   End Function

   Private Function WriteCalibrationVariableArrayCore(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationVariableNames() As String, ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidVariableSize As Boolean) As Boolean

      outOfRange = False
      invalidFormat = False
      invalidVariableSize = False

      deviceName = deviceName.ToUpper

      Dim DevKey As String = ""

      If ResolveDevice(deviceName, DevKey) Then
         'e se parlassimo solo quello che usiamo effettivamente?
         If InitCalibrationVariables(deviceName, DevKey, descriptorName, calibrationVariableNames) Then
            If WriteChannels(values, outOfRange, invalidFormat, invalidVariableSize) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End If

      Return False

   End Function

#End Region

#Region "note_vecchie"
   ''' <summary>
   ''' Passes the buffer straight to the node, starting at index 0 for areaSize bytes, and returns
   ''' True whenever a node exists.
   ''' </summary>
   Private Function WriteBuffer(ByVal deviceKey As String, ByVal address As ULong, ByVal areaSize As Integer, ByVal buffer() As Byte, ByVal maxSize As Integer, ByVal pauseMs As Integer) As Boolean

      If activeServerNode Is Nothing Then
         'non c'e' un server.. client
         Return False
      End If

      activeServerNode.ECTCommObj.WriteCAN_XBasedBuffer(deviceKey, address, buffer, 0, areaSize, maxSize, pauseMs)
      Return True

   End Function

   ''' <summary>
   ''' The node returns a one-based buffer whose index 0 is dropped, so a 5-element download gives 4
   ''' bytes. The low-speed flag is the one read from the last loaded dataset.
   ''' </summary>
   Private Function DownloadMemory(ByVal deviceKey As String, ByVal address As ULong, _
                                ByVal areaSize As UInteger, ByRef rNBytes() As Byte _
                                ) As Boolean

      'global
      Dim valReturn As Boolean = True
      'a vuoto
      ReDim rNBytes(-1)

      Dim downloadBuffer As Byte() = {}

      If activeServerNode Is Nothing Then
         'non c'e' un server.. client
         Return False
      End If

      If activeServerNode.ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(lowSpeedDownload, deviceKey, address, areaSize, downloadBuffer) = 1 Then
         Array.Resize(rNBytes, downloadBuffer.Length - 1)
         Array.ConstrainedCopy(downloadBuffer, 1, rNBytes, 0, downloadBuffer.Length - 1)
         valReturn = True
      Else
         valReturn = False
      End If

      Return valReturn

   End Function

#End Region

#Region "note per GetLastSelectedProfileNames, GetCurrentLanguageIndex, GetCurrentEcuStartUpIndex"

   ''' <summary>
   ''' Always returns True. If reading the registry throws, the name becomes DEFAULT and is written
   ''' back, and a failure of that write is swallowed.
   ''' </summary>
   Private Function ReadProfileName(ByRef profileName As String) As Boolean

      Try
         Try
            profileName = CStr(RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT"))
         Catch
            profileName = "DEFAULT"
            SetJalriRiaSettingRegistryValue("UserName", profileName)
         End Try
      Catch

      End Try

      Return True

   End Function

   ''' <summary>
   ''' Both names come from the device database's registry reads; any exception gives False.
   ''' </summary>
   Private Function ReadLastSelectedDevice(ByRef deviceName As String, ByRef fullDeviceName As String) As Boolean

      Try
         deviceName = sharedData.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID
         fullDeviceName = sharedData.LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId
         Return True
      Catch
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Only indexes 0 and 1 are accepted, and anything else is reset to 0 and reported as False; a
   ''' read error becomes 0, which is then accepted as True.
   ''' </summary>
   Private Function ReadLanguageIndex(ByRef languageIndex As Integer) As Boolean

      Try
         Try
            languageIndex = CShort(GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
         Catch
            languageIndex = 0
         End Try
         Select Case languageIndex
            Case 0, 1
               Return True
            Case Else
               languageIndex = 0
               Return False
         End Select
      Catch
         languageIndex = 0
         Return False
      End Try

   End Function

   Private Sub LogMessage(ByVal message As String)
   End Sub

#End Region

#Region "note_comm"

   ''' <summary>
   ''' When LockForMe is on, returns the server's lock answer, or 0 when there is no node; callers
   ''' go on only when the result is 1.
   ''' </summary>
   Private Function AcquireLock() As Short

      If lockForMeEnabled Then
         If activeServerNode Is Nothing Then
            Return 0
         Else
            Return activeServerNode.ECTCommObj.SCO_Client_LockForMe
         End If
      Else
         Return 1
      End If

   End Function

   ''' <summary>
   ''' Every caller ignores the return value.
   ''' </summary>
   Private Function ReleaseLock() As Short

      If lockForMeEnabled Then
         If activeServerNode Is Nothing Then
            Return 0
         Else
            Return activeServerNode.ECTCommObj.SCO_Client_UnLockForMe
         End If
      Else
         Return 1
      End If

   End Function

#End Region

#End Region

End Class
