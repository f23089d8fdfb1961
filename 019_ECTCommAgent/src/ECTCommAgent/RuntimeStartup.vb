Namespace ECTCommAgent

    ''' <summary>
    ''' The start-of-run hook that RunWatchdog calls first; the agent needs nothing prepared before its
    ''' remoting starts.
    ''' </summary>
    Friend Module RuntimeStartup

        Public Sub Initialize()
        End Sub

    End Module
End Namespace
