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

    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "ect-dev-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_data, "DEVICE", "ABC.DEV"))
        ' A user's folder, and the template that a new profile starts from (shipped in Templates\).
        Directory.CreateDirectory(Path.Combine(_data, "User", "OP1.USR"))
        Directory.CreateDirectory(Path.Combine(_data, "Templates"))
        Dim root As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")
        File.Copy(Path.Combine(root, "Templates", "Template.XDBX"), Path.Combine(_data, "Templates", "Template.XDBX"))
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", _data)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", If(_oldPath, ""))
        Directory.Delete(_data, True)
    End Sub

    ' A device description: its version, CAN identifiers and line.
    Private Function DeviceFile(name As String) As String
        Dim ds As New DataSet(name)
        ds.Tables.Add("CAN_Id").Columns.AddRange({New DataColumn("ToEcu_App_CAN_Id"), New DataColumn("App_CAN_Id"), New DataColumn("ToEcu_Kernel_CAN_Id"), New DataColumn("Kernel_CAN_Id")})
        ds.Tables("CAN_Id").Rows.Add("0x600", "0x580", "0x7E0", "0x7E8")
        ds.Tables.Add("Version").Columns.AddRange({New DataColumn("Major", GetType(Integer)), New DataColumn("Minor", GetType(Integer)),
                                                    New DataColumn("Build", GetType(Integer)), New DataColumn("Revision", GetType(Integer))})
        ds.Tables("Version").Rows.Add(4, 12, 0, 0)
        ds.Tables.Add("CommunicationLineSettings").Columns.AddRange({New DataColumn("Line"), New DataColumn("BitRate", GetType(Integer))})
        ds.Tables("CommunicationLineSettings").Rows.Add("CAN", 500)
        Dim file As String = Path.Combine(_data, "DEVICE", name & ".DEV", name & ".XML")
        ds.WriteXml(file, XmlWriteMode.WriteSchema)
        Return file
    End Function

    <Fact>
    Public Sub DeviceListIsLoadedFromTheDeviceFolder()
        DeviceFile("ABC")
        Using list As New EvmeLor()
            list.LoadDeviceList(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "TEST", False, False, False)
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
            Assert.True(list.MyReadXML_general(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, file, locked, encrypted))
            ds.Tables("CommunicationLineSettings").Rows(0)("BitRate") = 250
            list.MyWriteXML_general(Nothing, ds, file, XmlWriteMode.WriteSchema, locked, 1252)
        End Using
        Using xml As New XMLClass()
            Dim back As DataSet = Nothing, locked, pp As Boolean
            Assert.True(xml.MyReadXML_general_NOSERVER(back, file, locked, pp))
            Assert.Equal(250, CInt(back.Tables("CommunicationLineSettings").Rows(0)("BitRate")))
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
            Assert.Equal("150", other.Carica_Settaggi(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "OP1", "Display", "Zoom", found))
            Assert.True(found)
            other.Carica_Settaggi(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "OP1", "Display", "Other", found)
            Assert.False(found)
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationBufferIsExportedAsTabHexAndS19()
        Dim buffer As Byte() = {1, 2, 3, 255}
        Dim msg As String = ""
        Dim tabFile As String = Path.Combine(_data, "MAP.TAB")
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, tabFile, buffer, 4, False, "", "MAP", msg))
        Dim back As Byte() = Nothing
        Assert.True(ECTCalibrationMethods.ConvertiTabellaInArrayBase0(tabFile, back))
        Assert.Equal(buffer, back)

        Dim hexFile As String = Path.Combine(_data, "MAP.HEX")
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, hexFile, buffer, 4, False, "", "MAP", msg))
        Assert.Contains(":04100000010203FFE7", File.ReadAllText(hexFile))

        Dim s19File As String = Path.Combine(_data, "MAP.S19")
        Assert.True(CalibrationModule.SalvaBuffer(&H1000UL, s19File, buffer, 2, False, "", "MAP", msg), msg)
        Assert.StartsWith("S1", File.ReadAllLines(s19File).First(Function(l) l.StartsWith("S1")))
    End Sub

    <Fact>
    Public Sub ServerObjectAnswersACachedReadAfterAWrite()
        Dim file As String = Path.Combine(_data, "GENERAL.XML")
        Dim server As New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
        Dim ds As New DataSet("General")
        ds.Tables.Add("Settings").Columns.Add("Value")
        ds.Tables("Settings").Rows.Add("written")
        Dim written As Date, locked, encrypted As Boolean
        Assert.True(server.MyWriteXML_general(ds, file, written, XmlWriteMode.WriteSchema, locked))
        ' A change made behind the server's back is not seen: the cache answers.
        IO.File.WriteAllText(file, "<General />")
        Dim read As DataSet = Nothing, readDate As Date
        Assert.True(server.MyReadXML_general(read, file, readDate, locked, encrypted))
        Assert.Equal("written", CStr(read.Tables("Settings").Rows(0)("Value")))
        Assert.Equal(written, readDate)
    End Sub

    <Fact>
    Public Sub MissingDeviceFileAndWrongTablePasswordAreRefused()
        Using list As New EvmeLor()
            Dim ds As DataSet = Nothing, locked, encrypted As Boolean
            Assert.False(list.MyReadXML_general(Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, Path.Combine(_data, "DEVICE", "NONE.XML"), locked, encrypted))
        End Using

        Dim dbFile As String = Path.Combine(_data, "WINDOWS.WDB")
        Using db As New EFITBaseNET()
            db.EFIDtbLoad("", "secret")
            db.EFIDtbAddTable("WinCfg")
            db.EFIDtbSetActiveTable("WinCfg")
            db.EFIDtbTableAddField("Top", 4)
            db.EFIDtbTableAddRecord(1)
            db("Top") = "120"
            db.EFIDtbSetDatabaseFileName(dbFile)
            Assert.True(db.EFIDtbSave())
        End Using
        Using db As New EFITBaseNET()
            Assert.False(db.EFIDtbLoad(dbFile, "wrong"))
            Assert.True(db.EFIDtbLoad(dbFile, "secret"))
            db.EFIDtbSetActiveTable("WinCfg")
            db.EFIDtbTableRecordsMoveFirst()
            Assert.Equal("120", db("Top"))
        End Using
    End Sub

End Class
