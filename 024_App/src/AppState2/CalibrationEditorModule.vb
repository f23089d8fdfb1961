' Holds the calibration editor's shared flags and timing fields, and runs its startup, its
' per-tick request handling and its connection and device refresh steps. InitializeForm loads the
' language, menu data, four calibration slots, settings and the device list, and can end the
' process when the device list is missing or empty. ProcessPendingActions reads request flags and
' values on CalibrationProgressMonitor and clears each flag before acting on it. It then handles a
' connection command, or else a language or window-state change, or else the routine connection
' check, animation, window check and queued Warnings actions. SetBusyState and
' ShutdownCommunications bring communications up or down, and both leave ConnectionCommand at 0.
' RefreshCalibrationDevices and SyncCalibrationFromDevice reload forms or objects whose device
' data changed, and restore the window's and main timer's previous enabled state when they finish.
Imports CalneZa

Namespace AppState2
    Module CalibrationEditorModule
        ''' <summary>
        ''' Read by WaitWhileBusy, which keeps looping while this is True, for at most about five
        ''' seconds.
        ''' </summary>
        Public WaitFlag As Boolean
        Public AppVersion As CalneZa.VersionModule.MyVersion
        ''' <summary>
        ''' Set to True by DetectOpenerForm when a form named Opener is open. Nothing in this module
        ''' sets it back to False.
        ''' </summary>
        Public OpenerFormOpen As Boolean
        Public PollCount As Integer
        Public RefreshCounter As Integer
        ''' <summary>
        ''' Receives the clock tick count at the end of InitializeForm.
        ''' </summary>
        Public LastTickTime As Double
        Public IsInitialized As Boolean
        ''' <summary>
        ''' Tick count of the last online connection check in ProcessPendingActions. The check runs
        ''' again only after more than StandbyTimeoutMs milliseconds, so with the default of 1000 it
        ''' runs at most about once a second.
        ''' </summary>
        Public LastStandbyCheckTime As Long
        Public StandbyTimeoutMs As Integer = 1000
        ''' <summary>
        ''' Tick count of the last window check in ProcessPendingActions. With WindowCheckIntervalMs
        ''' at 250, IsDirty and the per-slot animation flags are refreshed at most about four times
        ''' a second.
        ''' </summary>
        Public LastWindowCheckTime As Long
        Public WindowCheckIntervalMs As Integer = 250
        ''' <summary>
        ''' Passed unchanged to the constructor of every calibration slot that InitializeForm
        ''' creates.
        ''' </summary>
        Public CalibrationOption As Boolean
        ''' <summary>
        ''' Chooses between the offline and online branches of the routine tick, gates
        ''' SyncCalibrationFromDevice, and ends the connect retry loop. Within this module only
        ''' ShutdownCommunications writes it, and it writes False.
        ''' </summary>
        Public IsOnline As Boolean
        ''' <summary>
        ''' When True, InitializeForm makes MainWindow.Line visible. When False, it leaves the
        ''' line's visibility as it is.
        ''' </summary>
        Public IsLineVisible As Boolean

        ''' <summary>
        ''' IsBusy stays True for the whole startup and is cleared only on the last step, so any
        ''' early End in the device checks quits while it is still set.
        ''' </summary>
        Sub InitializeForm()
            If IsLineVisible Then MainWindow.Line.Visible = True
            CalibrationEditor.ApplicationModule.IsBusy = True
            ChartInitializer.CurrentSelection = ""
            ' The two data sets must exist before CaricaFileMenu fills them. Later localization
            ' and every message box read from them.
            CalibrationEditor.ApplicationModule.SettingsDataSet = New DataSet
            CalibrationEditor.ApplicationModule.CalibrationDataSet = New DataSet
            ApplicationState.CalibrationWindowModule.LoadedWindowCount = -1

            ' Must run before the calibration slots are built, because they take LanguageId. Form
            ' localization also reads the LanguageCode set here.
            LoadLanguageSettings()

            EvneZa.CaricaFileMenu("DalmeTra", CalibrationEditor.ApplicationModule.SettingsDataSet)
            EvneZa.CaricaFileMenu("MelsaVik", CalibrationEditor.ApplicationModule.CalibrationDataSet)

            ' Upper bound 3 gives four slots, 0 to 3, in both arrays. Every loop in this module
            ' walks 0 to UBound, so resizing here changes how many slots each loop visits.
            ReDim AppState.CalibrationGlobals.CalibrationMenus(3)
            ReDim AppState.CalibrationGlobals.Calibrations(3)
            ' Each slot gets its own Calibration instance built from identical arguments, so every
            ' slot starts in the same state.
            AppState.CalibrationGlobals.Calibrations(0) = New TalvaLor.Calibration(AppState.CalibrationGlobals.LanguageId, Nothing, CalibrationOption, CalibrationEditor.ApplicationModule.SharedData, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)
            AppState.CalibrationGlobals.Calibrations(1) = New TalvaLor.Calibration(AppState.CalibrationGlobals.LanguageId, Nothing, CalibrationOption, CalibrationEditor.ApplicationModule.SharedData, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)
            AppState.CalibrationGlobals.Calibrations(2) = New TalvaLor.Calibration(AppState.CalibrationGlobals.LanguageId, Nothing, CalibrationOption, CalibrationEditor.ApplicationModule.SharedData, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)
            AppState.CalibrationGlobals.Calibrations(3) = New TalvaLor.Calibration(AppState.CalibrationGlobals.LanguageId, Nothing, CalibrationOption, CalibrationEditor.ApplicationModule.SharedData, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsKey)

            AppVersion.Major = 4
            AppVersion.Minor = 10
            AppVersion.Build = 74
            AppVersion.Revision = 0

            ' Removes every ampersand from the localized text, which in Windows Forms marks a
            ' mnemonic; "&New" becomes "New". If the lookup yields an empty string, the next line
            ' falls back to "New".
            CalibrationFiles.CalibrationLoader.EditorDirectory = Replace(Localization.LanguageStrings.GetLocalizedString("ToolTip", "NEWCALIBRATION", Nothing), "&", "")
            If CalibrationFiles.CalibrationLoader.EditorDirectory = "" Then CalibrationFiles.CalibrationLoader.EditorDirectory = "New"

            Calibration.Utilities.CalibrationUtilities.ResolveUserName()
            CalibrationEditor.ApplicationModule.InitializeImages()
            CalibrationEditor.ApplicationModule.ResetCalibrationState()
            Calibration.Utilities.CalibrationUtilities.EnsureDeviceDirectory()
            CalibrationEditor.ApplicationModule.LoadSettings()

            ' Runs after settings are loaded and before the form is localized, so the language
            ' pass applies to the controls set up here.
            CalibrationUi.CalibrationStateReset.InitializeMainForm(MainWindow)

            EvneZa.Carico_lingua_form(CalibrationEditor.ApplicationModule.SettingsDataSet, AppState.CalibrationGlobals.LanguageCode, MainWindow, MainWindow.Name, False)

            MainMenuUi.MainMenuManager.LocalizeMainMenu()
            MainMenuUi.MainMenuManager.UpdateMainMenuState()
            CalibrationEditor.ApplicationModule.UpdateStatusBarUser()

            ' Fills SharedData.DevicesDataSet, which the checks below inspect. The data set and
            ' message service they use must already exist at this point.
            CalibrationEditor.ApplicationModule.SharedData.LoadDeviceList(MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, AppWindowState.CalibrationProgressMonitor.GetDevicesPath(), False, True, False)

            ' The device-list checks are skipped when a window named
            ' ELVENO_ECTDN_MAINMENU_MSG_MANAGER exists. Each failure shows a message and ends the
            ' process with End. The null and table-count tests must come first so the row lookup
            ' has a table.
            If Not ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_MAINMENU_MSG_MANAGER") Then
                If CalibrationEditor.ApplicationModule.SharedData.DevicesDataSet Is Nothing Then
                    MessageDisplay.MessageService.ShowMessage(MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 12)
                    End
                End If
                If CalibrationEditor.ApplicationModule.SharedData.DevicesDataSet.Tables.Count = 0 Then
                    MessageDisplay.MessageService.ShowMessage(MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 12)
                    End
                End If
                ' Reached only when at least one table exists; it then needs a table named Devices
                ' with at least one row.
                If CalibrationEditor.ApplicationModule.SharedData.DevicesDataSet.Tables("Devices").Rows.Count = 0 Then
                    MessageDisplay.MessageService.ShowMessage(MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 10)
                    End
                End If
            End If

            ' From here on the editor counts as ready: IsBusy is cleared only after every check
            ' has passed.
            LastTickTime = My.Computer.Clock.TickCount
            CalibrationEditor.ApplicationModule.IsBusy = False
        End Sub

        ''' <summary>
        ''' Derives LanguageId, LanguageMode and LanguageCode together. Any exception while reading
        ''' the stored setting falls back to language 0.
        ''' </summary>
        Sub LoadLanguageSettings()
            Try
                AppState.CalibrationGlobals.LanguageId = GetJalriRiaSettingRegistryValue(False, "Default Language", 0)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)

                AppState.CalibrationGlobals.LanguageId = 0
            End Try

            ' LanguageMode is 1 only for language 0 and 0 for every other id.
            If AppState.CalibrationGlobals.LanguageId = 0 Then AppState.CalibrationGlobals.LanguageMode = 1 Else AppState.CalibrationGlobals.LanguageMode = 0

            ' Str puts a leading space before a non-negative number and Trim removes it, so id 2
            ' gives " 2" and then "L2".
            AppState.CalibrationGlobals.LanguageCode = "L" & Trim(Str(AppState.CalibrationGlobals.LanguageId))
        End Sub

        Sub DetectOpenerForm()
            ' Stops at the first open form whose Name is Opener. If no such form is open, the flag
            ' keeps its current value.
            For Each openForm As Form In Application.OpenForms
                If openForm.Name = "Opener" Then
                    OpenerFormOpen = True
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each request flag is cleared before its handler runs, so a flag raised again during
        ''' handling is picked up on a later pass rather than lost.
        ''' </summary>
        Sub ProcessPendingActions()

            Dim form_opener_gia_aperta_credo As Boolean
            Dim a_form_has_been_closed As Boolean
            Dim save0_result As Boolean
            Dim save0tab_result As Boolean
            Dim save0s19_result As Boolean
            Dim save1_result As Boolean
            Dim save1tab_result As Boolean
            Dim save1s19_result As Boolean

            ' This flag is only cleared here; nothing else happens for it in this pass.
            If AppWindowState.CalibrationProgressMonitor.PendingNotification Then
                AppWindowState.CalibrationProgressMonitor.PendingNotification = False
            End If
            If AppWindowState.CalibrationProgressMonitor.CalibrationChangeRequested Then
                AppWindowState.CalibrationProgressMonitor.CalibrationChangeRequested = False
                AppWindowState.CalibrationProgressMonitor.HandleCalibrationChange(AppWindowState.CalibrationProgressMonitor.ReceivedMessage)
            End If
            ' While a file dialog is open the flag stays set, so the device refresh is retried on
            ' a later pass once the dialog has closed.
            If AppWindowState.CalibrationProgressMonitor.DeviceListChanged And Not Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen Then
                AppWindowState.CalibrationProgressMonitor.DeviceListChanged = False
                RefreshCalibrationDevices()
            End If

            ' State 2 tells the main menu the editor runs, moves to state 3 and ends this tick.
            ' Later requests wait for the next tick.
            Select Case AppWindowState.CalibrationProgressMonitor.CloseMode
                Case 2
                    AppWindowState.CalibrationProgressMonitor.SetStartupMode(1)
                    AppWindowState.CalibrationProgressMonitor.CloseMode = 3
                    Exit Sub
                Case Else
                    'DoNothing
            End Select

            ' The maximize request is always consumed, but the form is only maximized when
            ' MaximizeWithCeiling is also set. Otherwise the request is dropped.
            If AppWindowState.CalibrationProgressMonitor.MaximizeRequested Then
                AppWindowState.CalibrationProgressMonitor.MaximizeRequested = False
                If AppWindowState.CalibrationProgressMonitor.MaximizeWithCeiling Then
                    AppWindowState.CalibrationProgressMonitor.MaximizeWithCeiling = False
                    maximizeFormWithCeiling(Screen.FromControl(MainWindow), MainWindow, AppWindowState.CalibrationProgressMonitor.CeilingValue)
                End If
            End If

            ' Each alignment request is followed by its own ExportWorkspace call. Several requests
            ' arriving in one pass therefore export the workspace once per request.
            If AppWindowState.CalibrationProgressMonitor.TopAlignRequested Then
                AppWindowState.CalibrationProgressMonitor.TopAlignRequested = False
                TryTopAlignment(MainWindow, AppWindowState.CalibrationProgressMonitor.TopAlignValue)
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            End If
            If AppWindowState.CalibrationProgressMonitor.LeftAlignRequested Then
                AppWindowState.CalibrationProgressMonitor.LeftAlignRequested = False
                TryLeftAlignment(MainWindow, AppWindowState.CalibrationProgressMonitor.LeftAlignValue)
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            End If
            If AppWindowState.CalibrationProgressMonitor.HeightAlignRequested Then
                AppWindowState.CalibrationProgressMonitor.HeightAlignRequested = False
                TryHeightAlignment(MainWindow, AppWindowState.CalibrationProgressMonitor.HeightAlignValue)
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            End If
            If AppWindowState.CalibrationProgressMonitor.WidthAlignRequested Then
                AppWindowState.CalibrationProgressMonitor.WidthAlignRequested = False
                TryWidthAlignment(MainWindow, AppWindowState.CalibrationProgressMonitor.WidthAlignValue)
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
            End If
            ' UpdateUiState runs once, then the chart mode is applied only to slots whose form is
            ' loaded.
            If AppWindowState.CalibrationProgressMonitor.ChartModeRequested Then
                AppWindowState.CalibrationProgressMonitor.ChartModeRequested = False
                CalibrationEditor.ApplicationModule.UpdateUiState()
                For i_var As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                    If AppState.CalibrationGlobals.Calibrations(i_var).FormLoaded Then
                        ChartLayoutHelpers.ChartModeManager.ApplyChartMode(i_var)
                    End If
                Next
            End If
            If AppWindowState.CalibrationProgressMonitor.SelectionResetRequested Then
                AppWindowState.CalibrationProgressMonitor.SelectionResetRequested = False
                CalibrationEditor.ApplicationModule.UpdateUiState()
                For i_var As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                    If AppState.CalibrationGlobals.Calibrations(i_var).FormLoaded Then
                        ' Resets the selected object index to 0 before the matching menu's
                        ' selection-changed code runs, so that code works from the reset index.
                        ' CalibrationMenus must have a slot for every index in Calibrations.
                        AppState.CalibrationGlobals.Calibrations(i_var).indice_oggetto = 0

                        AppState.CalibrationGlobals.CalibrationMenus(i_var).ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
                    End If
                Next
            End If
            If AppWindowState.CalibrationProgressMonitor.UiRefreshRequested Then
                AppWindowState.CalibrationProgressMonitor.UiRefreshRequested = False
                CalibrationEditor.ApplicationModule.UpdateUiState()
            End If
            If AppWindowState.CalibrationProgressMonitor.F8LogicRequested Then
                AppWindowState.CalibrationProgressMonitor.F8LogicRequested = False
                CalibrationEditor.ApplicationModule.UpdateUiState()
                For i_var As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                    If AppState.CalibrationGlobals.Calibrations(i_var).FormLoaded Then
                        AppState.CalibrationGlobals.CalibrationMenus(i_var).ApplyF8Logic(i_var)
                    End If
                Next
            End If
            ' A connection command takes priority. A language change, window-state change or
            ' routine tick waits for a pass in which ConnectionCommand is not 10, 1 or 2.
            Select Case AppWindowState.CalibrationProgressMonitor.ConnectionCommand
                Case 10
                    AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 0
                    ' The window and main timer stay disabled for the whole reconnect, which can
                    ' block for about 30 seconds. This stops user input and timer passes from
                    ' reaching the handlers meanwhile.
                    MainWindow.Enabled = False

                    MainWindow.GetMainTimer().Enabled = False

                    ShutdownCommunications()
                    For i As Short = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                        If AppState.CalibrationGlobals.Calibrations(i).FormLoaded Then
                            ' Only loaded slots whose TabelType is 1 are hidden before
                            ' communications are restarted.
                            If AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                                CalibrationEditor2.CalibrationFormHelper.HideCalibrationForm(i, form_opener_gia_aperta_credo, False)
                            End If
                        End If
                    Next
                    CalibrationEditor2.CalibrationFormHelper.RefreshAllForms()

                    ' Tries to connect up to 30 times, pausing one second after each failed try.
                    ' If IsOnline reads True after the third try, the loop ends after two pauses.
                    ' Each SetBusyState call also resets ConnectionCommand to 0.
                    For i As Integer = 1 To 30
                        SetBusyState(True)
                        If IsOnline Then Exit For
                        System.Threading.Thread.Sleep(1000)
                    Next

                    MainWindow.Line.Enabled = True

                    MainWindow.GetMainTimer().Enabled = True
                    MainWindow.Enabled = True
                    MainWindow.Refresh()
                Case 1
                    AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 0
                    MainWindow.GetMainTimer().Enabled = False
                    ' Connects only when not already online; with a live connection, command 1
                    ' just clears itself and restarts the timer.
                    If Not IsOnline Then SetBusyState(False)

                    MainWindow.Line.Enabled = True

                    MainWindow.GetMainTimer().Enabled = True
                Case 2
                    AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 0
                    MainWindow.GetMainTimer().Enabled = False

                    ' Disconnects and hides the TabelType 1 forms only when online. Offline,
                    ' command 2 only clears itself and refreshes the window.
                    If IsOnline Then
                        ShutdownCommunications()
                        For i As Short = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                            If AppState.CalibrationGlobals.Calibrations(i).FormLoaded Then
                                If AppState.CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                                    CalibrationEditor2.CalibrationFormHelper.HideCalibrationForm(i, a_form_has_been_closed, False)
                                End If
                            End If
                        Next
                        CalibrationEditor2.CalibrationFormHelper.RefreshAllForms()
                    End If

                    MainWindow.Line.Enabled = True

                    MainWindow.GetMainTimer().Enabled = True

                    MainWindow.Refresh()
                Case Else
                    ' A language change takes priority over a window-state change, and either one
                    ' skips the routine tick work for this pass.
                    If AppWindowState.CalibrationProgressMonitor.LanguageChangeRequested = True Then
                        AppWindowState.CalibrationProgressMonitor.LanguageChangeRequested = False
                        MainMenuUi.MainMenuManager.ChangeLanguage(AppWindowState.CalibrationProgressMonitor.RequestedLanguage)
                    ElseIf AppWindowState.CalibrationProgressMonitor.WindowStateChangeRequested Then
                        AppWindowState.CalibrationProgressMonitor.WindowStateChangeRequested = False
                        Try
                            ' The window state changes only when moving into or out of Minimized.
                            ' For example, from Normal to a requested Maximized nothing happens,
                            ' but from Minimized to Normal it is applied.
                            If (MainWindow.WindowState = System.Windows.Forms.FormWindowState.Minimized And Not ProcessAndWindowModule.NumeroInWindowState(AppWindowState.CalibrationProgressMonitor.RequestedWindowState) = FormWindowState.Minimized) Or (Not (MainWindow.WindowState = System.Windows.Forms.FormWindowState.Minimized) And ProcessAndWindowModule.NumeroInWindowState(AppWindowState.CalibrationProgressMonitor.RequestedWindowState) = System.Windows.Forms.FormWindowState.Minimized) Then
                                MainWindow.WindowState = ProcessAndWindowModule.NumeroInWindowState(AppWindowState.CalibrationProgressMonitor.RequestedWindowState)
                            End If
                        Catch ex As Exception

                            SuperDebugPrint(ex.Message)

                        End Try
                    Else
                        If Not IsOnline Then
                            ' Sets connection state 4 and updates the status bar only when the
                            ' stored state is not already 4. Highlights are refreshed on every
                            ' offline pass.
                            If Not ApplicationState.CalibrationWindowModule.LastConnectionState = 4 Then
                                ApplicationState.CalibrationWindowModule.SetConnectionState(4)
                                ServerStatus.StatusBarUpdater.UpdateServerIpStatus()
                            End If
                            ApplicationState.CalibrationWindowModule.RefreshCommunicationHighlights()
                        Else

                            If My.Computer.Clock.TickCount - LastStandbyCheckTime > StandbyTimeoutMs Then

                                ValutoSeInibireStandBy()
                                ' A return of -1 means no slot has initialized communications; the
                                ' state is then set to 1 without a server query.
                                Dim indice_prima_calibrazione_connessa As Integer = Calibration.Utilities.CalibrationUtilities.FindInitializedCalibration()
                                If indice_prima_calibrazione_connessa > -1 Then

                                    If Not (AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 10) Then
                                        ' Asks the first initialized slot's communication object
                                        ' whether the client is connected. If it is not, all
                                        ' communications are shut down and the state becomes 2; if
                                        ' it is, the state becomes 1.
                                        If Not AppState.CalibrationGlobals.Calibrations(indice_prima_calibrazione_connessa).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                                            ShutdownCommunications()

                                            ApplicationState.CalibrationWindowModule.SetConnectionState(2)
                                        Else
                                            ApplicationState.CalibrationWindowModule.SetConnectionState(1)
                                        End If
                                    End If
                                Else
                                    ApplicationState.CalibrationWindowModule.SetConnectionState(1)
                                End If

                                LastStandbyCheckTime = My.Computer.Clock.TickCount
                                ApplicationState.CalibrationWindowModule.RefreshCommunicationHighlights()
                            End If

                            ' When the state is 1 the timer ticks every 10 ms. In any other state
                            ' it slows to 60 ms and the status bar is refreshed on every pass.
                            ' Interval is assigned only when it differs from the target value.
                            If Not ApplicationState.CalibrationWindowModule.LastConnectionState = 1 Then
                                If Not MainWindow.GetMainTimer().Interval = 60 Then MainWindow.GetMainTimer().Interval = 60
                                ServerStatus.StatusBarUpdater.UpdateServerIpStatus()
                            ElseIf ApplicationState.CalibrationWindowModule.LastConnectionState = 1 Then
                                If Not MainWindow.GetMainTimer().Interval = 10 Then MainWindow.GetMainTimer().Interval = 10
                            End If
                        End If


                        If Not AppWindowState.CalibrationProgressMonitor.AnimationSuspended Then ChartAnimation.ChannelAnimator.UpdateAnimatedChannels()

                        If My.Computer.Clock.TickCount - LastWindowCheckTime > WindowCheckIntervalMs Then
                            ' IsDirty is set from whether a window with the title given here
                            ' exists. It is refreshed only on this throttled check.
                            AppState.CalibrationGlobals.IsDirty = CalneZa.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECT Charting Tool")
                            LastWindowCheckTime = My.Computer.Clock.TickCount

                            For i_var As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                                If AppState.CalibrationGlobals.Calibrations(i_var).CalibrazioneCaricata Then
                                    Try
                                        ' Each loaded slot is updated in its own Try, so an
                                        ' exception in one slot is logged and the remaining slots
                                        ' are still updated.
                                        App.Calibration.CalibrationGridHelper.SetAnimationActive(i_var, AppState.CalibrationGlobals.Calibrations(i_var).extern_animation_activeVar)
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)

                                    End Try
                                End If
                            Next

                        End If


                        ' *** ETAPP - CALIBRATOR : ZONA ASYNCHRONOUS CALLS
                        If CalibrationEditor.ApplicationModule.Warnings.Count > 0 Then
                            ' The main timer is stopped while the queue drains, so no new pass
                            ' starts during a clone or save.
                            MainWindow.GetMainTimer().Enabled = False
                            Do
                                ' Entries are taken from the front, first in, first out. The loop
                                ' also handles entries added while it runs. Unknown entries are
                                ' removed without any action.
                                Dim pending_action As String = CalibrationEditor.ApplicationModule.Warnings(0)
                                CalibrationEditor.ApplicationModule.Warnings.RemoveAt(0)
                                Select Case pending_action
                                    Case "Clone0to1"
                                        ' The column caches are cleared even when the sync below
                                        ' is skipped because either of slots 0 and 1 has no
                                        ' objects.
                                        App.Calibration.CalibrationGridHelper.ColumnIndexes.Clear()
                                        App.Calibration.CalibrationGridHelper.ColumnNames.Clear()
                                        If AppState.CalibrationGlobals.Calibrations(0).num_oggetti > 0 And AppState.CalibrationGlobals.Calibrations(1).num_oggetti > 0 Then
                                            Calibration.Comparison.ComparisonHelpers.SynchronizeCalibration(0, 1)
                                        End If
                                    Case "Clone1to0"
                                        App.Calibration.CalibrationGridHelper.ColumnIndexes.Clear()
                                        App.Calibration.CalibrationGridHelper.ColumnNames.Clear()
                                        If AppState.CalibrationGlobals.Calibrations(0).num_oggetti > 0 And AppState.CalibrationGlobals.Calibrations(1).num_oggetti > 0 Then
                                            Calibration.Comparison.ComparisonHelpers.SynchronizeCalibration(1, 0)
                                        End If
                                    Case "Save0"
                                        If AppState.CalibrationGlobals.Calibrations(0).num_oggetti > 0 Then
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, AppState.CalibrationGlobals.Calibrations(0).file_tabella, True, save0_result)
                                        End If
                                    Case "Save0TAB"
                                        If AppState.CalibrationGlobals.Calibrations(0).num_oggetti > 0 Then
                                            ' Keeps the table file's folder and base name and
                                            ' replaces the extension, so a table file
                                            ' D:\cal\engine.bin is saved as D:\cal\engine.TAB.
                                            Dim path_finale As String = IO.Path.Combine(IO.Path.GetDirectoryName(AppState.CalibrationGlobals.Calibrations(0).file_tabella), IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(0).file_tabella) & ".TAB")
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, path_finale, True, save0tab_result)
                                        End If
                                    Case "Save0S19"
                                        If AppState.CalibrationGlobals.Calibrations(0).num_oggetti > 0 Then
                                            Dim path_finale As String = IO.Path.Combine(IO.Path.GetDirectoryName(AppState.CalibrationGlobals.Calibrations(0).file_tabella), IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(0).file_tabella) & ".S19")
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(0, path_finale, True, save0s19_result)
                                        End If
                                    Case "Save1"
                                        If AppState.CalibrationGlobals.Calibrations(1).num_oggetti > 0 Then
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(1, AppState.CalibrationGlobals.Calibrations(1).file_tabella, True, save1_result)
                                        End If
                                    Case "Save1TAB"
                                        If AppState.CalibrationGlobals.Calibrations(1).num_oggetti > 0 Then
                                            Dim path_finale As String = IO.Path.Combine(IO.Path.GetDirectoryName(AppState.CalibrationGlobals.Calibrations(1).file_tabella), IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(1).file_tabella) & ".TAB")
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(1, path_finale, True, save1tab_result)
                                        End If
                                    Case "Save1S19"
                                        If AppState.CalibrationGlobals.Calibrations(1).num_oggetti > 0 Then
                                            Dim path_finale As String = IO.Path.Combine(IO.Path.GetDirectoryName(AppState.CalibrationGlobals.Calibrations(1).file_tabella), IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(1).file_tabella) & ".S19")
                                            App.Calibration.CalibrationGridHelper.SaveCalibrationTableToFile(1, path_finale, True, save1s19_result)
                                        End If
                                    Case "Close"
                                        ' Close only starts the end timer; the window is not
                                        ' closed within this pass.
                                        MainWindow.GetEndTimer().Enabled = True
                                End Select
                            Loop While CalibrationEditor.ApplicationModule.Warnings.Count > 0

                            MainWindow.GetMainTimer().Enabled = True
                        End If


                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Returns as soon as WaitFlag is False or once more than 5000 ms have passed, whichever
        ''' comes first. The loop checks the flag without sleeping or yielding.
        ''' </summary>
        Sub WaitWhileBusy()
            Dim t0 As Long = Environment.TickCount

            Do
                If Environment.TickCount - t0 > 5000 Then Exit Sub
            Loop While WaitFlag = True
        End Sub

        ''' <summary>
        ''' Starts communications, passing e straight to InitializeAllCommunications. It shows
        ''' connection state 2 while they start, then refreshes the status bar, clears
        ''' ConnectionCommand and both device calibration flags, and restores the previous cursor.
        ''' </summary>
        Sub SetBusyState(ByVal e As Boolean)
            Dim cursore As System.Windows.Forms.Cursor
            cursore = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ApplicationState.CalibrationWindowModule.SetConnectionState(2)
            Calibration.Utilities.CalibrationUtilities.InitializeAllCommunications(e)

            ServerStatus.StatusBarUpdater.UpdateServerIpStatus()

            AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 0
            MainWindow.Line.Enabled = True

            App.Calibration.CalibrationGridHelper.DeviceCalibrationFlags(0) = False
            App.Calibration.CalibrationGridHelper.DeviceCalibrationFlags(1) = False

            Cursor.Current = cursore
        End Sub

        ''' <summary>
        ''' Runs in two passes. The first resets communication only for loaded TabelType 1 slots.
        ''' The second closes the communication server of every slot that has a communication
        ''' object, whether or not its form is loaded.
        ''' </summary>
        Sub ShutdownCommunications()
            Dim cursore As System.Windows.Forms.Cursor
            cursore = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            For kxe As Short = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                If AppState.CalibrationGlobals.Calibrations(kxe).FormLoaded Then
                    If AppState.CalibrationGlobals.Calibrations(kxe).BasicCalibrationInfo.TabelType = 1 Then
                        Calibration.Utilities.CalibrationUtilities.ResetCommunication(kxe)
                    End If
                End If
            Next

            For kxe As Short = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                If Not AppState.CalibrationGlobals.Calibrations(kxe) Is Nothing Then
                    If Not AppState.CalibrationGlobals.Calibrations(kxe).ECTCommObj Is Nothing Then
                        AppState.CalibrationGlobals.Calibrations(kxe).ECTCommObj.SCO_ChiudiServerComunicazione()
                    End If
                End If
            Next

            ' Cleared only after every server has been closed. The state then becomes 4, the
            ' offline state that the routine tick checks.
            IsOnline = False

            ApplicationState.CalibrationWindowModule.SetConnectionState(4)
            ServerStatus.StatusBarUpdater.UpdateServerIpStatus()

            AppWindowState.CalibrationProgressMonitor.ConnectionCommand = 0
            MainWindow.Line.Enabled = True

            App.Calibration.CalibrationGridHelper.DeviceCalibrationFlags(0) = False
            App.Calibration.CalibrationGridHelper.DeviceCalibrationFlags(1) = False

            Cursor.Current = cursore
        End Sub

        ''' <summary>
        ''' The window and main timer are disabled during the reload, and afterwards their earlier
        ''' values are restored rather than set to True, so a caller that had them disabled keeps
        ''' them disabled.
        ''' </summary>
        Sub RefreshCalibrationDevices()
            DetectOpenerForm()

            Dim cursore As System.Windows.Forms.Cursor
            cursore = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            Dim old_form_enabled As Boolean = MainWindow.Enabled
            MainWindow.Enabled = False
            Dim old_timer_enabled As Boolean = MainWindow.GetMainTimer().Enabled
            MainWindow.GetMainTimer().Enabled = False

            Dim loaded_count As Byte
            Dim read_flag_1 As Boolean
            Dim read_flag_2 As Boolean
            Dim read_flag_3 As Boolean
            Dim checksum_high As Byte
            Dim checksum_low As Byte
            Dim is_encrypted As Boolean
            Dim is_pp As Boolean
            Dim form_loaded_flag As Boolean

            For w As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                If AppState.CalibrationGlobals.Calibrations(w).FormLoaded Then
                    Dim device_data As New DataSet
                    ' Each loaded slot reloads the device list through its own device object
                    ' before its selected device is read.
                    AppState.CalibrationGlobals.Calibrations(w).CalibECTDevicesXMLClassObj.LoadDeviceList(MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, AppWindowState.CalibrationProgressMonitor.GetDevicesPath(), False, True, False)
                    Dim device_index As Integer = CalibrationEditor.ApplicationModule.SharedData.GetDevice_Index(AppState.CalibrationGlobals.Calibrations(w).Device_selezionato_fullPathDeviceName)
                    ' The read fills device_data and returns the checksum bytes and the encryption
                    ' and PP flags. The form reload below is attempted only when the read reports
                    ' success.
                    If AppState.CalibrationGlobals.Calibrations(w).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, device_data, AppState.CalibrationGlobals.Calibrations(w).Device_selezionato_fullPathDeviceName, read_flag_1, 0, read_flag_2, read_flag_3, checksum_high, checksum_low, Not CalibrationEditor.ApplicationModule.IsDirty, is_encrypted, is_pp, False) Then
                        If CalibrationFiles.CalibrationLoader.IsVersionCompatible(device_data, False) Then
                            ' The device checksum is high * 256 + low, so bytes 3 and 200 give
                            ' 968. A different checksum, encryption flag or PP flag reloads the
                            ' slot's form, resets its view and clears its descriptor name.
                            If Not AppState.CalibrationGlobals.Calibrations(w).device_della_calibrazione_Checksum = checksum_high * 256 + checksum_low Or Not AppState.CalibrationGlobals.Calibrations(w).BasicCalibrationInfo.CurrentDeviceIsEncrypted = is_encrypted Or Not AppState.CalibrationGlobals.Calibrations(w).BasicCalibrationInfo.CurrentDeviceIsPP = is_pp Then
                                CalibrationEditor2.CalibrationFormHelper.LoadCalibrationForm(w, form_loaded_flag, True)
                                CalibrationFiles.CalibrationLoader.ResetCalibrationView(w)
                                AppState.CalibrationGlobals.Calibrations(w).nome_descrittore = ""
                            End If
                        End If
                        device_data.Dispose()
                    End If
                End If
            Next

            CalibrationEditor2.CalibrationFormHelper.AdjustFormMinimumWidth()

            For w As Integer = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                ' Counts loaded slots. With four slots the count stays within Byte range.
                If AppState.CalibrationGlobals.Calibrations(w).FormLoaded Then loaded_count = CByte(loaded_count + 1)
            Next

            ' With no form loaded, the calibration editor is shown, and the start panel is shown
            ' only if that call returns False.
            If loaded_count = 0 Then
                If Not CalibrationFiles.CalibrationLoader.ShowCalibrationEditor() Then CalibrationEditor.ApplicationModule.ShowStartPanel()
            End If

            Calibration.Comparison.ComparisonHelpers.RefreshMenus(False)

            MainWindow.GetMainTimer().Enabled = old_timer_enabled
            MainWindow.Enabled = old_form_enabled

            Cursor.Current = cursore
        End Sub

        ''' <summary>
        ''' Applies a change notice from ReceivedMessage to matching open calibrations. It does
        ''' nothing when offline or when the message's calibration index is 0. Matching objects are
        ''' marked unread, so their data is read again.
        ''' </summary>
        Sub SyncCalibrationFromDevice()

            Dim tipo_calib As Integer
            Dim num_calib As Integer
            Dim indirizzo_iniz_changed_area As ULong
            Dim size_changed_area As Integer
            Dim pathdevice As String = ""
            Dim serial As String = ""

            Dim cursore As Cursor

            Dim n_calibr_verified As Integer
            Dim one_aggiornamento_di_calibrazione_has_been_found As Boolean = False
            Dim new_multiple_mode_status As Boolean

            If Not IsOnline Then Exit Sub

            Dim final_fullDeviceName As String
            ' The message fields are character arrays. They are turned into strings and trimmed,
            ' and the device name and descriptor are also uppercased so that the comparison below
            ' ignores case.
            final_fullDeviceName = New String(AppWindowState.CalibrationProgressMonitor.ReceivedMessage.FullDeviceNameWithMultiIDAndElf)
            final_fullDeviceName = final_fullDeviceName.Trim.ToUpper
            pathdevice = New String(AppWindowState.CalibrationProgressMonitor.ReceivedMessage.Descriptor)
            pathdevice = pathdevice.Trim.ToUpper
            serial = New String(AppWindowState.CalibrationProgressMonitor.ReceivedMessage.ECTObjectGUID)
            serial = serial.Trim

            tipo_calib = AppWindowState.CalibrationProgressMonitor.ReceivedMessage.CalibrationType
            num_calib = AppWindowState.CalibrationProgressMonitor.ReceivedMessage.CalibrationIndex1based

            indirizzo_iniz_changed_area = AppWindowState.CalibrationProgressMonitor.ReceivedMessage.ChangedMemoryAreaStartAddress
            size_changed_area = AppWindowState.CalibrationProgressMonitor.ReceivedMessage.ChangedMemoryAreaSize

            n_calibr_verified = num_calib

            ' The calibration index is 1-based, so 0 means no calibration and the method returns
            ' before changing the cursor, window or timer.
            If n_calibr_verified = 0 Then Exit Sub

            cursore = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            Dim old_form_enabled As Boolean = MainWindow.Enabled
            MainWindow.Enabled = False

            Dim old_timer_enabled As Boolean = MainWindow.GetMainTimer().Enabled
            MainWindow.GetMainTimer().Enabled = False

            new_multiple_mode_status = True

            For jel As Short = 0 To UBound(AppState.CalibrationGlobals.Calibrations)
                If AppState.CalibrationGlobals.Calibrations(jel).FormLoaded Then
                    If AppState.CalibrationGlobals.Calibrations(jel).BasicCalibrationInfo.TabelType = 1 Then
                        ' A slot whose editing GUID equals the message's GUID is skipped. A slot
                        ' is updated only if its device file name, without extension, matches, and
                        ' its requested type and selected table match too.
                        If Not AppState.CalibrationGlobals.Calibrations(jel).CalibrationEditingGUID.Trim = serial Then

                            If Not StringaNonNull(AppState.CalibrationGlobals.Calibrations(jel).Device_della_calibrazione_fullPathDeviceName) = "" Then
                                If IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(jel).Device_della_calibrazione_fullPathDeviceName).Trim.ToUpper = final_fullDeviceName Then
                                    If AppState.CalibrationGlobals.Calibrations(jel).Requested_Calibration_Type = tipo_calib Then
                                        If AppState.CalibrationGlobals.Calibrations(jel).tabella_selezionata = num_calib Then

                                            Dim indice_var As Integer = 0

                                            For i As Integer = 1 To AppState.CalibrationGlobals.Calibrations(jel).num_oggetti
                                                ' Picks the first object, numbered 1 to num_oggetti,
                                                ' whose byte range holds the whole changed area.
                                                ' With table base 4096, object offset 16 and length
                                                ' 32, the object spans 4112 to 4143. A change at
                                                ' 4120 of size 8 (4120 to 4127) falls inside, while
                                                ' an area crossing two objects matches neither.
                                                If Convert.ToUInt64(AppState.CalibrationGlobals.Calibrations(jel).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + AppState.CalibrationGlobals.Calibrations(jel).OGGETTI_ARRAY(i).byte_inizio.QByte) <= indirizzo_iniz_changed_area And Convert.ToUInt64(AppState.CalibrationGlobals.Calibrations(jel).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + AppState.CalibrationGlobals.Calibrations(jel).OGGETTI_ARRAY(i).byte_inizio.QByte) + AppState.CalibrationGlobals.Calibrations(jel).OGGETTI_ARRAY(i).lunghezza_in_bytes.QByte - 1 >= indirizzo_iniz_changed_area + size_changed_area - 1 Then
                                                    indice_var = i
                                                    Exit For
                                                End If
                                            Next

                                            If indice_var > 0 Then

                                                ' When the vector flag is set, the object is re-read
                                                ' only if it is the one currently selected, by
                                                ' reselecting it in the tree. Otherwise the object's
                                                ' descriptor is reloaded and the tree node and
                                                ' selected node are refreshed when that load
                                                ' succeeds.
                                                If App.Calibration.CalibrationGridHelper.IsVectorFlagSet(jel) Then
                                                    Dim old_ogg_index As Integer
                                                    old_ogg_index = AppState.CalibrationGlobals.Calibrations(jel).indice_oggetto
                                                    If old_ogg_index = indice_var Then
                                                        AppState.CalibrationGlobals.Calibrations(jel).OGGETTI_ARRAY(indice_var).GiaLetto = False

                                                        CalibrationEditor2.CalibrationFormHelper.TrySelectTreeObject(jel)
                                                    End If
                                                Else
                                                    AppState.CalibrationGlobals.Calibrations(jel).OGGETTI_ARRAY(indice_var).GiaLetto = False
                                                    If App.Calibration.CalibrationGridHelper.LoadObjectDescriptor(jel, indice_var) Then
                                                        DescriptorReader.DescriptorLookup.RefreshTreeNode(jel, AppState.CalibrationGlobals.CalibrationMenus(jel).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)

                                                        Calibration.Comparison.ComparisonHelpers.ReloadSelectedNode(jel)
                                                        AppState.CalibrationGlobals.CalibrationMenus(jel).ElencoGruppiEOggettiTreeDEV.Refresh()

                                                    End If

                                                End If

                                                one_aggiornamento_di_calibrazione_has_been_found = True

                                                ' Runs for every matched object, whichever branch
                                                ' above was taken.
                                                Calibration.Comparison.ComparisonHelpers.CompareWithReference(jel, indice_var, True)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            ' Restores the timer and window enabled states saved before the scan, not
            ' unconditional True.
            MainWindow.GetMainTimer().Enabled = old_timer_enabled

            MainWindow.Enabled = old_form_enabled

            Cursor.Current = cursore

        End Sub

    End Module
End Namespace
