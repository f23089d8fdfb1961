Namespace IxdeLio
''' <summary>The editor's start state: ApplicationReady is set once the window has loaded the device (frmDeviceEditor's Load); the panels' handlers do nothing before.</summary>
Partial Module StartupModule

    Public ApplicationReady As Boolean

End Module
End Namespace
