Namespace IxdeLio
''' <summary>
''' The editor's common state that the panels read: the window that owns their dialogs.
''' </summary>
Partial Module CommonModule

    Public ReadOnly Property OwnerWindow As IWin32Window
        Get
            Return DeviceEditor.frmDeviceEditor
        End Get
    End Property

End Module
End Namespace
