Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

' 027 MelriZa, the display program: the display editor builds a page from its popup menu, and
' the page is saved and opened again.

' The start's globals (MelriZa.StartupModule.Start) but the device-database server, which the
' main menu runs: the texts, the calibration service, the ECU node and the main window; the main
' window is closed after the tests, so that its timers act on no other test's files.
Public Class MelriZaMainWindow
    Implements IDisposable

    ' The program upper-cases page paths, so its files are kept relative to the current folder.
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "ect-mz-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly oldPath As Object = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)

    Public Sub New()
        Directory.CreateDirectory(DataDir)
        Environment.CurrentDirectory = DataDir
        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".")
        CalneZa.EvneZa.CaricaFileMenu("MelriZa", AppContext.AppContext.LanguageData)
        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", AppContext.AppContext.CommonMenu)
        AppContext.AppContext.GridFilterService = New TalvaLor.CalibrationModifier(Nothing, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), MelriZa.StartupModule.ApplicationID)
        AppContext.AppContext.Devices = TalvaLor.EvneZa.GetIps(False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        ' The program's own main window, My.Forms.frmMDI, which the modules also name by its class.
        Dim forms As Object = GetType(MelriZa.frmMDI).Assembly.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim main As MelriZa.frmMDI = CType(forms.GetType().GetProperty("frmMDI").GetValue(forms), MelriZa.frmMDI)
        main.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppContext.AppContext.MainForm.Dispose()
        ' The program's message window lasts as long as its process, and Mono's NativeWindow.DestroyHandle throws on it:
        ' its title is cleared, so that a later test's comm agent finds no display tool window open.
        Dim messaging As NativeWindow = CType(GetType(MelriZa.frmMDI).Assembly.GetType("MainWindow.MainWindowModule").GetField("_windowMessaging", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), NativeWindow)
        If messaging IsNot Nothing Then GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("Text", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(IntPtr), GetType(String)}, Nothing).Invoke(Nothing, New Object() {messaging.Handle, ""})
        Environment.CurrentDirectory = oldDir
        If oldPath IsNot Nothing Then CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        Directory.Delete(DataDir, True)
    End Sub
End Class

Public Class MelriZaDisplayTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly folder As String

    ' Each test in a folder of its own, the current one.
    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        AppContext.AppContext.ExportDataWindowEnabled = True
        ' The device list of the data folder (none here), as the start reads it.
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClosePages()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    ' The open pages closed as the program closes them, their changes dropped.
    Friend Shared Sub ClosePages()
        For i As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(i).Loaded AndAlso MelriZaCommonModule.ItemControllers(i) IsNot Nothing Then
                MelriZaCommonModule.ItemControllers(i).Modified = False
                MelriZaCommonModule.ItemControllers(i).OnFormClosing(Nothing, New FormClosingEventArgs(CloseReason.UserClosing, False))
            End If
        Next
    End Sub

    ' A device made from the shipped template, as the device manager makes it.
    Friend Shared Sub WriteTemplateDevice()
        Dim device As New DataSet
        device.ReadXml(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"))
        Directory.CreateDirectory(Path.Combine("DEVICE", "ENGINE.DEV"))
        device.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
    End Sub

    ' An empty page as the display list's New page makes it (slot 0, USER\<profile>.USR\PAGE.WIN).
    Private Function NewPage() As DisplayEditor.DisplayController
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Return MelriZaCommonModule.ItemControllers(slot)
    End Function

    Private Shared Function Controls(ByVal slot As Integer) As List(Of TalvaLor.CtrlWinClass)
        Return MelriZaCommonModule.ControlCache(slot).Values.ToList()
    End Function

    <Fact>
    Public Sub EditorAddsTextUndoesAndRedoesIt()
        Dim page As DisplayEditor.DisplayController = NewPage()
        ' A right press on the page opens its popup there; the text is placed at that point, on the
        ' editor's 8-pixel grid.
        page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43, 21, 0))
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        Dim text As TalvaLor.CtrlWinClass = Assert.Single(Controls(0))
        Assert.Equal("TEXT", text.CustomTitle)
        Assert.Equal({40, 24}, {text.posx, text.posy})
        page.HandlePopupCommand("WINEDITOR_POPUP_UNDO")
        Assert.Empty(Controls(0))
        page.HandlePopupCommand("WINEDITOR_POPUP_REDO")
        Assert.Equal(MelriZa.enumDisplayObjectType.TIPO_TESTO, CType(Assert.Single(Controls(0)).tipo, MelriZa.enumDisplayObjectType))
    End Sub

    <Fact>
    Public Sub EditorAlignsTheSelectionOnThePickedControl()
        Dim page As DisplayEditor.DisplayController = NewPage()
        For Each point As Point In {New Point(43, 21), New Point(91, 61)}
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, point.X, point.Y, 0))
            page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        Next
        Dim texts As List(Of TalvaLor.CtrlWinClass) = Controls(0).OrderBy(Function(c) c.posx).ToList()
        ' Align on X, then a press on the control to align to.
        page.HandlePopupCommand("WINEDITOR_POPUP_SELECTALL")
        page.HandlePopupCommand("WINEDITOR_POPUP_ALIGNX")
        page.SelectControl(texts(1))
        Assert.Equal({88, 88}, texts.Select(Function(c) c.posx).ToArray())
        Assert.Equal({24, 64}, texts.Select(Function(c) c.posy).ToArray())
    End Sub

    <Fact>
    Public Sub PageWithGaugeAndMeasureIsSavedAndOpenedBack()
        WriteTemplateDevice()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        Dim page As DisplayEditor.DisplayController = NewPage()
        Dim base, model, device As String
        base = "" : model = "" : device = ""
        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("ENGINE", base, model, device)
        ' The device read in and known to the ECU node, as the editor's channel choice leaves it.
        Dim state As MelriZa.DisplayFormStateClass = MelriZaCommonModule.FormStates(0)
        Assert.True(state.setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, "ENGINE", AppContext.AppContext.DeviceCatalog))
        Dim expert As Boolean, key As String = ""
        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, expert, True, True, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, state.update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, "ENGINE", key)
        ' A measure and a gauge of one channel, as the editor places them.
        For Each kind As MelriZa.enumDisplayObjectType In {MelriZa.enumDisplayObjectType.TIPO_MISURE, MelriZa.enumDisplayObjectType.TIPO_GAUGE}
            Dim id As Integer = CalibrationTools.NextControlId(0)
            Dim ctrl As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = CalibrationTools.BuildTimestampedId(0, id), .windowindex = 0, .ID = id, .tipo = kind, .CustomTitle = kind.ToString(), .posx = 16 * id, .posy = 24, .CtrlAggiornabile = True}
            ctrl.DbMis_set(base, model, device)
            ' The channel's place in the device's static table, as the editor sets it for a device not read from an ELF.
            ctrl.VarAddressAndSize.VarSource.StaticTableIndex = 0
            ctrl.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTable
            MelriZaCommonModule.ControlCache(0).Add(ctrl.ID, ctrl)
            page.BuildControl(ctrl)
        Next
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = MelriZaCommonModule.FormStates(0).Databasepath & "\PAGE.WDBX"

        ' The program started again, with no page open.
        ClosePages()
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        Dim opened As Integer = CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, "")
        Assert.True(opened >= 0)
        Dim back As List(Of TalvaLor.CtrlWinClass) = Controls(opened).OrderBy(Function(c) c.tipo).ToList()
        Assert.Equal({2S, 5S}, back.Select(Function(c) c.tipo).ToArray())
        Assert.Equal({"TIPO_MISURE", "TIPO_GAUGE"}, back.Select(Function(c) c.CustomTitle).ToArray())
        Assert.Equal({16, 24}, {back(0).posx, back(0).posy})
        Assert.All(back, Sub(c) Assert.Equal(0, c.VarAddressAndSize.VarSource.StaticTableIndex))
        Assert.All(back, Sub(c) Assert.Equal("ENGINE", c.DbMisBasePuro_get()))
    End Sub

    <Fact>
    Public Sub MissingOrDamagedPageFileOpensNothing()
        Assert.Equal(-1, CalibrationTools.OpenDeviceWindow(".\NONE.WDBX", True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, ""))
        File.WriteAllText("BROKEN.WDBX", "<DataWindow><Main><Top>")
        Assert.Equal(-1, CalibrationTools.OpenDeviceWindow(".\BROKEN.WDBX", True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, ""))
        Assert.False(MelriZaCommonModule.FormStates.Any(Function(f) f.Loaded))
    End Sub

