Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>The message IDs of the name prompts of Save as: a page's name, and a file name only.</summary>
    Public Enum listOfAvailableFileTypes As Short
        displays = 8
        fileNameOnly = 9
    End Enum
End Module
End Namespace
