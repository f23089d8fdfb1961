' Finds, starts and stops other programs and notifies their message windows.
' GetProcessNameFromWindowName first maps a window name to a process-name prefix. The Find
' functions compare that prefix, ignoring case, with each running process's name, and only then
' ask FindWindow for a handle; the CalibrationPassword routines pass that handle to
' SuperSendMessage. ExecProcess starts a program and either waits for its Exited event, through
' ProcessExited and OnProcessExited, or gives it up to 10 seconds to respond. The remaining
' helpers convert window states to numbers and back, and read a process's file path and binary
' type.
Imports System.Windows.Forms

Public Module ProcessAndWindowModule
    ''' <summary>
    ''' Set False by ExecProcess before each wait and True by OnProcessExited; being module-wide, it
    ''' is shared by every waiting ExecProcess call.
    ''' </summary>
    Dim ProcessExited As Boolean

    ''' <summary>
    ''' Kernel32's GetBinaryType writes the executable kind into BinType and returns nonzero on
    ''' success.
    ''' </summary>
    Private Declare Function GetBinaryType Lib "Kernel32.dll" (ByVal Linkname As String, ByRef BinType As BinaryType) As Integer

    ' Plain ANSI strings: Mono's marshalling of a Declare's String (VBByRefStr) fails on Nothing.
    <Runtime.InteropServices.DllImport("user32", EntryPoint:="FindWindowA", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Private Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    Public Sub ClearWindowHandle(ByVal lpWindowName As String)
        ' ONLY FOR COMPATIBILITY
    End Sub

    ''' <summary>
    ''' Returns FindWindow's handle for the class and window name, or IntPtr.Zero when no window is
    ''' found.
    ''' </summary>
    Function FilteredFindWindow(ByVal lpClassName As String, ByVal lpWindowName As String, Optional ByVal TrueFindWindow As Boolean = False) As IntPtr
        Dim retv As IntPtr
        Dim h As IntPtr
        h = FindWindow(lpClassName, lpWindowName)
        If h.ToInt32 <> 0 Then
            retv = h
        Else
            retv = IntPtr.Zero
        End If
        Return retv
    End Function

    ''' <summary>
    ''' Returns True as soon as one process name starts with the prefix mapped from lpWindowName,
    ''' ignoring case. An unmapped name such as abc is its own prefix, so a process named ABCD
    ''' matches.
    ''' </summary>
    Public Function FindProcessByWindowNameBool(ByVal lpWindowName As String) As Boolean
        Dim p As Process
        Dim arrayProc() As Process
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each p In arrayProc
            ' Mono reads a process name only when asked, and throws for a process that has ended
            ' since the list was taken: that process is passed over.
            Try
                If ProgramNameOfProcess(p).ToUpper.StartsWith(GetProcessNameFromWindowName(lpWindowName).ToUpper) Then

                    Return True

                End If
            Catch ex As InvalidOperationException
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first matching process only gates the call: the handle comes from FindWindow by name
    ''' alone. It is Zero when no process matches, and also when a process matches but no such
    ''' window exists.
    ''' </summary>
    Public Function FindProcessByWindowName(ByVal lpClassName As String, ByVal lpWindowName As String, Optional ByVal TrueFindWindow As Boolean = False) As IntPtr
        Dim p As Process
        Dim arrayProc() As Process
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each p In arrayProc
            Try
                If ProgramNameOfProcess(p).ToUpper.StartsWith(GetProcessNameFromWindowName(lpWindowName).ToUpper) Then

                    Return FilteredFindWindow(lpClassName, lpWindowName, TrueFindWindow)

                End If
            Catch ex As InvalidOperationException
            End Try
        Next
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Adds one FindWindow result per matching process. Every entry comes from the same name
    ''' lookup, and the list is empty when nothing matches.
    ''' </summary>
    Public Function FindProcessesByWindowName(ByVal lpClassName As String, ByVal lpWindowName As String, Optional ByVal TrueFindWindow As Boolean = False) As List(Of IntPtr)
        Dim p As Process
        Dim arrayProc() As Process
        Dim Return_List As New List(Of IntPtr)
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each p In arrayProc
            If ProgramNameOfProcess(p).ToUpper.StartsWith(GetProcessNameFromWindowName(lpWindowName).ToUpper) Then
                Return_List.Add(FilteredFindWindow(lpClassName, lpWindowName, TrueFindWindow))
            End If
        Next
        Return Return_List
    End Function

    ''' <summary>
    ''' Maps a message-window or caption name to the process-name prefix the Find and Kill routines
    ''' match. A name not listed is returned unchanged, so a process name can be passed directly.
    ''' </summary>
    Public Function GetProcessNameFromWindowName(ByVal windowname As String) As String
        Select Case windowname
            Case "ELVENO_ECTDN_ASAP3_MSG_MANAGER"
                Return "ECTASAP3"
            Case "ELVENO_ECTDN_MAINMENU_MSG_MANAGER"
                Return "ECTMainMenu"
            Case "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER"
                Return "DalmeTra"
            Case "ELVENO_ECTDN_DISPLAY_MSG_MANAGER"
                Return "MelriZa"
            Case "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER"
                Return "IxdeLio"
            Case "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER"
                Return "ZenteVex"
            ' Both names map to the same process.
            Case "ELVENO_ECTDN_CHARTINGTOOL_MSG_MANAGER", "ECT Charting Tool"
                Return "WelneRex"
            Case "ECT Oscilloscope"
                Return "ECTOscilloscope"
            Case "ECServer TCP/IP"
                Return "ecucommserver"
            Case "ELVENO_ECTDN_LIVESTREAM_MSG_MANAGER"
                Return "LiveStream"
            Case Else
                Return windowname
        End Select
    End Function

    ''' <summary>
    ''' Kills only the first process whose name starts with the mapped prefix, ignoring case, then
    ''' returns. Exceptions from reading the name or from Kill reach the caller.
    ''' </summary>
    Public Sub KillProcessByWindowName(ByVal lpWindowName As String)
        Dim p As Process
        Dim pp As Process
        Dim arrayProc() As Process
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each pp In arrayProc
            If pp.ProcessName.ToUpper.StartsWith(GetProcessNameFromWindowName(lpWindowName).ToUpper) Then

                pp.Kill()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the process name is upper-cased, so ProcessName must be upper case to match: ABC
    ''' matches a process named AbcTool, while Abc matches nothing.
    ''' </summary>
    Public Sub KillProcessByName(ByVal ProcessName As String)
        Dim p As Process
        Dim pp As Process
        Dim arrayProc() As Process
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each pp In arrayProc
            If pp.ProcessName.ToUpper.StartsWith(ProcessName) Then

                pp.Kill()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same upper-case prefix rule as KillProcessByName and uses the first match only.
    ''' ApplicationPath is the process's first module file. It stays empty when no process matches
    ''' or its modules can't be read. ApplicationBinaryType keeps its incoming value when no process
    ''' matches.
    ''' </summary>
    Public Sub GetapplicationPathandTypeByProcessName(ByVal ProcessName As String, ByRef ApplicationPath As String, ByRef ApplicationBinaryType As BinaryType)
        Dim p As Process
        Dim pp As Process
        Dim arrayProc() As Process
        ApplicationPath = ""
        p = New Process
        arrayProc = Process.GetProcesses()
        For Each pp In arrayProc
            If pp.ProcessName.ToUpper.StartsWith(ProcessName) Then

                Try
                    ApplicationPath = pp.Modules.Item(0).FileName
                    Try
                        GetBinaryType(ApplicationPath, ApplicationBinaryType)
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Codes that GetBinaryType writes into BinType.
    ''' </summary>
    Public Enum BinaryType As Integer
        SCS_32BIT_BINARY = 0 'A Win32 based application
        SCS_64BIT_BINARY = 6 ' A Win64 based application
        SCS_DOS_BINARY = 1 ' An MS-DOS- based application
        SCS_OS216_BINARY = 5 ' A 16-bit OS/2-based application
        SCS_PIF_BINARY = 3 ' A PIF file that executes an MS-DOS- based application
        SCS_POSIX_BINARY = 4 ' AA POSIX based application
        SCS_WOW_BINARY = 2 ' A 16-bit Windows-based application 
    End Enum

    ''' <summary>
    ''' True only when no running process matches the prefix mapped from the main-menu message
    ''' window name.
    ''' </summary>
    Public Function SonoSolo() As Boolean
        If Not ProcessAndWindowModule.FindProcessByWindowNameBool("ELVENO_ECTDN_MAINMENU_MSG_MANAGER") Then
            SonoSolo = True
        Else
            SonoSolo = False
        End If
    End Function

    ''' <summary>
    ''' Encodes a window state as 2, 1 or 0. NumeroInWindowState reverses this, and any number other
    ''' than 1 or 2 decodes to Normal.
    ''' </summary>
    Public Function WindowStateInNumero(ByVal WindowState As FormWindowState) As Short
        If WindowState = FormWindowState.Maximized Then
            WindowStateInNumero = 2
        ElseIf WindowState = FormWindowState.Minimized Then
            WindowStateInNumero = 1
        Else
            WindowStateInNumero = 0
        End If
    End Function

    Public Function NumeroInWindowState(ByVal WindowStateNumero As Short) As FormWindowState
        If WindowStateNumero = 2 Then
            NumeroInWindowState = FormWindowState.Maximized
        ElseIf WindowStateNumero = 1 Then
            NumeroInWindowState = FormWindowState.Minimized
        Else
            NumeroInWindowState = FormWindowState.Normal
        End If
    End Function

    ''' <summary>
    ''' Starts FileName with its own folder as working directory, blocks the calling thread until it
    ''' exits, and returns its exit code; no window messages are pumped meanwhile.
    ''' </summary>
    Public Function ExecProcessAndWait(ByVal FileName As String, Optional commandline As String = "", Optional WaitForExit As Boolean = False) As Integer
        Dim directoryname As String = System.IO.Path.GetDirectoryName(FileName)
        Dim p1 As System.Diagnostics.Process = New System.Diagnostics.Process
        p1.StartInfo.WorkingDirectory = directoryname
        p1.StartInfo.FileName = FileName
        p1.StartInfo.Arguments = commandline
        p1.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        p1.Start()
        p1.WaitForExit()
        Dim exitCode As Integer = p1.ExitCode
        p1.Close()
        Return (exitCode)
    End Function

    Public Function ExecProcess(ByVal FileName As String, Optional commandline As String = "", Optional WaitForExit As Boolean = False) As Integer
        Dim Ris As Boolean
        Dim directoryname As String = ""
        Dim tt As Int64
        Dim retval As Integer = 1
        ProcessExited = False
        ' FileName is replaced by LocalProgramPath's result, and that result's folder is the
        ' default working directory.
        FileName = LocalProgramPath(FileName)
        directoryname = System.IO.Path.GetDirectoryName(FileName)
        ' A relative data folder (the registry's Path ".") is the caller's current folder: the
        ' program started there reads the same one.
        If Not System.IO.Path.IsPathRooted(Directory_Base_ECT()) Then directoryname = Environment.CurrentDirectory
        Dim p As System.Diagnostics.Process = New System.Diagnostics.Process()
        p.StartInfo.WorkingDirectory = directoryname
        p.StartInfo.FileName = FileName
        p.StartInfo.Arguments = commandline
        p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        ' Start returns False when no new process is started, for example when an existing one is
        ' reused; retval then stays 1.
        Ris = p.Start()
        If Ris Then
            ' The wait polls every 100 ms and calls Application.DoEvents so the caller's forms
            ' keep handling messages. The loop ends only once OnProcessExited sets the flag; there
            ' is no timeout.
            If WaitForExit Then
                ProcessExited = False
                AddHandler p.Exited, AddressOf OnProcessExited
                p.EnableRaisingEvents = True
                Do
                    System.Threading.Thread.Sleep(100)
                    Application.DoEvents()
                Loop Until ProcessExited
                retval = p.ExitCode
                RemoveHandler p.Exited, AddressOf OnProcessExited
                If Not p.HasExited Then p.Kill()
                p.Close()
            Else
                ' Without waiting, the loop gives the program up to 10000 ms to exit or to have a
                ' responding main window, calling Refresh on each pass. The return is then 1
                ' whatever happens.
                tt = Environment.TickCount()
                Do
                    If Not p.HasExited Then
                        p.Refresh()
                        If p.Responding Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop Until Environment.TickCount() - tt >= 10000
                p.Close()
            End If
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Exited handler: its only job is to set the flag that the wait loop in ExecProcess polls.
    ''' </summary>
    Private Sub OnProcessExited(sender As Object, e As EventArgs)
        ProcessExited = True
    End Sub

    ''' <summary>
    ''' Sends the clear-password message to each of three message windows that is found. A window
    ''' that is missing, or whose process isn't running, is skipped silently.
    ''' </summary>
    Public Sub CalibrationPasswordNeedsToBeCleared(ByVal DescriptorType As Integer, ByVal Calibration1basedIndex As Integer)
        Dim lpWindowName As IntPtr
        lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER", True)
        If lpWindowName.ToInt32 <> 0 Then
            Call SuperSendMessage(lpWindowName, WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If

        lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
        If lpWindowName.ToInt32 <> 0 Then
            Call SuperSendMessage(lpWindowName, WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If

        lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
        If lpWindowName.ToInt32 <> 0 Then
            Call SuperSendMessage(lpWindowName, WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Works like CalibrationPasswordNeedsToBeCleared, but covers four windows and sends the
    ''' new-password message. The window whose name equals exception is not sent it; any other
    ''' string notifies all four.
    ''' </summary>
    Public Sub CalibrationPasswordHasChanged(ByVal DescriptorType As Integer, ByVal Calibration1basedIndex As Integer, ByVal exception As String)
        Dim lpWindowName As IntPtr
        If exception <> "ELVENO_ECTDN_DISPLAY_MSG_MANAGER" Then
            lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER", True)
            If lpWindowName.ToInt32 <> 0 Then
                Call SuperSendMessage(lpWindowName, WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
        If exception <> "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER" Then
            lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
            If lpWindowName.ToInt32 <> 0 Then
                Call SuperSendMessage(lpWindowName, WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
        If exception <> "ELVENO_ECTDN_MAINMENU_MSG_MANAGER" Then
            lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
            If lpWindowName.ToInt32 <> 0 Then
                Call SuperSendMessage(lpWindowName, WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
        If exception <> "ELVENO_ECTDN_ASAP3_MSG_MANAGER" Then
            lpWindowName = FindProcessByWindowName(vbNullString, "ELVENO_ECTDN_ASAP3_MSG_MANAGER", True)
            If lpWindowName.ToInt32 <> 0 Then
                Call SuperSendMessage(lpWindowName, WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' BringToFront only changes the form's z-order.
    ''' </summary>
    Public Sub PortaInPrimoPianoLaWindow(ByRef frm As Form)
        frm.BringToFront()
    End Sub

End Module
