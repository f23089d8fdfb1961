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
        Process.Start("ln", "-s Templates """ & Path.Combine(DataDir, "templates") & """").WaitForExit()
        Environment.CurrentDirectory = DataDir
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".")
        CalibrationEditor.ApplicationModule.SettingsDataSet = New DataSet
        CalibrationEditor.ApplicationModule.CalibrationDataSet = New DataSet
        EvneZa.CaricaFileMenu("DalmeTra", CalibrationEditor.ApplicationModule.SettingsDataSet)
        EvneZa.CaricaFileMenu("MelsaVik", CalibrationEditor.ApplicationModule.CalibrationDataSet)
        CalibrationEditor.ApplicationModule.SharedData = New EvmeLor
        CalibrationEditor.ApplicationModule.DeviceScanner = New TalvaLor.ECTScanForDevice
        CalibrationEditor.ApplicationModule.CalibrationEditor = New TalvaLor.CalibrationModifier(Nothing, AppWindowState.CalibrationProgressMonitor.EditorWindowName, 1)
        AppState.CalibrationGlobals.LanguageCode = "L" & AppState.CalibrationGlobals.LanguageId
        ' The profile shipped in the data folder (the registry's may name another test's).
        FileChangeNotifier.AppSettingsKeys.UserName = "DEFAULT"
        CalibrationEditor.ApplicationModule.GpsSettings = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "DalmeTra")
        CalibrationEditor.ApplicationModule.InitializeImages()
        CalibrationEditor.ApplicationModule.Carica_PermettiRampe()
        CalibrationEditor.ApplicationModule.ResetCalibrationState()
        ' The start's four calibration slots.
        ReDim AppState.CalibrationGlobals.Calibrations(3)
        ReDim AppState.CalibrationGlobals.CalibrationMenus(3)
        For i As Integer = 0 To 3
            AppState.CalibrationGlobals.Calibrations(i) = New TalvaLor.Calibration(0, Nothing, False, CalibrationEditor.ApplicationModule.SharedData, Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)
        Next
        ' Two calibration windows with their tool bars, each in a form as in the main window, no compare (as the window module opens them).
        For i As Integer = 0 To 1
            AppState.CalibrationGlobals.CalibrationMenus(i) = New DalmeTra.CalibC(i, Nothing)
            Call New Form().Controls.Add(AppState.CalibrationGlobals.CalibrationMenus(i))
            AppState.CalibrationGlobals.CalibrationMenus(i).ConfiguraBarra()
            AppState.CalibrationGlobals.Calibrations(i).finestra_confronto = -1
        Next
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

    <Fact>
    Public Sub CalibrationOpensFromTabAndSavesAsTabxBinAndS19ByExtension()
        ' The table's 16 bytes are all described (its last two the checksum, 0 as the words' XOR is).
        DalmeTraDevice.UseCalibrationDevice(checksum:=True)
        File.WriteAllText("MAP.TAB", "   1   2   3   4   5   6   7   8" & vbCrLf & "   9  10  11  12   2  14   0   0" & vbCrLf)
        Dim expected As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 2, 14, 0, 0}
        Assert.Equal(expected, DalmeTraDevice.Opened("MAP.TAB"))
        ' Each saved file, opened again through File open (with no question), holds the same table.
        For Each saved As String In {"OUT.TABX", "OUT.BIN", "OUT.S19"}
            Dim cancelled As Boolean
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath(saved), False, cancelled)))
            Dim reopened As Byte() = Nothing
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() reopened = DalmeTraDevice.Opened(saved)))
            Assert.Equal(expected, reopened)
        Next
        Dim xml As New DataSet
        xml.ReadXml("OUT.TABX")
        Assert.Equal(expected, Convert.FromBase64String(CStr(xml.Tables("CDFA").Rows(0)("Data"))))
        Assert.Equal(expected, File.ReadAllBytes("OUT.BIN"))
        ' One S1 record of the 16 bytes at the table's address 0x1000.
        Assert.Contains(File.ReadAllLines("OUT.S19"), Function(l) l.StartsWith("S1131000"))
    End Sub

    <Fact>
    Public Sub SaveAsAnUnknownExtensionWritesNoFile()
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "   1   2   3   4   5   6   7   8" & vbCrLf & "   9  10  11  12  13  14  15  16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Dim cancelled As Boolean
        App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, Path.GetFullPath("OUT.XYZ"), False, cancelled)
        Assert.False(File.Exists("OUT.XYZ"))
        Assert.False(cancelled)
    End Sub
    <Fact>
    Public Sub StartPanelListsTheRecentCalibrationsNewestFirst()
        ' The recent calibrations a session left in the profile's workspace folder.
        Dim recent As New DataSet("CalibrationEditorRecentWorkspaces")
        Dim rows As DataTable = recent.Tables.Add("CalibrationContents")
        For Each column As String In {"Date", "Category", "DeviceName", "DeviceDescription", "Mode", "CalibrationName", "CalibrationType", "CalibrationIndex", "CalibrationObjectIndex"}
            rows.Columns.Add(column, If(column = "Date", GetType(Date), GetType(String)))
        Next
        rows.Rows.Add(New Date(2026, 1, 1), "1", "ENGINE", "New device", "0", Path.GetFullPath("OLD.TAB"), "MAIN", "0", "0")
        rows.Rows.Add(New Date(2026, 2, 1), "1", "ENGINE", "New device", "0", Path.GetFullPath("NEW.TAB"), "MAIN", "0", "0")
        Directory.CreateDirectory(Path.Combine("USER", "DEFAULT.USR", "Workspace"))
        recent.WriteXml(Path.Combine("USER", "DEFAULT.USR", "Workspace", "CalibrationEditorRecentWorkspaces"), XmlWriteMode.WriteSchema)
        Try
            ' The start shows the start panel instead of the Opener, with the list.
            Assert.True(CalibrationWorkspace.WorkspaceStorage.HasRecentWorkspaces())
            Using start As New DalmeTra.Start
                start.SetOptions(0)
                Dim list As ListBox = CType(GetType(DalmeTra.Start).GetField("recentList", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(start), ListBox)
                Assert.Equal({"NEW.TAB", "OLD.TAB"}, list.Items.Cast(Of String).Select(Function(item) item.Split(" "c)(0)))
                Assert.Equal(0, list.SelectedIndex)
            End Using
        Finally
            File.Delete(Path.Combine("USER", "DEFAULT.USR", "Workspace", "CalibrationEditorRecentWorkspaces"))
        End Try
    End Sub

    <Fact>
    Public Sub AFullRecentListDropsItsOldestCalibrationForTheOneOpened()
        ' Ten recent calibrations, January to October, then MAP.TAB opened and the workspace exported.
        Dim recent As New DataSet("CalibrationEditorRecentWorkspaces")
        Dim rows As DataTable = recent.Tables.Add("CalibrationContents")
        For Each column As String In {"Date", "Category", "DeviceName", "DeviceDescription", "Mode", "CalibrationName", "CalibrationType", "CalibrationIndex", "CalibrationObjectIndex"}
            rows.Columns.Add(column, If(column = "Date", GetType(Date), If(column = "Category" Or column = "Mode", GetType(Integer), GetType(String))))
        Next
        For month As Integer = 1 To 10
            rows.Rows.Add(New Date(2026, month, 1), 1, "ENGINE", "New device", 0, "M" & month & ".TAB", "MAIN", "0", "0")
        Next
        Dim file As String = Path.Combine("USER", "DEFAULT.USR", "Workspace", "CalibrationEditorRecentWorkspaces")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        recent.WriteXml(file, XmlWriteMode.WriteSchema)
        DalmeTraDevice.UseCalibrationDevice()
        System.IO.File.WriteAllText("MAP.TAB", "1 2 3 4 5 6 7 8 9 10 11 12 13 14 15 16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        Dim loaded As Boolean = AppState.CalibrationGlobals.Calibrations(0).FormLoaded
        AppState.CalibrationGlobals.Calibrations(0).FormLoaded = True
        ' The export's folder, as the start makes it (fixed by the process's first call: another test's may be gone).
        Directory.CreateDirectory(EvneZa.Directory_Workspaces_ECT())
        ' As the start raises it once the window is open.
        CalibrationWorkspace.WorkspaceStorage.ExportPending = True
        Try
            CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            Dim written As New DataSet
            written.ReadXml(file)
            Dim names As String() = written.Tables("CalibrationContents").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CalibrationName"))).ToArray()
            Assert.Equal(10, names.Length)
            Assert.DoesNotContain("M1.TAB", names)
            Assert.Contains("M10.TAB", names)
            Assert.Contains(names, Function(n) n.EndsWith("MAP.TAB"))
        Finally
            AppState.CalibrationGlobals.Calibrations(0).FormLoaded = loaded
            CalibrationWorkspace.WorkspaceStorage.ExportPending = False
            System.IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' The notices the editor sent (to the main menu's message window, found as the main menu runs)
    ''' while action ran, handed to the main menu's receiver as its window gets them: WM_COPYDATA,
    ''' wParam the notice, lParam the block the user32 stand-in copied into its shared area (its
    ''' next free offset first, the blocks from 8 on, each its COPYDATASTRUCT and data), then the
    ''' main menu's timer.
    ''' </summary>
    Private Shared Sub Notified(ByVal receiver As ECTMainMenu.ClsWindowMessaging, ByVal notice As Integer, ByVal action As Action)
        Dim nextFree As Func(Of Integer) = Function()
                                               Using area As New FileStream(Path.Combine(Path.GetTempPath(), "user32-copydata.bin"), FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite)
                                                   Dim word(3) As Byte
                                                   area.Read(word, 0, 4)
                                                   Return Math.Max(8, BitConverter.ToInt32(word, 0))
                                               End Using
                                           End Function
        Dim at As Integer = nextFree()
        Assert.Equal({}, DalmeTraDevice.Answered(action))
        ' A notice was sent (the area starts again at 8 once full).
        Dim after As Integer = nextFree()
        Assert.NotEqual(at, after)
        If after < at Then at = 8
        Dim block As New IntPtr(&H30000000L + at)
        GetType(ECTMainMenu.ClsWindowMessaging).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(receiver, {Message.Create(receiver.Handle, &H4A, New IntPtr(notice + 2), block)})
        GetType(MainMenuForm).GetMethod("MonitorTimer_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New MainMenuForm, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Behind the key (the main page's right set in the key the line read): the Opener's ECU page of a
    ''' device whose table stands in the ECU stand-in shows the ECU's values, a cell stepped up and
    ''' applied is written into the ECU, and the editor's notices give the main menu one session of
    ''' the table with that change as its undo step, which closing the window ends.
    ''' </summary>
    <Fact>
    Public Sub AnEcuPageChangedBehindTheKeyReachesTheEcuAndTheMainMenusSession()
        DalmeTraDevice.UseCalibrationDevice()
        ' The ECU: its static table (its start at address 0) without the calibration's password word (entry 133), and the table's 16 bytes at 0x1000.
        ZenteVexTests.EcuMemory(0, 4, {0, 0, &H40, 0})
        ZenteVexTests.EcuMemory(&H4000 + 133 * 6, 6, {0, 0, 0, 0, 0, 0})
        ZenteVexTests.EcuMemory(&H1000, 16, Enumerable.Range(21, 16).Select(Function(b) CByte(b)).ToArray())
        ' The main menu: running (a program of its name), its message window, texts, line and device list.
        Dim mainMenu As Process = MainMenuTests.StartMainMenu(".")
        Dim receiver As ECTMainMenu.ClsWindowMessaging = MainMenuTests.messaging
        CalibrationEditing.CalibrationEditorModule.Sessions.Clear()
        Resources2.LanguageHelper.MainMenuData = New DataSet
        Resources2.LanguageHelper.CommonMenuData = New DataSet
        EvneZa.CaricaFileMenu("ECTMainMenu", Resources2.LanguageHelper.MainMenuData)
        EvneZa.CaricaFileMenu("MelsaVik", Resources2.LanguageHelper.CommonMenuData)
        EctAppLauncher.ToolLauncher.LoadLanguageSetting()
        EctMain.MainMenuStartup.GeneralSettings = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ECTMainMenuTests")
        EctMain.MainMenuStartup.ServerNodes = TalvaLor.EvneZa.GetIps(False)
        EctMain.MainMenuStartup.ExtraFilePaths = New List(Of String) From {"CAN", "K-LINE", "ETHERNET"}
        EctMain.MainMenuStartup.SharedData = CalibrationEditor.ApplicationModule.SharedData
        EctMain.MainMenuStartup.CalibrationEditor = New TalvaLor.CalibrationModifier(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", 2)
        ' A window as the main window opens one for a new main calibration, its line to the ECU stand-in open.
        Dim window As New DalmeTra.CalibC(2, Nothing)
        Call New Form().Controls.Add(window)
        AppState.CalibrationGlobals.CalibrationMenus(2) = window
        window.ConfiguraBarra()
        Dim key(31) As Byte
        With AppState.CalibrationGlobals.Calibrations(2)
            .FormLoaded = True
            .Requested_Calibration_Type_assignment = 1
            .default_Calibration_Type = 1
            .finestra_confronto = -1
            .BasicCalibrationInfo.TabelType = 1
            Assert.True(.ECTCommObj.SCO_InitComunicazione("tests"))
            .ComunicazioneInizializzata = True
            ' Behind the key: the main page's right set in the key the line read.
            Assert.True(.ECTCommObj.SCO_LeggiAutorizzazioni(key, False))
            key(0) = 1
        End With
        AppState2.CalibrationEditorModule.IsOnline = True
        Try
            Using opener As New DalmeTra.Opener(2)
                CType(GetType(DalmeTra.Opener).GetField("fromEcu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(opener), RadioButton).Checked = True
                opener.Show()
                Notified(receiver, 1000, Sub() CType(GetType(DalmeTra.Opener).GetProperty("okButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(opener), Button).PerformClick())
            End Using
            ' The map's values as the ECU holds them (row 0 and column 0 its breakpoints).
            DalmeTraGridTests.SelectMap(2)
            Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
            Assert.Equal({"28", "29", "30"}, grid.Rows(1).Cells.Cast(Of DataGridViewCell).Skip(1).Select(Function(c) CStr(c.Value)))
            Dim session As CalibrationEditing.CalibrationEditorModule.CalibrationSession = CalibrationEditing.CalibrationEditorModule.Sessions.Single()
            Assert.Equal("ENGINE", New String(session.EditData.FullDeviceName).Trim())
            Assert.Equal("MAIN", New String(session.EditData.Descriptor).Trim())
            Assert.Equal(&H1000UL, session.EditData.CalibrationStartAddress)
            Assert.Equal(AppState.CalibrationGlobals.Calibrations(2).BasicCalibrationInfo.num_bytes_tabella, session.EditData.CalibrationSize)

            ' The editor's line again: the main menu's own, opened and closed in this one process, closed the ECU stand-in's.
            Assert.True(AppState.CalibrationGlobals.Calibrations(2).ECTCommObj.SCO_InitComunicazione("tests"))
            ' The first value stepped up (the + key) and applied: into the ECU, and the main menu's undo step.
            grid.CurrentCell = grid.Rows(1).Cells(1)
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Add)})))
            Notified(receiver, 1300, Sub() GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window.ToolStripVettore, {New ToolStripItemClickedEventArgs(window.ToolStripVettore.Items("BUTTON08"))}))
            Assert.Equal(CByte(29), ZenteVexTests.EcuMemory(&H1007, 1)(0))
            Dim change As EvneZa.ModifiedByteInfo = session.UndoSteps.Single().GetChanges().Single()
            Assert.Equal({7, 28, 29}, {change.offset, change.valueBefore, change.valueAfter})
            Assert.True(session.Modified)

            ' Closing the window releases the table: the session ends.
            Notified(receiver, 1100, Sub() window.Closemenu2.PerformClick())
            Assert.Empty(CalibrationEditing.CalibrationEditorModule.Sessions)
        Finally
            key(0) = 0
            AppState2.CalibrationEditorModule.IsOnline = False
            AppState.CalibrationGlobals.Calibrations(2).FormLoaded = False
            AppState.CalibrationGlobals.Calibrations(2).ECTCommObj.SCO_ChiudiServerComunicazione()
            CalibrationEditing.CalibrationEditorModule.Sessions.Clear()
            mainMenu.Kill()
        End Try
    End Sub
End Class
