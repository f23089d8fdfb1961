' Finds the message-manager windows of several companion tools by fixed window names and sends
' each one it finds a notify request, a close request or a window-state value. Each lookup stands
' alone: a zero handle means that window was not found, and that tool is skipped. Because of this,
' every method can be called whether or not the tools are running. IsAnyToolWindowOpen and
' CloseAllWindows also check ToolSettings.AppState.LoggerEnabled before looking for the logger
' window. CloseAllWindows ends the logger by window name rather than sending it a message. The
' module also keeps public flags, counters and the last window name and state as module-level
' state.
Imports CalneZa

Namespace WindowMessaging
    Module WindowMessenger
        Public CalibrationFlagA As Boolean
        Public DisplayFlagB As Boolean
        Public CalibrationCounter As Integer
        Public EditorFlagC As Boolean
        Public DisplayCounter As Integer
        Public EditorCounter As Integer
        Public ProgrammerCounter As Integer
        Public ChartingToolCounter As Integer
        Public Asap3Counter As Integer
        Public LoggerStartedFlag As Boolean
        Public LastWindowState As Short
        ''' <summary>
        ''' IsInitialized starts False explicitly; the other fields take the Visual Basic defaults
        ''' of False, 0 and Nothing.
        ''' </summary>
        Public IsInitialized As Boolean = False
        Public LastWindowName As String

        ''' <summary>
        ''' Sends WM_ECTDN_NOTIFY_REQUEST, with both message parameters zero, to five tools:
        ''' calibration, display, device editor, programmer and charting tool. The ASAP3 and main
        ''' menu windows are not sent the request. Each lookup uses False as its last argument, so
        ''' at most one charting window is reached.
        ''' </summary>
        Sub SendNotifyRequestToAll()
            Dim ProcessHandle As IntPtr = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CALIBRATION_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DISPLAY_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_PROGRAMMER_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CHARTINGTOOL_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_NOTIFY_REQUEST, 0, 0)
            End If
        End Sub


        ''' <summary>
        ''' Returns the main menu's message-manager window name as a constant string; nothing in the
        ''' lookup or send methods below uses it.
        ''' </summary>
        Function GetMainMenuWindowName() As String
            Return "EFI_ECTDN_MAINMENU_MSG_MANAGER"
        End Function


        ''' <summary>
        ''' Checks the tools in a fixed order and returns True at the first one found, so later
        ''' lookups are skipped. For example, if only the charting tool is running, the first four
        ''' lookups return zero, the fifth returns nonzero, and the logger is never checked. The
        ''' ASAP3 window is not checked here, so a running ASAP3 tool alone still gives False.
        ''' </summary>
        Function IsAnyToolWindowOpen() As Boolean

            If (ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CALIBRATION_MSG_MANAGER", False).ToInt32() <> 0) Then
                Return True
            End If

            If (ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DISPLAY_MSG_MANAGER", False).ToInt32() <> 0) Then
                Return True
            End If

            If (ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER", False).ToInt32() <> 0) Then
                Return True
            End If

            If (ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_PROGRAMMER_MSG_MANAGER", False).ToInt32() <> 0) Then
                Return True
            End If

            If (ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CHARTINGTOOL_MSG_MANAGER", False).ToInt32() <> 0) Then
                Return True
            End If

            ' The logger counts as open only when LoggerEnabled is set; a running logger is
            ' ignored when it is disabled. It is found with the Boolean lookup by window name
            ' rather than by a handle.
            If ToolSettings.AppState.LoggerEnabled = True Then
                If ProcessAndWindowModule.FindProcessByWindowNameBool("ECU_Logger") Then
                    Return True
                End If
            End If

            Return False

        End Function

        ''' <summary>
        ''' Sends WM_ECTDN_CLOSE to each of the calibration, display, device editor, programmer and
        ''' ASAP3 windows found. It then repeatedly closes charting tool windows, and finally ends
        ''' the logger process. A tool that is not running is skipped, so calling this with nothing
        ''' open does nothing.
        ''' </summary>
        Sub CloseAllWindows()

            Dim ProcessHandle As IntPtr

            'Close all ECT apps
            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CALIBRATION_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DISPLAY_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_PROGRAMMER_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_ASAP3_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ' The charting tool is looked up again after each close message, and the loop ends
            ' when the lookup returns zero or a window that was already sent a close message.
            ' This lets more than one charting window be closed. The last argument is True here,
            ' unlike the single lookups above.
            Dim ClosedHandles As New System.Collections.Generic.List(Of IntPtr)
            ' With two charting windows, A and B: the first pass finds A, records it and closes
            ' it; the second finds B and does the same; the third returns zero and the loop ends.
            ' If A is still found after its close message, Contains stops the loop instead of
            ' sending it a second close.
            Do
                ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CHARTINGTOOL_MSG_MANAGER", True)
                If (ProcessHandle.ToInt32() <> 0) Then
                    If ClosedHandles.Contains(ProcessHandle) Then Exit Do
                    ClosedHandles.Add(ProcessHandle)
                    MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
                End If
            Loop Until (ProcessHandle.ToInt32() = 0)

            ' Unlike the other tools, the logger is not sent a close message. Its process is ended
            ' by window name, and only when LoggerEnabled is set and the window is found.
            If ToolSettings.AppState.LoggerEnabled = True Then
                If ProcessAndWindowModule.FindProcessByWindowNameBool("ECU_Logger") Then
                    ProcessAndWindowModule.KillProcessByWindowName("ECU_Logger")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Sends the same close message as CloseAllWindows but to four tools only: calibration,
        ''' display, programmer and ASAP3. The logger is left running, and no charting loop is made.
        ''' </summary>
        Sub CloseCoreWindows()

            Dim ProcessHandle As IntPtr

            'Close all ECT apps except the device editor and the charting tool
            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CALIBRATION_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DISPLAY_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_PROGRAMMER_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

            ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_ASAP3_MSG_MANAGER", False)
            If (ProcessHandle.ToInt32() <> 0) Then
                MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_CLOSE, 0, 0)
            End If

        End Sub

        ''' <summary>
        ''' nAppIndex selects one tool: 2 calibration, 3 display, 4 device editor, 5 programmer, 7
        ''' charting tool and 8 ASAP3. Any other value, such as 1 or 6, matches no case and sends
        ''' nothing. blnValue goes as the first message parameter and zero as the second. For
        ''' example, (3, 1) sends WM_ECTDN_WINDOWSTATE with 1 to the display window, if one is
        ''' found.
        ''' </summary>
        Sub SendWindowState(ByVal nAppIndex As Short, ByVal blnValue As Short)

            Dim ProcessHandle As IntPtr
            Select Case nAppIndex
                Case 2
                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CALIBRATION_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If
                Case 3
                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DISPLAY_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If
                ' Case 8 comes before 4 in the source, but Select Case matches by value, so the
                ' order of cases does not change which tool is chosen.
                Case 8

                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_ASAP3_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If

                Case 4
                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If
                Case 5
                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_PROGRAMMER_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If
                Case 7
                    ' This lookup passes False, unlike the loop in CloseAllWindows, so only the
                    ' single charting window it returns gets the state.
                    ProcessHandle = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "EFI_ECTDN_CHARTINGTOOL_MSG_MANAGER", False)
                    If (ProcessHandle.ToInt32() <> 0) Then
                        MessageModule.SuperSendMessage(ProcessHandle, CommonModuleAC.WM_ECTDN_WINDOWSTATE, blnValue, 0)
                    End If
            End Select

        End Sub

    End Module
End Namespace
