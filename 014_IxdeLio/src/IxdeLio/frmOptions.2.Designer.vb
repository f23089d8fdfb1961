Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ShowOnlyMyLanguage = New System.Windows.Forms.CheckBox()
        Me.INCACompatibility = New System.Windows.Forms.CheckBox()
        Me.XMlBeautyMirrorEnable = New System.Windows.Forms.CheckBox()
        Me.CheckELFDate = New System.Windows.Forms.CheckBox()
        Me.ClosingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(453, 147)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "CMD_OK"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "CMD_CANCEL"
        Me.Cancel_Button.Text = "Cancel"
        '
        'ShowOnlyMyLanguage
        '
        Me.ShowOnlyMyLanguage.AutoSize = True
        Me.ShowOnlyMyLanguage.Location = New System.Drawing.Point(12, 12)
        Me.ShowOnlyMyLanguage.Name = "ShowOnlyMyLanguage"
        Me.ShowOnlyMyLanguage.Size = New System.Drawing.Size(56, 17)
        Me.ShowOnlyMyLanguage.TabIndex = 1
        Me.ShowOnlyMyLanguage.Tag = "OPTION_SHOWONLYMYLANGUAGE"
        Me.ShowOnlyMyLanguage.Text = "SOML"
        Me.ShowOnlyMyLanguage.UseVisualStyleBackColor = True
        Me.ShowOnlyMyLanguage.Visible = False
        '
        'INCACompatibility
        '
        Me.INCACompatibility.AutoSize = True
        Me.INCACompatibility.Location = New System.Drawing.Point(12, 35)
        Me.INCACompatibility.Name = "INCACompatibility"
        Me.INCACompatibility.Size = New System.Drawing.Size(58, 17)
        Me.INCACompatibility.TabIndex = 2
        Me.INCACompatibility.Tag = "OPTION_INCACOMPATIBILITY"
        Me.INCACompatibility.Text = "INCAC"
        Me.INCACompatibility.UseVisualStyleBackColor = True
        '
        'XMlBeautyMirrorEnable
        '
        Me.XMlBeautyMirrorEnable.AutoSize = True
        Me.XMlBeautyMirrorEnable.Location = New System.Drawing.Point(12, 58)
        Me.XMlBeautyMirrorEnable.Name = "XMlBeautyMirrorEnable"
        Me.XMlBeautyMirrorEnable.Size = New System.Drawing.Size(64, 17)
        Me.XMlBeautyMirrorEnable.TabIndex = 3
        Me.XMlBeautyMirrorEnable.Tag = "OPTION_XMLBEAUTYMIRROR"
        Me.XMlBeautyMirrorEnable.Text = "XMLBM"
        Me.XMlBeautyMirrorEnable.UseVisualStyleBackColor = True
        '
        'CheckELFDate
        '
        Me.CheckELFDate.AutoSize = True
        Me.CheckELFDate.Location = New System.Drawing.Point(12, 81)
        Me.CheckELFDate.Name = "CheckELFDate"
        Me.CheckELFDate.Size = New System.Drawing.Size(48, 17)
        Me.CheckELFDate.TabIndex = 4
        Me.CheckELFDate.Tag = "OPTION_CHECKELFDATE"
        Me.CheckELFDate.Text = "CED"
        Me.CheckELFDate.UseVisualStyleBackColor = True
        '
        'ClosingTimer
        '
        Me.ClosingTimer.Enabled = True
        Me.ClosingTimer.Interval = 250
        '
        'frmOptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(611, 188)
        Me.Controls.Add(Me.CheckELFDate)
        Me.Controls.Add(Me.XMlBeautyMirrorEnable)
        Me.Controls.Add(Me.INCACompatibility)
        Me.Controls.Add(Me.ShowOnlyMyLanguage)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ClosingTimer As System.Windows.Forms.Timer

End Class
End Namespace
