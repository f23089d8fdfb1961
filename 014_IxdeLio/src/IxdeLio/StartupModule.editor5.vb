Namespace IxdeLio
Partial Module StartupModule

    ''' <summary>Set while a list the editor opens may change the device (the older start's flag).</summary>
    Public AllowEdit As Boolean

    ''' <summary>Set once the device's ELF validation passed (the older start's flag): the export window then lets an ELF device be exported.</summary>
    Public ShowErrors As Boolean

End Module
End Namespace
