' Backs a user control that shows a calibration array as a grid next to a 2D chart and keeps the
' two in step. Chart clicks move the grid's current cell to the breakpoint whose header value lies
' within 0.01 of the clicked X position. Grid selection changes update the toolbar. A reload
' routine refills the table while output updates are paused. Most state lives in the
' FormStates(_currentIndex) entry (type row, cursor X, selection flag). On initialization,
' language texts are loaded, the image list is built and assigned, and only then are the toolbar
' and menu buttons created.
Imports TalvaLor
Imports CalneZa
Imports DevComponents.DotNetBar
Imports Nevron.Chart
Imports Nevron.GraphicsCore

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised only by ProcessMouseDownEventIn2dChart on a right click, with StripGrafico as sender
    ''' and the click position shifted from chart coordinates by the chart's Location.
    ''' </summary>
    Public Event CalibrationArray_MouseDown As CalibrationArray_MouseDown_SWFMEAEventHandler

    ''' <summary>
    ''' Set to True while HandleMouseClick moves the grid's current cell to follow the chart cursor,
    ''' and cleared again at the end of that method.
    ''' </summary>
    Private _isChartMouseDown As Boolean

    ''' <summary>
    ''' Decides whether the axes can be charted by comparing the first and last header breakpoints.
    ''' Type codes in the first list check only X; codes in the second list check X and then Y. Any
    ''' other code returns True. Example: X headers 1000 and 1000.005 differ by 0.005, which is
    ''' below 0.01, so the result is False.
    ''' </summary>
    Public Function verifica_grafico_possibile() As Boolean
        Dim min, max As Double
        Dim riga As DataRow
        riga = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        Select Case CInt(riga.Item("Type"))
            Case 2, 4, 62, 64, 72, 74
                'asse orizzontale, X
                min = ParseCellValue(GetHeaderText(0, 1))
                max = ParseCellValue(GetHeaderText(0, GetColumnCount()))
                If Math.Abs(max - min) < 0.01 Then Return False

            Case 3, 5, 63, 65, 73, 75
                'asse orizzontale, X
                min = ParseCellValue(GetHeaderText(0, 1))
                max = ParseCellValue(GetHeaderText(0, GetColumnCount()))
                If Math.Abs(max - min) < 0.01 Then Return False
                'asse verticale, Y
                min = ParseCellValue(GetHeaderText(1, 0))
                max = ParseCellValue(GetHeaderText(GetRowCount(), 0))
                If Math.Abs(max - min) < 0.01 Then Return False

            ' Types 66 to 71 perform no span check and reach Return True unchanged.
            Case 66
            Case 67
            Case 68
            Case 69
            Case 70, 71
        End Select
        riga = Nothing
        Return True
    End Function

