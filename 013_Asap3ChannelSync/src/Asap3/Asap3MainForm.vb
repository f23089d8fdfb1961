' Drives the main window from a timer that polls shared flags in Asap3Main.MainFormState and
' Asap3ChannelSync.AsapDataSync. Click handlers mostly set request flags such as LineRequest or
' ReloadDevicesRequested, and the timer acts on them on its next throttled pass: it connects or
' disconnects the communication server, then redraws the buttons, status text and panel for one of
' three display states. The same pass applies queued window-state, maximize and alignment
' requests. On every tick it also closes the session client once LastCheckTick is older than
' ClientCheckTimeout. Load creates WindowMessaging and exports the workspace before it starts the
' timer, and FormClosing disposes that messaging object first.
Imports TalvaLor
Imports CalneZa
Imports Asap3ClassLibrary

Namespace Asap3
'*************************************************************
'*Modulo Principale di gestione delle UI di Asap3
'*************************************************************
Public Class Asap3MainForm

#Region "  Fields  "

    Public MyDisplayClickTime As Integer

#End Region 'Fields

#Region " Timer "
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The close request is checked on every tick, before the PassInterval throttle. The timer
        ' is stopped and the flag cleared before Close, so a later tick cannot call Close a second
        ' time, and Return keeps the rest of the tick from running against a closing form.
        If Asap3Main.MainFormState.CloseRequested Then
            Timer1.Enabled = False
            Asap3Main.MainFormState.CloseRequested = False
            Me.Close()
            Return
        End If

        ' Everything down to the alignment steps runs only once more than PassInterval ms have
        ' passed since LastPassTick. With LastPassTick = 10000 and PassInterval = 500, the block first
        ' runs at TickCount 10501, although the timer ticks every 15 ms.
        If (My.Computer.Clock.TickCount - Asap3Main.MainFormState.LastPassTick) > Asap3Main.MainFormState.PassInterval Then
            ' A pending device reload is done before LineRequest is handled, so a connect or
            ' disconnect on this pass works on the reloaded device list.
            If Asap3Main.MainFormState.ReloadDevicesRequested Then
                Asap3Main.MainFormState.ReloadDevicesIfRequested()
            End If
            ' Only 1 (connect) and 2 (disconnect) are handled, and any other value, including 0,
            ' does nothing here. Both cases reset LineRequest to 0 and re-enable
            ' CommunicationLine, which LineCommandCode disabled when it queued the request.
            Select Case Asap3Main.MainFormState.LineRequest

                Case 1

                    ' Forms timer ticks arrive through the message loop. Disabling the timer keeps
                    ' a second tick from running inside ConnectCommunicationServer if that call pumps messages.
                    Timer1.Enabled = False
                    If Not Asap3Main.MainFormState.LineConnected Then

                        ' The light switches to state 1 before the connect attempt is made, not
                        ' after it.
                        StatoSemaforoComunicazione(1)
                        Asap3Main.MainFormState.ConnectCommunicationServer(Me, False)

                        ' LineRequest is cleared whatever the outcome. If the line is still down,
                        ' the display block below sets it back to 1, so a failed connect is tried
                        ' again once the next PassInterval has passed.
                        Asap3Main.MainFormState.LineRequest = 0
                        CommunicationLineEnabled = True

                        ' LineConnected is read again because ConnectCommunicationServer can change it. LoadDevices
                        ' runs only when the line came up during that call.
                        If Asap3Main.MainFormState.LineConnected Then
                            Asap3Main.MainFormState.LoadDevices(False)
                        End If
                    Else
                        Asap3Main.MainFormState.LineRequest = 0
                        CommunicationLineEnabled = True
                    End If

                    Timer1.Enabled = True

                ' The light goes to state 4 only after an actual disconnect. When no line is up,
                ' the request is simply dropped and the button re-enabled.
                Case 2
                    If Asap3Main.MainFormState.LineConnected Then
                        Asap3Main.MainFormState.DisconnectCommunicationServer()
                        Asap3Main.MainFormState.LineRequest = 0
                        CommunicationLineEnabled = True
                        StatoSemaforoComunicazione(4)
                        Asap3Main.MainFormState.MarkPassDone()

                    Else
                        Asap3Main.MainFormState.LineRequest = 0
                        CommunicationLineEnabled = True
                    End If
            End Select

            ' There are three display states. When LineConnected is false, every button is off. When
            ' IsSessionOpen is set, only Stop is on and the panel is shown. Otherwise both start
            ' buttons are on.
            If (Not Asap3Main.MainFormState.LineConnected) Then

                MainPanel.Visible = False

                ' The device ID is read from the same source in all three display branches, then
                ' trimmed and upper-cased, so " ab " is shown on the start button as "AB".
                Dim innerDeviceID As String = DeviceSession.AppContext.SharedData.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim.ToUpper

                StartWithCurrentDeviceButton.Text = DeviceSession.AppContext.Lng("Asap3MainForm", "BUTTON_START", Nothing) & " " & innerDeviceID

                ' Each control write in these branches is guarded by a comparison, so a pass
                ' writes a control only when its value has to change.
                If StartWithCurrentDeviceButton.Enabled Then
                    StartWithCurrentDeviceButton.Enabled = False
                End If

                If SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = False
                End If

                If StopButton.Enabled Then
                    StopButton.Enabled = False
                End If

                Dim SleepText As String = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_DICONNECTEDFROMCOMMUNICATIONSERVER", Nothing)

                If Not ConnectionDetails.Text = SleepText Then
                    ConnectionDetails.Text = SleepText
                End If

                ' While LineConnected is false, this queues request 1 again, so the next pass through
                ' the block repeats case 1.
                Asap3Main.MainFormState.LineRequest = 1
            ElseIf Asap3ChannelSync.AsapDataSync.IsSessionOpen Then

                MainPanel.Visible = True

                Dim innerDeviceID As String = DeviceSession.AppContext.SharedData.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim.ToUpper

                StartWithCurrentDeviceButton.Text = DeviceSession.AppContext.Lng("Asap3MainForm", "BUTTON_START", Nothing) & " " & innerDeviceID

                If StartWithCurrentDeviceButton.Enabled Then
                    StartWithCurrentDeviceButton.Enabled = False
                End If

                If SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = False
                End If

                If Not StopButton.Enabled Then
                    StopButton.Enabled = True
                End If

                Dim ConnectionText As String = ""

                ' IsReceiving chooses between the connected text and the waiting text.
                If Asap3ChannelSync.AsapDataSync.IsReceiving Then
                    Dim ausysystemname As String = ""

                    ' A Nothing AusyName becomes "", so the concatenation and the <> "" test below
                    ' always get a string.
                    If Asap3Shared.AusyName IsNot Nothing Then
                        ausysystemname = Asap3Shared.AusyName
                    End If

                    ' In SYSTEMCALL mode the connected text appears only when a system name is
                    ' known, and the status is blank otherwise. In every other mode the connected
                    ' text is shown even when the name is empty.
                    If Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.SYSTEMCALL Then
                        If ausysystemname <> "" Then
                            ConnectionText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_CONNECTED", Nothing) & " " & ausysystemname
                        Else
                            ConnectionText = ""
                        End If
                    Else
                        ConnectionText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_CONNECTED", Nothing) & " " & ausysystemname
                    End If
                Else
                    ConnectionText = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_WAITINGFORCONNECTION", Nothing)
                End If

                If Not ConnectionDetails.Text = ConnectionText Then
                    ConnectionDetails.Text = ConnectionText
                End If

            Else
                Dim innerDeviceID As String = DeviceSession.AppContext.SharedData.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim.ToUpper

                StartWithCurrentDeviceButton.Text = DeviceSession.AppContext.Lng("Asap3MainForm", "BUTTON_START", Nothing) & " " & innerDeviceID

                ' The start-with-current-device button is enabled only when the trimmed ID is
                ' non-empty. An ID of "AB" enables it, while "" or " " disables it, although its
                ' label is still updated.
                If StartWithCurrentDeviceButton.Enabled <> (innerDeviceID.Trim() <> "") Then
                    StartWithCurrentDeviceButton.Enabled = (innerDeviceID.Trim() <> "")

                End If

                ' This third branch is reached only with LineConnected true and no open session,
                ' so both start buttons can be used and Stop cannot.
                If Not SelectDeviceAndStartButton.Enabled Then
                    SelectDeviceAndStartButton.Enabled = True
                End If

                If StopButton.Enabled Then
                    StopButton.Enabled = False
                End If

                MainPanel.Visible = False

                Dim SleepText As String = DeviceSession.AppContext.Lng("frmWinEditor", "ASAP3_SLEEPMODE", Nothing)

                If Not ConnectionDetails.Text = SleepText Then
                    ConnectionDetails.Text = SleepText
                End If

            End If

            ' MarkPassDone and RefreshGrids run after the display is updated, on every throttled
            ' pass, whichever display branch ran.
            Asap3Main.MainFormState.MarkPassDone()
            Asap3Main.MainFormState.RefreshGrids()

            If Asap3Main.MainFormState.WindowStateRequested Then
                Asap3Main.MainFormState.WindowStateRequested = False
                Try
                    ' The stored state is applied only when it moves the form into or out of
                    ' Minimized. For example, a Normal form given a request that maps to Maximized
                    ' matches neither clause and is left alone, while a Minimized form given a
                    ' Normal request is restored.
                    If (Me.WindowState = FormWindowState.Minimized And ProcessAndWindowModule.NumeroInWindowState(Asap3Main.MainFormState.RequestedWindowState) <> FormWindowState.Minimized) Or (Me.WindowState <> FormWindowState.Minimized And ProcessAndWindowModule.NumeroInWindowState(Asap3Main.MainFormState.RequestedWindowState) = FormWindowState.Minimized) Then
                        Me.WindowState = ProcessAndWindowModule.NumeroInWindowState(Asap3Main.MainFormState.RequestedWindowState)
                    End If
                Catch ex As Exception
                    ' A failure to apply the stored state is logged and dropped. WindowStateRequested is
                    ' already cleared, so it is not retried.
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If

            ' State 2 sends NotifyRunning(1) once and moves to 3. FormClosing sends NotifyRunning(0)
            ' only from state 3, so the 0 call always follows an earlier 1 call.
            Select Case Asap3Main.MainFormState.MainMenuNoticeState
                Case 2
                    Asap3Main.MainMenuNotifier.NotifyRunning(1)
                    Asap3Main.MainFormState.MainMenuNoticeState = 3

            End Select

            ' The ceiling is applied only when both flags are set. MaximizeRequested alone is just
            ' cleared, and a CeilingRequested without it stays set until a later maximize request
            ' arrives.
            If Asap3Main.MainFormState.MaximizeRequested Then
                Asap3Main.MainFormState.MaximizeRequested = False
                If Asap3Main.MainFormState.CeilingRequested Then
                    Asap3Main.MainFormState.CeilingRequested = False
                    FormAndControlModule.maximizeFormWithCeiling(Screen.FromControl(Me), Me, Asap3Main.MainFormState.Ceiling)
                End If

            End If

            ' The four alignment requests are applied in a fixed order: top, left, height, then
            ' width. Each flag is cleared before its call, so each request is attempted at most
            ' once.
            If Asap3Main.MainFormState.TopAlignmentRequested Then
                Asap3Main.MainFormState.TopAlignmentRequested = False
                FormAndControlModule.TryTopAlignment(Me, Asap3Main.MainFormState.TopAlignment)
            End If

            If Asap3Main.MainFormState.LeftAlignmentRequested Then
                Asap3Main.MainFormState.LeftAlignmentRequested = False
                FormAndControlModule.TryLeftAlignment(Me, Asap3Main.MainFormState.LeftAlignment)
            End If


            If Asap3Main.MainFormState.HeightAlignmentRequested Then
                Asap3Main.MainFormState.HeightAlignmentRequested = False
                FormAndControlModule.TryHeightAlignment(Me, Asap3Main.MainFormState.HeightAlignment)
            End If

            If Asap3Main.MainFormState.WidthAlignmentRequested Then
                Asap3Main.MainFormState.WidthAlignmentRequested = False
                FormAndControlModule.TryWidthAlignment(Me, Asap3Main.MainFormState.WidthAlignment)
            End If

        End If

        ' This check runs on every tick, outside the PassInterval throttle. With LastCheckTick =
        ' 20000 and ClientCheckTimeout = 3000, CloseAsapClient is first called at TickCount 23001.
        If Asap3ChannelSync.AsapDataSync.IsSessionOpen Then
            If (My.Computer.Clock.TickCount - Asap3ChannelSync.AsapDataSync.LastCheckTick) > Asap3Main.MainFormState.ClientCheckTimeout Then
                Asap3ChannelSync.AsapDataSync.CloseAsapClient() 'close the socket for reopen
            End If
        End If
    End Sub
