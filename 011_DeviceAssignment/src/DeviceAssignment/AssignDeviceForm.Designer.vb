Namespace DeviceAssignment
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AssignDeviceForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public HelpToolTip As System.Windows.Forms.ToolTip
	Public WithEvents cancel As System.Windows.Forms.Button
	Public WithEvents ok As System.Windows.Forms.Button
	Public WithEvents DaFrame As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssignDeviceForm))
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cancel = New System.Windows.Forms.Button
        Me.ok = New System.Windows.Forms.Button
        Me.DaFrame = New System.Windows.Forms.GroupBox
        Me.MappaDevice = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.fdne_Label = New System.Windows.Forms.Label
        Me.fe_Label = New System.Windows.Forms.Label
        Me.fe = New System.Windows.Forms.PictureBox
        Me.fdne = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.DaFrame.SuspendLayout()
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.fe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fdne, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel
        '
        Me.cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel.BackColor = System.Drawing.SystemColors.Control
        Me.cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cancel.Location = New System.Drawing.Point(484, 4)
        Me.cancel.Name = "cancel"
        Me.cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cancel.Size = New System.Drawing.Size(101, 29)
        Me.cancel.TabIndex = 0
        Me.cancel.Tag = "CMD1"
        Me.cancel.Text = "cancel"
        Me.cancel.UseVisualStyleBackColor = False
        '
        'ok
        '
        Me.ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok.BackColor = System.Drawing.SystemColors.Control
        Me.ok.Cursor = System.Windows.Forms.Cursors.Default
        Me.ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ok.Location = New System.Drawing.Point(377, 4)
        Me.ok.Name = "ok"
        Me.ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ok.Size = New System.Drawing.Size(101, 29)
        Me.ok.TabIndex = 1
        Me.ok.Tag = "CMD0"
        Me.ok.Text = "ok"
        Me.ok.UseVisualStyleBackColor = False
        '
        'DaFrame
        '
        Me.DaFrame.BackColor = System.Drawing.SystemColors.Control
        Me.DaFrame.Controls.Add(Me.MappaDevice)
        Me.DaFrame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DaFrame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DaFrame.Location = New System.Drawing.Point(0, 0)
        Me.DaFrame.Name = "DaFrame"
        Me.DaFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DaFrame.Size = New System.Drawing.Size(594, 418)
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
        Me.MappaDevice.Location = New System.Drawing.Point(3, 16)
        Me.MappaDevice.Name = "MappaDevice"
        Me.MappaDevice.RowHeadersVisible = False
        Me.MappaDevice.Size = New System.Drawing.Size(588, 399)
        Me.MappaDevice.StandardTab = True
        Me.MappaDevice.TabIndex = 0
        '
        'Column1
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle3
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
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(594, 468)
        Me.TableLayoutPanel1.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fdne_Label)
        Me.Panel1.Controls.Add(Me.fe_Label)
        Me.Panel1.Controls.Add(Me.fe)
        Me.Panel1.Controls.Add(Me.fdne)
        Me.Panel1.Controls.Add(Me.ok)
        Me.Panel1.Controls.Add(Me.cancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 421)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(588, 44)
        Me.Panel1.TabIndex = 1
        '
        'fdne_Label
        '
        Me.fdne_Label.AutoSize = True
        Me.fdne_Label.Location = New System.Drawing.Point(26, 28)
        Me.fdne_Label.Name = "fdne_Label"
        Me.fdne_Label.Size = New System.Drawing.Size(28, 13)
        Me.fdne_Label.TabIndex = 5
        Me.fdne_Label.Tag = "FILEDOESNOTEXIST"
        Me.fdne_Label.Text = "fdne"
        '
        'fe_Label
        '
        Me.fe_Label.AutoSize = True
        Me.fe_Label.Location = New System.Drawing.Point(26, 6)
        Me.fe_Label.Name = "fe_Label"
        Me.fe_Label.Size = New System.Drawing.Size(16, 13)
        Me.fe_Label.TabIndex = 4
        Me.fe_Label.Tag = "FILEEXISTS"
        Me.fe_Label.Text = "fe"
        '
        'fe
        '
        Me.fe.BackColor = System.Drawing.Color.White
        Me.fe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fe.Location = New System.Drawing.Point(3, 4)
        Me.fe.Name = "fe"
        Me.fe.Size = New System.Drawing.Size(14, 14)
        Me.fe.TabIndex = 3
        Me.fe.TabStop = False
        '
        'fdne
        '
        Me.fdne.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.fdne.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fdne.Location = New System.Drawing.Point(3, 27)
        Me.fdne.Name = "fdne"
        Me.fdne.Size = New System.Drawing.Size(14, 14)
        Me.fdne.TabIndex = 2
        Me.fdne.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.DaFrame)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(594, 418)
        Me.Panel2.TabIndex = 1
        '
        'AssignDeviceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(594, 468)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(598, 495)
        Me.Name = "AssignDevice"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "-"
        Me.DaFrame.ResumeLayout(False)
        CType(Me.MappaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.fe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fdne, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents MappaDevice As System.Windows.Forms.DataGridView
	Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents fe_Label As System.Windows.Forms.Label
    Friend WithEvents fe As System.Windows.Forms.PictureBox
    Friend WithEvents fdne As System.Windows.Forms.PictureBox
    Friend WithEvents fdne_Label As System.Windows.Forms.Label
#End Region
End Class
End Namespace
