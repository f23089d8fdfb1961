' Partial form class holding a timer and a binding source as event-raising fields.
Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ' Layout principale





    Friend WithEvents OPTTimer As Timer
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this field's events.
    ''' </summary>
    Friend WithEvents IDBindingCurves As System.Windows.Forms.BindingSource
End Class

End Namespace
