' Lists a fixed set of profile settings in a two-column grid, reading each value once when the
' form is built and keeping it in original. On closing with OK, each row's text is compared as a
' string with the value first read, and only rows that differ are written back, split into section
' and name again. Settings are reloaded once, after all writes.
Namespace DalmeTra
''' <summary>
''' The editor's settings of the user profile (those ApplicationModule.LoadSettings reads), each
''' shown with its value; OK writes the values changed and reads the settings again.
''' </summary>
Public Class Options
    Inherits Form

    ''' <summary>
    ''' Each key is section/name: "CDFX/KeyField" is section "CDFX", name "KeyField", the pair the
    ''' calibration window's SaveKeyField writes; only the first two parts of a split are used.
    ''' </summary>
    Private Shared ReadOnly SettingKeys As String() = {"EditorChildContainer/Type", "CompareAlways/Enabled", "ConfirmCalibrationArrayChange_Offline/Enabled",
        "ConfirmCalibrationArrayChange_Online/Enabled", "EditorAlwaysAlternateTreeArray/Enabled", "EditorShowAllBP/Enabled", "EditorSortEnable/Enabled",
        "Editor_2DChart_Alignment/Vertical", "Editor_3DChart_Alignment/Vertical", "Editor_Collector_Groups/Enabled", "Editor_Dynamic_Edit_Point/Enabled",
        "NameAndDateChange/Enabled", "NameAndDateChangeConfirmationRequest/Enabled", "ShowArrayInfo/Enabled", "ShowInfoArea/Enabled",
        "SwapCurveAxes/Enabled", "SwapMapAxes/Enabled", "CDFX/KeyField", "ECSX/KeyField"}

    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' Keyed by the full key; a row whose text equals its entry here is never written back.
    ''' </summary>
    Private ReadOnly original As New Dictionary(Of String, String)

    Public Sub New()
        Name = "Options"
        Text = Localization.LanguageStrings.TextOrDefault("Options", "TITLE", "Options")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(520, 520)
        grid.Columns.Add("setting", Localization.LanguageStrings.TextOrDefault("Options", "SETTING", "Setting"))
        grid.Columns.Add("value", Localization.LanguageStrings.TextOrDefault("Options", "VALUE", "Value"))
        ' The key column stays read-only because OnFormClosed looks each row's key up in original,
        ' and an edited key would not be found there.
        grid.Columns(0).ReadOnly = True
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(grid)
        Controls.Add(okButton)
        AcceptButton = okButton
            For Each key As String In SettingKeys
                Dim parts() As String = key.Split("/"c)
                Dim value As String = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, parts(0), parts(1), False)
                original(key) = value
                grid.Rows.Add(key, value)
            Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If DialogResult <> DialogResult.OK Then Exit Sub
        ' Commits a cell still being edited, so a value typed but not yet left is compared and
        ' saved too.
        grid.EndEdit()
        Dim changed As Boolean = False
        For Each row As DataGridViewRow In grid.Rows
            Dim key As String = CStr(row.Cells(0).Value)
            ' An emptied cell holds Nothing and is compared as "", so it is written only if the
            ' value first read was not empty.
            Dim value As String = CStr(If(row.Cells(1).Value, ""))
            If value = original(key) Then Continue For
            Dim parts() As String = key.Split("/"c)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, parts(0), parts(1), value, False, True)
            changed = True
        Next
        ' Reloads at most once, and only when at least one setting was written.
        If changed Then CalibrationEditor.ApplicationModule.LoadSettings()
    End Sub
End Class
End Namespace
