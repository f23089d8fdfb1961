Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports W7kHE9rWcbWLx9JQ3mTM

' 027 MelriZa, the display program: the display editor builds a page from its popup menu, and
' the page is saved, frozen and opened again.
Public Class MelriZaDisplayTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "ect-mz-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldDir As String = Environment.CurrentDirectory
    Private ReadOnly oldPath As Object = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", Nothing)

    Public Sub New()
        ' The program upper-cases page paths, so pages are kept relative to the current folder.
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", ".")
        If AppContext.AppContext.MainForm Is Nothing Then
            ' The start's globals (MelriZa.StartupModule.Start) but the device-database server,
            ' which the main menu runs: the texts, the calibration service and the ECU node.
            CalneZa.EvneZa.CaricaFileMenu("MelriZa", AppContext.AppContext.LanguageData)
            CalneZa.EvneZa.CaricaFileMenu("MelsaVik", AppContext.AppContext.CommonMenu)
            AppContext.AppContext.GridFilterService = New TalvaLor.CalibrationModifier(Nothing, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), MelriZa.StartupModule.ApplicationID)
            AppContext.AppContext.Devices = TalvaLor.EvneZa.GetIps(False)
        End If
        AppContext.AppContext.ExportDataWindowEnabled = True
        ' The device list of the data folder (none here), as the start reads it.
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        If AppContext.AppContext.MainForm Is Nothing Then
            Dim main As New MelriZa.frmMDI()
            main.Show()
            Application.DoEvents()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = oldDir
        If oldPath IsNot Nothing Then CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", oldPath)
        Directory.Delete(folder, True)
    End Sub

    ' An empty page in slot 0, its database PAGE.WDB in the test's folder, as the page's opening leaves it.
    Private Function NewPage() As VEAXKUri1SumupvQThgK.DisplayController
        Dim slot As Short = CalibrationTools.AllocateDisplaySlot()
        MelriZaCommonModule.ControlCache(slot) = New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        With MelriZaCommonModule.FormStates(slot)
            .Databasepath = "."
            .DatabaseName = "PAGE"
            .DatabaseExtension = ".WDB"
            .Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        End With
        CalibrationTools.CreateWindowForm(slot, 0, 0, 800, 600, Nothing, "", "", "PAGE", True, True)
        MelriZaCommonModule.ItemControllers(slot).ShowWindow()
        MelriZaCommonModule.FormStates(slot).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        Return MelriZaCommonModule.ItemControllers(slot)
    End Function

    Private Shared Function Controls(ByVal slot As Integer) As List(Of TalvaLor.CtrlWinClass)
        Return MelriZaCommonModule.ControlCache(slot).Values.ToList()
    End Function

    <Fact>
    Public Sub EditorAddsTextUndoesAndRedoesIt()
        Dim page As VEAXKUri1SumupvQThgK.DisplayController = NewPage()
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        Assert.Equal("TEXT", Assert.Single(Controls(0)).CustomTitle)
        page.HandlePopupCommand("WINEDITOR_POPUP_UNDO")
        Assert.Empty(Controls(0))
        page.HandlePopupCommand("WINEDITOR_POPUP_REDO")
        Assert.Equal(MelriZa.enumDisplayObjectType.TIPO_TESTO, CType(Assert.Single(Controls(0)).tipo, MelriZa.enumDisplayObjectType))
    End Sub

    <Fact>
    Public Sub PageIsSavedAndOpenedBack()
        Dim page As VEAXKUri1SumupvQThgK.DisplayController = NewPage()
        page.HandlePopupCommand("WINEDITOR_POPUP_TEXT")
        Dim text As TalvaLor.CtrlWinClass = Controls(0)(0)
        text.CustomTitle = "Oil temperature"
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = ".\PAGE.WDBX"
        Assert.True(File.Exists(saved))

        ' The program started again, with no page open.
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()

        Dim opened As Integer = CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, "")
        Assert.True(opened >= 0)
        Dim back As TalvaLor.CtrlWinClass = Assert.Single(Controls(opened))
        Assert.Equal("Oil temperature", back.CustomTitle)
        Assert.Equal(text.posx, back.posx)
        Assert.Equal(text.posy, back.posy)
        Assert.False(MelriZaCommonModule.FormStates(opened).Frozen)
    End Sub

End Class
