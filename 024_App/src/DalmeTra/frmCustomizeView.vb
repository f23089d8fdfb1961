' Shows each entry of ApplicationModule.FieldLabels as a checkbox and converts between the checks
' and the column mask. OnLoad reads bit i of CalibrationGridHelper.ColumnsVisibility for label i.
' OnFormClosed rebuilds the mask only after OK and stores it in the helper and in the profile.
Namespace DalmeTra
''' <summary>
''' Which name columns the tree of the calibration windows shows (ApplicationModule.FieldLabels):
''' kept as the bits of the profile's Editor/ColumnsVisibility.
''' </summary>
Public Class frmCustomizeView
    Inherits Form

    Private ReadOnly columns As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}

    Public Sub New()
        Name = "frmCustomizeView"
        Text = Localization.LanguageStrings.TextOrDefault("frmCustomizeView", "TITLE", "View")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(300, 220)
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(columns)
        Controls.Add(okButton)
        AcceptButton = okButton
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        columns.Items.Clear()
        ' Label i maps to bit i, so a ColumnsVisibility of 5 (binary 101) checks the first and
        ' third labels and leaves the second clear.
        For i As Integer = 0 To CalibrationEditor.ApplicationModule.FieldLabels.Count - 1
            columns.Items.Add(CalibrationEditor.ApplicationModule.FieldLabels(i), (App.Calibration.CalibrationGridHelper.ColumnsVisibility And (1 << i)) <> 0)
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Cancel, or closing from the title bar, leaves both the helper and the profile as they
        ' were.
        If DialogResult <> DialogResult.OK Then Exit Sub
        Dim visibility As Integer = 0
        For i As Integer = 0 To columns.Items.Count - 1
            If columns.GetItemChecked(i) Then visibility = visibility Or (1 << i)
        Next
        ' The helper gets the new mask first, and then the same value is saved as text to the
        ' current user's profile.
        App.Calibration.CalibrationGridHelper.ColumnsVisibility = visibility
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor", "ColumnsVisibility", CStr(visibility), False, True)
    End Sub
End Class
End Namespace
