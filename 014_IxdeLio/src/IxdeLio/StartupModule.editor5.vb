Namespace IxdeLio
Partial Module StartupModule

    ''' <summary>Set while a list the editor opens may change the device (the older start's flag).</summary>
    Public AllowEdit As Boolean

End Module
End Namespace
