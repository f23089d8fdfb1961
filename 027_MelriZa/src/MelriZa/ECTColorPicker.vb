' Shows a colour as a swatch in a small dialog and lets the user replace it through the system
' colour dialog. Every change goes through the RGB property, which repaints the swatch and raises
' ColorPickerChanged with the new and old colours.
Namespace ECTColorPicker
''' <summary>
''' The display editor's colour dialog: the colour (RGB) shown as a swatch, changed through the
''' system colour dialog; each change is raised as ColorPickerChanged so the page previews it.
''' </summary>
Public Class Cp
    Inherits Form

    Public Event ColorPickerChanged(ByVal newColor As Color, ByVal oldColor As Color)

    Private ReadOnly _swatch As New Panel With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.FixedSingle}
    Private ReadOnly _label As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 20}
    Private _rgb As Color

    Public Sub New(ByVal languageData As DataSet, ByVal language As String, ByVal size As Integer)
        Me.Size = New Size(size + 80, size)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim pick As New Button With {.Text = "..."}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler pick.Click, Sub() PickColor()
        buttons.Controls.AddRange(New Control() {pick, ok, cancel})
        ' The Fill swatch is added before the Top label and the Bottom buttons. Windows Forms
        ' docks later-added controls first, so the swatch gets only the space they leave.
        Controls.Add(_swatch)
        Controls.Add(_label)
        Controls.Add(buttons)
        ' Enter and Esc press OK and Cancel, and their DialogResult closes the form.
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Public Property HeaderText As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Property DialogLabel As String
        Get
            Return _label.Text
        End Get
        Set(ByVal value As String)
            _label.Text = value
        End Set
    End Property

    Public Property RGB As Color
        Get
            Return _rgb
        End Get
        Set(ByVal value As Color)
            Dim old As Color = _rgb
            _rgb = value
            _swatch.BackColor = value
            ' The swatch is repainted even when the colour is unchanged, but the event fires only
            ' on a change. Color equality also compares whether a colour is named, so Color.Red
            ' replacing FromArgb(255, 0, 0) still raises it.
            If old <> value Then RaiseEvent ColorPickerChanged(value, old)
        End Set
    End Property

    Private Sub PickColor()
        Using dialog As New ColorDialog With {.Color = _rgb, .FullOpen = True}
            ' Cancelling the system dialog leaves the colour as it was and raises nothing.
            ' Assigning through RGB rather than _rgb is what raises the event.
            If dialog.ShowDialog(Me) = DialogResult.OK Then RGB = dialog.Color
        End Using
    End Sub
End Class
End Namespace
