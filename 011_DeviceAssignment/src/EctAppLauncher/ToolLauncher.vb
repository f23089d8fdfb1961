' Launches the suite's companion executables from the main menu and keeps the main menu items in
' step with which tools may be used. Each Launch method refuses a second launch through its own
' MainMenuStartup flag, disables the menu bar while it starts the executable from the installation
' Bin folder, and greys out that tool's item through SetToolMenuEnabled. SetToolMenuEnabled and
' RefreshToolMenu write the shared flag array and the matching menu item, then call
' UpdateMenuState. UpdateMenuState derives the profile, update and tools menus from those flags,
' the Devices table and the running tool processes.
Imports System.Windows.Forms
Imports CalneZa.ConstModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.EvneZa
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.CommonModuleAC
Imports EctMain
Namespace EctAppLauncher
Module ToolLauncher
    Public ExcludeMemInterface As Boolean  ' Meminterface authorization

    ''' <summary>
    ''' One flag per tool slot, indices 0 to 20 (VB sizes by upper bound, so 21 entries); this file
    ''' writes slots 2 to 9 only, and each slot mirrors the Enabled state last given to that tool's
    ''' menu item.
    ''' </summary>
    Dim toolEnabledFlags(20) As Boolean

    ''' <summary>
    ''' Only sets the flags; no menu item changes until SetToolMenuEnabled, RefreshToolMenu or
    ''' UpdateMenuState runs.
    ''' </summary>
    Public Sub EnableAllTools()
        Dim index As Integer

        For index = 0 To UBound(toolEnabledFlags)
            toolEnabledFlags(index) = True
        Next

    End Sub

    ''' <summary>
    ''' An index outside 0 to 20 raises an IndexOutOfRangeException, as there is no range check.
    ''' </summary>
    Public Function IsToolEnabled(ByVal toolIndex As Integer) As Boolean
        Return toolEnabledFlags(toolIndex)
    End Function
 
    ''' <summary>
    ''' Unlike the other launchers, there is no IsXxx guard here; a second instance is avoided only
    ''' by looking for an existing window named ECU_Logger.
    ''' </summary>
    Public Sub LaunchEcuLogger()
        ' The menu bar stays disabled while the launch runs, so a menu click cannot start a second
        ' launch in the meantime.
        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("ECU_Logger", False)

        If MainMenuStartup.EcuLoggerFound Then
            Dim ECTLoggerRunning As Boolean = ProcessDefinedByWindowNameExists("ECU_Logger")
            If ECTLoggerRunning = False Then
                ' The launch result is stored in EcuLoggerChecked, so a failed start leaves it
                ' False.
                MainMenuStartup.EcuLoggerChecked = ExecProcessAndLetGo(MainMenuStartup.EcuLoggerPath, "")
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    Public Sub LaunchDeviceEditor(ByVal Device_Name As String)
        ' Once a launch has succeeded, IsRecording stays True and every later call returns here at
        ' once; nothing in this module clears it.
        If MainMenuStartup.IsRecording = True Then
            Exit Sub
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        ' The Device Editor item is greyed out before the file check, so it stays disabled even
        ' when the executable is missing.
        SetToolMenuEnabled("IxdeLio", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe") = True Then
            ' The device name is appended straight after OnlineArgument with no separator.
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe", MainMenuStartup.OnlineArgument & Device_Name) Then
                ' The tick count and the flag are set only when the process started, so a failed
                ' start leaves the tool launchable again.
                MainMenuStartup.ZoomLevel = My.Computer.Clock.TickCount
                MainMenuStartup.IsRecording = True
            End If
        End If


        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    Public Sub LaunchDisplays(ByVal string1 As String)
        If MainMenuStartup.IsExtendedLogging = True Then
            Exit Sub
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("MelriZa", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe") = True Then
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe", MainMenuStartup.OnlineArgument & string1) Then
                MainMenuStartup.LastSampleTime = My.Computer.Clock.TickCount
                MainMenuStartup.IsExtendedLogging = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    Public Sub LaunchCalibrationEditor(ByVal string1 As String)
        If MainMenuStartup.IsSampling Then
            Exit Sub

        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("DalmeTra", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe") = True Then
            ' The line argument is glued onto " /LINE"; for example, string1 "2" gives
            ' OnlineArgument followed by " /LINE2".
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe", MainMenuStartup.OnlineArgument & " /LINE" & string1) Then
                MainMenuStartup.SampleInterval = My.Computer.Clock.TickCount
                MainMenuStartup.IsSampling = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    ''' <summary>
    ''' Follows the same guard, disable, launch and record pattern as the other launchers, with
    ''' IsLimitEnabled as its guard and MinValue receiving the tick count.
    ''' </summary>
    Public Sub LaunchMemInterface(ByVal string1 As String)
        If MainMenuStartup.IsLimitEnabled Then
            Exit Sub

        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("ZenteVex", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe") = True Then

            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe", MainMenuStartup.OnlineArgument & " /LINE" & string1) Then
                MainMenuStartup.MinValue = My.Computer.Clock.TickCount
                MainMenuStartup.IsLimitEnabled = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True

    End Sub

    Public Sub LaunchAsap3(ByVal string1 As String)
        If MainMenuStartup.IsCalibrated Then
            Exit Sub

        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("ECTASAP3", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe") Then
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe", MainMenuStartup.OnlineArgument & " /LINE" & string1) Then
                MainMenuStartup.MaxValue = My.Computer.Clock.TickCount
                MainMenuStartup.IsCalibrated = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True

    End Sub

    Public Sub LaunchChartingTool()
        If MainMenuStartup.IsZoomed Then
            Exit Sub

        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("WelneRex", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\WelneRex.exe") = True Then
            ' Starts with an empty argument string; no online argument or line number is passed.
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\WelneRex.exe", "") Then
                MainMenuStartup.OffsetValue = My.Computer.Clock.TickCount
                MainMenuStartup.IsZoomed = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    Public Sub LaunchOscilloscope()
        If MainMenuStartup.IsOffsetEnabled Then
            Exit Sub

        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = False

        SetToolMenuEnabled("ECTOscilloscope", False)

        If System.IO.File.Exists(GET_Directory_Installation_ECT("Bin") & "\ECTOscilloscope.exe") = True Then
            If ExecProcessAndLetGo(GET_Directory_Installation_ECT("Bin") & "\ECTOscilloscope.exe", "") Then
                MainMenuStartup.GainValue = My.Computer.Clock.TickCount
                MainMenuStartup.IsOffsetEnabled = True
            End If
        End If

        My.Forms.MainMenuForm.GetMenuBar().Enabled = True
    End Sub

    ''' <summary>
    ''' Returns False both when the DataSet has no "Devices" table and when the lookup throws, so a
    ''' missing SharedData reads as "no devices" after logging the message.
    ''' </summary>
    Public Function HasDeviceRows() As Boolean
        Try

            If MainMenuStartup.SharedData.DevicesDataSet.Tables("Devices") IsNot Nothing Then

                Return MainMenuStartup.SharedData.DevicesDataSet.Tables("Devices").Rows.Count > 0
            Else
                Return False
            End If
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' enables or disables an specific Menu Item and take next decisions
    ''' depending on the result.
    ''' </summary>
    ''' <param name="MenuName">Name of the Menu Item that talks bout</param>
    ''' <param name="EnableIt">if true the Indiated Menu Item will be enabled,
    ''' if false it will be disabled.</param>
    ''' <remarks></remarks>
    Public Sub SetToolMenuEnabled(ByVal MenuName As String, ByVal EnableIt As Boolean)
        ' Device presence is re-read on every call, so the result follows the current Devices
        ' table.
        Dim status_devices As Boolean
        status_devices = HasDeviceRows()   'get the number devices and return true if it is greater than 0
        Select Case MenuName
            Case "ECU_Logger"
                ' A caller's True is overridden to False when there are no device rows; False
                ' always stays False.
                EnableIt = EnableIt And status_devices
                toolEnabledFlags(6) = EnableIt

                My.Forms.MainMenuForm.ECU_LoggerT.Enabled = EnableIt

            Case "MelriZa"
                EnableIt = EnableIt And status_devices
                toolEnabledFlags(3) = EnableIt

                My.Forms.MainMenuForm.displayT.Enabled = EnableIt

            Case "DalmeTra"
                EnableIt = EnableIt And status_devices
                toolEnabledFlags(2) = EnableIt

                My.Forms.MainMenuForm.mapeditorT.Enabled = EnableIt

            Case "ECTASAP3"
                EnableIt = EnableIt And status_devices
                toolEnabledFlags(8) = EnableIt
                My.Forms.MainMenuForm.ASAP3T.Enabled = EnableIt

            Case "ECTOscilloscope"
                EnableIt = EnableIt And status_devices
                toolEnabledFlags(9) = EnableIt
                My.Forms.MainMenuForm.ECTOscilloscopeT.Enabled = EnableIt

            Case "ZenteVex"
                ' this checks to see if meminterface is authorized or not

                EnableIt = EnableIt And status_devices And (Not ExcludeMemInterface)
                toolEnabledFlags(5) = EnableIt
                My.Forms.MainMenuForm.meminterfaceT.Enabled = EnableIt

            Case "IxdeLio"
                ' The Device Editor ignores device presence, because it must be usable before any
                ' device exists.
                toolEnabledFlags(4) = EnableIt
                My.Forms.MainMenuForm.deviceT.Enabled = EnableIt

            Case "WelneRex"
                ' The argument is overwritten, so WelneRex is always enabled, even by the calls
                ' made from LaunchChartingTool.
                EnableIt = True
                toolEnabledFlags(7) = EnableIt

                My.Forms.MainMenuForm.WelneRexT.Enabled = EnableIt

            ' Unknown names change no flag, but UpdateMenuState still runs below.
            Case Else

        End Select

        'if all profile items are enabled or the "device editor" is enabled and no device is defined, then enable profile function
        UpdateMenuState()
    End Sub


    ''' <summary>
    ''' Similar to SetToolMenuEnabled() but only enabling or disabling already functional
    ''' menu elements
    ''' </summary>
    ''' <param name="MenuName">Name of the Menu Options</param>
    Public Sub RefreshToolMenu(ByVal MenuName As String)
        ' RefreshToolMenu can only keep or lower a flag: the new value is the old flag AND device
        ' presence. For example, a flag cleared while no devices existed stays False after devices
        ' are added, until SetToolMenuEnabled is called with True.
        Dim EnableIt As Boolean
        Dim status_devices As Boolean
        status_devices = HasDeviceRows()
        ' ECU_Logger, IxdeLio and WelneRex have no case here, so their items are left as they are.
        Select Case MenuName

            Case "MelriZa"
                EnableIt = (toolEnabledFlags(3) And status_devices)

                toolEnabledFlags(3) = EnableIt
                My.Forms.MainMenuForm.displayT.Enabled = EnableIt

            Case "DalmeTra"

                EnableIt = (toolEnabledFlags(2) And status_devices)
                toolEnabledFlags(2) = EnableIt

                My.Forms.MainMenuForm.mapeditorT.Enabled = EnableIt

            Case "ECTASAP3"
                EnableIt = (toolEnabledFlags(8) And status_devices)
                toolEnabledFlags(8) = EnableIt
                My.Forms.MainMenuForm.ASAP3T.Enabled = EnableIt

            Case "ZenteVex"
                EnableIt = toolEnabledFlags(5) And status_devices And (Not ExcludeMemInterface)
                toolEnabledFlags(5) = EnableIt
                My.Forms.MainMenuForm.meminterfaceT.Enabled = EnableIt

            Case "ECTOscilloscope"
                EnableIt = (toolEnabledFlags(9) And status_devices)
                toolEnabledFlags(9) = EnableIt
                My.Forms.MainMenuForm.ECTOscilloscopeT.Enabled = EnableIt

            Case Else
        End Select

        'ProfileMenu update
        UpdateMenuState()
    End Sub
    ''' <summary>
    ''' true, if all profile items are enabled 
    ''' </summary>
    ''' <returns></returns>
    Public Function AllCoreToolsEnabled() As Boolean
        ' Checks slots 3, 2, 8 and 5, the flags for MelriZa, DalmeTra, ECTASAP3 and ZenteVex.
        Return (toolEnabledFlags(3) And toolEnabledFlags(2)) And toolEnabledFlags(8) And toolEnabledFlags(5)
    End Function

    ''' <summary>
    ''' Enable file menu if all Profile Items are enabled or the "Device Editor" 
    ''' is enabled and no devices are defined
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateMenuState()
        ' Profile functions are on when all four core tools are enabled, or when the Device Editor
        ' flag is set and the Devices table has no rows; for example, with no devices and slot 4
        ' True, the menu is enabled even though the core flags are all False.
        My.Forms.MainMenuForm.profilefunctions.Enabled = AllCoreToolsEnabled() Or (toolEnabledFlags(4) And (Not HasDeviceRows()))

        'Disable update and tools items if a ECT program is active

        Dim b_ECT_program_is_active As Boolean
        ' Process and window lookups are repeated on every menu update.
        b_ECT_program_is_active = AnyToolRunning()

        ' Updates are also blocked during shutdown, even when no tool is running.
        My.Forms.MainMenuForm.CheckForUpdates.Enabled = (Not b_ECT_program_is_active) And (Not MainMenuStartup.IsShuttingDown)
        My.Forms.MainMenuForm.ToolsT.Enabled = Not b_ECT_program_is_active

        ' Either a running tool or vehicle control selects the narrower minimum toolbar width.
        If b_ECT_program_is_active Or MainMenuStartup.IsControllingVehicle Then
            MainMenuStartup.ToolbarMinWidth = 400
        Else
            MainMenuStartup.ToolbarMinWidth = 5000
        End If

    End Sub

    '------------------------------------------------------------------------------
    Function AnyToolRunning() As Boolean
        '------------------------------------------------------------------------------
        Return (
                ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER") Or
                ProcessDefinedByWindowNameExists("ELVENO_ECTDN_DISPLAY_MSG_MANAGER") Or
                ProcessDefinedByWindowNameExists("ELVENO_ECTDN_CALIBRATION_MSG_MANAGER") Or
                ProcessDefinedByWindowNameExists("ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER") Or
                ProcessDefinedByWindowNameExists("ELVENO_ECTDN_ASAP3_MSG_MANAGER") Or
                ProcessDefinedByProcessNameExists(WelneRex_processname) Or
                ProcessDefinedByProcessNameExists(ECTOscilloscope_processname)
                )
        'add any new application here
    End Function

    Public Sub LoadLanguageSetting()
        Try
            ' A missing value or a value of the wrong type falls back to index 0.
            MainMenuStartup.LanguageIndex = GetJalriRiaSettingRegistryValue(False, "Default Language", 0)
        Catch 'If setting does not exist or has incorrect type then
            MainMenuStartup.LanguageIndex = 0 '...assume English
        End Try
        ' The default "0" makes Val return 0, so the block below is skipped when no installer
        ' value is present.
        Dim installerLanguage As String = GetJalriRiaSettingRegistryValue(False, "Installer Language 1", "0")

        ' A positive installer value overrides the stored language once. 1040 maps to index 0 and
        ' any other positive value maps to 1. The installer value is then reset to "0" so it is
        ' not applied again, and the chosen index is saved as the default.
        If Val(installerLanguage) > 0 Then
            If Val(installerLanguage) = 1040 Then
                MainMenuStartup.LanguageIndex = 0
            Else
                MainMenuStartup.LanguageIndex = 1
            End If
            SetJalriRiaSettingRegistryValue("Installer Language 1", "0")
            SetJalriRiaSettingRegistryValue("Default Language", MainMenuStartup.LanguageIndex)
        End If
        ' Str puts a leading space before non-negative numbers and Trim removes it, so index 1
        ' gives "L1".
        MainMenuStartup.ProductName = "L" & Trim(Str(MainMenuStartup.LanguageIndex))

        ' Only indices 0 and 1 set the check marks; any other stored index leaves both language
        ' items as they were.
        Select Case MainMenuStartup.LanguageIndex 'Pone check en menu idioma
            Case 0
                My.Forms.MainMenuForm.Language_0_t.Checked = True
                My.Forms.MainMenuForm.Language_1_T.Checked = False
            Case 1
                My.Forms.MainMenuForm.Language_0_t.Checked = False
                My.Forms.MainMenuForm.Language_1_T.Checked = True
        End Select

    End Sub

End Module
End Namespace
