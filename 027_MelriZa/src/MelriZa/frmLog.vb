Namespace MelriZa
Partial Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This has no Handles clause, so it runs only once it is attached with AddHandler.
    ''' </summary>
    Private Sub HandleFormClosing(sender As Object, e As FormClosingEventArgs)
        ' The flag is cleared for every close reason, because CloseReason is not checked.
        LogService.IsFormOpen = False
    End Sub
End Class
End Namespace
