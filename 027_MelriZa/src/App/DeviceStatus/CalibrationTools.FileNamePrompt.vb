Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>The message IDs of the name prompts of Save as: a page's name, and a file name only.</summary>
    Public Enum listOfAvailableFileTypes As Short
        displays = 8
        fileNameOnly = 9
    End Enum

    ''' <summary>The files whose device identity did not match, listed by the status bar's ID warning.</summary>
    Public LoadedFiles As New List(Of String)
End Module
End Namespace
