Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

' The log settings window (frmLog) that a log's start opens, answered as the user answers it.
Friend Module MelriZaLogSettingsWindow
    Friend Function Field(Of T As Control)(ByVal window As Form, ByVal name As String) As T
        Return CType(window.Controls.Find(name, True)(0), T)
    End Function

    ' Starts a timer that acts on the window once it has shown for a tick (its Load done; the start waits for it, modal).
    Friend Sub Answer(ByVal act As Action(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        Dim seen As Form = Nothing
        AddHandler timer.Tick, Sub()
                                   Dim window As Form = Application.OpenForms.OfType(Of MelriZa.frmLog)().FirstOrDefault(Function(f) f.Visible)
                                   If window Is Nothing OrElse window IsNot seen Then
                                       seen = window
                                       Return
                                   End If
                                   timer.Dispose()
                                   act(window)
                               End Sub
        timer.Start()
    End Sub

    Friend Sub Click(ByVal window As Form, ByVal button As String)
        Field(Of Button)(window, button).PerformClick()
    End Sub
End Module

' 027 MelriZa, the display program: the general log set up in its settings window, written to ETL
' and EBL with its marker column and a snapshot, and read back by the log reader.
Public Class MelriZaLogTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly folder As String

    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        AppContext.AppContext.ExportDataWindowEnabled = True
        ' The profile, as the start reads it where the registry names none.
        ClientHelpers.ClientUtilityModule.LastDeviceName = "DEFAULT"
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        ' No log of another test's left running: the start below starts one.
        MelriZa.LogService.CloseLog()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MelriZa.LogService.CloseLog()
        ApplicationRuntime.PollingModule.StopCommunication()
        MelriZaDisplayTests.ClosePages()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    ' The profile's folder with the profile (its settings) the data folder ships.
    Private Shared Sub Profile()
        Directory.CreateDirectory(LogFolder())
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "USER", "DEFAULT.USR", "DEFAULT.PDBX"), Path.Combine(LogFolder(), "DEFAULT.PDBX"))
    End Sub

    Private Shared Function LogFolder() As String
        Return Path.Combine("USER", ClientHelpers.ClientUtilityModule.LastDeviceName & ".USR")
    End Function

    <Fact>
    Public Sub SettingsWindowOkSavesAndStartsTheLogAndCancelNeither()
        Profile()
        Answer(Sub(window)
                   Field(Of CheckBox)(window, "MDF").Checked = False
                   Click(window, "OK_Button")
               End Sub)
        MelriZa.LogService.ToggleLog()
        Assert.True(MelriZa.LogService.IsLogging)
        ' The settings the log took, which Run starts the next log with.
        Assert.False(MelriZa.LogService.MemIOArr(0).formaSetupLog_MDF_Checked)
        MelriZa.LogService.ToggleLog()
        Assert.False(MelriZa.LogService.IsLogging)

        ' Cancel keeps them and starts nothing.
        Answer(Sub(window)
                   Field(Of CheckBox)(window, "MDF").Checked = True
                   Click(window, "Cancel_Button")
               End Sub)
        MelriZa.LogService.ToggleLog()
        Assert.False(MelriZa.LogService.IsLogging)
        Assert.False(MelriZa.LogService.MemIOArr(0).formaSetupLog_MDF_Checked)
    End Sub

    <Fact>
    Public Sub LogFolderThatCannotBeWrittenIsRefusedAndNothingSaved()
        ' The profile's log folder is a file.
        Directory.CreateDirectory("USER")
        File.WriteAllText(LogFolder(), "")
        Dim stayedOpen As Boolean
        Answer(Sub(window)
                   ' The refusal's message box, closed as the user closes it.
                   Dim closer As New Timer With {.Interval = 50}
                   AddHandler closer.Tick, Sub()
                                               For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().FullName.Contains("MessageBox")).ToList()
                                                   closer.Dispose()
                                                   box.Close()
                                               Next
                                           End Sub
                   closer.Start()
                   Field(Of TextBox)(window, "LogTime").Text = "7"
                   Click(window, "OK_Button")
                   stayedOpen = window.Visible
                   Click(window, "Cancel_Button")
               End Sub)
        MelriZa.LogService.ToggleLog()
        Assert.True(stayedOpen)
        Assert.False(MelriZa.LogService.IsLogging)
    End Sub

    ' Bytes put into the ECU's memory (the ECU stand-in's image file in the temp folder).
    Private Shared Sub WriteEcuMemory(ByVal address As Long, ByVal bytes() As Byte)
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Seek(address, SeekOrigin.Begin)
            image.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    ' A page with a measure of a device channel (1 byte at &H2000 through the ECU's static table),
    ' opened on line and its log enabled; returns the measure.
    Private Shared Function LoggedPageOnLine() As TalvaLor.CtrlWinClass
        MelriZaDisplayTests.WriteTemplateDevice()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        WriteEcuMemory(0, {0, 0, &H10, 0})
        WriteEcuMemory(&H1000, {0, 0, &H20, 0, 1, 0})
        WriteEcuMemory(&H2000, {42})

        Dim slot As Short = CalibrationTools.AllocateDisplaySlot()
        MelriZaCommonModule.ControlCache(slot) = New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        With MelriZaCommonModule.FormStates(slot)
            .Databasepath = "."
            .DatabaseName = "PAGE"
            .DatabaseExtension = ".WDB"
            .Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        End With
        CalibrationTools.CreateWindowForm(slot, 0, 0, 800, 600, Nothing, "", "", "PAGE", True, True)
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.ShowWindow()
        Dim base, model, device As String
        base = "" : model = "" : device = ""
        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("ENGINE", base, model, device)
        Dim state As MelriZa.DisplayFormStateClass = MelriZaCommonModule.FormStates(slot)
        Assert.True(state.setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, "ENGINE", AppContext.AppContext.DeviceCatalog))
        Dim expert As Boolean, key As String = ""
        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, expert, True, True, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, state.update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, "ENGINE", key)
        Dim id As Integer = CalibrationTools.NextControlId(slot)
        Dim measure As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = CalibrationTools.BuildTimestampedId(slot, id), .windowindex = slot, .ID = id, .tipo = MelriZa.enumDisplayObjectType.TIPO_MISURE, .CustomTitle = "RPM", .CtrlAggiornabile = True}
        measure.DbMis_set(base, model, device)
        measure.VarAddressAndSize.VarSource.StaticTableIndex = 0
        measure.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTable
        MelriZaCommonModule.ControlCache(slot).Add(measure.ID, measure)
        page.BuildControl(measure)
        MelriZaCommonModule.FormStates(slot).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        page.Modified = False
        page.OnFormClosing(Nothing, New FormClosingEventArgs(CloseReason.UserClosing, False))
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}

        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
        Dim opened As Integer = CalibrationTools.OpenDeviceWindow(".\PAGE.WDBX", True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, "")
        MelriZaCommonModule.ItemControllers(opened).HandlePopupCommand("WINEDITOR_POPUP_LOGENABLE")
        measure = Assert.Single(MelriZaCommonModule.ControlCache(opened).Values)
        CalibrationTools.RefreshUpdatableState()
        ApplicationRuntime.PollingModule.RefreshEnabledDeviceTables()
        For tick As Integer = 1 To 20
            MainWindow.MainWindowModule.RunUpdateCycle()
            Application.DoEvents()
            If measure.RisultatoUltimaLettura Then Exit For
        Next
        Assert.True(measure.RisultatoUltimaLettura)
        Return measure
    End Function

    ' The main window's poll for a while, as the program runs it.
    Private Shared Sub Poll(ByVal milliseconds As Integer)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While clock.ElapsedMilliseconds < milliseconds
            MainWindow.MainWindowModule.RunUpdateCycle()
            CalibrationTools.RefreshLoadedWindows()
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Sub Key(ByVal pressed As Keys)
        MelriZaCommonModule.MemoryLimit = 0
        MainWindow.MainWindowModule.HandleKeyDown(Nothing, New KeyEventArgs(pressed))
    End Sub

    <Fact>
    Public Sub LogWithAMarkerAndASnapshotIsWrittenToEtl()
        Profile()
        Dim measure As TalvaLor.CtrlWinClass = LoggedPageOnLine()
        Answer(Sub(window)
                   Field(Of CheckBox)(window, "ETL").Checked = True
                   Field(Of CheckBox)(window, "EBL").Checked = True
                   Field(Of CheckBox)(window, "MDF").Checked = False
                   Field(Of TextBox)(window, "LogTime").Text = "0.2"
                   Click(window, "OK_Button")
               End Sub)
        Key(Keys.F3)
        Assert.True(MelriZa.LogService.IsLogging)

        ' The ECU's channel 42, 43, then 44 with the marker on (Insert); a snapshot (Space).
        For row As Integer = 0 To 2
            WriteEcuMemory(&H2000, {CByte(42 + row)})
            If row = 2 Then Key(Keys.Insert)
            Poll(700)
        Next
        Key(Keys.Space)
        Key(Keys.F3)
        Assert.False(MelriZa.LogService.IsLogging)

        ' The ETL text: the titles, then one row a sample: its time from the first, its value, the MARKER.
        Dim lines As String() = File.ReadAllLines(Assert.Single(Directory.GetFiles(LogFolder(), "LOG*.ETL")))
        Dim titles As Integer = Array.FindIndex(lines, Function(l) l.StartsWith("Time ; RPM ;"))
        Assert.Contains("MARKER", lines(titles))
        Dim rows = lines.Skip(titles + 2).TakeWhile(Function(l) l.Contains(";")).Select(Function(l) l.Split(";"c).Select(Function(f) f.Trim()).ToArray()).ToList()
        Assert.True(rows.Count >= 6)
        Dim times As Double() = rows.Select(Function(r) Double.Parse(r(0), Globalization.CultureInfo.InvariantCulture)).ToArray()
        Assert.Equal(0, times(0))
        Assert.All(Enumerable.Range(1, times.Length - 1), Sub(r) Assert.True(times(r) - times(r - 1) >= 0.199))
        ' The marker off, then on from Insert to the end.
        Dim marker As String() = rows.Select(Function(r) r(2)).ToArray()
        Assert.Equal("0", marker(0))
        Assert.Equal("1", marker.Last())
        Assert.Equal(marker.Length, marker.TakeWhile(Function(m) m = "0").Count() + marker.SkipWhile(Function(m) m = "0").Count(Function(m) m = "1"))
        ' Both formats chosen were written; the snapshot is a log of its own.
        Assert.Single(Directory.GetFiles(LogFolder(), "LOG*.EBL"))
        Assert.Single(Directory.GetFiles(LogFolder(), "UNDEFINED*.EBL"))
    End Sub
End Class
