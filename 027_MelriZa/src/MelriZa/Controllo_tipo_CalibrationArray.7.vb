' Implements part of a calibration-array editor control built on a DataGridView (Grid_New) and a
' 3D grid-surface chart (Chart3d). The grid helpers translate between the grid's 0-based column
' indexes and the 1-based column numbers used by the callers. The chart routines read the current
' cell and selection from the grid and the surface data in Dati3d. They then place marker
' watermarks and text labels over the projected surface points. The 3D routines return early
' unless GetVisualizzazione3d() is true and Dati3d.matrix3d has more than one entry in its first
' dimension. The last methods compute, for a raw byte or word code, the step to the next code as a
' percentage of the code's own scaled value.
Imports DevComponents.DotNetBar
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports GallaNor.BitFunctionsModule
Imports GallaNor.BinaryStringFunctionsModule
Imports DorroLio.DbDataController
Imports TalvaLor.ECTAcConstDefs
Imports Nevron.Chart
Imports Nevron.GraphicsCore
Imports Nevron.System
Imports MelriZaCommon

Namespace MelriZa

Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Source of header colours: ColorGridHeaders reads column colours at (0, 0, col) and row
    ''' colours at (0, row, 0) of Vettore_colori.
    ''' </summary>
    Private miov As TalvaLor.ContenutoArray

    ''' <summary>
    ''' Takes a 1-based column number and returns True only when that column exists, is displayed
    ''' and is not clipped at the viewport edge.
    ''' </summary>
    Public Function GetGridColumnIsDisplayed(ByVal colonna As Integer) As Boolean

        Dim fully_displayed As Boolean
        fully_displayed = True

        ' AndAlso stops the Columns lookup when colonna is past the last column, so that case
        ' returns False without an index error.
        fully_displayed = Grid_New.ColumnCount >= colonna AndAlso Grid_New.Columns(colonna - 1).Displayed
        If Not fully_displayed Then
            Return False
        End If

        If Grid_New.ColumnCount >= colonna Then
            ' The display rectangle with cutOverflow True is clipped to the visible area and the
            ' one with False is not. The two are equal only when the cell in the first visible row
            ' is fully shown.
            Dim r1 As Rectangle = Grid_New.GetCellDisplayRectangle(colonna - 1, Grid_New.FirstDisplayedScrollingRowIndex, True)
            Dim r2 As Rectangle = Grid_New.GetCellDisplayRectangle(colonna - 1, Grid_New.FirstDisplayedScrollingRowIndex, False)
            Return (r1 = r2)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Takes a 1-based column number and returns the column's Visible flag, which ignores
    ''' scrolling.
    ''' </summary>
    Private Function IsColumnVisible2(ByVal col As Integer) As Boolean

        Return Grid_New.Columns(col - 1).Visible

    End Function

    ''' <summary>
    ''' Returns the 1-based number of the first scrolled-into-view column. Any exception is logged
    ''' and gives 0.
    ''' </summary>
    Private Function GetFirstDisplayedColumnNumber() As Integer

        Try
            Return Grid_New.FirstDisplayedScrollingColumnIndex + 1
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' With a column number of 0 or more, scrolls so that the 1-based colonna becomes the first
    ''' visible column. With the default -1, scrolls to the current cell's column. Failures such as
    ''' a missing current cell are logged and not rethrown.
    ''' </summary>
    Private Sub SetFirstDisplayedColumn(Optional ByVal colonna As Integer = -1)

        If colonna >= 0 Then
            Try
                '13.05
                Grid_New.FirstDisplayedScrollingColumnIndex = colonna - 1
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        Else
            Try
                Grid_New.FirstDisplayedScrollingColumnIndex = Grid_New.CurrentCell.ColumnIndex
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Redraws the shared charts with the True flag, whatever column is passed.
    ''' </summary>
    Private Sub RefreshChartOnEvent(ByVal colonna As Integer)

        disegna_grafici_comuni(True)

    End Sub

    ''' <summary>
    ''' Refreshes the 3D point labels only while the 3D view is active.
    ''' </summary>
    Public Sub Chart3D_MostraValoriDeiBP()

        If Not GetVisualizzazione3d() Then Exit Sub

        Chart3D_MostraValoriDeiBP_Controllo()

    End Sub

    ''' <summary>
    ''' Redraws the charts with the False flag when the 3D view is active or when forceRefresh is
    ''' set.
    ''' </summary>
    Public Sub Chart3D_aggiorna_grafico3d(Optional forceRefresh As Boolean = False)

        '07.10.11
        If Not GetVisualizzazione3d() And Not forceRefresh Then Exit Sub

        disegna_grafici_comuni(False)


    End Sub

    ''' <summary>
    ''' Redraws the charts only when the linear index of the current cell differs from
    ''' ExternalIndex. This skips redundant redraws when the selection lands on the same breakpoint.
    ''' </summary>
    Private Sub RefreshIfSelectionChanged()

        If Not GetVisualizzazione3d() Then Exit Sub

        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        ' Offset of the breakpoint block in the linear numbering. For example, GetColumnCount 5,
        ' GetColumnCount2 1, GetRowCount 4 and GetRowCount2 1 give (5-1)*(4-1) = 12.
        Dim FirstBPGridIndex As Integer = (GetColumnCount() - GetColumnCount2()) * _
            (GetRowCount() - GetRowCount2())

        Dim col As Integer
        Dim row As Integer

        GetCurrentCell(col, row)

        ' The column is shifted by GetRowCount2 and the row by GetColumnCount2, as the code
        ' stands. With the numbers above, current cell (3, 2) becomes (2, 1).
        col = col - GetRowCount2()
        row = row - GetColumnCount2()

        ' Row-major index within the block. Continuing the example, 2 + 1*(4-1) = 5, so TotalIndex
        ' is 12 + 5 = 17.
        Dim BPGridIndex As Integer = col + row * (GetRowCount() - GetRowCount2())


        Dim TotalIndex As Integer = FirstBPGridIndex + BPGridIndex

        If ExternalIndex <> TotalIndex Then
            disegna_grafici_comuni(False)
        End If

    End Sub


    ''' <summary>
    ''' Refreshes the point labels first and then the marker watermarks, with the same 3D-view and
    ''' empty-matrix guards.
    ''' </summary>
    Private Sub UpdateLabelsAndLines()

        If Not GetVisualizzazione3d() Then Exit Sub

        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        Chart3D_MostraValoriDeiBP_Controllo()
        Chart3D_MostraLineeDeiBP_Controllo()

    End Sub

    ''' <summary>
    ''' Places a small dot watermark over every selected breakpoint on the 3D surface. It also moves
    ''' the edit-point watermark and shows or hides the working-point watermark.
    ''' </summary>
    Public Sub Chart3D_MostraLineeDeiBP_Controllo()

        If Chart3d Is Nothing Then
            Exit Sub
        End If

        If Not GetVisualizzazione3d() Then Exit Sub

        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        Dim X0_index As Integer
        Dim Y0_index As Integer

        X0_index = GetColumnCount2()
        Y0_index = GetRowCount2()

        Dim bitmap3 As Bitmap

        Dim gr3 As Graphics

        Dim linecolor As Color = System.Drawing.Color.White

        Dim pen3 As Pen

        Dim brush3 As Brush


        With Chart3d

            ' Drops every watermark past the first two, so markers from the previous call do not
            ' pile up.
            While .Watermarks.Count > 2
                .Watermarks.RemoveAt(.Watermarks.Count - 1)
            End While

            Dim chart As NChart

            Dim pt As New NPointF
            Dim pt_W As New NPointF

            Dim v3 As New NVector3DF
            Dim v3_data As New NVector3DF


            chart = .Charts(0)

            Dim series As NGridSurfaceSeries = chart.Series(0)

            ' The surface must be exactly (GetColumnCount - X0 + 1) by (GetRowCount - Y0 + 1).
            ' Otherwise the indexes below would not line up with the series data, and nothing is
            ' drawn.
            If series.Data.GridSizeX <> GetColumnCount() - X0_index + 1 Or _
                series.Data.GridSizeZ <> GetRowCount() - Y0_index + 1 Then
                Exit Sub
            End If

            ' Built once and reused for every point projected in this call.
            Dim model_to_view_trans As New NModel3DToViewTransformation(.View.Context, _
                                                                        chart.Projection)

            Dim dimensione_punto As Integer = 5

            ' 5x5 transparent image holding a white filled circle with a blue outline. It is the
            ' fill of every selection marker.
            bitmap3 = New Bitmap(dimensione_punto, dimensione_punto, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            gr3 = Graphics.FromImage(bitmap3)
            pen3 = New Pen(Color.Blue)
            brush3 = New SolidBrush(linecolor)

            gr3.FillEllipse(brush3, New Rectangle(0, 0, dimensione_punto - 1, dimensione_punto - 1))
            gr3.DrawEllipse(pen3, New Rectangle(0, 0, dimensione_punto - 1, dimensione_punto - 1))


            Dim addedWaterMark As NWatermark

            Dim SelectedBPs As New List(Of GridBPsIndexes)
            CollectSelectedBreakpoints(SelectedBPs)

            ' Each selected cell's base-1 grid indexes are shifted by X0/Y0 to surface indexes.
            ' Cells outside the surface, such as header cells, are skipped.
            For Each obj3 As GridBPsIndexes In SelectedBPs

                Dim bpX As Integer = obj3.Bp1Index_Base1 - X0_index
                Dim bpZ As Integer = obj3.Bp2Index_Base1 - Y0_index

                If bpZ >= 0 And bpZ < series.Data.GridSizeZ And bpX >= 0 And bpX < series.Data.GridSizeX Then

                    'sto nell'area visibile
                    Dim custom_waterMark As New NWatermark

                    custom_waterMark.FillStyle = New NImageFillStyle(bitmap3)
                    addedWaterMark = custom_waterMark
                    addedWaterMark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
                    addedWaterMark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

                    ' Each point is projected in three steps: data values per axis, then model
                    ' coordinates via each axis scale, then 2D view pixels, then the watermark
                    ' parent's coordinate system.
                    v3_data.X = series.XValues.GetDoubleValue(bpX)
                    v3_data.Y = series.Data.GetDoubleValue(bpX, bpZ)
                    v3_data.Z = series.ZValues.GetDoubleValue(bpZ)

                    'convert the 3D data coordinates to model
                    v3.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, v3_data.X)
                    v3.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, v3_data.Y)
                    v3.Z = chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, v3_data.Z)

                    'obtain the 2D view coordinates
                    model_to_view_trans.Transform(v3, pt)

                    'transform the view point to the coordinate system of the watermark's parent
                    addedWaterMark.TransformViewPointToParent(pt)

                    'set the watermark's location
                    addedWaterMark.Location = New NPointL(New NLength(pt.X, NGraphicsUnit.Pixel), New NLength(pt.Y, NGraphicsUnit.Pixel))
                    addedWaterMark.Visible = True
                    .Panels.Add(addedWaterMark)

                End If
            Next


            Dim Y0 As Integer
            Dim X0 As Integer

            Y0 = GetRowCount2()
            X0 = GetColumnCount2()

            Dim bp_wm_edit As NWatermark
            Dim bp_wm_working_point As NWatermark

            ' These two watermarks are kept by the trimming loop above and are moved, not
            ' recreated.
            bp_wm_edit = .Watermarks(Index_Of_3d_Edit_watermark)
            bp_wm_working_point = .Watermarks(Index_Of_3d_WorkingPoint_watermark)

            Dim bp_x_index As Integer
            Dim bp_z_index As Integer

            bp_x_index = extern_current_x_index
            bp_z_index = extern_current_z_index


            ' The edit marker is positioned only when the external current indexes fall inside the
            ' surface. Otherwise it keeps its previous location and visibility.
            If series.Data.GridSizeX > bp_x_index And series.Data.GridSizeZ > bp_z_index Then

                v3_data.X = series.XValues.GetDoubleValue(bp_x_index)
                v3_data.Y = series.Data.GetDoubleValue(bp_x_index, bp_z_index)
                v3_data.Z = series.ZValues.GetDoubleValue(bp_z_index)

                'convert the 3D data coordinates to model
                v3.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, v3_data.X)
                v3.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, v3_data.Y)
                v3.Z = chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, v3_data.Z)

                'obtain the 2D view coordinates
                model_to_view_trans.Transform(v3, pt)

                'transform the view point to the coordinate system of the watermark's parent
                bp_wm_edit.TransformViewPointToParent(pt)

                'set the watermark's location
                bp_wm_edit.Location = New NPointL(New NLength(pt.X, NGraphicsUnit.Pixel), New NLength(pt.Y, NGraphicsUnit.Pixel))
                bp_wm_edit.Visible = True

            End If

            If ChartVar_ValidAnimationPoint Then

                ' The animated working point's breakpoint indexes are shifted to surface indexes
                ' and clamped to the grid edges. For example, GridSizeX 6 turns 8 into 5 and -2
                ' into 0.
                bp_x_index = ChartVar_animated_C_BP - X0
                bp_z_index = ChartVar_animated_R_BP - Y0

                If (bp_x_index >= series.Data.GridSizeX) Then
                    bp_x_index = series.Data.GridSizeX - 1
                ElseIf (bp_x_index < 0) Then
                    bp_x_index = 0
                End If

                If (bp_z_index >= series.Data.GridSizeZ) Then
                    bp_z_index = series.Data.GridSizeZ - 1
                ElseIf (bp_z_index < 0) Then
                    bp_z_index = 0
                End If


                If series.Data.GridSizeX > bp_x_index And series.Data.GridSizeZ > bp_z_index Then

                    v3_data.X = series.XValues.GetDoubleValue(bp_x_index)
                    v3_data.Y = series.Data.GetDoubleValue(bp_x_index, bp_z_index)
                    v3_data.Z = series.ZValues.GetDoubleValue(bp_z_index)

                    'convert the 3D data coordinates to model
                    v3.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, v3_data.X)
                    v3.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, v3_data.Y)
                    v3.Z = chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, v3_data.Z)

                    'obtain the 2D view coordinates
                    model_to_view_trans.Transform(v3, pt)

                    'transform the view point to the coordinate system of the watermark's parent
                    bp_wm_working_point.TransformViewPointToParent(pt)

                    'set the watermark's location
                    bp_wm_working_point.Location = New NPointL(New NLength(pt.X, NGraphicsUnit.Pixel), New NLength(pt.Y, NGraphicsUnit.Pixel))
                    bp_wm_working_point.Visible = True

                End If

            Else
                ' Without a valid animation point, the working-point marker is hidden rather than
                ' left at its old position.
                bp_wm_working_point.Visible = False
            End If


            ' The marker image is already assigned as the watermark fill, so only the drawing
            ' objects are released here.
            pen3.Dispose()
            brush3.Dispose()
            gr3.Dispose()


        End With

    End Sub

    ''' <summary>
    ''' Writes the edit-point text into label 0 and the working-point text into label 1. It needs at
    ''' least two labels and returns without change otherwise.
    ''' </summary>
    Public Sub Chart3D_MostraValoriDeiBP_Controllo()

        If Chart3d Is Nothing Then
            Exit Sub
        End If


        If Not GetVisualizzazione3d() Then Exit Sub


        If UBound(Dati3d.matrix3d, 1) = 0 Then Exit Sub

        If Chart3d.Labels.Count < 2 Then
            Exit Sub
        End If

        Dim bp_varcol_corrente As Integer
        Dim bp_varrow_corrente As Integer

        GetCurrentCell(bp_varcol_corrente, bp_varrow_corrente)

        ' The current row goes into ChartVar_bp_C_corrente and the column into
        ' ChartVar_bp_R_corrente. The marker and matrix lookups below use them in that order.
        ChartVar_bp_C_corrente = bp_varrow_corrente
        ChartVar_bp_R_corrente = bp_varcol_corrente

        With Chart3d

            Dim name_x As String = ""
            Dim name_z As String = ""
            Dim name_y As String = ""

            ' Axis names come from the breakpoint data rows through their prefix + "Label"
            ' columns, and the value name from Var_Label.
            name_x = CStr(FormStates(_currentIndex).CalibrationArrayElementBp1DataRow(FormStates(_currentIndex).CalibrationArrayElementBp1Prefix + "Label"))
            name_z = CStr(FormStates(_currentIndex).CalibrationArrayElementBp2DataRow(FormStates(_currentIndex).CalibrationArrayElementBp2Prefix + "Label"))
            name_y = CStr(FormStates(_currentIndex).CalibrationArrayElementValuesDataRow("Var_Label"))

            Dim scaled_value As Double
            Dim scaled_value_2 As Double
            Dim raw_value As ULong
            Dim raw_value_2 As ULong

            ' The scaled value read at (0, C) becomes the x value. If it lies outside the stored
            ' range, Dati3d.x_min/x_max are widened to include it.
            GetScaledCellValues(0, ChartVar_bp_C_corrente, scaled_value, scaled_value_2, raw_value, raw_value_2)

            Dim new_value_x As Double = scaled_value

            If new_value_x > Dati3d.x_max Then
                Dati3d.x_max = new_value_x
            End If
            If new_value_x < Dati3d.x_min Then
                Dati3d.x_min = new_value_x
            End If

            ' Same for z, read at (R, 0), which widens Dati3d.z_min/z_max.
            GetScaledCellValues(ChartVar_bp_R_corrente, 0, scaled_value, scaled_value_2, raw_value, raw_value_2)

            Dim new_value_z As Double = scaled_value

            If new_value_z > Dati3d.z_max Then
                Dati3d.z_max = new_value_z
            End If
            If new_value_z < Dati3d.z_min Then
                Dati3d.z_min = new_value_z
            End If

            Dim y0 As Integer
            Dim x0 As Integer

            x0 = GetColumnCount2()
            y0 = GetRowCount2()

            Dim new_value_y As Double = 0

            ' The y value comes from matrix3d only when both shifted indexes are within its
            ' bounds. Otherwise the label shows 0.
            If ChartVar_bp_C_corrente - x0 >= 0 And ChartVar_bp_C_corrente - x0 <= UBound(Dati3d.matrix3d, 1) And _
                ChartVar_bp_R_corrente - y0 >= 0 And ChartVar_bp_R_corrente - y0 <= UBound(Dati3d.matrix3d, 2) Then

                Dim dati3d_var As point3d = Dati3d.matrix3d(ChartVar_bp_C_corrente - x0, ChartVar_bp_R_corrente - y0)

                new_value_y = dati3d_var.y

            End If


            .Labels(0).Visible = True
            ' Each number is formatted by NUM_to_STRINGA_decimali_significativi with 3 and "." as
            ' arguments. The prefix is a localized phrase.
            .Labels(0).Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITPOINT", Nothing) + " " + name_x + " = " + _
                    NUM_to_STRINGA_decimali_significativi(new_value_x, 3, ".") + " ; " + name_z + " = " + NUM_to_STRINGA_decimali_significativi(new_value_z, 3, ".") + " ; " + _
                                name_y + " = " + NUM_to_STRINGA_decimali_significativi(new_value_y, 3, ".")

            ' The working-point label shows the animated scaled values for x and z. If the
            ' animated indexes fall outside matrix3d, its y keeps the value found for the edit
            ' point.
            If ChartVar_ValidAnimationPoint Then

                If ChartVar_animated_C_BP - x0 >= 0 And ChartVar_animated_C_BP - x0 <= UBound(Dati3d.matrix3d, 1) And _
                    ChartVar_animated_R_BP - y0 >= 0 And ChartVar_animated_R_BP - y0 <= UBound(Dati3d.matrix3d, 2) Then

                    Dim dati3d_var As point3d = Dati3d.matrix3d(ChartVar_animated_C_BP - x0, ChartVar_animated_R_BP - y0)

                    new_value_y = dati3d_var.y

                End If


                .Labels(1).Visible = True
                .Labels(1).Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "WORKINGPOINT", Nothing) + " " + name_x + " = " + _
                        NUM_to_STRINGA_decimali_significativi(ChartVar_animated_C_Val, 3, ".") + " ; " + name_z + " = " + _
                        NUM_to_STRINGA_decimali_significativi(ChartVar_animated_R_Val, 3, ".") + " ; " + _
                                    name_y + " = " + NUM_to_STRINGA_decimali_significativi(new_value_y, 3, ".")


            Else
                ' Without a valid animation point, only the text of label 1 is cleared; its
                ' visibility is left unchanged.
                Chart3d.Labels(1).Text = ""
            End If

            .Refresh()

        End With

    End Sub

    Private Sub ComputeLinearIndex(ByVal first_index As Integer, ByVal col As Integer, ByVal row As Integer, ByVal last_index As Integer)

        '31.05
        Dim FirstBPGridIndex As Integer = (GetColumnCount() - GetColumnCount2()) * _
            (GetRowCount() - GetRowCount2())

        Dim BPGridIndex As Integer = col + row * (GetRowCount() - GetRowCount2())

        Dim TotalIndex As Integer = FirstBPGridIndex + BPGridIndex

        Dim CurrentIndex As Integer = TotalIndex

    End Sub

    ''' <summary>
    ''' Replaces the caller's list with one entry per selected cell. The 0-based column becomes
    ''' Bp1Index_Base1 and the 0-based row becomes Bp2Index_Base1, both plus 1.
    ''' </summary>
    Private Sub CollectSelectedBreakpoints(ByRef SelectedBPs As List(Of GridBPsIndexes))

        SelectedBPs = New List(Of GridBPsIndexes)

        Dim bp_indexes As GridBPsIndexes

        For Each cell As DataGridViewCell In Grid_New.SelectedCells
            bp_indexes.Bp2Index_Base1 = cell.RowIndex + 1
            bp_indexes.Bp1Index_Base1 = cell.ColumnIndex + 1
            SelectedBPs.Add(bp_indexes)
        Next

    End Sub

    ''' <summary>
    ''' Restores a selection saved by CollectSelectedBreakpoints, converting its base-1 indexes back
    ''' to 0-based row and cell indexes. IsSelectionChanged stays True while cells are deselected
    ''' and reselected in code.
    ''' </summary>
    Private Sub ApplySelectedBreakpoints(ByVal SelectedBPs As List(Of GridBPsIndexes))

        IsSelectionChanged = True

        For Each cell As DataGridViewCell In Grid_New.SelectedCells
            cell.Selected = False
        Next

        For Each bp_indexes As GridBPsIndexes In SelectedBPs
            Grid_New.Rows(bp_indexes.Bp2Index_Base1 - 1).Cells(bp_indexes.Bp1Index_Base1 - 1).Selected = True
        Next

        IsSelectionChanged = False

        ' Called once after the flag is lowered, not once per cell.
        UpdateToolbarForSelection()

    End Sub

    ''' <summary>
    ''' Colours column headers 1..GetColumnCount and row headers 1..GetRowCount from miov's colour
    ''' table, indexed by 1-based number.
    ''' </summary>
    Private Sub ColorGridHeaders()

        Dim Last_col As Integer
        Last_col = GetColumnCount()
        For col As Integer = 1 To Last_col
            With Grid_New
                Grid_New.Columns(col - 1).HeaderCell.Style.BackColor = miov.Vettore_colori(0, 0, col)

            End With
        Next

        Dim Last_row As Integer
        Last_row = GetRowCount()
        For row As Integer = 1 To Last_row
            With Grid_New
                Grid_New.Rows(row - 1).HeaderCell.Style.BackColor = miov.Vettore_colori(0, row, 0)
            End With
        Next

    End Sub

    ''' <summary>
    ''' Chooses the word or byte routine from the element's data size. For any size other than 2 the
    ''' index goes through CByte, which throws OverflowException above 255.
    ''' </summary>
    Private Sub ComputeSegmentPercent(ByVal tmp_calibration_array_element_row As DataRow, ByVal scale_converter As GallaNor.ScaleConverter, ByRef current_col_index As Integer, ByRef current_new_valuedbl As Double)

        Dim col_byte_index As Byte

        If DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row) = 2 Then
            Dim col_word_index As Integer = current_col_index
            ComputeWordSegmentPercent(tmp_calibration_array_element_row, scale_converter, col_word_index, current_new_valuedbl)
        Else
            col_byte_index = CByte(current_col_index)
            ComputeByteSegmentPercent(tmp_calibration_array_element_row, scale_converter, col_byte_index, current_new_valuedbl)
        End If

    End Sub

    ''' <summary>
    ''' Result = (value at next code - value at code) / (value at code / 100), the step to the next
    ''' code as a percentage. For example, values 5.0 at code 10 and 5.5 at code 11 give 0.5 / 0.05
    ''' = 10.
    ''' </summary>
    Private Sub ComputeByteSegmentPercent(ByVal tmp_calibration_array_element_row As DataRow, ByVal scale_converter As GallaNor.ScaleConverter, ByVal current_col_index As Byte, ByRef current_new_valuedbl As Double)

        Dim col_value_decrease As Double
        Dim col_value_increase As Double

        ' At &HFF there is no next code, so the step from code 254 to 255 is used instead.
        If current_col_index < &HFF Then
            ' Each value goes through Bintoing_X and FORMATTA_VALORE with the row's Var_Format,
            ' then Val. The formatted, not raw, scaled value is what enters the calculation.
            col_value_decrease = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(current_col_index, DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
            col_value_increase = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CByte(current_col_index + 1), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
        Else
            col_value_decrease = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CByte(current_col_index - 1), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
            col_value_increase = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(current_col_index, DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
        End If

        Dim col_value_distance As Double = col_value_increase - col_value_decrease

        Dim col_value_value As Double
        col_value_value = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(current_col_index, DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))

        ' A scaled value of 0 would divide by zero, so the result is set to 0 in that case.
        If col_value_value = 0 Then
            current_new_valuedbl = 0
        Else
            current_new_valuedbl = col_value_distance / (col_value_value / 100)
        End If

    End Sub

    ''' <summary>
    ''' Same calculation as the byte version, for 2-byte data. The top code &amp;HFFFF uses the step
    ''' from &amp;HFFFE.
    ''' </summary>
    Private Sub ComputeWordSegmentPercent(ByVal tmp_calibration_array_element_row As DataRow, ByVal scale_converter As GallaNor.ScaleConverter, ByVal current_col_index As Integer, ByRef current_new_valuedbl As Double)

        Dim col_value_decrease As Double
        Dim col_value_increase As Double

        If current_col_index < &HFFFF Then
            col_value_decrease = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CULng(current_col_index), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
            col_value_increase = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CULng(current_col_index + 1), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
        Else

            col_value_decrease = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CULng(current_col_index - 1), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))
            col_value_increase = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CULng(current_col_index), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))

        End If

        Dim col_value_distance As Double = col_value_increase - col_value_decrease

        Dim col_value_value As Double
        col_value_value = Val(FORMATTA_VALORE(scale_converter.Bintoing_X(CULng(current_col_index), DialogService.MessageBoxHelper.GetDataSize(tmp_calibration_array_element_row), CBool(tmp_calibration_array_element_row("Signed"))), CStr(tmp_calibration_array_element_row("Var_Format"))))

        ' A scaled value of 0 would divide by zero, so the result is set to 0.
        If col_value_value = 0 Then
            current_new_valuedbl = 0
        Else
            current_new_valuedbl = col_value_distance / (col_value_value / 100)
        End If

    End Sub

End Class
End Namespace
