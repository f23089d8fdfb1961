''' <summary>
''' A plain list picker. The caller fills My_List, names the columns to show in
''' My_ColumnNamesToShowInTheVariableList (column, header), calls CaricaValori and ShowDialog; the
''' chosen rows come back in My_Record (Nothing on cancel) and their count in My_RecordsCount.
''' </summary>
Public Class FrmListaStringhePlain
    Inherits Form

    Public My_ColumnNamesToShowInTheVariableList(,) As String
    Public My_ColumnNameToSort As String
    Public My_List As DataTable
    Public My_Rowfilter As String = ""
    Public My_MultiSelectFlag As Boolean
    Public My_MultiSelectSelectAll As Boolean
    Public My_Record() As DataRow
    Public My_RecordsCount As Integer
    Public My_CancelVisibility As Boolean = True
    Public SearchVisible As Boolean = True
    ''' <summary>The row whose My_ElementToFindField cell equals My_ElementToFind is preselected.</summary>
    Public My_ElementToFindField As String
    Public My_ElementToFind As String

    Private ReadOnly Lista As New DataGridView With {.Name = "Lista", .Dock = DockStyle.Fill, .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoGenerateColumns = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersVisible = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly SearchLabel As New Label With {.Name = "SearchLabel", .Text = "Search", .AutoSize = True, .Dock = DockStyle.Left}
    Private ReadOnly SearchText As New TextBox With {.Name = "SearchText", .Dock = DockStyle.Fill}
    Private ReadOnly SearchPanel As New Panel With {.Dock = DockStyle.Top, .Height = 24}
    Private ReadOnly OK As New Button With {.Name = "OK", .Text = "OK", .Dock = DockStyle.Right}
    Private ReadOnly CANCEL As New Button With {.Name = "CANCEL", .Text = "Cancel", .Dock = DockStyle.Right}
    Private ReadOnly ButtonPanel As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
    Private Vista As DataView

    Public Sub New()
        Text = "List"
        Name = "frmListaStringhePlain"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(420, 480)
        SearchPanel.Controls.Add(SearchText)
        SearchPanel.Controls.Add(SearchLabel)
        ButtonPanel.Controls.Add(OK)
        ButtonPanel.Controls.Add(CANCEL)
        ' Docking is laid out from the last added control back to the first, so the two panels
        ' take the top and bottom strips and the grid, added first, fills the space left between
        ' them.
        Controls.Add(Lista)
        Controls.Add(SearchPanel)
        Controls.Add(ButtonPanel)
        AcceptButton = OK
        CancelButton = CANCEL
        AddHandler OK.Click, AddressOf Conferma
        AddHandler Lista.CellDoubleClick, AddressOf Conferma
        AddHandler CANCEL.Click, Sub() Annulla()
        AddHandler SearchText.TextChanged, Sub() Filtra()
    End Sub

    Public Sub InizializzaRicerca(ByVal etichetta As String)
        SearchLabel.Text = etichetta
        ' The new visibility reaches the panel and the search filter only through CaricaValori, so
        ' call this before CaricaValori.
        SearchVisible = True
    End Sub

    Public Sub CaricaValori()
        ' The result is cleared at each load, so a dialog closed with the window's close box, or
        ' OK with no row selected, still returns Nothing and a count of 0.
        My_Record = Nothing
        My_RecordsCount = 0
        ' A fresh view is built on every load, so sort and filter are set again from the current
        ' fields.
        Vista = New DataView(My_List)
        If My_ColumnNameToSort <> "" Then Vista.Sort = My_ColumnNameToSort
        Lista.Columns.Clear()
        If My_ColumnNamesToShowInTheVariableList IsNot Nothing Then
            For i As Integer = 0 To My_ColumnNamesToShowInTheVariableList.GetUpperBound(0)
                Lista.Columns.Add(New DataGridViewTextBoxColumn With {
                    .Name = My_ColumnNamesToShowInTheVariableList(i, 0),
                    .DataPropertyName = My_ColumnNamesToShowInTheVariableList(i, 0),
                    .HeaderText = My_ColumnNamesToShowInTheVariableList(i, 1)})
            Next
        End If
        Lista.MultiSelect = My_MultiSelectFlag
        SearchPanel.Visible = SearchVisible
        CANCEL.Visible = My_CancelVisibility
        ' The filter goes on the view before the grid is bound to it, so the grid shows only the
        ' filtered rows from the start.
        Filtra()
        Lista.DataSource = Vista
    End Sub

    ''' <summary>
    ''' The grid binds its rows when it is first shown, so the preselection waits for that.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Select-all applies only when multiple selection is allowed.
        If My_MultiSelectFlag And My_MultiSelectSelectAll Then Lista.SelectAll()
        If My_ElementToFindField <> "" Then
            ' Clears the grid's default first-row selection and any select-all, so that only the
            ' matching row ends up selected.
            Lista.ClearSelection()
            For Each riga As DataGridViewRow In Lista.Rows
                ' Only the first row whose cell text equals My_ElementToFind is selected, and the
                ' grid scrolls so that row is at the top.
                If CStr(CType(riga.DataBoundItem, DataRowView)(My_ElementToFindField)) = My_ElementToFind Then
                    riga.Selected = True
                    Lista.FirstDisplayedScrollingRowIndex = riga.Index
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' My_Rowfilter always applies; the search text keeps the rows where a shown column contains it.
    ''' </summary>
    Private Sub Filtra()
        If Vista Is Nothing Then Return
        Dim filtro As String = My_Rowfilter
        ' Quotes are doubled for the string literal, and [, * and % are wrapped in brackets so
        ' that LIKE matches them literally: typing 50% searches for "50[%]".
        Dim cerca As String = SearchText.Text.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
        If SearchVisible And cerca <> "" And My_ColumnNamesToShowInTheVariableList IsNot Nothing Then
            Dim parti As New List(Of String)
            For i As Integer = 0 To My_ColumnNamesToShowInTheVariableList.GetUpperBound(0)
                ' CONVERT turns each cell into text, so number and date columns match typed text
                ' too. Searching ab in a Code column gives CONVERT([Code], 'System.String') LIKE
                ' '%ab%'.
                parti.Add("CONVERT([" & My_ColumnNamesToShowInTheVariableList(i, 0) & "], 'System.String') LIKE '%" & cerca & "%'")
            Next
            ' With My_Rowfilter "Active = 1" and two shown columns, the result is (Active = 1) AND
            ' (A LIKE … OR B LIKE …).
            filtro = If(filtro = "", "", "(" & filtro & ") AND ") & "(" & String.Join(" OR ", parti) & ")"
        End If
        Vista.RowFilter = filtro
    End Sub

    Private Sub Conferma(sender As Object, e As EventArgs)
        Dim scelte As New List(Of DataRow)
        ' Rows are collected in grid order, so My_Record follows the current sort and filter, not
        ' the order in which rows were clicked.
        For Each riga As DataGridViewRow In Lista.Rows
            If riga.Selected Then scelte.Add(CType(riga.DataBoundItem, DataRowView).Row)
        Next
        If scelte.Count > 0 Then
            My_Record = scelte.ToArray()
            My_RecordsCount = scelte.Count
        End If
        Close()
    End Sub

    Private Sub Annulla()
        My_Record = Nothing
        My_RecordsCount = 0
        Close()
    End Sub

End Class
