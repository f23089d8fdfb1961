''' <summary>
''' The grid of the display property pages and lists: a DataGridView drawn double-buffered, so
''' that rewriting many cells while values stream in does not flicker.
''' </summary>
Public Class DBDataGridView
    Inherits DataGridView

    Public Sub New()
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' The row headers sized to their texts. With no rows Mono would set the width to 0, which it
    ''' refuses (under 4); the width is then kept, as .NET keeps it.
    ''' </summary>
    Public Shadows Sub AutoResizeRowHeadersWidth(ByVal rowHeadersWidthSizeMode As DataGridViewRowHeadersWidthSizeMode)
        If Rows.Count > 0 Then MyBase.AutoResizeRowHeadersWidth(rowHeadersWidthSizeMode)
    End Sub
End Class
