' A ComboBox whose mouse-wheel events are marked handled and never reach the base handler.
Imports CalneZa.MathModule

Namespace Ui.Controls

Friend Class NoWheelComboBox
    Inherits ComboBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The cast throws if the arguments are not HandledMouseEventArgs.
        Dim handledArgs As HandledMouseEventArgs = CType(e, HandledMouseEventArgs)

        handledArgs.Handled = True
    End Sub
End Class
End Namespace
