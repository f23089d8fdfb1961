' Shows one calibration array as a table in Grid_New, beside an optional 2D or 3D chart held in
' the SplitGridE2D and SplitGridE3d split containers. Every grid helper takes 1-based coordinates
' in which row 0 and column 0 stand for the headers, and translates them to the grid's zero-based
' rows and columns; VETTORE_VISUALIZZATO holds the displayed values and colours in the same
' coordinates. Per-form data comes from MelriZaCommonModule.FormStates(_currentIndex), and chart
' and grid visibility are mirrored into the CtrlWinClass record found by CtrlWinKey.
' VerificaBPUtili reads the header values to fold duplicate breakpoints, and leaves its choices in
' the ActiveRowIndex and SelectedColumnIndex fields.
Imports TalvaLor.CtrlWinClass
Imports DorroLio.NewDataSetTableAdapters
Imports ECTSCLibrary
Imports System.Drawing.Color
Imports CalneZa
Imports CalneZa.ECTConst
Imports ECTSCLibrary.KeyCommandCode
Imports CalneZa.EvneZa
Imports TalvaLor
Imports TalvaLor.Classe_3DRenderControl
Imports ECTSCLibrary2
Imports GallaNor.SharedVariables
Imports RemoteDeviceManagementInterface
Imports ECT3StateControl.Enums
Imports Nevron.Chart
Imports Nevron.Presentation
Imports ECT3StateControl.Classes
Imports App.DeviceStatus
Imports DialogService
Imports MenuChecks
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

#Region "Dichiarazione Variabili"


#End Region