#Region "GESTIONE SELEZIONI"

    ''' <summary>
    ''' Raises selchange_proibito while cells are recoloured, so any UpdateToolbarForSelection call
    ''' reached meanwhile returns at its first check. The flag is lowered once recolouring is done.
    ''' </summary>
    Private Sub ProcessSelectionChangeSilently()
        MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True
        UpdateCellColors(True, False)

        MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False
    End Sub

    ''' <summary>
    ''' Counts visible columns and rows from index 1, skipping the header at 0, and returns True
    ''' only when both counts exceed 1. Example: 3 visible columns with 1 visible row gives False.
    ''' </summary>
    Private Function HasMultipleRowsAndColumns() As Boolean
        Dim conta_col, conta_rig As Short
        Dim c As Integer
        Dim cont_colonne, cont_righe As Short
        conta_col = 0
        cont_colonne = GetColumnCount()
        For c = 1 To cont_colonne
            If IsColumnVisible(c) = True Then
                conta_col = conta_col + 1
            End If
        Next
        conta_rig = 0
        cont_righe = GetRowCount()
        For c = 1 To cont_righe
            If IsRowVisible(c) = True Then
                conta_rig = conta_rig + 1
            End If
        Next
        If (conta_col > 1) And (conta_rig > 1) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Skips all work while selchange_proibito is set. With more than one cell selected, the
    ''' selected breakpoints are collected and handed to RiordinaSelezione together with
    ''' forced_repaint. BUTTON03 is shown unless the form is read-only, and it is enabled from
    ''' forced_repaint as it stands afterwards.
    ''' </summary>
    Private Sub UpdateToolbarForSelection()
        Dim selectedcell As DataGridViewCell

        If MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True Then Exit Sub

        Dim forced_repaint As Boolean

        If Grid_New.SelectedCells.Count > 0 Then
            ' Takes the selected cell at the highest index of SelectedCells.
            selectedcell = Grid_New.SelectedCells.Item(Grid_New.SelectedCells.Count - 1)
            HandleCurrentCell(selectedcell)
        End If

        forced_repaint = False
        If GetOnlyOneSelected() = False Then
            Dim bps_index As New List(Of GridBPsIndexes)
            CollectSelectedBreakpoints(bps_index)

            AppContext.AppContext.GridFilterService.RiordinaSelezione(bps_index, forced_repaint)
        Else
            ' With a single selection forced_repaint stays False, so BUTTON03 ends up disabled.
            forced_repaint = False
        End If

        SetToolbarItemVisibility(Me.ToolStripVettore.Items.Item("BUTTON03"), Not MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag)
        SetToolbarItemEnable(Me.ToolStripVettore.Items.Item("BUTTON03"), forced_repaint)

    End Sub

    Private Sub HandleCurrentCell(cella As DataGridViewCell)

    End Sub

    ''' <summary>
    ''' Reloads the table. The current AggiornaOutputMChannel setting is saved and switched off, the
    ''' pending polling worker is awaited, the table is loaded, and the saved setting is restored.
    ''' The load result is stored in HasFocusOnGrid and also returned, so it is False while the
    ''' reload is in progress.
    ''' </summary>
    Public Function Ricaricami() As Boolean
        Dim Buffer_aggiorna_output_mchannel As Boolean

        HasFocusOnGrid = False

        Buffer_aggiorna_output_mchannel = AppContext.AppContext.AggiornaOutputMChannel
        AppContext.AppContext.AggiornaOutputMChannel = False
        ' Waiting here, before CALIBRATIONARRAY_CARICA_TABELLA, keeps the load from starting while
        ' a polling worker is still pending.
        ApplicationRuntime.PollingModule.WaitForPendingWorker()
        HasFocusOnGrid = CALIBRATIONARRAY_CARICA_TABELLA(My.Forms.frmMDI)
        AppContext.AppContext.AggiornaOutputMChannel = Buffer_aggiorna_output_mchannel
        Ricaricami = HasFocusOnGrid

    End Function

#End Region

#Region "GRAFICO NUOVO"

