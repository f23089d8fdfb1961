Namespace Global.DorroLio

' Members the calibration editor (024) calls on the device list.
Partial Public Class EvmeLor

    ''' <summary>While True (a batch run with no one at the screen), the tools keep no workspace.</summary>
    Public Shared SilentMode As Boolean = False

    ''' <summary>
    ''' A channel's value as the charting tool publishes it (chartValues: the charting tool's
    ''' RemotableChartValueGetSetInterface); False when the tool isn't reachable or has no such channel.
    ''' </summary>
    Public Function GetChartingTooolChannelValue(ByVal chartValues As Object, ByVal deviceName As String, ByVal idSymbol As String, ByVal channelName As String, ByRef value As Double) As Boolean
        If chartValues Is Nothing Then Return False
        Try
            Return CBool(chartValues.GetChartingToolChannelValue(deviceName, idSymbol, channelName, value))
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
