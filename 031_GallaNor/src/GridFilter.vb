''' <summary>
''' Works on the grid of a calibration map (a calibration window's grid): row 0 holds the breakpoints
''' of axis 1 and column 0 those of axis 2, so cell (row, column) is the value at breakpoints (bp2, bp1),
''' both 1-based; 0 means none.
''' </summary>
Public Class GridFilter

    ''' <summary>Set by the editor when the map has a single row or column.</summary>
    Public Property ProtonicReversal As Boolean

    ''' <summary>The grid of the window that this filter works on.</summary>
    Public ReadOnly Grid As DataGridView

    ''' <summary>
    ''' The filter keeps only this reference and stores no cells or headers of its own, so every
    ''' method below reads and writes the grid control directly.
    ''' </summary>
    Public Sub New(ByVal grid As DataGridView)
        Me.Grid = grid
    End Sub

    ''' <summary>Sets bp2Count rows and bp1Count columns beside the axes' row and column; info is the corner header's text.</summary>
    Public Sub SetBPsCount(ByVal bp2Count As Integer, ByVal bp1Count As Integer, ByVal info As String)
        ' A negative count leaves the grid unchanged. For SetBPsCount(3, 4, "x") the grid gets 5
        ' columns (0 to 4) and 4 rows (0 to 3), with column 0 and row 0 holding the axes'
        ' breakpoints.
        If bp1Count < 0 OrElse bp2Count < 0 Then Exit Sub
        Grid.ColumnCount = bp1Count + 1
        ' Every column, old or new, is made not sortable, because clicking a header to sort would
        ' reorder the rows and break the link between row index and bp2.
        For Each col As DataGridViewColumn In Grid.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        ' Rows are set after the columns, so ColumnCount is already at least 1 when they are
        ' added.
        Grid.RowCount = bp2Count + 1
        Grid.TopLeftHeaderCell.Value = info
    End Sub

    ''' <summary>
    ''' After this no cell passes ValidCell, so the cell methods do nothing and return "" until
    ''' SetBPsCount runs again.
    ''' </summary>
    Public Sub ClearAll()
        Grid.Rows.Clear()
        Grid.Columns.Clear()
    End Sub

    ''' <summary>
    ''' This bounds check is shared by the cell methods. Row 0 and column 0, the axes, count as
    ''' valid here, unlike in the header and visibility methods, which start at 1.
    ''' </summary>
    Private Function ValidCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return row >= 0 AndAlso row < Grid.RowCount AndAlso col >= 0 AndAlso col < Grid.ColumnCount
    End Function

    Public Function GetCelltext(ByVal row As Integer, ByVal col As Integer) As String
        If Not ValidCell(row, col) Then Return ""
        ' An empty cell gives "" rather than Nothing. CStr converts a non-string value, so a
        ' Double 1.5 reads as "1.5" in the current culture.
        Return CStr(If(Grid.Rows(row).Cells(col).Value, ""))
    End Function

    ''' <summary>
    ''' The value and the tooltip are written together, so an empty toolTip clears any earlier
    ''' tooltip of that cell.
    ''' </summary>
    Public Sub SetCelltext(ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal toolTip As String)
        If Not ValidCell(row, col) Then Exit Sub
        Grid.Rows(row).Cells(col).Value = text
        Grid.Rows(row).Cells(col).ToolTipText = toolTip
    End Sub

    Public Sub SetCellToolTipText(ByVal row As Integer, ByVal col As Integer, ByVal text As String)
        If ValidCell(row, col) Then Grid.Rows(row).Cells(col).ToolTipText = text
    End Sub

    Public Sub SetFilteredCellBackColor(ByVal row As Integer, ByVal col As Integer, ByVal color As Color)
        ' The colour goes into the cell's own Style, which takes precedence over the row and
        ' column default styles of the grid.
        If ValidCell(row, col) Then Grid.Rows(row).Cells(col).Style.BackColor = color
    End Sub

    Public Sub SetFilteredCellForeColor(ByVal row As Integer, ByVal col As Integer, ByVal color As Color)
        If ValidCell(row, col) Then Grid.Rows(row).Cells(col).Style.ForeColor = color
    End Sub

    ''' <summary>Every cell of breakpoint bp2 (a row) in the colour.</summary>
    Public Sub SetAllBp1CellOfBp2ForeColor(ByVal bp2 As Integer, ByVal color As Color)
        ' The loop includes column 0, which is the axis-2 breakpoint cell of that row. An
        ' out-of-range bp2 changes nothing, because each call is checked by ValidCell.
        For col As Integer = 0 To Grid.ColumnCount - 1
            SetFilteredCellForeColor(bp2, col, color)
        Next
    End Sub

    ''' <summary>Every cell of breakpoint bp1 (a column) in the colour.</summary>
    Public Sub SetAllBp2CellOfBp1ForeColor(ByVal bp1 As Integer, ByVal color As Color)
        ' The loop includes row 0, which is the axis-1 breakpoint cell of that column.
        For row As Integer = 0 To Grid.RowCount - 1
            SetFilteredCellForeColor(row, bp1, color)
        Next
    End Sub

    Public Sub SetBp1ForeColor(ByVal bp1 As Integer, ByVal color As Color)
        ' This colours the column header, not the cells. Column 0 is excluded, so bp1 runs from 1
        ' to ColumnCount - 1.
        If bp1 >= 1 AndAlso bp1 < Grid.ColumnCount Then Grid.Columns(bp1).HeaderCell.Style.ForeColor = color
    End Sub

    ''' <summary>The headers of the object's breakpoints lose their selection colour.</summary>
    Public Sub AzzeraColoreBpSelezionato(ByVal objectIndex As Integer)
        ' Every column and row header is reset, including the axes'. Color.Empty makes each header
        ' take its back colour from the inherited header style again.
        For Each col As DataGridViewColumn In Grid.Columns
            col.HeaderCell.Style.BackColor = Color.Empty
        Next
        For Each row As DataGridViewRow In Grid.Rows
            row.HeaderCell.Style.BackColor = Color.Empty
        Next
    End Sub

    Public Function GetBp1HeaderText(ByVal bp1 As Integer) As String
        ' Indices outside 1 to count - 1 give "" or do nothing, so the headers of the axes' column
        ' and row are not reachable here.
        If bp1 < 1 OrElse bp1 >= Grid.ColumnCount Then Return ""
        Return Grid.Columns(bp1).HeaderText
    End Function
    Public Sub SetBp1HeaderText(ByVal bp1 As Integer, ByVal text As String)
        If bp1 >= 1 AndAlso bp1 < Grid.ColumnCount Then Grid.Columns(bp1).HeaderText = text
    End Sub
    Public Function GetBp2HeaderText(ByVal bp2 As Integer) As String
        If bp2 < 1 OrElse bp2 >= Grid.RowCount Then Return ""
        ' A row header has no HeaderText property, so its text is kept as the header cell's Value.
        ' An unset value reads as "".
        Return CStr(If(Grid.Rows(bp2).HeaderCell.Value, ""))
    End Function
    Public Sub SetBp2HeaderText(ByVal bp2 As Integer, ByVal text As String)
        If bp2 >= 1 AndAlso bp2 < Grid.RowCount Then Grid.Rows(bp2).HeaderCell.Value = text
    End Sub

    Public Function GetBp1IsVisible(ByVal bp1 As Integer) As Boolean
        Return bp1 >= 1 AndAlso bp1 < Grid.ColumnCount AndAlso Grid.Columns(bp1).Visible
    End Function
    Public Sub SetBp1Visible(ByVal bp1 As Integer, ByVal visible As Boolean)
        If bp1 >= 1 AndAlso bp1 < Grid.ColumnCount Then Grid.Columns(bp1).Visible = visible
    End Sub
    Public Function GetBp2IsVisible(ByVal bp2 As Integer) As Boolean
        Return bp2 >= 1 AndAlso bp2 < Grid.RowCount AndAlso Grid.Rows(bp2).Visible
    End Function
    Public Sub SetBp2Visible(ByVal bp2 As Integer, ByVal visible As Boolean)
        If bp2 >= 1 AndAlso bp2 < Grid.RowCount Then
            ' DataGridView does not let the row of the current cell become invisible, so the
            ' current cell is cleared before its row is hidden.
            If Not visible AndAlso Grid.CurrentCell IsNot Nothing AndAlso Grid.CurrentCell.RowIndex = bp2 Then Grid.CurrentCell = Nothing
            Grid.Rows(bp2).Visible = visible
        End If
    End Sub
    ''' <summary>
    ''' Displayed is True only while the column or row is inside the scrolled view, so a visible
    ''' breakpoint that is scrolled away gives False.
    ''' </summary>
    Public Function GetBp1IsDisplayed(ByVal bp1 As Integer) As Boolean
        Return bp1 >= 1 AndAlso bp1 < Grid.ColumnCount AndAlso Grid.Columns(bp1).Displayed
    End Function
    Public Function GetBp2IsDisplayed(ByVal bp2 As Integer) As Boolean
        Return bp2 >= 1 AndAlso bp2 < Grid.RowCount AndAlso Grid.Rows(bp2).Displayed
    End Function

    Public Function GetFirstDisplayedBp1() As Integer
        ' The raw grid index is returned, so it can be 0, the axes' column, or -1 when no column
        ' is displayed.
        Return Grid.FirstDisplayedScrollingColumnIndex
    End Function
    Public Sub SetFirstDisplayedBp1(ByVal bp1 As Integer)
        ' Setting the first displayed column to a hidden one raises an exception in DataGridView,
        ' so only a visible column is scrolled to.
        If bp1 >= 1 AndAlso bp1 < Grid.ColumnCount AndAlso Grid.Columns(bp1).Visible Then Grid.FirstDisplayedScrollingColumnIndex = bp1
    End Sub
    Public Function GetFirstDisplayedBp2() As Integer
        Return Grid.FirstDisplayedScrollingRowIndex
    End Function
    Public Sub SetFirstDisplayedBp2(ByVal bp2 As Integer)
        If bp2 >= 1 AndAlso bp2 < Grid.RowCount AndAlso Grid.Rows(bp2).Visible Then Grid.FirstDisplayedScrollingRowIndex = bp2
    End Sub

    ''' <summary>The current cell's breakpoints (1-based; its row and column); 0 and 0 when there is none.</summary>
    Public Sub GetCurrentCellBPsIndexes(ByRef bp2 As Integer, ByRef bp1 As Integer)
        ' Raw indices are returned, so a current cell in row 0 gives bp2 = 0, the same as when
        ' there is no cell.
        If Grid.CurrentCell Is Nothing Then
            bp1 = 0
            bp2 = 0
        Else
            bp1 = Grid.CurrentCell.ColumnIndex
            bp2 = Grid.CurrentCell.RowIndex
        End If
    End Sub

    Public Sub SetCurrentCellCoordinates(ByVal objectIndex As Integer, ByVal bp2 As Integer, ByVal bp1 As Integer)
        ' This forwards to SetCurrentCellByBPs, so the same range and visibility checks apply.
        SetCurrentCellByBPs(bp2, bp1)
    End Sub

    Public Sub SetCurrentCellByBPs(ByVal bp2 As Integer, ByVal bp1 As Integer)
        ' A cell in a hidden row or column cannot become current, so such breakpoints, like
        ' out-of-range ones, leave the current cell as it is.
        If ValidCell(bp2, bp1) AndAlso Grid.Rows(bp2).Visible AndAlso Grid.Columns(bp1).Visible Then
            Grid.CurrentCell = Grid.Rows(bp2).Cells(bp1)
        End If
    End Sub

    Public Sub SetCurrentCellValue(ByVal text As String)
        If Grid.CurrentCell IsNot Nothing Then Grid.CurrentCell.Value = text
    End Sub

    ''' <summary>
    ''' With no current cell this reads False and a set is dropped, so the next current cell keeps
    ''' its own ReadOnly state.
    ''' </summary>
    Public Property CurrentCell_ReadOnly As Boolean
        Get
            Return Grid.CurrentCell IsNot Nothing AndAlso Grid.CurrentCell.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            If Grid.CurrentCell IsNot Nothing Then Grid.CurrentCell.ReadOnly = value
        End Set
    End Property

    Public Function GetOnlyOneSelected() As Boolean
        ' This is True for zero selected cells as well as one.
        Return Grid.SelectedCells.Count <= 1
    End Function

    ''' <summary>Only the current cell stays selected.</summary>
    Public Sub VerificaSoloUnBpSelezionato(ByVal objectIndex As Integer)
        ' Zero or one selected cell is left alone. ClearSelection does not move the current cell,
        ' so it is selected again on its own. With no current cell the selection ends up empty.
        If Grid.SelectedCells.Count <= 1 Then Exit Sub
        Dim current As DataGridViewCell = Grid.CurrentCell
        Grid.ClearSelection()
        If current IsNot Nothing Then current.Selected = True
    End Sub

    Public Sub GetSelectedCells(ByRef selected As List(Of CalneZa.EvneZa.GridBPsIndexes))
        ' A Nothing list is replaced through ByRef, and an existing list is emptied and refilled.
        ' Entries follow the order of SelectedCells and use raw indices, so a cell in column 0
        ' gives Bp1Index_Base1 = 0.
        If selected Is Nothing Then selected = New List(Of CalneZa.EvneZa.GridBPsIndexes)
        selected.Clear()
        For Each cell As DataGridViewCell In Grid.SelectedCells
            Dim bps As CalneZa.EvneZa.GridBPsIndexes
            bps.Bp2Index_Base1 = cell.RowIndex
            bps.Bp1Index_Base1 = cell.ColumnIndex
            selected.Add(bps)
        Next
    End Sub

    Public Sub SetSelectedCells(ByVal objectIndex As Integer, ByVal selected As List(Of CalneZa.EvneZa.GridBPsIndexes))
        ' The old selection is cleared even when selected is Nothing. Entries outside the grid are
        ' skipped.
        Grid.ClearSelection()
        If selected Is Nothing Then Exit Sub
        For Each bps As CalneZa.EvneZa.GridBPsIndexes In selected
            If ValidCell(bps.Bp2Index_Base1, bps.Bp1Index_Base1) Then Grid.Rows(bps.Bp2Index_Base1).Cells(bps.Bp1Index_Base1).Selected = True
        Next
    End Sub

    ''' <summary>Cells in rows before bp2 or columns before bp1 (the hidden ones) lose their selection.</summary>
    Public Sub DeselectCellsOnInvisibleCoordinates(ByVal bp2 As Integer, ByVal bp1 As Integer)
        ' The selection is copied to a list first, because deselecting cells changes
        ' Grid.SelectedCells while it is being walked. With bp2 = 1 and bp1 = 1, every selected
        ' cell in row 0 or column 0 is deselected.
        For Each cell As DataGridViewCell In Grid.SelectedCells.Cast(Of DataGridViewCell).ToList()
            If cell.RowIndex < bp2 OrElse cell.ColumnIndex < bp1 OrElse Not Grid.Rows(cell.RowIndex).Visible OrElse Not Grid.Columns(cell.ColumnIndex).Visible Then cell.Selected = False
        Next
    End Sub

    Public Function GetEnabled() As Boolean
        Return Grid.Enabled
    End Function
    Public Sub SetEnabled(ByVal value As Boolean)
        Grid.Enabled = value
    End Sub

    ''' <summary>
    ''' These properties and methods pass straight through to the grid control.
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return Grid.Visible
        End Get
        Set(ByVal value As Boolean)
            Grid.Visible = value
        End Set
    End Property
    Public Property Top As Integer
        Get
            Return Grid.Top
        End Get
        Set(ByVal value As Integer)
            Grid.Top = value
        End Set
    End Property
    Public Property Font As Font
        Get
            Return Grid.Font
        End Get
        Set(ByVal value As Font)
            Grid.Font = value
        End Set
    End Property
    Public Property AutoSizeColumnsMode As DataGridViewAutoSizeColumnsMode
        Get
            Return Grid.AutoSizeColumnsMode
        End Get
        Set(ByVal value As DataGridViewAutoSizeColumnsMode)
            Grid.AutoSizeColumnsMode = value
        End Set
    End Property
    Public Property CurrentCell As DataGridViewCell
        Get
            Return Grid.CurrentCell
        End Get
        Set(ByVal value As DataGridViewCell)
            Grid.CurrentCell = value
        End Set
    End Property
    Public Sub AutoResizeColumns(ByVal mode As DataGridViewAutoSizeColumnsMode)
        Grid.AutoResizeColumns(mode)
    End Sub
    Public Sub ClearSelection()
        Grid.ClearSelection()
    End Sub
    Public Function IsCurrentCellInEditMode() As Boolean
        Return Grid.IsCurrentCellInEditMode
    End Function

    ''' <summary>
    ''' DisableResizing is set first, because in AutoSize mode a set height is not kept. The height
    ''' is one line of the grid's font plus 9 pixels, so a font height of 15 gives 24.
    ''' </summary>
    Public Sub SetStandardColumnHeaderHeight()
        Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Grid.ColumnHeadersHeight = Grid.Font.Height + 9
    End Sub
End Class