#Region "MOUSE DOWN"

    ''' <summary>
    ''' Moves the grid's current cell to match the chart cursor CURSOREX, searching from the last
    ''' header back to the first, so the highest matching index wins. Chart type 1 matches X headers
    ''' and goes to row 1. Type 2 matches X headers and keeps the user's row. Type 3 matches Y
    ''' headers in column 0 and keeps the user's column. Example: with headers 1000, 2000 and 2500
    ''' and a cursor at 2500, column 3 is found at once.
    ''' </summary>
    Private Sub HandleMouseClick(button As System.Windows.Forms.MouseButtons)
        If button = MouseButtons.Right Then Exit Sub

        Dim i As Integer
        Dim currentctrlwinclass As CtrlWinClass

        Dim user_Row As Integer
        Dim user_Col As Integer

        Try
            currentctrlwinclass = App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            ' If the control lookup throws, the method leaves before _isChartMouseDown is set.
            Exit Sub
        End Try

        _isChartMouseDown = True

        Call GetCurrentCell(user_Row, user_Col)

        Select Case currentctrlwinclass.TwoDChartType

            Case 1

                For i = GetColumnCount() To 1 Step -1

                    If Math.Abs(MelriZaCommonModule.FormStates(_currentIndex).CURSOREX - ParseCellValue(GetHeaderText(0, i))) < 0.01 Then
                        ' For type 1 the cell moves only when the match is a different column; a
                        ' match on the current column stops nothing and the scan goes on to lower
                        ' indexes.
                        If user_Col <> i Then
                            ' Scrolls only when the column is visible but out of view, so a column
                            ' already on screen keeps the current scroll position.
                            If IsColumnVisible2(i) And Not GetGridColumnIsDisplayed(i) Then
                                SetFirstDisplayedColumn(i)
                            End If
                            SetCurrentCell(1, i)
                            Exit For
                        End If
                    End If

                Next
            Case 2
                For i = GetColumnCount() To 1 Step -1

                    If Math.Abs(MelriZaCommonModule.FormStates(_currentIndex).CURSOREX - ParseCellValue(GetHeaderText(0, i))) < 0.01 Then
                        If IsRowVisible(user_Row) And Not GetGridRowIsDisplayed(user_Row) Then
                            SetGridTopRow(user_Row)
                        End If
                        If IsColumnVisible2(i) And Not GetGridColumnIsDisplayed(i) Then
                            SetFirstDisplayedColumn(i)
                        End If
                        SetCurrentCell(user_Row, i)
                        Exit For
                    End If
                Next

            Case 3
                For i = GetRowCount() To 1 Step -1

                    If Math.Abs(MelriZaCommonModule.FormStates(_currentIndex).CURSOREX - ParseCellValue(GetHeaderText(i, 0))) < 0.01 Then
                        If IsRowVisible(i) And Not GetGridRowIsDisplayed(i) Then
                            SetGridTopRow(i)
                        End If
                        If IsColumnVisible2(user_Col) And Not GetGridColumnIsDisplayed(user_Col) Then
                            SetFirstDisplayedColumn(user_Col)
                        End If

                        SetCurrentCell(i, user_Col)
                        Exit For
                    End If
                Next

        End Select

        ' Marks the last data source as "no" after the cell has moved, then clears the mouse-down
        ' flag.
        MelriZaCommonModule.FormStates(_currentIndex).LastDato_Graph = "no"
        _isChartMouseDown = False

    End Sub

    ''' <summary>
    ''' Public entry point that simply forwards to ProcessMouseDownEventIn2dChart.
    ''' </summary>
    Public Sub StripGrafico_mousedown_secco(ByVal e As MouseEventArgs)
        Me.ProcessMouseDownEventIn2dChart(e)
    End Sub

    ''' <summary>
    ''' When the primary X axis has at least one constant line, the first one is first blanked
    ''' (transparent, zero width) and then restyled with the scheme's marker colour: a 3-wide stroke
    ''' and a fill at alpha 125. A right click is then passed on through CalibrationArray_MouseDown.
    ''' </summary>
    Public Sub ProcessMouseDownEventIn2dChart(ByVal e As MouseEventArgs)

        Dim vertex2d As Integer

        vertex2d = 0
        If StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines.Count > vertex2d Then

            DirectCast(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d), NAxisMarker).StrokeStyle.Color = Color.Transparent
            DirectCast(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d), NAxisMarker).StrokeStyle.Width = New Nevron.GraphicsCore.NLength(0)
            StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(Color.Transparent)

            DirectCast(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d), NAxisMarker).StrokeStyle.Color = GetNETColorFromInt(ColorPalette.ColorSchemes.ChartColors.Marker_color)
            DirectCast(StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d), NAxisMarker).StrokeStyle.Width = New Nevron.GraphicsCore.NLength(3)
            StripGrafico.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(vertex2d).FillStyle = New Nevron.GraphicsCore.NColorFillStyle(New Nevron.GraphicsCore.NArgbColor(CByte(125), GetNETColorFromInt(ColorPalette.ColorSchemes.ChartColors.Marker_color)))

        End If

        If e.Button = MouseButtons.Right Then
            ' Shifts the position by the chart's Location. Example: a click at (10, 20) on a chart
            ' placed at (5, 40) is reported as (15, 60).
            Dim nwme As New MouseEventArgs(e.Button, e.Clicks, e.X + StripGrafico.Location.X, e.Y + StripGrafico.Location.Y, e.Delta)
            RaiseEvent CalibrationArray_MouseDown(StripGrafico, nwme)
        End If

    End Sub

    ''' <summary>
    ''' Acts only when a data point was hit. It finds the nearest vertex and that vertex's X value,
    ''' then takes the first series point whose X lies within 0.01 of it. Types 1 and 2 map that
    ''' point to column GetColumnCount2 + index in the current row; type 3 maps it to row
    ''' GetRowCount2 + index in the current column. The returned string is never changed from its
    ''' initial value.
    ''' </summary>
    Private Function ProcessChartHitTest(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult) As String
        Dim vxRow As Integer, vxCol As Integer, vxVert As Integer

        If _currentIndex < 0 Then Return ""

        Call GetCurrentCell(vxRow, vxCol)

        Dim currentctrlwinclass As CtrlWinClass
        Dim ecco As String = ""

        Try
            currentctrlwinclass = App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ""
        End Try

        Select Case hitTestResult.ChartElement

            Case ChartElement.DataPoint
                Dim vertice_x_valore As Double, cont_serieP As Integer

                GetNearest2dVertext(e, hitTestResult, vxVert)

                vertice_x_valore = CDbl(DirectCast(StripGrafico.Charts(0).Series(0), NLineSeries).XValues(vxVert))
                Dim ncorpo As Integer = GetRowCount2()
                Dim offset_table As Integer = GetColumnCount2()
                For cont_serieP = 0 To DirectCast(StripGrafico.Charts(0).Series(0), NLineSeries).GetDataPointCount - 1
                    ' Because the first match ends the loop, duplicate X values within 0.01
                    ' resolve to the earliest point, which may come before the vertex that was
                    ' clicked.
                    If Math.Abs(CDbl(DirectCast(StripGrafico.Charts(0).Series(0), NLineSeries).XValues(cont_serieP)) - vertice_x_valore) < 0.01 Then
                        Select Case currentctrlwinclass.TwoDChartType
                            Case 1
                                SetCurrentCell(vxRow, offset_table + cont_serieP)
                            Case 3
                                SetCurrentCell(ncorpo + cont_serieP, vxCol)
                            Case 2
                                SetCurrentCell(vxRow, offset_table + cont_serieP)
                        End Select
                        Exit For
                    End If
                Next
                StripGrafico.Refresh()

        End Select

        Return ecco

    End Function

    ''' <summary>
    ''' Starts from the hit test's point index. If that point is the last one, the index is returned
    ''' unchanged. Otherwise the hit point and the next point are both projected to client pixels,
    ''' and the one nearer the mouse is kept. Example: with the mouse at x 105 and the points at 100
    ''' and 112, the hit index stays.
    ''' </summary>
    Public Sub GetNearest2dVertext(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult, ByRef vxX As Integer)

        Dim chart As NChart = StripGrafico.Charts(0)
        Dim xyScatterSeries As NLineSeries = DirectCast(chart.Series(0), NLineSeries)
        Dim pt_center_number As Integer = xyScatterSeries.GetDataPointCount()
        Dim m_InitialValue As NVector3DF = New NVector3DF(), dataModel As NVector3DF = New NVector3DF(), dataClient As NVector3DF = New NVector3DF()

        vxX = hitTestResult.DataPointIndex()

        ' Two slots hold the X values of the hit point and of its successor, which are the only
        ' two candidates.
        Dim edge_ptf As NPointF() = New NPointF(1) {}
        edge_ptf(0).X = CSng(DirectCast(chart.Series(0), NLineSeries).XValues(hitTestResult.DataPointIndex()))
        If (hitTestResult.DataPointIndex() < (pt_center_number - 1)) Then
            edge_ptf(1).X = CSng(DirectCast(chart.Series(0), NLineSeries).XValues(hitTestResult.DataPointIndex() + 1))
        Else
            Exit Sub
        End If

        Dim min_dist As Double = Double.MaxValue
        Dim ii As Integer = 0

        For ii = 0 To 1

            m_InitialValue.X = edge_ptf(ii).X
            m_InitialValue.Y = 0
            m_InitialValue.Z = 0

            ' Converts each candidate's X scale value into chart model space before it is
            ' projected onto the client area.
            dataModel.X = chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, m_InitialValue.X)
            dataModel.Y = chart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, m_InitialValue.Y)
            ' Both candidates get the same model Y of 0, so they differ only in X when compared
            ' with the mouse.
            dataModel.Y = 0

            'transform model to client
            If (chart.TransformModelToClient(StripGrafico.View.Context, dataModel, dataClient)) Then

                ' Plain Euclidean distance in client pixels. If both projections fail, vxX keeps
                ' the hit index.
                Dim dt As Double = Math.Sqrt(((dataClient.X - e.X) ^ 2 + (dataClient.Y - e.Y) ^ 2))
                If (dt < min_dist) Then
                    ' The exact distance is stored, so a later candidate wins only when it is
                    ' strictly nearer. For example, after 4.6 a second point at 4.8 is not taken.
                    min_dist = dt
                    vxX = hitTestResult.DataPointIndex() + ii
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Scans the inclusive rectangle of cells returned by GetHeaderText and returns their smallest
    ''' and largest parsed values. If the range is empty (a start above its end), the sentinels come
    ''' back as they are, with minvalue 1e18 above maxvalue -1e18.
    ''' </summary>
    Private Sub GetValueRange(ByVal StartRowIndex As Integer, ByVal EndRowIndex As Integer, ByVal StartColIndex As Integer, ByVal EndColIndex As Integer, ByRef minvalue As Double, ByRef maxvalue As Double)
        minvalue = 1.0E+18
        maxvalue = -1.0E+18
        Dim y_cont_row As Integer, x_cont_col As Integer
        Dim currval As Double

        For y_cont_row = StartRowIndex To EndRowIndex

            For x_cont_col = StartColIndex To EndColIndex

                currval = ParseCellValue(GetHeaderText(y_cont_row, x_cont_col))
                If currval < minvalue Then minvalue = currval
                If currval > maxvalue Then maxvalue = currval
            Next
        Next
    End Sub

#End Region

#End Region

#Region "INIZIALIZZAZIONI (CALIBRATION_ARRAY_UTENTE_ENTER)"

    ''' <summary>
    ''' Init the form and control langauage
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LocalizeControls()
        ' Turns editing off and clears the default-layout flag before any texts are loaded.
        MelriZaCommonModule.AllowEdit = False
        If MelriZaCommonModule.IsDefaultLayout Then MelriZaCommonModule.IsDefaultLayout = False

        ' Loads the form-wide language texts first; the calls that follow override individual
        ' captions with phrases from the CalibrationArrayControl section.
        Carico_lingua_form(AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, Me, Me.Name, False)


        AbsCheckBox.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_ALGCHECKBOX", Nothing)
        PercCheckBox.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_PERCENTCHECKBOX", Nothing)
        AbsIncLayoutControlItem.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_ALGSMALL", Nothing)
        AbsShiftIncLayoutControlItem.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_ALGLARGE", Nothing)
        PercIncLayoutControlItem.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_PERCENTSMALL", Nothing)
        PercShiftIncLayoutControlItem.Text = AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITOPTIONS_PERCENTLARGE", Nothing)
        ' The image list must exist and be assigned to ToolStripVettore before
        ' InizializzaToolstrip adds the buttons.
        BuildToolbarImages()

        ToolStripVettore.ImageList = ImageList
        InizializzaToolstrip()

        Dim i As Int16
        ' Gives every toolbar item, separators included, the unselected background colour.
        For i = 0 To ToolStripVettore.Items.Count - 1
            ToolStripVettore.Items(i).BackColor = DSCM_Module.noItemSelColor
        Next
        ApplyGridFont()
        AppContext.AppContext.ClearMatrixUpdateRequest()
        ' Runs after ApplyGridFont, so the padding follows the zoomed grid font. Example: a font
        ' height of 15 gives 18.
        ChartPadding = Grid_New.Font.Height + 3
    End Sub

    ''' <summary>
    ''' Switches the grid to Courier New at a zoom-dependent size only when that font is installed;
    ''' otherwise the grid keeps its current font.
    ''' </summary>
    Private Sub ApplyGridFont()
        Dim m_fontfamily As String

        m_fontfamily = "Courier New"
        If Presente_font(m_fontfamily) = True Then
            Dim x As Font
            x = New System.Drawing.Font(m_fontfamily, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            Grid_New.Font = x
        End If
    End Sub

    ''' <summary>
    ''' Builds a new ImageList on each call. Positions come from the order of the Add calls, so
    ''' inserting an image shifts every index after it.
    ''' </summary>
    Private Sub BuildToolbarImages()
        ImageList = New System.Windows.Forms.ImageList

        'IMPORTARE qui TUTTE LE IMMAGINI USATE NELL'OGGETTO CALIBRATION ARRAY

        'indice 0
        ImageList.Images.Add(My.Resources.piu)
        'indice 1
        ImageList.Images.Add(My.Resources.meno)
        'indice 2
        ImageList.Images.Add(My.Resources.linearizzazione)
        'indice 3
        ImageList.Images.Add(My.Resources.breakpoint)
        'indice 4
        ImageList.Images.Add(My.Resources.breakpoint_aggiungi)
        'indice 5
        ImageList.Images.Add(My.Resources.breakpoint_aggiungi_n)
        'indice 6
        ImageList.Images.Add(My.Resources.BreakPoint_delete)
        'indice 7
        ImageList.Images.Add(My.Resources.record)
        'indice 8
        ImageList.Images.Add(My.Resources.undo)
        'indice 9
        ImageList.Images.Add(My.Resources.spreadsheet_16x16)
        'indice 10
        ImageList.Images.Add(My.Resources.graph)
        'indice 11
        ImageList.Images.Add(My.Resources.graph)
        'indice 12
        ImageList.Images.Add(My.Resources.graph)
        'indice 13
        ImageList.Images.Add(My.Resources.g3d_gr2)
        'indice 14
        ImageList.Images.Add(My.Resources.disable)
        'indice 15
        ImageList.Images.Add(My.Resources.disable)
        'indice 16
        ImageList.Images.Add(My.Resources.disable)
        'indice 17
        ImageList.Images.Add(My.Resources.disable)
        'indice 18
        ImageList.Images.Add(My.Resources.disable)
        'indice 19
        ImageList.Images.Add(My.Resources.disable)
        'indice 20
        ImageList.Images.Add(My.Resources.file_export_16x16)
        'indice 21
        ImageList.Images.Add(My.Resources.print_printer_32x32)
        'indice 22
        ImageList.Images.Add(My.Resources.reload)
        'indice 23
        ImageList.Images.Add(My.Resources.back_16x16)
        'indice 24
        ImageList.Images.Add(My.Resources.disable)
        'indice 25
        ImageList.Images.Add(My.Resources.disable)
        'indice 26
        ImageList.Images.Add(My.Resources.disable)
        'indice 27
        ImageList.Images.Add(My.Resources.disable)
        'indice 28
        ImageList.Images.Add(My.Resources.disable)
        'indice 29
        ImageList.Images.Add(My.Resources.disable)
        'indice 30
        ImageList.Images.Add(My.Resources.chronoreload)

    End Sub

    ''' <summary>
    ''' Rebuilds the toolbar from scratch, adding buttons by numeric id in display order, then fills
    ''' the menu strip and sets up the 3D alignment tooltips. The index variable is reset to 0
    ''' before the menu buttons are added.
    ''' </summary>
    Private Sub InizializzaToolstrip()
        ToolStripVettore.Items.Clear()

        Dim currecoId As Integer
        Dim index As Integer

        currecoId = 1
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 2
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 3
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 10
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 11
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 12
        AddToolbarButton("CalibrationArrayControl", currecoId, index, AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "BUTTON12_TOOLTIP", Nothing))
        currecoId = 13
        AddToolbarButton("CalibrationArrayControl", currecoId, index, AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "BUTTON13_TOOLTIP", Nothing))
        currecoId = 14
        AddToolbarButton("CalibrationArrayControl", currecoId, index, AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "BUTTON14_TOOLTIP", Nothing))

        'separatore
        currecoId = 20
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        'follow
        currecoId = 201
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        ' The follow button gets its own image, and it starts selected unless PreviousIndex is 0.
        ToolStripVettore.Items("BUTTON201").Image = My.Resources.follow16
        If MelriZaCommonModule.PreviousIndex = 0 Then
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON201"))
        Else
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON201"))
        End If

        currecoId = 21
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 22
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        'separatore modifiche
        Dim newstripseparator As New System.Windows.Forms.ToolStripSeparator
        ToolStripVettore.Items.Add(newstripseparator)
        ' Points index at the separator just added, so it can be named and hidden through
        ' SetToolbarItemVisibility.
        index = ToolStripVettore.Items.Count - 1
        ToolStripVettore.Items(index).Name = "SEPARATOREMODIFICHE"
        SetToolbarItemVisibility(ToolStripVettore.Items(index), False)
        currecoId = 8
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 9
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")

        currecoId = 23
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")
        currecoId = 24
        AddToolbarButton("CalibrationArrayControl", currecoId, index, "")

        index = 0
        currecoId = 15
        AddMenuButton("CalibrationArrayControl", currecoId, index)
        currecoId = 16
        AddMenuButton("CalibrationArrayControl", currecoId, index)
        currecoId = 17
        AddMenuButton("CalibrationArrayControl", currecoId, index)
        currecoId = 18
        AddMenuButton("CalibrationArrayControl", currecoId, index)
        currecoId = 19
        AddMenuButton("CalibrationArrayControl", currecoId, index)

        currecoId = 32
        AddMenuButton("CalibrationArrayControl", currecoId, index)
        ' BUTTON32 is shown as an image only, using the colour icon.
        Me.MenuStrip2d.Items.Item("BUTTON32").DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.MenuStrip2d.Items.Item("BUTTON32").Image = My.Resources.colori

        Dim SuperTooltip1 As New SuperTooltipInfo
        SuperTooltip1.Color = eTooltipColor.System
        SuperTooltip1.BodyText = AppContext.AppContext.LoadPhrase("ToolTip", "ALIGN_VERTICALLY_3D_CHART", Nothing)
        Me.SuperTooltip.SetSuperTooltip(Me.ButtonALV, SuperTooltip1)
        Dim SuperTooltip2 As New SuperTooltipInfo
        SuperTooltip2.Color = eTooltipColor.System
        SuperTooltip2.BodyText = AppContext.AppContext.LoadPhrase("ToolTip", "ALIGN_HORIZONTALLY_3D_CHART", Nothing)
        Me.SuperTooltip.SetSuperTooltip(Me.ButtonALH, SuperTooltip2)

    End Sub
#End Region

    ''' <summary>
    ''' Records the requested visibility in a ToolbarItemAuxInfo kept in the item's Tag and then
    ''' applies it. Reading ToolStripItem.Visible returns False whenever the item is not actually
    ''' shown, so the Tag keeps the requested state. Tag must be Nothing or a ToolbarItemAuxInfo;
    ''' any other object makes CType throw.
    ''' </summary>
    Public Sub SetToolbarItemVisibility(ToolstripItemVariable As ToolStripItem, Visible As Boolean)
        Dim auxInfo As ToolbarItemAuxInfo
        If ToolstripItemVariable.Tag Is Nothing Then
            auxInfo = New ToolbarItemAuxInfo
        Else
            auxInfo = CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo)
        End If
        auxInfo.Visible = Visible
        ToolstripItemVariable.Tag = auxInfo
        ToolstripItemVariable.Visible = Visible
    End Sub

End Class
End Namespace
