Namespace IxdeLio
Partial Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

End Class
End Namespace
