Namespace DeviceEditor
    Partial Friend Class frmDeviceEditor
        Inherits System.Windows.Forms.Form

        Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource2 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource3 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource4 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource5 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource6 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource7 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource8 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource9 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource10 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource11 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource12 As System.Windows.Forms.BindingSource
        Friend WithEvents Timer1 As System.Windows.Forms.Timer
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents BindingSource13 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource14 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource15 As System.Windows.Forms.BindingSource
        Friend WithEvents Timer2 As System.Windows.Forms.Timer
    End Class

End Namespace
