Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents DeviceBindingSource As System.Windows.Forms.BindingSource

End Class
End Namespace
