Imports Xunit
Imports MelriZaCommon

' 027 MelriZa, the display program: the general log started and stopped from the keys (F10, F3).
Public Class MelriZaLogKeysTests
    Implements IClassFixture(Of MelriZaMainWindow)

    Public Sub New(ByVal start As MelriZaMainWindow)
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))).FullName
        AppContext.AppContext.ExportDataWindowEnabled = True
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
    End Sub

    <Fact>
    Public Sub GeneralLogStartsAndStopsFromTheKeys()
        ' A page with a text, its log enabled from its popup.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43, 21, 0))
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        page.HandlePopupCommand("WINEDITOR_POPUP_LOGENABLE")
        Assert.True(MelriZaCommonModule.FormStates(page.FormIndex).LogEnable)
        ' F10's start opens the log settings window, OK there starts the log.
        Answer(Sub(window) Click(window, "OK_Button"))
        MelriZa.LogService.StartStop()
        Assert.True(MelriZa.LogService.IsLogging)
        MelriZa.LogService.ToggleLog()
        Assert.False(MelriZa.LogService.IsLogging)
    End Sub
End Class
