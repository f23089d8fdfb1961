' Marks ToolStrip items by their BackColor alone. The checks compare against the current module
' colours, so changing either colour makes items set earlier read as neither cleared nor
' highlighted.
Namespace MenuHighlight
Module MenuHighlight
    Public ClearBackColor As Color = Color.Transparent
    Public HighlightColor As Color = Color.Moccasin

    Sub SetHighlight(ByRef itm As ToolStripItem)
        itm.BackColor = HighlightColor
    End Sub
    Sub ClearHighlight(ByRef itm As ToolStripItem)
        itm.BackColor = ClearBackColor
    End Sub
    Function IsCleared(ByRef itm As ToolStripItem) As Boolean
        If itm.BackColor = ClearBackColor Then Return True
        Return False
    End Function
    Function IsHighlighted(ByRef itm As ToolStripItem) As Boolean
        If itm.BackColor = HighlightColor Then Return True
        Return False
    End Function

End Module
End Namespace
