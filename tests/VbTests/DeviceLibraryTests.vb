' Exercises the device and ECU libraries against a scratch data folder: most tests build a device
' description, a calibration table or a file inside it, call one library job and check the bytes,
' rows or values that come back. xUnit makes a fresh instance for every test, so the constructor
' and Dispose bracket each one. The constructor creates the folder tree, copies the profile
' template and points the registry value Path at the folder; Dispose restores the earlier value
' and deletes the tree. DeviceFile is the shared builder whose XML several tests load through
' EvmeLor, and the last test covers refusals.
Imports System.IO
Imports System.Xml
Imports CalneZa
Imports DorroLio
Imports TalvaLor
Imports Xunit

' The device and ECU libraries (001 TalvaLor with 003 DorroLio, and 009's server object), as the
' programs join them: one test a job, then the error paths. The data folder is a temporary one
' that the registry value Path points at, as the installer's does.
Public Class DeviceLibraryTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID in "N" form (32 hex digits, no hyphens) gives each test instance its own folder,
    ''' so files left by one test cannot be seen by the next.
    ''' </summary>
    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "ect-dev-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this captures the value from before
    ''' the test, ahead of the Set call below. It is Nothing when no value exists, which Dispose
    ''' turns into an empty string.
    ''' </summary>
    Private ReadOnly _oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path")

    Public Sub New()
        ' CreateDirectory also makes the missing parents, so DEVICE exists here too. Only ABC's
        ' device folder is made, so DeviceFile callers pass "ABC".
        Directory.CreateDirectory(Path.Combine(_data, "DEVICE", "ABC.DEV"))
        ' A user's folder, and the template that a new profile starts from (shipped in the data folder's Templates\).
        Directory.CreateDirectory(Path.Combine(_data, "User", "OP1.USR"))
        Directory.CreateDirectory(Path.Combine(_data, "Templates"))
        ' Climbs three levels from the test output folder to the folder holding
        ' 011_DeviceAssignment. This depends on how deep the build puts its output.
        Dim root As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")
        ' Copy without overwrite is enough because the Templates folder was just created empty.
        File.Copy(Path.Combine(root, "011_DeviceAssignment", "data", "Templates", "Template.XDBX"), Path.Combine(_data, "Templates", "Template.XDBX"))
        ' Path is switched only after the tree and template exist, so any library that reads it
        ' finds them in place.
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", _data)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Puts back the value captured at construction, or an empty string when there was none.
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", If(_oldPath, ""))
        ' The recursive delete also removes every file the test wrote: device XMLs, caches,
        ' exports and images.
        Directory.Delete(_data, True)
    End Sub

    ' A device description: its version, CAN identifiers and line.
    Private Function DeviceFile(name As String) As String
        ' The DataSet name becomes the XML root element of the written device file.
        Dim ds As New DataSet(name)
        ' The CAN identifiers are kept as hexadecimal text, as typed.
        ds.Tables.Add("CAN_Id").Columns.AddRange({New DataColumn("ToEcu_App_CAN_Id"), New DataColumn("App_CAN_Id"), New DataColumn("ToEcu_Kernel_CAN_Id"), New DataColumn("Kernel_CAN_Id")})
        ds.Tables("CAN_Id").Rows.Add("0x600", "0x580", "0x7E0", "0x7E8")
        ' Typed columns, together with WriteSchema below, make Integer and Boolean values come
        ' back with their types when the file is read again.
        ds.Tables.Add("Version").Columns.AddRange({New DataColumn("Major", GetType(Integer)), New DataColumn("Minor", GetType(Integer)),
                                                    New DataColumn("Build", GetType(Integer)), New DataColumn("Revision", GetType(Integer))})
        ds.Tables("Version").Rows.Add(4, 12, 0, 0)
        ds.Tables.Add("CommunicationLineSettings").Columns.AddRange({New DataColumn("Line"), New DataColumn("BitRate", GetType(Integer))})
        ds.Tables("CommunicationLineSettings").Rows.Add("CAN", 500)
        ' Calibration CAL1 keeps its name field at bytes 0-1 and a checksum (kind 1) at bytes 2-3.
        ds.Tables.Add("Microchip").Columns.Add("MC_LSBMSB", GetType(Boolean))
        ' True means low byte first, the order the checksum expectation in
        ' CalibrationImageGetsItsNameFieldAndChecksumFixed relies on.
        ds.Tables("Microchip").Rows.Add(True)
        ds.Tables.Add("CalibrationValues").Columns.AddRange({New DataColumn("CalibrationTypeID"), New DataColumn("Type", GetType(Integer)), New DataColumn("OffsetByte", GetType(Integer)),
                                                              New DataColumn("NByte", GetType(Integer)), New DataColumn("SubType", GetType(Integer))})
        ' Row 0 is the name field (offset 0, two bytes). Row 1 is the checksum field (offset 2,
        ' two bytes, SubType 1); that test later sets its SubType to 9.
        ds.Tables("CalibrationValues").Rows.Add("CAL1", 50, 0, 2, 0)
        ds.Tables("CalibrationValues").Rows.Add("CAL1", 10, 2, 2, 1)
        ' The path is DEVICE\<name>.DEV\<name>.XML, the layout LoadDeviceList scans.
        Dim file As String = Path.Combine(_data, "DEVICE", name & ".DEV", name & ".XML")
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    <Fact>
    Public Sub DeviceListIsLoadedFromTheDeviceFolder()
        ' The device XML must exist before LoadDeviceList scans the DEVICE folder.
        DeviceFile("ABC")
        Using list As New EvmeLor()
            list.LoadDeviceList(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "TEST", False, False, False)
            ' The folder holds exactly the one device written above, so the Devices table has one
            ' row, and index 0 is that device.
            Assert.Equal(1, list.DevicesDataSet.Tables("Devices").Rows.Count)
            Assert.Equal("ABC", list.GetDevice_BaseName(0))
        End Using
        ' The list is kept as the Device.DLIX cache.
        Assert.True(File.Exists(Path.Combine(_data, "DEVICE", "Device.DLIX")))
    End Sub

    <Fact>
    Public Sub DeviceXmlIsReadChangedAndWrittenBack()
        Dim file As String = DeviceFile("ABC")
        Using list As New EvmeLor()
            Dim ds As DataSet = Nothing, locked, encrypted As Boolean
            ' locked and encrypted are ByRef outputs of the read; locked is passed unchanged into
            ' the write.
            Assert.True(list.MyReadXML_general(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, file, locked, encrypted))
            ' 500 becomes 250, so the later read can tell the rewritten file from the original.
            ds.Tables("CommunicationLineSettings").Rows(0)("BitRate") = 250
            list.MyWriteXML_general(Nothing, ds, file, XmlWriteMode.WriteSchema, locked, 1252)
        End Using
        Using xml As New XMLClass()
            Dim back As DataSet = Nothing, locked, pp As Boolean
            ' The check goes through XMLClass's server-less reader, so it sees what is actually on
            ' disk, not an EvmeLor copy.
            Assert.True(xml.MyReadXML_general_NOSERVER(back, file, locked, pp))
            Assert.Equal(250, CInt(back.Tables("CommunicationLineSettings").Rows(0)("BitRate")))
        End Using
    End Sub

    <Fact>
    Public Sub LineSettingsOfAnOlderDeviceAreBroughtUpToDate()
        ' An older device keeps its bit rates in Short columns, and its table may hold no row yet.
        Dim ds As New DataSet("ABC")
        ' The table starts with columns but no row.
        Dim lines As DataTable = ds.Tables.Add("CommunicationLineSettings")
        For Each column As String In {"BitRate", "BitRate_Kernel", "Applied_BitRate", "Applied_BitRate_Kernel"}
            lines.Columns.Add(column, GetType(Short))
        Next
        Dim app, kernel, appliedApp, appliedKernel As Integer, lineApp As String = "", lineKernel As String = "", modified As Boolean
        Using list As New EvmeLor()
            ' The outputs are ByRef. modified reports whether Carica_BitRate had to change the
            ' DataSet, here by adding and filling the missing row.
            list.Carica_BitRate(ds, app, kernel, New List(Of String), lineApp, lineKernel, appliedApp, appliedKernel, modified)
        End Using
        Assert.True(modified)
        ' Row 0 exists only because Carica_BitRate added it; the test expects 1000 in its
        ' Applied_BitRate.
        Assert.Equal(1000, CInt(lines.Rows(0)("Applied_BitRate")))
    End Sub

    <Fact>
    Public Sub MultiDeviceGivesOneRowForEachOfItsIds()
        Dim devices As New DataTable("Devices")
        devices.Columns.AddRange({New DataColumn("DeviceName"), New DataColumn("MultiDevice", GetType(Boolean)), New DataColumn("ChildrenCount", GetType(Integer)),
                                  New DataColumn("ToEcu_App_CAN_Id"), New DataColumn("App_CAN_Id"), New DataColumn("ToEcu_App_CAN_Id_MultiDevice"), New DataColumn("App_CAN_Id_MultiDevice")})
        ' The ids as typed, two spaces between the first two.
        devices.Rows.Add("ABC", True, 0, "0x600", "0x580", "0x608  0x610", "0x588 0x590")
        Using list As New EvmeLor()
            ' Each whitespace-separated id in the MultiDevice columns becomes its own row. The
            ' double space yields no empty entry, so two rows come back, not three.
            Dim expanded As DataTable = list.ExpandWithMultiDevice(devices)
            ' Each row is named DeviceName#id, using the i-th ToEcu id.
            Assert.Equal({"ABC#0x608", "ABC#0x610"}, expanded.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DeviceName"))))
            ' Row 1 takes the second id of App_CAN_Id_MultiDevice, so its App_CAN_Id is 0x590, not
            ' the base 0x580.
            Assert.Equal("0x590", CStr(expanded.Rows(1)("App_CAN_Id")))
        End Using
    End Sub

    <Fact>
    Public Sub ProfileSettingIsSavedAndReadBack()
        Dim found As Boolean
        Using tool As New EvmeLor()
            ' The user's profile starts from the template; a new setting is added (not found).
            tool.Salva_Settaggi(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "OP1", "Display", "Zoom", "150", found)
            Assert.False(found)
        End Using
        ' Another tool reads the user's profile.
        Using other As New EvmeLor()
            ' A second EvmeLor instance is used, so the value must come from the stored OP1
            ' profile rather than from the first instance's memory.
            Assert.Equal("150", other.Carica_Settaggi(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "OP1", "Display", "Zoom", found))
            Assert.True(found)
            ' Only the found flag is checked: an unknown key in a known section is reported as not
            ' found.
            other.Carica_Settaggi(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "OP1", "Display", "Other", found)
            Assert.False(found)
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationBufferIsExportedAsTabHexAndS19()
        ' The 255 byte checks that the top byte value survives the round trip.
        Dim buffer As Byte() = {1, 2, 3, 255}
        Dim msg As String = ""
        Dim tabFile As String = Path.Combine(_data, "MAP.TAB")
        ' The output format follows the file extension: .TAB here, .HEX and .S19 below, with
        ' otherwise identical calls.
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, tabFile, buffer, 4, False, "", "MAP", msg))
        Dim back As Byte() = Nothing
        ' Reading the table back must give exactly the four bytes written.
        Assert.True(ECTCalibrationMethods.ConvertiTabellaInArrayBase0(tabFile, back))
        Assert.Equal(buffer, back)

        Dim hexFile As String = Path.Combine(_data, "MAP.HEX")
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, hexFile, buffer, 4, False, "", "MAP", msg))
        ' This is an Intel HEX data record: count 04, address 1000, type 00, the four bytes, then
        ' a checksum. The checksum is the two's complement of the low byte of the sum:
        ' 04+10+00+00+01+02+03+FF = 119, low byte 19, complement E7.
        Assert.Contains(":04100000010203FFE7", File.ReadAllText(hexFile))
        ' A row that crosses a 64 KB page is split, the page's record between its parts; one byte
        ' above 64 KB gets its page record too.
        Dim pageBytes As Byte() = Enumerable.Range(1, 16).Select(Function(b) CByte(b)).ToArray()
        ' Address 1FFF8 is page 0001, offset FFF8. Bytes 1-8 fill FFF8-FFFF, and bytes 9-16 start
        ' at 20000, page 0002, offset 0000.
        Assert.True(CalibrationModule.SalvaBuffer(&H1FFF8UL, hexFile, pageBytes, 4, False, "", "MAP", msg))
        ' The whole file equals this list, so each save replaces the earlier content rather than
        ' appending. The type-04 records carry the upper 16 address bits (0001, then 0002), and
        ' the file ends with the type-01 end record. In the first data record's checksum,
        ' 08+FF+F8+00+(1+...+8) = 223, whose low byte 23 complements to DD.
        Assert.Equal({":020000040001F9", ":08FFF8000102030405060708DD", ":020000040002F8", ":08000000090A0B0C0D0E0F1094", ":00000001FF"}, File.ReadAllLines(hexFile))
        ' Address 10000 is page 0001, offset 0000, so even a single byte gets its own type-04
        ' record first.
        Assert.True(CalibrationModule.SalvaBuffer(&H10000UL, hexFile, New Byte() {7}, 4, False, "", "MAP", msg))
        Assert.Equal({":020000040001F9", ":0100000007F8", ":00000001FF"}, File.ReadAllLines(hexFile))

        Dim s19File As String = Path.Combine(_data, "MAP.S19")
        ' msg is passed as the assertion message, so a failed save shows the library's reason.
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, s19File, buffer, 2, False, "", "MAP", msg), msg)
        ' An S1 record carries a 16-bit address, which is enough for 1000-1003.
        Assert.StartsWith("S1", File.ReadAllLines(s19File).First(Function(l) l.StartsWith("S1")))
    End Sub

    <Fact>
    Public Sub CalibrationImageGetsItsNameFieldAndChecksumFixed()
        Dim file As String = DeviceFile("ABC")
        Dim calFile As String = Path.Combine(_data, "CAL.BIN"), image As String = Path.Combine(_data, "CAL.IMG")
        ' The two 99 bytes sit in the checksum field; they are expected to be replaced, not kept.
        IO.File.WriteAllBytes(calFile, {&H41, 1, &H99, &H99, &H33, &H44})
        Using list As New EvmeLor()
            ' The device list is loaded before the Calibration object is built on it.
            list.LoadDeviceList(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "TEST", False, False, False)
            Dim ds As DataSet = Nothing, locked, encrypted As Boolean
            list.MyReadXML_general(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, file, locked, encrypted)
            Dim cal As New TalvaLor.Calibration(0, New SyneBex("127.0.0.1", False), False, list, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, New List(Of String))
            ' The first call must succeed with checksum kind 1. The image is written to a separate
            ' file; calFile keeps its original bytes.
            Assert.True(cal.CreaFileBinarioCheContieneIDatiDellaCalibrazione(True, Nothing, False, file, ds, False, 0, calFile, "CAL1", image, TalvaLor.Calibration.KeyFieldEnum.FactoryName))
            ' The control byte of the name becomes a space; the checksum is the XOR of the words
            ' around it: &H2041 Xor &H4433 = &H6472, low byte first.
            Assert.Equal(New Byte() {&H41, &H20, &H72, &H64, &H33, &H44}, IO.File.ReadAllBytes(image))

            ' A checksum kind the library does not know is refused.
            ds.Tables("CalibrationValues").Rows(1)("SubType") = 9
            ' The earlier image is deleted so nothing left over from the successful run can be
            ' mistaken for output of the refused one.
            IO.File.Delete(image)
            ' The only change from the successful call is SubType 9 in the checksum row, so False
            ' is due to that kind.
            Assert.False(cal.CreaFileBinarioCheContieneIDatiDellaCalibrazione(True, Nothing, False, file, ds, False, 0, calFile, "CAL1", image, TalvaLor.Calibration.KeyFieldEnum.FactoryName))
        End Using
    End Sub

    <Fact>
    Public Sub DescriptorLimitsAreComputedFromTheBlockTheyShare()
        ' Two limit pairs of calibration CAL1, each pair sharing one block of two words: 13 and 23
        ' (word pair, one-word minimum) at bytes 0-3, 14 and 24 (span plus a minimum made
        ' negative by XD1 0, in tenths by XD2 1) at bytes 4-7.
        Dim ds As New DataSet("ABC")
        ds.Tables.Add("Microchip").Columns.Add("MC_LSBMSB", GetType(Boolean))
        ds.Tables("Microchip").Rows.Add(True)
        ds.Tables.Add("TabCan")
        ds.Tables.Add("Groups")
        For Each name As String In {"CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            ds.Tables.Add(name).Columns.Add("CalibrationTypeID")
        Next
        Dim limits As DataTable = ds.Tables.Add("CalibrationLimits")
        For Each column As String In {"CalibrationTypeID", "FactoryName", "Unit", "Format", "GroupID"}
            limits.Columns.Add(column)
        Next
        For Each column As String In {"Type", "OffsetByte", "NByte", "MinEdit", "MaxEdit", "XD1", "XD2"}
            limits.Columns.Add(column, GetType(Integer))
        Next
        ' MX and MN share bytes 0-3: MX reads both words, MN only the second.
        limits.Rows.Add("CAL1", "MX", "", "0", "", 13, 0, 2, 0, 0, 0, 0)
        limits.Rows.Add("CAL1", "MN", "", "0", "", 23, 2, 2, 0, 0, 0, 0)
        ' HI and LO share bytes 4-7. Their last column (XD2) is 1, which makes the results tenths.
        limits.Rows.Add("CAL1", "HI", "", "0", "", 14, 4, 2, 0, 0, 0, 1)
        limits.Rows.Add("CAL1", "LO", "", "0", "", 24, 6, 2, 0, 0, 0, 1)

        Dim ecu As New SyneBex("127.0.0.1", False)
        ' The ECU map entry for ABC is also set to low byte first, matching the Microchip row.
        ecu.DevIDVAR.Add("ABC", New DeviceMapClass With {.LSBMSB = True})
        Using list As New EvmeLor()
            Dim cal As New TalvaLor.Calibration(0, ecu, False, list, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, New List(Of String))
            cal.BasicCalibrationInfo.Devicename = "ABC"
            cal.BasicCalibrationInfo.num_bytes_tabella = 8
            ' Read low byte first, the words are 2 and 10 (bytes 0-3), then 01F4 = 500 and 100
            ' (bytes 4-7).
            cal.Tabella_array_0based = {2, 0, 10, 0, 244, 1, 100, 0}
            Assert.True(cal.Leggi_descrittore_dtb(False, True, Nothing, "ALL", ds, "CAL1", 0, True))
            ' The pair gives 2*256+10 = 522, and the one-word minimum gives just 10.
            Assert.Equal(2 * 256 + 10, cal.limiticalcolati(13))
            Assert.Equal(10, cal.limiticalcolati(23))
            ' The span is (500-100)/10 = 40, and the negated minimum is -100/10 = -10.
            Assert.Equal((500 - 100) / 10, cal.limiticalcolati(14))
            Assert.Equal(-100 / 10, cal.limiticalcolati(24))
            ' A descriptor without groups loads too: its objects simply join none.
            ds.Tables.Remove("Groups")
            ' Loading the same descriptor again must still succeed after the Groups table is
            ' removed.
            Assert.True(cal.Leggi_descrittore_dtb(False, True, Nothing, "ALL", ds, "CAL1", 0, True))
        End Using
    End Sub

    ''' <summary>
    ''' A CDFX file's values of a shared axis, given in a VG group, are written through the axis's own
    ''' scaling (raw = value / 2 here).
    ''' </summary>
    <Fact>
    Public Sub CdfxSharedAxisValuesInAGroupTakeTheAxisScaling()
        Dim ds As New DataSet("ABC")
        ds.Tables.Add("Microchip").Columns.Add("MC_LSBMSB", GetType(Boolean))
        ds.Tables("Microchip").Rows.Add(True)
        ds.Tables.Add("TabCan")
        ds.Tables.Add("Groups").Columns.Add("ID")
        ds.Tables("Groups").Rows.Add("G1")
        ds.Tables.Add("CalibrationTypes").Columns.AddRange({New DataColumn("ID"), New DataColumn("Address")})
        ' CAL1 is given the address 0x1000.
        ds.Tables("CalibrationTypes").Rows.Add("CAL1", "0x1000")
        For Each name As String In {"CalibrationLimits", "CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            ds.Tables.Add(name).Columns.Add("CalibrationTypeID")
        Next
        Dim scalings As DataTable = ds.Tables.Add("CalibrationScalings")
        scalings.Columns.Add("ID")
        scalings.Columns.Add("Type", GetType(Integer))
        For Each column As String In {"G1", "O1", "G2", "O2", "RangeCorrectionModeForEquiSpacedBP"}
            scalings.Columns.Add(column, GetType(Double))
        Next
        ' The HALF scaling: Type 1 with G1 2, O1 0, G2 0, O2 1.
        scalings.Rows.Add("HALF", 1, 2, 0, 0, 1, 0)
        ' Axis AX1 of two bytes at the table's start.
        Dim axes As DataTable = ds.Tables.Add("CalibrationSharedAxes")
        For Each column As String In {"CalibrationTypeID", "FactoryName", "GroupID", "BreakPoint1_Format", "BreakPoint1_Unit", "BreakPoint1_ScalingID", "BreakPoint1_Label", "BreakPoint1_ReferenceChannel"}
            axes.Columns.Add(column)
        Next
        For Each column As String In {"Type", "OffsetByte", "OffsetBit", "NByte", "NByteSingleValue", "BreakPoint1_Count", "BreakPoint1_Min", "BreakPoint1_Max", "BreakPoint1_MinEdit", "BreakPoint1_MaxEdit"}
            axes.Columns.Add(column, GetType(Integer))
        Next
        axes.Columns.Add("Signed", GetType(Boolean))
        ' AX1 is two one-byte breakpoints at offset 0, unsigned, with edit range 0-510, and uses
        ' HALF.
        axes.Rows.Add("CAL1", "AX1", "G1", "0", "-", "HALF", "AX1", "", 60, 0, 0, 2, 1, 2, 0, 510, 0, 510, False)
        Dim file As String = Path.Combine(_data, "AX1.CDFX")
        ' The CDFX gives AX1's physical values 10 and 20 inside a VG group.
        IO.File.WriteAllText(file, "<MSRSW><SW-SYSTEMS><SW-SYSTEM><SHORT-NAME>S</SHORT-NAME><SW-INSTANCE-SPEC><SW-INSTANCE-TREE><SW-INSTANCE><SHORT-NAME>AX1</SHORT-NAME>" &
                             "<SW-VALUE-CONT><SW-VALUES-PHYS><VG><V>10</V><V>20</V></VG></SW-VALUES-PHYS></SW-VALUE-CONT></SW-INSTANCE></SW-INSTANCE-TREE></SW-INSTANCE-SPEC></SW-SYSTEM></SW-SYSTEMS></MSRSW>")
        Dim ecu As New SyneBex("127.0.0.1", False)
        ecu.DevIDVAR.Add("ABC", New DeviceMapClass With {.LSBMSB = True})
        Using list As New EvmeLor()
            Dim cal As New TalvaLor.Calibration(0, ecu, False, list, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, New List(Of String))
            cal.BasicCalibrationInfo.Devicename = "ABC"
            ' The descriptor table is two bytes long, just enough for AX1's two breakpoints.
            cal.BasicCalibrationInfo.num_bytes_descrittore = 2
            cal.nome_descrittore = "CAL1"
            Dim matched, inFile, factory, display, asap As Integer
            ' matched and the other counters are ByRef outputs of the import.
            Assert.True(cal.ReadCdfx(False, True, Nothing, "ALL", 0, ds, file, True, TalvaLor.Calibration.KeyFieldEnum.FactoryName, matched, inFile, factory, display, asap))
            Assert.Equal(1, matched)
            ' Through HALF, 10 and 20 are stored as 5 and 10.
            Assert.Equal(New Byte() {5, 10}, cal.Tabella_array_0based)
        End Using
    End Sub

    ''' <summary>
    ''' A breakpoint typed on a map's row axis where it is the first visible one: the hidden row before
    ''' it takes a copy of the whole edited row, on a map with more columns than rows.
    ''' </summary>
    <Fact>
    Public Sub TypedFirstVisibleBreakpointIsCopiedOverTheWholeHiddenRow()
        ' Type 3, with four breakpoints on one axis and two on the other, and one byte per value.
        Dim map As New OggettoDescrittoreClass With {.tipo = 3, .Bp1Count = 4, .Bp2Count = 2, .BytesSingolaVar = 1}
        Dim grid As New ContenutoArray(0)
        Dim editor As New CalibrationModifier(Nothing, "", 0)
        ' Rows 1 and 2 share breakpoint 5, so row 2 is the first visible one.
        editor.InizializzaDati(0, New CalibrationInfoType, Nothing, Nothing, Nothing, Nothing, map, Nothing, Nothing, "", 0, grid, New Byte(13) {}, False, True, 0, 1, 2, 1, 2, 4, True, 0, New PassaggioDatiEditazioneCalibrazione)
        For column As Integer = 0 To 4
            ' Column 0 of rows 1 and 2 holds the shared breakpoint 5, and columns 1-4 hold the
            ' values (1-4 in row 1, 11-14 in row 2).
            grid(0, 1, column) = If(column = 0, 5, column)
            grid(0, 2, column) = If(column = 0, 5, 10 + column)
        Next
        ' The typed text "7" comes in through the ToolStripTextBox as the new breakpoint.
        Assert.True(editor.Grid_key_filter(Nothing, True, 4, 2, 0, New GallaNor.ScaleConverter(1, 0, 0, 1), 0, 255, "", "0", "", New List(Of CalneZa.EvneZa.GridBPsIndexes), 0, 0, "", "", "", Nothing, "", "", "", Nothing, Nothing, Nothing, New ToolStripTextBox With {.Text = "7"}))
        ' Row 1 ends up as row 2 with its breakpoint set to 7: 7, 11, 12, 13, 14.
        Assert.Equal({7, 11, 12, 13, 14}, Enumerable.Range(0, 5).Select(Function(c) grid(0, 1, c)))
    End Sub

    ''' <summary>
    ''' A formula variable read from the ECU: the calibration editor's test device, its constant K1 marked signed and
    ''' holding -2 in the ECU stand-in's table at &H1000 (least significant byte first).
    ''' </summary>
    <Fact>
    Public Sub SignedFormulaVariableIsReadFromTheEcu()
        Dim oldDir As String = Environment.CurrentDirectory
        ' The working directory is the data folder because the relative paths below (Templates,
        ' DEVICE) must resolve inside it.
        Environment.CurrentDirectory = _data
        Dim node As New ECTServerNode("127.0.0.1", False)
        Try
            ' The template must be in place before WriteCalibrationDevice builds the test device.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"), Path.Combine("Templates", "template.XML"))
            DalmeTraDevice.WriteCalibrationDevice()
            ' OpenOrCreate with Write overwrites only the bytes written and keeps the rest of any
            ' earlier image. FileShare.ReadWrite lets the client library open the same file.
            Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                image.Write({0, 0, &H30, 0}, 0, 4)
                image.Seek(&H1000, SeekOrigin.Begin)
                ' FE FF, low byte first, is the 16-bit word FFFE, which is -2 when read as signed.
                image.Write({&HFE, &HFF}, 0, 2)
            End Using
            ' The communication channel must be open before any on-line read.
            Assert.True(node.ECTCommObj.SCO_InitComunicazione("DeviceLibraryTests"))
            Using list As New EvmeLor()
                list.LoadDeviceList(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "TEST", False, False, False)
                Dim device As New DataSet
                device.ReadXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"))
                Dim engine As String = list.GetDevice_PathAndCompleteName(list.GetDevice_Index("ENGINE"))
                Dim k1 As DataRow = device.Tables("CalibrationValues").Select("FactoryName = 'K1'")(0)
                ' Without Signed, the same word would read as 65534.
                k1("Signed") = True
                Dim variables As New Dictionary(Of String, CalibrationValueStructureAndContent) From {{"K1", New CalibrationValueStructureAndContent With {.Valuerow = k1}}}
                Dim limits As New ECTLimitsClass(node.ECTCommObj, list, Nothing, Nothing, Nothing, "")
                Assert.True(limits.Leggi_valori_formula_on_line("", "", Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, engine, 1, variables))
                Assert.Equal(-2.0, variables("K1").Value)
            End Using
        Finally
            ' Finally closes the node and restores the directory even when an assertion fails, so
            ' later tests are unaffected.
            node.CloseCommunicationWithTheNode()
            Environment.CurrentDirectory = oldDir
        End Try
    End Sub

    <Fact>
    Public Sub ServerObjectAnswersACachedReadAfterAWrite()
        Dim file As String = Path.Combine(_data, "GENERAL.XML")
        Dim server As New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
        Dim ds As New DataSet("General")
        ds.Tables.Add("Settings").Columns.Add("Value")
        ds.Tables("Settings").Rows.Add("written")
        Dim written As Date, locked, encrypted As Boolean
        ' written receives the write time that the later read must report.
        Assert.True(server.MyWriteXML_general(ds, file, written, XmlWriteMode.WriteSchema, locked))
        ' A change made behind the server's back is not seen: the cache answers.
        IO.File.WriteAllText(file, "<General />")
        Dim read As DataSet = Nothing, readDate As Date
        ' The read follows the external rewrite, yet it must return the first DataSet.
        Assert.True(server.MyReadXML_general(read, file, readDate, locked, encrypted))
        Assert.Equal("written", CStr(read.Tables("Settings").Rows(0)("Value")))
        ' The date is the one stored at the write, not the file's new time.
        Assert.Equal(written, readDate)
    End Sub

    <Fact>
    Public Sub MissingDeviceFileAndWrongTablePasswordAreRefused()
        Using list As New EvmeLor()
            Dim ds As DataSet = Nothing, locked, encrypted As Boolean
            ' No NONE.XML is ever written, so the read fails.
            Assert.False(list.MyReadXML_general(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, Path.Combine(_data, "DEVICE", "NONE.XML"), locked, encrypted))
        End Using

        Dim dbFile As String = Path.Combine(_data, "WINDOWS.WDB")
        Using db As New EFITBaseNET()
            ' An empty file name starts a new in-memory database protected by "secret".
            db.EFIDtbLoad("", "secret")
            db.EFIDtbAddTable("WinCfg")
            db.EFIDtbSetActiveTable("WinCfg")
            db.EFIDtbTableAddField("Top", 4)
            db.EFIDtbTableAddRecord(1)
            ' The field is set on the record just added and made active.
            db("Top") = "120"
            db.EFIDtbSetDatabaseFileName(dbFile)
            Assert.True(db.EFIDtbSave())
        End Using
        Using db As New EFITBaseNET()
            ' The wrong password is refused, and the instance can still load the same file with
            ' the right one.
            Assert.False(db.EFIDtbLoad(dbFile, "wrong"))
            Assert.True(db.EFIDtbLoad(dbFile, "secret"))
            db.EFIDtbSetActiveTable("WinCfg")
            db.EFIDtbTableRecordsMoveFirst()
            Assert.Equal("120", db("Top"))
        End Using
    End Sub

End Class
