Namespace ZenteVex
Partial Class frmReceive
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GridColumn1 = New DevComponents.DotNetBar.SuperGrid.GridColumn()
        Me.MainLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TopSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
        Me.PathContainer = New System.Windows.Forms.GroupBox()
        Me.LayoutPercorso = New System.Windows.Forms.TableLayoutPanel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.TreeDirectoryControl = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.indirizzo = New System.Windows.Forms.ComboBox()
        Me.LowContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.Executepanel = New System.Windows.Forms.Panel()
        Me.Read_MD5_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckMD5Command = New DevComponents.DotNetBar.ButtonX()
        Me.ReceiveCommand = New DevComponents.DotNetBar.ButtonX()
        Me.T4 = New System.Windows.Forms.Label()
        Me.ListePanel = New System.Windows.Forms.Panel()
        Me.ListeSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.DescriptorContainer = New System.Windows.Forms.GroupBox()
        Me.DescriptorsList = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ListaSourcetab = New System.Windows.Forms.CheckedListBox()
        Me.Progresso = New System.Windows.Forms.ProgressBar()
        Me.SfondoTestoStato = New System.Windows.Forms.Panel()
        Me.TestoStato = New System.Windows.Forms.Label()
        Me.info = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MyTimer = New System.Windows.Forms.Timer(Me._components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainLayOut.SuspendLayout()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        CType(Me.TopSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopSplitContainer.Panel1.SuspendLayout()
        Me.TopSplitContainer.Panel2.SuspendLayout()
        Me.TopSplitContainer.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PathContainer.SuspendLayout()
        Me.LayoutPercorso.SuspendLayout()
        Me.LowContainer.SuspendLayout()
        Me.Executepanel.SuspendLayout()
        Me.Read_MD5_Layout.SuspendLayout()
        Me.ListePanel.SuspendLayout()
        CType(Me.ListeSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListeSplitContainer.Panel1.SuspendLayout()
        Me.ListeSplitContainer.Panel2.SuspendLayout()
        Me.ListeSplitContainer.SuspendLayout()
        Me.DescriptorContainer.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SfondoTestoStato.SuspendLayout()
        Me.info.SuspendLayout()
        Me.SuspendLayout()
        'Column1
        Me.GridColumn1.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        Me.GridColumn1.Name = "Column1"
        'MainLayOut
        Me.MainLayOut.ColumnCount = 1
        Me.MainLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.Controls.Add(Me.MainSplitContainer, 0, 0)
        Me.MainLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayOut.Location = New System.Drawing.Point(0, 0)
        Me.MainLayOut.Name = "MainLayOut"
        Me.MainLayOut.RowCount = 2
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainLayOut.Size = New System.Drawing.Size(600, 400)
        Me.MainLayOut.TabIndex = 21
        'MainSplitContainer
        Me.MainSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(3, 3)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        Me.MainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        'MainSplitContainer.Panel1
        Me.MainSplitContainer.Panel1.Controls.Add(Me.TopSplitContainer)
        'MainSplitContainer.Panel2
        Me.MainSplitContainer.Panel2.Controls.Add(Me.LowContainer)
        Me.MainSplitContainer.Size = New System.Drawing.Size(594, 374)
        Me.MainSplitContainer.SplitterDistance = 187
        Me.MainSplitContainer.TabIndex = 15
        'TopSplitContainer
        Me.TopSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TopSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.TopSplitContainer.Name = "TopSplitContainer"
        'TopSplitContainer.Panel1
        Me.TopSplitContainer.Panel1.Controls.Add(Me.ListaDevice)
        'TopSplitContainer.Panel2
        Me.TopSplitContainer.Panel2.Controls.Add(Me.PathContainer)
        Me.TopSplitContainer.Size = New System.Drawing.Size(594, 187)
        Me.TopSplitContainer.SplitterDistance = 298
        Me.TopSplitContainer.TabIndex = 0
        'ListaDevice
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.ListaDevice.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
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
        Me.ListaDevice.Size = New System.Drawing.Size(296, 185)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 11
        'PathContainer
        Me.PathContainer.Controls.Add(Me.LayoutPercorso)
        Me.PathContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PathContainer.Location = New System.Drawing.Point(0, 0)
        Me.PathContainer.Name = "PathContainer"
        Me.PathContainer.Size = New System.Drawing.Size(290, 185)
        Me.PathContainer.TabIndex = 0
        Me.PathContainer.TabStop = False
        Me.PathContainer.Tag = "TEXT1"
        Me.PathContainer.Text = "sp"
        'LayoutPercorso
        Me.LayoutPercorso.ColumnCount = 1
        Me.LayoutPercorso.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.Controls.Add(Me.InfoLabel, 0, 2)
        Me.LayoutPercorso.Controls.Add(Me.TreeDirectoryControl, 0, 1)
        Me.LayoutPercorso.Controls.Add(Me.indirizzo, 0, 0)
        Me.LayoutPercorso.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPercorso.Location = New System.Drawing.Point(3, 16)
        Me.LayoutPercorso.Name = "LayoutPercorso"
        Me.LayoutPercorso.RowCount = 3
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.LayoutPercorso.Size = New System.Drawing.Size(284, 166)
        Me.LayoutPercorso.TabIndex = 13
        'InfoLabel
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.Info
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Location = New System.Drawing.Point(3, 141)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(278, 25)
        Me.InfoLabel.TabIndex = 5
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'TreeDirectoryControl
        Me.TreeDirectoryControl.BackColor = System.Drawing.Color.White
        Me.TreeDirectoryControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDirectoryControl.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.TreeDirectoryControl.ForeColor = System.Drawing.Color.Black
        Me.TreeDirectoryControl.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.TreeDirectoryControl.Location = New System.Drawing.Point(3, 28)
        Me.TreeDirectoryControl.Name = "TreeDirectoryControl"
        Me.TreeDirectoryControl.PrimaryGrid.AllowEdit = False
        Me.TreeDirectoryControl.PrimaryGrid.AllowNullCellMerge = False
        Me.TreeDirectoryControl.PrimaryGrid.ColumnHeader.Visible = False
        Me.TreeDirectoryControl.PrimaryGrid.Columns.Add(Me.GridColumn1)
        Me.TreeDirectoryControl.PrimaryGrid.EnableSelectionBuffering = False
        Me.TreeDirectoryControl.PrimaryGrid.EnterKeySelectsNextRow = False
        Me.TreeDirectoryControl.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.None
        Me.TreeDirectoryControl.PrimaryGrid.MultiSelect = False
        Me.TreeDirectoryControl.PrimaryGrid.ReadOnly = True
        Me.TreeDirectoryControl.PrimaryGrid.RowDoubleClickBehavior = DevComponents.DotNetBar.SuperGrid.RowDoubleClickBehavior.ExpandCollapse
        Me.TreeDirectoryControl.PrimaryGrid.RowDragBehavior = DevComponents.DotNetBar.SuperGrid.RowDragBehavior.None
        Me.TreeDirectoryControl.PrimaryGrid.ShowColumnHeader = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowRowHeaders = False
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeButtons = True
        Me.TreeDirectoryControl.PrimaryGrid.ShowTreeLines = True
        Me.TreeDirectoryControl.PrimaryGrid.UseAlternateColumnStyle = True
        Me.TreeDirectoryControl.Size = New System.Drawing.Size(278, 110)
        Me.TreeDirectoryControl.TabIndex = 4
        Me.TreeDirectoryControl.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Control
        'indirizzo
        Me.indirizzo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.indirizzo.Location = New System.Drawing.Point(3, 3)
        Me.indirizzo.Name = "indirizzo"
        Me.indirizzo.Size = New System.Drawing.Size(278, 21)
        Me.indirizzo.TabIndex = 2
        'LowContainer
        Me.LowContainer.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.LowContainer.ColumnCount = 2
        Me.LowContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LowContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 230.0!))
        Me.LowContainer.Controls.Add(Me.Executepanel, 1, 0)
        Me.LowContainer.Controls.Add(Me.ListePanel, 0, 0)
        Me.LowContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LowContainer.Location = New System.Drawing.Point(0, 0)
        Me.LowContainer.Name = "LowContainer"
        Me.LowContainer.RowCount = 1
        Me.LowContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LowContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.LowContainer.Size = New System.Drawing.Size(592, 181)
        Me.LowContainer.TabIndex = 0
        'Executepanel
        Me.Executepanel.Controls.Add(Me.Read_MD5_Layout)
        Me.Executepanel.Controls.Add(Me.T4)
        Me.Executepanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Executepanel.Location = New System.Drawing.Point(364, 4)
        Me.Executepanel.Name = "Executepanel"
        Me.Executepanel.Size = New System.Drawing.Size(224, 173)
        Me.Executepanel.TabIndex = 1
        'Read_MD5_Layout
        Me.Read_MD5_Layout.ColumnCount = 1
        Me.Read_MD5_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Read_MD5_Layout.Controls.Add(Me.CheckMD5Command, 0, 1)
        Me.Read_MD5_Layout.Controls.Add(Me.ReceiveCommand, 0, 0)
        Me.Read_MD5_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Read_MD5_Layout.Location = New System.Drawing.Point(0, 0)
        Me.Read_MD5_Layout.Name = "Read_MD5_Layout"
        Me.Read_MD5_Layout.RowCount = 2
        Me.Read_MD5_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Read_MD5_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.Read_MD5_Layout.Size = New System.Drawing.Size(224, 173)
        Me.Read_MD5_Layout.TabIndex = 17
        'CheckMD5Command
        Me.CheckMD5Command.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.CheckMD5Command.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.CheckMD5Command.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckMD5Command.Location = New System.Drawing.Point(3, 126)
        Me.CheckMD5Command.Name = "CheckMD5Command"
        Me.CheckMD5Command.Size = New System.Drawing.Size(218, 44)
        Me.CheckMD5Command.TabIndex = 7
        Me.CheckMD5Command.Tag = "CMD2"
        Me.CheckMD5Command.Text = "CMD2"
        'ReceiveCommand
        Me.ReceiveCommand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ReceiveCommand.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.ReceiveCommand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReceiveCommand.Location = New System.Drawing.Point(3, 3)
        Me.ReceiveCommand.Name = "ReceiveCommand"
        Me.ReceiveCommand.Size = New System.Drawing.Size(218, 117)
        Me.ReceiveCommand.TabIndex = 6
        Me.ReceiveCommand.Tag = "CMD1"
        Me.ReceiveCommand.Text = "CMD1"
        'T4
        Me.T4.AutoSize = True
        Me.T4.Location = New System.Drawing.Point(29, 79)
        Me.T4.Name = "T4"
        Me.T4.Size = New System.Drawing.Size(41, 13)
        Me.T4.TabIndex = 16
        Me.T4.Tag = "TEXT4"
        Me.T4.Text = "TEXT4"
        Me.T4.Visible = False
        'ListePanel
        Me.ListePanel.Controls.Add(Me.ListeSplitContainer)
        Me.ListePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListePanel.Location = New System.Drawing.Point(4, 4)
        Me.ListePanel.Name = "ListePanel"
        Me.ListePanel.Size = New System.Drawing.Size(353, 173)
        Me.ListePanel.TabIndex = 0
        'ListeSplitContainer
        Me.ListeSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListeSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListeSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ListeSplitContainer.Name = "ListeSplitContainer"
        'ListeSplitContainer.Panel1
        Me.ListeSplitContainer.Panel1.Controls.Add(Me.DescriptorContainer)
        'ListeSplitContainer.Panel2
        Me.ListeSplitContainer.Panel2.Controls.Add(Me.GroupBox1)
        Me.ListeSplitContainer.Size = New System.Drawing.Size(353, 173)
        Me.ListeSplitContainer.SplitterDistance = 122
        Me.ListeSplitContainer.TabIndex = 0
        'DescriptorContainer
        Me.DescriptorContainer.Controls.Add(Me.DescriptorsList)
        Me.DescriptorContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorContainer.Location = New System.Drawing.Point(0, 0)
        Me.DescriptorContainer.Name = "DescriptorContainer"
        Me.DescriptorContainer.Size = New System.Drawing.Size(120, 171)
        Me.DescriptorContainer.TabIndex = 5
        Me.DescriptorContainer.TabStop = False
        Me.DescriptorContainer.Tag = "TEXT3"
        Me.DescriptorContainer.Text = "sd"
        'DescriptorsList
        Me.DescriptorsList.CheckOnClick = True
        Me.DescriptorsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorsList.FormattingEnabled = True
        Me.DescriptorsList.Location = New System.Drawing.Point(3, 16)
        Me.DescriptorsList.Name = "DescriptorsList"
        Me.DescriptorsList.Size = New System.Drawing.Size(114, 152)
        Me.DescriptorsList.TabIndex = 4
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.ListaSourcetab)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(225, 171)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "TEXT2"
        Me.GroupBox1.Text = "ssc"
        'ListaSourcetab
        Me.ListaSourcetab.CheckOnClick = True
        Me.ListaSourcetab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaSourcetab.FormattingEnabled = True
        Me.ListaSourcetab.Location = New System.Drawing.Point(3, 16)
        Me.ListaSourcetab.Name = "ListaSourcetab"
        Me.ListaSourcetab.Size = New System.Drawing.Size(219, 152)
        Me.ListaSourcetab.TabIndex = 5
        'Progresso
        Me.Progresso.Location = New System.Drawing.Point(693, 301)
        Me.Progresso.Name = "Progresso"
        Me.Progresso.Size = New System.Drawing.Size(113, 21)
        Me.Progresso.TabIndex = 23
        Me.Progresso.Visible = False
        'SfondoTestoStato
        Me.SfondoTestoStato.BackColor = System.Drawing.Color.White
        Me.SfondoTestoStato.Controls.Add(Me.TestoStato)
        Me.SfondoTestoStato.Cursor = System.Windows.Forms.Cursors.Default
        Me.SfondoTestoStato.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SfondoTestoStato.Location = New System.Drawing.Point(685, 258)
        Me.SfondoTestoStato.Name = "SfondoTestoStato"
        Me.SfondoTestoStato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SfondoTestoStato.Size = New System.Drawing.Size(185, 37)
        Me.SfondoTestoStato.TabIndex = 22
        Me.SfondoTestoStato.Text = "SfondoTestoStato"
        Me.SfondoTestoStato.Visible = False
        'TestoStato
        Me.TestoStato.AutoSize = True
        Me.TestoStato.BackColor = System.Drawing.Color.White
        Me.TestoStato.Cursor = System.Windows.Forms.Cursors.Default
        Me.TestoStato.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TestoStato.Location = New System.Drawing.Point(62, 14)
        Me.TestoStato.Name = "TestoStato"
        Me.TestoStato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TestoStato.Size = New System.Drawing.Size(59, 13)
        Me.TestoStato.TabIndex = 13
        Me.TestoStato.Text = "TestoStato"
        Me.TestoStato.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.TestoStato.Visible = False
        'info
        Me.info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.info.Location = New System.Drawing.Point(0, 378)
        Me.info.Name = "info"
        Me.info.ShowItemToolTips = True
        Me.info.Size = New System.Drawing.Size(600, 22)
        Me.info.SizingGrip = False
        Me.info.TabIndex = 24
        Me.info.Text = "StatusStrip1"
        'ToolStripStatusLabel1
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        'Timer1
        Me.MyTimer.Interval = 2500
        'frmReceive
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.info)
        Me.Controls.Add(Me.Progresso)
        Me.Controls.Add(Me.SfondoTestoStato)
        Me.Controls.Add(Me.MainLayOut)
        Me.Name = "frmReceive"
        Me.Size = New System.Drawing.Size(600, 400)
        Me.MainLayOut.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.TopSplitContainer.Panel1.ResumeLayout(False)
        Me.TopSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.TopSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopSplitContainer.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PathContainer.ResumeLayout(False)
        Me.LayoutPercorso.ResumeLayout(False)
        Me.LayoutPercorso.PerformLayout()
        Me.LowContainer.ResumeLayout(False)
        Me.Executepanel.ResumeLayout(False)
        Me.Executepanel.PerformLayout()
        Me.Read_MD5_Layout.ResumeLayout(False)
        Me.ListePanel.ResumeLayout(False)
        Me.ListeSplitContainer.Panel1.ResumeLayout(False)
        Me.ListeSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.ListeSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListeSplitContainer.ResumeLayout(False)
        Me.DescriptorContainer.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.SfondoTestoStato.ResumeLayout(False)
        Me.SfondoTestoStato.PerformLayout()
        Me.info.ResumeLayout(False)
        Me.info.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents TopSplitContainer As System.Windows.Forms.SplitContainer
    Public WithEvents Progresso As System.Windows.Forms.ProgressBar
    Public WithEvents SfondoTestoStato As System.Windows.Forms.Panel
    Public WithEvents TestoStato As System.Windows.Forms.Label

End Class
End Namespace
