' Lists the active window's updatable controls in their current log, store and chart order, and
' lets the user reorder them in a private list. The controls themselves are renumbered only when
' the dialog closes with OK, so Cancel leaves every order number as it was.
Namespace MelriZa
''' <summary>
''' The order of the active page's updatable controls (the log, store and chart order,
''' OrdineScritturaPerLogStoreEChart): Up and Down move the selected one, OK renumbers them 1, 2, ...
''' </summary>
Public Class frmChannelSort
    Inherits Form

    Private ReadOnly _list As New ListBox With {.Dock = DockStyle.Fill}
    Private _controls As New List(Of TalvaLor.CtrlWinClass)

    Public Sub New()
        Text = AppContext.AppContext.LoadPhrase("frmChannelSort", "WINNAME", Nothing)
        Size = New Size(360, 420)
        StartPosition = FormStartPosition.CenterParent
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim up As New Button With {.Text = "Up"}
        Dim down As New Button With {.Text = "Down"}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler up.Click, Sub() MoveSelected(-1)
        AddHandler down.Click, Sub() MoveSelected(1)
        buttons.Controls.AddRange(New Control() {up, down, ok, cancel})
        Controls.Add(_list)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim window As Integer = App.DeviceStatus.CalibrationTools.GetActiveWindowIndex()
        ' OrderBy is stable, so controls sharing an order number keep the cache's enumeration
        ' order.
        _controls = MelriZaCommonModule.ControlCache(window).Values.Where(Function(c) c.CtrlAggiornabile).OrderBy(Function(c) c.OrdineScritturaPerLogStoreEChart).ToList()
        ShowList(0)
        MyBase.OnLoad(e)
    End Sub

    Private Sub ShowList(ByVal selected As Integer)
        _list.Items.Clear()
        For Each c As TalvaLor.CtrlWinClass In _controls
            _list.Items.Add(c.CustomTitle & "  " & c.DbMisBasePuro_get())
        Next
        If _list.Items.Count > 0 Then _list.SelectedIndex = selected
    End Sub

    Private Sub MoveSelected(ByVal offset As Integer)
        Dim i As Integer = _list.SelectedIndex
        ' Moves past either end are ignored: with three items, Up on the first (0 - 1) or Down on
        ' the last (2 + 1 = 3) exits without change.
        If i < 0 OrElse i + offset < 0 OrElse i + offset >= _controls.Count Then Exit Sub
        Dim c As TalvaLor.CtrlWinClass = _controls(i)
        _controls.RemoveAt(i)
        ' Removing and reinserting shifts the neighbour: in [A, B, C], moving B Down gives [A, C]
        ' and then [A, C, B].
        _controls.Insert(i + offset, c)
        ShowList(i + offset)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            For i As Integer = 0 To _controls.Count - 1
                ' Renumbering from 1 closes any gaps or ties the old numbers had; for example, 2,
                ' 5, 5 become 1, 2, 3.
                _controls(i).OrdineScritturaPerLogStoreEChart = i + 1
            Next
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
