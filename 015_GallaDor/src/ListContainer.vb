Namespace Global
    ''' <summary>
    ''' The program's dialogs that the pane calls as Application.Product.Dialogs; kept inside this
    ''' assembly, so Application still names System.Windows.Forms.Application for its hosts.
    ''' </summary>
    Friend NotInheritable Class Application
        Friend NotInheritable Class Product
            Friend NotInheritable Class Dialogs

                ''' <summary>
                ''' A list to pick one entry from (the pane's field types): a list box with OK and
                ''' Cancel. After ShowDialog, SelectedIndex is the picked entry (-1 when cancelled) and
                ''' SelectedExtraValue the value it was added with.
                ''' </summary>
                Friend NotInheritable Class ListContainer

                    Private Shared ReadOnly _items As New List(Of KeyValuePair(Of String, Object))
                    Private Shared _title As String = ""
                    Public Shared SelectedIndex As Integer = -1
                    Public Shared SelectedExtraValue As Object

                    Public Shared Sub SetTitle(ByVal title As String)
                        _title = title
                    End Sub

                    Public Shared Sub ClearList()
                        _items.Clear()
                    End Sub

                    Public Shared Sub AddItem(ByVal text As String, ByVal value As Object)
                        _items.Add(New KeyValuePair(Of String, Object)(text, value))
                    End Sub

                    Public Shared Function ShowDialog() As DialogResult
                        Using dialog As New Form With {.Text = _title, .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
                            Dim list As New ListBox With {.Dock = DockStyle.Fill}
                            list.Items.AddRange(_items.Select(Function(i) CObj(i.Key)).ToArray())
                            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
                            dialog.Controls.AddRange({list, ok, cancel})
                            dialog.AcceptButton = ok
                            dialog.CancelButton = cancel
                            AddHandler list.DoubleClick, Sub() dialog.DialogResult = DialogResult.OK
                            Dim result As DialogResult = dialog.ShowDialog()
                            SelectedIndex = If(result = DialogResult.OK, list.SelectedIndex, -1)
                            SelectedExtraValue = If(SelectedIndex >= 0, _items(SelectedIndex).Value, Nothing)
                            Return result
                        End Using
                    End Function

                End Class
            End Class
        End Class
    End Class
End Namespace
