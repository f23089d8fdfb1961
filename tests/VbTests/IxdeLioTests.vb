' Each test class that takes IxdeLioData gets one instance of it for all its tests, so the data
' folder, the current directory and the registry data path last from the first test to the last.
' Devices one test creates stay for the others, which is why each test works on its own device
' name. Run starts IxdeLio.exe as a separate program in that folder, and the test then reads the
' device file it wrote. The other tests load the device list, devices and forms in this process
' and answer their modal boxes from Windows Forms timers.
Imports System.IO
Imports CalneZa
Imports DorroLio
Imports Xunit

' The device manager (014, IxdeLio.exe): its command line run as a user runs it, in a data folder
' made like the README's (the shipped data, registry Path ".", the folder current); then the
' device classes it runs through, in this process.
Public Class IxdeLioData
    Implements IDisposable

    ''' <summary>
    ''' The "N" format gives 32 hex digits with no dashes, so each fixture instance gets its own
    ''' folder.
    ''' </summary>
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "ect-ixd-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Field initializers run before the constructor body, so this keeps the directory and registry
    ''' value from before the constructor changes them.
    ''' </summary>
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)
    ''' <summary>
    ''' Three levels up from the test output folder; Run starts IxdeLio.exe from this Bin.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", ".."))

    Public Sub New()
        MainMenuStart.CopyShippedData(DataDir)
        ' The data folder gets a symbolic link named Bin to the repository's Bin instead of a
        ' copy.
        Process.Start("ln", "-s """ & Path.Combine(Root, "Bin") & """ """ & Path.Combine(DataDir, "Bin") & """").WaitForExit()
        ' The directory is made current before the registry path is set to ".", which only means
        ' the data folder while it is current.
        Environment.CurrentDirectory = DataDir
        EcuServerRegistry.WriteDataPath(".")
    End Sub

    ''' <summary>Runs Bin/IxdeLio.exe with args in the data folder and returns its exit code.</summary>
    Public Function Run(ByVal args As String) As Integer
        ' args is added unquoted after the quoted program path, so the caller must quote any
        ' argument that has spaces. Relative paths such as DEVICE/ENGINE.DEV/ENGINE.XML resolve
        ' against DataDir.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Root, "Bin", "IxdeLio.exe") & """ " & args) With {.WorkingDirectory = DataDir, .UseShellExecute = False}
        ' MONO_IOMAP=all lets Mono resolve backslash paths and paths in a different case on a
        ' case-sensitive file system.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            ' A run that hangs is killed after 120000 ms, that is two minutes, and the test fails
            ' instead of reading an exit code.
            If Not program.WaitForExit(120000) Then program.Kill()
            Assert.True(program.HasExited)
            Return program.ExitCode
        End Using
    End Function

    Public Function DeviceFile(ByVal name As String) As String
        ' For example, "ENGINE" maps to DataDir/DEVICE/ENGINE.DEV/ENGINE.XML. The name is used as
        ' given, so its case must match the file.
        Return Path.Combine(DataDir, "DEVICE", name & ".DEV", name & ".XML")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The current directory is put back before the folder is deleted. With no earlier registry
        ' value, Path keeps ".".
        Environment.CurrentDirectory = oldDir
        If oldPath IsNot Nothing Then RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        Directory.Delete(DataDir, True)
    End Sub
End Class

''' <summary>
''' All tests here share one IxdeLioData, so the device names ENGINE, GEARBOX, PUMP, VALVE, THROTTLE
''' and SENSOR are never reused.
''' </summary>
Public Class IxdeLioTests
    Implements IClassFixture(Of IxdeLioData)

    Private ReadOnly data As IxdeLioData

    Public Sub New(ByVal data As IxdeLioData)
        Me.data = data
    End Sub

    <Fact>
    Public Sub ADeviceIsCreatedFromTheTemplateValidatedAndExportedFromTheCommandLine()
        ' An address of 5 gives 5 × 8 = 40, which is the 0x28 checked below.
        Assert.Equal(0, data.Run("/CREATE ENGINE 5"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("ENGINE"))
        ' The CAN identifier is the address times 8; the new device is validated at once.
        Assert.Equal("0x28", device.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
        Assert.True(CBool(device.Tables("ValidationResult").Rows(0)("OverallValidationResult")))
        ' An existing device is not made again: one failure.
        Assert.Equal(1, data.Run("/CREATE ENGINE 5"))
        ' Validation by the device file's path, relative to the data folder, with no ELF argument.
        Assert.Equal(0, data.Run("/VALIDATE DEVICE/ENGINE.DEV/ENGINE.XML"))
        ' A descriptor's variables go into the device's tables.
        File.WriteAllText(Path.Combine(data.DataDir, "DESC.XML"), "<DESCRIPTOR><CalibrationValues><FactoryName>K1</FactoryName><Address>0x2000</Address><NByte>2</NByte></CalibrationValues></DESCRIPTOR>")
        ' The descriptor holds one calibration value, K1 at 0x2000 with NByte 2.
        Assert.Equal(0, data.Run("/ADDDESCRIPTOR DEVICE/ENGINE.DEV/ENGINE.XML DESC.XML DESC"))
        ' The file is read again because the separate program rewrote it.
        device = New DataSet
        device.ReadXml(data.DeviceFile("ENGINE"))
        Assert.Equal(2, device.Tables("CalibrationValues").Select("FactoryName = 'K1'")(0)("NByte"))
        ' The A2L file is written into the data folder and must hold a project named after the
        ' device.
        Assert.Equal(0, data.Run("/ASAP2EXPORT_DEVICEFILENAME ENGINE /ASAP2EXPORT_INIFILE Templates/a2lgen.ini /ASAP2EXPORT_OUTPUTFILE ENGINE.a2l"))
        Assert.Contains("/begin PROJECT ENGINE", File.ReadAllText(Path.Combine(data.DataDir, "ENGINE.a2l")))
        ' A device the list doesn't hold gives the export's code.
        ' (Its low byte: the exit code Linux keeps.)
        Assert.Equal(1001 And &HFF, data.Run("/ASAP2EXPORT_DEVICEFILENAME NONE /ASAP2EXPORT_INIFILE Templates/a2lgen.ini /ASAP2EXPORT_OUTPUTFILE NONE.a2l"))
        ' A descriptor file that can't be read, or a device that fails its validation, adds nothing: one failure.
        File.WriteAllText(Path.Combine(data.DataDir, "BAD.XML"), "<DESCRIPTOR>")
        ' BAD.XML holds an unclosed element, so it cannot be parsed.
        Assert.Equal(1, data.Run("/ADDDESCRIPTOR DEVICE/ENGINE.DEV/ENGINE.XML BAD.XML BAD"))
        ' This changes the DataSet read above, which holds K1. A non-hex address written back
        ' makes the device fail validation, so the next add is refused.
        device.Tables("CalibrationValues").Select("FactoryName = 'K1'")(0)("Address") = "nowhere"
        device.WriteXml(data.DeviceFile("ENGINE"), XmlWriteMode.WriteSchema)
        Assert.Equal(1, data.Run("/ADDDESCRIPTOR DEVICE/ENGINE.DEV/ENGINE.XML DESC.XML DESC"))
    End Sub

    <Fact>
    Public Sub APasswordProtectsTheDeviceFile()
        Assert.Equal(0, data.Run("/CREATE GEARBOX 6"))
        ' The protected file begins with a fixed marker text instead of XML.
        Assert.Equal(0, data.Run("/PASSWORDPROTECT DEVICE/GEARBOX.DEV/GEARBOX.XML /PROTECTIONPASSWORD secret"))
        Assert.StartsWith("ENCRYPTED by EFILibCrypt.dll", File.ReadAllText(data.DeviceFile("GEARBOX")))
        ' The device list marks it protected with a password.
        Dim list As New DataSet
        ' Devices.xml is the device list. The GEARBOX row must have both its Encrypted and CP
        ' flags set.
        list.ReadXml(Path.Combine(data.DataDir, "DEVICE", "Devices.xml"))
        Dim gearbox As DataRow = list.Tables("Devices").Select("DeviceName = 'GEARBOX'")(0)
        Assert.True(CBool(gearbox("Encrypted")) And CBool(gearbox("CP")))
        ' Unprotecting asks the password: a wrong one is asked again (then Cancel keeps the
        ' protection); the right one gives the plain file back.
        Dim devices As New EvmeLor
        ' The device list is loaded in this process with no server object.
        devices.LoadDeviceListDataTableFromFileAndAddMultiDevice(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, "test", False, False, False)
        Dim ds As New DataSet, locked, b1, b2, encrypted, withPassword As Boolean, message As String = ""
        ' Its first answer is a wrong password and the second (Nothing) cancels.
        Dim texts As New Queue(Of String)({"wrong", Nothing})
        ' The timer starts before the call because MyRead_DEVICE_MACRO shows modal input boxes,
        ' and their message loop fires the timer's ticks.
        Dim answers As Timer = AnswerInputBoxes(texts)
        devices.MyRead_DEVICE_MACRO(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, data.DeviceFile("GEARBOX"), locked, b1, b2, message, False, encrypted, withPassword, True, False)
        answers.Stop()
        ' An empty queue shows the password was asked a second time after the wrong one.
        Assert.Empty(texts)
        Assert.StartsWith("ENCRYPTED by EFILibCrypt.dll", File.ReadAllText(data.DeviceFile("GEARBOX")))
        texts = New Queue(Of String)({"secret"})
        answers = AnswerInputBoxes(texts)
        devices.MyRead_DEVICE_MACRO(Nothing, Nothing, EvmeLor.AlterDeviceEnum.CanAlterDevice, ds, data.DeviceFile("GEARBOX"), locked, b1, b2, message, False, encrypted, withPassword, True, False)
        answers.Stop()
        ' With the right password the file on disk is plain XML again.
        Assert.StartsWith("<?xml", File.ReadAllText(data.DeviceFile("GEARBOX")))
    End Sub

    <Fact>
    Public Sub AVariableOnAScalingOrGroupTheDeviceLacksFailsValidation()
        Assert.Equal(0, data.Run("/CREATE PUMP 7"))
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("PUMP"), XmlReadMode.ReadSchema)
        device.Tables("Channels").Rows.Add(device.Tables("Channels").NewRow())
        device.Tables("Channels").Rows(0)("FactoryName") = "RPM"
        device.Tables("Channels").Rows(0)("Address") = "0x1000"
        ' IDENTITY must pass and NONE must fail, as the first two validations show.
        device.Tables("Channels").Rows(0)("Channel_ScalingID") = "IDENTITY"
        device.WriteXml(data.DeviceFile("PUMP"), XmlWriteMode.WriteSchema)
        ' These shared variables are separate from IxdeLio.Generico.SharedVars, so SlaveMode here
        ' does not reach the list tests.
        Dim vars As New IxdeLioSharedVariablesClass With {.SlaveMode = True, .ECTDevicesXMLClassObj = New EvmeLor,
            .MyRemotableDatabaseManagementInterfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()}
        vars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(vars.MyRemotableDatabaseManagementInterfaceObj, Nothing, vars.MyAlterParameter, "test", False, False, False)
        ' The index exists only after the list is loaded on the line above.
        Dim index As Integer = vars.ECTDevicesXMLClassObj.GetDevice_MainIndex("PUMP")
        ' A Nothing ELF makes validation run without ELF addresses.
        Dim elf As IxdeLio.ElfClass = Nothing
        Using pump As New ECTDevice(vars, False, index)
            Assert.True(pump.Loaded)
            ' A literal passed for the ByRef read-ELF flag is copied into a temporary, so its
            ' result is dropped.
            Assert.True(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, pump, elf, False, False, False))
            ' Each change undoes the one before it, so every failing validation has exactly one
            ' fault.
            pump.DeviceDataSet.Tables("Channels").Rows(0)("Channel_ScalingID") = "NONE"
            Assert.False(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, pump, elf, False, False, False))
            pump.DeviceDataSet.Tables("Channels").Rows(0)("Channel_ScalingID") = "IDENTITY"
            pump.DeviceDataSet.Tables("Channels").Rows(0)("GroupID") = "NONE"
            Assert.False(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, pump, elf, False, False, False))
            ' DBNull.Value clears the group again before the address is broken.
            pump.DeviceDataSet.Tables("Channels").Rows(0)("GroupID") = DBNull.Value
            pump.DeviceDataSet.Tables("Channels").Rows(0)("Address") = "nowhere"
            Assert.False(ECTDeviceValidationModule.SimpleDatabaseValidation(vars, pump, elf, False, False, False))
        End Using
        ' The last result is the one the device file keeps.
        device = New DataSet
        device.ReadXml(data.DeviceFile("PUMP"))
        Assert.False(CBool(device.Tables("ValidationResult").Rows(0)("OverallValidationResult")))
    End Sub

    ''' <summary>The device list as the start makes it, with its server object in this process.</summary>
    Private Shared Function ShowDeviceList() As IxdeLio.FrmDeviceList
        ' This uses the program's shared variables, so the list tests and the CAN-address test
        ' leave state for each other.
        Dim vars As IxdeLioSharedVariablesClass = IxdeLio.Generico.SharedVars
        vars.ApplicationMenu = New DataSet
        vars.CommonMenu = New DataSet
        EvneZa.CaricaFileMenu("IxdeLio", vars.ApplicationMenu)
        EvneZa.CaricaFileMenu("MelsaVik", vars.CommonMenu)
        vars.MyRemotableDatabaseManagementInterfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
        vars.ECTDevicesXMLClassObj = New EvmeLor
        ' My.MyProject.Forms is not public, so it is reached by reflection. Its FrmDeviceList
        ' property returns the default instance, the same form the program's own code reaches by
        ' that name.
        Dim project As Type = GetType(IxdeLio.FrmDeviceList).Assembly.GetType("My.MyProject")
        Dim forms As Object = project.GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(Nothing)
        Dim list As IxdeLio.FrmDeviceList = CType(forms.GetType().GetProperty("FrmDeviceList").GetValue(forms), IxdeLio.FrmDeviceList)
        list.Show()
        ' The refresh fills the grid, and DoEvents lets the queued window work finish before the
        ' tests read rows.
        DeviceManagement.DeviceFileOperations.RefreshDeviceList(True, True, True)
        Application.DoEvents()
        Return list
    End Function

    <Fact>
    Public Sub TheDeviceListDuplicatesAndDeletesADevice()
        Assert.Equal(0, data.Run("/CREATE VALVE 8"))
        Dim list As IxdeLio.FrmDeviceList = ShowDeviceList()
        Dim SelectDevice = Sub(name As String)
                               ' Rows are copied with ToList before the loop. The matching row is
                               ' made active, and DoEvents then runs its selection events.
                               For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In list.ListaDeviceSuperGrid.PrimaryGrid.Rows.Cast(Of Object).ToList()
                                   If CStr(row.Cells("ValueColumn").Value) = name Then row.SetActive()
                               Next
                               Application.DoEvents()
                           End Sub
        SelectDevice("VALVE")
        ' The timer types VALVE2 into the name box that DuplicaDevice opens.
        MainMenuStart.AnswerNextDialog("VALVE2")
        list.DuplicaDevice()
        Assert.True(File.Exists(data.DeviceFile("VALVE2")))
        ' Delete asks twice (the device, then its folder): both are answered Yes.
        SelectDevice("VALVE2")
        ' This timer answers Yes to every modal form on each tick and keeps running until stopped,
        ' so it covers both questions.
        Dim answers As New Timer With {.Interval = 100}
        AddHandler answers.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         If f.Modal Then f.DialogResult = DialogResult.Yes
                                     Next
                                 End Sub
        answers.Start()
        list.DeleteDatabase()
        answers.Stop()
        ' Only the copy's folder is gone; VALVE's file stays.
        Assert.False(Directory.Exists(Path.GetDirectoryName(data.DeviceFile("VALVE2"))))
        Assert.True(File.Exists(data.DeviceFile("VALVE")))
        list.Hide()
    End Sub

    <Fact>
    Public Sub PropertiesShowsAndHidesTheCommunicationColumnsAndKeepsTheChoice()
        Assert.Equal(0, data.Run("/CREATE THROTTLE 4"))
        ' The settings object must exist before the list is shown, because the toggle's choice is
        ' saved through it.
        IxdeLio.Generico.ApplicationLevelSettingsObj = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
        ' With this off, the list starts without the communication columns.
        Light_ECTDN.CommandLineOptions.ShowDeviceProperties = False
        Dim list As IxdeLio.FrmDeviceList = ShowDeviceList()
        Dim grid As DevComponents.DotNetBar.SuperGrid.GridPanel = list.ListaDeviceSuperGrid.PrimaryGrid
        Assert.False(grid.Columns.Contains("ToECU_IDAppColumn"))
        ' On: the device's CAN id (its address times 8) in its column at once, and on at the next start.
        list.tipoprop.PerformClick()
        Dim row As DevComponents.DotNetBar.SuperGrid.GridRow = grid.Rows.Cast(Of DevComponents.DotNetBar.SuperGrid.GridRow).Single(Function(r) CStr(r.Cells("ValueColumn").Value) = "THROTTLE")
        Assert.Equal("0x20", row.Cells("ToECU_IDAppColumn").Value)
        ' A new settings object reads the saved "True" under DeviceProperties, as the next start
        ' would.
        Assert.Equal("True", New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio").GetGeneralSetting("DeviceProperties", "").settingValue)
        ' A second click hides the columns again.
        list.tipoprop.PerformClick()
        Assert.False(grid.Columns.Contains("ToECU_IDAppColumn"))
        list.Hide()
    End Sub

    ''' <summary>Answers the input boxes that open, in turn, with texts (Nothing cancels).</summary>
    Private Shared Function AnswerInputBoxes(ByVal texts As Queue(Of String)) As Timer
        ' This timer keeps running until the caller stops it. Each tick, every visible input box
        ' takes the next text while any are left, so boxes that open one after another are all
        ' answered. A box left over when the queue is empty stays open.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType().Name = "frmCustomInputBox" AndAlso f.Visible AndAlso texts.Count > 0 Then
                                           Dim box As Object = f
                                           Dim text As String = texts.Dequeue()
                                           If text Is Nothing Then
                                               ' A Nothing answer presses _comandi_1. Otherwise the
                                               ' text goes into Testo and _comandi_0 is pressed.
                                               box._comandi_1.PerformClick()
                                           Else
                                               box.Testo.Text = text
                                               box._comandi_0.PerformClick()
                                           End If
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    <Fact>
    Public Sub ACanAddressOutOfRangeIsAskedAgainAndCancelMakesNoDevice()
        Dim vars As IxdeLioSharedVariablesClass = IxdeLio.Generico.SharedVars
        ' With SlaveMode off, an empty name and address 0 make TryCreateDevice ask for both
        ' through input boxes, as the answers show.
        vars.SlaveMode = False
        vars.ApplicationMenu = New DataSet
        vars.CommonMenu = New DataSet
        EvneZa.CaricaFileMenu("IxdeLio", vars.ApplicationMenu)
        EvneZa.CaricaFileMenu("MelsaVik", vars.CommonMenu)
        vars.MyRemotableDatabaseManagementInterfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
        vars.ECTDevicesXMLClassObj = New EvmeLor
        vars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(vars.MyRemotableDatabaseManagementInterfaceObj, Nothing, vars.MyAlterParameter, "test", False, False, False)
        ' The name, then 256 and 0 (refused: the address is 1 to 255), then Cancel.
        Dim texts As New Queue(Of String)({"SENSOR", "0x100", "0", Nothing})
        Dim answers As Timer = AnswerInputBoxes(texts)
        ' Cancel at the third address prompt makes it return False.
        Assert.False(DeviceManagement.DeviceFileOperations.TryCreateDevice("", 0, ""))
        answers.Stop()
        ' All four answers used means 0x100 (256) and 0 were each refused and asked again.
        Assert.Empty(texts)
        Assert.False(Directory.Exists(Path.GetDirectoryName(data.DeviceFile("SENSOR"))))
        ' Answered 255, the device is made with that address; a new name with a forbidden character is asked again.
        texts = New Queue(Of String)({"SEN$OR", "SENSOR", "0xFF"})
        answers = AnswerInputBoxes(texts)
        ' SEN$OR is refused and the name is asked again. Then 0xFF (255) is accepted, and 255 × 8
        ' = 2040 is the 0x7F8 checked below.
        Assert.True(DeviceManagement.DeviceFileOperations.TryCreateDevice("", 0, ""))
        answers.Stop()
        Dim device As New DataSet
        device.ReadXml(data.DeviceFile("SENSOR"))
        Assert.Equal("0x7F8", device.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
    End Sub

End Class
