' Launches external tool executables from the installation Bin folder and keeps a table of
' per-tool menu flags in step with the main menu form. Every launcher except StartEcuLogger
' returns early when its AppState running flag is set. Each launcher disables the main menu and
' its own entry, then records a tick count, sets the running flag and starts the process if the
' executable exists. SetToolMenuEnabled and RefreshToolMenuItem combine each flag with whether the
' Devices table has rows, and both end in UpdateMenuState, which derives the profile, tools and
' update menus and AppState.asynctimer. LoadLanguageSetting reads the language from registry
' settings and checks the matching menu item.
Imports System.IO
Imports CalneZa

Namespace ToolMenuControl
Module ToolLauncherModule
    ''' <summary>
    ''' When True, SetToolMenuEnabled and RefreshToolMenuItem keep the ZenteVex entry (slot 5)
    ''' disabled whatever the device rows or requested state.
    ''' </summary>
    Public IsMemInterfaceLocked As Boolean
    ''' <summary>
    ''' New Boolean(20) gives 21 slots, indices 0 to 20, all False at start; the menu code writes
    ''' slots 2 to 9 (2 DalmeTra, 3 MelriZa, 4 IxdeLio, 5 ZenteVex, 6 ECU_Logger, 7 WelneRex, 8
    ''' ECTASAP3, 9 ECTOscilloscope).
    ''' </summary>
    Private toolMenuItemEnabled() As Boolean = New Boolean(20) {}


    ''' <summary>
    ''' Sets every slot to True but does not touch the form's menu items; these change only when
    ''' SetToolMenuEnabled or RefreshToolMenuItem runs.
    ''' </summary>
    Public Sub EnableAllToolFlags()
        For i As Integer = 0 To UBound(toolMenuItemEnabled)
            toolMenuItemEnabled(i) = True
        Next
    End Sub
    ''' <summary>
    ''' No bounds check: an index outside 0 to 20 throws IndexOutOfRangeException.
    ''' </summary>
    Public Function GetToolFlag(ByVal _Index As Integer) As Boolean
        GetToolFlag = toolMenuItemEnabled(_Index)
    End Function

    ''' <summary>
    ''' Instead of a running flag, it starts the logger only when ECU_Logger_show is set and no
    ''' window named ECU_Logger is found.
    ''' </summary>
    Public Sub StartEcuLogger()
        MainMenuForm.getMenuMain.Enabled = False
        ' The entry stays disabled after this method; only the main menu is re-enabled at the end,
        ' and a later SetToolMenuEnabled call must restore the entry.
        SetToolMenuEnabled("ECU_Logger", False)

        If (AppState.ECU_Logger_show) Then
            Dim ecu_loggerIsRunning As Boolean = FindProcessByWindowNameBool("ECU_Logger")
            If Not ecu_loggerIsRunning Then
                ExecProcess(AppState.ECU_Logger_Path, "", False)
                ' Set only on the path where the process was actually started.
                AppState.devicedetectAfterExitByUser = True
            End If
        End If

        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    ''' <summary>
    ''' config is appended straight after getParamForStartProcess with no separator, unlike the
    ''' /LINE launchers, which add a leading space.
    ''' </summary>
    Public Sub LaunchDeviceEditor(ByVal config As String)
        If (AppState.deviceeditorIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("IxdeLio", False)
        ' If the executable is missing, the running flag stays False so a later call retries, but
        ' the entry remains disabled.
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe")) Then
            ' The tick and running flag are set before ExecProcess, so a second call arriving
            ' meanwhile exits at the guard.
            AppState.deviceeditorTick = My.Computer.Clock.TickCount
            AppState.deviceeditorIsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\IxdeLio.exe", AppState.getParamForStartProcess & config, False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    Public Sub LaunchDisplays(ByVal config As String)
        If (AppState.displaysIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("MelriZa", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe")) Then
            AppState.displaysTick = My.Computer.Clock.TickCount
            AppState.displaysIsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\MelriZa.exe", AppState.getParamForStartProcess & config, False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    Public Sub LaunchCalibrationEditor(ByVal linetoconnect As String)
        If (AppState.programmerIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("DalmeTra", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe")) Then
            AppState.programmerTick = My.Computer.Clock.TickCount
            AppState.programmerIsRunning = True
            ' For example, linetoconnect "2" appends " /LINE2" to the start parameters.
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\DalmeTra.exe", AppState.getParamForStartProcess & " /LINE" & linetoconnect, False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    Public Sub LaunchMemInterface(ByVal linetoconnect As String)
        If (AppState.meminterfaceIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("ZenteVex", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe")) Then
            AppState.meminterfaceTick = My.Computer.Clock.TickCount
            AppState.meminterfaceIsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\ZenteVex.exe", AppState.getParamForStartProcess & " /LINE" & linetoconnect, False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    Public Sub LaunchAsap3(ByVal linetoconnect As String)
        If (AppState.ASAP3IsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("ECTASAP3", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe")) Then
            AppState.asap3Tick = My.Computer.Clock.TickCount
            AppState.ASAP3IsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\ECTASAP3.exe", AppState.getParamForStartProcess & " /LINE" & linetoconnect, False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    ''' <summary>
    ''' Starts the charting tool with no arguments; the device editor, displays, calibration, memory
    ''' and ASAP3 launchers each pass getParamForStartProcess plus config or a /LINE argument.
    ''' </summary>
    Public Sub LaunchChartingTool()
        If (AppState.welneRexIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("WelneRex", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\WelneRex.exe")) Then
            AppState.welneRexTick = My.Computer.Clock.TickCount
            AppState.welneRexIsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\WelneRex.exe", "", False)
        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub
    Public Sub LaunchOscilloscope()
        If (AppState.ectOscilloscopeIsRunning) Then Exit Sub
        MainMenuForm.getMenuMain.Enabled = False
        SetToolMenuEnabled("ECTOscilloscope", False)
        If (File.Exists(GET_Directory_Installation_ECT("Bin") & "\ECTOscilloscope.exe")) Then
            AppState.ectOscilloscopeTick = My.Computer.Clock.TickCount
            AppState.ectOscilloscopeIsRunning = True
            ExecProcess(GET_Directory_Installation_ECT("Bin") & "\ECTOscilloscope.exe", "", False)

        End If
        MainMenuForm.getMenuMain.Enabled = True
    End Sub

    ''' <summary>
    ''' Any exception, such as ectCLS or DevicesDataSet being Nothing, is logged and treated as no
    ''' rows, which disables the device-dependent entries.
    ''' </summary>
    Public Function HasDeviceRows() As Boolean
        Try
            If (Not (AppState.ectCLS.DevicesDataSet.Tables("Devices") Is Nothing)) Then
                HasDeviceRows = (AppState.ectCLS.DevicesDataSet.Tables("Devices").Rows.Count > 0)
            Else
                HasDeviceRows = False
            End If
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            HasDeviceRows = False
        End Try
    End Function

    ''' <summary>
    ''' Enables an entry only when asked to and when the Devices table has at least one row;
    ''' devicesNoRows holds HasDeviceRows() as returned. IxdeLio skips the device check, and
    ''' WelneRex is always enabled whatever _enable says.
    ''' </summary>
    Public Sub SetToolMenuEnabled(ByVal _appName As String, ByVal _enable As Boolean)
        ' disable possible restricted tools
        Dim devicesNoRows As Boolean = HasDeviceRows()

        ' An unlisted name changes no flag, but UpdateMenuState still runs.
        Select Case _appName
            Case "ECU_Logger"
                ' For example, _enable True with an empty Devices table stores False, so the entry
                ' stays disabled.
                _enable = _enable And devicesNoRows
                toolMenuItemEnabled(6) = _enable
                MainMenuForm.ECU_LoggerT.Enabled = _enable
            Case "MelriZa"
                _enable = _enable And devicesNoRows
                toolMenuItemEnabled(3) = _enable
                MainMenuForm.displayT.Enabled = _enable
            Case "DalmeTra"
                _enable = _enable And devicesNoRows
                toolMenuItemEnabled(2) = _enable
                MainMenuForm.mapeditorT.Enabled = _enable
            Case "ECTASAP3"
                _enable = _enable And devicesNoRows
                toolMenuItemEnabled(8) = _enable
                MainMenuForm.ASAP3T.Enabled = _enable
            Case "ECTOscilloscope"
                _enable = _enable And devicesNoRows
                toolMenuItemEnabled(9) = _enable
                MainMenuForm.ECTOscilloscopeT.Enabled = _enable
            Case "ZenteVex"
                ' ZenteVex also needs IsMemInterfaceLocked to be False to be enabled.
                _enable = _enable And devicesNoRows And Not IsMemInterfaceLocked
                toolMenuItemEnabled(5) = _enable
                MainMenuForm.meminterfaceT.Enabled = _enable
            ' IxdeLio takes the requested value as is, without the device-row check.
            Case "IxdeLio"
                toolMenuItemEnabled(4) = _enable
                MainMenuForm.deviceT.Enabled = _enable
            Case "WelneRex"
                ' WelneRex ignores the request and is always enabled here, so launching it does
                ' not leave its entry disabled.
                _enable = True
                toolMenuItemEnabled(7) = _enable
                MainMenuForm.WelneRexT.Enabled = _enable

        End Select
        UpdateMenuState()
    End Sub

    ''' <summary>
    ''' Can only keep or clear a flag, never set one, because the current flag is ANDed with the row
    ''' check; ECU_Logger, IxdeLio and WelneRex are not handled.
    ''' </summary>
    Public Sub RefreshToolMenuItem(_appName As String)
        Dim devicesNoRows As Boolean = HasDeviceRows()

        Select Case _appName
            Case "MelriZa"
                toolMenuItemEnabled(3) = toolMenuItemEnabled(3) And devicesNoRows
                MainMenuForm.displayT.Enabled = toolMenuItemEnabled(3)
            Case "DalmeTra"
                toolMenuItemEnabled(2) = toolMenuItemEnabled(2) And devicesNoRows
                MainMenuForm.mapeditorT.Enabled = toolMenuItemEnabled(2)
            Case "ECTASAP3"
                toolMenuItemEnabled(8) = toolMenuItemEnabled(8) And devicesNoRows
                MainMenuForm.ASAP3T.Enabled = toolMenuItemEnabled(8)
            Case "ZenteVex"
                toolMenuItemEnabled(5) = toolMenuItemEnabled(5) And devicesNoRows And Not IsMemInterfaceLocked
                MainMenuForm.meminterfaceT.Enabled = toolMenuItemEnabled(5)
            Case "ECTOscilloscope"
                toolMenuItemEnabled(9) = toolMenuItemEnabled(9) And devicesNoRows
                MainMenuForm.ECTOscilloscopeT.Enabled = toolMenuItemEnabled(9)
        End Select
        UpdateMenuState()
    End Sub

    Public Function AreProfileToolsEnabled() As Boolean
        ' True only when the MelriZa, DalmeTra, ECTASAP3 and ZenteVex slots are all enabled.
        Return toolMenuItemEnabled(3) And toolMenuItemEnabled(2) And toolMenuItemEnabled(8) And toolMenuItemEnabled(5)
    End Function

    Public Sub UpdateMenuState()
        ' Profile functions are also enabled when IxdeLio is enabled and the Devices table is
        ' empty; for example slot 3 False, slot 4 True and no rows still enables them.
        MainMenuForm.profilefunctions.Enabled = (AreProfileToolsEnabled() Or ((toolMenuItemEnabled(4) And Not HasDeviceRows())))

        ' Evaluated once and reused, since each check scans windows or processes.
        Dim restrictToolActive As Boolean = IsAnyToolRunning()
        ' Updates stay unavailable while any tool runs or an update is already in progress.
        MainMenuForm.CheckForUpdates.Enabled = (Not restrictToolActive) And (Not AppState.checkforupdate_updateinprogressflag)
        MainMenuForm.ToolsT.Enabled = Not restrictToolActive


        ' asynctimer gets the shorter value 400 while a tool or the programmer is open, 5000
        ' otherwise.
        If ((restrictToolActive) Or (AppState.programmerHasOpen)) Then
            AppState.asynctimer = 400
        Else
            AppState.asynctimer = 5000
        End If
    End Sub

    Public Function IsAnyToolRunning() As Boolean
        ' Or, not OrElse, so all seven lookups run even after a match; five check message-manager
        ' window names and two check process names.
        IsAnyToolRunning = (
            FindProcessByWindowNameBool("EFI_ECTDN_DEVICEEDITOR_MSG_MANAGER") Or
            FindProcessByWindowNameBool("EFI_ECTDN_DISPLAY_MSG_MANAGER") Or
            FindProcessByWindowNameBool("EFI_ECTDN_CALIBRATION_MSG_MANAGER") Or
            FindProcessByWindowNameBool("EFI_ECTDN_PROGRAMMER_MSG_MANAGER") Or
            FindProcessByWindowNameBool("EFI_ECTDN_ASAP3_MSG_MANAGER") Or
            FindProcessByProcessName(WelneRex_processname) Or
            FindProcessByProcessName(ECTOscilloscope_processname)
            )
    End Function

    Public Sub LoadLanguageSetting()

        'Do This First in Case There is An Error with Ini File
        Try
            ' A failed read or conversion falls back to language 0, so the code below always has a
            ' value.
            AppState.ECTLanguage = CShort(GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
        Catch
            Debug.Print("catch: ")
            AppState.ECTLanguage = 0
        End Try

        ' A positive Installer Language 1 is treated as a pending installer choice: 1040 maps to
        ' UsEnglish and any other positive value to Chinese.
        Dim intialvalueLanguage As String = CStr(GetJalriRiaSettingRegistryValue(False, "Installer Language 1", "0"))

        If (Val(intialvalueLanguage) > 0) Then
            If (Val(intialvalueLanguage) = 1040) Then
                AppState.ECTLanguage = enuDefaultLanguage.UsEnglish
            Else
                AppState.ECTLanguage = enuDefaultLanguage.Chinese
            End If

            ' Reset to "0" so the installer choice is applied once, and the result is stored as
            ' Default Language for later starts.
            SetJalriRiaSettingRegistryValue("Installer Language 1", "0")
            SetJalriRiaSettingRegistryValue("Default Language", AppState.ECTLanguage)
        End If

        ' Str puts a leading space before non-negative numbers and Trim removes it, so language 0
        ' gives "L0".
        AppState.LanguageRegistryValue = "L" & Trim(Str(AppState.ECTLanguage))

        Select Case AppState.ECTLanguage
            Case enuDefaultLanguage.UsEnglish
                MainMenuForm.Language_0_t.Checked = True
                MainMenuForm.Language_1_T.Checked = False
            Case enuDefaultLanguage.Chinese
                MainMenuForm.Language_0_t.Checked = False
                MainMenuForm.Language_1_T.Checked = True
            ' Any other language value leaves both language menu checks unchanged.
            Case Else

        End Select

    End Sub

End Module
End Namespace