End Class

' 027 MelriZa: the main menu's close, its WM_ECTDN_CLOSE on the display's message window (as its
' WindowNotifier.CloseAllWindows sends it), ends the program as its own exit does, the main menu's
' device-database server having ended with it.
Public Class MelriZaMainMenuCloseTests
    Implements IClassFixture(Of MelriZaMainWindow)

    Public Sub New(ByVal start As MelriZaMainWindow)
        Dim folder As String = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        MelriZaCommonModule.OperatorName = "L1"
        AppContext.AppContext.ExportDataWindowEnabled = True
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
    End Sub

    <Fact>
    Public Sub MainMenusCloseEndsTheProgramWritingItsWorkspace()
        ' A page of a text, saved in the profile's folder and open in the fixed area.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = MelriZaCommonModule.FormStates(0).Databasepath & "\PAGE.WDBX"
        MelriZaDisplayTests.ClosePages()
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        Assert.Equal(0, CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, ""))
        ' The program as its start leaves it (run from its exe, its remoting client and about box),
        ' its device-database link to a server that is no longer there.
        AppContext.AppContext.RunningFromExe = True
        AppContext.AppContext.RemotingHost = New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
        Dim link As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = Nothing
        AppContext.AppContext.RemotingHost.InitRemoting(link)
        AppContext.AppContext.ModalDialogForm = New CalneZa.AboutBox(New ApplicationServices.AssemblyInfo(GetType(MelriZa.frmMDI).Assembly))
        link = CType(Activator.GetObject(GetType(RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface), "ipc://EFIECTIPCPortEnded/EFIECTXMLServer"), RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
        AppContext.AppContext.GridFilterService = New TalvaLor.CalibrationModifier(link, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), MelriZa.StartupModule.ApplicationID)
        Dim main As Form = AppContext.AppContext.MainForm
        Try
            Dim messaging As NativeWindow = CType(GetType(MelriZa.frmMDI).Assembly.GetType("MainWindow.MainWindowModule").GetField("_windowMessaging", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), NativeWindow)
            Dim close As Message = Message.Create(messaging.Handle, CalneZa.CommonModuleAC.WM_ECTDN_CLOSE, IntPtr.Zero, IntPtr.Zero)
            GetType(MelriZa.clsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(messaging, New Object() {close})
            Dim deadline As Date = Now.AddSeconds(10)
            Do While Not main.IsDisposed AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        Finally
            AppContext.AppContext.RunningFromExe = False
        End Try
        Assert.True(main.IsDisposed)
        ' The fixed area's workspace names the open page.
        Dim workspace As New DataSet
        workspace.ReadXml(DisplayWorkspace.WorkspaceModule.GetUserWorkspaceFile(""))
        Assert.Equal("PAGE", CStr(Assert.Single(workspace.Tables("DisplayContents").Rows.Cast(Of DataRow)())("DisplayName")))
    End Sub
End Class
