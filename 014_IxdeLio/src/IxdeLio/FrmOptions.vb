' Lets the user edit three application flags (compatibility mode, the XML beauty mirror and the
' ELF date check) on private copies, which are committed to SharedVars and persisted only when OK
' is pressed. Load seeds the copies and checkboxes from SharedVars, each CheckedChanged handler
' refreshes its copy, and Cancel closes without writing anything. A 500 ms timer polls the global
' close request so the dialog also closes when the application is shutting down. The timer and a
' power-resume handler are created on Load and torn down in FormClosing.
Imports CalneZa.FormAndControlModule
Imports CalneZa.RegistryUtilityModule
Namespace IxdeLio
Public Class FrmOptions
    Private WithEvents MainTimerAsTimersTimer As Timers.Timer
    Private bINCACompatibility As Boolean
    Private bUseXMLMirrorBeauty As Boolean
    Private CheckELFDateEnable As Boolean
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click

        ' Commit the edited copy first, then persist it, so the rest of the application sees the
        ' new value even if saving fails.
        SharedVars.extern_INCACompatibilityFlag = bINCACompatibility

        If SharedVars.extern_INCACompatibilityFlag = True Then
            ' Flags go to the settings object as the strings "True" or "False", wrapped in the
            ' library's value type.
            ApplicationLevelSettingsObj.SetGeneralSetting("INCACompatibility", New CalneZa.JalroTec(Boolean.TrueString))
        Else
            ApplicationLevelSettingsObj.SetGeneralSetting("INCACompatibility", New CalneZa.JalroTec(Boolean.FalseString))
        End If

        SharedVars.extern_XMLBeautyMirrorEnable = bUseXMLMirrorBeauty

        Try
            ' This flag is stored in the registry as 1 or 0 instead; a failed registry write is
            ' ignored, so the in-memory value still applies for this session.
            SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", CInt(IIf(bUseXMLMirrorBeauty = True, 1, 0)))

        Catch ex As Exception

        End Try
        SharedVars.extern_CheckELFDateEnable = CheckELFDateEnable
        If SharedVars.extern_CheckELFDateEnable = True Then
            ApplicationLevelSettingsObj.SetGeneralSetting("CheckELFDate", New CalneZa.JalroTec(Boolean.TrueString))
        Else
            ApplicationLevelSettingsObj.SetGeneralSetting("CheckELFDate", New CalneZa.JalroTec(Boolean.FalseString))
        End If

        ' Setting DialogResult lets a ShowDialog caller tell a committed edit from a cancelled
        ' one.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FrmOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(Me, Me.Name)

        ' Copies are filled before the checkboxes are set, so the CheckedChanged handlers fired by
        ' the next three lines only write back the same values.
        bINCACompatibility = SharedVars.extern_INCACompatibilityFlag
        bUseXMLMirrorBeauty = SharedVars.extern_XMLBeautyMirrorEnable
        CheckELFDateEnable = SharedVars.extern_CheckELFDateEnable
        INCACompatibility.Checked = bINCACompatibility
        XMlBeautyMirrorEnable.Checked = bUseXMLMirrorBeauty
        CheckELFDate.Checked = CheckELFDateEnable

        ' Elapsed fires on a thread-pool thread, not the UI thread, which is why MainTimer
        ' marshals the close through BeginInvoke.
        MainTimerAsTimersTimer = New Timers.Timer(500) With {.AutoReset = True, .Enabled = True}
        ' SystemEvents is static and keeps a reference to this form until FormClosing removes the
        ' handler.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange

    End Sub
    Private Sub OnPowerChange(s As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)

        Select Case e.Mode
            Case Microsoft.Win32.PowerModes.Resume
                ' Stopping and restarting after a resume restarts the 500 ms interval.
                MainTimerAsTimersTimer.Stop()
                MainTimerAsTimersTimer.Start()
        End Select

    End Sub

    Private Sub frmOptions_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ShowOnlyMyLanguage.CheckedChanged
    End Sub

    Private Sub INCACompatibility_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles INCACompatibility.CheckedChanged
        bINCACompatibility = INCACompatibility.Checked
    End Sub

    Private Sub XMlBeautyMirrorEnable_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles XMlBeautyMirrorEnable.CheckedChanged
        bUseXMLMirrorBeauty = XMlBeautyMirrorEnable.Checked

    End Sub

    Private Sub CheckELFDate_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckELFDate.CheckedChanged
        CheckELFDateEnable = CheckELFDate.Checked

    End Sub

    Private Sub MainTimer(ByVal eventSender As Object, ByVal eventArgs As System.Timers.ElapsedEventArgs) Handles MainTimerAsTimersTimer.Elapsed
        If ApplicationState.GlobalState.CloseRequested = True Then
            Try
                ' BeginInvoke can throw if the form's handle is already gone; that case is
                ' swallowed because the form is closing anyway.
                BeginInvoke(New Action(AddressOf Me.Close))
            Catch
            End Try
        End If

    End Sub
    Private Sub FrmOptions_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stopping the timer keeps Elapsed from queuing further Close calls on a closing form.
        MainTimerAsTimersTimer.Stop()
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange
    End Sub

End Class
End Namespace
