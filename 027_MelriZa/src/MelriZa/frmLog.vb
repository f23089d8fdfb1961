' Sets the shared LogService.IsFormOpen flag to False whenever this form's FormClosing event
' fires.
Namespace MelriZa
Partial Class frmLog
    Inherits System.Windows.Forms.Form

    Private Sub HandleFormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        LogService.IsFormOpen = False
    End Sub
End Class
End Namespace
