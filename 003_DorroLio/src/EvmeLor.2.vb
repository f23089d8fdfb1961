#Region "Imports"

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports CalneZa
Imports RemoteDeviceManagementInterface

#End Region

#Region ""

Partial Public Class EvmeLor
    Implements IDisposable

#Region "Public Methods"

    ''' <summary>
    ''' Loads the device list into DevicesDataSet. The cached Device.DLIX is tried first when
    ''' this caller is not the application named below and a window of that name exists, or when
    ''' OnlyExistingXML is True. If that read succeeds, the list is used as it is. Otherwise the
    ''' list is rebuilt from the .DEV files in the DEVICE folder, checked against the supported
    ''' version and saved.
    ''' </summary>
    Public Sub LoadDeviceList(ownerform As Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, AlterParameter As AlterDeviceEnum, ApplicationID As String, msg_allowed As Boolean, OnlyExistingXML As Boolean, OscilloscopeEnabled As Boolean)

        Dim last_track_changed_index As Integer
        Dim last_track_changed As Boolean
        Dim MyStartTime As Long
        Dim MyStopTime As Long

        Dim FORZA_READ As Boolean
        Dim ExceptionError As Boolean
        Dim FILE_DATE As Date
        Dim UpdateDescriptor As String

        Dim pbar As BarForm

        last_track_changed_index = 0
        last_track_changed = False

        MyStartTime = My.Computer.Clock.TickCount

        ' Gives "<data folder>\DEVICE\", which holds Device.DLIX, Devices.xml and the device
        ' files.
        UpdateDescriptor = EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\"

        _deviceDlixPath = UpdateDescriptor & "Device.DLIX"
        _ansiXmlFileName = UpdateDescriptor & "Devices.xml"

        Dim ShowBar_ As Boolean

        ShowBar_ = False

        ' The cached-list shortcut is taken only when a process owning a window of this name
        ' is running and this caller is not that application.
        If ApplicationID <> "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER" Then
            If ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER") Then
                ShowBar_ = True
            End If
        End If

        If ShowBar_ = True Or OnlyExistingXML = True Then
            If Not DevicesDataSet Is Nothing Then
                DevicesDataSet.Dispose()
            End If
            DevicesDataSet = New DataSet
            DevicesDataSet.DataSetName = "DeviceList"

            ' A missing Device.DLIX is seeded from Devices.xml. Copy failures are only logged,
            ' and the read below is then skipped.
            If Not File.Exists(_deviceDlixPath) Then
                SendDebugMessage(0, _deviceDlixPath & " does Not exist")

                If File.Exists(_ansiXmlFileName) Then
                    Try
                        File.Copy(_ansiXmlFileName, _deviceDlixPath)
                    Catch exxx As Exception
                        SendDebugMessage(0, "catch 1 : " & exxx.Message)
                    End Try
                Else
                    SendDebugMessage(0, _ansiXmlFileName & " does Not exist")
                End If
            End If

            If File.Exists(_deviceDlixPath) Then

                ' A readable cached list returns at once, with no folder scan and no
                ' Unsupported check.
                If MyReadXML_general(MyRemotableInterface, AlterParameter, DevicesDataSet, _deviceDlixPath, ExceptionError, FORZA_READ) Then
                    MyStopTime = My.Computer.Clock.TickCount

                    Return
                Else
                    ' The file is deleted only when the read failed without setting
                    ' ExceptionError, so the rebuild starts from Devices.xml or from scratch.
                    ' Otherwise the file is kept.
                    If ExceptionError = False Then

                        Try
                            File.Delete(_deviceDlixPath)
                        Catch exx As Exception
                            SendDebugMessage(0, "catch 2 : " & exx.Message)
                        End Try

                    End If
                End If

            End If

        End If

        ' The rebuild always starts from a new DataSet, discarding anything the quick read
        ' loaded.
        If Not DevicesDataSet Is Nothing Then
            DevicesDataSet.Dispose()
        End If
        DevicesDataSet = New DataSet
        DevicesDataSet.DataSetName = "DeviceList"

        Dim Giro As Integer
        Dim attempterror As Boolean

        ' Runs at most twice. The second pass happens only when a per-ELF file was written
        ' during the first, so the folder is scanned again with that file present.
        ' last_track_changed is not cleared between passes, so a schema change also makes the
        ' second pass re-read every device.
        For Giro = 0 To 1

            If Not File.Exists(_deviceDlixPath) Then
                If File.Exists(_ansiXmlFileName) Then
                    Try
                        File.Copy(_ansiXmlFileName, _deviceDlixPath)
                    Catch exxx As Exception
                        SendDebugMessage(0, "catch 3 : " & exxx.Message)
                    End Try
                End If
            End If

            If File.Exists(_deviceDlixPath) Then

                If MyReadXML_general(MyRemotableInterface, AlterParameter, DevicesDataSet, _deviceDlixPath, ExceptionError, FORZA_READ) Then

                    Dim NewXML As Boolean

                    NewXML = False

                    For Each DC As DataColumn In DevicesDataSet.Tables("Devices").Columns
                        ' FileDate is created by plain Columns.Add, which leaves its
                        ' DefaultValue as DBNull, so Date columns are not counted here. Any
                        ' other column without a default marks the cached list as outdated.
                        If DC.DefaultValue.GetType Is GetType(System.DBNull) Then
                            If DC.DataType IsNot GetType(Date) Then
                                NewXML = True
                                Exit For
                            End If
                        End If
                    Next

                    ' A missing column among these six discards the whole list and rebuilds it
                    ' from the device files. Other missing columns are just added further
                    ' down.
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("NewKernelExtensions")
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("Encrypted")
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("CP")
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount")
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount")
                    NewXML = NewXML Or Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount")

                    ' The cached file is deleted so that the no-file branch below builds a
                    ' fresh table with the full column set.
                    If NewXML Then

                        If Not DevicesDataSet Is Nothing Then
                            DevicesDataSet.Dispose()
                        End If
                        FileModule.File_SafeDelete(_deviceDlixPath)
                        DevicesDataSet = New DataSet
                        DevicesDataSet.DataSetName = "DeviceList"
                    Else
                        Dim Giro2 As Long
                        Giro2 = DevicesDataSet.Tables("Devices").Rows.Count

                    End If

                Else
                    ' As above, the file is removed only when ExceptionError stays False. The
                    ' no-file branch below then builds a fresh table.
                    If ExceptionError = False Then

                        Try
                            File.Delete(_deviceDlixPath)
                        Catch ex As Exception
                            SuperDebugPrint("catch: " & ex.Message)
                        End Try

                    End If
                End If

            End If

            ' Reached on the first run or after the cached list was discarded. Building the
            ' table here sets last_track_changed, which makes every device file be read again
            ' and the progress bar be shown.
            If Not File.Exists(_deviceDlixPath) Then
                SuperDebugPrint("New device list")

                '*******************************
                'Rilevo quante colonne dovrà avere la tabella DEVICES
                '*******************************

                Dim NewDevicesTable As DataTable

                NewDevicesTable = DevicesDataSet.Tables.Add("Devices")

                NewDevicesTable.Columns.Add(AggiungiCampoXML("ID", XmlFieldType.TypeInt32, Nothing))

                NewDevicesTable.Columns.Add(AggiungiCampoXML("DeviceName", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Description", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MultiDevice", XmlFieldType.TypeBoolean, False))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("App_Extended_CAN_Id_Flag", XmlFieldType.TypeBoolean, False))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ToEcu_App_CAN_Id", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ToEcu_App_CAN_Id_MultiDevice", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("App_CAN_Id", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("App_CAN_Id_MultiDevice", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", XmlFieldType.TypeBoolean, False))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ToEcu_Kernel_CAN_Id", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Kernel_CAN_Id", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("BitRate", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("BitRate_Kernel", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Applied_BitRate", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Applied_BitRate_Kernel", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Line", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Line_Kernel", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add("FileDate", System.Type.GetType("System.DateTime"))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("NewKernel", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("NewKernelExtensions", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("BinariesCount", XmlFieldType.TypeUInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MainCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("SetupCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("LearnCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MainCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DownloadableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("UploadableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("EditableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("SetupCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DownloadableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("UploadableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("EditableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("LearnCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DownloadableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("UploadableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("EditableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                'gestione nuovo xml#########################################
                NewDevicesTable.Columns.Add(AggiungiCampoXML("S19HEXExportableBinaryCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("S19HEXExportableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                '###########gestione nuovo xml#######################
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MapMerge", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ConfigMap", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Learn", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("LearnEnable", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("LearnProg", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Reset", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Datalogger", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DiagOut", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("CounterReset", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("EngineOnOff", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DownloadAddresses", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DiagReset", XmlFieldType.TypeBoolean, Nothing))
                'Nuova feature ASAP
                NewDevicesTable.Columns.Add(AggiungiCampoXML("AsapEnable", XmlFieldType.TypeBoolean, Nothing))
                ' The OscilloscopeEnable column is created only when OscilloscopeEnabled is
                ' True. The same condition guards its later addition to older lists.
                If OscilloscopeEnabled Then
                    NewDevicesTable.Columns.Add(AggiungiCampoXML("OscilloscopeEnable", XmlFieldType.TypeBoolean, Nothing))
                End If
                NewDevicesTable.Columns.Add(AggiungiCampoXML("SingleECU", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("PotentiometerEnable", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ProtocolVersion", XmlFieldType.TypeUInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("a2lIniFileName", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("a2lOutputFileName", XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML(ElfEstNameIndevices, XmlFieldType.TypeString, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MC_LSBMSB", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("ChildrenCount", XmlFieldType.TypeInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Main", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Version_Major", XmlFieldType.TypeInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Version_Minor", XmlFieldType.TypeInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Version_Build", XmlFieldType.TypeInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Version_Revision", XmlFieldType.TypeInt16, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Unsupported", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("Encrypted", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("CP", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("FullyValidated", XmlFieldType.TypeBoolean, Nothing))
                NewDevicesTable.Columns.Add(AggiungiCampoXML("DescriptorsAreValidated", XmlFieldType.TypeBoolean, Nothing))

                last_track_changed = True

            End If

            ' Rows loaded from file become Unchanged, so deleting them later only marks them
            ' Deleted until the next AcceptChanges.
            DevicesDataSet.AcceptChanges()

            ' Rows from a list without IDs are numbered by position. IDs are renumbered again
            ' after sorting.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("ID") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("ID", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True

                For i = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                    last_track_changed_index = i
                    DevicesDataSet.Tables("Devices").Rows(i)("ID") = last_track_changed_index
                Next

            End If


            ' Each column missing from an older list is added and last_track_changed is set.
            ' Every row is then refreshed from its device file, including the new column.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MultiDevice") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MultiDevice", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("ToEcu_App_CAN_Id_MultiDevice") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("ToEcu_App_CAN_Id_MultiDevice", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("App_CAN_Id_MultiDevice") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("App_CAN_Id_MultiDevice", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("App_Extended_CAN_Id_Flag", XmlFieldType.TypeBoolean, False))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", XmlFieldType.TypeBoolean, False))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("BitRate") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("BitRate", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("BitRate_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("BitRate_Kernel", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Applied_BitRate") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Applied_BitRate", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Applied_BitRate_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Applied_BitRate_Kernel", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Line") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Line", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Line_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Line_Kernel", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MainCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("SetupCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("LearnCalibrationDescriptorsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MainCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("SetupCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("LearnCalibrationsCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            'gestione nuovo xml#########################################
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableBinaryCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableBinaryCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableMainCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", XmlFieldType.TypeInt32, Nothing))
                last_track_changed = True
            End If
            '########################################################################
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("a2lIniFileName") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("a2lIniFileName", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("a2lOutputFileName") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("a2lOutputFileName", XmlFieldType.TypeString, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MC_LSBMSB") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MC_LSBMSB", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("ChildrenCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("ChildrenCount", XmlFieldType.TypeInt16, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Main") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Main", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            ' FullyValidated and DescriptorsAreValidated must exist before the ELF-name block
            ' below, which writes into them.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("FullyValidated") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("FullyValidated", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DescriptorsAreValidated") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DescriptorsAreValidated", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            ' When the ELF-name column is new, each existing row is read from its device file
            ' to fill the ELF name and the validation results. Rows whose read fails keep the
            ' column default.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains(ElfEstNameIndevices) Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML(ElfEstNameIndevices, XmlFieldType.TypeString, Nothing))
                last_track_changed = True

                For i = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                    Dim row As DataRow
                    Dim params_ELFData As DataSet
                    Dim FN As String

                    row = DevicesDataSet.Tables("Devices").Rows(i)
                    params_ELFData = New DataSet

                    FN = GetDevice_PathAndCompleteName(i)

                    If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, AlterParameter, params_ELFData, FN, ExceptionError, 0, False, False, 0, 0, False, False, False, False) Then

                        If params_ELFData.Tables.Contains("ELFData") Then
                            ' Empty ELF names leave the row unchanged. Stored names are
                            ' upper-cased.
                            If CStr(params_ELFData.Tables("ELFData").Rows(0)(ElfEstNameIndevices)) <> "" Then
                                row(ElfEstNameIndevices) = UCase(CStr(params_ELFData.Tables("ELFData").Rows(0)(ElfEstNameIndevices)))
                            End If
                        End If

                        If params_ELFData.Tables.Contains("ValidationResult") Then
                            If params_ELFData.Tables("ValidationResult").Columns.Contains("OverallValidationResult") Then
                                ' Validation values are copied only when the ValidationResult
                                ' table has at least one row.
                                If params_ELFData.Tables("ValidationResult").Rows.Count > 0 Then
                                    row("FullyValidated") = UCase(CStr(params_ELFData.Tables("ValidationResult").Rows(0)("OverallValidationResult")))
                                End If
                            End If

                            If params_ELFData.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") Then
                                If params_ELFData.Tables("ValidationResult").Rows.Count > 0 Then
                                    row("DescriptorsAreValidated") = UCase(CStr(params_ELFData.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult")))
                                End If
                            End If
                        End If

                        params_ELFData.Dispose()
                    End If


                Next
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Main") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Main", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Major") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Major", XmlFieldType.TypeInt16, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Minor") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Minor", XmlFieldType.TypeInt16, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Build") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Build", XmlFieldType.TypeInt16, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Revision") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Revision", XmlFieldType.TypeInt16, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Unsupported") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Unsupported", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("CounterReset") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("CounterReset", XmlFieldType.TypeBoolean, Nothing))
                last_track_changed = True
            End If

            If OscilloscopeEnabled Then
                If Not DevicesDataSet.Tables("Devices").Columns.Contains("OscilloscopeEnable") Then
                    DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("OscilloscopeEnable", XmlFieldType.TypeBoolean, Nothing))
                    last_track_changed = True
                End If
            End If

            MyStopTime = My.Computer.Clock.TickCount

            Dim Extension As String
            Dim FileList() As FileListType

            Extension = ".DEV"

            ReDim FileList(-1)

            ' FileList is used from index 1, and slot 0 is never read.
            CollectDeviceFiles(ownerform, MyRemotableInterface, AlterParameter, UpdateDescriptor, Extension, FileList)

            MyStopTime = My.Computer.Clock.TickCount

            ' UBound 0 means no device files were found. The list is emptied and saved if it
            ' had rows, and the method returns without the Unsupported pass.
            If UBound(FileList) = 0 Then
                If DevicesDataSet.Tables("Devices").Rows.Count > 0 Then
                    DevicesDataSet.Tables("Devices").Rows.Clear()
                    SaveDevicesXML(MyRemotableInterface)
                End If

                MyStopTime = My.Computer.Clock.TickCount

                Return
            End If

            ' The bar is created only when the schema changed, that is, when every device is
            ' read. Otherwise pbar stays Nothing and the progress calls below are skipped.
            If last_track_changed = True Then
                pbar = New BarForm("... Device.DLIX")
                pbar.Show()
                pbar.Refresh()
            End If
            If Not pbar Is Nothing Then
                pbar.SetMax(UBound(FileList), False)
            End If

            MyStopTime = My.Computer.Clock.TickCount


            Dim j As Integer
            Dim AnyDeletion As Boolean

            Dim TempoImpiegato As Long

            TempoImpiegato = 0

            ' Rows whose DeviceName matches no file found get ChildrenCount 0. The cleanup
            ' after the scan then treats them as plain rows and removes them when their file
            ' is missing. AnyDeletion is True when a match exists.
            For i = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1

                Dim sn_inserted As String

                sn_inserted = (CStr(DevicesDataSet.Tables("Devices").Rows(i)("DeviceName"))).ToUpper

                AnyDeletion = False

                ' The name match is case-insensitive.
                For j = 1 To UBound(FileList)
                    Dim filen As String
                    filen = FileList(j).Name
                    If filen.ToUpper = sn_inserted Then
                        AnyDeletion = True
                        Exit For
                    End If
                Next

                If AnyDeletion = False Then
                    If CInt(DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount")) <> 0 Then
                        DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount") = 0
                    End If
                End If

            Next


            Dim elem_enum3 As List(Of FileListType)

            Dim last_i As Integer
            Dim MyLoopStartTime As Integer

            For i = 1 To UBound(FileList)

                If Not pbar Is Nothing Then
                    pbar.UpdateNumber(i, -1)
                End If

                MyLoopStartTime = My.Computer.Clock.TickCount

                ' Variant entries are collected first and the device entry is appended after
                ' them, which keeps it at the last index.
                elem_enum3 = New List(Of FileListType)

                AppendFileListEntries(GetPath(FileList(i).CompleteName), FileList(i).Name, elem_enum3)


                Dim nuovo_filelist_inserito As FileListType
                nuovo_filelist_inserito = FileList(i)

                ' VirtualFile marks a device whose own file is absent. Such a device is kept
                ' only when it has variant entries. Otherwise nothing is added and the device
                ' is skipped.
                nuovo_filelist_inserito.VirtualFile = Not System.IO.File.Exists(FileList(i).CompleteName)

                If elem_enum3.Count > 0 Or nuovo_filelist_inserito.VirtualFile = False Then
                    elem_enum3.Add(nuovo_filelist_inserito)
                Else
                    SuperDebugPrint("dir vuota")
                End If


                TempoImpiegato = TempoImpiegato + (My.Computer.Clock.TickCount - MyLoopStartTime)

                last_i = 0
                For i1 = 0 To elem_enum3.Count - 1
                    Dim row_index As Integer

                    If Not pbar Is Nothing Then

                        Dim ii_percent As Integer

                        ' Percent of this device's entries done. Count 3 gives 33, 66 and 100.
                        ii_percent = CInt(Fix(100 / elem_enum3.Count() * (i1 + 1)))

                        Dim subAA As String
                        Dim subBB As String

                        subAA = Trim(Str(i))
                        subBB = Right("00" + Trim(Str(ii_percent)), 2)

                        pbar.UpdateNumber(i, ii_percent)
                    End If

                    Dim need_update As Boolean

                    need_update = False

                    row_index = -1
                    ' The device's own entry is always last in elem_enum3, so only the last
                    ' index is handled as the main row and the entries before it as variants.
                    ' last_i becomes the variant count for the main row and -1 for each
                    ' variant, and it is stored in ChildrenCount. Example: two variant entries
                    ' plus the device give Count 3, so i1 0 and 1 use -1 and i1 2 uses 2.
                    If i1 = elem_enum3.Count - 1 Then

                        'DEVICENAME MAIN
                        Dim trovatoela As Boolean
                        trovatoela = False

                        last_i = elem_enum3.Count - 1
                        For i2 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            ' Main rows are those with ChildrenCount 0 or more. Variant rows
                            ' (-1) with the same name are passed over here.
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i2), "DeviceName"), FileList(i).Name, True) = 0 Then
                                trovatoela = True

                                If CInt(DevicesDataSet.Tables("Devices").Rows(i2)("ChildrenCount")) > -1 Then
                                    row_index = i2
                                    FILE_DATE = CDate(DevicesDataSet.Tables("Devices").Rows(row_index)("FileDate"))
                                    Exit For
                                End If
                            ElseIf trovatoela = True Then
                                ' The scan stops at the first non-matching row after a run of
                                ' matching names. It therefore relies on the rows of one
                                ' device being contiguous, which the DeviceName sort before
                                ' each save provides. A match placed outside that run is not
                                ' found, and a new row is added instead.
                                Exit For
                            End If
                        Next

                    Else

                        Dim trovatoela As Boolean
                        trovatoela = False

                        last_i = -1

                        For i2 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i2), "DeviceName"), FileList(i).Name, True) = 0 Then
                                trovatoela = True

                                ' Variant rows match on both DeviceName and ELF name,
                                ' case-insensitively, so one device can own several rows.
                                If CInt(DevicesDataSet.Tables("Devices").Rows(i2)("ChildrenCount")) = -1 Then
                                    If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i2), ElfEstNameIndevices), elem_enum3(i1).ELFESTName, True) = 0 Then
                                        row_index = i2

                                        FILE_DATE = CDate(DevicesDataSet.Tables("Devices").Rows(row_index)("FileDate"))
                                        Exit For
                                    End If
                                End If
                            ElseIf trovatoela = True Then
                                Exit For
                            End If
                        Next

                    End If

                    ' No matching row exists, so a new row is added. It gets a bit rate of
                    ' 1000 and CAN lines, ChildrenCount from last_i, and the ID returned by
                    ' GetFirstFree.
                    If row_index < 0 Then
                        Dim NewRow As DataRow
                        NewRow = DevicesDataSet.Tables("Devices").NewRow()
                        NewRow("DeviceName") = UCase(FileList(i).Name)
                        NewRow("Description") = ""
                        NewRow("MultiDevice") = False
                        NewRow("App_Extended_CAN_Id_Flag") = False
                        NewRow("ToEcu_App_CAN_Id") = ""
                        NewRow("ToEcu_App_CAN_Id_MultiDevice") = ""
                        NewRow("Kernel_Extended_CAN_Id_Flag") = False
                        NewRow("ToEcu_Kernel_CAN_Id") = ""
                        NewRow("App_CAN_Id") = ""
                        NewRow("App_CAN_Id_MultiDevice") = ""
                        NewRow("Kernel_CAN_Id") = ""
                        NewRow("BitRate") = 1000
                        NewRow("BitRate_Kernel") = 1000
                        NewRow("Applied_BitRate") = 1000
                        NewRow("Applied_BitRate_Kernel") = 1000
                        NewRow("Line") = "CAN"
                        NewRow("Line_Kernel") = "CAN"
                        ' With day and month both 01, this date parses the same under any
                        ' culture order. The early date makes any real file look newer,
                        ' although need_update already forces the first read.
                        NewRow("FileDate") = CDate("01/01/1900 00:00:00")
                        FILE_DATE = CDate(NewRow("FileDate"))
                        NewRow(ElfEstNameIndevices) = UCase(elem_enum3(i1).ELFESTName)
                        NewRow("FullyValidated") = False
                        NewRow("DescriptorsAreValidated") = False
                        NewRow("ChildrenCount") = last_i
                        last_track_changed_index = GetFirstFree()
                        NewRow("ID") = last_track_changed_index
                        DevicesDataSet.Tables("Devices").Rows.Add(NewRow)
                        ' Rows.Add appends, so the new row is at the last index.
                        row_index = DevicesDataSet.Tables("Devices").Rows.Count - 1
                        need_update = True
                    Else
                        ' A row whose role or variant count changed is updated in place.
                        If CInt(DevicesDataSet.Tables("Devices").Rows(row_index)("ChildrenCount")) <> last_i Then
                            DevicesDataSet.Tables("Devices").Rows(row_index)("ChildrenCount") = last_i
                        End If

                        If last_i = -1 Then
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_index), ElfEstNameIndevices), elem_enum3(i1).ELFESTName, True) <> 0 Then
                                need_update = True
                            End If
                        End If
                    End If

                    ' A row is re-read when the file is at least one whole second newer than
                    ' the stored FileDate, when the schema changed, or when the row is new.
                    ' Example: a stored 10:00:00 and a file at 10:00:01 give 1 and trigger a
                    ' read. A file within the same second gives 0 and is skipped.
                    If row_index >= 0 And (DateDiff(DateInterval.Second, FILE_DATE, elem_enum3(i1).FileDate) > 0 Or last_track_changed = True Or need_update = True) Then

                        Dim params_ELFData As DataSet
                        params_ELFData = New DataSet

                        Dim Encrypted As Boolean
                        Dim CP As Boolean

                        Encrypted = False
                        CP = False

                        ' A virtual entry has no device file to read. Encrypted and CP are
                        ' cleared, and FillDeviceRow receives an empty DataSet.
                        If elem_enum3(i1).VirtualFile = True Then
                            DevicesDataSet.Tables("Devices").Rows(row_index)("Encrypted") = False
                            DevicesDataSet.Tables("Devices").Rows(row_index)("CP") = False
                            DevicesDataSet.Tables("Devices").Rows(row_index)("ChildrenCount") = last_i
                            FILE_DATE = elem_enum3(i1).FileDate
                            DevicesDataSet.Tables("Devices").Rows(row_index)("FileDate") = elem_enum3(i1).FileDate
                            FillDeviceRow(DevicesDataSet, row_index, params_ELFData, msg_allowed, OscilloscopeEnabled)
                        Else

                            Dim FN As String
                            FN = GetDevice_PathAndCompleteName(row_index)

                            ' When the read fails, the row keeps its old FileDate. The next
                            ' load then sees the file as newer and tries again.
                            If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, AlterParameter, params_ELFData, FN, ExceptionError, 0, False, False, 0, 0, False, Encrypted, CP, False) = True Then

                                DevicesDataSet.Tables("Devices").Rows(row_index)("Encrypted") = Encrypted
                                DevicesDataSet.Tables("Devices").Rows(row_index)("CP") = CP

                                DevicesDataSet.Tables("Devices").Rows(row_index)("ChildrenCount") = last_i

                                FILE_DATE = elem_enum3(i1).FileDate
                                DevicesDataSet.Tables("Devices").Rows(row_index)("FileDate") = elem_enum3(i1).FileDate

                                FillDeviceRow(DevicesDataSet, row_index, params_ELFData, msg_allowed, OscilloscopeEnabled)

                                params_ELFData.Dispose()
                            End If
                        End If
                    End If

                    If row_index >= 0 Then
                        ' Only main rows without variants that still carry an ELF name are
                        ' checked for a per-ELF file next to the device file.
                        If last_i = 0 Then

                            If StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_index), ElfEstNameIndevices) <> "" Then

                                Dim par_ELFESTName As String
                                Dim par_ELFFilePath As String


                                par_ELFESTName = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_index), ElfEstNameIndevices)
                                ' Per-ELF file path. For base name ABC and ELF name E1 it is
                                ' "<device path>\ABC.E1.XML".
                                par_ELFFilePath = GetDevice_Path_FromDeviceDatabaseIndex(row_index) & "\" & GetDevice_BaseNameFromDeviceDatabaseIndex(row_index) & "." & par_ELFESTName & ".XML"

                                If File.Exists(par_ELFFilePath) = False Then

                                    Dim MyReadDataSet As DataSet
                                    Dim Encrypted As Boolean
                                    Dim CP As Boolean
                                    Dim Extracted_ELFESTName As String

                                    MyReadDataSet = New DataSet

                                    Encrypted = False
                                    CP = False
                                    Extracted_ELFESTName = ""

                                    Dim FN As String
                                    FN = GetDevice_PathAndCompleteName(row_index)

                                    If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, AlterParameter, MyReadDataSet, FN, ExceptionError, 0, False, False, 0, 0, False, Encrypted, CP, False) = True Then

                                        DevicesDataSet.Tables("Devices").Rows(row_index)("Encrypted") = Encrypted
                                        DevicesDataSet.Tables("Devices").Rows(row_index)("CP") = CP

                                        If MyReadDataSet.Tables.Contains("ELFData") Then
                                            Extracted_ELFESTName = CStr(MyReadDataSet.Tables("ELFData").Rows(0)(ElfEstNameIndevices))
                                        End If

                                        ' The per-ELF file is written only when the device
                                        ' file still declares the same ELF name. A successful
                                        ' write sets attempterror, which makes the outer loop
                                        ' repeat the whole scan.
                                        If String.Compare(Extracted_ELFESTName, par_ELFESTName, True) = 0 Then

                                            If MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, MyReadDataSet, par_ELFFilePath, GetDevice_BaseNameFromDeviceDatabaseIndex(row_index), Encrypted, False, False, "", False, False) = True Then
                                                attempterror = True
                                            End If
                                        Else
                                            ' If the device file has no ELF data, the stored
                                            ' name is cleared, so this check is not repeated on
                                            ' the next load.
                                            If Extracted_ELFESTName = "" Then
                                                DevicesDataSet.Tables("Devices").Rows(row_index)(ElfEstNameIndevices) = ""
                                            End If
                                        End If
                                    End If

                                    MyReadDataSet.Dispose()

                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' The bar is closed once the folder scan is done. The grouping steps below run
            ' without it.
            If Not pbar Is Nothing Then
                pbar.Close()
                pbar.Dispose()
            End If

            MyStopTime = My.Computer.Clock.TickCount

            For i1 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1

                Dim RFARow As DataRow
                Dim DevNAme As String
                Dim IfDirExists As String

                Dim ss_j As Integer

                ss_j = i1
                RFARow = DevicesDataSet.Tables("Devices").Rows(ss_j)
                DevNAme = CStr(RFARow("DeviceName"))
                IfDirExists = GetDevice_PathAndCompleteName(ss_j)

                ' Rows with ChildrenCount 0 or -1 whose file no longer exists get a blank name
                ' and are deleted next. Main rows with variants are kept even without their
                ' own file, matching the virtual entries above.
                If CInt(RFARow("ChildrenCount")) <= 0 Then
                    If File.Exists(IfDirExists) = False Then
                        RFARow("DeviceName") = ""
                    End If
                End If

            Next


            Dim wasfound As Boolean

            ' Blank-named rows are deleted one per scan, and the scan then restarts. Deleting
            ' a row that is still Added removes it from the collection and would break the
            ' running For Each. Rows that were Unchanged are only marked Deleted and stay in
            ' the collection, hence the RowState check.
            Do
                wasfound = False
                For Each rx As DataRow In DevicesDataSet.Tables("Devices").Rows
                    If rx.RowState <> DataRowState.Deleted Then
                        If CStr(rx("DeviceName")) = "" Then
                            rx.Delete()
                            wasfound = True
                            Exit For
                        End If
                    End If
                Next
            Loop While wasfound = True

            ' Accepting here physically drops the rows marked Deleted. The row positions
            ' passed to the index-based GetDevice_ helpers below then line up with the table
            ' again.
            DevicesDataSet.AcceptChanges()

            MyStopTime = My.Computer.Clock.TickCount


            ' Sorting by DeviceName, then ChildrenCount descending, then ELFName puts each
            ' main row first and its variants after it in name order. Example: ABC(-1,E2),
            ' ABC(2), ABC(-1,E1) become ABC(2), ABC(-1,E1), ABC(-1,E2). ToTable keeps the
            ' table name "Devices", and IDs are renumbered to the new positions.
            Dim dvSort As New DataView(DevicesDataSet.Tables("Devices"))
            dvSort.Sort = "DeviceName, ChildrenCount DESC, ELFName"
            Dim dtNew As DataTable = dvSort.ToTable()

            Dim i77 As Integer

            For i77 = 0 To dtNew.Rows.Count - 1
                dtNew.Rows(i77)("ID") = i77
            Next

            DevicesDataSet.Tables.Remove("Devices")
            DevicesDataSet.Tables.Add(dtNew)

            MyStopTime = My.Computer.Clock.TickCount

            Dim inc2 As Long

            inc2 = 0

            Dim previous_devicename As String
            Dim childcnt As Integer
            Dim last_valid_row As Integer

            previous_devicename = ""
            childcnt = 0
            last_valid_row = -1

            ' Walks the sorted rows grouped by base name. Variant rows (-1) are counted, and
            ' the count is written into the group's main row only when that row already had a
            ' count above 0. A main row with 0 sets last_valid_row to -1, so it keeps 0.
            For INDICE = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                Dim NAMENEW As String

                NAMENEW = GetDevice_BaseNameFromDeviceDatabaseIndex(INDICE)

                If NAMENEW <> "" Then
                    If NAMENEW <> previous_devicename Then
                        If last_valid_row > -1 Then
                            DevicesDataSet.Tables("Devices").Rows(last_valid_row)("ChildrenCount") = childcnt
                        End If
                        childcnt = 0
                        previous_devicename = NAMENEW
                    End If

                    If GetDevice_ChildrenCount(INDICE) = -1 Then
                        childcnt = childcnt + 1
                    ElseIf GetDevice_ChildrenCount(INDICE) = 0 Then
                        last_valid_row = -1
                    Else
                        last_valid_row = INDICE
                    End If

                    Dim c1 As String
                    Dim ccd As Integer
                    c1 = GetDevice_PathAndCompleteName(INDICE)
                    ccd = GetDevice_ChildrenCount(INDICE)

                    If GetDevice_BaseNameFromDeviceDatabaseIndex(INDICE) <> "" Then
                        ' Later rows of the same group that resolve to the same file are
                        ' blanked as duplicates. This happens when the two rows have an equal
                        ' ChildrenCount, when a variantless main is followed by a variant, or
                        ' when a main with variants is followed by a variantless main. Because
                        ' of the sort, the row kept is always the one with the higher count.
                        For INDEX2 = INDICE + 1 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            Dim NEWNAME As String
                            NEWNAME = GetDevice_BaseNameFromDeviceDatabaseIndex(INDEX2)

                            If NEWNAME <> NAMENEW Then
                                Exit For
                            End If

                            Dim c2 As String
                            Dim ccd2 As Integer

                            c2 = GetDevice_PathAndCompleteName(INDEX2)
                            ccd2 = GetDevice_ChildrenCount(INDEX2)

                            If String.Compare(c1, c2, True) = 0 And (ccd = ccd2 Or (ccd = 0 And ccd2 = -1) Or (ccd > 0 And ccd2 = 0)) Then
                                DevicesDataSet.Tables("Devices").Rows(INDEX2)("DeviceName") = ""

                            End If
                            inc2 = inc2 + 1
                        Next

                    End If

                End If
            Next

            ' Writes the count of the last group, since inside the loop a count is written
            ' only on a change of name.
            If last_valid_row > -1 Then
                DevicesDataSet.Tables("Devices").Rows(last_valid_row)("ChildrenCount") = childcnt
            End If


            MyStopTime = My.Computer.Clock.TickCount

            Dim wasfound2 As Boolean

            Do
                wasfound2 = False
                For Each rx As DataRow In DevicesDataSet.Tables("Devices").Rows
                    If rx.RowState <> DataRowState.Deleted Then
                        If CStr(rx("DeviceName")) = "" Then
                            rx.Delete()
                            wasfound2 = True
                            Exit For
                        End If
                    End If
                Next
            Loop While wasfound2 = True

            ' Drops the rows deleted above, so the index-based access below sees only live
            ' rows.
            DevicesDataSet.AcceptChanges()

            For INDICE = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                If DevicesDataSet.Tables("Devices").Rows(INDICE).RowState <> DataRowState.Deleted Then

                    Dim anis2 As Integer
                    anis2 = CInt(DevicesDataSet.Tables("Devices").Rows(INDICE)("ChildrenCount"))
                    ' A main row without variants is its own default and gets Main True.
                    If anis2 = 0 Then
                        If Not CBool(DevicesDataSet.Tables("Devices").Rows(INDICE)("Main")) Then
                            DevicesDataSet.Tables("Devices").Rows(INDICE)("Main") = True
                        End If
                    ElseIf anis2 > 0 Then
                        Dim cur_dev_name As String
                        Dim cur_dev_desc As String
                        Dim cur_ELFNAME As String

                        cur_dev_name = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDICE), "DeviceName")
                        cur_dev_desc = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDICE), "Description")
                        cur_ELFNAME = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDICE), ElfEstNameIndevices)

                        If CBool(DevicesDataSet.Tables("Devices").Rows(INDICE)("Main")) = True Then
                            DevicesDataSet.Tables("Devices").Rows(INDICE)("Main") = False
                        End If

                        Dim bfound As Boolean

                        bfound = False
                        Dim first_main_detected As Integer

                        first_main_detected = -1

                        For INDEX2 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            If DevicesDataSet.Tables("Devices").Rows(INDEX2).RowState <> DataRowState.Deleted Then
                                Dim anis3 As Integer
                                anis3 = CInt(DevicesDataSet.Tables("Devices").Rows(INDEX2)("ChildrenCount"))
                                If anis3 < 0 Then
                                    Dim cam_dev_name As String
                                    Dim cam_ELFNAME As String

                                    cam_dev_name = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDEX2), "DeviceName")
                                    cam_ELFNAME = CStr(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDEX2), ElfEstNameIndevices))

                                    If String.Compare(cur_dev_name, cam_dev_name, True) = 0 Then

                                        ' first_main_detected keeps the first variant of this
                                        ' device in table order. It is the fallback when no
                                        ' ELF name matches.
                                        If first_main_detected = -1 Then
                                            first_main_detected = INDEX2
                                        End If

                                        If String.Compare(cur_ELFNAME, cam_ELFNAME, True) = 0 Then
                                            If Not CBool(DevicesDataSet.Tables("Devices").Rows(INDEX2)("Main")) Then
                                                DevicesDataSet.Tables("Devices").Rows(INDEX2)("Main") = True
                                                For INDEX3 = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                                                    If DevicesDataSet.Tables("Devices").Rows(INDEX3).RowState <> DataRowState.Deleted Then

                                                        Dim any_sec_ch_cnt As Integer

                                                        any_sec_ch_cnt = CInt(DevicesDataSet.Tables("Devices").Rows(INDEX3)("ChildrenCount"))
                                                        If any_sec_ch_cnt < 0 Then

                                                            Dim intern_dev_name As String
                                                            Dim intern_elf_name As String

                                                            intern_dev_name = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDEX3), "DeviceName")
                                                            intern_elf_name = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(INDEX3), ElfEstNameIndevices)

                                                            If String.Compare(cur_dev_name, intern_dev_name, True) = 0 Then
                                                                If String.Compare(cur_ELFNAME, intern_elf_name) <> 0 Then
                                                                    If CBool(DevicesDataSet.Tables("Devices").Rows(INDEX3)("Main")) = True Then
                                                                        DevicesDataSet.Tables("Devices").Rows(INDEX3)("Main") = False
                                                                    End If
                                                                End If

                                                            End If
                                                        End If
                                                    End If
                                                Next

                                            End If

                                            ' bfound is set only when the matching variant ends
                                            ' up as Main.
                                            If CBool(DevicesDataSet.Tables("Devices").Rows(INDEX2)("Main")) = True Then
                                                bfound = True
                                            End If
                                        End If

                                    End If

                                End If
                            End If
                        Next

                        ' If no variant matches the device row's ELF name, the first variant
                        ' found becomes Main. Its Description and ELF name are copied to the
                        ' device row, so later runs match that variant.
                        If bfound = False Then
                            If first_main_detected >= 0 Then
                                DevicesDataSet.Tables("Devices").Rows(first_main_detected)("Main") = True
                                DevicesDataSet.Tables("Devices").Rows(INDICE)("Description") = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(first_main_detected), "Description")
                                DevicesDataSet.Tables("Devices").Rows(INDICE)(ElfEstNameIndevices) = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(first_main_detected), ElfEstNameIndevices)

                                Dim grev As String
                                Dim gpath As String
                                grev = GetDevice_BaseFormFullPath_FromIndex(first_main_detected)
                                gpath = GetDevice_PathAndCompleteName(first_main_detected)

                            End If
                        End If

                    End If
                End If
            Next

            MyStopTime = My.Computer.Clock.TickCount

            ' Sorted and renumbered again so that the saved IDs equal the row positions after
            ' the deletions above.
            Dim dvSort2 As New DataView(DevicesDataSet.Tables("Devices"))
            dvSort2.Sort = "DeviceName, ChildrenCount DESC, ELFName"
            Dim dtNew2 As DataTable = dvSort2.ToTable()

            Dim i8 As Integer

            For i8 = 0 To dtNew2.Rows.Count - 1
                dtNew2.Rows(i8)("ID") = i8
            Next

            DevicesDataSet.Tables.Remove("Devices")
            DevicesDataSet.Tables.Add(dtNew2)


            MyStopTime = My.Computer.Clock.TickCount

            ' The list is saved at the end of every pass.
            SaveDevicesXML(MyRemotableInterface)

            If attempterror = False Then
                Exit For
            End If

        Next

        MyStopTime = My.Computer.Clock.TickCount


        Dim Unsupported_changed As Boolean

        Dim CurrentVersion As MyVersion

        Unsupported_changed = False
        ' Runs only after a rebuild. The early returns for a readable cached list and for an
        ' empty folder skip it. Rows for which VersioneMaggioreOUguale_Main(CurrentVersion,
        ' row version) returns False are marked Unsupported, and the flag is cleared on all
        ' others.
        CurrentVersion = BriraLix.DeviceDatabaseEvolutionVersion()

        Dim MyVersion2 As MyVersion

        For i = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If DevicesDataSet.Tables("Devices").Rows(i).RowState <> DataRowState.Deleted Then

                MyVersion2.Major = CInt(DevicesDataSet.Tables("Devices").Rows(i)("Version_Major"))
                MyVersion2.Minor = CInt(DevicesDataSet.Tables("Devices").Rows(i)("Version_Minor"))
                MyVersion2.Build = CInt(DevicesDataSet.Tables("Devices").Rows(i)("Version_Build"))
                MyVersion2.Revision = CInt(DevicesDataSet.Tables("Devices").Rows(i)("Version_Revision"))

                If VersioneMaggioreOUguale_Main(CurrentVersion, MyVersion2) = False Then
                    If CBool(DevicesDataSet.Tables("Devices").Rows(i)("Unsupported")) = False Then
                        DevicesDataSet.Tables("Devices").Rows(i)("Unsupported") = True
                        Unsupported_changed = True
                    End If
                Else
                    If CBool(DevicesDataSet.Tables("Devices").Rows(i)("Unsupported")) = True Then
                        DevicesDataSet.Tables("Devices").Rows(i)("Unsupported") = False
                        Unsupported_changed = True
                    End If
                End If
            End If
        Next

        ' Saved a second time only when a flag actually changed.
        If Unsupported_changed Then
            SaveDevicesXML(MyRemotableInterface)
        End If

        MyStopTime = My.Computer.Clock.TickCount

        If Not pbar Is Nothing Then
            pbar.Close()
            pbar.Dispose()
        End If
    End Sub

#End Region

End Class

#End Region
