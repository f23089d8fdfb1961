' Validates the logging-setup dialog, saves its settings for the current log mode, starts that log
' and closes the form. SaveLogSettings first requires write access to _logDirectory. It then
' writes trigger settings for the general and fixed-area modes, followed by settings common to
' every mode. All writes go through DeviceCatalog.Salva_Settaggi, keyed by the remote device
' manager, AlterDeviceMode and LastDeviceName, under the section held in Logdir ("Log",
' "BackGroundLog" or "ManualLog"). Numeric text boxes are parsed with Val, clamped, and rewritten
' in place when out of range. It then raises the LogService active flags for the mode, packs the
' control values into a LogClass.LogParameters and passes them to _currentLog.Gestione_Log_Start.
' For general and fixed-area modes it also stores the parameters in LogService.MemIOArr and resets
' the KD1 and KD lists for slot 0 or 1.
#Region "Imports"

Imports CalneZa.FormAndControlModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.BriraLix
Imports DorroLio
Imports System.IO
Imports System.Collections.Generic
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports System.Windows
Imports System.Windows.Forms
Imports ECTSCLibrary
Imports TalvaLor
Imports CalneZa.StringModule
Imports ECTSCLibrary2.FileSystem

#End Region

Namespace MelriZa
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "Private Event"
    ''' <summary>
    ''' Acts as the dialog's confirm step: nothing is saved and the form stays open unless the
    ''' directory check passes, and the successful path ends at Me.Close. The first Select must run
    ''' before the common writes because it sets Logdir, the section every later key is saved under.
    ''' </summary>
    Private Sub SaveLogSettings()

        ' The permission check comes before any setting is written or any LogService state is
        ' touched, so a refused directory leaves both the stored settings and the running log
        ' state as they were.
        If HasWritePermissionOnDir(_logDirectory) = False Then
            MsgBox("No write permission on directory" & ": " & _logDirectory, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If

        ' MODioArr is indexed directly by the mode value here; after Gestione_Log_Start the
        ' general and fixed-area branches zero MODioArr again at the fixed slots 0 and 1.
        LogService.MODioArr(_currentLog.MYLOGMODE) = 0

        Dim Logdir As String = ""

        Select Case _currentLog.MYLOGMODE
            Case LogModeEnum.GENERAL
                ' Shows the main form's automatic-log icon for the general log; the fixed-area
                ' branch shows its own icon instead, and the manual branch shows none here.
                AppContext.AppContext.MainForm.SBL_LogAutoIco.Visible = True
                Logdir = "Log"

                Dim MarkerColor1 As System.Drawing.Color
                MarkerColor1 = MarkerColorPreview.BackColor
                Dim iMarkerColor As Integer
                ' The preview swatch's colour is converted to an integer by GetIntColorFromNET,
                ' kept in LogService.BAN_TEXT_MarkerColor and saved as its trimmed decimal string
                ' under Log/MarkerColor; only the general mode stores a marker colour.
                iMarkerColor = GetIntColorFromNET(MarkerColor1)
                MarkerColorPreview.BackColor = MarkerColor1
                LogService.BAN_TEXT_MarkerColor = iMarkerColor
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "MarkerColor", CStr(LogService.BAN_TEXT_MarkerColor).Trim, False, False)

                Dim x As Double

                ' Empty text counts as 0, which the next check raises to the minimum. Val reads
                ' only the leading number and accepts only '.' as the decimal separator, so "2,5"
                ' gives 2 and "abc" gives 0.
                If LogAlternativeTime.Text <> "" Then
                    x = Val(LogAlternativeTime.Text)
                Else
                    x = 0
                End If

                ' The lower bound is the main window update interval converted from milliseconds
                ' to seconds. For example, with UpdateIntervalMs = 250 an entry of 0.1 becomes
                ' 0.25, and the box is rewritten through NUM_to_STRINGA_decimali_significativi
                ' with 3 decimals.
                If x < (MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0) Then
                    x = MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(x, 3, ".")
                Else
                    ' The upper bound is 60000. An in-range value leaves the text untouched, so
                    ' the string saved next is exactly what the user typed, not x.
                    If x > 60000 Then
                        x = 60000
                        LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(x, 3, ".")
                    End If
                End If

                Dim k = LogAlternativeTime.Text
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "AlternativeTime", k, False, False)

                ' k is reused for each checkbox, stored as "1" or "0". The condition, before and
                ' after boxes are saved as raw text without any parsing.
                If AMC.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLogging_Enable", k, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLogging_Condition", ConditionTextBox.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLogging_sBefore", TBefore.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLogging_sAfter", TAfter.Text, False, False)

                If forEverFlag.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLogging_forEver", k, False, False)

                ' Trigger mode log Alternative Interval

                If AlternativeIntervalEnable.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                ' The alternative-interval trigger has its own enable flag and condition. Its
                ' after value comes from the numeric TAfterAlternativeInterval.Value, trimmed,
                ' rather than from free text.
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeAlternativeInterval_Enable", k, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeAlternativeInterval_Condition", ConditionTextBoxAlternativeInterval.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "triggerModeLoggingAlternativeInterval_sAfter", TAfterAlternativeInterval.Value.ToString.Trim, False, False)

            ' Fixed-area mode writes the same trigger and alternative-time keys with the same
            ' clamping as the general branch, but under BackGroundLog and without a marker colour.
            ' The two branches stay aligned only if they are edited together.
            Case LogModeEnum.FIXEDAREA
                AppContext.AppContext.MainForm.SBL_LogFixedAreaAutoIco.Visible = True
                Logdir = "BackGroundLog"

                Dim y As Double

                If LogAlternativeTime.Text <> "" Then
                    y = Val(LogAlternativeTime.Text)
                Else
                    y = 0
                End If

                ' This uses the same bounds as the general branch: at least UpdateIntervalMs /
                ' 1000 and at most 60000, with the text box rewritten only when a bound applies.
                If y < (MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0) Then
                    y = MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(y, 3, ".")
                Else
                    If y > 60000 Then
                        y = 60000
                        LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(y, 3, ".")
                    End If
                End If

                Dim k = LogAlternativeTime.Text
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "AlternativeTime", k, False, False)

                If AMC.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLogging_Enable", k, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLogging_Condition", ConditionTextBox.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLogging_sBefore", TBefore.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLogging_sAfter", TAfter.Text, False, False)

                If forEverFlag.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLogging_forEver", k, False, False)

                ' Trigger mode log Alternative Interval

                If AlternativeIntervalEnable.Checked = True Then
                    k = "1"
                Else
                    k = "0"
                End If

                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeAlternativeInterval_Enable", k, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeAlternativeInterval_Condition", ConditionTextBoxAlternativeInterval.Text, False, False)
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "BackGroundLog", "triggerModeLoggingAlternativeInterval_sAfter", TAfterAlternativeInterval.Value.ToString.Trim, False, False)

            ' Manual mode saves no trigger keys here; its trigger fields are reset in code further
            ' down rather than read from the form.
            Case LogModeEnum.MANUAL
                Logdir = "ManualLog"


        End Select

        ' From here on every key goes to the section in Logdir, so directory, timing, file-format
        ' and naming options are stored separately for each mode.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "Directory", _logDirectory, False, False)

        Dim x1 As Double

        ' This is the same parse as for the alternative time. The Try only sends an exception to
        ' SuperDebugPrint and falls back to 0, which the clamp then lifts to the minimum.
        If LogTime.Text <> "" Then
            Try
                x1 = Val(LogTime.Text)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                x1 = 0
            End Try

        Else
            x1 = 0
        End If

        ' LogTime has the same range as the alternative time. For example, 70000 becomes 60000 and
        ' the box shows the clamped value before it is saved under Time.
        If x1 < (MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0) Then
            x1 = MainWindow.MainWindowModule.UpdateIntervalMs / 1000.0
            LogTime.Text = NUM_to_STRINGA_decimali_significativi(x1, 3, ".")
        Else
            If x1 > 60000 Then
                x1 = 60000
                LogTime.Text = NUM_to_STRINGA_decimali_significativi(x1, 3, ".")
            End If
        End If


        Dim s = LogTime.Text
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "Time", s, False, False)

        Dim x2 As Double

        If AutoSaveInterval.Text <> "" Then
            Try
                x2 = Val(AutoSaveInterval.Text)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                x2 = 0
            End Try
        Else
            x2 = 0
        End If

        ' AutoSaveInterval is clamped to 0..3600 and rewritten with zero decimals only when out of
        ' range: 5000 becomes 3600 and -1 becomes 0, while an in-range 12.5 is saved as typed.
        If x2 < 0 Then
            x2 = 0
            AutoSaveInterval.Text = NUM_to_STRINGA_decimali_significativi(x2, 0, ".")
        Else
            If x2 > 3600 Then
                x2 = 3600
                AutoSaveInterval.Text = NUM_to_STRINGA_decimali_significativi(x2, 0, ".")
            End If
        End If

        s = AutoSaveInterval.Text
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "AutoSaveInterval", s, False, False)

        ' Saved under PlaySoundAfterAutoSaving as "1" when the box is checked and "0" otherwise.
        If PlaySound.Checked = False Then
            s = "0"
        Else
            s = "1"
        End If

        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "PlaySoundAfterAutoSaving", s, False, False)

        ' x2 is reused for the stop-and-restart interval, parsed the same way and clamped to
        ' 0..2592000 before the text is saved.
        If StopAndRestartInterval.Text <> "" Then
            Try
                x2 = Val(StopAndRestartInterval.Text)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                x2 = 0
            End Try
        Else
            x2 = 0
        End If

        If x2 < 0 Then
            x2 = 0
            StopAndRestartInterval.Text = NUM_to_STRINGA_decimali_significativi(x2, 0, ".")
        Else
            If x2 > 2592000 Then
                x2 = 2592000
                StopAndRestartInterval.Text = NUM_to_STRINGA_decimali_significativi(x2, 0, ".")
            End If
        End If

        s = StopAndRestartInterval.Text
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "StopAndRestartInterval", s, False, False)

        ' TimeFormat is "0" when Topt_0 is checked and "1" for any other choice, so only two
        ' values can be recorded.
        If Topt_0.Checked = True Then
            s = "0"
        Else
            s = "1"
        End If

        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "TimeFormat", s, False, False)

        If AddDeviceNameAsPrexif.Checked = True Then
            s = "1"
        Else
            s = "0"
        End If

        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "DeviceNameAsPrefixToChannelName", s, False, False)



        ' ChannelName is inverted relative to its checkbox: "0" when
        ' channelname_customtitle_option is checked and "1" otherwise.
        If channelname_customtitle_option.Checked = True Then
            s = "0"
        Else
            s = "1"
        End If

        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "ChannelName", s, False, False)

        If idcaninfile.Checked = True Then
            s = "1"
        Else
            s = "0"
        End If
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "IDCanInFile", s, False, False)

        ' The replacement text is stored as typed with no validation, and the same text goes into
        ' the log parameters below.
        Dim semicolonReplacement As String
        semicolonReplacement = puntoevirgola.Text
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "semi-colon_replacement", semicolonReplacement, False, False)


        ' Define File Type
        If EBL.Checked = True Then
            ' EBL, ETL and MDF are independent flags, each saved as "1" or "0", so any combination
            ' can be stored, including none.
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "EBL", "1", False, False)
        Else
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "EBL", "0", False, False)
        End If

        If ETL.Checked = True Then
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "ETL", "1", False, False)
        Else
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "ETL", "0", False, False)
        End If

        If MDF.Checked = True Then
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "MDF", "1", False, False)
        Else
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "MDF", "0", False, False)
        End If

        ' Before saving, the custom extension is filtered through MASCHERA_INPUT_STRINGA_CUSTOM
        ' against ASCII letters, digits, space, '-' and '_'. The parameters built below take
        ' MDFCustomExtension.Text directly.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, Logdir, "MDF_Extension", MASCHERA_INPUT_STRINGA_CUSTOM(MDFCustomExtension.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", ""), False, False)

        ' End define file type

        Select Case _currentLog.MYLOGMODE
            ' Only the current mode's LastTriggerOn is cleared and its LogActive flag set; the
            ' flags of the other modes are left as they were.
            Case LogModeEnum.GENERAL
                LogService.GeneralLastTriggerOn = False
                LogService.GeneralLogActive = True
            Case LogModeEnum.FIXEDAREA
                LogService.FixedAreaLastTriggerOn = False
                LogService.FixedAreaLogActive = True
            Case LogModeEnum.MANUAL
                LogService.ManualLastTriggerOn = False
                LogService.ManualLogActive = True
                ' The main form's manual record button follows LogService.ShowManualRecordButton
                ' for visibility and is always enabled here.
                AppContext.AppContext.MainForm.SBL_LogManRec.Visible = LogService.ShowManualRecordButton
                AppContext.AppContext.MainForm.SBL_LogManRec.Enabled = True
                ' Manual logging gets a zero before/after window and no forever flag. Its trigger
                ' formula is set from an empty string, with the grid visibility and
                ' AlterDeviceMode, and then enabled.
                _currentLog.triggerModeLogging_sBefore = 0.0#
                _currentLog.triggerModeLogging_sAfter = 0.0#
                _currentLog.triggerModeLogging_forEver = False
                _currentLog.triggerModeLogging.SetFormula(Me, MelriZaCommonModule.IsGridVisible, "", True, AppContext.AppContext.AlterDeviceMode)
                _currentLog.triggerModeLogging.Enabled = True
        End Select

        ' This is a snapshot of the control values for the log engine. LogTime,
        ' LogAlternativeTime, AutoSaveInterval and StopAndRestartInterval already hold their
        ' clamped text, because the checks above rewrote out-of-range entries.
        Dim fsl As LogClass.LogParameters
        fsl.formaSetupLog_puntoevirgola_Text = puntoevirgola.Text
        fsl.formaSetupLog_LogDesc_Text = LogDesc.Text
        fsl.formaSetupLog_Topt_0_Checked = Topt_0.Checked
        fsl.formaSetupLog_channelname_customtitle_option_Checked = channelname_customtitle_option.Checked
        fsl.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked = AddDeviceNameAsPrexif.Checked
        fsl.formaSetupLog_AutoSaveIntervalValue_text = AutoSaveInterval.Text
        fsl.formaSetupLog_StopAndRestartIntervalValue_text = StopAndRestartInterval.Text
        fsl.formaSetupLog_PlaySound = PlaySound.Checked
        fsl.formaSetupLog_idcaninfile_Checked = idcaninfile.Checked
        fsl.formaSetupLog_LogTime_Text = LogTime.Text
        fsl.formaSetupLog_LogAlternativeTime_Text = LogAlternativeTime.Text
        fsl.formaSetupLog_EBL_Checked = EBL.Checked
        fsl.formaSetupLog_ETL_Checked = ETL.Checked
        fsl.formaSetupLog_MDF_Checked = MDF.Checked
        fsl.formaSetupLog_MDF_Extension = MDFCustomExtension.Text
        fsl.formaSetupLog_CustomLogFileName = ApplicationRuntime.PollingModule.IsLoggingEnabled

        ' Starts the log for every mode, including manual, passing the snapshot with 0 and the
        ' upper bound of MelriZaCommonModule.FormStates.
        _currentLog.Gestione_Log_Start(fsl, 0, UBound(MelriZaCommonModule.FormStates))

        Select Case _currentLog.MYLOGMODE
            Case LogModeEnum.GENERAL
                ' The general log's snapshot goes into MemIOArr slot 0 and that slot of MODioArr
                ' is zeroed; fixed-area uses slot 1, and manual stores nothing in either array.
                LogService.MemIOArr(0) = fsl
                LogService.MODioArr(0) = 0

                ' Inizializza la coda di inseguimento
                LogService.KD1(0) = New List(Of String)
                ' KD1 and KD for this slot receive new empty lists, so nothing queued by a
                ' previous run carries over.
                LogService.KD1(0).Clear()
                LogService.KD(0) = New List(Of String)
                LogService.KD(0).Clear()
                ' The start sound plays in the background only when GetFreezeRayStatus returns
                ' True. A playback exception is printed through SuperDebugPrint and does not stop
                ' the save.
                If GetFreezeRayStatus() = True Then
                    Try
                        My.Computer.Audio.Play(My.Resources.LoggerStart, AudioPlayMode.Background)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If

            Case LogModeEnum.FIXEDAREA
                ' The fixed-area branch mirrors the general one on slot 1 but plays no start
                ' sound.
                LogService.MemIOArr(1) = fsl
                LogService.MODioArr(1) = 0

                ' Inizializza la coda di inseguimento
                LogService.KD1(1) = New List(Of String)
                LogService.KD1(1).Clear()
                LogService.KD(1) = New List(Of String)
                LogService.KD(1).Clear()

        End Select

        ' Reached only after the permission check passed, every setting was written and the log
        ' was started.
        Me.Close()

    End Sub
#End Region
End Class
End Namespace
