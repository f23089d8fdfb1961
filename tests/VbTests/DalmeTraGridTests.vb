Imports System.IO
Imports System.Reflection
Imports Xunit

' The calibration editor's (024) grid, charts and compare on the test device's map.
<Collection("DalmeTra")>
Public Class DalmeTraGridTests
    Private ReadOnly window As DalmeTra.CalibC = AppState.CalibrationGlobals.CalibrationMenus(0)

    Public Sub New(ByVal start As DalmeTraStart)
    End Sub

    ''' <summary>The map M1 selected in a window's tree, so that its grid shows it.</summary>
    Friend Shared Sub SelectMap(ByVal index As Integer)
        Dim objectIndex As Integer = Array.FindIndex(AppState.CalibrationGlobals.Calibrations(index).OGGETTI_ARRAY, Function(o) o IsNot Nothing AndAlso o.FactoryName = "M1")
        Dim tree As DevComponents.AdvTree.AdvTree = AppState.CalibrationGlobals.CalibrationMenus(index).ElencoGruppiEOggettiTreeDEV
        tree.SelectedNode = Nodes(tree.Nodes).First(Function(n) TypeOf n.DataKey Is DescriptorReader.DescriptorLookup.GridRowKey AndAlso CType(n.DataKey, DescriptorReader.DescriptorLookup.GridRowKey).ObjectIndex = objectIndex)
    End Sub

    ''' <summary>The map opened from a .TAB (bytes 1 to 16, or the values given from byte 8 on) in a window.</summary>
    Private Shared Sub OpenMap(ByVal index As Integer, ByVal ParamArray values As Integer())
        Dim bytes As Integer() = Enumerable.Range(1, 16).ToArray()
        values.CopyTo(bytes, 7)
        File.WriteAllText("MAP" & index & ".TAB", String.Join(vbCrLf, {bytes.Take(8), bytes.Skip(8)}.Select(Function(line) String.Concat(line.Select(Function(b) b.ToString().PadLeft(4))))) & vbCrLf)
        DalmeTraDevice.Opened("MAP" & index & ".TAB", index)
        SelectMap(index)
    End Sub

    ''' <summary>A click on a button of the grid's tool bar (Mono's PerformClick does not raise the bar's ItemClicked).</summary>
    Private Sub Click(ByVal button As String)
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window.ToolStripVettore, {New ToolStripItemClickedEventArgs(window.ToolStripVettore.Items(button))})
    End Sub

    ''' <summary>Clicks a tool bar button while a timer answers each input box it opens, in turn, with answers (the last one again once they run out); gives the boxes' prompts.</summary>
    Private Function ClickAnswering(ByVal button As String, ByVal answers As String()) As List(Of String)
        Dim prompts As New List(Of String)
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each box As CalneZa.frmCustomInputBox In Application.OpenForms.OfType(Of CalneZa.frmCustomInputBox)().Where(Function(f) f.Visible).ToList()
                                        prompts.Add(box.Controls.Find("lbl0", True)(0).Text)
                                        box.Controls.Find("Testo", True)(0).Text = answers(Math.Min(prompts.Count, answers.Length) - 1)
                                        CType(box.Controls.Find("_comandi_0", True)(0), Button).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        Click(button)
        answer.Stop()
        Return prompts
    End Function

    ''' <summary>The grid's shown cells past the header column, a row's joined by commas, the rows by semicolons.</summary>
    Private Shared Function Shown(ByVal grid As DataGridView) As String
        Return String.Join(";", grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", r.Cells.Cast(Of DataGridViewCell).Skip(1).Where(Function(c) c.OwningColumn.Visible).Select(Function(c) CStr(c.Value)))))
    End Function

    Private Shared Iterator Function Nodes(ByVal list As DevComponents.AdvTree.NodeCollection) As IEnumerable(Of DevComponents.AdvTree.Node)
        For Each node As DevComponents.AdvTree.Node In list
            Yield node
            For Each child As DevComponents.AdvTree.Node In Nodes(node.Nodes)
                Yield child
            Next
        Next
    End Function

    ''' <summary>The map's six values in the calibration table (its rows one after the other).</summary>
    Private Shared Function Values() As Byte()
        Return AppState.CalibrationGlobals.Calibrations(0).Tabella_array_0based.Skip(7).Take(6).ToArray()
    End Function

    <Fact>
    Public Sub StepUpAndDownOnTheSelectedCellsAndTheirUndo()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        ' Row 0 and column 0 hold the breakpoints: the first value of the first row and the second of the second.
        Assert.Equal("8", CStr(grid.Rows(1).Cells(1).Value))
        grid.CurrentCell = grid.Rows(1).Cells(1)
        grid.Rows(2).Cells(2).Selected = True
        Click("BUTTON01")
        Assert.Equal(New Byte() {9, 9, 10, 11, 13, 13}, Values())
        Assert.Equal("9", CStr(grid.Rows(1).Cells(1).Value))
        Click("BUTTON02")
        Click("BUTTON02")
        Assert.Equal(New Byte() {7, 9, 10, 11, 11, 13}, Values())
        ' Cancel: the map's values as they were before the changes were confirmed.
        Click("BUTTON09")
        Assert.Equal(New Byte() {8, 9, 10, 11, 12, 13}, Values())
        Assert.Equal("12", CStr(grid.Rows(2).Cells(2).Value))
        ' The + key in the grid steps the selection up as the first button does.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Add)})
        Assert.Equal(New Byte() {9, 9, 10, 11, 13, 13}, Values())
    End Sub

    <Fact>
    Public Sub AChangeNotAppliedIsAskedAboutWhenTheMapIsReadAgainAndPutBack()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        DalmeTraStart.Part(Of DataGridView)(window, "Grid_New").CurrentCell = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New").Rows(1).Cells(1)
        Click("BUTTON01")
        ' The map read again (as a reload or a device refresh reads it) asks whether to apply the change; not applied, it is put back.
        Assert.Equal({"The values were changed. Apply the changes?"}, DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.EditCalibrationObject(AppForms.AppRoot.MainForms.MainWindow, 0, AppState.CalibrationGlobals.Calibrations(0).indice_oggetto)))
        Assert.Equal(New Byte() {8, 9, 10, 11, 12, 13}, Values())
    End Sub

    <Fact>
    Public Sub OffsetAndGainTypedInTheToolBarOnTheSelectedCellsAndTheirUndo()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        grid.CurrentCell = grid.Rows(1).Cells(1)
        grid.Rows(2).Cells(2).Selected = True
        ' Enter in the +/- box adds its value to the selected cells (offset), in the % box its percent (gain).
        Dim enter As MethodInfo = GetType(ToolStripTextBox).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        window.correzione_assoluta_valore.Text = "5"
        enter.Invoke(window.correzione_assoluta_valore, {New KeyEventArgs(Keys.Enter)})
        Assert.Equal(New Byte() {13, 9, 10, 11, 17, 13}, Values())
        window.correzione_percentuale_valore.Text = "50"
        enter.Invoke(window.correzione_percentuale_valore, {New KeyEventArgs(Keys.Enter)})
        ' The percent of each cell's value as opened: 13 + 4 and 17 + 6.
        Assert.Equal(New Byte() {17, 9, 10, 11, 23, 13}, Values())
        Click("BUTTON09")
        Assert.Equal(New Byte() {8, 9, 10, 11, 12, 13}, Values())
    End Sub

    <Fact>
    Public Sub EnterInTheGridSetsTheCellsValueTyped()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        grid.CurrentCell = grid.Rows(1).Cells(3)
        ' The value box: 20 typed, then OK.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each box As CalneZa.frmCustomInputBox In Application.OpenForms.OfType(Of CalneZa.frmCustomInputBox)().ToList()
                                        answer.Stop()
                                        box.Controls.Find("Testo", True)(0).Text = "20"
                                        CType(box.Controls.Find("_comandi_0", True)(0), Button).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Enter)})
        answer.Stop()
        Assert.Equal(New Byte() {8, 9, 20, 11, 12, 13}, Values())
        Click("BUTTON09")
    End Sub

    <Fact>
    Public Sub TwoDChartDrawsTheMapsRowsOverItsBreakpoints()
        DalmeTraDevice.UseCalibrationDevice()
        window.FindForm().Show()
        OpenMap(0)
        Click("BUTTON11")
        Assert.False(DalmeTraStart.Part(Of SplitContainer)(window, "SplitGridE2D").Panel2Collapsed)
        ' One line a row of the map (its breakpoints 6 and 7), over the breakpoints 3, 4, 5.
        Dim series As Object = DalmeTraStart.Part(Of Object)(window, "StripGrafico").Charts(0).Series
        Assert.Equal(2, series.Count)
        Assert.Equal("7", series(1).Name)
        Assert.Equal({3.0, 4.0, 5.0}, Enumerable.Range(0, 3).Select(Function(i) CDbl(series(1).XValues(i))))
        Assert.Equal({11.0, 12.0, 13.0}, Enumerable.Range(0, 3).Select(Function(i) CDbl(series(1).Values(i))))
        Click("BUTTON11")
        Assert.True(DalmeTraStart.Part(Of SplitContainer)(window, "SplitGridE2D").Panel2Collapsed)
        window.FindForm().Hide()
    End Sub

    <Fact>
    Public Sub ThreeDChartDrawsTheMapAsASurfaceOverItsBreakpoints()
        DalmeTraDevice.UseCalibrationDevice(square:=True)
        window.FindForm().Show()
        ' The 3 x 3 map: breakpoints 3, 4, 5 and 6, 7, 8, values 9 to 17.
        File.WriteAllText("SQUARE.TAB", String.Join(vbCrLf, {1, 9, 17}.Select(Function(first) String.Concat(Enumerable.Range(first, If(first = 17, 2, 8)).Select(Function(b) b.ToString().PadLeft(4))))) & vbCrLf)
        DalmeTraDevice.Opened("SQUARE.TAB")
        SelectMap(0)
        Click("BUTTON14")
        Assert.False(DalmeTraStart.Part(Of SplitContainer)(window, "SplitGridE3d").Panel2Collapsed)
        Dim surface As Object = window.Chart3d.Charts(0).Series(0)
        Assert.Equal({3, 3}, {CInt(surface.Data.GridSizeX), CInt(surface.Data.GridSizeZ)})
        Assert.Equal({3.0, 4.0, 5.0}, Enumerable.Range(0, 3).Select(Function(i) CDbl(surface.XValues(i))))
        Assert.Equal({6.0, 7.0, 8.0}, Enumerable.Range(0, 3).Select(Function(i) CDbl(surface.ZValues(i))))
        ' The last row's second value.
        Assert.Equal(16.0, CDbl(surface.Data.GetDoubleValue(1, 2)))
        Click("BUTTON14")
        Assert.True(DalmeTraStart.Part(Of SplitContainer)(window, "SplitGridE3d").Panel2Collapsed)
        window.FindForm().Hide()
    End Sub

    <Fact>
    Public Sub BreakpointDeletedAndInsertedOnTheAxis()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        ' BUTTON04 on the breakpoint 4 turns the breakpoint editing on: its buttons show.
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Click("BUTTON04")
        Assert.Equal({True, True, True}, {"BUTTON05", "BUTTON06", "BUTTON07"}.Select(Function(b) window.GetToolbarItemVisibility(window.ToolStripVettore.Items(b))))
        ' The breakpoints and values shown. BUTTON07 deletes the breakpoint 4: its column is hidden.
        Click("BUTTON07")
        Assert.Equal("3,5;8,10;11,13", Shown(grid))
        ' BUTTON05 on the axis asks a new breakpoint, 6 typed: the hidden column takes it, its values extended.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each box As CalneZa.frmCustomInputBox In Application.OpenForms.OfType(Of CalneZa.frmCustomInputBox)().ToList()
                                        answer.Stop()
                                        box.Controls.Find("Testo", True)(0).Text = "6"
                                        CType(box.Controls.Find("_comandi_0", True)(0), Button).PerformClick()
                                    Next
                                End Sub
        answer.Start()
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Click("BUTTON05")
        answer.Stop()
        Assert.Equal("3,5,6;8,10,10;11,13,13", Shown(grid))
        Click("BUTTON09")
        Click("BUTTON04")
        Assert.False(window.GetToolbarItemVisibility(window.ToolStripVettore.Items("BUTTON05")))
    End Sub

    <Fact>
    Public Sub BreakpointsInsertedAskTheirCountUpToTheHiddenLines()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Click("BUTTON04")
        Click("BUTTON07")
        ' BUTTON06 asks how many breakpoints (the one hidden line), 1 typed, then the value, 6 typed.
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Dim prompts As List(Of String) = ClickAnswering("BUTTON06", {"1", "6"})
        Assert.Equal("Quanti breakpoint inserire? (1 : 1)", prompts(0))
        Assert.Equal("3,5,6;8,10,10;11,13,13", Shown(grid))
        Click("BUTTON09")
        Click("BUTTON04")
    End Sub

    <Fact>
    Public Sub BreakpointsInsertedAskTheirStepAgainWhileTheLastLeavesTheAxis()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Click("BUTTON04")
        Click("BUTTON07")
        grid.CurrentCell = grid.Rows(0).Cells(2)
        Click("BUTTON07")
        ' Two breakpoints from 6: a step of 300 would end past the axis' 255, so the step is asked again; 1 typed.
        grid.CurrentCell = grid.Rows(0).Cells(3)
        Dim prompts As List(Of String) = ClickAnswering("BUTTON06", {"2", "6", "300", "1"})
        Assert.Equal(4, prompts.Count)
        Assert.Equal(prompts(2), prompts(3))
        Assert.Equal("5,6,7;10,10,10;13,13,13", Shown(grid))
        Click("BUTTON09")
        Click("BUTTON04")
    End Sub

    <Fact>
    Public Sub RelationsMapShowsTheChosenMap()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        ' The map, its content (the value and the two axes' scalings) and its one group.
        Assert.Equal("M1", window.RootNode.Cells(0).Text)
        Dim sections As Object = window.RootNode.Nodes
        Assert.Equal({"Relations content", "Relations groups"}, {CStr(sections(0).Cells(1).Text), CStr(sections(1).Cells(1).Text)})
        Assert.Equal({3, 1}, {CInt(sections(0).Nodes.Count), CInt(sections(1).Nodes.Count)})
    End Sub

    <Fact>
    Public Sub CompareWithTheOtherWindowMarksTheDifferingCells()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        OpenMap(1, 8, 9, 10, 11, 20, 13)
        ' Two calibrations opened from files are paired, and the main window offers their compare:
        ' its menu's byte-by-byte entry turns it on.
        Assert.Equal(1, AppState.CalibrationGlobals.Calibrations(0).finestra_confronto)
        Dim main As CalibrationEditorUi.MainForm = AppForms.AppRoot.MainForms.MainWindow
        Assert.True(main.Compare2.Available)
        ' The status bar's compare field, hidden while the first window stood alone, shows again.
        Assert.True(main.StatusBar.Items(2).Available)
        ' Byte by byte, then Off (the menu's first entry): no cell marked; then byte by byte again.
        For Each mode As Integer In {ComparisonModes.COMPARE_TS_BB, ComparisonModes.COMPARE_OFF, ComparisonModes.COMPARE_TS_BB}
            main.Compare2.PerformClick()
            Dim menu As DevComponents.DotNetBar.RadialMenuContainer = CType(GetType(CalibrationEditorUi.MainForm).GetField("radialContextMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(main), DevComponents.DotNetBar.RadialMenuContainer)
            CType(menu.SubItems.First(Function(item) CInt(item.Tag) = mode), DevComponents.DotNetBar.ButtonItem).PerformClick()
            menu.Expanded = False
            Application.DoEvents()
            SelectMap(0)
            SelectMap(1)
            For Each index As Integer In {0, 1}
                Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(AppState.CalibrationGlobals.CalibrationMenus(index), "Grid_New")
                Dim marked = From row As DataGridViewRow In grid.Rows From cell As DataGridViewCell In row.Cells
                             Where cell.Style.BackColor = Calibration.Comparison.ComparisonHelpers.GetDifferenceColor(1 - index) Select cell.RowIndex & "," & cell.ColumnIndex
                ' The second value of the map's second row, 12 here and 20 there.
                Assert.Equal(If(mode = ComparisonModes.COMPARE_OFF, {}, {"2,2"}), marked.ToArray())
            Next
        Next
    End Sub

    <Fact>
    Public Sub ApplyWithNoDeviceServerAnsweringKeepsTheEditorAndTheValues()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        ' The editor as its start leaves it when started alone: its link to the main menu's device server, which is not there.
        Dim link As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = Nothing
        Call New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass().InitRemoting(link)
        link = CType(Activator.GetObject(GetType(RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface), "ipc://EFIECTIPCPortEnded/EFIECTXMLServer"), RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
        Dim editor As TalvaLor.CalibrationModifier = CalibrationEditor.ApplicationModule.CalibrationEditor
        CalibrationEditor.ApplicationModule.CalibrationEditor = New TalvaLor.CalibrationModifier(link, AppWindowState.CalibrationProgressMonitor.EditorWindowName, 1)
        Try
            DalmeTraStart.Part(Of DataGridView)(window, "Grid_New").CurrentCell = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New").Rows(1).Cells(1)
            Click("BUTTON01")
            Assert.Equal({}, DalmeTraDevice.Answered(Sub() Click("BUTTON08")))
            ' Applied: the cancel button puts back nothing.
            Click("BUTTON09")
            Assert.Equal(New Byte() {9, 9, 10, 11, 12, 13}, Values())
        Finally
            CalibrationEditor.ApplicationModule.CalibrationEditor = editor
        End Try
    End Sub

    <Fact>
    Public Sub AReadOnlyVectorWhoseEcuReadFailsIsNotMarkedRead()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        ' The map as a read-only vector of a page on line, whose ECU does not answer (the line is not open).
        Dim objectIndex As Integer = Array.FindIndex(AppState.CalibrationGlobals.Calibrations(0).OGGETTI_ARRAY, Function(o) o IsNot Nothing AndAlso o.FactoryName = "M1")
        Dim vector As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(0).OGGETTI_ARRAY(objectIndex)
        vector.GiaLetto = False
        AppState.CalibrationGlobals.Calibrations(0).BasicCalibrationInfo.TabelType = 1
        AppState2.CalibrationEditorModule.IsOnline = True
        Try
            ' The communication problem is reported, and the object stays unread: read from the ECU again when shown next.
            Assert.NotEmpty(DalmeTraDevice.Answered(Sub() App.Calibration.CalibrationGridHelper.ShowReadOnlyObject(0, objectIndex)))
            Assert.False(vector.GiaLetto)
        Finally
            AppState2.CalibrationEditorModule.IsOnline = False
            AppState.CalibrationGlobals.Calibrations(0).BasicCalibrationInfo.TabelType = 0
        End Try
    End Sub

    <Fact>
    Public Sub CompareWithAReferenceFileMarksTheDifferingCells()
        DalmeTraDevice.UseCalibrationDevice()
        ' The reference file in a window of its own (File -> Load reference calibration), linked as that menu links it.
        OpenMap(1, 8, 9, 10, 11, 20, 13)
        OpenMap(0)
        AppState.CalibrationGlobals.Calibrations(1).ReferenceCalibrationType = True
        AppState.CalibrationGlobals.Calibrations(0).ReferenceCalibrationIndex = 1
        AppState.CalibrationGlobals.Calibrations(0).ReferenceCalibrationLoaded = True
        Try
            Calibration.Comparison.ComparisonHelpers.RefreshMenus(False)
            SelectMap(0)
            Dim grid As DataGridView = DalmeTraStart.Part(Of DataGridView)(window, "Grid_New")
            Dim marked = From row As DataGridViewRow In grid.Rows From cell As DataGridViewCell In row.Cells
                         Where cell.Style.BackColor <> CalneZa.ECTConst.COLORE_VALORI AndAlso cell.Style.BackColor <> CalneZa.ECTConst.COLORE_INTESTAZIONI AndAlso Not cell.Style.BackColor.IsEmpty
                         Select cell.RowIndex & "," & cell.ColumnIndex & "," & cell.Style.BackColor.Name
            ' Only the value lower than the reference's (12 here, 20 there).
            Assert.Equal({"2,2," & CalneZa.ECTConst.COLORE_MODIFICHE_MINUS.Name}, marked.ToArray())
        Finally
            AppState.CalibrationGlobals.Calibrations(1).ReferenceCalibrationType = False
            AppState.CalibrationGlobals.Calibrations(0).ReferenceCalibrationLoaded = False
            AppState.CalibrationGlobals.Calibrations(0).ReferenceCalibrationIndex = -1
        End Try
    End Sub

    <Fact>
    Public Sub TablesOfSharedAxesThatNameNoneOpenWithoutError()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(0)
        ' The map as a table of one shared axis (type 64), then of two (type 65), whose descriptor names none: the indices -1.
        Dim map As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(0).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(0).indice_oggetto)
        Try
            For Each kind As Short In {64, 65}
                map.tipo = kind
                App.Calibration.CalibrationGridHelper.EnterGridCell(0, window.ElencoGruppiEOggettiTreeDEV.SelectedNode)
            Next
        Finally
            map.tipo = 3
            AppState.CalibrationGlobals.Calibrations(0).Dentro_Grid_EnterCell = False
        End Try
    End Sub

    <Fact>
    Public Sub ACurveWhoseSharedAxisLeavesTheComparedOnesLimitsIsNotCompatible()
        DalmeTraDevice.UseCalibrationDevice()
        OpenMap(1)
        OpenMap(0)
        ' In both windows the map becomes a curve on a shared axis (type 64): the map itself, put in K1's place, its breakpoints 3, 4, 5.
        Dim m As Integer = AppState.CalibrationGlobals.Calibrations(0).indice_oggetto
        Dim k As Integer = Array.FindIndex(AppState.CalibrationGlobals.Calibrations(0).OGGETTI_ARRAY, Function(o) o IsNot Nothing AndAlso o.FactoryName = "K1")
        For Each w As Integer In {0, 1}
            With AppState.CalibrationGlobals.Calibrations(w)
                Dim axis As CalneZa.OggettoDescrittoreClass = CType(.OGGETTI_ARRAY(m).Clone(), CalneZa.OggettoDescrittoreClass)
                Dim curve As CalneZa.OggettoDescrittoreClass = CType(.OGGETTI_ARRAY(m).Clone(), CalneZa.OggettoDescrittoreClass)
                curve.tipo = 64
                curve.Bp1SharedAxes_Index = k
                ' Another scaling of the first row in the compared window, so that the values are checked against its limits.
                curve.riga(1).Scaling = New GallaNor.ScaleConverter(1 + w, 0, 0, 1)
                ' The compared window's axis takes 0 to 2 only.
                If w = 1 Then axis.riga(3).MaxEdit = 2
                .OGGETTI_ARRAY(k) = axis
                .OGGETTI_ARRAY(m) = curve
            End With
        Next
        Dim compared As Integer = AppState.CalibrationGlobals.Calibrations(0).finestra_confronto
        Dim mode As Integer = AppState.CalibrationGlobals.Calibrations(0).memberCompareMode
        AppState.CalibrationGlobals.Calibrations(0).finestra_confronto = 1
        AppState.CalibrationGlobals.Calibrations(0).memberCompareMode = 1
        Try
            Assert.False(Calibration.Comparison.ComparisonHelpers.AreObjectsCompatible(0, 1, m, m))
        Finally
            AppState.CalibrationGlobals.Calibrations(0).finestra_confronto = compared
            AppState.CalibrationGlobals.Calibrations(0).memberCompareMode = mode
        End Try
    End Sub
End Class
