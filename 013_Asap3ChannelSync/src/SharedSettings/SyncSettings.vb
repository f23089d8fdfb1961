' Holds a label and a counter as public module-level values.
Namespace SharedSettings
Module SyncSettings
    Public SharedLabel As String
    Public SharedCounter As Integer
End Module
End Namespace
