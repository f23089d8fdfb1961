Namespace DalmeTra
Public Class clsWindowMessaging
    Inherits NativeWindow
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseHandle()
    End Sub
End Class
End Namespace
