' Edits the alarm that the AlarmManager in AppContext checks. The dialog loads the manager's
' condition text and interval, and flags the manager as being configured while it is open. On OK
' it builds a fresh calculated channel from the typed condition. Only when that channel comes out
' Enabled are the trigger, the text and the interval stored together and the dialog closed with
' OK. The configuring flag is cleared however the form closes.
Namespace MelriZa
''' <summary>
''' Sets the alarm: its condition on the ECU's channels and how often it is checked. OK parses the
''' condition (every channel must be found on the devices); a condition that does not parse leaves
''' the dialog open.
''' </summary>
Public Class frmAlarm
    Inherits Form

    Private ReadOnly ConditionTextBox As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly IntervalUpDown As New NumericUpDown With {.Dock = DockStyle.Top, .DecimalPlaces = 1, .Minimum = 0.1D, .Maximum = 3600, .Increment = 0.5D}
    ''' <summary>
    ''' With DialogResult None, OK does not close the form by itself; OK_Button_Click sets
    ''' DialogResult only after the condition parses.
    ''' </summary>
    Private ReadOnly OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.None}
    Private ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = AppContext.AppContext.LoadPhrase("frmAlarm", "WINNAME", Nothing)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 150)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        buttons.Controls.AddRange(New Control() {Cancel_Button, OK_Button})
        ' Top-docked controls stack in reverse of this order, so the condition label and box end
        ' up above the interval label and box, with the button row on the bottom.
        Controls.AddRange(New Control() {buttons, IntervalUpDown, New Label With {.Dock = DockStyle.Top, .Text = AppContext.AppContext.LoadPhrase("frmAlarm", "INTERVAL", Nothing)}, ConditionTextBox, New Label With {.Dock = DockStyle.Top, .Text = AppContext.AppContext.LoadPhrase("frmAlarm", "CONDITION", Nothing)}})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Dim manager As AlarmManager = AppContext.AppContext.AlarmManager
        ' CheckInterval must lie between 0.1 and 3600, since NumericUpDown throws on a Value
        ' outside its range.
        IntervalUpDown.Value = CDec(manager.CheckInterval)
        ConditionTextBox.Text = manager.ConditionText
        ' The polling reads the trigger's channels while the alarm is being set: an empty one until OK.
        If manager.alarmTrigger Is Nothing Then manager.alarmTrigger = New TalvaLor.CalculatedChannel(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.RemoteDeviceManager, ClientHelpers.ClientUtilityModule.DeviceKeyList)
        manager.AlarmIsBeingConfigured = True
        AddHandler OK_Button.Click, AddressOf OK_Button_Click
        AddHandler FormClosed, Sub() manager.AlarmIsBeingConfigured = False
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim trigger As New TalvaLor.CalculatedChannel(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.RemoteDeviceManager, ClientHelpers.ClientUtilityModule.DeviceKeyList)
        trigger.SetFormula(Me, MelriZaCommonModule.IsGridVisible, ConditionTextBox.Text, True, AppContext.AppContext.AlterDeviceMode)
        ' A condition that fails leaves the manager and the dialog as they were, so the user can
        ' correct the text and press OK again.
        If Not trigger.Enabled Then Exit Sub
        AppContext.AppContext.AlarmManager.alarmTrigger = trigger
        AppContext.AppContext.AlarmManager.ConditionText = ConditionTextBox.Text
        AppContext.AppContext.AlarmManager.CheckInterval = CDbl(IntervalUpDown.Value)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
