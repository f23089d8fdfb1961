Namespace RemotableChartValueGetSetInterface
Public Interface IRemotableChartValueGetSetInterface

    ''' <summary>
    ''' Value is ByRef, so the value read comes back alongside the Boolean result.
    ''' </summary>
    Function GetChartingToolChannelValue(ByVal DeviceName As String, ByVal IDSymbol As String, ByVal ChannelName As String, ByRef Value As Double) As Boolean

    Function SetChartingToolChannelValue(ByVal DeviceName As String, ByVal IDSymbol As String, ByVal ChannelName As String, ByVal Value As Double) As Boolean

    Function ClearChartingToolChannelValues() As Boolean

    Function Version() As Int64

    Property SkipCommunicationCheck() As Boolean

End Interface
End Namespace
