' Reads and updates the device list held in the "Devices" table of DevicesDataSet, and loads and
' saves device XML files through a cache that is checked against file dates. The per-device
' getters index that table by row number. The CAN id helpers combine the base id columns with the
' whitespace-separated multi-device columns and convert the values through ResolveEcuCanId.
' MyReadXML_general and MyReadXML_device_MACRO compare the cached file date with the file's
' current date and return the cached DataSet when the two match to the second; otherwise they read
' through the remote interface when its ServerEnable is True, or through _localXmlHandler, and
' then refresh _datasetCache. Writes use the same server-or-local split and refresh the cache with
' the new file date, and the last device names used are kept as settings by the Memorizza and
' Leggi pairs.
Imports System.IO
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports RemoteDeviceManagementInterface
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.FileModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.EvneZa
Namespace Global.DorroLio

Partial Public Class EvmeLor
    Implements IDisposable

#Region "Variabili private"

#End Region

#Region "Variabili public"
    ' Dataset per la gestione della lista device (versione XML)
#End Region

#Region "Variabili private string"

    ' Nomi dei file di lista device
#End Region

    ''' <summary>
    ''' Returns the raw text of the ToEcu_App_CAN_Id column for row IndiceDevice; the index must lie
    ''' within the rows of the Devices table, as for every accessor below that takes one.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String
        GetDevice_ToEcu_App_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id")
    End Function

    ''' <summary>
    ''' Returns the whitespace-separated list of multi-device keys; its tokens line up by position
    ''' with the values in App_CAN_Id_MultiDevice, which
    ''' GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey relies on.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(ByVal IndiceDevice As Integer) As String
        GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id_MultiDevice")
    End Function

    ''' <summary>
    ''' Finds the device row for a key that may carry a multi-device id, then returns the App CAN id
    ''' as a number, preferring the value paired with that multi id over the row's base App_CAN_Id.
    ''' </summary>
    Public Function GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(ByVal UnknownDeviceKey_With_ToEcu_App_CANK_Applied As String) As Integer

        Dim idx As Integer
        Dim MyMultiID As String
        Dim IdArray() As String
        Dim ValueArray() As String
        Dim imulti As Integer

        ' Zero doubles as the not-found marker: the fallback below runs whenever the result is
        ' still 0 after the search.
        GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey = 0
        idx = GetDevice_Index(UnknownDeviceKey_With_ToEcu_App_CANK_Applied)
        ' The multi id is upper-cased and compared with the upper-cased key list, so the match
        ' ignores case.
        MyMultiID = ExtractMultiDeviceID(UnknownDeviceKey_With_ToEcu_App_CANK_Applied)
        MyMultiID = MyMultiID.ToUpper
        If Not MyMultiID = "" Then
            ' The paired lists are consulted only for rows flagged as multi-device; other rows go
            ' straight to the base id.
            If GetDevice_MultiDevice(idx) Then
                ' Vediamo se il device identificato dalla chiave Multi è nei multi pieni (in modo da prendere l'id specifico e non quello generico; non deve mai capitare che anche un dispositivo senza multi pieni abbia l'ID specifico, ma meglio gestire il caso)
                IdArray = Regex.Split(GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(idx).ToUpper.Trim(), "\s+")
                ' Keys and values are split the same way, so key token i pairs with value token i;
                ' for keys "A1 B2" and values "701 702", a multi id of b2 gives ValEsa of "702".
                ValueArray = Regex.Split(GetDevice_App_CANK_Applied_Id_MultiDevice(idx).ToUpper.Trim(), "\s+")
                ' The loop does not stop at a match, so if a key appears twice the later pairing
                ' wins.
                For imulti = 0 To IdArray.Length - 1
                    If IdArray(imulti) = MyMultiID Then
                        GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey = ValEsa(ValueArray(imulti))
                    End If
                Next
            End If
        End If
        ' Reached when there was no multi id, no matching key, or the matched value converted to
        ' 0; in each of these cases the row's base App_CAN_Id is used.
        If GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey = 0 Then
            ' Se non ho trovato l'ID in multis pieni, prendo l'ID base del dispositivo base
            GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey = ValEsa(GetDevice_App_CANK_Applied_Id(idx))
        End If
    End Function

    ''' <summary>
    ''' Returns the base App_CAN_Id text, which is the fallback when no multi-device value applies.
    ''' </summary>
    Public Function GetDevice_App_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String
        GetDevice_App_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id")
    End Function

    ''' <summary>
    ''' Returns the multi-device value list, paired by position with ToEcu_App_CAN_Id_MultiDevice.
    ''' </summary>
    Public Function GetDevice_App_CANK_Applied_Id_MultiDevice(ByVal IndiceDevice As Integer) As String
        GetDevice_App_CANK_Applied_Id_MultiDevice = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id_MultiDevice")
    End Function

    ''' <summary>
    ''' These kernel-side counterparts of the application id columns return the raw text with no
    ''' conversion.
    ''' </summary>
    Public Function GetDevice_ToEcu_Kernel_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String
        GetDevice_ToEcu_Kernel_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_Kernel_CAN_Id")
    End Function

    Public Function GetDevice_Kernel_CANK_Applied_Id(ByVal IndiceDevice As Integer) As String
        GetDevice_Kernel_CANK_Applied_Id = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_CAN_Id")
    End Function

    ''' <summary>
    ''' Converts the row's ToEcu application id to its final numeric form. The Line column chooses
    ''' between the K-LINE pass-through and the CAN path, and App_Extended_CAN_Id_Flag decides
    ''' whether the value is unpacked as an extended id first.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_EFI_Id(ByVal IndiceDevice As Integer) As Integer
        Dim IdIsExtended As Boolean
        Dim MylineString As String
        Dim MyToEcu_App_Id As Integer
        ' The column text is converted to Boolean on assignment, so the column must hold text that
        ' VB can convert, such as True or False.
        IdIsExtended = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag")
        MylineString = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Line")
        MyToEcu_App_Id = ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id"))
        GetDevice_ToEcu_App_EFI_Id = ResolveEcuCanId(MylineString, IdIsExtended, MyToEcu_App_Id)
    End Function

    ''' <summary>
    ''' Returns one resolved id for each token of the base id followed by the multi-device ids, all
    ''' converted with the same Line and extended flag that GetDevice_ToEcu_App_EFI_Id uses.
    ''' </summary>
    Public Function GetDevice_ToEcu_App_EFI_Id_MultiDevice(ByVal IndiceDevice As Integer) As Integer()
        Dim IdIsExtended As Boolean
        Dim MylineString As String
        Dim ToEcu_Apps() As String
        Dim ToEcu_App() As Integer
        Dim i As Integer
        IdIsExtended = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag")
        MylineString = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Line")
        ' The base id comes first, then the multi ids. Each run of whitespace separates two
        ' tokens, so there is one entry per token and index 0 holds the base id's token.
        ToEcu_Apps = Regex.Split((StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id").Trim() & " " & StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id_MultiDevice").Trim()).TrimEnd(), "\s+")
        ' ReDim to -1 gives an empty array, and the Preserve that follows sizes it to exactly one
        ' slot per token.
        ReDim ToEcu_App(-1)
        ReDim Preserve ToEcu_App(ToEcu_Apps.Length - 1)
        ' With a base id and an empty multi list, the joined text "X " trims to "X", so the array
        ' has one element, equal to GetDevice_ToEcu_App_EFI_Id for the same row.
        For i = 0 To ToEcu_Apps.Length - 1 Step 1
            Dim ToEcuAppi As Integer = ValEsa(ToEcu_Apps(i))
            ToEcu_App(i) = ResolveEcuCanId(MylineString, IdIsExtended, ToEcuAppi)
        Next
        GetDevice_ToEcu_App_EFI_Id_MultiDevice = ToEcu_App
    End Function

    ''' <summary>
    ''' The single and multi-device getters both call this so they apply the same rule; only
    ''' CANK_ToEcu_ID feeds the result, and CANK_ToEcu_PRI is only filled.
    ''' </summary>
    Private Function ResolveEcuCanId(ByVal MylineString As String, ByVal IdIsExtended As Boolean, ByVal ToEcuAppi As Integer) As Integer
        Dim CANK_ToEcu_ID As Integer
        Dim CANK_ToEcu_PRI As Integer
        ' The line name is matched exactly: only K-LINE takes the pass-through branch, and every
        ' other value, including an empty string, takes the CAN path.
        Select Case MylineString
            Case "K-LINE"
                ' id non esteso
                Try
                    ResolveEcuCanId = ToEcuAppi
                Catch ex As Exception
                    ResolveEcuCanId = 0
                End Try

            Case Else
                ' id esteso
                If IdIsExtended Then
                    ' EstrapolaDatiDaIdEstesoSingolo fills CANK_ToEcu_ID and CANK_ToEcu_PRI from
                    ' the packed value.
                    EstrapolaDatiDaIdEstesoSingolo(ToEcuAppi, CANK_ToEcu_ID, CANK_ToEcu_PRI)
                Else
                    ' OK ID NON ESTESO
                    CANK_ToEcu_ID = ToEcuAppi
                End If
                ' The backslash is integer division, so the Integer result is truncated. An id
                ' of 2021 returns 252, and 2020 also returns 252. K-LINE ids skip this
                ' division and come back unchanged.
                ResolveEcuCanId = CANK_ToEcu_ID \ 8
        End Select
    End Function

    ''' <summary>
    ''' The direct Item reads below convert the stored column value to the function's return type,
    ''' so these columns must hold a value convertible to that type.
    ''' </summary>
    Public Function GetDevice_NewKernel(ByVal IndiceDevice As Integer) As Boolean
        GetDevice_NewKernel = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("NewKernel")
    End Function

    ''' <summary>
    ''' Line and Line_Kernel hold separate line names for the application and the kernel;
    ''' ResolveEcuCanId reads only Line.
    ''' </summary>
    Public Function GetDevice_LineString_Application(ByVal IndiceDevice As Integer) As String
        GetDevice_LineString_Application = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Line")
    End Function

    Public Function GetDevice_LineString_Kernel(ByVal IndiceDevice As Integer) As String
        GetDevice_LineString_Kernel = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Line_Kernel")
    End Function

    ''' <summary>
    ''' Nominal and applied bit rates live in separate columns, each with a kernel variant, and the
    ''' getters do not fall back from one to another.
    ''' </summary>
    Public Function GetDevice_BitRate(ByVal IndiceDevice As Integer) As Integer
        GetDevice_BitRate = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("BitRate")
    End Function

    Public Function GetDevice_BitRate_Kernel(ByVal IndiceDevice As Integer) As Integer
        GetDevice_BitRate_Kernel = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("BitRate_Kernel")
    End Function

    Public Function GetDevice_Applied_BitRate(ByVal IndiceDevice As Integer) As Integer
        GetDevice_Applied_BitRate = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Applied_BitRate")
    End Function
    Public Function GetDevice_Applied_BitRate_Kernel(ByVal IndiceDevice As Integer) As Integer
        GetDevice_Applied_BitRate_Kernel = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Applied_BitRate_Kernel")
    End Function

    Public Function GetDevice_MC_LSBMSB(ByVal IndiceDevice As Integer) As Boolean
        GetDevice_MC_LSBMSB = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MC_LSBMSB")
    End Function

    Public Function GetDevice_MC_ForceTSAddressToMSBLSB(ByVal IndiceDevice As Integer) As Boolean
        GetDevice_MC_ForceTSAddressToMSBLSB = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MC_ForceTSAddressToMSBLSB")
    End Function

    Public Function GetDevice_ELFIsFullyValidated(ByVal IndiceDevice As Integer) As Boolean
        GetDevice_ELFIsFullyValidated = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("FullyValidated")
    End Function

    Public Function GetDevice_DescriptorsAreValidated(ByVal IndiceDevice As Integer) As Boolean
        GetDevice_DescriptorsAreValidated = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DescriptorsAreValidated")
    End Function

    ''' <summary>
    ''' Reports both the Encrypted and CP columns of one row through the ByRef arguments;
    ''' SetDeviceIsEncrypted writes the same pair.
    ''' </summary>
    Public Sub GetDeviceIsEncrypted(ByVal IndiceDevice As Integer, ByRef DeviceIsEncrypted As Boolean, ByRef DICP As Boolean)
        DeviceIsEncrypted = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Encrypted")
        DICP = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CP")
    End Sub

    ''' <summary>
    ''' Name-based overload: a name that GetDevice_Index cannot place gives a negative index, and
    ''' both flags then come back False instead of raising.
    ''' </summary>
    Public Sub GetDeviceIsEncrypted(ByVal FullPathDeviceName As String, ByRef DeviceIsEncrypted As Boolean, ByRef DICP As Boolean)
        Dim IndiceDevice As Integer

        IndiceDevice = GetDevice_Index(FullPathDeviceName)
        If IndiceDevice >= 0 Then
            DeviceIsEncrypted = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Encrypted")
            DICP = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CP")
        Else
            DeviceIsEncrypted = False
            DICP = False
        End If
    End Sub

    ''' <summary>
    ''' Changes only the in-memory table; the change reaches disk only when SaveDevicesXML is
    ''' called, as MyReadXML_device_MACRO does after calling this.
    ''' </summary>
    Public Sub SetDeviceIsEncrypted(ByVal IndiceDevice As Integer, ByVal DeviceIsEncrypted As Boolean, ByVal DICP As Boolean)
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Encrypted") = DeviceIsEncrypted
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CP") = DICP
    End Sub

    ''' <summary>
    ''' Saves the whole device list twice, both times with the schema: to _deviceDlixPath with code
    ''' page 65001 (UTF-8) and to _ansiXmlFileName with code page 1252.
    ''' </summary>
    Public Sub SaveDevicesXML(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface)
        ' Genera un XML
        DevicesDataSet.DataSetName = "DeviceList"
        ' MyOldLock starts False and is passed to both writes as the IsLocked argument.
        Dim MyOldLock As Boolean
        Try
            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, _deviceDlixPath, XmlWriteMode.WriteSchema, MyOldLock, 65001)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
        ' Each write has its own Try, so a failure on the first file is only logged and the second
        ' file is still written.
        Try
            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, _ansiXmlFileName, XmlWriteMode.WriteSchema, MyOldLock, 1252)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try

    End Sub

    ' Waits to lock dataset.
    Private Sub WaitForDatasetLock(ByVal MyFileFullPathNameAndExtension As String, ByVal newlock As Integer)
        ' Calls _datasetCache.Lock until it returns True or about 5000 ms of TickCount have
        ' passed. The loop has no pause, so Lock is retried continuously. Because And evaluates
        ' both operands, Lock is also called on the pass that ends the loop by timeout.
        Dim myold_ticktime As Long

        myold_ticktime = System.Environment.TickCount

        ' Aspettiamo il lock in ingresso.
        ' Attende massimo 5 sec
        Do While _datasetCache.Lock(MyFileFullPathNameAndExtension, newlock) = False And System.Environment.TickCount - myold_ticktime < 5000
            SuperDebugPrint("Waiting for better times..")
        Loop
    End Sub

    ''' <param name="IsLocked">Is called with true if the caller later calls either mywritexml_general or ectinternalunlock</param>
    Public Function MyReadXML_general(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByRef Db As DataSet, ByVal XMLFileName As String, ByRef IsLocked As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean
        ' Reads a general XML file into Db and returns True on success; the fresh-read path also
        ' loads conversion formulas for DoNotAlterDevice and stores the result in the cache with
        ' its file date.
        Dim TimeDateFromName As Date
        Dim TimeDateFromDisk As Date
        Dim localmyreadxml_general_success As Boolean
        Dim HasServer As Boolean
        Dim local_read_only_flag As Boolean

        ' The name goes through CleanMultiDeviceSuffix before any cache lookup, read or cache
        ' store, so all of these use the same key.
        localmyreadxml_general_success = False
        ' Elimina il multisuffisso dal nome
        XMLFileName = CleanMultiDeviceSuffix(XMLFileName)

        ' A missing interface and a ServerEnable that throws both count as no server, so the local
        ' path is used.
        If Not IsNothing(MyRemotableInterface) Then
            Try
                HasServer = MyRemotableInterface.ServerEnable
            Catch ex As Exception
                HasServer = False
            End Try

        Else
            HasServer = False
        End If


        local_read_only_flag = False

        ' ok1 becomes True only when both dates were obtained, the cached one and the one from the
        ' server or FileDateTime; a file whose date cannot be read leaves it False without
        ' raising.
        Dim ok1 As Boolean = False
        If HasServer Then
            If _datasetCache.GetFileDate(XMLFileName, TimeDateFromName) And
                MyRemotableInterface.GetSystemFileDate(XMLFileName, TimeDateFromDisk) Then
                ok1 = True
            End If
        Else
            If _datasetCache.GetFileDate(XMLFileName, TimeDateFromName) Then
                Try
                    TimeDateFromDisk = FileDateTime(XMLFileName)
                    ok1 = True
                Catch ex As Exception

                End Try

            End If
        End If

        If ok1 Then
            Try
                ' The dates are compared at whole-second resolution; any other difference, in
                ' either direction, forces a fresh read.
                If DateDiff(DateInterval.Second, TimeDateFromName, TimeDateFromDisk) = 0 Then
                    local_read_only_flag = True
                End If
            Catch ex As Exception

            End Try
        End If


        ' On a cache hit, Db comes from the cache, IsLocked is left untouched and no conversion
        ' formulas are reloaded.
        If local_read_only_flag Then
            ' Esame diretto dal dictionary..
            If _datasetCache.GetDataset(XMLFileName, Db, TimeDateFromName, 1, False, False, 0, 0, DeviceIsEncrypted, False) Then
                localmyreadxml_general_success = True
                MyReadXML_general = True
            End If
        End If

        ' Also reached when the dates matched but GetDataset returned nothing, so a missing entry
        ' falls back to a real read.
        If Not localmyreadxml_general_success Then
            If HasServer Then
                MyReadXML_general = MyRemotableInterface.MyReadXML_general(Db, XMLFileName, TimeDateFromName, IsLocked, DeviceIsEncrypted)
            Else
                ' The local read takes no date argument, so the date stored with the dataset is
                ' read from disk afterwards; the server call receives TimeDateFromName instead.
                MyReadXML_general = _localXmlHandler.MyReadXML_general_NOSERVER(Db, XMLFileName, IsLocked, DeviceIsEncrypted)
                If MyReadXML_general Then
                    TimeDateFromName = FileDateTime(XMLFileName)
                End If
            End If


            ' After any successful read the cache entry is replaced with Db and its file date, so
            ' the next call for an unchanged file takes the cache path.
            If MyReadXML_general Then
                If AlterParameter = AlterDeviceEnum.DoNotAlterDevice Then
                    ' Conversion formulas are loaded only for DoNotAlterDevice reads; in other
                    ' modes the dataset is cached without this step.
                    If LoadConversionFormulas(Db, MyRemotableInterface, AlterParameter) Then

                        Dim ColSel As DataColumnCollection = Db.Tables("CalibrationScalings").Columns
                        If ColSel.Contains("G3") Then
                        End If

                    End If

                End If
                ' Aggiorna la cache
                _datasetCache.SetDataset(XMLFileName, True, False, Db, TimeDateFromName, 1, False, False, 0, 0, DeviceIsEncrypted, False)
            End If

        End If
    End Function


    ''' <param name="IsLocked">Usato per passatore da thread chiamato</param>
    Public Function MyReadXML_device_MACRO(ByVal ownerform As Form,
                                           ByVal MyRemotableInterface As IRemoteDeviceManagementInterface,
                                           ByVal AlterParameter As AlterDeviceEnum,
                                           ByRef db As DataSet,
                                           ByVal Original_XMLFileName As String,
                                           ByRef IsLocked As Boolean,
                                           Optional ByVal Separator As Integer = 0,
                                           Optional ByRef checksumexists As Boolean = Nothing,
                                           Optional ByRef checksumresult As Boolean = Nothing,
                                           Optional ByRef checksum_b1_value As Byte = Nothing,
                                           Optional ByRef checksum_b2_value As Byte = Nothing,
                                           Optional ByVal memoflag As Boolean = True,
                                           Optional ByRef DeviceIsEncryptedFlag As Boolean = Nothing, Optional ByRef DeviceIsPPFlag As Boolean = Nothing,
                                           Optional ByVal aptu As Boolean = Nothing) As Boolean
        ' Loads a device file into db, keeps the device list's encryption flags in step with what
        ' the load reports, and can record the device as the last one used. An empty name returns
        ' False and changes no state. Otherwise the steps run in this order: cache or fresh read,
        ' flag comparison and device-list save, rewrite of the device file, then the registry
        ' update.
        Dim XMLFileName As String

        Dim localmyreadxml_device_success As Boolean
        ' local variables
        Dim DatasetModificatoflag As Boolean
        Dim HasServer As Boolean
        Dim local_normal_open_flag As Boolean
        Dim local_read_only_flag As Boolean

        localmyreadxml_device_success = False

        If Original_XMLFileName = "" Then
            MyReadXML_device_MACRO = False
        Else

            ' The cache, the device-list lookup and the read all use the name without its
            ' multi-device suffix, while the registry step at the end uses Original_XMLFileName.
            XMLFileName = CleanMultiDeviceSuffix(Original_XMLFileName)

            local_normal_open_flag = False
            DatasetModificatoflag = False
            ' recupera i dati di criptazione memorizzati sull'hard disk
            Dim DeviceIsEncrypted As Boolean
            Dim DICP As Boolean
            ' These are the flags recorded in the device list, False for a file the list does not
            ' know; they are compared with the loaded file's flags after the read.
            GetDeviceIsEncrypted(XMLFileName, DeviceIsEncrypted, DICP)
            ' sovrascrive i dati di criptazione in base alla specifica del file caricato
            DeviceIsPPFlag = False
            DeviceIsEncryptedFlag = False

            Dim aa As Long
            aa = System.Environment.TickCount

            Dim CASAOServer As Boolean
            Dim TimeDateFromName As Date
            Dim TimeDateFromDisk As Date

            If Not IsNothing(MyRemotableInterface) Then
                Try
                    HasServer = MyRemotableInterface.ServerEnable
                Catch ex As Exception
                    HasServer = False
                End Try
            Else
                HasServer = False
            End If

            CASAOServer = False
            local_read_only_flag = False


            Dim ok1 As Boolean = False
            If HasServer Then
                If _datasetCache.GetFileDate(XMLFileName, TimeDateFromName) And
                    MyRemotableInterface.GetSystemFileDate(XMLFileName, TimeDateFromDisk) Then
                    ok1 = True
                End If
            Else
                If _datasetCache.GetFileDate(XMLFileName, TimeDateFromName) Then
                    Try
                        TimeDateFromDisk = FileDateTime(XMLFileName)
                        ok1 = True
                    Catch ex As Exception

                    End Try

                End If
            End If

            If ok1 Then
                Try
                    If DateDiff(DateInterval.Second, TimeDateFromName, TimeDateFromDisk) = 0 Then
                        local_read_only_flag = True
                    End If
                Catch ex As Exception

                End Try
            End If

            ' aptu bypasses the cache even when the dates match, forcing a read through the server
            ' or the local handler.
            If local_read_only_flag And Not aptu Then
                ' Esame diretto dal dictionary..
                If _datasetCache.GetDataset(XMLFileName, db, TimeDateFromName, 1, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then
                    ' CASAOServer marks a cache hit, which skips the read, the formula load and
                    ' the cache refresh below.
                    CASAOServer = True
                    localmyreadxml_device_success = True
                End If
            End If

            If Not CASAOServer Then

                If HasServer Then

                    ' The server (the main menu's) gets no window: one of the calling process
                    ' can't be handed across the remoting channel.
                    localmyreadxml_device_success = MyRemotableInterface.MyReadXML_device(Nothing, db, XMLFileName, TimeDateFromName, IsLocked,
                                                                                          DatasetModificatoflag, local_normal_open_flag,
                                                                                          Separator,
                                                                                          checksumexists, checksumresult,
                                                                                          checksum_b1_value, checksum_b2_value, DeviceIsEncrypted, DICP, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)


                Else
                    ' The local handler receives ownerform, unlike the server call. Both calls
                    ' receive DatasetModificatoflag and local_normal_open_flag, which decide the
                    ' save and rewrite steps below.
                    localmyreadxml_device_success = _localXmlHandler.MyReadXML_device_NOSERVER(ownerform, db, XMLFileName, IsLocked,
                                                                    DatasetModificatoflag,
                                                                    local_normal_open_flag,
                                                                    Separator,
                                                                    checksumexists, checksumresult,
                                                                    checksum_b1_value, checksum_b2_value, DeviceIsEncrypted, DICP, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)

                    If localmyreadxml_device_success Then
                        ' Same date handling as in MyReadXML_general: the date stored in the cache
                        ' is the file's date after the local read.
                        TimeDateFromName = FileDateTime(XMLFileName)
                    End If

                End If

                If localmyreadxml_device_success Then
                    If AlterParameter = AlterDeviceEnum.DoNotAlterDevice Then
                        LoadConversionFormulas(db, MyRemotableInterface, AlterParameter)
                    End If

                    ' The cache is refreshed with the checksum and flag outputs of the read, so a
                    ' later cache hit returns them too.
                    _datasetCache.SetDataset(XMLFileName, True, False, db, TimeDateFromName, 1, checksumexists, checksumresult, checksum_b1_value, checksum_b2_value, DeviceIsEncryptedFlag, DeviceIsPPFlag)
                End If
            End If

            ' aggiorna la lista dispositivi se c'è stato un cambiamento nei bit di criptazione (potrebbe avvenire quando si carica un file criptato che un precedente utente ha erroneamente salvato come non criptato, o viceversa)
            aa = System.Environment.TickCount
            ' The flags can come from the cache, the server or the local file. After a successful
            ' load, any difference from the device list rewrites that row and saves the list. Both
            ' flags were set to False above, so only the load path can make them True.
            If localmyreadxml_device_success AndAlso (DeviceIsEncryptedFlag <> DeviceIsEncrypted Or DeviceIsPPFlag <> DICP) Then
                Dim ContatoreDevice As Integer
                ContatoreDevice = GetDevice_Index(XMLFileName)
                ' Writes the flags the load reported into the device-list row; for example, a file
                ' recorded as not encrypted that loads as encrypted sets Encrypted to True and
                ' forces the save below.
                SetDeviceIsEncrypted(ContatoreDevice, DeviceIsEncryptedFlag, DeviceIsPPFlag)
                DatasetModificatoflag = True
            End If
            ' salva se è il caso di salvare
            If DatasetModificatoflag Then
                ' Saves the whole device list, to both files written by SaveDevicesXML, when the
                ' read or the flag check changed it.
                SaveDevicesXML(MyRemotableInterface)
            End If

            ' aggiorna installed ed installedMajor se la chiave è diversa da quella di lancio..
            If local_normal_open_flag Then
                Dim IndiceDevice As Integer
                IndiceDevice = GetDevice_Index(XMLFileName)
                ' After a normal open, the loaded dataset is written back through
                ' MyWriteXML_device with the formal check requested; that call writes nothing for
                ' a device flagged as encrypted.
                MyWriteXML_device(ownerform, MyRemotableInterface, db, IndiceDevice, True)
            End If
            If memoflag Then
                ' Both names are taken from Original_XMLFileName rather than the cleaned name: the
                ' base entry stores the key derived from it, and the full entry stores the file
                ' name without its extension.
                MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(GetDevice_DeviceKeyWITHMultipleIDFromUnknown(Original_XMLFileName))
                MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(System.IO.Path.GetFileNameWithoutExtension(Original_XMLFileName))
            End If

            ' The result reflects only the load; the results of the save and rewrite steps do not
            ' change it.
            MyReadXML_device_MACRO = localmyreadxml_device_success

        End If

    End Function

    ''' <summary>
    ''' Returns the stored LastUsedDeviceName, or an empty string when the value is missing or
    ''' reading it throws; exceptions are only logged.
    ''' </summary>
    Public Function LeggiDeviceBaseDaRegistro_WITHMultiDeviceID() As String
        Dim StoredApp As String
        StoredApp = ""
        Try
            StoredApp = GetJalriRiaSettingRegistryValue(False, "LastUsedDeviceName", "")
            If StoredApp Is Nothing Then StoredApp = ""
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            If StoredApp Is Nothing Then StoredApp = ""
        End Try
        Return StoredApp
    End Function

    ''' <summary>
    ''' E' possibile inviare anche stringhe vuote
    ''' LastUsedDeviceNamee LastUsedDeviceFullName sono usati soltanto negli script.
    ''' </summary>
    ''' <param name="DeviceKey"></param>
    Public Sub MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(ByVal DeviceKey As String)
        ' Writes the key only when it is non-empty, _disableSettingWrite is off, and the stored
        ' value differs ignoring case; for example, writing Dev1 over DEV1 is skipped.
        Dim StoredApp As String
        If Not DeviceKey = "" Then
            If Not _disableSettingWrite Then
                StoredApp = GetJalriRiaSettingRegistryValue(False, "LastUsedDeviceName", "")
                ' For a String, = Nothing is also True for an empty string, so an empty stored
                ' value is overwritten as well.
                If StoredApp = Nothing Then
                    SetJalriRiaSettingRegistryValue("LastUsedDeviceName", DeviceKey)
                Else
                    If StoredApp.ToUpper <> DeviceKey.ToUpper Then
                        SetJalriRiaSettingRegistryValue("LastUsedDeviceName", DeviceKey)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same read pattern as LeggiDeviceBaseDaRegistro_WITHMultiDeviceID, applied to
    ''' LastUsedDeviceFullName.
    ''' </summary>
    Public Function LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId() As String
        Dim StoredApp As String
        StoredApp = ""
        Try
            StoredApp = GetJalriRiaSettingRegistryValue(False, "LastUsedDeviceFullName", "")
            If StoredApp Is Nothing Then StoredApp = ""
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            If StoredApp Is Nothing Then StoredApp = ""
        End Try
        Return StoredApp
    End Function

    ''' <summary>
    ''' Same write rules as MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId, applied to
    ''' LastUsedDeviceFullName.
    ''' </summary>
    Public Sub MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(ByVal DeviceKeyAndELF As String)
        Dim StoredApp As String
        If Not DeviceKeyAndELF = "" Then
            If Not _disableSettingWrite Then
                StoredApp = GetJalriRiaSettingRegistryValue(False, "LastUsedDeviceFullName", "")
                If StoredApp = Nothing Then
                    SetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", DeviceKeyAndELF)
                Else
                    If StoredApp.ToUpper <> DeviceKeyAndELF.ToUpper Then
                        SetJalriRiaSettingRegistryValue("LastUsedDeviceFullName", DeviceKeyAndELF)
                    End If
                End If
            End If
        End If

    End Sub


    ''' <param name="IsLocked">Is to be called with by caller with the semaphore set to true indicating to this function that it should unlock itself.</param>
    Public Sub MyWriteXML_general(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal db As DataSet, ByVal XMLFileName As String, ByVal xmlwm As XmlWriteMode, ByRef IsLocked As Boolean, ByVal MyEncoding As Integer)


        ' Writes db to XMLFileName with the given write mode and code page: through the server
        ' when ServerEnable is True, otherwise through _localXmlHandler. The cache is updated only
        ' after a successful write.
        Dim LocalServerEnable As Boolean
        If Not IsNothing(MyRemotableInterface) Then
            Try
                LocalServerEnable = MyRemotableInterface.ServerEnable
            Catch ex As Exception
                LocalServerEnable = False
            End Try
        Else
            LocalServerEnable = False
        End If

        Dim NewTimeDate As Date
        If LocalServerEnable Then
            If MyRemotableInterface.MyWriteXML_general(db, XMLFileName, NewTimeDate, xmlwm, IsLocked, MyEncoding) Then
                ' The cache entry uses the cleaned name and the date passed through the server
                ' call, with the checksum and encryption fields set to False and 0.
                _datasetCache.SetDataset(CleanMultiDeviceSuffix(XMLFileName), True, False, db, NewTimeDate, 1, False, False, 0, 0, False, False)
            End If
        Else
            If _localXmlHandler.MyWriteXML_general_NOSERVER(db, XMLFileName, xmlwm, IsLocked, MyEncoding) Then
                ' The timestamp is read from disk after the write, so the next
                ' MyReadXML_general sees equal dates and uses the cache (kept under the name it reads).
                NewTimeDate = FileDateTime(XMLFileName)
                _datasetCache.SetDataset(CleanMultiDeviceSuffix(XMLFileName), True, False, db, NewTimeDate, 1, False, False, 0, 0, False, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes db back to the file of device row IndiceDevice and returns True when that write
    ''' succeeds. Nothing is written, and False is returned, when the row is flagged as encrypted or
    ''' its file does not exist.
    ''' </summary>
    Public Function MyWriteXML_device(ByVal ownerform As Form, ByVal MyRemotableInterface As IRemoteDeviceManagementInterface,
                                          ByVal db As DataSet, ByVal IndiceDevice As Integer, ByVal VerificaformaleCampirichiesta As Boolean,
                                          Optional ByVal aptu As Boolean = Nothing, Optional ByVal aptuP As String = "",
                                          Optional ByRef DeviceIsEncryptedFlag As Boolean = Nothing, Optional ByRef DeviceIsPPFlag As Boolean = Nothing) As Boolean

        MyWriteXML_device = False
        Dim dummy1 As Boolean
        Dim dummy2 As Boolean
        ' Only the Encrypted flag, read into dummy1, decides whether the write goes ahead.
        GetDeviceIsEncrypted(IndiceDevice, dummy1, dummy2)
        If Not dummy1 Then ' Device non criptato

            Dim FileFullPathName As String = GetDevice_PathAndCompleteName(IndiceDevice)

            If File.Exists(FileFullPathName) Then
                ' dummy1 is False on this branch, so the write is made as a non-encrypted device.
                If MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, db, FileFullPathName, GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice), dummy1, VerificaformaleCampirichiesta, _
                                                    aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag) Then

                    ' salvataggio andato a buon fine (anche aggiornamento della cache, fatto nella funzione chiamata sopra)
                    If GetDevice_PathAndCompleteName(IndiceDevice) <> GetDevice_BaseFormFullPath_FromIndex(IndiceDevice) Then

                        ' cancella il vecchio file
                        If (File.Exists(GetDevice_BaseFormFullPath_FromIndex(IndiceDevice))) Then
                            ' Runs when the row's full path and its base-form path differ: the
                            ' base-form file is deleted after the new file is saved, so it does
                            ' not remain next to it.
                            File_SafeDelete(GetDevice_BaseFormFullPath_FromIndex(IndiceDevice))
                        End If
                    Else


                        ' When both paths are equal and this row is not the main one, the same
                        ' dataset is also written to the file of a main row with the same
                        ' DeviceName.
                        If CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice). _
                       Item("Main")) = False Then

                            Dim IndiceDevice1 As Integer
                            For IndiceDevice1 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                                If StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice1), "DeviceName") = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") Then
                                    If IndiceDevice1 <> IndiceDevice Then
                                        If CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice1). _
                        Item("Main")) Then
                                            Dim DeviceIsEncryptedFlag1 As Boolean
                                            Dim DeviceIsPPFlag1 As Boolean
                                            GetDeviceIsEncrypted(IndiceDevice1, DeviceIsEncryptedFlag1, DeviceIsPPFlag1)
                                            ' The main row is written with its own Encrypted flag
                                            ' and with aptu off; its result is not checked, so the
                                            ' function still returns True from the first write.
                                            MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, db, GetDevice_PathAndCompleteName(IndiceDevice1), GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice1), DeviceIsEncryptedFlag1, _
                                                                                VerificaformaleCampirichiesta, _
                                                                                False, "", False, False)
                                            ' se entro qua dentro, vuol dire che è una di quelle che necessita di essere aggiornata, ma una sola basta
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                    ' Set only after the first write succeeded; the deletion and the main-row copy
                    ' above do not affect it.
                    MyWriteXML_device = True
                End If
            End If
        End If

    End Function

End Class
End Namespace
