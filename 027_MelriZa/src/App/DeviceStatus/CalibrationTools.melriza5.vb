Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>
    ''' Where the page's "info" strip holds its log icons (the clock, the page-logged and the
    ''' log-write icons): item indexes, set when the strip is built.
    ''' </summary>
    Public RetryCount As Integer
    Public DelayMilliseconds As Integer
    Public PollIntervalMs As Integer
    ''' <summary>The general and fixed-area logs' state as it was when a page was last closed.</summary>
    Public LogFlagPrimary As Boolean
    Public LogFlagSecondary As Boolean
End Module
End Namespace
