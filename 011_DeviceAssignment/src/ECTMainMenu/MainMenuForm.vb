' Tool, profile, workspace, settings and help clicks each hand off to ToolLauncher,
' WorkspaceManager, ProfileModule or MainMenuStartup, so the form holds little state of its own.
' LoadInitialState prepares the toolbar once a profile is settled. Two timers then drive the
' running menu: RefreshTimer keeps the tool windows in step, and MonitorTimer drains the queue of
' calibration notices into the calibration-session code. Closing stops both timers before the
' optional workspace save and the shutdown of the tool windows.
Imports EctMain
Imports EctAppLauncher
Imports ProfileManagement
Imports WorkspaceFiles
Imports WindowStateNotifier
Imports CalibrationEditing
Imports MainMenuUtilities
Imports Resources2

''' <summary>
''' The suite's main menu: a toolbar band at the top of the screen that starts each tool, and
''' holds the profile, workspace, settings and calibration-session menus.
''' </summary>
Public Class MainMenuForm

    ''' <summary>
    ''' Exposes the toolbar to code outside the form, which has no other way to reach the designer
    ''' field.
    ''' </summary>
    Public Function GetMenuBar() As MenuStrip
        Return MainToolBar
    End Function

    ''' <summary>
    ''' Within this form the timers are only switched off, at closing; whoever enables them goes
    ''' through these accessors.
    ''' </summary>
    Public Function GetRefreshTimer() As Timer
        Return RefreshTimer
    End Function

    Public Function GetMonitorTimer() As Timer
        Return MonitorTimer
    End Function

    ''' <summary>
    ''' Runs once the profile question of the start is settled: the current profile, the device
    ''' list, the menu texts and the toolbar states.
    ''' </summary>
    Public Sub LoadInitialState()
        ProfileModule.InitializeCurrentUser()
        ' Loads the device list after the current user is initialized.
        MainMenuStartup.SharedData.LoadDeviceList(Me, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, WindowNotifier.GetMainMenuManagerName(), False, True, MainMenuStartup.DebugLogging)
        ' The Settings dialog stores the device toolbar state as a general setting.
        MainMenuStartup.DeviceToolbarState = CShort(Val(MainMenuStartup.GeneralSettings.GetGeneralSetting("DEVICEEDITORMenu", 1).settingValue))
        ' The setting is read through Val, so only a value of 1 shows the device tool: "1" gives 1
        ' and shows it, while "0", "2" or any non-numeric text gives something other than 1 and
        ' hides it. The fallback argument passed is 1.
        deviceT.Visible = (MainMenuStartup.DeviceToolbarState = 1)
        MainMenuStartup.ApplyMenuTexts()
        SetInteractionFuncModeRemoteDeviceManagement()
        ' A visible border and MenuStripEnd are kept in opposite states: with a fixed border,
        ' MenuStripEnd is hidden, and without one it is shown.
        If MainMenuStartup.MainFormBorderVisible Then Me.FormBorderStyle = FormBorderStyle.FixedSingle
        MenuStripEnd.Visible = Not MainMenuStartup.MainFormBorderVisible
        Dim area As Rectangle
        ' Area is filled by reference; the form then takes the working area's full width. Overflow
        ' is recomputed only after the width is final.
        MainMenuStartup.GetScreenWorkingArea(Me, area)
        Me.Width = area.Width
        MainMenuStartup.UpdateToolbarOverflow()
    End Sub

    ''' <summary>
    ''' Brings every tool entry in line with the device list just loaded.
    ''' </summary>
    Public Sub SetInteractionFuncModeRemoteDeviceManagement()
        ' Only IxdeLio depends on the device list, through IsToolEnabled(4); the seven tools in
        ' the list below are enabled unconditionally.
        ToolLauncher.SetToolMenuEnabled("IxdeLio", ToolLauncher.IsToolEnabled(4))
        For Each tool As String In New String() {"MelriZa", "DalmeTra", "ZenteVex", "ECTASAP3", "ECTOscilloscope", "ECU_Logger", "WelneRex"}
            ToolLauncher.SetToolMenuEnabled(tool, True)
        Next
    End Sub

    Private Sub RefreshTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles RefreshTimer.Tick
        MainMenuStartup.SyncProcessWindows()
    End Sub

    ''' <summary>
    ''' Hands each calibration notice the message window queued (ClsWindowMessaging) to the
    ''' calibration-session code, oldest first.
    ''' </summary>
    Private Sub MonitorTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MonitorTimer.Tick
        ' Each batch is taken from the front and removed before it is dispatched, so notices go
        ' oldest first. A handler that throws cannot leave the same batch at the head to be
        ' retried forever. Batches queued during the loop are handled in the same tick.
        Do While CalibrationEditorModule.PendingBatches.Count > 0
            Dim batch As CalibrationEditorModule.PendingWriteBatch = CalibrationEditorModule.PendingBatches(0)
            CalibrationEditorModule.PendingBatches.RemoveAt(0)
            ' FullData registers an edit, FixedBlock releases it with False, PartialData releases
            ' it with True, SingleValue resets the session and ModifiedBytes records the changed
            ' bytes. Any other value of Info is dropped without effect.
            Select Case batch.Info
                Case CalibrationEditorModule.CalibrationTypeInfo.FullData
                    CalibrationEditorModule.RegisterEdit(batch.EditData)
                Case CalibrationEditorModule.CalibrationTypeInfo.FixedBlock
                    CalibrationEditorModule.ReleaseEdit(batch.EditData, False)
                Case CalibrationEditorModule.CalibrationTypeInfo.PartialData
                    CalibrationEditorModule.ReleaseEdit(batch.EditData, True)
                Case CalibrationEditorModule.CalibrationTypeInfo.SingleValue
                    CalibrationEditorModule.ResetSessionState(batch.EditData)
                Case CalibrationEditorModule.CalibrationTypeInfo.ModifiedBytes
                    CalibrationEditorModule.RecordChange(batch.EditData, batch.GetChanges())
            End Select
        Loop
    End Sub

#Region "Tools"
    Private Sub deviceT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles deviceT.Click
        ToolLauncher.LaunchDeviceEditor("")
    End Sub

    Private Sub displayT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles displayT.Click
        ToolLauncher.LaunchDisplays("")
    End Sub

    Private Sub mapeditorT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mapeditorT.Click
        ToolLauncher.LaunchCalibrationEditor("")
    End Sub

    Private Sub ASAP3T_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ASAP3T.Click
        ToolLauncher.LaunchAsap3("")
    End Sub

    Private Sub meminterfaceT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles meminterfaceT.Click
        ToolLauncher.LaunchMemInterface("")
    End Sub

    Private Sub WelneRexT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WelneRexT.Click
        ToolLauncher.LaunchChartingTool()
    End Sub

    Private Sub ECTOscilloscopeT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ECTOscilloscopeT.Click
        ToolLauncher.LaunchOscilloscope()
    End Sub

    Private Sub ECU_LoggerT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ECU_LoggerT.Click
        ToolLauncher.LaunchEcuLogger()
    End Sub

    Private Sub alignVertical_Click(ByVal sender As Object, ByVal e As EventArgs) Handles alignVertical.Click
        ' Sends the same notice to the seven tool windows, one after another, in this fixed order.
        MainMenuStartup.NotifyCalibrationWindow(Me)
        MainMenuStartup.NotifyDisplayWindow(Me)
        MainMenuStartup.NotifyProgrammerWindow(Me)
        MainMenuStartup.NotifyChartingWindow(Me)
        MainMenuStartup.NotifyOscilloscopeWindow(Me)
        MainMenuStartup.NotifyDeviceEditorWindow(Me)
        MainMenuStartup.NotifyAsap3Window(Me)
    End Sub
#End Region

#Region "Profiles and workspaces"
    Private Sub profileT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles profileT.Click
        My.Forms.ProfileSelectionForm.ShowDialog(Me)
    End Sub

    Private Sub LoadWorkspaceT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LoadWorkspaceT.Click
        WorkspaceManager.OpenWorkspace()
    End Sub

    Private Sub SaveWorkspaceT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveWorkspaceT.Click
        WorkspaceManager.SaveWorkspace()
    End Sub

    Private Sub DeleteWorkspaceT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteWorkspaceT.Click
        WorkspaceManager.ClearWorkspaceTemp()
    End Sub

    Private Sub OpenEFIInfoFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenEFIInfoFile.Click
        ProfileModule.OpenProfileFromDialog()
    End Sub
#End Region

#Region "Settings and help"
    Private Sub SettingsT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SettingsT.Click
        My.Forms.Settings.ShowDialog(Me)
    End Sub

    Private Sub Language_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Language_0_t.Click, Language_1_T.Click
        ' Language_0_t stores 0 and any other sender stores 1. The setting is reloaded before the
        ' texts are applied, so the menu is redrawn from the new language column.
        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Default Language", If(sender Is Language_0_t, 0, 1))
        ToolLauncher.LoadLanguageSetting()
        MainMenuStartup.ApplyMenuTexts()
    End Sub

    Private Sub collectinfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles collectinfo.Click
        MainMenuStartup.ExportEfiDiagnostics()
    End Sub

    Private Sub ChangeLog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChangeLog.Click
        MainMenuStartup.ShowVersionHistory()
    End Sub

    Private Sub AboutT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutT.Click
        MainMenuStartup.AboutDialog.ShowDialog(Me)
    End Sub

    Private Sub DisclaimerT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DisclaimerT.Click
        My.Forms.Disclaimer.ShowDialog(Me)
    End Sub
#End Region

    Private Sub ExitT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitT.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves the workspace when autosave is on, closes the tools and stops the timers.
    ''' </summary>
    Private Sub MainMenuForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The shutdown flag is raised and both timers are stopped first, so no refresh or
        ' calibration tick runs while the workspace is written and the tool windows close.
        MainMenuStartup.IsShuttingDown = True
        RefreshTimer.Enabled = False
        MonitorTimer.Enabled = False
        ' Autosave runs only when the stored value equals Boolean.TrueString exactly, "True" with
        ' that case. The fallback argument passed is also TrueString.
        If MainMenuStartup.GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", Boolean.TrueString).settingValue = Boolean.TrueString Then
            WorkspaceManager.CollectAndWriteWorkspace(MainMenuStartup.GetWorkspaceFilePath())
        End If
        WindowNotifier.CloseAllWindows()
        ' The messenger may never have been created, hence the check before Dispose.
        If MainMenuStartup.WindowMessenger IsNot Nothing Then MainMenuStartup.WindowMessenger.Dispose()
    End Sub

End Class
