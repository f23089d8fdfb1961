Imports Nevron.Chart
Imports AppState.CalibrationGlobals
Imports ChartLayoutHelpers.ChartModeManager

Namespace ChartVisibilityHelpers
''' <summary>
''' The 3D chart of a calibration window (Chart3d): the map's grid values as a surface over its two
''' breakpoint axes, and which of the 2D and 3D panes are open.
''' </summary>
Module ChartVisibilityService

    Public Function Is3dVisible(ByVal calIndex As Integer) As Boolean
        Return CalibrationMenus(calIndex) IsNot Nothing AndAlso Calibrations(calIndex).Visualizzazione3d AndAlso Not CalibrationMenus(calIndex).SplitGridE3d.Panel2Collapsed
    End Function

    ''' <summary>The surface is built again from the grid (the values the grid shows, its visible rows and columns).</summary>
    Public Sub GeneraGrafico3d(ByVal calIndex As Integer, ByVal recomputeRange As Boolean)
        Dim window As DalmeTra.CalibC = CalibrationMenus(calIndex)
        If window Is Nothing Then Exit Sub
        Dim grid As DataGridView = window.Grid_New
        Dim rows As New List(Of Integer)
        Dim cols As New List(Of Integer)
        For row As Integer = 1 To grid.RowCount - 1
            If grid.Rows(row).Visible Then rows.Add(row)
        Next
        For col As Integer = 1 To grid.ColumnCount - 1
            If grid.Columns(col).Visible Then cols.Add(col)
        Next
        Dim chart As NChart = window.Chart3d.Charts(0)
        chart.Series.Clear()
        If rows.Count = 0 OrElse cols.Count = 0 Then
            window.Chart3d.Refresh()
            Exit Sub
        End If
        Dim surface As NGridSurfaceSeries = CType(chart.Series.Add(SeriesType.GridSurface), NGridSurfaceSeries)
        surface.Data.SetGridSize(cols.Count, rows.Count)
        For x As Integer = 0 To cols.Count - 1
            surface.XValues.Add(Bp1Value(grid, cols(x)))
            For z As Integer = 0 To rows.Count - 1
                surface.Data.SetValue(x, z, CellNumber(CStr(If(grid.Rows(rows(z)).Cells(cols(x)).Value, ""))))
            Next
        Next
        For z As Integer = 0 To rows.Count - 1
            surface.ZValues.Add(Bp2Value(grid, rows(z)))
        Next
        window.Chart3d.Refresh()
    End Sub

    Public Sub ArrangeChart3d(ByVal calIndex As Integer)
        CalibrationMenus(calIndex).Chart3d.Refresh()
    End Sub

    ''' <summary>The editing point moved: the charts show the grid again.</summary>
    Public Sub RefreshChartVarPoint(ByVal calIndex As Integer)
        RedrawChart(calIndex)
    End Sub
    Public Sub RedrawChartVarPreviewPoint(ByVal calIndex As Integer)
        RedrawChart(calIndex)
    End Sub

    ''' <summary>The 2D and 3D panes open as the window's flags say, and show the grid.</summary>
    Public Sub RefreshChartVisibility(ByVal calIndex As Integer)
        Dim window As DalmeTra.CalibC = CalibrationMenus(calIndex)
        If window Is Nothing Then Exit Sub
        window.SplitGridE2D.Panel2Collapsed = Not Calibrations(calIndex).Visualizzazione2d
        window.SplitGridE3d.Panel2Collapsed = Not Calibrations(calIndex).Visualizzazione3d
        RedrawChart(calIndex)
    End Sub
    Public Sub UpdateVisibility(ByVal calIndex As Integer)
        RefreshChartVisibility(calIndex)
    End Sub

    Public Sub SetChart3DVisible(ByVal calIndex As Integer, ByVal visible As Boolean)
        Calibrations(calIndex).Visualizzazione3d = visible
        RefreshChartVisibility(calIndex)
    End Sub
End Module
End Namespace
