Namespace IxdeLio
Partial Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArrayContainerControl))
        Me.GroupBox_Gruppi = New System.Windows.Forms.GroupBox()
        Me.LayOut_Groups = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel158 = New System.Windows.Forms.Panel()
        Me.Label_GruppiComandi = New System.Windows.Forms.Label()
        Me.Panel159 = New System.Windows.Forms.Panel()
        Me.AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.eliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel160 = New System.Windows.Forms.Panel()
        Me.AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel161 = New System.Windows.Forms.Panel()
        Me.Groups = New System.Windows.Forms.DataGridView()
        Me.Panel162 = New System.Windows.Forms.Panel()
        Me.Label_GruppiDisponibili = New System.Windows.Forms.Label()
        Me.Panel163 = New System.Windows.Forms.Panel()
        Me.Label_GruppiCorrenti = New System.Windows.Forms.Label()
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.ARRAY_ALL = New System.Windows.Forms.DataGridView()
        Me.MyNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Array_Navigator_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Array_Pulsante_CompleteWithDevice = New System.Windows.Forms.ToolStripButton()
        Me.Array_pulsante_Esporta = New System.Windows.Forms.ToolStripButton()
        Me.Array_Navigator_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Array_pulsante_eredita = New System.Windows.Forms.ToolStripButton()
        Me.Validazione = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Array = New System.Windows.Forms.ToolStripTextBox()
        Me.ArrayTypeJocker = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.superlayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainSplitter = New System.Windows.Forms.SplitContainer()
        Me.LayOut_Main_split = New System.Windows.Forms.SplitContainer()
        Me.ArrayTabControl = New DevComponents.DotNetBar.TabControl()
        Me.TabControlPanel1 = New DevComponents.DotNetBar.TabControlPanel()
        Me.ArrayBar = New ValnoTix.PropertyControl()
        Me.MainBand = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel4 = New DevComponents.DotNetBar.TabControlPanel()
        Me.Bp2band = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel2 = New DevComponents.DotNetBar.TabControlPanel()
        Me.ValueBand = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel5 = New DevComponents.DotNetBar.TabControlPanel()
        Me.Bp3Band = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel3 = New DevComponents.DotNetBar.TabControlPanel()
        Me.Bp1Band = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabSchemeProvider1 = New SMcMaster.TabSchemeProvider()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabSchemeProvider2 = New SMcMaster.TabSchemeProvider()
        Me.GroupBox_Gruppi.SuspendLayout()
        Me.LayOut_Groups.SuspendLayout()
        Me.Panel158.SuspendLayout()
        Me.Panel159.SuspendLayout()
        Me.Panel160.SuspendLayout()
        CType(Me.AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel161.SuspendLayout()
        CType(Me.Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel162.SuspendLayout()
        Me.Panel163.SuspendLayout()
        Me.tuttiGB.SuspendLayout()
        CType(Me.ARRAY_ALL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MyNavigator.SuspendLayout()
        Me.superlayout.SuspendLayout()
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        CType(Me.LayOut_Main_split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayOut_Main_split.Panel1.SuspendLayout()
        Me.LayOut_Main_split.Panel2.SuspendLayout()
        Me.LayOut_Main_split.SuspendLayout()
        CType(Me.ArrayTabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ArrayTabControl.SuspendLayout()
        Me.TabControlPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_Gruppi
        '
        Me.GroupBox_Gruppi.Controls.Add(Me.LayOut_Groups)
        Me.GroupBox_Gruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox_Gruppi.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox_Gruppi.Name = "GroupBox_Gruppi"
        Me.GroupBox_Gruppi.Size = New System.Drawing.Size(405, 127)
        Me.GroupBox_Gruppi.TabIndex = 4
        Me.GroupBox_Gruppi.TabStop = False
        Me.GroupBox_Gruppi.Tag = "LABEL_C_GROUPS"
        Me.GroupBox_Gruppi.Text = "GRUPPI"
        '
        'LayOut_Groups
        '
        Me.LayOut_Groups.ColumnCount = 3
        Me.LayOut_Groups.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayOut_Groups.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.LayOut_Groups.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayOut_Groups.Controls.Add(Me.Panel158, 1, 0)
        Me.LayOut_Groups.Controls.Add(Me.Panel159, 1, 1)
        Me.LayOut_Groups.Controls.Add(Me.Panel160, 2, 1)
        Me.LayOut_Groups.Controls.Add(Me.Panel161, 0, 1)
        Me.LayOut_Groups.Controls.Add(Me.Panel162, 2, 0)
        Me.LayOut_Groups.Controls.Add(Me.Panel163, 0, 0)
        Me.LayOut_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOut_Groups.Location = New System.Drawing.Point(3, 16)
        Me.LayOut_Groups.Name = "LayOut_Groups"
        Me.LayOut_Groups.RowCount = 2
        Me.LayOut_Groups.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LayOut_Groups.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOut_Groups.Size = New System.Drawing.Size(399, 108)
        Me.LayOut_Groups.TabIndex = 0
        '
        'Panel158
        '
        Me.Panel158.Controls.Add(Me.Label_GruppiComandi)
        Me.Panel158.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel158.Location = New System.Drawing.Point(154, 0)
        Me.Panel158.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel158.Name = "Panel158"
        Me.Panel158.Size = New System.Drawing.Size(90, 24)
        Me.Panel158.TabIndex = 5
        '
        'Label_GruppiComandi
        '
        Me.Label_GruppiComandi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_GruppiComandi.Location = New System.Drawing.Point(0, 0)
        Me.Label_GruppiComandi.Name = "Label_GruppiComandi"
        Me.Label_GruppiComandi.Size = New System.Drawing.Size(90, 24)
        Me.Label_GruppiComandi.TabIndex = 0
        Me.Label_GruppiComandi.Tag = "LABEL_C_COMMANDS"
        Me.Label_GruppiComandi.Text = "Comandi"
        Me.Label_GruppiComandi.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel159
        '
        Me.Panel159.Controls.Add(Me.AggiungiLinkAGruppo)
        Me.Panel159.Controls.Add(Me.eliminaLinkAGruppo)
        Me.Panel159.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel159.Location = New System.Drawing.Point(154, 24)
        Me.Panel159.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel159.Name = "Panel159"
        Me.Panel159.Size = New System.Drawing.Size(90, 84)
        Me.Panel159.TabIndex = 1
        '
        'AggiungiLinkAGruppo
        '
        Me.AggiungiLinkAGruppo.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.AggiungiLinkAGruppo.Image = My.Resources.DataContainer_MovePreviousHS
        Me.AggiungiLinkAGruppo.Location = New System.Drawing.Point(47, 30)
        Me.AggiungiLinkAGruppo.Name = "AggiungiLinkAGruppo"
        Me.AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.AggiungiLinkAGruppo.TabIndex = 1
        Me.AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'eliminaLinkAGruppo
        '
        Me.eliminaLinkAGruppo.Image = My.Resources.DataContainer_MoveNextHS1
        Me.eliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.eliminaLinkAGruppo.Name = "eliminaLinkAGruppo"
        Me.eliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.eliminaLinkAGruppo.TabIndex = 0
        Me.eliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel160
        '
        Me.Panel160.Controls.Add(Me.AvailableGroups)
        Me.Panel160.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel160.Location = New System.Drawing.Point(244, 24)
        Me.Panel160.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel160.Name = "Panel160"
        Me.Panel160.Size = New System.Drawing.Size(155, 84)
        Me.Panel160.TabIndex = 2
        '
        'AvailableGroups
        '
        Me.AvailableGroups.AllowUserToAddRows = False
        Me.AvailableGroups.AllowUserToDeleteRows = False
        Me.AvailableGroups.AllowUserToResizeColumns = False
        Me.AvailableGroups.AllowUserToResizeRows = False
        Me.AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AvailableGroups.ColumnHeadersVisible = False
        Me.AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.AvailableGroups.MultiSelect = False
        Me.AvailableGroups.Name = "AvailableGroups"
        Me.AvailableGroups.ReadOnly = True
        Me.AvailableGroups.RowHeadersVisible = False
        Me.AvailableGroups.RowTemplate.Height = 17
        Me.AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AvailableGroups.Size = New System.Drawing.Size(155, 84)
        Me.AvailableGroups.StandardTab = True
        Me.AvailableGroups.TabIndex = 0
        '
        'Panel161
        '
        Me.Panel161.Controls.Add(Me.Groups)
        Me.Panel161.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel161.Location = New System.Drawing.Point(0, 24)
        Me.Panel161.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel161.Name = "Panel161"
        Me.Panel161.Size = New System.Drawing.Size(154, 84)
        Me.Panel161.TabIndex = 0
        '
        'Groups
        '
        Me.Groups.AllowUserToAddRows = False
        Me.Groups.AllowUserToDeleteRows = False
        Me.Groups.AllowUserToResizeColumns = False
        Me.Groups.AllowUserToResizeRows = False
        Me.Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Groups.ColumnHeadersVisible = False
        Me.Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Groups.Location = New System.Drawing.Point(0, 0)
        Me.Groups.MultiSelect = False
        Me.Groups.Name = "Groups"
        Me.Groups.ReadOnly = True
        Me.Groups.RowHeadersVisible = False
        Me.Groups.RowTemplate.Height = 17
        Me.Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Groups.Size = New System.Drawing.Size(154, 84)
        Me.Groups.StandardTab = True
        Me.Groups.TabIndex = 0
        '
        'Panel162
        '
        Me.Panel162.Controls.Add(Me.Label_GruppiDisponibili)
        Me.Panel162.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel162.Location = New System.Drawing.Point(244, 0)
        Me.Panel162.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel162.Name = "Panel162"
        Me.Panel162.Size = New System.Drawing.Size(155, 24)
        Me.Panel162.TabIndex = 7
        '
        'Label_GruppiDisponibili
        '
        Me.Label_GruppiDisponibili.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_GruppiDisponibili.Location = New System.Drawing.Point(0, 0)
        Me.Label_GruppiDisponibili.Name = "Label_GruppiDisponibili"
        Me.Label_GruppiDisponibili.Size = New System.Drawing.Size(155, 24)
        Me.Label_GruppiDisponibili.TabIndex = 0
        Me.Label_GruppiDisponibili.Tag = "LABEL_C_AVAILABLE"
        Me.Label_GruppiDisponibili.Text = "Disponibili"
        Me.Label_GruppiDisponibili.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel163
        '
        Me.Panel163.Controls.Add(Me.Label_GruppiCorrenti)
        Me.Panel163.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel163.Location = New System.Drawing.Point(0, 0)
        Me.Panel163.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel163.Name = "Panel163"
        Me.Panel163.Size = New System.Drawing.Size(154, 24)
        Me.Panel163.TabIndex = 8
        '
        'Label_GruppiCorrenti
        '
        Me.Label_GruppiCorrenti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_GruppiCorrenti.Location = New System.Drawing.Point(0, 0)
        Me.Label_GruppiCorrenti.Name = "Label_GruppiCorrenti"
        Me.Label_GruppiCorrenti.Size = New System.Drawing.Size(154, 24)
        Me.Label_GruppiCorrenti.TabIndex = 0
        Me.Label_GruppiCorrenti.Tag = "LABEL_C_CURRENT"
        Me.Label_GruppiCorrenti.Text = "Correnti"
        Me.Label_GruppiCorrenti.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tuttiGB
        '
        Me.tuttiGB.Controls.Add(Me.ARRAY_ALL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(0, 0)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(405, 508)
        Me.tuttiGB.TabIndex = 6
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'ARRAY_ALL
        '
        Me.ARRAY_ALL.AllowUserToAddRows = False
        Me.ARRAY_ALL.AllowUserToDeleteRows = False
        Me.ARRAY_ALL.AllowUserToResizeRows = False
        Me.ARRAY_ALL.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ARRAY_ALL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ARRAY_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ARRAY_ALL.Location = New System.Drawing.Point(3, 16)
        Me.ARRAY_ALL.Name = "ARRAY_ALL"
        Me.ARRAY_ALL.RowHeadersVisible = False
        Me.ARRAY_ALL.RowTemplate.Height = 18
        Me.ARRAY_ALL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.ARRAY_ALL.Size = New System.Drawing.Size(399, 489)
        Me.ARRAY_ALL.StandardTab = True
        Me.ARRAY_ALL.TabIndex = 0
        '
        'MyNavigator
        '
        Me.MyNavigator.AddNewItem = Nothing
        Me.MyNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.MyNavigator.DeleteItem = Nothing
        Me.MyNavigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MyNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MyNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.Navigator_text, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.Array_Navigator_Aggiungi, Me.Array_Pulsante_CompleteWithDevice, Me.Array_pulsante_Esporta, Me.Array_Navigator_Elimina, Me.Array_pulsante_eredita, Me.Validazione, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Array})
        Me.MyNavigator.Location = New System.Drawing.Point(0, 0)
        Me.MyNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.MyNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.MyNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.MyNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.MyNavigator.Name = "MyNavigator"
        Me.MyNavigator.PositionItem = Me.Navigator_text
        Me.MyNavigator.Size = New System.Drawing.Size(698, 35)
        Me.MyNavigator.TabIndex = 0
        Me.MyNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 32)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 35)
        '
        'Navigator_text
        '
        Me.Navigator_text.AccessibleName = "Position"
        Me.Navigator_text.AutoSize = False
        Me.Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Navigator_text.Name = "Navigator_text"
        Me.Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Navigator_text.Text = "0"
        Me.Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 35)
        '
        'Array_Navigator_Aggiungi
        '
        Me.Array_Navigator_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Array_Navigator_Aggiungi.Image = CType(resources.GetObject("Array_Navigator_Aggiungi.Image"), System.Drawing.Image)
        Me.Array_Navigator_Aggiungi.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Array_Navigator_Aggiungi.Name = "Array_Navigator_Aggiungi"
        Me.Array_Navigator_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Array_Navigator_Aggiungi.Size = New System.Drawing.Size(23, 32)
        Me.Array_Navigator_Aggiungi.Text = "Add new"
        Me.Array_Navigator_Aggiungi.Visible = False
        '
        'Array_Pulsante_CompleteWithDevice
        '
        Me.Array_Pulsante_CompleteWithDevice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Array_Pulsante_CompleteWithDevice.Image = My.Resources.doppiacopia
        Me.Array_Pulsante_CompleteWithDevice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Array_Pulsante_CompleteWithDevice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Array_Pulsante_CompleteWithDevice.Name = "Array_Pulsante_CompleteWithDevice"
        Me.Array_Pulsante_CompleteWithDevice.Size = New System.Drawing.Size(23, 32)
        '
        'Array_pulsante_Esporta
        '
        Me.Array_pulsante_Esporta.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Array_pulsante_Esporta.Image = My.Resources.export_icon_16
        Me.Array_pulsante_Esporta.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Array_pulsante_Esporta.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Array_pulsante_Esporta.Name = "Array_pulsante_Esporta"
        Me.Array_pulsante_Esporta.Size = New System.Drawing.Size(23, 32)
        Me.Array_pulsante_Esporta.Text = "ToolStripButton1"
        Me.Array_pulsante_Esporta.Visible = False
        '
        'Array_Navigator_Elimina
        '
        Me.Array_Navigator_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Array_Navigator_Elimina.Image = CType(resources.GetObject("Array_Navigator_Elimina.Image"), System.Drawing.Image)
        Me.Array_Navigator_Elimina.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Array_Navigator_Elimina.Name = "Array_Navigator_Elimina"
        Me.Array_Navigator_Elimina.RightToLeftAutoMirrorImage = True
        Me.Array_Navigator_Elimina.Size = New System.Drawing.Size(23, 32)
        Me.Array_Navigator_Elimina.Text = "Delete"
        '
        'Array_pulsante_eredita
        '
        Me.Array_pulsante_eredita.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Array_pulsante_eredita.Image = My.Resources.CopyHS
        Me.Array_pulsante_eredita.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Array_pulsante_eredita.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Array_pulsante_eredita.Name = "Array_pulsante_eredita"
        Me.Array_pulsante_eredita.Size = New System.Drawing.Size(23, 32)
        '
        'Validazione
        '
        Me.Validazione.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Validazione.Image = My.Resources.elfhat
        Me.Validazione.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Validazione.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Validazione.Name = "Validazione"
        Me.Validazione.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = My.Resources.find_1196_16
        Me.cerca.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Array
        '
        Me.RICERCATO_Array.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Array.Name = "RICERCATO_Array"
        Me.RICERCATO_Array.Size = New System.Drawing.Size(250, 35)
        '
        'ArrayTypeJocker
        '
        Me.ArrayTypeJocker.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ArrayTypeJocker.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ArrayTypeJocker.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.ArrayTypeJocker.Location = New System.Drawing.Point(674, 3)
        Me.ArrayTypeJocker.Name = "ArrayTypeJocker"
        Me.ArrayTypeJocker.Size = New System.Drawing.Size(90, 13)
        Me.ArrayTypeJocker.TabIndex = 1
        Me.ArrayTypeJocker.TabStop = False
        Me.ArrayTypeJocker.Tag = "Type"
        '
        'superlayout
        '
        Me.superlayout.ColumnCount = 1
        Me.superlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.superlayout.Controls.Add(Me.MyNavigator, 0, 0)
        Me.superlayout.Controls.Add(Me.MainSplitter, 0, 1)
        Me.superlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.superlayout.Location = New System.Drawing.Point(0, 0)
        Me.superlayout.Name = "superlayout"
        Me.superlayout.RowCount = 2
        Me.superlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.superlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.superlayout.Size = New System.Drawing.Size(698, 680)
        Me.superlayout.TabIndex = 2
        '
        'MainSplitter
        '
        Me.MainSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitter.Location = New System.Drawing.Point(3, 38)
        Me.MainSplitter.Name = "MainSplitter"
        Me.MainSplitter.Panel1.Controls.Add(Me.LayOut_Main_split)
        Me.MainSplitter.Panel2.Controls.Add(Me.ArrayTabControl)
        Me.MainSplitter.Size = New System.Drawing.Size(692, 639)
        Me.MainSplitter.SplitterDistance = 405
        Me.MainSplitter.TabIndex = 1
        '
        'LayOut_Main_split
        '
        Me.LayOut_Main_split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOut_Main_split.Location = New System.Drawing.Point(0, 0)
        Me.LayOut_Main_split.Name = "LayOut_Main_split"
        Me.LayOut_Main_split.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.LayOut_Main_split.Panel1.Controls.Add(Me.tuttiGB)
        Me.LayOut_Main_split.Panel1MinSize = 100
        Me.LayOut_Main_split.Panel2.Controls.Add(Me.GroupBox_Gruppi)
        Me.LayOut_Main_split.Panel2MinSize = 100
        Me.LayOut_Main_split.Size = New System.Drawing.Size(405, 639)
        Me.LayOut_Main_split.SplitterDistance = 508
        Me.LayOut_Main_split.TabIndex = 1
        '
        'ArrayTabControl
        '
        Me.ArrayTabControl.BackColor = System.Drawing.Color.White
        Me.ArrayTabControl.CanReorderTabs = False
        Me.ArrayTabControl.CloseButtonOnTabsAlwaysDisplayed = False
        Me.ArrayTabControl.Controls.Add(Me.TabControlPanel1)
        Me.ArrayTabControl.Controls.Add(Me.TabControlPanel4)
        Me.ArrayTabControl.Controls.Add(Me.TabControlPanel2)
        Me.ArrayTabControl.Controls.Add(Me.TabControlPanel5)
        Me.ArrayTabControl.Controls.Add(Me.TabControlPanel3)
        Me.ArrayTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArrayTabControl.Location = New System.Drawing.Point(0, 0)
        Me.ArrayTabControl.Name = "ArrayTabControl"
        Me.ArrayTabControl.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ArrayTabControl.SelectedTabIndex = 0
        Me.ArrayTabControl.Size = New System.Drawing.Size(283, 639)
        Me.ArrayTabControl.TabIndex = 2
        Me.ArrayTabControl.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.ArrayTabControl.Tabs.Add(Me.MainBand)
        Me.ArrayTabControl.Tabs.Add(Me.ValueBand)
        Me.ArrayTabControl.Tabs.Add(Me.Bp1Band)
        Me.ArrayTabControl.Tabs.Add(Me.Bp2band)
        Me.ArrayTabControl.Tabs.Add(Me.Bp3Band)
        '
        'TabControlPanel1
        '
        Me.TabControlPanel1.Controls.Add(Me.ArrayBar)
        Me.TabControlPanel1.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel1.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel1.Name = "TabControlPanel1"
        Me.TabControlPanel1.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel1.Size = New System.Drawing.Size(283, 613)
        Me.TabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel1.Style.GradientAngle = 90
        Me.TabControlPanel1.TabIndex = 1
        Me.TabControlPanel1.TabItem = Me.MainBand
        '
        'ArrayBar
        '
        Me.ArrayBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArrayBar.Location = New System.Drawing.Point(1, 1)
        Me.ArrayBar.Name = "ArrayBar"
        Me.ArrayBar.Size = New System.Drawing.Size(281, 611)
        Me.ArrayBar.TabIndex = 1
        '
        'MainBand
        '
        Me.MainBand.AttachedControl = Me.TabControlPanel1
        Me.MainBand.Image = My.Resources.home1
        Me.MainBand.Name = "MainBand"
        Me.MainBand.Text = ""
        '
        'TabControlPanel4
        '
        Me.TabControlPanel4.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel4.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel4.Name = "TabControlPanel4"
        Me.TabControlPanel4.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel4.Size = New System.Drawing.Size(283, 613)
        Me.TabControlPanel4.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel4.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel4.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel4.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel4.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel4.Style.GradientAngle = 90
        Me.TabControlPanel4.TabIndex = 13
        Me.TabControlPanel4.TabItem = Me.Bp2band
        '
        'Bp2band
        '
        Me.Bp2band.AttachedControl = Me.TabControlPanel4
        Me.Bp2band.Image = My.Resources.two
        Me.Bp2band.Name = "Bp2band"
        Me.Bp2band.Text = ""
        '
        'TabControlPanel2
        '
        Me.TabControlPanel2.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel2.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel2.Name = "TabControlPanel2"
        Me.TabControlPanel2.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel2.Size = New System.Drawing.Size(283, 613)
        Me.TabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel2.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel2.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel2.Style.GradientAngle = 90
        Me.TabControlPanel2.TabIndex = 5
        Me.TabControlPanel2.TabItem = Me.ValueBand
        '
        'ValueBand
        '
        Me.ValueBand.AttachedControl = Me.TabControlPanel2
        Me.ValueBand.Image = My.Resources.line_chart_icon
        Me.ValueBand.Name = "ValueBand"
        Me.ValueBand.Text = ""
        '
        'TabControlPanel5
        '
        Me.TabControlPanel5.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel5.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel5.Name = "TabControlPanel5"
        Me.TabControlPanel5.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel5.Size = New System.Drawing.Size(283, 613)
        Me.TabControlPanel5.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel5.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel5.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel5.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel5.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel5.Style.GradientAngle = 90
        Me.TabControlPanel5.TabIndex = 17
        Me.TabControlPanel5.TabItem = Me.Bp3Band
        '
        'Bp3Band
        '
        Me.Bp3Band.AttachedControl = Me.TabControlPanel5
        Me.Bp3Band.Image = My.Resources.Three
        Me.Bp3Band.Name = "Bp3Band"
        Me.Bp3Band.Text = ""
        '
        'TabControlPanel3
        '
        Me.TabControlPanel3.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel3.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel3.Name = "TabControlPanel3"
        Me.TabControlPanel3.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel3.Size = New System.Drawing.Size(283, 613)
        Me.TabControlPanel3.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel3.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel3.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel3.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel3.Style.GradientAngle = 90
        Me.TabControlPanel3.TabIndex = 9
        Me.TabControlPanel3.TabItem = Me.Bp1Band
        '
        'Bp1Band
        '
        Me.Bp1Band.AttachedControl = Me.TabControlPanel3
        Me.Bp1Band.Image = My.Resources.one
        Me.Bp1Band.Name = "Bp1Band"
        Me.Bp1Band.Text = ""
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ArrayContainerControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.superlayout)
        Me.Controls.Add(Me.ArrayTypeJocker)
        Me.Name = "ArrayContainerControl"
        Me.Size = New System.Drawing.Size(698, 680)
        Me.GroupBox_Gruppi.ResumeLayout(False)
        Me.LayOut_Groups.ResumeLayout(False)
        Me.Panel158.ResumeLayout(False)
        Me.Panel159.ResumeLayout(False)
        Me.Panel160.ResumeLayout(False)
        CType(Me.AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel161.ResumeLayout(False)
        CType(Me.Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel162.ResumeLayout(False)
        Me.Panel163.ResumeLayout(False)
        Me.tuttiGB.ResumeLayout(False)
        CType(Me.ARRAY_ALL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MyNavigator.ResumeLayout(False)
        Me.MyNavigator.PerformLayout()
        Me.superlayout.ResumeLayout(False)
        Me.superlayout.PerformLayout()
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel2.ResumeLayout(False)
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitter.ResumeLayout(False)
        Me.LayOut_Main_split.Panel1.ResumeLayout(False)
        Me.LayOut_Main_split.Panel2.ResumeLayout(False)
        CType(Me.LayOut_Main_split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayOut_Main_split.ResumeLayout(False)
        CType(Me.ArrayTabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ArrayTabControl.ResumeLayout(False)
        Me.TabControlPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox_Gruppi As System.Windows.Forms.GroupBox
    Friend WithEvents LayOut_Groups As System.Windows.Forms.TableLayoutPanel
    Private WithEvents Panel158 As System.Windows.Forms.Panel
    Private WithEvents Label_GruppiComandi As System.Windows.Forms.Label
    Private WithEvents Panel159 As System.Windows.Forms.Panel
    Friend WithEvents AggiungiLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents eliminaLinkAGruppo As System.Windows.Forms.Button
    Private WithEvents Panel160 As System.Windows.Forms.Panel
    Friend WithEvents AvailableGroups As System.Windows.Forms.DataGridView
    Private WithEvents Panel161 As System.Windows.Forms.Panel
    Friend WithEvents Groups As System.Windows.Forms.DataGridView
    Private WithEvents Panel162 As System.Windows.Forms.Panel
    Private WithEvents Label_GruppiDisponibili As System.Windows.Forms.Label
    Private WithEvents Panel163 As System.Windows.Forms.Panel
    Private WithEvents Label_GruppiCorrenti As System.Windows.Forms.Label
    Friend WithEvents tuttiGB As System.Windows.Forms.GroupBox
    Friend WithEvents ARRAY_ALL As System.Windows.Forms.DataGridView
    Friend WithEvents MyNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Array_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Array_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Private WithEvents cerca As ToolStripLabel
    Friend WithEvents RICERCATO_Array As ToolStripTextBox
    Friend WithEvents ArrayTypeJocker As TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Array_Pulsante_CompleteWithDevice As ToolStripButton
    Private WithEvents superlayout As TableLayoutPanel
    Friend WithEvents Array_pulsante_eredita As ToolStripButton
    Friend WithEvents Array_pulsante_Esporta As ToolStripButton
    Friend WithEvents ArrayTabControl As DevComponents.DotNetBar.TabControl
    Private WithEvents TabControlPanel1 As DevComponents.DotNetBar.TabControlPanel
    Private WithEvents ArrayBar As ValnoTix.PropertyControl
    Private WithEvents MainBand As DevComponents.DotNetBar.TabItem
    Private WithEvents TabControlPanel4 As DevComponents.DotNetBar.TabControlPanel
    Private WithEvents Bp2band As DevComponents.DotNetBar.TabItem
    Private WithEvents TabControlPanel2 As DevComponents.DotNetBar.TabControlPanel
    Private WithEvents ValueBand As DevComponents.DotNetBar.TabItem
    Private WithEvents TabControlPanel5 As DevComponents.DotNetBar.TabControlPanel
    Private WithEvents Bp3Band As DevComponents.DotNetBar.TabItem
    Private WithEvents TabControlPanel3 As DevComponents.DotNetBar.TabControlPanel
    Private WithEvents Bp1Band As DevComponents.DotNetBar.TabItem
    Friend WithEvents TabSchemeProvider1 As SMcMaster.TabSchemeProvider
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents TabSchemeProvider2 As SMcMaster.TabSchemeProvider
    Private WithEvents MainSplitter As SplitContainer
    Private WithEvents LayOut_Main_split As SplitContainer
End Class
End Namespace
