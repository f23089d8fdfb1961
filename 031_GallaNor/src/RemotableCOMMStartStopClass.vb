#Region "RemotableCOMMStartStop"
Public Class RemotableCOMMStartStopClass
    Implements IDisposable

    Protected disposed As Boolean
    Dim CommunicationAgentRemotableInterface As RemotableCOMMInterface
    Dim m_chnl As System.Runtime.Remoting.Channels.Ipc.IpcChannel
    Dim ServerProv As System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
    Dim ClientProv As System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
    Private props As IDictionary

    Function InitRemoting(ByRef PassedCommunicationAgentRemotableInterface As RemotableCOMMInterface) As Boolean
        ' When switching from one ECT to the other on an user interface
        ' usually you go first in a dead setup and then back into the other ECT
        ' We want to use always the same Remote Interface object in order not to complicate
        ' the setting of the event handlers within the applications
        ' In this way, during a Dead setup for instance, the TSR supervisor is not bothered
        ' with the "not initialized" exceptions...
        If Not PassedCommunicationAgentRemotableInterface Is Nothing AndAlso Not CommunicationAgentRemotableInterface Is Nothing Then
            PassedCommunicationAgentRemotableInterface = CommunicationAgentRemotableInterface
            Return True
        End If

        Dim ResultFlag = False
        'passing null object into theobject to be filled as Remote object if ok (try)
        Try
            ServerProv = New System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
            ClientProv = New System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
            ServerProv.TypeFilterLevel = System.Runtime.Serialization.Formatters.TypeFilterLevel.Full
            ' For IPC ports, text after ipc:// can be anything, unique
            props("name") = "EFIECTCOMMClient"
            m_chnl = New System.Runtime.Remoting.Channels.Ipc.IpcChannel(props, ClientProv, ServerProv)
            Try
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_chnl, False)
            Catch ex As Exception
                ' the channel was already registered, no problem
            End Try
            'This code shows how to add a CLIENT channel. Notice the name is different from the SERVER channel!
            Try
                PassedCommunicationAgentRemotableInterface = DirectCast(Activator.GetObject(GetType(RemotableCOMMInterface), "ipc://EFIECTCOMMIPCPort/EFIECTCOMMServer"), RemotableCOMMInterface)
                If Not PassedCommunicationAgentRemotableInterface Is Nothing Then ResultFlag = True
            Catch ex As Exception
                PassedCommunicationAgentRemotableInterface = Nothing
            End Try
        Catch ex As Exception
            PassedCommunicationAgentRemotableInterface = Nothing
        End Try
        'loading passed object: if passed is successfull one, then permanent object else we return the error
        If Not PassedCommunicationAgentRemotableInterface Is Nothing Then
            CommunicationAgentRemotableInterface = PassedCommunicationAgentRemotableInterface
        End If
        Return ResultFlag
    End Function

    Sub EndRemoting()
        ' usually you loose the control of this entry point once you remove it, but this is done just
        ' when closing ECL: la facciamo vedere...
        CommunicationAgentRemotableInterface = Nothing
        'channel removal
        If Not m_chnl Is Nothing Then
            Try
                System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(m_chnl)
            Catch ex As Exception
                ' the channel was not registered, no problem
            End Try
        End If
        m_chnl = Nothing
        ServerProv = Nothing
        ClientProv = Nothing
    End Sub

    ' The basic Dispose() implementation is as follows.
    ' You should override this method with your own resource cleanup.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose of unmanaged resources.

        Dispose(True)
        ' Suppress finalization.
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposed flag is used to prevent resources from being
        ' released multiple times. If the object has already been
        ' disposed, just return.
        If Me.disposed Then Return

        ' Set the disposed property, so that if Dispose() is called
        ' again, this method will return immediately.
        EndRemoting()
        Me.disposed = True
    End Sub

    Public Sub New()
        disposed = False
        props = New Hashtable()
    End Sub
End Class
#End Region
