' Holds shared public flags, counters and short values, and sends notifications to the main menu's
' message-manager window. Each notify sub looks up that window by title on every call and sends a
' message only when the handle is nonzero, passing 5 and then the caller's integer. The two subs
' differ only in the message constant they send.
Namespace App.Notifications
Module MainMenuNotifier
    Public StatusFlagOne As Boolean
    Public StatusFlagTwo As Boolean = False ' Since vers. 1.9.53
    Public CounterOne As Integer '#30/4/2013
    Public FlagThree As Boolean
    Public CounterTwo As Integer
    Public FlagFour As Boolean
    Public CounterThree As Integer
    Public FlagFive As Boolean
    Public CounterFour As Integer
    Public FlagSix As Boolean
    Public CounterFive As Integer
    Public FlagSeven As Boolean
    Public FlagEight As Boolean
    Public ShortValueOne As Short
    Public FlagNine As Boolean
    Public ShortValueTwo As Short
    Public ShortValueThree As Short
    Public FlagTen As Boolean
    Public ShortValueFour As Short
    Public FlagEleven As Boolean
    Public FlagTwelve As Boolean

    ''' <summary>
    ''' Returns a fixed window title and reads or changes no state.
    ''' </summary>
    Public Function ProgrammerMessageManagerName() As String
        Dim managerName As String
        '08-03-2013: carrello x
        managerName = "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER"
        ProgrammerMessageManagerName = managerName
    End Function

    Public Sub NotifyMainMenu(ByVal value As Integer)
        ' Errors are ignored, so if the lookup fails, hWnd keeps its default zero and the send is
        ' skipped.
        On Error Resume Next
        Dim hWnd As IntPtr
        hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If hWnd.ToInt32() <> 0 Then
            CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, 5, value)
        End If
    End Sub

    ''' <summary>
    ''' Same lookup and skip-on-zero rule as NotifyMainMenu, but it sends the window-state message
    ''' constant.
    ''' </summary>
    Public Sub NotifyMainMenuWindowState(ByVal value As Integer)
        On Error Resume Next
        Dim hWnd As IntPtr
        hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If hWnd.ToInt32() <> 0 Then
            CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY_WINDOWSTATE, 5, value)
        End If
    End Sub

End Module
End Namespace