#Region "Metodi"

    '12.05.02[§§§]
    Public Sub refreshGraphs()
        If Is2dChartVisible() Then

        ElseIf GetVisualizzazione3d() Then

        End If

    End Sub
    ''' <summary>
    ''' Opens or closes the 3D chart pane. The 2D and 3D charts never share the view: a request to
    ''' show 3D while the 2D pane is open changes nothing, so a caller must hide 2D first.
    ''' </summary>
    Private Sub Set3dChartVisible(ByVal b As Boolean)
        Dim dd As CtrlWinClass
        '13.06.01[§§§]
        Try
            ' If the control record cannot be looked up, the method logs the error and returns
            ' before touching any pane, so the panes and the record stay in step.
            dd = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        If b = True Then
            If Is2dChartVisible() = False Then

                Try
                    ' Panel2 holds the chart and Panel1 holds the grid. Panel1 follows the current
                    ' grid visibility, so a grid hidden earlier stays hidden when the chart opens.
                    SplitGridE3d.Panel2Collapsed = False
                    SplitGridE3d.Panel1Collapsed = Not IsGridVisible()
                    ' The chart is laid out on the opened pane (Mono sizes a collapsed pane to nothing).
                    LayoutChart3d(SplitGridE3d, EventArgs.Empty)
                    ' The record is only marked visible after the pane has opened and been laid
                    ' out; a failure in those steps is logged and leaves the flag unchanged.
                    dd.ThreeDChartIsVisible = True
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try


            End If
        Else

            ' Hiding needs no check on the 2D pane; the grid pane (Panel1) is left as it was.
            SplitGridE3d.Panel2Collapsed = True
            dd.ThreeDChartIsVisible = False

        End If
    End Sub

    '08.01.01[§§§]
    Public Function GetVisualizzazione3d() As Boolean
        ' The pane's collapsed state is the only record of whether 3D is shown here; no separate
        ' field is kept.
        Return Not SplitGridE3d.Panel2Collapsed
    End Function

    ''' <summary>
    ''' Same pattern as Set3dChartVisible for the 2D pane, plus a choice of plot type taken from the
    ''' toolbar.
    ''' </summary>
    Private Sub Set2dChartVisible(ByVal b As Boolean)
        Dim dd As CtrlWinClass
        Try
            dd = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try


        If b = True Then

            If GetVisualizzazione3d() = False Then
                Try
                    ' The splitter goes to half the height. Height / 2 is a Double that VB
                    ' converts back with banker's rounding, so a height of 301 gives 150.5 and a
                    ' distance of 150.
                    SplitGridE2D.SplitterDistance = SplitGridE2D.Height / 2 '23.06.01()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

                SplitGridE2D.Panel2Collapsed = False
                SplitGridE2D.Panel1Collapsed = Not IsGridVisible()

                ' Exactly one of BUTTON11, BUTTON13 and BUTTON12 picks the plot type. If none of
                ' them is selected, TwoDChartType keeps its previous value even though the pane is
                ' now open.
                If DSCM_Module.isSel(ToolStripVettore.Items.Item("BUTTON11")) Then
                    dd.TwoDChartType = ChartType.PlotCurve
                ElseIf DSCM_Module.isSel(ToolStripVettore.Items.Item("BUTTON13")) Then
                    dd.TwoDChartType = ChartType.PlotMultiAxis
                ElseIf DSCM_Module.isSel(ToolStripVettore.Items.Item("BUTTON12")) Then
                    dd.TwoDChartType = ChartType.PlotIstogram
                End If
            End If
        Else
            SplitGridE2D.Panel2Collapsed = True
            dd.TwoDChartType = ChartType.NoPlot
        End If
        ' Refresh runs on every path past the lookup, including a show request that was ignored
        ' because 3D was open.
        Refresh()
    End Sub

    '08.01.01()
    Private Function Is2dChartVisible() As Boolean
        ' As with the 3D pane, visibility is read straight from the pane's collapsed state.
        Return Not SplitGridE2D.Panel2Collapsed
    End Function

    '12.05.02[§§§]
    Public Sub SetToolStripVettore(ByVal visibile As Boolean)
        ToolStripVettore.Visible = visibile
    End Sub

    '11.05.03()
    Public Sub SetGridVisible(ByVal visibile As Boolean)
        ' The record is fetched first so that a failed lookup leaves the grid, the panes and
        ' GridIsVisible all untouched.
        Dim ddd As CtrlWinClass
        Try
            ddd = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        '12.06.01[§§§]
        Grid_New.Visible = visibile
        ' Only a chart pane that is currently open gets its grid half changed. A closed pane picks
        ' the grid state up later, when Set2dChartVisible or Set3dChartVisible reads
        ' IsGridVisible.
        If visibile Then
            If GetVisualizzazione3d() Then
                SplitGridE3d.Panel1Collapsed = False
            End If

            If Is2dChartVisible() Then
                SplitGridE2D.Panel1Collapsed = False
            End If

        Else
            If GetVisualizzazione3d() Then
                SplitGridE3d.Panel1Collapsed = True
            End If

            If Is2dChartVisible() Then
                SplitGridE2D.Panel1Collapsed = True
            End If

        End If


        ' The stored flag is written last, after the visible state has been applied.
        ddd.GridIsVisible = visibile

    End Sub
    '12.05.02[§§§]
    Private Function IsGridVisible() As Boolean

        Return Grid_New.Visible

    End Function

    '04.06.01[§§§]
    Private Function GetGridFont() As Font
        Return Grid_New.Font
    End Function

    '09.03.00[§§§]
    Private Function GetFirstVisibleRow() As Integer
        Dim i As Integer
        Try
            ' The result is 1-based, so a first displayed row at index 4 returns 5. With no
            ' displayed rows the grid reports -1, which gives 0, the same value returned after an
            ' exception.
            i = Grid_New.FirstDisplayedScrollingRowIndex + 1
        Catch ex As Exception
            ' code thats executed when an error occured
            SuperDebugPrint(ex.Message)
            ' 0 is the failure value, and no real 1-based row number ever equals it.
            i = 0
        End Try
        GetFirstVisibleRow = i
    End Function

    '08.06.00[§§§]
    Public Sub SetGridTopRow(Optional ByVal riga As Integer = -1)
        ' riga is 1-based, matching GetFirstVisibleRow; the default of -1 instead scrolls the
        ' current cell's row to the top.
        If riga >= 0 Then
            Try
                ' For riga = 7 the grid scrolls to row index 6. Values the grid rejects, such as 0
                ' (index -1) or a row past the end, are logged and the scroll position is left as
                ' it was.
                Grid_New.FirstDisplayedScrollingRowIndex = riga - 1
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Else
            Try
                ' With no current cell, CurrentCell is Nothing; the resulting exception is logged
                ' and nothing scrolls.
                Grid_New.FirstDisplayedScrollingRowIndex() = Grid_New.CurrentCell.RowIndex
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Writes one value into the grid at 1-based (i, k), with 0 meaning a header. Row 0 is the
    ''' column-header axis, using breakpoint 1's scaling, data row and column prefix. Column 0 is
    ''' the row-header axis, using breakpoint 2. Any other cell is a value, using the "Var_" columns
    ''' of the values row. The corner (0, 0) takes the breakpoint 1 branch.
    ''' </summary>
    Private Sub UpdateCalibrationCell(ByVal i As Integer, ByVal k As Integer, ByVal valore As Double)
        '
        Dim valoremin As Double
        Dim valoremax As Double
        Dim min_max_VariableMinValue As ULong
        Dim min_max_VariableMaxValue As ULong

        Dim minStr As String
        Dim maxStr As String
        Dim Apice As String
        Dim valore_da_visualizzare As Double 'Dichiarazione variabile 
        Dim SplitBpPrefix As String 'Dichiarazione variabile 
        Dim SplitDataRow As DataRow
        Dim Scca As GallaNor.ScaleConverter = New GallaNor.ScaleConverter

        '12.09.00[§§§]il valore da visualizzare va calcolato in maniera
        'diversa a seconda se si tratta di valore del vettore oppure di una BP.
        If i = 0 Then

            Scca = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScaling1Object
            SplitDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
            SplitBpPrefix = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp1Prefix

        ElseIf k = 0 Then
            'UPGRADESCALEADDING
            Scca = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScaling2Object
            SplitDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
            SplitBpPrefix = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp2Prefix


        Else
            'UPGRADESCALEADDING
            Scca = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScalingVObject
            SplitDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
            SplitBpPrefix = "Var_"

        End If


        ' The display rule depends on the array's Type, which is always read from the values data
        ' row whatever axis is being written.
        Select Case CInt(MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Item("Type"))
            Case 7, 8, 67, 68

                If i = 0 Then
                    'ma è una bp del vettore
                    'UPGRADESCALEADDING
                    If (k = GetColumnCount2()) Then
                        ' For breakpoint types 7, 8, 67 and 68 each column header carries an
                        ' interval tooltip. Its lower bound comes from GetScaledCellValues for the
                        ' header to the left (k - 1). At k = GetColumnCount2() it comes instead
                        ' from the minimum that MinMaxIngCalcolato computes from the breakpoint's
                        ' scaling, size, sign and ELFVarType.
                        MinMaxIngCalcolato(Scca, MessageBoxHelper.GetDataSize(SplitDataRow), 0, SplitDataRow.Item("Signed"), CByte(SplitDataRow.Item("ELFVarType")) = 3, valoremin, valoremax, min_max_VariableMinValue, min_max_VariableMaxValue)
                        valore_da_visualizzare = valoremin
                    Else
                        GetScaledCellValues(0, k - 1, valoremin, valoremax, min_max_VariableMinValue, min_max_VariableMaxValue)
                        valore_da_visualizzare = valoremin
                    End If
                    ' Both bounds use the same Format column, named by the prefix plus "Format",
                    ' so the header text and the tooltip's upper bound agree.
                    minStr = Trim(FORMATTA_VALORE(valore_da_visualizzare, SplitDataRow.Item(SplitBpPrefix + "Format")))
                    maxStr = Trim(FORMATTA_VALORE(valore, SplitDataRow.Item(SplitBpPrefix + "Format")))

                    Apice = ""

                    ' The first interval opens with "[" and the rest with "]". If the bounds
                    ' format as "0" and "10", k = 1 gives the tooltip "[0 , 10]" and any later k
                    ' gives "]0 , 10]"; the header itself shows only "10".
                    If k = 1 Then
                        Apice = "["
                    Else
                        Apice = "]"
                    End If

                    SetHeaderText(0, k, maxStr, Apice & minStr & " , " & maxStr & "]")
                Else 'sono nella variale .. devo determinare se è minimo o massimo

                    'UPGRADESCALEADDING
                    If (k = 0) Then
                        'lo scaling è quello della bp 2
                        If i = GetRowCount2() Then
                            ' Mirror of the column case for row headers (k = 0): the lower bound
                            ' comes from row i - 1, or from the computed minimum when i =
                            ' GetRowCount2().
                            MinMaxIngCalcolato(Scca, MessageBoxHelper.GetDataSize(SplitDataRow), 0, SplitDataRow.Item("Signed"), CByte(SplitDataRow.Item("ELFVarType")) = 3, valoremin, valoremax, min_max_VariableMinValue, min_max_VariableMaxValue)
                            valore_da_visualizzare = valoremin
                        Else
                            GetScaledCellValues(i - 1, k, valoremin, valoremax, min_max_VariableMinValue, min_max_VariableMaxValue)
                            valore_da_visualizzare = valoremin

                        End If

                        minStr = Trim(FORMATTA_VALORE(valore_da_visualizzare, SplitDataRow.Item(SplitBpPrefix + "Format")))
                        maxStr = Trim(FORMATTA_VALORE(valore, SplitDataRow.Item(SplitBpPrefix + "Format")))

                        Apice = ""

                        If i = 1 Then
                            Apice = "["
                        Else
                            Apice = "]"
                        End If


                        SetHeaderText(i, 0, maxStr, Apice & minStr & " , " & maxStr & "]")

                    Else

                        ' Value cells of these types get only formatted text, with no interval
                        ' tooltip.
                        SetHeaderText(i, k, FORMATTA_VALORE(valore, SplitDataRow.Item(SplitBpPrefix + "Format")), "")

                    End If


                End If

            ' For types 72 to 75 only the values are formatted; breakpoint headers show valore
            ' through CStr, unformatted.
            Case 72 To 75

                If SplitBpPrefix = "Var_" Then
                    SetHeaderText(i, k, FORMATTA_VALORE(valore, SplitDataRow.Item(SplitBpPrefix + "Format")), "")
                Else
                    SetHeaderText(i, k, CStr(valore), "")
                End If

            Case Else

                ' All other types format every cell with the chosen Format column and give no
                ' tooltip.
                SetHeaderText(i, k, FORMATTA_VALORE(valore, SplitDataRow.Item(SplitBpPrefix + "Format")), "")

        End Select

    End Sub


    '21.02.03()
    Private Sub ApplyCellColors()

        Dim iR As Integer
        Dim iC As Integer
        ' The bounds run up to the counts inclusive because index 0 is the header, so data rows
        ' 1..N map to grid rows 0..N-1.
        For iR = 0 To GetRowCount()
            For iC = 0 To GetColumnCount()

                ' The corner (0, 0) gets no colour at all.
                If iR = 0 And iC = 0 Then
                Else
                    If iR = 0 Or iC = 0 Then
                        ' Header cells are coloured in both the colour array and the grid. Value
                        ' cells are only recorded in the array, so their grid colour is not
                        ' changed here.
                        VETTORE_VISUALIZZATO.Vettore_colori(0, iR, iC) = COLORE_INTESTAZIONI
                        SetHeaderForeColor(Grid_New, iR, iC, Color.Black)
                        SetHeaderBackColor(Grid_New, iR, iC, COLORE_INTESTAZIONI)
                    Else
                        VETTORE_VISUALIZZATO.Vettore_colori(0, iR, iC) = COLORE_VALORI
                    End If
                End If
            Next iC
        Next iR

    End Sub


    '21.02.03()
    Private Sub ResetDefaultValues()
        Dim iC As Integer
        Dim iR As Integer
        ' Only plane 0 of the default and displayed arrays is cleared, over the bounds reported
        ' for indices 2 and 3.
        For iR = 0 To VETTORE_VISUALIZZATO.UBound_vettore_default(2)
            For iC = 0 To VETTORE_VISUALIZZATO.UBound_vettore_default(3)

                VETTORE_VISUALIZZATO.Vettore_default(0, iR, iC) = 0
                VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iR, iC) = 0

            Next iC
        Next iR
    End Sub

    '30.05.01()
    Private Sub UpdateRowHeights()

        Dim i As Integer
        '14.05.01()
        Grid_New.ColumnHeadersHeight = ChartPadding + 3 '30.05.01()
        For i = 0 To Grid_New.Rows.Count - 1
            Grid_New.Rows(i).Height = ChartPadding
        Next i

    End Sub


    ''' <summary>
    ''' Writes header or cell text at 1-based (lRiga, lColonna), where 0 selects the header row or
    ''' header column. Text and tooltip are assigned only when they differ from what is there. An
    ''' empty tooltip leaves any existing tooltip in place, so a tooltip cannot be cleared through
    ''' this method.
    ''' </summary>
    Private Sub SetHeaderText(ByVal lRiga As Integer, ByVal lColonna As Integer, ByVal testoInCella As String, Optional ByVal tooltip As String = "")
        '
        '
        'Aggiornamento Topleft
        Select Case lRiga
            ' Row 0 addresses the column headers, which need at least one column; the corner lives
            ' on the grid's TopLeftHeaderCell.
            Case 0
                'Riga superiore
                If Grid_New.Columns.Count > 0 Then
                    Select Case lColonna
                        Case 0
                            'sono in topleft
                            If (CType(Grid_New.TopLeftHeaderCell.Value, String) <> testoInCella) Then
                                Grid_New.TopLeftHeaderCell.Value = testoInCella
                            End If
                            If tooltip <> "" Then
                                If Grid_New.TopLeftHeaderCell.ToolTipText <> tooltip Then
                                    Grid_New.TopLeftHeaderCell.ToolTipText = tooltip
                                End If
                            End If
                        Case Else
                            ' Column k maps to Columns(k - 1). Only an empty collection is
                            ' guarded, so an index past the end raises the grid collection's
                            ' ArgumentOutOfRangeException.
                            If (Grid_New.Columns(lColonna - 1).HeaderText <> testoInCella) Then
                                Grid_New.Columns(lColonna - 1).HeaderText = testoInCella
                            End If
                            If tooltip <> "" Then
                                If Grid_New.Columns(lColonna - 1).ToolTipText <> tooltip Then
                                    Grid_New.Columns(lColonna - 1).ToolTipText = tooltip
                                End If
                            End If
                    End Select
                End If
            Case Else
                'Riga inferiore
                If Grid_New.Rows.Count > 0 Then

                    Select Case lColonna
                        Case 0
                            ' Any row above 0 maps to Rows(lRiga - 1), and column 0 of that row is
                            ' the row's HeaderCell.
                            If (CType(Grid_New.Rows(lRiga - 1).HeaderCell.Value, String) <> testoInCella) Then
                                Grid_New.Rows(lRiga - 1).HeaderCell.Value = testoInCella
                            End If
                            If tooltip <> "" Then
                                If Grid_New.Rows(lRiga - 1).HeaderCell.ToolTipText <> tooltip Then
                                    Grid_New.Rows(lRiga - 1).HeaderCell.ToolTipText = tooltip
                                End If
                            End If
                        Case Else
                            If (CType(Grid_New.Rows(lRiga - 1).Cells(lColonna - 1).Value, String) <> testoInCella) Then
                                Grid_New.Rows(lRiga - 1).Cells(lColonna - 1).Value() = testoInCella
                            End If
                            If tooltip <> "" Then
                                If Grid_New.Rows(lRiga - 1).Cells(lColonna - 1).ToolTipText <> tooltip Then
                                    Grid_New.Rows(lRiga - 1).Cells(lColonna - 1).ToolTipText = tooltip
                                End If
                            End If

                    End Select
                End If
        End Select
    End Sub
    '14.06.02()
    Private Function GetColumnCount() As Integer
        ' Header columns are not counted, so this count equals the highest 1-based column index.
        GetColumnCount = Grid_New.Columns.Count
    End Function
    '14.06.02()
    Private Function GetRowCount() As Integer
        GetRowCount = Grid_New.Rows.Count
    End Function

    '13.01.04()
    Public Sub SetGridRowForeColor(ByVal Riga As Integer, ByVal Colore As System.Drawing.Color, ByVal FirstColumn As Integer)
        Dim i As Integer
        ' Riga must lie in 1..Rows.Count, otherwise nothing happens.
        If Riga > 0 And Grid_New.Rows.Count > 0 And Riga <= Grid_New.Rows.Count Then

            ' FirstColumn is clamped up to 1; a value above the column count makes the loop run
            ' zero times.
            If FirstColumn < 1 Then
                FirstColumn = 1
            End If

            ' With 5 columns and FirstColumn = 3, cells 2, 3 and 4 of the row are recoloured; only
            ' cells whose colour differs are assigned.
            For i = FirstColumn To Grid_New.Columns.Count
                If Grid_New.Rows(Riga - 1).Cells(i - 1).Style.ForeColor <> Colore Then
                    '01.07.01()
                    Grid_New.Rows(Riga - 1).Cells(i - 1).Style.ForeColor = Colore
                End If
            Next i
        End If

    End Sub
    '13.01.04()
    Public Sub SetGridColForeColor(ByVal Colonna As Integer, ByVal Colore As System.Drawing.Color, ByVal FirstRow As Integer)
        Dim i As Integer
        ' Column counterpart of SetGridRowForeColor: Colonna must lie in 1..Columns.Count, and
        ' rows from FirstRow (at least 1) to the last row are recoloured.
        If Colonna > 0 And Grid_New.Columns.Count > 0 And Colonna <= Grid_New.Columns.Count Then

            If FirstRow < 1 Then
                FirstRow = 1
            End If
            For i = FirstRow To Grid_New.Rows.Count
                If Grid_New.Rows(i - 1).Cells(Colonna - 1).Style.ForeColor <> Colore Then
                    Grid_New.Rows(i - 1).Cells(Colonna - 1).Style.ForeColor = Colore
                End If
            Next i
        End If

    End Sub

