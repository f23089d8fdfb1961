' Serves XML datasets and per-device shared values to remote callers, plus a process-wide table of
' charting values. Reads and writes of XML files go through a per-file lock in the dataset cache.
' They are answered from that cache when possible and otherwise fall through to the shared XML
' accessor, after which the cache is refreshed with the data and the file's disk date. Device maps
' live in module-level shared state guarded by one shared lock object, while charting values are
' guarded by locking their own DataSet. The constructor must run first, since it builds the cache,
' the charting table and the shared state the other methods use.
Imports System
Imports System.Reflection.MethodBase
Imports System.Reflection.MethodInfo
Imports System.Data
Imports System.Data.DataSet
Imports System.DateTime
Imports System.Array
Imports System.Windows.Forms
Imports System.Threading
Imports System.Collections.Generic
Imports DorroLio
Imports CalneZa
Imports RemoteDeviceManagementInterface
Imports CalneZa.CommonModuleAC
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports SharedStorage
Namespace RemoteDeviceManagementTypeLib
''' <summary>
''' Deriving from MarshalByRefObject lets remote clients call the object by reference rather than
''' receiving a serialized copy.
''' </summary>
Public Class RemoteDeviceManagementTypeLibClass
    Inherits MarshalByRefObject
    Implements IRemoteDeviceManagementInterface
    Implements RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface
#Region "Dichiarazione variabili private"
    Private _skipCommunicationCheck As Boolean                                  ' Flag per indicare se saltare il controllo e il colloquio con il Server
    Private _serverEnable As Boolean
    Private _version As Long
    ''' <summary>
    ''' Cache of loaded datasets keyed by file name; it also holds the per-file locks taken by
    ''' WaitForLock and released after each read or write.
    ''' </summary>
    Private _datasetCache As DatasetDictionary
    ''' <summary>
    ''' Holds one table, ValueList, with columns DeviceName, IDSymbol, ChannelFactoryName and Value;
    ''' the charting methods also use this DataSet as their lock object.
    ''' </summary>
    Private _chartingValues As DataSet
    ''' <summary>
    ''' Shared so that every instance serializes access to the module-level DeviceMaps, which is
    ''' itself shared across instances.
    ''' </summary>
    Private Shared ReadOnly _deviceMapsLock As New Object
