Namespace MelriZa
''' <summary>
''' The LED of a display page (control type 4): its title and the LED picture, which the display
''' sets from the bit it shows (coloreled_interno is the colour last set, -1 none yet).
''' </summary>
Public Class Controllo_tipo_led
    Inherits UserControl

    Public CtrlWinKey As String
    Public coloreled_interno As Integer = -1
    Public ReadOnly MyLed As New PictureBox With {.Dock = DockStyle.Left, .Width = 20, .SizeMode = PictureBoxSizeMode.CenterImage}
    Public ReadOnly MyTitle As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        Size = New Size(120, 20)
        Controls.Add(MyTitle)
        Controls.Add(MyLed)
    End Sub
End Class
End Namespace
