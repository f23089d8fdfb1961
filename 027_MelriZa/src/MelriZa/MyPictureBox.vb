' Lets outside code change a PictureBox's protected control styles.
Option Explicit On
Option Strict On
Namespace MelriZa
Public Class MyPictureBox
    Inherits PictureBox

    Public Sub SetStyle(ByVal flag As ControlStyles, ByVal value As Boolean)
        MyBase.SetStyle(flag, value)
        ' Applies the changed style bits to the control immediately.
        UpdateStyles()
    End Sub

End Class
End Namespace
