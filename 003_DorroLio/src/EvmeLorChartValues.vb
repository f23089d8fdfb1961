Namespace Global.DorroLio

Partial Public Class EvmeLor

    ''' <summary>
    ''' Hands a charting tool's channel value (cursor reading) to the main menu's chart-value server,
    ''' where the other tools read it. False when the server is not reached.
    ''' </summary>
    Public Function SetChartingToolChannelValue(ByVal server As Object, ByVal DeviceName As String, ByVal IDSymbol As String, ByVal ChannelName As String, ByVal Value As Double) As Boolean
        If server Is Nothing Then Return False
        Try
            Return server.SetChartingToolChannelValue(DeviceName, IDSymbol, ChannelName, Value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Empties the charting tool's channel values on the chart-value server.</summary>
    Public Function ClearChartingToolChannelValues(ByVal server As Object) As Boolean
        If server Is Nothing Then Return False
        Try
            Return server.ClearChartingToolChannelValues()
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

End Namespace
