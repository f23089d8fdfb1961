Imports System.Net
Imports System.Net.Sockets
Imports App.KnobControl
Imports MelriZaCommon
Imports Xunit

' 027 MelriZa, the display program: its runtime jobs (the knob box, the logs).
Public Class MelriZaRuntimeTests

    ''' <summary>A knob frame: UInt32 header 1, the command word, the knob words, then the two's-complement checksum byte.</summary>
    Private Shared Function KnobFrame(ByVal header As UInteger, ByVal command As UInteger, ByVal words() As UInteger, Optional ByVal spoilChecksum As Boolean = False) As Byte()
        Dim frame As New List(Of Byte)(BitConverter.GetBytes(header))
        frame.AddRange(BitConverter.GetBytes(command))
        For Each word In words
            frame.AddRange(BitConverter.GetBytes(word))
        Next
        Dim sum As Integer = frame.Sum(Function(b) CInt(b))
        Dim checksum As Integer = ((sum And 255) Xor 255) + 1 And 255
        If spoilChecksum Then checksum = (checksum + 1) And 255
        frame.Add(CByte(checksum))
        Return frame.ToArray()
    End Function

    ''' <summary>Sends one frame as the knob box does over TCP (its user ID first) and lets the controller parse it.</summary>
    Private Shared Function SendToKnobController(ByVal frame As Byte()) As Boolean
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim previousStates() As MelriZa.DisplayFormStateClass = MelriZaCommonModule.FormStates
        ' A main window left by another test polls on its timer, and each poll marks the knob data stale.
        Dim polling As Boolean = AppContext.AppContext.PollingEnabled
        AppContext.AppContext.PollingEnabled = False
        MelriZaCommonModule.FormStates = {New MelriZa.DisplayFormStateClass()}
        KnobController._wordValues = New UInteger(6) {}
        KnobController.IsEnabled = True
        KnobController.ConnectionMode = 1
        KnobController.TcpPort = port
        KnobController.IsDataValid = False
        KnobController.ResetReplyReceived()
        ' The host raises its events on the thread that made it; this thread only polls, as the
        ' main window's timer does, so the events are raised where they arrive.
        Dim context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Assert.True(KnobController.OpenPort())
        Threading.SynchronizationContext.SetSynchronizationContext(context)
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Dim stream As NetworkStream = client.GetStream()
                For Each part As Byte() In {Text.Encoding.ASCII.GetBytes("EVK@box"), frame}
                    stream.Write(BitConverter.GetBytes(part.Length), 0, 4)
                    stream.Write(part, 0, part.Length)
                Next
                Dim deadline As Date = Now.AddSeconds(5)
                Do
                    KnobController.ParseBinaryFrame()
                    If KnobController.IsDataValid OrElse KnobController._wordValues(0) <> 0 Then Exit Do
                    Threading.Thread.Sleep(20)
                Loop While Now < deadline
            End Using
        Finally
            KnobController.ClosePort()
            MelriZaCommonModule.FormStates = previousStates
            AppContext.AppContext.PollingEnabled = polling
        End Try
        Return KnobController.IsDataValid
    End Function

    <Fact>
    Public Sub KnobFrameOverTcpIsDecodedIntoItsWords()
        Assert.True(SendToKnobController(KnobFrame(1, 7, {1234, 0, 65535, 42, 7})))
        Assert.Equal(New UInteger() {7, 1234, 0, 65535, 42, 7, 0}, KnobController._wordValues)
    End Sub

    <Fact>
    Public Sub KnobFrameWithAWrongChecksumIsNotTaken()
        Assert.False(SendToKnobController(KnobFrame(1, 7, {1234, 0, 65535, 42, 7}, spoilChecksum:=True)))
        Assert.Equal(1234UI, KnobController._wordValues(1))
    End Sub

    ''' <summary>A pot's value stored into its knob (over TCP, and on a serial box of single values): the raw word is the value over scale / (256 ^ bytes - 1), and reads back as the value.</summary>
    <Fact>
    Public Sub KnobValueStoredIsItsRawWordAndReadsBack()
        Dim saved As Object() = {KnobController.IsEnabled, KnobController.ConnectionMode, KnobController.DeviceType, KnobController._wordValues, KnobController._channelValues}
        Try
            KnobController.IsEnabled = True
            KnobController._wordValues = New UInteger(6) {}
            KnobController._channelValues = New UInteger(6) {}
            For Each mode As Integer In {1, 0}
                KnobController.ConnectionMode = mode
                KnobController.DeviceType = 2
                KnobController.StoreKnobRaw(1, 65535, 0, 0, 1234, 2)
                Assert.Equal(1234UI, If(mode = 1, KnobController._wordValues, KnobController._channelValues)(1))
                Assert.Equal(1234L, KnobController.ConvertKnobToRaw(1, 65535, 0, 0, 2))
            Next
        Finally
            KnobController.IsEnabled = CBool(saved(0)) : KnobController.ConnectionMode = CInt(saved(1)) : KnobController.DeviceType = CInt(saved(2))
            KnobController._wordValues = CType(saved(3), UInteger()) : KnobController._channelValues = CType(saved(4), UInteger())
        End Try
    End Sub

    ''' <summary>A log session of the general log with one channel (engine speed, 2 bytes, rpm = raw / 4) and three rows half a second apart.</summary>
    Private Shared Function RecordedSession(ByVal start As Date) As MelriZa.LoggerSessionClass
        Dim session As New MelriZa.LoggerSessionClass(MelriZa.LogModeEnum.GENERAL, True, False, True, start)
        session.AddPart(0, 0, Nothing)
        Dim part As MelriZa.LoggerPartClass = session.SessionParts(0)
        part.Channels.Rows.Add("EngineSpeed", "EngineSpeed", "ENGINE", "", "rpm", "0.0", 1, 0, 0, 4, 1, 0, 0, 16383, 2, 2, 2, False, True, False, False, True, 2, 0, 3)
        For i As Integer = 0 To 2
            Dim row As New MelriZa.acquisizione With {.Tempo_Date = start.AddMilliseconds(500 * i)}
            row.init(part.conteggioCanaliLoggati)
            row.valoriL(0) = CULng(3200 + 400 * i)
            session.SettaDateSessioneEparte(row)
            part.WriteBinaryDataToCurrentPart(row)
        Next
        Return session
    End Function

    Private Shared Function OpenLog(ByVal file As String) As ElneTix.PartClass
        ' The log reader fills its list of open sessions, which its program makes at start.
        ElneTix.SessionAndPartStaticClass.Sessioni_Apertura_Main = New List(Of ElneTix.SessionClass)
        Dim sessions As List(Of ElneTix.SessionClass) = Nothing
        Assert.True(ElneTix.SessionAndPartStaticClass.LoadSessionsAndParts(Nothing, Nothing, False, 0, file, sessions, 0, ""))
        Return Assert.Single(Assert.Single(sessions).parti)
    End Function

    Private Shared Function ChannelValues(ByVal channel As ElneTix.MemoryBasedChannel) As Double()
        Dim values(-1) As Double
        Assert.True(channel.GetValues(values))
        Return values
    End Function

    <Fact>
    Public Sub LogIsWrittenToEblAndMdfAndReadBack()
        Dim start As New Date(2026, 12, 16, 9, 15, 0)
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "melriza-log-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Try
            Dim session As MelriZa.LoggerSessionClass = RecordedSession(start)
            Dim ebl As String = IO.Path.Combine(folder, "RUN.EBL")
            Dim mdf As String = IO.Path.Combine(folder, "RUN.MDF")
            Assert.True(session.ScriviFileBinarioComplessivo(ebl))
            Assert.True(session.ScriviFileMDFComplessivo(mdf))
            ' The MDF 3.30 identification block: file and format id, program id, version number 330.
            Dim header As Byte() = IO.File.ReadAllBytes(mdf).Take(64).ToArray()
            Assert.Equal("MDF     3.30    DAQLOG  ", Text.Encoding.ASCII.GetString(header, 0, 24))
            Assert.Equal(330US, BitConverter.ToUInt16(header, 28))

            For Each file As String In {ebl, mdf}
                Dim part As ElneTix.PartClass = OpenLog(file)
                Dim speed As Integer = Enumerable.Range(0, part.Channels.Rows.Count).Single(Function(c) CStr(part.Channels.Rows(c)("Name")) = "EngineSpeed")
                Assert.Equal(New Double() {800, 900, 1000}, ChannelValues(part.CoordinatePuntiCanale(speed)))
                Assert.Equal(New Double() {0, 0.5, 1}, ChannelValues(part.CanaleTempi(speed)))
            Next
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
