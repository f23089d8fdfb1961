Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports W7kHE9rWcbWLx9JQ3mTM

' 027 MelriZa, the display program: on line, the polling reads a page's channels from the ECU
' (the ECU stand-in's memory image) and the page's measure shows the value read.
Public Class MelriZaPollingTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly folder As String

    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        ' Pages are saved as XML (the encrypted .WDB needs the program's key, which the stand-in lacks).
        AppContext.AppContext.ExportDataWindowEnabled = True
    End Sub

    ' The line closed and the pages closed, their changes dropped, for the tests that follow.
    Public Sub Dispose() Implements IDisposable.Dispose
        ApplicationRuntime.PollingModule.StopCommunication()
        MelriZaDisplayTests.ClosePages()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    ' Bytes put into the ECU's memory (the ECU stand-in's image file in the temp folder).
    Friend Shared Sub WriteEcuMemory(ByVal address As Long, ByVal bytes() As Byte)
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Seek(address, SeekOrigin.Begin)
            image.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    <Fact>
    Public Sub ChannelReadFromTheEcuLandsInThePagesMeasure()
        MelriZaDisplayTests.WriteTemplateDevice()
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        ' The ECU: static table at &H1000 (its start at address 0), entry 0 a 1-byte channel at &H2000 holding 42.
        WriteEcuMemory(0, {0, 0, &H10, 0})
        WriteEcuMemory(&H1000, {0, 0, &H20, 0, 1, 0})
        WriteEcuMemory(&H2000, {42})

        ' A page with a measure of the device's channel 0, made and saved off line.
        Dim slot As Short = CalibrationTools.AllocateDisplaySlot()
        MelriZaCommonModule.ControlCache(slot) = New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        With MelriZaCommonModule.FormStates(slot)
            .Databasepath = "."
            .DatabaseName = "PAGE"
            .DatabaseExtension = ".WDB"
            .Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        End With
        CalibrationTools.CreateWindowForm(slot, 0, 0, 800, 600, Nothing, "", "", "PAGE", True, True)
        Dim page As VEAXKUri1SumupvQThgK.DisplayController = MelriZaCommonModule.ItemControllers(slot)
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

        ' The communication line, as /ONLINE opens it.
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
        Assert.True(MelriZaCommonModule.IsGridVisible)

        ' The page opened on line, as the user opens it.
        Dim opened As Integer = CalibrationTools.OpenDeviceWindow(".\PAGE.WDBX", True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, "")
        Assert.True(opened >= 0)
        measure = Assert.Single(MelriZaCommonModule.ControlCache(opened).Values)

        ' The program's own poll ticks (the main window's timer), until the value is read.
        CalibrationTools.RefreshUpdatableState()
        ApplicationRuntime.PollingModule.RefreshEnabledDeviceTables()
        For tick As Integer = 1 To 20
            MainWindow.MainWindowModule.RunUpdateCycle()
            Application.DoEvents()
            If measure.RisultatoUltimaLettura Then Exit For
        Next
        Assert.True(measure.RisultatoUltimaLettura)
        Assert.Equal(42UL, measure.Valore_ULONG_DaDevice)
    End Sub

End Class