#End Region 'Timer

#Region "Toolliks. "

    Private Sub SettingsMenu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingsMenu2.Click
        ' Settings open only while IsSessionOpen is false. GlobalVariables.CalibrationEnabled is read after the dialog
        ' closes, and only 1 shows Panel2.
        If Not Asap3ChannelSync.AsapDataSync.IsSessionOpen Then
            FrmSetCom.ShowDialog()


            If GlobalVariables.CalibrationEnabled = 1 Then
                DeviceSession.AppContext.MainSplitContainer.Panel2Collapsed = False
            Else
                DeviceSession.AppContext.MainSplitContainer.Panel2Collapsed = True
            End If


        End If
    End Sub

    Private Sub AboutM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutM.Click
        ' The previous value of enableTimer is kept and restored once the modal dialog closes.
        Dim flagdepra As Boolean = Globals.SessionState.enableTimer
        Globals.SessionState.enableTimer = True
        Asap3Main.MainFormState.AboutDialog.ShowDialog()
        Globals.SessionState.enableTimer = flagdepra
    End Sub

    Private Sub Asap3MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Teardown runs in this order: the messaging object created in Load, the workspace files,
        ' the open session, the communication line, and finally the main-menu notice.
        Asap3Main.MainFormState.WindowMessaging.Dispose()
        WorkspaceTransfer.WorkspaceSyncModule.ClearWorkspaceFiles()

        If Asap3ChannelSync.AsapDataSync.IsSessionOpen Then
            Asap3ChannelSync.AsapDataSync.StopCommunication() 'close the udp
        End If

        If Asap3Main.MainFormState.LineConnected Then
            Asap3Main.MainFormState.DisconnectCommunicationServer()
        End If

        ' Moving to state 4 means a second FormClosing sends no further notice, and the timer's
        ' case 2 no longer matches.
        If Asap3Main.MainFormState.MainMenuNoticeState = 3 Then
            Asap3Main.MainMenuNotifier.NotifyRunning(0)
            Asap3Main.MainFormState.MainMenuNoticeState = 4
        End If
    End Sub

    Private Sub MainPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MainPanel.Paint

    End Sub

