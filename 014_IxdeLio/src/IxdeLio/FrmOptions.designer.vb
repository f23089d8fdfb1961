Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOptions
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
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata mediante Progettazione Windows Form.  
    'Non modificarla mediante Progettazione codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOptions))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ShowOnlyMyLanguage = New System.Windows.Forms.CheckBox()
        Me.INCACompatibility = New System.Windows.Forms.CheckBox()
        Me.XMlBeautyMirrorEnable = New System.Windows.Forms.CheckBox()
        Me.CheckELFDate = New System.Windows.Forms.CheckBox()
        Me.TimerChiusura = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(514, 208)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(193, 49)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(90, 43)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "CMD_OK"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel_Button.Location = New System.Drawing.Point(99, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(91, 43)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "CMD_CANCEL"
        Me.Cancel_Button.Text = "Cancel"
        '
        'ShowOnlyMyLanguage
        '
        Me.ShowOnlyMyLanguage.AutoSize = True
        Me.ShowOnlyMyLanguage.Location = New System.Drawing.Point(3, 3)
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
        Me.INCACompatibility.Location = New System.Drawing.Point(3, 43)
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
        Me.XMlBeautyMirrorEnable.Location = New System.Drawing.Point(3, 83)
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
        Me.CheckELFDate.Location = New System.Drawing.Point(3, 123)
        Me.CheckELFDate.Name = "CheckELFDate"
        Me.CheckELFDate.Size = New System.Drawing.Size(48, 17)
        Me.CheckELFDate.TabIndex = 4
        Me.CheckELFDate.Tag = "OPTION_CHECKELFDATE"
        Me.CheckELFDate.Text = "CED"
        Me.CheckELFDate.UseVisualStyleBackColor = True
        '
        'TimerChiusura
        '
        Me.TimerChiusura.Enabled = True
        Me.TimerChiusura.Interval = 250
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ShowOnlyMyLanguage, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.CheckELFDate, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.INCACompatibility, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.XMlBeautyMirrorEnable, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(707, 182)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'FrmOptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(707, 269)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ShowOnlyMyLanguage As System.Windows.Forms.CheckBox
    Friend WithEvents INCACompatibility As System.Windows.Forms.CheckBox
    Friend WithEvents XMlBeautyMirrorEnable As System.Windows.Forms.CheckBox
    Friend WithEvents CheckELFDate As System.Windows.Forms.CheckBox
    Friend WithEvents TimerChiusura As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel2 As Windows.Forms.TableLayoutPanel
End Class
End Namespace
