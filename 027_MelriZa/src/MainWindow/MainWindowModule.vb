' Drives the main window of the program: a Windows Forms timer calls RunUpdateCycle, which keeps
' splitter layout and knob-editor state current on every tick and, throttled by the fast or slow
' poll period, runs the freeze check, tab layout and RefreshMainWindow. RefreshMainWindow
' dispatches one-shot request flags held in MelriZaCommonModule and ActiveWindowProvider, clearing
' each before acting on it, and usually ends the pass with a poll tick. Before device or
' connection work, polling is disabled and PollingModule.WaitForPendingWorker drains the
' background reader; polling is re-enabled afterwards. Tab handlers pause
' MainWindowModule.IsUpdating and TabChangeTimer, rearrange the page containers, and then restore
' both to their earlier state. Keyboard shortcuts, control search, tab creation and renaming, and
' progress-bar helpers share the same global window state. Shutdown runs CloseAllWindows, which
' the caller can cancel through its ByRef flag, and then DisposeResources.
Imports System.IO
Imports System.Drawing.Printing
Imports DevComponents.DotNetBar.Controls
Imports System.ComponentModel
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.FormAndControlModule
Imports TalvaLor
Imports MelriZa
Imports ApplicationRuntime
Imports DisplayWorkspace
Imports App.DeviceStatus
Imports App.KnobControl
Imports DeviceVersionLoader
Imports PotentiometerCalibration
Imports MelriZaCommon
Imports CalibrationMessaging
Imports CalibrationData
Imports ClientHelpers
Imports MenuHelpers
Imports ApplicationState
Imports DialogService
Imports AccessControl

