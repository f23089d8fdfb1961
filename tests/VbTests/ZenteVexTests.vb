Imports System.IO
Imports System.Xml
Imports Xunit

' The programmer (017, ZenteVex.exe): its CRP/HDP packages through its own package module, and its
' batch mode (/FILE) run as the main menu runs it, a ZenteVex.exe process in the main menu's data
' folder (the MainMenuStart fixture: registry Path ".", that folder current, the device database
' server listening). The production dongle is absent, as on every machine here.
<Collection("MainMenu")>
Public Class ZenteVexTests

    Private ReadOnly start As MainMenuStart

    Public Sub New(ByVal start As MainMenuStart)
        Me.start = start
        EcuServerRegistry.Write()
    End Sub

    Private Shared ReadOnly Property BinDir As String
        Get
            Return Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "Bin"))
        End Get
    End Property

    ' A device that the production file can be made for: its line, its programmer header and the
    ' flash area its BIN files go to (ToDeviceVia 2); and a setup map in its memory.
    Private Sub WriteDevice()
        Dim ds As New DataSet("ZVX")
        ds.Tables.Add("CAN_Id").Columns.AddRange({New DataColumn("ToEcu_App_CAN_Id"), New DataColumn("App_CAN_Id"), New DataColumn("ToEcu_Kernel_CAN_Id"), New DataColumn("Kernel_CAN_Id")})
        ds.Tables("CAN_Id").Rows.Add("0x600", "0x580", "0x7E0", "0x7E8")
        ds.Tables.Add("Version").Columns.AddRange({New DataColumn("Major", GetType(Integer)), New DataColumn("Minor", GetType(Integer)),
                                                    New DataColumn("Build", GetType(Integer)), New DataColumn("Revision", GetType(Integer))})
        ds.Tables("Version").Rows.Add(4, 12, 0, 0)
        ds.Tables.Add("CommunicationLineSettings").Columns.AddRange({New DataColumn("Line"), New DataColumn("BitRate", GetType(Integer))})
        ds.Tables("CommunicationLineSettings").Rows.Add("CAN", 500)
        ds.Tables.Add("Microchip").Columns.Add("MC_LSBMSB", GetType(Boolean))
        ds.Tables("Microchip").Rows.Add(True)
        ds.Tables.Add("PrgProgrammerHeader").Columns.AddRange({New DataColumn("PhysicalLayer"), New DataColumn("KernelID"), New DataColumn("FrameDelay"), New DataColumn("EcuInfo")})
        ds.Tables("PrgProgrammerHeader").Rows.Add("1", "2", "5", "ZVX ECU")
        ds.Tables.Add("MemoryMap").Columns.AddRange({New DataColumn("ID"), New DataColumn("ToDeviceVia", GetType(Integer)), New DataColumn("CalibrationType", GetType(Integer)),
                                                      New DataColumn("Counter", GetType(Integer)), New DataColumn("FlashCodeStart", GetType(Integer)), New DataColumn("FlashCodeSize", GetType(Integer)),
                                                      New DataColumn("LearnEnable", GetType(Boolean)), New DataColumn("XA_EnableAddress")})
        ds.Tables("MemoryMap").Columns.AddRange({New DataColumn("XA_AMMStartAddress"), New DataColumn("XA_AMMStopAddress"), New DataColumn("XAV_SizeValue"), New DataColumn("Editable", GetType(Boolean))})
        ds.Tables("MemoryMap").Rows.Add("BIN", 2, 0, 1, &H8000, 4096, False, "", "", "", "", False)
        ' Its setup map (ECF): 256 bytes at 0x9000 of the ECU's memory, written directly.
        ds.Tables("MemoryMap").Rows.Add("ECF", 0, 3, 2, 0, 0, False, "", "0x9000", "", "e(256)", False)
        Directory.CreateDirectory(Path.Combine(start.DataDir, "DEVICE", "ZVX.DEV"))
        ds.WriteXml(Path.Combine(start.DataDir, "DEVICE", "ZVX.DEV", "ZVX.XML"), XmlWriteMode.WriteSchema)
    End Sub

    ' A job file of assignments (type, parameters), in the data folder: the programmer upper-cases
    ' the name it is given, and the files the job names, so they are upper-case and relative.
    Private Sub WriteJob(ByVal name As String, ParamArray assignments()() As String)
        Dim job As New DataSet("Job")
        job.Tables.Add("Assignments").Columns.AddRange({New DataColumn("Type"), New DataColumn("Parameters")})
        For Each a As String() In assignments
            job.Tables("Assignments").Rows.Add(a(0), a(1))
        Next
        job.WriteXml(Path.Combine(start.DataDir, name))
    End Sub

    ' Runs ZenteVex.exe /FILE<job> in the data folder; its exit code, and the Result.txt and
    ' Data.txt it left in the temp folder.
    Private Function RunBatch(ByVal job As String, ByRef result As String, ByRef data As String) As Integer
        Dim resultFile As String = Path.Combine(Path.GetTempPath(), "Result.txt")
        Dim dataFile As String = Path.Combine(Path.GetTempPath(), "Data.txt")
        File.Delete(resultFile)
        File.Delete(dataFile)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "ZenteVex.exe") & """ /FILE" & job) With {
            .WorkingDirectory = start.DataDir, .UseShellExecute = False}
        Using p As Process = Process.Start(info)
            If Not p.WaitForExit(180000) Then
                p.Kill()
                Throw New TimeoutException("ZenteVex.exe did not end")
            End If
            result = If(File.Exists(resultFile), File.ReadAllText(resultFile), "")
            data = If(File.Exists(dataFile), File.ReadAllText(dataFile), "")
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' A production file asked by a batch job: the device's flash area with the data file, written
    ''' through bingen.dll; success is published in Result.txt and the exit code.
    ''' </summary>
    <Fact>
    Public Sub BatchWritesTheProductionFileAndPublishesSuccess()
        WriteDevice()
        File.WriteAllBytes(Path.Combine(start.DataDir, "FW.BIN"), Enumerable.Range(0, 1000).Select(Function(i) CByte(i And 255)).ToArray())
        WriteJob("JOB1.XML", {"setFile", "FW.BIN"}, {"setTargetDeviceName", "DEVICE/ZVX.DEV/ZVX.XML"}, {"setOutpuFileName", "OUT.HDR"})
        Dim result As String = "", data As String = ""
        Assert.Equal(0, RunBatch("JOB1.XML", result, data))
        Assert.StartsWith("Success", result)
        Dim hdr() As Byte = File.ReadAllBytes(Path.Combine(start.DataDir, "OUT.HDR"))
        Dim text As String = System.Text.Encoding.ASCII.GetString(hdr)
        Assert.StartsWith("HDR1", text)
        Assert.Contains("FlashCodeSize=4096", text)
        ' One production file, for serial 0 (none asked).
        Assert.Contains("SerialNumberStart=0", text)
        Assert.Equal(CByte(999 And 255), hdr(hdr.Length - 4096 + 999))
        Assert.Equal(CByte(&HFF), hdr(hdr.Length - 1))
    End Sub

    ''' <summary>
    ''' A setup map sent to the ECU by a batch job is in the ECU's memory, byte for byte.
    ''' </summary>
    <Fact>
    Public Sub BatchSendsAMapThatReadsBackFromTheEcu()
        WriteDevice()
        Dim map() As Byte = Guid.NewGuid().ToByteArray().Concat(Enumerable.Range(0, 240).Select(Function(i) CByte(i))).ToArray()
        File.WriteAllBytes(Path.Combine(start.DataDir, "CAL.BIN"), map)
        WriteJob("JOB5.XML", {"setTargetDeviceName", "DEVICE/ZVX.DEV/ZVX.XML"}, {"setCalibrationFile", "CAL.BIN,1"}, {"setCalibrationType", "3"})
        ' The ECU answers with its static table (at 0x1000), as the programmer checks first.
        Dim client As New TalvaLor.SyneBex("127.0.0.1", False)
        Assert.True(client.SCO_InitComunicazione("tests"))
        client.SCO_WriteCAN_ArrayBytes_Versioni(TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, 0UL, {0, 0, &H10, 0}, 0, 4)
        Dim result As String = "", data As String = ""
        Assert.Equal(0, RunBatch("JOB5.XML", result, data))
        Assert.StartsWith("Success", result)

        Dim read() As Byte = Nothing
        Assert.Equal(CShort(256), client.SCO_ReadCAN_ArrayBytes_Versioni(True, TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela, &H9000UL, read, 256))
        client.SCO_ChiudiServerComunicazione()
        Assert.Equal(map, read.Skip(1).ToArray())
    End Sub

    ''' <summary>
    ''' Each assignment is checked as it is read: a missing file ends the job with its code, which
    ''' is the exit code (its low byte, as Linux keeps it) and, with its text, the content of
    ''' Result.txt and Data.txt.
    ''' </summary>
    <Fact>
    Public Sub BatchAssignmentThatFailsGivesItsCode()
        WriteJob("JOB2.XML", {"setTargetDeviceName", "DEVICE/ZVX.DEV/ZVX.XML"}, {"setFile", "MISSING.BIN"})
        Dim result As String = "", data As String = ""
        Assert.Equal(10011 And 255, RunBatch("JOB2.XML", result, data))
        Assert.StartsWith("ErrorOccured", result)
        Assert.StartsWith("Error: 10011 Bin file does not exist.", data)
        ' A job without file names, and a file that is no job at all.
        WriteJob("JOB3.XML", {"setTargetDeviceName", "DEVICE/ZVX.DEV/ZVX.XML"}, {"setCalibrationType", "2"})
        Assert.Equal(10010 And 255, RunBatch("JOB3.XML", result, data))
        Assert.StartsWith("Error: 10010 Missing file names.", data)
        File.WriteAllText(Path.Combine(start.DataDir, "JOB4.XML"), "<Job><Other/></Job>")
        Assert.Equal(10002 And 255, RunBatch("JOB4.XML", result, data))
    End Sub

    ''' <summary>
    ''' Without the production dongle or the interface's permission key (bingen.dll answers for
    ''' both), the pages may neither send nor receive maps and firmware.
    ''' </summary>
    <Fact>
    Public Sub CommandsAreRefusedWithoutTheDongle()
        PriteVia.StartupModule.IsDongleLibraryValid = CalneZa.FileModule.FunctionExists_in_DLL("bingen.dll", "dongleIsConnected") And CalneZa.FileModule.FunctionExists_in_DLL("bingen.dll", "dongleContainKeys")
        Assert.True(PriteVia.StartupModule.IsDongleLibraryValid)
        DongleStartup.CommandFlags.CheckDongle(True)
        Assert.Equal(CShort(0), DongleStartup.CommandFlags.DongleStatus)
        Assert.False(DongleStartup.CommandFlags.DongleValid)
        Assert.False(DongleStartup.CommandFlags.CanSendCalibration Or DongleStartup.CommandFlags.CanSendFirmware Or DongleStartup.CommandFlags.TableCmdAllowed Or DongleStartup.CommandFlags.EnableReceiveMainCalib)
    End Sub

    ''' <summary>
    ''' The CRP manager's package: each file comes back, in the folder named after its device and
    ''' in the package's form (.CPT in a .CRP).
    ''' </summary>
    <Fact>
    Public Sub CrpPackageIsWrittenAndReadBack()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "zvx-crp-" & Guid.NewGuid().ToString("N"))
        Dim devices() As String = {"ZVX1-" & Guid.NewGuid().ToString("N"), "ZVX2-" & Guid.NewGuid().ToString("N")}
        Directory.CreateDirectory(dir)
        Try
            Dim first As String = Path.Combine(dir, "A.HDR"), second As String = Path.Combine(dir, "B.CPT")
            File.WriteAllBytes(first, Enumerable.Range(0, 300).Select(Function(i) CByte(i And 255)).ToArray())
            File.WriteAllText(second, "second file")
            Dim package As String = Path.Combine(dir, "PACK.CRP")
            Packaging.PackageFile.WritePackage(devices, {first, second}, package)

            Dim names() As String = Nothing, paths() As String = Nothing
            Assert.True(Packaging.PackageFile.ReadPackage(Nothing, package, names, paths, ""))
            Assert.Equal(devices, names)
            Assert.EndsWith("A_HDR.CPT", paths(0))
            Assert.Equal(File.ReadAllBytes(first), File.ReadAllBytes(paths(0)))
            Assert.EndsWith("B.CPT", paths(1))
            Assert.Equal("second file", File.ReadAllText(paths(1)))
        Finally
            Directory.Delete(dir, True)
            For Each d As String In devices
                If Directory.Exists(Path.Combine(Path.GetTempPath(), d)) Then Directory.Delete(Path.Combine(Path.GetTempPath(), d), True)
            Next
        End Try
    End Sub

End Class
