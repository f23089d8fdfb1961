' Wraps one call to TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName for a
' calibration slot. Every public method ends in PrepareDevice. The five methods named after
' ResolveDeviceName take the encrypted flag from the caller and drop the changed flag.
' ResolveAddresses and ResolveAddressSource read encrypted from the slot and hand changed back.
Namespace CalibrationFileWriter
''' <summary>
''' The device data of a window's device (its XML database, whether it is encrypted and its key),
''' read through TalvaLor.DeviceProperties for the device file the window selected.
''' </summary>
Module AddressRangeResolver

    ''' <summary>
    ''' A new DataSet is made only when the caller passes Nothing, so an existing DataSet is handed
    ''' on as it is. The slot's device XML object, its communication object, the settings key and
    ''' the online state go into the same call.
    ''' </summary>
    Private Sub PrepareDevice(ByVal calIndex As Integer, ByRef dataset As DataSet, ByVal encrypted As Boolean, ByRef changed As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        With AppState.CalibrationGlobals.Calibrations(calIndex)
            If dataset Is Nothing Then dataset = New DataSet
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(.CalibECTDevicesXMLClassObj, .ECTCommObj, FileChangeNotifier.AppSettingsKeys.SettingsKey, AppState2.CalibrationEditorModule.IsOnline, changed, False, False, dataset, encrypted, deviceFullPath, deviceKey)
        End With
    End Sub

    ''' <summary>The device data with encrypted given; deviceKey receives the device's key.</summary>
    Public Sub ResolveDeviceName(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef encrypted As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ' changed is local, so whatever the library reports through it is lost here; callers that
        ' need it use ResolveAddresses.
        Dim changed As Boolean
        ' encrypted is ByRef in this method but PrepareDevice takes it ByVal, so the caller's
        ' variable keeps its value.
        PrepareDevice(calIndex, dataset, encrypted, changed, deviceKey, deviceFullPath)
    End Sub
    Public Sub GetdeviceNameFromRCSxml_REMOTE(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef encrypted As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ResolveDeviceName(calIndex, dataset, encrypted, deviceKey, deviceFullPath)
    End Sub
    Public Sub FillCells_DevNameDescr_DaID_DaSettaggi(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef encrypted As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ResolveDeviceName(calIndex, dataset, encrypted, deviceKey, deviceFullPath)
    End Sub
    Public Sub PopolaEConfiguraTreeView_standard(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef encrypted As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ResolveDeviceName(calIndex, dataset, encrypted, deviceKey, deviceFullPath)
    End Sub
    Public Sub pri_prepara_dataset_dispositivo_selezionato(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef encrypted As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ResolveDeviceName(calIndex, dataset, encrypted, deviceKey, deviceFullPath)
    End Sub

    ''' <summary>The device data; changed is True when the device's map changed and must be saved.</summary>
    Public Sub ResolveAddresses(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef changed As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ' encrypted comes from the slot's CurrentDeviceIsEncrypted, not from the caller, while
        ' changed passes ByRef straight through to the caller.
        PrepareDevice(calIndex, dataset, AppState.CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.CurrentDeviceIsEncrypted, changed, deviceKey, deviceFullPath)
    End Sub
    Public Sub ResolveAddressSource(ByVal calIndex As Integer, ByRef dataset As DataSet, ByRef changed As Boolean, ByRef deviceKey As String, ByVal deviceFullPath As String)
        ResolveAddresses(calIndex, dataset, changed, deviceKey, deviceFullPath)
    End Sub
End Module
End Namespace
