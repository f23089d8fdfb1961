' A combo box that swallows mouse-wheel input, so scrolling over it never changes the selected
' item.
Namespace ComboBoxControls
Friend Class NoWheelComboBox
    Inherits System.Windows.Forms.ComboBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Mausrad deaktivieren
        Dim patchedEvent As System.Windows.Forms.HandledMouseEventArgs = CType(e, System.Windows.Forms.HandledMouseEventArgs)
        ' MyBase.OnMouseWheel is never called, so MouseWheel handlers never fire; Handled marks
        ' the wheel message as consumed.
        patchedEvent.Handled = True

    End Sub

End Class

End Namespace
