' Options dialog for three project flags: on load it copies them from the project context into
' private fields and checkboxes, each checkbox change updates its field, and only OK writes the
' fields back, so Cancel leaves the project context untouched. On OK, the INCA compatibility and
' ELF date flags are also saved as general user settings, while the XML beauty mirror flag goes to
' the registry. A timer closes the dialog once the session starts closing.
Imports CalneZa

Namespace IxdeLio
Public Class frmOptions


    'Preserve intial status
    Private _bkWINCACompliantStatus As Boolean
    Private _bXMLBeautyMirrorEnable As Boolean
    Private _bCheckELFDate As Boolean

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' By now the field holds the checkbox state, because INCACompatibility_CheckedChanged
        ' overwrites it on every toggle.
        AppState.ProjectContext.IsINCACompliant = _bkWINCACompliantStatus
        If AppState.ProjectContext.IsINCACompliant Then
            ' The setting is stored as the text "True" or "False" wrapped in a JalroTec.
            SettingsRoot.AppContext.ECTUserCollection.SetGeneralSetting("INCACompatibility", New JalroTec(Boolean.TrueString))
        Else
            SettingsRoot.AppContext.ECTUserCollection.SetGeneralSetting("INCACompatibility", New JalroTec(Boolean.FalseString))
        End If

        'Save change
        AppState.ProjectContext.MTXMLBeautyMirrorEnable = _bXMLBeautyMirrorEnable

        Try
            ' The registry gets 1 when enabled and 0 otherwise; a failed write is ignored so the
            ' ELF date setting is still saved and the dialog still closes.
            Dim iV As Integer = If(_bXMLBeautyMirrorEnable, 1, 0)
            SetJalriRiaSettingRegistryValue("XMLBeautyMirrorEnable", iV)

        Catch ex As Exception

        End Try

        'Save change
        AppState.ProjectContext.CheckELFDate = _bCheckELFDate
        If AppState.ProjectContext.CheckELFDate Then
            SettingsRoot.AppContext.ECTUserCollection.SetGeneralSetting("CheckELFDate", New JalroTec(Boolean.TrueString))
        Else
            SettingsRoot.AppContext.ECTUserCollection.SetGeneralSetting("CheckELFDate", New JalroTec(Boolean.FalseString))
        End If

        ' Lets the caller of ShowDialog tell a confirmed close from Cancel or the timer.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        FormLocalizer.Utility.SetFormLocation(Me, Me.Name)

        'Preserve intial status (to use with cancel button)
        _bkWINCACompliantStatus = AppState.ProjectContext.IsINCACompliant
        _bXMLBeautyMirrorEnable = AppState.ProjectContext.MTXMLBeautyMirrorEnable
        _bCheckELFDate = AppState.ProjectContext.CheckELFDate

        ' Setting Checked raises the CheckedChanged handlers, which copy the same values back into
        ' the fields, so the fields match the checkboxes.
        INCACompatibility.Checked = _bkWINCACompliantStatus
        XMlBeautyMirrorEnable.Checked = _bXMLBeautyMirrorEnable
        CheckELFDate.Checked = _bCheckELFDate
    End Sub

    Private Sub ShowOnlyMyLanguage_CheckedChanged(sender As Object, e As EventArgs) Handles ShowOnlyMyLanguage.CheckedChanged
    End Sub

    Private Sub INCACompatibility_CheckedChanged(sender As Object, e As EventArgs) Handles INCACompatibility.CheckedChanged
        _bkWINCACompliantStatus = INCACompatibility.Checked
    End Sub

    Private Sub XMlBeautyMirrorEnable_CheckedChanged(sender As Object, e As EventArgs) Handles XMlBeautyMirrorEnable.CheckedChanged
        _bXMLBeautyMirrorEnable = XMlBeautyMirrorEnable.Checked
    End Sub

    Private Sub CheckELFDate_CheckedChanged(sender As Object, e As EventArgs) Handles CheckELFDate.CheckedChanged
        _bCheckELFDate = CheckELFDate.Checked
    End Sub

    Private Sub ClosingTimer_Tick(sender As Object, e As EventArgs) Handles ClosingTimer.Tick
        ' Polled on each tick; any error while closing is ignored so the timer keeps running.
        If AppLifecycle.ClosePolicy.isSessionClosing Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try

        End If
    End Sub
End Class
End Namespace
