' Runs the device editor as its own Mono process in the fixture's data folder and checks its exit
' codes and the device file it exports. It also compiles tiny C programs with gcc and compares the
' addresses the ELF reader reports with those nm lists. Each editor test first creates a device
' through the fixture's Run, so Devices.xml holds a row the editor can be pointed at by its index.
Imports System.IO
Imports System.Text
Imports Xunit

' The device editor (014, IxdeLio2.exe): started as the device list starts it, in a data folder
' made like the README's; and the ELF tools the editor and the list's validation read through.
Public Class IxdeLioEditorTests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", ".."))

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    ''' <summary>
    ''' Returns the editor's exit code; MONO_IOMAP=all lets Mono match the editor's file paths
    ''' regardless of case and backslash separators.
    ''' </summary>
    Private Function RunEditor(ByVal args As String) As Integer
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Root, "Bin", "IxdeLio2.exe") & """ " & args) With {.WorkingDirectory = data.DataDir, .UseShellExecute = False}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            ' A run longer than two minutes is killed, so a hung editor fails the HasExited check
            ' instead of blocking the suite.
            If Not program.WaitForExit(120000) Then program.Kill()
            Assert.True(program.HasExited)
            Return program.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub TheDeviceIsExportedInCodePage1252AndAMissingDeviceGivesItsExitCode()
        Assert.Equal(0, data.Run("/CREATE VALVE 9"))
        Dim list As New DataSet
        list.ReadXml(Path.Combine(data.DataDir, "DEVICE", "Devices.xml"))
        ' The editor takes the device's row position in the Devices table, not its name.
        Dim index As Integer = list.Tables("Devices").Rows.IndexOf(list.Tables("Devices").Select("DeviceName = 'VALVE'")(0))
        Assert.Equal(0, RunEditor("/EXPORT1252 " & index))
        ' Read back with code page 1252 so the declaration is compared as the editor wrote it.
        Assert.StartsWith("<?xml version=""1.0"" encoding=""Windows-1252""", File.ReadAllText(data.DeviceFile("VALVE"), Encoding.GetEncoding(1252)))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("VALVE"), XmlReadMode.ReadSchema)
        Assert.Equal("0x48", device.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
        ' An index past the list's end: IxdeLioExitCode.DeviceNotFound, the list is shown again.
        Assert.Equal(1, RunEditor("/EXPORT1252 " & list.Tables("Devices").Rows.Count))
        ' An index below zero is also outside the list and gives the same exit code as one past
        ' its end.
        Assert.Equal(1, RunEditor("/EDIT -1"))
    End Sub

    <Fact>
    Public Sub AnElfsVariablesAreReadWithTheirAddresses()
        Dim dir As String = Path.Combine(data.DataDir, "elf")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "ecu.c"), "unsigned int counter = 7;" & vbLf & "short table[4] = { 1, 2, 3, 4 };" & vbLf & "void _start(void) { for (;;) counter++; }" & vbLf)
        ' Static, no standard library and its own _start give a small standalone 32-bit ELF with
        ' DWARF 4 debug info for the reader.
        Dim gcc As Process = Process.Start(New ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o ecu.elf ecu.c") With {.WorkingDirectory = dir, .UseShellExecute = False})
        gcc.WaitForExit()
        Assert.Equal(0, gcc.ExitCode)
        Dim nm As Process = Process.Start(New ProcessStartInfo("nm", "ecu.elf") With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Each nm line is "address type name", so field 2 keys the dictionary and field 0 is
        ' parsed as hex.
        Dim symbols As Dictionary(Of String, UInteger) = nm.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)).ToDictionary(Function(f) f(2), Function(f) Convert.ToUInt32(f(0), 16))
        Using elf As New IxdeLio.ElfClass()
            Dim idValue As String = "", idAddress As Long
            Assert.True(elf.LoadElfForValidation(True, Path.Combine(dir, "ecu.elf"), New List(Of String), False, New List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange), True, "", 0, idValue, idAddress))
            Assert.Equal(CLng(symbols("counter")), CLng(elf.ListaVariabiliElfOriginale(elf.VariableMap("counter")).DaDll.Address))
            ' table holds 2-byte shorts, so table[1] lies at table's address + 2.
            Assert.Equal(CLng(symbols("table") + 2), CLng(elf.ListaVariabiliElfOriginale(elf.VariableMap("table[1]")).DaDll.Address))
        End Using
        ' Another ELF read by the same object under the same ID name gives its own ID.
        Using elf As New IxdeLio.ElfClass()
            ' Both files use the same symbol and length, so a matching idValue for each shows the
            ' second load reads its own file's bytes.
            For Each id As String In {"AAAA", "BBBB"}
                File.WriteAllText(Path.Combine(dir, id & ".c"), "char ident[5] = """ & id & """;" & vbLf & "void _start(void) { for (;;); }" & vbLf)
                Process.Start(New ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o " & id & ".elf " & id & ".c") With {.WorkingDirectory = dir, .UseShellExecute = False}).WaitForExit()
                Dim idValue As String = "", idAddress As Long
                Assert.True(elf.LoadElfForValidation(True, Path.Combine(dir, id & ".elf"), New List(Of String), False, New List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange), True, "ident[0]", 4, idValue, idAddress))
                Assert.Equal(id, idValue)
            Next
        End Using
    End Sub
End Class
