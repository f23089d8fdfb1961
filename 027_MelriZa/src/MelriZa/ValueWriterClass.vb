Namespace MelriZa
''' <summary>
''' The in-place value editor of one display control (by the control's key): a text box and a
''' slider placed over the control's value while the user writes it; Enabled while it is open.
''' </summary>
Public Class ValueWriterClass
    Public ReadOnly ControlKey As String
    Public Enabled As Boolean
    Public EditFreedomTextBox As New TextBox()
    Public EditFreedomSlider As New Controllo_SliderDouble()

    Public Sub New(ByVal controlKey As String)
        Me.ControlKey = controlKey
    End Sub

    ''' <summary>Closes the editor: its text box and slider are hidden and it is no longer Enabled.</summary>
    Public Sub disabilitaOggettiFreedomAssociatiAlControllo()
        EditFreedomTextBox.Visible = False
        EditFreedomSlider.Visible = False
        Enabled = False
    End Sub
End Class
End Namespace
