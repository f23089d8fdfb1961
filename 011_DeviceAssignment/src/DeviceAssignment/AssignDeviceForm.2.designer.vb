Namespace DeviceAssignment
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssignDeviceForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        If e Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(e)
    End Sub
    Public WithEvents OkButton As System.Windows.Forms.Button
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssignDeviceForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cancel = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.DaFrame = New System.Windows.Forms.GroupBox()
        Me.MappaDevice = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.fdne_Label = New System.Windows.Forms.Label()
        Me.fe_Label = New System.Windows.Forms.Label()
        Me.FileExistsBox = New System.Windows.Forms.PictureBox()
        Me.FileMissingBox = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.DaFrame.SuspendLayout()
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.FileExistsBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileMissingBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel
        '
        Me.cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cancel.Location = New System.Drawing.Point(727, 6)
        Me.cancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cancel.Name = "cancel"
        Me.cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cancel.Size = New System.Drawing.Size(152, 44)
        Me.cancel.TabIndex = 0
        Me.cancel.Tag = "CMD1"
        Me.cancel.Text = "cancel"
        Me.cancel.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(567, 6)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.OkButton.Name = "ok"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(152, 44)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Tag = "CMD0"
        Me.OkButton.Text = "ok"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'DaFrame
        '
        Me.DaFrame.BackColor = System.Drawing.SystemColors.Control
        Me.DaFrame.Controls.Add(Me.MappaDevice)
        Me.DaFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DaFrame.Location = New System.Drawing.Point(0, 0)
        Me.DaFrame.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DaFrame.Name = "DaFrame"
        Me.DaFrame.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DaFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DaFrame.Size = New System.Drawing.Size(891, 627)
        Me.DaFrame.TabIndex = 0
        Me.DaFrame.TabStop = False
        Me.DaFrame.Tag = "USERDDB"
        Me.DaFrame.Text = "da"
        '
        'MappaDevice
        '
        Me.MappaDevice.AllowDrop = True
        Me.MappaDevice.AllowUserToAddRows = False
        Me.MappaDevice.AllowUserToDeleteRows = False
        Me.MappaDevice.AllowUserToOrderColumns = True
        Me.MappaDevice.AllowUserToResizeRows = False
        Me.MappaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.MappaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.MappaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MappaDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.MappaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MappaDevice.Location = New System.Drawing.Point(4, 23)
        Me.MappaDevice.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MappaDevice.Name = "MappaDevice"
        Me.MappaDevice.RowHeadersVisible = False
        Me.MappaDevice.Size = New System.Drawing.Size(883, 600)
        Me.MappaDevice.StandardTab = True
        Me.MappaDevice.TabIndex = 0
        '
        'Column1
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle1
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(891, 702)
        Me.TableLayoutPanel1.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fdne_Label)
        Me.Panel1.Controls.Add(Me.fe_Label)
        Me.Panel1.Controls.Add(Me.FileExistsBox)
        Me.Panel1.Controls.Add(Me.FileMissingBox)
        Me.Panel1.Controls.Add(Me.OkButton)
        Me.Panel1.Controls.Add(Me.cancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(4, 631)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(883, 67)
        Me.Panel1.TabIndex = 1
        '
        'fdne_Label
        '
        Me.fdne_Label.AutoSize = True
        Me.fdne_Label.Location = New System.Drawing.Point(39, 42)
        Me.fdne_Label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.fdne_Label.Name = "fdne_Label"
        Me.fdne_Label.Size = New System.Drawing.Size(41, 20)
        Me.fdne_Label.TabIndex = 5
        Me.fdne_Label.Tag = "FILEDOESNOTEXIST"
        Me.fdne_Label.Text = "fdne"
        '
        'fe_Label
        '
        Me.fe_Label.AutoSize = True
        Me.fe_Label.Location = New System.Drawing.Point(39, 9)
        Me.fe_Label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.fe_Label.Name = "fe_Label"
        Me.fe_Label.Size = New System.Drawing.Size(23, 20)
        Me.fe_Label.TabIndex = 4
        Me.fe_Label.Tag = "FILEEXISTS"
        Me.fe_Label.Text = "fe"
        '
        'FileExistsBox
        '
        Me.FileExistsBox.BackColor = System.Drawing.Color.White
        Me.FileExistsBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FileExistsBox.Location = New System.Drawing.Point(4, 6)
        Me.FileExistsBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FileExistsBox.Name = "fe"
        Me.FileExistsBox.Size = New System.Drawing.Size(20, 20)
        Me.FileExistsBox.TabIndex = 3
        Me.FileExistsBox.TabStop = False
        '
        'FileMissingBox
        '
        Me.FileMissingBox.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FileMissingBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FileMissingBox.Location = New System.Drawing.Point(4, 40)
        Me.FileMissingBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FileMissingBox.Name = "fdne"
        Me.FileMissingBox.Size = New System.Drawing.Size(20, 20)
        Me.FileMissingBox.TabIndex = 2
        Me.FileMissingBox.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DaFrame)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(891, 627)
        Me.Panel2.TabIndex = 1
        '
        'AssignDeviceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(891, 702)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 29)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(889, 723)
        Me.Name = "AssignDevice"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "-"
        Me.DaFrame.ResumeLayout(False)
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.FileExistsBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileMissingBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FileExistsBox As System.Windows.Forms.PictureBox
    Friend WithEvents FileMissingBox As System.Windows.Forms.PictureBox
End Class
End Namespace
