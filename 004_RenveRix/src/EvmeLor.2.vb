' Builds the in-memory device list and keeps it in step with the device files on disk, then saves
' it as DEVICE\Devices.XML under ProjectPath. The list is a DataSet with one Devices table. Each
' row is either a device file or one of its child entries, told apart by the ElfEstNameIndevices
' column. LoadDeviceList has two paths. The quick path reads the existing XML and returns. The
' full path reads or recreates the table, adds columns an older file lacks, takes the .DEV files
' from ScanDeviceDirectories and the related entries from LoadFileListFromDirectory, and re-reads
' a device's own XML when its file is newer or a refresh is forced. It then prunes, sorts,
' deduplicates, assigns the Main flag and renumbers the rows, and writes them back with their
' schema. The ChildrenCount column carries the structure the later steps depend on: -1 marks a
' child, 0 a stand-alone device, and a positive value a parent with that many children.
Imports System.IO
Imports System.Windows.Forms
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.FileModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.VersionModule
Imports CalneZa.BriraLix

Partial Public Class EvmeLor
    Implements IDisposable

    ''' <summary>
    ''' The results live in the class fields DevicesDataSet and DevicesFileName. ownerform,
    ''' MyRemotableInterface and msg_allowed are only passed on to the scan, the XML reads and
    ''' writes, and FillDeviceRow. OscilloscopeEnabled is passed to FillDeviceRow and also decides
    ''' whether the OscilloscopeEnable column exists. OnlyExistingXML requests the quick path, which
    ''' falls back to a full rebuild only when Devices.XML is absent or cannot be read.
    ''' </summary>
    Public Sub LoadDeviceList(ByVal ownerform As Form, ByVal MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal ApplicationID As String, ByVal msg_allowed As Boolean, ByVal OnlyExistingXML As Boolean, ByVal OscilloscopeEnabled As Boolean)
        ' error_create is passed to every XML read and write below. Whenever a failed read leaves
        ' it False, Devices.XML is removed so the table is rebuilt. When it comes back True, the
        ' file is left where it is.
        Dim error_create As Boolean
        Dim lFound As Boolean
        ' lforce_update becomes True when the table is created from nothing or a column is added
        ' to a loaded one. It then shows the progress window and makes every scanned entry be
        ' re-read. Rows loaded before a column existed hold only that column's default until their
        ' device file is read again.
        Dim lforce_update As Boolean

        ' nextid is only used while numbering rows or taking an ID from GetFirstFree. The final
        ' IDs come from the renumbering after each sort.
        Dim nextid As Integer = 0

        Dim devdir As String = ProjectPath & "\DEVICE\"

        ' error_found is set only when MyWriteXML_device_DeviceFileName returns True for a
        ' stand-alone device's extra XML file. It is the only thing that makes the tries loop run
        ' its second pass.
        Dim error_found As Boolean = False

        Dim start_tick As Long = MyServices2.MyProvider.Computer.Clock.TickCount ' per sapere quanto viene impiegato

        Dim ApplicationIDreq_Read As Boolean = False
        ' ApplicationIDreq_Read is True only when a process with a window of this name is found
        ' and the caller passed a different ApplicationID. A caller passing exactly that name
        ' therefore goes on to the full rebuild unless OnlyExistingXML is set.
        If ApplicationID <> "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER" AndAlso FindProcessByWindowNameBool("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER") Then
            ApplicationIDreq_Read = True
        End If

        ' q is the progress window. It stays Nothing unless lforce_update asks for one, and every
        ' call made on it below is guarded by a Nothing check.
        Dim q As BarForm = Nothing

        ' Quick path: load the existing file and return at once, with no folder scan, no column
        ' migration and no Unsupported check. Only a missing file or a failed read lets control
        ' fall through to the full rebuild.
        If ApplicationIDreq_Read Or OnlyExistingXML Then

            DevicesFileName = devdir & "Devices.XML"
            ' The previous DataSet is disposed before a new, empty one named DeviceList replaces
            ' it, so the read never merges into rows from an earlier call.
            If DevicesDataSet IsNot Nothing Then
                DevicesDataSet.Dispose()
            End If
            DevicesDataSet = New DataSet
            DevicesDataSet.DataSetName = "DeviceList"

            If File.Exists(DevicesFileName) Then
                If MyReadXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, error_create, lFound) Then
                    Dim stoptick As Long = MyServices2.MyProvider.Computer.Clock.TickCount ' per sapere quanto viene impiegato
                    Exit Sub
                Else
                    ' The read failed and error_create stayed False. The file is copied to a
                    ' timestamped .log beside it and deleted, so the rebuild starts from an empty
                    ' list. Slash, dot, space and colon in the current time text become underscores in
                    ' the backup name.
                    If Not error_create Then
                        File.Copy(DevicesFileName, devdir & "Devices_XML_" & Replace(Replace(Replace(Replace(Now.ToString, "/", "_"), ".", "_"), " ", "_"), ":", "_") & ".log")
                        Try
                            File.Delete(DevicesFileName)
                        Catch ex As Exception
                            SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If
                End If
            End If
        End If

        ' The full rebuild always starts from a new, empty DataSet, even after the quick path
        ' failed part way, so nothing from a partial read is carried over.
        If DevicesDataSet IsNot Nothing Then
            DevicesDataSet.Dispose()
        End If
        DevicesDataSet = New DataSet
        DevicesDataSet.DataSetName = "DeviceList"

        ' There are at most two passes. The second runs only when error_found was set in the
        ' first, and it starts again by reading the Devices.XML that the first pass has just
        ' written.
        For tries As Integer = 0 To 1
            DevicesFileName = devdir & "Devices.XML"
            If File.Exists(DevicesFileName) Then
                ' A successful read still has to pass the structure test below before its rows are
                ' kept.
                If MyReadXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, error_create, lFound) Then ' prima inizializzazione da file
                    Dim cambio_struttura As Boolean = False
                    For Each col As DataColumn In DevicesDataSet.Tables("Devices").Columns
                        ' Any non-DateTime column whose DefaultValue is DBNull makes the loaded
                        ' table count as outdated. The table is then discarded together with its
                        ' file and rebuilt from the folder scan, instead of being patched by the
                        ' column-adding steps further down.
                        If (col.DefaultValue.GetType Is GetType(DBNull)) AndAlso (col.DataType IsNot GetType(DateTime)) Then
                            cambio_struttura = True
                            Exit For
                        End If
                    Next
                    ' A loaded table lacking any of these six columns is also discarded. Most
                    ' other missing columns are instead added in place by the migration blocks
                    ' below.
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("NewKernelExtensions")
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("Encrypted")
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("CP")
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount")
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount")
                    cambio_struttura = cambio_struttura Or Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount")
                    If cambio_struttura Then
                        If DevicesDataSet IsNot Nothing Then
                            DevicesDataSet.Dispose()
                        End If
                        ' File_SafeDelete removes the outdated file, so the File.Exists test below
                        ' takes the branch that creates the table from scratch. A new, empty
                        ' DataSet replaces the disposed one.
                        File_SafeDelete(DevicesFileName)
                        DevicesDataSet = New DataSet
                        DevicesDataSet.DataSetName = "DeviceList"
                    Else
                        Dim cch As Long = DevicesDataSet.Tables("Devices").Rows.Count
                    End If
                Else
                    ' A failed read that leaves error_create False deletes the file, which sends
                    ' the code into the fresh-table branch below. With error_create True the file
                    ' stays on disk.
                    If Not error_create Then
                        Try
                            File.Delete(DevicesFileName)
                        Catch ex As Exception
                            SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If
                End If
            End If

            ' This branch runs when no file existed, or when it was just deleted as outdated or
            ' unreadable. The whole column set is created here and lforce_update is set, so every
            ' scanned device is read and every row is filled from its own file.
            If Not File.Exists(DevicesFileName) Then
                Dim tDevices As DataTable

                tDevices = DevicesDataSet.Tables.Add("Devices")

                tDevices.Columns.Add(AggiungiCampoXML("ID", VariantType.Single, Nothing))

                tDevices.Columns.Add(AggiungiCampoXML("DeviceName", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Description", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("App_Extended_CAN_Id_Flag", VariantType.Null, False))
                tDevices.Columns.Add(AggiungiCampoXML("ToEcu_App_CAN_Id", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("App_CAN_Id", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", VariantType.Null, False))
                tDevices.Columns.Add(AggiungiCampoXML("ToEcu_Kernel_CAN_Id", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Kernel_CAN_Id", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("BitRate", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("BitRate_Kernel", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Applied_BitRate", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Applied_BitRate_Kernel", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Line", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Line_Kernel", VariantType.Error, Nothing))
                ' FileDate is added with a plain Columns.Add, so its DefaultValue is DBNull. The
                ' structure test above exempts DateTime columns, which stops this column alone
                ' from marking every saved file as outdated on the next load.
                tDevices.Columns.Add("FileDate", Type.GetType("System.DateTime"))
                tDevices.Columns.Add(AggiungiCampoXML("NewKernel", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("NewKernelExtensions", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("BinariesCount", VariantType.Short, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("MainCalibrationDescriptorsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("SetupCalibrationDescriptorsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("LearnCalibrationDescriptorsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("MainCalibrationsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DownloadableMainCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("UploadableMainCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("EditableMainCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("SetupCalibrationsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DownloadableSetupCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("UploadableSetupCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("EditableSetupCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("LearnCalibrationsCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DownloadableLearnCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("UploadableLearnCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("EditableLearnCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("S19HEXExportableBinaryCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("S19HEXExportableMainCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", VariantType.Single, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("MapMerge", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("ConfigMap", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Learn", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("LearnEnable", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("LearnProg", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Reset", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Datalogger", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DiagOut", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("CounterReset", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("EngineOnOff", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DownloadAddresses", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DiagReset", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("AsapEnable", VariantType.Null, Nothing))
                ' OscilloscopeEnable is created only when OscilloscopeEnabled is True. The
                ' migration step further down adds it to an older table under the same condition,
                ' and nothing in this method removes it when the flag is False.
                If OscilloscopeEnabled Then
                    tDevices.Columns.Add(AggiungiCampoXML("OscilloscopeEnable", VariantType.Null, Nothing))
                End If
                tDevices.Columns.Add(AggiungiCampoXML("SingleECU", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("PotentiometerEnable", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("ProtocolVersion", VariantType.Short, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("a2lIniFileName", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("a2lOutputFileName", VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML(ElfEstNameIndevices, VariantType.Error, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("MC_LSBMSB", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("ChildrenCount", VariantType.Integer, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Main", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Version_Major", VariantType.Integer, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Version_Minor", VariantType.Integer, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Version_Build", VariantType.Integer, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Version_Revision", VariantType.Integer, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Unsupported", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("Encrypted", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("CP", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("FullyValidated", VariantType.Null, Nothing))
                tDevices.Columns.Add(AggiungiCampoXML("DescriptorsAreValidated", VariantType.Null, Nothing))
                lforce_update = True
            End If
            ' AcceptChanges marks whatever was loaded or created as unchanged before the column
            ' migrations and the scan start changing rows.
            DevicesDataSet.AcceptChanges()


            ' A table read without an ID column gets IDs equal to the row positions. For example,
            ' three rows get 0, 1 and 2.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("ID") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("ID", VariantType.Single, Nothing))
                lforce_update = True
                For id1 As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                    nextid = id1
                    DevicesDataSet.Tables("Devices").Rows(id1).Item("ID") = nextid
                Next
            End If

            ' Each of the following blocks adds one column that an older file may lack and sets
            ' lforce_update. Rows loaded without the column are then re-read from their device
            ' files, so it gets real values instead of its default.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("App_Extended_CAN_Id_Flag", VariantType.Null, False))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Kernel_Extended_CAN_Id_Flag", VariantType.Null, False))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("BitRate") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("BitRate", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("BitRate_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("BitRate_Kernel", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Applied_BitRate") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Applied_BitRate", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Applied_BitRate_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Applied_BitRate_Kernel", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Line") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Line", VariantType.Error, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Line_Kernel") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Line_Kernel", VariantType.Error, Nothing))
                lforce_update = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MainCalibrationDescriptorsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("SetupCalibrationDescriptorsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationDescriptorsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("LearnCalibrationDescriptorsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MainCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MainCalibrationsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableMainCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableMainCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableMainCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("SetupCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("SetupCalibrationsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableSetupCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableSetupCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableSetupCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("LearnCalibrationsCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("LearnCalibrationsCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DownloadableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DownloadableLearnCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("UploadableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("UploadableLearnCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("EditableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("EditableLearnCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableBinaryCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableBinaryCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableMainCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableMainCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableSetupCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableSetupCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("S19HEXExportableLearnCalibrationCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("S19HEXExportableLearnCalibrationCount", VariantType.Single, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("a2lIniFileName") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("a2lIniFileName", VariantType.Error, Nothing))
                lforce_update = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("a2lOutputFileName") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("a2lOutputFileName", VariantType.Error, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MC_LSBMSB") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MC_LSBMSB", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("MC_ForceTSAddressToMSBLSB", VariantType.Null, Nothing))
                lforce_update = True
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("ChildrenCount") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("ChildrenCount", VariantType.Integer, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Main") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Main", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("FullyValidated") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("FullyValidated", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("DescriptorsAreValidated") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("DescriptorsAreValidated", VariantType.Null, Nothing))
                lforce_update = True
            End If

            ' Adding the ElfEstNameIndevices column is the one migration that also fills values
            ' straight away. Each row's own device XML is read by its row index id1, and the ELF
            ' value and the two validation flags are copied from it.
            If Not DevicesDataSet.Tables("Devices").Columns.Contains(ElfEstNameIndevices) Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML(ElfEstNameIndevices, VariantType.Error, Nothing))
                lforce_update = True
                For id1 As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                    Dim row1 As DataRow = DevicesDataSet.Tables("Devices").Rows(id1)

                    Dim dta As New DataSet
                    If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, dta, id1, error_create, 0, False, False, 0, 0, False, False, False, False) Then
                        If dta.Tables.Contains("ELFData") Then
                            ' An empty ELFData value leaves the new column at its default. A
                            ' non-empty value is stored in upper case, the same way new rows store
                            ' it.
                            If (CStr(dta.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices)) <> "") Then
                                row1.Item(ElfEstNameIndevices) = UCase(dta.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices))
                            End If
                        End If
                        If dta.Tables.Contains("ValidationResult") Then
                            ' Each validation value is copied only when its column exists and the
                            ' table has at least one row. The value is stored upper-cased.
                            If dta.Tables("ValidationResult").Columns.Contains("OverallValidationResult") AndAlso dta.Tables("ValidationResult").Rows.Count > 0 Then
                                row1.Item("FullyValidated") = UCase(dta.Tables("ValidationResult").Rows(0).Item("OverallValidationResult"))
                            End If
                            If dta.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") AndAlso dta.Tables("ValidationResult").Rows.Count > 0 Then
                                row1.Item("DescriptorsAreValidated") = UCase(dta.Tables("ValidationResult").Rows(0).Item("CalibrationsValidationResult"))
                            End If
                        End If
                        dta.Dispose()
                    End If

                Next
            End If

            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Main") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Main", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Major") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Major", VariantType.Integer, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Minor") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Minor", VariantType.Integer, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Build") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Build", VariantType.Integer, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Version_Revision") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Version_Revision", VariantType.Integer, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("Unsupported") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("Unsupported", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If Not DevicesDataSet.Tables("Devices").Columns.Contains("CounterReset") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("CounterReset", VariantType.Null, Nothing))
                lforce_update = True
            End If
            If OscilloscopeEnabled AndAlso Not DevicesDataSet.Tables("Devices").Columns.Contains("OscilloscopeEnable") Then
                DevicesDataSet.Tables("Devices").Columns.Add(AggiungiCampoXML("OscilloscopeEnable", VariantType.Null, Nothing))
                lforce_update = True
            End If

            Dim stop_tick As Long = MyServices2.MyProvider.Computer.Clock.TickCount 'per sapere quanto viene impiegato

            Dim fileExtension1 As String = ".DEV"
            Dim fileList() As FileListType = {}
            ' ScanDeviceDirectories fills fileList with the .DEV entries it finds under devdir.
            ' The loops below read fileList from index 1 to UBound and never use index 0 as a
            ' device.
            ScanDeviceDirectories(ownerform, MyRemotableInterface, devdir, fileExtension1, fileList)
            ' A UBound of 0 means no device file was found. The table is emptied, written back
            ' only if it had rows, and the method returns, which also skips the Unsupported check
            ' at the end.
            If UBound(fileList) = 0 Then
                If DevicesDataSet.Tables("Devices").Rows.Count > 0 Then
                    DevicesDataSet.Tables("Devices").Rows.Clear()
                    Try
                        DevicesDataSet.DataSetName = "DeviceList"
                        MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, error_create)
                    Catch ex As Exception
                        SuperDebugPrint("catch: " & ex.Message)
                    End Try
                End If
                Exit Sub
            End If

            ' The progress window appears only when the table was created or a column was added. A
            ' complete, current file loads without one.
            If lforce_update Then 'ci sono informazioni nuove non jet trasferite nel file da programmi precedenti...raro
                q = New BarForm("... Devices.XML")
                q.Show()
                q.Refresh()
            End If
            If q IsNot Nothing Then
                ' The maximum is UBound(fileList), matching the outer loop, which runs i from 1 to
                ' that value.
                q.SetMax(UBound(fileList), False)
            End If

            Dim t3 As Long = 0
            ' Any row whose upper-cased DeviceName matches no scanned file name has ChildrenCount
            ' forced to 0. A former parent or child becomes a stand-alone row this way, and the
            ' missing-file test after the scan can then blank and remove it, because that test
            ' skips rows with a positive count.
            For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                Dim basename As String = CStr(DevicesDataSet.Tables("Devices").Rows(i).Item("DeviceName")).ToUpper
                Dim found As Boolean = False
                For j As Integer = 1 To UBound(fileList)
                    If fileList(j).Name.ToUpper = basename Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) <> 0 Then

                        DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount") = 0
                    End If
                End If
            Next

            ' One pass runs for each scanned device file. It gathers the file's entries, then for
            ' each entry finds or creates the matching row and refreshes it when needed.
            For i As Integer = 1 To UBound(fileList)

                If q IsNot Nothing Then
                    q.UpdateNumber(i, -1)
                End If

                Dim start_tick3 As Integer = MyServices2.MyProvider.Computer.Clock.TickCount ' per sapere quanto viene impiegato
                Dim DirFileList As New List(Of FileListType)
                ' LoadFileListFromDirectory fills DirFileList with the entries it finds for
                ' fileList(i).Name in that file's folder. The device's own entry, fla, is appended
                ' after them, so the last index stands for the main row and each earlier index for
                ' a child.
                LoadFileListFromDirectory(FileModule.GetPath(fileList(i).CompleteName), fileList(i).Name, DirFileList)
                Dim fla As FileListType = fileList(i)
                ' VirtualFile is True when the scanned entry has no file of its own on disk. Such
                ' an entry still becomes a main row if it has children. With neither children nor
                ' a file, nothing is appended and the inner loop does nothing for this device.
                fla.VirtualFile = Not File.Exists(fileList(i).CompleteName)
                If DirFileList.Count > 0 Or Not fla.VirtualFile Then
                    DirFileList.Add(fla)
                Else
                    SuperDebugPrint("dir vuota")
                End If


                t3 += MyServices2.MyProvider.Computer.Clock.TickCount - start_tick3

                Dim child_idx As Integer = 0

                For j As Integer = 0 To DirFileList.Count - 1

                    If Not q Is Nothing Then
                        ' The percentage is Fix(100 / Count * (j + 1)). With 4 entries it reports
                        ' 25, 50, 75 and 100.
                        Dim tmp As Integer = CInt(Fix(100 / DirFileList.Count * (j + 1)))

                        Dim strelapse As String = Trim(Str(i)) & "." & Right("00" & Trim(Str(tmp)), 2)

                        q.UpdateNumber(i, tmp)
                    End If
                    Dim ltrovato As Boolean = False
                    Dim row_idx As Integer = -1
                    Dim t_file As Date
                    ' For the last entry, child_idx becomes the number of children found. For
                    ' example, two child entries plus the main give Count 3 and ChildrenCount 2,
                    ' while a device with no children gets 0.
                    If j = DirFileList.Count - 1 Then 'prendo il main se il nome file coincide senza estensione
                        Dim mfound As Boolean = False
                        child_idx = DirFileList.Count - 1
                        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            ' The main row is the first row with the same DeviceName, compared
                            ' case-insensitively, and a ChildrenCount of 0 or more. Its FileDate
                            ' is kept in t_file for the freshness test.
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName"), fileList(i).Name, True) = 0 Then
                                mfound = True
                                If CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) > -1 Then
                                    row_idx = k
                                    t_file = DevicesDataSet.Tables("Devices").Rows(row_idx).Item("FileDate")
                                    Exit For
                                End If
                            ElseIf mfound Then
                                ' The search stops at the first row with a different name after a
                                ' matching run. It relies on rows with the same name being
                                ' adjacent, as the sort at the end of each load leaves them.
                                Exit For
                            End If
                        Next

                    Else
                        Dim cfound As Boolean = False
                        ' A child entry's row must have ChildrenCount -1 and the same
                        ' ElfEstNameIndevices value as the entry's ELFESTName, both compared
                        ' case-insensitively.
                        child_idx = -1
                        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName"), fileList(i).Name, True) = 0 Then
                                cfound = True ' almeno uno con lo stesso nome
                                If CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) = -1 AndAlso
                                 (String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), ElfEstNameIndevices), DirFileList(j).ELFESTName, True) = 0) Then ' e figlio pure
                                    row_idx = k
                                    t_file = DevicesDataSet.Tables("Devices").Rows(row_idx).Item("FileDate")
                                    Exit For
                                End If
                            ElseIf cfound Then
                                Exit For
                            End If
                        Next

                    End If
                    ' No row matched, so one is created with default values. ltrovato is set so
                    ' that the refresh below always fills it from the device file.
                    If row_idx < 0 Then ' nuovo record
                        Dim row As DataRow
                        row = DevicesDataSet.Tables("Devices").NewRow

                        row("DeviceName") = UCase(fileList(i).Name)
                        row("Description") = ""

                        row("App_Extended_CAN_Id_Flag") = False
                        row("ToEcu_App_CAN_Id") = ""
                        row("Kernel_Extended_CAN_Id_Flag") = False
                        row("ToEcu_Kernel_CAN_Id") = ""
                        row("App_CAN_Id") = ""
                        row("Kernel_CAN_Id") = ""

                        row("BitRate") = 1000
                        row("BitRate_Kernel") = 1000
                        row("Applied_BitRate") = 1000
                        row("Applied_BitRate_Kernel") = 1000
                        row("Line") = "CAN"
                        row("Line_Kernel") = "CAN"

                        ' A FileDate of 1 January 1900 puts any real file date later than the
                        ' stored one, so the row also passes the date test below.
                        row("FileDate") = CDate("01/01/1900 00:00:00")
                        t_file = row("FileDate")

                        row(ElfEstNameIndevices) = UCase(DirFileList(j).ELFESTName)
                        row("FullyValidated") = False
                        row("DescriptorsAreValidated") = False
                        ' ChildrenCount records the row's role: the entry count minus one for the
                        ' main row, or -1 for a child.
                        row("ChildrenCount") = child_idx

                        ' GetFirstFree supplies a provisional ID. All IDs are renumbered from 0
                        ' upward after the sort further down.
                        nextid = GetFirstFree()
                        row("ID") = nextid

                        DevicesDataSet.Tables("Devices").Rows.Add(row)

                        ' Rows.Add appends, so the new row is the last one in the table.
                        row_idx = DevicesDataSet.Tables("Devices").Rows.Count - 1
                        ltrovato = True
                    Else
                        ' An existing row takes the role that the current scan gives it. For
                        ' example, a main row that gained a child goes from 0 to 1.
                        If CInt(DevicesDataSet.Tables("Devices").Rows(row_idx).Item("ChildrenCount")) <> child_idx Then
                            DevicesDataSet.Tables("Devices").Rows(row_idx).Item("ChildrenCount") = child_idx
                        End If
                        If child_idx = -1 Then
                            If String.Compare(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_idx), ElfEstNameIndevices), DirFileList(j).ELFESTName, True) <> 0 Then ' e figlio pure
                                ltrovato = True
                            End If
                        End If
                    End If
                    ' The row is refreshed when the entry's file date is at least one whole second
                    ' later than the stored one, or when lforce_update or ltrovato is set. For
                    ' example, 10:00:00 stored against 10:00:01 on disk gives a DateDiff of 1 and
                    ' a refresh, while two dates in the same second give 0 and no refresh.
                    If row_idx >= 0 And
                        (DateDiff(DateInterval.Second, t_file, DirFileList(j).FileDate) > 0 Or lforce_update Or ltrovato) Then

                        Dim dta As New DataSet
                        Dim lEncrypted As Boolean = False
                        Dim lCP As Boolean = False
                        ' A virtual entry has no device XML to read. Encrypted and CP are set to
                        ' False, and FillDeviceRow receives an empty DataSet.
                        If DirFileList(j).VirtualFile Then
                            DevicesDataSet.Tables("Devices").Rows(row_idx).Item("Encrypted") = False
                            DevicesDataSet.Tables("Devices").Rows(row_idx).Item("CP") = False
                            DevicesDataSet.Tables("Devices").Rows(row_idx).Item("ChildrenCount") = child_idx
                            t_file = DirFileList(j).FileDate
                            DevicesDataSet.Tables("Devices").Rows(row_idx).Item("FileDate") = DirFileList(j).FileDate
                            FillDeviceRow(DevicesDataSet, row_idx, dta, msg_allowed, OscilloscopeEnabled)
                        Else
                            ' FileDate is stored only after a successful read. A read that fails
                            ' leaves the older date in place, so the row is tried again on the
                            ' next load.
                            If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, dta, row_idx, error_create, 0, False, False, 0, 0, False, lEncrypted, lCP, False) Then
                                DevicesDataSet.Tables("Devices").Rows(row_idx).Item("Encrypted") = lEncrypted
                                DevicesDataSet.Tables("Devices").Rows(row_idx).Item("CP") = lCP
                                DevicesDataSet.Tables("Devices").Rows(row_idx).Item("ChildrenCount") = child_idx
                                t_file = DirFileList(j).FileDate
                                DevicesDataSet.Tables("Devices").Rows(row_idx).Item("FileDate") = DirFileList(j).FileDate
                                FillDeviceRow(DevicesDataSet, row_idx, dta, msg_allowed, OscilloscopeEnabled)
                                dta.Dispose()
                            End If
                        End If

                    End If

                    ' For a stand-alone row with an ELF value, this block checks the extra XML
                    ' named after the base name and that value. With path P, base name B and ELF
                    ' value E, that file is P\B.E.XML. If the file is missing, the device XML is
                    ' read again and written to that name.
                    If row_idx >= 0 AndAlso child_idx = 0 Then
                        If StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_idx), ElfEstNameIndevices) <> "" Then
                            Dim elfname As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(row_idx), ElfEstNameIndevices)
                            Dim temphs19file As String = GetDevice_Path(row_idx) & "\" & GetDevice_BaseName(row_idx) & "." & elfname & ".XML"
                            If Not File.Exists(temphs19file) Then
                                Dim re_dataset As New DataSet
                                Dim lEncrypted As Boolean = False
                                Dim lCP As Boolean = False

                                If MyReadXML_device_MACRO(ownerform, MyRemotableInterface, re_dataset, row_idx, error_create, 0, False, False, 0, 0, False, lEncrypted, lCP, False) Then
                                    DevicesDataSet.Tables("Devices").Rows(row_idx).Item("Encrypted") = lEncrypted
                                    DevicesDataSet.Tables("Devices").Rows(row_idx).Item("CP") = lCP
                                    Dim v_ELFName As String = ""
                                    If re_dataset.Tables.Contains("ELFData") Then
                                        v_ELFName = re_dataset.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices)
                                    End If
                                    ' The file is written only when the ELF value inside the
                                    ' device XML matches the row's value, ignoring case.
                                    If String.Compare(v_ELFName, elfname, True) = 0 Then
                                        ' A True result sets error_found, which makes the tries
                                        ' loop rebuild the whole list a second time after this
                                        ' pass.
                                        If MyWriteXML_device_DeviceFileName(ownerform, MyRemotableInterface, re_dataset, temphs19file, row_idx, GetDevice_BaseName(row_idx), lEncrypted, lCP, False, False, "", False, False) Then
                                            error_found = True
                                        End If
                                    ElseIf v_ELFName = "" Then
                                        ' A device XML without an ELFData table clears the row's
                                        ' ELF value, so this block does not act on the row again
                                        ' on later loads.
                                        DevicesDataSet.Tables("Devices").Rows(row_idx).Item(ElfEstNameIndevices) = ""
                                    End If

                                End If
                                re_dataset.Dispose()

                            End If
                        End If
                    End If

                Next

            Next

            ' The progress window is closed here, before the clean-up steps that follow.
            If q IsNot Nothing Then
                q.Close()
                q.Dispose()
            End If

            ' A row that is stand-alone or a child, with ChildrenCount 0 or less, and whose full
            ' path no longer exists has its DeviceName blanked. The deletion loop that follows
            ' removes every blanked row.
            For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                Dim row1 As DataRow = DevicesDataSet.Tables("Devices").Rows(i)
                Dim DeviceName As String = row1("DeviceName")

                Dim fullName = GetDevice_PathAndCompleteName(i)
                If CInt(row1("ChildrenCount")) <= 0 AndAlso Not File.Exists(fullName) Then
                    row1("DeviceName") = ""
                End If
            Next

            Dim ltrovato_del_nonValid As Boolean
            ' Only the first blank row is deleted per sweep, and the sweep then starts again.
            ' Deleting a newly added row removes it from the collection, which would break the
            ' running For Each. Rows that were already unchanged stay in the collection as Deleted
            ' and are skipped by the RowState check.
            Do
                ltrovato_del_nonValid = False

                For Each row As DataRow In DevicesDataSet.Tables("Devices").Rows
                    If row.RowState <> DataRowState.Deleted Then
                        If CStr(row("DeviceName")) = "" Then
                            row.Delete()
                            ltrovato_del_nonValid = True
                            Exit For
                        End If
                    End If
                Next

            Loop While ltrovato_del_nonValid

            ' AcceptChanges drops the rows marked Deleted, so the sort and row indexes below see
            ' only live rows.
            DevicesDataSet.AcceptChanges()

            ' The sort puts each name's rows together: the parent with the highest count first,
            ' then any stand-alone row with 0, then children with -1 ordered by the ELFName
            ' column. The duplicate pass below and the early exits of the next load's searches
            ' depend on this order.
            Dim tDview As New DataView(DevicesDataSet.Tables("Devices")) With {.Sort = "DeviceName, ChildrenCount DESC, ELFName"}

            Dim dt_new As DataTable = tDview.ToTable
            For i As Integer = 0 To dt_new.Rows.Count - 1
                ' IDs are reset to the new row positions, 0 to n-1.
                dt_new.Rows(i).Item("ID") = i
            Next
            ' The sorted copy replaces the old table. DataView.ToTable keeps the source table's
            ' name, so later lookups of Devices still find it.
            DevicesDataSet.Tables.Remove("Devices")
            DevicesDataSet.Tables.Add(dt_new)

            Dim proctime As Long = 0
            Dim proctime1 As String = ""
            Dim ch As Integer = 0
            Dim parentrow As Integer = -1
            ' This pass recomputes each parent's ChildrenCount as the number of -1 rows that
            ' follow it with the same base name. It also blanks duplicate rows. Rows whose base
            ' name comes back empty are skipped.
            For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                Dim dvna1 As String = GetDevice_BaseName(i)
                If dvna1 <> "" Then
                    ' When the base name changes, the count gathered so far is written to the
                    ' previous parent. For example, with rows A(2), A(-1), A(-1), B(0): reaching B
                    ' writes 2 to A's row, and B, being stand-alone, leaves no parent open.
                    If dvna1 <> proctime1 Then
                        If parentrow > -1 Then
                            DevicesDataSet.Tables("Devices").Rows(parentrow).Item("ChildrenCount") = ch
                        End If
                        ch = 0
                        proctime1 = dvna1
                    End If
                    ' A child adds one to the count. A stand-alone row closes any open parent, so
                    ' its count is not written. A positive count opens a new parent.
                    If GetDevice_ChildrenCount(i) = -1 Then
                        ch += 1
                    ElseIf GetDevice_ChildrenCount(i) = 0 Then
                        parentrow = -1
                    Else
                        parentrow = i
                    End If
                    Dim ppa1 As String = GetDevice_PathAndCompleteName(i)
                    Dim cc1 As Integer = GetDevice_ChildrenCount(i)
                    If GetDevice_BaseName(i) <> "" Then
                        ' Later rows are compared only while they share this base name. Because
                        ' the rows are sorted, the first different name ends the run.
                        For j As Integer = i + 1 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                            If GetDevice_BaseName(j) <> dvna1 Then ' file ordinati
                                Exit For
                            End If
                            Dim ppa2 As String = GetDevice_PathAndCompleteName(j)
                            Dim cc2 As Integer = GetDevice_ChildrenCount(j)
                            ' A later row at the same full path is blanked when it has the same
                            ' role as row i, or when row i is stand-alone and it is a child, or
                            ' when row i is a parent and it is stand-alone. For example, a parent
                            ' A(3) followed by a stand-alone A(0) at the same path loses the
                            ' stand-alone row.
                            If (String.Compare(ppa1, ppa2, True) = 0) And ((cc1 = cc2) Or (cc1 = 0 And cc2 = -1) Or (cc1 > 0 And cc2 = 0)) Then 'doppio parametrico...cancello

                                DevicesDataSet.Tables("Devices").Rows(j).Item("DeviceName") = ""
                            End If
                            proctime += 1
                        Next
                    End If
                End If
            Next
            If parentrow > -1 Then
                DevicesDataSet.Tables("Devices").Rows(parentrow).Item("ChildrenCount") = ch
            End If

            ' This uses the same one-at-a-time deletion as above, now for the duplicates just
            ' blanked.
            Dim ltrovato_del_double As Boolean
            Do
                ltrovato_del_double = False
                For Each row As DataRow In DevicesDataSet.Tables("Devices").Rows
                    If row.RowState <> DataRowState.Deleted Then
                        If CStr(row("DeviceName")) = "" Then
                            row.Delete()
                            ltrovato_del_double = True
                            Exit For
                        End If
                    End If
                Next
            Loop While ltrovato_del_double

            DevicesDataSet.AcceptChanges()

            'assegnazione del main
            For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                ' Main flags are settled next. A stand-alone row is always Main. A parent is never
                ' Main and hands the flag to one of its children.
                If DevicesDataSet.Tables("Devices").Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If
                Dim childrencount As Integer = CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount"))
                If childrencount = 0 Then ' file diretto...il main se non assegnato

                    If CBool(DevicesDataSet.Tables("Devices").Rows(i).Item("Main")) = False Then
                        DevicesDataSet.Tables("Devices").Rows(i).Item("Main") = True
                    End If

                ElseIf childrencount > 0 Then ' parent che non ha un padre => quello del livello 1

                    ' A parent's name, description and ELF value are used to find its children
                    ' and, if needed, to copy details back from one of them.
                    Dim dvnm As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")
                    Dim dvDs As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "Description")
                    Dim dvEN As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), ElfEstNameIndevices)

                    If CBool(DevicesDataSet.Tables("Devices").Rows(i).Item("Main")) = True Then
                        DevicesDataSet.Tables("Devices").Rows(i).Item("Main") = False

                    End If
                    Dim trovato As Boolean = False
                    Dim idx_parent As Integer = -1
                    ' The children of this parent are the rows with a negative ChildrenCount and
                    ' the same DeviceName, ignoring case.
                    For j As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                        If DevicesDataSet.Tables("Devices").Rows(j).RowState = DataRowState.Deleted Then
                            Continue For
                        End If
                        Dim childrencount1 As Integer = CInt(DevicesDataSet.Tables("Devices").Rows(j).Item("ChildrenCount"))
                        If childrencount1 < 0 Then
                            Dim dvnm1 As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(j), "DeviceName")
                            Dim dvEN1 As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(j), ElfEstNameIndevices)
                            If String.Compare(dvnm, dvnm1, True) = 0 Then
                                ' idx_parent holds the first such child. It is the fallback that
                                ' receives Main if no child matches the parent's ELF value.
                                If idx_parent = -1 Then
                                    idx_parent = j
                                End If
                                ' The child whose ELF value matches the parent's becomes Main, and
                                ' every other child of the same name loses the flag. Only then is
                                ' trovato set.
                                If String.Compare(dvEN, dvEN1, True) = 0 Then
                                    If Not CBool(DevicesDataSet.Tables("Devices").Rows(j).Item("Main")) Then
                                        DevicesDataSet.Tables("Devices").Rows(j).Item("Main") = True
                                        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                                            If DevicesDataSet.Tables("Devices").Rows(k).RowState = DataRowState.Deleted Then
                                                Continue For
                                            End If
                                            Dim childrencount2 As Integer = CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount"))
                                            If childrencount2 < 0 Then
                                                Dim dvnm2 As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")
                                                Dim dvEN2 As String = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), ElfEstNameIndevices)
                                                ' Here the ELF values are compared with case taken
                                                ' into account, while the name comparison ignores
                                                ' case.
                                                If String.Compare(dvnm, dvnm2, True) = 0 AndAlso String.Compare(dvEN, dvEN2) <> 0 Then
                                                    If CBool(DevicesDataSet.Tables("Devices").Rows(k).Item("Main")) Then
                                                        DevicesDataSet.Tables("Devices").Rows(k).Item("Main") = False
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                    If CBool(DevicesDataSet.Tables("Devices").Rows(j).Item("Main")) Then
                                        trovato = True
                                    End If
                                End If
                            End If
                        End If

                    Next
                    ' If no child matched, the first child becomes Main. The parent then takes
                    ' that child's Description and ELF value, so a later load matches it against
                    ' that child.
                    If Not trovato Then
                        If idx_parent > -1 Then
                            DevicesDataSet.Tables("Devices").Rows(idx_parent).Item("Main") = True
                            DevicesDataSet.Tables("Devices").Rows(i).Item("Description") = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(idx_parent), "Description")
                            DevicesDataSet.Tables("Devices").Rows(i).Item(ElfEstNameIndevices) = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(idx_parent), ElfEstNameIndevices)
                            Dim dvna111 As String = GetDevice_PathAndBaseName(idx_parent)
                            Dim ppa111 As String = GetDevice_PathAndCompleteName(idx_parent)
                        End If
                    End If
                End If
            Next

            ' The list is sorted and renumbered again, because the parent rows may have new ELF
            ' values after the Main assignment.
            tDview = New DataView(DevicesDataSet.Tables("Devices")) With {.Sort = "DeviceName, ChildrenCount DESC, ELFName"}

            dt_new = tDview.ToTable
            For i As Integer = 0 To dt_new.Rows.Count - 1
                dt_new.Rows(i).Item("ID") = i
            Next
            DevicesDataSet.Tables.Remove("Devices")
            DevicesDataSet.Tables.Add(dt_new)


            ' The finished list is written with its schema, so the next read gets the column
            ' definitions back along with the data.
            Try
                DevicesDataSet.DataSetName = "DeviceList"
                MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, error_create)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
            End Try

            ' Without error_found the tries loop ends after this pass. With it, the loop runs once
            ' more from the file just written.
            If Not error_found Then
                Exit For
            End If
        Next

        Dim lcheck As Boolean = False
        ' Each row's four version columns form a MyVersion that is checked against
        ' DeviceDatabaseEvolutionVersion. When VersioneMaggioreOUguale_Main returns False the row
        ' is flagged Unsupported, otherwise the flag is cleared.
        Dim dev_ver As MyVersion = DeviceDatabaseEvolutionVersion()
        For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If DevicesDataSet.Tables("Devices").Rows(i).RowState = DataRowState.Deleted Then
                Continue For
            End If
            Dim v As MyVersion
            v.Major = CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("Version_Major"))
            v.Minor = CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("Version_Minor"))
            v.Build = CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("Version_Build"))
            v.Revision = CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("Version_Revision"))
            ' lcheck records whether any row's Unsupported flag actually changed.
            If Not VersioneMaggioreOUguale_Main(dev_ver, v) Then
                If Not CBool(DevicesDataSet.Tables("Devices").Rows(i).Item("Unsupported")) Then
                    DevicesDataSet.Tables("Devices").Rows(i).Item("Unsupported") = True
                    lcheck = True
                End If
            Else
                If CBool(DevicesDataSet.Tables("Devices").Rows(i).Item("Unsupported")) Then
                    DevicesDataSet.Tables("Devices").Rows(i).Item("Unsupported") = False
                    lcheck = True
                End If
            End If
        Next

        ' The file is rewritten only when at least one Unsupported flag changed, so an unchanged
        ' list is not saved a second time.
        If lcheck Then
            Try
                DevicesDataSet.DataSetName = "DeviceList"
                MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, error_create)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If

        If q IsNot Nothing Then
            q.Close()
            q.Dispose()
        End If

    End Sub

End Class
