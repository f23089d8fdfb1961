''' <summary>The screens the windows are shown on.</summary>
Public NotInheritable Class screenInfo

    Private Sub New()
    End Sub

    ''' <summary>
    ''' How much larger than at 96 DPI a control's text and sizes are drawn: 1 at 96 DPI, 1.25
    ''' at 120 DPI.
    ''' </summary>
    Public Shared Function GetScreenBasedMultiplier(ByVal control As Control) As Single
        Using g As Graphics = control.CreateGraphics()
            Return g.DpiX / 96.0F
        End Using
    End Function

    ''' <summary>True when some screen spans the horizontal position x.</summary>
    Public Shared Function IsXCoordinateOnAnyScreen(ByVal x As Integer) As Boolean
        Return Screen.AllScreens.Any(Function(s) x >= s.Bounds.Left AndAlso x < s.Bounds.Right)
    End Function

    ''' <summary>True when some screen spans the vertical position y.</summary>
    Public Shared Function IsYCoordinateOnAnyScreen(ByVal y As Integer) As Boolean
        Return Screen.AllScreens.Any(Function(s) y >= s.Bounds.Top AndAlso y < s.Bounds.Bottom)
    End Function

End Class

''' <summary>High-DPI drawing of the process.</summary>
Public NotInheritable Class Dpi

    Private Declare Function SetProcessDPIAwareNative Lib "user32" Alias "SetProcessDPIAware" () As Boolean

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Tells the system that the process draws for the screen's DPI itself, so its windows are
    ''' not stretched. False where the call is not at hand.
    ''' </summary>
    Public Shared Function SetProcessDPIAware() As Boolean
        Try
            Return SetProcessDPIAwareNative()
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Return False
        End Try
    End Function

End Class
