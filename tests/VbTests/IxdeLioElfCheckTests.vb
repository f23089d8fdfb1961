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

    <Fact>
    Public Sub AChannelWhoseAddressDiffersFromTheElfsFailsValidation()
        ' The ELF, built by gcc, in the devices' ELF folder under the name the device gives it.
        Dim dir As String = Path.Combine(data.DataDir, "DEVICE", "ELF")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "ecu.c"), "unsigned int counter = 7;" & vbLf & "void _start(void) { for (;;) counter++; }" & vbLf)
        Dim gcc As Process = Process.Start(New ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o GEAR.ELF ecu.c") With {.WorkingDirectory = dir, .UseShellExecute = False})
        gcc.WaitForExit()
        Assert.Equal(0, gcc.ExitCode)
        Dim nm As Process = Process.Start(New ProcessStartInfo("nm", "GEAR.ELF") With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim counter As UInteger = nm.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)).Where(Function(f) f(2) = "counter").Select(Function(f) Convert.ToUInt32(f(0), 16)).Single()

        Assert.Equal(0, data.Run("/CREATE GEARCTL 9"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("GEARCTL"), XmlReadMode.ReadSchema)
        device.Tables("ELFData").Rows(0)("ELFName") = "GEAR"
        device.Tables("Channels").Rows.Add(device.Tables("Channels").NewRow())
        device.Tables("Channels").Rows(0)("FactoryName") = "counter"
        device.Tables("Channels").Rows(0)("Address") = "0x" & Hex(counter + 4UI)
        device.WriteXml(data.DeviceFile("GEARCTL"), XmlWriteMode.WriteSchema)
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
End Class
