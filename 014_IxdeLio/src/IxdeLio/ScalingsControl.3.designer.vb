Namespace IxdeLio
Partial Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
