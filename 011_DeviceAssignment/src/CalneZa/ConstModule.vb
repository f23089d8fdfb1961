Namespace CalneZa
    ''' <summary>
    ''' Process names of the tools the main menu finds by process rather than by message window.
    ''' </summary>
    Public Module ConstModule
        Public Const WelneRex_processname As String = "WelneRex"
        Public Const ECTOscilloscope_processname As String = "ECTOscilloscope"
    End Module
End Namespace
