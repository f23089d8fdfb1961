' Reads the main device's properties for a given device index through the first server node's
' communication object and records the returned id as current.
Imports AppRoot
Imports TalvaLor, DorroLio

Namespace DeviceSync
Module MainDeviceLoader
    Public Sub LoadMainDeviceProperties(ByRef deviceData As DataSet, ByVal extendedLoad As Boolean, ByRef deviceId As String, ByVal deviceIndex As Integer)
        Dim resultFlag As Boolean = False
        DeviceProperties.GetMainDevicePropertiesByDeviceIndex(StartupModule.SharedData, StartupModule.ServerNodes(0).ECTCommObj, Protocol.CommandIds.ReadMainDeviceProperties, False, resultFlag, False, False, deviceData, extendedLoad, deviceId, deviceIndex)
        ' This uses deviceId after the call, which passes it ByRef and may replace it.
        StartupModule.CurrentDeviceId = deviceId
    End Sub
End Module
End Namespace
