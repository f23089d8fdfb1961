Imports System.IO
Imports CalneZa
Imports Xunit

' The ECU access library 010 (ECTServer.ECT) on the ECU stand-in (stubs/native) and a device of
' the data folder: an ELF device whose variables sit at fixed addresses of the ECU's memory.
Public Class ECTServerTests
    Implements IDisposable

    Private ReadOnly _data As String = Path.Combine(Path.GetTempPath(), "ect-srv-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path")
    Private ReadOnly _oldDir As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_data, "DEVICE", "OSC.DEV"))
        ' The library upper-cases whole data paths, so the data folder is given as ".".
        Environment.CurrentDirectory = _data
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".")
        DeviceFile()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", If(_oldPath, ""))
        Environment.CurrentDirectory = _oldDir
        Directory.Delete(_data, True)
        ' ECT's client channel of the device-database server lives in the program's process; the
        ' main menu's tests, in this same process, register that name again.
        Dim channel = Runtime.Remoting.Channels.ChannelServices.GetChannel("EFIECTXMLClient")
        If channel IsNot Nothing Then Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(channel)
    End Sub

    Private Shared Function Table(ds As DataSet, name As String, ParamArray columns() As String) As DataTable
        Dim t As DataTable = ds.Tables.Add(name)
        For Each c As String In columns
            t.Columns.Add(c)
        Next
        Return t
    End Function

    ' Channels SPEED and LOAD (2 bytes at 0x3000 and 0x3002, gain 0.5), FLAGS (type 768, 2 bytes at
    ' 0x3004), calibration value GAIN of
    ' descriptor CAL1 (2 bytes at 0x3010), all ELF variables.
    Private Sub DeviceFile()
        Dim ds As New DataSet("OSC")
        Table(ds, "CAN_Id", "ToEcu_App_CAN_Id", "App_CAN_Id", "ToEcu_Kernel_CAN_Id", "Kernel_CAN_Id").Rows.Add("0x600", "0x580", "0x7E0", "0x7E8")
        Table(ds, "CommunicationLineSettings", "Line", "BitRate").Rows.Add("CAN", "500")
        Table(ds, "Microchip", "MC_LSBMSB", "MC_ForceTSAddressToMSBLSB").Rows.Add("true", "false")
        Table(ds, "TabCan", "CanAdr").Rows.Add("192")
        Table(ds, "ELFData", "ELFName", "ELFIDStringName", "ELFIDStringSize", "ELFIDStringValue", "ELFIDStringAddress").Rows.Add("OSC.ELF", "", "0", "", "0")
        Dim v As DataTable = Table(ds, "Variable", "name", "address", "byteSize")
        v.Rows.Add("SPEED", CStr(&H3000), "2")
        v.Rows.Add("LOAD", CStr(&H3002), "2")
        v.Rows.Add("GAIN", CStr(&H3010), "2")
        v.Rows.Add("FLAGS", CStr(&H3004), "2")
        Table(ds, "CalibrationScalings", "ID", "Type", "G1", "O1", "G2", "O2").Rows.Add("S1", "1", "0.5", "0", "0", "1")
        Dim ch As DataTable = Table(ds, "Channels", "FactoryName", "TabAdr", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Channel_ScalingID", "NByte", "Unit", "Validated")
        ch.Rows.Add("SPEED", "1", "0", "0", "30000", "0", "Speed", "Speed", "", "", "S1", "2", "rpm", "true")
        ch.Rows.Add("LOAD", "2", "0", "0", "30000", "0", "Load", "Load", "", "", "S1", "2", "%", "true")
        ch.Rows.Add("FLAGS", "3", "768", "0", "65535", "0", "Flags", "Flags", "", "", "S1", "2", "", "true")
        Table(ds, "CalibrationTypes", "ID", "Category", "Validated").Rows.Add("CAL1", "1", "true")
        Table(ds, "CalibrationValues", "FactoryName", "CalibrationTypeID", "OffsetByte", "Type", "signed", "Var_MinEdit", "Var_MaxEdit", "Var_Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Var_ScalingID", "NByte", "Validated") _
            .Rows.Add("GAIN", "CAL1", "0", "1", "false", "0", "65535", "0", "Gain", "Gain", "", "", "S1", "2", "true")
        ds.WriteXml(Path.Combine(_data, "DEVICE", "OSC.DEV", "OSC.XML"), XmlWriteMode.WriteSchema)
    End Sub

    Private Function Connected() As ECTServer.ECT
        Dim ect As New ECTServer.ECT(False, False, True)
        Assert.True(ect.ConnectECServer("127.0.0.1"))
        Return ect
    End Function

    <Fact>
    Public Sub ChannelIsWrittenReadBackAndListed()
        Dim ect As ECTServer.ECT = Connected()
        Assert.True(ect.WriteChannelValue("OSC", "SPEED", "1234.5"))
        Dim value As String = ""
        Assert.True(ect.ReadChannelValue("OSC", "SPEED", value))
        Assert.Equal("1234.5", value)
        Dim list As String = ""
        Assert.True(ect.GetChannelListXML("OSC", list))
        Assert.Contains("<FactoryName>LOAD</FactoryName>", list)
        Assert.Contains("<Size>2</Size>", list)
        ect.DisconnectECServer()
    End Sub

    <Fact>
    Public Sub CalibrationVariableOfTheFirstDescriptorIsWrittenAndRead()
        Dim ect As ECTServer.ECT = Connected()
        Dim list As String = "", descriptor As String = ""
        Assert.True(ect.GetFirstMainCalibrationValueListXML("OSC", list, descriptor))
        Assert.Equal("CAL1", descriptor)
        Assert.Contains("<FactoryName>GAIN</FactoryName>", list)
        Assert.True(ect.WriteCalibrationVariableValue("OSC", descriptor, "GAIN", "21"))
        Dim value As Double
        Assert.True(ect.ReadCalibrationVariableValue("OSC", descriptor, "GAIN", value))
        Assert.Equal(21.0, value)
    End Sub

    ' Several channels go out in one write and come back in one batched read.
    <Fact>
    Public Sub ChannelsAreWrittenAndReadTogether()
        Dim ect As ECTServer.ECT = Connected()
        Assert.True(ect.WriteChannelValue("OSC", {"SPEED", "LOAD"}, {"800", "37.5"}))
        Dim values(1) As Double
        Assert.True(ect.ReadChannelDoubleValue("OSC", {"LOAD", "SPEED"}, values))
        Assert.Equal({37.5, 800.0}, values)
    End Sub

    ' A channel of type 768 takes the number typed and shows it back in bits.
    <Fact>
    Public Sub BitChannelIsWrittenAndReadBackInBits()
        Dim ect As ECTServer.ECT = Connected()
        Assert.True(ect.WriteChannelValue("OSC", "FLAGS", "4660"))
        Dim value As String = ""
        Assert.True(ect.ReadChannelValue("OSC", "FLAGS", value))
        Assert.Equal("0001.0010.0011.0100b", value)
    End Sub

    <Fact>
    Public Sub UnknownChannelsAndMemoryAreasWithoutTheRightAreRefused()
        Dim ect As ECTServer.ECT = Connected()
        Assert.True(ect.WriteChannelValue("OSC", "SPEED", "100"))
        Dim value As String = ""
        Assert.False(ect.ReadChannelValue("OSC", "NONE", value))
        Assert.Equal("#", value)
        Assert.False(ect.WriteChannelValue("OSC", "NONE", "1"))
        Dim values(1) As Double
        Assert.False(ect.ReadChannelDoubleValue("OSC", {"SPEED", "NONE"}, values))
        Assert.False(ect.ReadChannelValue("NODEVICE", "SPEED", value))
        ' The stand-in's permission key grants nothing: memory areas stay closed to this caller.
        Dim area() As Byte = Nothing
        Assert.False(ect.ReadMemoryArea("OSC", &H3000UL, 4UI, area))
        Assert.False(ect.WriteMemoryArea("OSC", &H3000UL, 2, {0, 0}))
        Assert.True(ect.ReadChannelValue("OSC", "SPEED", value))
        Assert.Equal("100", value)
    End Sub

End Class
