' Client of the chart values that the IPC server ipc://EFIECTIPCPort/EFIECTXMLServer also answers.
Namespace RemotableChartValueGetSetStartStop
Public Class RemotableChartValueGetSetStartStopClass
    Inherits RemoteDeviceManagementStartStop.IpcServerClientStartStop(Of RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface)

    Public Sub New()
        MyBase.New("EFIECTChartClient")
    End Sub
End Class
End Namespace
