' Drives the main menu's startup and keeps it in step with the helper tool processes it launches.
' RunStartupSequence checks the communication server and required DLLs, shows the splash, loads
' menu text and profiles, makes sure a user profile exists, and restores the saved workspace.
' After that, SyncProcessWindows and the Notify*Window senders keep each tool's menu item and
' window alignment matched to whether its process is running. The profile archive, XIP/ZIP/PDBX
' import and encrypted diagnostics export all go through CompressionForm and the shared settings
' store. State is shared through the module-level fields, and GeneralSettings, SharedData,
' ServerNodes and the language DataSets must be filled before most routines run.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports ECTCheckSumProvider
Imports DorroLio
Imports CompressionP
Imports DevComponents.DotNetBar
Imports EctAppLauncher
Imports MainMenuUtilities
Imports ProfileManagement
Imports ProfileScan
Imports WorkspaceFiles
Imports WindowStateNotifier
Imports CalibrationEditing
Imports Resources2

Namespace EctMain
Module MainMenuStartup

    ''' <summary>
    ''' Four 32-bit integers in Left, Top, Right, Bottom order, laid out sequentially like a Win32
    ''' RECT so it can be passed to user32 calls.
    ''' </summary>
    Public Structure NativeRect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Fills lpMinPos and lpMaxPos by reference with the scroll range of the given bar; the Boolean
    ''' result is False when the call fails.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetScrollRange", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Function GetScrollRange(ByVal hWnd As IntPtr, ByVal nSBCode As Integer, ByRef lpMinPos As Integer, ByRef lpMaxPos As Integer) As Boolean
    End Function
    ''' <summary>
    ''' The window handle is taken as a 32-bit Integer here, unlike the IntPtr used by
    ''' GetScrollRange, so callers must narrow the handle before calling.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetScrollPos", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Function GetScrollPos(ByVal hWnd As Integer, ByVal nBar As Integer) As Integer
    End Function
    ''' <summary>
    ''' Returns the foreground window handle narrowed to a 32-bit Integer.
    ''' </summary>
    Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer
    ''' <summary>
    ''' The "A" alias binds the ANSI entry point, so the strings are marshalled as ANSI and non-ANSI
    ''' path characters do not survive. nShowCmd 1 shows the target window normally.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' The high bit of the returned Short is set while the key is down, so a negative result means
    ''' pressed.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" Alias "GetKeyState" (ByVal nVirtKey As Integer) As Short

    ''' <summary>
    ''' Thin wrapper that builds the DotNetBar task-dialog descriptor used by both startup prompts.
    ''' </summary>
    Private Function CreateTaskDialogInfo(ByVal title As String, ByVal icon As eTaskDialogIcon, ByVal header As String, ByVal text As String, ByVal buttons As eTaskDialogButton, ByVal backColor As eTaskDialogBackgroundColor) As TaskDialogInfo
        Dim info As New TaskDialogInfo(title, icon, header, text, buttons, backColor)
        Return info
    End Function

    Public Sub PlaceholderHandler()
    End Sub
    ''' <summary>
    ''' Passed with CurrentProfileName to every SharedData settings load and save in this module.
    ''' </summary>
    Public DeviceAlterMode As DorroLio.EvmeLor.AlterDeviceEnum
    ''' <summary>
    ''' Hidden mirror of MainToolBar that UpdateMenuState-style width checks use.
    ''' UpdateToolbarOverflow creates it lazily on first use and grows it to match the toolbar.
    ''' </summary>
    Public ToolbarOverflowMenu As MenuStrip
    ''' <summary>
    ''' Counted into the toolbar width by UpdateToolbarOverflow only while True.
    ''' </summary>
    Public NotificationVisible As Boolean = False
    Public RetryCount As Integer
    Public DelayCount As Integer
    Public IsShuttingDown As Boolean
    Public IsBusy As Boolean
    Public ExtraFilePaths As List(Of String)
    Public CurrentProfileName As String
    ''' <summary>
    ''' Per-toolbar visibility states; UpdateToolbarOverflow and the no-device startup branch treat
    ''' the value 1 as "shown".
    ''' </summary>
    Public AsapToolbarState, DeviceToolbarState, OscilloscopeToolbarState, EcuLoggerToolbarState As Short
    ''' <summary>
    ''' True while the toolbar items show image and text. UpdateToolbarOverflow flips it only on a
    ''' state change, so the display styles are not rewritten on every call.
    ''' </summary>
    Public ToolbarCompact As Boolean = True
    Public EcuLoggerChecked As Boolean
    ''' <summary>
    ''' Resolved from the App Paths registry entry in RunStartupSequence; it stays empty when the
    ''' lookup throws.
    ''' </summary>
    Public EcuLoggerPath As String
    ''' <summary>
    ''' True only when the registry path points to an existing file. UpdateToolbarOverflow requires
    ''' it before counting the logger button's width.
    ''' </summary>
    Public EcuLoggerFound As Boolean
    Public ServerStarted As Boolean = False
    Public ReloadPending As Boolean = False
    ''' <summary>
    ''' Nothing in this module assigns it, so it stays Nothing unless set elsewhere.
    ''' </summary>
    Public LoggerMenuItem As ToolStripMenuItem = Nothing
    Public WindowMessenger As ECTMainMenu.ClsWindowMessaging
    ''' <summary>
    ''' Tick count taken just before the refresh and monitor timers start, so timer code can measure
    ''' time since startup.
    ''' </summary>
    Public StartupTicks As Long
    ''' <summary>
    ''' Every failed precondition ends in FatalExit, which terminates the process, so a return from
    ''' this routine means the server, DLLs and profile checks all passed. The steps run in a fixed
    ''' order: language DataSets are created before the menu files load into them, and the profile
    ''' exists before LoadInitialState and the workspace restore read it.
    ''' </summary>
    Public Sub RunStartupSequence()
        EcuLoggerChecked = False
        EcuLoggerPath = "" 'application path
        ' A missing or unreadable registry value is swallowed. EcuLoggerFound then keeps its
        ' previous value, which is False on first run.
        Try
            '---QUA CONTROLLO SE ESISTE ecu_logger.exe ---'
            EcuLoggerPath = (CStr(RegistryUtilityModule.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\App Paths\ecu_logger.exe", "", "")))
            EcuLoggerFound = File.Exists(EcuLoggerPath)
        Catch ex As Exception

        End Try

        ' Both checks run before any UI is shown, so a missing dependency ends startup with no
        ' window on screen.
        If MainMenuHelper.IsEfiCommServerInstalled() = False Then FatalExit("ECUCommServer check failed")
        If MainMenuHelper.AreRequiredDllsPresent() = False Then FatalExit("dll check failed")

        ' An empty class value means the server is not registered, and startup stops after the
        ' message box.
        Dim serverClass As String
        serverClass = RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
        If serverClass = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            FatalExit("no communication server")
        Else
            ' The DLL export probe below applies only when the device database version is at least
            ' 4.12.0.0. Older databases skip it and are accepted with any server build.
            Dim thisdeb As VersionModule.MyVersion = CalneZa.BriraLix.DeviceDatabaseEvolutionVersion()
            Dim compatibleVersion As VersionModule.MyVersion
            compatibleVersion.Major = 4
            compatibleVersion.Minor = 12
            compatibleVersion.Build = 0
            compatibleVersion.Revision = 0
            ' If the comparison returns False, the export check is skipped entirely and startup
            ' continues.
            If VersionModule.VersioneMaggioreOUguale_Main(thisdeb, compatibleVersion) Then
                'µ la versione µ uguale o maggiore di questa
                If FileModule.FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") = False Then
                    'VB.NET queste due funzioni ci sono solo da ECT 2.7.0
                    MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                    FatalExit("wrong communication server version")
                End If
            End If
        End If

        ' Cleared before any UI work, so no code reached from the forms sees communication as
        ' started.
        IsCommStarted = False

        ' Each setting is True only when the stored text equals Boolean.TrueString exactly. A
        ' missing setting falls back to the default passed in, here False.
        MainFormBorderVisible = (GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString)
        AutoHideEnabled = (GeneralSettings.GetGeneralSetting("AutoHide", Boolean.FalseString).settingValue = Boolean.TrueString)

        ' The screen is captured before the splash and the show, so the final placement uses the
        ' monitor the form was created on.
        Dim thisscreen As Screen = Screen.FromControl(My.Forms.MainMenuForm)

        ' Modal with the main form as owner, so nothing below runs until the splash closes.
        My.Forms.MMSplashScreen.ShowDialog(My.Forms.MainMenuForm)

        MainMenuHelper.LoadProxySettings()

        ' The form is shown before the tool menus are enabled and the menu data loaded, so it
        ' appears with its default texts first.
        My.Forms.MainMenuForm.Show()

        ' Every tool menu starts enabled; SyncProcessWindows later disables the ones whose process
        ' is already running.
        ToolLauncher.SetToolMenuEnabled("MelriZa", True)
        ToolLauncher.SetToolMenuEnabled("DalmeTra", True)
        ToolLauncher.SetToolMenuEnabled("ECTASAP3", True)
        ToolLauncher.SetToolMenuEnabled("ZenteVex", True)
        ToolLauncher.SetToolMenuEnabled("ECTOscilloscope", True)

        MessageModule.SendDebugMessage(1, "show")
        ' Created after the form is shown and before the window messages are registered.
        WindowMessenger = New ECTMainMenu.ClsWindowMessaging

        ' The messages must be registered here before NotifyCalibrationWindow and its sibling
        ' senders use the WM_ECTDN_* values.
        CommonModuleAC.Register_WM_ECTDN_x()
        MessageModule.SendDebugMessage(1, "messages")

        ' Both DataSets are recreated empty here and filled by CaricaFileMenu below. GetTaskText
        ' and the message boxes read them, so no localized text is available before this point.
        LanguageHelper.MainMenuData = New DataSet

        LanguageHelper.CommonMenuData = New DataSet


        ' The profile table is loaded before the menu files and well before the no-profile check.
        ProfileModule.LoadProfileTable()


        MessageModule.SendDebugMessage(1, "profile info")

        ' Main-menu strings go into MainMenuData and shared strings into CommonMenuData, matching
        ' the two DataSets every message box here receives.
        EvneZa.CaricaFileMenu("ECTMainMenu", LanguageHelper.MainMenuData)
        EvneZa.CaricaFileMenu("MelsaVik", LanguageHelper.CommonMenuData)

        MessageModule.SendDebugMessage(1, "menu files")

        ' The language setting is read after the menu files are loaded, and before all tools are
        ' enabled.
        ToolLauncher.LoadLanguageSetting()
        ToolLauncher.EnableAllTools()

        MessageModule.SendDebugMessage(1, "before profile check")

        ' No USER folder, as on a fresh installation, or no *.USR subfolder means no profile
        ' exists yet.
        If Not System.IO.Directory.Exists(EvneZa.GET_Directory_Data_ECT("") & "\USER\") OrElse System.IO.Directory.GetDirectories(EvneZa.GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then

            ' In the dialog, Cancel exits the program, Ok runs the profile editor, and No, the
            ' third button, matches neither branch. Startup then continues with no profile.
            MessageModule.SendDebugMessage(1, "no profile")

            Dim taskDlgInfo As TaskDialogInfo = CreateTaskDialogInfo(GetTaskText("Task", "NO_PROFILE_TITLE"), eTaskDialogIcon.BlueFlag, GetTaskText("Task", "NO_PROFILE_HEADER"), GetTaskText("Task", "NO_PROFILE_CONTENT") & Environment.NewLine, eTaskDialogButton.Ok Or eTaskDialogButton.No Or eTaskDialogButton.Cancel, eTaskDialogBackgroundColor.Default)
            Dim dlgResult As eTaskDialogResult = TaskDialog.Show(taskDlgInfo)

            If dlgResult = eTaskDialogResult.Cancel Then

                FatalExit("profile request cancelled")

            ElseIf dlgResult = eTaskDialogResult.Ok Then

                ' The profile editor must leave exactly one *.USR folder. Zero or several folders
                ' after a successful import both end in FatalExit, because the code cannot pick a
                ' profile to select.
                If ProfileModule.StartProfileEditor(False, True) Then

                    Dim myDirectories As String() = Directory.GetDirectories(EvneZa.GET_Directory_Data_ECT("") & "\USER\", "*.USR")

                    If myDirectories.Length = 1 Then

                        ' The folder name without its .USR extension is the profile name, so
                        ' "...\USER\TRACK.USR" selects "TRACK".
                        ProfileModule.SelectUserProfile(Path.GetFileNameWithoutExtension(myDirectories(0)))

                    Else

                        FatalExit("no profile dir after import")

                    End If

                Else

                    ' Reached when the profile editor returns False, meaning no profile was
                    ' created or imported.
                    FatalExit("no profile import")

                End If

            End If

        End If

        MessageModule.SendDebugMessage(1, "after profile check")

        ' Runs only after a profile is guaranteed, except in the No path above, because it loads
        ' the form's saved state.
        My.Forms.MainMenuForm.LoadInitialState()

        MessageModule.SendDebugMessage(1, "after first load")

        ' Pins the form to the top-left corner of the working area of the screen captured earlier,
        ' regardless of where LoadInitialState placed it.
        My.Forms.MainMenuForm.Top = thisscreen.WorkingArea.Top
        My.Forms.MainMenuForm.Left = thisscreen.WorkingArea.Left

        ' Uppercased once here; OpenProfileCompression creates the file if it is missing and
        ' always puts it first in the archive file list.
        MainDirTempFile = UCase(EvneZa.GET_Directory_Data_ECT("") & "\maindir.tmp")
        My.Forms.MainMenuForm.Enabled = True

        My.Forms.MainMenuForm.Visible = True
        ' Copies the power-off setting into the window notifier only after the form is visible.
        ApplyPowerOffSetting()

        ' Set before the timers start, so timer ticks see an export in progress while the
        ' workspace restore below runs.
        WorkspaceManager.ExportInProgress = True
        My.Forms.MainMenuForm.ControlBox = True

        ' Both timers start only after the form is enabled, visible and placed.
        StartupTicks = My.Computer.Clock.TickCount
        My.Forms.MainMenuForm.GetRefreshTimer().Enabled = True
        My.Forms.MainMenuForm.GetMonitorTimer().Enabled = True


        ' Set only here; code elsewhere reads the value.
        OnlineArgument = " /ONLINE"

        ' The autosave file lives under the user's AppData folder; GetWorkspaceFilePath creates
        ' its folders as a side effect.
        If System.IO.File.Exists(GetWorkspaceFilePath()) = False Then
            'If no workspace file has been found
            Dim workDIR As String = EvneZa.GetWorkspaceDirectory("")
            ' With no workspace folder there is nothing to offer, and this exit skips only the
            ' remaining workspace step.
            If Directory.Exists(workDIR) = False Then Exit Sub
            ' Evaluates to "XML", so the pattern below is "*XML" and matches any file name ending
            ' in those letters, with or without the dot.
            Dim suffix As String = Replace(".XML", ".", "")
            If Directory.GetFiles(workDIR, "*" & suffix).Length > 0 Then 'here there are ECT Context file

                ' Asks only when workspace files exist but no autosave file does; No leaves the
                ' menu empty.
                Dim taskDlgInfo As TaskDialogInfo = CreateTaskDialogInfo(GetTaskText("Task", "FIRST_WORKSPACE_TITLE"), eTaskDialogIcon.BlueFlag, GetTaskText("Task", "FIRST_WORKSPACE_HEADER"), GetTaskText("Task", "FIRST_WORKSPACE_CONTENT") & Environment.NewLine, eTaskDialogButton.Yes Or eTaskDialogButton.No, eTaskDialogBackgroundColor.Default)
                Dim dlgResult As eTaskDialogResult = TaskDialog.Show(taskDlgInfo)

                If dlgResult = eTaskDialogResult.Yes Then

                    WorkspaceManager.OpenWorkspace()

                End If
            End If
        Else
            ' When the autosave exists but no device rows are present, the user gets message 3.
            ' The device toolbar is then forced back on, state 1, and saved, so its button shows
            ' again.
            If ToolLauncher.HasDeviceRows() = False Then
                'SOME MODULE HAVE BEEN REMOVED
                FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, ProductName, _
                 MsgBoxStyle.OkOnly, 3, New String() {})
                DeviceToolbarState = 1
                SharedData.Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, CurrentProfileName, "DEVICEEDITORMenu", "Enabled", CStr(CInt(DeviceToolbarState)), False, False)
                My.Forms.MainMenuForm.deviceT.Visible = (DeviceToolbarState = 1)
                My.Forms.MainMenuForm.deviceT.Enabled = (DeviceToolbarState = 1)
            Else
                ' Auto-reload defaults to True here, unlike the other settings read in this
                ' module, so a missing setting means the workspace is reloaded.
                If GeneralSettings.GetGeneralSetting("AutomaticallySaveWorkspaceOnExitAndReloadOnStartup", Boolean.TrueString).settingValue = Boolean.TrueString Then WorkspaceManager.LoadWorkspaceFile(GetWorkspaceFilePath(), True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The flag is True only when the stored value is exactly Boolean.TrueString; the default is
    ''' False.
    ''' </summary>
    Public Sub ApplyPowerOffSetting()

        WindowNotifier.IsNotifyPending = (GeneralSettings.GetGeneralSetting("PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery", Boolean.FalseString).settingValue = Boolean.TrueString)

    End Sub
    ''' <summary>
    ''' Polls each helper tool and mirrors whether it is running into its menu item. A running
    ''' tool's item is disabled so it cannot be launched twice. A stopped tool's item is enabled
    ''' again, and for the display, ASAP3 and calibration tools its client edits are cleared. The
    ''' result is True when any of the seven tools is running; the logger check at the end does not
    ''' count.
    ''' </summary>
    Public Function SyncProcessWindows() As Boolean
        Dim operationOK As Boolean = False

        ' Detection is by the helper's message-window name; a tool whose window is gone counts as
        ' not running even if its process lingers.
        Dim IsDeviceEditorProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
        If IsDeviceEditorProcessRunning = False Then

            ' The state is read by numeric index and written by menu name. The write happens only
            ' when the state differs, so repeated polls do not churn the menu.
            If ToolLauncher.IsToolEnabled(4) = False Then
                ToolLauncher.SetToolMenuEnabled("IxdeLio", True)
            End If

        Else

            If ToolLauncher.IsToolEnabled(4) = True Then
                ToolLauncher.SetToolMenuEnabled("IxdeLio", False)
            End If

        End If
        ' Same pattern as the device editor, with an extra freeze-ray step that runs on every poll
        ' while the tool is not running.
        Dim IsDisplayManagerProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
        If IsDisplayManagerProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(3) = False Then
                ToolLauncher.SetToolMenuEnabled("MelriZa", True)
                CalibrationEditorModule.ClearClientEdits(3)
            End If

            ' While the freeze-ray status stays True, each poll with the display tool stopped
            ' calls LaunchDisplays again with PendingFreezeFile.
            If BriraLix.GetFreezeRayStatus() = True Then
                ToolLauncher.LaunchDisplays(PendingFreezeFile)
            End If
        Else

            If ToolLauncher.IsToolEnabled(3) = True Then
                ToolLauncher.SetToolMenuEnabled("MelriZa", False)
            End If

        End If

        'ECTASAP3
        Dim IsAsap3ProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_ASAP3_MSG_MANAGER")
        ' ClearClientEdits receives 0 here, a different number from the index 8 used in the
        ' IsToolEnabled check.
        If IsAsap3ProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(8) = False Then
                ToolLauncher.SetToolMenuEnabled("ECTASAP3", True)
                CalibrationEditorModule.ClearClientEdits(0)
            End If

            If BriraLix.GetFreezeRayStatus() = True Then
                ToolLauncher.LaunchAsap3(PendingFreezeFile)
            End If
        Else

            If ToolLauncher.IsToolEnabled(8) = True Then
                ToolLauncher.SetToolMenuEnabled("ECTASAP3", False)
            End If

        End If

        ' Client edits for index 2 are cleared only on the transition back to enabled, not on
        ' every poll.
        Dim IsCalibrationProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
        If IsCalibrationProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(2) = False Then
                ToolLauncher.SetToolMenuEnabled("DalmeTra", True)
                CalibrationEditorModule.ClearClientEdits(2)
            End If

        Else

            If ToolLauncher.IsToolEnabled(2) = True Then
                ToolLauncher.SetToolMenuEnabled("DalmeTra", False)
            End If

        End If

        Dim IsMeminterfaceProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
        If IsMeminterfaceProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(5) = False Then
                ToolLauncher.SetToolMenuEnabled("ZenteVex", True)
            End If
        Else

            If ToolLauncher.IsToolEnabled(5) = True Then
                ToolLauncher.SetToolMenuEnabled("ZenteVex", False)
            End If
        End If

        ' The charting tool and oscilloscope are found by process name, not by window name, so
        ' their detection does not depend on a message window being created.
        Dim IsChartingToolProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByProcessNameExists(ConstModule.WelneRex_processname)
        If IsChartingToolProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(7) = False Then
                ToolLauncher.SetToolMenuEnabled("WelneRex", True)
            End If
        Else

            If ToolLauncher.IsToolEnabled(7) = True Then
                ToolLauncher.SetToolMenuEnabled("WelneRex", False)
            End If
        End If

        Dim IsEctOscilloscopeProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByProcessNameExists(ConstModule.ECTOscilloscope_processname)
        If IsEctOscilloscopeProcessRunning = False Then

            If ToolLauncher.IsToolEnabled(9) = False Then
                ToolLauncher.SetToolMenuEnabled("ECTOscilloscope", True)
            End If
        Else

            If ToolLauncher.IsToolEnabled(9) = True Then
                ToolLauncher.SetToolMenuEnabled("ECTOscilloscope", False)
            End If
        End If

        ' A non-short-circuit Or over every flag. All seven checks have already run, so evaluation
        ' order does not matter.
        operationOK = IsDeviceEditorProcessRunning Or IsDisplayManagerProcessRunning Or IsCalibrationProcessRunning Or IsMeminterfaceProcessRunning Or IsChartingToolProcessRunning Or IsEctOscilloscopeProcessRunning Or IsAsap3ProcessRunning

        ' Called after all seven items are updated, so the menu is refreshed once per poll.
        ToolLauncher.UpdateMenuState()

        'ECU_Logger
        Dim IsLoggerProcessRunning As Boolean = ProcessAndWindowModule.ProcessDefinedByWindowNameExists("ECU_Logger")
        ' The logger item is written on every poll with no state check, and it is set after
        ' UpdateMenuState.
        If IsLoggerProcessRunning = False Then
            ToolLauncher.SetToolMenuEnabled("ECU_Logger", True)
        Else
            ToolLauncher.SetToolMenuEnabled("ECU_Logger", False)
        End If

        ' True means at least one helper tool besides the logger was found running.
        Return operationOK

    End Function
    ''' <summary>
    ''' Fills the main form's menu and toolbar texts from MainMenuData, so it must run after the
    ''' menu files are loaded. Each tooltip is the same text with its accelerator stripped by
    ''' RemoveAccelerator.
    ''' </summary>
    Public Sub ApplyMenuTexts()
        ' The array supplies a substitution argument that GetMenuText places into the localized
        ' string.
        My.Forms.MainMenuForm.websiteT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_WEB", New String() {"GARNENO Control Systems Inc"})
        My.Forms.MainMenuForm.Efiwikidoc.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_EFIWIKIDOC", Nothing)
        My.Forms.MainMenuForm.ChangeLog.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_CHANGELOG", Nothing)
        My.Forms.MainMenuForm.ReportIssue.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_EFIWIKIREPORTISSUE", Nothing)
        My.Forms.MainMenuForm.collectinfo.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_EFISENDINFOMAIL", New String() {"GARNENO Control Systems Inc"})
        My.Forms.MainMenuForm.OpenEFIInfoFile.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_OPENEFIINFOFILE", Nothing)
        My.Forms.MainMenuForm.CheckForUpdates.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_CHECKFORUPDATES", Nothing)
        My.Forms.MainMenuForm.AboutT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_ABOUT", Nothing)
        My.Forms.MainMenuForm.DisclaimerT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_DISCLAIMERT", Nothing)
        My.Forms.MainMenuForm.deviceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing)
        ' Stripping the accelerator keeps the ampersand marker out of the tooltip text.
        My.Forms.MainMenuForm.deviceT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_DEVICES", Nothing))
        ' The profile button shows the current profile name, not localized text.
        My.Forms.MainMenuForm.profilefunctions.Text = CurrentProfileName
        My.Forms.MainMenuForm.profileT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_PROFILES", Nothing)
        My.Forms.MainMenuForm.profilefunctions.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_PROFILES", Nothing))
        My.Forms.MainMenuForm.displayT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing)
        My.Forms.MainMenuForm.displayT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_DISPLAYS", Nothing))
        My.Forms.MainMenuForm.mapeditorT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing)
        My.Forms.MainMenuForm.mapeditorT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_CALIBRATIONEDITOR", Nothing))
        ' The ASAP3 tooltip is a fixed string and its Text is not set here.
        My.Forms.MainMenuForm.ASAP3T.ToolTipText = "ASAP3"
        My.Forms.MainMenuForm.meminterfaceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing)
        My.Forms.MainMenuForm.meminterfaceT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_MEMORYINTERFACE", Nothing))
        My.Forms.MainMenuForm.WelneRexT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing)
        My.Forms.MainMenuForm.WelneRexT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_CHARTINGTOOL", Nothing))
        My.Forms.MainMenuForm.ECTOscilloscopeT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing)
        My.Forms.MainMenuForm.ECTOscilloscopeT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_OSCILLOSCOPE", Nothing))
        My.Forms.MainMenuForm.alignmentT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing)
        My.Forms.MainMenuForm.alignmentT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_ALIGNMENT", Nothing))
        My.Forms.MainMenuForm.alignVertical.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_VERTICAL", Nothing)
        My.Forms.MainMenuForm.WorkSpaceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing)
        My.Forms.MainMenuForm.WorkSpaceT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_WORKSPACE", Nothing))
        My.Forms.MainMenuForm.LoadWorkspaceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_WORKSPACELOAD", Nothing)
        My.Forms.MainMenuForm.SaveWorkspaceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_WORKSPACESAVE", Nothing)
        My.Forms.MainMenuForm.DeleteWorkspaceT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_WORKSPACEDELETE", Nothing)

        ' Hidden on every call, so calling this routine again keeps the item hidden.
        My.Forms.MainMenuForm.EFILoggerModeT.Visible = False
        My.Forms.MainMenuForm.ToolsT.Text = LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing)
        My.Forms.MainMenuForm.ToolsT.ToolTipText = RemoveAccelerator(LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_TOP_TOOLS", Nothing))
        My.Forms.MainMenuForm.CalibrationsBeingEdited.Text = LanguageHelper.GetMenuText("MainMenuForm", "LABEL_CALIBRATIONSBEINGEDITED", Nothing)
    End Sub
    ''' <summary>
    ''' Works out where a helper window should sit below the main menu bar. top is the bottom edge
    ''' of the bar's strip. height is the usable height left after subtracting the strip's height.
    ''' Example: working area top 0 with a 60-pixel form gives top 60; if AreaUtile reports 1040
    ''' usable, height is 980. With auto-hide the strip is 2 pixels, so top 2 and height 1038.
    ''' </summary>
    Public Sub GetFormPlacement(ByVal targetForm As Form, ByRef top As Integer, ByRef height As Integer)
        Dim formArea As Rectangle
        ' The strip spans the whole working-area width, starting at its top.
        GetScreenWorkingArea(targetForm, formArea)
        Dim usableArea As Rectangle
        Dim formScreen As Screen = Screen.FromControl(targetForm)
        ' usableArea comes from AreaUtile; only its Height is used.
        FormAndControlModule.AreaUtile(targetForm, usableArea)
        height = usableArea.Height - formArea.Height
        top = formArea.Bottom
    End Sub
    ''' <summary>
    ''' Sends the three alignment messages to the helper window found by name. CEILING and ALIGN_TOP
    ''' both carry the top edge and ALIGN_HEIGHT carries the height, all in wParam. When no such
    ''' window exists the handle is zero and nothing is sent. The five sibling routines below do the
    ''' same for other tools.
    ''' </summary>
    Public Sub NotifyCalibrationWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
        ' ToInt32 narrows the handle; zero is the "not found" result of the lookup.
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    Public Sub NotifyDisplayWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    Public Sub NotifyProgrammerWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the name-based senders, this one finds the target by the start of a process
    ''' main-window title.
    ''' </summary>
    Public Sub NotifyChartingWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Charting Tool")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    Public Sub NotifyOscilloscopeWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.FindProcessByStringBeginOfMainwindow("ECT Oscilloscope")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub

    Public Sub NotifyDeviceEditorWindow(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    Public Sub NotifyAsap3Window(ByVal targetForm As Form)
        Dim ceiling, height As Integer
        GetFormPlacement(targetForm, ceiling, height)
        Dim windowHandle As IntPtr
        windowHandle = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_ASAP3_MSG_MANAGER")
        If windowHandle.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_CEILING, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_TOP, ceiling, 0)
            MessageModule.SuperSendMessage(windowHandle, CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT, height, 0)
        End If
    End Sub
    ''' <summary>
    ''' Looks up a localized string in MainMenuData for the module-level ProductName, with optional
    ''' substitution arguments.
    ''' </summary>
    Public Function GetTaskText(ByVal section As String, ByVal itemName As String, Optional ByVal args() As String = Nothing) As String
        Return EvneZa.GetMenuItem(LanguageHelper.MainMenuData, section, ProductName, itemName, "", args, False)
    End Function
    ''' <summary>
    ''' Same lookup as GetTaskText, but the caller chooses the product key.
    ''' </summary>
    Public Function GetMenuItemText(ByVal section As String, ByVal itemName As String, ByVal product As String, Optional ByVal args() As String = Nothing) As String
        Return EvneZa.GetMenuItem(LanguageHelper.MainMenuData, section, product, itemName, "", args, False)
    End Function
    ''' <summary>
    ''' Raises IsModalDialogOpen around the dialog and then restores the earlier value instead of
    ''' clearing it. A nested call therefore leaves the outer dialog's flag set.
    ''' </summary>
    Public Function ShowMessageBox(ByVal owner As Form, ByVal languageData As DataSet, ByVal commonData As DataSet, ByVal product As String, ByVal style As MsgBoxStyle, ByVal messageIndex As Short, Optional ByVal args() As String = Nothing) As MsgBoxResult
        Dim wasOpen As Boolean
        wasOpen = IsModalDialogOpen
        IsModalDialogOpen = True
        ShowMessageBox = FormAndControlModule.Gestione_MsgBox(owner, My.Application.Info.Title, languageData, commonData, product, style, messageIndex, args)
        IsModalDialogOpen = wasOpen
    End Function

    ''' <summary>
    ''' Removes the accelerator marker for use in tooltips. "&amp;File" becomes "File" because a
    ''' leading ampersand removes every ampersand. "Open &amp;Workspace" becomes "Open workspace"
    ''' because the marked letter is lowercased. A trailing "Save &amp;" has its ampersand dropped.
    ''' Only the first ampersand's position is examined, but Replace swaps every occurrence of that
    ''' two-character pair.
    ''' </summary>
    Public Function RemoveAccelerator(ByVal text As String) As String
        If text.StartsWith("&") Then
            text = text.Replace("&", "")
        ElseIf text.Contains("&") Then
            Dim pos As Integer = text.IndexOf("&")
            ' An ampersand in the last position has no letter after it, so Substring(pos, 2) would
            ' run past the end; it is removed instead.
            If pos = text.Length - 1 Then
                text = text.Replace("&", "")
            Else
                text = text.Replace(text.Substring(pos, 2), text.Substring(pos + 1, 1).ToLower)
            End If
        End If
        Return text
    End Function

    ''' <summary>
    ''' Enables the remote device server only when the setting is exactly Boolean.TrueString; the
    ''' default is off.
    ''' </summary>
    Public Sub ApplyXmlServerSetting()
        RemoteDeviceManager.ServerEnable = (GeneralSettings.GetGeneralSetting("EFIECTXMLServer", Boolean.FalseString).settingValue = Boolean.TrueString)
    End Sub

    ''' <summary>
    ''' Same save-and-restore of IsModalDialogOpen as ShowMessageBox. The entered text is trimmed,
    ''' so input that is only spaces comes back as an empty string.
    ''' </summary>
    Public Function ShowInputBox(ByVal owner As Form, ByVal languageData As DataSet, ByVal commonData As DataSet, ByVal product As String, ByVal messageIndex As Short, ByVal args() As String, ByVal defaultValue As String, ByVal allowedChars As String, Optional ByRef cancelled As Boolean = False, Optional ByVal allowEmpty As Boolean = False) As String
        Dim wasOpen As Boolean = IsModalDialogOpen
        IsModalDialogOpen = True
        Dim result As String = Trim(FormAndControlModule.Gestione_InputBox(owner, My.Application.Info.Title, languageData, commonData, product, messageIndex, args, defaultValue, allowedChars, cancelled, allowEmpty))
        IsModalDialogOpen = wasOpen
        Return result
    End Function

    ''' <summary>
    ''' Requires ServerNodes to hold at least one node. It launches the server on node 0 and returns
    ''' whether communication initialized, with a wait cursor shown meanwhile.
    ''' </summary>
    Public Function StartCommServer() As Boolean
        Cursor.Current = Cursors.WaitCursor
        ServerNodes(0).ECTCommObj.LanciaServer()
        Dim started As Boolean = ServerNodes(0).ECTCommObj.SCO_InitComunicazione("")
        Cursor.Current = Cursors.Default
        Return started
    End Function

    ''' <summary>
    ''' Does nothing when isStarted is False, so callers pass the result of StartCommServer.
    ''' </summary>
    Public Sub StopCommServer(ByVal isStarted As Boolean)
        If Not isStarted Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        ServerNodes(0).CloseCommunicationWithTheNode()
        isStarted = False
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds an encrypted diagnostics bundle in the EFI temp folder: the registry tree, system
    ''' info, interface data when the server starts, and the current profile archive. Every file is
    ''' encrypted with a Triple cipher keyed by a password the user types, so the same password is
    ''' needed to read any of them.
    ''' </summary>
    Public Sub ExportEfiDiagnostics()
        Dim defaultValue As String = ""
        ' Only ASCII letters and digits are accepted for the password.
        Dim allowedChars As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890"
        Dim cancelled As Boolean
        Dim allowEmpty As Boolean = True
        Dim password As String = ""
        Dim plainText As String
        Dim cipher As Triple
        Dim encryptedText As String
        Dim noArgs() As String
        ' Prompts again until the password is 1 to 10 characters long. Cancelling at any prompt
        ' leaves without deleting or writing any file.
        Do
            password = Trim(FormAndControlModule.Gestione_InputBox(My.Forms.MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, ProductName, 5, New String() {}, defaultValue, allowedChars, cancelled, allowEmpty))
            If cancelled Then Exit Sub
        Loop While password.Length < 1 Or password.Length > 10
        ' Read before the old files are deleted; it is the first plaintext encrypted below.
        plainText = RegistryUtilityModule.GetELVENORegistryTree()
        ' Each cleanup step has its own Try, so a failed delete or an existing folder does not
        ' stop the others. The profile output is not deleted here, but its write below overwrites
        ' it.
        Try
            Directory.CreateDirectory(FileModule.GetTemporaryDirectory() & "\EFI")
        Catch ex As Exception
        End Try
        Try
            File.Delete(FileModule.GetTemporaryDirectory() & "\EFI\EFIRegistryKey.efiinfo")
        Catch ex As Exception
        End Try
        Try
            File.Delete(FileModule.GetTemporaryDirectory() & "\EFI\System.efiinfo")
        Catch ex As Exception
        End Try
        Try
            File.Delete(FileModule.GetTemporaryDirectory() & "\EFI\InterfaceData.efiinfo")
        Catch ex As Exception
        End Try
        Try
            File.Delete(FileModule.GetTemporaryDirectory() & "\EFI\CurrentUser.efiinfo")
        Catch ex As Exception
        End Try
        ' One cipher instance encrypts every output file, text and binary alike.
        cipher = New Triple(password)
        encryptedText = ""
        encryptedText = cipher.EncryptData(plainText)
        My.Computer.FileSystem.WriteAllText(FileModule.GetTemporaryDirectory() & "\EFI\EFIRegistryKey.efiinfo", encryptedText, False)
        plainText = GetSystemInfo()
        encryptedText = cipher.EncryptData(plainText)
        My.Computer.FileSystem.WriteAllText(FileModule.GetTemporaryDirectory() & "\EFI\System.efiinfo", encryptedText, False)
        ' Interface data is written only when the server starts. Otherwise InterfaceData.efiinfo
        ' stays deleted and the export goes on without it.
        If StartCommServer() Then
            Dim serialNumber As Integer = 0
            Dim firmwareVersion As Integer = 0
            Dim customerCode As Integer = 0
            ' The three ByRef arguments start at zero, so a failed read still produces a report
            ' with zeros.
            ServerNodes(0).ECTCommObj.SCO_Server_CheckCodiceInterfacciaCan(serialNumber, firmwareVersion, customerCode)
            Dim info As New StringBuilder(String.Empty)
            Dim authorizations() As Byte
            Try
                Dim versionText As String = Hex(firmwareVersion).PadLeft(8, "0"c)
                versionText = versionText.Substring(0, 2) & "." & versionText.Substring(2, 2) & "." & versionText.Substring(4, 2) & "." & versionText.Substring(6, 2)
                info.AppendFormat("Firmware version:  {0}" & vbCrLf, versionText)
                info.AppendFormat("Serial number:  {0}" & vbCrLf, serialNumber)
                info.AppendFormat("Customer code:  {0}" & vbCrLf, customerCode)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            ' A 32-byte buffer filled by the authorization read.
            authorizations = New Byte(31) {}
            ' The authorization section is appended only when the read succeeds; otherwise the
            ' report holds just the header lines.
            If ServerNodes(0).ECTCommObj.SCO_LeggiAutorizzazioni(authorizations, False) Then
                info.AppendLine()
                ' Shifts bytes 1 to 15 down one place, dropping byte 0. BitArray bit n then maps
                ' to byte n\8 bit n mod 8 of the shifted data. Bytes 15 to 31 are not moved.
                Array.Copy(authorizations, 1, authorizations, 0, 15)
                Dim bits As New BitArray(authorizations)
                Dim group As Integer = 0
                group = 0
                ' Each flag is read at group*8 plus an offset. Group 0 offset 7 is bit 7, the top
                ' bit of the first shifted byte.
                info.AppendFormat("ASAP - text channels:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("ASAP - pot channels:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("ASAP - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 1
                info.AppendFormat("Device - modify:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Device - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 2
                info.AppendFormat("Display - modify:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Display - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 3
                info.AppendFormat("Binary upload - firmware:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Binary upload - kernel:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Binary upload - FPGA:  {0}" & vbCrLf, bits.Get(group * 8 + 2))
                info.AppendFormat("Binary upload - TEST:  {0}" & vbCrLf, bits.Get(group * 8 + 3))
                ' An offset of 15 reaches into the next byte: group 3 gives bit 39, which is byte
                ' 4 bit 7 of the shifted buffer.
                info.AppendFormat("Binary upload - full:  {0}" & vbCrLf, bits.Get(group * 8 + 15))
                group = 5
                info.AppendFormat("Calibration upload - engine:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Calibration upload - setup:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Calibration upload - learn:  {0}" & vbCrLf, bits.Get(group * 8 + 2))
                info.AppendFormat("Calibration upload - full:  {0}" & vbCrLf, bits.Get(group * 8 + 15))
                group = 7
                info.AppendFormat("Calibration download - engine:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Calibration download - setup:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Calibration download - learn:  {0}" & vbCrLf, bits.Get(group * 8 + 2))
                info.AppendFormat("Calibration download - full:  {0}" & vbCrLf, bits.Get(group * 8 + 15))
                group = 9
                info.AppendFormat("Editor - engine calibrations:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Editor - setup calibrations:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Editor - learn calibrations:  {0}" & vbCrLf, bits.Get(group * 8 + 2))
                info.AppendFormat("Editor - full:  {0}" & vbCrLf, bits.Get(group * 8 + 15))
                group = 11
                info.AppendFormat("Diag - memory dump:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Diag - memory download:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Diag - memory address:  {0}" & vbCrLf, bits.Get(group * 8 + 2))
                info.AppendFormat("Diag - communication errors:  {0}" & vbCrLf, bits.Get(group * 8 + 3))
                info.AppendFormat("Diag - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 12
                info.AppendFormat("Learn - enabled:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Learn - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 13
                info.AppendFormat("Logger - download:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Logger - config:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Logger - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
                group = 14
                info.AppendFormat("Special functions - J2534 PassThru CAN:  {0}" & vbCrLf, bits.Get(group * 8 + 0))
                info.AppendFormat("Special functions - XML criptato:  {0}" & vbCrLf, bits.Get(group * 8 + 1))
                info.AppendFormat("Special functions - full:  {0}" & vbCrLf, bits.Get(group * 8 + 7))
            End If
            ' Written after the authorization block, and the server connection is closed as soon
            ' as the file is written.
            plainText = info.ToString()
            encryptedText = cipher.EncryptData(plainText)
            My.Computer.FileSystem.WriteAllText(FileModule.GetTemporaryDirectory() & "\EFI\InterfaceData.efiinfo", encryptedText, False)
            StopCommServer(True)
        End If
        ' The profile step is silent and all of its errors are swallowed, so a failed archive only
        ' leaves CurrentProfile.efiinfo out of the bundle.
        Try
            Dim profileArchive As String = FileModule.GetTemporaryDirectory() & "\EFI\CurrentProfile.xip"
            ' Silent mode writes the archive to the given path without showing the compression
            ' dialog or the missing-device message.
            OpenProfileCompression(CurrentProfileName, profileArchive, True)
            Dim profileBytes() As Byte = File.ReadAllBytes(profileArchive)
            Dim encryptedBytes() As Byte = cipher.EncryptBuffer(profileBytes)
            My.Computer.FileSystem.WriteAllBytes(FileModule.GetTemporaryDirectory() & "\EFI\CurrentProfile.efiinfo", encryptedBytes, False)
            ' Only the encrypted copy stays in the folder; the plain .xip is removed.
            File.Delete(profileArchive)
        Catch
        End Try
        ' Message 7 is shown even when some files failed to be written.
        noArgs = New String() {}
        FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, ProductName, MsgBoxStyle.OkOnly, 7, noArgs)
        ' Opens the output folder in the shell so the user can pick up the files. Mono's shell
        ' opens no folder (it raises instead); the files are written all the same.
        Try
            Process.Start(FileModule.GetTemporaryDirectory() & "\EFI")
        Catch ex As System.ComponentModel.Win32Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the files of a profile and hands them to CompressionForm for archiving. The list
    ''' holds the maindir temp file first, then the profile folder's files, then each device file
    ''' that exists and each workspace file. Device files that do not exist are reported instead of
    ''' added. The stored profile and extra-files paths are passed in, and SaveExtraFilePaths writes
    ''' back any the form reports.
    ''' </summary>
    Public Sub OpenProfileCompression(ByVal profileName As String, Optional ByVal targetFile As String = "", Optional ByVal silent As Boolean = False)
        Dim deviceList As New ListBox()
        Dim workspaceList As New ListBox()
        LoadProfileFileLists(profileName, deviceList, workspaceList)
        ' The folder name is the upper-cased profile name cut at its first dot. "Track.usr"
        ' becomes "TRACK", giving "...\USER\TRACK.USR".
        Dim profileDir As String = UCase(profileName)
        If InStr(profileDir, ".") <> 0 Then profileDir = Left(profileDir, InStr(profileDir, ".") - 1)
        profileDir = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & profileDir & ".USR"
        Dim fileList As New List(Of String)
        ' An empty placeholder file is created if needed, so the list always has an existing first
        ' entry.
        If Not File.Exists(MainDirTempFile) Then File.WriteAllText(MainDirTempFile, "")
        fileList.Add(MainDirTempFile)
        Dim hasExtraFiles As Boolean
        ' May add files and sets hasExtraFiles, which is passed on to the compressor.
        ProfileModule.CollectProfileFiles(profileDir, fileList, hasExtraFiles)
        Dim missingDevices As New List(Of String)
        Dim profilePath, extraFilesPath As String
        Dim compressor As CompressionForm
        ' Paths are uppercased before the Contains checks, so the duplicate tests ignore case.
        ' Each path is added or reported at most once.
        For i As Integer = 0 To deviceList.Items.Count - 1
            Dim deviceName As String = deviceList.Items(i).ToString()
            Dim devicePath As String = SharedData.CleanMultiDeviceSuffix(SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(deviceName)).ToUpper()
            If File.Exists(devicePath) Then
                If Not fileList.Contains(devicePath) Then fileList.Add(devicePath)
            Else
                If Not missingDevices.Contains(devicePath) Then missingDevices.Add(devicePath)
            End If
        Next
        ' Workspace paths are added without an existence or duplicate check.
        For i As Integer = 0 To workspaceList.Items.Count - 1
            Dim workspaceName As String = workspaceList.Items(i).ToString()
            Dim workspacePath As String = Path.Combine(EvneZa.Directory_Workspaces_ECT(), workspaceName)
            fileList.Add(UCase(workspacePath))
        Next
        ' The missing device paths are joined one per line into message 4, and only when not
        ' silent.
        If missingDevices.Count > 0 Then
            Dim missingArray(missingDevices.Count - 1) As String
            missingDevices.CopyTo(missingArray)
            If Not silent Then FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, LanguageHelper.MainMenuData, LanguageHelper.CommonMenuData, ProductName, MsgBoxStyle.OkOnly, 4, New String() {String.Join(Environment.NewLine, missingArray)})
        End If
        ' The settings are read for CurrentProfileName, not for the profileName argument, so
        ' archiving another profile still uses the current profile's stored paths.
        profilePath = SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, CurrentProfileName, "Profile", "Path", False)
        extraFilesPath = SharedData.Carica_Settaggi(RemoteDeviceManager, DeviceAlterMode, CurrentProfileName, "ProfileExtrafiles", "Path", False)
        ' Mode 0 is the mode used to create an archive; OpenArchiveFile uses 1 and OpenXipFile
        ' uses 2.
        compressor = New CompressionForm(My.Forms.MainMenuForm)
        ' Lets the form report paths the user picked, which SaveExtraFilePaths stores under the
        ' current profile.
        AddHandler compressor.RegistraPercorsoFileAggiuntivi, AddressOf SaveExtraFilePaths
        compressor.CaricaDati(0, EvneZa.GET_Directory_Data_ECT(""), LanguageHelper.MainMenuData, ProductName, fileList, hasExtraFiles, targetFile, profilePath, extraFilesPath, silent, False)
        ' In silent mode the form is closed as soon as CaricaDati returns.
        If silent Then compressor.Close()
    End Sub

    ''' <summary>
    ''' Writes both paths under CurrentProfileName, whichever profile the compressor was working on.
    ''' </summary>
    Public Sub SaveExtraFilePaths(ByVal profilePath As String, ByVal extraFilesPath As String)
        SharedData.Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, CurrentProfileName, "Profile", "Path", profilePath, False, False)
        SharedData.Salva_Settaggi(RemoteDeviceManager, DeviceAlterMode, CurrentProfileName, "ProfileExtrafiles", "Path", extraFilesPath, False, False)
    End Sub

    ''' <summary>
    ''' Fills two list boxes for a profile. deviceList gets one base name per device, in upper case
    ''' when the device file exists and lower case when it does not, so the case records existence.
    ''' workspaceList gets the file names of the profile's workspaces. Both lists are cleared before
    ''' filling.
    ''' </summary>
    Public Sub LoadProfileFileLists(ByVal profileName As String, ByVal deviceList As ListBox, ByVal workspaceList As ListBox)
        Dim deviceFiles As New List(Of String)
        Dim otherFiles As New List(Of String)
        ' Only deviceFiles is used; otherFiles is filled but not read here.
        FileListLoader.LoadFileLists(profileName, deviceFiles, otherFiles)
        deviceList.Items.Clear()
        Dim workspaceFiles As Collection
        For i As Integer = 0 To deviceFiles.Count - 1
            Dim dirPart As String = ""
            Dim namePart As String = ""
            Dim extPart As String = ""
            Dim fileName As String = deviceFiles(i)
            FileModule.dividi_nome_file(fileName, dirPart, namePart, extPart)
            ' Empty names and the _NOCHANGE and _NODEVICE markers are skipped, compared without
            ' regard to case after trimming.
            If Trim(UCase(namePart)) <> "" And Trim(UCase(namePart)) <> "_NOCHANGE" And Trim(UCase(namePart)) <> "_NODEVICE" Then
                Dim devicePath As String = SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(namePart)
                devicePath = SharedData.CleanMultiDeviceSuffix(devicePath).ToUpper().Trim()
                ' A negative index means the device is not in the database, so the file name
                ' without its extension is used as the base name.
                Dim baseIndex As Integer = SharedData.GetDevice_BaseIndex(devicePath)
                Dim baseName As String = ""
                If Not (baseIndex < 0) Then
                    baseName = SharedData.GetDevice_BaseNameFromDeviceDatabaseIndex(baseIndex)
                Else
                    baseName = Path.GetFileNameWithoutExtension(devicePath)
                End If
                ' Both case forms are checked, so a device appears once whether or not its file
                ' exists.
                If Not deviceList.Items.Contains(baseName.ToUpper()) And Not deviceList.Items.Contains(baseName.ToLower()) Then
                    If File.Exists(devicePath) Then
                        deviceList.Items.Add(baseName.ToUpper())
                    Else
                        deviceList.Items.Add(baseName.ToLower())
                    End If
                End If
            End If
        Next
        ' Collection is 1-based, hence the loop from 1 to Count.
        workspaceFiles = New Collection
        ProfileFinder.FindProfileFiles(profileName, workspaceFiles)
        workspaceList.Items.Clear()
        For j As Integer = 1 To workspaceFiles.Count
            Dim workspaceName As String = Path.GetFileName(CStr(workspaceFiles(j)))
            workspaceList.Items.Add(workspaceName)
        Next
    End Sub

    ''' <summary>
    ''' Only .XIP files, with the extension matched without regard to case, open the compressor in
    ''' mode 2 with an empty file list. Other extensions are ignored.
    ''' </summary>
    Public Sub OpenXipFile(ByVal fileName As String)
        If String.Compare(Path.GetExtension(fileName), ".XIP", True) = 0 Then
            Dim fileList As New List(Of String)
            Dim compressor As New CompressionForm(My.Forms.MainMenuForm)
            AddHandler compressor.RegistraPercorsoFileAggiuntivi, AddressOf SaveExtraFilePaths
            compressor.CaricaDati(2, EvneZa.GET_Directory_Data_ECT(""), LanguageHelper.MainMenuData, ProductName, fileList, False, fileName, "", "", False, False)
        End If
    End Sub

    ''' <summary>
    ''' Chooses by extension without regard to case. .PDBX is imported as a profile, while .XIP and
    ''' .ZIP open the compressor in mode 1 with the silent and overwrite options passed through. Any
    ''' other extension does nothing.
    ''' </summary>
    Public Sub OpenArchiveFile(ByVal fileName As String, Optional ByVal silent As Boolean = False, Optional ByVal overwrite As Boolean = False)
        If String.Compare(Path.GetExtension(fileName), ".PDBX", True) = 0 Then
            ProfileModule.ImportProfileFile(fileName)
        ElseIf String.Compare(Path.GetExtension(fileName), ".XIP", True) = 0 Or String.Compare(Path.GetExtension(fileName), ".ZIP", True) = 0 Then
            Dim fileList As New List(Of String)
            Dim compressor As New CompressionForm(My.Forms.MainMenuForm)
            AddHandler compressor.RegistraPercorsoFileAggiuntivi, AddressOf SaveExtraFilePaths
            compressor.CaricaDati(1, EvneZa.GET_Directory_Data_ECT(""), LanguageHelper.MainMenuData, ProductName, fileList, False, fileName, "", "", silent, overwrite)
        End If
    End Sub

    ''' <summary>
    ''' Language index 0 opens the _IT page and every other index the _EN page, through the ANSI
    ''' ShellExecute with show command 1.
    ''' </summary>
    Public Sub ShowVersionHistory()
        Select Case LanguageIndex
            Case 0
                ShellExecute(My.Forms.MainMenuForm.Handle.ToInt32, "open", EvneZa.GET_Directory_Installation_ECT("") & "\Doc\ECT_VersionHistory_IT.html", "", "", 1)
            Case Else
                ShellExecute(My.Forms.MainMenuForm.Handle.ToInt32, "open", EvneZa.GET_Directory_Installation_ECT("") & "\Doc\ECT_VersionHistory_EN.html", "", "", 1)
        End Select
    End Sub

    ''' <summary>
    ''' Decides whether the toolbar fits the screen with text labels, using a hidden MenuStrip that
    ''' mirrors each toolbar item as "&lt;name&gt;_fake". The mirror items are measured and their
    ''' widths summed, starting from the toolbar's Left, with 4 pixels between them. Items whose
    ''' state flag marks them hidden are not counted. Example: Left 10 and visible widths 120, 100,
    ''' 90 give 10+124+104+94 = 332, plus MenuStripEnd when there is no border.
    ''' </summary>
    Public Sub UpdateToolbarOverflow()
        Dim totalWidth As Integer = My.Forms.MainMenuForm.MainToolBar.Left
        ' The mirror stays invisible and copies only the font of the toolbar.
        If ToolbarOverflowMenu Is Nothing Then ToolbarOverflowMenu = New MenuStrip() With {.Visible = False, .Font = New Font(My.Forms.MainMenuForm.MainToolBar.Font.FontFamily, My.Forms.MainMenuForm.MainToolBar.Font.Size)}
        Dim borderVisible As Boolean
        Dim itemSpacing As Integer
        Dim overflowItem As ToolStripMenuItem
        ' The mirror is only grown, never shrunk. The item at each index is reused and its font
        ' rebuilt only when the size differs.
        For i As Integer = 0 To My.Forms.MainMenuForm.MainToolBar.Items.Count - 1
            If ToolbarOverflowMenu.Items.Count < i + 1 Then
                overflowItem = New ToolStripMenuItem(My.Forms.MainMenuForm.MainToolBar.Items(i).Text, My.Forms.MainMenuForm.MainToolBar.Items(i).Image) With {.Name = My.Forms.MainMenuForm.MainToolBar.Items(i).Name & "_fake"}
                ToolbarOverflowMenu.Items.Add(overflowItem)
            Else
                overflowItem = CType(ToolbarOverflowMenu.Items(i), ToolStripMenuItem)
            End If
            If Not overflowItem.Font.Size.Equals(My.Forms.MainMenuForm.MainToolBar.Items(i).Font.Size) Then overflowItem.Font = New Font(My.Forms.MainMenuForm.MainToolBar.Items(i).Font.FontFamily, My.Forms.MainMenuForm.MainToolBar.Items(i).Font.Size)
        Next
        ' Read from settings on each call rather than from MainFormBorderVisible.
        borderVisible = (GeneralSettings.GetGeneralSetting("MainFormBorderIsVisible", Boolean.FalseString).settingValue = Boolean.TrueString)
        itemSpacing = 4
        ' Mirror texts are synced to the toolbar before measuring, since the width depends on the
        ' text.
        For j As Integer = 0 To ToolbarOverflowMenu.Items.Count - 1
            If ToolbarOverflowMenu.Items(j).GetType() Is GetType(ToolStripMenuItem) Then
                If My.Forms.MainMenuForm.MainToolBar.Items(j).Text <> ToolbarOverflowMenu.Items(j).Text Then ToolbarOverflowMenu.Items(j).Text = My.Forms.MainMenuForm.MainToolBar.Items(j).Text
                Dim menuItem As ToolStripMenuItem = CType(ToolbarOverflowMenu.Items(j), ToolStripMenuItem)
                Select Case menuItem.Name
                    ' The DbServer item is never counted.
                    Case "DbServer_fake"
                    Case "ASAP3T_fake"
                        If AsapToolbarState = 1 Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    Case "deviceT_fake"
                        If DeviceToolbarState = 1 Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    Case "ECTOscilloscopeT_fake"
                        If OscilloscopeToolbarState = 1 Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    ' Counted only while at least one calibration editing session exists.
                    Case "CalibrationsBeingEdited_fake"
                        If CalibrationEditorModule.Sessions.Count > 0 Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    ' The logger button counts only when the executable was found at startup and
                    ' its toolbar state is 1.
                    Case "ECU_LoggerT_fake"
                        If EcuLoggerFound And EcuLoggerToolbarState = 1 Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    Case "Notifica_fake"
                        If NotificationVisible Then
                            totalWidth = totalWidth + menuItem.Width
                            totalWidth = totalWidth + itemSpacing
                        End If
                    Case Else
                        totalWidth = totalWidth + menuItem.Width
                        totalWidth = totalWidth + itemSpacing
                End Select
            End If
        Next
        ' Without a window border, the width of the form's end strip is added to the total.
        If Not borderVisible Then totalWidth = totalWidth + My.Forms.MainMenuForm.MenuStripEnd.Width
        ' Comparing with the working area of the form's current screen makes the result follow the
        ' form across monitors.
        If Screen.FromControl(My.Forms.MainMenuForm).WorkingArea.Width < totalWidth Then
            ' Switches to icon-only mode with tooltips on. The profile button keeps its text in
            ' both modes.
            If ToolbarCompact Then
                ToolbarCompact = False
                My.Forms.MainMenuForm.MainToolBar.ShowItemToolTips = True
                My.Forms.MainMenuForm.profilefunctions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.deviceT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.displayT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.mapeditorT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.ASAP3T.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.meminterfaceT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.WelneRexT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.ECTOscilloscopeT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.alignmentT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.WorkSpaceT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.ToolsT.DisplayStyle = ToolStripItemDisplayStyle.Image
                My.Forms.MainMenuForm.ECU_LoggerT.DisplayStyle = ToolStripItemDisplayStyle.Image
            End If
        Else
            ' Back to image-and-text mode with tooltips off, again only on the state change.
            If Not ToolbarCompact Then
                ToolbarCompact = True
                My.Forms.MainMenuForm.MainToolBar.ShowItemToolTips = False
                My.Forms.MainMenuForm.profilefunctions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.deviceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.displayT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.mapeditorT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.ASAP3T.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.meminterfaceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.WelneRexT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.ECTOscilloscopeT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.alignmentT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.WorkSpaceT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.ToolsT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                My.Forms.MainMenuForm.ECU_LoggerT.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the autosave workspace path under the user's AppData folder, creating each folder
    ''' level if it is missing. The file name is "~" followed by WorkspaceManager.TempFileSuffix.
    ''' </summary>
    Public Function GetWorkspaceFilePath() As String
        Dim baseDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelreRen"
        If Not Directory.Exists(baseDir) Then Directory.CreateDirectory(baseDir)
        Dim ectDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelreRen\ECT"
        If Not Directory.Exists(ectDir) Then Directory.CreateDirectory(ectDir)
        Dim workspaceDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PelreRen\ECT\Workspace"
        If Not Directory.Exists(workspaceDir) Then Directory.CreateDirectory(workspaceDir)
        Dim workspaceFile As String = Path.Combine(workspaceDir, "~" & WorkspaceManager.TempFileSuffix)
        Return workspaceFile
    End Function

    ''' <summary>
    ''' Collects OS, bitness, system directory, processor count and runtime version. An exception
    ''' stops the list but keeps the lines already appended.
    ''' </summary>
    Private Function GetSystemInfo() As String
        Dim info As New StringBuilder(String.Empty)
        Try
            info.AppendFormat("Operation System:  {0}" & vbCrLf, Environment.OSVersion)
            If Environment.Is64BitOperatingSystem Then
                info.AppendFormat(vbTab & vbTab & "  64 Bit Operating System" & vbCrLf)
            Else
                info.AppendFormat(vbTab & vbTab & "  32 Bit Operating System" & vbCrLf)
            End If
            info.AppendFormat("SystemDirectory:  {0}" & vbCrLf, Environment.SystemDirectory)
            info.AppendFormat("ProcessorCount:  {0}" & vbCrLf, Environment.ProcessorCount)
            info.AppendFormat("Version:  {0}", Environment.Version)
        Catch ex As Exception
        End Try
        Return info.ToString()
    End Function

    ''' <summary>
    ''' Logs the reason through the debug channel, then the End statement stops the process at once,
    ''' without form closing events.
    ''' </summary>
    Public Sub FatalExit(ByVal message As String)
        MessageModule.SendDebugMessage(1, message)
        End
    End Sub

    ''' <summary>
    ''' The fields from here on are module-wide state shared with the other parts of the program.
    ''' </summary>
    Public IsFirstRun As Boolean = False
    Public BackgroundColor As Color = Color.White
    Public DebugLogging As Boolean = False

    ''' <summary>
    ''' Passed to LaunchDisplays and LaunchAsap3 by SyncProcessWindows while the freeze-ray status
    ''' is True.
    ''' </summary>
    Public PendingFreezeFile As String


    Public MainFormBorderVisible, AutoHideEnabled As Boolean
    Public IsLayoutPending As Boolean
    Public ToolbarMinWidth As Integer = 400

    ''' <summary>
    ''' Saved and restored by ShowMessageBox and ShowInputBox, so it stays True while any of their
    ''' dialogs is open.
    ''' </summary>
    Public IsModalDialogOpen As Boolean
    ''' <summary>
    ''' Set during RunStartupSequence and used by OpenProfileCompression, which must run after
    ''' startup.
    ''' </summary>
    Public MainDirTempFile As String
    Public CommServerRunning As Boolean
    Public IsUpdating As Boolean

    Public DeviceListLoaded As Boolean
    Public IsCalibrationEditing As Boolean
    Public SplashShown As Boolean
    Public AboutDialog As CalneZa.AboutBox
    Public GeneralSettings As CalneZa.ECTGPSettings
    ''' <summary>
    ''' Every settings load and save here goes through this object together with
    ''' RemoteDeviceManager.
    ''' </summary>
    Public SharedData As EvmeLor
    ''' <summary>
    ''' Only index 0 is used in this module, by StartCommServer, StopCommServer and the diagnostics
    ''' export.
    ''' </summary>
    Public ServerNodes As List(Of TalvaLor.ECTServerNode)

    Public DeviceScanner As TalvaLor.ECTScanForDevice
    Public CalibrationEditor As TalvaLor.CalibrationModifier

    Public RemoteDeviceManagerHost As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Public ChartValueHost As RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStopClass
    Public ChartValueService As RemotableChartValueGetSetInterface.IRemotableChartValueGetSetInterface
    Public IsExtendedLogging As Boolean
    Public LastSampleTime As Double
    Public IsSampling As Boolean
    Public SampleInterval As Double
    Public IsCalibrated As Boolean
    Public MaxValue As Double
    Public IsLimitEnabled As Boolean
    Public MinValue As Double
    Public IsRecording As Boolean
    Public ZoomLevel As Double
    Public IsZoomed As Boolean
    Public OffsetValue As Double
    Public IsOffsetEnabled As Boolean
    Public GainValue As Double
    Public LastErrorText As String

    Public HasError As Boolean
    Public ErrorCount As Integer

    Public LastReadValue As Double
    Public IsTimedOut As Boolean
    Public IsConnected As Boolean
    Public IsInitialized As Boolean
    Public IsReadOnly As Boolean
    Public IsVisibleInTray As Boolean
    Public IsSelected As Boolean
    Public IsEnabledAtStart, IsDirty, IsPaused, IsPrinting As Boolean
    Public ChannelCount As Short
    Public IsUploading As Boolean
    Public IsDownloading As Boolean
    Public IsVerified As Boolean
    Public IsCancelled As Boolean
    Public IsMessageShown As Boolean
    Public IsExitRequested As Boolean
    Public IsRestartRequired As Boolean
    Public IsToolExited, IsOscilloscopeRunning, IsControllingVehicle As Boolean
    ''' <summary>
    ''' ShowVersionHistory treats 0 as one language and any other value as the other.
    ''' </summary>
    Public LanguageIndex As Integer
    Public ProductName As String
    Public IsCommStarted As Boolean
    Public FirstIndex, SecondIndex, ThirdIndex, FourthIndex, RetryLimit, TimeoutMs, PollIntervalMs, BufferSize, MaxChannels, ChannelIndex, SampleCount, TriggerLevel, PreTriggerCount As Integer
    Public PostTriggerCount As Integer
    Public ScrollMin, ScrollMax, ScrollPosition As Integer
    Public ToolbarItemIndex, MenuItemIndex, MenuWidthTotal, ProfileCount, WorkspaceCount, FileCount, EntryCount, LineCount, PageCount, RowCount, ColumnCount, SelectedIndex, LastIndex As Integer

    ''' <summary>
    ''' Set to " /ONLINE", with a leading space, by RunStartupSequence.
    ''' </summary>
    Public OnlineArgument As String
    Public ExtraArguments As String

    ''' <summary>
    ''' Returns the strip the main menu occupies: full working-area width, from the working area's
    ''' top-left corner. Its height is the form's own height, or 2 pixels when auto-hide is on.
    ''' GetFormPlacement uses its bottom edge and height to place helper windows.
    ''' </summary>
    Public Sub GetScreenWorkingArea(ByVal targetForm As Form, ByRef area As Rectangle)

        Dim thisscreen As Screen = Screen.FromControl(targetForm)
        Dim tLeft As Integer = thisscreen.WorkingArea.Width
        Dim thisheight As Integer
        ' With auto-hide on, the tiny height makes GetFormPlacement give helper windows nearly the
        ' whole usable height.
        If AutoHideEnabled = True Then
            'la finestra deve avere un'altezza molto ridotta, minore della spalla
            thisheight = 2
        Else
            thisheight = targetForm.Height
        End If
        area.Y = thisscreen.WorkingArea.Top
        area.X = thisscreen.WorkingArea.Left
        area.Height = thisheight
        area.Width = thisscreen.WorkingArea.Width

    End Sub

End Module
End Namespace
