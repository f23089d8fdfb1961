' Clients of the IPC server ipc://EFIECTIPCPort/EFIECTXMLServer, after their twin GallaNor.RemotableCOMMStartStopClass.
Namespace Global.RemoteDeviceManagementStartStop
''' <summary>The device-database client.</summary>
Public Class RemoteDeviceManagementStartStopClass
    Inherits IpcServerClientStartStop(Of RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)

    Public Sub New()
        MyBase.New("EFIECTXMLClient")
    End Sub
End Class

''' <summary>
''' Connects once to the server under the interface TInterface and hands the same remote object
''' back on later calls. The client channel's name tells the clients of one process apart.
''' </summary>
Public MustInherit Class IpcServerClientStartStop(Of TInterface As Class)
    Implements IDisposable

    Protected disposed As Boolean
    Dim ServerRemotableInterface As TInterface
    Private ReadOnly channelName As String
    Dim m_chnl As System.Runtime.Remoting.Channels.Ipc.IpcChannel
    Dim ServerProv As System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
    Dim ClientProv As System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
    Private props As IDictionary

    Function InitRemoting(ByRef PassedServerRemotableInterface As TInterface) As Boolean
        ' When switching from one ECT to the other on an user interface
        ' usually you go first in a dead setup and then back into the other ECT
        ' We want to use always the same Remote Interface object in order not to complicate
        ' the setting of the event handlers within the applications
        ' In this way, during a Dead setup for instance, the TSR supervisor is not bothered
        ' with the "not initialized" exceptions...
        If Not PassedServerRemotableInterface Is Nothing Then
            PassedServerRemotableInterface = ServerRemotableInterface
            Return True
        End If

        Dim ResultFlag = False
        'passing null object into theobject to be filled as Remote object if ok (try)
        Try
            ServerProv = New System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
            ClientProv = New System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
            ServerProv.TypeFilterLevel = System.Runtime.Serialization.Formatters.TypeFilterLevel.Full
            ' For IPC ports, text after ipc:// can be anything, unique
            props("name") = channelName
            m_chnl = New System.Runtime.Remoting.Channels.Ipc.IpcChannel(props, ClientProv, ServerProv)
            Try
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(m_chnl, False)
            Catch ex As Exception
                ' the channel was already registered, no problem
            End Try
            'This code shows how to add a CLIENT channel. Notice the name is different from the SERVER channel!
            Try
                PassedServerRemotableInterface = DirectCast(Activator.GetObject(GetType(TInterface), "ipc://EFIECTIPCPort/EFIECTXMLServer"), TInterface)
                If Not PassedServerRemotableInterface Is Nothing Then ResultFlag = True
            Catch ex As Exception
                PassedServerRemotableInterface = Nothing
            End Try
        Catch ex As Exception
            PassedServerRemotableInterface = Nothing
        End Try
        'loading passed object: if passed is successfull one, then permanent object else we return the error
        If Not PassedServerRemotableInterface Is Nothing Then
            ServerRemotableInterface = PassedServerRemotableInterface
        End If
        Return ResultFlag
    End Function

    Sub EndRemoting()
        ' usually you loose the control of this entry point once you remove it, but this is done just
        ' when closing ECL: la facciamo vedere...
        ServerRemotableInterface = Nothing
        'channel removal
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

    Protected Sub New(channelName As String)
        disposed = False
        props = New Hashtable()
        Me.channelName = channelName
    End Sub
End Class
End Namespace
