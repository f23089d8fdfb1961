Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomTools
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomTools))
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Info = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ListaDevice = New System.Windows.Forms.DataGridView
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.ExecuteCommand = New System.Windows.Forms.Button
        Me.Tools = New System.Windows.Forms.ListBox
        Me._Testo_3 = New System.Windows.Forms.Label
        Me.DeviceIndexColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ELF = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DeviceDescription = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Info.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2500
        '
        'Info
        '
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.Info.Location = New System.Drawing.Point(0, 424)
        Me.Info.Name = "Info"
        Me.Info.ShowItemToolTips = True
        Me.Info.Size = New System.Drawing.Size(491, 22)
        Me.Info.SizingGrip = False
        Me.Info.TabIndex = 13
        Me.Info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(491, 424)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListaDevice)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer1.Panel2.Controls.Add(Me._Testo_3)
        Me.SplitContainer1.Panel2MinSize = 120
        Me.SplitContainer1.Size = New System.Drawing.Size(485, 398)
        Me.SplitContainer1.SplitterDistance = 246
        Me.SplitContainer1.TabIndex = 1
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaDevice.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DeviceIndexColumn, Me.ValueColumn, Me.ELF, Me.DeviceDescription})
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Name = "ListaDevice"
        Me.ListaDevice.ReadOnly = True
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(483, 244)
        Me.ListaDevice.TabIndex = 11
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 113.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ExecuteCommand, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Tools, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(483, 146)
        Me.TableLayoutPanel2.TabIndex = 10
        '
        'ExecuteCommand
        '
        Me.ExecuteCommand.BackColor = System.Drawing.SystemColors.Control
        Me.ExecuteCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.ExecuteCommand.Enabled = False
        Me.ExecuteCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ExecuteCommand.Image = CType(resources.GetObject("ExecuteCommand.Image"), System.Drawing.Image)
        Me.ExecuteCommand.Location = New System.Drawing.Point(373, 3)
        Me.ExecuteCommand.Name = "ExecuteCommand"
        Me.ExecuteCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ExecuteCommand.Size = New System.Drawing.Size(107, 73)
        Me.ExecuteCommand.TabIndex = 3
        Me.ExecuteCommand.Tag = "CMD2"
        Me.ExecuteCommand.Text = "ESEGUI"
        Me.ExecuteCommand.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ExecuteCommand.UseVisualStyleBackColor = False
        '
        'Tools
        '
        Me.Tools.BackColor = System.Drawing.SystemColors.Window
        Me.Tools.Cursor = System.Windows.Forms.Cursors.Default
        Me.Tools.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tools.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Tools.Location = New System.Drawing.Point(3, 3)
        Me.Tools.Name = "Tools"
        Me.Tools.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Tools.Size = New System.Drawing.Size(364, 140)
        Me.Tools.TabIndex = 2
        '
        '_Testo_3
        '
        Me._Testo_3.AutoSize = True
        Me._Testo_3.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_3.Location = New System.Drawing.Point(3, 0)
        Me._Testo_3.Name = "_Testo_3"
        Me._Testo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_3.Size = New System.Drawing.Size(41, 13)
        Me._Testo_3.TabIndex = 8
        Me._Testo_3.Tag = "TEXT3"
        Me._Testo_3.Text = "TEXT3"
        '
        'DeviceIndexColumn
        '
        Me.DeviceIndexColumn.HeaderText = "ID"
        Me.DeviceIndexColumn.Name = "DeviceIndexColumn"
        Me.DeviceIndexColumn.ReadOnly = True
        Me.DeviceIndexColumn.Visible = False
        '
        'ValueColumn
        '
        Me.ValueColumn.HeaderText = "name"
        Me.ValueColumn.Name = "ValueColumn"
        Me.ValueColumn.ReadOnly = True
        '
        'ELF
        '
        Me.ELF.HeaderText = "ELF"
        Me.ELF.Name = "ELF"
        Me.ELF.ReadOnly = True
        '
        'DeviceDescription
        '
        Me.DeviceDescription.HeaderText = "description"
        Me.DeviceDescription.Name = "DeviceDescription"
        Me.DeviceDescription.ReadOnly = True
        '
        'frmCustomTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Info)
        Me.Name = "frmCustomTools"
        Me.Size = New System.Drawing.Size(491, 446)
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents ExecuteCommand As System.Windows.Forms.Button
    Public WithEvents Tools As System.Windows.Forms.ListBox
    Public WithEvents _Testo_3 As System.Windows.Forms.Label
    Friend WithEvents ListaDevice As System.Windows.Forms.DataGridView
    Friend WithEvents DeviceIndexColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ELF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceDescription As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
End Namespace
