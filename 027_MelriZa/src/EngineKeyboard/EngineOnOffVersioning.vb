' Reads and switches a device's engine on/off state over the CAN link of the first entry in
' AppContext.AppContext.Devices, using a "TabEngineOnOff" table loaded from the device's XML
' description. LoadDeviceConfiguration copies that table's settings into shared CalibrationTools
' fields (CalibrationSourceName, BorderAlpha, CachedKey). ReadEngineStatus calls it lazily while
' CachedKey is still empty. ApplyEngineOnOffVersion gets the current status through
' ReadEngineStatus, writes a command code to the table's command address, reads the reply and then
' writes zero. Show_Error_Connection_Readings is turned off for that sequence and restored
' afterwards, except on the early password exit, which leaves it untouched.
Imports TalvaLor
Imports App.DeviceStatus

Namespace EngineKeyboard
Module EngineOnOffVersioning

    '''*-----------------------------------------------------------------------------------------------------*****
    Sub LoadDeviceConfiguration()

        ' Loads the device's XML tables into a local DataSet and copies the engine on/off settings
        ' into CalibrationTools. The flag locals below only feed MyReadXML_device_MACRO, and
        ' CalibrationTools is left unchanged unless that call returns True.
        Dim mVersion As String = ""
        Dim myKDataSet As DataSet = New DataSet
        Dim m3SharedClass As DorroLio.EvmeLor = AppContext.AppContext.DeviceCatalog
        Dim mForm As System.Windows.Forms.Form = AppContext.AppContext.MainForm
        Dim RemDevInterf As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = AppContext.AppContext.RemoteDeviceManager
        Dim mVersionType As DorroLio.EvmeLor.AlterDeviceEnum = AppContext.AppContext.AlterDeviceMode
        Dim mDeviceFullName As String = CalibrationTools.CalibrationSourceGuid
        Dim version As Integer = 0
        Dim mDeviceExists As Boolean
        Dim ReadCOO As Boolean
        Dim mReadDBF As Boolean = False
        Dim mReadSingleTable As Boolean = False
        Dim mDevQuantity As Byte = 0
        Dim mCurrentDev As Byte = 0
        Dim LoadStaticMODBUS As Boolean = True
        Dim ReadAlsoSharedFolder As Boolean = False

        If m3SharedClass.MyReadXML_device_MACRO(mForm, RemDevInterf, mVersionType, myKDataSet, mDeviceFullName, mDeviceExists, version, mReadDBF, mReadSingleTable, mDevQuantity, mCurrentDev, LoadStaticMODBUS, ReadCOO, ReadAlsoSharedFolder, False) Then
            Dim myError As Boolean = False
            ' The properties call receives the loaded DataSet and the GUID. The value left in
            ' mVersion afterwards becomes CalibrationSourceName, which indexes DevIDVAR here and
            ' in ReadEngineStatus.
            Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, myError, True, True, myKDataSet, ReadCOO, CalibrationTools.CalibrationSourceGuid, mVersion)
            CalibrationTools.CalibrationSourceName = mVersion
            CalibrationTools.BorderAlpha = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(mVersion).CpVersion

            ' STATUS
            If myKDataSet.Tables("TabEngineOnOff").Rows.Count > 0 Then

                ' Only the first row of TabEngineOnOff is used. Its XA_StatusAddress text becomes
                ' CachedKey, the address ReadEngineStatus resolves. With no rows, CachedKey keeps
                ' whatever it held before.
                CalibrationTools.CachedKey = myKDataSet.Tables("TabEngineOnOff").Rows(0).Item("XA_StatusAddress")

            End If

        End If

        ' The DataSet is disposed on both the success and failure paths; only the values copied
        ' into CalibrationTools outlive it.
        myKDataSet.Dispose()


    End Sub
    '''*-----------------------------------------------------------------------------------------------------*****
    Function ReadEngineStatus(ByRef ReadError As Boolean) As ULong

        ' Returns the status variable as 0 or 1 with ReadError False. On any failure it returns 0
        ' with ReadError True: an empty GUID, no status address after loading, an address that
        ' does not resolve, a failed read, or a value other than 0 or 1.
        Dim myStat As New TalvaLor.CtrlWinClass
        Dim Valore As ULong
        Dim NumeroByte, LsbMsbType As Integer
        Dim ErrCom, ReadSingleVar As Boolean

        ' These defaults make every early Exit Function report failure with result 0.
        ReadEngineStatus = 0
        ReadError = True

        If CalibrationTools.CalibrationSourceGuid = "" Then
            ReadEngineStatus = 0
            ReadError = True
            Exit Function
        End If

        ' CachedKey is filled lazily. The first call loads the configuration and later calls reuse
        ' the cached address. If the table still gives no address, the call fails without touching
        ' the bus.
        If CalibrationTools.CachedKey = "" Then
            Call LoadDeviceConfiguration()
            If CalibrationTools.CachedKey = "" Then
                ReadError = True
                Exit Function
            End If
        End If

        myStat.DbMisBasePuro_set(CalibrationTools.CalibrationSourceName)

        ' StaticTableStartAddress is captured before the address lookup and written back right
        ' after it, so a lookup that replaces it leaves the device entry as it was.
        Dim AddressRegister As New CalneZa.AddressS
        AddressRegister = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CalibrationTools.CalibrationSourceName).StaticTableStartAddress
        ' The lookup turns the CachedKey address text into an absolute address and returns its
        ' byte count in NumeroByte. That count then sets both the designed and the custom size.
        myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, CalibrationTools.CalibrationSourceName, "", "", CalibrationTools.CachedKey, NumeroByte)
        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CalibrationTools.CalibrationSourceName).StaticTableStartAddress = AddressRegister
        myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = NumeroByte
        myStat.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = NumeroByte
        Dim mDbMisName As String = ""
        Dim mBaseForm As String = ""
        Dim mCompleteForm As String = ""
        Call AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(CalibrationTools.CalibrationSourceGuid, mDbMisName, mBaseForm, mCompleteForm)
        myStat.DbMis_set(mDbMisName, mBaseForm, mCompleteForm)
        ' An address the lookup could not resolve ends the call before any CAN read.
        If myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).IsOK = False Then
            ReadEngineStatus = 0
            ReadError = True
            Exit Function
        End If

        ReadSingleVar = False
        Dim xData(-1) As Byte
        ' LsbMsbType is passed without ever being assigned, and the read value lands in Valore.
        ' Here a True result means the read succeeded.
        ErrCom = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(MelriZaCommonModule.IsGridVisible, CalibrationTools.CalibrationSourceName, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), LsbMsbType, Valore, xData)
        ' And binds tighter than Or, so this reads as ErrCom = False Or (Valore <> 0 And Valore <>
        ' 1). For example, ErrCom True with Valore 2 fails and returns 0, while ErrCom True with
        ' Valore 1 returns 1.
        If ErrCom = False Or Valore <> 0 And Valore <> 1 Then
            ReadEngineStatus = 0
            ReadError = True
            Exit Function
        Else
            ReadEngineStatus = Valore
            ReadError = False
        End If

    End Function
    '''*-----------------------------------------------------------------------------------------------------*****
    Sub ApplyEngineOnOffVersion()

        ' Sends one engine command chosen by the current status, then clears the command register.
        ' It is guarded by the password state, the active window index and the presence of
        ' TabEngineOnOff in the device XML.
        Dim ReadError As Boolean
        Dim mDbMisBasePuro As String
        Dim Attiva As ULong
        Dim OnOffState, tmrScaduto As Boolean
        Dim NumeroByte, LenNVNrx As Integer
        Dim ScratchPadB As UShort
        Dim SavedShow_Error_Connection As Boolean

        ' Leaving here happens before the error flag is saved, so neither the flag nor the engine
        ' checkbox is touched.
        If AppContext.AppContext.PasswordNotOk Then Exit Sub

        mDbMisBasePuro = ""

        ' The flag is switched off for the whole sequence and put back at the end of the routine.
        SavedShow_Error_Connection = AppContext.AppContext.Show_Error_Connection_Readings
        AppContext.AppContext.Show_Error_Connection_Readings = False

        ' Waits for the pending polling worker before this routine sends any CAN traffic.
        ApplicationRuntime.PollingModule.WaitForPendingWorker()

        Dim myStat As New TalvaLor.CtrlWinClass

        ' Nothing is sent unless GetActiveWindowIndex returns 0 or more and the XML has a
        ' TabEngineOnOff table.
        Dim ActualVersion As Integer = App.DeviceStatus.CalibrationTools.GetActiveWindowIndex
        If ActualVersion >= 0 Then

            If AppContext.AppContext.DeviceCatalog.EdbEsisteTabellaFileXML(AppContext.AppContext.RemoteDeviceManager, CalibrationTools.CalibrationSourceGuid, "TabEngineOnOff") = True Then

                Attiva = ReadEngineStatus(ReadError)

                ' ReadEngineStatus already returns only 0 or 1 when ReadError is False, so the
                ' range test repeats that guarantee.
                If ReadError = False And (Attiva = 0 Or Attiva = 1) Then

                    Dim myKDataSet As New DataSet
                    Dim m3SharedClass As DorroLio.EvmeLor = AppContext.AppContext.DeviceCatalog
                    Dim mForm As System.Windows.Forms.Form = AppContext.AppContext.MainForm
                    Dim RemDevInterf As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = AppContext.AppContext.RemoteDeviceManager
                    Dim mVersionType As DorroLio.EvmeLor.AlterDeviceEnum = AppContext.AppContext.AlterDeviceMode
                    Dim mDeviceFullName As String = CalibrationTools.CalibrationSourceGuid
                    Dim version As Integer = 0
                    Dim mDeviceExists As Boolean
                    Dim ReadCOO As Boolean
                    Dim mReadDBF As Boolean = False
                    Dim mReadSingleTable As Boolean = False
                    Dim mDevQuantity As Byte = 0
                    Dim mCurrentDev As Byte = 0
                    Dim LoadStaticMODBUS As Boolean = True
                    Dim ReadAlsoSharedFolder As Boolean = False

                    ' The XML is reloaded here instead of reusing LoadDeviceConfiguration's
                    ' results. The mDbMisBasePuro filled by the properties call names the device
                    ' entry for every write and read below.
                    If m3SharedClass.MyReadXML_device_MACRO(mForm, RemDevInterf, mVersionType, myKDataSet, mDeviceFullName, mDeviceExists, version, mReadDBF, mReadSingleTable, mDevQuantity, mCurrentDev, LoadStaticMODBUS, ReadCOO, ReadAlsoSharedFolder, False) Then
                        Dim myError As Boolean = False
                        Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, myError, True, True, myKDataSet, ReadCOO, CalibrationTools.CalibrationSourceGuid, mDbMisBasePuro)

                        If myKDataSet.Tables("TabEngineOnOff").Rows.Count > 0 Then

                            ' A blank XA_CommandAddress sends nothing and shows no error message.
                            If CStr(myKDataSet.Tables("TabEngineOnOff").Rows(0).Item("XA_CommandAddress")) <> "" Then

                                Dim mEngineAddress As String = myKDataSet.Tables("TabEngineOnOff").Rows(0).Item("XA_CommandAddress")

                                myStat.DbMisBasePuro_set(mDbMisBasePuro)
                                Dim mDbMisName As String = ""
                                Dim mBaseForm As String = ""
                                Dim mCompleteForm As String = ""
                                Call AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(CalibrationTools.CalibrationSourceGuid, mDbMisName, mBaseForm, mCompleteForm)
                                myStat.DbMis_set(mDbMisName, mBaseForm, mCompleteForm)
                                ' Unlike ReadEngineStatus, this lookup does not save and restore
                                ' StaticTableStartAddress around it.
                                myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, mDbMisBasePuro, "", "", mEngineAddress, NumeroByte)
                                myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = NumeroByte
                                myStat.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = NumeroByte
                                ' The status picks the command code: status 1 writes 19 and status
                                ' 0 writes 18. Each arm writes its code, pauses 100 ms, reads the
                                ' reply and then writes 0.
                                Select Case Attiva

                                    Case 1

                                        ScratchPadB = 19
                                        Call AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), ScratchPadB, myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(mDbMisBasePuro).LSBMSB)
                                        CalneZa.TimeModule.msPause(100)
                                        tmrScaduto = False
                                        Dim xData(-1) As Byte
                                        ' The reply read overwrites Attiva and fills xData. The
                                        ' Select has already chosen its arm, so this does not move
                                        ' to the other case.
                                        OnOffState = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(MelriZaCommonModule.IsGridVisible, mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), LenNVNrx, Attiva, xData)

                                        ' The expected echo is the code with the high bit set, 19
                                        ' + &H80 = 147. Both branches are empty, so the zero write
                                        ' follows whatever the reply holds.
                                        If xData(2) = ScratchPadB + &H80 Then
                                            'OK
                                        Else
                                        End If

                                        ' Zero goes to the same command address with the same size
                                        ' and byte order as the code write.
                                        ScratchPadB = 0
                                        Call AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), ScratchPadB, myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(mDbMisBasePuro).LSBMSB)

                                    Case 0

                                        ScratchPadB = 18
                                        Call AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), ScratchPadB, myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(mDbMisBasePuro).LSBMSB)
                                        CalneZa.TimeModule.msPause(100)
                                        Dim xData(-1) As Byte
                                        OnOffState = AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadDataCAN(MelriZaCommonModule.IsGridVisible, mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), LenNVNrx, Attiva, xData)

                                        ' Here the expected echo is 18 + &H80 = 146, and again the
                                        ' reply does not change what follows.
                                        If xData(2) = ScratchPadB + &H80 Then
                                            'OK
                                        Else
                                        End If

                                        ScratchPadB = 0
                                        Call AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(mDbMisBasePuro, myStat.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), ScratchPadB, myStat.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(mDbMisBasePuro).LSBMSB)

                                End Select

                            End If

                        End If

                    End If

                    myKDataSet.Dispose()

                Else

                    ' This runs when the status read failed or returned something other than 0 or
                    ' 1. mDbMisBasePuro is still empty here, because only the success path fills
                    ' it. The message text comes from the menu database entry
                    ' DETAILED_ERROR_EngineOnOff.
                    AppContext.AppContext.Devices(0).ECTCommObj.MessaggioProblemaComunicazione(mDbMisBasePuro, AppContext.AppContext.CommonMenu, MelriZaCommonModule.ThresholdLevel, CalneZa.EvneZa.VoceDiDatabaseMenu(AppContext.AppContext.CommonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_EngineOnOff", MelriZaCommonModule.OperatorName, Nothing), False)

                End If

            End If

        End If

        ' The flag is restored on every path past the password check, including when the window
        ' index or table check skipped the command.
        AppContext.AppContext.Show_Error_Connection_Readings = SavedShow_Error_Connection
        ' The checkbox refresh runs on those same paths, whether or not a command was sent.
        Call CalibrationTools.UpdateEngineCheckbox()

    End Sub

End Module
End Namespace
