' Draws and annotates a Nevron 3D surface chart for each calibration editor window, where
' IndexWindows selects the window in AppContext.AppState and in SurfaceGrids. ArrangePanels
' rebuilds the chart's panels: axis labels, legend and chart, then two hidden cross-shaped
' watermarks kept at watermark indices 0 and 1. UpdateChartLabels writes the edit-point and
' working-point text, and UpdateWatermarks places markers by projecting grid points through the
' chart's current 3D view. PaintCallbackHandler reruns both after each paint, so the markers
' follow rotation and resizing. Colour fields are read from and written to a settings store as
' integers under matching keys.
Imports Nevron.Chart
Imports Nevron.GraphicsCore

Namespace Chart3D
Partial Module Chart3DModule

#Region "Variabili"

    Dim BlueColour As Color = Color.FromArgb(0, 0, 255)
    Dim RedColour As Color = Color.FromArgb(255, 0, 0)

    Dim SpareIndex As Integer


    ''' <summary>
    ''' One sample of a surface: its two axis parameters and the surface value. UpdateChartLabels
    ''' reads only Value, from the cell under the edit or working point.
    ''' </summary>
    Public Structure GridCell
        Dim ParamX As Double
        Dim ParamY As Double
        Dim Value As Double
    End Structure

    Public Structure ScalePair
        Dim ScaleX As Double
        Dim ScaleY As Double
    End Structure

    ''' <summary>
    ''' Surface data for one window. Cells is offset by the first visible breakpoints, so Cells(0,0)
    ''' matches GetFirstBp1Visible and GetFirstBp2Visible, and dimension 1 follows bp1 while
    ''' dimension 2 follows bp2. The Min/Max fields are axis bounds that UpdateChartLabels widens in
    ''' place whenever the current cell's axis value falls outside them.
    ''' </summary>
    Public Structure SurfaceGrid
        Dim Cells(,) As GridCell 'Matriced variabili bp1/bp2 -> variabili costanti
        Dim MinX As Double 'min Asse X
        Dim StepX As Double
        Dim MinY As Double
        Dim MaxX As Double
        Dim StepY As Double
        Dim MaxY As Double 'max Asse Y
    End Structure

    ''' <summary>
    ''' One entry per editor window, indexed like AppState.CalibEditors. Every method here that
    ''' checks for data treats an upper bound of 0 in the first dimension of Cells as "nothing to
    ''' show" and exits early.
    ''' </summary>
    Public SurfaceGrids() As SurfaceGrid

    ''' <summary>
    ''' Colours are held as integers because LoadColourSettings and SaveColourSettings move them as
    ''' numeric text. A new colour needs the same key added to both methods, or it would be saved
    ''' but never read back, or the reverse.
    ''' </summary>
    Public BackgroundColour3D As Integer 'colore sfondo
    Public SurfaceColour3D As Integer 'colore superfici
    Public GridColour3D As Integer 'colore griglia
    Public WallColour3D As Integer 'colore pareti
    Public Bp1EditColour3D As Integer
    Public Bp2EditColour3D As Integer
    Public ValueEditColour3D As Integer
    Public Bp1AnimColour3D As Integer
    Public Bp2AnimColour3D As Integer
    Public ValueAnimColour3D As Integer
#End Region


