Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>The message IDs of the name prompts of Save as: a page's name, and a file name only.</summary>
    Public Enum listOfAvailableFileTypes As Short
        displays = 8
        fileNameOnly = 9
    End Enum

    ''' <summary>The files whose device identity did not match, listed by the status bar's ID warning.</summary>
    Public LoadedFiles As New List(Of String)

    ''' <summary>The colours of a device's measures when its TabCan keeps none (as Windows colours: black text on white).</summary>
    Public Const DEFAULT_ColoreTestoMisure As Integer = &H0
    Public Const DEFAULT_ColoreSfondoMisure As Integer = &HFFFFFF
End Module
End Namespace
