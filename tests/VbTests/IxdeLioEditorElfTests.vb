Imports System.IO
Imports System.Reflection
Imports Xunit

' The device editor's ELF tools (014, IxdeLio2.exe), loaded from Bin (IxdeLio.exe holds classes of the same names).
Public Class IxdeLioEditorElfTests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", ".."))

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    <Fact>
    Public Sub TheElfVariableListFillsFromTheLoadedElf()
        Dim dir As String = Path.Combine(data.DataDir, "elf-list")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "ecu.c"), "unsigned int counter = 7;" & vbLf & "void _start(void) { for (;;) counter++; }" & vbLf)
        Dim gcc As Process = Process.Start(New ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o ecu.elf ecu.c") With {.WorkingDirectory = dir, .UseShellExecute = False})
        gcc.WaitForExit()
        Assert.Equal(0, gcc.ExitCode)
        Dim nm As Process = Process.Start(New ProcessStartInfo("nm", "ecu.elf") With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        Dim counter As String = nm.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)).First(Function(f) f(2) = "counter")(0)

        Dim editor As Assembly = Assembly.LoadFrom(Path.Combine(Root, "Bin", "IxdeLio2.exe"))
        Dim elf As Object = Activator.CreateInstance(editor.GetType("IxdeLio.ElfClass"))
        Dim idValue As String = "", idAddress As Long
        Dim ranges As Object = Activator.CreateInstance(GetType(List(Of)).MakeGenericType(GetType(TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange)))
        Assert.True(elf.LoadElfForValidation(True, Path.Combine(dir, "ecu.elf"), New List(Of String), False, ranges, True, "", 0, idValue, idAddress))
        editor.GetType("IxdeLio.DeviceModule").GetField("ElfClassObject").SetValue(Nothing, elf)

        ' The list as the ELF symbols' form opens it (FrmELFSymbolsCheck.CaricaMulti): its columns, the shown ones, sorted by address.
        Using lista As Object = Activator.CreateInstance(editor.GetType("IxdeLio.FrmListaOggettiELF"))
            Dim table As DataTable = lista.My_Dataset.Tables.Add("Tabella0")
            For Each column As String In {"_isUsed:Boolean", "Index:Int32", "Livello:String", "Static:Boolean", "Module:String", "Function:String", "Name:String", "Address:String", "Size:Int32", "NByteSingleValue:Int32", "ELFVarType:Byte", "First:Boolean", "FullName:String", "StructuredVariables:Boolean"}
                table.Columns.Add(column.Split(":"c)(0), Type.GetType("System." & column.Split(":"c)(1)))
            Next
            lista.My_ColumnNameToSort = "Address"
            lista.My_Rowfilter = ""
            lista.My_ElfColumnsToShow = New String(,) {{"Name", "Name"}, {"Address", "Address"}, {"Size", "Size"}}
            lista.CaricaValoriElfici()
            Dim found As DataRow() = table.Select("Name = 'counter'")
            Assert.Single(found)
            Assert.Equal(Convert.ToUInt32(counter, 16), Convert.ToUInt32(CStr(found(0)("Address")), 16))
            Assert.Equal(4, found(0)("Size"))
        End Using
    End Sub
End Class
