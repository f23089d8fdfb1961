Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMemoryDownload
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView
        Me.Info = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ok = New System.Windows.Forms.Label
        Me.no = New System.Windows.Forms.Label
        Me.wait = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.DownloadCommand = New System.Windows.Forms.Button
        Me.Tipi = New System.Windows.Forms.ListBox
        Me._Testo_3 = New System.Windows.Forms.Label
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Info.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle3
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ListaDevice.ImageList = Nothing
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListaDevice.MultiSelect = False
        Me.ListaDevice.Name = "ListaDevice"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(740, 355)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 10
        '
        'Info
        '
        Me.Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.Info.Location = New System.Drawing.Point(0, 593)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.Info.ShowItemToolTips = True
        Me.Info.Size = New System.Drawing.Size(750, 22)
        Me.Info.SizingGrip = False
        Me.Info.TabIndex = 12
        Me.Info.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'MyTimer
        '
        Me.MyTimer.Interval = 2500
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ok)
        Me.Panel1.Controls.Add(Me.no)
        Me.Panel1.Controls.Add(Me.wait)
        Me.Panel1.Location = New System.Drawing.Point(844, 125)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(741, 58)
        Me.Panel1.TabIndex = 13
        Me.Panel1.Visible = False
        '
        'ok
        '
        Me.ok.BackColor = System.Drawing.SystemColors.Control
        Me.ok.Cursor = System.Windows.Forms.Cursors.Default
        Me.ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ok.Location = New System.Drawing.Point(4, 11)
        Me.ok.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ok.Name = "ok"
        Me.ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ok.Size = New System.Drawing.Size(50, 26)
        Me.ok.TabIndex = 4
        Me.ok.Tag = "TEXT30"
        Me.ok.Text = "ok(30)"
        Me.ok.Visible = False
        '
        'no
        '
        Me.no.BackColor = System.Drawing.SystemColors.Control
        Me.no.Cursor = System.Windows.Forms.Cursors.Default
        Me.no.ForeColor = System.Drawing.SystemColors.ControlText
        Me.no.Location = New System.Drawing.Point(117, 11)
        Me.no.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.no.Name = "no"
        Me.no.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.no.Size = New System.Drawing.Size(50, 26)
        Me.no.TabIndex = 5
        Me.no.Tag = "TEXT31"
        Me.no.Text = "no(31)"
        Me.no.Visible = False
        '
        'wait
        '
        Me.wait.BackColor = System.Drawing.SystemColors.Control
        Me.wait.Cursor = System.Windows.Forms.Cursors.Default
        Me.wait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.wait.Location = New System.Drawing.Point(243, 11)
        Me.wait.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.wait.Name = "wait"
        Me.wait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.wait.Size = New System.Drawing.Size(62, 26)
        Me.wait.TabIndex = 6
        Me.wait.Tag = "TEXT32"
        Me.wait.Text = "wait(32)"
        Me.wait.Visible = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(750, 615)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(4, 5)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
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
        Me.SplitContainer1.Size = New System.Drawing.Size(742, 574)
        Me.SplitContainer1.SplitterDistance = 357
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.DownloadCommand, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Tipi, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(740, 209)
        Me.TableLayoutPanel2.TabIndex = 10
        '
        'DownloadCommand
        '
        Me.DownloadCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadCommand.BackColor = System.Drawing.SystemColors.Control
        Me.DownloadCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.DownloadCommand.Enabled = False
        Me.DownloadCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DownloadCommand.Image = My.Resources.Resources.downloadTr
        Me.DownloadCommand.Location = New System.Drawing.Point(576, 5)
        Me.DownloadCommand.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DownloadCommand.Name = "DownloadCommand"
        Me.DownloadCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DownloadCommand.Size = New System.Drawing.Size(160, 106)
        Me.DownloadCommand.TabIndex = 3
        Me.DownloadCommand.Tag = "CMD2"
        Me.DownloadCommand.Text = "SCARICA"
        Me.DownloadCommand.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.DownloadCommand.UseVisualStyleBackColor = False
        '
        'Tipi
        '
        Me.Tipi.BackColor = System.Drawing.SystemColors.Window
        Me.Tipi.Cursor = System.Windows.Forms.Cursors.Default
        Me.Tipi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tipi.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Tipi.ItemHeight = 20
        Me.Tipi.Location = New System.Drawing.Point(4, 5)
        Me.Tipi.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tipi.Name = "Tipi"
        Me.Tipi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Tipi.Size = New System.Drawing.Size(562, 199)
        Me.Tipi.TabIndex = 2
        '
        '_Testo_3
        '
        Me._Testo_3.AutoSize = True
        Me._Testo_3.BackColor = System.Drawing.SystemColors.Control
        Me._Testo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._Testo_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Testo_3.Location = New System.Drawing.Point(4, 0)
        Me._Testo_3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me._Testo_3.Name = "_Testo_3"
        Me._Testo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Testo_3.Size = New System.Drawing.Size(58, 20)
        Me._Testo_3.TabIndex = 8
        Me._Testo_3.Tag = "TEXT3"
        Me._Testo_3.Text = "TEXT3"
        '
        'frmMemoryDownload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Info)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmMemoryDownload"
        Me.Size = New System.Drawing.Size(750, 615)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Public WithEvents ok As System.Windows.Forms.Label
    Public WithEvents no As System.Windows.Forms.Label
    Public WithEvents wait As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents DownloadCommand As System.Windows.Forms.Button
    Public WithEvents Tipi As System.Windows.Forms.ListBox
    Public WithEvents _Testo_3 As System.Windows.Forms.Label
End Class
End Namespace
