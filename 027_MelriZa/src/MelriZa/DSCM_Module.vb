Namespace MelriZa
Module DSCM_Module ' small reusable module

    ''' <summary>
    ''' Changing either shared colour at runtime leaves items marked earlier failing both isSel and
    ''' isDesel.
    ''' </summary>
    Public noItemSelColor As Color = Color.Transparent ' colour for background of button before/after selection.  Use Transparent to remove previous selection.
    Public itemSelColor As Color = Color.Moccasin       ' colour for background of button when selected/toggled on
    Public Sub sel01(ByRef b As ToolStripItem)
        b.BackColor = itemSelColor
    End Sub
    Public Sub desel01(ByRef b As ToolStripItem)
        b.BackColor = noItemSelColor
    End Sub
    Public Function isDesel(ByRef b As ToolStripItem) As Boolean
        If b.BackColor = noItemSelColor Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Any other background colour makes both isSel and isDesel return False.
    ''' </summary>
    Public Function isSel(ByRef b As ToolStripItem) As Boolean
        If b.BackColor = itemSelColor Then Return True Else Return False
    End Function

    ''' <summary>Selects an unselected item and deselects a selected one; True when it is now selected.</summary>
    Public Function ToggleItemCheck(ByRef b As ToolStripItem) As Boolean
        If isSel(b) Then
            desel01(b)
            Return False
        End If
        sel01(b)
        Return True
    End Function

End Module
End Namespace
