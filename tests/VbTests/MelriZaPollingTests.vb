Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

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
        AppContext.AppContext.LanguageData.Reset()
        MelriZaCommonModule.CreatedTicks = 0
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

    ' The read plan of two devices, the second's bytes past the end of the list: the list grows
    ' and keeps the first device's entries.
    <Fact>
    Public Sub ReadPlanOfTwoDevicesGrowsItsListKeepingTheFirstDevicesEntries()
        Dim plan As New Dictionary(Of String, ApplicationRuntime.PollingModule.DeviceBlockInfo)
        Dim ranges(10) As MelriZaCommonModule.ReadRangeEntry
        Dim entryCount As Integer = 0
        ApplicationRuntime.PollingModule.AddReadRange(plan, "ENGINE", ranges, entryCount, &H1000, 8)
        ApplicationRuntime.PollingModule.AddReadRange(plan, "GEARBOX", ranges, entryCount, &H2000, 8)
        Assert.Equal(16, entryCount)
        Assert.Equal({"ENGINE", "GEARBOX"}, {ranges(1).FileName, ranges(16).FileName})
        Assert.Equal({&H1000UI, &H2007UI}, {ranges(1).StartAddress, ranges(16).StartAddress})
    End Sub

    ' Behind the key (the rights set here): a page of a measure on RPM, a memory value (5 bytes at
    ' &H4000 shown as Text (ASCII)) and a memory dump (32 bytes at &H4100), made from the popup and
    ' the properties window, saved and opened again on line, then polled: each shows what was
    ' read, and the measure goes on updating after them. Without the rights the dump shows #.
    <Fact>
    Public Sub MemoryValueAndDumpShowWhatThePollReadAndTheMeasureGoesOn()
        MelriZaEditorObjectsTests.WriteEngineDevice()
        ' The ECU: static table at &H3000 (its start at address 0), entry 0 (RPM) a byte at &H2000.
        WriteEcuMemory(0, {0, 0, &H30, 0})
        WriteEcuMemory(&H3000, {0, &H20, 0, 0, 1, 0})
        WriteEcuMemory(&H2000, {42})
        WriteEcuMemory(&H4000, Text.Encoding.ASCII.GetBytes("HELLO"))
        WriteEcuMemory(&H4100, Enumerable.Range(&H41, 32).Select(Function(b) CByte(b)).ToArray())
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43, 21, 0))
        MelriZaEditorObjectsTests.AddThroughPicker(page, "WINEDITOR_POPUP_MEASURE", Sub(picker) MelriZaEditorObjectsTests.TickChannel(picker, "RPM"))
        For Each add As String In {"WINEDITOR_POPUP_MEMORYADDRESS", "WINEDITOR_POPUP_MEMORYDUMP"}
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, If(add = "WINEDITOR_POPUP_MEMORYDUMP", 43, 163), If(add = "WINEDITOR_POPUP_MEMORYDUMP", 141, 21), 0))
            MelriZaEditorObjectsTests.AddThroughPicker(page, add, Sub(picker)
                                                                      picker.ListaDevice.Rows(0).Selected = True
                                                                      picker.SelezioneOk()
                                                                  End Sub)
        Next
        Dim made As List(Of TalvaLor.CtrlWinClass) = MelriZaCommonModule.ControlCache(slot).Values.OrderBy(Function(c) c.tipo).ToList()
        ' The memory value's address, size (item 5 of 1 to 8) and conversion (Text (ASCII), item 4).
        made.ForEach(Sub(c) c.Selected = False)
        Dim properties As MelriZa.frmProperties = MelriZaEditorObjectsTests.OpenProperties(made(1))
        Dim rows As DataGridViewRowCollection = MelriZaEditorObjectsTests.Grid(properties, "_mainGrid").Rows
        rows(3).Cells(0).Value = "0x4000"
        ' A new address takes its variable's size (none: 1); the size is chosen after it.
        properties.Apply_gen(False)
        rows = MelriZaEditorObjectsTests.Grid(properties, "_mainGrid").Rows
        rows(4).Cells(0).Value = CType(rows(4).Cells(0), DataGridViewComboBoxCell).Items(4).ToString
        Dim conversion As DataGridViewCell = MelriZaEditorObjectsTests.Grid(properties, "_scalingGrid").Rows(10).Cells(0)
        conversion.Value = CType(conversion, DataGridViewComboBoxCell).Items(4).ToString
        properties.Apply_gen(True)
        made(1).Selected = False
        ' The dump's address and size.
        properties = MelriZaEditorObjectsTests.OpenProperties(made(2))
        rows = MelriZaEditorObjectsTests.Grid(properties, "_mainGrid").Rows
        rows(3).Cells(0).Value = "0x4100"
        rows(5).Cells(0).Value = "32"
        properties.Apply_gen(True)
        Assert.Equal({5, 1024}, {made(1).VarAddressAndSize.VarSource.CustomSize(False), CInt(made(1).CustomConversionANDType)})
        made = MelriZaEditorObjectsTests.SavedAndOpenedAgain(slot, Sub()
                                                                       ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
                                                                       MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
                                                                   End Sub)
        page = MelriZaCommonModule.ItemControllers(made(0).windowindex)
        CalibrationTools.RefreshUpdatableState()
        ApplicationRuntime.PollingModule.RefreshEnabledDeviceTables()
        ' The rights, kept: the server check (which reads the key again) not due while polling.
        MelriZaCommonModule.CreatedTicks = Integer.MaxValue
        AccessControl.EditPermissions.CanReadStrings = True
        AccessControl.EditPermissions.CanReadTables = True
        Dim measure As MelriZa.Controllo_tipo_misura = CType(page.ControlsByKey(made(0).MyKeyInCollection), MelriZa.Controllo_tipo_misura)
        Dim value As MelriZa.Controllo_tipo_misura = CType(page.ControlsByKey(made(1).MyKeyInCollection), MelriZa.Controllo_tipo_misura)
        Dim dump As DataGridView = CType(page.ControlsByKey(made(2).MyKeyInCollection), MelriZa.Controllo_tipo_memorydump).MyDump
        MelriZaEditorObjectsTests.Poll(Function() value.MyValue.Text.Trim() = "HELLO")
        Assert.Equal("48454C4C4F", made(1).DatoHex_Originale)
        Assert.Equal("HELLO", value.MyValue.Text.Trim())
        Assert.Equal({"4142434445464748494A4B4C4D4E4F50", "ABCDEFGHIJKLMNOP"}, {CStr(dump.Rows(0).Cells(0).Value), CStr(dump.Rows(0).Cells(1).Value)})
        Assert.Equal("QRSTUVWXYZ[\]^_`", CStr(dump.Rows(1).Cells(1).Value))
        ' RPM at 43.
        WriteEcuMemory(&H2000, {43})
        MelriZaEditorObjectsTests.Poll(Function() measure.MyValue.Text.Trim() = "43")
        Assert.Equal("43", measure.MyValue.Text.Trim())
        AccessControl.EditPermissions.SetEditEnabled(False)
        MelriZaEditorObjectsTests.Poll(Function() CStr(dump.Rows(0).Cells(0).Value).StartsWith("#"))
        Assert.Equal(New String("#"c, 32), CStr(dump.Rows(0).Cells(0).Value))
    End Sub

    ' The page popup's Info: the device report shows a value of the device's report read from the
    ' ECU, here static table entry 2, which is no channel of the device.
    <Fact>
    Public Sub DeviceReportShowsTheValueReadForAnEntryThatIsNoChannel()
        MelriZaEditorObjectsTests.WriteEngineDevice()
        ' Saved a second later than the device was (the device cache keeps a file by its time in
        ' seconds).
        Threading.Thread.Sleep(1100)
        Dim device As New DataSet
        device.ReadXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        device.Tables.Add("DeviceInformation").Columns.Add("ReportStructure")
        device.Tables("DeviceInformation").Rows.Add("SW %s,v(*2)")
        device.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        ' The ECU: static table at &H3000, entry 0 (RPM) a byte at &H2000, entry 2 a byte at &H2002.
        WriteEcuMemory(0, {0, 0, &H30, 0})
        WriteEcuMemory(&H3000, {0, &H20, 0, 0, 1, 0})
        WriteEcuMemory(&H300C, {2, &H20, 0, 0, 1, 0})
        WriteEcuMemory(&H2002, {&H2A})
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        MelriZaEditorObjectsTests.AddThroughPicker(page, "WINEDITOR_POPUP_MEASURE", Sub(picker) MelriZaEditorObjectsTests.TickChannel(picker, "RPM"))
        Dim made As List(Of TalvaLor.CtrlWinClass) = MelriZaEditorObjectsTests.SavedAndOpenedAgain(slot, Sub()
                                                                                                             ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
                                                                                                             MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
                                                                                                         End Sub)
        CalibrationTools.BuildReportLines(CShort(made(0).windowindex))
        Assert.Contains("SW 0x2A", CalibrationTools.ExcludedTitles)
    End Sub

End Class
