Imports CalneZa.RegistryUtilityModule

''' <summary>
''' Shown at the start until it is accepted for the installed version: agreeing stores
''' "Disclaimer" = 1 and the version, so the start skips it until the version changes. Leaving
''' ends the program.
''' </summary>
Public Class Disclaimer

    Private Sub Accept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Accept.Click
        SetJalriRiaSettingRegistryValue("Disclaimer", 1)
        SetJalriRiaSettingRegistryValue("Version", My.Application.Info.Version.ToString)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Disclaimer_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult <> DialogResult.OK AndAlso CStr(GetJalriRiaSettingRegistryValue(False, "Disclaimer", 0)) <> "1" Then End
    End Sub

End Class