#End Region

#Region "Funzioni"

    ''' <summary>
    ''' Folds duplicate breakpoints: every later row (column) whose header equals that of row 1
    ''' (column 1) takes over, the rows (columns) before it are hidden or greyed, and their values
    ''' are overwritten with its values. When NextIndex is 0 duplicates are hidden; otherwise they
    ''' stay visible in light grey while the kept ones are black.
    ''' </summary>
    Public Sub VerificaBPUtili()
        'Routine che verifica quali BP utilizzare partendo dalle bp 0
        '

        Dim iR As Integer
        Dim iC As Integer
        Dim iRb As Integer
        Dim iCb As Integer

        Dim tmpCriterio As Integer
        Dim dr As DataRow
        Dim tmp As Integer

        ' Nothing is folded for shared-axis, virtual-breakpoint or equi-spaced arrays, and
        ' ActiveRowIndex and SelectedColumnIndex are left untouched for them.
        If MelriZaCommonModule.FormStates(_currentIndex).CalibrationSharedAxesBased Then Exit Sub
        If MelriZaCommonModule.FormStates(_currentIndex).VirtualBP Then Exit Sub
        dr = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow


        'se è un breakpoint fissato è inutile eseguire la verifica
        If CBool(dr.Item("EquiSpaced")) Then Exit Sub

        ' SelectedColumnIndex is set to 1 before the row pass because that pass uses it as the
        ' first column to recolour.
        ActiveRowIndex = 1 'Inizialmente setto che la prima riga è la numero 1.

        SelectedColumnIndex = 1 'Inizialmente setto che la prima colonna è la numero 1.

        ' The row pass compares every row header (column 0) against row 1's header, not against
        ' the previous row.
        tmpCriterio = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, 1, 0) 'Prendo il valore della cella valori.

        SetRowVisible(1, True)

        If MelriZaCommonModule.NextIndex = 0 Then
            SetRowVisible(1, True)
        Else
            SetGridRowForeColor(1, Color.Black, 1)
        End If

        tmp = GetRowCount()
        If tmp > 0 Then

            'Inizializzo a -1 perche’ se trovo BP
            'in piu’ di 3 setto il valore trovato.
            ActiveRowIndex = -1 'Inizializzo a -1

            ' With row headers 0, 0, 0, 5 and NextIndex = 0, rows 1 and 2 are hidden, row 3 stays
            ' visible and becomes ActiveRowIndex, row 4 is shown, and rows 1 and 2 receive row 3's
            ' values.
            For iR = 2 To tmp

                If VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iR, 0) = tmpCriterio Then ' Controllo le cose visualizzate.

                    If MelriZaCommonModule.NextIndex = 0 Then
                        SetRowVisible(iR - 1, False)
                        SetRowVisible(iR, True)
                    Else
                        SetGridRowForeColor(iR - 1, Color.LightGray, SelectedColumnIndex)
                        SetGridRowForeColor(iR, Color.Black, SelectedColumnIndex)
                    End If
                    ActiveRowIndex = iR

                    'Qui siamo nel punto in cui notiamo che la riga e’ uguale alla precedente
                    'eseguo il controllo sulle varie colonne e metto uguale quelle che sono uguali,
                    'quelle che sono diverse le metto differenti.
                    '
                    For iRb = 1 To iR - 1
                        'Qua controllo le varie colonne.
                        'Se trovo che sono la stessa metto a new i due valori delle bp.
                        For iCb = 1 To GetColumnCount()
                            ' Each earlier row is overwritten cell by cell, and only cells that
                            ' differ are written and redisplayed.
                            If VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iCb) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iR, iCb) Then
                            Else
                                VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iCb) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iR, iCb)
                                UpdateCellDisplay(iRb, iCb, False)

                            End If
                        Next iCb
                    Next iRb

                Else
                    'Qua trovo due bp che potevano sembrare uguali ma non lo sono.
                    If MelriZaCommonModule.NextIndex = 0 Then

                        SetRowVisible(iR, True)
                    Else
                        SetGridRowForeColor(iR, Color.Black, SelectedColumnIndex)
                    End If

                End If
            Next iR

            ' -1 marks that no duplicate was found, in which case row 1 stays the active row.
            If ActiveRowIndex = -1 Then
                ActiveRowIndex = 1
            End If

            ' The active row's header is only redrawn when the values row has a BreakPoint2_Count
            ' column.
            If dr.Table.Columns.Contains("BreakPoint2_Count") Then
                UpdateCellDisplay(ActiveRowIndex, 0, True)

            End If

        End If


        'fino a qui ho verificato quali erano le righe uguali, adesso controllo quali sono le colonne uguali.
        'stessa cosa ( se ci sono tre o più BP uguali devo trovare
        'il masssimo e metterla visibile).
        '

        tmpCriterio = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, 0, 1)

        ' Greying in the column pass starts at ActiveRowIndex, so rows above the kept row keep
        ' their colour.
        If MelriZaCommonModule.NextIndex = 0 Then
            SetColumnVisible(1, True)
        Else
            SetGridColForeColor(1, Color.Black, ActiveRowIndex)
        End If

        tmp = GetColumnCount()
        If tmp > 0 Then
            ' The column pass follows the same rules as the row pass, using the column headers in
            ' row 0 and keeping the last column whose header matches column 1.
            SelectedColumnIndex = -1
            For iC = 2 To tmp
                'per trovare le colonne uguali le devo confrontare con la 1 riga.
                If VETTORE_VISUALIZZATO.Vettore_visualizzato(0, 0, iC) = tmpCriterio Then
                    'sono uguali

                    If MelriZaCommonModule.NextIndex = 0 Then
                        SetColumnVisible(iC - 1, False)
                        SetColumnVisible(iC, True)
                    Else
                        SetGridColForeColor(iC - 1, Color.LightGray, ActiveRowIndex)
                        SetGridColForeColor(iC, Color.Black, ActiveRowIndex)
                    End If
                    SelectedColumnIndex = iC

                    'Qui siamo nel punto in cui notiamo che la colonna è uguale alla precedente
                    'eseguo il controllo sulle varie colonne e metto uguale quelle che sono uguali,
                    'quelle che sono diverse le metto differenti.
                    '
                    For iCb = 1 To iC - 1

                        'Qua controllo le varie righe.
                        'Se trovo che sono la stessa metto a new i due valori delle bp.
                        For iRb = 1 To GetRowCount()
                            ' Copies column iC into every earlier column, touching only the cells
                            ' that differ.
                            If VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iCb) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iC) Then
                            Else
                                VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iCb) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, iRb, iC)
                                UpdateCellDisplay(iRb, iCb, False)
                            End If
                        Next iRb
                    Next iCb
                Else
                    'Qua trovo due bp che potevano sembrare uguali ma non lo sono.

                    If MelriZaCommonModule.NextIndex = 0 Then
                        SetColumnVisible(iC, True)
                    Else
                        SetGridColForeColor(iC, Color.Black, ActiveRowIndex)
                    End If
                End If
            Next iC

            If SelectedColumnIndex = -1 Then
                SelectedColumnIndex = 1
            End If

            ' The kept column's header is always redrawn, even when no duplicate was found.
            UpdateCellDisplay(0, SelectedColumnIndex, True)


            ' Types 8 and 68 also redraw every row and column header. This only runs when the grid
            ' has at least one column.
            Select Case CInt(dr.Item("Type"))
                Case 8, 68

                    For iR = 1 To GetRowCount()
                        UpdateCellDisplay(iR, 0, True)
                    Next iR
                    For iC = 1 To GetColumnCount()
                        UpdateCellDisplay(0, iC, True)
                    Next iC
            End Select

        End If

        dr = Nothing


        Dim min1 As Integer
        Dim max2 As Integer


        ' The current cell is then pushed to at least (GetRowCount2(), GetColumnCount2()). For
        ' example, a current cell at (1, 4) with those values at 3 and 2 moves to (3, 4).
        GetCurrentCell(min1, max2)

        If min1 < GetRowCount2() And max2 < GetColumnCount2() Then


            SetCurrentCell(GetRowCount2(), GetColumnCount2())


        ElseIf min1 < GetRowCount2() Then


            SetCurrentCell(GetRowCount2(), max2)

        ElseIf max2 < GetColumnCount2() Then


            SetCurrentCell(min1, GetColumnCount2())

        End If


    End Sub

    '24.07.00()
    Private Sub SetRowVisible(ByVal Riga As Integer, ByVal b As Boolean)
        ' Rows are 1-based; 0 or a negative row is ignored.
        If Riga > 0 And Grid_New.Rows.Count > 0 Then
            Grid_New.Rows(Riga - 1).Visible = b
        End If

    End Sub

    '24.07.00()
    Private Sub SetColumnVisible(ByVal colonna As Integer, ByVal b As Boolean)
        If colonna > 0 And Grid_New.Columns.Count > 0 Then
            Grid_New.Columns(colonna - 1).Visible = b
        End If
    End Sub

    '19.07.00()
    Private Function IsRowVisible(ByVal Riga As Integer) As Boolean
        ' Unlike SetRowVisible there is no guard, so Riga must already lie in 1..Rows.Count.
        IsRowVisible = Grid_New.Rows(Riga - 1).Visible
    End Function

    '19.07.00()
    Private Function IsColumnVisible(ByVal colonna As Integer) As Boolean
        IsColumnVisible = Grid_New.Columns(colonna - 1).Visible
    End Function

    '12.03.00[§§§]
    Private Sub UpdateToolbarVisibility()
        '******************Gestione Read Only****************
        '13.02.00()
        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON01"), (Not MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag And Not MelriZaCommonModule.FormStates(_currentIndex).Frozen))
        ' BUTTON01 to BUTTON03 are shown only when the form is neither read-only nor frozen.
        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON02"), (Not MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag And Not MelriZaCommonModule.FormStates(_currentIndex).Frozen))
        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON03"), (Not MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag And Not MelriZaCommonModule.FormStates(_currentIndex).Frozen))

        ' BUTTON03 is always disabled here, whether or not it is shown.
        SetToolbarItemEnable(ToolStripVettore.Items.Item("BUTTON03"), False)

        ' BUTTON23 is shown in every state.
        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON23"), True)

    End Sub
    '12.03.00[§§§]
    Private Sub SetAnimationVisible(ByVal b As Boolean)

        ' The flag is stored before the toolbar changes. BUTTON201 is shown and hidden together
        ' with BUTTON20.
        animation_activeVar = b

        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON20"), b)
        'impongo spazio vuoto
        SetToolbarItemVisibility(ToolStripVettore.Items.Item("BUTTON201"), b)

    End Sub
    '12.03.00[§§§]
    Private Sub SetAnimationRequested(ByVal b As Boolean)
        ' The stored flag and the selected state of BUTTON20 are always set together, so the two
        ' cannot disagree through this method.
        animation_requested = b
        If b Then
            DSCM_Module.sel01(ToolStripVettore.Items.Item("BUTTON20"))
        Else
            DSCM_Module.desel01(ToolStripVettore.Items.Item("BUTTON20"))
        End If
    End Sub
#End Region

End Class
End Namespace
