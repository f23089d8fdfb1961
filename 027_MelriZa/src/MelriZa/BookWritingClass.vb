Namespace MelriZa
''' <summary>
''' A write to the device booked by a display control: the control and the content to write, taken
''' from the window's queue one at a time.
''' </summary>
Public Class BookWritingClass
    Private ReadOnly _control As TalvaLor.CtrlWinClass
    Private ReadOnly _content As String

    Public Sub New(ByVal control As TalvaLor.CtrlWinClass, ByVal content As String)
        _control = control
        _content = content
    End Sub

    Public Function GetControl() As TalvaLor.CtrlWinClass
        Return _control
    End Function

    Public Function GetContentToWrite() As String
        Return _content
    End Function
End Class
End Namespace