#End Region

    Public Sub New()
        MyBase.New()
        ' Reported by Version through both implemented interfaces.
        _version = 1
        ' Reassigns the module-wide AppDirectory, DeviceMaps and XmlAccess, so creating another
        ' instance discards device maps built through earlier ones.
        InitLibraries()
        SkipCommunicationCheck = False
        ServerEnable = False
        _datasetCache = New DatasetDictionary(10)
        _chartingValues = New DataSet()
        _chartingValues.DataSetName = "ChartingToolValues"
        ' Column order matters because SetChartingToolChannelValue adds rows positionally as
        ' device, symbol, channel, value.
        With _chartingValues.Tables.Add("ValueList")
            .Columns.Add(AggiungiCampo("DeviceName", 10))
            .Columns.Add(AggiungiCampo("IDSymbol", 10))
            .Columns.Add(AggiungiCampo("ChannelFactoryName", 10))
            .Columns.Add(AggiungiCampo("Value", 7))
        End With
    End Sub

    Public Function GetCommonDeviceSpok(DeviceName As String, byref Spok() As String) As Boolean _
            Implements IRemoteDeviceManagementInterface.GetCommonDeviceSpok
        ' The existence check, the add and the read all happen under one lock, so two callers
        ' asking for the same new device cannot both try to add it.
        SyncLock _deviceMapsLock
            ' An unknown device name gets a fresh DeviceMapClass with its StaticTableStartAddress
            ' initialized before the read, so a missing key never makes the call fail.
            If Not DeviceMaps.ContainsKey(DeviceName) Then
                Dim dmap As New DeviceMapClass
                DeviceMaps.Add(DeviceName, dmap)
                DeviceMaps(DeviceName).StaticTableStartAddress.Initialize()
            End If
            Spok = DeviceMaps(DeviceName).GetSpok
        End SyncLock
        ' Always True; the result carries no error information.
        Return True
    End Function
    Public Function SetCommonDeviceSpok(DeviceName As String, Spok() As String) As Boolean _
        Implements IRemoteDeviceManagementInterface.SetCommonDeviceSpok
        SyncLock _deviceMapsLock
            ' Same lazy creation as in GetCommonDeviceSpok, so setting values on an unseen device
            ' first creates its map and then stores them.
            If Not DeviceMaps.ContainsKey(DeviceName) Then
                Dim dmap As New DeviceMapClass
                DeviceMaps.Add(DeviceName, dmap)
                DeviceMaps(DeviceName).StaticTableStartAddress.Initialize()
            End If
            DeviceMaps(DeviceName).SetSpok(Spok)
        End SyncLock
        Return True
    End Function
    Public Function GetStoredFileDate(XMLFileName As String, ByRef XMLFileDate As Date) As Boolean _
        Implements IRemoteDeviceManagementInterface.GetStoredFileDate
        ' Returns the date recorded when the file was last cached, which can differ from the disk
        ' date given by GetSystemFileDate if the file changed outside this object.
        Return _datasetCache.GetFileDate(XMLFileName, XMLFileDate)
    End Function
    Public Function GetSystemFileDate(XMLFileName As String, ByRef XMLFileDate As Date) As Boolean _
        Implements IRemoteDeviceManagementInterface.GetSystemFileDate
        Try
            ' Any failure, such as a missing file or a bad path, is reported as False and leaves
            ' XMLFileDate unchanged.
            XMLFileDate = FileSystem.FileDateTime(XMLFileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Polls the cache lock for the file for up to 5000 ms measured with Environment.TickCount and
    ''' returns False if the lock stays held for the whole period. The general methods pass category
    ''' 0 and the device methods pass 1.
    ''' </summary>
    Private Function WaitForLock(stringa As String, category As Integer) As Boolean
        Dim startTime As Long = System.Environment.TickCount
        Dim acquired As Boolean = False
        ' There is no sleep between attempts, so the loop retries continuously until it succeeds
        ' or the time runs out.
        While Not acquired And System.Environment.TickCount - startTime < 5000
            acquired = _datasetCache.Lock(stringa, category)
        End While
        Return acquired
    End Function
    Public Function MyReadXML_general(ByRef db As DataSet,
                                      XMLFileName As String,
    ByRef XMLFileDate As Date,
                                      ByRef IsLocked As Boolean,
                                      ByRef DeviceIsEncrypted As Boolean) As Boolean _
             Implements IRemoteDeviceManagementInterface.MyReadXML_general


        Dim Ritorno As Boolean = False

        ' db is replaced before anything else, so when the lock or the read fails the caller
        ' receives an empty DataSet, not the one it passed in.
        db = New DataSet
        ' No UnLock is needed on this path because the lock was not obtained.
        If Not WaitForLock(XMLFileName, 0) Then Return False
        ' A cache hit fills db and XMLFileDate and skips the disk entirely.
        If _datasetCache.GetDataset(XMLFileName, db, XMLFileDate, 0) Then
            Ritorno = True
        Else
            Try
                ' On a miss the file is read from disk. Any exception is swallowed, leaving
                ' Ritorno False, and the lock is still released below.
                If SharedState.XmlAccess.MyReadXML_general_NOSERVER(db, XMLFileName, IsLocked, DeviceIsEncrypted) Then
                    XMLFileDate = FileDateTime(XMLFileName)
                    ' Stores the freshly read data with the file's current disk date, so the next
                    ' read of the same file is a cache hit.
                    _datasetCache.SetDataset(XMLFileName, True, False, db, XMLFileDate, 0)
                    Ritorno = True
                End If
            Catch ex As Exception
            End Try
        End If
        _datasetCache.UnLock(XMLFileName)
        Return Ritorno

    End Function
    Public Function MyReadXML_device(ByRef db As DataSet,
                      XMLFileName As String,
    ByRef XMLFileDate As Date,
                      ByRef IsLocked As Boolean,
                      ByRef ModificatoDevicesXML As Boolean,
                      ByRef ModificatoDevice As Boolean,
                      Separator As Integer,
                      ByRef checksumexists As Boolean,
                      ByRef checksumresult As Boolean,
                      ByRef checksum_b1_value As Byte,
                      ByRef checksum_b2_value As Byte,
                       Orig_DeviceIsEncryptedFlag As Boolean,
                       Orig_DeviceIsPPFlag As Boolean,
                      ByRef DeviceIsEncryptedFlag As Boolean,
                      ByRef DeviceIsPPFlag As Boolean,
                      aptu As Boolean) As Boolean _
                      Implements IRemoteDeviceManagementInterface.MyReadXML_device
        ' Same as the overload below, with Nothing passed as the owner form.
        Return MyReadXML_device(Nothing, db, XMLFileName,
                      XMLFileDate,
                      IsLocked,
                      ModificatoDevicesXML,
                      ModificatoDevice,
                      Separator,
                      checksumexists,
                      checksumresult,
                      checksum_b1_value,
                      checksum_b2_value,
                      Orig_DeviceIsEncryptedFlag,
                      Orig_DeviceIsPPFlag,
                      DeviceIsEncryptedFlag,
                      DeviceIsPPFlag,
                      aptu)
    End Function
    Public Function MyReadXML_device(ownerform As Form, ByRef db As DataSet,
                                     XMLFileName As String,
    ByRef XMLFileDate As Date,
                      ByRef IsLocked As Boolean,
                      ByRef ModificatoDevicesXML As Boolean,
                      ByRef ModificatoDevice As Boolean,
                      Separator As Integer,
                      ByRef checksumexists As Boolean,
                      ByRef checksumresult As Boolean,
                      ByRef checksum_b1_value As Byte,
                      ByRef checksum_b2_value As Byte,
                       Orig_DeviceIsEncryptedFlag As Boolean,
                       Orig_DeviceIsPPFlag As Boolean,
                      ByRef DeviceIsEncryptedFlag As Boolean,
                      ByRef DeviceIsPPFlag As Boolean,
                      aptu As Boolean) As Boolean _
                      Implements IRemoteDeviceManagementInterface.MyReadXML_device


        Dim Ritorno As Boolean = False

        db = New DataSet
        ' Device files use lock category 1, against 0 for general files.
        If Not WaitForLock(XMLFileName, 1) Then Return False
        Dim Fatto As Boolean = False
        ' When aptu is True the cache is not consulted and the file is always read from disk,
        ' although the result is still cached below.
        If aptu = False Then
            ' A hit also restores the checksum fields and the encrypted and PP flags that were
            ' saved with the dataset.
            Fatto = _datasetCache.GetDataset(XMLFileName, db, XMLFileDate, 1, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
        End If
        If Fatto Then
            Ritorno = True
        Else
            Try
                ' Checksum results and device flags come back through the ByRef arguments and are
                ' stored with the dataset, so a later cache hit returns the same values.
                If SharedState.XmlAccess.MyReadXML_device_NOSERVER(ownerform, db, XMLFileName, IsLocked, ModificatoDevicesXML, ModificatoDevice, Separator,
                    checksumexists,
                    checksumresult,
                    checksum_b1_value,
                    checksum_b2_value,
                     Orig_DeviceIsEncryptedFlag,
                    Orig_DeviceIsPPFlag, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu) Then
                    XMLFileDate = FileDateTime(XMLFileName)
                    _datasetCache.SetDataset(XMLFileName, True, False, db, XMLFileDate, 1,
                                                                    checksumexists,
                                                                    checksumresult,
                                                                    checksum_b1_value,
                                                                    checksum_b2_value,
                                                                     DeviceIsEncryptedFlag,
                                                                    DeviceIsPPFlag)
                    Ritorno = True
                End If
            Catch ex As Exception
            End Try
        End If
        _datasetCache.UnLock(XMLFileName)
        Return Ritorno
    End Function
    ''' <summary>
    ''' MyEncoding defaults to 1252 and is passed unchanged to the XML accessor.
    ''' </summary>
    Public Function MyWriteXML_general(ByRef db As DataSet,
                                       XMLFilename As String,
    ByRef XMLFileDate As Date,
                      xmlwm As XmlWriteMode,
                      ByRef IsLocked As Boolean,
                       Optional MyEncoding As Integer = 1252) As Boolean _
            Implements IRemoteDeviceManagementInterface.MyWriteXML_general
        Dim Ritorno As Boolean = False
        If Not WaitForLock(XMLFilename, 0) Then Return False
        ' The Finally releases the lock even if the write throws. The exception then reaches the
        ' caller, unlike in the read methods, which swallow it.
        Try
        If SharedState.XmlAccess.MyWriteXML_general_NOSERVER(db, XMLFilename, xmlwm, IsLocked, MyEncoding) Then
            XMLFileDate = FileDateTime(XMLFilename)
            ' After a successful write the cache takes the written dataset and the new disk date,
            ' so a following read returns it without touching the disk.
            _datasetCache.SetDataset(XMLFilename, True, False, db, XMLFileDate, 0)
            Ritorno = True
        End If
        Finally
            _datasetCache.UnLock(XMLFilename)
        End Try
        Return Ritorno
    End Function
    Public Function MyWriteXML_device_WithoutNullFields(ByRef db As DataSet,
                                                        XMLFilename As String,
    ByRef XMLFiledate As Date,
                      xmlwm As XmlWriteMode,
                      criptato As Boolean,
                      ByRef IsLocked As Boolean,
                      ByRef checksum_b1_value As Byte,
                      ByRef checksum_b2_value As Byte,
                      Optional ByVal aptu As Boolean = False,
                      Optional ByVal aptuP As String = "",
                        Optional ByRef DeviceIsEncryptedFlag As Boolean = False,
                      Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean _
                   Implements IRemoteDeviceManagementInterface.MyWriteXML_device_WithoutNullFields
        ' Overload without an owner form; it forwards Nothing.
        Return MyWriteXML_device_WithoutNullFields(Nothing, db,
                                                        XMLFilename,
    XMLFiledate,
                      xmlwm,
                      criptato,
                      IsLocked,
                      checksum_b1_value,
                      checksum_b2_value,
                      aptu,
                      aptuP,
                      DeviceIsEncryptedFlag,
                      DeviceIsPPFlag)
    End Function
    Public Function MyWriteXML_device_WithoutNullFields(ownerform As Form,
                                                        ByRef db As DataSet,
                                                        XMLFilename As String,
    ByRef XMLFiledate As Date,
                      xmlwm As XmlWriteMode,
                      criptato As Boolean,
                      ByRef IsLocked As Boolean,
                      ByRef checksum_b1_value As Byte,
                      ByRef checksum_b2_value As Byte,
                      Optional ByVal aptu As Boolean = False,
                      Optional ByVal aptuP As String = "",
                        Optional ByRef DeviceIsEncryptedFlag As Boolean = False,
                      Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean _
             Implements IRemoteDeviceManagementInterface.MyWriteXML_device_WithoutNullFields
        Dim Ritorno As Boolean = False
        If Not WaitForLock(XMLFilename, 1) Then Return False
        Try
        If SharedState.XmlAccess.MyWriteXML_device_WithoutNullFields_NOSERVER(ownerform, db,
                                                        XMLFilename,
    xmlwm,
                      criptato,
                      IsLocked,
                      checksum_b1_value,
                      checksum_b2_value,
                      aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then
            XMLFiledate = FileDateTime(XMLFilename)
            ' The two True arguments record the checksum as present and matching, stored together
            ' with the checksum bytes produced by the write and the device flags.
            _datasetCache.SetDataset(XMLFilename, True, False, db, XMLFiledate, 1, True, True, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
            Ritorno = True
        End If
        Finally
            _datasetCache.UnLock(XMLFilename)
        End Try
        Return Ritorno
    End Function
    Public Function Version() As Long _
           Implements IRemoteDeviceManagementInterface.Version, RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface.Version
        Return _version
    End Function
    Public Property ServerEnable() As Boolean _
            Implements IRemoteDeviceManagementInterface.ServerEnable
        Get
            Return _serverEnable
        End Get
        Set(Value As Boolean)
            _serverEnable = Value
        End Set
    End Property

    Public Property SkipCommunicationCheck() As Boolean _
        Implements IRemoteDeviceManagementInterface.SkipCommunicationCheck, RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface.SkipCommunicationCheck
        Get
            Return (_skipCommunicationCheck)
        End Get
        Set(Value As Boolean)
            _skipCommunicationCheck = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets up the module-wide state used by the device-map and XML methods; the constructor calls
    ''' it on every instantiation.
    ''' </summary>
    Sub InitLibraries()
        'cartella dell'applicazione
        AppDirectory = My.Application.Info.DirectoryPath
        ' dizionario che mappa DeviceName - DeviceMapClass per identificare ad un livello più globale, le variabili condivise fra i device Xi, In , Bios
        DeviceMaps = New Dictionary(Of String, DeviceMapClass)

        'ALLOCA XMLCLASS
        SharedState.XmlAccess = New XMLClass()

    End Sub

    ' The charting tools' values, one row per device, symbol and channel, shared by every client.
    Private Function ChartRow(DeviceName As String, IDSymbol As String, ChannelName As String) As DataRow
        ' Scans the rows in order and returns the first one whose three key columns all equal the
        ' arguments, or Nothing when none does.
        For Each r As DataRow In _chartingValues.Tables("ValueList").Rows
            If CStr(r("DeviceName")) = DeviceName AndAlso CStr(r("IDSymbol")) = IDSymbol AndAlso CStr(r("ChannelFactoryName")) = ChannelName Then Return r
        Next
        Return Nothing
    End Function
    Public Function GetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelName As String, ByRef Value As Double) As Boolean _
        Implements RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface.GetChartingToolChannelValue
        ' Locking the DataSet itself serializes every get, set and clear of charting values across
        ' clients.
        SyncLock _chartingValues
            Dim r As DataRow = ChartRow(DeviceName, IDSymbol, ChannelName)
            ' An unknown key returns False and leaves Value as the caller passed it.
            If r Is Nothing Then Return False
            Value = CDbl(r("Value"))
            Return True
        End SyncLock
    End Function
    Public Function SetChartingToolChannelValue(DeviceName As String, IDSymbol As String, ChannelName As String, Value As Double) As Boolean _
        Implements RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface.SetChartingToolChannelValue
        SyncLock _chartingValues
            Dim r As DataRow = ChartRow(DeviceName, IDSymbol, ChannelName)
            ' For example, Set("D1","S1","C1",2.5) adds a row. A second Set with 3.0 finds that
            ' row and overwrites Value, so Get then returns 3.0 and the table still holds one row.
            If r Is Nothing Then
                r = _chartingValues.Tables("ValueList").Rows.Add(DeviceName, IDSymbol, ChannelName, Value)
            Else
                r("Value") = Value
            End If
            Return True
        End SyncLock
    End Function
    Public Function ClearChartingToolChannelValues() As Boolean _
        Implements RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface.ClearChartingToolChannelValues
        SyncLock _chartingValues
            ' Removes all rows but keeps the table and its columns, so Set works straight
            ' afterwards.
            _chartingValues.Tables("ValueList").Clear()
        End SyncLock
        Return True
    End Function

    Public Sub ClearDatasetDictionary() Implements IRemoteDeviceManagementInterface.ClearDatasetDictionary
        ' Replaces the cache with a new empty one built with the same argument as in the
        ' constructor. Data and locks held in the old cache are dropped, so the next reads go to
        ' disk.
        _datasetCache = New DatasetDictionary(10)
    End Sub

End Class
End Namespace
