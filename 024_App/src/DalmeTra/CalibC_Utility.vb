' Handles clicks on a calibration window's 3D surface chart and 2D strip chart by mapping the
' click to the nearest grid vertex or data point and making it the grid filter's current cell; a
' Ctrl-click on the 3D chart also adds or removes that cell in the multi-selection. In the 3D
' path, the mouse-down handler runs the hit test, then BuildSurfaceHitDescription, then
' GetNearest3dVertext, which leaves the chosen vertex in extern_current_x_index and
' extern_current_z_index for the handler to offset by the first visible breakpoints. The 2D path
' runs Build2dHitDescription and GetNearest2dVertext and moves the current row or column by the
' strip direction. The rest saves the 3D view angles into the object record, sizes the tree pane
' to its widest visible node, and wires menu items for reference calibrations, key fields, import,
' save, notes and print. Per-window state comes from AppState.CalibrationGlobals indexed by
' myWindowIndex.
Imports CalneZa


Imports DevComponents.AdvTree


Imports TalvaLor.Calibration

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Lower bound for the tree splitter distance; AutoResizeTree stores a new value here only when
    ''' called with checkgroup True.
    ''' </summary>
    Public minimumXTreeLimit As Integer
    Public Grid_Filter As GridFilter

    Public Event LoadReferenceCalibrationEvent As LoadReferenceCalibrationEventEventHandler

    ''' <summary>
    ''' Position in Chart3d.Watermarks of the watermark whose view transform GetNearest3dVertext
    ''' uses and which the mouse-down handler always shows again.
    ''' </summary>
    Public Index_Of_3d_Edit_watermark As Integer
    Public Index_Of_3d_WorkingPoint_watermark As Integer
    ''' <summary>
    ''' Grid X and Z of the surface vertex nearest the last 3D click, written by GetNearest3dVertext
    ''' and read right after by ProcessMouseDownEventIn3dChartNevron; they are relative to the chart
    ''' data, not to the full grid.
    ''' </summary>
    Public extern_current_x_index As Integer
    Public extern_current_z_index As Integer
    ''' <summary>
    ''' Index into the AppState calibration arrays for this window; a negative value makes the mouse
    ''' handlers return at once.
    ''' </summary>
    Public myWindowIndex As Integer
    Public WithEvents ElencoGruppiEOggettiTreeDEV As DevComponents.AdvTree.AdvTree



    Private Structure CalibrationFlags
        Dim IsHorizontalLocked As Boolean
        Dim IsVerticalLocked As Boolean
    End Structure

    Public Sub ProcessMouseDownEventIn3dChartNevron(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' A negative window index means this control is bound to no calibration, and every lookup
        ' below would fail on it.
        If myWindowIndex < 0 Then Exit Sub


        Dim indice_finestra As Integer
        indice_finestra = Me.myWindowIndex
        Dim indice_oggetto As Integer

        indice_oggetto = AppState.CalibrationGlobals.Calibrations(indice_finestra).indice_oggetto
        Dim cislogBody As New System.Text.StringBuilder
        Dim testo As String


        Dim i As Integer
        'occhio qui
        For i = 0 To Me.Chart3d.Watermarks.Count - 1
            Me.Chart3d.Watermarks(i).Visible = False
        Next
        'Fine occhio qui
        testo = Me.BuildSurfaceHitDescription(e.X, e.Y, Me.Chart3d.HitTest(e.X, e.Y))

        Dim attuale_gr As Integer
        Dim attuale_gc As Integer
        ' The chart shows only the visible part of the grid, so the vertex index is offset by the
        ' first visible breakpoints; e.g. first visible row 4 plus z index 2 gives grid row 6.
        attuale_gr = App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(indice_finestra, indice_oggetto)
        attuale_gc = App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(indice_finestra, indice_oggetto)

        'confronto col corrente

        Dim cpbp As Integer
        Dim rpbp As Integer

        ' cpbp receives the current row breakpoint index and rpbp the current column one, matching
        ' the row/column order of the comparison below.
        Call Me.Grid_Filter.GetCurrentCellBPsIndexes(cpbp, rpbp)


        ' Clicking the cell that is already current does nothing, not even a Ctrl toggle. Nor does a
        ' click off the surface (testo empty), which picks no vertex.
        If testo <> "" AndAlso (attuale_gr + extern_current_z_index <> cpbp Or attuale_gc + extern_current_x_index <> rpbp) Then


            If My.Computer.Keyboard.CtrlKeyDown = True Then
                'ctrl click


                Dim elenco_cords As New List(Of CalneZa.EvneZa.GridBPsIndexes)

                AppState.CalibrationGlobals.CalibrationMenus(indice_finestra).Grid_Filter.GetSelectedCells(elenco_cords)

                Dim tmp_cord As CalneZa.EvneZa.GridBPsIndexes
                Dim trovato As Boolean

                trovato = False

                ' Toggles the clicked cell: if it is already in the selection it is removed,
                ' otherwise it is added.
                For Each tmp_cord In elenco_cords
                    If tmp_cord.Bp2Index_Base1 = attuale_gr + extern_current_z_index And tmp_cord.Bp1Index_Base1 = attuale_gc + +extern_current_x_index Then

                        trovato = True
                        elenco_cords.Remove(tmp_cord)
                        ' Leaving the loop right after Remove keeps the For Each from stepping on
                        ' through a list that has just changed.
                        Exit For

                    End If

                Next

                If trovato = False Then
                    Dim tmp_cord2 As CalneZa.EvneZa.GridBPsIndexes
                    tmp_cord2.Bp2Index_Base1 = attuale_gr + extern_current_z_index
                    tmp_cord2.Bp1Index_Base1 = attuale_gc + extern_current_x_index

                    elenco_cords.Add(tmp_cord2)
                End If


                ' The clicked cell becomes the current cell even when the toggle just removed it
                ' from the selection.
                Call Me.Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, attuale_gr + extern_current_z_index, attuale_gc + extern_current_x_index)
                AppState.CalibrationGlobals.CalibrationMenus(indice_finestra).Grid_Filter.SetSelectedCells(indice_oggetto, elenco_cords)

            Else
                ' A plain click moves the current cell and leaves the selection list as it is.
                Call Me.Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, attuale_gr + extern_current_z_index, attuale_gc + +extern_current_x_index)

            End If

        End If
        'fine se cedrlmentre uguale


        Me.Chart3d.Watermarks(Index_Of_3d_Edit_watermark).Visible = True
        ' The working-point watermark comes back only while the calibration has a valid animation
        ' point.
        If AppState.CalibrationGlobals.Calibrations(myWindowIndex).ChartVar_ValidAnimationPoint = True Then
            Me.Chart3d.Watermarks(Index_Of_3d_WorkingPoint_watermark).Visible = True
        End If


        ' Every watermark from index 2 on is shown whatever its role, so the check above only has
        ' an effect when the working-point watermark sits at index 0 or 1.
        For i = 2 To Me.Chart3d.Watermarks.Count - 1
            Me.Chart3d.Watermarks(i).Visible = True
        Next




    End Sub


    ''' <summary>
    ''' Returns a non-empty text only when the hit is on the surface; any other chart element gives
    ''' "". On a surface hit it also runs the nearest-vertex search and refreshes the chart.
    ''' </summary>
    Private Function BuildSurfaceHitDescription(ByVal mouseX As Integer _
                                                    , ByVal mouseY As Integer _
                                                    , ByVal hitResult As Nevron.Chart.NHitTestResult) As String

        Dim tipo_oggetto As Integer
        Dim strOggetto As String
        strOggetto = ""

        tipo_oggetto = Fix(CInt(hitResult.ChartElement))


        ' Only a hit whose element is Surface selects a vertex; for every other element the caller
        ' sees "" and changes no cell.
        Select Case hitResult.ChartElement
            Case Nevron.Chart.ChartElement.Surface
                strOggetto = "Surface data point [" & hitResult.SurfaceDataPointX.ToString & ", " & hitResult.SurfaceDataPointZ.ToString()
                Dim o1, o2 As Integer
                Call Me.GetNearest3dVertext(mouseX, mouseY, hitResult.SurfaceDataPointX, hitResult.SurfaceDataPointZ, o1, o2)
                Me.Chart3d.Refresh()


        End Select

        Return strOggetto

    End Function

    ''' <summary>
    ''' Picks which of the four corners of the hit surface cell lies closest to the mouse on screen
    ''' and stores its grid X and Z in the extern_current fields. The ByRef parameters are left as
    ''' they were passed.
    ''' </summary>
    Public Sub GetNearest3dVertext(ByVal mouse_x As Integer _
                                   , ByVal mouse_y As Integer _
                                   , ByVal SurfaceDataPointX As Integer _
                                   , ByVal SurfaceDataPointZ As Integer _
                                   , ByRef vxX As Integer _
                                   , ByRef vxZ As Integer)

        ' The edit watermark is needed below to turn view points into coordinates that can be
        ' compared with the mouse position.
        If Me.Chart3d.Watermarks.Count = 0 Then Exit Sub


        Dim watermark As Nevron.Chart.NWatermark
        watermark = Me.Chart3d.Watermarks(Me.Index_Of_3d_Edit_watermark)

        Dim chart As Nevron.Chart.NChart
        chart = Me.Chart3d.Charts(0)

        Dim surfaceSeries As Nevron.Chart.NGridSurfaceSeries
        surfaceSeries = CType(chart.Series(0), Nevron.Chart.NGridSurfaceSeries)

        Dim sizeX, sizeZ As Integer

        sizeX = surfaceSeries.Data.GridSizeX
        sizeZ = surfaceSeries.Data.GridSizeZ

        Dim transformation As Nevron.Chart.NModel3DToViewTransformation
        transformation = New Nevron.Chart.NModel3DToViewTransformation(Me.Chart3d.View.Context, chart.Projection)

        Dim viewPoint As New Nevron.GraphicsCore.NPointF()
        Dim surfacePoint As New Nevron.GraphicsCore.NVector3DF()
        Dim modelPoint As New Nevron.GraphicsCore.NVector3DF()

        ' The corners of the hit cell, going round it: (X,Z), (X+1,Z), (X+1,Z+1), (X,Z+1); e.g. a
        ' hit at (3,5) checks (3,5), (4,5), (4,6), (3,6). The +1 corners must exist in XValues,
        ' ZValues and the grid data.
        Dim vxs(3) As GridVertex

        vxs(0).GridZ = SurfaceDataPointZ
        vxs(0).GridX = SurfaceDataPointX

        vxs(1).GridZ = SurfaceDataPointZ
        vxs(1).GridX = SurfaceDataPointX + 1

        vxs(2).GridZ = SurfaceDataPointZ + 1
        vxs(2).GridX = SurfaceDataPointX + 1

        vxs(3).GridZ = SurfaceDataPointZ + 1
        vxs(3).GridX = SurfaceDataPointX

        Dim dist As Integer

        dist = Integer.MaxValue

        Dim i As Integer
        For i = 0 To 3

            ' Each corner goes from data values, through axis model coordinates, to a view point,
            ' and then into the watermark's parent coordinates, so it can be measured against the
            ' mouse pixel position.
            surfacePoint.X = CType(CType(surfaceSeries.XValues(vxs(i).GridX), Double), Single)
            surfacePoint.Z = CType(CType(surfaceSeries.ZValues(vxs(i).GridZ), Double), Single)
            ' The height of the corner is the grid value at (GridX, GridZ), so a steep surface can
            ' make a corner that is far away in data terms the nearest one on screen.
            surfacePoint.Y = CType(surfaceSeries.Data.GetDoubleValue(vxs(i).GridX, vxs(i).GridZ), Single)

            modelPoint.X = CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, surfacePoint.X), Single)
            modelPoint.Y = CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, surfacePoint.Y), Single)
            modelPoint.Z = CType(chart.Axis(Nevron.Chart.StandardAxis.Depth).TransformScaleToModel(False, surfacePoint.Z), Single)

            transformation.Transform(modelPoint, viewPoint)
            watermark.TransformViewPointToParent(viewPoint)

            Dim tmpDist As Double
            tmpDist = Math.Sqrt(Math.Pow(viewPoint.X - mouse_x, 2) + Math.Pow(viewPoint.Y - mouse_y, 2))
            ' dist holds the rounded best distance, so a later corner wins only when its exact
            ' distance is below that integer; the first corner is always taken, because any
            ' distance is below Integer.MaxValue.
            If tmpDist < dist Then
                dist = CType(tmpDist, Integer)

                Me.extern_current_x_index = vxs(i).GridX
                Me.extern_current_z_index = vxs(i).GridZ

            End If
        Next
    End Sub


    ''' <summary>
    ''' One surface grid corner, given by its X and Z data indices.
    ''' </summary>
    Private Structure GridVertex
        Dim GridX As Integer
        Dim GridZ As Integer
    End Structure


    Public Sub ProcessMouseDownEventIn2dChart(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.myWindowIndex < 0 Then Exit Sub
        Dim cislogBody As New System.Text.StringBuilder
        Dim indice As Integer
        indice = 0
        CType(Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice), Nevron.Chart.NAxisMarker).StrokeStyle.Color = Drawing.Color.Transparent
        CType(Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice), Nevron.Chart.NAxisMarker).StrokeStyle.Width = New Nevron.GraphicsCore.NLength(0)
        Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(Drawing.Color.Transparent)
        Dim testo As String
        ' The returned text is not used; the call is made for the current-cell change
        ' Build2dHitDescription performs on a series hit.
        testo = Me.Build2dHitDescription(e, Me.StripGrafico.HitTest(e.X, e.Y))

        CType(Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice), Nevron.Chart.NAxisMarker).StrokeStyle.Color = CalneZa.FormAndControlModule.GetNETColorFromInt(CalibrationEditor.ApplicationModule.GraphSettings.currentvalue_color)
        CType(Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice), Nevron.Chart.NAxisMarker).StrokeStyle.Width = New Nevron.GraphicsCore.NLength(3)

        Me.StripGrafico.Charts(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(indice).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(New Nevron.GraphicsCore.NArgbColor(125, CalneZa.FormAndControlModule.GetNETColorFromInt(CalibrationEditor.ApplicationModule.GraphSettings.currentvalue_color)))

    End Sub




    ''' <summary>
    ''' On a series hit, finds the nearest line point, then the first point whose X lies within 0.01
    ''' of it, and moves the grid's current cell to that position along the strip. Always returns
    ''' "".
    ''' </summary>
    Private Function Build2dHitDescription(ByVal e As System.Windows.Forms.MouseEventArgs _
                                                    , ByVal hitResult As Nevron.Chart.NHitTestResult) As String

        Dim indice_finestra As Integer
        Dim indice_oggetto As Integer

        If Me.myWindowIndex < 0 Then Return ""

        indice_finestra = Me.myWindowIndex
        indice_oggetto = AppState.CalibrationGlobals.Calibrations(indice_finestra).indice_oggetto


        Dim gr As Integer, gc As Integer
        ' gr and gc are the current row and column; the axis the strip does not move along keeps
        ' its current value.
        Call Me.Grid_Filter.GetCurrentCellBPsIndexes(gr, gc)


        Dim tipo_oggetto As Integer
        Dim strOggetto As String
        strOggetto = ""

        tipo_oggetto = Fix(CInt(hitResult.ChartElement))

        Select Case hitResult.ChartElement


            Case Nevron.Chart.ChartElement.Series
                Dim index As Integer
                ' index starts as the hit data point and may move to the next point if that one is
                ' closer to the mouse.
                GetNearest2dVertext(e, hitResult, index)
                Dim cpvalue1 As Double
                cpvalue1 = CType(CType(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).XValues(index), Double)

                Dim basefilterrow As Integer
                Dim basefiltercol As Integer
                basefilterrow = App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(indice_finestra, indice_oggetto)
                basefiltercol = App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(indice_finestra, indice_oggetto)

                Dim i As Integer

                ' The position i of the first point with a matching X is used, not index, so if
                ' several points share an X value (within 0.01), the earliest one sets the cell.
                For i = 0 To CType(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).GetDataPointCount() - 1
                    If Math.Abs(CType(CType(Me.StripGrafico.Charts(0).Series(0), Nevron.Chart.NLineSeries).XValues(i), Double) - cpvalue1) < 0.01 Then
                        Select Case AppState.CalibrationGlobals.Calibrations(indice_finestra).OGGETTI_ARRAY(indice_oggetto).StripRC
                            ' Row strips and Both move the row, e.g. first visible row 3 and i = 2
                            ' give row 5; column strips move the column from the first visible
                            ' column in the same way.
                            Case CalneZa.StripRCEnum.StripRow
                                Me.Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, basefilterrow + i, gc)
                            Case CalneZa.StripRCEnum.Both
                                Me.Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, basefilterrow + i, gc)
                            Case CalneZa.StripRCEnum.StripCol
                                Me.Grid_Filter.SetCurrentCellCoordinates(indice_oggetto, gr, basefiltercol + i)
                        End Select
                        Exit For

                    End If

                Next

                StripGrafico.Refresh()

        End Select

        Return strOggetto

    End Function


    ''' <summary>
    ''' Chooses between the hit data point and the one after it, by which of the two is closer to
    ''' the mouse in client coordinates once both are drawn at the same baseline. If the hit is on
    ''' the last point, the hit index is returned unchanged.
    ''' </summary>
    Public Sub GetNearest2dVertext(ByVal e As System.Windows.Forms.MouseEventArgs _
                                 , ByVal hitTestResult As Nevron.Chart.NHitTestResult _
                                 , ByRef vxX As Integer)
        Dim chart As Nevron.Chart.NChart = Me.StripGrafico.Charts(0)
        Dim lineSeries As Nevron.Chart.NLineSeries = CType(chart.Series(0), Nevron.Chart.NLineSeries)


        Dim pointCount As Integer = lineSeries.GetDataPointCount()

        Dim viewPoint As New Nevron.GraphicsCore.NPointF()
        Dim seriesPoint As New Nevron.GraphicsCore.NVector3DF()
        Dim modelPoint As New Nevron.GraphicsCore.NVector3DF()
        Dim clientPoint As New Nevron.GraphicsCore.NVector3DF()

        vxX = hitTestResult.DataPointIndex

        Dim temppointF(1) As Nevron.GraphicsCore.NPointF


        ' Only the X values are taken; Y is forced to 0 below, so the two candidates differ on
        ' screen only in horizontal position.
        temppointF(0).X = CType(CType(chart.Series(0), Nevron.Chart.NLineSeries).XValues(hitTestResult.DataPointIndex), Single)

        ' With no next point there is nothing to compare against, so vxX keeps the hit index.
        If hitTestResult.DataPointIndex < pointCount - 1 Then
            temppointF(1).X = CType(CType(chart.Series(0), Nevron.Chart.NLineSeries).XValues(hitTestResult.DataPointIndex + 1), Single)
        Else
            Exit Sub
        End If

        Dim dist As Double = Double.MaxValue

        Dim i As Integer
        For i = 0 To 1

            seriesPoint.X = CType(temppointF(i).X, Single)
            seriesPoint.Y = CType(0, Single)
            seriesPoint.Z = CType(0, Single)


            modelPoint.X = CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, seriesPoint.X), Single)

            modelPoint.Y = CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, seriesPoint.Y), Single)

            ' Overwrites the Y just transformed, putting both candidates on the model baseline.
            modelPoint.Y = CType(0, Single)

            ' A point that cannot be transformed to client coordinates is skipped; if both fail,
            ' vxX stays at the hit index.
            If chart.TransformModelToClient(Me.StripGrafico.View.Context, modelPoint, clientPoint) Then
                Dim tmpDist As Double = Math.Sqrt(Math.Pow(clientPoint.X - e.X, 2) + Math.Pow(clientPoint.Y - e.Y, 2))
                If tmpDist < dist Then
                    dist = CType(tmpDist, Integer)
                    ' e.g. a hit at point 4 with the mouse nearer point 5 gives vxX = 5.
                    vxX = hitTestResult.DataPointIndex + i
                End If
            End If

        Next


    End Sub


    ''' <summary>
    ''' Raises the event with this window's index and does no loading here; whoever handles the
    ''' event loads the reference calibration.
    ''' </summary>
    Private Sub RaiseLoadReferenceCalibration(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loadreferencecalibrationmenu.Click

        Dim tmp_fin As Integer
        tmp_fin = myWindowIndex

        RaiseEvent LoadReferenceCalibrationEvent(tmp_fin)

    End Sub

    ''' <summary>
    ''' Unloads the reference calibration of this window, then repaints every calibration form and
    ''' the main window so none of them still shows the removed reference.
    ''' </summary>
    Private Sub OnCalibrationRefreshRequested(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles unloadreferencecalibrationmenu.Click

        Dim tmp_fin As Integer
        tmp_fin = myWindowIndex
        Call Calibration.Comparison.ComparisonHelpers.UnloadReferenceCalibration(tmp_fin)
        Call CalibrationEditor2.CalibrationFormHelper.RefreshAllForms()
        Call My.Forms.MainWindow.Refresh()

    End Sub

    ''' <summary>
    ''' Places the 3D chart just below Menu3d and makes it fill the rest of the splitter's second
    ''' panel.
    ''' </summary>
    Private Sub ResizeChart3dToPanel(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Chart3d.Left = 0
        Me.Chart3d.Top = Me.Menu3d.Height
        Me.Chart3d.Width = Me.SplitGridE3d.Panel2.Width
        Me.Chart3d.Height = Me.SplitGridE3d.Panel2.Height - Me.Menu3d.Height
    End Sub

    ''' <summary>
    ''' Returns at once when the window's object index is 0; otherwise it sends the "BUTTON09"
    ''' command to the window and then updates the toolbar state for the object.
    ''' </summary>
    Public Sub ApplyF8Logic(ByVal finestra As Integer)

        Dim indice_oggetto As Integer
        indice_oggetto = AppState.CalibrationGlobals.Calibrations(finestra).indice_oggetto

        If indice_oggetto = 0 Then Exit Sub

        CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(finestra, "BUTTON09")
        ' ''Generazione del pulsante finto

        Call App.Calibration.CalibrationGridHelper.UpdateToolbarState(finestra, indice_oggetto)
    End Sub


    Private Sub HandleUnusedEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Copies the 3D projection's elevation and rotation into the current object's record, writing
    ''' each only when it differs. It acts only in the 3D view and when the object index is not 0,
    ''' and it logs any exception without raising it.
    ''' </summary>
    Public Sub MemoRotationParameters()

        Dim indice_finestra As Integer
        indice_finestra = Me.myWindowIndex

        Dim indice_oggetto As Integer

        indice_oggetto = AppState.CalibrationGlobals.Calibrations(indice_finestra).indice_oggetto
        If indice_oggetto = 0 Then
            Exit Sub
        End If

        If App.Calibration.CalibrationGridHelper.Is3DView(indice_finestra) = True Then

            Try
            If AppState.CalibrationGlobals.Calibrations(indice_finestra).OGGETTI_ARRAY(indice_oggetto).ChartElevation <> Me.Chart3d.Charts(0).Projection.Elevation Then
                AppState.CalibrationGlobals.Calibrations(indice_finestra).OGGETTI_ARRAY(indice_oggetto).ChartElevation = Me.Chart3d.Charts(0).Projection.Elevation
            End If

            If AppState.CalibrationGlobals.Calibrations(indice_finestra).OGGETTI_ARRAY(indice_oggetto).ChartRotation <> Me.Chart3d.Charts(0).Projection.Rotation Then
                AppState.CalibrationGlobals.Calibrations(indice_finestra).OGGETTI_ARRAY(indice_oggetto).ChartRotation = Me.Chart3d.Charts(0).Projection.Rotation
            End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Runs on every mouse move over the 3D chart, so the stored angles follow the view as it is
    ''' rotated.
    ''' </summary>
    Private Sub OnChart3dMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart3d.MouseMove
        MemoRotationParameters()
    End Sub

    ''' <summary>
    ''' Sets the secondary key field to the factory name and saves the choice under "ECSX".
    ''' </summary>
    Private Sub ECSX_UseFactoryNameAsSearchKeyMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ECSX_UseFactoryNameAsSearchKeyMenu.Click
        AppState.CalibrationGlobals.SecondaryKeyField = KeyFieldEnum.FactoryName
        SaveKeyField("ECSX", AppState.CalibrationGlobals.SecondaryKeyField)
    End Sub

    ''' <summary>
    ''' Sets the secondary key field to the display identifier and saves the choice under "ECSX".
    ''' </summary>
    Private Sub HandleUnusedTreeEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ECSX_UseDisplayIdentifierAsSearchKeyMenu.Click
        AppState.CalibrationGlobals.SecondaryKeyField = KeyFieldEnum.DisplayId_Field
        SaveKeyField("ECSX", AppState.CalibrationGlobals.SecondaryKeyField)
    End Sub


    Private Sub ElencoGruppiEOggettiTreeDEV_AfterNodeDoubleClick(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeEventArgs)
        AutoResizeTree(False)
    End Sub


    ''' <summary>
    ''' Sets the tree splitter to fit the widest measured node plus 40 pixels, but never below
    ''' minimumXTreeLimit, and returns the width used. When the resize mode is not 1 or
    ''' GrowAndShrinkTree is 0, it changes nothing and returns 0.
    ''' </summary>
    Public Function AutoResizeTree(ByVal checkgroup As Boolean) As Integer
        If App.Calibration.CalibrationGridHelper.ColumnsResizeMode <> 1 Or App.Calibration.CalibrationGridHelper.GrowAndShrinkTree = 0 Then
            Exit Function

        End If


        Dim newsplit As Integer
        newsplit = 0
        ' Both refreshes come before measuring, because MeasureNodeWidth reads node and cell
        ' bounds, which must reflect the current layout.
        Me.ElencoGruppiEOggettiTreeDEV.Refresh()
        Me.Refresh()
        If Me.ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            ' Only the first root node and its expanded descendants are measured; other root nodes
            ' are not visited.
            Call MeasureNodeWidth(checkgroup, Me.ElencoGruppiEOggettiTreeDEV.Nodes(0), newsplit)
        End If
        newsplit = newsplit + 40
        'per via del numero


        If checkgroup = True Then
            Me.minimumXTreeLimit = newsplit
        End If

        ' e.g. a widest node of 260 gives 300; with a minimum of 350 the splitter is set to 350.
        If newsplit < Me.minimumXTreeLimit Then
            newsplit = Me.minimumXTreeLimit
        End If

        Me.MainSplitContainer1.SplitterDistance = newsplit
        AutoResizeTree = newsplit
    End Function

    ''' <summary>
    ''' Raises maxiclient_x to the right edge of each measured node text, walking down only through
    ''' expanded nodes.
    ''' </summary>
    Private Sub MeasureNodeWidth(ByVal checkgroup As Boolean, ByVal nodo_corrente As DevComponents.AdvTree.Node, ByRef maxiclient_x As Integer)

        Dim osoo As DescriptorReader.DescriptorLookup.GridRowKey = nodo_corrente.DataKey
        Select Case osoo.NodeType
            Case DescriptorReader.DescriptorLookup.NodeKind.ObjectNode

                Dim textintree As String
                textintree = nodo_corrente.Cells(0).Text
                Dim calcosize As System.Drawing.SizeF
                Dim objectwidth As Integer
                calcosize = CalneZa.StringModule.DimensionestringaGenerico(Me.CreateGraphics, textintree, nodo_corrente.Style.Font)
                ' Right edge = cell left + text width + 20; e.g. left 36 and text width 180.4 give
                ' 36 + 180 + 20 = 236.
                objectwidth = 20 + nodo_corrente.Cells(0).Bounds.Left + Convert.ToInt32(calcosize.Width)
                If objectwidth > maxiclient_x Then
                    maxiclient_x = objectwidth
                End If

            Case DescriptorReader.DescriptorLookup.NodeKind.SubObjectNode
                Dim textintree As String
                textintree = nodo_corrente.Cells(0).Text
                Dim calcosize As System.Drawing.SizeF
                Dim objectwidth As Integer
                calcosize = CalneZa.StringModule.DimensionestringaGenerico(Me.CreateGraphics, textintree, nodo_corrente.Style.Font)
                objectwidth = 20 + nodo_corrente.Cells(0).Bounds.Left + Convert.ToInt32(calcosize.Width)
                If objectwidth > maxiclient_x Then
                    maxiclient_x = objectwidth
                End If

            Case DescriptorReader.DescriptorLookup.NodeKind.GroupNode
                ' Group nodes count only when checkgroup is False, and then by their whole bounds,
                ' not by text width.
                If checkgroup = False Then
                    If nodo_corrente.Bounds.Right > maxiclient_x Then
                        maxiclient_x = nodo_corrente.Bounds.Right
                    End If

                End If

        End Select

        If nodo_corrente.Expanded Then
            For Each n As DevComponents.AdvTree.Node In nodo_corrente.Nodes

                Call MeasureNodeWidth(checkgroup, n, maxiclient_x)


            Next

        End If

    End Sub

    ''' <summary>
    ''' Sets the primary key field to the factory name and saves the choice under "CDFX".
    ''' </summary>
    Private Sub HandleUnusedResizeEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CDFX_UseFactoryNameAsSearchKeyMenu.Click
        AppState.CalibrationGlobals.PrimaryKeyField = KeyFieldEnum.FactoryName
        SaveKeyField("CDFX", AppState.CalibrationGlobals.PrimaryKeyField)
    End Sub

    ''' <summary>
    ''' Runs the tree selection-changed code first, then CDFXManagement with mode 0, 1 or 2 for the
    ''' Index, DisplayId or Name secondary key field. With FactoryName chosen, no branch matches and
    ''' CDFXManagement is not called.
    ''' </summary>
    Private Sub OnEcsxKeyFieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XMLImport.Click
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()

        If AppState.CalibrationGlobals.SecondaryKeyField = KeyFieldEnum.Index_Field Then
            Call CDFXManagement(0, "|ECSX|")
        ElseIf AppState.CalibrationGlobals.SecondaryKeyField = KeyFieldEnum.DisplayId_Field Then
            Call CDFXManagement(1, "|ECSX|")

        ElseIf AppState.CalibrationGlobals.SecondaryKeyField = KeyFieldEnum.Name_Field Then
            Call CDFXManagement(2, "|ECSX|")

        End If

    End Sub


    ''' <summary>
    ''' Same as the ECSX import above, but keyed on the primary key field and tagged "|CDFX|"; a
    ''' FactoryName setting again calls nothing.
    ''' </summary>
    Private Sub OnCdfxKeyFieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CDFXToolStripMenuItem.Click
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()

        If AppState.CalibrationGlobals.PrimaryKeyField = KeyFieldEnum.Index_Field Then
            Call CDFXManagement(0, "|CDFX|")
        ElseIf AppState.CalibrationGlobals.PrimaryKeyField = KeyFieldEnum.DisplayId_Field Then
            Call CDFXManagement(1, "|CDFX|")

        ElseIf AppState.CalibrationGlobals.PrimaryKeyField = KeyFieldEnum.Name_Field Then
            Call CDFXManagement(2, "|CDFX|")

        End If

    End Sub

    Private Sub HandleUnusedGridCellEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

    End Sub

    ''' <summary>
    ''' Handlers receive the window index of the calibration that should get a reference loaded.
    ''' </summary>
    Public Delegate Sub LoadReferenceCalibrationEventEventHandler(ByVal finestra As Integer)

    ''' <summary>Save as: the window's calibration to a file chosen in the save dialog, its format by the extension.</summary>
    Private Sub Savetofileasmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Savetofileasmenu2.Click
        Dim saved As Boolean
        App.Calibration.CalibrationGridHelper.SaveCalibrationFile(AppForms.AppRoot.MainForms.MainWindow, myWindowIndex, False, saved)
    End Sub

    ''' <summary>The notes of the calibration, edited in MelvaFen.exe.</summary>
    Private Sub note_su_tabella_GO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles note_su_tabella_GO.Click
        CalibrationEditor2.CalibrationFormHelper.EditNotesInRtfEditor(myWindowIndex)
    End Sub

    ''' <summary>Print: the print, preview and report form, on this window's calibration.</summary>
    Private Sub Printmenu2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Printmenu2.Click
        AppState.CalibrationGlobals.SelectedIndex = myWindowIndex
        My.Forms.PrintSetupForm.ShowDialog(AppForms.AppRoot.MainForms.MainWindow)
    End Sub
End Class
End Namespace
