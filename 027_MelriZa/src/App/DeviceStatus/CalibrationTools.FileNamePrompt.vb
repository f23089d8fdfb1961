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

    ''' <summary>The positions in a window's status strip of its log icons: the clock, the write and the variable icon.</summary>
    Public ClockIconIndex, WriteIconIndex, VariableIconIndex As Integer
    ''' <summary>The longer side of a page's preview picture, in pixels.</summary>
    Public Counter As Integer = 200
    ''' <summary>The general and fixed-area log settings as a window found them when it closed.</summary>
    Public LogFlagPrimary, LogFlagSecondary As Boolean
    ''' <summary>Set while a close may not be cancelled: the save question then offers Yes and No only.</summary>
    Public IsVisibleState As Boolean
End Module
End Namespace
