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
            ' A package of an erased flash image (9 MB of FF) is written and read back too.
            Dim erased As String = Path.Combine(dir, "C.CPT")
            File.WriteAllBytes(erased, Enumerable.Repeat(CByte(255), 9000000).ToArray())
            Packaging.PackageFile.WritePackage(devices, {erased}, package)
            Assert.True(Packaging.PackageFile.ReadPackage(Nothing, package, names, paths, ""))
            Assert.Equal(File.ReadAllBytes(erased), File.ReadAllBytes(paths(0)))
        Finally
            Directory.Delete(dir, True)
            For Each d As String In devices
                If Directory.Exists(Path.Combine(Path.GetTempPath(), d)) Then Directory.Delete(Path.Combine(Path.GetTempPath(), d), True)
            Next
        End Try
    End Sub

    ' A device made by the device manager (/CREATE: the template's main calibration area, TAB, 256 bytes at
    ' 0x1000), with its main descriptor and flash areas for firmware (sent through the kernel, and a CRP package's) added,
    ' as the device editor adds them; the device list made again.
    Friend Sub CreateDevice()
        If Directory.Exists(Path.Combine(start.DataDir, "DEVICE", "ENGINE.DEV")) Then Exit Sub
        ' The device manager runs from the data folder's Bin (a link, taken away again: the main menu's tests find no tool there).
        Process.Start("ln", "-s """ & BinDir & """ """ & Path.Combine(start.DataDir, "Bin") & """").WaitForExit()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, "IxdeLio.exe") & """ /CREATE ENGINE 5") With {.WorkingDirectory = start.DataDir, .UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            p.WaitForExit()
        End Using
        Process.Start("rm", """" & Path.Combine(start.DataDir, "Bin") & """").WaitForExit()
        Dim device As New DataSet()
        device.ReadXml(Path.Combine(start.DataDir, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlReadMode.ReadSchema)
        device.Tables("CalibrationTypes").Rows.Add("MAIN", 1, "0x1000")
        ' A learn row for the learn functions page: its fuel, boost and knock resets and throttle position at static table
        ' entries 50 to 53 (the areas below copy it: three learn rows, three tables).
        Dim learn As DataRow = device.Tables("MemoryMap").Rows(0)
        learn("LearnEnable") = True : learn("XA_ResetFuelLearnAddress") = "*50" : learn("XA_ResetBoostLearnAddress") = "*51"
        learn("XA_ResetKnockLearnAddress") = "*52" : learn("XA_ThrottlePositionLearnAddress") = "*53"
        ' The firmware (.BIN) sent through the kernel (route 1): its start 0x8000 and its size sent, at most 4096 bytes.
        Dim kernel As DataRow = device.Tables("MemoryMap").NewRow()
        kernel.ItemArray = device.Tables("MemoryMap").Rows(0).ItemArray
        kernel("ID") = "BIN" : kernel("ToDeviceVia") = 1 : kernel("CalibrationType") = 0 : kernel("Counter") = 3 : kernel("LearnEnable") = False
        kernel("XA_FlashStartAddress") = "0x8000" : kernel("MaxSize") = 4096 : kernel("SendStartAddressAndSize") = 1
        device.Tables("MemoryMap").Rows.Add(kernel)
        Dim flash As DataRow = device.Tables("MemoryMap").NewRow()
        flash.ItemArray = device.Tables("MemoryMap").Rows(0).ItemArray
        flash("ID") = "FW" : flash("ToDeviceVia") = 2 : flash("CalibrationType") = 0 : flash("Counter") = 2 : flash("FlashCodeStart") = &H8000 : flash("FlashCodeSize") = 4096
        device.Tables("MemoryMap").Rows.Add(flash)
        Dim setup As DataRow = device.Tables("MemoryMap").NewRow()
        setup.ItemArray = device.Tables("MemoryMap").Rows(0).ItemArray
        ' The setup area: 256 bytes at 0x9000, its descriptor, and the ECU's reset variable at static table entry 54.
        setup("ID") = "ECF" : setup("CalibrationType") = 3 : setup("XA_AMMStartAddress") = "0x9000" : setup("XA_AMMStartAddress_PermanentWrite") = "0x9000" : setup("XA_ResetECUAddress") = "*54"
        device.Tables("MemoryMap").Rows.Add(setup)
        device.Tables("CalibrationTypes").Rows.Add("SETUP", 3, "0x9000")
        ' An output test for the diagnosis page: injectors (ID 1), output 3, command 12; its variables at static table entries 40 to 44.
        Dim test As DataTable = device.Tables.Add("TabDiagOUT")
        For Each column As String In {"ID", "Output", "Command", "CommandOffset", "CommandST", "DiagONTimeBits", "DiagONTimeBitsST", "DiagOFFTimeBits", "DiagOFFTimeBitsST", "DiagTimes", "DiagTimesST", "DiagStatusST", "DiagONTimeRes", "DiagOFFTimeRes", "DiagONTimeMult", "DiagOFFTimeMult"}
            test.Columns.Add(column)
        Next
        test.Rows.Add(1, 3, 12, 0, 40, 10, 41, 5, 42, 3, 43, 44, "ms", "ms", 1, 1)
        ' The diagnosis reset's version table: three 48-byte items at 0xA000.
        device.Tables.Add("TabDiagReset").Columns.AddRange({New DataColumn("XA_Address"), New DataColumn("ItemCount")})
        device.Tables("TabDiagReset").Rows.Add("0xA000", 3)
        device.WriteXml(Path.Combine(start.DataDir, "DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        File.Delete(Path.Combine(start.DataDir, "DEVICE", "Device.DLIX"))
        File.Delete(Path.Combine(start.DataDir, "DEVICE", "Devices.xml"))
    End Sub

    ' The programmer started in this process as its start makes it (its window, the device list, the line to the
    ' ECU stand-in), once; then the page of the menu key opened and the folder typed in its address box and Enter.
    Private Shared programmerStarted As Boolean
    Friend Shared Function OpenPage(Of T As Control)(ByVal key As String, ByVal folder As String) As T
        If Not programmerStarted Then
            programmerStarted = True
            PriteVia.StartupModule.ServerNodes = TalvaLor.EvneZa.GetIps(False)
            PriteVia.StartupModule.RemoteDeviceManagementStarter = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
            PriteVia.StartupModule.RemoteDeviceManagementStarter.InitRemoting(PriteVia.StartupModule.RemoteDeviceManager)
            PriteVia.StartupModule.SharedData = New DorroLio.EvmeLor
            ApplicationContext.ConfigLocations.Protocollo = New List(Of String) From {"CAN", "K-LINE", "ETHERNET"}
            PriteVia.StartupModule.RunStartup()
            ApplicationContext.ConfigLocations.ProgramManager = New TalvaLor.Programming(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, PriteVia.StartupModule.ServerNodes.Item(0).ECTCommObj, PriteVia.StartupModule.SharedData, PriteVia.StartupModule.RemoteDeviceManager)
            PriteVia.StartupModule.ApplyEnabledState()
        End If
        App.MenuNavigation.MenuNavigator.HandleMenuCommand(key)
        Application.DoEvents()
        Dim page As T = CType(AppForms.AppContext.MainFormContainer.frmMDI.MainPanel.Controls(0), T)
        If folder Is Nothing Then Return page
        Dim address As ComboBox = CType(page.GetType().GetField("_indirizzo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(page), ComboBox)
        address.Text = folder
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(address, {New KeyEventArgs(Keys.Enter)})
        Application.DoEvents()
        Return page
    End Function

    ' The ECU stand-in's memory (its image file in the temp folder): count bytes read at address, or bytes written there.
    Friend Shared Function EcuMemory(ByVal address As Long, ByVal count As Integer, Optional ByVal bytes() As Byte = Nothing) As Byte()
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            image.Seek(address, SeekOrigin.Begin)
            If bytes IsNot Nothing Then image.Write(bytes, 0, bytes.Length) : Return bytes
            Dim read(count - 1) As Byte
            image.Read(read, 0, count)
            Return read
        End Using
    End Function

    ' The ECU's static table at &H4000 (its start at address 0 of the stand-in's image): each entry a 2-byte variable at &H2000 + 2 * entry.
    Friend Shared Sub EcuStaticTable(ByVal entries As IEnumerable(Of Integer))
        EcuMemory(0, 4, {0, 0, &H40, 0})
        For Each entry As Integer In entries
            EcuMemory(&H4000 + entry * 6, 6, {0, 0, &H20, CByte(entry * 2), 2, 0})
        Next
    End Sub

    ' Runs a page's command, answering the windows it opens as the user does: the map's name (input boxes) with name,
    ' the save window with the file saved, any question (the profile's, such as a header's update) with No; the messages
    ' closed, each as its title and text (shown run while each is on screen).
    Friend Shared Function Answered(ByVal command As Action, ByVal name As String, ByVal saved As String, Optional ByVal shown As Action = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        Dim parts As New List(Of Control) From {f}
                                        For i As Integer = 0 To Integer.MaxValue
                                            If i >= parts.Count Then Exit For
                                            parts.AddRange(parts(i).Controls.Cast(Of Control)())
                                        Next
                                        Dim save As Button = parts.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Save")
                                        If f.GetType().Name = "frmCustomInputBox" Then
                                            Dim box As Object = f
                                            box.Testo.Text = name
                                            box._comandi_0.PerformClick()
                                        ElseIf save IsNot Nothing Then
                                            parts.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = saved
                                            save.PerformClick()
                                        ElseIf f.Modal Then
                                            Dim text As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                            If text IsNot Nothing Then messages.Add(f.Text & ": " & CStr(text.GetValue(f)).Trim())
                                            If shown IsNot Nothing Then shown()
                                            f.Close()
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Try
            command()
        Finally
            answer.Dispose()
        End Try
        Return messages
    End Function

    ''' <summary>
    ''' Behind the key (the rights set here): a main map of the test's own, chosen in a folder under the data folder on
    ''' the send page, is sent to a device made by /CREATE, into the ECU stand-in's memory, under a name; the receive
    ''' page, given that name, reads it back into a .TAB that holds it.
    ''' </summary>
    <Fact>
    Public Sub PagesSendAMainMapAndReceiveItBackBehindTheKey()
        CreateDevice()
        ' The ECU's static table at &H4000 (its start at address 0), as the programmer reads it first; its entry 133, the
        ' calibration's flag word that the programmer looks up when the device names none, before the table (&HF00).
        EcuMemory(0, 4, {0, 0, &H40, 0})
        EcuMemory(&H4000 + 133 * 6, 6, {0, 0, &HF, 0, 2, 0})
        Dim map() As Byte = Guid.NewGuid().ToByteArray().Concat(Enumerable.Range(0, 240).Select(Function(i) CByte(255 - i))).ToArray()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "MAPS"))
        ' The map as a text .TAB (its values, 16 a line), the file the page lists for a main map.
        File.WriteAllText(Path.Combine(start.DataDir, "MAPS", "MAP.TAB"), String.Concat(Enumerable.Range(0, 16).Select(Function(l) String.Join(" ", map.Skip(l * 16).Take(16)) & vbCrLf)))

        Dim send As ZenteVex.frmTrasTable = OpenPage(Of ZenteVex.frmTrasTable)("transmitmainmapmenu", "MAPS")
        Assert.Equal("MAP.TAB", CStr(send.MainCalibrationList.Rows(0).Cells(1).Value))
        ' The firmware group's caption, as the page puts it (lang/ZenteVex.SDBX, frmTrasTable TEXT2).
        Assert.Equal("Firmware", send.GroupBoxFirmware.Text)
        Assert.False(send.SendMainCalibration.Enabled)
        DongleStartup.CommandFlags.CanSendCalibration = True
        DongleStartup.CommandFlags.TableCmdAllowed = True
        send.MainCalibrationList.ClearSelection()
        send.MainCalibrationList.Rows(0).Selected = True
        Assert.True(send.SendMainCalibration.Enabled)
        Answered(Sub() send.SendMainCalibration.PerformClick(), "MAP1", "")
        Assert.Equal(map, EcuMemory(&H1000, 256))

        Dim receive As ZenteVex.frmReceive = OpenPage(Of ZenteVex.frmReceive)("receivemainmapmenu", "MAPS")
        DongleStartup.CommandFlags.EnableReceiveMainCalib = True
        Dim saved As String = Path.Combine(start.DataDir, "MAPS", "BACK.TAB")
        Answered(Sub() receive.ReceiveCommand.PerformClick(), "MAP1", saved)
        Assert.Equal(map, File.ReadAllBytes(saved))
    End Sub

    ''' <summary>
    ''' Behind the key, with setup maps on: the setup send page shows its Send button, which sends a setup map into the
    ''' device's setup area and resets the ECU through its reset variable (the stand-in gives back the request, so the
    ''' reset ends in its message that it failed), written back to 0 after; the page is enabled again, and the receive
    ''' page reads the map back.
    ''' </summary>
    <Fact>
    Public Sub SetupPageSendsASetupMapAndResetsTheEcuBehindTheKey()
        CreateDevice()
        EcuStaticTable({54})
        Dim map() As Byte = Guid.NewGuid().ToByteArray().Concat(Enumerable.Range(0, 240).Select(Function(i) CByte(i))).ToArray()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "SETUPMAPS"))
        File.WriteAllText(Path.Combine(start.DataDir, "SETUPMAPS", "S1.ECF"), String.Concat(Enumerable.Range(0, 16).Select(Function(l) String.Join(" ", map.Skip(l * 16).Take(16)) & vbCrLf)))
        ' The programmer started on another page, then setup maps switched on, as its settings page does.
        OpenPage(Of Control)("programmenu", Nothing)
        PriteVia.StartupModule.SetupMapEnabled = 1
        Try
            Dim send As ZenteVex.frmTrasTable = OpenPage(Of ZenteVex.frmTrasTable)("transmitsetupmapmenu", "SETUPMAPS")
            DongleStartup.CommandFlags.CanSendCalibration = True
            DongleStartup.CommandFlags.TableBinAllowed = True
            send.SetupCalibrationList.ClearSelection()
            send.SetupCalibrationList.Rows(0).Selected = True
            Assert.True(send.SendSetupCalibration.Visible AndAlso send.SendSetupCalibration.Enabled)
            Dim reset As New List(Of Integer)
            Assert.Equal({": Reset della centralina non riuscito."}, Answered(Sub() send.SendSetupCalibration.PerformClick(), "", "", Sub() reset.Add(EcuMemory(&H2000 + 108, 2).Max())))
            Assert.Equal(map, EcuMemory(&H9000, 256))
            Assert.Equal({16, 0}, {reset.Single(), CInt(EcuMemory(&H2000 + 108, 2).Max())})
            Assert.True(send.Enabled)

            Dim receive As ZenteVex.frmReceive = OpenPage(Of ZenteVex.frmReceive)("receivesetupmapmenu", "SETUPMAPS")
            DongleStartup.CommandFlags.EnableReceiveSetupCalib = True
            Dim saved As String = Path.Combine(start.DataDir, "SETUPMAPS", "BACK.ECF")
            Answered(Sub() receive.ReceiveCommand.PerformClick(), "", saved)
            Assert.Equal(map, File.ReadAllBytes(saved))
        Finally
            PriteVia.StartupModule.SetupMapEnabled = 0
            DongleStartup.CommandFlags.CheckDongle(True) ' the rights back as the key gives them (none), as the next test finds them
        End Try
    End Sub

    ''' <summary>
    ''' The receive page's button while the ECU gives no static table (0 at the stand-in's address 0): the message says so,
    ''' under its title.
    ''' </summary>
    <Fact>
    Public Sub ReceiveWithoutStaticTableSaysWhatFailed()
        CreateDevice()
        EcuMemory(0, 4, {0, 0, 0, 0})
        Directory.CreateDirectory(Path.Combine(start.DataDir, "MAPS"))
        Dim receive As ZenteVex.frmReceive = OpenPage(Of ZenteVex.frmReceive)("receivemainmapmenu", "MAPS")
        Assert.Equal({"Errore di comunicazione: La centralina non fornisce la tabella statica."}, Answered(Sub() receive.ReceiveCommand.PerformClick(), "", ""))
    End Sub

    ''' <summary>
    ''' With setup maps on (the profile's SetupMap Enabled) the programming page lists a folder's setup map and, none chosen
    ''' before, selects its first as it opens.
    ''' </summary>
    <Fact>
    Public Sub ProgrammingPageSelectsTheFirstSetupMapWhenNoneWasChosen()
        CreateDevice()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "SETUPS"))
        File.WriteAllText(Path.Combine(start.DataDir, "SETUPS", "S1.ECF"), "1 2 3")
        ' The folder chosen on the page, then setup maps switched on and the page opened again on that folder.
        OpenPage(Of Control)("programmenu", "SETUPS")
        PriteVia.StartupModule.SetupMapEnabled = 1
        Try
            Dim send As ZenteVex.frmTrasTable = OpenPage(Of ZenteVex.frmTrasTable)("programmenu", "SETUPS")
            Assert.Equal("S1.ECF", CStr(send.SetupCalibrationList.Tag))
            Assert.True(send.SetupCalibrationList.Rows(0).Selected)
        Finally
            PriteVia.StartupModule.SetupMapEnabled = 0
        End Try
    End Sub

    ''' <summary>
    ''' The settings page (Impostazioni) names its options (lang/ZenteVex.SDBX, section frmSetCom), and its learn option,
    ''' ticked, brings the Autoapprendimento menu, which goes again once it is cleared; its options are kept.
    ''' </summary>
    <Fact>
    Public Sub SettingsPageNamesItsOptionsAndLearnBringsItsMenu()
        CreateDevice()
        Dim settings As ZenteVex.frmSetCom = OpenPage(Of ZenteVex.frmSetCom)("settingsmenu", Nothing)
        Assert.Equal("Abilita autoapprendimento", settings._LEARNENABLE_0.Text)
        Dim learnMenu As ToolStripItem = AppForms.AppContext.MainFormContainer.frmMDI.learnmenu2
        settings._LEARNENABLE_0.Checked = True
        Try
            Assert.True(learnMenu.Available)
        Finally
            settings._LEARNENABLE_0.Checked = False
        End Try
        Assert.False(learnMenu.Available)
        ' The show-active-device option is kept in the profile, and a page loaded again shows it.
        settings.showActiveDeviceCheck.Checked = True
        Try
            Using again As New ZenteVex.frmSetCom
                again.Gestione_frmSetCom_LOAD_FRMSETCOM()
                Assert.True(again.showActiveDeviceCheck.Checked)
            End Using
        Finally
            settings.showActiveDeviceCheck.Checked = False
        End Try
    End Sub

    ''' <summary>
    ''' The output diagnosis page (Diagnosi > Attivazione uscite) runs the chosen output's test on the ECU: its repeats,
    ''' off and on times and its command go to the variables its static table entries give, and the status read back
    ''' (0) is reported as passed.
    ''' </summary>
    <Fact>
    Public Sub OutputDiagnosisSendsTheTestAndReportsItsStatus()
        CreateDevice()
        EcuStaticTable(Enumerable.Range(40, 5))
        For entry As Integer = 40 To 44
            EcuMemory(&H2000 + entry * 2, 2, {0, 0})
        Next
        ' Switched on in the settings page, as the Diagnosi menu's entry needs.
        OpenPage(Of ZenteVex.frmSetCom)("settingsmenu", Nothing)._DiagnosiOutput_0.Checked = True
        Try
            Dim page As ZenteVex.frmDiagSelection = OpenPage(Of ZenteVex.frmDiagSelection)("outputdiagnosemenu", Nothing)
            page.DActionsGrid.CurrentCell = page.DActionsGrid.Rows(1).Cells(0)
            Assert.Empty(Answered(Sub() page.GoCommand.PerformClick(), "", ""))
            Assert.Equal({12, 10, 5, 3}, {40, 41, 42, 43}.Select(Function(entry) CInt(EcuMemory(&H2000 + entry * 2, 2).Max())))
            Assert.Equal({"Esito positivo", "Fine del test"}, page.ReportGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.HeaderCell.Value)))
        Finally
            OpenPage(Of ZenteVex.frmSetCom)("settingsmenu", Nothing)._DiagnosiOutput_0.Checked = False
        End Try
    End Sub

    ''' <summary>
    ''' The learn functions page (Autoapprendimento > Funzioni di apprendimento) lists the resets and the position that
    ''' the device's learn rows give addresses for and enables its buttons; behind the key, the fuel reset of the first
    ''' table writes its request (3) to its variable in the ECU stand-in, and the throttle minimum writes 1; the stand-in
    ''' gives back the request, not the ECU's answer, so each ends in its message that the ECU did not confirm it.
    ''' </summary>
    <Fact>
    Public Sub LearnPageListsItsResetsAndPositionAndSendsThem()
        CreateDevice()
        EcuStaticTable(Enumerable.Range(50, 4))
        OpenPage(Of ZenteVex.frmSetCom)("settingsmenu", Nothing)._LEARNENABLE_0.Checked = True
        Try
            Dim page As ZenteVex.frmLearn = OpenPage(Of ZenteVex.frmLearn)("learnfunctionsmenu", Nothing)
            Assert.Equal({"Apprendimento carburante", "Apprendimento sovralimentazione", "Apprendimento detonazione"}, page.TipoDiReset.Items.Cast(Of String)())
            Assert.Equal({"Posizione farfalla"}, page.TipoDiRegolazione.Items.Cast(Of String)())
            Assert.True(page.CMD1.Enabled AndAlso page.MinCommand.Enabled AndAlso page.MaxCommand.Enabled)
            ' Without the key the button sends nothing (it connects and takes the device first); behind it, what it runs.
            Assert.Empty(Answered(Sub() page.CMD1.PerformClick(), "", ""))
            Dim written As New List(Of Integer)
            Assert.Equal({": Azzeramento dell'apprendimento non confermato dalla centralina."}, Answered(Sub() page.reset_Learn("XA_ResetFuelLearnAddress"), "", "", Sub() written.Add(EcuMemory(&H2000 + 100, 2).Max())))
            Assert.Equal({": Minimo non appreso: la centralina non l'ha confermato."}, Answered(Sub() page.ok_apprendimento_minimo("XA_ThrottlePositionLearnAddress"), "", "", Sub() written.Add(EcuMemory(&H2000 + 106, 2).Max())))
            Assert.Equal({3, 1}, written)
        Finally
            OpenPage(Of ZenteVex.frmSetCom)("settingsmenu", Nothing)._LEARNENABLE_0.Checked = False
            ' The static table's start, read here, read again by the next test.
            PriteVia.StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR("ENGINE").StaticTableStartAddress.Initialize()
        End Try
    End Sub

    ''' <summary>
    ''' The diagnosis reset page (Reset diagnostica), answered Yes, clears the device's three version items; the last two
    ''' never read back cleared (the ECU keeps writing them), so after their retries the closing message names items 1 and 2.
    ''' </summary>
    <Fact>
    Public Sub DiagnosisResetNamesTheItemThatStaysUncleared()
        CreateDevice()
        EcuStaticTable({})
        ' The programmer started, then the page turned on, as the profile's ResetDiag Enabled does.
        OpenPage(Of Control)("programmenu", Nothing)
        PriteVia.StartupModule.ResetDiagEnabled = 1
        Dim page As ZenteVex.frmResetDiagnostica = OpenPage(Of ZenteVex.frmResetDiagnostica)("resetdiagnosticdatamenu", Nothing)
        Dim messages As New List(Of String)
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    EcuMemory(&HA000 + 48, 1, {&HFF})
                                    EcuMemory(&HA000 + 2 * 48, 1, {&HFF})
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        Dim text As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                        If text IsNot Nothing Then messages.Add(CStr(text.GetValue(f)).Trim()) : f.DialogResult = DialogResult.Yes
                                    Next
                                End Sub
        answer.Start()
        Try
            page.CMD1.PerformClick()
        Finally
            answer.Dispose()
            PriteVia.StartupModule.ResetDiagEnabled = 0
        End Try
        Assert.Equal(2, messages.Count)
        Assert.EndsWith(" 1, 2", messages(1))
    End Sub

    ''' <summary>
    ''' The CRP page's folder history (the profile's DirectoryH) holds a folder chosen twice once.
    ''' </summary>
    <Fact>
    Public Sub CrpHistoryHoldsAFolderChosenTwiceOnce()
        CreateDevice()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "CRP"))
        ' The programmer started on another page, then its CRP pages turned on, as its settings page does.
        OpenPage(Of ZenteVex.frmReceive)("receivemainmapmenu", "CRP")
        PriteVia.StartupModule.HdpCrpEnabled = 1
        OpenPage(Of ZenteVex.frmCRPManager)("HDRCRPmenu", "CRP")
        OpenPage(Of ZenteVex.frmCRPManager)("HDRCRPmenu", "CRP")
        Dim history As String = PriteVia.StartupModule.SharedData.Carica_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "HDRCRP_page", "DirectoryH", False)
        Assert.Single(history.Split("|"c), Function(folder) folder.EndsWith("\CRP", StringComparison.OrdinalIgnoreCase))
    End Sub

    ''' <summary>
    ''' The CRP page's list holds one kind of file: a .CPT added after a .HDR is refused with the message that says why.
    ''' </summary>
    <Fact>
    Public Sub CrpListRefusesAFileOfTheOtherKind()
        CreateDevice()
        Directory.CreateDirectory(Path.Combine(start.DataDir, "CRPMIX"))
        File.WriteAllText(Path.Combine(start.DataDir, "CRPMIX", "A.HDR"), "first")
        File.WriteAllText(Path.Combine(start.DataDir, "CRPMIX", "B.CPT"), "second")
        OpenPage(Of ZenteVex.frmReceive)("receivemainmapmenu", "CRPMIX")
        PriteVia.StartupModule.HdpCrpEnabled = 1
        Dim page As ZenteVex.frmCRPManager = OpenPage(Of ZenteVex.frmCRPManager)("HDRCRPmenu", "CRPMIX")
        Dim messages As New List(Of String)
        For Each name As String In {"A.HDR", "B.CPT"}
            page.ListaBin.CurrentCell = page.ListaBin.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = name).Cells(1)
            messages.AddRange(Answered(Sub() page.AddToList.PerformClick(), "", ""))
        Next
        Assert.Equal(1, page.ListaCrp.Rows.Count)
        Assert.Single(messages, Function(m) m.EndsWith("Il pacchetto contiene già file dell'altro tipo: file HDR e CPT non si possono unire."))
    End Sub

End Class
