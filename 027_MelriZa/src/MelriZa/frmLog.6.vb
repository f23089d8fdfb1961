' Loads the stored log settings for the current device into the controls of the log-configuration
' form. The section it reads from is chosen by _currentLog.MYLOGMODE: "Log" for GENERAL,
' "BackGroundLog" for FIXEDAREA and "ManualLog" for MANUAL. Only GENERAL and FIXEDAREA load the
' trigger and alternative-interval settings. Every mode then loads the timing, auto-save,
' file-format and naming options. Some keys that are missing or empty get a default written back
' through Salva_Settaggi, so just opening the form can change the stored settings. _currentLog
' must be set before the call, because both the section and the MANUAL overrides depend on it.
Imports TalvaLor
Imports DorroLio
Imports ECTSCLibrary
Imports CalneZa

Namespace MelriZa
    Partial Public Class frmLog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Every setting is read with AppContext.DeviceCatalog.Carica_Settaggi for
        ''' ClientUtilityModule.LastDeviceName and the section held in MyPath. Numeric flags go
        ''' through Val and are compared with 0 or 1, so an empty or non-numeric string counts as 0.
        ''' </summary>
        Public Sub ATTIVA_CFG_LOG()
            Dim MyPath As String = ""
            Dim MyPlayType As String
            Dim MyTimeFormat As String
            Dim MyETL As String
            Dim MyEBL As String
            Dim MyMDF As String
            Dim MyMDFExtension As String
            Dim Valore As Double
            Dim VALORELOCALE As Long
            Dim TESTOLOCALE As String = ""
            Dim BoolAppoggio As Boolean
            Dim Trovato As Boolean

            OK_Button.Visible = True
            Cancel_Button.Visible = True
            LogTime.Visible = True
            LogAlternativeTime.Visible = True
            LogDesc.Visible = True
            idcaninfile.Visible = True

            ' These defaults are set before anything is loaded. LogTime, AutoSaveInterval and
            ' StopAndRestartInterval are always overwritten later. LogAlternativeTime is
            ' overwritten only in GENERAL and FIXEDAREA, so in MANUAL it keeps "10".
            LogTime.Text = "10"
            LogAlternativeTime.Text = "10" ' Secondi
            AutoSaveInterval.Text = "0" ' Secondi
            StopAndRestartInterval.Text = "0" ' Secondi

            Select Case _currentLog.MYLOGMODE
                Case LogModeEnum.GENERAL
                    MyPath = "Log"
                    ' This call happens only in the GENERAL branch and comes before any of its
                    ' reads. The FIXEDAREA branch has no matching call.
                    LogService.Carica()
                    ' The stored string is converted with StringModule.ValVirgole, then formatted
                    ' with 3 as the decimals argument before it is shown.
                    Valore = StringModule.ValVirgole(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "AlternativeTime", False))
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    ' The check runs after the text is filled in, so it sees the loaded value and
                    ' not the "10" default.
                    ControlloIntervallo(LogAlternativeTime)

                    ' The raw strings are kept in form fields rather than in locals, so they
                    ' outlive this call. Only their parsed forms reach the controls.
                    _alternativeIntervalEnableValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeAlternativeInterval_Enable")
                    ' Val gives a Double that is stored in a Long. For example, "1" or "1.4"
                    ' become 1 and check the box, while "", "abc" or "2" leave it unchecked.
                    VALORELOCALE = Val(_alternativeIntervalEnableValue)
                    If VALORELOCALE = 1 Then
                        AlternativeIntervalEnable.Checked = True
                    Else
                        AlternativeIntervalEnable.Checked = False
                    End If

                    _alternativeIntervalConditionValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeAlternativeInterval_Condition")
                    TESTOLOCALE = _alternativeIntervalConditionValue
                    ConditionTextBoxAlternativeInterval.Text = TESTOLOCALE

                    _alternativeIntervalAfterValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLoggingAlternativeInterval_sAfter")
                    ' Val's Double result is assigned to a String and then given to the control's
                    ' Value. If the parse throws, the message goes to SuperDebugPrint and "0" is
                    ' used instead. The assignment to Value below is outside the Try.
                    Try
                        TESTOLOCALE = Val(_alternativeIntervalAfterValue)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        TESTOLOCALE = "0"
                    End Try
                    TAfterAlternativeInterval.Value = TESTOLOCALE

                    ' This enable flag drives AMC with the same rule as above: only a value that
                    ' converts to exactly 1 checks it.
                    _loggingEnableValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_Enable")
                    VALORELOCALE = Val(_loggingEnableValue)
                    If VALORELOCALE = 1 Then
                        AMC.Checked = True
                    Else
                        AMC.Checked = False
                    End If

                    _loggingConditionValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_Condition")
                    TESTOLOCALE = _loggingConditionValue
                    ConditionTextBox.Text = TESTOLOCALE

                    _loggingBeforeValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_sBefore")
                    ' Negative pre-trigger seconds are clamped to zero, so "-2.5" is shown as 0.
                    ' Fractional values keep up to the 3 decimals passed to the formatter.
                    Valore = Val(_loggingBeforeValue) ' Secondi
                    If Valore < 0 Then Valore = 0
                    TBefore.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    _loggingAfterValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_sAfter")
                    Valore = Val(_loggingAfterValue) ' Secondi
                    If Valore < 0 Then Valore = 0
                    TAfter.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    ' When the value converts to 1, forEverFlag is checked; otherwise
                    ' TimeAfterEnabled is checked. Only one control is set true here, and neither
                    ' is explicitly set false.
                    _loggingForeverValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_forEver")
                    VALORELOCALE = Val(_loggingForeverValue)
                    If VALORELOCALE = 1 Then
                        forEverFlag.Checked = True
                    Else
                        TimeAfterEnabled.Checked = True
                    End If
                ' This branch repeats the GENERAL reads against the "BackGroundLog" section, key
                ' for key. A change to one branch's keys or clamping has to be matched in the
                ' other.
                Case LogModeEnum.FIXEDAREA
                    MyPath = "BackGroundLog"
                    Valore = StringModule.ValVirgole(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "AlternativeTime", False))
                    LogAlternativeTime.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    ControlloIntervallo(LogAlternativeTime)

                    _alternativeIntervalEnableValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeAlternativeInterval_Enable")
                    VALORELOCALE = Val(_alternativeIntervalEnableValue)
                    If VALORELOCALE = 1 Then
                        AlternativeIntervalEnable.Checked = True
                    Else
                        AlternativeIntervalEnable.Checked = False
                    End If

                    _alternativeIntervalConditionValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeAlternativeInterval_Condition")
                    TESTOLOCALE = _alternativeIntervalConditionValue
                    ConditionTextBoxAlternativeInterval.Text = TESTOLOCALE

                    _alternativeIntervalAfterValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLoggingAlternativeInterval_sAfter")
                    Try
                        TESTOLOCALE = Val(_alternativeIntervalAfterValue)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        TESTOLOCALE = "0"
                    End Try
                    TAfterAlternativeInterval.Value = TESTOLOCALE

                    _loggingEnableValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_Enable")
                    VALORELOCALE = Val(_loggingEnableValue)
                    If VALORELOCALE = 1 Then
                        AMC.Checked = True
                    Else
                        AMC.Checked = False
                    End If

                    _loggingConditionValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_Condition")
                    TESTOLOCALE = _loggingConditionValue
                    ConditionTextBox.Text = TESTOLOCALE

                    _loggingBeforeValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_sBefore")
                    Valore = Val(_loggingBeforeValue) ' Secondi
                    If Valore < 0 Then Valore = 0
                    TBefore.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    _loggingAfterValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_sAfter")
                    Valore = Val(_loggingAfterValue) ' Secondi
                    If Valore < 0 Then Valore = 0
                    TAfter.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

                    _loggingForeverValue = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "triggerModeLogging_forEver")
                    VALORELOCALE = Val(_loggingForeverValue)
                    If VALORELOCALE = 1 Then
                        forEverFlag.Checked = True
                    Else
                        TimeAfterEnabled.Checked = True
                    End If
                ' MANUAL only selects its section. The trigger, condition and alternative-interval
                ' controls keep whatever they already held.
                Case LogModeEnum.MANUAL
                    MyPath = "ManualLog"
            End Select

            ' The main logging time is read in every mode. Any exception while reading or
            ' converting it falls back to 0.
            Try
                Valore = StringModule.ValVirgole(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "Time", False))
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Valore = 0
            End Try
            LogTime.Text = NUM_to_STRINGA_decimali_significativi(Valore, 3)

            ' As with the alternative time, the check runs on the freshly formatted value.
            ControlloIntervallo(LogTime)

            Try
                Valore = StringModule.ValVirgole(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "AutoSaveInterval", False))
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Valore = 0
            End Try
            ' Auto-save seconds are clamped to the range 0 to 3600, so a stored 5000 shows as
            ' 3600. MANUAL then forces 0 whatever is stored, and the value is formatted with no
            ' decimals.
            If Valore < 0 Then Valore = 0
            If Valore > 3600 Then Valore = 3600
            Select Case _currentLog.MYLOGMODE
                Case LogModeEnum.MANUAL
                    Valore = 0
            End Select
            AutoSaveInterval.Text = NUM_to_STRINGA_decimali_significativi(Valore, 0)

            ' Unlike the flags above, which require exactly 1, any nonzero value checks PlaySound.
            ' A stored "2" checks this box but would leave AMC unchecked.
            MyPlayType = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "PlaySoundAfterAutoSaving")
            VALORELOCALE = Val(MyPlayType)
            If VALORELOCALE = 0 Then
                PlaySound.Checked = False
            Else
                PlaySound.Checked = True
            End If

            Try
                Valore = StringModule.ValVirgole(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "StopAndRestartInterval", False))
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Valore = 0
            End Try
            If Valore < 0 Then Valore = 0
            ' The upper bound is 60*60*24*30 = 2,592,000 seconds, which is thirty days. A larger
            ' stored value is cut to that, and MANUAL again forces 0.
            If Valore > 60 * 60 * 24 * 30 Then Valore = 60 * 60 * 24 * 30
            Select Case _currentLog.MYLOGMODE
                Case LogModeEnum.MANUAL
                    Valore = 0
            End Select
            StopAndRestartInterval.Text = NUM_to_STRINGA_decimali_significativi(Valore, 0)

            ' TimeInFile is always checked, whatever is stored.
            TimeInFile.Checked = True
            MyTimeFormat = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "TimeFormat")
            VALORELOCALE = Val(MyTimeFormat)
            ' Both time-format options are hidden. The following line maps every stored value to
            ' 0, so Topt_0 ends up checked no matter what TimeFormat holds.
            Topt_0.Visible = False
            Topt_1.Visible = False
            If VALORELOCALE <> 0 Then VALORELOCALE = 0
            If VALORELOCALE = 0 Then
                Topt_0.Checked = True
            Else
                Topt_1.Checked = True
            End If

            ' The device-name prefix option is checked only when the stored value converts to
            ' exactly 1.
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "DeviceNameAsPrefixToChannelName"))
            If VALORELOCALE = 1 Then
                AddDeviceNameAsPrexif.Checked = True
            Else
                AddDeviceNameAsPrexif.Checked = False
            End If

            ' 0, which includes an empty or non-numeric value, selects the custom-title option.
            ' Any other number selects the factory-name option.
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "ChannelName"))
            If VALORELOCALE = 0 Then
                channelname_customtitle_option.Checked = True
            Else
                channelname_factoryname_option.Checked = True
            End If

            ' Any nonzero value checks idcaninfile.
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "IDCanInFile"))
            If VALORELOCALE = 0 Then
                BoolAppoggio = False
            Else
                BoolAppoggio = True
            End If
            idcaninfile.Checked = BoolAppoggio

            ' MyEBL is reused here as a scratch string for the semicolon replacement. An empty
            ' stored value is replaced by "_" and saved back, so the default is persisted the
            ' first time the form opens.
            MyEBL = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "semi-colon_replacement")
            If MyEBL = "" Then
                MyEBL = "_"
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "semi-colon_replacement", MyEBL)
            End If
            puntoevirgola.Text = MyEBL

            ' An empty EBL is saved as "1" first. The checkbox is then driven by a fresh read from
            ' the catalog rather than by MyEBL, so it reflects what the catalog returns after the
            ' save.
            MyEBL = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "EBL")
            If MyEBL = "" Then
                MyEBL = "1"
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "EBL", MyEBL)
            End If
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "EBL"))
            If VALORELOCALE = 0 Then
                BoolAppoggio = False
            Else
                BoolAppoggio = True
            End If
            EBL.Checked = BoolAppoggio

            ' ETL follows the same default-then-reread pattern as EBL: it is saved as "1" when
            ' empty and then re-read.
            MyETL = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "ETL")
            If MyETL = "" Then
                MyETL = "1"
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "ETL", MyETL)
            End If
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "ETL"))
            If VALORELOCALE = 0 Then
                BoolAppoggio = False
            Else
                BoolAppoggio = True
            End If
            ETL.Checked = BoolAppoggio

            ' MDF uses the same pattern, defaulting to "1" when empty and then re-reading the key.
            MyMDF = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF")
            If MyMDF = "" Then
                MyMDF = "1"
                AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF", MyMDF)
            End If
            VALORELOCALE = Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF"))
            If VALORELOCALE = 0 Then
                BoolAppoggio = False
            Else
                BoolAppoggio = True
            End If
            MDF.Checked = BoolAppoggio

            ' Trovato is tested after this call to tell whether the key was found. When it is
            ' False, the extension falls back to "DAT".
            MyMDFExtension = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF_Extension", Trovato)
            If Not Trovato Then MyMDFExtension = "DAT"
            ' The extension is passed through MASCHERA_INPUT_STRINGA_CUSTOM with an allowed set of
            ' ASCII letters, digits, space, hyphen and underscore, and an empty third argument.
            MyMDFExtension = MASCHERA_INPUT_STRINGA_CUSTOM(MyMDFExtension, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", "")
            ' The extension is saved only when the cleaned or defaulted value differs from what is
            ' stored, which avoids a write on every open.
            If MyMDFExtension <> AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF_Extension", Trovato) Then AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, MyPath, "MDF_Extension", MyMDFExtension)
            MDFCustomExtension.Text = MyMDFExtension

            ' The description box is cleared on every load and is not filled from the stored
            ' settings.
            LogDesc.Text = ""
        End Sub

    End Class 'frmLog()

End Namespace
