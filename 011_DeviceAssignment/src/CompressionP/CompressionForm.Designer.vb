Namespace CompressionP
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CompressionForm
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
        Me.ArchiveLabel = New System.Windows.Forms.Label()
        Me.ArchiveEntries = New System.Windows.Forms.ListBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ArchiveLabel
        '
        Me.ArchiveLabel.AutoEllipsis = True
        Me.ArchiveLabel.Location = New System.Drawing.Point(12, 9)
        Me.ArchiveLabel.Name = "ArchiveLabel"
        Me.ArchiveLabel.Size = New System.Drawing.Size(460, 20)
        Me.ArchiveLabel.TabIndex = 0
        '
        'FileList
        '
        Me.ArchiveEntries.HorizontalScrollbar = True
        Me.ArchiveEntries.Location = New System.Drawing.Point(12, 32)
        Me.ArchiveEntries.Name = "ArchiveEntries"
        Me.ArchiveEntries.Size = New System.Drawing.Size(460, 186)
        Me.ArchiveEntries.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(397, 226)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "OK"
        '
        'CompressionForm
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 261)
        Me.Controls.Add(Me.ArchiveLabel)
        Me.Controls.Add(Me.ArchiveEntries)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CompressionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "XIP"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ArchiveLabel As System.Windows.Forms.Label
    Friend WithEvents ArchiveEntries As System.Windows.Forms.ListBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
End Namespace
