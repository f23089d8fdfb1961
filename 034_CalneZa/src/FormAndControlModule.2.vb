Partial Public Module FormAndControlModule

    ''' <summary>
    ''' The screen is the form's own: massimizzaForm takes the working area of the screen the form
    ''' stands on.
    ''' </summary>
    Public Sub maximizeForm(ByVal scr As Screen, ByVal frm As Form)
        massimizzaForm(frm, Integer.MinValue)
    End Sub

    Public Sub maximizeFormWithCeiling(ByVal scr As Screen, ByVal frm As Form, ByVal ceiling_value As Integer)
        massimizzaForm(frm, ceiling_value)
    End Sub

End Module