#End Region 'Toolliks.

#Region "Form Sub"
    Private Sub Asap3MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registration and the WindowMessaging object are set up first, because FormClosing
        ' disposes WindowMessaging without a null check.
        CommonModuleAC.Register_WM_ECTDN_x()
        Asap3Main.MainFormState.WindowMessaging = New ClsWindowMessaging()
        Change_BackgroundImage(My.Resources.logo_200_2015)

        ' The light starts out matching the current LineConnected value, so a line that is already
        ' up shows state 1 at once.
        If Asap3Main.MainFormState.LineConnected Then
            StatoSemaforoComunicazione(1)
        Else
            StatoSemaforoComunicazione(4)
        End If

        If Asap3Main.MainFormState.ImportWorkspaceAtLoad Then
            WorkspaceTransfer.WorkspaceSyncModule.ImportWorkspace()
        End If

        ' SyncEnabled is switched on only after any import and before the first export.
        WorkspaceTransfer.WorkspaceSyncModule.SyncEnabled = True
        WorkspaceTransfer.WorkspaceSyncModule.ExportWorkspace()


        ' The timer is enabled last, so the first tick runs only after messaging, the light and
        ' the workspace are set up.
        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' The back colour is always forced to the same fixed RGB value. The image is set only while
    ''' none is present, so once one is set, later calls with a different image leave it unchanged.
    ''' </summary>
    Public Sub Change_BackgroundImage(ByVal immagine As System.Drawing.Image)
        If Me.BackColor <> System.Drawing.Color.FromArgb(139, 169, 227) Then
            Me.BackColor = System.Drawing.Color.FromArgb(139, 169, 227)
        End If

        If Me.BackgroundImage Is Nothing Then
            Me.BackgroundImage = immagine
        End If
    End Sub
