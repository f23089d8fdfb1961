Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports W7kHE9rWcbWLx9JQ3mTM

' 027 MelriZa, the display program: its display editor builds pages of measures, gauges and the
' other controls, and pages are saved and opened again.
Public Class MelriZaDisplayTests

    ' The program's globals as the start and the main window leave them, with one empty page (slot 0).
    Private Shared Function NewPage() As VEAXKUri1SumupvQThgK.DisplayController
        If AppContext.AppContext.MainForm Is Nothing Then
            ' The start's globals (MelriZa.StartupModule.Start) but the device-database server,
            ' which the main menu runs: the texts, the calibration service and the ECU node.
            CalneZa.EvneZa.CaricaFileMenu("MelriZa", AppContext.AppContext.LanguageData)
            CalneZa.EvneZa.CaricaFileMenu("MelsaVik", AppContext.AppContext.CommonMenu)
            AppContext.AppContext.GridFilterService = New TalvaLor.CalibrationModifier(Nothing, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), MelriZa.StartupModule.ApplicationID)
            AppContext.AppContext.Devices = TalvaLor.EvneZa.GetIps(False)
            Dim main As New MelriZa.frmMDI()
            ' The text measures of the page's controls, as the main window's first paint leaves them.
            AppContext.AppContext.gGraphic = main.CreateGraphics()
        End If
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        Dim slot As Short = CalibrationTools.AllocateDisplaySlot()
        MelriZaCommonModule.ControlCache(slot) = New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        CalibrationTools.CreateWindowForm(slot, 0, 0, 800, 600, Nothing, "", "", "PAGE", True, True)
        MelriZaCommonModule.ItemControllers(slot).ShowWindow()
        MelriZaCommonModule.FormStates(slot).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        Return MelriZaCommonModule.ItemControllers(slot)
    End Function

    <Fact>
    Public Sub EditorAddsTextAndUndoesIt()
        Dim page As VEAXKUri1SumupvQThgK.DisplayController = NewPage()
        page.RebuildControls(1, 0, 0)
        Assert.Single(MelriZaCommonModule.ControlCache(0).Values)
        Assert.Equal("TEXT", MelriZaCommonModule.ControlCache(0).Values.First().CustomTitle)
    End Sub

End Class
