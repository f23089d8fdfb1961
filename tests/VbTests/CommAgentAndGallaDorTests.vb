Imports System.IO
Imports CalneZa
Imports GallaNor
Imports Xunit

''' <summary>
''' The comm agent (019) as a tool reaches it: GallaNor.ECT32AgentLibrary starts Bin/ECTCommAgent.exe
''' (registry Path = the repository) and every call runs in the agent against the ECU stand-in.
''' </summary>
Public Class CommAgentTests

    <Fact>
    Public Sub ToolStartsTheAgentReadsAChannelThroughItAndTheAgentEndsWithoutToolWindows()
        Dim oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..")))
        ' The ECU: static table at 0x3000 (word at 0), entry 0 = a 2-byte channel at 0x3100 holding 0x1234.
        Dim ecu As New TalvaLor.SyneBex("127.0.0.1", False)
        Assert.True(ecu.SCO_InitComunicazione("tests"))
        Dim device As String = TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, 0UL, New Byte() {0, 0, &H30, 0}, 0, 4)
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, &H3000UL, New Byte() {0, 0, &H31, 0, 2, 0}, 0, 6)
        ecu.SCO_WriteCAN_ArrayBytes_Versioni(device, &H3100UL, New Byte() {&H12, &H34}, 0, 2)
        ecu.SCO_ChiudiServerComunicazione()

        Dim startStop As RemotableCOMMStartStopClass = Nothing
        Dim agent As RemotableCOMMInterface = Nothing
        Try
            Assert.True(ECT32AgentLibrary.Inizializzazione32AgentRemoting(startStop, agent))
        Finally
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        End Try
        Assert.True(agent.ConnectToCommunicationServer(False))
        Assert.True(agent.InitializeDevice("/ECT/DEVICE/TESTECU.XML", 500, 500, "CAN", 500, 500, "CAN", 0, 0, 0, "", False, False, False, &H600, &H600, &H601, &H601, 244, 244, False, False, False, 0, "", "", 0, "", 0UL))
        Dim isok As Boolean, address As Long
        Assert.True(agent.GetStaticTableStartAddress("TESTECU", isok, address))
        Assert.True(isok)
        Assert.Equal(&H3000L, address)
        Dim hexaddress As String = "", value As String = "", overall As Integer, singleSize As Integer, rx() As Byte = Nothing
        Assert.True(agent.ReadChannelData("TESTECU", False, 0, False, False, 512, "", 1, 0, 1, 0, hexaddress, singleSize, overall, value, rx))
        Assert.Equal("0x00003100", hexaddress)
        Assert.Equal(2, overall)
        Assert.Equal("0x1234", value)
        Assert.Equal({"125", "250", "500", "1000"}, agent.GetCANBitRateList())
        Assert.True(agent.DisconnectFromCommunicationServer())

        ' No tool window is open: the watchdog's first check (after 30 s) ends the agent.
        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Do While stopwatch.ElapsedMilliseconds < 45000
            Try
                agent.GetCANBitRateList()
            Catch ex As Exception
                Exit Do
            End Try
            Threading.Thread.Sleep(500)
        Loop
        Assert.InRange(stopwatch.ElapsedMilliseconds, 0, 44000)
    End Sub

End Class
