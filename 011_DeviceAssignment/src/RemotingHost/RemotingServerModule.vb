' Starts an IPC remoting server in this process that exposes one singleton device management
' object, then connects back to it as a client to check that it answers. The server channel uses a
' binary formatter followed by a ServerSinkProvider sink, and the object is published under the
' same name as the channel. Failures are written to the debug message log rather than thrown, and
' the client check runs only after the server registration has gone through.
Imports RemotableChartValueGetSetInterface
Imports RemoteDeviceManagementInterface
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Serialization.Formatters
Imports CalneZa

Namespace RemotingHost
    Module RemotingServerModule

        Public Sub StartRemotingServer()
            ' Stays False if any step before the type registration throws, which also skips the
            ' client check.
            Dim tstarted As Boolean = False
            Try
                Dim channel As IChannel

                Dim ipre As New BinaryServerFormatterSinkProvider()
                Dim bcp As New BinaryClientFormatterSinkProvider()
                Dim rin As New ServerSinkProvider()

                Dim props As IDictionary = New Hashtable()

                ' Low limits which types the binary formatter will deserialize from incoming
                ' calls.
                ipre.TypeFilterLevel = TypeFilterLevel.Low
                props("portName") = "EFIECTIPCPort"
                props("name") = "EFIECTXMLServer"

                ' Incoming messages pass through the binary formatter first and then through the
                ' custom sink.
                ipre.Next = rin

                channel = New IpcChannel(props, bcp, ipre)

                ' False registers the channel without requiring channel security.
                ChannelServices.RegisterChannel(channel, False)

                ' Singleton mode means one server object answers all client calls.
                RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass), "EFIECTXMLServer", WellKnownObjectMode.Singleton)
                tstarted = True
                SendDebugMessage(Enm_MessageSource.XMLServer, "RemotableType Started as remoting")

                SendDebugMessage(Enm_MessageSource.XMLServer, "Registered channels:")
                Dim nextchannel As IChannel
                ' Lists every channel registered in the process, not only the one added here.
                For Each nextchannel In ChannelServices.RegisteredChannels
                    SendDebugMessage(Enm_MessageSource.XMLServer, String.Format("Channel name='{0}'; priority='{1}'", nextchannel.ChannelName, nextchannel.ChannelPriority))
                Next
            Catch ex As Exception
                SendDebugMessage(Enm_MessageSource.XMLServer, "Error:" & ex.Message)
            End Try
            If tstarted Then
                testvarz()
            End If
        End Sub
        Private Sub testvarz()

            Dim RXL As IRemoteDeviceManagementInterface = Nothing
            Dim MdlSerIF_channel As IpcChannel

            Dim ipre As New BinaryServerFormatterSinkProvider()
            Dim bcp As New BinaryClientFormatterSinkProvider()


            ' The client channel gets a name but no portName, so it only makes outgoing calls and
            ' does not clash with the server port.
            Dim iclientff As IDictionary = New Hashtable()

            iclientff("name") = "EFIECTXMLClient"
            MdlSerIF_channel = New IpcChannel(iclientff, bcp, ipre)
            ' This registration sits outside the Try, so a failure here goes up through
            ' StartRemotingServer to its caller.
            ChannelServices.RegisterChannel(MdlSerIF_channel, False)
            SendDebugMessage(Enm_MessageSource.XMLServer, "Registered channel:" & MdlSerIF_channel.ChannelName)
            Try
                ' GetObject only builds a proxy and does not contact the server; the first real
                ' round trip is the Version read, so a server that cannot be reached shows up as
                ' an exception there.
                RXL = CType(Activator.GetObject(GetType(IRemoteDeviceManagementInterface), "ipc://EFIECTIPCPort/EFIECTXMLServer"), IRemoteDeviceManagementInterface)
                If RXL Is Nothing Then
                    SendDebugMessage(Enm_MessageSource.XMLServer, "Cannot find the just started server")
                    Exit Sub
                End If
                Dim LServerVersion As Long
                LServerVersion = RXL.Version
                SendDebugMessage(Enm_MessageSource.XMLServer, "Found server version:" & LServerVersion)
            Catch ex As Exception
                SendDebugMessage(Enm_MessageSource.XMLServer, "Error:" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' OneWay means a remoting caller sends the string without waiting for any reply or
        ''' exception; the body does nothing with it.
        ''' </summary>
        <System.Runtime.Remoting.Messaging.OneWay()>
        Public Sub ReceiveOneWayMessage(mgs2 As String)
        End Sub
    End Module
End Namespace
