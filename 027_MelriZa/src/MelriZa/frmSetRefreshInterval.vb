' Offers every sampling type and an interval, starting from the values passed in, and reports the
' choice through NewTime. Apply raises the event and keeps the dialog open, OK raises it and then
' closes, and Cancel closes without raising it.
Namespace MelriZa
''' <summary>
''' The sampling of the selected controls: how they are read and the shortest interval between
''' two readings, in seconds. Apply and OK raise NewTime with the choice.
''' </summary>
Public Class frmSetRefreshInterval
    Inherits Form

    Public Event NewTime(ByVal st As CalneZa.ECTConst.SamplingTypes, ByVal si As Double)

    Private ReadOnly _type As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    Private ReadOnly _interval As New NumericUpDown With {.DecimalPlaces = 3, .Maximum = 3600, .Increment = 0.1D, .Dock = DockStyle.Top}

    Public Sub New(ByVal st As CalneZa.ECTConst.SamplingTypes, ByVal si As Double)
        Text = AppContext.AppContext.LoadPhrase("frmSetRefreshInterval", "WINNAME", Nothing)
        Size = New Size(320, 150)
        StartPosition = FormStartPosition.CenterParent
        For Each value As CalneZa.ECTConst.SamplingTypes In [Enum].GetValues(GetType(CalneZa.ECTConst.SamplingTypes))
            ' Enum.GetValues repeats values that share a number, so the Contains check adds each
            ' value only once.
            If Not _type.Items.Contains(value) Then _type.Items.Add(value)
        Next
        _type.SelectedItem = st
        ' Clamped to 0 through 3600 since NumericUpDown throws on an out-of-range Value; three
        ' decimal places keep milliseconds.
        _interval.Value = CDec(Math.Max(0, Math.Min(3600, si)))
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim apply As New Button With {.Text = "Apply"}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler apply.Click, Sub() RaiseNewTime()
        AddHandler ok.Click, Sub() RaiseNewTime()
        buttons.Controls.AddRange(New Control() {apply, ok, cancel})
        Controls.Add(_interval)
        Controls.Add(_type)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Private Sub RaiseNewTime()
        ' When st matched no listed item, nothing is selected and no event is raised.
        If _type.SelectedItem Is Nothing Then Exit Sub
        RaiseEvent NewTime(CType(_type.SelectedItem, CalneZa.ECTConst.SamplingTypes), CDbl(_interval.Value))
    End Sub
End Class
End Namespace
