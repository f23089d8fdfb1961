' Drives the suite's companion tool windows from outside by finding each one by title or title
' prefix and sending it custom WM_ECTDN messages. These messages request a notification, pass on a
' window state, or ask the window to close. Each method looks up its targets one at a time and
' skips any lookup that returns a zero handle, so a tool that is not running is never an error.
' The target lists differ from method to method. The ECU_Logger process is handled only when
' EcuLoggerChecked is set, and then by a process check or kill rather than a message. None of the
' shown methods read or write the public fields declared here.
Option Explicit On

Imports CalneZa

Namespace WindowStateNotifier

    Module WindowNotifier

        Public IsNotifyPending As Boolean

        Public IsCloseRequested As Boolean

        Public LastWindowState As Integer

        Public IsLoggerStopped As Boolean

        Public RetryCount As Integer

        Public ReservedValue1 As Integer

        Public ReservedValue2 As Integer

        Public TargetProcessId As Integer

        Public WindowIndex As Integer

        Public IsBusy As Boolean

        Public LastMessageCode As Short

        Public IsInitialized As Boolean = False

        Public LastStatusText As String

        Public CalibrationEditorWindowState As Integer

        Public ASServiceWindowState As Integer


        ''' <summary>
        ''' Sends WM_ECTDN_NOTIFY_REQUEST, with both parameters zero, to five targets: the
        ''' calibration, display, device editor and programmer managers and the window titled
        ''' exactly ECT Charting Tool. The ASAP3 manager and ECT Oscilloscope get no request. Only
        ''' the first window matching each name is reached, because the single-handle lookup is
        ''' used.
        ''' </summary>
        Public Sub SendNotifyRequestToAll()

            Dim MsgWindow As System.IntPtr

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            Return

        End Sub

        ''' <summary>
        ''' Returns the main menu's own manager name, which is not among the names the other methods
        ''' here send to.
        ''' </summary>
        Public Function GetMainMenuManagerName() As String

            Return "ELVENO_ECTDN_MAINMENU_MSG_MANAGER"

        End Function

        ''' <summary>
        ''' Returns True at the first target found, in the order below, so the remaining lookups are
        ''' skipped. The ASAP3 manager is not checked, so a running ASAP3 manager alone gives False.
        ''' Charting Tool and Oscilloscope are matched by exact title here, while CloseAllWindows
        ''' matches them by title prefix.
        ''' </summary>
        Public Function IsAnyWindowOpen() As Boolean

            Dim MsgWindow As System.IntPtr

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ECT Oscilloscope")

            If MsgWindow.ToInt32 <> 0 Then
                Return True
            End If

            ' ECU_Logger counts as open only when the main menu's EcuLoggerChecked flag is True;
            ' otherwise a running logger does not affect the result.
            If EctMain.MainMenuStartup.EcuLoggerChecked Then

                If ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECU_Logger") Then
                    Return True
                End If

            End If

            Return False

        End Function


        ''' <summary>
        ''' Sends WM_ECTDN_CLOSE to every known tool, ASAP3 manager included, and kills ECU_Logger
        ''' when it is enabled. The display manager is the only target enumerated, so each running
        ''' display instance gets its own close; every other manager gets one message, to its first
        ''' match.
        ''' </summary>
        Public Sub CloseAllWindows()

            Dim MsgWindow As System.IntPtr
            Dim WindowsList As New List(Of IntPtr)
            Dim index As System.IntPtr

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            WindowsList = ProcessAndWindowModule.GetWindowHandlesFromWindowName("ELVENO_ECTDN_DISPLAY_MSG_MANAGER")

            ' An empty list means no display instance is running, and nothing is sent to the
            ' display manager.
            For Each index In WindowsList

                MessageModule.SuperSendMessage(index, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)

            Next


            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If


            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_ASAP3_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ' Matched by title prefix and repeated until nothing is found: the same handle comes
            ' back until its window is gone. The send does not wait for the tool here (user32
            ' stand-in), so each round waits a tenth of a second, or the messages flood the tool.
            ' A tool still there after five seconds (busy, or asking the user) is left open.
            Dim started As Integer = Environment.TickCount()
            ' Worked example: a tool that never goes away receives about 50 close messages (5000
            ' ms divided by the 100 ms sleep) before the loop gives up, and fewer if the lookups
            ' themselves are slow.
            Do
                MsgWindow = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
                If MsgWindow.ToInt32 <> 0 Then
                    MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
                    System.Threading.Thread.Sleep(100)
                End If
            Loop Until MsgWindow.ToInt32 = 0 OrElse Environment.TickCount() - started >= 5000


            ' The timer is restarted so the oscilloscope gets its own five seconds; with both
            ' tools stuck, the method spends about ten seconds in these loops.
            started = Environment.TickCount()
            Do
                MsgWindow = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
                If MsgWindow.ToInt32 <> 0 Then
                    MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
                    System.Threading.Thread.Sleep(100)
                End If
            Loop Until MsgWindow.ToInt32 = 0 OrElse Environment.TickCount() - started >= 5000


            ' The logger is not asked to close: its process is killed, and only when the main
            ' menu's EcuLoggerChecked flag is set.
            If EctMain.MainMenuStartup.EcuLoggerChecked Then

                If ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECU_Logger") Then

                    ProcessAndWindowModule.KillProcessByWindowName("ECU_Logger")

                End If

            End If

        End Sub

        ''' <summary>
        ''' Closes a subset of the tools: the calibration, display, programmer and ASAP3 managers.
        ''' The device editor, charting tool, oscilloscope and logger are left running. Only the
        ''' first display manager found is closed, whereas CloseAllWindows closes every display
        ''' instance.
        ''' </summary>
        Public Sub CloseCoreWindows()

            Dim MsgWindow As System.IntPtr

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_ASAP3_MSG_MANAGER")
            If MsgWindow.ToInt32 <> 0 Then
                MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            Return

        End Sub

        ''' <summary>
        ''' Sends a window-state value to the one tool whose ID is given: 2 is calibration, 3
        ''' display, 4 device editor, 5 programmer, 7 the window titled exactly ECT Charting Tool,
        ''' and 8 ASAP3. StatoWindow is widened from Short and sent as wParam, with lParam zero.
        ''' </summary>
        Public Sub SendWindowState(ByVal ActasID As Short, ByVal StatoWindow As Short)

            Dim MsgWindow As System.IntPtr

            Select Case ActasID
                Case 2

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
                    If MsgWindow.ToInt32 <> 0 Then

                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)

                    End If

                Case 3

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
                    If MsgWindow.ToInt32 <> 0 Then
                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)
                    End If

                Case 8

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_ASAP3_MSG_MANAGER")
                    If MsgWindow.ToInt32 <> 0 Then
                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)
                    End If

                Case 4

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
                    If MsgWindow.ToInt32 <> 0 Then
                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)
                    End If

                Case 5

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
                    If MsgWindow.ToInt32 <> 0 Then
                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)
                    End If

                Case 7

                    MsgWindow = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ECT Charting Tool")
                    If MsgWindow.ToInt32 <> 0 Then
                        MessageModule.SuperSendMessage(MsgWindow, CommonModuleAC.WM_ECTDN_WINDOWSTATE, StatoWindow, 0)
                    End If

                ' Any other ID, such as 1 or 6, sends nothing, as does an ID whose window is not
                ' running; the caller gets no sign either way.
                Case Else

            End Select

        End Sub

    End Module

End Namespace
