Option Explicit On
Option Infer Off

Imports TalvaLor.EvneZa
Imports DorroLio
Imports DorroLio.DataAcquisitionModule
Imports TalvaLor.DiagnosisModule
Imports GallaNor.ESEG_Module
Imports GallaNor.ESEG_Module.StrutturaDatiFileDiagnosi
Imports GallaNor.ESEG_Module.MeasureUnitConversionModule
Imports CalneZa.EvneZa
Imports GallaNor.ObjectFactoryModule.DbGetDataCommonModule
Imports GallaNor.ReportDocumentModule
Imports GallaNor.StringFormatModule.ValueAndFormattedStringConversionModule
Imports GallaNor.ECTCalibrationArrayModule
Imports TalvaLor.CalibrationArrayModule
Imports GallaNor.LineaFormulaConversionModule
Imports CalneZa.MathModule.InterpolatoreConCoefficientiStandardIEEE
Imports TalvaLor.ManagerModule
Imports CalneZa
Imports DevComponents.Instrumentation
Imports Nevron.Chart
Imports Nevron.GraphicsCore
Imports Nevron.Chart.WinForm
Imports ECT3StateControl
Imports ECTSCLibrary
Imports MelriZaCommon
Imports ColorPalette.ColorSchemes

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When soloRefreshCOloriECursore is True, only the points, colors and markers of the chart
    ''' already present are updated. For the listed types, the flag is forced back to False whenever
    ''' the chart's series count does not match what the current type and mode would create. In that
    ''' case the chart is rebuilt rather than indexed out of step.
    ''' </summary>
    Public Sub configura_strip(Optional ByVal soloRefreshCOloriECursore As Boolean = False)

        ' Every later step dereferences StripGrafico, so without it there is nothing to configure.
        If StripGrafico Is Nothing Then Exit Sub
        Dim t1 As Integer
        Dim j As Integer
        Dim y As Double
        Dim z As Double
        Dim intval As Byte
        Dim longval As ULong
        Dim valMin As Double
        Dim valMax As Double
        Dim cursorX As Integer
        Dim cursorY As Integer
        Dim newApplication As Nevron.Chart.NCartesianChart
        Dim line As Nevron.Chart.NLineSeries
        Dim myLinearScale As GallaNor.ScaleConverter

        'set cursore strip
        GetCurrentCell(cursorX, cursorY)

        ' GetCurrentCell filled cursorX with the grid row and cursorY with the grid column, as the
        ' slicing below uses them. The values row supplies type, sign, size, edit limits and
        ' variable name. The Bp1 and Bp2 rows with their prefixes supply the axis name and the
        ' slice title.
        Dim dataFieldRow As DataRow
        dataFieldRow = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        Dim dataFieldBp1Row As DataRow
        dataFieldBp1Row = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
        Dim dataFieldBp2Row As DataRow
        dataFieldBp2Row = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
        Dim prefissoStatoBp1 As String
        prefissoStatoBp1 = FormStates(_currentIndex).CalibrationArrayElementBp1Prefix
        Dim prefissoStatoBp2 As String
        prefissoStatoBp2 = FormStates(_currentIndex).CalibrationArrayElementBp2Prefix

        ' Bintoing_X on this scaling object converts raw default values to engineering units
        ' below, and MinMaxIngCalcolato derives the representable range from it.
        myLinearScale = FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone()

        Dim cr As TalvaLor.CtrlWinClass
        Try
            ' cr is needed for TwoDChartType. Any exception while looking it up is logged and
            ' abandons the whole configuration.
            cr = App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        Try
            ' The strip is expected to hold its Cartesian chart at index 0; if it is absent, the
            ' method logs and returns.
            newApplication = StripGrafico.Charts.Item(0)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' Decides whether an in-place refresh is possible. 1D types own three series: current
        ' line, default line and area. 2D types own the same three, or, with BUTTON15 selected,
        ' one series per row or column plus the default line and the area.
        Select Case CType(dataFieldRow("Type"), Integer)
            Case 2, 4, 62, 64, 72, 74
                If CType(newApplication, Nevron.Chart.NChart).Series.Count <> 3 Then
                    soloRefreshCOloriECursore = False
                End If
            Case 3, 5, 63, 65, 73, 75
                If cr.TwoDChartType = 2 Then
                    If DSCM_Module.isSel(MenuStrip2d.Items("BUTTON15")) Then
                        ' Row-slice mode with every row shown needs the active row, the default
                        ' line, (rows − 1) inactive rows and the area. For example, 5 rows give 2
                        ' + 4 + 1 = 7 series, and any other count forces a rebuild.
                        If CType(newApplication, Nevron.Chart.NChart).Series.Count <> 2 + (GetRowCount() - 1) + 1 Then
                            soloRefreshCOloriECursore = False
                        End If
                    Else
                        If CType(newApplication, Nevron.Chart.NChart).Series.Count <> 3 Then
                            soloRefreshCOloriECursore = False
                        End If
                    End If
                Else
                    If DSCM_Module.isSel(MenuStrip2d.Items("BUTTON15")) Then
                        ' Same rule for column slices, counted on columns: 8 columns with BUTTON15
                        ' selected expect 2 + 7 + 1 = 10 series.
                        If CType(newApplication, Nevron.Chart.NChart).Series.Count <> 2 + (GetColumnCount() - 1) + 1 Then
                            soloRefreshCOloriECursore = False
                        End If
                    Else
                        If CType(newApplication, Nevron.Chart.NChart).Series.Count <> 3 Then
                            soloRefreshCOloriECursore = False
                        End If
                    End If
                End If
        End Select

        ' valMin and valMax span every cell of the grid, not only the plotted slice. Because of
        ' that, the Y view and the area height do not depend on which row or column the cursor is
        ' on.
        GetValueRange(1, GetRowCount(), 1, GetColumnCount(), valMin, valMax)

        FormStates(_currentIndex).ValGraficoMin = valMin
        FormStates(_currentIndex).ValGraficoMax = valMax

        If soloRefreshCOloriECursore = False Then
            ResetEventiStripGrafico()
        End If


        Dim startx As Integer
        Dim starty As Integer
        ' startx and starty are the first grid row and column that become data points. Subtracting
        ' them in StoreDataPoint turns grid indexes into zero-based point indexes, so the refresh
        ' path overwrites exactly the points the rebuild added.
        startx = GetRowCount2()
        starty = GetColumnCount2()
        If soloRefreshCOloriECursore = False Then

            ' Full rebuild of the chart's look and layout. Any exception here is logged and
            ' returns before series, markers or labels are created.
            Try
                Dim strBplabel As String
                Dim strBplabel2 As String

                ' On every rebuild the chart gets a hidden depth axis, a dimetric projection,
                ' headlights lighting and scroll bars on both primary axes.
                newApplication.Axis(StandardAxis.Depth).Visible = False


                CType(newApplication, Nevron.Chart.NChart).Projection.SetPredefinedProjection(PredefinedProjection.Dimetric)


                CType(newApplication, Nevron.Chart.NChart).LightModel.SetPredefinedLightModel(PredefinedLightModel.Headlights)

                CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).ScrollBar.Visible = True
                CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryX).ScrollBar.Visible = True


                ' Series and X const lines are emptied here, so the Add calls below produce
                ' exactly the indexes the refresh path later reads by position.
                CType(newApplication, Nevron.Chart.NChart).Series.Clear()
                CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryX).ConstLines.Clear()

                ' A new EmptyChartPaintCallback bound to this control is attached on each rebuild.
                CType(newApplication, Nevron.Chart.NPanel).PaintCallback = New EmptyChartPaintCallback(Me)

                StripGrafico.Legends.Clear()
                strBplabel = ""
                strBplabel2 = ""

                ' The texts of the two existing labels are carried into the recreated headers.
                ' With fewer than two labels, both headers start with empty text.
                If StripGrafico.Labels.Count > 1 Then
                    strBplabel = StripGrafico.Labels(0).Text
                    strBplabel2 = StripGrafico.Labels(1).Text
                End If


                StripGrafico.Labels.Clear()

                ' Header 0 uses the cursor color and receives the edit-point text at the end of
                ' the method. Header 1 uses the current-value color.
                Dim NLabelHeaderColumn As Nevron.Chart.NLabel = StripGrafico.Labels.AddHeader(strBplabel)

                NLabelHeaderColumn.TextStyle.FontStyle = New NFontStyle("Microsoft Sans Serif", GetCustomFontSize(ZoomFactor), FontStyle.Regular)
                NLabelHeaderColumn.TextStyle.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColors.LineaCursore))

                Dim NLabelHeaderColumn2 As Nevron.Chart.NLabel = StripGrafico.Labels.AddHeader(strBplabel2)

                NLabelHeaderColumn2.TextStyle.FontStyle = New NFontStyle("Microsoft Sans Serif", GetCustomFontSize(ZoomFactor), FontStyle.Regular)
                NLabelHeaderColumn2.TextStyle.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColors.LineaCorrente))


                ' Header 1 exists with its text and color but stays hidden.
                StripGrafico.Labels.Item(1).Visible = False


                ' Panels are re-added in order: the two header labels first, then the chart, each
                ' label docked Fill with 5-unit left and right padding.
                StripGrafico.Panels.Clear()
                StripGrafico.Panels.Add(NLabelHeaderColumn)
                NLabelHeaderColumn.DockMode = PanelDockMode.Fill
                NLabelHeaderColumn.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)
                StripGrafico.Panels.Add(NLabelHeaderColumn2)
                NLabelHeaderColumn2.DockMode = PanelDockMode.Fill
                NLabelHeaderColumn2.Padding = New Nevron.GraphicsCore.NMarginsL(5, 0, 5, 0)
                StripGrafico.Panels.Add(newApplication)


                ' Proportions are recomputed once all panels exist, and the strip is repainted
                ' before any series is filled.
                AggiornaPorporzioniGrafico2d()
                StripGrafico.Refresh()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Exit Sub
            End Try
        End If

        'refresh symbols
        FormStates(_currentIndex).SymbolClearingStatus = True

        ' Together with the flag above, this resets state in the form entry on every call,
        ' including refresh-only calls.
        FormStates(_currentIndex).LastDato_Graph = "no"


        ' Colors are reapplied on every call. They are cached in the control fields here because
        ' the series setup below reads them from those fields.
        StripGrafico.BackColor = GetNETColorFromInt(ChartColors.Immagine)

        colore_linea_cursore = ChartColors.LineaCursore
        colore_linea_valorecorrente = ChartColors.LineaCorrente
        colore_linea_attiva_strip = ChartColors.LineaAttiva
        colore_linee_disattive_strip = ChartColors.LineaDisattiva


        With dataFieldRow
            ' The Y view starts from the grid's value range. A flat grid, where the minimum equals
            ' the maximum, falls back to the element's Var_MinEdit and Var_MaxEdit.
            Dim viewMin As Double = valMin
            Dim viewMax As Double = valMax
            If viewMax - viewMin = 0 Then
                viewMin = CDbl(.Item("Var_MinEdit"))
                viewMax = CDbl(.Item("Var_MaxEdit"))
            End If

            Dim rangeMin As Double
            Dim rangeMax As Double
            Dim minIng As Double
            Dim maxIng As Double
            Dim delta As Double
            Dim rangeView As Nevron.Chart.NAxisView
            Dim minBin As ULong = 0
            Dim maxBin As ULong = 0

            ' MinMaxIngCalcolato fills minIng and maxIng from the element's data size, Signed flag
            ' and whether ELFVarType is 3. The results are then ordered so that rangeMin ≤
            ' rangeMax whichever way they come back.
            MinMaxIngCalcolato(myLinearScale, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), 0, CBool(dataFieldRow("Signed")), CByte(dataFieldRow("ELFVarType")) = 3, minIng, maxIng, minBin, maxBin)
            If minIng < maxIng Then
                rangeMin = minIng
                rangeMax = maxIng
            Else
                rangeMin = maxIng
                rangeMax = minIng
            End If

            ' If the edit limits are equal too, the whole representable range becomes the view.
            If viewMax - viewMin = 0 Then
                viewMin = rangeMin
                viewMax = rangeMax
            End If

            ' Pads the view by a tenth of its span on each side and clamps only the lower edge to
            ' rangeMin. For example, a view of 10..30 has delta 20 and becomes 8..32; with
            ' rangeMin 9 it becomes 9..32.
            delta = viewMax - viewMin
            viewMin -= delta / 10
            If viewMin < rangeMin Then viewMin = rangeMin
            viewMax += delta / 10

            rangeView = New Nevron.Chart.NRangeAxisView(New NRange1DD(viewMin, viewMax), True, True)
            ' The Y view is replaced only when its begin or end differs from the computed range,
            ' so an unchanged range keeps the existing view.
            If CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).View.GetViewRange(New NRange1DD(), False).Begin <> viewMin OrElse CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).View.GetViewRange(New NRange1DD(), False).End <> viewMax Then
                CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).View = rangeView
            End If
            If Not CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).Visible Then
                CType(newApplication, Nevron.Chart.NChart).Axis(StandardAxis.PrimaryY).Visible = True
            End If

            ' Fills the series for the element type. Each handled branch sets the X range, cursor
            ' value and strip names that the markers and header text use afterwards.
            Select Case CInt(.Item("Type"))


                ' 1D arrays: header row 0 holds the X breakpoints and row 1 the current values.
                Case 2, 4, 62, 64, 72, 74

                    Dim minTempX As Double
                    Dim maxTempX As Double
                    ' The X range comes from the first and last breakpoint, ordered with
                    ' MinOfDouble and MaxOfDouble so descending breakpoints give the same range.
                    minTempX = ParseCellValue(GetHeaderText(0, 1))
                    maxTempX = ParseCellValue(GetHeaderText(0, GetColumnCount()))
                    FormStates(_currentIndex).AssexGraficoMin = MinOfDouble(minTempX, maxTempX)
                    FormStates(_currentIndex).AssexGraficoMax = MaxOfDouble(minTempX, maxTempX)

                    Dim Line2 As Nevron.Chart.NLineSeries

                    If soloRefreshCOloriECursore = False Then
                        'create NLineseries
                        line = newApplication.Series.Add(SeriesType.Line)
                        ' Series 0 holds the current values, drawn solid in the active color with
                        ' a width of ChartColors.SpessoreLinea pixels.
                        line.Name = "Line 1"
                        line.MultiLineMode = MultiLineMode.Series
                        line.DataLabelStyle.Visible = False
                        line.LineSegmentShape = LineSegmentShape.Line
                        line.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                        line.BorderStyle.Width = New NLength(CSng(ChartColors.SpessoreLinea), NGraphicsUnit.Pixel)
                        line.BorderStyle.Pattern = LinePattern.Solid
                        line.UseXValues = True

                        For j = starty To GetColumnCount()
                            y = ParseCellValue(GetHeaderText(0, j))
                            z = ParseCellValue(GetHeaderText(1, j))
                            Dim point As New NDataPoint(y, z)
                            line.AddDataPoint(point)
                        Next
                    Else
                        ' This path assumes series 0 already holds GetColumnCount() − starty + 1
                        ' points and overwrites them by index.
                        line = newApplication.Series.Item(0)

                        For j = starty To GetColumnCount()
                            y = ParseCellValue(GetHeaderText(0, j))
                            z = ParseCellValue(GetHeaderText(1, j))
                            Dim point As New NDataPoint(y, z)
                            line.StoreDataPoint(j - starty, point)
                        Next
                    End If


                    If soloRefreshCOloriECursore = False Then
                        'create NLineseries
                        Line2 = newApplication.Series.Add(SeriesType.Line)
                        ' Series 1 holds the default values as a dotted 1-pixel line. Raw values
                        ' come from Vettore_default at row 1, and each is converted with the
                        ' element's data size and sign.
                        Line2.Name = "Line 2"
                        Line2.MultiLineMode = MultiLineMode.Series
                        Line2.DataLabelStyle.Visible = False
                        Line2.LineSegmentShape = LineSegmentShape.Line
                        Line2.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                        Line2.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                        Line2.BorderStyle.Pattern = LinePattern.Dot
                        Line2.UseXValues = True

                        For j = starty To GetColumnCount()
                            y = ParseCellValue(GetHeaderText(0, j))

                            ' One-byte elements pass the raw value to Bintoing_X as a Byte, and
                            ' every other size passes it as a ULong.
                            If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, 1, j))
                                z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                            Else
                                longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, 1, j))
                                z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                            End If
                            Dim point As New NDataPoint(y, z)
                            Line2.AddDataPoint(point)
                        Next
                    Else
                        ' Same conversion on the refresh path, written over series 1 in place.
                        Line2 = newApplication.Series.Item(1)

                        For j = starty To GetColumnCount()
                            y = ParseCellValue(GetHeaderText(0, j))

                            If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, 1, j))
                                z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                            Else
                                longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, 1, j))
                                z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                            End If
                            Dim point As New NDataPoint(y, z)
                            Line2.StoreDataPoint(j - starty, point)
                        Next
                    End If

                    ' CURSOREX is the breakpoint under the cursor column. CURSOREX_INDEX is its
                    ' one-based position among the plotted points: with starty 1 and cursorY 4 it
                    ' is 4.
                    FormStates(_currentIndex).CURSOREX = ParseCellValue(GetHeaderText(0, cursorY))
                    FormStates(_currentIndex).CURSOREX_INDEX = cursorY - starty + 1

                    FormStates(_currentIndex).StripVXName = CStr(dataFieldBp1Row(prefissoStatoBp1 & "Label"))
                    FormStates(_currentIndex).StripVYName = CStr(dataFieldRow("VarName" & OperatorName))

                    FormStates(_currentIndex).StripTitle = ""

                    ' 1D mode has no sliced row. The 2D branches set this count from the sliced
                    ' index instead.
                    VisibleRowCount = 0


                ' 2D tables: TwoDChartType 2 plots the cursor row across the columns, and any
                ' other value plots the cursor column down the rows.
                Case 3, 5, 63, 65, 73, 75

                    If cr.TwoDChartType = 2 Then
                        Dim minTempX As Double
                        Dim maxTempX As Double
                        ' The X range comes from row 0 at the first and last column.
                        minTempX = ParseCellValue(GetHeaderText(0, 1))
                        maxTempX = ParseCellValue(GetHeaderText(0, GetColumnCount()))
                        FormStates(_currentIndex).AssexGraficoMin = MinOfDouble(minTempX, maxTempX)
                        FormStates(_currentIndex).AssexGraficoMax = MaxOfDouble(minTempX, maxTempX)

                        If FormStates(_currentIndex).AssexGraficoMax < FormStates(_currentIndex).AssexGraficoMin Then

                            swap(FormStates(_currentIndex).AssexGraficoMin, FormStates(_currentIndex).AssexGraficoMax)

                        End If


                        ' t1 is the sliced grid row. It names the series and selects the row of
                        ' both the cell values and Vettore_default. VisibleRowCount becomes t1 −
                        ' 1, so cursor row 3 gives 2.
                        t1 = cursorX


                        VisibleRowCount = CShort(t1 - 1)


                        If soloRefreshCOloriECursore = False Then
                            'create NLineseries
                            line = newApplication.Series.Add(SeriesType.Line)
                            ' Series 0 holds the cells of row t1, plotted against the column
                            ' breakpoints of row 0.
                            line.Name = "Line " & CType(t1, String)
                            line.MultiLineMode = MultiLineMode.Series
                            line.DataLabelStyle.Visible = False
                            line.LineSegmentShape = LineSegmentShape.Line
                            line.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            line.BorderStyle.Width = New NLength(CSng(ChartColors.SpessoreLinea), NGraphicsUnit.Pixel)
                            line.BorderStyle.Pattern = LinePattern.Solid
                            line.UseXValues = True

                            For j = starty To GetColumnCount()
                                y = ParseCellValue(GetHeaderText(0, j))
                                z = ParseCellValue(GetHeaderText(t1, j))
                                Dim point As New NDataPoint(y, z)
                                line.AddDataPoint(point)
                            Next
                        Else
                            line = newApplication.Series.Item(0)

                            For j = starty To GetColumnCount()
                                y = ParseCellValue(GetHeaderText(0, j))
                                z = ParseCellValue(GetHeaderText(t1, j))
                                Dim point As New NDataPoint(y, z)
                                line.StoreDataPoint(j - starty, point)
                            Next
                        End If

                        ' The cursor marker sits on the breakpoint of the cursor column, and its
                        ' index counts from starty as in the 1D case.
                        FormStates(_currentIndex).CURSOREX = ParseCellValue(GetHeaderText(0, cursorY))
                        FormStates(_currentIndex).CURSOREX_INDEX = cursorY - starty + 1

                        FormStates(_currentIndex).StripVXName = CStr(dataFieldBp1Row(prefissoStatoBp1 & "Label"))
                        FormStates(_currentIndex).StripVYName = CStr(dataFieldRow("VarName" & OperatorName))

                        ' The title joins the Bp2 label with the row header of the sliced row,
                        ' read from column 0.
                        FormStates(_currentIndex).StripTitle = CStr(dataFieldBp2Row(prefissoStatoBp2 & "Label")) & " " & GetHeaderText(t1, 0)
                        t1 = cursorX


                        If soloRefreshCOloriECursore = False Then
                            'create NLineseries
                            line = newApplication.Series.Add(SeriesType.Line)
                            ' Series 1 holds the default values of row t1, taken from
                            ' Vettore_default(0, t1, j) and converted as in the 1D branch.
                            line.Name = "Line " & CType(t1, String)
                            line.MultiLineMode = MultiLineMode.Series
                            line.DataLabelStyle.Visible = False
                            line.LineSegmentShape = LineSegmentShape.Line
                            line.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            line.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                            line.BorderStyle.Pattern = LinePattern.Dot
                            line.UseXValues = True
                            For j = starty To GetColumnCount()
                                y = ParseCellValue(GetHeaderText(0, j))

                                If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                    intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, t1, j))
                                    z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                Else
                                    longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, t1, j))
                                    z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                End If
                                Dim point As New NDataPoint(y, z)
                                line.AddDataPoint(point)
                            Next
                        Else
                            ' The refresh path writes the defaults into series 1 at the same
                            ' zero-based indexes the rebuild used.
                            line = newApplication.Series.Item(1)
                            For j = starty To GetColumnCount()
                                y = ParseCellValue(GetHeaderText(0, j))

                                If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                    intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, t1, j))
                                    z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                Else
                                    longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, t1, j))
                                    z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                End If
                                Dim point As New NDataPoint(y, z)
                                line.StoreDataPoint(j - starty, point)
                            Next
                        End If

                        ' With BUTTON15 selected, every other row is drawn as a thin line in the
                        ' inactive color. indice starts at 2 because series 0 and 1 are the active
                        ' and default lines. It advances only for rows actually drawn, so it
                        ' follows the order the rebuild used.
                        If DSCM_Module.isSel(MenuStrip2d.Items("BUTTON15")) Then

                            Dim indice As Integer = 2

                            For t1 = 1 To GetRowCount()

                                ' The cursor row is skipped because series 0 already shows it. For
                                ' example, with 4 rows and cursor row 2, rows 1, 3 and 4 map to
                                ' series 2, 3 and 4.
                                If t1 <> cursorX Then
                                    If soloRefreshCOloriECursore = False Then
                                        'create NLineseries
                                        line = newApplication.Series.Add(SeriesType.Line)
                                        line.Name = "Line " & CType(t1, String)
                                        line.MultiLineMode = MultiLineMode.Series
                                        line.DataLabelStyle.Visible = False
                                        line.LineSegmentShape = LineSegmentShape.Line
                                        line.BorderStyle.Color = GetNETColorFromInt(colore_linee_disattive_strip)
                                        line.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                                        line.BorderStyle.Pattern = LinePattern.Solid
                                        line.UseXValues = True
                                        For j = starty To GetColumnCount()
                                            y = ParseCellValue(GetHeaderText(0, j))
                                            z = ParseCellValue(GetHeaderText(t1, j))
                                            Dim point As New NDataPoint(y, z)

                                            line.AddDataPoint(point)
                                        Next
                                    Else
                                        line = newApplication.Series.Item(indice)
                                        indice += 1
                                        For j = starty To GetColumnCount()
                                            y = ParseCellValue(GetHeaderText(0, j))
                                            z = ParseCellValue(GetHeaderText(t1, j))
                                            Dim point As New NDataPoint(y, z)

                                            line.StoreDataPoint(j - starty, point)
                                        Next
                                    End If
                                End If

                            Next

                        End If

                    Else

                        ' Column-slice mode: the X range comes from column 0 of the first and last
                        ' row, and the plotted values come from column t1, which is cursorY.
                        Dim minTempX As Double
                        Dim maxTempX As Double
                        minTempX = ParseCellValue(GetHeaderText(1, 0))
                        maxTempX = ParseCellValue(GetHeaderText(GetRowCount(), 0))
                        FormStates(_currentIndex).AssexGraficoMin = MinOfDouble(minTempX, maxTempX)
                        FormStates(_currentIndex).AssexGraficoMax = MaxOfDouble(minTempX, maxTempX)

                        If FormStates(_currentIndex).AssexGraficoMax < FormStates(_currentIndex).AssexGraficoMin Then

                            swap(FormStates(_currentIndex).AssexGraficoMin, FormStates(_currentIndex).AssexGraficoMax)

                        End If
                        t1 = cursorY


                        VisibleRowCount = CShort(t1 - 1)


                        If soloRefreshCOloriECursore = False Then
                            'create NLineseries
                            line = newApplication.Series.Add(SeriesType.Line)
                            ' Series 0 holds the cells of column t1 down the rows from startx,
                            ' against the row breakpoints in column 0.
                            line.Name = "Line " & CType(t1, String)
                            line.MultiLineMode = MultiLineMode.Series
                            line.DataLabelStyle.Visible = False
                            line.LineSegmentShape = LineSegmentShape.Line
                            line.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            line.BorderStyle.Width = New NLength(CSng(ChartColors.SpessoreLinea), NGraphicsUnit.Pixel)
                            line.BorderStyle.Pattern = LinePattern.Solid
                            line.UseXValues = True
                            For j = startx To GetRowCount()
                                y = ParseCellValue(GetHeaderText(j, 0))
                                z = ParseCellValue(GetHeaderText(j, t1))
                                Dim point As New NDataPoint(y, z)
                                line.AddDataPoint(point)
                            Next
                        Else
                            line = newApplication.Series.Item(0)
                            For j = startx To GetRowCount()
                                y = ParseCellValue(GetHeaderText(j, 0))
                                z = ParseCellValue(GetHeaderText(j, t1))
                                Dim point As New NDataPoint(y, z)
                                line.StoreDataPoint(j - startx, point)
                            Next
                        End If

                        ' The cursor marker uses the row header of the cursor row, with its
                        ' one-based index counted from startx.
                        FormStates(_currentIndex).CURSOREX = ParseCellValue(GetHeaderText(cursorX, 0))
                        FormStates(_currentIndex).CURSOREX_INDEX = cursorX - startx + 1


                        ' The axis name comes from the Bp2 label, and the title from the Bp1 label
                        ' plus the header of the sliced column, the reverse of row mode.
                        FormStates(_currentIndex).StripVXName = CStr(dataFieldBp2Row(prefissoStatoBp2 & "Label"))
                        FormStates(_currentIndex).StripVYName = CStr(dataFieldRow("VarName" & OperatorName))

                        FormStates(_currentIndex).StripTitle = CStr(dataFieldBp1Row(prefissoStatoBp1 & "Label")) & " " & GetHeaderText(0, t1)
                        t1 = cursorY

                        If soloRefreshCOloriECursore = False Then
                            'create NLineseries
                            line = newApplication.Series.Add(SeriesType.Line)
                            ' Series 1 holds the default values of column t1, read as
                            ' Vettore_default(0, j, t1) with the row index first.
                            line.Name = "Line " & CType(t1, String)
                            line.MultiLineMode = MultiLineMode.Series
                            line.DataLabelStyle.Visible = False
                            line.LineSegmentShape = LineSegmentShape.Line
                            line.BorderStyle.Color = GetNETColorFromInt(colore_linea_attiva_strip)
                            line.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                            line.BorderStyle.Pattern = LinePattern.Dot
                            line.UseXValues = True

                            For j = startx To GetRowCount()
                                y = ParseCellValue(GetHeaderText(j, 0))

                                If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                    intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, j, t1))
                                    z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                Else
                                    longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, j, t1))
                                    z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                End If
                                Dim point As New NDataPoint(y, z)
                                line.AddDataPoint(point)
                            Next
                        Else
                            ' The refresh path writes these converted defaults over series 1 in
                            ' place, indexed from startx.
                            line = newApplication.Series.Item(1)

                            For j = startx To GetRowCount()
                                y = ParseCellValue(GetHeaderText(j, 0))

                                If DialogService.MessageBoxHelper.GetDataSize(dataFieldRow) = 1 Then
                                    intval = CByte(VETTORE_VISUALIZZATO.Vettore_default(0, j, t1))
                                    z = myLinearScale.Bintoing_X(intval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                Else
                                    longval = CULng(VETTORE_VISUALIZZATO.Vettore_default(0, j, t1))
                                    z = myLinearScale.Bintoing_X(longval, DialogService.MessageBoxHelper.GetDataSize(dataFieldRow), CBool(dataFieldRow("Signed")))
                                End If
                                Dim point As New NDataPoint(y, z)
                                line.StoreDataPoint(j - startx, point)
                            Next
                        End If

                        ' Inactive lines for every other column, numbered from series index 2 in
                        ' the same skip-the-cursor order as row mode.
                        If DSCM_Module.isSel(MenuStrip2d.Items("BUTTON15")) Then
                            Dim indice As Integer = 2

                            For t1 = 1 To GetColumnCount()

                                If t1 <> cursorY Then
                                    If soloRefreshCOloriECursore = False Then
                                        'create NLineseries
                                        line = newApplication.Series.Add(SeriesType.Line)
                                        line.Name = "Line " & CType(t1, String)
                                        line.MultiLineMode = MultiLineMode.Series
                                        line.DataLabelStyle.Visible = False
                                        line.LineSegmentShape = LineSegmentShape.Line
                                        line.BorderStyle.Color = GetNETColorFromInt(colore_linee_disattive_strip)
                                        line.BorderStyle.Width = New NLength(1, NGraphicsUnit.Pixel)
                                        line.BorderStyle.Pattern = LinePattern.Solid
                                        line.UseXValues = True

                                        For j = startx To GetRowCount()
                                            y = ParseCellValue(GetHeaderText(j, 0))
                                            z = ParseCellValue(GetHeaderText(j, t1))
                                            Dim point As New NDataPoint(y, z)

                                            line.AddDataPoint(point)
                                        Next
                                    Else
                                        line = newApplication.Series.Item(indice)
                                        indice += 1
                                        For j = startx To GetRowCount()
                                            y = ParseCellValue(GetHeaderText(j, 0))
                                            z = ParseCellValue(GetHeaderText(j, t1))
                                            Dim point As New NDataPoint(y, z)

                                            line.StoreDataPoint(j - startx, point)
                                        Next
                                    End If
                                End If

                            Next

                        End If
                    End If

                ' Other types return here. On a rebuild the chart then has no series, because they
                ' were cleared above, and the markers and header text are left as they were.
                Case Else

                    Exit Sub
            End Select


            ' The area series is added after every line, so it is always the last series. It rises
            ' to valMax at each X value of series 0 and is filled and bordered in the background
            ' color.
            If soloRefreshCOloriECursore = False Then
                Dim areaSeries As Nevron.Chart.NAreaSeries

                ' create NAreaSeries
                areaSeries = newApplication.Series.Add(SeriesType.Area)
                areaSeries.Name = "Line MouseClick"
                areaSeries.DataLabelStyle.Visible = False

                ' set its appearance 
                areaSeries.BorderStyle.Color = GetNETColorFromInt(ChartColors.Immagine)
                areaSeries.BorderStyle.Pattern = LinePattern.Solid

                areaSeries.FillStyle = New NColorFillStyle(GetNETColorFromInt(ChartColors.Immagine))

                areaSeries.UseXValues = True

                For j = 1 To CType(newApplication.Series.Item(0), NLineSeries).GetDataPointCount()
                    y = CType(CType(newApplication.Series.Item(0), NLineSeries).XValues(j - 1), Double)
                    z = valMax
                    Dim point As New NDataPoint(y, z)

                    areaSeries.AddDataPoint(point)
                Next
            Else
                Dim areaSeries As Nevron.Chart.NAreaSeries
                areaSeries = newApplication.Series.Item(newApplication.Series.Count - 1)
                ' Refresh looks the area up as the last series and assumes it has as many points
                ' as series 0 currently holds.
                For j = 1 To CType(newApplication.Series.Item(0), NLineSeries).GetDataPointCount()
                    y = CType(CType(newApplication.Series.Item(0), NLineSeries).XValues(j - 1), Double)
                    z = valMax
                    Dim point As New NDataPoint(y, z)

                    areaSeries.StoreDataPoint(j - 1, point)
                Next
            End If


            Dim axisMarker As Nevron.Chart.NAxisConstLine

            If soloRefreshCOloriECursore = False Then
                axisMarker = newApplication.Axis(StandardAxis.PrimaryX).ConstLines.Add()
                axisMarker.StrokeStyle.Color = GetNETColorFromInt(ChartColors.LineaCorrente)
                axisMarker.StrokeStyle.Width = New Nevron.GraphicsCore.NLength(3)
                axisMarker.FillStyle = New NColorFillStyle(New NArgbColor(125, GetNETColorFromInt(ChartColors.LineaCorrente)))
            Else
                axisMarker = newApplication.Axis(StandardAxis.PrimaryX).ConstLines.Item(0)

            End If

            'traveling line
            Dim valoreCorrente_LINE_AT_ZERO As Double = FormStates(_currentIndex).AssexGraficoMin - 1000
            ' The marker is placed 1000 below the X range minimum, to the left of every plotted
            ' breakpoint. For example, with X from 0 to 500 it sits at −1000.
            CType(axisMarker, Nevron.Chart.NValueAxisMarker).Value = valoreCorrente_LINE_AT_ZERO

            If soloRefreshCOloriECursore = False Then
                axisMarker = newApplication.Axis(StandardAxis.PrimaryX).ConstLines.Add()
                axisMarker.StrokeStyle.Color = GetNETColorFromInt(ChartColors.LineaCursore)
                axisMarker.StrokeStyle.Width = New Nevron.GraphicsCore.NLength(1.5F)
                axisMarker.FillStyle = New NColorFillStyle(New NArgbColor(125, GetNETColorFromInt(ChartColors.LineaCursore)))
            Else
                axisMarker = newApplication.Axis(StandardAxis.PrimaryX).ConstLines.Item(1)
            End If

            ' It is set on every call, so a refresh-only call moves the cursor line to the newly
            ' selected breakpoint.
            CType(axisMarker, Nevron.Chart.NValueAxisMarker).Value = FormStates(_currentIndex).CURSOREX

            ' The header text combines the localized EDITPOINT phrase, the trimmed X name and the
            ' cursor X value. The value is formatted by NUM_to_STRINGA_decimali_significativi with
            ' the arguments 3 and ".".
            StripGrafico.Labels.Item(0).Text = Global.AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "EDITPOINT", Nothing) & " " & FormStates(_currentIndex).StripVXName.Trim() & " = " & NUM_to_STRINGA_decimali_significativi(FormStates(_currentIndex).CURSOREX, 3, ".")


            'refresh grahics
            StripGrafico.Refresh()

        End With

    End Sub


End Class
End Namespace
