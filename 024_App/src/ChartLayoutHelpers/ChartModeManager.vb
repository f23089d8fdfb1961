Imports Nevron.Chart
Imports AppState.CalibrationGlobals

Namespace ChartLayoutHelpers
''' <summary>
''' The 2D chart of a calibration window (StripGrafico): one line per row of the map, drawn from
''' the values the grid shows against the axis-1 breakpoints of its column headers.
''' </summary>
Module ChartModeManager

    ''' <summary>A grid text as a number ("" and text that isn't a number give 0).</summary>
    Friend Function CellNumber(ByVal text As String) As Double
        Return Val(Replace(Trim(text), ",", "."))
    End Function

    ''' <summary>The breakpoint value of column col (in the grid's row 0).</summary>
    Friend Function Bp1Value(ByVal grid As DataGridView, ByVal col As Integer) As Double
        Return CellNumber(CStr(If(grid.Rows(0).Cells(col).Value, "")))
    End Function

    ''' <summary>The breakpoint value of row row (in the grid's column 0).</summary>
    Friend Function Bp2Value(ByVal grid As DataGridView, ByVal row As Integer) As Double
        Return CellNumber(CStr(If(grid.Rows(row).Cells(0).Value, "")))
    End Function

    Public Sub GeneraGrafico2d(ByVal calIndex As Integer)
        Dim window As DalmeTra.CalibC = CalibrationMenus(calIndex)
        If window Is Nothing Then Exit Sub
        Dim grid As DataGridView = window.Grid_New
        Dim chart As NChart = window.StripGrafico.Charts(0)
        chart.Series.Clear()
        For row As Integer = 1 To grid.RowCount - 1
            If Not grid.Rows(row).Visible Then Continue For
            Dim line As NLineSeries = CType(chart.Series.Add(SeriesType.Line), NLineSeries)
            line.UseXValues = True
            line.Name = CStr(If(grid.Rows(row).Cells(0).Value, ""))
            For col As Integer = 1 To grid.ColumnCount - 1
                If Not grid.Columns(col).Visible Then Continue For
                line.XValues.Add(Bp1Value(grid, col))
                line.Values.Add(CellNumber(CStr(If(grid.Rows(row).Cells(col).Value, ""))))
            Next
        Next
        window.StripGrafico.Refresh()
    End Sub

    Public Sub RedrawChart(ByVal calIndex As Integer)
        If IsChartAreaVisible(calIndex) Then GeneraGrafico2d(calIndex)
        If ChartVisibilityHelpers.ChartVisibilityService.Is3dVisible(calIndex) Then ChartVisibilityHelpers.ChartVisibilityService.GeneraGrafico3d(calIndex, False)
    End Sub

    Public Sub Chart2DSyncGraph(ByVal calIndex As Integer)
        If IsChartAreaVisible(calIndex) Then GeneraGrafico2d(calIndex)
    End Sub
    Public Sub RefreshChartMode(ByVal calIndex As Integer)
        Chart2DSyncGraph(calIndex)
    End Sub
    Public Sub RefreshChartStrip(ByVal calIndex As Integer)
        Chart2DSyncGraph(calIndex)
    End Sub
    Public Sub UpdateChartMode(ByVal calIndex As Integer)
        Chart2DSyncGraph(calIndex)
    End Sub
    Public Sub ApplyChartMode(ByVal calIndex As Integer)
        RedrawChart(calIndex)
    End Sub
    Public Sub Animate_New_Or_Reload_GridValues(ByVal calIndex As Integer)
        RedrawChart(calIndex)
    End Sub
    ''' <summary>A value read on line changed the grid: the charts show it.</summary>
    Public Sub RedrawOnlineGridValues(ByVal calIndex As Integer, ByVal objectIndex As Integer, ByVal value As Double, ByVal minEdit As Double, ByVal maxEdit As Double, ByVal rowIndex As Integer)
        RedrawChart(calIndex)
    End Sub

    ''' <summary>The area of the grid and its charts shows (an array is shown), so its 2D chart can be opened.</summary>
    Public Function IsChartAreaVisible(ByVal calIndex As Integer) As Boolean
        Return CalibrationMenus(calIndex) IsNot Nothing AndAlso CalibrationMenus(calIndex).SplitGridE2D.Visible
    End Function

    ''' <summary>One of the 2D chart's buttons (BUTTON11 to BUTTON13) is pressed.</summary>
    Public Function Calib_Form_IsButtonPushed(ByVal calIndex As Integer) As Boolean
        With CalibrationMenus(calIndex).ToolStripVettore
            For Each key As String In {"BUTTON11", "BUTTON12", "BUTTON13"}
                If ToolbarHelpers.ToolbarItemHelper.IsItemChecked(.Items(key)) Then Return True
            Next
        End With
        Return False
    End Function

    ''' <summary>The 2D chart's buttons are offered for a curve or a map.</summary>
    Public Sub Calib_Form_EnableButton(ByVal calIndex As Integer)
        With CalibrationMenus(calIndex)
            For Each key As String In {"BUTTON11", "BUTTON12", "BUTTON13"}
                .SetToolbarItemEnable(.ToolStripVettore.Items(key), Calibrations(calIndex).Vettoreflag)
            Next
        End With
    End Sub

    Public Sub GridShowTooltips(ByVal calIndex As Integer, ByVal button As MouseButtons)
        CalibrationMenus(calIndex).Grid_New.ShowCellToolTips = True
    End Sub

    ''' <summary>The 2D chart takes the focus, so its mouse tools act.</summary>
    Public Sub ActivateChartTool(ByVal calIndex As Integer, ByVal button As MouseButtons)
        CalibrationMenus(calIndex).StripGrafico.Focus()
    End Sub
End Module
End Namespace
