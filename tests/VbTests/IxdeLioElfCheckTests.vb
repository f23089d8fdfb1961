Imports System.IO
Imports CalneZa
Imports DorroLio
Imports Xunit

' The device list's validation of an ELF device (014, IxdeLio.exe): its variables' addresses checked against its ELF.
Public Class IxdeLioElfCheckTests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    ''' <summary>
    ''' Device name made by /CREATE, its ELF (built by gcc into the devices' ELF folder as elfName.ELF) named in its ELFData,
    ''' and its channel counter at 4 past counter's ELF address; returns that ELF address.
    ''' </summary>
    Private Function ElfDevice(ByVal name As String, ByVal elfName As String, ByVal canId As Integer) As UInteger
        Dim dir As String = Path.Combine(data.DataDir, "DEVICE", "ELF")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "ecu.c"), "unsigned int counter = 7;" & vbLf & "void _start(void) { for (;;) counter++; }" & vbLf)
        Dim gcc As Process = Process.Start(New ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o " & elfName & ".ELF ecu.c") With {.WorkingDirectory = dir, .UseShellExecute = False})
        gcc.WaitForExit()
        Assert.Equal(0, gcc.ExitCode)
        Dim nm As Process = Process.Start(New ProcessStartInfo("nm", elfName & ".ELF") With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim counter As UInteger = nm.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)).Where(Function(f) f(2) = "counter").Select(Function(f) Convert.ToUInt32(f(0), 16)).Single()

        Assert.Equal(0, data.Run("/CREATE " & name & " " & canId))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile(name), XmlReadMode.ReadSchema)
        device.Tables("ELFData").Rows(0)("ELFName") = elfName
        device.Tables("ELFData").Rows(0)("AutomaticValidation") = True
        device.Tables("Channels").Rows.Add(device.Tables("Channels").NewRow())
        device.Tables("Channels").Rows(0)("FactoryName") = "counter"
        device.Tables("Channels").Rows(0)("Address") = "0x" & Hex(counter + 4UI)
        device.WriteXml(data.DeviceFile(name), XmlWriteMode.WriteSchema)
        Return counter
    End Function

    <Fact>
    Public Sub AChannelWhoseAddressDiffersFromTheElfsFailsValidation()
        Dim counter As UInteger = ElfDevice("GEARCTL", "GEAR", 9)
        Dim vars As New IxdeLioSharedVariablesClass With {.SlaveMode = True, .ECTDevicesXMLClassObj = New EvmeLor,
            .MyRemotableDatabaseManagementInterfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()}
        vars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(vars.MyRemotableDatabaseManagementInterfaceObj, Nothing, vars.MyAlterParameter, "test", False, False, False)
        Using gear As New ECTDevice(vars, False, vars.ECTDevicesXMLClassObj.GetDevice_MainIndex("GEARCTL"))
            Assert.True(gear.Loaded)
            Dim readElfOk As Boolean
            Assert.False(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, gear, New IxdeLio.ElfClass, False, False, readElfOk))
            Assert.True(readElfOk)
            gear.DeviceDataSet.Tables("Channels").Rows(0)("Address") = "0x" & Hex(counter)
            Assert.True(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, gear, New IxdeLio.ElfClass, False, False, readElfOk))
        End Using
    End Sub

    <Fact>
    Public Sub ValidateWithAnElfCopiesItIntoTheElfFolderAndKeepsTheDevice()
        ' A plain device whose channels stand at the scalars' addresses of a 64-bit ELF built by gcc.
        File.WriteAllText(Path.Combine(data.DataDir, "fw.c"), "int counter=3; unsigned short speed=100; int table[4]={1,2}; int main(void){return counter+speed+table[1];}")
        Process.Start(New ProcessStartInfo("gcc", "-g -gdwarf-4 -no-pie -o fw.elf fw.c") With {.WorkingDirectory = data.DataDir, .UseShellExecute = False}).WaitForExit()
        Dim nm As Process = Process.Start(New ProcessStartInfo("nm", "fw.elf") With {.WorkingDirectory = data.DataDir, .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim symbols As String()() = nm.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)).ToArray()
        Assert.Equal(0, data.Run("/CREATE FUEL 4"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("FUEL"), XmlReadMode.ReadSchema)
        For Each name As String In {"counter", "speed"}
            device.Tables("Channels").Rows.Add(device.Tables("Channels").NewRow())
            device.Tables("Channels").Rows(device.Tables("Channels").Rows.Count - 1)("FactoryName") = name
            device.Tables("Channels").Rows(device.Tables("Channels").Rows.Count - 1)("Address") = "0x" & Hex(Convert.ToUInt32(symbols.Single(Function(f) f.Length = 3 AndAlso f(2) = name)(0), 16))
        Next
        device.WriteXml(data.DeviceFile("FUEL"), XmlWriteMode.WriteSchema)

        ' The ELF goes into the devices' ELF folder, the source device FUEL.FW.XML names it and passes, FUEL.XML stays.
        Assert.Equal(0, data.Run("/VALIDATE DEVICE/FUEL.DEV/FUEL.XML fw.elf"))
        Assert.True(File.Exists(Path.Combine(data.DataDir, "DEVICE", "ELF", "FW.ELF")))
        Assert.True(File.Exists(data.DeviceFile("FUEL")))
        Dim source As New DataSet
        source.ReadXml(Path.Combine(data.DataDir, "DEVICE", "FUEL.DEV", "FUEL.FW.XML"), XmlReadMode.ReadSchema)
        Assert.Equal("FW", source.Tables("ELFData").Rows(0)("ELFName"))
        Assert.True(CBool(source.Tables("ValidationResult").Rows(0)("OverallValidationResult")))

        ' Validated again with the ELF already in the folder, by its path there: it stays whole (not copied onto itself).
        Assert.Equal(0, data.Run("/VALIDATE DEVICE/FUEL.DEV/FUEL.XML DEVICE/ELF/FW.ELF"))
        Assert.Equal(New FileInfo(Path.Combine(data.DataDir, "fw.elf")).Length, New FileInfo(Path.Combine(data.DataDir, "DEVICE", "ELF", "FW.ELF")).Length)
    End Sub

    <Fact>
    Public Sub TheEditorsElfValidationReadsTheElfAndSetsAChannelToItsElfAddress()
        Dim counter As UInteger = ElfDevice("SPARK", "SPARKFW", 3)
        ' The window's load validates the device against its ELF (message 64 answered).
        Dim editor As New IxdeLioEditorSaveTests(data)
        MainMenuStart.AnswerNextDialog("Yes")
        Dim window As Form = editor.OpenWindow("SPARK")
        ' The ELF read from the data folder's path fills the editor's ELF (the ELF variable list's source) ...
        Dim elf As Object = editor.Member("IxdeLio.DeviceModule", "ElfClassObject")
        Assert.True(CBool(elf.VariableMap.ContainsKey("counter")))
        ' ... and the channel takes counter's ELF address.
        Dim device As DataSet = CType(editor.Member("IxdeLio.DeviceModule", "DeviceDataSet"), DataSet)
        Assert.Equal(counter, Convert.ToUInt32(CStr(device.Tables("Channels").Select("FactoryName = 'counter'").Single()("Address")), 16))
        ' Closed unsaved (Close would ask to save the validated device).
        window.Dispose()
    End Sub
End Class
