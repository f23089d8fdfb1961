Namespace DalmeTra
Public Class Start
    Inherits UserControl
    Public SelectionLayout As New Panel
    Public Sub SetText()
    End Sub
    Public Sub SetOptions(ByVal n As Integer)
    End Sub
End Class
End Namespace
