Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Asap3ClassLibrary
Imports CalneZa
Imports TalvaLor
Imports Xunit

' The ASAP3 server ECTASAP3.exe (013) as its window joins it. Its start stays behind the interface
' permission key, which grants nothing here: the tests check that refusal, then begin behind it,
' with a device whose channel lives in the ECU stand-in's memory.
<Collection("MainMenu")>
Public Class Asap3ChannelSyncTests
    Implements IDisposable

    Private Const Dev As String = SyneBex.VirtualDeviceName_InterfacciaParallela
    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "ECT-ASAP3-" & Guid.NewGuid().ToString("N").ToUpper())
    Private ReadOnly _oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_data, "User", "DEFAULT.USR"))
        Directory.CreateDirectory(Path.Combine(_data, "Templates"))
        Dim root As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")
        File.Copy(Path.Combine(root, "011_DeviceAssignment", "data", "Templates", "Template.XDBX"), Path.Combine(_data, "Templates", "Template.XDBX"))
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", _data)
        Dim node As New ECTServerNode("127.0.0.1", False)
        Assert.True(node.ECTCommObj.SCO_InitComunicazione("Asap3ChannelSyncTests"))
        DeviceSession.AppContext.CommChannels = {node}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DeviceSession.AppContext.CommChannels(0).CloseCommunicationWithTheNode()
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", If(_oldPath, ""))
        Directory.Delete(_data, True)
    End Sub

    <Fact>
    Public Sub PermissionKeyGrantsNoAsap3Session()
        Assert.True(Authorization.AuthorizationCheck.Verify(True))
        Assert.False(Authorization.AuthorizationCheck.IsAuthorized)
        Assert.False(Authorization.AuthorizationCheck.AccessLevel)
        Assert.False(AccessControl.PermissionStore.AllowsContinuousRun)
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReadBack()
        ' As at the program's start.
        AppGlobals.LoadSettings()
        Using dialog As New Asap3.FrmSetCom()
            dialog.Show()
            dialog.tcptypeAsap.Checked = True
            dialog.TCPPORTASAP.Text = "23456"
            dialog.Gestione_frmSetCom_EXIT()
        End Using
        Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.RS232
        AppGlobals.TCPPort = 0
        AppGlobals.LoadSettings()
        Assert.Equal(Asap3Shared.transport.TCPIP, Asap3Shared.ASAP3CommunicationMode)
        Assert.Equal(23456, AppGlobals.TCPPort)
        ' A port outside 1024-49151 falls back to 22222.
        Using dialog As New Asap3.FrmSetCom()
            dialog.Show()
            Assert.Equal("23456", dialog.TCPPORTASAP.Text)
            dialog.serialcomtypeAsap.Checked = True
            dialog.TCPPORTASAP.Text = "80"
            dialog.Gestione_frmSetCom_EXIT()
        End Using
        AppGlobals.LoadSettings()
        Assert.Equal(Asap3Shared.transport.RS232, Asap3Shared.ASAP3CommunicationMode)
        Assert.Equal(22222, AppGlobals.TCPPort)
    End Sub

    Private Shared Function Word(ByVal w As Integer) As Byte()
        Return {CByte((w >> 8) And 255), CByte(w And 255)}
    End Function

    Private Shared Function Text(ByVal s As String) As Byte()
        Return Word(s.Length).Concat(Encoding.UTF8.GetBytes(If(s.Length Mod 2 = 1, s & " ", s))).ToArray()
    End Function

    Private Shared Function FloatAt(ByVal b() As Byte, ByVal i As Integer) As Single
        Return BitConverter.ToSingle(b.Skip(i).Take(4).Reverse().ToArray(), 0)
    End Function

    Private Shared Function Exchange(ByVal client As Socket, ByVal command As Integer, ParamArray fields()() As Byte) As Byte()
        Dim body() As Byte = Word(command).Concat(fields.SelectMany(Function(f) f)).ToArray()
        client.Send(Word(body.Length + 4).Concat(body).Concat(Word(0)).ToArray())
        Dim reply(65535) As Byte
        Dim n As Integer = client.Receive(reply)
        Assert.Equal(command, reply(2) * 256 + reply(3))
        Return reply.Take(n).ToArray()
    End Function

    ''' <summary>
    ''' Behind the key: a client on the server's TCP port reads a channel of the device from the ECU,
    ''' writes it and reads it back; the live grids show what was read and written.
    ''' </summary>
    <Fact>
    Public Sub TcpClientGetsTheDeviceValuesFromTheServer()
        Dim ecu As SyneBex = DeviceSession.AppContext.CommChannels(0).ECTCommObj
        ' The device's channel RPM: entry 3 of the ECU's static table (at 0x4000) gives its address
        ' 0x3600 and size 2; value = raw * 0.5 - 10.
        Dim ds As New DataSet
        ds.Tables.Add("Channels").Columns.AddRange({New DataColumn("ASAPName"), New DataColumn("TabAdr"), New DataColumn("Unit"), New DataColumn("Format"), New DataColumn("Type", GetType(Integer)),
                                                    New DataColumn("signed", GetType(Boolean)), New DataColumn("ELFVarType", GetType(Integer)), New DataColumn("Channel_ScalingID")})
        ds.Tables("Channels").Rows.Add("RPM", "3", "rpm", "0.0", 0, False, 0, "S1")
        ds.Tables("Channels").Rows.Add("", "4", "", "", 0, False, 0, "S1")
        ds.Tables.Add("CalibrationScalings").Columns.AddRange({New DataColumn("ID"), New DataColumn("G1", GetType(Double)), New DataColumn("O1", GetType(Double)), New DataColumn("G2", GetType(Double)), New DataColumn("O2", GetType(Double))})
        ds.Tables("CalibrationScalings").Rows.Add("S1", 0.5, -10, 0, 1)
        ecu.WriteCAN_numero_versioni(Dev, 0UL, &H4000UL, 4, False)
        ecu.WriteCAN_numero_versioni(Dev, &H4012UL, &H3600UL, 4, ecu.DevIDVAR(Dev).LSBMSB)
        ecu.WriteCAN_numero_versioni(Dev, &H4016UL, &H82UL, 1, ecu.DevIDVAR(Dev).LSBMSB)
        ecu.WriteCAN_numero_versioni(Dev, &H3600UL, 300, 2, ecu.DevIDVAR(Dev).LSBMSB)
        Asap3ChannelSync.AsapDataSync.Device = New Asap3Device("", Dev, ecu)
        DeviceSession.AppContext.blockLayout = True
        Dim count As Integer = 0, resolved As Boolean = True
        Asap3ChannelSync.AsapDataSync.LoadChannels(ds, Dev, count, resolved)
        Assert.True(resolved)
        Assert.Equal(1, count)
        Assert.Equal(&H3600UL, Asap3ChannelSync.AsapDataSync.Device.channelsDictionary("RPM").Address)
        Assert.Equal(2, Asap3ChannelSync.AsapDataSync.Device.channelsDictionary("RPM").Size)
        Try
            Using client As Socket = ConnectedClient()
                Exchange(client, Asap3Shared.INIT_COMMAND)
                Dim identify() As Byte = Exchange(client, Asap3Shared.IDENTIFY_COMAMND, Word(0), Text("AUSY"))
                Assert.StartsWith("ECT ", Encoding.UTF8.GetString(identify, 10, identify(8) * 256 + identify(9)))
                Dim lun As Byte() = Exchange(client, Asap3Shared.SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND, Text("ENGINE.A2L"), Text("ENGINE.HEX"), Word(0)).Skip(6).Take(2).ToArray()
                Exchange(client, Asap3Shared.PARAMETER_FOR_VALUE_ACQUISITION_COMMAND, lun, Word(0), Word(1), Text("RPM"))
                Assert.Equal(140.0F, FloatAt(Exchange(client, Asap3Shared.GET_ONLINE_VALUE_COMMAND), 8))
                ' Writing needs the key's write right: refused, then granted (behind the key).
                Dim refused() As Byte = Exchange(client, Asap3Shared.SET_PARAMETER_COMMAND, lun, Text("RPM"), BitConverter.GetBytes(50.0F).Reverse().ToArray())
                Assert.Equal(10001, refused(6) * 256 + refused(7))
                Authorization.AuthorizationCheck.AccessLevel = True
                Exchange(client, Asap3Shared.SET_PARAMETER_COMMAND, lun, Text("RPM"), BitConverter.GetBytes(50.0F).Reverse().ToArray())
                Assert.Equal(50.0F, FloatAt(Exchange(client, Asap3Shared.GET_PARAMETER_COMMAND, lun, Text("RPM")), 18))
                ' An unknown command is acknowledged with a nonzero status.
                Dim unknown() As Byte = Exchange(client, 77)
                Assert.Equal(22102, unknown(4) * 256 + unknown(5))
                Asap3ChannelSync.AsapDataSync.RefreshAsapGrids()
                Dim read = DeviceSession.AppContext.GridReadChannels.PrimaryGrid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow)().Single()
                Assert.Equal("RPM", CStr(read.Cells("Name").Value))
                Assert.Equal("50.0", CStr(read.Cells("Value").Value))
                Dim written = DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow)().Single()
                Assert.Equal("50.0", CStr(written.Cells("Value").Value))
            End Using
        Finally
            ecu.WriteCAN_numero_versioni(Dev, 0UL, 0UL, 4, False)
            Authorization.AuthorizationCheck.AccessLevel = False
            Asap3ChannelSync.AsapDataSync.StopCommunication()
        End Try
    End Sub

    ''' <summary>
    ''' Behind the key, with the profile's calibration over ASAP3 on (its settings box stays hidden): a client selects
    ''' the device's map, reads its table through the look-up table telegrams from the ECU stand-in (the window's map grid
    ''' shows it), and writes it back with one value changed, which lands in the ECU's memory.
    ''' </summary>
    <Fact>
    Public Sub TcpClientReadsAMapTableAndWritesOneValueBack()
        Dim ecu As SyneBex = DeviceSession.AppContext.CommChannels(0).ECTCommObj
        DeviceSession.AppContext.SharedData.Salva_Settaggi(DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, AppGlobals.CodiceFlussoVB, "ASAP3", "CalibrationEnabled", "1", False, False)
        AppGlobals.LoadSettings()
        Assert.Equal(1, GlobalVariables.CalibrationEnabled)
        ' The calibration editor's test device: its main table at &H1000, a 2 x 3 map M1 of bytes at &H1002 (its 3 and 2
        ' breakpoints, then its values).
        Dim oldDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = _data
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"), Path.Combine("Templates", "template.XML"))
        DalmeTraDevice.WriteCalibrationDevice()
        Environment.CurrentDirectory = oldDir
        ' What StartSession does behind the key: the device list read, the device chosen, its calibrations enabled and loaded.
        Dim ds As New DataSet, readError, backUpChanged As Boolean
        DeviceSession.AppContext.SharedData.LoadDeviceList(Nothing, Nothing, AppGlobals.IDDeviceToAlter, "TEST", False, False, False)
        Assert.True(DeviceSession.AppContext.SharedData.MyReadXML_device_MACRO(Nothing, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, ds, DeviceSession.AppContext.SharedData.GetDevice_PathAndCompleteName(0), readError, 0, False, False, 0, 0, True, backUpChanged, False, False))
        Dim table() As Byte = {0, 0, 10, 20, 30, 1, 2, 11, 12, 13, 21, 22, 23, 0, 0, 0}
        ecu.WriteCAN_numero_versioni(Dev, 0UL, &H4000UL, 4, False)
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(Dev, &H1000UL, table, 0, table.Length)
        ' The table's flag word (static table entry 133, at &HF00, least significant byte first): the map named MAP1 as the
        ' programmer's send writes the name (here with key bytes 0), and the name typed when the server asked for it.
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(Dev, CULng(&H4000 + 133 * 6), New Byte() {0, &HF, 0, 0, 2, 0}, 0, 6)
        Dim flag(31) As Byte
        For i As Integer = 0 To 7
            flag({27, 4, 17, 23, 7, 30, 18, 15}(i)) = AscW("MAP1    "(i))
        Next
        flag(13) = CByte((flag.Sum(Function(b) CInt(b)) And 255) Xor 255)
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(Dev, &HF00UL, flag, 0, flag.Length)
        DeviceSession.AppContext.PasswordChecker.SetCommonPassword("ENGINE", 1, "MAP1    ")
        Dim devices As DataRow = DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(0)
        Asap3ChannelSync.AsapDataSync.SelectDevice(CStr(devices("DeviceName")), CStr(devices("Description")))
        For i As Integer = 1 To Asap3ChannelSync.AsapDataSync.Device.Calibration.Length - 1
            Asap3ChannelSync.AsapDataSync.Device.Calibration(i) = New Asap3Calibration()
            Asap3ChannelSync.AsapDataSync.EnableCalibration(ds, i)
        Next
        Assert.True(Asap3ChannelSync.AsapDataSync.Device.Calibration(1).Enabled)
        DeviceSession.AppContext.blockLayout = True
        Assert.True(Asap3ChannelSync.AsapDataSync.EnsureDeviceLoaded(Nothing))
        Authorization.AuthorizationCheck.AccessLevel = True
        Try
            Using client As Socket = ConnectedClient()
                Exchange(client, Asap3Shared.INIT_COMMAND)
                Exchange(client, Asap3Shared.IDENTIFY_COMAMND, Word(0), Text("AUSY"))
                Dim lun As Byte() = Exchange(client, Asap3Shared.SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND, Text("ENGINE.A2L"), Text("ENGINE.HEX"), Word(0)).Skip(6).Take(2).ToArray()
                Dim selected() As Byte = Exchange(client, Asap3Shared.SELECT_LOOK_UP_TABLE, lun, Text("M1"))
                Dim map() As Byte = selected.Skip(6).Take(2).ToArray()
                Dim got() As Byte = Exchange(client, Asap3Shared.GET_LOOK_UP_TABLE, map)
                Dim n As Integer = got(6) * 256 + got(7)
                Dim values() As Single = Enumerable.Range(0, n).Select(Function(i) FloatAt(got, 8 + 4 * i)).ToArray()
                ' The Y breakpoints, the X breakpoints, minimum, maximum, increment, then the values row by row.
                Assert.Equal(New Single() {1, 2, 10, 20, 30, 0, 255, 1, 11, 12, 13, 21, 22, 23}, values)
                ' The window's map grid, the map's row opened with its +: the table read, a breakpoint or value a cell.
                Asap3ChannelSync.AsapDataSync.RefreshAsapGrids()
                Dim grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl = DeviceSession.AppContext.GridReadCalibrations
                grid.PrimaryGrid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow)().Single().Expanded = True
                grid.Refresh()
                Dim shown() As String = grid.GridView.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value))).Trim()).ToArray()
                Assert.EndsWith("10 20 30", shown(1))
                Assert.Equal(New String() {"1 11 12 13", "2 21 22 23"}, shown.Skip(2).Take(2))
                values(12) = 42
                Dim put() As Byte = Exchange(client, Asap3Shared.PUT_LOOK_UP_TABLE, map, Word(n), values.SelectMany(Function(v) BitConverter.GetBytes(v).Reverse()).ToArray())
                Assert.Equal(0, put(4) * 256 + put(5))
                Dim read() As Byte = Nothing
                ecu.SCO_ReadCAN_ArrayBytes_Versioni(True, Dev, &H1002UL, read, 11)
                Assert.Equal(New Byte() {10, 20, 30, 1, 2, 11, 12, 13, 21, 42, 23}, read.Skip(1).ToArray())
            End Using
        Finally
            ecu.WriteCAN_numero_versioni(Dev, 0UL, 0UL, 4, False)
            Authorization.AuthorizationCheck.AccessLevel = False
            Asap3ChannelSync.AsapDataSync.StopCommunication()
        End Try
    End Sub

    ''' <summary>
    ''' A row whose limits come from a formula: a placeholder that names no calibration value leaves the row as it is.
    ''' </summary>
    <Fact>
    Public Sub RowLimitsFormulaNamingNoValueLeavesTheRow()
        Dim obj As New OggettoDescrittoreClass()
        obj.riga(1).indice_correlato = -1
        obj.riga(1).dtbFormula = "{GAIN}*#B"
        Dim oldDevice As Asap3Device = Asap3ChannelSync.AsapDataSync.Device
        Asap3ChannelSync.AsapDataSync.Device = New Asap3Device("", "", Nothing)
        Asap3ChannelSync.AsapDataSync.Device.Calibration(0) = New Asap3Calibration With {.OGGETTI_ARRAY = {obj}}
        Try
            Dim run = Threading.Tasks.Task.Run(Function() Asap3ChannelSync.AsapDataSync.UpdateRowLimits(0, 0, 1, New Dictionary(Of String, CalibrationValueStructureAndContent)))
            Assert.True(run.Wait(5000))
            Assert.False(run.Result)
        Finally
            Asap3ChannelSync.AsapDataSync.Device = oldDevice
        End Try
    End Sub

    ''' <summary>
    ''' A limit object of two one-byte words (type 13): the first word is the high part, the second the low part.
    ''' </summary>
    <Fact>
    Public Sub OneByteWordPairGivesHighAndLowPart()
        Dim oldDevice As Asap3Device = Asap3ChannelSync.AsapDataSync.Device
        Asap3ChannelSync.AsapDataSync.Device = New Asap3Device("", "", Nothing)
        Asap3ChannelSync.AsapDataSync.Device.Calibration(0) = New Asap3Calibration With {.OGGETTI_ARRAY = {New OggettoDescrittoreClass With {.tipo = 13, .BytesSingolaVar = 1}}}
        Try
            Assert.True(Asap3ChannelSync.AsapDataSync.ConvertRawValue(0, 0, Dev, 0UL, False, New Byte() {2, 5}))
            Assert.Equal(2 * 256 + 5.0, Asap3ChannelSync.AsapDataSync.Device.Calibration(0).limitiCalcolati(13))
        Finally
            Asap3ChannelSync.AsapDataSync.Device = oldDevice
        End Try
    End Sub

    ''' <summary>
    ''' What the server's Start does behind the key (the grids laid out, the session made, listening on a free TCP
    ''' port), and a client connected to it.
    ''' </summary>
    Private Shared Function ConnectedClient() As Socket
        DeviceSession.AppContext.GridHostPanel = New Panel With {.Width = 800, .Height = 600}
        Asap3ChannelSync.AsapDataSync.BuildLayout()
        Asap3ChannelSync.AsapDataSync.CreateSessionData()
        ' The key's periodic re-check would end the session at once; it is put off for the test.
        Asap3ChannelSync.AsapDataSync.CheckIntervalTicks = 600000
        Asap3ChannelSync.AsapDataSync.LastCheckTick = My.Computer.Clock.TickCount
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        AppGlobals.TCPPort = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.TCPIP
        Asap3ChannelSync.AsapDataSync.StartListening()
        Dim client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) With {.ReceiveTimeout = 5000}
        For i As Integer = 1 To 50
            Try
                client.Connect(IPAddress.Loopback, AppGlobals.TCPPort)
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Assert.True(client.Connected)
        Return client
    End Function
End Class
