''' <summary>
''' Pauses that keep the window answering while they wait.
''' </summary>
Public Module TimeModule

    ''' <summary>
    ''' Waits the given milliseconds. The message queue is pumped meanwhile, so the program's
    ''' windows keep painting and its timers keep running.
    ''' </summary>
    Public Sub msPause(ByVal milliseconds As Integer)
        DoubleMsPause(milliseconds)
    End Sub

    ''' <summary>msPause for a Double count of milliseconds, fractions included.</summary>
    Public Sub DoubleMsPause(ByVal milliseconds As Double)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do While clock.Elapsed.TotalMilliseconds < milliseconds
            Application.DoEvents()
            Dim left As Double = milliseconds - clock.Elapsed.TotalMilliseconds
            If left >= 1 Then System.Threading.Thread.Sleep(CInt(Math.Min(left, 10)))
        Loop
    End Sub

End Module
