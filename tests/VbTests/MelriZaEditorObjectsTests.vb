Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

' 027 MelriZa, the display editor's objects: each kind added from the page's popup through the
' channel picker (frmDeviceChannel), the page saved and opened again with the objects' settings.
Public Class MelriZaEditorObjectsTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly folder As String

    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        AppContext.AppContext.ExportDataWindowEnabled = True
        WriteEngineDevice()
    End Sub

    ' The shipped texts and the test device, in the current folder.
    Friend Shared Sub WriteEngineDevice()
        MelriZaCommonModule.OperatorName = "L1"
        ' The shipped texts (the data folder's lang\MelriZa.SDBX), read as the start reads them.
        Directory.CreateDirectory("lang")
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "lang", "MelriZa.SDBX"), Path.Combine("lang", "MelriZa.SDBX"))
        CalneZa.EvneZa.CaricaFileMenu("MelriZa", AppContext.AppContext.LanguageData)
        ' The calibration editor's test device (K1, map M1) with two channels: RPM (a measure,
        ' static table entry 0) and POT (writable, entry 1).
        Directory.CreateDirectory("Templates")
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"), Path.Combine("Templates", "template.XML"))
        DalmeTraDevice.WriteCalibrationDevice()
        Dim data As New DataSet
        data.ReadXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        For Each channel As Object() In {New Object() {"RPM", 0, 0}, New Object() {"POT", 1, 1}}
            Dim row As DataRow = data.Tables("Channels").NewRow()
            row("FactoryName") = channel(0) : row("VarNameL1") = channel(0) : row("DescL1") = channel(0)
            row("Type") = channel(1) : row("TabAdr") = channel(2) : row("OffsetByte") = channel(2) : row("NByte") = 1
            row("MinGraph") = 0 : row("MaxGraph") = 255 : row("Unit") = "rpm" : row("Channel_ScalingID") = "IDENTITY"
            row("Min") = 0 : row("Max") = 255 : row("Format") = "0" : row("Signed") = False
            data.Tables("Channels").Rows.Add(row)
        Next
        data.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ApplicationRuntime.PollingModule.StopCommunication()
        MelriZaDisplayTests.ClosePages()
        AppContext.AppContext.LanguageData.Reset()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    ' The popup's command on a page, the picker answered as the user answers it once it shows.
    Friend Shared Sub AddThroughPicker(ByVal page As DisplayEditor.DisplayController, ByVal command As String, ByVal answer As Action(Of MelriZa.frmDeviceChannel))
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim picker As MelriZa.frmDeviceChannel = Application.OpenForms.OfType(Of MelriZa.frmDeviceChannel)().FirstOrDefault()
                                   If picker Is Nothing OrElse Not picker.SelectB.Visible Then Exit Sub
                                   timer.Stop()
                                   answer(picker)
                                   ' An answer that does not close it leaves it cancelled, not open.
                                   If picker.Visible Then picker.Close()
                               End Sub
        timer.Start()
        page.HandlePopupCommand(command)
        timer.Dispose()
    End Sub

    ' The channel of that name ticked, then Select.
    Friend Shared Sub TickChannel(ByVal picker As MelriZa.frmDeviceChannel, ByVal name As String)
        For Each row As DataGridViewRow In picker.ListaCanali.Rows
            If CStr(row.Cells("FactoryName").Value) = name Then row.Cells("Chk").Value = True
        Next
        picker.SelezioneOk()
    End Sub

    ' A page of the popup's commands, made off line, then opened on line: its controls.
    Private Shared Function PageOnLine(ByVal ParamArray adds As String()) As List(Of TalvaLor.CtrlWinClass)
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        For Each add As String In adds
            ' Each placed where the popup was opened, 120 px apart.
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43 + 120 * Array.IndexOf(adds, add), 21, 0))
            AddThroughPicker(page, add, Sub(picker) TickChannel(picker, If(add = "WINEDITOR_POPUP_POT", "POT", "RPM")))
        Next
        Return OpenedOnLine(slot)
    End Function

    ' The ECU: static table at &H3000 (its start at address 0); entry 0 (RPM) a byte at &H2000
    ' holding 42, entry 1 (POT) a byte at &H2001 holding 7 (the device's microchip LSB first). The
    ' page saved, then opened on line (as /ONLINE opens the line): its controls.
    Private Shared Function OpenedOnLine(ByVal slot As Integer) As List(Of TalvaLor.CtrlWinClass)
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Write({0, 0, &H30, 0}, 0, 4)
            image.Seek(&H2000, SeekOrigin.Begin)
            image.Write({42, 7}, 0, 2)
            image.Seek(&H3000, SeekOrigin.Begin)
            image.Write({0, &H20, 0, 0, 1, 0, 1, &H20, 0, 0, 1, 0}, 0, 12)
        End Using
        Dim made As List(Of TalvaLor.CtrlWinClass) = SavedAndOpenedAgain(slot, Sub()
                                                                                  ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
                                                                                  MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
                                                                                  Assert.True(MelriZaCommonModule.IsGridVisible)
                                                                              End Sub)
        CalibrationTools.RefreshUpdatableState()
        ApplicationRuntime.PollingModule.RefreshEnabledDeviceTables()
        Return made
    End Function

    ' The program's own poll ticks (the main window's timer, 20 ms apart), until the condition holds.
    Friend Shared Sub Poll(ByVal until As Func(Of Boolean))
        For tick As Integer = 1 To 20
            Threading.Thread.Sleep(20)
            MainWindow.MainWindowModule.RunUpdateCycle()
            Application.DoEvents()
            If until() Then Exit For
        Next
    End Sub

    <Fact>
    Public Sub PickerListsTheMeasuresAndItsPickLandsOnTheLed()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        Dim listed As String() = Nothing
        AddThroughPicker(page, "WINEDITOR_POPUP_LED", Sub(picker)
                                                          listed = picker.ListaCanali.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("FactoryName").Value)).ToArray()
                                                          TickChannel(picker, "RPM")
                                                      End Sub)
        ' Only the measures (even types) are offered for a LED; the writable POT is not.
        Assert.Equal({"RPM"}, listed)
        Dim led As TalvaLor.CtrlWinClass = Assert.Single(MelriZaCommonModule.ControlCache(0).Values)
        Assert.Equal(MelriZa.enumDisplayObjectType.TIPO_LED_DI_STATO, CType(led.tipo, MelriZa.enumDisplayObjectType))
        Assert.Equal("RPM", led.VarAddressAndSize.VarSource.FactoryName)
        Assert.Equal(0, led.VarAddressAndSize.VarSource.StaticTableIndex)
        Assert.Equal("ENGINE", led.DbMisBasePuro_get())
    End Sub

    ' An Apply that failed (the LED's bit cell emptied) leaves the window's later Apply working.
    <Fact>
    Public Sub PropertiesApplyWorksAgainAfterAFailedOne()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_LED", Sub(picker) TickChannel(picker, "RPM"))
        Dim led As TalvaLor.CtrlWinClass = Assert.Single(MelriZaCommonModule.ControlCache(slot).Values)
        Dim properties As MelriZa.frmProperties = OpenProperties(led)
        Dim rows As DataGridViewRowCollection = Grid(properties, "_ledGrid").Rows
        rows(7).Cells(0).Value = DBNull.Value
        Record.Exception(Sub() properties.Apply_gen(False))
        ' Then as LedLightsOnlyOutsideItsThresholds: comparison item 1, low 10, high 100, bit 3.
        rows(1).Cells(0).Value = CType(rows(1).Cells(0), DataGridViewComboBoxCell).Items(1).ToString
        rows(3).Cells(0).Value = "10" : rows(5).Cells(0).Value = "100" : rows(7).Cells(0).Value = "3"
        properties.Apply_gen(True)
        Assert.Equal({10.0, 100.0}, {led.LedLimMinIng, led.LedLimMaxIng})
    End Sub

    <Fact>
    Public Sub PageOfPotAndMemoryValueIsSavedAndOpenedBack()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        Dim listed As String() = Nothing
        AddThroughPicker(page, "WINEDITOR_POPUP_POT", Sub(picker)
                                                          listed = picker.ListaCanali.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("FactoryName").Value)).ToArray()
                                                          TickChannel(picker, "POT")
                                                      End Sub)
        ' Only the writable channels (odd types) are offered for a pot.
        Assert.Equal({"POT"}, listed)
        ' A memory value asks for the device only.
        AddThroughPicker(page, "WINEDITOR_POPUP_MEMORYADDRESS", Sub(picker)
                                                                    picker.ListaDevice.Rows(0).Selected = True
                                                                    picker.SelezioneOk()
                                                                End Sub)
        Dim made As List(Of TalvaLor.CtrlWinClass) = MelriZaCommonModule.ControlCache(slot).Values.OrderBy(Function(c) c.tipo).ToList()
        Assert.Equal({6S, 11S}, made.Select(Function(c) c.tipo).ToArray())
        ' The program started again, with no page open.
        Dim back As List(Of TalvaLor.CtrlWinClass) = SavedAndOpenedAgain(slot)
        Assert.Equal({6S, 11S}, back.Select(Function(c) c.tipo).ToArray())
        ' The pot on the POT channel (static table entry 1), the memory value at its address.
        Assert.Equal(1, back(0).VarAddressAndSize.VarSource.StaticTableIndex)
        Assert.Equal(-1, back(1).VarAddressAndSize.VarSource.StaticTableIndex)
        Assert.Equal("0x0", back(1).CustomTitle)
        Assert.All(back, Sub(c) Assert.Equal("ENGINE", c.DbMisBasePuro_get()))
    End Sub

    ''' <summary>A page whose device was removed since it was saved: its opening asks (message 18, the shipped text) for another device; No opens nothing.</summary>
    <Fact>
    Public Sub PageWhoseDeviceIsGoneAsksForAnotherOne()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        AddThroughPicker(page, "WINEDITOR_POPUP_MEASURE", Sub(picker) TickChannel(picker, "RPM"))
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = MelriZaCommonModule.FormStates(slot).Databasepath & "\PAGE.WDBX"
        ' Gone while the page is open: the device list's reset (the device manager's
        ' WM_ECTDN_RESET_DEVICE_LIST, run by the main window's cycle) rebinds the page with no
        ' device to read.
        Directory.Delete(Path.Combine("DEVICE", "ENGINE.DEV"), True)
        CalibrationTools.RefreshAllDevices()
        Assert.True(MelriZaCommonModule.FormStates(slot).Loaded)
        MelriZaDisplayTests.ClosePages()
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        Dim opened As Integer
        Dim asked As List(Of String) = DalmeTraDevice.Answered(Sub() opened = CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, ""))
        Assert.Equal(-1, opened)
        Assert.Matches("^Device \[.*ENGINE.*\] not found\. Choose another one\?$", asked(0))
    End Sub

    ''' <summary>A page's device read again after another device failed to read: it is read anew, with its channels.</summary>
    <Fact>
    Public Sub DeviceReadAgainAfterAnotherFailedHasItsChannels()
        Dim state As New MelriZa.DisplayFormStateClass()
        Dim read As Func(Of String, Boolean) = Function(device) state.setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, device, AppContext.AppContext.DeviceCatalog)
        Assert.True(read("ENGINE"))
        Assert.False(read("GONE"))
        Assert.True(read("ENGINE"))
        Assert.Equal(2, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels").Rows.Count)
    End Sub

    ''' <summary>Shift and plus on a pot's slider that keeps its full range: a step of 1% of the range.</summary>
    <Fact>
    Public Sub ShiftPlusOnTheFullRangeSliderStepsOnePercent()
        Dim slider As New MelriZa.Controllo_SliderDouble()
        slider.incrementa(1)
        Assert.Equal(42949671.0, slider.GetSlidingFreedomValueBin())
    End Sub

    <Fact>
    Public Sub LedAndPotShowTheirChannelsPolledFromTheEcu()
        Dim made As List(Of TalvaLor.CtrlWinClass) = PageOnLine("WINEDITOR_POPUP_LED", "WINEDITOR_POPUP_POT")
        Poll(Function() made.All(Function(c) c.RisultatoUltimaLettura))
        Assert.Equal({42UL, 7UL}, made.Select(Function(c) c.Valore_ULONG_DaDevice).ToArray())
    End Sub

    ''' <summary>A pass that reads another device's label (as ReadAllControls passes it) leaves a polled measure's last reading as it was.</summary>
    <Fact>
    Public Sub ReadingAnotherLabelKeepsThisLabelsLastReading()
        Dim measure As TalvaLor.CtrlWinClass = Assert.Single(PageOnLine("WINEDITOR_POPUP_MEASURE"))
        Poll(Function() measure.RisultatoUltimaLettura)
        Assert.True(measure.RisultatoUltimaLettura)
        MelriZaCommonModule.ItemControllers(measure.windowindex).ReadControls("OTHER", False)
        Assert.True(measure.RisultatoUltimaLettura)
    End Sub

    <Fact>
    Public Sub ReopenedPageShowsItsObjectsAtTheirPlacesWithTheirPolledValues()
        Dim made As List(Of TalvaLor.CtrlWinClass) = PageOnLine("WINEDITOR_POPUP_MEASURE", "WINEDITOR_POPUP_LED", "WINEDITOR_POPUP_POT", "WINEDITOR_POPUP_GAUGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(made(0).windowindex)
        Poll(Function() made.All(Function(c) c.RisultatoUltimaLettura))
        ' Measure (2), LED (4), gauge (5) and pot (6) where they were placed.
        Dim shown As Control() = made.Select(Function(c) CType(page.ControlsByKey(c.MyKeyInCollection), Control)).ToArray()
        Assert.Equal({New Point(40, 24), New Point(160, 24), New Point(400, 24), New Point(280, 24)}, shown.Select(Function(c) c.Location).ToArray())
        Dim measure As MelriZa.Controllo_tipo_misura = CType(shown(0), MelriZa.Controllo_tipo_misura)
        Assert.Equal("42", measure.MyValue.Text.Trim())
        ' The pot's value (POT, 7, and its unit) in a box as wide as the pot.
        Dim pot As MelriZa.Controllo_tipo_potenziometro = CType(shown(3), MelriZa.Controllo_tipo_potenziometro)
        Assert.Equal("7 rpm", pot.MyPotValue.Text)
        Assert.Equal(pot.Width, pot.MyPotValue.Width)
    End Sub

    <Fact>
    Public Sub LedLightsOnlyOutsideItsThresholds()
        Dim led As TalvaLor.CtrlWinClass = Assert.Single(PageOnLine("WINEDITOR_POPUP_LED"))
        ' Its properties window (a new LED's thresholds are 0 and 0, so it never lights): comparison
        ' item 1 (lit outside low .. high), low 10, high 100, bit 3 in their rows, Apply.
        Dim properties As MelriZa.frmProperties = OpenProperties(led)
        Dim rows As DataGridViewRowCollection = Grid(properties, "_ledGrid").Rows
        rows(1).Cells(0).Value = CType(rows(1).Cells(0), DataGridViewComboBoxCell).Items(1).ToString
        rows(3).Cells(0).Value = "10" : rows(5).Cells(0).Value = "100" : rows(7).Cells(0).Value = "3"
        properties.Apply_gen(True)
        Assert.Equal({10.0, 100.0}, {led.LedLimMinIng, led.LedLimMaxIng})
        Assert.Equal("3", CStr(rows(7).Cells(0).Value))
        Poll(Function() led.RisultatoUltimaLettura)
        Assert.False(led.LedCondition)
        ' RPM at 200.
        MelriZaPollingTests.WriteEcuMemory(&H2000, {200})
        Poll(Function() led.LedCondition)
        Assert.True(led.LedCondition)
    End Sub

    <Fact>
    Public Sub PotLimitsAndDefaultTypedInThePropertiesWindowAreSaved()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_POT", Sub(picker) TickChannel(picker, "POT"))
        ' The pot page's min (row 3), max (5) and default (7), Apply.
        Dim properties As MelriZa.frmProperties = OpenProperties(Assert.Single(MelriZaCommonModule.ControlCache(slot).Values))
        Dim rows As DataGridViewRowCollection = Grid(properties, "_potGrid").Rows
        rows(3).Cells(0).Value = "5" : rows(5).Cells(0).Value = "200" : rows(7).Cells(0).Value = "50"
        properties.Apply_gen(True)
        Dim pot As TalvaLor.CtrlWinClass = Assert.Single(SavedAndOpenedAgain(slot))
        Assert.Equal({5UL, 200UL, 50UL}, {pot.PotLimMinCustom_NOT_scaled, pot.PotLimMaxCustom_NOT_scaled, pot.CustomDatoDefaultInBinario_positivo})
    End Sub

    ' A default typed outside the typed min and max is set back to that limit, not to the
    ' variable's own range (0 .. 255), as leaving its cell checks it.
    <Fact>
    Public Sub PotDefaultOutsideTheTypedLimitsIsSetToThatLimit()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_POT", Sub(picker) TickChannel(picker, "POT"))
        Dim properties As MelriZa.frmProperties = OpenProperties(Assert.Single(MelriZaCommonModule.ControlCache(slot).Values))
        Dim rows As DataGridViewRowCollection = Grid(properties, "_potGrid").Rows
        Dim cancel As Boolean
        rows(3).Cells(0).Value = "5" : rows(5).Cells(0).Value = "200" : rows(7).Cells(0).Value = "2"
        properties.validazione(slot, cancel)
        Assert.Equal("5", CStr(rows(7).Cells(0).Value))
        rows(7).Cells(0).Value = "250"
        properties.validazione(slot, cancel)
        Assert.Equal("200", CStr(rows(7).Cells(0).Value))
        properties.Apply_gen(True)
    End Sub

    <Fact>
    Public Sub CalibrationValueAndMapArePickedFromTheDescriptorsCalibrations()
        ' A calibration page (the mode its opening sets).
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        MelriZaCommonModule.FormStates(slot).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
        Dim listed As String() = Nothing
        AddThroughPicker(page, "WINEDITOR_POPUP_CALIBRATIONVALUE", Sub(picker)
                                                                       ' The page's first calibration: its descriptor chosen.
                                                                       picker.ListaDescrittori.SelectedIndex = 0
                                                                       listed = picker.ListaCanali.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("FactoryName").Value)).ToArray()
                                                                       TickChannel(picker, "K1")
                                                                   End Sub)
        Assert.Equal({"K1"}, listed)
        ' The next pick offers the page's descriptor, and a map is picked alone, by its row.
        AddThroughPicker(page, "WINEDITOR_POPUP_CALIBRATIONMAP", Sub(picker)
                                                                     listed = {picker.ListaDescrittori.Text}
                                                                     picker.ListaCanali.Rows(0).Selected = True
                                                                     picker.SelezioneOk()
                                                                 End Sub)
        Assert.Equal({"MAIN"}, listed)
        Dim made As List(Of TalvaLor.CtrlWinClass) = MelriZaCommonModule.ControlCache(slot).Values.OrderBy(Function(c) c.tipo).ToList()
        Assert.Equal({103S, 105S}, made.Select(Function(c) c.tipo).ToArray())
        Assert.Equal({"K1", "M1"}, made.Select(Function(c) c.VarAddressAndSize.VarSource.FactoryName).ToArray())
        ' Their places in the calibration table.
        Assert.Equal({0L, 2L}, made.Select(Function(c) c.VarAddressAndSize.VarSource.CalibrationOffset).ToArray())
        Assert.Equal("MAIN", MelriZaCommonModule.FormStates(slot).Base.Descriptor)
    End Sub

    <Fact>
    Public Sub TitleAndFormatChangedInThePropertiesWindowAreKept()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_MEASURE", Sub(picker) TickChannel(picker, "RPM"))
        Dim properties As MelriZa.frmProperties = OpenProperties(Assert.Single(MelriZaCommonModule.ControlCache(slot).Values))
        ' The title typed in its row (8) of the main settings grid, the format in its row (12) of
        ' the scaling grid, the command page's shortcut key (row 4) its third item and its size
        ' (row 5) 40, then Apply.
        Grid(properties, "_mainGrid").Rows(8).Cells(0).Value = "SPEED"
        Grid(properties, "_scalingGrid").Rows(12).Cells(0).Value = "0.0"
        Dim command As DataGridViewRowCollection = Grid(properties, "_commandGrid").Rows
        command(4).Cells(0).Value = CType(command(4).Cells(0), DataGridViewComboBoxCell).Items(2).ToString
        command(5).Cells(0).Value = "40"
        properties.Apply_gen(True)
        Dim measure As TalvaLor.CtrlWinClass = Assert.Single(MelriZaCommonModule.ControlCache(slot).Values)
        Assert.Equal({"SPEED", "0.0", "2", "40"}, {measure.CustomTitle, measure.CustomFormat, CStr(measure.CommandShortCutIndex), CStr(measure.CommandSize)})
        measure = Assert.Single(SavedAndOpenedAgain(slot))
        Assert.Equal({"SPEED", "0.0", "2", "40"}, {measure.CustomTitle, measure.CustomFormat, CStr(measure.CommandShortCutIndex), CStr(measure.CommandSize)})
    End Sub

    ''' <summary>A measure's settings read again from its channel (as the popup's reset of its properties reads them) with no ECU node set up (the node list empty): the channel is found by its static table entry.</summary>
    <Fact>
    Public Sub ResetPropertiesWithNoEcuNodeReadsTheChannelByItsTableEntry()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_MEASURE", Sub(picker) TickChannel(picker, "RPM"))
        Dim measure As TalvaLor.CtrlWinClass = Assert.Single(MelriZaCommonModule.ControlCache(slot).Values)
        measure.CustomTitle = "SPEED"
        Dim nodes As List(Of TalvaLor.ECTServerNode) = AppContext.AppContext.Devices
        AppContext.AppContext.Devices = New List(Of TalvaLor.ECTServerNode)
        Dim changed As Boolean
        Try
            CalibrationTools.LoadControlFromDatabase(measure, False, changed)
        Finally
            AppContext.AppContext.Devices = nodes
        End Try
        Assert.True(changed)
        ' The channel's name (language 1) and unit.
        Assert.Equal({"RPM", "rpm"}, {measure.DtbTitle(1), measure.CustomAuxiliaryText})
    End Sub

    <Fact>
    Public Sub PropertiesWindowNamesItsPagesAndRowsWithTheShippedTexts()
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        AddThroughPicker(MelriZaCommonModule.ItemControllers(slot), "WINEDITOR_POPUP_MEASURE", Sub(picker) TickChannel(picker, "RPM"))
        Dim properties As MelriZa.frmProperties = OpenProperties(Assert.Single(MelriZaCommonModule.ControlCache(slot).Values))
        ' The measure's pages (general, scaling, look, command, slider) and every row shown: words, not empty nor an ID such as TXT70.
        Assert.Equal(5, properties.Prop.TabPages.Count)
        For Each tab As TabPage In properties.Prop.TabPages
            Assert.Matches("[a-z]", tab.Text)
            For Each row As DataGridViewRow In tab.Controls.OfType(Of DataGridView)().Single().Rows
                If row.Visible Then Assert.Matches("[a-z]", CStr(row.HeaderCell.Value))
            Next
        Next
    End Sub

    <Fact>
    Public Sub StripChartDrawsThePolledChannelOverTime()
        Dim measure As TalvaLor.CtrlWinClass = Assert.Single(PageOnLine("WINEDITOR_POPUP_MEASURE"))
        ' The popup's strip chart item on the page.
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(measure.windowindex)
        page.HandlePopupCommand("WINEDITOR_POPUP_SEND_TO_CHART")
        Assert.Equal(MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, MelriZaCommonModule.FormStates(measure.windowindex).Sottomodalita_comunicazione)
        Dim line As Nevron.Chart.NLineSeries = CType(page.ChartPane.ChartControl.Charts(0).Series(0), Nevron.Chart.NLineSeries)
        Poll(Function() measure.RisultatoUltimaLettura)
        Dim lastTime As Double = CDbl(line.XValues(line.XValues.Count - 1))
        Poll(Function() CDbl(line.XValues(line.XValues.Count - 1)) > lastTime)
        ' The newest point is at a later time, at the channel's value.
        Assert.True(CDbl(line.XValues(line.XValues.Count - 1)) > lastTime)
        Assert.Equal(42.0, CDbl(line.Values(line.Values.Count - 1)))
        ' The same item takes the page back to its controls (then it is closed).
        page.HandlePopupCommand("WINEDITOR_POPUP_SEND_TO_CHART")
        Assert.Equal(MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, MelriZaCommonModule.FormStates(measure.windowindex).Sottomodalita_comunicazione)
    End Sub

    ' Measures of RPM, each with what its properties window sets on it, on a page opened on line
    ' and polled; the rights of the interface key (refused by the stand-in) set as a test sets them.
    Private Shared Function RpmMeasuresOnLine(ByVal ParamArray settings As Action(Of TalvaLor.CtrlWinClass)()) As List(Of TalvaLor.CtrlWinClass)
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        For Each setting As Action(Of TalvaLor.CtrlWinClass) In settings
            page.OnAreaMouseDown(page.ContentPanel, New MouseEventArgs(MouseButtons.Right, 1, 43 + 120 * Array.IndexOf(settings, setting), 21, 0))
            AddThroughPicker(page, "WINEDITOR_POPUP_MEASURE", Sub(picker) TickChannel(picker, "RPM"))
            setting(MelriZaCommonModule.ControlCache(slot).Values.Last())
        Next
        Dim made As List(Of TalvaLor.CtrlWinClass) = OpenedOnLine(slot).OrderBy(Function(c) c.posx).ToList()
        Poll(Function() made.All(Function(c) c.RisultatoUltimaLettura))
        AccessControl.EditPermissions.CanEdit = True
        Return made
    End Function

    ''' <summary>A value typed in a measure's editor (double click, Enter) is written to the ECU as typed, whatever its format, and the next one after it.</summary>
    <Fact>
    Public Sub ValueTypedInTheMeasureIsWrittenToTheEcu()
        Dim measure As TalvaLor.CtrlWinClass = Assert.Single(RpmMeasuresOnLine(Sub(c) c.CustomFormat = "0"))
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(measure.windowindex)
        page.OnValueTextDoubleClick(CType(page.ControlsByKey(measure.MyKeyInCollection), MelriZa.Controllo_tipo_misura).MyValue, EventArgs.Empty)
        Dim editor As TextBox = page.EditorsByKey(measure.MyKeyInCollection).EditFreedomTextBox
        ' The editor opens over the value it edits.
        Dim shown As MelriZa.Controllo_tipo_misura = CType(page.ControlsByKey(measure.MyKeyInCollection), MelriZa.Controllo_tipo_misura)
        Assert.Equal(shown.Left + shown.MyValue.Left, editor.Left)
        ' The format as the properties window sets it.
        For Each format As String In {"0", "0.0"}
            measure.CustomFormat = format
            For Each typed As Byte In {26, 9}
                editor.Text = CStr(typed)
                page.OnTextBoxKeyPress(editor, New KeyPressEventArgs(ChrW(Keys.Enter)))
                Assert.Equal(typed, MelriZaToolBarTests.EcuMemory(&H2000))
                ' The editor shows the value in the format.
                Assert.Equal(typed & If(format = "0", "", ".0"), editor.Text)
            Next
        Next
    End Sub

    ''' <summary>A command's picture clicked twice sends its ON value, then its OFF value; one of a bit sequence sets its bits, then clears them.</summary>
    <Fact>
    Public Sub CommandClickedTwiceSendsOnThenOff()
        Dim commands As List(Of TalvaLor.CtrlWinClass) = RpmMeasuresOnLine(Sub(c)
                                                                               c.CommandEnabled = True : c.CommandValue_ON = "200" : c.CommandValue_OFF = "42" : c.CommandSize = 40
                                                                           End Sub,
                                                                           Sub(c)
                                                                               c.CommandEnabled = True : c.BitSequence = "0,3" : c.CommandSize = 40
                                                                           End Sub)
        ' RPM, 42, is the first command's OFF value; of the second's bits 0 and 3, 0 is clear.
        For Each command As TalvaLor.CtrlWinClass In commands
            Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(command.windowindex)
            Dim shown As MelriZa.Controllo_tipo_misura = CType(page.ControlsByKey(command.MyKeyInCollection), MelriZa.Controllo_tipo_misura)
            For Each sent As Byte In If(command.BitSequence = "", New Byte() {200, 42}, New Byte() {43, 34})
                ' Each click on the state polled since the last one.
                Poll(Function() command.RisultatoUltimaLettura)
                Dim picture As Control = shown.Controls(shown.CommandIndex)
                AccessControl.EditPermissions.CanEdit = True
                page.OnCommandImageMouseDown(picture, New MouseEventArgs(MouseButtons.Left, 1, picture.Width \ 2, picture.Height \ 2, 0))
                Assert.Equal(sent, MelriZaToolBarTests.EcuMemory(&H2000))
            Next
        Next
    End Sub

    ' The popup's Properties on that object, in edit mode, which the interface permission key
    ' grants (refused by the stand-in).
    Friend Shared Function OpenProperties(ByVal item As TalvaLor.CtrlWinClass) As MelriZa.frmProperties
        item.Selected = True
        MelriZaCommonModule.FormStates(item.windowindex).Modifica_Abilitata = True
        MelriZaCommonModule.ItemControllers(item.windowindex).HandlePopupCommand("WINEDITOR_POPUP_PROPERTIES")
        Dim properties As MelriZa.frmProperties = AppContext.AppContext.PropertyController
        Assert.True(properties.Visible)
        Return properties
    End Function

    ' The page saved, closed and opened again, as the program started again (with what comes
    ' first): its objects.
    Friend Shared Function SavedAndOpenedAgain(ByVal slot As Integer, Optional ByVal beforeOpening As Action = Nothing) As List(Of TalvaLor.CtrlWinClass)
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.HandlePopupCommand("WINEDITOR_POPUP_SAVE")
        Dim saved As String = MelriZaCommonModule.FormStates(slot).Databasepath & "\PAGE.WDBX"
        page.Modified = False
        page.OnFormClosing(Nothing, New FormClosingEventArgs(CloseReason.UserClosing, False))
        MelriZaCommonModule.ControlCache.Clear()
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        If beforeOpening IsNot Nothing Then beforeOpening()
        Dim opened As Integer = CalibrationTools.OpenDeviceWindow(saved, True, MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS, "")
        Assert.True(opened >= 0)
        Return MelriZaCommonModule.ControlCache(opened).Values.OrderBy(Function(c) c.tipo).ToList()
    End Function

    Friend Shared Function Grid(ByVal properties As MelriZa.frmProperties, ByVal name As String) As DataGridView
        Return CType(GetType(MelriZa.frmProperties).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(properties), DataGridView)
    End Function

End Class
