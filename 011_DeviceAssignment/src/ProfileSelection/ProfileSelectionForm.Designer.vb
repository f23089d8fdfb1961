Namespace ProfileSelection
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileSelectionForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Public ProfileTooltip As System.Windows.Forms.ToolTip

    Public WithEvents ListaNomi As Windows.Forms.ComboBox
    Public WithEvents Descrizione As Windows.Forms.TextBox
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProfileSelectionForm))
        Me.ProfileTooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ListaNomi = New System.Windows.Forms.ComboBox
        Me.Descrizione = New System.Windows.Forms.TextBox
        Me.ExitCommand = New DevComponents.DotNetBar.ButtonX
        Me.OpenProfile = New DevComponents.DotNetBar.ButtonX
        Me.DuplicateProfile = New DevComponents.DotNetBar.ButtonX
        Me.DeleteProfile = New DevComponents.DotNetBar.ButtonX
        Me.SaveDescription = New DevComponents.DotNetBar.ButtonX
        Me.Importprofile = New DevComponents.DotNetBar.ButtonX
        Me.reassigncommand = New DevComponents.DotNetBar.ButtonX
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ListaDeviceCtrl = New System.Windows.Forms.ListBox
        Me.ExportProfile = New DevComponents.DotNetBar.ButtonX
        Me.Label4 = New System.Windows.Forms.Label
        Me.workspaceslistctrl = New System.Windows.Forms.ListBox
        Me.RenameProfile = New DevComponents.DotNetBar.ButtonX
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.NewProfile = New DevComponents.DotNetBar.ButtonX
        Me.TimerDeviceIsOn = New System.Windows.Forms.Timer(Me.components)
        Me.ConversionFormulas = New System.Windows.Forms.ComboBox
        Me.ModifyXIPfile = New DevComponents.DotNetBar.ButtonX
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListaNomi
        '
        Me.ListaNomi.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaNomi.BackColor = System.Drawing.SystemColors.Window
        Me.ListaNomi.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListaNomi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.ListaNomi.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListaNomi.Location = New System.Drawing.Point(3, 23)
        Me.ListaNomi.Name = "ListaNomi"
        Me.ListaNomi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ListaNomi.Size = New System.Drawing.Size(361, 137)
        Me.ListaNomi.Sorted = True
        Me.ListaNomi.TabIndex = 0
        '
        'Descrizione
        '
        Me.Descrizione.AcceptsReturn = True
        Me.Descrizione.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Descrizione.BackColor = System.Drawing.SystemColors.Window
        Me.Descrizione.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Descrizione.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Descrizione.Location = New System.Drawing.Point(3, 186)
        Me.Descrizione.MaxLength = 200
        Me.Descrizione.Multiline = True
        Me.Descrizione.Name = "Descrizione"
        Me.Descrizione.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Descrizione.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Descrizione.Size = New System.Drawing.Size(361, 65)
        Me.Descrizione.TabIndex = 7
        Me.Descrizione.Text = "Descrizione" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'ExitCommand
        '
        Me.ExitCommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ExitCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitCommand.Location = New System.Drawing.Point(416, 435)
        Me.ExitCommand.Name = "ExitCommand"
        Me.ExitCommand.Size = New System.Drawing.Size(159, 25)
        Me.ExitCommand.TabIndex = 0
        Me.ExitCommand.Tag = "CMD3"
        Me.ExitCommand.Text = "exit"
        Me.ExitCommand.Visible = False
        '
        'OpenProfile
        '
        Me.OpenProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.OpenProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OpenProfile.Location = New System.Drawing.Point(385, 35)
        Me.OpenProfile.Name = "OpenProfile"
        Me.OpenProfile.Size = New System.Drawing.Size(190, 28)
        Me.OpenProfile.TabIndex = 1
        Me.OpenProfile.Tag = "CMD0"
        Me.OpenProfile.Text = "open"
        '
        'DuplicateProfile
        '
        Me.DuplicateProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.DuplicateProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DuplicateProfile.Location = New System.Drawing.Point(385, 95)
        Me.DuplicateProfile.Name = "DuplicateProfile"
        Me.DuplicateProfile.Size = New System.Drawing.Size(190, 28)
        Me.DuplicateProfile.TabIndex = 3
        Me.DuplicateProfile.Tag = "CMD1"
        Me.DuplicateProfile.Text = "dupli"
        '
        'DeleteProfile
        '
        Me.DeleteProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.DeleteProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteProfile.Location = New System.Drawing.Point(385, 155)
        Me.DeleteProfile.Name = "DeleteProfile"
        Me.DeleteProfile.Size = New System.Drawing.Size(190, 28)
        Me.DeleteProfile.TabIndex = 5
        Me.DeleteProfile.Tag = "CMD2"
        Me.DeleteProfile.Text = "delete"
        '
        'SaveDescription
        '
        Me.SaveDescription.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.SaveDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveDescription.Location = New System.Drawing.Point(385, 295)
        Me.SaveDescription.Name = "SaveDescription"
        Me.SaveDescription.Size = New System.Drawing.Size(190, 28)
        Me.SaveDescription.TabIndex = 9
        Me.SaveDescription.Tag = "CMD4"
        Me.SaveDescription.Text = "desc"
        '
        'Importprofile
        '
        Me.Importprofile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.Importprofile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Importprofile.Location = New System.Drawing.Point(385, 195)
        Me.Importprofile.Name = "Importprofile"
        Me.Importprofile.Size = New System.Drawing.Size(190, 28)
        Me.Importprofile.TabIndex = 6
        Me.Importprofile.Tag = "CMD5"
        Me.Importprofile.Text = "import"
        '
        'reassigncommand
        '
        Me.reassigncommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.reassigncommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.reassigncommand.Location = New System.Drawing.Point(385, 370)
        Me.reassigncommand.Name = "reassigncommand"
        Me.reassigncommand.Size = New System.Drawing.Size(190, 28)
        Me.reassigncommand.TabIndex = 11
        Me.reassigncommand.Tag = "CMD6"
        Me.reassigncommand.Text = "reassign"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(361, 20)
        Me.Label1.TabIndex = 18
        Me.Label1.Tag = "TXT0"
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 163)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(361, 20)
        Me.Label2.TabIndex = 19
        Me.Label2.Tag = "TXT1"
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(3, 254)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(361, 20)
        Me.Label3.TabIndex = 20
        Me.Label3.Tag = "TXT2"
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ListaDeviceCtrl
        '
        Me.ListaDeviceCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaDeviceCtrl.FormattingEnabled = True
        Me.ListaDeviceCtrl.HorizontalScrollbar = True
        Me.ListaDeviceCtrl.Location = New System.Drawing.Point(3, 277)
        Me.ListaDeviceCtrl.Name = "ListaDeviceCtrl"
        Me.ListaDeviceCtrl.Size = New System.Drawing.Size(361, 56)
        Me.ListaDeviceCtrl.TabIndex = 9
        '
        'ExportProfile
        '
        Me.ExportProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ExportProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportProfile.Location = New System.Drawing.Point(385, 225)
        Me.ExportProfile.Name = "ExportProfile"
        Me.ExportProfile.Size = New System.Drawing.Size(190, 28)
        Me.ExportProfile.TabIndex = 7
        Me.ExportProfile.Tag = "CMD7"
        Me.ExportProfile.Text = "export"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(3, 345)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(361, 20)
        Me.Label4.TabIndex = 23
        Me.Label4.Tag = "TXT3"
        Me.Label4.Text = "Label4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'workspaceslistctrl
        '
        Me.workspaceslistctrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.workspaceslistctrl.FormattingEnabled = True
        Me.workspaceslistctrl.HorizontalScrollbar = True
        Me.workspaceslistctrl.Location = New System.Drawing.Point(3, 368)
        Me.workspaceslistctrl.Name = "workspaceslistctrl"
        Me.workspaceslistctrl.Size = New System.Drawing.Size(361, 56)
        Me.workspaceslistctrl.TabIndex = 11
        '
        'RenameProfile
        '
        Me.RenameProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.RenameProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RenameProfile.Location = New System.Drawing.Point(385, 125)
        Me.RenameProfile.Name = "RenameProfile"
        Me.RenameProfile.Size = New System.Drawing.Size(190, 28)
        Me.RenameProfile.TabIndex = 4
        Me.RenameProfile.Tag = "CMD8"
        Me.RenameProfile.Text = "rename"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ListaNomi, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.workspaceslistctrl, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Descrizione, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ListaDeviceCtrl, 0, 5)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(367, 438)
        Me.TableLayoutPanel1.TabIndex = 24
        '
        'NewProfile
        '
        Me.NewProfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.NewProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NewProfile.Location = New System.Drawing.Point(385, 65)
        Me.NewProfile.Name = "NewProfile"
        Me.NewProfile.Size = New System.Drawing.Size(190, 28)
        Me.NewProfile.TabIndex = 2
        Me.NewProfile.Tag = "CMD10"
        Me.NewProfile.Text = "new"
        '
        'TimerDeviceIsOn
        '
        Me.TimerDeviceIsOn.Interval = 250
        '
        'ConversionFormulas
        '
        Me.ConversionFormulas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConversionFormulas.FormattingEnabled = True
        Me.ConversionFormulas.Location = New System.Drawing.Point(385, 335)
        Me.ConversionFormulas.Name = "ConversionFormulas"
        Me.ConversionFormulas.Size = New System.Drawing.Size(190, 21)
        Me.ConversionFormulas.TabIndex = 10
        Me.ConversionFormulas.Visible = False
        '
        'ModifyXIPfile
        '
        Me.ModifyXIPfile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ModifyXIPfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModifyXIPfile.Location = New System.Drawing.Point(385, 255)
        Me.ModifyXIPfile.Name = "ModifyXIPfile"
        Me.ModifyXIPfile.Size = New System.Drawing.Size(190, 28)
        Me.ModifyXIPfile.TabIndex = 8
        Me.ModifyXIPfile.Tag = "CMD11"
        Me.ModifyXIPfile.Text = "xip edit"
        '
        'frmSelUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(584, 462)
        Me.Controls.Add(Me.ModifyXIPfile)
        Me.Controls.Add(Me.ConversionFormulas)
        Me.Controls.Add(Me.NewProfile)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.RenameProfile)
        Me.Controls.Add(Me.ExportProfile)
        Me.Controls.Add(Me.reassigncommand)
        Me.Controls.Add(Me.Importprofile)
        Me.Controls.Add(Me.SaveDescription)
        Me.Controls.Add(Me.DeleteProfile)
        Me.Controls.Add(Me.DuplicateProfile)
        Me.Controls.Add(Me.OpenProfile)
        Me.Controls.Add(Me.ExitCommand)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 27)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 500)
        Me.Name = "frmSelUser"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "seluser"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExitCommand As DevComponents.DotNetBar.ButtonX
    Friend WithEvents OpenProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents DuplicateProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents DeleteProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents SaveDescription As DevComponents.DotNetBar.ButtonX
    Friend WithEvents Importprofile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents reassigncommand As DevComponents.DotNetBar.ButtonX
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListaDeviceCtrl As System.Windows.Forms.ListBox
    Friend WithEvents ExportProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents workspaceslistctrl As System.Windows.Forms.ListBox
    Friend WithEvents RenameProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NewProfile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TimerDeviceIsOn As System.Windows.Forms.Timer
    Friend WithEvents ConversionFormulas As Windows.Forms.ComboBox
    Friend WithEvents ModifyXIPfile As DevComponents.DotNetBar.ButtonX

End Class
End Namespace
