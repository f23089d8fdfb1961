Namespace Global.DorroLio

Partial Public Class EvmeLor

    ' The chart-value server's interface (RemotableChartValueGetSetInterface, 008). This library can't
    ' reference that assembly (its root My namespace clashes with this one's), so the calls go through the
    ' interface's methods by reflection, which a remoting proxy serves as it serves typed calls.
    Private Shared Function CallChartValueServer(ByVal server As Object, ByVal method As String, ByVal ParamArray args() As Object) As Boolean
        If server Is Nothing Then Return False
        Try
            Dim serverInterface As Type = Type.GetType("RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface, RemotableChartValueGetSetInterface")
            Return CBool(serverInterface.GetMethod(method).Invoke(server, args))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hands a charting tool's channel value (cursor reading) to the main menu's chart-value server,
    ''' where the other tools read it. False when the server is not reached.
    ''' </summary>
    Public Function SetChartingToolChannelValue(ByVal server As Object, ByVal DeviceName As String, ByVal IDSymbol As String, ByVal ChannelName As String, ByVal Value As Double) As Boolean
        Return CallChartValueServer(server, "SetChartingToolChannelValue", DeviceName, IDSymbol, ChannelName, Value)
    End Function

    ''' <summary>Empties the charting tool's channel values on the chart-value server.</summary>
    Public Function ClearChartingToolChannelValues(ByVal server As Object) As Boolean
        Return CallChartValueServer(server, "ClearChartingToolChannelValues")
    End Function

End Class

End Namespace
