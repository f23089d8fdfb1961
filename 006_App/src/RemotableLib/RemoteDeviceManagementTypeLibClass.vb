' Exposes shared device-map data and a per-file cache of XML datasets to remote clients as a
' remotable object passed by reference. Each read or write first takes a per-file lock in the
' cache through WaitForLock. It then serves reads from the cache or falls back to the shared XML
' manager. After a successful disk operation it stores the dataset and the file's timestamp back
' in the cache, then releases the lock. Device-map access goes through the shared communication
' object, serialised by locking its device dictionary. Construction calls InitLibraries, which
' replaces the module-wide directory, communication and XML manager objects.
Imports TalvaLor, DorroLio
Imports RemotableInterfaceLib
Imports RemotableInterfaceLib.RemoteDeviceManagementInterface
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.DatasetDictionary
Imports App.Shared

Namespace RemotableLib
'il vecchio RemoteDeviceManagementTypeLib
Public Class RemoteDeviceManagementTypeLibClass
    Inherits MarshalByRefObject
    Implements RemoteDeviceManagementInterface


    ''' <summary>
    ''' Backing field for SkipCommunicationCheck; this class only stores and returns it.
    ''' </summary>
    Private SkipCommunicationCheckFlag As Boolean
    Private ServerEnableFlag As Boolean
    ''' <summary>
    ''' Returned unchanged by Version; starts at 1 and nothing here changes it.
    ''' </summary>
    Private myversion As Long = 1
    ''' <summary>
    ''' Per-file cache of loaded datasets, file times, checksum values and per-file locks; every
    ''' read and write method locks a file name here before touching it and unlocks it afterwards.
    ''' </summary>
    Private DatasetCache As DatasetDictionary
    Private ChartingValuesDataset As DataSet



    Public Sub New()

        ' Runs first so the shared communication and XML manager objects exist before any
        ' interface call uses them; it replaces any objects created by earlier instances.
        InitLibraries()

        SkipCommunicationCheckFlag = False
        ' Set through the property rather than the field; the effect is the same, since the setter
        ' only stores the value.
        ServerEnable = False
        DatasetCache = New DatasetDictionary(10)

        ChartingValuesDataset = New DataSet
        ChartingValuesDataset.DataSetName = "ChartingToolValues"

        ' A single table, ValueList, whose four columns are built by AggiungiCampo; the table
        ' starts with no rows.
        Dim mydgtable As System.Data.DataTable = ChartingValuesDataset.Tables.Add("ValueList")
        mydgtable.Columns.Add(AggiungiCampo("DeviceName", 10, Nothing))
        mydgtable.Columns.Add(AggiungiCampo("IDSymbol", 10, Nothing))
        mydgtable.Columns.Add(AggiungiCampo("ChannelFactoryName", 10, Nothing))
        mydgtable.Columns.Add(AggiungiCampo("Value", 7, Nothing))

    End Sub

    Public Function GetCommonDeviceSpok(ByVal DeviceName As String, ByRef Spok() As String) As Boolean Implements RemoteDeviceManagementInterface.GetCommonDeviceSpok

        ' Locking the dictionary itself serialises this with SetCommonDeviceSpok, so the
        ' check-then-add cannot run twice at once and insert the same key twice.
        SyncLock _communication.DevIDVAR
            If Not (_communication.DevIDVAR.ContainsKey(DeviceName)) Then
                Dim tempclass As New DeviceMapClass
                _communication.DevIDVAR.Add(DeviceName, tempclass)
                ' Only a newly added entry gets its start-address table initialised; existing
                ' entries keep their state.
                _communication.DevIDVAR.Item(DeviceName).StaticTableStartAddress.Initialize()
            End If

            Spok = _communication.DevIDVAR.Item(DeviceName).GetSpok()
        End SyncLock
        ' Returns True whenever no exception escapes; an unknown device name yields the values of
        ' a freshly created map rather than a failure.
        Return True

    End Function

    ''' <summary>
    ''' Mirrors GetCommonDeviceSpok: creates the device entry on first use, then stores the array
    ''' under the same lock.
    ''' </summary>
    Public Function SetCommonDeviceSpok(ByVal DeviceName As String, ByVal Spok() As String) As Boolean Implements RemoteDeviceManagementInterface.SetCommonDeviceSpok


        SyncLock _communication.DevIDVAR
            If Not (_communication.DevIDVAR.ContainsKey(DeviceName)) Then
                Dim tempclass As New DeviceMapClass
                _communication.DevIDVAR.Add(DeviceName, tempclass)
                _communication.DevIDVAR.Item(DeviceName).StaticTableStartAddress.Initialize()
            End If

            _communication.DevIDVAR.Item(DeviceName).SetSpok(Spok)
        End SyncLock
        Return True

    End Function

  
    

    Public Function GetStoredFileDate(ByVal XMLFileName As String, ByRef XMLFileDate As Date) As Boolean Implements RemoteDeviceManagementInterface.GetStoredFileDate
        ' Answers from the cache only, without touching the disk; comparing the result with
        ' GetSystemFileDate shows whether a cached dataset is older than the file.
        Return DatasetCache.GetFileDate(XMLFileName, XMLFileDate)
    End Function


    Public Function GetSystemFileDate(ByVal XMLFileName As String, ByRef XMLFileDate As Date) As Boolean Implements RemoteDeviceManagementInterface.GetSystemFileDate
        Try
            ' FileDateTime throws for a missing or inaccessible file; the catch turns that into
            ' False and leaves XMLFileDate unchanged.
            XMLFileDate = FileDateTime(XMLFileName)
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Polls DatasetCache.Lock with no pause between attempts until it succeeds or 5000 ms of
    ''' TickCount have passed. For example, if another caller holds the file for 2 s, this spins for
    ''' about 2 s and returns True, while a lock held for 6 s gives False after about 5 s. The
    ''' second argument is the enum value passed on to Lock.
    ''' </summary>
    Private Function WaitForLock(ByVal NomeFile As String, ByVal NomeXML As Integer) As Boolean

        Dim result As Boolean

        Dim starttime As Long

        starttime = System.Environment.TickCount
        result = DatasetCache.Lock(NomeFile, NomeXML)
        While (result = False) And ((System.Environment.TickCount - starttime) < 5000L)
            result = DatasetCache.Lock(NomeFile, NomeXML)
        End While


        Return result
    End Function


    Public Function MyReadXML_general(ByRef db As DataSet, ByVal XMLFileName As String, ByRef XMLFileDate As Date, ByRef IsLocked As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean Implements RemoteDeviceManagementInterface.MyReadXML_general
        Dim flaggtdato As Boolean
        flaggtdato = False
        ' A fresh empty dataset is assigned before anything else, so a caller that gets False,
        ' including on lock timeout, receives an empty dataset rather than its old one.
        db = New DataSet
        'lock
        If Not WaitForLock(XMLFileName, XMLForLockingEnum.Generale) Then Return False

        ' Cache hit: db and XMLFileDate come from the cache and the file is not read.
        If DatasetCache.GetDataset(XMLFileName, db, XMLFileDate, XMLForLockingEnum.Device, False, False, Nothing, Nothing, Nothing, Nothing) Then
            flaggtdato = True
        Else
            ' Any exception during the disk read is swallowed, so the method returns False and
            ' still reaches the unlock below.
            Try
                ' Cache miss: read through the XML manager, stamp the result with the file's
                ' current modification time and store it, so the next call for this file is a hit.
                If _xmlManager.MyReadXML_general_NOSERVER(db, XMLFileName, IsLocked, DeviceIsEncrypted) = True Then
                    XMLFileDate = FileDateTime(XMLFileName)
                    DatasetCache.SetDataset(XMLFileName, True, False, db, XMLFileDate, XMLForLockingEnum.Generale, False, False, Nothing, Nothing, False, False)
                    flaggtdato = True
                End If
            Catch ex As Exception

            End Try
        End If

        'unlock
        DatasetCache.UnLock(XMLFileName)

        Return flaggtdato

    End Function

    Public Function MyReadXML_device(ByRef db As DataSet, ByVal XMLFileName As String, ByRef XMLFileDate As Date, ByVal IndiceDevice As Integer, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, ByVal Separator As Integer, ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, ByVal Orig_DeviceIsEncryptedFlag As Boolean, ByVal Orig_DeviceIsPPFlag As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, ByVal aptu As Boolean) As Boolean Implements RemoteDeviceManagementInterface.MyReadXML_device
        ' Form-less overload: forwards with Nothing as the owner form.
        Return MyReadXML_device(Nothing, db, XMLFileName, XMLFileDate, IndiceDevice, IsLocked, ModificatoDevicesXML, ModificatoDevice, Separator, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, Orig_DeviceIsEncryptedFlag, Orig_DeviceIsPPFlag, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)
    End Function
    Public Function MyReadXML_device(ByVal ownerform As System.Windows.Forms.Form, ByRef db As DataSet, ByVal XMLFileName As String, ByRef XMLFileDate As Date, ByVal IndiceDevice As Integer, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, ByVal Separator As Integer, ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, ByVal Orig_DeviceIsEncryptedFlag As Boolean, ByVal Orig_DeviceIsPPFlag As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, ByVal aptu As Boolean) As Boolean Implements RemoteDeviceManagementInterface.MyReadXML_device

        Dim flaggetdato As Boolean
        flaggetdato = False
        db = New DataSet
        'lock
        If Not WaitForLock(XMLFileName, XMLForLockingEnum.Device) Then Return False

        ' With aptu True the AndAlso short-circuits, the cache is not consulted and the file is
        ' always reread from disk. With aptu False, a cache hit also fills the checksum and
        ' encrypted/PP flag outputs from the cached entry.
        If (aptu = False) AndAlso (DatasetCache.GetDataset(XMLFileName, db, XMLFileDate, XMLForLockingEnum.Device, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)) Then
            flaggetdato = True
        Else
            Try
                If _xmlManager.MyReadXML_device_NOSERVER(ownerform, db, XMLFileName, IsLocked, ModificatoDevicesXML, ModificatoDevice, Separator, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, Orig_DeviceIsEncryptedFlag, Orig_DeviceIsPPFlag, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu) = True Then

                    XMLFileDate = FileDateTime(XMLFileName)
                    ' The checksum values and flags produced by the read are cached with the
                    ' dataset, so a later cache hit can return them.
                    DatasetCache.SetDataset(XMLFileName, True, False, db, XMLFileDate, XMLForLockingEnum.Device, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
                    flaggetdato = True
                End If
            Catch ex As Exception
            End Try
        End If

        'unlock
        DatasetCache.UnLock(XMLFileName)

        Return flaggetdato


    End Function

    Public Function MyWriteXML_general(ByRef db As DataSet, ByVal XMLFilename As String, ByRef XMLFileDate As Date, ByVal xmlwm As System.Data.XmlWriteMode, ByRef IsLocked As Boolean) As Boolean Implements RemoteDeviceManagementInterface.MyWriteXML_general

        Dim flagsavedato As Boolean

        flagsavedato = False

        If Not WaitForLock(XMLFilename, XMLForLockingEnum.Generale) Then Return False
        ' Try/Finally guarantees the unlock but has no Catch, so an exception from the write
        ' reaches the caller after the lock is released.
        Try


        If _xmlManager.MyWriteXML_general_NOSERVER(db, XMLFilename, xmlwm, IsLocked) = True Then

            XMLFileDate = FileDateTime(XMLFilename)
            ' After a successful write the cache is refreshed with the written dataset and the new
            ' file time, so a following read is served from the cache without rereading the file.
            DatasetCache.SetDataset(XMLFilename, True, False, db, XMLFileDate, XMLForLockingEnum.Generale, False, False, Nothing, Nothing, False, False)
            flagsavedato = True
        End If

        Finally
            DatasetCache.UnLock(XMLFilename)
        End Try

        Return flagsavedato

    End Function

    Public Function MyWriteXML_device(ByRef db As DataSet, ByVal XMLFilename As String, ByRef XMLFileDate As Date, ByVal IndiceDevice As Integer, ByVal xmlwm As System.Data.XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, ByVal Separator As Integer, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, ByVal SaveASMP As Boolean, ByVal replicating_sse As Boolean, ByVal aptu As Boolean, ByVal aptuP As String) As Boolean Implements RemoteDeviceManagementInterface.MyWriteXML_device
        ' Form-less overload: forwards with Nothing as the owner form.
        Return MyWriteXML_device(Nothing, db, XMLFilename, XMLFileDate, IndiceDevice, xmlwm, criptato, IsLocked, ModificatoDevicesXML, ModificatoDevice, Separator, checksum_b1_value, checksum_b2_value, SaveASMP, replicating_sse, aptu, aptuP)
    End Function
    Public Function MyWriteXML_device(ByVal ownerform As System.Windows.Forms.Form, ByRef db As DataSet, ByVal XMLFilename As String, ByRef XMLFileDate As Date, ByVal IndiceDevice As Integer, ByVal xmlwm As System.Data.XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, ByVal Separator As Integer, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, ByVal SaveASMP As Boolean, ByVal replicating_sse As Boolean, ByVal aptu As Boolean, ByVal aptuP As String) As Boolean Implements RemoteDeviceManagementInterface.MyWriteXML_device

        Dim flagsavedato As Boolean
        flagsavedato = False


        If Not WaitForLock(XMLFilename, XMLForLockingEnum.Device) Then Return False
        Try

        ' Only a dataset marked as modified is written; otherwise the method takes and releases
        ' the lock and returns False without touching the file.
        If ModificatoDevice Then


            ' ModificatoDevice and ModificatoDevicesXML are passed by reference, so the XML
            ' manager can change them for the caller.
            If _xmlManager.MyWriteXML_device_NOSERVER(ownerform, db, XMLFilename, xmlwm, criptato, IsLocked, ModificatoDevicesXML, ModificatoDevice, Separator, SaveASMP, checksum_b1_value, checksum_b2_value, replicating_sse, aptu, aptuP) = True Then

                XMLFileDate = FileDateTime(XMLFilename)
                ' The two True arguments sit where the read path passes checksumexists and
                ' checksumresult, and the encrypted and PP flags are cached as False whatever
                ' criptato is.
                DatasetCache.SetDataset(XMLFilename, True, False, db, XMLFileDate, XMLForLockingEnum.Device, True, True, checksum_b1_value, checksum_b2_value, False, False)
                flagsavedato = True
            End If

        End If


        Finally
            DatasetCache.UnLock(XMLFilename)
        End Try


        Return flagsavedato

    End Function

    Public Function MyWriteXML_device_WithoutNullFields(ByRef db As DataSet, ByVal XMLFilename As String, ByRef XMLFiledate As Date, ByVal xmlwm As System.Data.XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean Implements RemoteDeviceManagementInterface.MyWriteXML_device_WithoutNullFields
        ' Form-less overload: forwards with Nothing as the owner form, keeping the optional
        ' defaults.
        Return MyWriteXML_device_WithoutNullFields(Nothing, db, XMLFilename, XMLFiledate, xmlwm, criptato, IsLocked, checksum_b1_value, checksum_b2_value, aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag)
    End Function
    ''' <summary>
    ''' Unlike MyWriteXML_device, this writes without checking a modified flag, and it caches the
    ''' encrypted and PP flags returned by the XML manager instead of False.
    ''' </summary>
    Public Function MyWriteXML_device_WithoutNullFields(ByVal ownerform As System.Windows.Forms.Form, ByRef db As DataSet, ByVal XMLFilename As String, ByRef XMLFiledate As Date, ByVal xmlwm As System.Data.XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean Implements RemoteDeviceManagementInterface.MyWriteXML_device_WithoutNullFields

        Dim flagsavedato As Boolean

        flagsavedato = False

        If Not WaitForLock(XMLFilename, XMLForLockingEnum.Device) Then Return False
        Try

        If _xmlManager.MyWriteXML_device_WithoutNullFields_NOSERVER(ownerform, db, XMLFilename, xmlwm, criptato, IsLocked, checksum_b1_value, checksum_b2_value, aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag) = True Then

            XMLFiledate = FileDateTime(XMLFilename)
            DatasetCache.SetDataset(XMLFilename, True, False, db, XMLFiledate, XMLForLockingEnum.Device, True, True, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
            flagsavedato = True
        End If

        Finally
            ' Released in Finally, so an exception from the write still frees the file for other
            ' callers before propagating.
            DatasetCache.UnLock(XMLFilename)
        End Try

        Return flagsavedato

    End Function

  

    ''' <summary>
    ''' Lets a client check which interface revision this server object reports.
    ''' </summary>
    Public Function Version() As Long Implements RemoteDeviceManagementInterface.Version
        Return myversion

    End Function

    ''' <summary>
    ''' Not part of the remote interface; it only stores and returns the flag.
    ''' </summary>
    Public Property ServerEnable() As Boolean
        Get
            Return ServerEnableFlag
        End Get
        Set(ByVal value As Boolean)
            ServerEnableFlag = value

        End Set
    End Property

    Public Property SkipCommunicationCheck() As Boolean Implements RemoteDeviceManagementInterface.SkipCommunicationCheck
        Get
            Return SkipCommunicationCheckFlag
        End Get
        Set(ByVal value As Boolean)
            SkipCommunicationCheckFlag = value
        End Set
    End Property


    ''' <summary>
    ''' Public, so it can be called again; each call replaces the shared objects used by every
    ''' instance of this class.
    ''' </summary>
    Public Sub InitLibraries()

        'si inizializzano le variabili globali
        _appDirectory = My.Application.Info.DirectoryPath
        _communication = New SyneBex("", False, False)
        _xmlManager = New XMLClass


    End Sub


End Class
End Namespace
