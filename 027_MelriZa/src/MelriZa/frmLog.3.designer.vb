Namespace MelriZa
Partial Class frmLog
    Inherits System.Windows.Forms.Form

End Class
End Namespace
