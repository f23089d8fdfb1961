Imports System.IO
Imports System.Reflection
Imports CalneZa
Imports DorroLio
Imports Xunit

' The calibration editor (024): its settings, texts and calibration windows set up as its start
' does, in a data folder made like the README's; then one test a job.
Public Class DalmeTraStart
    Implements IDisposable

    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "ect-dt-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)

    Public Sub New()
        Dim source As String = Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data")
        Dim links As String() = {Path.Combine(source, "User"), Path.Combine(source, "templates")}
        For Each dir As String In Directory.GetDirectories(source, "*", SearchOption.AllDirectories)
            If Not links.Any(Function(l) dir.StartsWith(l)) Then Directory.CreateDirectory(dir.Replace(source, DataDir))
        Next
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            If Not links.Any(Function(l) file.StartsWith(l)) Then System.IO.File.Copy(file, file.Replace(source, DataDir))
        Next
        Process.Start("ln", "-s USER """ & Path.Combine(DataDir, "User") & """").WaitForExit()
        Environment.CurrentDirectory = DataDir
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".")
        CalibrationEditor.ApplicationModule.SettingsDataSet = New DataSet
        CalibrationEditor.ApplicationModule.CalibrationDataSet = New DataSet
        EvneZa.CaricaFileMenu("DalmeTra", CalibrationEditor.ApplicationModule.SettingsDataSet)
        EvneZa.CaricaFileMenu("MelsaVik", CalibrationEditor.ApplicationModule.CalibrationDataSet)
        CalibrationEditor.ApplicationModule.SharedData = New EvmeLor
        AppState.CalibrationGlobals.LanguageCode = "L" & AppState.CalibrationGlobals.LanguageId
        ' The profile shipped in the data folder (the registry's may name another test's).
        FileChangeNotifier.AppSettingsKeys.UserName = "DEFAULT"
        CalibrationEditor.ApplicationModule.InitializeImages()
        CalibrationEditor.ApplicationModule.ResetCalibrationState()
        ' The start's four calibration slots.
        ReDim AppState.CalibrationGlobals.Calibrations(3)
        ReDim AppState.CalibrationGlobals.CalibrationMenus(3)
        For i As Integer = 0 To 3
            AppState.CalibrationGlobals.Calibrations(i) = New TalvaLor.Calibration(0, Nothing, False, CalibrationEditor.ApplicationModule.SharedData, Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)
        Next
        AppState.CalibrationGlobals.CalibrationMenus(0) = New DalmeTra.CalibC(0, Nothing)
    End Sub

    ''' <summary>A designer control of the window (they are the window's own, not public).</summary>
    Public Shared Function Part(Of T)(ByVal window As DalmeTra.CalibC, ByVal name As String) As T
        Return CType(window.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(window), T)
    End Function

    Public Shared Function Setting(ByVal section As String, ByVal key As String) As String
        Return CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, section, key, False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = oldDir
        If oldPath IsNot Nothing Then RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        Directory.Delete(DataDir, True)
    End Sub
End Class

<CollectionDefinition("DalmeTra", DisableParallelization:=True)>
Public Class DalmeTraCollection
    Implements ICollectionFixture(Of DalmeTraStart)
End Class

<Collection("DalmeTra")>
Public Class DalmeTraTests
    Private ReadOnly window As DalmeTra.CalibC = AppState.CalibrationGlobals.CalibrationMenus(0)

    Public Sub New(ByVal start As DalmeTraStart)
    End Sub

    <Fact>
    Public Sub AlignmentButtonsTurnThe3DSplitAndKeepTheSetting()
        Dim split As SplitContainer = DalmeTraStart.Part(Of SplitContainer)(window, "SplitGridE3d")
        DalmeTraStart.Part(Of ToolStripButton)(window, "ButtonALV").PerformClick()
        Assert.Equal(Orientation.Vertical, split.Orientation)
        Assert.True(CalibrationEditor.ApplicationModule.Vertical3DAlignment)
        Assert.Equal("1", DalmeTraStart.Setting("Editor_3DChart_Alignment", "Vertical"))

        ' The profile is read through a cache keyed on the file's time, kept to the second.
        Threading.Thread.Sleep(1100)
        DalmeTraStart.Part(Of ToolStripButton)(window, "ButtonALH").PerformClick()
        Assert.Equal(Orientation.Horizontal, split.Orientation)
        Assert.False(CalibrationEditor.ApplicationModule.Vertical3DAlignment)
        Assert.Equal("0", DalmeTraStart.Setting("Editor_3DChart_Alignment", "Vertical"))
    End Sub

    <Fact>
    Public Sub ZoomBarScalesTheMapTree()
        DalmeTraStart.Part(Of TrackBar)(window, "trackBarZoom").Value = 150
        Assert.Equal("150%", DalmeTraStart.Part(Of Label)(window, "labelZoom").Text)
        Assert.Equal(1.5F, DalmeTraStart.Part(Of DevComponents.Tree.TreeGX)(window, "AlberoMappa").Zoom)
    End Sub

    <Fact>
    Public Sub OpenerListsTheDevicesOfTheDeviceFolder()
        ' A device made from the shipped template, as the device manager makes it.
        Dim deviceDir As String = Path.Combine("DEVICE", "ENGINE.DEV")
        Directory.CreateDirectory(deviceDir)
        File.Copy(Path.Combine("Templates", "template.XML"), Path.Combine(deviceDir, "ENGINE.XML"), True)
        CalibrationEditor.ApplicationModule.SharedData.LoadDeviceList(Nothing, Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, "TEST", False, False, False)
        Using opener As New DalmeTra.Opener(0)
            Dim devices As ComboBox = CType(GetType(DalmeTra.Opener).GetField("deviceList", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(opener), ComboBox)
            Assert.Equal(1, devices.Items.Count)
            Assert.StartsWith("ENGINE - ", CStr(devices.SelectedItem))
        End Using
    End Sub

    ''' <summary>The template's device with one 16-byte calibration table (a K1 constant at its start), selected in the window.</summary>
    Private Shared Sub UseCalibrationDevice()
        Dim device As New DataSet
        device.ReadXml(Path.Combine("Templates", "template.XML"))
        AddRow(device, "Groups", "ID=G1", "VarNameL0=Group", "VarNameL1=Group")
        AddRow(device, "CalibrationValues", "FactoryName=K1", "CalibrationTypeID=MAIN", "Address=0x1000", "VarNameL0=K1", "VarNameL1=K1", "DescL0=K1", "DescL1=K1", "Type=1", "NByte=2", "NByteSingleValue=2", "Signed=false",
               "Var_ScalingID=IDENTITY", "Var_Min=0", "Var_Max=65535", "Var_MinEdit=0", "Var_MaxEdit=65535", "Var_Format=0", "GroupID=G1", "Exportable=true", "OffsetByte=0", "OffsetBit=0", "NBit=0", "NBits=0", "SubType=0", "ASAPName=K1")
        AddRow(device, "MemoryMap", "XA_AMMStartAddress=0x1000", "XA_AMMStopAddress=0x100F", "XAV_SizeValue=16", "ID=TAB", "CalibrationType=1", "Counter=0", "ToDeviceVia=0", "Editable=true", "LearnEnable=false", "MaxShutDownTime=0", "FuelLearnValueSize=0", "mSecPauseAfterACK=0", "XA_FlashStartAddress=", "Binary_Format=true", "ReadableByApplication=true")
        AddRow(device, "CalibrationTypes", "ID=MAIN", "Category=1", "Address=0x1000")
        AddRow(device, "Microchip", "MC_LSBMSB=true")
        ' The other kinds of calibration object, none of them in this table.
        For Each kind As String In {"CalibrationLimits", "CalibrationCurves", "CalibrationMaps", "CalibrationSharedAxes", "CalibrationCuboids"}
            If Not device.Tables.Contains(kind) Then device.Tables.Add(kind)
            device.Tables(kind).Columns.Add("CalibrationTypeID")
        Next
        Directory.CreateDirectory(Path.Combine("DEVICE", "ENGINE.DEV"))
        device.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        CalibrationEditor.ApplicationModule.SharedData.LoadDeviceList(Nothing, Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, "TEST", False, False, False)
        ' As the window's opening leaves it: type 1 (main calibration), no notes.
        With AppState.CalibrationGlobals.Calibrations(0)
            .Device_selezionato_fullPathDeviceName = .CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(0)
            .BasicCalibrationInfo.TabelType = 0
            .Requested_Calibration_Type_assignment = 1
            .Notes = ""
        End With
    End Sub

    Private Shared Sub AddRow(ByVal data As DataSet, ByVal table As String, ByVal ParamArray values As String())
        If Not data.Tables.Contains(table) Then data.Tables.Add(table)
        Dim row As DataRow = data.Tables(table).NewRow()
        For Each value As String In values
            Dim parts As String() = value.Split("="c)
            If Not data.Tables(table).Columns.Contains(parts(0)) Then data.Tables(table).Columns.Add(parts(0), If(Boolean.TryParse(parts(1), Nothing), GetType(Boolean), If(Integer.TryParse(parts(1), Nothing), GetType(Integer), GetType(String))))
            row(parts(0)) = parts(1)
        Next
        data.Tables(table).Rows.Add(row)
    End Sub

    Private Shared Function Opened(ByVal file As String) As Byte()
        Assert.True(CalibrationFiles.CalibrationLoader.OpenCalibrationFile(0, "", False, Path.GetFullPath(file)))
        Return AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based.Take(AppState.CalibrationGlobals.Calibrations(0).BasicCalibrationInfo.num_bytes_tabella).ToArray()
    End Function

    <Fact>
    Public Sub CalibrationOpensFromTabAndSavesAsTabxAndBinByExtension()
        UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "   1   2   3   4   5   6   7   8" & vbCrLf & "   9  10  11  12  13  14  15  16" & vbCrLf)
        Dim expected As Byte() = Enumerable.Range(1, 16).Select(Function(b) CByte(b)).ToArray()
        Assert.Equal(expected, Opened("MAP.TAB"))
        Dim cancelled As Boolean
        App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("OUT.TABX"), False, cancelled)
        App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("OUT.BIN"), False, cancelled)
        Dim xml As New DataSet
        xml.ReadXml("OUT.TABX")
        Assert.Equal(expected, Convert.FromBase64String(CStr(xml.Tables("CDFA").Rows(0)("Data"))))
        Assert.Equal(expected, File.ReadAllBytes("OUT.BIN"))
    End Sub

    <Fact>
    Public Sub SaveAsAnUnknownExtensionWritesNoFile()
        UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "   1   2   3   4   5   6   7   8" & vbCrLf & "   9  10  11  12  13  14  15  16" & vbCrLf)
        Opened("MAP.TAB")
        Dim cancelled As Boolean
        App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("OUT.XYZ"), False, cancelled)
        Assert.False(File.Exists("OUT.XYZ"))
        Assert.False(cancelled)
    End Sub
End Class
