' Holds shared module-level state flags and sends notification messages carrying a caller-supplied
' flag to the window found under a fixed main-menu name, skipping the send when no such window is
' found.
Imports CalneZa

Namespace MemInterface
Module MemInterfaceModule

    Public IsSessionActive As Boolean
    Public IsInitialized As Boolean = False
    Public RetryCount As Integer
    Public IsLoggingEnabled As Boolean
    Public TimeoutSeconds As Integer
    Public IsDebugMode As Boolean
    Public LastErrorCode As Integer
    Public IsWindowVisible As Boolean
    Public SelectedIndex As Integer
    Public IsPollingActive As Boolean
    Public BufferSize As Integer
    Public IsConnected As Boolean
    Public IsCompleted As Boolean
    Public StatusFlags As Short
    Public IsAcknowledged As Boolean
    Public ActionCode As Short
    Public ProgressPercent As Short
    Public IsUpdatePending As Boolean
    Public RetryDelay As Short
    Public IsMenuOpen As Boolean
    Public IsStartupComplete As Boolean

#Region "Interface WindowsMessages"

    Public Function GetProgrammerWindowName() As String
        ' Returns the result by assigning to the function name, so every call yields the same
        ' fixed window name.
        GetProgrammerWindowName = "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER"
    End Function

    Public Sub NotifyMainMenu(ByVal pFLAG As Integer)

        ' Any error while finding or messaging the window is skipped and execution continues, so
        ' callers never receive an exception from this sub.
        On Error Resume Next

        Dim hWnd As System.IntPtr

        hWnd = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)

        ' A zero handle means the lookup found no window, so no message is sent.
        If hWnd.ToInt32 <> 0 Then
            ' pFLAG is passed as the last message argument, after a fixed 5.
            SuperSendMessage(hWnd, WM_ECTDN_NOTIFY, 5, pFLAG)
        End If

    End Sub

    Public Sub NotifyMainMenuWindowState(ByVal pFLAG As Integer)

        On Error Resume Next

        Dim hWnd As System.IntPtr

        hWnd = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)

        ' Uses the same lookup and zero-handle check as NotifyMainMenu; only the message constant
        ' differs.
        If hWnd.ToInt32 <> 0 Then
            SuperSendMessage(hWnd, WM_ECTDN_NOTIFY_WINDOWSTATE, 5, pFLAG)
        End If

    End Sub

#End Region

End Module
End Namespace
