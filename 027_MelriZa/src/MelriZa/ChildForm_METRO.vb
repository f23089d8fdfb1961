Namespace MelriZa
''' <summary>
''' A display window shown as its own form, a Metro-styled window (the ribbon layout): the page (ScreenContent, MainContainer) of
''' the window index it was made for fills it.
''' </summary>
Public Class ChildForm_METRO
    Inherits DevComponents.DotNetBar.Metro.MetroForm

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
