Namespace ZenteVex
    Partial Class frmTrasTable
        Inherits System.Windows.Forms.UserControl

        'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
        'Può essere modificata in Progettazione Windows Form.  
        'Non modificarla nell'editor del codice.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me._components = New System.ComponentModel.Container()
            Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Me.GridColumn1 = New DevComponents.DotNetBar.SuperGrid.GridColumn()
            Me.MyTimer = New System.Windows.Forms.Timer(Me._components)
            Me.MainContainer = New System.Windows.Forms.SplitContainer()
            Me.SplitFiles = New System.Windows.Forms.SplitContainer()
            Me.GroupBox2 = New System.Windows.Forms.GroupBox()
            Me.LayoutPercorso = New System.Windows.Forms.TableLayoutPanel()
            Me.indirizzo = New System.Windows.Forms.ComboBox()
            Me.TreeDirectoryControl = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
            Me.InfoLabel = New System.Windows.Forms.Label()
            Me.BinariETabelleSplitContainer = New System.Windows.Forms.SplitContainer()
            Me.GroupBoxFirmware = New System.Windows.Forms.GroupBox()
            Me.ContenitoreBinari = New System.Windows.Forms.TableLayoutPanel()
            Me.ComandiBInari = New System.Windows.Forms.Panel()
            Me.ComandiBINLayout = New System.Windows.Forms.TableLayoutPanel()
            Me.TrasmettiFirmware = New DevComponents.DotNetBar.ButtonX()
            Me.TrasmettiEntrambi = New DevComponents.DotNetBar.ButtonX()
            Me.SalvaSRecord_B = New DevComponents.DotNetBar.ButtonX()
            Me.SalvaBinNk = New DevComponents.DotNetBar.ButtonX()
            Me.TrasmettiBinario = New DevComponents.DotNetBar.ButtonX()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.ListaBin = New System.Windows.Forms.DataGridView()
            Me.CalibrationSplitContainer = New System.Windows.Forms.SplitContainer()
            Me.GroupBoxCalibrazioniPrincipali = New System.Windows.Forms.GroupBox()
            Me.ContenitoreTabelle = New System.Windows.Forms.TableLayoutPanel()
            Me.ComandiTabelle = New System.Windows.Forms.Panel()
            Me.ComandiTabLayout = New System.Windows.Forms.TableLayoutPanel()
            Me.SendMainCalibration = New DevComponents.DotNetBar.ButtonX()
            Me.SaveMainCalibrationSRecord = New DevComponents.DotNetBar.ButtonX()
            Me.SaveMainCalibrationNK = New DevComponents.DotNetBar.ButtonX()
            Me.TabelleEDestinazioni = New System.Windows.Forms.SplitContainer()
            Me.MainCalibrationList = New System.Windows.Forms.DataGridView()
            Me.GroupBoxListaDestTab = New System.Windows.Forms.GroupBox()
            Me.ListaDestTab = New System.Windows.Forms.CheckedListBox()
            Me.GroupBoxCalibrazioniDiConfigurazione = New System.Windows.Forms.GroupBox()
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
            Me.SetupCalibrationList = New System.Windows.Forms.DataGridView()
            Me.ComandiSetupTab = New System.Windows.Forms.Panel()
            Me.ComandiSetupTabLayout = New System.Windows.Forms.TableLayoutPanel()
            Me.SendSetupCalibration = New DevComponents.DotNetBar.ButtonX()
            Me.SaveSetupCalibrationSRecord = New DevComponents.DotNetBar.ButtonX()
            Me.SaveSetupCalibrationNK = New DevComponents.DotNetBar.ButtonX()
            Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
            Me.info = New System.Windows.Forms.StatusStrip()
            Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.EncryptionKeyTimer = New System.Windows.Forms.Timer(Me._components)
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
            Me.ListaDevice = New AdvancedDataGridView.TreeGridView()
            CType(Me.MainContainer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.MainContainer.Panel1.SuspendLayout()
            Me.MainContainer.Panel2.SuspendLayout()
            Me.MainContainer.SuspendLayout()
            CType(Me.SplitFiles, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SplitFiles.Panel1.SuspendLayout()
            Me.SplitFiles.Panel2.SuspendLayout()
            Me.SplitFiles.SuspendLayout()
            Me.GroupBox2.SuspendLayout()
            Me.LayoutPercorso.SuspendLayout()
            CType(Me.BinariETabelleSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.BinariETabelleSplitContainer.Panel1.SuspendLayout()
            Me.BinariETabelleSplitContainer.Panel2.SuspendLayout()
            Me.BinariETabelleSplitContainer.SuspendLayout()
            Me.GroupBoxFirmware.SuspendLayout()
            Me.ContenitoreBinari.SuspendLayout()
            Me.ComandiBInari.SuspendLayout()
            Me.ComandiBINLayout.SuspendLayout()
            Me.Panel1.SuspendLayout()
            CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.CalibrationSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.CalibrationSplitContainer.Panel1.SuspendLayout()
            Me.CalibrationSplitContainer.Panel2.SuspendLayout()
            Me.CalibrationSplitContainer.SuspendLayout()
            Me.GroupBoxCalibrazioniPrincipali.SuspendLayout()
            Me.ContenitoreTabelle.SuspendLayout()
            Me.ComandiTabelle.SuspendLayout()
            Me.ComandiTabLayout.SuspendLayout()
            CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.TabelleEDestinazioni.Panel1.SuspendLayout()
            Me.TabelleEDestinazioni.Panel2.SuspendLayout()
            Me.TabelleEDestinazioni.SuspendLayout()
            CType(Me.MainCalibrationList, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupBoxListaDestTab.SuspendLayout()
            Me.GroupBoxCalibrazioniDiConfigurazione.SuspendLayout()
            Me.TableLayoutPanel1.SuspendLayout()
            CType(Me.SetupCalibrationList, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.ComandiSetupTab.SuspendLayout()
            Me.ComandiSetupTabLayout.SuspendLayout()
            Me.MainLayout.SuspendLayout()
            Me.info.SuspendLayout()
            CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            'Column1
            Me.GridColumn1.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
            Me.GridColumn1.Name = "Column1"
            'MyTimer
            Me.MyTimer.Interval = 2500
            'MainContainer
            Me.MainContainer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.MainContainer.Location = New System.Drawing.Point(3, 3)
            Me.MainContainer.Name = "MainContainer"
            Me.MainContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
            'MainContainer.Panel1
            Me.MainContainer.Panel1.Controls.Add(Me.ListaDevice)
            'MainContainer.Panel2
            Me.MainContainer.Panel2.Controls.Add(Me.SplitFiles)
            Me.MainContainer.Size = New System.Drawing.Size(594, 474)
            Me.MainContainer.SplitterDistance = 79
            Me.MainContainer.TabIndex = 14
            'SplitFiles
            Me.SplitFiles.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SplitFiles.Location = New System.Drawing.Point(0, 0)
            Me.SplitFiles.Name = "SplitFiles"
            'SplitFiles.Panel1
            Me.SplitFiles.Panel1.Controls.Add(Me.GroupBox2)
            'SplitFiles.Panel2
            Me.SplitFiles.Panel2.Controls.Add(Me.BinariETabelleSplitContainer)
            Me.SplitFiles.Size = New System.Drawing.Size(594, 391)
            Me.SplitFiles.SplitterDistance = 195
            Me.SplitFiles.TabIndex = 2
            'GroupBox2
            Me.GroupBox2.Controls.Add(Me.LayoutPercorso)
            Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Size = New System.Drawing.Size(195, 391)
            Me.GroupBox2.TabIndex = 0
            Me.GroupBox2.TabStop = False
            Me.GroupBox2.Tag = "TEXT1"
            Me.GroupBox2.Text = "percorso"
            'LayoutPercorso
            Me.LayoutPercorso.ColumnCount = 1
            Me.LayoutPercorso.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.LayoutPercorso.Controls.Add(Me.indirizzo, 0, 0)
            Me.LayoutPercorso.Controls.Add(Me.TreeDirectoryControl, 0, 1)
            Me.LayoutPercorso.Controls.Add(Me.InfoLabel, 0, 2)
            Me.LayoutPercorso.Dock = System.Windows.Forms.DockStyle.Fill
            Me.LayoutPercorso.Location = New System.Drawing.Point(3, 16)
            Me.LayoutPercorso.Name = "LayoutPercorso"
            Me.LayoutPercorso.RowCount = 3
            Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
            Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.LayoutPercorso.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
            Me.LayoutPercorso.Size = New System.Drawing.Size(189, 372)
            Me.LayoutPercorso.TabIndex = 0
            'indirizzo
            Me.indirizzo.Dock = System.Windows.Forms.DockStyle.Fill
            Me.indirizzo.Location = New System.Drawing.Point(3, 3)
            Me.indirizzo.Name = "indirizzo"
            Me.indirizzo.Size = New System.Drawing.Size(183, 21)
            Me.indirizzo.TabIndex = 2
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
            Me.TreeDirectoryControl.PrimaryGrid.KeyboardEditMode = DevComponents.DotNetBar.SuperGrid.KeyboardEditMode.None
            Me.TreeDirectoryControl.PrimaryGrid.MultiSelect = False
            Me.TreeDirectoryControl.PrimaryGrid.ReadOnly = True
            Me.TreeDirectoryControl.PrimaryGrid.RowDoubleClickBehavior = DevComponents.DotNetBar.SuperGrid.RowDoubleClickBehavior.ExpandCollapse
            Me.TreeDirectoryControl.PrimaryGrid.RowDragBehavior = DevComponents.DotNetBar.SuperGrid.RowDragBehavior.None
            Me.TreeDirectoryControl.PrimaryGrid.ShowColumnHeader = False
            Me.TreeDirectoryControl.PrimaryGrid.ShowRowHeaders = False
            Me.TreeDirectoryControl.PrimaryGrid.ShowTreeButtons = True
            Me.TreeDirectoryControl.PrimaryGrid.ShowTreeLines = True
            Me.TreeDirectoryControl.PrimaryGrid.UseAlternateRowStyle = True
            Me.TreeDirectoryControl.Size = New System.Drawing.Size(183, 316)
            Me.TreeDirectoryControl.TabIndex = 3
            Me.TreeDirectoryControl.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Row
            'InfoLabel
            Me.InfoLabel.AutoSize = True
            Me.InfoLabel.BackColor = System.Drawing.SystemColors.Info
            Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.InfoLabel.Location = New System.Drawing.Point(3, 347)
            Me.InfoLabel.Name = "InfoLabel"
            Me.InfoLabel.Size = New System.Drawing.Size(183, 25)
            Me.InfoLabel.TabIndex = 4
            Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            'BinariETabelleSplitContainer
            Me.BinariETabelleSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.BinariETabelleSplitContainer.Location = New System.Drawing.Point(0, 0)
            Me.BinariETabelleSplitContainer.Name = "BinariETabelleSplitContainer"
            Me.BinariETabelleSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
            'BinariETabelleSplitContainer.Panel1
            Me.BinariETabelleSplitContainer.Panel1.Controls.Add(Me.GroupBoxFirmware)
            Me.BinariETabelleSplitContainer.Panel1MinSize = 125
            'BinariETabelleSplitContainer.Panel2
            Me.BinariETabelleSplitContainer.Panel2.Controls.Add(Me.CalibrationSplitContainer)
            Me.BinariETabelleSplitContainer.Size = New System.Drawing.Size(395, 391)
            Me.BinariETabelleSplitContainer.SplitterDistance = 125
            Me.BinariETabelleSplitContainer.TabIndex = 0
            'GroupBoxFirmware
            Me.GroupBoxFirmware.Controls.Add(Me.ContenitoreBinari)
            Me.GroupBoxFirmware.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBoxFirmware.Location = New System.Drawing.Point(0, 0)
            Me.GroupBoxFirmware.Name = "GroupBoxFirmware"
            Me.GroupBoxFirmware.Size = New System.Drawing.Size(395, 125)
            Me.GroupBoxFirmware.TabIndex = 0
            Me.GroupBoxFirmware.TabStop = False
            Me.GroupBoxFirmware.Tag = "TEXT2"
            Me.GroupBoxFirmware.Text = "firmware"
            'ContenitoreBinari
            Me.ContenitoreBinari.ColumnCount = 2
            Me.ContenitoreBinari.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ContenitoreBinari.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
            Me.ContenitoreBinari.Controls.Add(Me.ComandiBInari, 1, 0)
            Me.ContenitoreBinari.Controls.Add(Me.Panel1, 0, 0)
            Me.ContenitoreBinari.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ContenitoreBinari.Location = New System.Drawing.Point(3, 16)
            Me.ContenitoreBinari.Name = "ContenitoreBinari"
            Me.ContenitoreBinari.RowCount = 1
            Me.ContenitoreBinari.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ContenitoreBinari.Size = New System.Drawing.Size(389, 106)
            Me.ContenitoreBinari.TabIndex = 0
            'ComandiBInari
            Me.ComandiBInari.Controls.Add(Me.ComandiBINLayout)
            Me.ComandiBInari.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiBInari.Location = New System.Drawing.Point(209, 3)
            Me.ComandiBInari.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
            Me.ComandiBInari.Name = "ComandiBInari"
            Me.ComandiBInari.Size = New System.Drawing.Size(180, 100)
            Me.ComandiBInari.TabIndex = 1
            'ComandiBINLayout
            Me.ComandiBINLayout.ColumnCount = 1
            Me.ComandiBINLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ComandiBINLayout.Controls.Add(Me.TrasmettiFirmware, 0, 0)
            Me.ComandiBINLayout.Controls.Add(Me.TrasmettiEntrambi, 0, 2)
            Me.ComandiBINLayout.Controls.Add(Me.SalvaSRecord_B, 0, 4)
            Me.ComandiBINLayout.Controls.Add(Me.SalvaBinNk, 0, 3)
            Me.ComandiBINLayout.Controls.Add(Me.TrasmettiBinario, 0, 1)
            Me.ComandiBINLayout.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiBINLayout.Location = New System.Drawing.Point(0, 0)
            Me.ComandiBINLayout.Margin = New System.Windows.Forms.Padding(0)
            Me.ComandiBINLayout.Name = "ComandiBINLayout"
            Me.ComandiBINLayout.RowCount = 5
            Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
            Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
            Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
            Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
            Me.ComandiBINLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
            Me.ComandiBINLayout.Size = New System.Drawing.Size(180, 100)
            Me.ComandiBINLayout.TabIndex = 5
            'TrasmettiFirmware
            Me.TrasmettiFirmware.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.TrasmettiFirmware.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.TrasmettiFirmware.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TrasmettiFirmware.Location = New System.Drawing.Point(0, 0)
            Me.TrasmettiFirmware.Margin = New System.Windows.Forms.Padding(0)
            Me.TrasmettiFirmware.Name = "TrasmettiFirmware"
            Me.TrasmettiFirmware.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlF1)
            Me.TrasmettiFirmware.Size = New System.Drawing.Size(180, 20)
            Me.TrasmettiFirmware.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2010
            Me.TrasmettiFirmware.TabIndex = 0
            Me.TrasmettiFirmware.Tag = "CMD0"
            Me.TrasmettiFirmware.Text = "TrasmettiFirmware"
            'TrasmettiEntrambi
            Me.TrasmettiEntrambi.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.TrasmettiEntrambi.BackColor = System.Drawing.SystemColors.Control
            Me.TrasmettiEntrambi.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.TrasmettiEntrambi.Cursor = System.Windows.Forms.Cursors.Default
            Me.TrasmettiEntrambi.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TrasmettiEntrambi.Location = New System.Drawing.Point(0, 40)
            Me.TrasmettiEntrambi.Margin = New System.Windows.Forms.Padding(0)
            Me.TrasmettiEntrambi.Name = "TrasmettiEntrambi"
            Me.TrasmettiEntrambi.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.TrasmettiEntrambi.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlF3)
            Me.TrasmettiEntrambi.Size = New System.Drawing.Size(180, 20)
            Me.TrasmettiEntrambi.TabIndex = 2
            Me.TrasmettiEntrambi.Tag = "CMD2"
            Me.TrasmettiEntrambi.Text = "TrasmettiBinMap"
            'SalvaSRecord_B
            Me.SalvaSRecord_B.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SalvaSRecord_B.BackColor = System.Drawing.SystemColors.Control
            Me.SalvaSRecord_B.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SalvaSRecord_B.Cursor = System.Windows.Forms.Cursors.Default
            Me.SalvaSRecord_B.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SalvaSRecord_B.Location = New System.Drawing.Point(0, 80)
            Me.SalvaSRecord_B.Margin = New System.Windows.Forms.Padding(0)
            Me.SalvaSRecord_B.Name = "SalvaSRecord_B"
            Me.SalvaSRecord_B.Size = New System.Drawing.Size(180, 20)
            Me.SalvaSRecord_B.TabIndex = 4
            Me.SalvaSRecord_B.Tag = "CMD7"
            Me.SalvaSRecord_B.Text = "srb"
            Me.SalvaSRecord_B.Visible = False
            'SalvaBinNk
            Me.SalvaBinNk.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SalvaBinNk.BackColor = System.Drawing.SystemColors.Control
            Me.SalvaBinNk.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SalvaBinNk.Cursor = System.Windows.Forms.Cursors.Default
            Me.SalvaBinNk.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SalvaBinNk.Location = New System.Drawing.Point(0, 60)
            Me.SalvaBinNk.Margin = New System.Windows.Forms.Padding(0)
            Me.SalvaBinNk.Name = "SalvaBinNk"
            Me.SalvaBinNk.Size = New System.Drawing.Size(180, 20)
            Me.SalvaBinNk.TabIndex = 3
            Me.SalvaBinNk.Tag = "CMD4"
            Me.SalvaBinNk.Text = "SalvaBinNk"
            Me.SalvaBinNk.Visible = False
            'TrasmettiBinario
            Me.TrasmettiBinario.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.TrasmettiBinario.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.TrasmettiBinario.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TrasmettiBinario.Location = New System.Drawing.Point(0, 20)
            Me.TrasmettiBinario.Margin = New System.Windows.Forms.Padding(0)
            Me.TrasmettiBinario.Name = "TrasmettiBinario"
            Me.TrasmettiBinario.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlF2)
            Me.TrasmettiBinario.Size = New System.Drawing.Size(180, 20)
            Me.TrasmettiBinario.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2010
            Me.TrasmettiBinario.TabIndex = 1
            Me.TrasmettiBinario.Tag = "CMD6"
            Me.TrasmettiBinario.Text = "TrasmettiBinario"
            'Panel1
            Me.Panel1.Controls.Add(Me.ListaBin)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel1.Location = New System.Drawing.Point(3, 3)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(203, 100)
            Me.Panel1.TabIndex = 0
            'ListaBin
            Me.ListaBin.AllowUserToAddRows = False
            Me.ListaBin.AllowUserToDeleteRows = False
            Me.ListaBin.AllowUserToResizeRows = False
            Me.ListaBin.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            Me.ListaBin.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
            Me.ListaBin.BackgroundColor = System.Drawing.Color.White
            Me.ListaBin.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.ListaBin.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ListaBin.Location = New System.Drawing.Point(0, 0)
            Me.ListaBin.Name = "ListaBin"
            Me.ListaBin.ReadOnly = True
            Me.ListaBin.RowHeadersVisible = False
            Me.ListaBin.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            Me.ListaBin.Size = New System.Drawing.Size(203, 100)
            Me.ListaBin.StandardTab = True
            Me.ListaBin.TabIndex = 0
            Me.ListaBin.Tag = "MI_BinaryFiles_T"
            'CalibrationSplitContainer
            Me.CalibrationSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
            Me.CalibrationSplitContainer.Location = New System.Drawing.Point(0, 0)
            Me.CalibrationSplitContainer.Name = "CalibrationSplitContainer"
            Me.CalibrationSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
            'CalibrationSplitContainer.Panel1
            Me.CalibrationSplitContainer.Panel1.Controls.Add(Me.GroupBoxCalibrazioniPrincipali)
            'CalibrationSplitContainer.Panel2
            Me.CalibrationSplitContainer.Panel2.Controls.Add(Me.GroupBoxCalibrazioniDiConfigurazione)
            Me.CalibrationSplitContainer.Size = New System.Drawing.Size(395, 262)
            Me.CalibrationSplitContainer.SplitterDistance = 155
            Me.CalibrationSplitContainer.TabIndex = 1
            'GroupBoxCalibrazioniPrincipali
            Me.GroupBoxCalibrazioniPrincipali.Controls.Add(Me.ContenitoreTabelle)
            Me.GroupBoxCalibrazioniPrincipali.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBoxCalibrazioniPrincipali.Location = New System.Drawing.Point(0, 0)
            Me.GroupBoxCalibrazioniPrincipali.Name = "GroupBoxCalibrazioniPrincipali"
            Me.GroupBoxCalibrazioniPrincipali.Size = New System.Drawing.Size(395, 155)
            Me.GroupBoxCalibrazioniPrincipali.TabIndex = 0
            Me.GroupBoxCalibrazioniPrincipali.TabStop = False
            Me.GroupBoxCalibrazioniPrincipali.Tag = "TEXT3"
            Me.GroupBoxCalibrazioniPrincipali.Text = "calibrazioni"
            'ContenitoreTabelle
            Me.ContenitoreTabelle.ColumnCount = 2
            Me.ContenitoreTabelle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ContenitoreTabelle.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
            Me.ContenitoreTabelle.Controls.Add(Me.ComandiTabelle, 1, 0)
            Me.ContenitoreTabelle.Controls.Add(Me.TabelleEDestinazioni, 0, 0)
            Me.ContenitoreTabelle.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ContenitoreTabelle.Location = New System.Drawing.Point(3, 16)
            Me.ContenitoreTabelle.Name = "ContenitoreTabelle"
            Me.ContenitoreTabelle.RowCount = 1
            Me.ContenitoreTabelle.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ContenitoreTabelle.Size = New System.Drawing.Size(389, 136)
            Me.ContenitoreTabelle.TabIndex = 0
            'ComandiTabelle
            Me.ComandiTabelle.Controls.Add(Me.ComandiTabLayout)
            Me.ComandiTabelle.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiTabelle.Location = New System.Drawing.Point(209, 3)
            Me.ComandiTabelle.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
            Me.ComandiTabelle.Name = "ComandiTabelle"
            Me.ComandiTabelle.Size = New System.Drawing.Size(180, 130)
            Me.ComandiTabelle.TabIndex = 1
            'ComandiTabLayout
            Me.ComandiTabLayout.ColumnCount = 1
            Me.ComandiTabLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ComandiTabLayout.Controls.Add(Me.SendMainCalibration, 0, 0)
            Me.ComandiTabLayout.Controls.Add(Me.SaveMainCalibrationSRecord, 0, 2)
            Me.ComandiTabLayout.Controls.Add(Me.SaveMainCalibrationNK, 0, 1)
            Me.ComandiTabLayout.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiTabLayout.Location = New System.Drawing.Point(0, 0)
            Me.ComandiTabLayout.Name = "ComandiTabLayout"
            Me.ComandiTabLayout.RowCount = 3
            Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiTabLayout.Size = New System.Drawing.Size(180, 130)
            Me.ComandiTabLayout.TabIndex = 3
            'SendMainCalibration
            Me.SendMainCalibration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SendMainCalibration.BackColor = System.Drawing.SystemColors.Control
            Me.SendMainCalibration.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SendMainCalibration.Cursor = System.Windows.Forms.Cursors.Default
            Me.SendMainCalibration.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SendMainCalibration.Location = New System.Drawing.Point(0, 0)
            Me.SendMainCalibration.Margin = New System.Windows.Forms.Padding(0)
            Me.SendMainCalibration.Name = "SendMainCalibration"
            Me.SendMainCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SendMainCalibration.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlF4)
            Me.SendMainCalibration.Size = New System.Drawing.Size(180, 43)
            Me.SendMainCalibration.TabIndex = 0
            Me.SendMainCalibration.Tag = "CMD1"
            Me.SendMainCalibration.Text = "Trasmetti cal main"
            Me.SendMainCalibration.Visible = False
            'SaveMainCalibrationSRecord
            Me.SaveMainCalibrationSRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SaveMainCalibrationSRecord.BackColor = System.Drawing.SystemColors.Control
            Me.SaveMainCalibrationSRecord.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SaveMainCalibrationSRecord.Cursor = System.Windows.Forms.Cursors.Default
            Me.SaveMainCalibrationSRecord.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SaveMainCalibrationSRecord.Location = New System.Drawing.Point(0, 86)
            Me.SaveMainCalibrationSRecord.Margin = New System.Windows.Forms.Padding(0)
            Me.SaveMainCalibrationSRecord.Name = "SaveMainCalibrationSRecord"
            Me.SaveMainCalibrationSRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SaveMainCalibrationSRecord.Size = New System.Drawing.Size(180, 44)
            Me.SaveMainCalibrationSRecord.TabIndex = 2
            Me.SaveMainCalibrationSRecord.Tag = "CMD8"
            Me.SaveMainCalibrationSRecord.Text = "src"
            Me.SaveMainCalibrationSRecord.Visible = False
            'SaveMainCalibrationNK
            Me.SaveMainCalibrationNK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SaveMainCalibrationNK.BackColor = System.Drawing.SystemColors.Control
            Me.SaveMainCalibrationNK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SaveMainCalibrationNK.Cursor = System.Windows.Forms.Cursors.Default
            Me.SaveMainCalibrationNK.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SaveMainCalibrationNK.Location = New System.Drawing.Point(0, 43)
            Me.SaveMainCalibrationNK.Margin = New System.Windows.Forms.Padding(0)
            Me.SaveMainCalibrationNK.Name = "SaveMainCalibrationNK"
            Me.SaveMainCalibrationNK.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SaveMainCalibrationNK.Size = New System.Drawing.Size(180, 43)
            Me.SaveMainCalibrationNK.TabIndex = 1
            Me.SaveMainCalibrationNK.Tag = "CMD5"
            Me.SaveMainCalibrationNK.Text = "Save cal Nk"
            Me.SaveMainCalibrationNK.Visible = False
            'TabelleEDestinazioni
            Me.TabelleEDestinazioni.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TabelleEDestinazioni.Location = New System.Drawing.Point(3, 3)
            Me.TabelleEDestinazioni.Name = "TabelleEDestinazioni"
            'TabelleEDestinazioni.Panel1
            Me.TabelleEDestinazioni.Panel1.Controls.Add(Me.MainCalibrationList)
            'TabelleEDestinazioni.Panel2
            Me.TabelleEDestinazioni.Panel2.Controls.Add(Me.GroupBoxListaDestTab)
            Me.TabelleEDestinazioni.Size = New System.Drawing.Size(203, 130)
            Me.TabelleEDestinazioni.SplitterDistance = 142
            Me.TabelleEDestinazioni.TabIndex = 0
            'MainCalibrationList
            Me.MainCalibrationList.AllowUserToAddRows = False
            Me.MainCalibrationList.AllowUserToDeleteRows = False
            Me.MainCalibrationList.AllowUserToResizeRows = False
            Me.MainCalibrationList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            Me.MainCalibrationList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
            Me.MainCalibrationList.BackgroundColor = System.Drawing.Color.White
            Me.MainCalibrationList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.MainCalibrationList.Dock = System.Windows.Forms.DockStyle.Fill
            Me.MainCalibrationList.Location = New System.Drawing.Point(0, 0)
            Me.MainCalibrationList.Name = "MainCalibrationList"
            Me.MainCalibrationList.ReadOnly = True
            Me.MainCalibrationList.RowHeadersVisible = False
            Me.MainCalibrationList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            Me.MainCalibrationList.Size = New System.Drawing.Size(142, 130)
            Me.MainCalibrationList.StandardTab = True
            Me.MainCalibrationList.TabIndex = 0
            Me.MainCalibrationList.Tag = "0"
            'GroupBoxListaDestTab
            Me.GroupBoxListaDestTab.Controls.Add(Me.ListaDestTab)
            Me.GroupBoxListaDestTab.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBoxListaDestTab.Location = New System.Drawing.Point(0, 0)
            Me.GroupBoxListaDestTab.Name = "GroupBoxListaDestTab"
            Me.GroupBoxListaDestTab.Size = New System.Drawing.Size(57, 130)
            Me.GroupBoxListaDestTab.TabIndex = 0
            Me.GroupBoxListaDestTab.TabStop = False
            Me.GroupBoxListaDestTab.Tag = "TEXT4"
            Me.GroupBoxListaDestTab.Text = "listadesttab"
            'ListaDestTab
            Me.ListaDestTab.BackColor = System.Drawing.SystemColors.Window
            Me.ListaDestTab.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.ListaDestTab.CheckOnClick = True
            Me.ListaDestTab.Cursor = System.Windows.Forms.Cursors.Default
            Me.ListaDestTab.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ListaDestTab.ForeColor = System.Drawing.SystemColors.WindowText
            Me.ListaDestTab.Location = New System.Drawing.Point(3, 16)
            Me.ListaDestTab.Name = "ListaDestTab"
            Me.ListaDestTab.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ListaDestTab.Size = New System.Drawing.Size(51, 111)
            Me.ListaDestTab.TabIndex = 0
            'GroupBoxCalibrazioniDiConfigurazione
            Me.GroupBoxCalibrazioniDiConfigurazione.Controls.Add(Me.TableLayoutPanel1)
            Me.GroupBoxCalibrazioniDiConfigurazione.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupBoxCalibrazioniDiConfigurazione.Location = New System.Drawing.Point(0, 0)
            Me.GroupBoxCalibrazioniDiConfigurazione.Name = "GroupBoxCalibrazioniDiConfigurazione"
            Me.GroupBoxCalibrazioniDiConfigurazione.Size = New System.Drawing.Size(395, 103)
            Me.GroupBoxCalibrazioniDiConfigurazione.TabIndex = 1
            Me.GroupBoxCalibrazioniDiConfigurazione.TabStop = False
            Me.GroupBoxCalibrazioniDiConfigurazione.Tag = "TEXT31"
            Me.GroupBoxCalibrazioniDiConfigurazione.Text = "calibrazioni configurazione"
            'TableLayoutPanel1
            Me.TableLayoutPanel1.ColumnCount = 2
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
            Me.TableLayoutPanel1.Controls.Add(Me.SetupCalibrationList, 0, 0)
            Me.TableLayoutPanel1.Controls.Add(Me.ComandiSetupTab, 1, 0)
            Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 16)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 1
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(389, 84)
            Me.TableLayoutPanel1.TabIndex = 0
            'SetupCalibrationList
            Me.SetupCalibrationList.AllowUserToAddRows = False
            Me.SetupCalibrationList.AllowUserToDeleteRows = False
            Me.SetupCalibrationList.AllowUserToResizeRows = False
            Me.SetupCalibrationList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            Me.SetupCalibrationList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
            Me.SetupCalibrationList.BackgroundColor = System.Drawing.Color.White
            Me.SetupCalibrationList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.SetupCalibrationList.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SetupCalibrationList.Location = New System.Drawing.Point(3, 3)
            Me.SetupCalibrationList.Name = "SetupCalibrationList"
            Me.SetupCalibrationList.ReadOnly = True
            Me.SetupCalibrationList.RowHeadersVisible = False
            Me.SetupCalibrationList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            Me.SetupCalibrationList.Size = New System.Drawing.Size(203, 78)
            Me.SetupCalibrationList.StandardTab = True
            Me.SetupCalibrationList.TabIndex = 0
            Me.SetupCalibrationList.Tag = "0"
            'ComandiSetupTab
            Me.ComandiSetupTab.Controls.Add(Me.ComandiSetupTabLayout)
            Me.ComandiSetupTab.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiSetupTab.Location = New System.Drawing.Point(209, 3)
            Me.ComandiSetupTab.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
            Me.ComandiSetupTab.Name = "ComandiSetupTab"
            Me.ComandiSetupTab.Size = New System.Drawing.Size(180, 78)
            Me.ComandiSetupTab.TabIndex = 1
            'ComandiSetupTabLayout
            Me.ComandiSetupTabLayout.ColumnCount = 1
            Me.ComandiSetupTabLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.ComandiSetupTabLayout.Controls.Add(Me.SendSetupCalibration, 0, 0)
            Me.ComandiSetupTabLayout.Controls.Add(Me.SaveSetupCalibrationSRecord, 0, 2)
            Me.ComandiSetupTabLayout.Controls.Add(Me.SaveSetupCalibrationNK, 0, 1)
            Me.ComandiSetupTabLayout.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ComandiSetupTabLayout.Location = New System.Drawing.Point(0, 0)
            Me.ComandiSetupTabLayout.Margin = New System.Windows.Forms.Padding(0)
            Me.ComandiSetupTabLayout.Name = "ComandiSetupTabLayout"
            Me.ComandiSetupTabLayout.RowCount = 3
            Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiSetupTabLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
            Me.ComandiSetupTabLayout.Size = New System.Drawing.Size(180, 78)
            Me.ComandiSetupTabLayout.TabIndex = 3
            'SendSetupCalibration
            Me.SendSetupCalibration.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SendSetupCalibration.BackColor = System.Drawing.SystemColors.Control
            Me.SendSetupCalibration.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SendSetupCalibration.Cursor = System.Windows.Forms.Cursors.Default
            Me.SendSetupCalibration.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SendSetupCalibration.Location = New System.Drawing.Point(0, 0)
            Me.SendSetupCalibration.Margin = New System.Windows.Forms.Padding(0)
            Me.SendSetupCalibration.Name = "SendSetupCalibration"
            Me.SendSetupCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SendSetupCalibration.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlF5)
            Me.SendSetupCalibration.Size = New System.Drawing.Size(180, 26)
            Me.SendSetupCalibration.TabIndex = 0
            Me.SendSetupCalibration.Tag = "CMD1"
            Me.SendSetupCalibration.Text = "Trasmetti cal setup"
            Me.SendSetupCalibration.Visible = False
            'SaveSetupCalibrationSRecord
            Me.SaveSetupCalibrationSRecord.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SaveSetupCalibrationSRecord.BackColor = System.Drawing.SystemColors.Control
            Me.SaveSetupCalibrationSRecord.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SaveSetupCalibrationSRecord.Cursor = System.Windows.Forms.Cursors.Default
            Me.SaveSetupCalibrationSRecord.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SaveSetupCalibrationSRecord.Location = New System.Drawing.Point(0, 52)
            Me.SaveSetupCalibrationSRecord.Margin = New System.Windows.Forms.Padding(0)
            Me.SaveSetupCalibrationSRecord.Name = "SaveSetupCalibrationSRecord"
            Me.SaveSetupCalibrationSRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SaveSetupCalibrationSRecord.Size = New System.Drawing.Size(180, 26)
            Me.SaveSetupCalibrationSRecord.TabIndex = 2
            Me.SaveSetupCalibrationSRecord.Tag = "CMD8"
            Me.SaveSetupCalibrationSRecord.Text = "src"
            Me.SaveSetupCalibrationSRecord.Visible = False
            'SaveSetupCalibrationNK
            Me.SaveSetupCalibrationNK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
            Me.SaveSetupCalibrationNK.BackColor = System.Drawing.SystemColors.Control
            Me.SaveSetupCalibrationNK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
            Me.SaveSetupCalibrationNK.Cursor = System.Windows.Forms.Cursors.Default
            Me.SaveSetupCalibrationNK.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SaveSetupCalibrationNK.Location = New System.Drawing.Point(0, 26)
            Me.SaveSetupCalibrationNK.Margin = New System.Windows.Forms.Padding(0)
            Me.SaveSetupCalibrationNK.Name = "SaveSetupCalibrationNK"
            Me.SaveSetupCalibrationNK.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.SaveSetupCalibrationNK.Size = New System.Drawing.Size(180, 26)
            Me.SaveSetupCalibrationNK.TabIndex = 1
            Me.SaveSetupCalibrationNK.Tag = "CMD5"
            Me.SaveSetupCalibrationNK.Text = "Save Setup NK"
            Me.SaveSetupCalibrationNK.Visible = False
            'MainLayout
            Me.MainLayout.ColumnCount = 1
            Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.MainLayout.Controls.Add(Me.info, 0, 1)
            Me.MainLayout.Controls.Add(Me.MainContainer, 0, 0)
            Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
            Me.MainLayout.Location = New System.Drawing.Point(0, 0)
            Me.MainLayout.Name = "MainLayout"
            Me.MainLayout.RowCount = 2
            Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.MainLayout.Size = New System.Drawing.Size(600, 500)
            Me.MainLayout.TabIndex = 0
            'info
            Me.info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
            Me.info.Location = New System.Drawing.Point(0, 480)
            Me.info.Name = "info"
            Me.info.ShowItemToolTips = True
            Me.info.Size = New System.Drawing.Size(600, 20)
            Me.info.SizingGrip = False
            Me.info.TabIndex = 20
            Me.info.Text = "StatusStrip1"
            'ToolStripStatusLabel1
            Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
            Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
            'EncryptionKeyTimer
            Me.EncryptionKeyTimer.Enabled = True
            Me.EncryptionKeyTimer.Interval = 500
            'ListaDevice
            Me.ListaDevice.AllowUserToAddRows = False
            Me.ListaDevice.AllowUserToDeleteRows = False
            Me.ListaDevice.AllowUserToResizeRows = False
            DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
            Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
            Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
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
            Me.ListaDevice.Size = New System.Drawing.Size(594, 79)
            Me.ListaDevice.StandardTab = True
            Me.ListaDevice.TabIndex = 0
            'frmTrasTable
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.MainLayout)
            Me.Name = "frmTrasTable"
            Me.Size = New System.Drawing.Size(600, 500)
            Me.MainContainer.Panel1.ResumeLayout(False)
            Me.MainContainer.Panel2.ResumeLayout(False)
            CType(Me.MainContainer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.MainContainer.ResumeLayout(False)
            Me.SplitFiles.Panel1.ResumeLayout(False)
            Me.SplitFiles.Panel2.ResumeLayout(False)
            CType(Me.SplitFiles, System.ComponentModel.ISupportInitialize).EndInit()
            Me.SplitFiles.ResumeLayout(False)
            Me.GroupBox2.ResumeLayout(False)
            Me.LayoutPercorso.ResumeLayout(False)
            Me.LayoutPercorso.PerformLayout()
            Me.BinariETabelleSplitContainer.Panel1.ResumeLayout(False)
            Me.BinariETabelleSplitContainer.Panel2.ResumeLayout(False)
            CType(Me.BinariETabelleSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.BinariETabelleSplitContainer.ResumeLayout(False)
            Me.GroupBoxFirmware.ResumeLayout(False)
            Me.ContenitoreBinari.ResumeLayout(False)
            Me.ComandiBInari.ResumeLayout(False)
            Me.ComandiBINLayout.ResumeLayout(False)
            Me.Panel1.ResumeLayout(False)
            CType(Me.ListaBin, System.ComponentModel.ISupportInitialize).EndInit()
            Me.CalibrationSplitContainer.Panel1.ResumeLayout(False)
            Me.CalibrationSplitContainer.Panel2.ResumeLayout(False)
            CType(Me.CalibrationSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.CalibrationSplitContainer.ResumeLayout(False)
            Me.GroupBoxCalibrazioniPrincipali.ResumeLayout(False)
            Me.ContenitoreTabelle.ResumeLayout(False)
            Me.ComandiTabelle.ResumeLayout(False)
            Me.ComandiTabLayout.ResumeLayout(False)
            Me.TabelleEDestinazioni.Panel1.ResumeLayout(False)
            Me.TabelleEDestinazioni.Panel2.ResumeLayout(False)
            CType(Me.TabelleEDestinazioni, System.ComponentModel.ISupportInitialize).EndInit()
            Me.TabelleEDestinazioni.ResumeLayout(False)
            CType(Me.MainCalibrationList, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupBoxListaDestTab.ResumeLayout(False)
            Me.GroupBoxCalibrazioniDiConfigurazione.ResumeLayout(False)
            Me.TableLayoutPanel1.ResumeLayout(False)
            CType(Me.SetupCalibrationList, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ComandiSetupTab.ResumeLayout(False)
            Me.ComandiSetupTabLayout.ResumeLayout(False)
            Me.MainLayout.ResumeLayout(False)
            Me.MainLayout.PerformLayout()
            Me.info.ResumeLayout(False)
            Me.info.PerformLayout()
            CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
