Imports System.IO
Imports CalneZa
Imports DorroLio
Imports EctMain
Imports EctAppLauncher
Imports ProfileManagement
Imports WorkspaceFiles
Imports Resources2
Imports CalibrationEditing
Imports RemoteDeviceManagementInterface
Imports Xunit

' The main menu (011): its start as My.Application does it, once, in a data folder made like the
' README's (the shipped data, registry Path ".", the folder current); then one test a job.
Public Class MainMenuStart
    Implements IDisposable

    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "ect-mm-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly oldPath As Object = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)

    ''' <summary>Copies the shipped data folder (011_DeviceAssignment/data) into folder, as the README makes it.</summary>
    Public Shared Sub CopyShippedData(ByVal folder As String)
        Dim source As String = Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data")
        ' User and templates are links to USER and Templates: they are made again, not copied.
        Dim links As String() = {Path.Combine(source, "User"), Path.Combine(source, "templates")}
        For Each dir As String In Directory.GetDirectories(source, "*", SearchOption.AllDirectories)
            If Not links.Any(Function(l) dir.StartsWith(l)) Then Directory.CreateDirectory(dir.Replace(source, folder))
        Next
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            If Not links.Any(Function(l) file.StartsWith(l)) Then System.IO.File.Copy(file, file.Replace(source, folder))
        Next
        Process.Start("ln", "-s USER """ & Path.Combine(folder, "User") & """").WaitForExit()
        Process.Start("ln", "-s Templates """ & Path.Combine(folder, "templates") & """").WaitForExit()
    End Sub

    Public Sub New()
        CopyShippedData(DataDir)
        Environment.CurrentDirectory = DataDir
        EcuServerRegistry.WriteDataPath(".")
        MainMenuStartup.GeneralSettings = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, "ECTMainMenuTests")
        LanguageHelper.MainMenuData = New DataSet
        LanguageHelper.CommonMenuData = New DataSet
        EvneZa.CaricaFileMenu("ECTMainMenu", LanguageHelper.MainMenuData)
        EvneZa.CaricaFileMenu("MelsaVik", LanguageHelper.CommonMenuData)
        ' Clients tested before (device panes, tools' starts) leave the device-database client channel registered in this process.
        Dim client = Runtime.Remoting.Channels.ChannelServices.GetChannel("EFIECTXMLClient")
        If client IsNot Nothing Then Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(client)
        RemotingHost.RemotingServerModule.StartRemotingServer()
        Call New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass().InitRemoting(MainMenuStartup.RemoteDeviceManager)
        MainMenuStartup.SharedData = New EvmeLor
        ProfileModule.LoadProfileTable()
        ToolLauncher.EnableAllTools()
        ToolLauncher.LoadLanguageSetting()
        ProfileModule.InitializeCurrentUser()
        MainMenuStartup.MainDirTempFile = UCase(EvneZa.GET_Directory_Data_ECT("") & "\maindir.tmp")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = oldDir
        If oldPath IsNot Nothing Then RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        Directory.Delete(DataDir, True)
    End Sub

    ''' <summary>
    ''' Answers the next input box with text, or the next message box with Yes, from the
    ''' window loop the dialog runs.
    ''' </summary>
    Public Shared Sub AnswerNextDialog(ByVal text As String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "frmCustomInputBox" Then
                                           timer.Stop()
                                           Dim box As Object = f
                                           box.Testo.Text = text
                                           box._comandi_0.PerformClick()
                                           Exit For
                                       ElseIf f.Modal AndAlso text = "Yes" Then
                                           timer.Stop()
                                           f.DialogResult = DialogResult.Yes
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub
End Class

<CollectionDefinition("MainMenu", DisableParallelization:=True)>
Public Class MainMenuCollection
    Implements ICollectionFixture(Of MainMenuStart)
End Class

<Collection("MainMenu")>
Public Class MainMenuTests

    Private ReadOnly start As MainMenuStart

    Public Sub New(ByVal start As MainMenuStart)
        Me.start = start
    End Sub

    Private Function ProfileDir(ByVal name As String) As String
        Return Path.Combine(start.DataDir, "USER", name & ".USR")
    End Function

    <Fact>
    Public Sub AProfileIsCreatedDuplicatedRenamedAndDeleted()
        Dim profiles As New ProfileSelection.ProfileSelectionForm
        profiles.CreateProfile("TESTA")
        Assert.True(File.Exists(Path.Combine(ProfileDir("TESTA"), "TESTA.PDBX")))
        Assert.Equal("TESTA", MainMenuStartup.CurrentProfileName)

        profiles = New ProfileSelection.ProfileSelectionForm
        profiles.ListaNomi.Text = "TESTA"
        MainMenuStart.AnswerNextDialog("TESTB")
        profiles.DuplicateProfileFolder(profiles, profiles.ListaNomi)
        Assert.True(File.Exists(Path.Combine(ProfileDir("TESTB"), "TESTB.PDBX")))

        profiles.ListaNomi.Text = "TESTB"
        profiles.Descrizione.Text = "Bench B"
        profiles.SaveProfileDescription()
        MainMenuStart.AnswerNextDialog("TESTC")
        profiles.RenameProfileFolder(profiles, profiles.ListaNomi)
        Assert.False(Directory.Exists(ProfileDir("TESTB")))
        Assert.True(File.Exists(Path.Combine(ProfileDir("TESTC"), "TESTC.PDBX")))
        ' The renamed profile keeps its description.
        Dim description As String = ""
        Assert.True(ProfileModule.TryGetProfileInfo("TESTC", description, 0))
        Assert.Equal("Bench B", description)
        ' Left as it was, the name renames nothing; a name in use is refused with a message.
        profiles.ListaNomi.Text = "TESTC"
        Assert.Empty(ZenteVexTests.Answered(Sub() profiles.RenameProfileFolder(profiles, profiles.ListaNomi), "TESTC", ""))
        Dim messages As List(Of String) = ZenteVexTests.Answered(Sub() profiles.RenameProfileFolder(profiles, profiles.ListaNomi), "TESTA", "")
        Assert.Contains(messages.Single(), {"ECT Main Menu: Esiste già un profilo con questo nome.", "ECT Main Menu: A profile with this name exists already."})
        Assert.True(File.Exists(Path.Combine(ProfileDir("TESTC"), "TESTC.PDBX")))

        ' Exported to a .XIP archive, its files relative to the data folder.
        Dim archive As String = Path.Combine(start.DataDir, "TESTC.XIP")
        MainMenuStartup.OpenProfileCompression("TESTC", archive, True)
        Assert.Contains("USER/TESTC.USR/TESTC.PDBX", Compression.ZipFile.OpenRead(archive).Entries.Select(Function(e) e.FullName.ToUpper))

        profiles.ListaNomi.Text = "TESTC"
        MainMenuStart.AnswerNextDialog("Yes")
        profiles.DeleteProfileFolder(profiles, profiles.ListaNomi)
        Assert.False(Directory.Exists(ProfileDir("TESTC")))
        ' The profile in use is not deleted.
        profiles.ListaNomi.Text = "TESTA"
        MainMenuStart.AnswerNextDialog("Yes")
        profiles.DeleteProfileFolder(profiles, profiles.ListaNomi)
        Assert.True(Directory.Exists(ProfileDir("TESTA")))
    End Sub

    <Fact>
    Public Sub ASavedDescriptionIsShownAgainWithItsProfile()
        Call New ProfileSelection.ProfileSelectionForm().CreateProfile("TESTD")
        Dim profiles As New ProfileSelection.ProfileSelectionForm
        profiles.ListaNomi.Text = "TESTD"
        profiles.Descrizione.Text = "Bench 2"
        profiles.SaveProfileDescription()
        profiles.Descrizione.Text = ""
        profiles.LoadSelectedProfile()
        Assert.Equal("Bench 2", profiles.Descrizione.Text)
    End Sub

    <Fact>
    Public Sub ADeletedProfileLeavesTheRecentProfiles()
        Call New ProfileSelection.ProfileSelectionForm().CreateProfile("TESTE")
        Call New ProfileSelection.ProfileSelectionForm().CreateProfile("TESTF")
        Dim profiles As New ProfileSelection.ProfileSelectionForm
        profiles.ListaNomi.Text = "TESTE"
        MainMenuStart.AnswerNextDialog("Yes")
        profiles.DeleteProfileFolder(profiles, profiles.ListaNomi)
        Assert.False(ProfileModule.TryGetProfileInfo("TESTE", "", 0))
        Assert.True(ProfileModule.TryGetProfileInfo("TESTF", "", 0))
        ' An entry whose folder is gone leaves at the next sync, whatever its name.
        ProfileModule.StoreProfileInfo("TEST[G]", "", 0)
        ProfileModule.SyncProfilesWithFiles(Directory.GetDirectories(Path.Combine(start.DataDir, "USER")))
        Assert.False(ProfileModule.TryGetProfileInfo("TEST[G]", "", 0))
    End Sub

    <Fact>
    Public Sub AFreshDataFolderWithoutUserFolderListsNoProfile()
        Dim fresh As String = Path.Combine(start.DataDir, "Fresh")
        Directory.CreateDirectory(fresh)
        Environment.CurrentDirectory = fresh
        Try
            Dim profiles As New ProfileSelection.ProfileSelectionForm
            profiles.LoadProfileList()
            Assert.Equal(0, profiles.ListaNomi.Items.Count)
        Finally
            Environment.CurrentDirectory = start.DataDir
            ProfileModule.LoadProfileTable()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReadBack()
        Dim settings As New ECTMainMenu.Settings
        settings.Show()
        settings.UseXMLServer.Checked = True
        settings.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked = True
        settings.OK_Button.PerformClick()
        ' The start reads the power-off choice under the key the dialog saves it.
        Assert.True(WindowStateNotifier.WindowNotifier.IsNotifyPending)
        Assert.True(MainMenuStartup.RemoteDeviceManager.ServerEnable)
        settings = New ECTMainMenu.Settings
        settings.Show()
        Assert.True(settings.UseXMLServer.Checked)
        Assert.True(settings.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Checked)
        settings.Close()
    End Sub

    <Fact>
    Public Sub AWorkspaceIsSavedAndValidated()
        Dim file As String = Path.Combine(start.DataDir, "Workspace", "W1.XML")
        WorkspaceManager.WriteWorkspace(file)
        Assert.True(System.IO.File.Exists(file))
        Assert.True(WorkspaceManager.ValidateWorkspaceFile(file))
        ' A workspace of a profile that is not there does not validate.
        Dim other As String = Path.Combine(start.DataDir, "Workspace", "W2.XML")
        System.IO.File.WriteAllText(other, System.IO.File.ReadAllText(file).Replace(">" & MainMenuStartup.CurrentProfileName & "<", ">NOSUCHPROFILE<"))
        MainMenuStart.AnswerNextDialog("Yes")
        Assert.False(WorkspaceManager.ValidateWorkspaceFile(other))
    End Sub

    ''' <summary>
    ''' A calibration the editor (client 2) opens is listed under Calibrations being edited: its Save writes the table read
    ''' from the ECU into the file named in the save window, with the type's extension; a change the editor reports is
    ''' undone from the menu, its old byte put back into the ECU; the editor's release removes it and hides the menu.
    ''' </summary>
    <Fact>
    Public Sub ACalibrationBeingEditedIsSavedUndoneAndReleased()
        MainMenuWorkspaceTests.WriteNamedEngine(start.DataDir)
        MainMenuStartup.CalibrationEditor = New TalvaLor.CalibrationModifier(MainMenuStartup.RemoteDeviceManager, WindowStateNotifier.WindowNotifier.GetMainMenuManagerName(), 2)
        ZenteVexTests.EcuMemory(&H1000, 16, Guid.NewGuid().ToByteArray())
        Dim edit As New EvneZa.PassaggioDatiEditazioneCalibrazione With {.FullDeviceName = "ENGINE".ToCharArray, .Descriptor = "MAIN".ToCharArray, .CalibrationType = 1, .CalibrationIndex1based = 1,
            .CalibrationStartAddress = &H1000, .CalibrationSize = 256, .DD_PageSize = 1, .ECTModifierClientID = 2, .ECTObjectGUID = "EDITOR".ToCharArray}
        CalibrationEditorModule.Sessions.Clear()
        CalibrationEditorModule.RegisterEdit(edit)
        Dim menu As ToolStripMenuItem = CType(CType(GetType(MainMenuStartup).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Object).MainMenuForm, MainMenuForm).CalibrationsBeingEdited
        Assert.True(menu.Available)
        Dim session As ToolStripMenuItem = menu.DropDownItems.OfType(Of ToolStripMenuItem).Single(Function(i) CStr(i.Tag) = CalibrationEditorModule.Sessions(0).GetKey())

        Dim saved As String = Path.Combine(start.DataDir, "SAVED")
        ZenteVexTests.Answered(Sub() session.DropDownItems(0).PerformClick(), "", saved)
        Dim file As New DataSet
        file.ReadXml(saved & ".TABX")
        Assert.Equal(ZenteVexTests.EcuMemory(&H1000, 256), Convert.FromBase64String(CStr(file.Tables("CDFA").Rows(0)("Data"))))

        ' The editor writes 9 over byte 3's 7 and tells the main menu.
        ZenteVexTests.EcuMemory(&H1003, 1, {9})
        CalibrationEditorModule.RecordChange(edit, {New EvneZa.ModifiedByteInfo With {.offset = 3, .valueBefore = 7, .valueAfter = 9}})
        session.DropDownItems(2).PerformClick()
        Assert.Equal(7, ZenteVexTests.EcuMemory(&H1003, 1)(0))

        ZenteVexTests.Answered(Sub() CalibrationEditorModule.ReleaseEdit(edit, False), "", "")
        Assert.Empty(CalibrationEditorModule.Sessions)
        Assert.False(menu.Available)

        ' A calibration above &H80000000 is undone as well.
        edit.CalibrationStartAddress = &H80001000UL
        CalibrationEditorModule.RegisterEdit(edit)
        ZenteVexTests.EcuMemory(&H80001003L, 1, {9})
        CalibrationEditorModule.RecordChange(edit, {New EvneZa.ModifiedByteInfo With {.offset = 3, .valueBefore = 7, .valueAfter = 9}})
        menu.DropDownItems.OfType(Of ToolStripMenuItem).Single().DropDownItems(2).PerformClick()
        Assert.Equal(7, ZenteVexTests.EcuMemory(&H80001003L, 1)(0))
        ZenteVexTests.Answered(Sub() CalibrationEditorModule.ReleaseEdit(edit, False), "", "")
    End Sub

    ''' <summary>
    ''' A setup calibration changed in the editor and left by it: the main menu's sync asks to reset the ECU (Yes), writes the
    ''' request (&amp;H10) to its reset variable and says whole that the ECU did not answer it (the stand-in gives the request back).
    ''' </summary>
    <Fact>
    Public Sub AChangedSetupCalibrationLeftByItsEditorResetsTheEcu()
        MainMenuWorkspaceTests.WriteNamedEngine(start.DataDir)
        ZenteVexTests.EcuStaticTable({60})
        MainMenuStartup.CalibrationEditor = New TalvaLor.CalibrationModifier(MainMenuStartup.RemoteDeviceManager, WindowStateNotifier.WindowNotifier.GetMainMenuManagerName(), 2)
        Dim edit As New EvneZa.PassaggioDatiEditazioneCalibrazione With {.FullDeviceName = "ENGINE".ToCharArray, .Descriptor = "SETUP".ToCharArray, .CalibrationType = 3, .CalibrationIndex1based = 1,
            .CalibrationStartAddress = &H1000, .CalibrationSize = 256, .ECTModifierClientID = 2, .ECTObjectGUID = "EDITOR".ToCharArray}
        CalibrationEditorModule.Sessions.Clear()
        CalibrationEditorModule.RegisterEdit(edit)
        CalibrationEditorModule.RecordChange(edit, Nothing)
        Dim written As New List(Of Integer)
        Dim messages As List(Of String) = ZenteVexTests.Answered(Sub() CalibrationEditorModule.ReleaseEdit(edit, False), "", "",
            Sub()
                written.Add(ZenteVexTests.EcuMemory(&H2000 + 120, 2).Max())
                If written.Count = 1 Then Application.OpenForms.Cast(Of Form).Last(Function(f) f.Modal).DialogResult = DialogResult.Yes
            End Sub)
        Assert.Equal({0, &H10}, written)
        Assert.Equal(2, messages.Count)
        Assert.Contains(messages(1), {"ECT Main Menu: Reset della centralina non riuscito.", "ECT Main Menu: The ECU reset failed."})
    End Sub

    <Fact>
    Public Sub TheDeviceDatabaseServerAnswersOverIpc()
        Dim server As IRemoteDeviceManagementInterface = DirectCast(Activator.GetObject(GetType(IRemoteDeviceManagementInterface), "ipc://EFIECTIPCPort/EFIECTXMLServer"), IRemoteDeviceManagementInterface)
        Assert.Equal(New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass().Version(), server.Version())
        Assert.Equal(server.Version(), MainMenuStartup.RemoteDeviceManager.Version())
        ' The chart-value client reaches the same server.
        Dim chart As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface = Nothing
        Assert.True(New RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass().InitRemoting(chart))
        Assert.Equal(server.Version(), chart.Version())
    End Sub

    <Fact>
    Public Sub TheLauncherRefusesAToolWhoseExeIsMissing()
        ' The data folder holds no Bin\MelriZa.exe: the entry is disabled and nothing is marked running.
        MainMenuStartup.IsExtendedLogging = False
        ToolLauncher.LaunchDisplays("")
        Assert.False(MainMenuStartup.IsExtendedLogging)
        Assert.False(ToolLauncher.IsToolEnabled(3))
    End Sub

    ''' <summary>
    ''' A tool started by the main menu's launcher from the data folder's Bin (a link, taken away
    ''' again), and closed once it told the main menu it runs, as the main menu's close closes it;
    ''' its notices reach the main menu's message window here. The tools look for the main menu by
    ''' its program: one named ECTMainMenu.exe (the C# shell, waiting for its input) runs meanwhile.
    ''' </summary>
    Private Sub LaunchAndClose(ByVal launch As Action, ByVal running As Func(Of Boolean))
        Dim mainMenu As Process = StartMainMenu(start.DataDir)
        Process.Start("ln", "-s """ & Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "Bin")) & """ """ & Path.Combine(start.DataDir, "Bin") & """").WaitForExit()
        MainMenuStartup.IsToolExited = False
        Dim exited As Boolean
        Try
            launch()
            Assert.True(Pumped(running))
        Finally
            WindowStateNotifier.WindowNotifier.CloseAllWindows()
            exited = Pumped(Function() MainMenuStartup.IsToolExited)
            mainMenu.Kill()
            Process.Start("rm", """" & Path.Combine(start.DataDir, "Bin") & """").WaitForExit()
        End Try
        Assert.True(exited)
    End Sub

    Friend Shared messaging As ECTMainMenu.ClsWindowMessaging
    ''' <summary>The program named ECTMainMenu.exe started from the folder; one message window for the tests: Mono keeps a released one, which the tools would find first.</summary>
    Friend Shared Function StartMainMenu(ByVal folder As String) As Process
        Dim menu As String = Path.Combine(folder, "ECTMainMenu.exe")
        File.Copy("/usr/lib/mono/4.5/csharp.exe", menu, True)
        If messaging Is Nothing Then
            CommonModuleAC.Register_WM_ECTDN_x()
            messaging = New ECTMainMenu.ClsWindowMessaging
        End If
        Return Process.Start(New ProcessStartInfo("mono", menu) With {.UseShellExecute = False, .RedirectStandardInput = True})
    End Function

    ''' <summary>Runs this process's window loop until the condition holds, a minute at most.</summary>
    Private Shared Function Pumped(ByVal condition As Func(Of Boolean)) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until condition() OrElse watch.ElapsedMilliseconds > 60000
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        Return condition()
    End Function

    <Fact>
    Public Sub TheEditorsEndNoticeClearsTheLaunchersGuard()
        ' A session's recent calibration in the profile's workspace folder: the editor opens its start panel, no Opener.
        Dim recent As New DataSet("CalibrationEditorRecentWorkspaces")
        Dim rows As DataTable = recent.Tables.Add("CalibrationContents")
        For Each column As String In {"Date", "Category", "DeviceName", "DeviceDescription", "Mode", "CalibrationName", "CalibrationType", "CalibrationIndex", "CalibrationObjectIndex"}
            rows.Columns.Add(column, If(column = "Date", GetType(Date), GetType(String)))
        Next
        rows.Rows.Add(Now, "1", "ENGINE", "", "0", "A.TAB", "MAIN", "0", "0")
        ' The editor's profile is the registry's (written out for it first).
        EcuServerRegistry.WriteDataPath(".")
        Dim folder As String = Path.Combine(start.DataDir, "USER", CStr(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("UserName", "DEFAULT")) & ".USR", "Workspace")
        Directory.CreateDirectory(folder)
        recent.WriteXml(Path.Combine(folder, "CalibrationEditorRecentWorkspaces"), XmlWriteMode.WriteSchema)
        ' Calibrazioni's start sets the guard; the editor's main timer tells the main menu it runs, its close that it ended.
        MainMenuStartup.IsSampling = False
        MainMenuStartup.IsInitialized = False
        LaunchAndClose(Sub() ToolLauncher.LaunchCalibrationEditor("1"), Function() MainMenuStartup.IsInitialized)
        Assert.False(MainMenuStartup.IsSampling)
    End Sub

    <Fact>
    Public Sub MelriZasEndNoticeClearsTheLaunchersGuard()
        ' Visualizzazioni's start sets the guard; MelriZa's update timer tells the main menu it runs, its close that it ended.
        MainMenuStartup.IsExtendedLogging = False
        MainMenuStartup.IsReadOnly = False
        LaunchAndClose(Sub() ToolLauncher.LaunchDisplays(""), Function() MainMenuStartup.IsReadOnly)
        Assert.False(MainMenuStartup.IsExtendedLogging)
    End Sub

    <Fact>
    Public Sub ARunningChartingToolIsFoundByItsProgram()
        ' Mono runs every program as mono-sgen: a program named WelneRex.exe (the C# shell, waiting for its input) runs as the charting tool would.
        Dim program As String = Path.Combine(start.DataDir, "WelneRex.exe")
        File.Copy("/usr/lib/mono/4.5/csharp.exe", program)
        Dim tool As Process = Process.Start(New ProcessStartInfo("mono", program) With {.UseShellExecute = False, .RedirectStandardInput = True})
        Try
            Assert.True(Threading.SpinWait.SpinUntil(Function() ProcessAndWindowModule.ProcessDefinedByProcessNameExists(ConstModule.WelneRex_processname), 10000))
            ' Its window is found by its title's beginning, as when it shows a log.
            Using chart As New Form With {.Text = "ECT Charting Tool [bench.csv]"}
                chart.Show()
                Application.DoEvents()
                Assert.Equal(chart.Handle, ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool"))
                ' One that doesn't close (busy, or asking the user) doesn't hold the main menu's close.
                Assert.True(Threading.Tasks.Task.Run(AddressOf WindowStateNotifier.WindowNotifier.CloseAllWindows).Wait(30000))
            End Using
        Finally
            tool.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub TheLoadedServerLibraryIsFoundInItsFolder()
        ' The diagnostics export's server start reads the version of EcbClientDLL where it was
        ' loaded from: the stand-in carries none, so the server program is the one to start.
        Assert.True(File.Exists(FileModule.Loaded_DLL_FullPath("ecbclientdll.dll")))
        Assert.True(FileModule.OldEcbClientDll())
    End Sub

End Class
