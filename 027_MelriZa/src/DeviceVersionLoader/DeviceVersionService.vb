' Reads a version counter kept in a variable on the first entry of AppContext.Devices, advances it
' and writes it back, and reads a status value alongside it. ReadDeviceVersions turns polling off
' and calls ReadStaticTableAddress to fetch the current count, then writes the next count to the
' same resolved address. ReadStaticTableAddress needs the CalibrationSourceDevice and
' CalibrationObjectGuid names in App.DeviceStatus.CalibrationTools. When the source name is empty
' it calls LoadMemoryMapTable, which fills those names, CalibrationDescriptor and AlphaLevel. All
' three methods share that CalibrationTools state, so the memory map must be loaded before any
' address can be resolved.
Namespace DeviceVersionLoader
    Module DeviceVersionService

        ''' <summary>
        ''' Does nothing when commands are blocked. Otherwise the Finally block runs on every path,
        ''' including exceptions from the worker wait or the device calls.
        ''' </summary>
        Public Sub ReadDeviceVersions()
            Dim staticTableValue As ULong
            Dim variableSize As Integer
            Dim enableError As Boolean, statusError As Boolean
            If AppContext.AppContext.IsCommandBlocked() Then Return
            Dim ctrlWin As New TalvaLor.CtrlWinClass
            Dim versionCount As ULong
            ' The current polling flag is captured before polling is switched off, and Finally
            ' puts back that captured value rather than forcing True, so a caller that had polling
            ' off keeps it off.
            Dim savedPollingEnabled As Boolean = AppContext.AppContext.PollingEnabled
            AppContext.AppContext.PollingEnabled = False
            Try
            ApplicationRuntime.PollingModule.WaitForPendingWorker()
            ' A negative index means there is no active window; the body is then skipped and only
            ' the Finally work runs.
            Dim windowIndex As Integer = App.DeviceStatus.CalibrationTools.GetActiveWindowIndex()
            If windowIndex >= 0 Then
                ' Without learn enabled in the options and a calibration device name, nothing is read or
                ' written, but polling is still restored and the checkbox updated.
                If MelriZaCommonModule.LearnEnabled <> 0 AndAlso App.DeviceStatus.CalibrationTools.CalibrationDeviceName <> "" Then
                    ' Only enableError decides the next step here, so a failed status read does
                    ' not stop the version write.
                    versionCount = ReadStaticTableAddress(staticTableValue, enableError, statusError)
                    If Not enableError Then
                        ctrlWin.DbMisBasePuro_set(App.DeviceStatus.CalibrationTools.CalibrationDescriptor)
                        ' The source address is resolved again in this method's own CtrlWinClass,
                        ' because the one used inside ReadStaticTableAddress is local to that
                        ' call; variableSize is filled by reference and becomes the write size.
                        ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, App.DeviceStatus.CalibrationTools.CalibrationDescriptor, "", "", App.DeviceStatus.CalibrationTools.CalibrationSourceDevice, variableSize)
                        ' If the address does not resolve, nothing is written and no message is
                        ' shown.
                        If ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).IsOK() Then
                            ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = variableSize
                            Dim mainDevice As String = ""
                            Dim baseForm As String = ""
                            Dim completeForm As String = ""
                            AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(App.DeviceStatus.CalibrationTools.CalibrationDeviceName, mainDevice, baseForm, completeForm)
                            ctrlWin.DbMis_set(mainDevice, baseForm, completeForm)
                            ' The count cycles 0 to 1, 1 to 2 and 2 to 0, so a device reporting 1
                            ' gets 2 written back; any other value, such as 5, matches no Case and
                            ' nothing is written.
                            Select Case versionCount
                                Case 0
                                    versionCount = 1
                                    ' Each Case writes to the same resolved address with the
                                    ' designed size and the LSBMSB value of the descriptor's
                                    ' DevIDVAR entry; only the new count differs.
                                    AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(App.DeviceStatus.CalibrationTools.CalibrationDescriptor, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), versionCount, ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(App.DeviceStatus.CalibrationTools.CalibrationDescriptor).LSBMSB)
                                Case 1
                                    versionCount = 2
                                    AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(App.DeviceStatus.CalibrationTools.CalibrationDescriptor, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), versionCount, ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(App.DeviceStatus.CalibrationTools.CalibrationDescriptor).LSBMSB)
                                Case 2
                                    versionCount = 0
                                    AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(App.DeviceStatus.CalibrationTools.CalibrationDescriptor, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), versionCount, ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(App.DeviceStatus.CalibrationTools.CalibrationDescriptor).LSBMSB)
                            End Select
                        End If
                    Else
                        ' Reached when the source name stayed empty after loading the memory map,
                        ' or when its address could not be resolved or read; the text comes from
                        ' the DETAILED_ERROR_Learn entry under CommunicationErrorMessages.
                        AppContext.AppContext.Devices(0).ECTCommObj.MessaggioProblemaComunicazione(App.DeviceStatus.CalibrationTools.CalibrationDescriptor, AppContext.AppContext.CommonMenu, CInt(MelriZaCommonModule.ThresholdLevel), CalneZa.EvneZa.VoceDiDatabaseMenu(AppContext.AppContext.CommonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_Learn", MelriZaCommonModule.OperatorName, Nothing), False)
                    End If
                End If
            End If
            Finally
            AppContext.AppContext.PollingEnabled = savedPollingEnabled
            App.DeviceStatus.CalibrationTools.UpdateLearnCheckbox()
            End Try
        End Sub

        ''' <summary>
        ''' The calibration fields are filled only when the device XML is read successfully; on
        ''' failure every CalibrationTools field keeps its previous value.
        ''' </summary>
        Public Sub LoadMemoryMapTable()
            Dim isMacroDevice As Boolean
            Dim deviceDescriptor As String = ""
            Dim memoryMapData As New DataSet
            Dim isStaticDevice As Boolean
            If AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, memoryMapData, App.DeviceStatus.CalibrationTools.CalibrationDeviceName, isMacroDevice, 0, False, False, 0, 0, True, isStaticDevice, False, False) Then
                ' deviceDescriptor is filled by reference and then used as the key into DevIDVAR,
                ' so it has to be set before AlphaLevel is read from CpVersion.
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, False, True, True, memoryMapData, isStaticDevice, App.DeviceStatus.CalibrationTools.CalibrationDeviceName, deviceDescriptor)
                App.DeviceStatus.CalibrationTools.CalibrationDescriptor = deviceDescriptor
                App.DeviceStatus.CalibrationTools.AlphaLevel = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceDescriptor).CpVersion
                ' Only the first MemoryMap row with CalibrationType 1 is used, lowest Counter
                ' first; for example, rows with Counter 7 and 3 give the row with 3. With no
                ' matching row, both names keep their previous values.
                Dim calibrationRows() As DataRow = memoryMapData.Tables("MemoryMap").Select("CalibrationType=1", "Counter ASC")
                If calibrationRows.Length > 0 Then
                If CalneZa.StringModule.StringaNonNull(calibrationRows(0), "XA_DefaultStatusAddress") <> "" Then
                    ' XA_DefaultStatusAddress becomes CalibrationObjectGuid, which
                    ' ReadStaticTableAddress resolves as the status variable.
                    App.DeviceStatus.CalibrationTools.CalibrationObjectGuid = CalneZa.StringModule.StringaNonNull(calibrationRows(0), "XA_DefaultStatusAddress")
                Else
                    App.DeviceStatus.CalibrationTools.CalibrationObjectGuid = ""
                End If
                If CalneZa.StringModule.StringaNonNull(calibrationRows(0), "XA_EnableAddress") <> "" Then
                    ' XA_EnableAddress becomes CalibrationSourceDevice, the variable the version
                    ' count is read from and written to.
                    App.DeviceStatus.CalibrationTools.CalibrationSourceDevice = CalneZa.StringModule.StringaNonNull(calibrationRows(0), "XA_EnableAddress")
                Else
                    App.DeviceStatus.CalibrationTools.CalibrationSourceDevice = ""
                End If
                End If
            End If
            ' The DataSet is released whether or not the XML read succeeded.
            memoryMapData.Dispose()
        End Sub

        ''' <summary>
        ''' Returns the count read from the CalibrationSourceDevice variable and puts the status
        ''' value in staticTableValue. enableError covers the count and statusError covers the
        ''' status. On either early exit both flags are True and the return value is 0.
        ''' </summary>
        Public Function ReadStaticTableAddress(ByRef staticTableValue As ULong, ByRef enableError As Boolean, ByRef statusError As Boolean) As ULong
            Dim ctrlWin As New TalvaLor.CtrlWinClass
            Dim versionCount As ULong = 0
            Dim statusAddress As ULong
            Dim variableSize As Integer, bytesRead As Integer
            If App.DeviceStatus.CalibrationTools.CalibrationDeviceName = "" Then
                enableError = True
                statusError = True
                Return versionCount
            Else
                If App.DeviceStatus.CalibrationTools.CalibrationSourceDevice = "" Then
                    ' LoadMemoryMapTable is tried once to fill the missing source name; if the
                    ' name is still empty, both errors are raised and no device access happens.
                    LoadMemoryMapTable()
                    If App.DeviceStatus.CalibrationTools.CalibrationSourceDevice = "" Then
                        enableError = True
                        statusError = True
                        Return versionCount
                    End If
                End If
                Dim readOk As Boolean
                Dim savedStaticTableAddress As New CalneZa.AddressS
                ' StaticTableStartAddress is captured before any address resolution and written
                ' back only after the status address resolves.
                savedStaticTableAddress = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(App.DeviceStatus.CalibrationTools.CalibrationDescriptor).StaticTableStartAddress
                If App.DeviceStatus.CalibrationTools.CalibrationSourceDevice <> "" Then
                    ctrlWin.DbMisBasePuro_set(App.DeviceStatus.CalibrationTools.CalibrationDescriptor)
                    ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, App.DeviceStatus.CalibrationTools.CalibrationDescriptor, "", "", App.DeviceStatus.CalibrationTools.CalibrationSourceDevice, variableSize)
                    enableError = Not ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).IsOK()
                    If Not enableError Then
                        ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = variableSize
                        Dim mainDevice As String = ""
                        Dim baseForm As String = ""
                        Dim completeForm As String = ""
                        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(App.DeviceStatus.CalibrationTools.CalibrationDeviceName, mainDevice, baseForm, completeForm)
                        ctrlWin.DbMis_set(mainDevice, baseForm, completeForm)
                        ' versionCount is passed into the read and stays 0 when the address does
                        ' not resolve, because the read is then skipped.
                        Dim versionBuffer(-1) As Byte
                        readOk = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(MelriZaCommonModule.IsGridVisible, App.DeviceStatus.CalibrationTools.CalibrationDescriptor, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), bytesRead, versionCount, versionBuffer)
                        enableError = Not readOk
                    End If
                End If
                ' The status part runs even after an enable failure; staticTableValue starts at 0,
                ' so it is 0 if the status address does not resolve.
                staticTableValue = 0
                statusAddress = 0
                ctrlWin.DbMisBasePuro_set(App.DeviceStatus.CalibrationTools.CalibrationDescriptor)
                ' This is the same resolution as for the source, but for CalibrationObjectGuid.
                ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, App.DeviceStatus.CalibrationTools.CalibrationDescriptor, "", "", App.DeviceStatus.CalibrationTools.CalibrationObjectGuid, variableSize)
                statusError = Not ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).IsOK()
                If Not statusError Then
                    ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = variableSize
                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(App.DeviceStatus.CalibrationTools.CalibrationDescriptor).StaticTableStartAddress = savedStaticTableAddress
                    statusAddress = ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue()
                    Dim statusBuffer(-1) As Byte
                    ' The status is read with size 1 at the resolved address, whatever size the
                    ' resolution reported in variableSize.
                    readOk = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(MelriZaCommonModule.IsGridVisible, App.DeviceStatus.CalibrationTools.CalibrationDescriptor, statusAddress, 1, bytesRead, staticTableValue, statusBuffer)
                    statusError = Not readOk
                End If
                ' The count is returned even when the status read failed; callers tell the cases
                ' apart by the two flags.
                Return versionCount
            End If
        End Function

    End Module
End Namespace
