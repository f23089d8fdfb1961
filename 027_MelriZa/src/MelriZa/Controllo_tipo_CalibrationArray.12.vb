' Finds which breakpoint of a calibration table matches a pair of input values, marks that header
' cell in Grid_New, scrolls to it, updates the working-point label and marker on the strip chart,
' and maps keys to toolbar and navigation buttons. The two grid routines differ in how they choose
' a breakpoint: one takes the nearest header value, the other (gradoni) takes the interval between
' neighbouring headers that contains the input. Both share the per-form state in
' FormStates(_currentIndex): the last inputs as one-decimal strings, the last found row and
' column, and MandatoryGridRefresh. Setting MandatoryGridRefresh forces one recomputation, and the
' routine clears it afterwards. Results go out through the ChartVar_animated_pre_* fields for
' other code to read. The key handler uses ScaleFactor and LastTickA to LastTickD as timestamps to
' swallow repeated keys and to speed up +/- steps while a key is held.
Imports TalvaLor
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports System.Math
Imports CalneZa
Imports BelneVex
Imports DorroLio
Imports MelriZaCommon.GlobalVar
Imports App.DeviceStatus

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl
#Region " Declarations "

#End Region
#Region " Aggiorna evidenziazione break point attivo "
    ''' <summary>
    ''' Uses the nearest header value as the breakpoint: dato1 is matched along the column headers
    ''' and dato2 along the row headers. Indices are 1-based, with 0 meaning the header row or
    ''' column, which matches the mapping in SetHeaderBackColor. Grid_New's own rows and cells are
    ''' therefore addressed with the index minus one.
    ''' </summary>
    Public Sub Aggiorna_breakpoint_attivo_in_Grid(ByVal dato1 As Double, ByVal dato2 As Double)
        Dim riga_baricentro_valore As Double
        Dim colonna_baricentro_valore_max_inferiore As Double
        Dim row_min_trovata As Integer
        Dim col_min_trovata As Integer
        Dim start_bp As Integer
        Dim j As Integer
        Dim i As Integer
        Dim TotRows As Integer
        Dim TotCols As Integer
        Dim cur_c_value_min_inferiore As Double
        Dim cur_r_value_min_inferiore As Double
        Dim start_bp_button As Integer
        Dim SetBpAnimation As Boolean
        Dim formato_numero_griglia2d As String
        ' When the grid is hidden, the highlight and scroll steps are skipped, but the found row
        ' and column are still stored.
        SetBpAnimation = IsGridVisible()
        formato_numero_griglia2d = ".0"
        ChartVar_animated_pre_C_Val = dato1
        ChartVar_animated_pre_R_Val = dato2
        ' The inputs are compared as strings with one decimal, so small moves do not trigger a new
        ' search. For example, 12.34 followed by 12.31 gives "12.3" both times and the scan is
        ' skipped unless MandatoryGridRefresh is set.
        If FormStates(_currentIndex).LastDato1_Grid <> NUM_to_STRINGA_formato(dato1, "########0" & formato_numero_griglia2d) Or FormStates(_currentIndex).LastDato2_Grid <> NUM_to_STRINGA_formato(dato2, "########0" & formato_numero_griglia2d) Or FormStates(_currentIndex).MandatoryGridRefresh Then
            'Vado al corrispondente valore di breakpoint
            cur_r_value_min_inferiore = System.Double.MinValue
            ' Starting from Double.MinValue makes the first distance huge, so the first header
            ' scanned is always accepted.
            cur_c_value_min_inferiore = System.Double.MinValue
            TotRows = GetRowCount()
            TotCols = GetColumnCount()
            start_bp = GetColumnCount2()
            ' The scan moves forward while the distance to dato1 does not grow and stops at the
            ' first increase, so it finds the nearest value only if the headers are ordered.
            ' Example with headers 0, 10, 20 and dato1 = 12: the distances are 12, then 2, then 8,
            ' so the scan exits on 20 and keeps 10. Because the test is <=, a tie goes to the
            ' later header: dato1 = 5 picks 10.
            For i = start_bp To TotCols
                riga_baricentro_valore = ParseCellValue(GetHeaderText(0, i))
                If Abs(riga_baricentro_valore - dato1) <= Abs(cur_r_value_min_inferiore - dato1) Then
                    cur_r_value_min_inferiore = riga_baricentro_valore
                    col_min_trovata = i
                Else
                    Exit For
                End If
            Next
            ' A table with a single row skips the row scan and always uses row 1.
            If FormStates(_currentIndex).GridTotRows = 1 Then
                row_min_trovata = 1
            Else
                start_bp_button = GetRowCount2()
                For j = start_bp_button To TotRows
                    colonna_baricentro_valore_max_inferiore = ParseCellValue(GetHeaderText(j, 0))
                    If Abs(colonna_baricentro_valore_max_inferiore - dato2) <= Abs(cur_c_value_min_inferiore - dato2) Then
                        cur_c_value_min_inferiore = colonna_baricentro_valore_max_inferiore
                        row_min_trovata = j
                    Else
                        Exit For
                    End If
                Next
            End If
            ' If the same cell was found again and no refresh is forced, the existing highlight is
            ' left as it is.
            If row_min_trovata = FormStates(_currentIndex).Lastr_trovato And col_min_trovata = FormStates(_currentIndex).Lastc_trovato And Not FormStates(_currentIndex).MandatoryGridRefresh Then
            Else
                ' This guards against index 0 (nothing found) and against indices beyond the
                ' colour array's dimensions 2 and 3 or beyond the grid. When the guard fails, the
                ' previous Last indices are kept.
                If row_min_trovata > 0 And col_min_trovata > 0 And VETTORE_VISUALIZZATO.UBound_vettore_colori(2) >= row_min_trovata And VETTORE_VISUALIZZATO.UBound_vettore_colori(3) >= col_min_trovata And row_min_trovata <= GetRowCount() And col_min_trovata <= GetColumnCount() Then
                    If SetBpAnimation Then
                        ' The previous highlight is cleared before the new one is painted, so only
                        ' one breakpoint stays marked.
                        ripristina_colore_ex_breakpoint_attivo_in_Grid()
                        SetHeaderColors(Grid_New, row_min_trovata, col_min_trovata)
                        ScrollToRow(row_min_trovata)
                        ScrollToColumn(col_min_trovata)
                    End If
                    FormStates(_currentIndex).Lastr_trovato = row_min_trovata
                    FormStates(_currentIndex).Lastc_trovato = col_min_trovata
                End If
            End If
            ' The cache is updated even when no valid cell was found, so the same inputs are not
            ' scanned again until they change or a refresh is forced.
            FormStates(_currentIndex).LastDato1_Grid = NUM_to_STRINGA_formato(dato1, "########0" & formato_numero_griglia2d)
            FormStates(_currentIndex).LastDato2_Grid = NUM_to_STRINGA_formato(dato2, "########0" & formato_numero_griglia2d)
            FormStates(_currentIndex).MandatoryGridRefresh = False
        End If
        ChartVar_animated_pre_R_BP = FormStates(_currentIndex).Lastr_trovato
        ChartVar_animated_pre_C_BP = FormStates(_currentIndex).Lastc_trovato
        ' When PreviousIndex is non-zero, the grid's current cell is moved to the breakpoint. Rr
        ' and Rc stay at -1 when there is no current cell, so the comparison below then always
        ' differs.
        If PreviousIndex <> 0 Then
            Dim Rc As Integer
            Dim Rr As Integer
            Rr = -1
            Rc = -1
            If Grid_New.CurrentCell IsNot Nothing Then
                Rr = (Grid_New.CurrentCell.RowIndex)
                Rc = (Grid_New.CurrentCell.ColumnIndex)
            End If
            If Not (FormStates(_currentIndex).Lastr_trovato - 1 = Rr) Or Not (FormStates(_currentIndex).Lastc_trovato - 1 = Rc) Then
                Try
                    ' The stored indices are 1-based and the grid is 0-based. An index outside the
                    ' grid (for example when nothing was ever found) raises an exception, which is
                    ' only logged.
                    Grid_New.CurrentCell = Grid_New.Rows(FormStates(_currentIndex).Lastr_trovato - 1).Cells(FormStates(_currentIndex).Lastc_trovato - 1)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If
        End If
        ' The header values are read back, so other code receives the breakpoint's own value
        ' rather than the raw input.
        ChartVar_animated_pre_C_BP_Val = ParseCellValue(GetHeaderText(0, ChartVar_animated_pre_C_BP))
        ChartVar_animated_pre_R_BP_Val = ParseCellValue(GetHeaderText(ChartVar_animated_pre_R_BP, 0))
    End Sub
    ''' <summary>
    ''' Interval version: column i covers the values between header i-1 and header i. The first
    ''' column is open below, and one extra index past the last header is open above. All intervals
    ''' are checked, and the last one that matches wins. Example with headers 10, 20, 30: dato1 = 25
    ''' lands in the column headed 30, dato1 = 5 lands in the column headed 10, and dato1 = 35 lands
    ''' on the extra index past the grid.
    ''' </summary>
    Public Sub Aggiorna_breakpoint_attivo_in_Grid_gradoni(ByVal dato1 As Double, ByVal dato2 As Double)
        Dim riga_baricentro_valore As Double
        Dim colonna_baricentro_valore_max_inferiore As Double
        Dim row_min_trovata As Integer
        Dim col_min_trovata As Integer
        Dim j As Integer
        Dim i As Integer
        Dim TotRows As Integer
        Dim TotCols As Integer
        Dim cur_c_value_min_inferiore As Double
        Dim cur_r_value_min_inferiore As Double
        Dim SetBpAnimation As Boolean
        Dim formato_numero_griglia2d As String
        Dim R As Integer
        Dim C As Integer
        SetBpAnimation = IsGridVisible()
        formato_numero_griglia2d = ".0"
        ChartVar_animated_pre_C_Val = dato1
        ChartVar_animated_pre_R_Val = dato2
        Dim LimiteInferiore As Double
        Dim LimiteSuperiore As Double
        Dim Found As Boolean
        Dim start_bp_button_vero As Integer
        Dim start_bp_vero As Integer
        If FormStates(_currentIndex).LastDato1_Grid <> NUM_to_STRINGA_formato(dato1, "########0" & formato_numero_griglia2d) Or FormStates(_currentIndex).LastDato2_Grid <> NUM_to_STRINGA_formato(dato2, "########0" & formato_numero_griglia2d) Or FormStates(_currentIndex).MandatoryGridRefresh Then
            'Vado al corrispondente valore di breakpoint
            cur_r_value_min_inferiore = System.Double.MinValue
            cur_c_value_min_inferiore = System.Double.MinValue
            start_bp_button_vero = GetRowCount2()
            start_bp_vero = GetColumnCount2()

            ' The +1 adds the open-ended interval above the last header, so this index can go one
            ' past the grid.
            TotRows = GetRowCount() + 1
            TotCols = GetColumnCount() + 1
            Found = False
            For i = start_bp_vero To TotCols
                If i = start_bp_vero Then
                    ' The values ±1e18 stand in for unbounded ends of the first and last
                    ' intervals.
                    LimiteInferiore = -1000000000000000000.0
                    LimiteSuperiore = ParseCellValue(GetHeaderText(0, i))
                Else
                    LimiteInferiore = ParseCellValue(GetHeaderText(0, i - 1))
                    If i = TotCols Then
                        LimiteSuperiore = 1000000000000000000.0
                    Else
                        LimiteSuperiore = ParseCellValue(GetHeaderText(0, i))
                    End If
                End If
                ' The interval midpoint is kept alongside the chosen index, in the same way the
                ' nearest-value version keeps the header value.
                riga_baricentro_valore = (LimiteInferiore + LimiteSuperiore) / 2
                ' The comparisons are strict, so a value exactly equal to a header falls in no
                ' interval. The index then stays 0 and the stored Last indices are left unchanged.
                If dato1 > LimiteInferiore And dato1 < LimiteSuperiore Then
                    Found = True
                    If FormStates(_currentIndex).Lastc_trovato > i Then
                        If dato1 > LimiteSuperiore Then Found = False
                    End If
                    If Found Then
                        cur_r_value_min_inferiore = riga_baricentro_valore
                        col_min_trovata = i
                    End If
                End If
            Next
            Found = False
            ' A single-row table uses row 1 and is treated as found.
            If FormStates(_currentIndex).GridTotRows = 1 Then
                Found = True
                row_min_trovata = 1
            Else
                For j = start_bp_button_vero To TotRows
                    If j = start_bp_button_vero Then
                        LimiteInferiore = -1000000000000000000.0
                        LimiteSuperiore = ParseCellValue(GetHeaderText(j, 0))
                    Else
                        LimiteInferiore = ParseCellValue(GetHeaderText(j - 1, 0))
                        If j = TotRows Then
                            LimiteSuperiore = 1000000000000000000.0
                        Else
                            LimiteSuperiore = ParseCellValue(GetHeaderText(j, 0))
                        End If
                    End If

                    colonna_baricentro_valore_max_inferiore = (LimiteInferiore + LimiteSuperiore) / 2
                    If dato2 > LimiteInferiore And dato2 < LimiteSuperiore Then
                        Found = True
                        If FormStates(_currentIndex).Lastr_trovato > j Then
                            If dato2 > LimiteSuperiore Then Found = False
                        End If
                        If Found Then
                            cur_c_value_min_inferiore = colonna_baricentro_valore_max_inferiore
                            row_min_trovata = j
                        End If
                    End If
                Next
            End If
            If row_min_trovata = FormStates(_currentIndex).Lastr_trovato And col_min_trovata = FormStates(_currentIndex).Lastc_trovato And Not FormStates(_currentIndex).MandatoryGridRefresh Then
            Else
                ' This is the same range guard as in the nearest-value version. An index past the
                ' grid (input above the last header) fails it.
                If row_min_trovata > 0 And col_min_trovata > 0 And VETTORE_VISUALIZZATO.UBound_vettore_colori(2) >= row_min_trovata And VETTORE_VISUALIZZATO.UBound_vettore_colori(3) >= col_min_trovata And row_min_trovata <= GetRowCount() And col_min_trovata <= GetColumnCount() Then
                    If SetBpAnimation Then
                        ripristina_colore_ex_breakpoint_attivo_in_Grid()
                        SetHeaderColors(Grid_New, row_min_trovata, col_min_trovata)
                        ScrollToRow(row_min_trovata)
                        ScrollToColumn(col_min_trovata)
                    End If
                    FormStates(_currentIndex).Lastr_trovato = row_min_trovata
                    FormStates(_currentIndex).Lastc_trovato = col_min_trovata
                Else
                    ' For an index past the grid, the old highlight is cleared and the index is
                    ' recorded without painting a new one. This happens only when the grid is
                    ' visible.
                    If row_min_trovata > 0 And col_min_trovata > 0 Then
                        If SetBpAnimation Then
                            ripristina_colore_ex_breakpoint_attivo_in_Grid()
                            FormStates(_currentIndex).Lastr_trovato = row_min_trovata
                            FormStates(_currentIndex).Lastc_trovato = col_min_trovata
                        End If
                    End If
                End If
            End If
            FormStates(_currentIndex).LastDato1_Grid = NUM_to_STRINGA_formato(dato1, "########0" & formato_numero_griglia2d)
            FormStates(_currentIndex).LastDato2_Grid = NUM_to_STRINGA_formato(dato2, "########0" & formato_numero_griglia2d)
            FormStates(_currentIndex).MandatoryGridRefresh = False
        End If
        R = FormStates(_currentIndex).Lastr_trovato
        C = FormStates(_currentIndex).Lastc_trovato

        ' The indices are clamped to count minus one so that the header lookups below stay inside
        ' the grid. For example, with 5 columns and index 6, C becomes 4.
        If R > GetRowCount() - 1 Then R = GetRowCount() - 1
        If C > GetColumnCount() - 1 Then C = GetColumnCount() - 1
        ChartVar_animated_pre_C_BP = C
        ChartVar_animated_pre_R_BP = R
        ChartVar_animated_pre_C_BP_Val = ParseCellValue(GetHeaderText(0, ChartVar_animated_pre_C_BP))
        ChartVar_animated_pre_R_BP_Val = ParseCellValue(GetHeaderText(ChartVar_animated_pre_R_BP, 0))
    End Sub

    ''' <summary>
    ''' Writes the target value into the strip chart's working-point label and moves the chart's
    ''' first X-axis constant line. The work is skipped when the target, formatted at a precision
    ''' chosen from the chart span, has not changed.
    ''' </summary>
    Private Sub Aggiorna_grafico_working_point(ByVal Direzione As Integer, ByVal target_by_isp As Double, ByVal baricentro_bp_ampiezza_grafico_min As Double, ByVal baricentro_bp_ampiezza_grafico_max As Double)
        Dim formato_numero_grafico As String
        Dim finestra As CtrlWinClass
        Try
            Dim LoopKEy As String = CtrlWinKey
            Dim LocalIsValid As Boolean = False
            ' If the window lookup throws, the error is logged and nothing on the chart changes.
            finestra = CalibrationTools.FindControlByKey(LoopKEy, LocalIsValid)
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        Dim Ntestimale As Double
        formato_numero_grafico = ""
        ' The precision depends on the span between min and max. A span of 7 uses two decimals, 50
        ' uses one decimal, and 250 uses whole numbers. A coarser format on wide charts means
        ' small changes in the target do not trigger a redraw.
        Ntestimale = Math.Abs(baricentro_bp_ampiezza_grafico_max - baricentro_bp_ampiezza_grafico_min)
        If Ntestimale < 10 Then
            formato_numero_grafico = ".00"
        Else
            If Ntestimale <= 100 Then
                formato_numero_grafico = ".0"
            Else
                formato_numero_grafico = ""
            End If
        End If
        ' This uses the same string cache as the grid routines, but with its own field,
        ' LastDato_Graph.
        If Not FormStates(_currentIndex).LastDato_Graph = NUM_to_STRINGA_formato(target_by_isp, "########0" & formato_numero_grafico) Then
            Dim valore_esteso_bp As Integer
            Dim valore_esteso_sc As Integer
            valore_esteso_bp = 0
            valore_esteso_sc = 0
            GetCurrentCell(valore_esteso_bp, valore_esteso_sc)
            ChartVar_bp_2D_corrente = valore_esteso_sc
            ' Chart type 2 uses the first value from GetCurrentCell. Types 1 and 3, and any other
            ' type, keep the second value assigned just above.
            Select Case finestra.TwoDChartType
                Case 2
                    ChartVar_bp_2D_corrente = valore_esteso_bp
                Case 1, 3
                    ChartVar_bp_2D_corrente = valore_esteso_sc
            End Select
            If StripGrafico IsNot Nothing Then
                If StripGrafico.Visible Then
                    FormStates(_currentIndex).SymbolClearingStatus = True
                    If target_by_isp < baricentro_bp_ampiezza_grafico_min Then
                        FormStates(_currentIndex).SymbolClearingStatus = False
                    ElseIf target_by_isp > baricentro_bp_ampiezza_grafico_max Then
                        FormStates(_currentIndex).SymbolClearingStatus = False
                    Else
                        FormStates(_currentIndex).SymbolClearingStatus = False
                    End If
                End If
            End If
            FormStates(_currentIndex).LastDato_Graph = NUM_to_STRINGA_formato(target_by_isp, "########0" & formato_numero_grafico)
            Dim baricentro_bp_descrizione_grafico As String
            If Direzione = 1 Then
                ' The breakpoint label is taken from the data row's column named prefix & "Label":
                ' the first breakpoint when Direzione is 1, the second otherwise.
                baricentro_bp_descrizione_grafico = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow(FormStates(_currentIndex).CalibrationArrayElementBp1Prefix & "Label")
            Else
                baricentro_bp_descrizione_grafico = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow(FormStates(_currentIndex).CalibrationArrayElementBp2Prefix & "Label")
            End If
            ' The label text combines the localized WORKINGPOINT phrase, the breakpoint label and
            ' the target value.
            StripGrafico.Labels(1).Text = Global.AppContext.AppContext.LoadPhrase("CalibrationArrayControl", "WORKINGPOINT", Nothing) & " " & baricentro_bp_descrizione_grafico & " " & "=" & " " & NUM_to_STRINGA_decimali_significativi(target_by_isp, 3, ".")
            CType(StripGrafico.Labels(1), Nevron.Chart.NContentPanel).Visible = True
            With StripGrafico.Charts(0)
                ' The line is moved only if the axis already has a constant line. Its position
                ' comes from ChartVar_animated_2D_BP_Val, not from target_by_isp.
                If .Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Count > 0 Then
                    Dim axline As Nevron.Chart.NAxisConstLine = .Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines(0)
                    axline.Value = ChartVar_animated_2D_BP_Val
                End If
            End With
            StripGrafico.Refresh()
        End If
    End Sub

