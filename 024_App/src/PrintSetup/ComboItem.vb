Namespace PrintSetup
''' <summary>An entry of the print form's group list: its text and the group's number.</summary>
Friend Class ComboItem
    Public Text As String = ""
    Public ItemData As Integer
    Public Sub SetCaption(ByVal caption As String)
        Text = caption
    End Sub
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
End Namespace
