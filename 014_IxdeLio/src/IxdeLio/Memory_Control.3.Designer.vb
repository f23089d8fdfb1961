Namespace IxdeLio
Partial Class Memory_Control
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
