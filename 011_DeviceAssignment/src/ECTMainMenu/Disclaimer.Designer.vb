<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Disclaimer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DisclaimerText = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Decline = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DisclaimerText
        '
        Me.DisclaimerText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DisclaimerText.Location = New System.Drawing.Point(12, 12)
        Me.DisclaimerText.Multiline = True
        Me.DisclaimerText.Name = "DisclaimerText"
        Me.DisclaimerText.ReadOnly = True
        Me.DisclaimerText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DisclaimerText.Size = New System.Drawing.Size(460, 200)
        Me.DisclaimerText.TabIndex = 2
        Me.DisclaimerText.Text = "This program reads and writes the memory of engine control units. A wrong calibration can damage an engine or a vehicle. Use it only on a test bench or a closed track, with the engine under your control. The software is provided as is, without any warranty."
        '
        'Accept
        '
        Me.Accept.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Accept.Location = New System.Drawing.Point(316, 222)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 25)
        Me.Accept.TabIndex = 0
        Me.Accept.Text = "I agree"
        '
        'Decline
        '
        Me.Decline.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Decline.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Decline.Location = New System.Drawing.Point(397, 222)
        Me.Decline.Name = "Decline"
        Me.Decline.Size = New System.Drawing.Size(75, 25)
        Me.Decline.TabIndex = 1
        Me.Decline.Text = "Exit"
        '
        'Disclaimer
        '
        Me.AcceptButton = Me.Accept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Decline
        Me.ClientSize = New System.Drawing.Size(484, 259)
        Me.Controls.Add(Me.DisclaimerText)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Decline)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Disclaimer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Disclaimer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DisclaimerText As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Decline As System.Windows.Forms.Button
End Class
