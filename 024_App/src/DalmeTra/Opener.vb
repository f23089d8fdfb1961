Imports AppState.CalibrationGlobals

Namespace DalmeTra
''' <summary>
''' The start of a calibration window: the device whose calibration it edits, and whether it is
''' opened from a file or read from the ECU's calibration page (on line). Cancel leaves the window empty (File → Open or Close).
''' </summary>
Public Class Opener
    Inherits Form

    Private ReadOnly windowIndex As Integer
    Private ReadOnly deviceList As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 360}
    Private ReadOnly fromFile As New RadioButton With {.Checked = True, .AutoSize = True}
    Private ReadOnly fromEcu As New RadioButton With {.AutoSize = True}
    Private ReadOnly tableNumber As New NumericUpDown With {.Minimum = 1, .Maximum = 255, .Value = 1, .Width = 60}
    Private WithEvents okButton As New Button With {.DialogResult = DialogResult.OK}
    Private ReadOnly cancelButton As New Button With {.DialogResult = DialogResult.Cancel}
    Private ReadOnly deviceIndexes As New List(Of Integer)

    Public Sub New(ByVal index As Integer)
        windowIndex = index
        Name = "Opener"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        Text = Localization.LanguageStrings.TextOrDefault("Opener", "TITLE", "Open calibration")
        fromFile.Text = Localization.LanguageStrings.TextOrDefault("Opener", "FROMFILE", "Calibration file")
        fromEcu.Text = Localization.LanguageStrings.TextOrDefault("Opener", "FROMECU", "ECU calibration page")
        okButton.Text = "OK"
        cancelButton.Text = Localization.LanguageStrings.TextOrDefault("Opener", "CANCEL", "Cancel")
        fromEcu.Enabled = AppState2.CalibrationEditorModule.IsOnline
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = Localization.LanguageStrings.TextOrDefault("Opener", "DEVICE", "Device"), .AutoSize = True}, 0, 0)
        layout.Controls.Add(deviceList, 1, 0)
        layout.Controls.Add(fromFile, 1, 1)
        layout.Controls.Add(fromEcu, 1, 2)
        layout.Controls.Add(tableNumber, 1, 3)
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
        buttons.Controls.Add(cancelButton)
        buttons.Controls.Add(okButton)
        layout.Controls.Add(buttons, 1, 4)
        Controls.Add(layout)
        AcceptButton = okButton
        CancelButton = cancelButton
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FillDevices()
    End Sub

    ''' <summary>The devices of the device list (main devices), the window's own first.</summary>
    Private Sub FillDevices()
        Dim devices As DorroLio.EvmeLor = Calibrations(windowIndex).CalibECTDevicesXMLClassObj
        If devices Is Nothing OrElse devices.DevicesDataSet Is Nothing OrElse Not devices.DevicesDataSet.Tables.Contains("Devices") Then Exit Sub
        Dim rows As DataRowCollection = devices.DevicesDataSet.Tables("Devices").Rows
        For i As Integer = 0 To rows.Count - 1
            deviceIndexes.Add(i)
            deviceList.Items.Add(devices.GetDevice_BaseNameFromDeviceDatabaseIndex(i) & " - " & devices.GetDevice_Description(i))
            If String.Equals(devices.GetDevice_PathAndCompleteName(i), Calibrations(windowIndex).Device_selezionato_fullPathDeviceName, StringComparison.OrdinalIgnoreCase) Then deviceList.SelectedIndex = i
        Next
        If deviceList.SelectedIndex < 0 AndAlso deviceList.Items.Count > 0 Then deviceList.SelectedIndex = 0
    End Sub

    Private opened As Boolean

    ''' <summary>The calibration is opened while this dialog is still up (hidden), so the file dialog shows over the editor.</summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        If deviceList.SelectedIndex < 0 Then Exit Sub
        Hide()
        With Calibrations(windowIndex)
            .Device_selezionato_fullPathDeviceName = .CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(deviceIndexes(deviceList.SelectedIndex))
            If fromEcu.Checked Then
                .BasicCalibrationInfo.TabelType = 1
                ' The window's line, as the line's start opens it for each window on an ECU page.
                Calibration.Utilities.CalibrationUtilities.InitializeCommunication(windowIndex, False)
                CalibrationFiles.CalibrationLoader.LoadDeviceCalibrationTable(windowIndex, CInt(tableNumber.Value))
                ' The page is read as the workspace reads one: the table switch asks the line's permission key first.
                opened = CalibrationFiles.CalibrationLoader.SwitchCalibrationTable(windowIndex, CInt(tableNumber.Value), App.Calibration.CalibrationGridHelper.GetEditableCalibrationCount(windowIndex, .Requested_Calibration_Type, deviceIndexes(deviceList.SelectedIndex)), .nome_descrittore, True)
            Else
                .BasicCalibrationInfo.TabelType = 0
                opened = CalibrationFiles.CalibrationLoader.OpenCalibrationFile(windowIndex, "", False)
            End If
        End With
    End Sub

    ''' <summary>A window left without a calibration (cancelled or not opened) stays, its menus set for no calibration.</summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If Not opened Then CalibrationEditor2.CalibrationFormHelper.CloseCalibrationEditor(windowIndex)
    End Sub
End Class
End Namespace