#End Region
    ''' <summary>
    ''' When the target column is to the right of the view, the view advances one column at a time
    ''' until the column is displayed. The Byte counter caps this at 50 steps, so it cannot loop
    ''' forever. A column to the left is made the first displayed column in one step.
    ''' </summary>
    Private Sub ScrollToColumn(ByVal col As Integer)
        Dim contatore_loop As Byte
        If Not GetGridColumnIsDisplayed(col) Then
            If col > GetFirstDisplayedColumnNumber() Then
                Do
                    contatore_loop += 1
                    SetFirstDisplayedColumn(GetFirstDisplayedColumnNumber() + 1)
                Loop While Not GetGridColumnIsDisplayed(col) And contatore_loop < 50
            Else
                SetFirstDisplayedColumn(col)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Row counterpart of ScrollToColumn: at most 50 single-row steps downward, or one direct jump
    ''' upward.
    ''' </summary>
    Private Sub ScrollToRow(ByVal row As Integer)
        Dim contatore_loop As Byte
        If Not GetGridRowIsDisplayed(row) Then
            If row > GetFirstVisibleRow() Then
                Do
                    contatore_loop += 1
                    SetGridTopRow(GetFirstVisibleRow() + 1)
                Loop While Not GetGridRowIsDisplayed(row) And contatore_loop < 50
            Else
                SetGridTopRow(row)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the number from header text. If the text contains ")-", only the part after it is
    ''' read, so "(3)-12.5" gives 12.5. Val reads the leading number with '.' as the decimal
    ''' separator and returns 0 for text with no number.
    ''' </summary>
    Private Function ParseCellValue(ByVal testo As String) As Double
        Dim pos_inizio As Integer
        If InStr(testo, ")-") > 0 Then
            pos_inizio = InStr(testo, ")-") + 2
            ParseCellValue = Val(Mid(testo, pos_inizio, Len(testo) - pos_inizio + 1))
        Else
            ParseCellValue = Val(testo)
        End If
    End Function
    ''' <summary>
    ''' The active breakpoint is marked as white text on black.
    ''' </summary>
    Private Sub SetHeaderColors(ByVal Grid As DataGridViewX, ByVal r As Integer, ByVal c As Integer)
        SetHeaderForeColor(Grid, r, c, Color.White)
        SetHeaderBackColor(Grid, r, c, Color.Black)
    End Sub
    ''' <summary>
    ''' Uses the same 1-based mapping as the grid routines. (0,0) is the top-left header, row 0 is a
    ''' column header, column 0 is a row header, and anything else is cell (r-1, c-1). The style is
    ''' assigned only when the colour actually differs.
    ''' </summary>
    Private Sub SetHeaderBackColor(ByVal Grid As DataGridViewX, ByVal r As Integer, ByVal c As Integer, ByVal colore As Color)
        Select Case r
            Case 0
                Select Case c
                    Case 0
                        If Grid.TopLeftHeaderCell.Style.BackColor <> colore Then Grid.TopLeftHeaderCell.Style.BackColor = colore
                    Case Else
                        If Grid.Columns(c - 1).HeaderCell.Style.BackColor <> colore Then Grid.Columns(c - 1).HeaderCell.Style.BackColor = colore
                End Select
            Case Else
                Select Case c
                    Case 0
                        If Grid.Rows(r - 1).HeaderCell.Style.BackColor <> colore Then Grid.Rows(r - 1).HeaderCell.Style.BackColor = colore
                    Case Else
                        If Grid.Rows(r - 1).Cells(c - 1).Style.BackColor <> colore Then Grid.Rows(r - 1).Cells(c - 1).Style.BackColor = colore
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Same mapping and change-only assignment as SetHeaderBackColor, applied to the text colour.
    ''' </summary>
    Private Sub SetHeaderForeColor(ByVal Grid As DataGridViewX, ByVal r As Integer, ByVal c As Integer, ByVal colore As Color)
        Select Case r
            Case 0
                Select Case c
                    Case 0
                        If Grid.TopLeftHeaderCell.Style.ForeColor <> colore Then Grid.TopLeftHeaderCell.Style.ForeColor = colore
                    Case Else
                        If Grid.Columns(c - 1).HeaderCell.Style.ForeColor <> colore Then Grid.Columns(c - 1).HeaderCell.Style.ForeColor = colore
                End Select
            Case Else
                Select Case c
                    Case 0
                        If Grid.Rows(r - 1).HeaderCell.Style.ForeColor <> colore Then Grid.Rows(r - 1).HeaderCell.Style.ForeColor = colore
                    Case Else
                        If Grid.Rows(r - 1).Cells(c - 1).Style.ForeColor <> colore Then Grid.Rows(r - 1).Cells(c - 1).Style.ForeColor = colore
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Event handler that collapses the third row of LayOutVettore to zero height.
    ''' </summary>
    Private Sub Nascondi_riga_layout(ByVal sender As Object, ByVal e As EventArgs)
        LayOutVettore.RowStyles(2).Height = 0
    End Sub
    ''' <summary>
    ''' Maps keys to toolbar and navigation buttons. ScaleFactor holds the tick count of the last
    ''' key that ran through to the end of this handler.
    ''' </summary>
    Public Sub Form_Editor_KeyDown(ByRef e As KeyEventArgs, ByVal keycode As Keys, ByVal Shift As Integer)
        Dim temp_ctrl_som As Byte
        Dim temp_shift_som As Byte
        Dim CurToolbarClick As Long
        Dim CurToolbarClickTime As Integer
        CurToolbarClick = My.Computer.Clock.TickCount
        CurToolbarClickTime = 500
        ' Within 200 ms of that last key, Escape, F6, F7, F12 and backslash are swallowed and
        ' nothing else runs. This keeps a repeated key from firing its action several times.
        If CurToolbarClick - ScaleFactor < 200 Then
            Select Case keycode
                Case Keys.Escape, Keys.F6, Keys.F7, Keys.F12, Keys.OemBackslash
                    e.SuppressKeyPress = True
                    Exit Sub
            End Select

        End If
        Select Case keycode
            Case Keys.Escape
                ' Escape raises KeyDownPre before the Parola_Ok check, so it is raised even when
                ' the other shortcuts are blocked.
                RaiseEvent KeyDownPre(Me, e)
        End Select
        ' Every shortcut below requires Parola_Ok. Leaving here also skips the ScaleFactor update
        ' at the end.
        If Not FormStates(_currentIndex).Base.Parola_Ok Then Exit Sub
        ' The +/- keys are ignored while any of the three value input boxes has focus, so typing
        ' there is not turned into steps.
        If Not Valore_input_diretto.Focused And Not correzione_assoluta_valore.Focused And Not correzione_percentuale_valore.Focused Then
            Select Case keycode
                Case Keys.Add, Keys.Oemplus
                    If GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON01")) Then
                        If Shift = 0 Then
                            ' A gap of more than 100 ms since the last + press starts a new hold,
                            ' so LastTickA marks when the current hold began.
                            If CurToolbarClick - LastTickC > 100 Then
                                LastTickA = CurToolbarClick
                            End If
                            temp_ctrl_som = 1
                            ' The step doubles for every further 500 ms the key is held, from 1 up
                            ' to 128. For example, a 1.2 s hold is over 1000 ms, giving 4, and a
                            ' 3.6 s hold is over 3500 ms, giving 128. The step is passed on
                            ' through HeaderHeight.
                            If CurToolbarClick - LastTickA > CurToolbarClickTime * 7 Then
                                temp_ctrl_som = 128
                            Else
                                If CurToolbarClick - LastTickA > CurToolbarClickTime * 6 Then
                                    temp_ctrl_som = 64
                                Else
                                    If CurToolbarClick - LastTickA > CurToolbarClickTime * 5 Then
                                        temp_ctrl_som = 32
                                    Else
                                        If CurToolbarClick - LastTickA > CurToolbarClickTime * 4 Then
                                            temp_ctrl_som = 16
                                        Else
                                            If CurToolbarClick - LastTickA > CurToolbarClickTime * 3 Then
                                                temp_ctrl_som = 8
                                            Else
                                                If CurToolbarClick - LastTickA > CurToolbarClickTime * 2 Then
                                                    temp_ctrl_som = 4
                                                Else
                                                    If CurToolbarClick - LastTickA > CurToolbarClickTime Then
                                                        temp_ctrl_som = 2
                                                    Else
                                                        temp_ctrl_som = 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            temp_shift_som = 0
                            PendingCount = temp_shift_som
                            HeaderHeight = temp_ctrl_som
                            LastTickC = CurToolbarClick
                        Else
                            ' With Shift, PendingCount is set to 12 and HeaderHeight is left
                            ' unchanged.
                            PendingCount = &HC
                        End If
                        HandleToolbarButton("BUTTON01")
                    End If
                Case Keys.Subtract, Keys.OemMinus
                    If GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON02")) Then
                        If Shift = 0 Then
                            ' The minus key mirrors the plus logic with its own LastTickB and
                            ' LastTickD, so timing on one key does not affect the other.
                            If CurToolbarClick - LastTickD > 100 Then
                                LastTickB = CurToolbarClick
                            End If
                            temp_ctrl_som = 1
                            If CurToolbarClick - LastTickB > CurToolbarClickTime * 7 Then
                                temp_ctrl_som = 128
                            Else
                                If CurToolbarClick - LastTickB > CurToolbarClickTime * 6 Then
                                    temp_ctrl_som = 64
                                Else
                                    If CurToolbarClick - LastTickB > CurToolbarClickTime * 5 Then
                                        temp_ctrl_som = 32
                                    Else
                                        If CurToolbarClick - LastTickB > CurToolbarClickTime * 4 Then
                                            temp_ctrl_som = 16
                                        Else
                                            If CurToolbarClick - LastTickB > CurToolbarClickTime * 3 Then
                                                temp_ctrl_som = 8
                                            Else
                                                If CurToolbarClick - LastTickB > CurToolbarClickTime * 2 Then
                                                    temp_ctrl_som = 4
                                                Else
                                                    If CurToolbarClick - LastTickB > CurToolbarClickTime Then
                                                        temp_ctrl_som = 2
                                                    Else
                                                        temp_ctrl_som = 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            temp_shift_som = 0
                            PendingCount = temp_shift_som
                            HeaderHeight = temp_ctrl_som
                            LastTickD = CurToolbarClick
                        Else
                            PendingCount = &HC
                        End If
                        HandleToolbarButton("BUTTON02")
                    End If
            End Select
        End If
        Select Case keycode
            Case Keys.L
                ' L triggers BUTTON303 whichever control has focus, once Parola_Ok holds.
                HandleToolbarButton("BUTTON303")
        End Select
        Select Case keycode
            Case Keys.Left

            Case Keys.F6
                ' The F6 and F7 actions run only when the matching menu items are visible.
                If MenuStrip2d.Items("BUTTON16").Visible Then HandleNavigationButton("BUTTON16")
            Case Keys.F7
                If MenuStrip2d.Items("BUTTON17").Visible Then HandleNavigationButton("BUTTON17")
            Case Keys.F8
                ' The F8 and F11 actions depend on the toolbar items being enabled, not just
                ' visible.
                If GetToolbarItemEnable(ToolStripVettore.Items("BUTTON08")) Then HandleToolbarButton("BUTTON08")
            Case Keys.F11
                If GetToolbarItemEnable(ToolStripVettore.Items("BUTTON09")) Then HandleToolbarButton("BUTTON09")
            Case Keys.F12
                If ToolStripVettore.Items("BUTTON20").Visible Then HandleToolbarButton("BUTTON20")
            Case Keys.OemBackslash
                ' Shift with backslash triggers BUTTON19 instead of BUTTON18, and both need the 2D
                ' chart to be visible.
                If Shift = 0 Then
                    If Is2dChartVisible() Then HandleNavigationButton("BUTTON18")
                Else
                    If Is2dChartVisible() Then HandleNavigationButton("BUTTON19")
                End If
            Case Keys.C
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If IsGridVisible() Then CopyGridToClipboard()
                End If
            Case Keys.V
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If IsGridVisible() Then
                        ' The paste runs in a fixed order: a pre-edit hook, the paste into the
                        ' grid, an update of the displayed vector from the interface, then a
                        ' post-edit hook.
                        PrimaDiModificaSu_Grid_New()
                        Grid_Incolla_Codice(Grid_New)
                        Aggiorna_vettore_visualizzato_dopo_modifica_da_interfaccia()
                        DopoModificaSu_Grid_New()
                    End If
                End If
        End Select
        ' Records when this key was handled, for the 200 ms check at the top of the next call.
        ScaleFactor = My.Computer.Clock.TickCount
    End Sub

End Class
End Namespace
