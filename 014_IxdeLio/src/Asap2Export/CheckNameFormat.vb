Imports System.Text.RegularExpressions

Namespace IxdeLio
''' <summary>
''' The export window's check of the names of one table of the device (channels, values, curves ...): a grid of the
''' columns LegalNamesList names over the rows of Tabella that CaricaDati's filter keeps. A checked name must be an
''' ASAP2 identifier (what the generator writes as a name), filled unless its check allows it empty, and once only
''' in the table where it is Unique. A row whose master column (ASAPName) is filled is exported under that name, so
''' its other names are not checked. The cells in error are shown red.
''' </summary>
Public Class CheckNameFormat
    Inherits UserControl

    Public Enum Checktypeenum
        none
        checkFormEmptyAllowed
        checkFormEmptyNotAllowed
    End Enum

    ''' <summary>A column of the grid: the table's column Name under the caption InterfaceName.</summary>
    Public Structure LegalName
        Public Name As String
        Public InterfaceName As String
        Public Unique As Boolean
        Public Editable As Boolean
        Public CheckType As Checktypeenum
        Public DisplayIndex As Integer
    End Structure

    Private Const IdentifierPattern As String = "^[A-Za-z_][A-Za-z0-9_.\[\]]*$"

    ''' <summary>Raised when an edit in the grid changed the result of the check.</summary>
    Public Event NotificainUILaSituazioneDelleValidazioni()

    Public Tabella As DataTable
    Public LegalNamesList() As LegalName
    Public MasterColumnIndex As Integer = -1
    Public InFaseDiCaricamento As Boolean = True
    Public ReadOnly SymbolNames As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}

    ''' <summary>The cells in error: the row of the grid's view and the column.</summary>
    Private ReadOnly errors As New List(Of KeyValuePair(Of DataRowView, String))

    Public Sub New()
        Controls.Add(SymbolNames)
    End Sub

    Private ReadOnly Property View As DataView
        Get
            Return CType(SymbolNames.DataSource, DataView)
        End Get
    End Property

    ''' <summary>The grid shows the rows of Tabella that filter keeps, a column for each name of LegalNamesList the table holds.</summary>
    Public Sub CaricaDati(ByVal filter As String)
        SymbolNames.Columns.Clear()
        For Each legal As LegalName In LegalNamesList.OrderBy(Function(l) l.DisplayIndex)
            If Not Tabella.Columns.Contains(legal.Name) Then Continue For
            Dim column As DataGridViewColumn = If(Tabella.Columns(legal.Name).DataType Is GetType(Boolean), New DataGridViewCheckBoxColumn, CType(New DataGridViewTextBoxColumn, DataGridViewColumn))
            column.Name = legal.Name
            column.DataPropertyName = legal.Name
            column.HeaderText = If(legal.InterfaceName = "", legal.Name, legal.InterfaceName)
            column.ReadOnly = Not legal.Editable
            SymbolNames.Columns.Add(column)
        Next
        SymbolNames.DataSource = New DataView(Tabella, filter, "", DataViewRowState.CurrentRows)
    End Sub

    ''' <summary>Checks every checked name of the rows shown (only those marked for the export while AppSettings.CheckMarkedOnly).</summary>
    Public Sub GridErrorChecker()
        errors.Clear()
        Dim flagColumn As String = ""
        For Each legal As LegalName In LegalNamesList
            If legal.CheckType = Checktypeenum.none AndAlso Tabella.Columns.Contains(legal.Name) Then flagColumn = legal.Name
        Next
        Dim master As String = If(MasterColumnIndex >= 0, SymbolNames.Columns(MasterColumnIndex).Name, "")
        For Each legal As LegalName In LegalNamesList
            If legal.CheckType = Checktypeenum.none OrElse Not Tabella.Columns.Contains(legal.Name) Then Continue For
            Dim seen As New Dictionary(Of String, DataRowView)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRowView In View
                If AppSettings.CheckMarkedOnly AndAlso flagColumn <> "" AndAlso Not (TypeOf row(flagColumn) Is Boolean AndAlso CBool(row(flagColumn))) Then Continue For
                If master <> "" AndAlso master <> legal.Name AndAlso Convert.ToString(row(master)) <> "" Then Continue For
                Dim name As String = Convert.ToString(row(legal.Name))
                If name = "" Then
                    If legal.CheckType = Checktypeenum.checkFormEmptyNotAllowed Then errors.Add(New KeyValuePair(Of DataRowView, String)(row, legal.Name))
                ElseIf Not Regex.IsMatch(name, IdentifierPattern) Then
                    errors.Add(New KeyValuePair(Of DataRowView, String)(row, legal.Name))
                ElseIf legal.Unique AndAlso seen.ContainsKey(name) Then
                    errors.Add(New KeyValuePair(Of DataRowView, String)(row, legal.Name))
                    errors.Add(New KeyValuePair(Of DataRowView, String)(seen(name), legal.Name))
                Else
                    seen(name) = row
                End If
            Next
        Next
    End Sub

    Public Function ErrorCount() As Integer
        Return errors.Distinct().Count()
    End Function

    ''' <summary>The cells in error red, the others as the grid has them.</summary>
    Public Sub ShowCheckResult()
        For Each gridRow As DataGridViewRow In SymbolNames.Rows
            For Each cell As DataGridViewCell In gridRow.Cells
                cell.Style.BackColor = If(errors.Contains(New KeyValuePair(Of DataRowView, String)(CType(gridRow.DataBoundItem, DataRowView), cell.OwningColumn.Name)), Color.Red, Color.Empty)
            Next
        Next
    End Sub

    ''' <summary>The first cell in error made the grid's current cell.</summary>
    Public Sub ShowFirstError()
        For Each gridRow As DataGridViewRow In SymbolNames.Rows
            For Each cell As DataGridViewCell In gridRow.Cells
                If cell.Visible AndAlso cell.Style.BackColor = Color.Red Then SymbolNames.CurrentCell = cell : Exit Sub
            Next
        Next
    End Sub

    Public Sub AttachHandlers()
        AddHandler SymbolNames.CellValueChanged, AddressOf CellValueChanged
        AddHandler SymbolNames.CurrentCellDirtyStateChanged, AddressOf CurrentCellDirtyStateChanged
    End Sub

    Public Sub DetachHandlers()
        RemoveHandler SymbolNames.CellValueChanged, AddressOf CellValueChanged
        RemoveHandler SymbolNames.CurrentCellDirtyStateChanged, AddressOf CurrentCellDirtyStateChanged
    End Sub

    ''' <summary>A tick in a check box column counts at once (not when the cell is left).</summary>
    Private Sub CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf SymbolNames.CurrentCell Is DataGridViewCheckBoxCell Then SymbolNames.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If InFaseDiCaricamento OrElse Not AppSettings.NameChecksReady Then Exit Sub
        GridErrorChecker()
        ShowCheckResult()
        RaiseEvent NotificainUILaSituazioneDelleValidazioni()
    End Sub

End Class
End Namespace
