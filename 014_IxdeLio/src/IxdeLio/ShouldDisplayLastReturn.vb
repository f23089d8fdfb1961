' Declares a three-valued enumeration; Display equals zero, so uninitialized variables default to
' Display.
Namespace IxdeLio
Public Enum ShouldDisplayLastReturn
    Display
    DoNotDisplay
    Unknown
End Enum
End Namespace
