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

End Module