#End Region

#Region "COMMON FUNC "
    Private Sub CommunicationLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommunicationLine.Click
        LineCommandCode()
    End Sub

    ''' <summary>
    ''' This does nothing while LineConnected is true. Otherwise the button stays disabled until the
    ''' timer handles request 1.
    ''' </summary>
    Public Sub LineCommandCode()
        If Not Asap3Main.MainFormState.LineConnected Then
            Asap3Main.MainFormState.LineRequest = 1
            ' Disabling the button keeps repeated clicks from queueing anything while the timer
            ' has not yet handled request 1.
            CommunicationLine.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The timer sets this to re-enable CommunicationLine after it handles a line request.
    ''' </summary>
    Public Property CommunicationLineEnabled As Boolean
        Get
            Return CommunicationLine.Enabled
        End Get
        Set(value As Boolean)
            CommunicationLine.Enabled = value
        End Set
    End Property

    Public Property CommunicationLineImage As Image
        Get
            Return CommunicationLine.Image
        End Get
        Set(value As Image)
            CommunicationLine.Image = value
        End Set
    End Property

    ''' <summary>
    ''' Only 1 (green) and 4 (red) are handled. Any other value leaves the image, tooltip and
    ''' LightState unchanged.
    ''' </summary>
    Public Sub StatoSemaforoComunicazione(ByVal Flag As Integer)
        Select Case Flag

            Case 1

                Me.CommunicationLineImage = My.Resources.semaforoverde16x16

                SetToolTipText(CommunicationLine, Asap3Main.MainFormState.OnLineToolTip)
                ' LightState records the last flag that was handled, either 1 or 4.
                Asap3Main.MainFormState.LightState = Flag

            Case 4

                Me.CommunicationLineImage = My.Resources.semafororosso16x16

                SetToolTipText(CommunicationLine, Asap3Main.MainFormState.OffLineToolTip)

                Asap3Main.MainFormState.LightState = Flag

        End Select
    End Sub
#End Region

    Private Sub Asap3MainForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub

    Private Sub Asap3MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each Resize sends the integer value of the current FormWindowState, so minimizing,
        ' maximizing and restoring are all reported.
        Asap3Main.MainMenuNotifier.NotifyWindowState(CInt(Me.WindowState))
    End Sub

    Private Sub Asap3MainForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd fires when the user finishes a move or resize, so the workspace is exported
        ' once per drag rather than on every Resize event.
        WorkspaceTransfer.WorkspaceSyncModule.ExportWorkspace()
    End Sub

    Private Sub StartWithCurrentDeviceButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartWithCurrentDeviceButton.Click
        ' This is the same ReloadDevicesRequested and ReloadDevicesIfRequested pair that the timer runs before handling
        ' requests.
        Asap3Main.MainFormState.ReloadDevicesRequested = True
        Asap3Main.MainFormState.ReloadDevicesIfRequested()

        Asap3ChannelSync.AsapDataSync.OpenMainDevice()
    End Sub

    Private Sub StopButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopButton.Click
        ' Stop has an effect only while IsSessionOpen is set.
        If Asap3ChannelSync.AsapDataSync.IsSessionOpen Then
            Asap3ChannelSync.AsapDataSync.StopCommunication()
        End If
    End Sub

    Private Sub SelectDeviceAndStartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectDeviceAndStartButton.Click
        Asap3Main.MainFormState.ReloadDevicesRequested = True
        Asap3Main.MainFormState.ReloadDevicesIfRequested()
        ' Device selection starts only when LineConnected is true and IsSessionOpen is false.
        If Asap3Main.MainFormState.LineConnected AndAlso Asap3ChannelSync.AsapDataSync.IsSessionOpen = False AndAlso (Asap3ChannelSync.AsapDataSync.IsSessionOpen = False) Then
            Asap3ChannelSync.AsapDataSync.StartSession(Me, "", "")


        End If

    End Sub

End Class
End Namespace
