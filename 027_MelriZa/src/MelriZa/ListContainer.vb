Namespace MelriZa
''' <summary>
''' A list to pick from (the strip chart's time intervals): a list box with OK and Cancel. Each entry
''' is added with its text and a value; after ShowDialog, ListContainer_SelectedCount and
''' ListContainer_SelectedString tell the choice (none when cancelled).
''' </summary>
Public Class ListContainer
    Inherits Form

    ''' <summary>ListContainer_Style: one entry is picked.</summary>
    Public ReadOnly NORMAL_LIST As Integer = 0
    Public ListContainer_Style As Integer
    Public ListContainer_FirstSelectedIndex As Integer = -1
    Private ReadOnly _list As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly _selected As New List(Of String)

    Public Sub New()
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
        Controls.AddRange({_list, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        AddHandler _list.DoubleClick, Sub() DialogResult = DialogResult.OK
    End Sub

    Public Sub SetTitle(ByVal title As String)
        Text = title
    End Sub

    Public Sub ClearList()
        _list.Items.Clear()
    End Sub

    Public Sub AddItem(ByVal text As String, ByVal value As Object, ByVal description As String)
        _list.Items.Add(text)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If ListContainer_FirstSelectedIndex >= 0 AndAlso ListContainer_FirstSelectedIndex < _list.Items.Count Then _list.SelectedIndex = ListContainer_FirstSelectedIndex
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        _selected.Clear()
        If DialogResult = DialogResult.OK AndAlso _list.SelectedIndex >= 0 Then _selected.Add(CStr(_list.SelectedItem))
        MyBase.OnFormClosed(e)
    End Sub

    Public ReadOnly Property ListContainer_SelectedCount As Integer
        Get
            Return _selected.Count
        End Get
    End Property

    Public ReadOnly Property ListContainer_SelectedString(ByVal index As Integer) As String
        Get
            Return _selected(index)
        End Get
    End Property
End Class
End Namespace