#Region "ArrangePanels Sub"
    ''' <summary>
    ''' Rebuilds the window's Chart3d panel deck from scratch, so any panel added earlier is
    ''' dropped. Panels are added in a fixed order: axis labels, legend, chart, then the blue and
    ''' red watermarks. That order matters because the two watermark indices set at the end assume
    ''' these are the first two watermarks in the deck.
    ''' </summary>
    Friend Sub ArrangePanels(ByVal IndexWindows As Integer, ByVal CHART3D As NChart, ByVal IntestazioneAssi3D As NLabel, ByVal IntestazioneAssi2D As NLabel, ByVal Legenda As NLegend)
        ' A negative window index means there is no editor to arrange, so the panels are left
        ' untouched.
        If IndexWindows < 0 Then Exit Sub

        ' The deck is cleared and rebuilt only when all four panels are supplied; if any is
        ' Nothing, the existing layout stays as it was.
        If Not CHART3D Is Nothing And Not Legenda Is Nothing And Not IntestazioneAssi3D Is Nothing And Not IntestazioneAssi2D Is Nothing Then
            'svuoto il panelsdeck
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Clear()

            If Not IntestazioneAssi3D Is Nothing Then
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(IntestazioneAssi3D)
                ' With DockMode None, the header labels keep their own placement instead of taking
                ' a docked strip from the chart area.
                IntestazioneAssi3D.DockMode = PanelDockMode.None
                IntestazioneAssi3D.Padding = New NMarginsL(5, 0, 5, 0)
            End If

            If Not IntestazioneAssi2D Is Nothing Then
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(IntestazioneAssi2D)
                IntestazioneAssi2D.DockMode = PanelDockMode.None
                IntestazioneAssi2D.Padding = New NMarginsL(5, 0, 5, 0)
            End If

            If Not Legenda Is Nothing Then
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(Legenda)
                ' The legend goes on the longer side of the control. An 800x600 chart docks it to
                ' the right, while 600x800 docks it on top; equal width and height also put it on
                ' top.
                If AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Width > AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Height Then
                    Legenda.DockMode = PanelDockMode.Right
                Else
                    Legenda.DockMode = PanelDockMode.Top
                End If
                Legenda.Padding = New NMarginsL(1, 1, 5, 5)
            End If

            If Not CHART3D Is Nothing Then
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(CHART3D)
                ' Margins are percentages of the parent panel and all start at zero. The legend
                ' branch below leaves them at zero, so the chart fills whatever area the docked
                ' legend leaves.
                Dim C_left As Single = 0.0F
                Dim C_top As Single = 0.0F
                Dim C_right As Single = 0.0F
                Dim C_down As Single = 0.0F
                If Legenda.DockMode = PanelDockMode.Right Then
                    If Not Legenda Is Nothing Then C_right = 0.0F Else C_right = 0.0F
                Else
                    If Not Legenda Is Nothing Then C_top = 0.0F Else C_top = 0.0F
                End If

                ' Only an Auto bounds mode is replaced, so a mode set explicitly by the caller is
                ' kept. A 2D cartesian chart becomes Stretch; any 3D or non-cartesian chart
                ' becomes Fit.
                If CHART3D.BoundsMode = BoundsMode.Auto Then
                    If CHART3D.Enable3D = False AndAlso TypeOf CHART3D Is NCartesianChart Then
                        CHART3D.BoundsMode = BoundsMode.Stretch
                    Else
                        CHART3D.BoundsMode = BoundsMode.Fit
                    End If
                End If

                CHART3D.DockMode = PanelDockMode.Fill
                CHART3D.Padding = New NMarginsL(New NLength(C_left, NRelativeUnit.ParentPercentage), New NLength(C_down, NRelativeUnit.ParentPercentage), New NLength(C_right, NRelativeUnit.ParentPercentage), New NLength(C_top, NRelativeUnit.ParentPercentage))
            End If

            ' Create a watermark that shall display its content in the center 
            ' of the chart viewport
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(CreateBlueWatermark())
            ' These indices are what UpdateWatermarks uses to fetch the edit marker (blue, 0) and
            ' the working-point marker (red, 1). UpdateWatermarks also removes every watermark
            ' after the first two, so these two must stay the first ones added.
            AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_Edit_watermark = 0
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(CreateRedWatermark(IndexWindows))
            AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_WorkingPoint_watermark = 1
            ' Bringing the working-point marker forward first and the edit marker second leaves
            ' the edit marker on top where the two overlap.
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Watermarks(AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_WorkingPoint_watermark).BringToFront()
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Watermarks(AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_Edit_watermark).BringToFront()
        End If
    End Sub
#End Region

