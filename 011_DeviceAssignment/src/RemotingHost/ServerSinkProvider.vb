Imports System.Runtime.Remoting.Channels

Namespace RemotingHost
    ''' <summary>
    ''' Last provider of the XML server's channel chain, behind the binary formatter. It adds no
    ''' sink of its own: the chain goes on to the dispatch sink the channel puts after it.
    ''' </summary>
    Public Class ServerSinkProvider
        Implements IServerChannelSinkProvider

        Private nextProvider As IServerChannelSinkProvider

        Public Property [Next] As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
            Get
                Return nextProvider
            End Get
            Set(value As IServerChannelSinkProvider)
                nextProvider = value
            End Set
        End Property

        Public Function CreateSink(ByVal channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
            If nextProvider Is Nothing Then Return Nothing
            Return nextProvider.CreateSink(channel)
        End Function

        Public Sub GetChannelData(ByVal channelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData
        End Sub

    End Class

End Namespace
