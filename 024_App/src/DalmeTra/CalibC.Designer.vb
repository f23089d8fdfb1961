Namespace DalmeTra
Partial Class CalibC
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CalibC))
		Me.PARTI = New System.Windows.Forms.TabControl()
		Me.GENERALE = New System.Windows.Forms.TabPage()
		Me.VARIABILI = New System.Windows.Forms.TabPage()
		Me.GeneraleLayout = New System.Windows.Forms.TableLayoutPanel()
		Me.DEVICESCELTO = New System.Windows.Forms.GroupBox()
		Me.LayoutCaricamenti = New System.Windows.Forms.TableLayoutPanel()
		Me.dimdescriptor = New System.Windows.Forms.Label()
		Me.DeviceName = New System.Windows.Forms.Label()
		Me.DeviceNameLabel = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.CalibrationIndex = New System.Windows.Forms.Label()
		Me.CalibrationIndexLabel = New System.Windows.Forms.Label()
		Me.DESCRITTORE_TITOLO = New System.Windows.Forms.Label()
		Me.DESCRITTORE_LABEL = New System.Windows.Forms.Label()
		Me.INFOTABELLACARICATA = New System.Windows.Forms.GroupBox()
		Me.LayoutInfoTabella = New System.Windows.Forms.TableLayoutPanel()
		Me.dimcalibration = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.NOME_TITOLO = New System.Windows.Forms.Label()
		Me.NOME_LABEL = New System.Windows.Forms.Label()
		Me.IllegalName = New System.Windows.Forms.PictureBox()
		Me.Note_Button = New System.Windows.Forms.Button()
		Me.DATA_TITOLO = New System.Windows.Forms.Label()
		Me.DATA_LABEL = New System.Windows.Forms.Label()
		Me.ModificaNomeEData = New System.Windows.Forms.Button()
		Me.CHECKSUM_LABEL0 = New System.Windows.Forms.Label()
		Me.CHECKSUM_LABEL = New System.Windows.Forms.Label()
		Me.truncal = New System.Windows.Forms.Button()
		Me.NOTE_TITOLO = New System.Windows.Forms.Label()
		Me.Fufu = New System.Windows.Forms.DataGridView()
		Me.note_su_tabella_GO = New System.Windows.Forms.Button()
		Me.MainSplitContainer1 = New System.Windows.Forms.SplitContainer()
		Me.MainNavigationPane = New DevComponents.DotNetBar.NavigationPane()
		Me.NavigationPanePanel1 = New DevComponents.DotNetBar.NavigationPanePanel()
		Me.GRANDEZZE = New System.Windows.Forms.GroupBox()
		Me.SplitGruppiEOggetti = New System.Windows.Forms.SplitContainer()
		Me.ListaInfoSplitContainer = New System.Windows.Forms.SplitContainer()
		Me.ElencoGruppiEOggettiTreeDEV = New DevComponents.AdvTree.AdvTree()
		Me.columnHeader7 = New DevComponents.AdvTree.ColumnHeader()
		Me.MyNormalNodeStyle = New DevComponents.DotNetBar.ElementStyle()
		Me.MySelectedNodeStyle = New DevComponents.DotNetBar.ElementStyle()
		Me.InfoControl = New DevComponents.DotNetBar.SuperTabControl()
		Me.SuperTabControlPanel1 = New DevComponents.DotNetBar.SuperTabControlPanel()
		Me.Notes = New System.Windows.Forms.TextBox()
		Me.NotesTabItem = New DevComponents.DotNetBar.SuperTabItem()
		Me.SuperTabControlPanel3 = New DevComponents.DotNetBar.SuperTabControlPanel()
		Me.HistoryGrid = New System.Windows.Forms.DataGridView()
		Me.Entry_STATE = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSUS = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_DATE = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSWP = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSPR = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_REMARK = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSTV = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSTO = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSPI = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_CSDI = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Entry_SD = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.HistoryTabItem = New DevComponents.DotNetBar.SuperTabItem()
		Me.SuperTabControlPanel2 = New DevComponents.DotNetBar.SuperTabControlPanel()
		Me.LayoutMappa = New System.Windows.Forms.TableLayoutPanel()
		Me.PannelloZoom = New System.Windows.Forms.Panel()
		Me.QZoom = New System.Windows.Forms.Label()
		Me.labelZoom = New System.Windows.Forms.Label()
		Me.trackBarZoom = New System.Windows.Forms.TrackBar()
		Me.AlberoMappa = New DevComponents.Tree.TreeGX()
		Me.RootNode = New DevComponents.Tree.Node()
		SetPrimaryNodeConnector(New DevComponents.Tree.NodeConnector())
		Me.ElementStyle1 = New DevComponents.Tree.ElementStyle()
		SetSecondaryNodeConnector(New DevComponents.Tree.NodeConnector())
		Me.RelationTabItem = New DevComponents.DotNetBar.SuperTabItem()
		Me.ButtonItemData = New DevComponents.DotNetBar.ButtonItem()
		Me.NavigationPanePanel2 = New DevComponents.DotNetBar.NavigationPanePanel()
		Me.ButtonItemDevice = New DevComponents.DotNetBar.ButtonItem()
		Me.GroupBoxPrincipaleArrayCalibrazione = New System.Windows.Forms.GroupBox()
		Me.LayOutVettore = New System.Windows.Forms.TableLayoutPanel()
		Me.SplitGridE2D = New System.Windows.Forms.SplitContainer()
		Me.SplitGridE3d = New System.Windows.Forms.SplitContainer()
		Me.Grid_layout = New System.Windows.Forms.TableLayoutPanel()
		Me.BPGrid_Row0 = New DevComponents.DotNetBar.Controls.DataGridViewX()
		Me.BPGrid_Column0 = New DevComponents.DotNetBar.Controls.DataGridViewX()
		Me.Sfondogrid = New System.Windows.Forms.Panel()
		Me.PanelExGrid = New DevComponents.DotNetBar.PanelEx()
		Me.Grid_New = New DevComponents.DotNetBar.Controls.DataGridViewX()
		Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.GridExpandableSplitter = New DevComponents.DotNetBar.ExpandableSplitter()
		Me.EditOptions = New DevComponents.DotNetBar.Controls.GroupPanel()
		Me.EditLayout = New DevComponents.DotNetBar.Layout.LayoutControl()
		Me.PercShiftDI = New DevComponents.Editors.DoubleInput()
		Me.PercDI = New DevComponents.Editors.DoubleInput()
		Me.AbsShiftIncDI = New DevComponents.Editors.DoubleInput()
		Me.AbsIncDI = New DevComponents.Editors.DoubleInput()
		Me.PercCheckBox = New DevComponents.DotNetBar.Controls.CheckBoxX()
		Me.AbsCheckBox = New DevComponents.DotNetBar.Controls.CheckBoxX()
		Me.AbsCheckLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.AbsIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.AbsShiftIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.LayoutControlItem1 = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.PercIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.PercShiftIncLayoutControlItem = New DevComponents.DotNetBar.Layout.LayoutControlItem()
		Me.Grafici = New System.Windows.Forms.SplitContainer()
		Me.Chart3d = New Nevron.Chart.WinForm.NChartControl()
		Me.Menu3d = New System.Windows.Forms.ToolStrip()
		Me.ButtonALV = New System.Windows.Forms.ToolStripButton()
		Me.ButtonALH = New System.Windows.Forms.ToolStripButton()
		Me.LayoutMenuEGrafico2d = New System.Windows.Forms.TableLayoutPanel()
		Me.StripGrafico = New Nevron.Chart.WinForm.NChartControl()
		Me.MenuStrip2d = New System.Windows.Forms.ToolStrip()
		Me.ContenitoreDeiMenuPrincipali = New System.Windows.Forms.TableLayoutPanel()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.Colors3D = New System.Windows.Forms.Button()
		Me.ToolStripVettore = New System.Windows.Forms.ToolStrip()
		Me.InfoAssiCondivisi = New System.Windows.Forms.Label()
		Me.ContenitorePrincipale = New System.Windows.Forms.TableLayoutPanel()
		Me.InfoStatusStrip = New System.Windows.Forms.StatusStrip()
		Me.InfoStatusStrip_Changed = New System.Windows.Forms.ToolStripStatusLabel()
		Me.InfoStatusStrip_CalibrationType = New System.Windows.Forms.ToolStripStatusLabel()
		Me.InfoStatusStrip_Name = New System.Windows.Forms.ToolStripStatusLabel()
		Me.separatornamereference = New System.Windows.Forms.ToolStripStatusLabel()
		Me.InfoStatusStrip_ReferenceCalibrationLabel = New System.Windows.Forms.ToolStripStatusLabel()
		Me.separatorreferencesession = New System.Windows.Forms.ToolStripStatusLabel()
		Me.InfoStatusStrip_SessionLabel = New System.Windows.Forms.ToolStripStatusLabel()
		Me.InfoStatusStrip_ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
		Me.ChildToolStrip2 = New System.Windows.Forms.ToolStrip()
		Me.filemenu = New System.Windows.Forms.ToolStripDropDownButton()
		Me.newmenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.loadfromfilemenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Reloadmenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.importmenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.XMLImport = New System.Windows.Forms.ToolStripMenuItem()
		Me.ECSX_UseFactoryNameAsSearchKeyMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.CDFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CDFX_UseFactoryNameAsSearchKeyMenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.savemenu_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.Savetofilemenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Savetofileasmenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.exportmenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.loadreferencecalibrationmenu_separator = New System.Windows.Forms.ToolStripSeparator()
		Me.loadreferencecalibrationmenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.unloadreferencecalibrationmenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.clonemenu_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.Clonemenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.printmenu_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.Printersetupmenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.Printmenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.closemenu_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.Closemenu2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.modificamenu_separator = New System.Windows.Forms.ToolStripSeparator()
		Me.modificamenu = New System.Windows.Forms.ToolStripDropDownButton()
		Me.copiatuttomenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.copiasolovalorimenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.incollasolovalorimenu = New System.Windows.Forms.ToolStripMenuItem()
		Me.Ricercato_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.BinocoloPicture = New System.Windows.Forms.ToolStripButton()
		Me.RICERCATO_Channel = New System.Windows.Forms.ToolStripTextBox()
		Me.vback_Separator = New System.Windows.Forms.ToolStripSeparator()
		Me.Vback = New System.Windows.Forms.ToolStripButton()
		Me.FixArrays = New System.Windows.Forms.ToolStripButton()
		Me.SfondoPrincipaleVariabili = New System.Windows.Forms.Panel()
		Me.CommonDialogEditorSave = New System.Windows.Forms.SaveFileDialog()
		Me.CommonDialogEditorFont = New System.Windows.Forms.FontDialog()
		Me.CommonDialogEditorColor = New System.Windows.Forms.ColorDialog()
		Me.CommonDialogEditorOpen = New System.Windows.Forms.OpenFileDialog()
		Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
		Me.tutti = New System.Windows.Forms.Label()
		Me.Sfondo = New System.Windows.Forms.Panel()
		SetToolTipComponent(New System.Windows.Forms.ToolTip(Me._components))
		SetSuperTooltip(New DevComponents.DotNetBar.SuperTooltip())
		Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		SetUpdateTimer(New System.Windows.Forms.Timer(Me._components))
		Me.PARTI.SuspendLayout()
		Me.GeneraleLayout.SuspendLayout()
		Me.DEVICESCELTO.SuspendLayout()
		Me.LayoutCaricamenti.SuspendLayout()
		Me.INFOTABELLACARICATA.SuspendLayout()
		Me.LayoutInfoTabella.SuspendLayout()
		CType(Me.IllegalName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Fufu, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.MainSplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.MainSplitContainer1.Panel1.SuspendLayout()
		Me.MainSplitContainer1.Panel2.SuspendLayout()
		Me.MainSplitContainer1.SuspendLayout()
		Me.MainNavigationPane.SuspendLayout()
		Me.NavigationPanePanel1.SuspendLayout()
		Me.GRANDEZZE.SuspendLayout()
		CType(Me.SplitGruppiEOggetti, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitGruppiEOggetti.Panel2.SuspendLayout()
		Me.SplitGruppiEOggetti.SuspendLayout()
		CType(Me.ListaInfoSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ListaInfoSplitContainer.Panel1.SuspendLayout()
		Me.ListaInfoSplitContainer.Panel2.SuspendLayout()
		Me.ListaInfoSplitContainer.SuspendLayout()
		CType(Me.ElencoGruppiEOggettiTreeDEV, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.InfoControl, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.InfoControl.SuspendLayout()
		Me.SuperTabControlPanel1.SuspendLayout()
		Me.SuperTabControlPanel3.SuspendLayout()
		CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuperTabControlPanel2.SuspendLayout()
		Me.LayoutMappa.SuspendLayout()
		Me.PannelloZoom.SuspendLayout()
		CType(Me.trackBarZoom, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AlberoMappa, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.NavigationPanePanel2.SuspendLayout()
		Me.GroupBoxPrincipaleArrayCalibrazione.SuspendLayout()
		Me.LayOutVettore.SuspendLayout()
		CType(Me.SplitGridE2D, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitGridE2D.Panel1.SuspendLayout()
		Me.SplitGridE2D.Panel2.SuspendLayout()
		Me.SplitGridE2D.SuspendLayout()
		CType(Me.SplitGridE3d, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SplitGridE3d.Panel1.SuspendLayout()
		Me.SplitGridE3d.Panel2.SuspendLayout()
		Me.SplitGridE3d.SuspendLayout()
		Me.Grid_layout.SuspendLayout()
		CType(Me.BPGrid_Row0, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.BPGrid_Column0, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Sfondogrid.SuspendLayout()
		Me.PanelExGrid.SuspendLayout()
		CType(Me.Grid_New, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.EditOptions.SuspendLayout()
		Me.EditLayout.SuspendLayout()
		CType(Me.PercShiftDI, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PercDI, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AbsShiftIncDI, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.AbsIncDI, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Grafici, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Grafici.Panel2.SuspendLayout()
		Me.Grafici.SuspendLayout()
		Me.Menu3d.SuspendLayout()
		Me.LayoutMenuEGrafico2d.SuspendLayout()
		Me.ContenitoreDeiMenuPrincipali.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.ContenitorePrincipale.SuspendLayout()
		Me.InfoStatusStrip.SuspendLayout()
		Me.ChildToolStrip2.SuspendLayout()
		Me.SfondoPrincipaleVariabili.SuspendLayout()
		Me.Sfondo.SuspendLayout()
		Me.SuspendLayout()
		'PARTI
		Me.PARTI.Controls.Add(Me.GENERALE)
		Me.PARTI.Controls.Add(Me.VARIABILI)
		Me.PARTI.Location = New System.Drawing.Point(3, 535)
		Me.PARTI.Margin = New System.Windows.Forms.Padding(3, 1, 1, 1)
		Me.PARTI.Name = "PARTI"
		Me.PARTI.Padding = New System.Drawing.Point(6, 1)
		Me.PARTI.SelectedIndex = 0
		Me.PARTI.Size = New System.Drawing.Size(460, 32)
		Me.PARTI.TabIndex = 70
		Me.PARTI.Visible = False
		'GENERALE
		Me.GENERALE.Location = New System.Drawing.Point(4, 20)
		Me.GENERALE.Name = "GENERALE"
		Me.GENERALE.Padding = New System.Windows.Forms.Padding(3)
		Me.GENERALE.Size = New System.Drawing.Size(452, 8)
		Me.GENERALE.TabIndex = 0
		Me.GENERALE.Tag = "TAB0"
		Me.GENERALE.Text = "Gen"
		Me.GENERALE.UseVisualStyleBackColor = True
		'VARIABILI
		Me.VARIABILI.Location = New System.Drawing.Point(4, 20)
		Me.VARIABILI.Name = "VARIABILI"
		Me.VARIABILI.Padding = New System.Windows.Forms.Padding(3)
		Me.VARIABILI.Size = New System.Drawing.Size(452, 8)
		Me.VARIABILI.TabIndex = 1
		Me.VARIABILI.Tag = "TAB1"
		Me.VARIABILI.Text = "Var"
		Me.VARIABILI.UseVisualStyleBackColor = True
		'GeneraleLayout
		Me.GeneraleLayout.BackColor = System.Drawing.Color.White
		Me.GeneraleLayout.ColumnCount = 1
		Me.GeneraleLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.GeneraleLayout.Controls.Add(Me.DEVICESCELTO, 0, 0)
		Me.GeneraleLayout.Controls.Add(Me.INFOTABELLACARICATA, 0, 1)
		Me.GeneraleLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GeneraleLayout.Location = New System.Drawing.Point(0, 0)
		Me.GeneraleLayout.Name = "GeneraleLayout"
		Me.GeneraleLayout.RowCount = 3
		Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
		Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 176.0!))
		Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.GeneraleLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.GeneraleLayout.Size = New System.Drawing.Size(292, 475)
		Me.GeneraleLayout.TabIndex = 0
		'DEVICESCELTO
		Me.DEVICESCELTO.BackColor = System.Drawing.Color.White
		Me.DEVICESCELTO.Controls.Add(Me.LayoutCaricamenti)
		Me.DEVICESCELTO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DEVICESCELTO.Location = New System.Drawing.Point(3, 3)
		Me.DEVICESCELTO.Name = "DEVICESCELTO"
		Me.DEVICESCELTO.Size = New System.Drawing.Size(286, 124)
		Me.DEVICESCELTO.TabIndex = 0
		Me.DEVICESCELTO.TabStop = False
		Me.DEVICESCELTO.Tag = "DEVICE"
		Me.DEVICESCELTO.Text = "DEVICESCELTO"
		'LayoutCaricamenti
		Me.LayoutCaricamenti.ColumnCount = 3
		Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
		Me.LayoutCaricamenti.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutCaricamenti.Controls.Add(Me.dimdescriptor, 2, 2)
		Me.LayoutCaricamenti.Controls.Add(Me.DeviceName, 2, 0)
		Me.LayoutCaricamenti.Controls.Add(Me.DeviceNameLabel, 1, 0)
		Me.LayoutCaricamenti.Controls.Add(Me.Label3, 1, 2)
		Me.LayoutCaricamenti.Controls.Add(Me.CalibrationIndex, 2, 3)
		Me.LayoutCaricamenti.Controls.Add(Me.CalibrationIndexLabel, 1, 3)
		Me.LayoutCaricamenti.Controls.Add(Me.DESCRITTORE_TITOLO, 1, 1)
		Me.LayoutCaricamenti.Controls.Add(Me.DESCRITTORE_LABEL, 2, 1)
		Me.LayoutCaricamenti.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LayoutCaricamenti.Location = New System.Drawing.Point(3, 16)
		Me.LayoutCaricamenti.Name = "LayoutCaricamenti"
		Me.LayoutCaricamenti.RowCount = 5
		Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutCaricamenti.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutCaricamenti.Size = New System.Drawing.Size(280, 105)
		Me.LayoutCaricamenti.TabIndex = 0
		'dimdescriptor
		Me.dimdescriptor.BackColor = System.Drawing.Color.Transparent
		Me.dimdescriptor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.dimdescriptor.Cursor = System.Windows.Forms.Cursors.Default
		Me.dimdescriptor.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dimdescriptor.ForeColor = System.Drawing.SystemColors.ControlText
		Me.dimdescriptor.Location = New System.Drawing.Point(173, 50)
		Me.dimdescriptor.Name = "dimdescriptor"
		Me.dimdescriptor.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.dimdescriptor.Size = New System.Drawing.Size(104, 25)
		Me.dimdescriptor.TabIndex = 50
		Me.dimdescriptor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'DeviceName
		Me.DeviceName.AutoSize = True
		Me.DeviceName.BackColor = System.Drawing.Color.Transparent
		Me.DeviceName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.DeviceName.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DeviceName.Location = New System.Drawing.Point(173, 0)
		Me.DeviceName.Name = "DeviceName"
		Me.DeviceName.Size = New System.Drawing.Size(104, 25)
		Me.DeviceName.TabIndex = 9
		Me.DeviceName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'DeviceNameLabel
		Me.DeviceNameLabel.AutoSize = True
		Me.DeviceNameLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DeviceNameLabel.Location = New System.Drawing.Point(23, 0)
		Me.DeviceNameLabel.Name = "DeviceNameLabel"
		Me.DeviceNameLabel.Size = New System.Drawing.Size(144, 25)
		Me.DeviceNameLabel.TabIndex = 8
		Me.DeviceNameLabel.Tag = "DEVICENAMELABEL"
		Me.DeviceNameLabel.Text = "DN"
		Me.DeviceNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'Label3
		Me.Label3.BackColor = System.Drawing.Color.Transparent
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(23, 50)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(144, 25)
		Me.Label3.TabIndex = 46
		Me.Label3.Tag = "TEXT20"
		Me.Label3.Text = "dimdescriptor"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'CalibrationIndex
		Me.CalibrationIndex.AutoSize = True
		Me.CalibrationIndex.BackColor = System.Drawing.Color.Transparent
		Me.CalibrationIndex.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.CalibrationIndex.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CalibrationIndex.Location = New System.Drawing.Point(173, 75)
		Me.CalibrationIndex.Name = "CalibrationIndex"
		Me.CalibrationIndex.Size = New System.Drawing.Size(104, 25)
		Me.CalibrationIndex.TabIndex = 6
		Me.CalibrationIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'CalibrationIndexLabel
		Me.CalibrationIndexLabel.AutoSize = True
		Me.CalibrationIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CalibrationIndexLabel.Location = New System.Drawing.Point(23, 75)
		Me.CalibrationIndexLabel.Name = "CalibrationIndexLabel"
		Me.CalibrationIndexLabel.Size = New System.Drawing.Size(144, 25)
		Me.CalibrationIndexLabel.TabIndex = 7
		Me.CalibrationIndexLabel.Tag = "CALIBRATIONINDEXLABEL"
		Me.CalibrationIndexLabel.Text = "CI"
		Me.CalibrationIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'DESCRITTORE_TITOLO
		Me.DESCRITTORE_TITOLO.BackColor = System.Drawing.Color.Transparent
		Me.DESCRITTORE_TITOLO.Cursor = System.Windows.Forms.Cursors.Default
		Me.DESCRITTORE_TITOLO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DESCRITTORE_TITOLO.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DESCRITTORE_TITOLO.Location = New System.Drawing.Point(23, 25)
		Me.DESCRITTORE_TITOLO.Name = "DESCRITTORE_TITOLO"
		Me.DESCRITTORE_TITOLO.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DESCRITTORE_TITOLO.Size = New System.Drawing.Size(144, 25)
		Me.DESCRITTORE_TITOLO.TabIndex = 46
		Me.DESCRITTORE_TITOLO.Tag = "TEXT2"
		Me.DESCRITTORE_TITOLO.Text = "DESCRITTORE"
		Me.DESCRITTORE_TITOLO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'DESCRITTORE_LABEL
		Me.DESCRITTORE_LABEL.BackColor = System.Drawing.Color.Transparent
		Me.DESCRITTORE_LABEL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.DESCRITTORE_LABEL.Cursor = System.Windows.Forms.Cursors.Default
		Me.DESCRITTORE_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DESCRITTORE_LABEL.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DESCRITTORE_LABEL.Location = New System.Drawing.Point(173, 25)
		Me.DESCRITTORE_LABEL.Name = "DESCRITTORE_LABEL"
		Me.DESCRITTORE_LABEL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DESCRITTORE_LABEL.Size = New System.Drawing.Size(104, 25)
		Me.DESCRITTORE_LABEL.TabIndex = 50
		Me.DESCRITTORE_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'INFOTABELLACARICATA
		Me.INFOTABELLACARICATA.BackColor = System.Drawing.Color.White
		Me.INFOTABELLACARICATA.Controls.Add(Me.LayoutInfoTabella)
		Me.INFOTABELLACARICATA.Dock = System.Windows.Forms.DockStyle.Fill
		Me.INFOTABELLACARICATA.Location = New System.Drawing.Point(3, 133)
		Me.INFOTABELLACARICATA.Name = "INFOTABELLACARICATA"
		Me.INFOTABELLACARICATA.Size = New System.Drawing.Size(286, 170)
		Me.INFOTABELLACARICATA.TabIndex = 2
		Me.INFOTABELLACARICATA.TabStop = False
		Me.INFOTABELLACARICATA.Tag = "FRAME1"
		Me.INFOTABELLACARICATA.Text = "INFO TABELLA CARICATA"
		'LayoutInfoTabella
		Me.LayoutInfoTabella.AutoSize = True
		Me.LayoutInfoTabella.ColumnCount = 4
		Me.LayoutInfoTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.LayoutInfoTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
		Me.LayoutInfoTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutInfoTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75.0!))
		Me.LayoutInfoTabella.Controls.Add(Me.dimcalibration, 2, 5)
		Me.LayoutInfoTabella.Controls.Add(Me.Label4, 1, 5)
		Me.LayoutInfoTabella.Controls.Add(Me.NOME_TITOLO, 1, 0)
		Me.LayoutInfoTabella.Controls.Add(Me.NOME_LABEL, 2, 0)
		Me.LayoutInfoTabella.Controls.Add(Me.IllegalName, 0, 0)
		Me.LayoutInfoTabella.Controls.Add(Me.Note_Button, 2, 4)
		Me.LayoutInfoTabella.Controls.Add(Me.DATA_TITOLO, 1, 1)
		Me.LayoutInfoTabella.Controls.Add(Me.DATA_LABEL, 2, 1)
		Me.LayoutInfoTabella.Controls.Add(Me.ModificaNomeEData, 3, 0)
		Me.LayoutInfoTabella.Controls.Add(Me.CHECKSUM_LABEL0, 1, 2)
		Me.LayoutInfoTabella.Controls.Add(Me.CHECKSUM_LABEL, 2, 2)
		Me.LayoutInfoTabella.Controls.Add(Me.truncal, 3, 5)
		Me.LayoutInfoTabella.Controls.Add(Me.NOTE_TITOLO, 1, 4)
		Me.LayoutInfoTabella.Controls.Add(Me.Fufu, 0, 4)
		Me.LayoutInfoTabella.Controls.Add(Me.note_su_tabella_GO, 3, 4)
		Me.LayoutInfoTabella.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LayoutInfoTabella.Location = New System.Drawing.Point(3, 16)
		Me.LayoutInfoTabella.Name = "LayoutInfoTabella"
		Me.LayoutInfoTabella.RowCount = 8
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayoutInfoTabella.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.LayoutInfoTabella.Size = New System.Drawing.Size(280, 151)
		Me.LayoutInfoTabella.TabIndex = 0
		'dimcalibration
		Me.dimcalibration.BackColor = System.Drawing.Color.Transparent
		Me.dimcalibration.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.dimcalibration.Cursor = System.Windows.Forms.Cursors.Default
		Me.dimcalibration.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dimcalibration.ForeColor = System.Drawing.SystemColors.ControlText
		Me.dimcalibration.Location = New System.Drawing.Point(173, 110)
		Me.dimcalibration.Name = "dimcalibration"
		Me.dimcalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.dimcalibration.Size = New System.Drawing.Size(29, 25)
		Me.dimcalibration.TabIndex = 4
		Me.dimcalibration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'Label4
		Me.Label4.BackColor = System.Drawing.Color.Transparent
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(23, 110)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(144, 25)
		Me.Label4.TabIndex = 45
		Me.Label4.Tag = "TEXT21"
		Me.Label4.Text = "dimcalibration"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'NOME_TITOLO
		Me.NOME_TITOLO.BackColor = System.Drawing.Color.Transparent
		Me.NOME_TITOLO.Cursor = System.Windows.Forms.Cursors.Default
		Me.NOME_TITOLO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.NOME_TITOLO.ForeColor = System.Drawing.SystemColors.ControlText
		Me.NOME_TITOLO.Location = New System.Drawing.Point(23, 0)
		Me.NOME_TITOLO.Name = "NOME_TITOLO"
		Me.NOME_TITOLO.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.NOME_TITOLO.Size = New System.Drawing.Size(144, 25)
		Me.NOME_TITOLO.TabIndex = 45
		Me.NOME_TITOLO.Tag = "TEXT0"
		Me.NOME_TITOLO.Text = "Intestazione"
		Me.NOME_TITOLO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'NOME_LABEL
		Me.NOME_LABEL.BackColor = System.Drawing.Color.Transparent
		Me.NOME_LABEL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.NOME_LABEL.Cursor = System.Windows.Forms.Cursors.Default
		Me.NOME_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
		Me.NOME_LABEL.ForeColor = System.Drawing.SystemColors.ControlText
		Me.NOME_LABEL.Location = New System.Drawing.Point(173, 0)
		Me.NOME_LABEL.Name = "NOME_LABEL"
		Me.NOME_LABEL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.NOME_LABEL.Size = New System.Drawing.Size(29, 25)
		Me.NOME_LABEL.TabIndex = 0
		Me.NOME_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'IllegalName
		Me.IllegalName.Dock = System.Windows.Forms.DockStyle.Fill
		Me.IllegalName.Image = My.Resources.Resources.Exmark
		Me.IllegalName.Location = New System.Drawing.Point(0, 0)
		Me.IllegalName.Margin = New System.Windows.Forms.Padding(0)
		Me.IllegalName.Name = "IllegalName"
		Me.IllegalName.Size = New System.Drawing.Size(20, 25)
		Me.IllegalName.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.IllegalName.TabIndex = 72
		Me.IllegalName.TabStop = False
		Me.IllegalName.Visible = False
		'Note_Button
		Me.Note_Button.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Note_Button.Location = New System.Drawing.Point(170, 85)
		Me.Note_Button.Margin = New System.Windows.Forms.Padding(0)
		Me.Note_Button.Name = "Note_Button"
		Me.Note_Button.Size = New System.Drawing.Size(35, 25)
		Me.Note_Button.TabIndex = 3
		Me.Note_Button.Text = "..."
		Me.Note_Button.UseVisualStyleBackColor = True
		Me.Note_Button.Visible = False
		'DATA_TITOLO
		Me.DATA_TITOLO.BackColor = System.Drawing.Color.Transparent
		Me.DATA_TITOLO.Cursor = System.Windows.Forms.Cursors.Default
		Me.DATA_TITOLO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DATA_TITOLO.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DATA_TITOLO.Location = New System.Drawing.Point(23, 25)
		Me.DATA_TITOLO.Name = "DATA_TITOLO"
		Me.DATA_TITOLO.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DATA_TITOLO.Size = New System.Drawing.Size(144, 25)
		Me.DATA_TITOLO.TabIndex = 69
		Me.DATA_TITOLO.Tag = "TEXT12"
		Me.DATA_TITOLO.Text = "D&T"
		Me.DATA_TITOLO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'DATA_LABEL
		Me.DATA_LABEL.BackColor = System.Drawing.Color.Transparent
		Me.DATA_LABEL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.DATA_LABEL.Cursor = System.Windows.Forms.Cursors.Default
		Me.DATA_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DATA_LABEL.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DATA_LABEL.Location = New System.Drawing.Point(173, 25)
		Me.DATA_LABEL.Name = "DATA_LABEL"
		Me.DATA_LABEL.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DATA_LABEL.Size = New System.Drawing.Size(29, 25)
		Me.DATA_LABEL.TabIndex = 1
		Me.DATA_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'ModificaNomeEData
		Me.ModificaNomeEData.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ModificaNomeEData.Enabled = False
		Me.ModificaNomeEData.Image = My.Resources.Resources.prompt_28
		Me.ModificaNomeEData.Location = New System.Drawing.Point(206, 1)
		Me.ModificaNomeEData.Margin = New System.Windows.Forms.Padding(1)
		Me.ModificaNomeEData.Name = "ModificaNomeEData"
		Me.ModificaNomeEData.Size = New System.Drawing.Size(73, 23)
		Me.ModificaNomeEData.TabIndex = 0
		Me.ModificaNomeEData.UseVisualStyleBackColor = True
		'CHECKSUM_LABEL0
		Me.CHECKSUM_LABEL0.AutoSize = True
		Me.CHECKSUM_LABEL0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CHECKSUM_LABEL0.Location = New System.Drawing.Point(23, 50)
		Me.CHECKSUM_LABEL0.Name = "CHECKSUM_LABEL0"
		Me.CHECKSUM_LABEL0.Size = New System.Drawing.Size(144, 25)
		Me.CHECKSUM_LABEL0.TabIndex = 70
		Me.CHECKSUM_LABEL0.Tag = "TEXT22"
		Me.CHECKSUM_LABEL0.Text = "CSL"
		Me.CHECKSUM_LABEL0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.CHECKSUM_LABEL0.Visible = False
		'CHECKSUM_LABEL
		Me.CHECKSUM_LABEL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.CHECKSUM_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CHECKSUM_LABEL.Location = New System.Drawing.Point(173, 50)
		Me.CHECKSUM_LABEL.Name = "CHECKSUM_LABEL"
		Me.CHECKSUM_LABEL.Size = New System.Drawing.Size(29, 25)
		Me.CHECKSUM_LABEL.TabIndex = 2
		Me.CHECKSUM_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.CHECKSUM_LABEL.Visible = False
		'truncal
		Me.truncal.Dock = System.Windows.Forms.DockStyle.Fill
		Me.truncal.Location = New System.Drawing.Point(206, 111)
		Me.truncal.Margin = New System.Windows.Forms.Padding(1)
		Me.truncal.Name = "truncal"
		Me.truncal.Size = New System.Drawing.Size(73, 23)
		Me.truncal.TabIndex = 2
		Me.truncal.Tag = "BUTTON25"
		Me.truncal.Text = "tronca "
		Me.truncal.UseVisualStyleBackColor = True
		Me.truncal.Visible = False
		'NOTE_TITOLO
		Me.NOTE_TITOLO.AutoSize = True
		Me.NOTE_TITOLO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.NOTE_TITOLO.Location = New System.Drawing.Point(23, 85)
		Me.NOTE_TITOLO.Name = "NOTE_TITOLO"
		Me.NOTE_TITOLO.Size = New System.Drawing.Size(144, 25)
		Me.NOTE_TITOLO.TabIndex = 74
		Me.NOTE_TITOLO.Tag = "TEXT3"
		Me.NOTE_TITOLO.Text = "NOTE"
		Me.NOTE_TITOLO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.NOTE_TITOLO.Visible = False
		'Fufu
		Me.Fufu.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.Fufu.Location = New System.Drawing.Point(3, 88)
		Me.Fufu.Name = "Fufu"
		Me.Fufu.Size = New System.Drawing.Size(14, 18)
		Me.Fufu.TabIndex = 73
		Me.Fufu.Visible = False
		'note_su_tabella_GO
		Me.note_su_tabella_GO.BackColor = System.Drawing.Color.White
		Me.note_su_tabella_GO.Dock = System.Windows.Forms.DockStyle.Fill
		Me.note_su_tabella_GO.Image = My.Resources.Resources.NewCardHS1
		Me.note_su_tabella_GO.Location = New System.Drawing.Point(206, 86)
		Me.note_su_tabella_GO.Margin = New System.Windows.Forms.Padding(1)
		Me.note_su_tabella_GO.Name = "note_su_tabella_GO"
		Me.note_su_tabella_GO.Size = New System.Drawing.Size(73, 23)
		Me.note_su_tabella_GO.TabIndex = 1
		Me.note_su_tabella_GO.Text = "..."
		Me.note_su_tabella_GO.UseVisualStyleBackColor = True
		Me.note_su_tabella_GO.Visible = False
		'MainSplitContainer1
		Me.MainSplitContainer1.BackColor = System.Drawing.Color.Transparent
		Me.MainSplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainSplitContainer1.Location = New System.Drawing.Point(0, 0)
		Me.MainSplitContainer1.Margin = New System.Windows.Forms.Padding(0)
		Me.MainSplitContainer1.Name = "MainSplitContainer1"
		'MainSplitContainer1.Panel1
		Me.MainSplitContainer1.Panel1.BackColor = System.Drawing.Color.Transparent
		Me.MainSplitContainer1.Panel1.Controls.Add(Me.MainNavigationPane)
		'MainSplitContainer1.Panel2
		Me.MainSplitContainer1.Panel2.Controls.Add(Me.GroupBoxPrincipaleArrayCalibrazione)
		Me.MainSplitContainer1.Size = New System.Drawing.Size(850, 510)
		Me.MainSplitContainer1.SplitterDistance = 349
		Me.MainSplitContainer1.TabIndex = 0
		'MainNavigationPane
		Me.MainNavigationPane.BackColor = System.Drawing.Color.White
		Me.MainNavigationPane.CanCollapse = True
		Me.MainNavigationPane.ConfigureAddRemoveVisible = False
		Me.MainNavigationPane.ConfigureItemVisible = False
		Me.MainNavigationPane.ConfigureNavOptionsVisible = False
		Me.MainNavigationPane.ConfigureShowHideVisible = False
		Me.MainNavigationPane.Controls.Add(Me.NavigationPanePanel1)
		Me.MainNavigationPane.Controls.Add(Me.NavigationPanePanel2)
		Me.MainNavigationPane.Dock = System.Windows.Forms.DockStyle.Left
		Me.MainNavigationPane.ForeColor = System.Drawing.Color.Black
		Me.MainNavigationPane.ItemPaddingBottom = 2
		Me.MainNavigationPane.ItemPaddingTop = 2
		Me.MainNavigationPane.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItemDevice, Me.ButtonItemData})
		Me.MainNavigationPane.Location = New System.Drawing.Point(0, 0)
		Me.MainNavigationPane.Name = "MainNavigationPane"
		Me.MainNavigationPane.NavigationBarHeight = 33
		Me.MainNavigationPane.Padding = New System.Windows.Forms.Padding(1)
		Me.MainNavigationPane.Size = New System.Drawing.Size(294, 510)
		Me.MainNavigationPane.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.MainNavigationPane.TabIndex = 0
		'MainNavigationPane.TitlePanel
		Me.MainNavigationPane.TitlePanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.MainNavigationPane.TitlePanel.DisabledBackColor = System.Drawing.Color.Empty
		Me.MainNavigationPane.TitlePanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.MainNavigationPane.TitlePanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MainNavigationPane.TitlePanel.Location = New System.Drawing.Point(1, 1)
		Me.MainNavigationPane.TitlePanel.Name = "panelTitle"
		Me.MainNavigationPane.TitlePanel.Size = New System.Drawing.Size(292, 20)
		Me.MainNavigationPane.TitlePanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
		Me.MainNavigationPane.TitlePanel.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(56, Byte), Integer), CType(CType(148, Byte), Integer))
		Me.MainNavigationPane.TitlePanel.Style.Border = DevComponents.DotNetBar.eBorderType.RaisedInner
		Me.MainNavigationPane.TitlePanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.MainNavigationPane.TitlePanel.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
		Me.MainNavigationPane.TitlePanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
		Me.MainNavigationPane.TitlePanel.Style.GradientAngle = 90
		Me.MainNavigationPane.TitlePanel.Style.MarginLeft = 4
		Me.MainNavigationPane.TitlePanel.TabIndex = 0
		Me.MainNavigationPane.TitlePanel.Text = "dAta"
		'NavigationPanePanel1
		Me.NavigationPanePanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.NavigationPanePanel1.Controls.Add(Me.GRANDEZZE)
		Me.NavigationPanePanel1.DisabledBackColor = System.Drawing.Color.Empty
		Me.NavigationPanePanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.NavigationPanePanel1.Location = New System.Drawing.Point(1, 21)
		Me.NavigationPanePanel1.Name = "NavigationPanePanel1"
		Me.NavigationPanePanel1.ParentItem = Me.ButtonItemData
		Me.NavigationPanePanel1.Size = New System.Drawing.Size(292, 455)
		Me.NavigationPanePanel1.Style.Alignment = System.Drawing.StringAlignment.Center
		Me.NavigationPanePanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
		Me.NavigationPanePanel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.NavigationPanePanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
		Me.NavigationPanePanel1.Style.GradientAngle = 90
		Me.NavigationPanePanel1.TabIndex = 2
		'GRANDEZZE
		Me.GRANDEZZE.BackColor = System.Drawing.Color.White
		Me.GRANDEZZE.Controls.Add(Me.SplitGruppiEOggetti)
		Me.GRANDEZZE.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GRANDEZZE.Location = New System.Drawing.Point(0, 0)
		Me.GRANDEZZE.Name = "GRANDEZZE"
		Me.GRANDEZZE.Size = New System.Drawing.Size(292, 455)
		Me.GRANDEZZE.TabIndex = 0
		Me.GRANDEZZE.TabStop = False
		Me.GRANDEZZE.Tag = "FRAME2_NOTEXT"
		'SplitGruppiEOggetti
		Me.SplitGruppiEOggetti.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitGruppiEOggetti.Location = New System.Drawing.Point(3, 16)
		Me.SplitGruppiEOggetti.Margin = New System.Windows.Forms.Padding(0)
		Me.SplitGruppiEOggetti.Name = "SplitGruppiEOggetti"
		'SplitGruppiEOggetti.Panel1
		Me.SplitGruppiEOggetti.Panel1Collapsed = True
		'SplitGruppiEOggetti.Panel2
		Me.SplitGruppiEOggetti.Panel2.Controls.Add(Me.ListaInfoSplitContainer)
		Me.SplitGruppiEOggetti.Size = New System.Drawing.Size(286, 436)
		Me.SplitGruppiEOggetti.SplitterDistance = 122
		Me.SplitGruppiEOggetti.TabIndex = 0
		'ListaInfoSplitContainer
		Me.ListaInfoSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ListaInfoSplitContainer.Location = New System.Drawing.Point(0, 0)
		Me.ListaInfoSplitContainer.Name = "ListaInfoSplitContainer"
		Me.ListaInfoSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
		'ListaInfoSplitContainer.Panel1
		Me.ListaInfoSplitContainer.Panel1.Controls.Add(Me.ElencoGruppiEOggettiTreeDEV)
		Me.ListaInfoSplitContainer.Panel1MinSize = 50
		'ListaInfoSplitContainer.Panel2
		Me.ListaInfoSplitContainer.Panel2.Controls.Add(Me.InfoControl)
		Me.ListaInfoSplitContainer.Panel2MinSize = 50
		Me.ListaInfoSplitContainer.Size = New System.Drawing.Size(286, 436)
		Me.ListaInfoSplitContainer.SplitterDistance = 196
		Me.ListaInfoSplitContainer.TabIndex = 1
		'ElencoGruppiEOggettiTreeDEV
		Me.ElencoGruppiEOggettiTreeDEV.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
		Me.ElencoGruppiEOggettiTreeDEV.BackColor = System.Drawing.SystemColors.Window
		Me.ElencoGruppiEOggettiTreeDEV.BackgroundStyle.Class = "TreeBorderKey"
		Me.ElencoGruppiEOggettiTreeDEV.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ElencoGruppiEOggettiTreeDEV.Columns.Add(Me.columnHeader7)
		Me.ElencoGruppiEOggettiTreeDEV.ColumnsVisible = False
		Me.ElencoGruppiEOggettiTreeDEV.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ElencoGruppiEOggettiTreeDEV.DragDropEnabled = False
		Me.ElencoGruppiEOggettiTreeDEV.DragDropNodeCopyEnabled = False
		Me.ElencoGruppiEOggettiTreeDEV.ExpandButtonType = DevComponents.AdvTree.eExpandButtonType.Triangle
		Me.ElencoGruppiEOggettiTreeDEV.GridColumnLines = False
		Me.ElencoGruppiEOggettiTreeDEV.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.ElencoGruppiEOggettiTreeDEV.Location = New System.Drawing.Point(0, 0)
		Me.ElencoGruppiEOggettiTreeDEV.MultiSelect = True
		Me.ElencoGruppiEOggettiTreeDEV.Name = "ElencoGruppiEOggettiTreeDEV"
		Me.ElencoGruppiEOggettiTreeDEV.NodeStyle = Me.MyNormalNodeStyle
		Me.ElencoGruppiEOggettiTreeDEV.NodeStyleSelected = Me.MySelectedNodeStyle
		Me.ElencoGruppiEOggettiTreeDEV.PathSeparator = ";"
		Me.ElencoGruppiEOggettiTreeDEV.Size = New System.Drawing.Size(286, 196)
		Me.ElencoGruppiEOggettiTreeDEV.Styles.Add(Me.MyNormalNodeStyle)
		Me.ElencoGruppiEOggettiTreeDEV.Styles.Add(Me.MySelectedNodeStyle)
		Me.ElencoGruppiEOggettiTreeDEV.TabIndex = 0
		Me.ElencoGruppiEOggettiTreeDEV.Visible = False
		'columnHeader7
		Me.columnHeader7.Editable = False
		Me.columnHeader7.Name = "columnHeader7"
		Me.columnHeader7.StretchToFill = True
		Me.columnHeader7.Text = "Group"
		Me.columnHeader7.Width.Absolute = 150
		'MyNormalNodeStyle
		Me.MyNormalNodeStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.MyNormalNodeStyle.Name = "MyNormalNodeStyle"
		Me.MyNormalNodeStyle.TextColor = System.Drawing.SystemColors.ControlText
		'MySelectedNodeStyle
		Me.MySelectedNodeStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.MySelectedNodeStyle.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(210, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(252, Byte), Integer))
		Me.MySelectedNodeStyle.BackColorGradientAngle = 90
		Me.MySelectedNodeStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.MySelectedNodeStyle.BorderBottomWidth = 1
		Me.MySelectedNodeStyle.BorderColor = System.Drawing.Color.DarkGray
		Me.MySelectedNodeStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.MySelectedNodeStyle.BorderLeftWidth = 1
		Me.MySelectedNodeStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.MySelectedNodeStyle.BorderRightWidth = 1
		Me.MySelectedNodeStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.MySelectedNodeStyle.BorderTopWidth = 1
		Me.MySelectedNodeStyle.CornerDiameter = 4
		Me.MySelectedNodeStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.MySelectedNodeStyle.Description = "BlueLight"
		Me.MySelectedNodeStyle.Name = "MySelectedNodeStyle"
		Me.MySelectedNodeStyle.PaddingBottom = 1
		Me.MySelectedNodeStyle.PaddingLeft = 1
		Me.MySelectedNodeStyle.PaddingRight = 1
		Me.MySelectedNodeStyle.PaddingTop = 1
		Me.MySelectedNodeStyle.TextColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(115, Byte), Integer))
		'InfoControl
		Me.InfoControl.ControlBox.CloseBox.Name = ""
		Me.InfoControl.ControlBox.MenuBox.Name = ""
		Me.InfoControl.ControlBox.Name = ""
		Me.InfoControl.ControlBox.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.InfoControl.ControlBox.MenuBox, Me.InfoControl.ControlBox.CloseBox})
		Me.InfoControl.Controls.Add(Me.SuperTabControlPanel1)
		Me.InfoControl.Controls.Add(Me.SuperTabControlPanel3)
		Me.InfoControl.Controls.Add(Me.SuperTabControlPanel2)
		Me.InfoControl.Dock = System.Windows.Forms.DockStyle.Fill
		Me.InfoControl.Location = New System.Drawing.Point(0, 0)
		Me.InfoControl.Name = "InfoControl"
		Me.InfoControl.ReorderTabsEnabled = True
		Me.InfoControl.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
		Me.InfoControl.SelectedTabIndex = 0
		Me.InfoControl.Size = New System.Drawing.Size(286, 236)
		Me.InfoControl.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.InfoControl.TabIndex = 0
		Me.InfoControl.Tabs.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.NotesTabItem, Me.RelationTabItem, Me.HistoryTabItem})
		'SuperTabControlPanel1
		Me.SuperTabControlPanel1.Controls.Add(Me.Notes)
		Me.SuperTabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SuperTabControlPanel1.Location = New System.Drawing.Point(0, 25)
		Me.SuperTabControlPanel1.Name = "SuperTabControlPanel1"
		Me.SuperTabControlPanel1.Size = New System.Drawing.Size(286, 211)
		Me.SuperTabControlPanel1.TabIndex = 1
		Me.SuperTabControlPanel1.TabItem = Me.NotesTabItem
		'Notes
		Me.Notes.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Notes.Location = New System.Drawing.Point(0, 0)
		Me.Notes.Multiline = True
		Me.Notes.Name = "Notes"
		Me.Notes.ReadOnly = True
		Me.Notes.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.Notes.Size = New System.Drawing.Size(286, 211)
		Me.Notes.TabIndex = 1
		'NotesTabItem
		Me.NotesTabItem.AttachedControl = Me.SuperTabControlPanel1
		Me.NotesTabItem.GlobalItem = False
		Me.NotesTabItem.Name = "NotesTabItem"
		Me.NotesTabItem.Tag = "COLUMN_O_NOTES"
		Me.NotesTabItem.Text = "n"
		'SuperTabControlPanel3
		Me.SuperTabControlPanel3.Controls.Add(Me.HistoryGrid)
		Me.SuperTabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SuperTabControlPanel3.Location = New System.Drawing.Point(0, 25)
		Me.SuperTabControlPanel3.Name = "SuperTabControlPanel3"
		Me.SuperTabControlPanel3.Size = New System.Drawing.Size(286, 211)
		Me.SuperTabControlPanel3.TabIndex = 0
		Me.SuperTabControlPanel3.TabItem = Me.HistoryTabItem
		'HistoryGrid
		Me.HistoryGrid.AllowUserToAddRows = False
		Me.HistoryGrid.AllowUserToDeleteRows = False
		Me.HistoryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
		Me.HistoryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.HistoryGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Entry_STATE, Me.Entry_CSUS, Me.Entry_DATE, Me.Entry_CSWP, Me.Entry_CSPR, Me.Entry_REMARK, Me.Entry_CSTV, Me.Entry_CSTO, Me.Entry_CSPI, Me.Entry_CSDI, Me.Entry_SD})
		Me.HistoryGrid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.HistoryGrid.EnableHeadersVisualStyles = False
		Me.HistoryGrid.Location = New System.Drawing.Point(0, 0)
		Me.HistoryGrid.Name = "HistoryGrid"
		Me.HistoryGrid.ReadOnly = True
		Me.HistoryGrid.Size = New System.Drawing.Size(286, 211)
		Me.HistoryGrid.TabIndex = 0
		'Entry_STATE
		Me.Entry_STATE.HeaderText = "State"
		Me.Entry_STATE.Name = "Entry_STATE"
		Me.Entry_STATE.ReadOnly = True
		Me.Entry_STATE.Width = 57
		'Entry_CSUS
		Me.Entry_CSUS.HeaderText = "User"
		Me.Entry_CSUS.Name = "Entry_CSUS"
		Me.Entry_CSUS.ReadOnly = True
		Me.Entry_CSUS.Width = 54
		'Entry_DATE
		Me.Entry_DATE.HeaderText = "Date"
		Me.Entry_DATE.Name = "Entry_DATE"
		Me.Entry_DATE.ReadOnly = True
		Me.Entry_DATE.Width = 55
		'Entry_CSWP
		Me.Entry_CSWP.HeaderText = "Work Package"
		Me.Entry_CSWP.Name = "Entry_CSWP"
		Me.Entry_CSWP.ReadOnly = True
		Me.Entry_CSWP.Width = 96
		'Entry_CSPR
		Me.Entry_CSPR.HeaderText = "Project Info"
		Me.Entry_CSPR.Name = "Entry_CSPR"
		Me.Entry_CSPR.ReadOnly = True
		Me.Entry_CSPR.Width = 79
		'Entry_REMARK
		Me.Entry_REMARK.HeaderText = "Notes"
		Me.Entry_REMARK.Name = "Entry_REMARK"
		Me.Entry_REMARK.ReadOnly = True
		Me.Entry_REMARK.Width = 60
		'Entry_CSTV
		Me.Entry_CSTV.HeaderText = "Target Variant"
		Me.Entry_CSTV.Name = "Entry_CSTV"
		Me.Entry_CSTV.ReadOnly = True
		Me.Entry_CSTV.Width = 91
		'Entry_CSTO
		Me.Entry_CSTO.HeaderText = "Test Object"
		Me.Entry_CSTO.Name = "Entry_CSTO"
		Me.Entry_CSTO.ReadOnly = True
		Me.Entry_CSTO.Width = 80
		'Entry_CSPI
		Me.Entry_CSPI.HeaderText = "Program Identifier"
		Me.Entry_CSPI.Name = "Entry_CSPI"
		Me.Entry_CSPI.ReadOnly = True
		Me.Entry_CSPI.Width = 105
		'Entry_CSDI
		Me.Entry_CSDI.HeaderText = "Data Identifier"
		Me.Entry_CSDI.Name = "Entry_CSDI"
		Me.Entry_CSDI.ReadOnly = True
		Me.Entry_CSDI.Width = 90
		'Entry_SD
		Me.Entry_SD.HeaderText = "SD"
		Me.Entry_SD.Name = "Entry_SD"
		Me.Entry_SD.ReadOnly = True
		Me.Entry_SD.Visible = False
		Me.Entry_SD.Width = 47
		'HistoryTabItem
		Me.HistoryTabItem.AttachedControl = Me.SuperTabControlPanel3
		Me.HistoryTabItem.GlobalItem = False
		Me.HistoryTabItem.Name = "HistoryTabItem"
		Me.HistoryTabItem.Tag = "COLUMN_O_HISTORY"
		Me.HistoryTabItem.Text = "h"
		Me.HistoryTabItem.Visible = False
		'SuperTabControlPanel2
		Me.SuperTabControlPanel2.Controls.Add(Me.LayoutMappa)
		Me.SuperTabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SuperTabControlPanel2.Location = New System.Drawing.Point(0, 25)
		Me.SuperTabControlPanel2.Name = "SuperTabControlPanel2"
		Me.SuperTabControlPanel2.Size = New System.Drawing.Size(286, 210)
		Me.SuperTabControlPanel2.TabIndex = 0
		Me.SuperTabControlPanel2.TabItem = Me.RelationTabItem
		'LayoutMappa
		Me.LayoutMappa.ColumnCount = 1
		Me.LayoutMappa.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutMappa.Controls.Add(Me.PannelloZoom, 0, 0)
		Me.LayoutMappa.Controls.Add(Me.AlberoMappa, 0, 1)
		Me.LayoutMappa.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LayoutMappa.Location = New System.Drawing.Point(0, 0)
		Me.LayoutMappa.Margin = New System.Windows.Forms.Padding(0)
		Me.LayoutMappa.Name = "LayoutMappa"
		Me.LayoutMappa.RowCount = 2
		Me.LayoutMappa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
		Me.LayoutMappa.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutMappa.Size = New System.Drawing.Size(286, 210)
		Me.LayoutMappa.TabIndex = 3
		'PannelloZoom
		Me.PannelloZoom.BackColor = System.Drawing.Color.WhiteSmoke
		Me.PannelloZoom.Controls.Add(Me.QZoom)
		Me.PannelloZoom.Controls.Add(Me.labelZoom)
		Me.PannelloZoom.Controls.Add(Me.trackBarZoom)
		Me.PannelloZoom.Dock = System.Windows.Forms.DockStyle.Top
		Me.PannelloZoom.Location = New System.Drawing.Point(3, 3)
		Me.PannelloZoom.Name = "PannelloZoom"
		Me.PannelloZoom.Size = New System.Drawing.Size(280, 31)
		Me.PannelloZoom.TabIndex = 3
		'QZoom
		Me.QZoom.Location = New System.Drawing.Point(46, 8)
		Me.QZoom.Name = "QZoom"
		Me.QZoom.Size = New System.Drawing.Size(37, 15)
		Me.QZoom.TabIndex = 0
		Me.QZoom.Text = "100%"
		'labelZoom
		Me.labelZoom.Location = New System.Drawing.Point(3, 8)
		Me.labelZoom.Name = "labelZoom"
		Me.labelZoom.Size = New System.Drawing.Size(47, 17)
		Me.labelZoom.TabIndex = 1
		Me.labelZoom.Text = "Zoom: "
		'trackBarZoom
		Me.trackBarZoom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.trackBarZoom.AutoSize = False
		Me.trackBarZoom.LargeChange = 50
		Me.trackBarZoom.Location = New System.Drawing.Point(89, 4)
		Me.trackBarZoom.Maximum = 400
		Me.trackBarZoom.Minimum = 30
		Me.trackBarZoom.Name = "trackBarZoom"
		Me.trackBarZoom.Size = New System.Drawing.Size(187, 24)
		Me.trackBarZoom.SmallChange = 10
		Me.trackBarZoom.TabIndex = 0
		Me.trackBarZoom.TickStyle = System.Windows.Forms.TickStyle.None
		Me.trackBarZoom.Value = 100
		'AlberoMappa
		Me.AlberoMappa.AllowDrop = True
		Me.AlberoMappa.AutoScrollMinSize = New System.Drawing.Size(27, 29)
		Me.AlberoMappa.BackColor = System.Drawing.Color.White
		Me.AlberoMappa.CommandBackColorGradientAngle = 90
		Me.AlberoMappa.CommandMouseOverBackColor2SchemePart = DevComponents.Tree.eColorSchemePart.ItemHotBackground2
		Me.AlberoMappa.CommandMouseOverBackColorGradientAngle = 90
		Me.AlberoMappa.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AlberoMappa.ExpandLineColorSchemePart = DevComponents.Tree.eColorSchemePart.BarDockedBorder
		Me.AlberoMappa.LicenseKey = "EB364C34-3CE3-4cd6-BB1B-13513ABE0D62"
		Me.AlberoMappa.Location = New System.Drawing.Point(3, 40)
		Me.AlberoMappa.Name = "AlberoMappa"
		Me.AlberoMappa.Nodes.AddRange(New DevComponents.Tree.Node() {Me.RootNode})
		Me.AlberoMappa.NodesConnector = GetPrimaryNodeConnector()
		Me.AlberoMappa.NodeStyle = Me.ElementStyle1
		Me.AlberoMappa.PathSeparator = ""
		Me.AlberoMappa.RootConnector = GetSecondaryNodeConnector()
		Me.AlberoMappa.Size = New System.Drawing.Size(280, 167)
		Me.AlberoMappa.Styles.Add(Me.ElementStyle1)
		Me.AlberoMappa.SuspendPaint = False
		Me.AlberoMappa.TabIndex = 0
		Me.AlberoMappa.Text = "TreeGX1"
		'RootNode
		Me.RootNode.Expanded = True
		Me.RootNode.Name = "RootNode"
		Me.RootNode.Text = "---"
		GetPrimaryNodeConnector().LineWidth = 5
		'ElementStyle1
		Me.ElementStyle1.BackColor2SchemePart = DevComponents.Tree.eColorSchemePart.BarBackground2
		Me.ElementStyle1.BackColorGradientAngle = 90
		Me.ElementStyle1.BackColorSchemePart = DevComponents.Tree.eColorSchemePart.BarBackground
		Me.ElementStyle1.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
		Me.ElementStyle1.BorderBottomWidth = 1
		Me.ElementStyle1.BorderColorSchemePart = DevComponents.Tree.eColorSchemePart.BarDockedBorder
		Me.ElementStyle1.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
		Me.ElementStyle1.BorderLeftWidth = 1
		Me.ElementStyle1.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
		Me.ElementStyle1.BorderRightWidth = 1
		Me.ElementStyle1.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
		Me.ElementStyle1.BorderTopWidth = 1
		Me.ElementStyle1.CornerDiameter = 4
		Me.ElementStyle1.CornerType = DevComponents.Tree.eCornerType.Rounded
		Me.ElementStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ElementStyle1.Name = "ElementStyle1"
		Me.ElementStyle1.PaddingBottom = 3
		Me.ElementStyle1.PaddingLeft = 3
		Me.ElementStyle1.PaddingRight = 3
		Me.ElementStyle1.PaddingTop = 3
		Me.ElementStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
		GetSecondaryNodeConnector().LineWidth = 5
		'RelationTabItem
		Me.RelationTabItem.AttachedControl = Me.SuperTabControlPanel2
		Me.RelationTabItem.GlobalItem = False
		Me.RelationTabItem.Name = "RelationTabItem"
		Me.RelationTabItem.Tag = "COLUMN_O_GROUPS"
		Me.RelationTabItem.Text = "g"
		'ButtonItemData
		Me.ButtonItemData.Checked = True
		Me.ButtonItemData.Image = My.Resources.Resources.graph3d
		Me.ButtonItemData.ImageFixedSize = New System.Drawing.Size(16, 16)
		Me.ButtonItemData.Name = "ButtonItemData"
		Me.ButtonItemData.OptionGroup = "navBar"
		Me.ButtonItemData.Text = "dAta"
		'NavigationPanePanel2
		Me.NavigationPanePanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.NavigationPanePanel2.Controls.Add(Me.GeneraleLayout)
		Me.NavigationPanePanel2.DisabledBackColor = System.Drawing.Color.Empty
		Me.NavigationPanePanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.NavigationPanePanel2.Location = New System.Drawing.Point(1, 1)
		Me.NavigationPanePanel2.Name = "NavigationPanePanel2"
		Me.NavigationPanePanel2.ParentItem = Me.ButtonItemDevice
		Me.NavigationPanePanel2.Size = New System.Drawing.Size(292, 475)
		Me.NavigationPanePanel2.Style.Alignment = System.Drawing.StringAlignment.Center
		Me.NavigationPanePanel2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
		Me.NavigationPanePanel2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.NavigationPanePanel2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
		Me.NavigationPanePanel2.Style.GradientAngle = 90
		Me.NavigationPanePanel2.TabIndex = 3
		'ButtonItemDevice
		Me.ButtonItemDevice.Image = My.Resources.Resources.memory_164_32
		Me.ButtonItemDevice.ImageFixedSize = New System.Drawing.Size(16, 16)
		Me.ButtonItemDevice.Name = "ButtonItemDevice"
		Me.ButtonItemDevice.OptionGroup = "navBar"
		Me.ButtonItemDevice.Text = "dEvice"
		'GroupBoxPrincipaleArrayCalibrazione
		Me.GroupBoxPrincipaleArrayCalibrazione.Controls.Add(Me.LayOutVettore)
		Me.GroupBoxPrincipaleArrayCalibrazione.Dock = System.Windows.Forms.DockStyle.Fill
		Me.GroupBoxPrincipaleArrayCalibrazione.Location = New System.Drawing.Point(0, 0)
		Me.GroupBoxPrincipaleArrayCalibrazione.Margin = New System.Windows.Forms.Padding(0)
		Me.GroupBoxPrincipaleArrayCalibrazione.Name = "GroupBoxPrincipaleArrayCalibrazione"
		Me.GroupBoxPrincipaleArrayCalibrazione.Size = New System.Drawing.Size(497, 510)
		Me.GroupBoxPrincipaleArrayCalibrazione.TabIndex = 1
		Me.GroupBoxPrincipaleArrayCalibrazione.TabStop = False
		Me.GroupBoxPrincipaleArrayCalibrazione.Text = "-"
		'LayOutVettore
		Me.LayOutVettore.ColumnCount = 1
		Me.LayOutVettore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayOutVettore.Controls.Add(Me.SplitGridE2D, 0, 2)
		Me.LayOutVettore.Controls.Add(Me.ContenitoreDeiMenuPrincipali, 0, 1)
		Me.LayOutVettore.Controls.Add(Me.InfoAssiCondivisi, 0, 0)
		Me.LayOutVettore.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LayOutVettore.Location = New System.Drawing.Point(3, 16)
		Me.LayOutVettore.Margin = New System.Windows.Forms.Padding(0)
		Me.LayOutVettore.Name = "LayOutVettore"
		Me.LayOutVettore.RowCount = 3
		Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
		Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
		Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.LayOutVettore.Size = New System.Drawing.Size(491, 491)
		Me.LayOutVettore.TabIndex = 0
		'SplitGridE2D
		Me.SplitGridE2D.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitGridE2D.Location = New System.Drawing.Point(0, 49)
		Me.SplitGridE2D.Margin = New System.Windows.Forms.Padding(0)
		Me.SplitGridE2D.Name = "SplitGridE2D"
		Me.SplitGridE2D.Orientation = System.Windows.Forms.Orientation.Horizontal
		'SplitGridE2D.Panel1
		Me.SplitGridE2D.Panel1.Controls.Add(Me.SplitGridE3d)
		'SplitGridE2D.Panel2
		Me.SplitGridE2D.Panel2.Controls.Add(Me.LayoutMenuEGrafico2d)
		Me.SplitGridE2D.Size = New System.Drawing.Size(491, 442)
		Me.SplitGridE2D.SplitterDistance = 269
		Me.SplitGridE2D.TabIndex = 37
		'SplitGridE3d
		Me.SplitGridE3d.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitGridE3d.Location = New System.Drawing.Point(0, 0)
		Me.SplitGridE3d.Margin = New System.Windows.Forms.Padding(0)
		Me.SplitGridE3d.Name = "SplitGridE3d"
		'SplitGridE3d.Panel1
		Me.SplitGridE3d.Panel1.Controls.Add(Me.Grid_layout)
		'SplitGridE3d.Panel2
		Me.SplitGridE3d.Panel2.Controls.Add(Me.Grafici)
		Me.SplitGridE3d.Panel2.Controls.Add(Me.Menu3d)
		Me.SplitGridE3d.Size = New System.Drawing.Size(491, 269)
		Me.SplitGridE3d.SplitterDistance = 293
		Me.SplitGridE3d.TabIndex = 35
		'Grid_layout
		Me.Grid_layout.ColumnCount = 2
		Me.Grid_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
		Me.Grid_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.Grid_layout.Controls.Add(Me.BPGrid_Row0, 1, 0)
		Me.Grid_layout.Controls.Add(Me.BPGrid_Column0, 0, 1)
		Me.Grid_layout.Controls.Add(Me.Sfondogrid, 1, 1)
		Me.Grid_layout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Grid_layout.Location = New System.Drawing.Point(0, 0)
		Me.Grid_layout.Margin = New System.Windows.Forms.Padding(0)
		Me.Grid_layout.Name = "Grid_layout"
		Me.Grid_layout.RowCount = 2
		Me.Grid_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
		Me.Grid_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.Grid_layout.Size = New System.Drawing.Size(293, 269)
		Me.Grid_layout.TabIndex = 8
		'BPGrid_Row0
		Me.BPGrid_Row0.AllowUserToAddRows = False
		Me.BPGrid_Row0.AllowUserToDeleteRows = False
		Me.BPGrid_Row0.AllowUserToResizeColumns = False
		Me.BPGrid_Row0.AllowUserToResizeRows = False
		Me.BPGrid_Row0.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.BPGrid_Row0.BackgroundColor = System.Drawing.Color.White
		Me.BPGrid_Row0.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
		DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
		DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.BPGrid_Row0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle18
		Me.BPGrid_Row0.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.BPGrid_Row0.DefaultCellStyle = DataGridViewCellStyle19
		Me.BPGrid_Row0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BPGrid_Row0.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
		Me.BPGrid_Row0.Location = New System.Drawing.Point(25, 3)
		Me.BPGrid_Row0.Name = "BPGrid_Row0"
		DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle20.BackColor = System.Drawing.SystemColors.Control
		DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle20.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle20.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle20.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.BPGrid_Row0.RowHeadersDefaultCellStyle = DataGridViewCellStyle20
		Me.BPGrid_Row0.RowHeadersVisible = False
		Me.BPGrid_Row0.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.BPGrid_Row0.Size = New System.Drawing.Size(265, 16)
		Me.BPGrid_Row0.StandardTab = True
		Me.BPGrid_Row0.TabIndex = 8
		'BPGrid_Column0
		Me.BPGrid_Column0.AllowUserToAddRows = False
		Me.BPGrid_Column0.AllowUserToDeleteRows = False
		Me.BPGrid_Column0.AllowUserToResizeColumns = False
		Me.BPGrid_Column0.AllowUserToResizeRows = False
		Me.BPGrid_Column0.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
		Me.BPGrid_Column0.BackgroundColor = System.Drawing.Color.White
		Me.BPGrid_Column0.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
		DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle21.BackColor = System.Drawing.SystemColors.Control
		DataGridViewCellStyle21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle21.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle21.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle21.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.BPGrid_Column0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle21
		Me.BPGrid_Column0.ColumnHeadersVisible = False
		DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle22.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle22.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle22.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle22.SelectionForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle22.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.BPGrid_Column0.DefaultCellStyle = DataGridViewCellStyle22
		Me.BPGrid_Column0.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BPGrid_Column0.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
		Me.BPGrid_Column0.Location = New System.Drawing.Point(3, 25)
		Me.BPGrid_Column0.Name = "BPGrid_Column0"
		DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle23.BackColor = System.Drawing.SystemColors.Control
		DataGridViewCellStyle23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle23.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle23.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle23.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle23.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.BPGrid_Column0.RowHeadersDefaultCellStyle = DataGridViewCellStyle23
		Me.BPGrid_Column0.RowHeadersWidth = 60
		DataGridViewCellStyle24.ForeColor = System.Drawing.Color.Black
		Me.BPGrid_Column0.RowsDefaultCellStyle = DataGridViewCellStyle24
		Me.BPGrid_Column0.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.BPGrid_Column0.Size = New System.Drawing.Size(16, 241)
		Me.BPGrid_Column0.StandardTab = True
		Me.BPGrid_Column0.TabIndex = 9
		'Sfondogrid
		Me.Sfondogrid.Controls.Add(Me.PanelExGrid)
		Me.Sfondogrid.Controls.Add(Me.GridExpandableSplitter)
		Me.Sfondogrid.Controls.Add(Me.EditOptions)
		Me.Sfondogrid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Sfondogrid.Location = New System.Drawing.Point(25, 25)
		Me.Sfondogrid.Name = "Sfondogrid"
		Me.Sfondogrid.Size = New System.Drawing.Size(265, 241)
		Me.Sfondogrid.TabIndex = 10
		'PanelExGrid
		Me.PanelExGrid.CanvasColor = System.Drawing.SystemColors.Control
		Me.PanelExGrid.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.PanelExGrid.Controls.Add(Me.Grid_New)
		Me.PanelExGrid.DisabledBackColor = System.Drawing.Color.Empty
		Me.PanelExGrid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PanelExGrid.Location = New System.Drawing.Point(0, 0)
		Me.PanelExGrid.Name = "PanelExGrid"
		Me.PanelExGrid.Size = New System.Drawing.Size(79, 241)
		Me.PanelExGrid.Style.Alignment = System.Drawing.StringAlignment.Center
		Me.PanelExGrid.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
		Me.PanelExGrid.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
		Me.PanelExGrid.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.PanelExGrid.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
		Me.PanelExGrid.Style.GradientAngle = 90
		Me.PanelExGrid.TabIndex = 11
		'Grid_New
		Me.Grid_New.AllowUserToAddRows = False
		Me.Grid_New.AllowUserToDeleteRows = False
		Me.Grid_New.AllowUserToResizeColumns = False
		Me.Grid_New.AllowUserToResizeRows = False
		Me.Grid_New.BackgroundColor = System.Drawing.SystemColors.Control
		Me.Grid_New.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
		DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle25.BackColor = System.Drawing.Color.PowderBlue
		DataGridViewCellStyle25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Grid_New.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle25
		Me.Grid_New.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
		Me.Grid_New.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
		DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle26.BackColor = System.Drawing.Color.White
		DataGridViewCellStyle26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle26.ForeColor = System.Drawing.Color.Black
		DataGridViewCellStyle26.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle26.SelectionForeColor = System.Drawing.Color.Black
		DataGridViewCellStyle26.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.Grid_New.DefaultCellStyle = DataGridViewCellStyle26
		Me.Grid_New.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Grid_New.EnableHeadersVisualStyles = False
		Me.Grid_New.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
		Me.Grid_New.Location = New System.Drawing.Point(0, 0)
		Me.Grid_New.Name = "Grid_New"
		Me.Grid_New.ReadOnly = True
		DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle27.BackColor = System.Drawing.Color.Cyan
		DataGridViewCellStyle27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle27.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle27.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle27.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle27.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Grid_New.RowHeadersDefaultCellStyle = DataGridViewCellStyle27
		Me.Grid_New.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
		DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle28.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Grid_New.RowsDefaultCellStyle = DataGridViewCellStyle28
		Me.Grid_New.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
		Me.Grid_New.Size = New System.Drawing.Size(79, 241)
		Me.Grid_New.StandardTab = True
		Me.Grid_New.TabIndex = 7
		'Column1
		Me.Column1.HeaderText = "Column1"
		Me.Column1.Name = "Column1"
		Me.Column1.ReadOnly = True
		Me.Column1.Width = 73
		'Column2
		Me.Column2.HeaderText = "Column2"
		Me.Column2.Name = "Column2"
		Me.Column2.ReadOnly = True
		Me.Column2.Width = 73
		'GridExpandableSplitter
		Me.GridExpandableSplitter.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.GridExpandableSplitter.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
		Me.GridExpandableSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.GridExpandableSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
		Me.GridExpandableSplitter.Dock = System.Windows.Forms.DockStyle.Right
		Me.GridExpandableSplitter.ExpandableControl = Me.EditOptions
		Me.GridExpandableSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
		Me.GridExpandableSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.GridExpandableSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.GridExpandableSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
		Me.GridExpandableSplitter.ForeColor = System.Drawing.Color.Black
		Me.GridExpandableSplitter.GripDarkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.GridExpandableSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
		Me.GridExpandableSplitter.GripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.GridExpandableSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
		Me.GridExpandableSplitter.HotBackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
		Me.GridExpandableSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(94, Byte), Integer))
		Me.GridExpandableSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
		Me.GridExpandableSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground
		Me.GridExpandableSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
		Me.GridExpandableSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.GridExpandableSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.GridExpandableSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
		Me.GridExpandableSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
		Me.GridExpandableSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.GridExpandableSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.GridExpandableSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
		Me.GridExpandableSplitter.Location = New System.Drawing.Point(79, 0)
		Me.GridExpandableSplitter.Name = "GridExpandableSplitter"
		Me.GridExpandableSplitter.Size = New System.Drawing.Size(6, 241)
		Me.GridExpandableSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
		Me.GridExpandableSplitter.TabIndex = 10
		Me.GridExpandableSplitter.TabStop = False
		'EditOptions
		Me.EditOptions.AutoScroll = True
		Me.EditOptions.BackColor = System.Drawing.Color.White
		Me.EditOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.EditOptions.Controls.Add(Me.EditLayout)
		Me.EditOptions.DisabledBackColor = System.Drawing.Color.Empty
		Me.EditOptions.Dock = System.Windows.Forms.DockStyle.Right
		Me.EditOptions.Location = New System.Drawing.Point(85, 0)
		Me.EditOptions.MinimumSize = New System.Drawing.Size(180, 0)
		Me.EditOptions.Name = "EditOptions"
		Me.EditOptions.Size = New System.Drawing.Size(180, 241)
		Me.EditOptions.Style.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.EditOptions.Style.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.EditOptions.Style.BackColorGradientAngle = 90
		Me.EditOptions.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.EditOptions.Style.BorderBottomWidth = 1
		Me.EditOptions.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
		Me.EditOptions.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.EditOptions.Style.BorderLeftWidth = 1
		Me.EditOptions.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.EditOptions.Style.BorderRightWidth = 1
		Me.EditOptions.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.EditOptions.Style.BorderTopWidth = 2
		Me.EditOptions.Style.CornerDiameter = 4
		Me.EditOptions.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded
		Me.EditOptions.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
		Me.EditOptions.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
		Me.EditOptions.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
		Me.EditOptions.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.EditOptions.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.EditOptions.TabIndex = 9
		'EditLayout
		Me.EditLayout.BackColor = System.Drawing.Color.White
		Me.EditLayout.Controls.Add(Me.PercShiftDI)
		Me.EditLayout.Controls.Add(Me.PercDI)
		Me.EditLayout.Controls.Add(Me.AbsShiftIncDI)
		Me.EditLayout.Controls.Add(Me.AbsIncDI)
		Me.EditLayout.Controls.Add(Me.PercCheckBox)
		Me.EditLayout.Controls.Add(Me.AbsCheckBox)
		Me.EditLayout.Dock = System.Windows.Forms.DockStyle.Top
		Me.EditLayout.ForeColor = System.Drawing.Color.Black
		Me.EditLayout.Location = New System.Drawing.Point(0, 0)
		Me.EditLayout.Name = "EditLayout"
		Me.EditLayout.RootGroup.Items.AddRange(New DevComponents.DotNetBar.Layout.LayoutItemBase() {Me.AbsCheckLayoutControlItem, Me.AbsIncLayoutControlItem, Me.AbsShiftIncLayoutControlItem, Me.LayoutControlItem1, Me.PercIncLayoutControlItem, Me.PercShiftIncLayoutControlItem})
		Me.EditLayout.Size = New System.Drawing.Size(174, 210)
		Me.EditLayout.TabIndex = 0
		'PercShiftDI
		Me.PercShiftDI.BackgroundStyle.Class = "DateTimeInputBackground"
		Me.PercShiftDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.PercShiftDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
		Me.PercShiftDI.Increment = 1.0R
		Me.PercShiftDI.Location = New System.Drawing.Point(78, 144)
		Me.PercShiftDI.Margin = New System.Windows.Forms.Padding(0)
		Me.PercShiftDI.Name = "PercShiftDI"
		Me.PercShiftDI.ShowUpDown = True
		Me.PercShiftDI.Size = New System.Drawing.Size(92, 20)
		Me.PercShiftDI.TabIndex = 5
		'PercDI
		Me.PercDI.BackgroundStyle.Class = "DateTimeInputBackground"
		Me.PercDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.PercDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
		Me.PercDI.Increment = 1.0R
		Me.PercDI.Location = New System.Drawing.Point(78, 117)
		Me.PercDI.Margin = New System.Windows.Forms.Padding(0)
		Me.PercDI.Name = "PercDI"
		Me.PercDI.ShowUpDown = True
		Me.PercDI.Size = New System.Drawing.Size(92, 20)
		Me.PercDI.TabIndex = 4
		'AbsShiftIncDI
		Me.AbsShiftIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
		Me.AbsShiftIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.AbsShiftIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
		Me.AbsShiftIncDI.Increment = 1.0R
		Me.AbsShiftIncDI.Location = New System.Drawing.Point(78, 60)
		Me.AbsShiftIncDI.Margin = New System.Windows.Forms.Padding(0)
		Me.AbsShiftIncDI.Name = "AbsShiftIncDI"
		Me.AbsShiftIncDI.ShowUpDown = True
		Me.AbsShiftIncDI.Size = New System.Drawing.Size(92, 20)
		Me.AbsShiftIncDI.TabIndex = 2
		'AbsIncDI
		Me.AbsIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
		Me.AbsIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.AbsIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
		Me.AbsIncDI.Increment = 1.0R
		Me.AbsIncDI.Location = New System.Drawing.Point(78, 33)
		Me.AbsIncDI.Margin = New System.Windows.Forms.Padding(0)
		Me.AbsIncDI.Name = "AbsIncDI"
		Me.AbsIncDI.ShowUpDown = True
		Me.AbsIncDI.Size = New System.Drawing.Size(92, 20)
		Me.AbsIncDI.TabIndex = 1
		'PercCheckBox
		Me.PercCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.PercCheckBox.Location = New System.Drawing.Point(4, 87)
		Me.PercCheckBox.Margin = New System.Windows.Forms.Padding(0)
		Me.PercCheckBox.Name = "PercCheckBox"
		Me.PercCheckBox.Size = New System.Drawing.Size(166, 24)
		Me.PercCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.PercCheckBox.TabIndex = 3
		Me.PercCheckBox.Text = "Perc"
		'AbsCheckBox
		Me.AbsCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.AbsCheckBox.Checked = True
		Me.AbsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
		Me.AbsCheckBox.CheckValue = "Y"
		Me.AbsCheckBox.Location = New System.Drawing.Point(4, 3)
		Me.AbsCheckBox.Margin = New System.Windows.Forms.Padding(0)
		Me.AbsCheckBox.Name = "AbsCheckBox"
		Me.AbsCheckBox.Size = New System.Drawing.Size(166, 24)
		Me.AbsCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.AbsCheckBox.TabIndex = 0
		Me.AbsCheckBox.Text = "Abs"
		'AbsCheckLayoutControlItem
		Me.AbsCheckLayoutControlItem.Control = Me.AbsCheckBox
		Me.AbsCheckLayoutControlItem.Height = 30
		Me.AbsCheckLayoutControlItem.MinSize = New System.Drawing.Size(64, 17)
		Me.AbsCheckLayoutControlItem.Name = "AbsCheckLayoutControlItem"
		Me.AbsCheckLayoutControlItem.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.AbsCheckLayoutControlItem.Width = 100
		Me.AbsCheckLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'AbsIncLayoutControlItem
		Me.AbsIncLayoutControlItem.Control = Me.AbsIncDI
		Me.AbsIncLayoutControlItem.Height = 27
		Me.AbsIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 17)
		Me.AbsIncLayoutControlItem.Name = "AbsIncLayoutControlItem"
		Me.AbsIncLayoutControlItem.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.AbsIncLayoutControlItem.Text = "Abs inc:"
		Me.AbsIncLayoutControlItem.Width = 100
		Me.AbsIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'AbsShiftIncLayoutControlItem
		Me.AbsShiftIncLayoutControlItem.Control = Me.AbsShiftIncDI
		Me.AbsShiftIncLayoutControlItem.Height = 27
		Me.AbsShiftIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 17)
		Me.AbsShiftIncLayoutControlItem.Name = "AbsShiftIncLayoutControlItem"
		Me.AbsShiftIncLayoutControlItem.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.AbsShiftIncLayoutControlItem.Text = "Abs Shift Inc:"
		Me.AbsShiftIncLayoutControlItem.Width = 100
		Me.AbsShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'LayoutControlItem1
		Me.LayoutControlItem1.Control = Me.PercCheckBox
		Me.LayoutControlItem1.Height = 30
		Me.LayoutControlItem1.MinSize = New System.Drawing.Size(64, 17)
		Me.LayoutControlItem1.Name = "LayoutControlItem1"
		Me.LayoutControlItem1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.LayoutControlItem1.Width = 100
		Me.LayoutControlItem1.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'PercIncLayoutControlItem
		Me.PercIncLayoutControlItem.Control = Me.PercDI
		Me.PercIncLayoutControlItem.Height = 27
		Me.PercIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 17)
		Me.PercIncLayoutControlItem.Name = "PercIncLayoutControlItem"
		Me.PercIncLayoutControlItem.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.PercIncLayoutControlItem.Text = "Perc:"
		Me.PercIncLayoutControlItem.Width = 100
		Me.PercIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'PercShiftIncLayoutControlItem
		Me.PercShiftIncLayoutControlItem.Control = Me.PercShiftDI
		Me.PercShiftIncLayoutControlItem.Height = 27
		Me.PercShiftIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 17)
		Me.PercShiftIncLayoutControlItem.Name = "PercShiftIncLayoutControlItem"
		Me.PercShiftIncLayoutControlItem.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
		Me.PercShiftIncLayoutControlItem.Text = "Perc Shift:"
		Me.PercShiftIncLayoutControlItem.Width = 100
		Me.PercShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
		'Grafici
		Me.Grafici.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Grafici.Location = New System.Drawing.Point(0, 25)
		Me.Grafici.Name = "Grafici"
		'Grafici.Panel1
		Me.Grafici.Panel1Collapsed = True
		'Grafici.Panel2
		Me.Grafici.Panel2.Controls.Add(Me.Chart3d)
		Me.Grafici.Size = New System.Drawing.Size(194, 244)
		Me.Grafici.SplitterDistance = 91
		Me.Grafici.TabIndex = 4
		'Chart3d
		Me.Chart3d.AutoRefresh = False
		Me.Chart3d.BackColor = System.Drawing.SystemColors.Control
		Me.Chart3d.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Chart3d.InputKeys = New System.Windows.Forms.Keys(-1) {}
		Me.Chart3d.Location = New System.Drawing.Point(0, 0)
		Me.Chart3d.Name = "Chart3d"
		Me.Chart3d.Size = New System.Drawing.Size(194, 244)
		Me.Chart3d.State = CType(resources.GetObject("Chart3d.State"), Nevron.Chart.WinForm.NState)
		Me.Chart3d.TabIndex = 0
		Me.Chart3d.Text = "NChartControl1"
		'Menu3d
		Me.Menu3d.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.Menu3d.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ButtonALV, Me.ButtonALH})
		Me.Menu3d.Location = New System.Drawing.Point(0, 0)
		Me.Menu3d.Name = "Menu3d"
		Me.Menu3d.Size = New System.Drawing.Size(194, 25)
		Me.Menu3d.TabIndex = 3
		Me.Menu3d.Text = "ToolStrip1"
		'ButtonALV
		Me.ButtonALV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ButtonALV.Image = My.Resources.Resources.allinea_dx
		Me.ButtonALV.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ButtonALV.Name = "ButtonALV"
		Me.ButtonALV.Size = New System.Drawing.Size(23, 22)
		Me.ButtonALV.Text = "ToolStripButton1"
		'ButtonALH
		Me.ButtonALH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ButtonALH.Image = My.Resources.Resources.allinea_basso
		Me.ButtonALH.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ButtonALH.Name = "ButtonALH"
		Me.ButtonALH.Size = New System.Drawing.Size(23, 22)
		Me.ButtonALH.Text = "ToolStripButton2"
		'LayoutMenuEGrafico2d
		Me.LayoutMenuEGrafico2d.ColumnCount = 1
		Me.LayoutMenuEGrafico2d.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutMenuEGrafico2d.Controls.Add(Me.StripGrafico, 0, 1)
		Me.LayoutMenuEGrafico2d.Controls.Add(Me.MenuStrip2d, 0, 0)
		Me.LayoutMenuEGrafico2d.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LayoutMenuEGrafico2d.Location = New System.Drawing.Point(0, 0)
		Me.LayoutMenuEGrafico2d.Margin = New System.Windows.Forms.Padding(0)
		Me.LayoutMenuEGrafico2d.Name = "LayoutMenuEGrafico2d"
		Me.LayoutMenuEGrafico2d.RowCount = 2
		Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
		Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.LayoutMenuEGrafico2d.Size = New System.Drawing.Size(491, 169)
		Me.LayoutMenuEGrafico2d.TabIndex = 13
		'StripGrafico
		Me.StripGrafico.AutoRefresh = False
		Me.StripGrafico.BackColor = System.Drawing.SystemColors.Control
		Me.StripGrafico.Dock = System.Windows.Forms.DockStyle.Fill
		Me.StripGrafico.InputKeys = New System.Windows.Forms.Keys(-1) {}
		Me.StripGrafico.Location = New System.Drawing.Point(3, 27)
		Me.StripGrafico.Name = "StripGrafico"
		Me.StripGrafico.Size = New System.Drawing.Size(485, 139)
		Me.StripGrafico.State = CType(resources.GetObject("StripGrafico.State"), Nevron.Chart.WinForm.NState)
		Me.StripGrafico.TabIndex = 13
		Me.StripGrafico.Text = "NChartControl1"
		'MenuStrip2d
		Me.MenuStrip2d.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MenuStrip2d.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.MenuStrip2d.Location = New System.Drawing.Point(0, 0)
		Me.MenuStrip2d.Name = "MenuStrip2d"
		Me.MenuStrip2d.Size = New System.Drawing.Size(491, 24)
		Me.MenuStrip2d.TabIndex = 12
		Me.MenuStrip2d.TabStop = True
		Me.MenuStrip2d.Text = "MenuStrip1"
		'ContenitoreDeiMenuPrincipali
		Me.ContenitoreDeiMenuPrincipali.ColumnCount = 1
		Me.ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.ContenitoreDeiMenuPrincipali.Controls.Add(Me.Panel1, 0, 0)
		Me.ContenitoreDeiMenuPrincipali.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ContenitoreDeiMenuPrincipali.Location = New System.Drawing.Point(0, 24)
		Me.ContenitoreDeiMenuPrincipali.Margin = New System.Windows.Forms.Padding(0)
		Me.ContenitoreDeiMenuPrincipali.Name = "ContenitoreDeiMenuPrincipali"
		Me.ContenitoreDeiMenuPrincipali.RowCount = 1
		Me.ContenitoreDeiMenuPrincipali.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.ContenitoreDeiMenuPrincipali.Size = New System.Drawing.Size(491, 25)
		Me.ContenitoreDeiMenuPrincipali.TabIndex = 38
		'Panel1
		Me.Panel1.Controls.Add(Me.Colors3D)
		Me.Panel1.Controls.Add(Me.ToolStripVettore)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel1.Location = New System.Drawing.Point(0, 0)
		Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(491, 25)
		Me.Panel1.TabIndex = 0
		'Colors3D
		Me.Colors3D.BackColor = System.Drawing.SystemColors.Control
		Me.Colors3D.Cursor = System.Windows.Forms.Cursors.Default
		Me.Colors3D.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Colors3D.Image = CType(resources.GetObject("Colors3D.Image"), System.Drawing.Image)
		Me.Colors3D.Location = New System.Drawing.Point(296, 0)
		Me.Colors3D.Name = "Colors3D"
		Me.Colors3D.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Colors3D.Size = New System.Drawing.Size(24, 24)
		Me.Colors3D.TabIndex = 8
		Me.Colors3D.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.Colors3D.UseVisualStyleBackColor = False
		Me.Colors3D.Visible = False
		'ToolStripVettore
		Me.ToolStripVettore.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ToolStripVettore.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.ToolStripVettore.Location = New System.Drawing.Point(0, 0)
		Me.ToolStripVettore.Name = "ToolStripVettore"
		Me.ToolStripVettore.Size = New System.Drawing.Size(491, 25)
		Me.ToolStripVettore.TabIndex = 0
		Me.ToolStripVettore.TabStop = True
		Me.ToolStripVettore.Text = "ToolStrip1"
		'InfoAssiCondivisi
		Me.InfoAssiCondivisi.AutoSize = True
		Me.InfoAssiCondivisi.Dock = System.Windows.Forms.DockStyle.Fill
		Me.InfoAssiCondivisi.Location = New System.Drawing.Point(3, 0)
		Me.InfoAssiCondivisi.Name = "InfoAssiCondivisi"
		Me.InfoAssiCondivisi.Size = New System.Drawing.Size(485, 24)
		Me.InfoAssiCondivisi.TabIndex = 40
		'ContenitorePrincipale
		Me.ContenitorePrincipale.ColumnCount = 1
		Me.ContenitorePrincipale.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.ContenitorePrincipale.Controls.Add(Me.InfoStatusStrip, 0, 3)
		Me.ContenitorePrincipale.Controls.Add(Me.ChildToolStrip2, 0, 0)
		Me.ContenitorePrincipale.Controls.Add(Me.PARTI, 0, 2)
		Me.ContenitorePrincipale.Controls.Add(Me.SfondoPrincipaleVariabili, 0, 1)
		Me.ContenitorePrincipale.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ContenitorePrincipale.Location = New System.Drawing.Point(0, 0)
		Me.ContenitorePrincipale.Name = "ContenitorePrincipale"
		Me.ContenitorePrincipale.RowCount = 4
		Me.ContenitorePrincipale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
		Me.ContenitorePrincipale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 93.48119!))
		Me.ContenitorePrincipale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 6.518816!))
		Me.ContenitorePrincipale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
		Me.ContenitorePrincipale.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.ContenitorePrincipale.Size = New System.Drawing.Size(850, 594)
		Me.ContenitorePrincipale.TabIndex = 72
		'InfoStatusStrip
		Me.InfoStatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.InfoStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InfoStatusStrip_Changed, Me.InfoStatusStrip_CalibrationType, Me.InfoStatusStrip_Name, Me.separatornamereference, Me.InfoStatusStrip_ReferenceCalibrationLabel, Me.separatorreferencesession, Me.InfoStatusStrip_SessionLabel, Me.InfoStatusStrip_ProgressBar})
		Me.InfoStatusStrip.Location = New System.Drawing.Point(0, 572)
		Me.InfoStatusStrip.Name = "InfoStatusStrip"
		Me.InfoStatusStrip.ShowItemToolTips = True
		Me.InfoStatusStrip.Size = New System.Drawing.Size(850, 22)
		Me.InfoStatusStrip.SizingGrip = False
		Me.InfoStatusStrip.TabIndex = 74
		'InfoStatusStrip_Changed
		Me.InfoStatusStrip_Changed.BackColor = System.Drawing.Color.Yellow
		Me.InfoStatusStrip_Changed.Name = "InfoStatusStrip_Changed"
		Me.InfoStatusStrip_Changed.Size = New System.Drawing.Size(0, 17)
		'InfoStatusStrip_CalibrationType
		Me.InfoStatusStrip_CalibrationType.Name = "InfoStatusStrip_CalibrationType"
		Me.InfoStatusStrip_CalibrationType.Size = New System.Drawing.Size(0, 17)
		'InfoStatusStrip_Name
		Me.InfoStatusStrip_Name.Name = "InfoStatusStrip_Name"
		Me.InfoStatusStrip_Name.Size = New System.Drawing.Size(0, 17)
		'separatornamereference
		Me.separatornamereference.Name = "separatornamereference"
		Me.separatornamereference.Size = New System.Drawing.Size(12, 17)
		Me.separatornamereference.Text = "-"
		'InfoStatusStrip_ReferenceCalibrationLabel
		Me.InfoStatusStrip_ReferenceCalibrationLabel.Name = "InfoStatusStrip_ReferenceCalibrationLabel"
		Me.InfoStatusStrip_ReferenceCalibrationLabel.Size = New System.Drawing.Size(21, 17)
		Me.InfoStatusStrip_ReferenceCalibrationLabel.Text = "ref"
		'separatorreferencesession
		Me.separatorreferencesession.Name = "separatorreferencesession"
		Me.separatorreferencesession.Size = New System.Drawing.Size(0, 17)
		'InfoStatusStrip_SessionLabel
		Me.InfoStatusStrip_SessionLabel.Name = "InfoStatusStrip_SessionLabel"
		Me.InfoStatusStrip_SessionLabel.Size = New System.Drawing.Size(0, 17)
		'InfoStatusStrip_ProgressBar
		Me.InfoStatusStrip_ProgressBar.Name = "InfoStatusStrip_ProgressBar"
		Me.InfoStatusStrip_ProgressBar.Size = New System.Drawing.Size(100, 19)
		Me.InfoStatusStrip_ProgressBar.Visible = False
		'ChildToolStrip2
		Me.ChildToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.ChildToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.filemenu, Me.modificamenu_separator, Me.modificamenu, Me.Ricercato_Separator, Me.BinocoloPicture, Me.RICERCATO_Channel, Me.vback_Separator, Me.Vback, Me.FixArrays})
		Me.ChildToolStrip2.Location = New System.Drawing.Point(0, 0)
		Me.ChildToolStrip2.Name = "ChildToolStrip2"
		Me.ChildToolStrip2.Size = New System.Drawing.Size(850, 24)
		Me.ChildToolStrip2.TabIndex = 75
		Me.ChildToolStrip2.Text = "ToolStrip1"
		'filemenu
		Me.filemenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.filemenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newmenu2, Me.loadfromfilemenu2, Me.Reloadmenu, Me.importmenu, Me.savemenu_Separator, Me.Savetofilemenu2, Me.Savetofileasmenu2, Me.exportmenu, Me.loadreferencecalibrationmenu_separator, Me.loadreferencecalibrationmenu, Me.unloadreferencecalibrationmenu, Me.clonemenu_Separator, Me.Clonemenu2, Me.printmenu_Separator, Me.Printersetupmenu2, Me.Printmenu2, Me.closemenu_Separator, Me.Closemenu2})
		Me.filemenu.Image = CType(resources.GetObject("filemenu.Image"), System.Drawing.Image)
		Me.filemenu.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.filemenu.Name = "filemenu"
		Me.filemenu.Size = New System.Drawing.Size(67, 21)
		Me.filemenu.Tag = "filemenu"
		Me.filemenu.Text = "filemenu"
		'newmenu2
		Me.newmenu2.Name = "newmenu2"
		Me.newmenu2.Size = New System.Drawing.Size(247, 22)
		Me.newmenu2.Tag = "newmenu"
		Me.newmenu2.Text = "newmenu"
		Me.newmenu2.Visible = False
		'loadfromfilemenu2
		Me.loadfromfilemenu2.Name = "loadfromfilemenu2"
		Me.loadfromfilemenu2.Size = New System.Drawing.Size(247, 22)
		Me.loadfromfilemenu2.Tag = "loadfromfilemenu"
		Me.loadfromfilemenu2.Text = "loadfromfilemenu"
		'Reloadmenu
		Me.Reloadmenu.Name = "Reloadmenu"
		Me.Reloadmenu.Size = New System.Drawing.Size(247, 22)
		Me.Reloadmenu.Tag = "reloadmenu"
		Me.Reloadmenu.Text = "reloadmenu"
		'importmenu
		Me.importmenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XMLImport, Me.CDFXToolStripMenuItem})
		Me.importmenu.Name = "importmenu"
		Me.importmenu.Size = New System.Drawing.Size(247, 22)
		Me.importmenu.Tag = "importmenu"
		Me.importmenu.Text = "importmenu"
		'XMLImport
		Me.XMLImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ECSX_UseFactoryNameAsSearchKeyMenu, Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu})
		Me.XMLImport.Name = "XMLImport"
		Me.XMLImport.Size = New System.Drawing.Size(103, 22)
		Me.XMLImport.Text = "ECSX"
		'ECSX_UseFactoryNameAsSearchKeyMenu
		Me.ECSX_UseFactoryNameAsSearchKeyMenu.Name = "ECSX_UseFactoryNameAsSearchKeyMenu"
		Me.ECSX_UseFactoryNameAsSearchKeyMenu.Size = New System.Drawing.Size(277, 22)
		Me.ECSX_UseFactoryNameAsSearchKeyMenu.Tag = "ECSX_UseFactoryNameAsSearchKey"
		Me.ECSX_UseFactoryNameAsSearchKeyMenu.Text = "ECSX_UseFactoryNameAsSearchKey"
		Me.ECSX_UseFactoryNameAsSearchKeyMenu.Visible = False
		'ECSX_UseDisplayIdentifierAsSearchKeyMenu
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu.Name = "ECSX_UseDisplayIdentifierAsSearchKeyMenu"
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu.Size = New System.Drawing.Size(277, 22)
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu.Tag = "ECSX_UseDisplayIdentifierAsSearchKey"
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu.Text = "ECSX_UseDisplayIdentifierAsSearchKey"
		Me.ECSX_UseDisplayIdentifierAsSearchKeyMenu.Visible = False
		'CDFXToolStripMenuItem
		Me.CDFXToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CDFX_UseFactoryNameAsSearchKeyMenu})
		Me.CDFXToolStripMenuItem.Name = "CDFXToolStripMenuItem"
		Me.CDFXToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
		Me.CDFXToolStripMenuItem.Text = "CDFX"
		'CDFX_UseFactoryNameAsSearchKeyMenu
		Me.CDFX_UseFactoryNameAsSearchKeyMenu.Name = "CDFX_UseFactoryNameAsSearchKeyMenu"
		Me.CDFX_UseFactoryNameAsSearchKeyMenu.Size = New System.Drawing.Size(265, 22)
		Me.CDFX_UseFactoryNameAsSearchKeyMenu.Tag = "CDFX_UseFactoryNameAsSearchKey"
		Me.CDFX_UseFactoryNameAsSearchKeyMenu.Text = "CDFX_UseFactoryNameAsSearchKey"
		Me.CDFX_UseFactoryNameAsSearchKeyMenu.Visible = False
		'savemenu_Separator
		Me.savemenu_Separator.Name = "savemenu_Separator"
		Me.savemenu_Separator.Size = New System.Drawing.Size(244, 6)
		'Savetofilemenu2
		Me.Savetofilemenu2.Name = "Savetofilemenu2"
		Me.Savetofilemenu2.Size = New System.Drawing.Size(247, 22)
		Me.Savetofilemenu2.Tag = "savetofilemenu"
		Me.Savetofilemenu2.Text = "savetofilemenu"
		'Savetofileasmenu2
		Me.Savetofileasmenu2.Name = "Savetofileasmenu2"
		Me.Savetofileasmenu2.Size = New System.Drawing.Size(247, 22)
		Me.Savetofileasmenu2.Tag = "savetofileasmenu"
		Me.Savetofileasmenu2.Text = "savetofileasmenu"
		'exportmenu
		Me.exportmenu.Name = "exportmenu"
		Me.exportmenu.Size = New System.Drawing.Size(247, 22)
		Me.exportmenu.Tag = "exportmenu"
		Me.exportmenu.Text = "exportmenu"
		Me.exportmenu.Visible = False
		'loadreferencecalibrationmenu_separator
		Me.loadreferencecalibrationmenu_separator.Name = "loadreferencecalibrationmenu_separator"
		Me.loadreferencecalibrationmenu_separator.Size = New System.Drawing.Size(244, 6)
		'loadreferencecalibrationmenu
		Me.loadreferencecalibrationmenu.Name = "loadreferencecalibrationmenu"
		Me.loadreferencecalibrationmenu.Size = New System.Drawing.Size(247, 22)
		Me.loadreferencecalibrationmenu.Tag = "loadreferencecalibrationmenu"
		Me.loadreferencecalibrationmenu.Text = "loadreferencecalibrationmenu"
		'unloadreferencecalibrationmenu
		Me.unloadreferencecalibrationmenu.Enabled = False
		Me.unloadreferencecalibrationmenu.Name = "unloadreferencecalibrationmenu"
		Me.unloadreferencecalibrationmenu.Size = New System.Drawing.Size(247, 22)
		Me.unloadreferencecalibrationmenu.Tag = "unloadreferencecalibrationmenu"
		Me.unloadreferencecalibrationmenu.Text = "unloadreferencecalibrationmenu"
		'clonemenu_Separator
		Me.clonemenu_Separator.Name = "clonemenu_Separator"
		Me.clonemenu_Separator.Size = New System.Drawing.Size(244, 6)
		'Clonemenu2
		Me.Clonemenu2.Name = "Clonemenu2"
		Me.Clonemenu2.Size = New System.Drawing.Size(247, 22)
		Me.Clonemenu2.Tag = "clonemenu"
		Me.Clonemenu2.Text = "clonemenu"
		'printmenu_Separator
		Me.printmenu_Separator.Name = "printmenu_Separator"
		Me.printmenu_Separator.Size = New System.Drawing.Size(244, 6)
		Me.printmenu_Separator.Visible = False
		'Printersetupmenu2
		Me.Printersetupmenu2.Name = "Printersetupmenu2"
		Me.Printersetupmenu2.Size = New System.Drawing.Size(247, 22)
		Me.Printersetupmenu2.Tag = "printersetupmenu"
		Me.Printersetupmenu2.Text = "printersetupmenu"
		Me.Printersetupmenu2.Visible = False
		'Printmenu2
		Me.Printmenu2.Name = "Printmenu2"
		Me.Printmenu2.Size = New System.Drawing.Size(247, 22)
		Me.Printmenu2.Tag = "printmenu"
		Me.Printmenu2.Text = "printmenu"
		Me.Printmenu2.Visible = False
		'closemenu_Separator
		Me.closemenu_Separator.Name = "closemenu_Separator"
		Me.closemenu_Separator.Size = New System.Drawing.Size(244, 6)
		'Closemenu2
		Me.Closemenu2.Name = "Closemenu2"
		Me.Closemenu2.Size = New System.Drawing.Size(247, 22)
		Me.Closemenu2.Tag = "closemenu"
		Me.Closemenu2.Text = "closemenu"
		'modificamenu_separator
		Me.modificamenu_separator.Name = "modificamenu_separator"
		Me.modificamenu_separator.Size = New System.Drawing.Size(6, 24)
		'modificamenu
		Me.modificamenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.modificamenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.copiatuttomenu, Me.copiasolovalorimenu, Me.incollasolovalorimenu})
		Me.modificamenu.Image = CType(resources.GetObject("modificamenu.Image"), System.Drawing.Image)
		Me.modificamenu.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.modificamenu.Name = "modificamenu"
		Me.modificamenu.Size = New System.Drawing.Size(98, 21)
		Me.modificamenu.Tag = "modificamenu"
		Me.modificamenu.Text = "modificamenu"
		Me.modificamenu.Visible = False
		'copiatuttomenu
		Me.copiatuttomenu.Name = "copiatuttomenu"
		Me.copiatuttomenu.Size = New System.Drawing.Size(191, 22)
		Me.copiatuttomenu.Tag = "copiatuttomenu"
		Me.copiatuttomenu.Text = "copiatuttomenu"
		'copiasolovalorimenu
		Me.copiasolovalorimenu.Name = "copiasolovalorimenu"
		Me.copiasolovalorimenu.Size = New System.Drawing.Size(191, 22)
		Me.copiasolovalorimenu.Tag = "copiasolovalorimenu"
		Me.copiasolovalorimenu.Text = "copiasolovalorimenu"
		Me.copiasolovalorimenu.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
		'incollasolovalorimenu
		Me.incollasolovalorimenu.Name = "incollasolovalorimenu"
		Me.incollasolovalorimenu.Size = New System.Drawing.Size(191, 22)
		Me.incollasolovalorimenu.Tag = "incollasolovalorimenu"
		Me.incollasolovalorimenu.Text = "incollasolovalorimenu"
		'Ricercato_Separator
		Me.Ricercato_Separator.Name = "Ricercato_Separator"
		Me.Ricercato_Separator.Size = New System.Drawing.Size(6, 24)
		Me.Ricercato_Separator.Visible = False
		'BinocoloPicture
		Me.BinocoloPicture.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.BinocoloPicture.Image = My.Resources.Resources.find_1196_16
		Me.BinocoloPicture.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.BinocoloPicture.Name = "BinocoloPicture"
		Me.BinocoloPicture.Size = New System.Drawing.Size(23, 21)
		Me.BinocoloPicture.Visible = False
		'RICERCATO_Channel
		Me.RICERCATO_Channel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
		Me.RICERCATO_Channel.Name = "RICERCATO_Channel"
		Me.RICERCATO_Channel.Size = New System.Drawing.Size(250, 24)
		Me.RICERCATO_Channel.Visible = False
		'vback_Separator
		Me.vback_Separator.Name = "vback_Separator"
		Me.vback_Separator.Size = New System.Drawing.Size(6, 24)
		Me.vback_Separator.Visible = False
		'Vback
		Me.Vback.Image = My.Resources.Resources.back_16x16
		Me.Vback.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.Vback.Name = "Vback"
		Me.Vback.Size = New System.Drawing.Size(36, 21)
		Me.Vback.Tag = "GETBACK"
		Me.Vback.Text = "..."
		Me.Vback.Visible = False
		'FixArrays
		Me.FixArrays.Image = CType(resources.GetObject("FixArrays.Image"), System.Drawing.Image)
		Me.FixArrays.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.FixArrays.Name = "FixArrays"
		Me.FixArrays.Size = New System.Drawing.Size(40, 21)
		Me.FixArrays.Tag = "fixarrays"
		Me.FixArrays.Text = "FA"
		Me.FixArrays.Visible = False
		'SfondoPrincipaleVariabili
		Me.SfondoPrincipaleVariabili.Controls.Add(Me.MainSplitContainer1)
		Me.SfondoPrincipaleVariabili.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SfondoPrincipaleVariabili.Location = New System.Drawing.Point(0, 24)
		Me.SfondoPrincipaleVariabili.Margin = New System.Windows.Forms.Padding(0)
		Me.SfondoPrincipaleVariabili.Name = "SfondoPrincipaleVariabili"
		Me.SfondoPrincipaleVariabili.Size = New System.Drawing.Size(850, 510)
		Me.SfondoPrincipaleVariabili.TabIndex = 77
		'tutti
		Me.tutti.BackColor = System.Drawing.SystemColors.Window
		Me.tutti.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tutti.Cursor = System.Windows.Forms.Cursors.Default
		Me.tutti.ForeColor = System.Drawing.SystemColors.WindowText
		Me.tutti.Location = New System.Drawing.Point(560, 201)
		Me.tutti.Name = "tutti"
		Me.tutti.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.tutti.Size = New System.Drawing.Size(81, 17)
		Me.tutti.TabIndex = 73
		Me.tutti.Tag = "TEXT100"
		Me.tutti.Text = "tutti"
		Me.tutti.Visible = False
		'Sfondo
		Me.Sfondo.BackColor = System.Drawing.Color.Transparent
		Me.Sfondo.Controls.Add(Me.ContenitorePrincipale)
		Me.Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Sfondo.Location = New System.Drawing.Point(0, 0)
		Me.Sfondo.Margin = New System.Windows.Forms.Padding(0)
		Me.Sfondo.Name = "Sfondo"
		Me.Sfondo.Size = New System.Drawing.Size(850, 594)
		Me.Sfondo.TabIndex = 74
		GetToolTipComponent().AutomaticDelay = 200
		GetSuperTooltip().DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.Gray)
		GetSuperTooltip().LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		GetSuperTooltip().PositionBelowControl = False
		'DataGridViewTextBoxColumn1
		Me.DataGridViewTextBoxColumn1.HeaderText = "ng"
		Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
		Me.DataGridViewTextBoxColumn1.ReadOnly = True
		Me.DataGridViewTextBoxColumn1.Width = 687
		'DataGridViewTextBoxColumn2
		Me.DataGridViewTextBoxColumn2.HeaderText = "idat"
		Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
		Me.DataGridViewTextBoxColumn2.ReadOnly = True
		Me.DataGridViewTextBoxColumn2.Visible = False
		Me.DataGridViewTextBoxColumn2.Width = 73
		'DataGridViewTextBoxColumn3
		Me.DataGridViewTextBoxColumn3.HeaderText = "Column1"
		Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
		Me.DataGridViewTextBoxColumn3.Width = 73
		'DataGridViewTextBoxColumn4
		Me.DataGridViewTextBoxColumn4.HeaderText = "Column2"
		Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
		Me.DataGridViewTextBoxColumn4.Width = 73
		GetUpdateTimer().Interval = 250
		'CalibC
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.BackColor = System.Drawing.Color.Transparent
		Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Controls.Add(Me.Sfondo)
		Me.Controls.Add(Me.tutti)
		Me.Name = "CalibC"
		Me.Size = New System.Drawing.Size(850, 594)
		Me.PARTI.ResumeLayout(False)
		Me.GeneraleLayout.ResumeLayout(False)
		Me.DEVICESCELTO.ResumeLayout(False)
		Me.LayoutCaricamenti.ResumeLayout(False)
		Me.LayoutCaricamenti.PerformLayout()
		Me.INFOTABELLACARICATA.ResumeLayout(False)
		Me.INFOTABELLACARICATA.PerformLayout()
		Me.LayoutInfoTabella.ResumeLayout(False)
		Me.LayoutInfoTabella.PerformLayout()
		CType(Me.IllegalName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Fufu, System.ComponentModel.ISupportInitialize).EndInit()
		Me.MainSplitContainer1.Panel1.ResumeLayout(False)
		Me.MainSplitContainer1.Panel2.ResumeLayout(False)
		CType(Me.MainSplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.MainSplitContainer1.ResumeLayout(False)
		Me.MainNavigationPane.ResumeLayout(False)
		Me.NavigationPanePanel1.ResumeLayout(False)
		Me.GRANDEZZE.ResumeLayout(False)
		Me.SplitGruppiEOggetti.Panel2.ResumeLayout(False)
		CType(Me.SplitGruppiEOggetti, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitGruppiEOggetti.ResumeLayout(False)
		Me.ListaInfoSplitContainer.Panel1.ResumeLayout(False)
		Me.ListaInfoSplitContainer.Panel2.ResumeLayout(False)
		CType(Me.ListaInfoSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ListaInfoSplitContainer.ResumeLayout(False)
		CType(Me.ElencoGruppiEOggettiTreeDEV, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.InfoControl, System.ComponentModel.ISupportInitialize).EndInit()
		Me.InfoControl.ResumeLayout(False)
		Me.SuperTabControlPanel1.ResumeLayout(False)
		Me.SuperTabControlPanel1.PerformLayout()
		Me.SuperTabControlPanel3.ResumeLayout(False)
		CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SuperTabControlPanel2.ResumeLayout(False)
		Me.LayoutMappa.ResumeLayout(False)
		Me.PannelloZoom.ResumeLayout(False)
		CType(Me.trackBarZoom, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AlberoMappa, System.ComponentModel.ISupportInitialize).EndInit()
		Me.NavigationPanePanel2.ResumeLayout(False)
		Me.GroupBoxPrincipaleArrayCalibrazione.ResumeLayout(False)
		Me.LayOutVettore.ResumeLayout(False)
		Me.LayOutVettore.PerformLayout()
		Me.SplitGridE2D.Panel1.ResumeLayout(False)
		Me.SplitGridE2D.Panel2.ResumeLayout(False)
		CType(Me.SplitGridE2D, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitGridE2D.ResumeLayout(False)
		Me.SplitGridE3d.Panel1.ResumeLayout(False)
		Me.SplitGridE3d.Panel2.ResumeLayout(False)
		Me.SplitGridE3d.Panel2.PerformLayout()
		CType(Me.SplitGridE3d, System.ComponentModel.ISupportInitialize).EndInit()
		Me.SplitGridE3d.ResumeLayout(False)
		Me.Grid_layout.ResumeLayout(False)
		CType(Me.BPGrid_Row0, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.BPGrid_Column0, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Sfondogrid.ResumeLayout(False)
		Me.PanelExGrid.ResumeLayout(False)
		CType(Me.Grid_New, System.ComponentModel.ISupportInitialize).EndInit()
		Me.EditOptions.ResumeLayout(False)
		Me.EditLayout.ResumeLayout(False)
		CType(Me.PercShiftDI, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PercDI, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AbsShiftIncDI, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.AbsIncDI, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Grafici.Panel2.ResumeLayout(False)
		CType(Me.Grafici, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Grafici.ResumeLayout(False)
		Me.Menu3d.ResumeLayout(False)
		Me.Menu3d.PerformLayout()
		Me.LayoutMenuEGrafico2d.ResumeLayout(False)
		Me.LayoutMenuEGrafico2d.PerformLayout()
		Me.ContenitoreDeiMenuPrincipali.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.Panel1.PerformLayout()
		Me.ContenitorePrincipale.ResumeLayout(False)
		Me.ContenitorePrincipale.PerformLayout()
		Me.InfoStatusStrip.ResumeLayout(False)
		Me.InfoStatusStrip.PerformLayout()
		Me.ChildToolStrip2.ResumeLayout(False)
		Me.ChildToolStrip2.PerformLayout()
		Me.SfondoPrincipaleVariabili.ResumeLayout(False)
		Me.Sfondo.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

    Friend WithEvents AbsCheckBox As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents AbsCheckLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents AbsIncDI As DevComponents.Editors.DoubleInput
    Friend WithEvents AbsIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents AbsShiftIncDI As DevComponents.Editors.DoubleInput
    Friend WithEvents AbsShiftIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents BPGrid_Column0 As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents BPGrid_Row0 As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents BinocoloPicture As System.Windows.Forms.ToolStripButton
    Friend WithEvents CHECKSUM_LABEL As System.Windows.Forms.Label
    Friend WithEvents CHECKSUM_LABEL0 As System.Windows.Forms.Label
    Friend WithEvents CalibrationIndex As System.Windows.Forms.Label
    Friend WithEvents ChildToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents Clonemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Closemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Colors3D As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CommonDialogEditorColor As System.Windows.Forms.ColorDialog
    Friend WithEvents CommonDialogEditorFont As System.Windows.Forms.FontDialog
    Friend WithEvents CommonDialogEditorOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CommonDialogEditorSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContenitoreDeiMenuPrincipali As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ContenitorePrincipale As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DATA_LABEL As System.Windows.Forms.Label
    Friend WithEvents DATA_TITOLO As System.Windows.Forms.Label
    Friend WithEvents DESCRITTORE_LABEL As System.Windows.Forms.Label
    Friend WithEvents DESCRITTORE_TITOLO As System.Windows.Forms.Label
    Friend WithEvents DEVICESCELTO As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceName As System.Windows.Forms.Label
    Friend WithEvents DeviceNameLabel As System.Windows.Forms.Label
    Friend WithEvents EditLayout As DevComponents.DotNetBar.Layout.LayoutControl
    Friend WithEvents EditOptions As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents FixArrays As System.Windows.Forms.ToolStripButton
    Friend WithEvents Fufu As System.Windows.Forms.DataGridView
    Friend WithEvents GENERALE As System.Windows.Forms.TabPage
    Friend WithEvents GRANDEZZE As System.Windows.Forms.GroupBox
    Friend WithEvents GeneraleLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GridExpandableSplitter As DevComponents.DotNetBar.ExpandableSplitter
    Friend WithEvents Grid_New As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents Grid_layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBoxPrincipaleArrayCalibrazione As System.Windows.Forms.GroupBox
    Friend WithEvents INFOTABELLACARICATA As System.Windows.Forms.GroupBox
    Friend WithEvents IllegalName As System.Windows.Forms.PictureBox
    Friend WithEvents InfoAssiCondivisi As System.Windows.Forms.Label
    Friend WithEvents InfoStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents InfoStatusStrip_CalibrationType As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_Changed As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_Name As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents InfoStatusStrip_ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents InfoStatusStrip_SessionLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LayOutVettore As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutCaricamenti As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutControlItem1 As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents LayoutInfoTabella As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutMenuEGrafico2d As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaInfoSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents MainSplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents MenuStrip2d As System.Windows.Forms.ToolStrip
    Friend WithEvents ModificaNomeEData As System.Windows.Forms.Button
    Friend WithEvents MySelectedNodeStyle As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents NOME_LABEL As System.Windows.Forms.Label
    Friend WithEvents NOME_TITOLO As System.Windows.Forms.Label
    Friend WithEvents NOTE_TITOLO As System.Windows.Forms.Label
    Friend WithEvents Note_Button As System.Windows.Forms.Button
    Friend WithEvents PARTI As System.Windows.Forms.TabControl
    Friend WithEvents PanelExGrid As DevComponents.DotNetBar.PanelEx
    Friend WithEvents PercCheckBox As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents PercDI As DevComponents.Editors.DoubleInput
    Friend WithEvents PercIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents PercShiftDI As DevComponents.Editors.DoubleInput
    Friend WithEvents PercShiftIncLayoutControlItem As DevComponents.DotNetBar.Layout.LayoutControlItem
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents Printersetupmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Printmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RICERCATO_Channel As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Reloadmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ricercato_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Savetofileasmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Savetofilemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Sfondo As System.Windows.Forms.Panel
    Friend WithEvents Sfondogrid As System.Windows.Forms.Panel
    Friend WithEvents SplitGridE2D As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitGridE3d As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitGruppiEOggetti As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStripVettore As System.Windows.Forms.ToolStrip
    Friend WithEvents VARIABILI As System.Windows.Forms.TabPage
    Friend WithEvents Vback As System.Windows.Forms.ToolStripButton
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents clonemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents closemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents columnHeader7 As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents copiasolovalorimenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents copiatuttomenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dimcalibration As System.Windows.Forms.Label
    Friend WithEvents dimdescriptor As System.Windows.Forms.Label
    Friend WithEvents filemenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents incollasolovalorimenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents loadfromfilemenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents modificamenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents modificamenu_separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents newmenu2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents note_su_tabella_GO As System.Windows.Forms.Button
    Friend WithEvents printmenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents savemenu_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents truncal As System.Windows.Forms.Button
    Friend WithEvents tutti As System.Windows.Forms.Label
    Friend WithEvents vback_Separator As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
