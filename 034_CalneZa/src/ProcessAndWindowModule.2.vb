Partial Public Module ProcessAndWindowModule

    Public Function GetWindowHandleFromWindowName(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
        Return FindProcessByWindowName(lpClassName, lpWindowName)
    End Function

    Public Function GetWindowHandlesFromWindowName(ByVal lpWindowName As String) As List(Of IntPtr)
        Return FindProcessesByWindowName(Nothing, lpWindowName)
    End Function

    Public Function ProcessDefinedByWindowNameExists(ByVal lpWindowName As String) As Boolean
        Return FindProcessByWindowNameBool(lpWindowName)
    End Function

    Public Function ProcessDefinedByProcessNameExists(ByVal ProcessName As String) As Boolean
        Return Process.GetProcessesByName(ProcessName).Length > 0
    End Function

    ''' <summary>
    ''' The main window of the first process whose main window title starts with TitleStart, or zero.
    ''' </summary>
    Public Function FindProcessByStringBeginOfMainwindow(ByVal TitleStart As String) As IntPtr
        For Each p As Process In Process.GetProcesses()
            Try
                If p.MainWindowTitle.StartsWith(TitleStart) Then Return p.MainWindowHandle
            Catch ex As Exception
            End Try
        Next
        Return IntPtr.Zero
    End Function

    Public Function MainManuModuleIsNOTRunning() As Boolean
        Return Not FindProcessByWindowNameBool("ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
    End Function

    ''' <summary>
    ''' The name of the program the process runs. Under Mono every managed program's process is
    ''' named after the runtime (mono-sgen); its program is the .exe on its command line.
    ''' </summary>
    Public Function ProgramNameOfProcess(ByVal p As Process) As String
        Dim name As String = p.ProcessName
        If Not name.StartsWith("mono") Then Return name
        Try
            For Each arg As String In IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0))
                If arg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                    arg = arg.Substring(arg.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
                    Return arg.Substring(0, arg.Length - 4)
                End If
            Next
        Catch ex As Exception
        End Try
        Return name
    End Function

End Module
