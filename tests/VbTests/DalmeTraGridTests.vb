Imports System.IO
Imports System.Reflection
Imports Xunit

' The calibration editor's (024) grid, charts and compare on the test device's map.
<Collection("DalmeTra")>
Public Class DalmeTraGridTests
    Private ReadOnly window As DalmeTra.CalibC = AppState.CalibrationGlobals.CalibrationMenus(0)

    Public Sub New(ByVal start As DalmeTraStart)
    End Sub

    ''' <summary>The map M1 opened from a .TAB and shown in the window's grid; its object index.</summary>
    Private Function OpenMap() As Integer
        DalmeTraDevice.UseCalibrationDevice()
        File.WriteAllText("MAP.TAB", "   1   2   3   4   5   6   7   8" & vbCrLf & "   9  10  11  12  13  14  15  16" & vbCrLf)
        DalmeTraDevice.Opened("MAP.TAB")
        With AppState.CalibrationGlobals.Calibrations(0)
            Dim index As Integer = Array.FindIndex(.OGGETTI_ARRAY, Function(o) o IsNot Nothing AndAlso o.FactoryName = "M1")
            window.ElencoGruppiEOggettiTreeDEV.SelectedNode = Nodes(window.ElencoGruppiEOggettiTreeDEV.Nodes).First(Function(n) TypeOf n.DataKey Is DescriptorReader.DescriptorLookup.GridRowKey AndAlso CType(n.DataKey, DescriptorReader.DescriptorLookup.GridRowKey).ObjectIndex = index)
            Return index
        End With
    End Function

    ''' <summary>A click on a button of the grid's tool bar (Mono's PerformClick does not raise the bar's ItemClicked).</summary>
    Private Sub Click(ByVal button As String)
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window.ToolStripVettore, {New ToolStripItemClickedEventArgs(window.ToolStripVettore.Items(button))})
    End Sub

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
        OpenMap()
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
    End Sub
End Class