#Region "RefreshChart Subs"
    ''' <summary>
    ''' Colour settings are reloaded first so the colour fields are current by the time RefreshChart
    ''' redraws the window.
    ''' </summary>
    Public Sub ReloadAndRefresh(ByVal IndexWindows As Integer, Optional ByVal Ricalcola_Range As Boolean = True)

        LoadColourSettings()
        RefreshChart(IndexWindows)

    End Sub

    ''' <summary>
    ''' Redraws only while the window's 3D view is visible; otherwise it does nothing.
    ''' </summary>
    Public Sub RefreshIfValid(ByVal IndexWindows As Integer)
        If Not Calibration.CalibrationLoader.Is3dViewVisible(IndexWindows) Then Exit Sub

        RefreshChart(IndexWindows)

    End Sub

    ''' <summary>
    ''' Used when the edited cell changes. Labels are updated first, which also refreshes the chart
    ''' by default, and then the markers are moved. Nothing happens if the 3D view is hidden or the
    ''' window's grid is empty.
    ''' </summary>
    Public Sub UpdateEditAndWatermarks(ByVal IndexWindows As Integer, ByVal index_ogg As Integer)
        If Not Calibration.CalibrationLoader.Is3dViewVisible(IndexWindows) Then Exit Sub
        'controllo ubound
        If UBound(SurfaceGrids(IndexWindows).Cells) = 0 Then Exit Sub

        UpdateChartLabels(IndexWindows)

        UpdateWatermarks(IndexWindows, index_ogg)
    End Sub

    ''' <summary>
    ''' This fills the edit-point and working-point labels with the axis values and the surface
    ''' value at each point. The chart is then refreshed unless refresh is False, as it is from
    ''' the paint callback.
    ''' </summary>
    Public Sub UpdateChartLabels(ByVal IndexWindows As Integer, Optional ByVal refresh As Boolean = True)
        If Not Calibration.CalibrationLoader.Is3dViewVisible(IndexWindows) Then Exit Sub

        'Pulizia delle labels delle coordinate
        If CType(AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels, Nevron.Chart.NPanelDeck).Count < 2 Then Exit Sub

        ' Filled by reference from the grid filter with the current cell's breakpoint indices.
        Dim x_pos, y_pos As Integer

        'controllo ubound            
        If UBound(SurfaceGrids(IndexWindows).Cells) = 0 Then
            ' With an empty grid both labels are blanked, so text about an earlier surface does
            ' not stay on screen.
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(0).Text = ""
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(1).Text = ""

            Exit Sub
        End If

        AppContext.AppState.CalibEditors(IndexWindows).Grid_Filter.GetCurrentCellBPsIndexes(x_pos, y_pos)

        ' The indices cross over here: the filter's y index is stored as the bp1 index and its x
        ' index as the bp2 index, and the code below relies on this mapping.
        AppContext.AppState.GridStates(IndexWindows).ChartVar_bp1_corrente = y_pos
        AppContext.AppState.GridStates(IndexWindows).ChartVar_bp2_corrente = x_pos

        With AppContext.AppState.CalibEditors(IndexWindows).Chart3d
            Dim test As String = ""
            Dim NomeAsseX As String = ""
            Dim NomeAsseY As String = ""
            Dim indice_ogg As Integer = AppContext.AppState.GridStates(IndexWindows).indice_oggetto
            ' With object index 0 the method leaves here, keeping the previous label text and
            ' skipping the refresh.
            If indice_ogg = 0 Then
                Exit Sub
            End If

            Dim AssisValX, AssisValY As Double
            Dim varCorrX, varCorrY, varCorrZ As Integer
            Dim current_cell_x_Value, current_cell_y_Value As Double

            With AppContext.AppState.CalibrationParams(IndexWindows, indice_ogg)
                ' Rows 3, 4 and 2 of the object's parameters give the names printed for the X
                ' axis, the Y axis and the surface value.
                NomeAsseX = Trim(.riga(3).VarName)
                NomeAsseY = Trim(.riga(4).VarName)
                test = Trim(.riga(2).VarName)
            End With

            varCorrX = Calibration.CalibrationLoader.ResolveValueSlot(IndexWindows, indice_ogg, 0, 1)
            varCorrY = Calibration.CalibrationLoader.ResolveValueSlot(IndexWindows, indice_ogg, 1, 0)
            varCorrZ = Calibration.CalibrationLoader.ResolveValueSlot(IndexWindows, indice_ogg, 1, 1)

            ' The X value is parsed from the grid text at (0, bp1 index) and the Y value from (bp2
            ' index, 0), each taken from the part after a separator.
            AssisValX = Calibration.CalibrationLoader.ParseValueAfterSeparator(AppContext.AppState.CalibEditors(IndexWindows).Grid_Filter.GetCelltext(0, AppContext.AppState.GridStates(IndexWindows).ChartVar_bp1_corrente))
            current_cell_x_Value = AssisValX

            ' The stored range is widened to include the current value and stays widened. For
            ' example, with MaxX 100 and a cell value of 120, MaxX becomes 120.
            If current_cell_x_Value > SurfaceGrids(IndexWindows).MaxX Then SurfaceGrids(IndexWindows).MaxX = current_cell_x_Value
            If current_cell_x_Value < SurfaceGrids(IndexWindows).MinX Then SurfaceGrids(IndexWindows).MinX = current_cell_x_Value

            AssisValY = Calibration.CalibrationLoader.ParseValueAfterSeparator(AppContext.AppState.CalibEditors(IndexWindows).Grid_Filter.GetCelltext(AppContext.AppState.GridStates(IndexWindows).ChartVar_bp2_corrente, 0))
            current_cell_y_Value = AssisValY

            If current_cell_y_Value > SurfaceGrids(IndexWindows).MaxY Then SurfaceGrids(IndexWindows).MaxY = current_cell_y_Value
            If current_cell_y_Value < SurfaceGrids(IndexWindows).MinY Then SurfaceGrids(IndexWindows).MinY = current_cell_y_Value

            Dim indice_x_top_left, indice_y_top_left As Integer
            Dim under_mouse_Z As Double

            ' The first visible breakpoints are the offsets of Cells(0,0), so subtracting them
            ' turns grid indices into Cells indices.
            indice_x_top_left = Calibration.CalibrationLoader.GetFirstBp1Visible(IndexWindows, indice_ogg)
            indice_y_top_left = Calibration.CalibrationLoader.GetFirstBp2Visible(IndexWindows, indice_ogg)

            ' If the current point lies outside Cells, the check below is skipped and the label
            ' shows 0 for the value.
            under_mouse_Z = 0

            ' Both offsets must fall inside Cells. For example, bp1 index 7 with first visible 5
            ' gives row 2, which is read only if UBound(Cells, 1) is at least 2.
            If AppContext.AppState.GridStates(IndexWindows).ChartVar_bp1_corrente - indice_x_top_left >= 0 And AppContext.AppState.GridStates(IndexWindows).ChartVar_bp1_corrente - indice_x_top_left <= UBound(SurfaceGrids(IndexWindows).Cells, 1) And AppContext.AppState.GridStates(IndexWindows).ChartVar_bp2_corrente - indice_y_top_left >= 0 And AppContext.AppState.GridStates(IndexWindows).ChartVar_bp2_corrente - indice_y_top_left <= UBound(SurfaceGrids(IndexWindows).Cells, 2) Then

                Dim dato_punto_corrente As GridCell = SurfaceGrids(IndexWindows).Cells(AppContext.AppState.GridStates(IndexWindows).ChartVar_bp1_corrente - indice_x_top_left, AppContext.AppState.GridStates(IndexWindows).ChartVar_bp2_corrente - indice_y_top_left)
                under_mouse_Z = dato_punto_corrente.Value

            End If

            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(0).Visible = True
            ' The label reads: localized prefix, then "X = v ; Y = v ; name = v". Each number goes
            ' through the same formatter with 3 and "." as arguments.
            AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(0).Text = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "EDITPOINT", Nothing) & " " & NomeAsseX & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(current_cell_x_Value, 3, ".") & " ; " & _
                    NomeAsseY & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(current_cell_y_Value, 3, ".") & " ; " & test & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(under_mouse_Z, 3, ".")

            'QUI XK ANIMATED POINT!
            If AppContext.AppState.GridStates(IndexWindows).ChartVar_ValidAnimationPoint Then

                ' The same bounds test is applied to the working point's breakpoints. When it
                ' fails, under_mouse_Z keeps the value found for the edit point above.
                If AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_x_BP - indice_x_top_left >= 0 And AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_y_BP - indice_y_top_left >= 0 And AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_x_BP - indice_x_top_left <= UBound(SurfaceGrids(IndexWindows).Cells, 1) And AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_y_BP - indice_y_top_left <= UBound(SurfaceGrids(IndexWindows).Cells, 2) Then

                    Dim dato_punto_corrente As GridCell = SurfaceGrids(IndexWindows).Cells(AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_x_BP - indice_x_top_left, AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_y_BP - indice_y_top_left)
                    under_mouse_Z = dato_punto_corrente.Value

                End If

                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(1).Visible = True
                ' The working-point label prints the stored animated axis values rather than
                ' values read from the grid text.
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(1).Text = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "WORKINGPOINT", Nothing) & " " & NomeAsseX & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_x_Val, 3, ".") & " ; " & _
                    NomeAsseY & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_y_Val, 3, ".") & " ; " & test & " = " & CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(under_mouse_Z, 3, ".")
            Else
                ' Without a valid animation point, only the text is cleared; the label keeps its
                ' current visibility.
                AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Labels(1).Text = ""

            End If


            ' The paint callback passes False here, so it does not ask for another repaint from
            ' inside a paint.
            If refresh Then AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Positions markers over the surface. It draws one small circle per selected grid cell, then
    ''' moves the persistent edit and working-point crosses. Screen positions come from projecting
    ''' each point's X, value and Z through the chart's current model-to-view transform.
    ''' </summary>
    Public Sub UpdateWatermarks(ByVal IndexWindows As Integer, ByVal index_ogg As Integer)
        'gestione colore del punti del delta all'interno della matrice corrente evidenziata
        If Not Calibration.CalibrationLoader.Is3dViewVisible(IndexWindows) Then Exit Sub

        'controllo ubound
        If UBound(SurfaceGrids(IndexWindows).Cells) = 0 Then Exit Sub

        'punto primo della variabile bp1 e bp2
        Dim intero_bp1_Var_corrente As Integer = Calibration.CalibrationLoader.GetFirstBp1Visible(IndexWindows, index_ogg)
        ' These offsets convert grid breakpoint indices into series indices.
        Dim intero_bp2_Var_corrente As Integer = Calibration.CalibrationLoader.GetFirstBp2Visible(IndexWindows, index_ogg)

        'definisco e carico la watermarks per l'indicazione del punto che si sta editando 
        Dim bmpo As Bitmap
        Dim g As Graphics
        Dim pointColour As Color = Color.White
        Dim penna As Pen
        Dim brushI As Brush

        'Get the chart.
        With AppContext.AppState.CalibEditors(IndexWindows).Chart3d
            ' Removes the per-selection circles added on the previous call and keeps the two
            ' crosses at indices 0 and 1. Without this, circles would pile up on every paint.
            While (CType(.Watermarks, Nevron.Chart.NPanelDeck).Count > 2)
                CType(.Watermarks, Nevron.Chart.NPanelDeck).RemoveAt(CType(.Watermarks, Nevron.Chart.NPanelDeck).Count - 1)
            End While
            ' This assumes the first chart holds the surface as its first series.
            Dim chart As NChart = .Charts(0)

            Dim location2d As NPointF = New NPointF()
            Dim location3d As NPointF = New NPointF()
            Dim locationModel3d As NVector3DF = New NVector3DF()
            Dim dataPointModelValue As NVector3DF = New NVector3DF()
            Dim coord_X, coord_y, coord_z As Double

            Dim wGridSerie As NGridSurfaceSeries = chart.Series(0)

            ' Continues only if the series still matches the visible breakpoint range. For
            ' example, Bp1Count 10 with first visible 3 needs GridSizeX = 8; a mismatch means the
            ' series is out of date, so no marker is placed against it.
            If Not wGridSerie.Data.GridSizeX = AppContext.AppState.CalibrationParams(IndexWindows, index_ogg).Bp1Count - intero_bp1_Var_corrente + 1 Or Not wGridSerie.Data.GridSizeZ = AppContext.AppState.CalibrationParams(IndexWindows, index_ogg).Bp2Count - intero_bp2_Var_corrente + 1 Then Exit Sub

            ' The transform reflects the current view and projection, so the positions it gives
            ' are valid only until the view changes. This is why the paint callback recomputes
            ' them.
            Dim View3DToViewTransformation As NModel3DToViewTransformation = New NModel3DToViewTransformation(.View.Context, chart.Projection)

            ' The selection marker is a 7x7 white circle with a blue outline, drawn inside a 6x6
            ' rectangle so the outline stays within the bitmap.
            Dim MyBitmap_width As Integer = 7
            bmpo = New Bitmap(MyBitmap_width, MyBitmap_width, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(bmpo)
            penna = New Pen(Color.Blue)
            brushI = New SolidBrush(pointColour)
            g.FillEllipse(brushI, New Rectangle(0, 0, MyBitmap_width - 1, MyBitmap_width - 1)) ' Drawing the rectangle
            g.DrawEllipse(penna, New Rectangle(0, 0, MyBitmap_width - 1, MyBitmap_width - 1))

            Dim watermark As Nevron.Chart.NWatermark

            ' The grid filter fills this list with every selected cell. Each selected cell that
            ' falls inside the series gets its own circle.
            Dim Selected_Cells As List(Of CalneZa.EvneZa.GridBPsIndexes) = New List(Of CalneZa.EvneZa.GridBPsIndexes)
            AppContext.AppState.CalibEditors(IndexWindows).Grid_Filter.GetSelectedCells(Selected_Cells)

            For Each Current_Selected_Cell As CalneZa.EvneZa.GridBPsIndexes In Selected_Cells

                ' Base-1 breakpoint indices minus the first visible ones give series indices. For
                ' example, Bp1Index_Base1 4 with first visible 3 gives column 1.
                Dim monoselect_x_index As Integer = Current_Selected_Cell.Bp1Index_Base1 - intero_bp1_Var_corrente
                Dim monoselect_y_index As Integer = Current_Selected_Cell.Bp2Index_Base1 - intero_bp2_Var_corrente

                ' Cells outside the series' grid get no circle.
                If monoselect_x_index >= 0 And monoselect_x_index < wGridSerie.Data.GridSizeX And monoselect_y_index >= 0 And monoselect_y_index < wGridSerie.Data.GridSizeZ Then
                    watermark = New Nevron.Chart.NWatermark()
                    watermark.FillStyle = New Nevron.GraphicsCore.NImageFillStyle(bmpo)
                    watermark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
                    watermark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

                    'X
                    coord_X = CType(wGridSerie.XValues.GetDoubleValue(monoselect_x_index), Double)
                    ' The point maps X to the column's X value, the height to the surface value,
                    ' and depth to the row's Z value.
                    coord_y = CType(wGridSerie.Data.GetDoubleValue(monoselect_x_index, monoselect_y_index), Double)
                    coord_z = CType(wGridSerie.ZValues.GetDoubleValue(monoselect_y_index), Double)

                    dataPointModelValue.X = CType(coord_X, Single)
                    dataPointModelValue.Y = CType(coord_y, Single)
                    dataPointModelValue.Z = CType(coord_z, Single)

                    ' Each data value is converted to model space by its own axis: PrimaryX,
                    ' PrimaryY for the height, and Depth for Z.
                    locationModel3d.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, dataPointModelValue.X), Single)
                    locationModel3d.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, dataPointModelValue.Y), Single)
                    locationModel3d.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, dataPointModelValue.Z), Single)

                    ' The model point is projected to view pixels, then shifted into the
                    ' watermark's parent coordinates before being used as its pixel location.
                    View3DToViewTransformation.Transform(locationModel3d, location2d)
                    watermark.TransformViewPointToParent(location2d)
                    watermark.Location = New NPointL(New NLength(location2d.X, NGraphicsUnit.Pixel), New NLength(location2d.Y, NGraphicsUnit.Pixel))
                    watermark.Visible = True
                    ' The circle is added to the chart's panels, so it shows up among the
                    ' watermarks after the first two and is removed by the trim at the next call.
                    AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Panels.Add(watermark)
                End If
            Next

            ' The two persistent crosses created by ArrangePanels are fetched by their stored
            ' indices.
            Dim monoselect_watermark As Nevron.Chart.NWatermark = AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Watermarks(AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_Edit_watermark)
            Dim w_watermark As Nevron.Chart.NWatermark = AppContext.AppState.CalibEditors(IndexWindows).Chart3d.Watermarks(AppContext.AppState.CalibEditors(IndexWindows).Index_Of_3d_WorkingPoint_watermark)


            ' These edit-point indices are used as series indices directly; no breakpoint offset
            ' is subtracted.
            Dim monoselect_x_index2 As Integer = AppContext.AppState.CalibEditors(IndexWindows).extern_current_x_index
            Dim monoselect_y_index2 As Integer = AppContext.AppState.CalibEditors(IndexWindows).extern_current_z_index

            'controllo indici limiti della matrice
            If monoselect_x_index2 > -1 And monoselect_y_index2 > -1 And wGridSerie.Data.GridSizeX > monoselect_x_index2 And wGridSerie.Data.GridSizeZ > monoselect_y_index2 Then
                ' Reached only when both edit indices fall inside the series. Otherwise the blue
                ' cross keeps its last position and visibility.
                coord_X = CType(wGridSerie.XValues.GetDoubleValue(monoselect_x_index2), Double)
                coord_y = CType(wGridSerie.Data.GetDoubleValue(monoselect_x_index2, monoselect_y_index2), Double)
                coord_z = CType(wGridSerie.ZValues.GetDoubleValue(monoselect_y_index2), Double)

                dataPointModelValue.X = CType(coord_X, Single)
                dataPointModelValue.Y = CType(coord_y, Single)
                dataPointModelValue.Z = CType(coord_z, Single)

                locationModel3d.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, dataPointModelValue.X), Single)
                locationModel3d.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, dataPointModelValue.Y), Single)
                locationModel3d.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, dataPointModelValue.Z), Single)

                View3DToViewTransformation.Transform(locationModel3d, location2d)
                monoselect_watermark.TransformViewPointToParent(location2d)
                monoselect_watermark.Location = New NPointL(New NLength(location2d.X, NGraphicsUnit.Pixel), New NLength(location2d.Y, NGraphicsUnit.Pixel))
                monoselect_watermark.Visible = True
            End If

            'gestione della working point watermark
            If AppContext.AppState.GridStates(IndexWindows).ChartVar_ValidAnimationPoint Then
                ' The working point is converted to series indices and then clamped to the grid
                ' edge instead of being hidden. With GridSizeX 8, an index of 10 becomes 7 and -2
                ' becomes 0.
                monoselect_x_index2 = AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_x_BP - intero_bp1_Var_corrente
                monoselect_y_index2 = AppContext.AppState.GridStates(IndexWindows).ChartVar_animated_y_BP - intero_bp2_Var_corrente

                If monoselect_x_index2 >= wGridSerie.Data.GridSizeX Then
                    monoselect_x_index2 = wGridSerie.Data.GridSizeX - 1
                ElseIf monoselect_x_index2 < 0 Then
                    monoselect_x_index2 = 0
                End If
                If monoselect_y_index2 >= wGridSerie.Data.GridSizeZ Then
                    monoselect_y_index2 = wGridSerie.Data.GridSizeZ - 1
                ElseIf monoselect_y_index2 < 0 Then
                    monoselect_y_index2 = 0
                End If

                If wGridSerie.Data.GridSizeX > monoselect_x_index2 And wGridSerie.Data.GridSizeZ > monoselect_y_index2 Then
                    coord_X = CType(wGridSerie.XValues.GetDoubleValue(monoselect_x_index2), Double)
                    coord_y = CType(wGridSerie.Data.GetDoubleValue(monoselect_x_index2, monoselect_y_index2), Double)
                    coord_z = CType(wGridSerie.ZValues.GetDoubleValue(monoselect_y_index2), Double)

                    dataPointModelValue.X = CType(coord_X, Single)
                    dataPointModelValue.Y = CType(coord_y, Single)
                    dataPointModelValue.Z = CType(coord_z, Single)

                    locationModel3d.X = CType(chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, dataPointModelValue.X), Single)
                    locationModel3d.Y = CType(chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, dataPointModelValue.Y), Single)
                    locationModel3d.Z = CType(chart.Axis(StandardAxis.Depth).TransformScaleToModel(False, dataPointModelValue.Z), Single)
                    View3DToViewTransformation.Transform(locationModel3d, location2d)
                    w_watermark.TransformViewPointToParent(location2d)

                    ' The red cross is moved with the same projection steps as the blue one.
                    w_watermark.Location = New NPointL(New NLength(location2d.X, NGraphicsUnit.Pixel), New NLength(location2d.Y, NGraphicsUnit.Pixel))
                    w_watermark.Visible = True
                End If
            End If

            ' The pen, brush and graphics object are released once the circle bitmap has been
            ' drawn.
            penna.Dispose()
            brushI.Dispose()
            g.Dispose()
        End With
    End Sub
