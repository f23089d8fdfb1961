' Tests that a display page built through the editor survives saving, reopening and a workspace
' export or save-and-load round trip. The checks read the program's globals: form states, item
' controllers and the control cache, all indexed by page slot. The constructor gives each test a
' fresh current folder under the shared fixture's data folder, so relative device and page paths
' stay apart. Each test resets the device list and page globals, builds and saves a page, empties
' everything through ClosePages, then reopens the page and checks the slot it lands in. Dispose
' stops polling and closes what is still open.
Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

' 027 MelriZa, the display program: a calibration page (a page holding a calibration array) saved
' and opened again from the display list.
Public Class MelriZaCalibrationPageTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    ''' <summary>
    ''' Per-test folder, a GUID-named child of the fixture's DataDir; Dispose makes its parent
    ''' current again.
    ''' </summary>
    Private ReadOnly folder As String

    ''' <summary>
    ''' Runs before each test, since xUnit makes a new instance per test while the fixture is
    ''' shared; switching the current folder puts relative paths such as DEVICE\ENGINE.DEV and
    ''' Templates in this test's folder alone.
    ''' </summary>
    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        MelriZaCommonModule.OperatorName = "L1"
        AppContext.AppContext.ExportDataWindowEnabled = True
    End Sub

    ''' <summary>
    ''' Stops the polling a test's connection started, closes open pages and restores the fixture
    ''' folder as current; this test's folder stays on disk until the fixture deletes DataDir.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ApplicationRuntime.PollingModule.StopCommunication()
        MelriZaDisplayTests.ClosePages()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    <Fact>
    Public Sub CalibrationPageIsSavedAndOpenedBack()
        Directory.CreateDirectory("Templates")
        ' The template comes from the 011_DeviceAssignment data, three folders up from the test
        ' binaries; File.Copy throws if the target already exists, which the fresh folder rules
        ' out.
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"), Path.Combine("Templates", "template.XML"))
        DalmeTraDevice.WriteCalibrationDevice()
        ' Every CalibrationMaps row of the written device gets ELFVarType 0, and the file is
        ' rewritten with its schema; the device list is loaded only afterwards, so the catalog
        ' reads the changed file.
        Dim data As New DataSet
        data.ReadXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        For Each mapRow As DataRow In data.Tables("CalibrationMaps").Rows
            mapRow("ELFVarType") = 0
        Next
        data.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        ' FileMode.OpenOrCreate does not truncate, so bytes beyond those written here stay in the
        ' temp file from any earlier run. The grid checked after reopening expects 1 to 6, the
        ' last six of the 13 bytes placed at &H1000. Using closes the stream before the connection
        ' is made.
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Write({0, 0, &H30, 0}, 0, 4)
            image.Seek(&H1000, SeekOrigin.Begin)
            image.Write({0, 0, 10, 20, 30, 1, 2, 1, 2, 3, 4, 5, 6}, 0, 13)
        End Using
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        ' The grid is shown only if the connection to Devices(0) succeeded; the same flag goes
        ' into the device property read below.
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected

        ' A calibration page of the profile's folder (CAL.CWD\CAL.CDB, as the workspace and save-as keep one), as its opening leaves it.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("CAL")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        Dim state As MelriZa.DisplayFormStateClass = MelriZaCommonModule.FormStates(slot)
        ' ChangeExtension replaces the text after the last dot, so a page folder such as
        ' ...\CAL.WIN becomes ...\CAL.CWD; the folder is created because the save writes CAL.WDBX
        ' into it.
        state.Databasepath = Path.ChangeExtension(state.Databasepath, ".CWD")
        Directory.CreateDirectory(state.Databasepath)
        state.DatabaseExtension = ".CDB"
        state.Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
        Dim fm As String = "", expert As Boolean
        ' setCurrentDtb must succeed before the property read, which is handed the state's
        ' dataset; the same dataset later supplies the CalibrationMaps table to
        ' TryLoadCalibration.
        Assert.True(state.setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, "ENGINE", AppContext.AppContext.DeviceCatalog))
        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, expert, True, True, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, state.update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, "ENGINE", fm)
        ' The list type 105 matches map.tipo below, and the control's type is checked again after
        ' reopening.
        state.CalibrationListType = 105
        state.Base.DeviceCompleFileName_full = "ENGINE"
        state.Base.Descriptor = "MAIN"
        state.Base.Calibration1BasedIndex = 1
        state.Base.DescriptorCategory = 1
        ' The three strings start empty and are passed to the catalog lookup, whose results
        ' DbMis_set gives to the control.
        Dim base, model, device As String
        base = "" : model = "" : device = ""
        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("ENGINE", base, model, device)
        Dim id As Integer = CalibrationTools.NextControlId(slot)
        ' The key is built from slot and id; after reopening, GetCalibrationArray finds the editor
        ' by the reloaded control's key.
        Dim map As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = CalibrationTools.BuildTimestampedId(slot, id), .windowindex = slot, .ID = id, .tipo = 105}
        map.DbMis_set(base, model, device)
        map.VarAddressAndSize.VarSource.Type = CType(1, CalneZa.ECTConst.AddressType)
        map.VarAddressAndSize.VarSource.FactoryName = "M1"
        ' Offset 2 goes into the saved page and must come back as 2 after reopening.
        map.VarAddressAndSize.VarSource.CalibrationOffset = 2
        Assert.True(page.TryLoadCalibration(AppContext.AppContext.MainForm, map, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps"), state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, fm))
        map.GridIsVisible = True
        map.SamplingType = CType(-1, CalneZa.ECTConst.SamplingTypes)
        map.CtrlAggiornabile = True
        map.CalibrationArray_First_Run = True
        map.CalibrationArray_Reset_Layout = True
        ' The control enters the slot's cache under its ID before it is built and laid out; the
        ' reopened page must hold exactly one cached control.
        MelriZaCommonModule.ControlCache(slot).Add(map.ID, map)
        page.BuildControl(map)
        page.LayoutDisplayControl(True, map, -1, False, True, True)
        state.FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        ' The save writes CAL.WDBX under the state's Databasepath, which is checked to exist.
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = state.Databasepath & "\CAL.WDBX"
        Assert.True(File.Exists(saved))

        ' The program started again; the page opened from the display list's Open page.
        ClosePages()
        ' A slot of 0 or more means the page opened.
        Dim opened As Integer = MelriZa.ActiveWindowProvider.OpenPageFile(saved)
        Assert.True(opened >= 0)
        ' Exactly one form state may be loaded, so the close above left no earlier page behind.
        Assert.Single(MelriZaCommonModule.FormStates.Where(Function(f) f.Loaded))
        Assert.Equal(MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE, MelriZaCommonModule.FormStates(opened).Sottomodalita_comunicazione)
        Dim back As TalvaLor.CtrlWinClass = Assert.Single(MelriZaCommonModule.ControlCache(opened).Values)
        ' CLng puts tipo and the offset in one Long array, so both are compared in one assert.
        Assert.Equal({105L, 2L}, {CLng(back.tipo), back.VarAddressAndSize.VarSource.CalibrationOffset})
        Dim found As Boolean
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(opened).GetCalibrationArray(back.MyKeyInCollection, found)
        Assert.True(found)
        ' Ricaricami is called at most five times, stopping once the array reports RUNNING; the
        ' grid check below runs either way, so an array that never gets there fails on its values.
        For tick As Integer = 1 To 5
            editor.Ricaricami()
            If editor.Stability = CalneZa.ECTConst.ArrayStabilitylevels.RUNNING Then Exit For
        Next
        ' The cells of all rows are flattened row by row into strings, so the six values must
        ' appear in this order whatever the grid's shape.
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, editor.Grid_New.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))).ToArray())

        ' The window exported to the main menu's workspace and handed back at the next start.
        Directory.CreateDirectory(CalneZa.EvneZa.GetWorkspaceDirectory(""))
        DisplayWorkspace.WorkspaceModule.IsExportPending = True
        Dim exported As String = DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()
        ClosePages()
        File.Copy(exported, DisplayWorkspace.WorkspaceModule.GetImportFilePath(), True)
        DisplayWorkspace.WorkspaceModule.ImportWorkspace()
        Assert.Equal("CAL", Assert.Single(MelriZaCommonModule.FormStates.Where(Function(f) f.Loaded)).DatabaseName)
    End Sub
    <Fact>
    Public Sub WorkspaceWrittenAtTheCloseOpensItsPagesAgainAndReportsAMissingOne()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        ' A page with a text, saved in the profile's folder (USER\<profile>.USR\PAGE.WIN\PAGE.WDBX).
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        ' A right press at (43, 21) sets where the text from the next popup command is placed.
        page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43, 21, 0))
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        ' Slot 0 is read directly, since the page list was reset to one state just above.
        Dim saved As String = MelriZaCommonModule.FormStates(0).Databasepath & "\PAGE.WDBX"
        ' The page opened in the fixed area (no page name); the close writes the workspace (the
        ' program run from its exe), the next start reads it.
        ClosePages()
        ' With an empty page name it must open in slot 0, the fixed area, whose PageKey is checked
        ' empty after the workspace reload.
        Assert.Equal(0, CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, ""))
        AppContext.AppContext.RunningFromExe = True
        ' The messages shown, read and closed as the user would.
        Dim shown As New List(Of String)
        ' Every 200 ms each modal form is recorded by its controls' texts and closed, so message
        ' boxes shown during SaveWorkspace and LoadWorkspace do not block the test and are
        ' counted. ToList copies the list first, because closing a form removes it from OpenForms.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                        shown.Add(String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            DisplayWorkspace.WorkspaceModule.SaveWorkspace()
            ClosePages()
            ' Loading after the close must show no message and reopen the single saved page with
            ' its one text control.
            DisplayWorkspace.WorkspaceModule.LoadWorkspace()
            Assert.Empty(shown)
            Dim opened As MelriZa.DisplayFormStateClass = Assert.Single(MelriZaCommonModule.FormStates.Where(Function(f) f.Loaded))
            Assert.Equal("PAGE", opened.DatabaseName)
            Assert.Equal("TEXT", Assert.Single(MelriZaCommonModule.ControlCache(Array.IndexOf(MelriZaCommonModule.FormStates, opened)).Values).CustomTitle)
            Assert.Equal("", MelriZaCommonModule.ItemControllers(Array.IndexOf(MelriZaCommonModule.FormStates, opened)).PageKey)

            ' The page's file gone: the start reports it (a message) and opens nothing.
            ClosePages()
            ' With the page file deleted, the next load must show exactly one message and leave no
            ' page loaded.
            File.Delete(saved)
            shown.Clear()
            DisplayWorkspace.WorkspaceModule.LoadWorkspace()
            Assert.Single(shown)
            ' Its text, among the shipped menu texts under the ID the workspace asks for.
            Dim texts As New DataSet
            texts.ReadXml(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "lang", "MelriZa.SDBX"))
            ' The FILE_NOT_FOUND identifier, as a number after MSG, must select a single MsgBox
            ' row, and that row's L1 text must contain %s.
            Assert.Contains("%s", CStr(Assert.Single(texts.Tables("MsgBox").Select("ID = 'MSG" & CInt(DisplayWorkspace.Language_String.Identifier.FILE_NOT_FOUND) & "'"))("L1")))
            Assert.DoesNotContain(MelriZaCommonModule.FormStates, Function(f) f.Loaded)
        Finally
            ' Runs even when an assert fails, so the timer stops and later tests do not run with
            ' RunningFromExe set.
            closer.Dispose()
            AppContext.AppContext.RunningFromExe = False
        End Try
    End Sub

    ''' <summary>A page on a tab the user added after the hidden tab (of the windows shown on every page), exported to the main menu's workspace and imported: it opens on its tab.</summary>
    <Fact>
    Public Sub ExportedPageOnATabAfterTheHiddenTabIsImportedOnItsTab()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        ClosePages()
        ' The tab strip belongs to the main window shared by all tests, so the Finally clears it
        ' again.
        Dim strip As DevComponents.DotNetBar.SuperTabStrip = MainWindow.MainWindowModule.MainTabStrip
        Try
            strip.Tabs.Clear()
            ' The hidden tab is made first, so P1 is added after it, the case this test covers.
            MainWindow.MainWindowModule.EnsureHiddenTab()
            Dim tab As New DevComponents.DotNetBar.SuperTabItem With {.Name = "P1", .Text = "P1"}
            strip.Tabs.Add(tab)
            ' P1 gets a page container under the same name and is selected before the page is
            ' made; after the import the page must be on P1.
            AppContext.AppContext.AddPageContainer("P1")
            strip.SelectedTab = tab
            Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
            Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43, 21, 0))
            page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
            page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
            Directory.CreateDirectory(CalneZa.EvneZa.GetWorkspaceDirectory(""))
            DisplayWorkspace.WorkspaceModule.IsExportPending = True
            Dim exported As String = DisplayWorkspace.WorkspaceModule.BuildExportWorkspace()
            ClosePages()
            File.Copy(exported, DisplayWorkspace.WorkspaceModule.GetImportFilePath(), True)
            DisplayWorkspace.WorkspaceModule.ImportWorkspace()
            Dim opened As Integer = Array.IndexOf(MelriZaCommonModule.FormStates, Assert.Single(MelriZaCommonModule.FormStates.Where(Function(f) f.Loaded)))
            Assert.Equal("PAGE", MelriZaCommonModule.FormStates(opened).DatabaseName)
            Assert.Equal("P1", MelriZaCommonModule.ItemControllers(opened).PageKey)
        Finally
            strip.Tabs.Clear()
        End Try
    End Sub

    ' The open pages closed as the program closes them, their changes dropped, and the program's page list emptied.
    Private Shared Sub ClosePages()
        ' Pages are closed with their changes dropped, then the cache is emptied and the page list
        ' set back to one fresh state, the reset each scenario makes before reopening.
        MelriZaDisplayTests.ClosePages()
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
    End Sub
End Class
