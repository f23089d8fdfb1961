Imports Nevron.Chart

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray

    ''' <summary>
    ''' Draws the map in the 3D chart: one surface point a value cell, X the first break point of
    ''' its column, Z the second break point of its row, Y its value (Dati3d holds them and their
    ''' ranges); then the edit and working-point markers. With labelsOnly the surface is kept and
    ''' only the markers move.
    ''' </summary>
    Private Sub disegna_grafici_comuni(ByVal labelsOnly As Boolean)
        If Chart3d Is Nothing OrElse Chart3d.Charts.Count = 0 Then Exit Sub
        Dim x0 As Integer = GetColumnCount2()
        Dim z0 As Integer = GetRowCount2()
        Dim sizeX As Integer = GetColumnCount() - x0 + 1
        Dim sizeZ As Integer = GetRowCount() - z0 + 1
        If sizeX < 1 Or sizeZ < 1 Then Exit Sub

        If Not labelsOnly Then
            Dim chart As NChart = Chart3d.Charts(0)
            If chart.Series.Count = 0 Then chart.Series.Add(SeriesType.GridSurface)
            Dim series As NGridSurfaceSeries = CType(chart.Series(0), NGridSurfaceSeries)
            ReDim Dati3d.matrix3d(sizeX - 1, sizeZ - 1)
            series.Data.SetGridSize(sizeX, sizeZ)
            series.XValues.Clear()
            series.ZValues.Clear()
            Dim value, fallback As Double
            Dim raw, rawFallback As ULong
            For c As Integer = 0 To sizeX - 1
                GetScaledCellValues(0, c + x0, value, fallback, raw, rawFallback)
                series.XValues.Add(value)
                For r As Integer = 0 To sizeZ - 1
                    Dati3d.matrix3d(c, r).X = value
                Next
            Next
            For r As Integer = 0 To sizeZ - 1
                GetScaledCellValues(r + z0, 0, value, fallback, raw, rawFallback)
                series.ZValues.Add(value)
                For c As Integer = 0 To sizeX - 1
                    Dati3d.matrix3d(c, r).z = value
                    GetScaledCellValues(r + z0, c + x0, Dati3d.matrix3d(c, r).y, fallback, raw, rawFallback)
                    series.Data.SetValue(c, r, Dati3d.matrix3d(c, r).y)
                Next
            Next
            With Dati3d
                .x_min = Double.MaxValue : .x_max = Double.MinValue
                .y_min = Double.MaxValue : .y_max = Double.MinValue
                .z_min = Double.MaxValue : .z_max = Double.MinValue
                For Each p As point3d In .matrix3d
                    .x_min = Math.Min(.x_min, p.X) : .x_max = Math.Max(.x_max, p.X)
                    .y_min = Math.Min(.y_min, p.y) : .y_max = Math.Max(.y_max, p.y)
                    .z_min = Math.Min(.z_min, p.z) : .z_max = Math.Max(.z_max, p.z)
                Next
            End With
        End If
        UpdateLabelsAndLines()
        Chart3d.Refresh()
    End Sub

End Class
End Namespace
