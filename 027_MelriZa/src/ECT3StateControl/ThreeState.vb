Namespace ECT3StateControl
''' <summary>
''' A three-state switch of a display page (off, on, undetermined), bound to its control by the
''' control's key (CtrlWinClass.MyKeyInCollection).
''' </summary>
Public Class ThreeState
    Inherits CheckBox

    Public CtrlWinKey As String

    Public Sub New()
        MyBase.ThreeState = True
    End Sub
End Class
End Namespace
