Namespace CalibrationEditing
    ''' <summary>
    ''' Whether the save/undo/redo entries of the calibration-session menu are shown: only while
    ''' the communication server can be started (see UpdateMenuItems).
    ''' </summary>
    Public Class Preferences

        Public Shared ReadOnly Options As New Preferences

        Public EditMenuVisible As Boolean

        Public Sub SetEditMenuVisible(ByVal visible As Boolean)
            EditMenuVisible = visible
        End Sub

    End Class
End Namespace
