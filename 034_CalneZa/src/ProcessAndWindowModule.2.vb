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

    ''' <summary>
    ''' Mono names every managed process after the runtime: a program is found by its own name
    ''' (ProgramNameOfProcess).
    ''' </summary>
    Public Function ProcessDefinedByProcessNameExists(ByVal ProcessName As String) As Boolean
        Return FindProcessByWindowNameBool(ProcessName)
    End Function

    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    <Runtime.InteropServices.DllImport("user32")>
    Private Function EnumWindows(ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    End Function
    <Runtime.InteropServices.DllImport("user32", EntryPoint:="GetWindowTextA", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Private Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    ''' <summary>
    ''' The main window of the first process whose main window title starts with TitleStart, or zero.
    ''' Mono gives every main window title as "null": there the first window whose title starts with
    ''' TitleStart is found among all windows while its program runs (GetProcessNameFromWindowName).
    ''' </summary>
    Public Function FindProcessByStringBeginOfMainwindow(ByVal TitleStart As String) As IntPtr
        For Each p As Process In Process.GetProcesses()
            Try
                If p.MainWindowTitle.StartsWith(TitleStart) Then Return p.MainWindowHandle
            Catch ex As Exception
            End Try
        Next
        Dim found As IntPtr = IntPtr.Zero
        If FindProcessByWindowNameBool(TitleStart) Then
            EnumWindows(Function(hWnd, lParam)
                            Dim title As New System.Text.StringBuilder(256)
                            GetWindowText(hWnd, title, title.Capacity)
                            If title.ToString.StartsWith(TitleStart) Then found = hWnd
                            Return found = IntPtr.Zero
                        End Function, IntPtr.Zero)
        End If
        Return found
    End Function

    Public Function MainManuModuleIsNOTRunning() As Boolean
        Return Not FindProcessByWindowNameBool("ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
    End Function

    ''' <summary>
    ''' The start check of the device programs: the suite's Bin folder must be there, since the
    ''' device-database service and the tools are started from it.
    ''' </summary>
    Public Function CheckECTDbServiceMain(ByVal applicationName As String, ByVal binFolder As String) As Boolean
        If System.IO.Directory.Exists(binFolder) Then Return True
        MsgBox("Can't find the " & applicationName & " installation folder:" & vbCrLf & binFolder, MsgBoxStyle.Critical, "Error")
        Return False
    End Function

    ''' <summary>Starts FileName with commandline and returns its process without waiting; Nothing when it can't start.</summary>
    Public Function ExecProcessLetGoAndReturnProcess(ByVal FileName As String, Optional ByVal commandline As String = "") As Process
        Try
            Return Process.Start(New ProcessStartInfo(LocalProgramPath(FileName), commandline) With {.UseShellExecute = False})
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A program's path as this system starts it: the "\" of the Windows paths the callers build
    ''' (e.g. ".\Bin\X.exe" from a relative data folder) turned into this system's separator, made
    ''' absolute, since Mono's runtime opens neither a "\" path nor starts a relative one. A bare
    ''' program name stays as it is, for the system to find.
    ''' </summary>
    Public Function LocalProgramPath(ByVal FileName As String) As String
        If Not FileName.Contains("\") AndAlso Not FileName.Contains("/") Then Return FileName
        Return System.IO.Path.GetFullPath(FileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Function

    ''' <summary>
    ''' The name of the program the process runs. Under Mono every managed program's process is
    ''' named after the runtime (mono-sgen); its program is the .exe on its command line. A process
    ''' that has ended since the list was taken has no name ("").
    ''' </summary>
    Public Function ProgramNameOfProcess(ByVal p As Process) As String
        Dim name As String = ""
        Try
            name = p.ProcessName
            If Not name.StartsWith("mono") Then Return name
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