Namespace MainWindow
Module MainWindowModule

    ''' <summary>
    ''' MainTabStrip and the other public control fields are assigned outside this module and must
    ''' be set before the tab and layout routines run; ArrangeTabContainers checks only MainTabStrip
    ''' for Nothing, and its splitter and status-strip branches use SideSplitter, ContentPanel,
    ''' PrimaryStatusStrip, SecondaryStatusStrip and SideStatusStrip directly.
    ''' </summary>
    Public MainTabStrip As DevComponents.DotNetBar.SuperTabStrip
    ''' <summary>
    ''' OnTabSelectedChanged and OnTabRemoved switch this timer off while they work and then put
    ''' back whatever Enabled state it had before, so those handlers never turn it on if it was off.
    ''' </summary>
    Public TabChangeTimer As System.Windows.Forms.Timer
    Public ContentPanel As System.Windows.Forms.Panel
    Public SideSplitter As DevComponents.DotNetBar.ExpandableSplitter
    Public SideStatusStrip As System.Windows.Forms.StatusStrip
    Public PrimaryStatusStrip As System.Windows.Forms.StatusStrip
    Public SecondaryStatusStrip As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' Index into the flattened control list built by SearchControls of the last match; -1 means
    ''' nothing has matched yet, which makes the next forward scan start at element 0.
    ''' </summary>
    Private _searchPosition As Integer = -1
    Private _windowMessaging As clsWindowMessaging
    ''' <summary>
    ''' Last seen Top and Left of the fixed-screens splitter; UpdateSplitterPosition compares
    ''' against these so that it re-lays out only after the splitter actually moves.
    ''' </summary>
    Public _lastSplitterTop As Integer
    Public _lastSplitterLeft As Integer
    Public _pendingTabName As String
    ''' <summary>
    ''' StartUpdateTimer replaces this instance with a new timer that has OnUpdateTimerTick
    ''' attached; this module attaches no handler to the initial instance.
    ''' </summary>
    Public UpdateTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Current throttle period for the heavy part of RunUpdateCycle, switched between the fast and
    ''' the slow poll period according to grid visibility; it starts at the fast period.
    ''' </summary>
    Public UpdateIntervalMs As Integer = PollingModule.GetFastPollPeriod()
    ''' <summary>
    ''' Master switch for RunUpdateCycle. It is a different flag from
    ''' MelriZaCommonModule.IsUpdating, which RefreshMainWindow treats as a one-shot layout request.
    ''' Tab handlers and the connection branches clear it temporarily and then restore it.
    ''' </summary>
    Public IsUpdating As Boolean = False
    ''' <summary>
    ''' Starts as DateTime.MinValue, so the first throttled check in RunUpdateCycle always finds
    ''' enough elapsed time and runs the heavy block at once.
    ''' </summary>
    Public LastUpdateTime As DateTime
    ''' <summary>
    ''' Re-entrancy guard for RefreshMainWindow. That method calls DoEvents, which can deliver
    ''' another timer tick and re-enter it; while this flag is set the nested call returns
    ''' immediately.
    ''' </summary>
    Private _isRefreshing As Boolean


    '--------------------------------------------------------------------------------------------
    'ROUTINES LEGATE AGLI EVENTI DI TIMER
    '--------------------------------------------------------------------------------------------
    Public Sub StartUpdateTimer()

        ' A new timer is created on every call. The 10 ms tick only drives RunUpdateCycle, whose
        ' heavier work is throttled separately by UpdateIntervalMs, so the tick rate is not the
        ' refresh rate.
        UpdateTimer = New System.Windows.Forms.Timer
        AddHandler UpdateTimer.Tick, AddressOf OnUpdateTimerTick
        UpdateTimer.Interval = 10
        UpdateTimer.Enabled = True

        ' Updates are enabled immediately. The PollStopwatch created here is stopped by
        ' CloseAllWindows, so shutdown expects StartUpdateTimer to have run first.
        MainWindowModule.IsUpdating = True

        PollingModule.PollStopwatch = New System.Diagnostics.Stopwatch()
        PollingModule.PollStopwatch.Start()

    End Sub
    Private Sub OnUpdateTimerTick(ByVal b As System.Object, ByVal e As System.EventArgs)
        Call RunUpdateCycle()
    End Sub
    ''' <summary>
    ''' Runs on every timer tick while MainWindowModule.IsUpdating is True. The splitter check and
    ''' the editor and knob handling run on every tick; the workspace, freeze check, tab layout and
    ''' full refresh run only when the throttle allows.
    ''' </summary>
    Public Sub RunUpdateCycle()

        If MainWindowModule.IsUpdating = True Then

            Call UpdateSplitterPosition()

            Call UpdateStackedIndicators()

            ' With the grid visible the fast poll period is used, otherwise the slow one;
            ' UpdateIntervalMs is written only when it differs from the period currently wanted.
            If MelriZaCommonModule.IsGridVisible = True Then

                If MainWindowModule.UpdateIntervalMs <> PollingModule.GetFastPollPeriod() Then
                    MainWindowModule.UpdateIntervalMs = PollingModule.GetFastPollPeriod()
                End If

            Else
                If MainWindowModule.UpdateIntervalMs <> PollingModule.SetSlowPollPeriod() Then
                    MainWindowModule.UpdateIntervalMs = PollingModule.SetSlowPollPeriod()
                End If

            End If


            ' When the fast period is in force the block runs on every tick; otherwise it runs
            ' only once UpdateIntervalMs has passed since LastUpdateTime. For example, with a 500
            ' ms slow period and 10 ms ticks it runs about once every 50 ticks. VB's Or evaluates
            ' both sides, so the elapsed time is computed either way.
            Dim execTime As DateTime = DateTime.Now
            Dim elapsedMs As TimeSpan = execTime.Subtract(MainWindowModule.LastUpdateTime)
            If MainWindowModule.UpdateIntervalMs = PollingModule.GetFastPollPeriod() Or _
                elapsedMs.TotalMilliseconds >= MainWindowModule.UpdateIntervalMs Then

                ' The timestamp is taken before the work, so the interval is measured from start
                ' to start and the time spent in the steps below does not delay the next run.
                MainWindowModule.LastUpdateTime = execTime

                ' Order matters: the pending workspace is applied first, then
                ' CheckFreezeRayStatus, which may disable the form and set LeftBound, then the tab
                ' tooltips and containers, and last RefreshMainWindow, which consumes that
                ' LeftBound request in the same pass.
                WorkspaceModule.ApplyPendingWorkspace()

                Call CheckFreezeRayStatus()

                Call LayoutTabPages()

                Call RefreshMainWindow()

            Else
            End If

        End If

    End Sub
    ''' <summary>
    ''' Dispatches one-shot requests. Each flag is set by other code and is cleared here before its
    ''' action runs, so each request executes once. The reload, import and print-preview requests
    ''' that must wait for conditions stay set and are retried on later passes. The method usually
    ''' ends with a poll tick.
    ''' </summary>
    Public Sub RefreshMainWindow()
        Dim indiceForm As Integer
        Dim isPotFound As Boolean
        Dim isArrayFound As Boolean
        Dim isResetArrayFound As Boolean

        ' The method returns without work while an async background read is busy or while
        ' OnDeviceListLoaded is completing, so device state is not touched mid-update. These
        ' returns happen before _isRefreshing is set and leave it unchanged.
        If PollingModule.UseAsyncReads Then
            If AppContext.AppContext.MainForm.DataListBackgroundReader.IsBusy Then
                Exit Sub
            End If
        End If
        If AppContext.AppContext.IsWorkerCompleting Then
            Exit Sub
        End If
        If _isRefreshing Then
            Exit Sub
        End If
        ' From here on, every exit path must reset _isRefreshing. The ProgressValue branch below
        ' does so before its Exit Sub; without that, all later refreshes would be skipped.
        _isRefreshing = True
        If MelriZaCommonModule.SaveRequested = True Then
            MelriZaCommonModule.SaveRequested = False
            Call CalibrationTools.RefreshUpdatableState()
        End If
        If MelriZaCommonModule.IsRunning = True Then
            MelriZaCommonModule.IsRunning = False
            Call CalibrationTools.UpdateCommandVisibility()
        End If
        If MelriZaCommonModule.IsCalibrationOpen = True Then
            MelriZaCommonModule.IsCalibrationOpen = False
            Call CalibrationNotifier.SyncCalibrationTickAndIndex(MelriZaCommonModule.CalibrationData)
            Call CalibrationTools.NotifyLoadedDevices()
        End If
        If KnobController.RetryPending Then
            KnobController.RetryHandshake()
        End If
        If KnobController.RetryPending Then
            KnobController.RetrySerialHandshake()
        End If

        ' A window queued for closing by ActiveWindowProvider is closed here on the UI thread.
        ' WindowToClose is reset to -1 first so the request is not repeated, and the DoEvents that
        ' follows is why the _isRefreshing guard is needed.
        Dim windowToClose As Integer
        If ActiveWindowProvider.WindowToClose >= 0 Then
            windowToClose = ActiveWindowProvider.WindowToClose
            ActiveWindowProvider.WindowToClose = -1
            MelriZaCommonModule.ItemControllers(windowToClose).CloseWindow()
            My.Application.DoEvents()
        End If
        ' Keeps each loaded window's two status-strip icons in step with its form state. Visible
        ' is written, and the strip and panel repainted, only when the value differs, which avoids
        ' a repaint on every pass. This relies on a StatusStrip named "info" holding the items
        ' "stackedcontrolsimage" and "outsidecontrolsimage" whenever the panel has controls.
        Dim maxindarray As Integer = UBound(MelriZaCommonModule.FormStates)
        For indiceForm = 0 To maxindarray
            If MelriZaCommonModule.FormStates(indiceForm).Loaded Then
                If MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Count > 0 Then
                    If CType(CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Items("stackedcontrolsimage"), System.Windows.Forms.ToolStripItem).Visible <> MelriZaCommonModule.FormStates(indiceForm).SomeControlsAreStacked Then
                        CType(CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Items("stackedcontrolsimage"), System.Windows.Forms.ToolStripItem).Visible = MelriZaCommonModule.FormStates(indiceForm).SomeControlsAreStacked
                        CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Refresh()
                        MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Refresh()
                    End If
                    If CType(CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Items("outsidecontrolsimage"), System.Windows.Forms.ToolStripItem).Visible <> MelriZaCommonModule.FormStates(indiceForm).SomeControlsAreOutside Then
                        CType(CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Items("outsidecontrolsimage"), System.Windows.Forms.ToolStripItem).Visible = MelriZaCommonModule.FormStates(indiceForm).SomeControlsAreOutside
                        CType(MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Controls.Item("info"), StatusStrip).Refresh()
                        MelriZaCommonModule.ItemControllers(indiceForm).ContentPanel.Refresh()
                    End If
                End If
            End If
        Next

        ' The password-clear request is consumed whatever its category, but it is acted on only
        ' for category 1. Display and strip-chart windows are handled only when the request index
        ' is 1; calibration windows must match both the index and the category.
        If ActiveWindowProvider.PasswordClearRequest.IsPending Then
            ActiveWindowProvider.PasswordClearRequest.IsPending = False
            If ActiveWindowProvider.PasswordClearRequest.Category = 1 Then
                ClientUtilityModule.ShowToast(ActiveWindowProvider.PasswordClearRequest.Message)
                Dim maxForm As Integer = UBound(MelriZaCommonModule.FormStates)
                For formIndex As Integer = 0 To maxForm
                    If MelriZaCommonModule.FormStates(formIndex).Loaded Then
                        Select Case MelriZaCommonModule.FormStates(formIndex).Sottomodalita_comunicazione
                            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                                DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                                If ActiveWindowProvider.PasswordClearRequest.Index = 1 Then
                                    ' For each updatable type-6 control whose calibration type
                                    ' equals the request category, the common password for index 1
                                    ' is set to an empty string. The potentiometer's side grid is
                                    ' then hidden and its second layout column collapsed to zero
                                    ' width.
                                    For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(formIndex).Values
                                        If ctrl.CtrlAggiornabile Then
                                            Select Case ctrl.tipo
                                                Case 6
                                                    If ctrl.CalibrazionePassaggio.CalibrationType = ActiveWindowProvider.PasswordClearRequest.Category Then
                                                        AppContext.AppContext.GridFilterService.SetCommonPassword(ctrl.DbMisBasePuro_get(), 1, "")
                                                        Dim pot As Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(ctrl.windowindex).FindPotentiometer(ctrl.MyKeyInCollection, isPotFound)
                                                        If isPotFound Then
                                                            pot.MySideGrid.Visible = False
                                                            pot.MyLayout.ColumnStyles(1).Width = 0
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                                ' For a matching calibration window the stored password is emptied
                                ' and the parameter and Parola flags are cleared. Every
                                ' type-104/105 array control is reset: stability None, vector
                                ' toolstrip off, grid hidden, and the first-run and reset-layout
                                ' flags set so the array rebuilds on its next update.
                                If MelriZaCommonModule.FormStates(formIndex).Base.Calibration1BasedIndex = ActiveWindowProvider.PasswordClearRequest.Index And _
                                    MelriZaCommonModule.FormStates(formIndex).Base.DescriptorCategory = ActiveWindowProvider.PasswordClearRequest.Category Then
                                    AppContext.AppContext.GridFilterService.SetCommonPassword(MelriZaCommonModule.FormStates(formIndex).Base.DeviceShortName_base, MelriZaCommonModule.FormStates(formIndex).Base.Calibration1BasedIndex, "")
                                    MelriZaCommonModule.FormStates(formIndex).Base.DeviceParametersOk = False
                                    MelriZaCommonModule.FormStates(formIndex).Base.Parola_Ok = False
                                    For Each arrCtrl As CtrlWinClass In MelriZaCommonModule.ControlCache(formIndex).Values
                                        Select Case arrCtrl.tipo
                                            Case 104, 105
                                                Dim calArray As Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(arrCtrl.windowindex).GetCalibrationArray(arrCtrl.MyKeyInCollection, isArrayFound)
                                                calArray.Stability = ECTConst.ArrayStabilitylevels.None
                                                calArray.SetToolStripVettore(False)
                                                calArray.SplitGridE2D.Visible = False
                                                arrCtrl.CalibrationArray_First_Run = True
                                                arrCtrl.CalibrationArray_Reset_Layout = True
                                        End Select
                                    Next
                                End If
                        End Select
                    End If
                Next
            End If
        End If

        ' The reload request follows the same matching rules as the password-clear request above.
        ' Display windows reset the password per matching control through CalibrationTableTools;
        ' calibration windows reload their device parameters before their array controls are reset
        ' in the same way.
        If ActiveWindowProvider.CalibrationReloadRequest.IsPending Then
            ActiveWindowProvider.CalibrationReloadRequest.IsPending = False
            If ActiveWindowProvider.CalibrationReloadRequest.Category = 1 Then
                ClientUtilityModule.ShowToast(ActiveWindowProvider.CalibrationReloadRequest.Message)
                Dim maxForm As Integer = UBound(MelriZaCommonModule.FormStates)
                For formIndex As Integer = 0 To maxForm
                    If MelriZaCommonModule.FormStates(formIndex).Loaded Then
                        Select Case MelriZaCommonModule.FormStates(formIndex).Sottomodalita_comunicazione
                            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                                DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                                If ActiveWindowProvider.CalibrationReloadRequest.Index = 1 Then
                                    For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(formIndex).Values
                                        If ctrl.CtrlAggiornabile Then
                                            Select Case ctrl.tipo
                                                Case 6
                                                    If ctrl.CalibrazionePassaggio.CalibrationType = ActiveWindowProvider.CalibrationReloadRequest.Category Then
                                                        CalibrationTableTools.ResetCalibrationPassword(formIndex, ctrl)
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                                If MelriZaCommonModule.FormStates(formIndex).Base.Calibration1BasedIndex = ActiveWindowProvider.CalibrationReloadRequest.Index And _
                                    MelriZaCommonModule.FormStates(formIndex).Base.DescriptorCategory = ActiveWindowProvider.CalibrationReloadRequest.Category Then
                                    ' Both flags are cleared before LoadDeviceParameters runs, so
                                    ' the window counts as unverified until the reload sets them
                                    ' again.
                                    MelriZaCommonModule.FormStates(formIndex).Base.DeviceParametersOk = False
                                    MelriZaCommonModule.FormStates(formIndex).Base.Parola_Ok = False
                                    PollingModule.LoadDeviceParameters(formIndex, AppContext.AppContext.GetDeviceName(formIndex))
                                    For Each arrCtrl As CtrlWinClass In MelriZaCommonModule.ControlCache(formIndex).Values
                                        Select Case arrCtrl.tipo
                                            Case 104, 105
                                                Dim calArray As Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(arrCtrl.windowindex).GetCalibrationArray(arrCtrl.MyKeyInCollection, isResetArrayFound)
                                                calArray.Stability = ECTConst.ArrayStabilitylevels.None
                                                calArray.SetToolStripVettore(False)
                                                calArray.SplitGridE2D.Visible = False
                                                arrCtrl.CalibrationArray_First_Run = True
                                                arrCtrl.CalibrationArray_Reset_Layout = True
                                        End Select
                                    Next
                                End If
                        End Select
                    End If
                Next
            End If
        End If

        ' ProgressValue goes from 2 to 3 here with NotifyMainMenu(1), and from 3 to 4 in
        ' DisposeResources with NotifyMainMenu(0). Reaching 2 ends this pass early: none of the
        ' layout, connection or polling steps below run until the next pass.
        If MelriZaCommonModule.ProgressValue = 2 Then
            CalibrationNotifier.NotifyMainMenu(1)
            MelriZaCommonModule.ProgressValue = 3
            _isRefreshing = False
            Exit Sub
        End If

        ' Two one-shot layout requests with the same effect: the export workspace is rebuilt and
        ' the tab containers are re-arranged. MelriZaCommonModule.IsUpdating here is a request
        ' flag, not the MainWindowModule.IsUpdating that gates the timer.
        If MelriZaCommonModule.IsUpdating = True Then
            MelriZaCommonModule.IsUpdating = False
            WorkspaceModule.BuildExportWorkspace()
            Call ArrangeTabContainers()
        End If
        If MelriZaCommonModule.IsRefreshing = True Then
            MelriZaCommonModule.IsRefreshing = False
            WorkspaceModule.BuildExportWorkspace()
            Call ArrangeTabContainers()
        End If
        ' The form is maximized only when the IsSaved flag and MaximizePending are both set;
        ' IsSaved is cleared even when no maximize is pending. The target screen is the one
        ' currently hosting the main form.
        If MelriZaCommonModule.IsSaved = True Then
            MelriZaCommonModule.IsSaved = False
            If MelriZaCommonModule.MaximizePending = True Then
                MelriZaCommonModule.MaximizePending = False
                Dim currentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromControl(AppContext.AppContext.MainForm)
                maximizeFormWithCeiling(currentScreen, AppContext.AppContext.MainForm, MelriZaCommonModule.SelectedRow)
            End If
        End If

        ' Each alignment request applies one edge or one size of the main form from its stored
        ' value, then rebuilds the export workspace so the exported layout matches the window.
        If MelriZaCommonModule.IsChanged = True Then
            MelriZaCommonModule.IsChanged = False
            TryTopAlignment(AppContext.AppContext.MainForm, MelriZaCommonModule.SelectedColumn)
            WorkspaceModule.BuildExportWorkspace()
        End If
        If MelriZaCommonModule.HasFocus = True Then
            MelriZaCommonModule.HasFocus = False
            TryLeftAlignment(AppContext.AppContext.MainForm, MelriZaCommonModule.FocusedIndex)
            WorkspaceModule.BuildExportWorkspace()
        End If
        If MelriZaCommonModule.IsCollapsed = True Then
            MelriZaCommonModule.IsCollapsed = False
            TryHeightAlignment(AppContext.AppContext.MainForm, MelriZaCommonModule.ZoomLevel)
            WorkspaceModule.BuildExportWorkspace()
        End If
        If MelriZaCommonModule.IsHighlighted = True Then
            MelriZaCommonModule.IsHighlighted = False
            TryWidthAlignment(AppContext.AppContext.MainForm, MelriZaCommonModule.HistoryIndex)
            WorkspaceModule.BuildExportWorkspace()
        End If

        ' Connection-state requests: IsSelectedAll, IsLocked2 and IsTimerRunning refresh the
        ' connection state and restart the read processor; IsHidden only refreshes the connection
        ' state.
        If MelriZaCommonModule.IsSelectedAll = True Then
            MelriZaCommonModule.IsSelectedAll = False

            AppContext.AppContext.RefreshConnectionState()

            AppContext.AppContext.RestartReadProcessor()
        End If
        If MelriZaCommonModule.IsLocked2 = True Then
            MelriZaCommonModule.IsLocked2 = False
            AppContext.AppContext.RefreshConnectionState()

            AppContext.AppContext.RestartReadProcessor()
        End If

        If MelriZaCommonModule.IsHidden = True Then
            MelriZaCommonModule.IsHidden = False

            AppContext.AppContext.RefreshConnectionState()
        End If
        If MelriZaCommonModule.IsTimerRunning = True Then
            MelriZaCommonModule.IsTimerRunning = False
            AppContext.AppContext.RefreshConnectionState()
            AppContext.AppContext.RestartReadProcessor()
        End If
        ' LeftBound carries a connection command set by RequestPotAction and CheckFreezeRayStatus:
        ' 1 connects once, 10 connects with retries, and 2 disconnects. It is reset to 0 first so
        ' the command runs once. In every case polling is disabled and the pending worker drained
        ' before the connection changes.
        Select Case MelriZaCommonModule.LeftBound
            Case 1
                MelriZaCommonModule.LeftBound = 0
                MainWindowModule.IsUpdating = False
                AppContext.AppContext.PollingEnabled = False
                PollingModule.WaitForPendingWorker()
                ' A connection is tried only when device 0 is not already connected. On success
                ' the grid is shown, editing is enabled and LastBeepTick restarts, so
                ' CheckFreezeRayStatus waits a full 3000 ms before its next beep. The
                ' communication line and polling are re-enabled whether or not the attempt
                ' succeeds.
                If Not AppContext.AppContext.Devices(0).Connected Then
                    PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
                    CalibrationTools.ApplyLogoAndRefresh(True)
                    PollingModule.RefreshEnabledDeviceTables()
                    CalibrationTools.NotifyLoadedDevices()
                    If AppContext.AppContext.Devices(0).Connected Then
                        MelriZaCommonModule.IsGridVisible = True
                        EditPermissions.SetReadOnly(False)
                        AppContext.AppContext.LastBeepTick = System.Environment.TickCount
                    End If
                End If
                AppContext.AppContext.MainForm.CommunicationLineEnabled = True
                AppContext.AppContext.PollingEnabled = True
                MainWindowModule.IsUpdating = True
            Case 10
                MelriZaCommonModule.LeftBound = 0

                ' The main form stays disabled through the retry loop. It makes up to 30 attempts,
                ' 1 s apart, on the UI thread, so the window can be unresponsive for about 30 s
                ' plus connect time; a connection on the fourth attempt costs about 3 s of
                ' sleeping.
                AppContext.AppContext.MainForm.Enabled = False
                MainWindowModule.IsUpdating = False
                AppContext.AppContext.PollingEnabled = False
                PollingModule.WaitForPendingWorker()
                If Not AppContext.AppContext.Devices(0).Connected Then
                    For retryCount As Integer = 1 To 30
                        PollingModule.ConnectToServer(AppContext.AppContext.Devices(0))
                        If AppContext.AppContext.Devices(0).Connected Then
                            Exit For
                        End If
                        System.Threading.Thread.Sleep(1000)
                    Next
                    CalibrationTools.ApplyLogoAndRefresh(True)
                    PollingModule.RefreshEnabledDeviceTables()
                    CalibrationTools.NotifyLoadedDevices()
                    If AppContext.AppContext.Devices(0).Connected Then
                        MelriZaCommonModule.IsGridVisible = True
                        EditPermissions.SetReadOnly(False)
                        AppContext.AppContext.LastBeepTick = System.Environment.TickCount
                    End If
                End If
                AppContext.AppContext.MainForm.CommunicationLineEnabled = True
                AppContext.AppContext.PollingEnabled = True
                MainWindowModule.IsUpdating = True
                AppContext.AppContext.MainForm.Enabled = True
            Case 2
                MelriZaCommonModule.LeftBound = 0
                AppContext.AppContext.PollingEnabled = False
                PollingModule.WaitForPendingWorker()
                ' The disconnect runs only when device 0 is connected. It stops communication,
                ' forces one last poll tick, hides the grid, sets comm state 4 and clears device
                ' data, window layouts, potentiometer tables and calibration arrays. This case
                ' leaves MainWindowModule.IsUpdating unchanged.
                If AppContext.AppContext.Devices(0).Connected Then
                    PollingModule.StopCommunication()
                    PollingModule.ForceRefresh = True
                    PollingModule.OnPollTick(True)
                    PollingModule.ForceRefresh = False
                    MelriZaCommonModule.IsGridVisible = False
                    AppContext.AppContext.SetCommState(4)
                    AppContext.AppContext.ClearDeviceData()
                    CalibrationTools.ApplyLogoAndRefresh(True)
                    PollingModule.ClearAllWindowLayouts()
                    PollingModule.SetPotentiometerTables(1100)
                    PollingModule.ResetCalibrationArrays()
                    CalibrationTools.NotifyLoadedDevices()
                End If
                AppContext.AppContext.MainForm.CommunicationLineEnabled = True
                AppContext.AppContext.PollingEnabled = True
        End Select

        ' The remaining requests form a chain: a trend request comes first, else a window-state
        ' request, else everything below including the final poll. A pass that handles either of
        ' the first two therefore skips polling once.
        If MelriZaCommonModule.IsConnected = True Then
            MelriZaCommonModule.IsConnected = False
            Call AppContext.AppContext.PutTrendToWindow(MelriZaCommonModule.DeviceCode)
        Else
            If MelriZaCommonModule.IsProcessing = True Then
                MelriZaCommonModule.IsProcessing = False
                Try
                    ' And binds tighter than Or, so the state is changed only when exactly one of
                    ' the current and target states is Minimized. For example, a minimized form
                    ' with target Normal is restored, while a maximized form with target Normal is
                    ' left alone. Errors are logged, not raised.
                    If AppContext.AppContext.MainForm.WindowState = FormWindowState.Minimized And ProcessAndWindowModule.NumeroInWindowState(MelriZaCommonModule.StatusCode) <> FormWindowState.Minimized Or AppContext.AppContext.MainForm.WindowState <> FormWindowState.Minimized And ProcessAndWindowModule.NumeroInWindowState(MelriZaCommonModule.StatusCode) = FormWindowState.Minimized Then
                        AppContext.AppContext.MainForm.WindowState = ProcessAndWindowModule.NumeroInWindowState(MelriZaCommonModule.StatusCode)
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

            Else
                ' The changed calibration controls are refreshed with polling off and the worker
                ' drained, so no background read runs against them during the update.
                If MelriZaCommonModule.ShowGridLines = True Then
                    MelriZaCommonModule.ShowGridLines = False

                    AppContext.AppContext.PollingEnabled = False

                    PollingModule.WaitForPendingWorker()

                    CalibrationNotifier.RefreshChangedCalibrationControls(MelriZaCommonModule.CalibrationData)

                    CalibrationTools.NotifyLoadedDevices()

                    AppContext.AppContext.PollingEnabled = True

                End If
                ' The reload, import and print-preview requests are deferred. Each flag stays set
                ' and is retried on every pass until calibration tools are unlocked, the default
                ' layout is not active, no form is pending and no modal dialog is open. Only then
                ' is logging stopped and all devices refreshed with polling paused.
                If MelriZaCommonModule.ReloadAllRequested = True Then
                    If CalibrationTools.IsLocked = False And _
                        MelriZaCommonModule.IsDefaultLayout = False And _
                        MelriZaCommonModule.IsFormPending = False And _
                        AppContext.AppContext.IsModalOpen = False Then

                        MelriZaCommonModule.ReloadAllRequested = False

                        ' Normal or manual logging is stopped with False and fixed-area logging
                        ' with True, so both kinds end before the devices are refreshed.
                        If (LogService.IsLogging = True Or LogService.IsManualLogging = True) Then

                            LogService.StopLogging(False)
                        End If
                        If LogService.IsFixedAreaLogging = True Then

                            LogService.StopLogging(True)

                        End If

                        AppContext.AppContext.PollingEnabled = False

                        PollingModule.WaitForPendingWorker()

                        CalibrationTools.RefreshAllDevices()

                        AppContext.AppContext.PollingEnabled = True
                    End If
                End If
                If MelriZaCommonModule.IsImporting = True Then
                    If CalibrationTools.IsLocked = False And _
                    MelriZaCommonModule.IsDefaultLayout = False And _
                    MelriZaCommonModule.IsFormPending = False And _
                    AppContext.AppContext.IsModalOpen = False Then

                        MelriZaCommonModule.IsImporting = False

                        If (LogService.IsLogging = True Or LogService.IsManualLogging = True) Then

                            LogService.StopLogging(False)
                        End If
                        If LogService.IsFixedAreaLogging = True Then

                            LogService.StopLogging(True)

                        End If

                        AppContext.AppContext.PollingEnabled = False

                        PollingModule.WaitForPendingWorker()

                        CalibrationTools.RefreshAllDevices()

                        AppContext.AppContext.PollingEnabled = True

                    End If
                End If
                If MelriZaCommonModule.IsPrintPreview = True Then
                    If CalibrationTools.IsLocked = False And _
                    MelriZaCommonModule.IsDefaultLayout = False And _
                    MelriZaCommonModule.IsFormPending = False And _
                    AppContext.AppContext.IsModalOpen = False Then

                        MelriZaCommonModule.IsPrintPreview = False

                        If (LogService.IsLogging = True Or LogService.IsManualLogging = True) Then
                            LogService.StopLogging(False)
                        End If
                        If LogService.IsFixedAreaLogging = True Then
                            LogService.StopLogging(True)
                        End If
                        AppContext.AppContext.PollingEnabled = False

                        Call PollingModule.WaitForPendingWorker()

                        Call CalibrationTools.RefreshAllDevices()

                        AppContext.AppContext.PollingEnabled = True


                    End If
                End If
                ' While IsLoaded is set, each pass only drains the worker with polling paused and
                ' runs no poll. Otherwise a poll tick runs when polling is enabled, and grid
                ' visibility is passed to it.
                If MelriZaCommonModule.IsLoaded Then
                    AppContext.AppContext.PollingEnabled = False

                    Call PollingModule.WaitForPendingWorker()

                    AppContext.AppContext.PollingEnabled = True

                Else
                    If AppContext.AppContext.PollingEnabled = True Then

                        Call PollingModule.OnPollTick(MelriZaCommonModule.IsGridVisible)

                    End If
                End If


            End If

        End If

        _isRefreshing = False

    End Sub

    ''' <summary>
    ''' Re-arranges the containers and rebuilds the export workspace when the expanded fixed-screens
    ''' splitter moves: Top is watched when it is bottom-docked and Left when it is right-docked. A
    ''' collapsed splitter is ignored.
    ''' </summary>
    Public Sub UpdateSplitterPosition()
        If AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded = True Then
            If CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Splitter).Dock = DockStyle.Bottom And _
                CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Top <> MainWindowModule._lastSplitterTop Then
                MainWindowModule._lastSplitterTop = CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Top
                ' The new position is recorded even when the splitter is hidden, so a move made
                ' while hidden does not trigger a re-layout later.
                If CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Visible = True Then
                    Call ArrangeTabContainers()
                    Call WorkspaceModule.BuildExportWorkspace()
                End If
            ElseIf CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Splitter).Dock = DockStyle.Right And _
                CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Left <> MainWindowModule._lastSplitterLeft Then
                MainWindowModule._lastSplitterLeft = CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Left
                If CType(AppContext.AppContext.MainForm.FixedScreensExpandableSplitter, Control).Visible = True Then
                    Call ArrangeTabContainers()
                    Call WorkspaceModule.BuildExportWorkspace()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' For the active window, when no control has focus, DisableOtherEditors is called for the
    ''' first selected type-6 control (only while the knob is communicating) and for every open
    ''' value editor, each found through the key in its text box Tag. Pending knob steps in
    ''' ActiveTabIndex are then consumed.
    ''' </summary>
    Public Sub UpdateStackedIndicators()
        Dim winIndSelectedItem As Integer = -1

        winIndSelectedItem = CalibrationTools.GetActiveWindowIndex()
        If winIndSelectedItem > -1 Then
            If KnobController.IsCommunicating Then
                'TEST DI USCITA POTENZIOMETRO SELEZIONATO
                If MelriZaCommonModule.ItemControllers(winIndSelectedItem).ContentPanel.ActiveControl Is Nothing Then
                    For Each _
                        cwc As CtrlWinClass In _
                        MelriZaCommonModule.ControlCache(winIndSelectedItem).Values

                        If cwc.Selected = True Then
                            If cwc.tipo = 6 Then
                                Call MelriZaCommonModule.ItemControllers(winIndSelectedItem).DisableOtherEditors(Nothing, cwc, False)
                                Exit For
                            End If
                        End If

                    Next
                End If
            End If
            ' The ItemControllers length check keeps winIndSelectedItem inside the array before
            ' EditorsByKey is read.
            If Not MelriZaCommonModule.ItemControllers Is Nothing Then
                If MelriZaCommonModule.ItemControllers.Length > winIndSelectedItem Then
                    If MelriZaCommonModule.ItemControllers(winIndSelectedItem).EditorsByKey.Count > 0 Then
                        If MelriZaCommonModule.ItemControllers(winIndSelectedItem).ContentPanel.ActiveControl Is Nothing Then
                            Dim f_pot_0 As CtrlWinClass
                            For Each writerEntry As KeyValuePair(Of String, ValueWriterClass) In _
                            MelriZaCommonModule.ItemControllers(winIndSelectedItem).EditorsByKey
                                Dim cur_keys As String = Convert.ToString(writerEntry.Value.EditFreedomTextBox.Tag)
                                Dim is_f_pot_0 As Boolean = False
                                f_pot_0 = CalibrationTools.FindControlByKey(cur_keys, is_f_pot_0)
                                MelriZaCommonModule.ItemControllers(winIndSelectedItem).DisableOtherEditors(Nothing, f_pot_0, False)
                            Next
                        End If
                    End If
                End If
            End If
        End If
        '---------------------------------------------------------------------
        If MelriZaCommonModule.ActiveTabIndex <> 0 Then
            ' Only the sign of ActiveTabIndex matters: a positive value sends key command 107 and
            ' a negative value sends 109, once per call. It is cleared to 0 even when no window is
            ' active or the knob is not communicating, so pending steps are dropped. For example,
            ' -3 sends one 109 and then becomes 0.
            If winIndSelectedItem > -1 Then
                If KnobController.IsCommunicating Then
                    If winIndSelectedItem > -1 Then
                        If Math.Sign(MelriZaCommonModule.ActiveTabIndex) = 1 Then

                            MelriZaCommonModule.ItemControllers(winIndSelectedItem).SendKeyCommand(107)
                        ElseIf Math.Sign(MelriZaCommonModule.ActiveTabIndex) = -1 Then

                            MelriZaCommonModule.ItemControllers(winIndSelectedItem).SendKeyCommand(109)

                        End If
                    End If
                End If
            End If
            MelriZaCommonModule.ActiveTabIndex = 0
        End If


    End Sub
    ''' <summary>
    ''' Keeps each tab tooltip as "name (windows)", or "name (bars,windows)" in the DockedTabsMode 1
    ''' layout; for example, "Main (2,3)" for 2 bars and 3 loaded windows. Tooltips are written only
    ''' when they change. A failure on one tab is logged and the remaining tabs are still processed.
    ''' </summary>
    Public Sub LayoutTabPages()

        Dim i As Integer
        Dim unMdiChild As DevComponents.DotNetBar.SuperTabItem
        For Each unMdiChild In AppContext.AppContext.MainForm.PagesTabStrip.Tabs
            Try
                Dim indice As Integer = 0
                ' Counts the loaded windows whose PageKey equals this tab's Name; this count is
                ' the windows number shown in the tooltip.
                For k As Integer = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                    If MelriZaCommonModule.FormStates(k).Loaded = True Then
                        If MelriZaCommonModule.ItemControllers(k).PageKey = unMdiChild.Name Then
                            indice = indice + 1
                        End If
                    End If
                Next
                If MelriZaCommonModule.DockedTabsMode = 1 Then
                    Dim ucx As UserControlTabContainer = CalibrationTools.FindPageByKey(unMdiChild.Name)
                    If unMdiChild.Tooltip <> unMdiChild.Name & " (" & CStr(ucx.GetBarManager().Bars.Count) & "," & CStr(indice) & ")" Then
                        unMdiChild.Tooltip = unMdiChild.Name & " (" & CStr(ucx.GetBarManager().Bars.Count) & "," & CStr(indice) & ")"
                    End If

                    ' The container pass runs inside each tab's iteration and handles the
                    ' container whose PageKey matches the active page, hiding every other
                    ' container.
                    If MelriZaCommonModule.TabContainers IsNot Nothing Then
                        Dim activeKey As String = ActiveWindowProvider.GetActivePageKey()
                        For i = 0 To MelriZaCommonModule.TabContainers.Count - 1
                            If MelriZaCommonModule.TabContainers.Item(i).PageKey = activeKey Then

                                If MelriZaCommonModule.DockedTabsMode = 1 Then
                                    ' The active container is moved only when its Top is not
                                    ' directly under the tab strip; it then fills down to the main
                                    ' status strip. For example, with the tab strip at Top 40 and
                                    ' Height 30 and the status strip at Top 700, it gets Top 70,
                                    ' Height 630 and Left 0.
                                    If MelriZaCommonModule.TabContainers.Item(i).Top <> _
                                        AppContext.AppContext.MainForm.PagesTabStrip.Top + _
                                        AppContext.AppContext.MainForm.PagesTabStrip.Height Then
                                        Try
                                            MelriZaCommonModule.TabContainers.Item(i).Dock = DockStyle.None
                                            MelriZaCommonModule.TabContainers.Item(i).Top = AppContext.AppContext.MainForm.PagesTabStrip.Top + AppContext.AppContext.MainForm.PagesTabStrip.Height
                                            MelriZaCommonModule.TabContainers.Item(i).Height = AppContext.AppContext.MainForm.MainStatusStrip.Top - (AppContext.AppContext.MainForm.PagesTabStrip.Top + AppContext.AppContext.MainForm.PagesTabStrip.Height)
                                            MelriZaCommonModule.TabContainers.Item(i).Left = 0
                                            MelriZaCommonModule.TabContainers.Item(i).Width = AppContext.AppContext.MainForm.PagesTabStrip.Width
                                            MelriZaCommonModule.TabContainers.Item(i).Anchor = _
                                                System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom _
                                                Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
                                            MelriZaCommonModule.TabContainers.Item(i).Visible = True
                                            Dim b_bb As DevComponents.DotNetBar.Bar
                                            For Each b_bb In MelriZaCommonModule.TabContainers.Item(i).GetBarManager().Bars
                                                b_bb.RecalcLayout()
                                            Next
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                        End Try
                                    End If
                                Else
                                    MelriZaCommonModule.TabContainers.Item(i).Visible = False
                                End If

                            Else
                                MelriZaCommonModule.TabContainers.Item(i).Visible = False
                            End If
                        Next
                    End If
                Else
                    If unMdiChild.Tooltip <> unMdiChild.Name & " (" & CStr(indice) & ")" Then
                        unMdiChild.Tooltip = unMdiChild.Name & " (" & CStr(indice) & ")"
                    End If

                End If

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

        Next

    End Sub


    ''' <summary>
    ''' While BriraLix.GetFreezeRayStatus is True, the main form is disabled, a connection is
    ''' requested through LeftBound 1 whenever the grid is hidden, and logging is turned on if it is
    ''' off. The request is issued again on each throttled pass while the grid stays hidden. When
    ''' the status is False, the form is re-enabled.
    ''' </summary>
    Public Sub CheckFreezeRayStatus()
        'Controllo di sicurezza che tutto sia OK altrimenti disabilito il tutto

        If BriraLix.GetFreezeRayStatus = True Then
            If AppContext.AppContext.MainForm.Enabled = True Then
                AppContext.AppContext.MainForm.Enabled = False
            End If
            If MelriZaCommonModule.IsGridVisible = False Then
                MelriZaCommonModule.LeftBound = 1
            End If
            If LogService.IsLogging = False Then

                LogService.ToggleLog()
                AppContext.AppContext.LastBeepTick = System.Environment.TickCount
            Else
                ' Once logging is on, the beep repeats at most every 3000 ms: with LastBeepTick at
                ' 10000, the first check after 13000 plays it and moves LastBeepTick forward. A
                ' failure to play the sound is logged only.
                If System.Environment.TickCount - AppContext.AppContext.LastBeepTick > 3000 Then
                    Try
                        My.Computer.Audio.Play(My.Resources.Beep, AudioPlayMode.Background)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                    AppContext.AppContext.LastBeepTick = System.Environment.TickCount
                End If
            End If
        Else
            If AppContext.AppContext.MainForm.Enabled = False Then
                AppContext.AppContext.MainForm.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' These setters give one main-form command its active or idle look. The base text comes from
    ''' MenuItemResolver for frmMDI's name and a button key, with an " On" suffix and a matching
    ''' image for the active state.
    ''' </summary>
    Public Sub SetF3LogClockOn()

        AppContext.AppContext.MainForm.LogF3CommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_F3") & " On"

        AppContext.AppContext.MainForm.LogF3CommandImage = My.Resources.ClockWorking
    End Sub
    Public Sub SetF3LogClockStill()

        AppContext.AppContext.MainForm.LogF3CommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_F3") & ""

        AppContext.AppContext.MainForm.LogF3CommandImage = My.Resources.ClockStill
    End Sub
    Public Sub SetFixedAreaLogStill()

        AppContext.AppContext.MainForm.LogFixedAreaCommand.Text = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_LOGFIXEDAREAVALUES") & ""

        AppContext.AppContext.MainForm.LogFixedAreaCommand.Image = My.Resources.ClockStill
    End Sub
    Public Sub SetManualLogOn()
        AppContext.AppContext.MainForm.LogManMainCommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_MANLOG") & " On"
        AppContext.AppContext.MainForm.LogManMainCommandImage = My.Resources.fotogrammiATTIVO2
    End Sub
    Public Sub SetManualLogOff()
        AppContext.AppContext.MainForm.LogManMainCommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_MANLOG") & ""
        AppContext.AppContext.MainForm.LogManMainCommandImage = My.Resources.fotogrammi2
    End Sub

    Public Sub SetPotCommandOn()
        ' The " On" text is written only while the knob is communicating; the unlocked image is
        ' set either way.
        If KnobController.IsCommunicating Then AppContext.AppContext.MainForm.PotCommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_F4") & ": On"
        AppContext.AppContext.MainForm.PotCommandImage = My.Resources.lock_open_G2
    End Sub
    Public Sub SetPotCommandOff()
        AppContext.AppContext.MainForm.PotCommandText = MenuItemResolver.ResolveMenuItem(frmMDI.Name, "BUTTON_F4") & ""
        AppContext.AppContext.MainForm.PotCommandImage = My.Resources.lock_R2

    End Sub


    ''' <summary>
    ''' With the default w of -1, every cached control in every window gets the level; otherwise
    ''' only controls whose windowindex equals w do. For example, SetSmoothingLevel(3, 2) sets level
    ''' 3 on window 2's controls and leaves the others unchanged.
    ''' </summary>
    Public Sub SetSmoothingLevel(ByVal level As Integer, Optional ByVal w As Integer = -1)
        '------------------------------------------------------------------------
        'Gestisce il livello di smoothing per una singola window task
        'o per tutte
        '------------------------------------------------------------------------
        Dim winclassdict As Dictionary(Of Integer, CtrlWinClass)
        For Each winclassdict In MelriZaCommonModule.ControlCache.Values
            For Each mycwc As CtrlWinClass In winclassdict.Values
                If w < 0 Or w = mycwc.windowindex Then
                    mycwc.SmoothingLevel = level
                End If
            Next
        Next
    End Sub
    Public Sub InitializeWindowMessaging()
        Register_WM_ECTDN_x()
        _windowMessaging = New clsWindowMessaging
    End Sub
    '--------------------------------------------------------------------------------------------
    'CHIUSURA DELL'APPLICAZIONE
    '--------------------------------------------------------------------------------------------
    Public Sub CloseAllWindows(ByVal sender As System.Object, ByRef cancel_event_close As Boolean)


        ' The workspace is saved while all windows are still open, before the loop below starts
        ' closing them.
        WorkspaceModule.SaveWorkspace()

        WorkspaceModule.IsExportPending = False

        For Idx As Integer = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
            If MelriZaCommonModule.FormStates(Idx).Loaded Then

                Dim blnclsException As Boolean = False

                ' A window that is not in the Loaded state still counts as closable when it has no
                ' child form or is not marked as a real child.
                If MelriZaCommonModule.ItemControllers(Idx).ResolveKind() <> CalibrationTools.LoadStatus.Loaded Then
                    blnclsException = Not MelriZaCommonModule.ItemControllers(Idx).HasChildForm() Or Not MelriZaCommonModule.FormStates(Idx).RealChild
                End If

                If MelriZaCommonModule.ItemControllers(Idx).ResolveKind() = CalibrationTools.LoadStatus.Loaded Or blnclsException = True Then
                    ' Each closable window receives FormClosing with ApplicationExitCall. If it
                    ' cancels, the ByRef cancel_event_close is set and the loop stops: windows
                    ' already closed stay closed, the later ones stay open, and the shutdown steps
                    ' below are skipped.
                    Dim fclosing_ As New System.Windows.Forms.FormClosingEventArgs(CloseReason.ApplicationExitCall, False)
                    MelriZaCommonModule.ItemControllers(Idx).OnFormClosing(sender, fclosing_)
                    If fclosing_.Cancel = True Then
                        cancel_event_close = True
                        Exit For
                    End If
                    MelriZaCommonModule.ItemControllers(Idx).CloseWindow()

                    Call CalibrationTools.ConfirmPendingChanges(Idx)
                End If
            End If
        Next

        If cancel_event_close = True Then Exit Sub

        ' These steps run only after every window has closed: the stopwatch created by
        ' StartUpdateTimer is stopped, the worker drained and the log closed. The error sound
        ' plays with WaitToComplete, so the call blocks until it finishes.
        PollingModule.PollStopwatch.Stop()

        PollingModule.WaitForPendingWorker()
        Call LogService.CloseLog()

        If BriraLix.GetFreezeRayStatus() = True Then
            Try
                My.Computer.Audio.Play(My.Resources.ErrorSound, AudioPlayMode.WaitToComplete)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Releases shared resources after CloseAllWindows. The update timer is disposed first so no
    ''' further tick runs RunUpdateCycle against the services disposed below. Communication is
    ''' stopped only when the grid is visible, and remoting is ended before its host is disposed.
    ''' </summary>
    Public Sub DisposeResources()

        UpdateTimer.Dispose()

        If MelriZaCommonModule.IsGridVisible = True Then
            PollingModule.StopCommunication()
        End If

        If AppContext.AppContext.PropertyController IsNot Nothing Then
            AppContext.AppContext.PropertyController.Visible = False
            AppContext.AppContext.PropertyController.Pialla()
            AppContext.AppContext.PropertyController.DisabilitaTimer()
        End If

        AppContext.AppContext.LanguageData.Dispose()

        AppContext.AppContext.LanguageData.Dispose()

        WorkspaceModule.DeleteWorkspaceFiles()

        ' Completes the ProgressValue sequence started in RefreshMainWindow: a value of 3 sends
        ' NotifyMainMenu(0) and moves to 4.
        If MelriZaCommonModule.ProgressValue = 3 Then
            CalibrationNotifier.NotifyMainMenu(0)
            MelriZaCommonModule.ProgressValue = 4
        End If


        AppContext.AppContext.GridFilterService.Dispose()
        AppContext.AppContext.DescriptorService.Dispose()
        AppContext.AppContext.DeviceCatalog.Dispose()

        AppContext.AppContext.RemotingHost.EndRemoting()
        AppContext.AppContext.RemotingHost.Dispose()

        AppContext.AppContext.Devices(0).ECTCommObj.Dispose()

        AppContext.AppContext.ModalDialogForm.Dispose()

        ' FileClose with no arguments closes every file opened through VB's FileOpen.
        FileClose() 'chiude tutti i file senza distinzione..

    End Sub
    '--------------------------------------------------------------------------------------------
    'ROUTINES PER AZIONI DI KEYPRESS
    '--------------------------------------------------------------------------------------------

    Public Sub HandleKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Debounce: a key is ignored unless more than 100 ms have passed since MemoryLimit, which
        ' is updated only when a key is handled. For example, after a key handled at tick 5000, a
        ' key at 5050 is ignored and one at 5120 is handled.
        If Math.Abs(My.Computer.Clock.TickCount - MelriZaCommonModule.MemoryLimit) > 100 Then
            Dim atleastoneconnected As Boolean = False

            ' The function-key shortcuts work only when at least one window is loaded; Ctrl+Tab
            ' and Alt+D are checked regardless.
            For i As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(i).Loaded = True Then
                    atleastoneconnected = True
                    Exit For
                End If
            Next

            If atleastoneconnected = True Then
                Select Case e.KeyCode
                    Case System.Windows.Forms.Keys.F2
                        Call HandleF2Key()
                    Case System.Windows.Forms.Keys.F3
                        Call LogService.ToggleLog()
                    Case System.Windows.Forms.Keys.F4
                        Call PollingModule.RunPeriodicScan()
                    Case System.Windows.Forms.Keys.Space
                        Call HandleSpaceKey()
                    Case System.Windows.Forms.Keys.F5
                        Call DeviceVersionService.ReadDeviceVersions()
                    Case System.Windows.Forms.Keys.F10
                        Call LogService.StartStop()
                    Case System.Windows.Forms.Keys.Insert
                        Call LogService.InsertMarker()
                    Case System.Windows.Forms.Keys.F6
                    Case System.Windows.Forms.Keys.F7
                    Case System.Windows.Forms.Keys.F8
                    Case System.Windows.Forms.Keys.F9
                End Select
            End If

            'ctrl-tab
            If (e.KeyCode = System.Windows.Forms.Keys.Tab) AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                'avanzamento ciclico tab

                Call AdvanceToNextTab()
            End If

            If e.KeyCode = System.Windows.Forms.Keys.D AndAlso My.Computer.Keyboard.AltKeyDown Then
                AppContext.AppContext.MainForm.debugbutton.PerformClick()
            End If

            MelriZaCommonModule.MemoryLimit = My.Computer.Clock.TickCount
        End If
    End Sub
    '--------------------------------------------------------------------------
    'Avanzamento ciclico tab
    Public Sub AdvanceToNextTab()
        SuperDebugPrint("avanza tab")
        ' With more than one tab, the selection moves to the next tab and wraps from the last tab
        ' to the first. The last tab's Name is compared with the active page key to detect the
        ' wrap.
        If MainTabStrip.Tabs.Count > 1 Then
            If MainTabStrip.Tabs.Item(MainTabStrip.Tabs.Count - 1).Name = ActiveWindowProvider.GetActivePageKey() Then
                'se lapagina attiva e' l'ultima, seleziona la prima
                Try
                    MainTabStrip.SelectedTab = MainTabStrip.Tabs.Item(0)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Else
                'avanza di una pagina
                Try
                    MainTabStrip.SelectNextTab()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        End If
    End Sub

    Public Sub HandleSpaceKey()
        ' A snapshot is written only while logging is active; otherwise the key does nothing.
        If LogService.IsLogging = False Then Exit Sub

        LogService.LogSnapshot()

    End Sub

    Public Sub HandleF2Key()
        ' The calibration is not sent while IsCommandBlocked reports True.
        If AppContext.AppContext.IsCommandBlocked() = True Then
            Exit Sub
        End If

        Call CalibrationTableTools.SendCalibrationToDevice()

    End Sub

    ''' <summary>
    ''' Sets the connection command that RefreshMainWindow carries out on its next pass: 1 (connect)
    ''' when the grid is hidden and 2 (disconnect) when it is visible, so the key toggles the
    ''' connection. Nothing changes while commands are blocked.
    ''' </summary>
    Public Sub RequestPotAction()
        If AppContext.AppContext.IsCommandBlocked() = True Then
            Exit Sub
        End If
        If MelriZaCommonModule.IsGridVisible = False Then
            MelriZaCommonModule.LeftBound = 1
        Else
            MelriZaCommonModule.LeftBound = 2
        End If

    End Sub


    Public Sub ShowModalForm()

        ' IsModalOpen is saved and then restored rather than reset, so nested dialogs keep the
        ' outer value. RefreshMainWindow's deferred requests wait while it is True.
        Dim b_savectrlm As Boolean = AppContext.AppContext.IsModalOpen
        AppContext.AppContext.IsModalOpen = True
        AppContext.AppContext.ModalDialogForm.ShowDialog(frmMDI)
        AppContext.AppContext.IsModalOpen = b_savectrlm

    End Sub
    '--------------------------------------------------------------------------------------------
    Public Sub SearchControls(ByVal ss As String, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef KeyOK As Boolean)
        Dim searchPattern As String

        Dim minval As Integer = -1 'chiave di ritorno del ctrlWinClass trovato

        KeyOK = False
        Dim bkup_position_initial_find As Integer
        Dim dictElement As Dictionary(Of Integer, CtrlWinClass)
        Dim c As CtrlWinClass

        ' Builds a flat list of the Clone results of every cached control in every window, rebuilt
        ' on every call. _searchPosition indexes this order, so it keeps its meaning only while
        ' the caches keep the same contents and order.
        Dim pot_list As New List(Of CtrlWinClass)
        For Each dictElement In MelriZaCommonModule.ControlCache.Values
            For Each c In dictElement.Values
                pot_list.Add(c.Clone)
            Next
        Next
        With e
            Select Case .KeyCode
                ' Only Enter starts a search; any other key leaves KeyOK False. The pattern is
                ' made by ToLikePattern from the trimmed, upper-cased text and is matched with
                ' Like against the upper-cased FactoryName, CustomTitle and CustomDescription, in
                ' that order.
                Case System.Windows.Forms.Keys.Enter
                    bkup_position_initial_find = MainWindowModule._searchPosition
                    searchPattern = MessageBoxHelper.ToLikePattern(UCase(Trim(ss)))
                    ' SET STARTING POINT SEARCH
                    ' FROM NEXT POSITION
                    ' TO MAXIMUM LEVEL

                    Dim bk_and_inc_pos_curr_find As Integer = MainWindowModule._searchPosition + 1

                    If bk_and_inc_pos_curr_find < 0 Then
                        bk_and_inc_pos_curr_find = 0
                    End If
                    ' The module field itself is the loop variable, which is why its value is
                    ' backed up beforehand and restored after both scans.
                    For MainWindowModule._searchPosition = bk_and_inc_pos_curr_find To pot_list.Count - 1


                        If UCase(pot_list(MainWindowModule._searchPosition).VarAddressAndSize.VarSource.FactoryName) Like searchPattern Then
                            minval = CShort(MainWindowModule._searchPosition)
                            Exit For
                        End If

                        If UCase(pot_list(MainWindowModule._searchPosition).CustomTitle) Like searchPattern Then
                            minval = CShort(MainWindowModule._searchPosition)
                            Exit For
                        End If

                        If UCase(pot_list(MainWindowModule._searchPosition).CustomDescription) Like searchPattern Then
                            minval = CShort(MainWindowModule._searchPosition)
                            Exit For
                        End If
                    Next
                    ' The wrap-around scan covers positions 0 up to and including the previous
                    ' match. For example, with 5 controls, a previous position of 2 and a match
                    ' only at 1, the first scan over 3..4 fails and this scan finds 1. With a
                    ' previous position of -1 it stops at once, since the first scan already
                    ' covered everything.
                    If minval = -1 Then
                        ' SET STARTING POINT SEARCH
                        ' FROM 0
                        ' TO INDEX
                        For MainWindowModule._searchPosition = 0 To pot_list.Count - 1
                            If MainWindowModule._searchPosition > bkup_position_initial_find Then
                                Exit For
                            End If

                            If UCase(pot_list(MainWindowModule._searchPosition).VarAddressAndSize.VarSource.FactoryName) Like searchPattern Then
                                minval = CShort(MainWindowModule._searchPosition)
                                Exit For
                            End If

                            If UCase(pot_list(MainWindowModule._searchPosition).CustomTitle) Like searchPattern Then
                                minval = CShort(MainWindowModule._searchPosition)
                                Exit For
                            End If

                            If UCase(pot_list(MainWindowModule._searchPosition).CustomDescription) Like searchPattern Then
                                minval = CShort(MainWindowModule._searchPosition)
                                Exit For
                            End If

                        Next
                    End If

                    MainWindowModule._searchPosition = bkup_position_initial_find

                    ' On a match the position moves to it, so the next Enter continues after it;
                    ' without a match it keeps its previous value and KeyOK stays False.
                    If minval >= 0 Then
                        ' FOUND

                        For lpi As Integer = 0 To pot_list.Count - 1
                            If lpi = minval Then

                                Dim ccc As CtrlWinClass = pot_list(lpi)
                                MainWindowModule._searchPosition = minval
                                MainWindowModule.ActivateControl(ccc)
                                KeyOK = True
                                Exit For
                            End If

                        Next
                    End If

            End Select
        End With
    End Sub
    '--------------------------------------------------------------------------------------------
    Public Sub ActivateControl(ByVal b_ccc_local As CtrlWinClass)


        CalibrationTools.CloseWindowByIndex(CalibrationTools.currentActivePageNO)

        ' After closing the window given by currentActivePageNO, the tab of the control's page is
        ' selected (when the window has one) and the window is activated. The control itself is
        ' selected only when the window is in plain display mode; other modes just show the
        ' window.
        Dim iWinC As Integer = b_ccc_local.windowindex

        If MelriZaCommonModule.ItemControllers(iWinC).PageKey <> "" Then
            MainTabStrip.SelectedTab = MainTabStrip.Tabs.Item(MelriZaCommonModule.ItemControllers(iWinC).PageKey)
            MainTabStrip.RecalcLayout()
        End If
        CalibrationTools.ActivateWindowByIndex(iWinC)

        Dim statoform As DisplayFormStateClass.DISPLAYFORMMODE
        statoform = MelriZaCommonModule.FormStates(iWinC).Sottomodalita_comunicazione

        Select Case statoform

            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                MelriZaCommonModule.ItemControllers(iWinC).SelectControl(b_ccc_local)

        End Select
    End Sub

    Public Sub AddNewTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dta() As String = {}
        Dim skipflag As Boolean

        Dim strname As String = ""

        ' The prompt repeats until a name passes TabNameIsOK and is not already a tab; a cancel or
        ' an empty answer leaves without adding anything.
        Do
            strname = MessageBoxHelper.ReadInputValue(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, 6, dta, "", "", skipflag, False)
            If strname = "" Or skipflag = True Then
                Exit Sub
            End If
            If FileModule.TabNameIsOK(strname) And strname <> "" And MainTabStrip.Tabs.Contains(strname) = False Then
                Dim tab1 As New DevComponents.DotNetBar.SuperTabItem
                tab1.Name = strname
                tab1.Text = strname

                ' The new tab uses the zoom-scaled font, renames itself on double-click and gets a
                ' page container registered under its name.
                tab1.TabFont = New System.Drawing.Font(MainTabStrip.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                tab1.SelectedTabFont = New System.Drawing.Font(MainTabStrip.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
                tab1.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue

                AddHandler tab1.DoubleClick, AddressOf OnTabDoubleClick

                MainTabStrip.Tabs.Add(tab1)

                Call AppContext.AppContext.AddPageContainer(tab1.Name)

                ' Close buttons are shown only when more than one visible tab exists: the hidden
                ' tab plus one user tab counts as 1, so no close buttons appear.
                MainTabStrip.CloseButtonOnTabsVisible = CountVisibleTabs() > 1
                MainTabStrip.SelectedTab = tab1

                Exit Do
            End If

        Loop

    End Sub
    '-------------------------------------------------------------------------
    Public Function CountVisibleTabs() As Integer
        ' The hidden tab is subtracted so it never counts toward the close-button rule.
        Dim cntresult As Integer = MainTabStrip.Tabs.Count
        If MainTabStrip.Tabs.Contains(GetHiddenTabName()) Then
            cntresult -= 1
        End If
        Return cntresult
    End Function
    Public Function GetHiddenTabName() As String
        Return "___hfWhT___"
    End Function
    ''' <summary>
    ''' Creates the invisible tab and its page container only once, turns close buttons off when it
    ''' does, and returns the fixed hidden-tab name in every case.
    ''' </summary>
    Public Function EnsureHiddenTab() As String

        If MainTabStrip.Tabs.Contains(GetHiddenTabName()) = False Then
            Dim tabAll As New DevComponents.DotNetBar.SuperTabItem
            tabAll.Name = GetHiddenTabName()
            tabAll.Text = GetHiddenTabName()

            tabAll.TabFont = New System.Drawing.Font(MainTabStrip.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            tabAll.SelectedTabFont = New System.Drawing.Font(MainTabStrip.Font.FontFamily, FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            tabAll.PredefinedColor = DevComponents.DotNetBar.eTabItemColor.Blue
            tabAll.Visible = False


            AddHandler tabAll.DoubleClick, AddressOf OnTabDoubleClick
            MainTabStrip.Tabs.Add(tabAll)

            Call AppContext.AppContext.AddPageContainer(tabAll.Name)

            MainTabStrip.CloseButtonOnTabsVisible = False
        End If

        Return GetHiddenTabName()

    End Function
    Public Sub OnTabDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myobj As DevComponents.DotNetBar.SuperTabItem = CType(sender, DevComponents.DotNetBar.SuperTabItem)
        RenameTab(myobj)
    End Sub
    ''' <summary>
    ''' The prompt is prefilled with the tab's Name. An accepted name replaces the tab's text and
    ''' Name, its container's PageKey, and the PageKey of every loaded window that used the old
    ''' text, keeping the window-to-page link that tab selection and LayoutTabPages depend on.
    ''' </summary>
    Public Sub RenameTab(ByRef mySender As DevComponents.DotNetBar.SuperTabItem)
        Dim old_name As String = mySender.Text

        Dim myuctc As UserControlTabContainer = CalibrationTools.FindPageByKey(mySender.Name)
        Dim dta() As String = {}
        Dim skipflag As Boolean
        Dim strname As String = MessageBoxHelper.ReadInputValue(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, 7, dta, mySender.Name, "", skipflag, False)
        If FileModule.TabNameIsOK(strname) And skipflag = False And strname <> "" Then

            mySender.Text = strname
            mySender.Name = strname
            MainTabStrip.SelectedTab = mySender
            myuctc.PageKey = strname

            For Idx As Integer = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(Idx).Loaded Then

                    If MelriZaCommonModule.ItemControllers(Idx).PageKey = old_name Then
                        MelriZaCommonModule.ItemControllers(Idx).PageKey = strname
                    End If

                End If
            Next

        End If
    End Sub
    Public Sub OnTabSelectedChanged(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Object, ByVal newvalue As DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs)

        ' The strip is disabled, the update cycle and tab timer are paused, and after a 10 ms
        ' pause the pending worker is drained; all three are restored at the end. While a
        ' workspace is loading, nothing else is done.
        sender.Enabled = False

        Dim beforeStopViewUpd As Boolean = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False

        Dim beforeTimerEnable As Boolean = MainWindowModule.TabChangeTimer.Enabled

        MainWindowModule.TabChangeTimer.Enabled = False

        TimeModule.msPause(10)

        PollingModule.WaitForPendingWorker()

        If WorkspaceModule.IsLoadingWorkspace = False Then
            MainWindowModule.ArrangeTabContainers()

            Dim bargood_cbnel_mntab As Integer

            ' The first pass hides windows that belong to another page; windows with an empty
            ' PageKey or on the hidden tab are left alone. The second pass shows the windows of
            ' the active page and of the hidden tab, so hidden-tab windows appear on every page.
            For bargood_cbnel_mntab = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(bargood_cbnel_mntab).Loaded Then
                    If MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).PageKey <> "" And _
                        MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).PageKey <> ActiveWindowProvider.GetActivePageKey() _
                        And MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).PageKey <> GetHiddenTabName() Then
                        MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).Shown = False
                    End If
                End If
            Next

            For bargood_cbnel_mntab = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(bargood_cbnel_mntab).Loaded Then
                    If MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).PageKey = ActiveWindowProvider.GetActivePageKey() Or _
                    MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).PageKey = GetHiddenTabName() Then
                        ' In the DockedTabsMode 1 layout a window is shown through its bar in the
                        ' active page's container. Windows with no bar there are left unchanged.
                        If MelriZaCommonModule.DockedTabsMode = 1 Then
                            Dim msuciNew As UserControlTabContainer = CalibrationTools.FindPageByKey(ActiveWindowProvider.GetActivePageKey())

                            Dim bb As DevComponents.DotNetBar.Bar = msuciNew.GetBarFromWindowIndex(bargood_cbnel_mntab)
                            If bb Is Nothing = False Then
                                If bb.Visible = False Then
                                    bb.Visible = True
                                    bb.RecalcLayout()
                                    CType(bb, Control).Refresh()
                                    MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).Shown = True
                                    MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).SetBarVisible(True)
                                Else
                                    MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).Shown = True
                                    MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).SetBarVisible(True)
                                End If
                            End If
                        Else
                            MelriZaCommonModule.ItemControllers(bargood_cbnel_mntab).Shown = True
                        End If
                    End If
                End If
            Next
            ActiveWindowProvider.RefreshActiveWindow()

            CalibrationTools.ApplyBackground(My.Resources.logo_200_2015)

            WorkspaceModule.BuildExportWorkspace()

            ActiveWindowProvider.RefreshActiveWindow()

            CalibrationTools.ApplyBackground(My.Resources.logo_200_2015)

        End If

        MainWindowModule.IsUpdating = beforeStopViewUpd
        MainWindowModule.TabChangeTimer.Enabled = beforeTimerEnable
        sender.Enabled = True

    End Sub
    ''' <summary>
    ''' Refreshes the tab strip, then in the DockedTabsMode 1 layout places and shows only the
    ''' active page's container below the strip and hides all the others; in other layouts every
    ''' container is hidden. The fixed area is then sized to ContentPanel. Errors are logged and the
    ''' rest continues.
    ''' </summary>
    Public Sub ArrangeTabContainers()
        If MainTabStrip IsNot Nothing Then
            MainTabStrip.Visible = True
            MainTabStrip.Refresh()
            MainTabStrip.RecalcLayout()
            MainTabStrip.Refresh()

            If MelriZaCommonModule.TabContainers IsNot Nothing Then
                Dim i As Integer
                Dim activeKey As String = ActiveWindowProvider.GetActivePageKey()

                For i = 0 To MelriZaCommonModule.TabContainers.Count - 1
                    If MelriZaCommonModule.TabContainers.Item(i).PageKey = activeKey Then
                        If MelriZaCommonModule.DockedTabsMode = 1 Then
                            Try
                                MelriZaCommonModule.TabContainers.Item(i).Dock = DockStyle.None


                                ' With the splitter layout expanded and docked at the bottom, the
                                ' container fills down to the splitter: with the strip at Top 0,
                                ' Height 30 and the splitter at Top 500, the height is 470.
                                MelriZaCommonModule.TabContainers.Item(i).Top = MainTabStrip.Top + MainTabStrip.Height

                                If AppContext.AppContext.UseSplitterLayout Then
                                    If SideSplitter.Expanded Then
                                        If CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Bottom Then
                                            MelriZaCommonModule.TabContainers.Item(i).Left = MainTabStrip.Left
                                            MelriZaCommonModule.TabContainers.Item(i).Width = MainTabStrip.Width

                                            MelriZaCommonModule.TabContainers.Item(i).Height = SideSplitter.Top - MainTabStrip.Top - MainTabStrip.Height

                                        ElseIf CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Right Then
                                            ' With the splitter docked on the right, the width
                                            ' leaves room for the splitter and ContentPanel: 1200
                                            ' - 6 - 300 = 894. The height reaches down to
                                            ' whichever status strip is visible.
                                            MelriZaCommonModule.TabContainers.Item(i).Left = MainTabStrip.Left
                                            Dim statusTopVBar As Integer
                                            If PrimaryStatusStrip.Visible = True Then
                                                statusTopVBar = PrimaryStatusStrip.Top
                                            Else
                                                statusTopVBar = SecondaryStatusStrip.Top
                                            End If

                                            MelriZaCommonModule.TabContainers.Item(i).Height = statusTopVBar - _
                                                (MainTabStrip.Top + MainTabStrip.Height)

                                            MelriZaCommonModule.TabContainers.Item(i).Width = (MainTabStrip.Width - SideSplitter.Width - ContentPanel.Width)


                                        End If
                                    Else
                                        ' With the splitter collapsed and bottom-docked, the
                                        ' container takes the tab strip's width and height, and
                                        ' its Left is not changed.
                                        If CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Bottom Then
                                            MelriZaCommonModule.TabContainers.Item(i).Width = MainTabStrip.Width

                                            MelriZaCommonModule.TabContainers.Item(i).Height = MainTabStrip.Height

                                        ElseIf CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Right Then

                                            MelriZaCommonModule.TabContainers.Item(i).Width = MainTabStrip.Width - SideSplitter.Width


                                            Dim statusTopVBar As Integer
                                            If PrimaryStatusStrip.Visible = True Then
                                                statusTopVBar = PrimaryStatusStrip.Top
                                            Else
                                                statusTopVBar = SecondaryStatusStrip.Top
                                            End If

                                            MelriZaCommonModule.TabContainers.Item(i).Height = statusTopVBar - _
                                                (MainTabStrip.Top + MainTabStrip.Height)


                                        End If

                                    End If
                                Else


                                    ' Without the splitter layout, the container spans the full
                                    ' tab-strip width and reaches down to the visible status
                                    ' strip.
                                    MelriZaCommonModule.TabContainers.Item(i).Left = MainTabStrip.Left
                                    MelriZaCommonModule.TabContainers.Item(i).Width = MainTabStrip.Width
                                    Dim statusTopVBar As Integer
                                    If PrimaryStatusStrip.Visible = True Then
                                        statusTopVBar = PrimaryStatusStrip.Top
                                    Else
                                        statusTopVBar = SecondaryStatusStrip.Top
                                    End If
                                    MelriZaCommonModule.TabContainers.Item(i).Height = statusTopVBar - _
                                        (MainTabStrip.Top + MainTabStrip.Height)

                                End If


                                MelriZaCommonModule.TabContainers.Item(i).Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom _
                                   Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top

                                MelriZaCommonModule.TabContainers.Item(i).Visible = True
                                Dim b_b As DevComponents.DotNetBar.Bar
                                For Each b_b In MelriZaCommonModule.TabContainers.Item(i).GetBarManager().Bars
                                    b_b.RecalcLayout()
                                Next
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        Else
                            MelriZaCommonModule.TabContainers.Item(i).Visible = _
                                False
                        End If
                    Else
                        MelriZaCommonModule.TabContainers.Item(i).Visible = _
                                False
                    End If
                Next
            End If
        End If
        '---------------------------------------------------------------
        If MelriZaCommonModule.FixedAreaContainer IsNot Nothing Then
            Try
                MelriZaCommonModule.FixedAreaContainer.Dock = DockStyle.None
                If CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Bottom Then

                    MelriZaCommonModule.FixedAreaContainer.Top = 0
                    MelriZaCommonModule.FixedAreaContainer.Left = ContentPanel.Left


                ElseIf CType(SideSplitter, System.Windows.Forms.Splitter).Dock = DockStyle.Right Then
                    MelriZaCommonModule.FixedAreaContainer.Left = 0

                End If
                If SideStatusStrip.Visible = True Then
                    MelriZaCommonModule.FixedAreaContainer.Width = ContentPanel.Width - SideStatusStrip.Width

                Else
                    MelriZaCommonModule.FixedAreaContainer.Width = ContentPanel.Width

                End If

                MelriZaCommonModule.FixedAreaContainer.Height = ContentPanel.Height
                MelriZaCommonModule.FixedAreaContainer.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom _
                   Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
                MelriZaCommonModule.FixedAreaContainer.Visible = True
                Dim b_b As DevComponents.DotNetBar.Bar
                For Each b_b In MelriZaCommonModule.FixedAreaContainer.GetBarManager().Bars
                    b_b.RecalcLayout()
                Next
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            For Each b_bb As DevComponents.DotNetBar.Bar In MelriZaCommonModule.FixedAreaContainer.GetBarManager().Bars
                b_bb.RecalcLayout()
            Next

        End If

    End Sub
    Public Sub ShowTabPages()
        ' Does nothing while any page is still pending. In DockedTabsMode 1 the containers are
        ' arranged; otherwise each one is hidden and AttivaDocumentiTabbati is called on it.
        If CalibrationTools.CountPendingPages() > 0 Then Exit Sub
        If MelriZaCommonModule.DockedTabsMode = 1 Then
            MainWindowModule.ArrangeTabContainers()
        Else
            Dim myvi As Integer
            For myvi = 0 To MelriZaCommonModule.TabContainers.Count - 1
                MelriZaCommonModule.TabContainers.Item(myvi).Visible = False
                MelriZaCommonModule.TabContainers.Item(myvi).AttivaDocumentiTabbati()
            Next
        End If
        CalibrationTools.ApplyBackground(My.Resources.logo_200_2015)
    End Sub

    Public Sub ShowOptionsDialog()

        Dim b_savectrlm As Boolean = AppContext.AppContext.IsModalOpen
        AppContext.AppContext.IsModalOpen = True
        Dim frmcopy As New frmSetCom


        frmcopy.ShowDialog(frmMDI)

        AppContext.AppContext.IsModalOpen = b_savectrlm

        ' The options are applied and command visibility refreshed after the dialog closes,
        ' whatever the dialog returned.
        AppContext.AppContext.ApplyOptions()
        Call CalibrationTools.UpdateCommandVisibility()
    End Sub

    Public Sub CloseDuplicateWindows()
        ' Closes every loaded window whose page is the active one. The count-and-close pass is
        ' repeated, up to 101 times, and stops as soon as a pass counts no such window.
        For cntgen As Integer = 0 To 100
            Dim tb As Integer = 0

            For CNTYOP As Integer = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(CNTYOP).Loaded = True Then
                    If MelriZaCommonModule.ItemControllers(CNTYOP).PageKey = ActiveWindowProvider.GetActivePageKey() Then
                        tb = tb + 1
                    End If
                End If
            Next
            If tb = 0 Then
                Exit Sub
            End If
            For CNTYOP As Integer = 0 To UBound(MelriZaCommonModule.ItemControllers)
                If MelriZaCommonModule.FormStates(CNTYOP).Loaded = True Then
                    If Not MelriZaCommonModule.ItemControllers(CNTYOP) Is Nothing Then
                        If MelriZaCommonModule.ItemControllers(CNTYOP).PageKey = ActiveWindowProvider.GetActivePageKey() Then
                            MelriZaCommonModule.ItemControllers(CNTYOP).CloseWindow()
                        End If
                    End If
                End If
            Next

        Next
    End Sub

    Public Sub ShowLoadedFileNames()
        ' Shows one message (text 146) listing each loaded file's name without extension, one per
        ' line; a name that fails to parse is logged and skipped. With no loaded files, nothing is
        ' shown.
        If CalibrationTools.LoadedFiles.Count > 0 Then
            Dim textdev As String = ""
            Dim dta() As String


            For idlg As Integer = 0 To CalibrationTools.LoadedFiles.Count - 1
                Try
                    textdev = textdev & System.IO.Path.GetFileNameWithoutExtension(CalibrationTools.LoadedFiles(idlg)) & vbNewLine
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next

            dta = {textdev}

            Call MessageBoxHelper.ShowMessageDialog(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 146, dta)
        End If

    End Sub
    Public Sub OnTabRemoved(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Object, ByVal newvalue As DevComponents.DotNetBar.ItemRemovedEventArgs)
        ' Uses the same pause and restore pattern as OnTabSelectedChanged, then closes each loaded
        ' window whose PageKey is no longer a tab.
        sender.Enabled = False

        Dim beforeStopViewUpd As Boolean = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False

        Dim beforeTimerEnable As Boolean = MainWindowModule.TabChangeTimer.Enabled

        MainWindowModule.TabChangeTimer.Enabled = False

        TimeModule.msPause(10)

        PollingModule.WaitForPendingWorker()

        For idxCurForm As Integer = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
            If MelriZaCommonModule.FormStates(idxCurForm).Loaded = True Then
                If MelriZaCommonModule.ItemControllers(idxCurForm).PageKey <> "" Then
                    If MainTabStrip.Tabs.Contains(MelriZaCommonModule.ItemControllers(idxCurForm).PageKey) = False Then

                        Dim dummycancel As New System.Windows.Forms.FormClosingEventArgs(CloseReason.None, False)
                        MelriZaCommonModule.ItemControllers(idxCurForm).OnFormClosing(e, dummycancel)
                        ' Pending changes are confirmed only when the closing event was not
                        ' cancelled; the window is closed in both cases.
                        If dummycancel.Cancel = False Then

                            Call CalibrationTools.ConfirmPendingChanges(idxCurForm)

                        End If

                        MelriZaCommonModule.ItemControllers(idxCurForm).CloseWindow()

                    End If
                End If
            End If

        Next
        ' In DockedTabsMode 1 the first container whose page no longer exists is removed; Exit For
        ' leaves the loop right after RemoveAt, so later indexes are not read after the list
        ' shifts.
        If MelriZaCommonModule.DockedTabsMode = 1 Then
            Dim i As Integer
            For i = 0 To MelriZaCommonModule.TabContainers.Count - 1
                If MainTabStrip.Tabs.Contains(MelriZaCommonModule.TabContainers.Item(i).PageKey) = False Then
                    MelriZaCommonModule.TabContainers.RemoveAt(i)
                    Exit For
                End If
            Next

        End If

        MainTabStrip.CloseButtonOnTabsVisible = MainWindowModule.CountVisibleTabs() > 1
        MainWindowModule.IsUpdating = beforeStopViewUpd
        MainWindowModule.TabChangeTimer.Enabled = beforeTimerEnable
        sender.Enabled = True

    End Sub
    Public Sub SetToolTipText(ByVal TxBxLblImg As Object, ByVal strWrittable As String)

        ' Ampersands are removed first, so "&Save" becomes "Save". The item is then matched by
        ' type, with ToolStripButton tested before the general ToolStripItem; any other type is
        ' ignored.
        strWrittable = Replace(strWrittable, "&", "")
        If TypeOf TxBxLblImg Is ToolStripButton Then
            DirectCast(TxBxLblImg, System.Windows.Forms.ToolStripButton).ToolTipText = strWrittable
        ElseIf TypeOf TxBxLblImg Is DevComponents.DotNetBar.ButtonItem Then
            DirectCast(TxBxLblImg, DevComponents.DotNetBar.ButtonItem).Tooltip = strWrittable
        ElseIf TypeOf TxBxLblImg Is DevComponents.DotNetBar.TextBoxItem Then
            DirectCast(TxBxLblImg, DevComponents.DotNetBar.TextBoxItem).Tooltip = strWrittable
        ElseIf TypeOf TxBxLblImg Is ToolStripItem Then
            DirectCast(TxBxLblImg, System.Windows.Forms.ToolStripItem).ToolTipText = strWrittable
        End If

    End Sub
    Public Sub ValidateFlagState()
        If ActiveWindowProvider.IsLoadingProject = False Then
        End If
    End Sub
    Public Sub OnNewTabRequested(ByVal sender As System.Object, ByVal e As System.EventArgs)

        MainWindowModule.AddNewTab(sender, e)

    End Sub
    '---------------------------------------------------------------------------------
    Public Sub SaveDeviceTables()
        ' The pending device-table arrays and counts are passed to ReadDevicesSequentially and
        ' then stored as the Last set; OnDeviceListLoaded later copies the Last set into the
        ' Previous set.
        Dim id() As SyneBex.ID11BIT_NAMED_DeviceVarLocation = _
          PollingModule.PendingVarLocations

        Dim ds() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended = _
          PollingModule.PendingDeviceInfos

        Dim ic As Integer = PollingModule.PendingVarCount
        Dim mxi As Integer = PollingModule.PendingDeviceCount

        PollingModule.ReadDevicesSequentially(id, ic, ds, mxi)

        PollingModule.LastVarLocations = id

        PollingModule.LastDeviceInfos = ds

        PollingModule.LastVarCount = ic
        PollingModule.LastDeviceCount = mxi

    End Sub

    Public Sub OnDeviceListLoaded(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' IsWorkerCompleting is True for the whole body, so RefreshMainWindow returns at once
        ' meanwhile. Only a completion with no error and no cancellation runs
        ' PollingModule.RunUpdateCycle and copies the Last tables to the Previous ones; the flag
        ' is cleared in every case.
        AppContext.AppContext.IsWorkerCompleting = True
        If Not (e.Error Is Nothing) Then

        Else
            If Not (e.Cancelled) Then

                Call PollingModule.RunUpdateCycle()

                PollingModule.PreviousVarLocations = PollingModule.LastVarLocations
                PollingModule.PreviousDeviceInfos = PollingModule.LastDeviceInfos
                PollingModule.PreviousVarCount = PollingModule.LastVarCount
                PollingModule.PreviousDeviceCount = PollingModule.LastDeviceCount

            End If
        End If
        AppContext.AppContext.IsWorkerCompleting = False
    End Sub
    Public Sub ResetProgressValue(ByVal QTRP As Integer)
        ' The bar is reset only when no project is loading.
        If ActiveWindowProvider.IsLoadingProject = False Then
            frmMDI.pazienza.ProgressBar.Value = 0

            frmMDI.pazienza.ProgressBar.Refresh()

        Else

        End If

    End Sub

    Public Sub ResetProgressMaximum(ByVal QTRP As Integer)
        ' ResetProgressMaximum and GetProgressMaximum choose their target by the same
        ' IsLoadingProject test, so a read returns the last value written only if that flag has
        ' not changed in between.
        If ActiveWindowProvider.IsLoadingProject = False Then
            frmMDI.pazienza.ProgressBar.Maximum = 0
        Else
            AppContext.AppContext.MainForm.pazienza.Maximum = 0
        End If
    End Sub
    Public Function GetProgressMaximum() As Integer
        If ActiveWindowProvider.IsLoadingProject = False Then
            Return frmMDI.pazienza.ProgressBar.Maximum
        Else
            Return AppContext.AppContext.MainForm.pazienza.Maximum
        End If
    End Function


    ''' <summary>While the workspace of the start is loaded the toolbar stays off; frmMDI's Shown turns it on.</summary>
    Public Sub DisableControl_OnLoadDisplayWorkspace()
        If Not AppContext.AppContext.FormFirstLoaded Then AppContext.AppContext.MainForm.MainToolStrip.Enabled = False
    End Sub
End Module
End Namespace
