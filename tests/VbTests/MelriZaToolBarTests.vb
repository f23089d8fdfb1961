Imports System.IO
Imports Xunit
Imports App.KnobControl
Imports MainWindow
Imports MelriZaCommon

' 027 MelriZa, the display program: the main window's tool bar and keys (the communication line,
' the knobs F4, Ctrl+Tab between pages) and the options form, its settings read at the next start.
Public Class MelriZaToolBarTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly Main As MelriZa.frmMDI = AppContext.AppContext.MainForm

    Public Sub New(ByVal start As MelriZaMainWindow)
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))).FullName
        AppContext.AppContext.ExportDataWindowEnabled = True
        MelriZaCommonModule.FormStates = {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        App.DeviceStatus.CalibrationTools.currentActivePageNO = -1
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
    End Sub

    ' The line closed and the pages closed, their changes dropped, for the tests that follow.
    Public Sub Dispose() Implements IDisposable.Dispose
        ApplicationRuntime.PollingModule.StopCommunication()
        MelriZaDisplayTests.ClosePages()
        App.DeviceStatus.CalibrationTools.currentActivePageNO = -1
        Environment.CurrentDirectory = Path.GetDirectoryName(Environment.CurrentDirectory)
    End Sub

    ' The main window's update ticks (its timer) until the line is in the state asked; a request waits for the next tick.
    Private Shared Function TickUntilLine(ByVal online As Boolean) As Boolean
        For tick As Integer = 1 To 50
            MainWindowModule.RunUpdateCycle()
            If MelriZaCommonModule.IsGridVisible = online Then Return True
            Threading.Thread.Sleep(20)
        Next
        Return False
    End Function

    <Fact>
    Public Sub CommunicationLineButtonSwitchesTheLineAndThePolling()
        Assert.False(MelriZaCommonModule.IsGridVisible)
        Main.CommunicationLine.PerformClick()
        ' Pressed once until the next tick has carried the request out.
        Assert.False(Main.CommunicationLineEnabled)
        Assert.True(TickUntilLine(True))
        Assert.True(AppContext.AppContext.Devices(0).Connected)
        Assert.True(Main.CommunicationLineEnabled)
        MainWindowModule.RunUpdateCycle()
        Assert.Equal(ApplicationRuntime.PollingModule.GetFastPollPeriod(), MainWindowModule.UpdateIntervalMs)
        ' On line, a page opened shows the knob and alarm commands.
        MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Assert.True(Main.PotCommandVisible)
        Assert.True(Main.AlarmCommand.Visible)

        Main.CommunicationLine.PerformClick()
        Assert.True(TickUntilLine(False))
        Assert.False(AppContext.AppContext.Devices(0).Connected)
        Assert.Equal(4S, ApplicationRuntime.PollingModule.CommState)
        MainWindowModule.RunUpdateCycle()
        Assert.Equal(ApplicationRuntime.PollingModule.SetSlowPollPeriod(), MainWindowModule.UpdateIntervalMs)
    End Sub

    <Fact>
    Public Sub F4AndTheKnobButtonSwitchTheKnobsWhileAPageIsOpen()
        KnobController.IsCommunicating = False
        ' No page open: the function keys do nothing.
        MainWindowModule.HandleKeyDown(Main, New KeyEventArgs(Keys.F4))
        Assert.False(KnobController.IsCommunicating)

        MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        ' The keys' 100 ms repeat guard.
        Threading.Thread.Sleep(150)
        MainWindowModule.HandleKeyDown(Main, New KeyEventArgs(Keys.F4))
        Assert.True(KnobController.IsCommunicating)
        Assert.EndsWith(": On", Main.PotCommandText)
        Main.PotCommand.PerformClick()
        Assert.False(KnobController.IsCommunicating)
        Assert.False(Main.PotCommandText.EndsWith(": On"))
    End Sub

    <Fact>
    Public Sub CtrlTabShowsTheNextTabsPageAndWrapsToTheFirstTab()
        Dim strip As DevComponents.DotNetBar.SuperTabStrip = MainWindowModule.MainTabStrip
        Dim tabs As New List(Of DevComponents.DotNetBar.SuperTabItem)
        Dim pages As New List(Of Integer)
        Try
            ' Two tabs, a page on each, as the workspace lays them out.
            For Each name As String In {"ONE", "TWO"}
                Dim tab As New DevComponents.DotNetBar.SuperTabItem With {.Name = name, .Text = name}
                tabs.Add(tab)
                strip.Tabs.Add(tab)
                AppContext.AppContext.AddPageContainer(name)
                strip.SelectedTab = tab
                pages.Add(MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE" & name))
            Next
            strip.SelectedTab = tabs(0)
            MainWindowModule.AdvanceToNextTab()
            Assert.Equal("TWO", MelriZa.ActiveWindowProvider.GetActivePageKey())
            Assert.False(MelriZaCommonModule.ItemControllers(pages(0)).Shown)
            Assert.True(MelriZaCommonModule.ItemControllers(pages(1)).Shown)
            ' From the last tab to the first.
            MainWindowModule.AdvanceToNextTab()
            Assert.Same(strip.Tabs(0), strip.SelectedTab)
        Finally
            For Each item As DevComponents.DotNetBar.SuperTabItem In tabs
                strip.Tabs.Remove(item)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The settings and descriptor-type windows take their texts from the shipped lang/MelriZa.SDBX, here in English.
    ''' </summary>
    <Fact>
    Public Sub SettingsAndDescriptorTypeWindowsShowTheirTexts()
        Dim previous As DataSet = AppContext.AppContext.LanguageData
        AppContext.AppContext.LanguageData = New DataSet
        AppContext.AppContext.LanguageData.ReadXml(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "lang", "MelriZa.SDBX"))
        MelriZaCommonModule.OperatorName = "L1"
        Try
            Using options As New MelriZa.frmSetCom()
                options.Show()
                Assert.Equal({"Settings", "Enable learn", "External knobs", "Cancel"}, {options.Text, options.learnEnable.Text, options.Serial.Text, options.ButtonCancel.Text})
            End Using
            Using choice As New MelriZa.frmDescriptorType(" (CAL, M1)", 1) With {.MyDb = New DataSet}
                choice.Show()
                Assert.Equal({"Descriptor type (CAL, M1)", "Cancel"}, {choice.Text, choice.Cancel_Button.Text})
            End Using
        Finally
            AppContext.AppContext.LanguageData = previous
        End Try
    End Sub

    <Fact>
    Public Sub OptionsSavedAreReadAtTheNextStart()
        ' The profile the options are kept in, as the data folder ships it.
        Dim profile As String = Path.Combine("User", "DEFAULT.USR")
        Directory.CreateDirectory(profile)
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "USER", "DEFAULT.USR", "DEFAULT.PDBX"), Path.Combine(profile, "DEFAULT.PDBX"))
        Dim previous() As Integer = {MelriZaCommonModule.LearnEnabled, KnobController.ConnectionMode, KnobController.TcpPort}
        ClientHelpers.ClientUtilityModule.LastDeviceName = "DEFAULT"
        Try
            For Each port As String In {"5000", "80"}
                Using options As New MelriZa.frmSetCom()
                    options.Show()
                    options.learnEnable.Checked = True
                    options.tcptype.Checked = True
                    options.TCPPORT.Text = port
                    options.ButtonOk.PerformClick()
                End Using
                ' The next start, with the values the program starts with.
                MelriZaCommonModule.LearnEnabled = 0
                KnobController.ConnectionMode = 0
                KnobController.TcpPort = 0
                MelriZa.StartupModule.LoadOptions()
                Assert.Equal(1, MelriZaCommonModule.LearnEnabled)
                Assert.Equal(1, KnobController.ConnectionMode)
                ' A port outside 1024-49151 is kept as the knob box's 2020.
                Assert.Equal(If(port = "80", 2020, 5000), KnobController.TcpPort)
            Next
        Finally
            MelriZaCommonModule.LearnEnabled = previous(0)
            KnobController.ConnectionMode = previous(1)
            KnobController.TcpPort = previous(2)
        End Try
    End Sub

    ' A start with the persistent logger's backup set and no workspace folder (the current folder
    ' has none) still ends: the tool bar enabled, the first load done, the update timer started.
    <Fact>
    Public Sub StartWithABackupButNoWorkspaceFolderStillEnablesTheWindow()
        Dim timer As Timer = MainWindowModule.UpdateTimer
        timer.Dispose()
        AppContext.AppContext.FormFirstLoaded = False
        Main.MainToolStrip.Enabled = False
        CalneZa.BriraLix.SetFreezeRayStatus(True)
        Try
            GetType(Form).GetMethod("OnShown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, {EventArgs.Empty})
        Finally
            CalneZa.BriraLix.SetFreezeRayStatus(False)
        End Try
        Assert.True(Main.MainToolStrip.Enabled)
        Assert.True(AppContext.AppContext.FormFirstLoaded)
        Assert.NotSame(timer, MainWindowModule.UpdateTimer)
    End Sub

    ' Escape leaves the options as Cancel does: the port chosen in the list is not kept.
    <Fact>
    Public Sub EscapeDropsThePortChosenInTheOptions()
        Dim stored As Integer
        Integer.TryParse(AppContext.AppContext.GeneralSettings.GetGeneralSetting("SerialPortAddress", "0").settingValue, stored)
        Using options As New MelriZa.frmSetCom()
            options.Show()
            ' What the port list's selection of the next port does.
            options.Gestione_frmSetCom_CHANGE_COM(stored + 1)
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(options, {New KeyEventArgs(Keys.Escape)})
            Assert.False(options.Visible)
        End Using
        Assert.Equal(stored, MelriZaCommonModule.ComPort)
    End Sub

    <Fact>
    Public Sub SearchBoxSelectsTheControlWhoseTitleMatches()
        ' Two texts on a page, as the editor's popup places them; one titled RPM.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        For Each point As Point In {New Point(43, 21), New Point(91, 61)}
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, point.X, point.Y, 0))
            page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        Next
        Dim texts As List(Of TalvaLor.CtrlWinClass) = MelriZaCommonModule.ControlCache(page.FormIndex).Values.OrderBy(Function(c) c.posx).ToList()
        texts(1).CustomTitle = "RPM"
        Dim found As Boolean
        For Each pattern As String In {"rp*", "text"}
            MainWindowModule.SearchControls(pattern, New KeyEventArgs(Keys.Enter), found)
            Assert.True(found)
            Assert.Equal({pattern = "text", pattern = "rp*"}, texts.Select(Function(c) c.Selected).ToArray())
        Next
        ' No control matches: nothing found, the selection kept.
        MainWindowModule.SearchControls("SPEED", New KeyEventArgs(Keys.Enter), found)
        Assert.False(found)
        Assert.True(texts(0).Selected)
    End Sub

    ' Bytes put into and read from the ECU's memory (the ECU stand-in's image file in the temp folder).
    Friend Shared Function EcuMemory(ByVal address As Long, Optional ByVal bytes() As Byte = Nothing) As Byte
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            image.Seek(address, SeekOrigin.Begin)
            If bytes IsNot Nothing Then image.Write(bytes, 0, bytes.Length) : Return 0
            Return CByte(Math.Max(image.ReadByte(), 0))
        End Using
    End Function

    <Fact>
    Public Sub F5CountsTheLearnVersionInTheEcuOnlyWithLearnEnabled()
        ' A device of the template with a calibration (memory map row) whose learn version counter,
        ' its enable address, is the static table's entry 0.
        Dim templateFile As String = Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML")
        Dim device As New DataSet()
        device.ReadXml(templateFile, XmlReadMode.ReadSchema)
        device.Tables("MemoryMap").Rows(0)("LearnEnable") = True
        device.Tables("MemoryMap").Rows(0)("XA_EnableAddress") = "*0"
        Directory.CreateDirectory(Path.Combine("DEVICE", "ENGINE.DEV"))
        device.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        ' The ECU: static table at &H1000 (its start at address 0), entry 0 a 1-byte counter at &H2000.
        EcuMemory(0, {0, 0, &H10, 0})
        EcuMemory(&H1000, {0, 0, &H20, 0, 1, 0})
        EcuMemory(&H2000, {0})

        ' A page with a measure of the device, the line open.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim base, model, name As String
        base = "" : model = "" : name = ""
        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("ENGINE", base, model, name)
        Dim measure As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = App.DeviceStatus.CalibrationTools.BuildTimestampedId(slot, 1), .windowindex = slot, .ID = 1, .tipo = MelriZa.enumDisplayObjectType.TIPO_MISURE, .CtrlAggiornabile = True, .AbilitatoAllaComunicazione = True}
        measure.DbMis_set(base, model, name)
        MelriZaCommonModule.ControlCache(slot).Add(measure.ID, measure)
        MelriZaCommonModule.ItemControllers(slot).BuildControl(measure)
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
        App.DeviceStatus.CalibrationTools.SelectLearnDatabase()

        Dim previous As Integer = MelriZaCommonModule.LearnEnabled
        Try
            MelriZaCommonModule.LearnEnabled = 0
            MainWindowModule.HandleKeyDown(Main, New KeyEventArgs(Keys.F5))
            Assert.Equal(0, EcuMemory(&H2000))
            MelriZaCommonModule.LearnEnabled = 1
            For Each expected As Byte In {1, 2, 0}
                Threading.Thread.Sleep(150)
                MainWindowModule.HandleKeyDown(Main, New KeyEventArgs(Keys.F5))
                Assert.Equal(expected, EcuMemory(&H2000))
            Next
        Finally
            MelriZaCommonModule.LearnEnabled = previous
            ' The learn device is one of this test's folder.
            App.DeviceStatus.CalibrationTools.CalibrationDeviceName = ""
        End Try
    End Sub
End Class
