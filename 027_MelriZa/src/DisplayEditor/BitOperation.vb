Namespace DisplayEditor
''' <summary>
''' What a command control does to its bits (set on or off, toggle, clear) and the state its
''' picture shows (normal, pressed, the value selected, not selected or invalid). ON and SETATO_ON
''' are the same operation.
''' </summary>
Public Enum BitOperation
    SETATO_OFF = 0
    SETATO_ON = 1
    [ON] = 1
    Toggle = 2
    Clear = 3
    commandnormal = 4
    commandpressed = 5
    SELECTED_VALUE_CONTROL = 1
    UNSELECTED_VALUE_CONTROL = 0
    INVALID_VALUE_CONTROL = 8
End Enum
End Namespace
