' Offers the two destinations for copied map values and stores the choice in
' CalibrationGridHelper.ExportFormat. OnLoad enables and preselects the grid option only when
' CalibrationGridHelper.IsPrinting is True; otherwise it preselects text. OnFormClosed turns the
' checked button into 0 or 1 on every close, with OK or Cancel alike.
Namespace DalmeTra
''' <summary>
''' Where the copied values of a map go (CalibrationGridHelper.ExportFormat): 0 pasted into the
''' target window's grid (offered only when the two objects fit, IsPrinting), 1 copied as text.
''' </summary>
Public Class frmExport
    Inherits Form

    Private ReadOnly intoGrid As New RadioButton With {.AutoSize = True}
    Private ReadOnly asText As New RadioButton With {.AutoSize = True}

    Public Sub New()
        Name = "frmExport"
        Text = Localization.LanguageStrings.TextOrDefault("frmExport", "TITLE", "Copy values")
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        Size = New Size(360, 170)
        intoGrid.Text = Localization.LanguageStrings.TextOrDefault("frmExport", "PASTE", "Paste into the target grid")
        asText.Text = Localization.LanguageStrings.TextOrDefault("frmExport", "TEXT", "Copy as text")
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
        layout.Controls.Add(intoGrid)
        layout.Controls.Add(asText)
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancelButton As New Button With {.Text = Localization.LanguageStrings.TextOrDefault("frmExport", "CANCEL", "Cancel"), .DialogResult = DialogResult.Cancel}
        layout.Controls.Add(okButton)
        layout.Controls.Add(cancelButton)
        Controls.Add(layout)
        AcceptButton = okButton
        CancelButton = cancelButton
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Both radio buttons sit in the same panel, so only one can be checked. When IsPrinting is
        ' False, the grid option starts disabled and unchecked with text chosen, so the user
        ' cannot select it.
        intoGrid.Enabled = App.Calibration.CalibrationGridHelper.IsPrinting
        intoGrid.Checked = intoGrid.Enabled
        asText.Checked = Not intoGrid.Enabled
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' For example, IsPrinting False leaves intoGrid unchecked and stores 1. IsPrinting True
        ' stores 0 unless the user picked text.
        App.Calibration.CalibrationGridHelper.ExportFormat = If(intoGrid.Checked, 0, 1)
    End Sub
End Class
End Namespace
