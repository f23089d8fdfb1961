' Shows a picture recoloured by ChangeHue at the hue picked on a 0–360 slider, as a dialog with OK
' and Cancel. The constructor clamps the starting hue, hooks the slider so every move redraws the
' preview, then draws it once. After ShowDialog, the caller reads Hue.
Namespace MelriZa
''' <summary>The hue (0 to 360 degrees) of a command button's picture, chosen on a slider with the picture shown in it.</summary>
Public Class GetColorHue
    Inherits Form

    Private ReadOnly _picture As Bitmap
    Private ReadOnly _preview As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly _slider As New TrackBar With {.Dock = DockStyle.Bottom, .Minimum = 0, .Maximum = 360, .TickFrequency = 30}

    Public Sub New(ByVal picture As Bitmap, ByVal hue As Single)
        _picture = picture
        Text = "Hue"
        Size = New Size(300, 260)
        StartPosition = FormStartPosition.CenterParent
        ' Out-of-range hues are clamped so the TrackBar accepts them (400 becomes 360, -5 becomes
        ' 0). CInt rounds fractions, so 12.6 becomes 13.
        _slider.Value = CInt(Math.Max(0, Math.Min(360, hue)))
        AddHandler _slider.ValueChanged, Sub() ShowHue()
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        buttons.Controls.AddRange(New Control() {ok, cancel})
        Controls.Add(_preview)
        Controls.Add(_slider)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
        ' The handler was added after the starting value was set, so nothing drew the first
        ' preview until this call.
        ShowHue()
    End Sub

    ''' <summary>The hue chosen.</summary>
    Public ReadOnly Property Hue As Single
        Get
            ' Whole degrees only, because the slider holds an Integer.
            Return _slider.Value
        End Get
    End Property

    Private Sub ShowHue()
        ' A Nothing picture leaves the preview empty.
        If _picture IsNot Nothing Then _preview.Image = ChangeHue(Hue, _picture)
    End Sub
End Class
End Namespace
