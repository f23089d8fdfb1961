''' <summary>
''' The grid of the display property pages and lists: a DataGridView drawn double-buffered, so
''' that rewriting many cells while values stream in does not flicker.
''' </summary>
Public Class DBDataGridView
    Inherits DataGridView

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class
