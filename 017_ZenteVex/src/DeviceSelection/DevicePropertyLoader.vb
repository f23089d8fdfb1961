' Loads a device's properties by device name, passing the shared startup data, the first server
' node's communication object and the configured devices root path, then records the resulting
' device id as the current one.
Namespace DeviceSelection
Module DevicePropertyLoader

    Public Sub LoadDeviceProperties(ByRef deviceData As System.Data.DataSet, ByVal loadOption As Boolean, ByVal deviceName As String, ByRef deviceId As String)
        Dim found As Boolean = False
        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(PriteVia.StartupModule.SharedData, PriteVia.StartupModule.ServerNodes(0).ECTCommObj, Global.ApplicationContext.ConfigLocations.DevicesRootPath, False, found, False, False, deviceData, loadOption, deviceName, deviceId)
        ' The value deviceId holds after the load becomes the current device id.
        PriteVia.StartupModule.CurrentDeviceId = deviceId
    End Sub

End Module
End Namespace
