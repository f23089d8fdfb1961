' A selection dialog built on the ListaG grid. The caller fills rows with ClearList and AddItem,
' may set ListContainer_Style, ListContainer_FirstSelectedIndex, MultiSelect and the title, and
' then shows the form. On load the result fields are reset, and only the start row is selected and
' scrolled into view. OK copies the selected rows into the parallel public result arrays and
' closes with DialogResult.OK. Cancel, or the timer seeing a close request or a true freeze
' status, resets the results and closes with Cancel.
Namespace Asap3
Public Class ListContainer

    ''' <summary>
    ''' Values for ListContainer_Style; with any other style value, OK sets the count but leaves the
    ''' result arrays unfilled.
    ''' </summary>
    Public NORMAL_LIST As Byte = 0
    Public CHECKED_LIST As Byte = 1

    Public ListContainer_Style As Byte
    ''' <summary>
    ''' Grid row that is selected and scrolled to on load; it must be a valid row index of the
    ''' filled list and is 0 by default.
    ''' </summary>
    Public ListContainer_FirstSelectedIndex As Integer

    Public ListContainer_SelectedCount As Integer
    ''' <summary>
    ''' Parallel result arrays: entry i of each describes the same selected row. Only the first
    ''' ListContainer_SelectedCount entries are meaningful, because cancel and load leave
    ''' one-element arrays with a count of 0.
    ''' </summary>
    Public ListContainer_SelectedIndex() As Integer
    Public ListContainer_SelectedString() As String
    Public ListContainer_SelectedExtraValue() As Object

    Public Sub New()
        InitializeComponent()
        ListContainer_FirstSelectedIndex = 0
    End Sub

    Public Property MultiSelect As Boolean
        Get
            Return ListaG.MultiSelect
        End Get
        Set(value As Boolean)
            ListaG.MultiSelect = value
        End Set
    End Property


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ListContainer_SelectedCount = ListaG.SelectedRows.Count
        ' ReDim to Count - 1 gives zero-length arrays when nothing is selected; three selected
        ' rows give indices 0 to 2.
        ReDim ListContainer_SelectedIndex(ListContainer_SelectedCount - 1)
        ReDim ListContainer_SelectedString(ListContainer_SelectedCount - 1)
        ReDim ListContainer_SelectedExtraValue(ListContainer_SelectedCount - 1)

        Dim Index As Integer = -1
        Select Case ListContainer_Style
            Case NORMAL_LIST
                For Each row As DataGridViewRow In ListaG.SelectedRows
                    Index = Index + 1
                    ListContainer_SelectedIndex(Index) = row.Index
                    ListContainer_SelectedString(Index) = row.Cells("ValueColumn").Value
                    ListContainer_SelectedExtraValue(Index) = row.Cells("ExtraColumn").Value
                Next
            ' Checked lists skip ExtraColumn, so ListContainer_SelectedExtraValue stays filled
            ' with Nothing.
            Case CHECKED_LIST
                For Each row As DataGridViewRow In ListaG.SelectedRows
                    Index = Index + 1
                    ListContainer_SelectedIndex(Index) = row.Index
                    ListContainer_SelectedString(Index) = row.Cells("ValueColumn").Value
                Next
        End Select


        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Annulla()
    End Sub

    Public Sub Annulla()
        ' Public, so callers can also close the dialog as cancelled; the results then read as an
        ' empty selection.
        ListContainer_SelectedCount = 0
        ReDim ListContainer_SelectedIndex(0)
        ReDim ListContainer_SelectedString(0)
        ReDim ListContainer_SelectedExtraValue(0)

        DialogResult = DialogResult.Cancel
        Close()
    End Sub


    Public Sub ClearList()
        ListaG.Rows.Clear()
    End Sub

    Public Sub AddItem(ByVal stringa As String, ByVal numero As Integer, Optional ByVal description As String = "")
        ListaG.Rows.Add()
        ' Rows.Add() appends at the end, so the last row is the one just added.
        Dim tmpRow As DataGridViewRow = ListaG.Rows(ListaG.Rows.Count - 1)

        tmpRow.Cells("ValueColumn").Value = stringa
        ' The description column is shown as soon as any item has a non-empty description, and
        ' ClearList does not hide it again.
        If description <> "" Then
            tmpRow.Cells("DescriptionColumn").Value = description
            ListaG.Columns("DescriptionColumn").Visible = True
        End If
        tmpRow.Cells("ExtraColumn").Value = numero
    End Sub

    Public Sub SetTitle(ByVal stringa As String)
        Me.Text = stringa
    End Sub

    Private Sub ListContainer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ListContainer_SelectedCount = 0
        ReDim ListContainer_SelectedIndex(0)
        ReDim ListContainer_SelectedString(0)
        ReDim ListContainer_SelectedExtraValue(0)

        For Each tmpRow As DataGridViewRow In ListaG.Rows
            tmpRow.Selected = False
        Next

        ' This throws if the grid has no row at ListContainer_FirstSelectedIndex, so the list must
        ' be filled before the form loads.
        ListaG.Rows(ListContainer_FirstSelectedIndex).Selected = True

        ListaG.FirstDisplayedScrollingRowIndex = ListContainer_FirstSelectedIndex
    End Sub

    Private Sub ListaG_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaG.SelectionChanged


    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Polls for an application close request or a true freeze status, and cancels the dialog
        ' when either holds.
        If Asap3Main.MainFormState.CloseRequested Or CalneZa.BriraLix.GetFreezeRayStatus() Then
            Annulla()
        End If
    End Sub

    Private Sub ListContainer_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

    End Sub
End Class
End Namespace
