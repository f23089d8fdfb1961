Imports System.Runtime.InteropServices

''' <summary>
''' Window messages between the programs of the suite, and their debug and log output.
''' </summary>
Public Module MessageModule

    Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Ansi Function SendMessageCopy Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByRef lParam As COPYDATASTRUCT) As IntPtr

    Public Const WM_COPYDATA As Integer = &H4A

    ''' <summary>
    ''' Who sends a WM_ECTDN_NOTIFY, WM_ECTDN_NOTIFY_WINDOWSTATE or WM_ECTDN_NOTIFY_REQUEST, in
    ''' wParam. The displays send 3, the device editor 4, the programmer 5, the charting tool 7
    ''' and the oscilloscope 9.
    ''' </summary>
    Public Enum Message_Group
        MSGGRP_ECTMAINMENU = 1
        MSGGRP_CALIB_EDITOR = 2
        MSGGRP_DISPLAY = 3
        MSGGRP_DEVEDIT = 4
        MSGGRP_PROGRAMMER = 5
        MSGGRP_ASAP = 6
        MSGGRP_ECT = 7
        MSGGRP_OSCILLOSCOPE = 9
    End Enum

    ''' <summary>The data block a WM_COPYDATA message carries.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    ''' <summary>
    ''' Sends a message to the window and waits until it is handled. Where the call cannot be
    ''' made, the failure is written to the debug output and Zero returned.
    ''' </summary>
    Public Function SuperSendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
        Try
            Return SendMessage(hWnd, wMsg, New IntPtr(wParam), New IntPtr(lParam))
        Catch ex As Exception
            SuperDebugPrint("SuperSendMessage: " & ex.Message)
            Return IntPtr.Zero
        End Try
    End Function

    ''' <summary>
    ''' Sends a WM_COPYDATA block. The receiver may read lpData only while it handles the message.
    ''' </summary>
    Public Function SuperSendMessageCopy(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef data As COPYDATASTRUCT) As IntPtr
        Try
            Return SendMessageCopy(hWnd, wMsg, New IntPtr(wParam), data)
        Catch ex As Exception
            SuperDebugPrint("SuperSendMessageCopy: " & ex.Message)
            Return IntPtr.Zero
        End Try
    End Function

    ''' <summary>
    ''' A debug message with its level: 0 and 1 errors, 3 timings, 5 progress, 10 and up the
    ''' communication layer.
    ''' </summary>
    Public Sub SendDebugMessage(ByVal level As Integer, ByVal message As String)
        SuperDebugPrint("<" & level.ToString & "> " & message)
    End Sub

    ''' <summary>
    ''' Appends a line to the program's log in the Logfiles folder; newLog starts the file again.
    ''' </summary>
    Public Sub WriteLog(ByVal message As String, ByVal newLog As Boolean)
        Dim logFile As String = Directory_Log_File_ECT() & "\" & CurrentProcessName & ".log"
        Dim line As String = Now.ToString("yyyy/MM/dd HH:mm:ss.fff") & " " & message & vbCrLf
        Try
            If newLog Then
                System.IO.File.WriteAllText(logFile, line)
            Else
                System.IO.File.AppendAllText(logFile, line)
            End If
        Catch ex As Exception
            SuperDebugPrint("WriteLog: " & ex.Message)
        End Try
    End Sub

End Module
