Imports System.IO
Imports Xunit
Imports App.DeviceStatus
Imports MelriZaCommon

' 027 MelriZa, the display program: a page's calibration-array control on a map shows the map
' read from the ECU (the ECU stand-in's memory image) in its grid and its 3D chart; a cell changed
' in the grid is written to the ECU and reported to the main menu.
Public Class MelriZaCalibrationArrayTests
    Implements IDisposable, IClassFixture(Of MelriZaMainWindow)

    Private ReadOnly folder As String

    Public Sub New(ByVal start As MelriZaMainWindow)
        folder = Path.Combine(start.DataDir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        ' The language of the texts, as the start reads it (the default, 1).
        MelriZaCommonModule.OperatorName = "L1"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AccessControl.EditPermissions.CanEdit = False
        ApplicationRuntime.PollingModule.StopCommunication()
        AppContext.AppContext.LanguageData.Reset()
        MelriZaDisplayTests.ClosePages()
        Environment.CurrentDirectory = Path.GetDirectoryName(folder)
    End Sub

    ' The map M1 on a page, loaded as the program loads it, a step a call; a calibration value
    ' (tipo 103) placed before it on request.
    Private Function OpenMap(Optional ByVal valueFirst As Boolean = False) As MelriZa.Controllo_tipo_CalibrationArray
        ' The calibration editor's test device: a 2 x 3 map of bytes in the table at &H1000.
        Directory.CreateDirectory("Templates")
        File.Copy(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "Templates", "template.XML"), Path.Combine("Templates", "template.XML"))
        DalmeTraDevice.WriteCalibrationDevice()
        Dim data As New DataSet
        data.ReadXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"))
        For Each mapRow As DataRow In data.Tables("CalibrationMaps").Rows
            mapRow("ELFVarType") = 0
        Next
        data.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        AppContext.AppContext.DeviceCatalog.LoadDeviceList(Nothing, Nothing, AppContext.AppContext.AlterDeviceMode, "TEST", False, False, False)
        MelriZaCommonModule.FormStates = New MelriZa.DisplayFormStateClass() {New MelriZa.DisplayFormStateClass()}
        MelriZaCommonModule.ControlCache.Clear()
        ' The shipped texts, read as the start reads them.
        AppContext.AppContext.LanguageData.ReadXml(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "011_DeviceAssignment", "data", "lang", "MelriZa.SDBX"))
        ' The ECU: its static table at &H3000 (the start at address 0); the calibration table: K1,
        ' the breakpoints 10 20 30 and 1 2, the values 1 to 6.
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
            image.Write({0, 0, &H30, 0}, 0, 4)
            image.Seek(&H1000, SeekOrigin.Begin)
            image.Write({0, 0, 10, 20, 30, 1, 2, 1, 2, 3, 4, 5, 6}, 0, 13)
        End Using
        ApplicationRuntime.PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
        MelriZaCommonModule.IsGridVisible = AppContext.AppContext.Devices(0).Connected
        Assert.True(MelriZaCommonModule.IsGridVisible)

        ' A page, and the map added to it as the editor's map item adds it once M1 is picked.
        Dim slot As Integer = MelriZa.ActiveWindowProvider.NewDisplayPage("PAGE")
        Dim page As DisplayEditor.DisplayController = MelriZaCommonModule.ItemControllers(slot)
        page.ShowWindow()
        ' The main window that holds the page, on screen as the program shows it.
        page.ContentPanel.FindForm().MdiParent.Show()
        Dim state As MelriZa.DisplayFormStateClass = MelriZaCommonModule.FormStates(slot)
        Dim fm As String = "", expert As Boolean
        Assert.True(state.setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, "ENGINE", AppContext.AppContext.DeviceCatalog))
        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, expert, True, True, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, state.update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, "ENGINE", fm)
        state.CalibrationListType = 105
        state.Base.DeviceCompleFileName_full = AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown("ENGINE")
        state.Base.Descriptor = "MAIN"
        state.Base.Calibration1BasedIndex = 1
        state.Base.DescriptorCategory = 1
        Dim base, model, device As String
        base = "" : model = "" : device = ""
        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("ENGINE", base, model, device)
        If valueFirst Then
            Dim valueId As Integer = CalibrationTools.NextControlId(slot)
            Dim value As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = CalibrationTools.BuildTimestampedId(slot, valueId), .windowindex = slot, .ID = valueId, .tipo = 103}
            MelriZaCommonModule.ControlCache(slot).Add(value.ID, value)
            page.BuildControl(value)
        End If
        Dim id As Integer = CalibrationTools.NextControlId(slot)
        Dim map As New TalvaLor.CtrlWinClass With {.MyKeyInCollection = CalibrationTools.BuildTimestampedId(slot, id), .windowindex = slot, .ID = id, .tipo = 105}
        map.DbMis_set(base, model, device)
        ' The map's place in its table, as the channel picker returns it for a device not read from an ELF.
        map.VarAddressAndSize.VarSource.Type = CType(1, CalneZa.ECTConst.AddressType)
        map.VarAddressAndSize.VarSource.FactoryName = "M1"
        map.VarAddressAndSize.VarSource.CalibrationOffset = 2
        Assert.True(page.TryLoadCalibration(AppContext.AppContext.MainForm, map, state.update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps"), state.update_controllo_da_vettore_DbDeviceDiverso.Dataset, fm))
        map.GridIsVisible = True
        map.SamplingType = CType(-1, CalneZa.ECTConst.SamplingTypes)
        map.CtrlAggiornabile = True
        map.CalibrationArray_First_Run = True
        map.CalibrationArray_Reset_Layout = True
        MelriZaCommonModule.ControlCache(slot).Add(map.ID, map)
        page.BuildControl(map)
        page.LayoutDisplayControl(True, map, -1, False, True, True)
        state.FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True
        Dim found As Boolean
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = page.GetCalibrationArray(map.MyKeyInCollection, found)
        Assert.True(found)

        For tick As Integer = 1 To 5
            editor.Ricaricami()
            If editor.Stability = CalneZa.ECTConst.ArrayStabilitylevels.RUNNING Then Exit For
        Next
        ' The page's calibration entry, which its opening builds.
        CalibrationTools.BuildCalibrationEntry(slot)
        Return editor
    End Function

    <Fact>
    Public Sub MapShowsItsValuesInTheGridAndThe3dSurface()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap()
        ' The grid: the first break points over the columns, the second ones on the rows.
        Assert.Equal({"10", "20", "30"}, editor.Grid_New.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray())
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, editor.Grid_New.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))).ToArray())
        ' Its tool bar and 2D chart menu read their texts from lang/MelriZa.SDBX: none shows its ID.
        Assert.DoesNotContain(editor.ToolStripVettore.Items.Cast(Of ToolStripItem).Concat(editor.MenuStrip2d.Items.Cast(Of ToolStripItem)), Function(i) i.Text = i.Name OrElse i.ToolTipText = i.Name)

        ' The 3D view from its toolbar button: a 3 x 2 surface of the values, on the opened pane.
        ' (the click on the button as the tool strip reports it: Mono's PerformClick reports none)
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor.ToolStripVettore, {New ToolStripItemClickedEventArgs(editor.ToolStripVettore.Items("BUTTON14"))})
        Application.DoEvents()
        Dim surface As Nevron.Chart.NGridSurfaceSeries = CType(editor.Chart3d.Charts(0).Series(0), Nevron.Chart.NGridSurfaceSeries)
        Assert.Equal({3, 2}, {surface.Data.GridSizeX, surface.Data.GridSizeZ})
        Assert.Equal({1.0, 6.0}, {surface.Data.GetDoubleValue(0, 0), surface.Data.GetDoubleValue(2, 1)})
        Assert.True(editor.Chart3d.Height > 1)
    End Sub

    ''' <summary>The 3D view chosen while the curve chart is shown: the curve button is released, as a reload reads it.</summary>
    <Fact>
    Public Sub ThreeDViewChosenOverTheCurveChartReleasesTheCurveButton()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap()
        For Each button As String In {"BUTTON11", "BUTTON14"}
            GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor.ToolStripVettore, {New ToolStripItemClickedEventArgs(editor.ToolStripVettore.Items(button))})
            Assert.True(MelriZa.DSCM_Module.isSel(editor.ToolStripVettore.Items(button)))
        Next
        Assert.False(MelriZa.DSCM_Module.isSel(editor.ToolStripVettore.Items("BUTTON11")))
    End Sub

    ''' <summary>
    ''' Step mode (a type 8 map's animation) at 15 and 1.5, then at 15.01, the same at one decimal:
    ''' the interval found first stays published.
    ''' </summary>
    <Fact>
    Public Sub StepModeKeepsTheFoundIntervalWhileTheInputsStayTheSame()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap()
        editor.Aggiorna_breakpoint_attivo_in_Grid_gradoni(15, 1.5)
        Dim found As Integer() = {editor.ChartVar_animated_pre_C_BP, editor.ChartVar_animated_pre_R_BP}
        Assert.Equal({2, 1}, found)
        editor.Aggiorna_breakpoint_attivo_in_Grid_gradoni(15.01, 1.5)
        Assert.Equal(found, {editor.ChartVar_animated_pre_C_BP, editor.ChartVar_animated_pre_R_BP})
        Assert.Equal({20.0, 1.0}, {editor.ChartVar_animated_pre_C_BP_Val, editor.ChartVar_animated_pre_R_BP_Val})
    End Sub

    ''' <summary>A calibration page (its submode) holding a value before its map: the map's graphs are refreshed.</summary>
    <Fact>
    Public Sub CalibrationPageRefreshesItsMapsGraphsPastItsValues()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap(True)
        Dim slot As Integer = CalibrationTools.FindControlByKey(editor.CtrlWinKey).windowindex
        MelriZaCommonModule.FormStates(slot).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
        Assert.Null(Record.Exception(Sub() MelriZaCommonModule.ItemControllers(slot).RefreshCalibrationGraphs()))
    End Sub

    ''' <summary>The byte at the address in the ECU stand-in's memory.</summary>
    Private Shared Function EcuByte(ByVal address As Integer) As Byte
        Using image As New FileStream(Path.Combine(Path.GetTempPath(), "EcbClientDLL-ecu.img"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            image.Seek(address, SeekOrigin.Begin)
            Return CByte(image.ReadByte())
        End Using
    End Function

    ''' <summary>
    ''' The change notice (1300, from the displays: 1303) that the change sends to the main menu (a
    ''' program named ECTMainMenu.exe runs meanwhile), as the main menu's message window reads it.
    ''' The user32 stand-in copies the block into its shared area (mapped at &amp;H30000000, its
    ''' first word the offset of the next block, the first at 8) and posts nothing to a window of
    ''' the sender's own process: the block is handed to the window here.
    ''' </summary>
    Private Shared Function NoticeOf(ByVal change As Action) As CalibrationEditing.CalibrationEditorModule.PendingWriteBatch
        Dim mainMenu As Process = MainMenuTests.StartMainMenu(Environment.CurrentDirectory)
        Dim block As Integer
        Using area As New FileStream(Path.Combine(Path.GetTempPath(), "user32-copydata.bin"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            block = Math.Max(8, New BinaryReader(area).ReadInt32())
        End Using
        CalibrationEditing.CalibrationEditorModule.PendingBatches.Clear()
        Try
            change()
        Finally
            mainMenu.Kill()
        End Try
        GetType(ECTMainMenu.ClsWindowMessaging).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MainMenuTests.messaging, {Message.Create(MainMenuTests.messaging.Handle, &H4A, New IntPtr(1303), New IntPtr(&H30000000 + block))})
        Return Assert.Single(CalibrationEditing.CalibrationEditorModule.PendingBatches)
    End Function

    ''' <summary>A change of the first value (1, at &amp;H1007) behind the key (the rights set here), its notice to the main menu checked.</summary>
    Private Shared Sub AssertChanged(ByVal editor As MelriZa.Controllo_tipo_CalibrationArray, ByVal change As Action, ByVal value As Byte)
        AccessControl.EditPermissions.CanEdit = True
        editor.Grid_New.CurrentCell = editor.Grid_New.Rows(0).Cells(0)
        Dim notice As CalibrationEditing.CalibrationEditorModule.PendingWriteBatch = NoticeOf(change)
        Assert.Equal(CStr(value), CStr(editor.Grid_New.Rows(0).Cells(0).Value))
        Assert.Equal(value, EcuByte(&H1007))
        Assert.Equal({"ENGINE", "MAIN", "4096"}, {New String(notice.EditData.FullDeviceNameWithMultiIDAndElf).Trim(), New String(notice.EditData.Descriptor).Trim(), CStr(notice.EditData.CalibrationStartAddress)})
        Dim changed As CalneZa.EvneZa.ModifiedByteInfo = Assert.Single(notice.GetChanges())
        Assert.Equal({7, 1, CInt(value)}, {changed.offset, changed.valueBefore, changed.valueAfter})
    End Sub

    <Fact>
    Public Sub AValueTypedOnACellsDoubleClickIsWrittenToTheEcuAndReportedToTheMainMenu()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap()
        ' The input box answered with 9.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each box As CalneZa.frmCustomInputBox In Application.OpenForms.OfType(Of CalneZa.frmCustomInputBox)().ToList()
                                        answer.Stop()
                                        box.Controls.Find("Testo", True)(0).Text = "9"
                                        CType(box.Controls.Find("_comandi_0", True)(0), Button).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        AssertChanged(editor, Sub() GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor.Grid_New, {New DataGridViewCellEventArgs(0, 0)}), 9)
        answer.Dispose()
    End Sub

    <Fact>
    Public Sub StepUpOnACellIsWrittenToTheEcuAndReportedToTheMainMenu()
        Dim editor As MelriZa.Controllo_tipo_CalibrationArray = OpenMap()
        AssertChanged(editor, Sub() GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor.ToolStripVettore, {New ToolStripItemClickedEventArgs(editor.ToolStripVettore.Items("BUTTON01"))}), 2)
    End Sub
End Class
