Namespace IxdeLio
''' <summary>
''' The editor's common state that the panels read: the window that owns their dialogs, the screen
''' scale of the window's sizes, whether the calibration limits are handled and the calibration type
''' being edited.
''' </summary>
Partial Module CommonModule

    Public ScaleFactor As Double = 1
    Public GestioneLimiti As Boolean
    Public CurrentCalibrationTypeID As String = ""

    Public ReadOnly Property OwnerWindow As IWin32Window
        Get
            Return fCLw40Oveky4EmgcmsmN.frmDeviceEditor
        End Get
    End Property

End Module
End Namespace
