Imports TalvaLor
Imports CalneZa

Namespace Asap3Main
''' <summary>
''' The state of the ASAP3 window: the communication line (its requests and light), the one-shot
''' requests that other programs send by window message, and the timer's pacing.
''' </summary>
Module MainFormState
    ''' <summary>Another program asked this one to close (WM_ECTDN_CLOSE).</summary>
    Public CloseRequested As Boolean
    ''' <summary>The timer's work runs once every PassInterval ms, counted from LastPassTick.</summary>
    Public LastPassTick As Long
    Public PassInterval As Long = 500
    ''' <summary>The device list is to be read again before a start.</summary>
    Public ReloadDevicesRequested As Boolean
    ''' <summary>Request on the communication line: 1 connect, 2 disconnect, 0 none.</summary>
    Public LineRequest As Integer
    ''' <summary>The communication line is connected.</summary>
    Public LineConnected As Boolean
    ''' <summary>The light shown: 1 green, 4 red, and the tooltips of the two.</summary>
    Public LightState As Integer
    Public OnLineToolTip As String = "ON LINE"
    Public OffLineToolTip As String = "OFF LINE"
    ''' <summary>Window state asked by the main menu (WM_ECTDN_WINDOWSTATE).</summary>
    Public WindowStateRequested As Boolean
    Public RequestedWindowState As Integer
    ''' <summary>Main-menu notice: 2 to send "running", 3 sent, 4 "closed" sent.</summary>
    Public MainMenuNoticeState As Integer = 2
    ''' <summary>Layout requests of the main menu: ceiling, top, left, height and width, with their values.</summary>
    Public MaximizeRequested As Boolean
    Public CeilingRequested As Boolean
    Public Ceiling As Integer
    Public TopAlignmentRequested As Boolean
    Public TopAlignment As Integer
    Public LeftAlignmentRequested As Boolean
    Public LeftAlignment As Integer
    Public HeightAlignmentRequested As Boolean
    Public HeightAlignment As Integer
    Public WidthAlignmentRequested As Boolean
    Public WidthAlignment As Integer
    ''' <summary>The ASAP3 client socket is closed when the server's checks stop for this long (ms).</summary>
    Public ClientCheckTimeout As Long = 10000
    ''' <summary>The workspace the main menu hands over (~Import_Asap3) is read at load.</summary>
    Public ImportWorkspaceAtLoad As Boolean = True
    Public WindowMessaging As Asap3.ClsWindowMessaging
    Public AboutDialog As New CalneZa.AboutBox(My.Application.Info.AssemblyName, "ECT ASAP3", My.Application.Info.Version.ToString, My.Application.Info.CompanyName, My.Application.Info.Copyright, My.Application.Info.Description, My.Application.Info.ProductName, False)

    ''' <summary>Reads the device list again when ReloadDevicesRequested asks for it.</summary>
    Public Sub ReloadDevicesIfRequested()
        If ReloadDevicesRequested Then
            ReloadDevicesRequested = False
            LoadDevices(True)
        End If
    End Sub

    Public Sub LoadDevices(ByVal msgAllowed As Boolean)
        DeviceSession.AppContext.SharedData.LoadDeviceList(Asap3.Asap3MainForm, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, "ECTASAP3", msgAllowed, True, False)
    End Sub

    ''' <summary>Connects to the communication server (started when it is not running).</summary>
    Public Sub ConnectCommunicationServer(ByVal owner As Form, ByVal quiet As Boolean)
        If DeviceSession.AppContext.CommChannels Is Nothing Then
            DeviceSession.AppContext.CommChannels = {New ECTServerNode(CStr(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("IP", "127.0.0.1")), False)}
        End If
        Dim node As ECTServerNode = DeviceSession.AppContext.CommChannels(0)
        node.ECTCommObj.LanciaServer()
        node.Connected = node.ECTCommObj.SCO_InitComunicazione("ECTASAP3")
        LineConnected = node.Connected
        DeviceSession.AppContext.ConnectionState = If(LineConnected, 1, 2)
    End Sub

    ''' <summary>Stops a running session and leaves the communication server.</summary>
    Public Sub DisconnectCommunicationServer()
        If Asap3ChannelSync.AsapDataSync.IsSessionOpen Then Asap3ChannelSync.AsapDataSync.StopCommunication()
        DeviceSession.AppContext.CommChannels(0).CloseCommunicationWithTheNode()
        LineConnected = False
    End Sub

    ''' <summary>Marks the end of one pass of the timer's work.</summary>
    Public Sub MarkPassDone()
        LastPassTick = My.Computer.Clock.TickCount
    End Sub

    ''' <summary>Shows in the grids what the telegrams have read and written.</summary>
    Public Sub RefreshGrids()
        If Asap3ChannelSync.AsapDataSync.IsSessionOpen Then Asap3ChannelSync.AsapDataSync.RefreshAsapGrids()
    End Sub

    ''' <summary>The ASAP3 program has no tool window of its own to show or hide.</summary>
    Public Sub SetToolWindowVisible(ByVal visible As Boolean)
    End Sub
End Module
End Namespace

Namespace Asap3Main
''' <summary>Tells the main menu that ASAP3 runs (1) or has closed (0), and its window state.</summary>
Module MainMenuNotifier
    Public Sub NotifyRunning(ByVal running As Integer)
        SendToMainMenu(CommonModuleAC.WM_ECTDN_NOTIFY, running)
    End Sub

    Public Sub NotifyWindowState(ByVal windowState As Integer)
        SendToMainMenu(CommonModuleAC.WM_ECTDN_NOTIFY_WINDOWSTATE, windowState)
    End Sub

    Private Sub SendToMainMenu(ByVal message As Integer, ByVal value As Integer)
        Dim x As IntPtr = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If x.ToInt64 <> 0 Then MessageModule.SuperSendMessage(x, message, MessageModule.Message_Group.MSGGRP_ASAP, value)
    End Sub
End Module
End Namespace
