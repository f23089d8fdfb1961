' Reads per-device settings from the Devices table of DevicesDataSet by row index, and loads and
' saves XML datasets through a cache held in _datasetDictionary. Each read compares the cached
' file date with the file's current date, which comes from the remote interface when its
' ServerEnable reports True and from disk otherwise. The cached dataset is used only when the two
' dates match; otherwise the file is read through the remote interface or the local _xmlHelper and
' cached again. Writes take the same remote-or-local route and refresh the cache afterwards.
' Device reads also carry encryption flags back into the device list, save the list when the flags
' change, and record the last used device names in the registry, while a Win32 open probe reports
' whether a file is missing, locked or free.
Imports System.IO
Imports CalneZa

Partial Public Class EvmeLor
    Implements IDisposable

    ''' <summary>
    ''' Each CAN-id getter reads one text column of the Devices row at IndiceDevice and converts it
    ''' with ValEsa, then CInt. IndiceDevice is a row position in the Devices table, so a value
    ''' outside 0 to Rows.Count-1 raises an exception instead of returning a default.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        GetDevice_ToEcu_App_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id")))

    End Function
    Public Function GetDevice_ToEcu_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        GetDevice_ToEcu_Kernel_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_Kernel_CAN_Id")))

    End Function
    Public Function GetDevice_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        GetDevice_App_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id")))

    End Function
    Public Function GetDevice_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer

        GetDevice_Kernel_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_CAN_Id")))

    End Function
    ''' <summary>
    ''' These four return the same columns as the integer getters above, but as the text from
    ''' StringaNonNull with no ValEsa or CInt conversion, so callers see the id exactly as stored.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String

        GetDevice_ToEcu_App_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id")

    End Function
    Public Function GetDevice_ToEcu_Kernel_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String

        GetDevice_ToEcu_Kernel_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_Kernel_CAN_Id")

    End Function
    Public Function GetDevice_App_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String

        GetDevice_App_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id")

    End Function
    Public Function GetDevice_Kernel_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String

        GetDevice_Kernel_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_CAN_Id")

    End Function
    ''' <summary>
    ''' Derives an id from the application's ToEcu CAN id. On a K-LINE row the stored value is
    ''' returned unchanged. On any other line, an extended id is first split by
    ''' EstrapolaDatiDaIdEstesoSingolo and only its id part is kept, and the result is then divided
    ''' by 8.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_ELVENO_Id(ByVal IndiceDevice As Integer) As Integer

        Dim ELVENO_Id As Integer
        Dim ToECU_CAN_Id As Integer
        Dim payload As Integer
        Dim esteso As Boolean
        Dim lineaa As String

        ToECU_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id")))
        ' App_Extended_CAN_Id_Flag is converted from text with CBool, so the cell must hold text
        ' that CBool accepts, such as True, False or a number.
        esteso = CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag"))

        lineaa = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Line")
        ' The comparison is exact and case-sensitive, so a Line value written in lower case takes
        ' the CAN branch below.
        If lineaa = "K-LINE" Then
            Try
                ELVENO_Id = CInt(ToECU_CAN_Id)
            Catch
                ELVENO_Id = 0
            End Try
        Else
            If esteso Then
                ' Only ELVENO_Id is used from this split; payload is discarded.
                Call EstrapolaDatiDaIdEstesoSingolo(ToECU_CAN_Id, ELVENO_Id, payload)
            Else
                ELVENO_Id = ToECU_CAN_Id
            End If

            ' The division is floating-point and CInt rounds to the nearest integer with ties to
            ' even. For example, 2016 gives 252, 2019 (252.375) gives 252, 2020 (252.5) gives 252,
            ' and 2012 (251.5) also gives 252.
            ELVENO_Id = CInt(ELVENO_Id / 8)
        End If
        GetDevice_ToEcu_App_ELVENO_Id = ELVENO_Id

    End Function
    ''' <summary>
    ''' This getter and the ones below convert the raw Item with CBool, CStr or CInt instead of
    ''' going through StringaNonNull, so they expect the cell to be filled; a DBNull value makes the
    ''' conversion throw.
    ''' </summary>
    Public Function GetDevice_NewKernel(ByVal IndiceDevice As Integer) As Boolean

        GetDevice_NewKernel = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("NewKernel"))

    End Function
    Public Function GetDevice_LineString_Application(ByVal IndiceDevice As Integer) As String

        GetDevice_LineString_Application = CStr(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Line"))

    End Function
    Public Function GetDevice_LineString_Kernel(ByVal IndiceDevice As Integer) As String

        GetDevice_LineString_Kernel = CStr(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Line_Kernel"))

    End Function
    Public Function GetDevice_BitRate(ByVal IndiceDevice As Integer) As Integer

        GetDevice_BitRate = CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("BitRate"))

    End Function
    Public Function GetDevice_BitRate_Kernel(ByVal IndiceDevice As Integer) As Integer

        GetDevice_BitRate_Kernel = CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("BitRate_Kernel"))

    End Function
    Public Function GetDevice_Applied_BitRate(ByVal IndiceDevice As Integer) As Integer

        GetDevice_Applied_BitRate = CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Applied_BitRate"))

    End Function
    Public Function GetDevice_Applied_BitRate_Kernel(ByVal IndiceDevice As Integer) As Integer

        GetDevice_Applied_BitRate_Kernel = CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Applied_BitRate_Kernel"))

    End Function
    Public Function GetDevice_MC_LSBMSB(ByVal IndiceDevice As Integer) As Boolean

        GetDevice_MC_LSBMSB = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MC_LSBMSB"))

    End Function
    Public Function GetDevice_MC_ForceTSAddressToMSBLSB(ByVal IndiceDevice As Integer) As Boolean

        GetDevice_MC_ForceTSAddressToMSBLSB = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MC_ForceTSAddressToMSBLSB"))

    End Function
    Public Function GetDevice_ELFIsFullyValidated(ByVal IndiceDevice As Integer) As Boolean

        GetDevice_ELFIsFullyValidated = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("FullyValidated"))

    End Function
    Public Function GetDevice_DescriptorsAreValidated(ByVal IndiceDevice As Integer) As Boolean

        GetDevice_DescriptorsAreValidated = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DescriptorsAreValidated"))

    End Function
    ''' <summary>
    ''' Reports the Encrypted and CP columns through the two ByRef arguments. The Boolean result is
    ''' always False, so callers must read the flags rather than the return value.
    ''' </summary>
    Public Function GetDeviceIsEncrypted(ByVal IndiceDevice As Integer, ByRef DeviceIsEncrypted As Boolean, ByRef DICP As Boolean) As Boolean

        DeviceIsEncrypted = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Encrypted"))
        DICP = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CP"))
        Return False

    End Function
    ''' <summary>
    ''' Changes only the in-memory Devices table. The change reaches disk only when SaveDevicesXML
    ''' runs afterwards, as MyReadXML_device_MACRO does.
    ''' </summary>
    Public Sub SetDeviceIsEncrypted(ByVal IndiceDevice As Integer, ByVal DeviceIsEncrypted As Boolean, ByVal DICP As Boolean)

        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Encrypted") = DeviceIsEncrypted
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CP") = DICP

    End Sub

    ''' <summary>
    ''' Writes the whole device list with its schema through MyWriteXML_general, which also
    ''' refreshes the dataset cache. Any exception is logged with SuperDebugPrint and not passed to
    ''' the caller, and the lock result in IsLocked is dropped.
    ''' </summary>
    Public Sub SaveDevicesXML(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface)

        Dim IsLocked As Boolean

        Try

            ' DataSetName becomes the root element name in the written XML, so it is reset to
            ' DeviceList before every save.
            DevicesDataSet.DataSetName = "DeviceList"

            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, IsLocked)


        Catch ex As Exception

            SuperDebugPrint("catch: " & ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Polls _datasetDictionary.Lock for Buf until it succeeds or 5000 ms of TickCount have passed,
    ''' logging each failed attempt. Or evaluates both sides on every pass, so Lock is still called
    ''' on the pass where the time runs out.
    ''' </summary>
    Private Function WaitForDatasetLock(ByVal Buf As String, numerotentativi As Integer) As Boolean

        Dim t1 As Long

        t1 = System.Environment.TickCount
        Do Until _datasetDictionary.Lock(Buf, numerotentativi) Or (System.Environment.TickCount - t1 >= 5000)
            SuperDebugPrint("Waiting for better times..")
        Loop

    End Function
    ''' <summary>
    ''' Loads an XML file into Db, preferring the copy cached in _datasetDictionary. The cache is
    ''' used only when the cached date equals the file's current date to the second. Otherwise the
    ''' file is read through the server or the local helper, and the result is stored back in the
    ''' cache with its date. Returns True when Db was filled from either source.
    ''' </summary>
    Public Function MyReadXML_general(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByRef Db As DataSet, ByVal XMLFileName As String, ByRef IsLocked As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean

        Dim RitornoFunzione As Boolean = False
        Dim serverenable As Boolean
        Dim fileadicione As Boolean
        Dim fileareadicione As Boolean
        Dim datafileadicione_date As Date
        Dim datafileareadicione_date As Date
        Dim dateread As Boolean = False

        ' A remote interface that throws while reporting ServerEnable is treated the same as
        ' having none, so every later step runs locally.
        If MyRemotableInterface IsNot Nothing Then
            Try
                serverenable = MyRemotableInterface.ServerEnable
            Catch ex As Exception
                serverenable = False
            End Try
        Else
            serverenable = False
        End If

        fileadicione = False
        fileareadicione = False
        dateread = False

        If serverenable Then
            ' And, not AndAlso, so both dates are fetched even when the cache has no entry;
            ' dateread is set only when both calls succeed.
            If _datasetDictionary.GetFileDate(XMLFileName, datafileadicione_date) And MyRemotableInterface.GetSystemFileDate(XMLFileName, datafileareadicione_date) Then
                dateread = True
            End If
        Else
            If _datasetDictionary.GetFileDate(XMLFileName, datafileadicione_date) Then
                Try
                    ' FileDateTime throws when the file is missing. The empty Catch leaves
                    ' dateread False, so the cache is bypassed and the read below decides the
                    ' result.
                    datafileareadicione_date = FileDateTime(XMLFileName)
                    dateread = True
                Catch ex As Exception

                End Try
            End If
        End If

        If dateread Then
            Try
                ' Example: a cached date of 10:15:30 against a file dated 10:15:31 gives 1, so the
                ' file is treated as changed and read again.
                If DateDiff(DateInterval.Second, datafileadicione_date, datafileareadicione_date) = 0 Then
                    fileareadicione = True
                End If
            Catch ex As Exception

            End Try
        End If

        If fileareadicione Then
            ' Even when the dates match, a failed cache lookup leaves fileadicione False and falls
            ' through to a real read.
            If _datasetDictionary.GetDataset(XMLFileName, Db, datafileadicione_date, 1, False, False, 0, 0, DeviceIsEncrypted, False) Then
                fileadicione = True
                RitornoFunzione = True
            End If
        End If

        If Not fileadicione Then

            If serverenable Then
                RitornoFunzione = MyRemotableInterface.MyReadXML_general(Db, XMLFileName, datafileadicione_date, IsLocked, DeviceIsEncrypted)
            Else
                RitornoFunzione = _xmlHelper.MyReadXML_general_NOSERVER(Db, XMLFileName, IsLocked, DeviceIsEncrypted)
                If RitornoFunzione Then
                    ' After a local read, the cache date is taken from the file just read, so the
                    ' next call on an unchanged file finds equal dates and uses the cache.
                    datafileadicione_date = FileDateTime(XMLFileName)
                End If
            End If

            If RitornoFunzione Then
                ' Only successful reads are cached; a failed read leaves any earlier cache entry
                ' as it was.
                _datasetDictionary.SetDataset(XMLFileName, True, False, Db, datafileadicione_date, 1, False, False, 0, 0, DeviceIsEncrypted, False)
            End If
        End If

        MyReadXML_general = RitornoFunzione

    End Function
    ''' <summary>
    ''' Loads the XML file of the device at IndiceDevice using the same date-checked cache as
    ''' MyReadXML_general, then handles the follow-up work. Encryption flags found by the read are
    ''' written back to the device list, a rewrite is done when verificacrc is set, and the device
    ''' names are recorded in the registry when memoflag is True.
    ''' </summary>
    Public Function MyReadXML_device_MACRO(ByVal ownerform As Form,
                                           ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface,
                                           ByRef db As DataSet,
                                           ByVal IndiceDevice As Integer,
                                           ByRef IsLocked As Boolean,
                                           Optional ByVal Separator As Integer = 0,
                                           Optional ByRef checksumexists As Boolean = False,
                                           Optional ByRef checksumresult As Boolean = False,
                                           Optional ByRef checksum_b1_value As Byte = 0,
                                           Optional ByRef checksum_b2_value As Byte = 0,
                                           Optional ByVal memoflag As Boolean = True,
                                           Optional ByRef DeviceIsEncryptedFlag As Boolean = False,
                                           Optional ByRef DeviceIsPPFlag As Boolean = False,
                                           Optional ByVal aptu As Boolean = False) As Boolean

        Dim RitornoFunzione As Boolean = False
        Dim DeviceFileName As String

        Dim reassigncrc As Boolean
        Dim verificacrc As Boolean

        Dim serverenable As Boolean
        Dim fileadicione As Boolean
        Dim fileareadicione As Boolean

        Dim datafileadicione_date As Date
        Dim datafileareadicione_date As Date
        Dim DeviceIsEncrypted As Boolean
        Dim DICP As Boolean
        Dim dateread As Boolean
        Dim datat1 As Long

        ' A negative index means no device is selected, so nothing is read and no flags or
        ' registry values change.
        If IndiceDevice < 0 Then Return False


        DeviceFileName = GetDevice_PathAndCompleteName(IndiceDevice)

        reassigncrc = False
        verificacrc = False

        DeviceIsEncrypted = False
        DICP = False
        ' These are the flags currently stored in the device list; they are compared at the end
        ' with the flags the read reports.
        GetDeviceIsEncrypted(IndiceDevice, DeviceIsEncrypted, DICP)

        DeviceIsPPFlag = False
        ' The caller's output flags are reset here, before any read path gets the chance to set
        ' them.
        DeviceIsEncryptedFlag = False

        datat1 = System.Environment.TickCount

        If MyRemotableInterface IsNot Nothing Then
            Try
                serverenable = MyRemotableInterface.ServerEnable
            Catch ex As Exception
                serverenable = False
            End Try
        Else
            serverenable = False
        End If

        fileadicione = False
        fileareadicione = False
        dateread = False

        If serverenable Then
            If _datasetDictionary.GetFileDate(DeviceFileName, datafileadicione_date) And MyRemotableInterface.GetSystemFileDate(DeviceFileName, datafileareadicione_date) Then
                dateread = True
            End If
        Else
            If _datasetDictionary.GetFileDate(DeviceFileName, datafileadicione_date) Then
                Try
                    datafileareadicione_date = FileDateTime(DeviceFileName)
                    dateread = True
                Catch ex As Exception

                End Try
            End If
        End If

        If dateread Then
            Try
                If DateDiff(DateInterval.Second, datafileadicione_date, datafileareadicione_date) = 0 Then
                    fileareadicione = True
                End If
            Catch ex As Exception

            End Try
        End If

        ' aptu skips the cache even when the dates match, forcing a fresh read through the server
        ' or the local helper.
        If fileareadicione And Not aptu Then
            If _datasetDictionary.GetDataset(DeviceFileName, db, datafileadicione_date, 1, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then
                fileadicione = True
                RitornoFunzione = True
            End If
        End If

        If Not fileadicione Then

            If serverenable Then
                RitornoFunzione = MyRemotableInterface.MyReadXML_device(ownerform, db, DeviceFileName, datafileadicione_date, IndiceDevice, IsLocked, reassigncrc, verificacrc, Separator, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncrypted, DICP, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)
            Else
                RitornoFunzione = _xmlHelper.MyReadXML_device_NOSERVER(ownerform, db, DeviceFileName, IsLocked, reassigncrc, verificacrc, Separator, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncrypted, DICP, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)
                If RitornoFunzione Then
                    datafileadicione_date = FileDateTime(DeviceFileName)
                End If
            End If


            If RitornoFunzione Then
                ' The cache entry keeps the checksum results and encryption flags along with the
                ' dataset, so a later cache hit in the GetDataset call above returns those same
                ' values without reading the file.
                _datasetDictionary.SetDataset(DeviceFileName, True, False, db, datafileadicione_date, 1, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
            End If
        End If

        datat1 = System.Environment.TickCount

        ' When the read succeeded and either flag differs from the device list, the row is updated
        ' and reassigncrc forces a save. Example: the list says not encrypted but the read reports
        ' encrypted, so Encrypted becomes True and SaveDevicesXML runs.
        If RitornoFunzione AndAlso (DeviceIsEncryptedFlag <> DeviceIsEncrypted Or DeviceIsPPFlag <> DICP) Then
            SetDeviceIsEncrypted(IndiceDevice, DeviceIsEncryptedFlag, DeviceIsPPFlag)
            reassigncrc = True
        End If
        If reassigncrc Then
            SaveDevicesXML(MyRemotableInterface)
        End If
        If verificacrc Then
            ' The rewrite goes through MyWriteXML_device with field validation on, and that method
            ' writes only an unencrypted device whose file already exists.
            MyWriteXML_device(ownerform, MyRemotableInterface, db, IndiceDevice, True)
        End If

        'memo flag gestiscono un device alla volta evitando doppi check su maindevice e maindevice.subdevice
        If memoflag Then
            ' The base name is stored first. The full name adds the ELF extension after a dot when
            ' GetDevice_ElfEstNameDevice is not empty, so base MOTOR with extension A2 is stored
            ' as MOTOR.A2.
            MemorizzaDeviceBaseInRegistro(GetDevice_BaseName(IndiceDevice))
            If (GetDevice_ElfEstNameDevice(IndiceDevice) <> "") Then
                MemorizzaDeviceCompletoInRegistro(GetDevice_BaseName(IndiceDevice) & "." & GetDevice_ElfEstNameDevice(IndiceDevice))
            Else
                MemorizzaDeviceCompletoInRegistro(GetDevice_BaseName(IndiceDevice))
            End If
        End If

        MyReadXML_device_MACRO = RitornoFunzione
    End Function

    ''' <summary>
    ''' Returns the last recorded base device name, or an empty string when the value is missing or
    ''' reading it throws, so callers never receive Nothing.
    ''' </summary>
    Public Function LeggiDeviceBaseDaRegistro() As String
        Dim valore As String = ""
        Try
            valore = GetJalriRiaSettingRegistryValue("LastUsedDeviceName", "")
            If valore Is Nothing Then valore = ""
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            If valore Is Nothing Then valore = ""
        End Try
        Return valore
    End Function
    Public Sub MemorizzaDeviceBaseInRegistro(ByVal nome As String)

        Dim name As String

        ' Nothing is written for an empty name or while RegistryWritesDisabled is set, so a blank
        ' selection cannot erase the recorded name.
        If nome = "" Then Exit Sub
        If RegistryWritesDisabled Then Exit Sub

        name = CStr(GetJalriRiaSettingRegistryValue("LastUsedDeviceName", ""))
        ' In VB string comparison, Nothing and an empty string are equal, so this branch covers
        ' both a missing value and an empty one.
        If name = vbNullString Then
            'nessun nome
            SetJalriRiaSettingRegistryValue("LastUsedDeviceName", nome)
        Else
            'un nome esiste
            If name.ToUpper <> nome.ToUpper Then
                ' The value is rewritten only when the name differs when case is ignored; a stored
                ' Abc and a new ABC leave the registry untouched.
                SetJalriRiaSettingRegistryValue("LastUsedDeviceName", nome)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Works like LeggiDeviceBaseDaRegistro but for LastUsedDeviceFullName, which
    ''' MemorizzaDeviceCompletoInRegistro fills with the base name plus any ELF extension.
    ''' </summary>
    Public Function LeggiDeviceCompletoDaRegistro() As String
        Dim valore As String = ""
        Try
            valore = GetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", "")
            If valore Is Nothing Then valore = ""
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            If valore Is Nothing Then valore = ""
        End Try
        Return valore
    End Function
    ''' <summary>
    ''' Follows the same rules as MemorizzaDeviceBaseInRegistro for the full name: it skips empty
    ''' input or disabled writes, and writes only when a case-insensitive comparison finds a
    ''' different name.
    ''' </summary>
    Public Sub MemorizzaDeviceCompletoInRegistro(ByVal nome As String)

        Dim name As String

        If nome = "" Then Exit Sub
        If RegistryWritesDisabled Then Exit Sub

        name = CStr(GetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", ""))


        If name = vbNullString Then
            'nessun device
            SetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", nome)
        Else
            'un device esiste
            If name.ToUpper <> nome.ToUpper Then
                'file diverso
                SetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", nome)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes db to XMLFileName through the remote interface when its ServerEnable is True,
    ''' otherwise through the local helper. On success it replaces the cache entry, so the next
    ''' MyReadXML_general for the same file can be served from memory.
    ''' </summary>
    Public Sub MyWriteXML_general(ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal db As DataSet, ByVal XMLFileName As String, ByVal xmlwm As XmlWriteMode, ByRef IsLocked As Boolean)

        Dim serverenable As Boolean
        Dim e As Exception

        If MyRemotableInterface IsNot Nothing Then
            Try
                serverenable = MyRemotableInterface.ServerEnable
            Catch e
                serverenable = False
            End Try
        Else
            serverenable = False
        End If

        Dim dfad As Date
        If serverenable Then
            If MyRemotableInterface.MyWriteXML_general(db, XMLFileName, dfad, xmlwm, IsLocked) Then
                _datasetDictionary.SetDataset(XMLFileName, True, False, db, dfad, 1, False, False, 0, 0, False, False)
            End If
        Else
            If _xmlHelper.MyWriteXML_general_NOSERVER(db, XMLFileName, xmlwm, IsLocked) Then
                Dim DateTime As Date

                ' The cache date is the file's date read back from disk, so the to-the-second
                ' comparison in MyReadXML_general matches and the next read uses the cache.
                DateTime = FileDateTime(XMLFileName)
                _datasetDictionary.SetDataset(XMLFileName, True, False, db, DateTime, 1, False, False, 0, 0, False, False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes db to the file of the device at IndiceDevice, but only when the device list marks it
    ''' unencrypted and the file already exists. Returns True only when that first write succeeds.
    ''' </summary>
    Public Function MyWriteXML_device(ByVal ownerform As Form, ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal db As DataSet, ByVal IndiceDevice As Integer, ByVal VerificaformaleCampirichiesta As Boolean, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean
        Dim RitornoFunzione As Boolean = False

        Dim deviceEncrypted As Boolean = False
        Dim PPFLAg As Boolean = False

        GetDeviceIsEncrypted(IndiceDevice, deviceEncrypted, PPFLAg)

        If Not deviceEncrypted Then
            Dim devicePath As String = GetDevice_PathAndCompleteName(IndiceDevice)
            If File.Exists(devicePath) AndAlso MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, db, devicePath, IndiceDevice, GetDevice_BaseName(IndiceDevice), deviceEncrypted, PPFLAg, VerificaformaleCampirichiesta, aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then
                ' When the complete name differs from the base name, a leftover file under the
                ' base name is deleted after the write, so only the complete-name file remains.
                If GetDevice_PathAndCompleteName(IndiceDevice) <> GetDevice_PathAndBaseName(IndiceDevice) Then
                    If File.Exists(GetDevice_PathAndBaseName(IndiceDevice)) Then
                        File_SafeDelete(GetDevice_PathAndBaseName(IndiceDevice))
                    End If
                Else
                    ' When the two names are equal and this row is not Main, the first other row
                    ' with the same DeviceName that is Main gets the same dataset written to its
                    ' own file. That second write does not change the return value.
                    If Not CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Main")) Then

                        Dim k As Integer
                        For k = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            If StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName") = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") Then
                                If (k <> IndiceDevice) Then
                                    If CBool(DevicesDataSet.Tables("Devices").Rows(k).Item("Main")) Then
                                        Dim deviceisencryptedflagm As Boolean = False
                                        Dim PPFLAgm As Boolean = False

                                        GetDeviceIsEncrypted(k, deviceisencryptedflagm, PPFLAgm)
                                        MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, db, GetDevice_PathAndCompleteName(k), k, GetDevice_BaseName(k), deviceisencryptedflagm, PPFLAgm, VerificaformaleCampirichiesta)
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                RitornoFunzione = True
            End If
        End If

        Return RitornoFunzione
    End Function
    ''' <summary>
    ''' Writes an unencrypted device dataset; when criptato is True nothing is written and False is
    ''' returned. On success, the Version row, if any, is read and passed to CopyToBeautyMirror, and
    ''' PropagateMainDeviceToSiblings then runs for DeviceIndex.
    ''' </summary>
    Public Function MyWriteXML_device_DeviceFileName(ByVal ownerform As Form, ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal db As DataSet, ByVal DeviceFileName As String, ByVal DeviceIndex As Integer, ByVal DeviceName As String, ByVal criptato As Boolean, ByVal CP As Boolean, ByVal VerificaFormaleCampiRichiesta As Boolean, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean

        Dim RitornoFunzione As Boolean = False

        Dim DataSetRempty As Boolean
        Dim DataSetRchanged As Byte
        Dim DataSetREsitenzaCampi As Byte

        If Not criptato Then
            ' The dataset name becomes the XML root element, so it is set to the device base name
            ' before writing.
            If db.DataSetName <> DeviceName Then
                db.DataSetName = DeviceName
            End If

            If VerificaFormaleCampiRichiesta Then
                VerificaFormaleCampiDelleTabelleDelDataset(db)
            End If

            If WriteDatasetXml(ownerform, MyRemotableInterface, db, DeviceFileName, XmlWriteMode.WriteSchema, criptato, DataSetRempty, DataSetRchanged, DataSetREsitenzaCampi, aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then
                ' When the Version table is missing or empty, mydeviceversion keeps its initial
                ' value and is still passed to CopyToBeautyMirror.
                Dim mydeviceversion As MyVersion = Nothing
                If db.Tables.Contains("Version") Then
                    If db.Tables("Version").Rows.Count > 0 Then
                        mydeviceversion.Major = CInt(db.Tables("Version").Rows(0).Item("Major"))
                        mydeviceversion.Minor = CInt(db.Tables("Version").Rows(0).Item("Minor"))
                        mydeviceversion.Build = CInt(db.Tables("Version").Rows(0).Item("Build"))
                        mydeviceversion.Revision = CInt(db.Tables("Version").Rows(0).Item("Revision"))
                    End If
                End If
                Call CopyToBeautyMirror(MyRemotableInterface, DeviceFileName, mydeviceversion, True)
                Call PropagateMainDeviceToSiblings(MyRemotableInterface, DeviceIndex)
                RitornoFunzione = True
            End If
        End If
        MyWriteXML_device_DeviceFileName = RitornoFunzione
    End Function

    ''' <summary>
    ''' Probes a file by trying to open it for reading without sharing it. An open that fails means
    ''' another handle holds the file, so LockedFileResult is returned; otherwise the result is
    ''' OpenFileResult, or MissingFileResult when the file does not exist.
    ''' </summary>
    Private Function GetFileLockState(ByVal Filename As String) As Integer

        Dim res As Long
        Dim d As Long
        Dim mo As Integer

        If File.Exists(Filename) Then
            res = CreateFileA(Filename, &H80000000, 0, 0, 3, 128, 0)
            ' CreateFileA returns -1 when the open fails, which here marks the file as busy.
            If (res = -1) Then
                'file is busy
                mo = LockedFileResult
            Else
                mo = OpenFileResult
            End If
            d = CloseHandle(res)
        Else
            mo = MissingFileResult
        End If
        GetFileLockState = mo

    End Function

End Class