#End Region

#Region "Colour settings - Watermarks"
    ''' <summary>
    ''' Each colour is read from the colour section, group "3DColours", under its own key. Val takes
    ''' the leading number of the text, so stored text that does not begin with a number becomes 0,
    ''' and CInt then rounds the result.
    ''' </summary>
    Public Sub LoadColourSettings()
        'carico opzioni colori 3D
        BackgroundColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Background", False)))
        SurfaceColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Surface", False)))
        GridColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Grid", False)))
        WallColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Walls", False)))
        Bp1EditColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP1-Edit", False)))
        Bp2EditColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP2-Edit", False)))
        ValueEditColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Value-Edit", False)))
        Bp1AnimColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP1-Anim", False)))
        Bp2AnimColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP2-Anim", False)))
        ValueAnimColour3D = CInt(Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Value-Anim", False)))

    End Sub

    ''' <summary>
    ''' Writes each colour as decimal text under the same section, group and keys that
    ''' LoadColourSettings reads, so a save followed by a load returns the same integers.
    ''' </summary>
    Public Sub SaveColourSettings()
        'salvo opzioni colori 3D
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Background", CStr(BackgroundColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Surface", CStr(SurfaceColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Grid", CStr(GridColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Walls", CStr(WallColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP1-Edit", CStr(Bp1EditColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP2-Edit", CStr(Bp2EditColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Value-Edit", CStr(ValueEditColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP1-Anim", CStr(Bp1AnimColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "BP2-Anim", CStr(Bp2AnimColour3D), False, False)
        AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "3DColours", "Value-Anim", CStr(ValueAnimColour3D), False, False)

    End Sub

    ''' <summary>
    ''' Builds the edit-point marker: a thin blue cross that starts hidden until UpdateWatermarks
    ''' gives it a location.
    ''' </summary>
    Public Function CreateBlueWatermark() As Nevron.Chart.NWatermark
        Dim watermark As Nevron.Chart.NWatermark = New Nevron.Chart.NWatermark()
        watermark.Visible = False
        Dim TargetBmp As Bitmap = CreateCrossBitmap(Color.Blue, 1)

        watermark.FillStyle = New Nevron.GraphicsCore.NImageFillStyle(TargetBmp)
        watermark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        watermark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

        Return watermark
    End Function

    ''' <summary>
    ''' Builds the working-point marker: a thicker red cross, also hidden until UpdateWatermarks
    ''' places it.
    ''' </summary>
    Public Function CreateRedWatermark(ByVal IndexWindows As Integer) As Nevron.Chart.NWatermark
        Dim watermark As Nevron.Chart.NWatermark = New Nevron.Chart.NWatermark()
        watermark.Visible = False

        Dim TargetBmp As Bitmap = CreateCrossBitmap(Color.Red, 3)

        watermark.FillStyle = New Nevron.GraphicsCore.NImageFillStyle(TargetBmp)
        watermark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        watermark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

        Return watermark
    End Function

    ''' <summary>
    ''' Draws a cross on a 30x30 ARGB bitmap: first a white cross one unit thicker, then the
    ''' coloured cross on top, giving a white rim about one pixel wide. For spess 1, the coloured
    ''' arm spans 13.5 to 15.5 and the white arm 12.5 to 16.5. Pixels not painted stay transparent,
    ''' so only the cross shows over the chart.
    ''' </summary>
    Private Function CreateCrossBitmap(ByVal fillColour As Color, ByVal spess As Integer) As Bitmap
        Dim BitmapSize As Integer = 30

        Dim Targetmap As Bitmap = New Bitmap(BitmapSize, BitmapSize, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(Targetmap)

        Dim brushI As Brush = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
        g.FillPolygon(brushI, GetCrossPoints(New RectangleF(0, 0, BitmapSize - 1, BitmapSize - 1), spess + 1))
        brushI.Dispose()

        brushI = New SolidBrush(fillColour)
        g.FillPolygon(brushI, GetCrossPoints(New RectangleF(0, 0, BitmapSize - 1, BitmapSize - 1), spess))
        brushI.Dispose()
        g.Dispose()

        Return Targetmap
    End Function

    ''' <summary>
    ''' Both arms span the whole rectangle and are 2*spess wide around its centre. For example, rect
    ''' 0..29 with spess 3 gives a centre of 14.5, X0 = 11.5 and X1 = 17.5, so a 6-unit-wide arm.
    ''' </summary>
    Private Function GetCrossPoints(ByVal rect As RectangleF, ByVal spess As Integer) As PointF()
        ' Return the vertices of a cross inside this rectangle.
        ' Get the points.
        Dim X0 As Single = rect.X + rect.Width / 2 - spess
        Dim X1 As Single = rect.X + rect.Width / 2 + spess
        Dim Y0 As Single = rect.Y + rect.Height / 2 - spess
        Dim Y1 As Single = rect.Y + rect.Height / 2 + spess
        ' Make the result array.
        Dim pts(11) As PointF
        ' The 12 vertices go clockwise in screen coordinates. They start at the top-left of the
        ' vertical arm, go round the right, bottom and left arms, and end at the inner top-left
        ' corner, so FillPolygon fills one plus shape.
        pts(0) = New PointF(X0, rect.Y)
        pts(1) = New PointF(X1, rect.Y)
        pts(2) = New PointF(X1, Y0)
        pts(3) = New PointF(rect.Right, Y0)
        pts(4) = New PointF(rect.Right, Y1)
        pts(5) = New PointF(X1, Y1)
        pts(6) = New PointF(X1, rect.Bottom)
        pts(7) = New PointF(X0, rect.Bottom)
        pts(8) = New PointF(X0, Y1)
        pts(9) = New PointF(rect.X, Y1)
        pts(10) = New PointF(rect.X, Y0)
        pts(11) = New PointF(X0, Y0)


        Return pts
    End Function

#End Region

    ''' <summary>
    ''' After each paint of the panel it is attached to, this handler rebuilds the labels and
    ''' markers for its form's window. It then recalculates the layout so that newly added watermark
    ''' panels are positioned.
    ''' </summary>
    Private Class PaintCallbackHandler
        Inherits Nevron.Chart.NPaintCallback
        ''' <summary>
        ''' The owning form supplies both the window index and the Chart3d whose layout is
        ''' recalculated.
        ''' </summary>
        Private ownerForm As DalmeTra.CalibC

        Public Sub New(ByVal form As DalmeTra.CalibC)
            ownerForm = form
        End Sub

        Public Overrides Sub OnAfterPaint(ByVal panel As Nevron.Chart.NPanel, ByVal args As Nevron.Chart.NPanelPaintEventArgs)
            Dim IndexWindows As Integer = ownerForm.myWindowIndex
            ' The object index is read fresh on every paint, so the markers always follow the
            ' currently selected object.
            Dim index_ogg As Integer = AppContext.AppState.GridStates(IndexWindows).indice_oggetto

            UpdateChartLabels(IndexWindows, False)

            UpdateWatermarks(IndexWindows, index_ogg)

            ownerForm.Chart3d.RecalcLayout()

        End Sub
    End Class
End Module
End Namespace
