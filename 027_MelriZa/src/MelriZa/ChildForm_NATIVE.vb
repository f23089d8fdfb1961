Namespace MelriZa
''' <summary>
''' A display window shown as its own form, a plain Windows Forms window: the page (ScreenContent, MainContainer) of
''' the window index it was made for fills it.
''' </summary>
Public Class ChildForm_NATIVE
    Inherits System.Windows.Forms.Form

    Public ReadOnly MainContainer As ScreenContent
    Private ReadOnly _windowIndex As Short

    Public Sub New(ByVal windowIndex As Short)
        _windowIndex = windowIndex
        KeyPreview = True
        MainContainer = New ScreenContent(windowIndex) With {.Dock = DockStyle.Fill}
        Controls.Add(MainContainer)
    End Sub

    Public Function GetwindowIndex() As Short
        Return _windowIndex
    End Function
End Class
End Namespace
