' Event handlers for the log settings dialog. The cancel path ends the running log for the current
' mode and releases that mode's log object. The other handlers keep two trigger conditions, the
' main logging trigger and the alternative interval, in step with their text boxes and checkboxes.
' Double-clicking a {device,field} token opens the device channel dialog through shared
' MelriZaCommonModule state and writes the chosen channel back into the box, which raises that
' box's text-changed handler. Except RefreshConditionResults, the methods that use _currentLog do
' not check it for Nothing, so it must be assigned before the controls raise events.
Imports CalneZa

Namespace MelriZa
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ' Cancel: ends the log of this mode and closes without saving its settings (OK saves them).
    Private Sub ApplyAndClose(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        ' Logging is ended first, over indexes 0 through the last FormStates entry, while the
        ' mode's log objects still exist.
        _currentLog.Gestione_Log_End(0, UBound(MelriZaCommonModule.FormStates), False, "", "")

        ' Only the object, existence flag and status-bar icon of the current mode are cleared; if
        ' MYLOGMODE matches no case, only the end call and status update run.
        Select Case _currentLog.MYLOGMODE

            Case LogModeEnum.GENERAL
                'GENERALMODE

                LogService.LogFormEnabled.Dispose()
                ' The reference and the Exist flag are cleared together so code testing either one
                ' sees the same state.
                LogService.LogFormEnabled = Nothing
                LogService.LogFormEnabledExist = False

                AppContext.AppContext.MainForm.SBL_LogAutoIco.Visible = False

            Case LogModeEnum.FIXEDAREA 'LOG_FIXEDAREAMODE

                LogService.BackGroundLogEnabled.Dispose()
                LogService.BackGroundLogEnabled = Nothing
                LogService.BackGroundLogEnabledExist = False

                AppContext.AppContext.MainForm.SBL_LogFixedAreaAutoIco.Visible = False

            Case LogModeEnum.MANUAL 'LOG_MANUALMODE
                LogService.FormGestioneLogFileManualeRec.Dispose()
                LogService.FormGestioneLogFileManualeRec = Nothing
                LogService.FormGestioneLogFileManualeRecExist = False

                AppContext.AppContext.MainForm.SBL_LogManRec.Visible = False
                ' For the manual mode the label is also disabled, not only hidden.
                AppContext.AppContext.MainForm.SBL_LogManRec.Enabled = False

        End Select

        ' Runs after the mode's flags are cleared, so it sees this log as closed.
        LogService.UpdateLogStatus()

        Me.Close()
    End Sub

    'Pressione tasto invio permette la conferma della gui
    Private Sub LogTimeKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles LogTime.KeyDown
        ' Enter and losing focus both go through ControlloIntervallo, so the interval is checked
        ' however the user finishes editing.
        If e.KeyCode = Keys.Enter Then ControlloIntervallo(Me.LogTime)
    End Sub

    'Gestione del campo inserimento dell'intervallo di attivazione del log
    Private Sub LogTimeChanged(sender As Object, e As System.EventArgs) Handles LogTime.LostFocus
        ControlloIntervallo(Me.LogTime)
    End Sub

    'Gestione del calcolo della formula condizionale di attivazione del log
    Private Sub RefreshConditionResults(sender As System.Object, e As System.EventArgs)
        ' When a log is set, both trigger conditions are evaluated, each given the current text of
        ' its own result box.
        If Not Me._currentLog Is Nothing Then

            Me._currentLog.triggerModeLogging.VerificaCondizione(Me.ConditionResultTextBox.Text)
            Me._currentLog.triggerModeAlternativeInterval.VerificaCondizione(Me.ConditionResultTextBoxAlternativeInterval.Text)

        End If
    End Sub

    Private Sub TriggerModeCheckedChanged(sender As System.Object, e As System.EventArgs) Handles AMC.CheckedChanged
        'Chiamata alla routine di gestione del tasto
        AbilitaDisabilitaTriggermode()
    End Sub

    Public Sub AbilitaDisabilitaTriggermode()

        ' The checkbox state goes to the trigger's Enabled flag and to every control tied to it;
        ' the result box is cleared in both branches so no stale evaluation stays visible.
        If AMC.Checked = True Then
            Me._currentLog.triggerModeLogging.Enabled = True
            'Svuotamento risultato e area testo e...

            Me.ConditionResultTextBox.Text = ""
            'abilitazione formula
            Me.ConditionTextBox.Enabled = True
            Me.TBefore.Enabled = True
            Me.TAfter.Enabled = True
            Me.TimeAfterEnabled.Enabled = True
            Me.forEverFlag.Enabled = True

        Else

            Me._currentLog.triggerModeLogging.Enabled = False
            'Svuotamento risultato e area testo e...

            Me.ConditionResultTextBox.Text = ""
            'disabilitazione formula
            Me.ConditionTextBox.Enabled = False
            Me.TBefore.Enabled = False
            Me.TAfter.Enabled = False
            Me.TimeAfterEnabled.Enabled = False
            Me.forEverFlag.Enabled = False
        End If


    End Sub
    Public Sub AbilitaDisabilitaAlternateInteval()
        ' Same pattern as AbilitaDisabilitaTriggermode, applied to triggerModeAlternativeInterval,
        ' its condition box and LogAlternativeTime.
        If AlternativeIntervalEnable.Checked = True Then
            Me._currentLog.triggerModeAlternativeInterval.Enabled = True
            Me.ConditionResultTextBoxAlternativeInterval.Text = ""
            Me.ConditionTextBoxAlternativeInterval.Enabled = True
            Me.LogAlternativeTime.Enabled = True
        Else

            Me._currentLog.triggerModeAlternativeInterval.Enabled = False
            Me.ConditionResultTextBoxAlternativeInterval.Text = ""
            'disabilitazione formula
            Me.ConditionTextBoxAlternativeInterval.Enabled = False
            Me.LogAlternativeTime.Enabled = False
        End If
    End Sub


    Private Sub ConditionTextBoxMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ConditionTextBox.MouseDoubleClick
        ' Both condition boxes share CambiaCanale, each passing itself as the box to edit.
        CambiaCanale(Me.ConditionTextBox, e)
    End Sub

    ''' <summary>
    ''' Nothing changes unless the clicked position lies inside braces holding exactly two
    ''' comma-separated fields.
    ''' </summary>
    Public Sub CambiaCanale(ByVal ConditionTextBox As TextBox, e As System.Windows.Forms.MouseEventArgs)

        ' GetCharIndexFromPosition is 0-based and InStr/InStrRev are 1-based, so the +1 starts
        ' both searches at the clicked character. Example: in "x{D1,N}" a click on N gives 5;
        ' searching from 6 finds "}" at 7 and "{" at 2.
        Dim indexFine As Integer = InStr(ConditionTextBox.GetCharIndexFromPosition(e.Location) + 1, ConditionTextBox.Text, "}")

        Dim IndexInizio As Integer = InStrRev(ConditionTextBox.Text, "{", ConditionTextBox.GetCharIndexFromPosition(e.Location) + 1)

        If IndexInizio > 0 And indexFine > IndexInizio Then
            Dim tmpStr As String
            ' Text strictly between the braces; in the example Mid(text, 3, 4) gives "D1,N".
            tmpStr = Mid(ConditionTextBox.Text, IndexInizio + 1, indexFine - IndexInizio - 1)

            'se contiene la virgola
            If tmpStr.Contains(",") = True Then

                'split
                Dim FieldArray() As String
                FieldArray = Split(tmpStr, ",")


                'se ha trovato il separatore e due campi
                If FieldArray.Length = 2 Then
                    FieldArray(0) = FieldArray(0).Trim
                    FieldArray(1) = FieldArray(1).Trim

                    SuperDebugPrint(FieldArray(0) & "   " & FieldArray(1))

                    'seleziona il testo dall'indice{
                    ConditionTextBox.SelectionStart = IndexInizio
                    ' A 1-based "{" position equals the 0-based index of the next character, so
                    ' only the token's inside is selected: start 2, length 4 in the example.
                    ConditionTextBox.SelectionLength = indexFine - IndexInizio - 1

                    ' The channel-selection fields of the shared configuration are reset before
                    ' the dialog is shown, and the first field is passed to RememberDevice in
                    ' upper case.
                    MelriZaCommonModule.CurrentConfig.forzaCanaleControlloCheck = Calibration.CalibrationLoader.StoredText
                    MelriZaCommonModule.CurrentConfig.forzaTipoControlloCheck = Calibration.CalibrationLoader.StoredCount
                    MelriZaCommonModule.CurrentConfig.forzaCanaleNomeControllo = ""
                    MelriZaCommonModule.CurrentConfig.forzaCanaleDatiIncolonnatiAlias = 0

                    ClientHelpers.ClientUtilityModule.RememberDevice(FieldArray(0).ToUpper)

                    'Scegli Il canale a partire dal testo selezionato
                    MelriZaCommonModule.CurrentConfig.cTipoControlloDAlias = True
                    MelriZaCommonModule.CurrentConfig.TipoControlloDatiIncolonnati2_Checked = False
                    MelriZaCommonModule.CurrentConfig.ControlloTipoPAeD = "Channels"
                    MelriZaCommonModule.CurrentConfig.controllaSoloCanaliImportazione = False
                    MelriZaCommonModule.CurrentConfig.ControlloAliasG = True


                    ' A single reset entry holds the token's second field before the dialog and is
                    ' read again after it.
                    ReDim MelriZaCommonModule.ColumnDefinitions(0)
                    MelriZaCommonModule.ColumnDefinitions(0).Reset()


                    ' "*12" stores 12 in Alignment (all "*" removed, skipped if not numeric); any
                    ' other value such as "Temp" is stored as Name.
                    If FieldArray(1).Trim.StartsWith("*") Then
                        Dim CommentoID As String

                        CommentoID = FieldArray(1).Replace("*", "")

                        If IsNumeric(CommentoID) Then
                            MelriZaCommonModule.ColumnDefinitions(0).Alignment = CInt(CommentoID)
                        End If


                    Else

                        MelriZaCommonModule.ColumnDefinitions(0).Name = FieldArray(1).Trim
                    End If


                    MelriZaCommonModule.CurrentConfig.cTipoControlloDAlias = True
                    MelriZaCommonModule.CurrentConfig.TipoControlloDatiIncolonnati2_Checked = False
                    MelriZaCommonModule.CurrentConfig.ControlloTipoPAeD = "Channels"

                    Dim bStampaVecchioStato As Boolean

                    ' PrintState is True only while the modal dialog is open, then restored to its
                    ' earlier value.
                    bStampaVecchioStato = AppContext.AppContext.PrintState
                    AppContext.AppContext.PrintState = True

                    MelriZaCommonModule.DeviceChannelWindowIndex = -1
                    ' ShowDialog blocks until the dialog closes, so the lines below read what it
                    ' left in CurrentConfig and ColumnDefinitions.
                    My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)

                    AppContext.AppContext.PrintState = bStampaVecchioStato

                    ' An empty IOname leaves the text unchanged; otherwise an analog channel
                    ' writes its Name and any other writes "*" plus Alignment, when Name is
                    ' non-empty or Alignment is above -1.
                    If MelriZaCommonModule.CurrentConfig.IOname <> "" Then
                        If MelriZaCommonModule.CurrentConfig.IsAnalogic Then
                            If MelriZaCommonModule.ColumnDefinitions(0).Name <> "" Then
                                Dim commentoID As String = MelriZaCommonModule.ColumnDefinitions(0).Name
                                ' Substring(0, IndexInizio) keeps the text up to and including
                                ' "{", and Substring(indexFine - 1) starts at "}", so "x{D1,N}"
                                ' becomes "x{" & IOname & "," & Name & "}". Setting Text raises
                                ' TextChanged, which re-sets this box's formula.
                                ConditionTextBox.Text = ConditionTextBox.Text.Substring(0, IndexInizio) & MelriZaCommonModule.CurrentConfig.IOname & "," & commentoID & ConditionTextBox.Text.Substring(indexFine - 1, ConditionTextBox.Text.Length - indexFine + 1)
                            End If

                        Else
                            If Val(MelriZaCommonModule.ColumnDefinitions(0).Alignment) > -1 Then
                                Dim commentoID As String = "*" & CStr(MelriZaCommonModule.ColumnDefinitions(0).Alignment).Trim
                                ConditionTextBox.Text = ConditionTextBox.Text.Substring(0, IndexInizio) & MelriZaCommonModule.CurrentConfig.IOname & "," & commentoID & ConditionTextBox.Text.Substring(indexFine - 1, ConditionTextBox.Text.Length - indexFine + 1)
                            End If

                        End If

                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on every keystroke and on the rewrite done by CambiaCanale; the old result is cleared
    ''' because it belongs to the previous formula.
    ''' </summary>
    Private Sub ApplyLoggingCondition(sender As Object, e As System.EventArgs) Handles ConditionTextBox.TextChanged
        'Svuotamento risultato
        Me.ConditionResultTextBox.Text = ""

        'Calcolo formula
        Me._currentLog.triggerModeLogging.SetFormula(AppContext.AppContext.MainForm, MelriZaCommonModule.IsGridVisible, ConditionTextBox.Text, True, AppContext.AppContext.AlterDeviceMode)


    End Sub

    Private Sub ForeverFlagChanged(sender As System.Object, e As System.EventArgs) Handles forEverFlag.CheckedChanged
        ' Stored on each change, even though the checkbox is enabled only while AMC is checked.
        Me._currentLog.triggerModeLogging_forEver = forEverFlag.Checked

    End Sub

    Private Sub EmptyLogHandler(sender As System.Object, e As System.EventArgs) Handles ActivationGroup.Enter

    End Sub

    Private Sub AlternateIntervalCheckedChanged(sender As Object, e As System.EventArgs) Handles AlternativeIntervalEnable.CheckedChanged
        'Chiamata alla routine di gestione del tasto
        AbilitaDisabilitaAlternateInteval()
    End Sub

    Private Sub AlternativeConditionMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ConditionTextBoxAlternativeInterval.MouseDoubleClick
        CambiaCanale(Me.ConditionTextBoxAlternativeInterval, e)

    End Sub

    ''' <summary>
    ''' Mirrors ApplyLoggingCondition for the alternative interval condition and its result box.
    ''' </summary>
    Private Sub ApplyAlternativeCondition(sender As Object, e As System.EventArgs) Handles ConditionTextBoxAlternativeInterval.TextChanged
        'Svuotamento risultato
        Me.ConditionResultTextBoxAlternativeInterval.Text = ""

        'Calcolo formula
        Me._currentLog.triggerModeAlternativeInterval.SetFormula(AppContext.AppContext.MainForm, MelriZaCommonModule.IsGridVisible, Me.ConditionTextBoxAlternativeInterval.Text, True, AppContext.AppContext.AlterDeviceMode)

    End Sub

    Private Sub LogAlternativeTimeKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles LogAlternativeTime.KeyDown
        ' Same Enter and focus-loss validation as LogTime, for the alternative interval field.
        If e.KeyCode = Keys.Enter Then ControlloIntervallo(Me.LogAlternativeTime)

    End Sub

    Private Sub LogAlternativeTimeChanged(sender As Object, e As System.EventArgs) Handles LogAlternativeTime.LostFocus
        ControlloIntervallo(Me.LogAlternativeTime)

    End Sub

    ''' <summary>
    ''' Left empty, so LogTime is validated only on Enter or when it loses focus, not on each
    ''' keystroke.
    ''' </summary>
    Private Sub EmptyAlternativeHandler(sender As System.Object, e As System.EventArgs) Handles LogTime.TextChanged

    End Sub

End Class
End Namespace
