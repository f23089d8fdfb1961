' Hosts the agent process. Main publishes RemotableCOMMTypeLibClass as a singleton over an IPC
' channel, so every connecting tool shares one instance and its node list, and then hands over to
' RunWatchdog. The watchdog starts the remoting helper, polls with 1 ms sleeps and every 30
' seconds checks for an open tool window. When it finds none, it leaves the loop and EndRemoting
' shuts the helper down.
Option Explicit On

Imports CalneZa
Imports TalvaLor
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp


Namespace ECTCommAgent

Friend Module RemotingBootstrap

    ''' <summary>
    ''' Created in RunWatchdog and released in EndRemoting, so EndRemoting needs RunWatchdog to have
    ''' run first.
    ''' </summary>
    Public StartStopRemoting As GallaNor.RemotableCOMMStartStopClass
    Public SrvCOMM2ECT As GallaNor.RemotableCOMMInterface

    Dim confRunning As Boolean

    ''' <summary>
    ''' The agent's start: serves RemotableCOMMTypeLibClass to the tools at
    ''' ipc://EFIECTCOMMIPCPort/EFIECTCOMMServer, then watches their windows.
    ''' </summary>
    Public Sub Main()
        Dim props As IDictionary = New Hashtable()
        props("portName") = "EFIECTCOMMIPCPort"
        props("name") = "EFIECTCOMMServer"
        ChannelServices.RegisterChannel(New Ipc.IpcChannel(props, New BinaryClientFormatterSinkProvider(), New BinaryServerFormatterSinkProvider()), False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(ECTCommAgent.RemotableCOMMTypeLibClass), "EFIECTCOMMServer", WellKnownObjectMode.Singleton)
        RunWatchdog()
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until no tool is open. For example, if a tool window is found at
    ''' the 30000 ms check, the stopwatch restarts; the first check that finds none, at least 30 s
    ''' after the last restart, exits the loop.
    ''' </summary>
    Public Sub RunWatchdog()

        RuntimeStartup.Initialize()

        StartStopRemoting = New GallaNor.RemotableCOMMStartStopClass
        Call StartStopRemoting.InitRemoting(SrvCOMM2ECT)
        confRunning = True

        Dim oStopwatch As New System.Diagnostics.Stopwatch()

        oStopwatch.Start()

        Do

            If oStopwatch.ElapsedMilliseconds > 30 * 1000 Then

                If IsAnyToolWindowOpen() Then
                    oStopwatch.Restart()
                Else
                    Exit Do
                End If

            End If

            System.Threading.Thread.Sleep(1)

        Loop While confRunning

        EndRemoting()

    End Sub

    Public Sub EndRemoting()

        StartStopRemoting.EndRemoting()
        StartStopRemoting.Dispose()

    End Sub

    ''' <summary>
    ''' A nonzero handle for any of the six window titles counts as open; the titles are checked in
    ''' order and the first match returns True.
    ''' </summary>
    Function IsAnyToolWindowOpen() As Boolean
        If GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER").ToInt32 <> 0 Then
            Return True
        ElseIf GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER").ToInt32 <> 0 Then
            Return True
        ElseIf GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER").ToInt32 <> 0 Then
            Return True
        ElseIf GetWindowHandleFromWindowName(vbNullString, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER").ToInt32 <> 0 Then
            Return True
        ElseIf GetWindowHandleFromWindowName(vbNullString, "ECT Charting Tool").ToInt32 <> 0 Then
            Return True
        ElseIf GetWindowHandleFromWindowName(vbNullString, "ECT Oscilloscope").ToInt32 <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
End Namespace
