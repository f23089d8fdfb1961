Namespace IxdeLio
Partial Class Values_Control
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Values_Control))
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.VALUES_ALL = New System.Windows.Forms.DataGridView()
        Me.GroupBoxGruppi = New System.Windows.Forms.GroupBox()
        Me.GruppiPanel = New System.Windows.Forms.Panel()
        Me.Values_GroupsLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel110 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel111 = New System.Windows.Forms.Panel()
        Me.VALUES_AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.VALUES_eliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel112 = New System.Windows.Forms.Panel()
        Me.VALUES_AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel113 = New System.Windows.Forms.Panel()
        Me.Values_Groups = New System.Windows.Forms.DataGridView()
        Me.Panel114 = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Panel115 = New System.Windows.Forms.Panel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Values_Navigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Values_Navigator_Text = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Values_Pulsante_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Values_Pulsante_CompleteWithDevice = New System.Windows.Forms.ToolStripButton()
        Me.Values_pulsante_Esporta = New System.Windows.Forms.ToolStripButton()
        Me.Values_Pulsante_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Values_pulsante_eredita = New System.Windows.Forms.ToolStripButton()
        Me.Values_Pulsante_validazione = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Value = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.superLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.LayOut_Main_Split = New System.Windows.Forms.SplitContainer()
        Me.MaviLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ValuesBar = New ValnoTix.PropertyControl()
        Me.ContextMenuStrip_Values = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tuttiGB.SuspendLayout()
        CType(Me.VALUES_ALL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxGruppi.SuspendLayout()
        Me.GruppiPanel.SuspendLayout()
        Me.Values_GroupsLayOut.SuspendLayout()
        Me.Panel110.SuspendLayout()
        Me.Panel111.SuspendLayout()
        Me.Panel112.SuspendLayout()
        CType(Me.VALUES_AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel113.SuspendLayout()
        CType(Me.Values_Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel114.SuspendLayout()
        Me.Panel115.SuspendLayout()
        CType(Me.Values_Navigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Values_Navigator.SuspendLayout()
        Me.superLayout.SuspendLayout()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        CType(Me.LayOut_Main_Split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayOut_Main_Split.Panel1.SuspendLayout()
        Me.LayOut_Main_Split.Panel2.SuspendLayout()
        Me.LayOut_Main_Split.SuspendLayout()
        Me.MaviLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tuttiGB
        '
        Me.tuttiGB.Controls.Add(Me.VALUES_ALL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(0, 0)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(406, 413)
        Me.tuttiGB.TabIndex = 0
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'VALUES_ALL
        '
        Me.VALUES_ALL.AllowUserToAddRows = False
        Me.VALUES_ALL.AllowUserToDeleteRows = False
        Me.VALUES_ALL.AllowUserToResizeRows = False
        Me.VALUES_ALL.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.VALUES_ALL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VALUES_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VALUES_ALL.Location = New System.Drawing.Point(3, 16)
        Me.VALUES_ALL.Name = "VALUES_ALL"
        Me.VALUES_ALL.RowHeadersVisible = False
        Me.VALUES_ALL.RowTemplate.Height = 18
        Me.VALUES_ALL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.VALUES_ALL.Size = New System.Drawing.Size(400, 394)
        Me.VALUES_ALL.StandardTab = True
        Me.VALUES_ALL.TabIndex = 0
        '
        'GroupBoxGruppi
        '
        Me.GroupBoxGruppi.Controls.Add(Me.GruppiPanel)
        Me.GroupBoxGruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxGruppi.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxGruppi.Name = "GroupBoxGruppi"
        Me.GroupBoxGruppi.Size = New System.Drawing.Size(406, 102)
        Me.GroupBoxGruppi.TabIndex = 0
        Me.GroupBoxGruppi.TabStop = False
        Me.GroupBoxGruppi.Tag = "LABEL_C_GROUPS"
        Me.GroupBoxGruppi.Text = "GRUPPI"
        '
        'GruppiPanel
        '
        Me.GruppiPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.GruppiPanel.Controls.Add(Me.Values_GroupsLayOut)
        Me.GruppiPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GruppiPanel.Location = New System.Drawing.Point(3, 16)
        Me.GruppiPanel.Name = "GruppiPanel"
        Me.GruppiPanel.Size = New System.Drawing.Size(400, 83)
        Me.GruppiPanel.TabIndex = 1
        '
        'Values_GroupsLayOut
        '
        Me.Values_GroupsLayOut.ColumnCount = 3
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Values_GroupsLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel110, 1, 0)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel111, 1, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel112, 2, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel113, 0, 1)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel114, 2, 0)
        Me.Values_GroupsLayOut.Controls.Add(Me.Panel115, 0, 0)
        Me.Values_GroupsLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Values_GroupsLayOut.Location = New System.Drawing.Point(0, 0)
        Me.Values_GroupsLayOut.Name = "Values_GroupsLayOut"
        Me.Values_GroupsLayOut.RowCount = 2
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Values_GroupsLayOut.Size = New System.Drawing.Size(400, 83)
        Me.Values_GroupsLayOut.TabIndex = 0
        '
        'Panel110
        '
        Me.Panel110.Controls.Add(Me.Label38)
        Me.Panel110.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel110.Location = New System.Drawing.Point(155, 0)
        Me.Panel110.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel110.Name = "Panel110"
        Me.Panel110.Size = New System.Drawing.Size(90, 24)
        Me.Panel110.TabIndex = 5
        '
        'Label38
        '
        Me.Label38.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label38.Location = New System.Drawing.Point(0, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(90, 24)
        Me.Label38.TabIndex = 0
        Me.Label38.Tag = "LABEL_C_COMMANDS"
        Me.Label38.Text = "Comandi"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel111
        '
        Me.Panel111.Controls.Add(Me.VALUES_AggiungiLinkAGruppo)
        Me.Panel111.Controls.Add(Me.VALUES_eliminaLinkAGruppo)
        Me.Panel111.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel111.Location = New System.Drawing.Point(155, 24)
        Me.Panel111.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Size = New System.Drawing.Size(90, 59)
        Me.Panel111.TabIndex = 1
        '
        'VALUES_AggiungiLinkAGruppo
        '
        Me.VALUES_AggiungiLinkAGruppo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VALUES_AggiungiLinkAGruppo.Image = Global.My.Resources.Resources.DataContainer_MovePreviousHS
        Me.VALUES_AggiungiLinkAGruppo.Location = New System.Drawing.Point(46, 30)
        Me.VALUES_AggiungiLinkAGruppo.Name = "VALUES_AggiungiLinkAGruppo"
        Me.VALUES_AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.VALUES_AggiungiLinkAGruppo.TabIndex = 1
        Me.VALUES_AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'VALUES_eliminaLinkAGruppo
        '
        Me.VALUES_eliminaLinkAGruppo.Image = Global.My.Resources.Resources.DataContainer_MoveNextHS1
        Me.VALUES_eliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.VALUES_eliminaLinkAGruppo.Name = "VALUES_eliminaLinkAGruppo"
        Me.VALUES_eliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.VALUES_eliminaLinkAGruppo.TabIndex = 0
        Me.VALUES_eliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel112
        '
        Me.Panel112.Controls.Add(Me.VALUES_AvailableGroups)
        Me.Panel112.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel112.Location = New System.Drawing.Point(245, 24)
        Me.Panel112.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel112.Name = "Panel112"
        Me.Panel112.Size = New System.Drawing.Size(155, 59)
        Me.Panel112.TabIndex = 2
        '
        'VALUES_AvailableGroups
        '
        Me.VALUES_AvailableGroups.AllowUserToAddRows = False
        Me.VALUES_AvailableGroups.AllowUserToDeleteRows = False
        Me.VALUES_AvailableGroups.AllowUserToResizeColumns = False
        Me.VALUES_AvailableGroups.AllowUserToResizeRows = False
        Me.VALUES_AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.VALUES_AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.VALUES_AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.VALUES_AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VALUES_AvailableGroups.ColumnHeadersVisible = False
        Me.VALUES_AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VALUES_AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.VALUES_AvailableGroups.MultiSelect = False
        Me.VALUES_AvailableGroups.Name = "VALUES_AvailableGroups"
        Me.VALUES_AvailableGroups.ReadOnly = True
        Me.VALUES_AvailableGroups.RowHeadersVisible = False
        Me.VALUES_AvailableGroups.RowTemplate.Height = 17
        Me.VALUES_AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.VALUES_AvailableGroups.Size = New System.Drawing.Size(155, 59)
        Me.VALUES_AvailableGroups.StandardTab = True
        Me.VALUES_AvailableGroups.TabIndex = 0
        '
        'Panel113
        '
        Me.Panel113.Controls.Add(Me.Values_Groups)
        Me.Panel113.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel113.Location = New System.Drawing.Point(0, 24)
        Me.Panel113.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel113.Name = "Panel113"
        Me.Panel113.Size = New System.Drawing.Size(155, 59)
        Me.Panel113.TabIndex = 0
        '
        'Values_Groups
        '
        Me.Values_Groups.AllowUserToAddRows = False
        Me.Values_Groups.AllowUserToDeleteRows = False
        Me.Values_Groups.AllowUserToResizeColumns = False
        Me.Values_Groups.AllowUserToResizeRows = False
        Me.Values_Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Values_Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.Values_Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.Values_Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Values_Groups.ColumnHeadersVisible = False
        Me.Values_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Values_Groups.Location = New System.Drawing.Point(0, 0)
        Me.Values_Groups.MultiSelect = False
        Me.Values_Groups.Name = "Values_Groups"
        Me.Values_Groups.ReadOnly = True
        Me.Values_Groups.RowHeadersVisible = False
        Me.Values_Groups.RowTemplate.Height = 17
        Me.Values_Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Values_Groups.Size = New System.Drawing.Size(155, 59)
        Me.Values_Groups.StandardTab = True
        Me.Values_Groups.TabIndex = 0
        '
        'Panel114
        '
        Me.Panel114.Controls.Add(Me.Label39)
        Me.Panel114.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel114.Location = New System.Drawing.Point(245, 0)
        Me.Panel114.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel114.Name = "Panel114"
        Me.Panel114.Size = New System.Drawing.Size(155, 24)
        Me.Panel114.TabIndex = 7
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(0, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(155, 24)
        Me.Label39.TabIndex = 0
        Me.Label39.Tag = "LABEL_C_AVAILABLE"
        Me.Label39.Text = "Disponibili"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel115
        '
        Me.Panel115.Controls.Add(Me.Label40)
        Me.Panel115.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel115.Location = New System.Drawing.Point(0, 0)
        Me.Panel115.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel115.Name = "Panel115"
        Me.Panel115.Size = New System.Drawing.Size(155, 24)
        Me.Panel115.TabIndex = 8
        '
        'Label40
        '
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(155, 24)
        Me.Label40.TabIndex = 0
        Me.Label40.Tag = "LABEL_C_CURRENT"
        Me.Label40.Text = "Correnti"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Values_Navigator
        '
        Me.Values_Navigator.AddNewItem = Nothing
        Me.Values_Navigator.CountItem = Me.ToolStripLabel1
        Me.Values_Navigator.DeleteItem = Nothing
        Me.Values_Navigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Values_Navigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Values_Navigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton3, Me.ToolStripButton4, Me.ToolStripSeparator1, Me.Values_Navigator_Text, Me.ToolStripLabel1, Me.ToolStripSeparator2, Me.ToolStripButton5, Me.ToolStripButton6, Me.ToolStripSeparator3, Me.Values_Pulsante_Aggiungi, Me.Values_Pulsante_CompleteWithDevice, Me.Values_pulsante_Esporta, Me.Values_Pulsante_Elimina, Me.Values_pulsante_eredita, Me.Values_Pulsante_validazione, Me.ToolStripSeparator4, Me.cerca, Me.RICERCATO_Value})
        Me.Values_Navigator.Location = New System.Drawing.Point(0, 0)
        Me.Values_Navigator.MoveFirstItem = Me.ToolStripButton3
        Me.Values_Navigator.MoveLastItem = Me.ToolStripButton6
        Me.Values_Navigator.MoveNextItem = Me.ToolStripButton5
        Me.Values_Navigator.MovePreviousItem = Me.ToolStripButton4
        Me.Values_Navigator.Name = "Values_Navigator"
        Me.Values_Navigator.PositionItem = Me.Values_Navigator_Text
        Me.Values_Navigator.Size = New System.Drawing.Size(698, 35)
        Me.Values_Navigator.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(35, 32)
        Me.ToolStripLabel1.Text = "of {0}"
        Me.ToolStripLabel1.ToolTipText = "Total number of items"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton3.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton4.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'Values_Navigator_Text
        '
        Me.Values_Navigator_Text.AccessibleName = "Position"
        Me.Values_Navigator_Text.AutoSize = False
        Me.Values_Navigator_Text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Values_Navigator_Text.Name = "Values_Navigator_Text"
        Me.Values_Navigator_Text.Size = New System.Drawing.Size(50, 23)
        Me.Values_Navigator_Text.Text = "0"
        Me.Values_Navigator_Text.ToolTipText = "Current position"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 35)
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton5.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton6.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 35)
        '
        'Values_Pulsante_Aggiungi
        '
        Me.Values_Pulsante_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_Pulsante_Aggiungi.Image = CType(resources.GetObject("Values_Pulsante_Aggiungi.Image"), System.Drawing.Image)
        Me.Values_Pulsante_Aggiungi.Name = "Values_Pulsante_Aggiungi"
        Me.Values_Pulsante_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Values_Pulsante_Aggiungi.Size = New System.Drawing.Size(23, 32)
        Me.Values_Pulsante_Aggiungi.Text = "Add new"
        Me.Values_Pulsante_Aggiungi.Visible = False
        '
        'Values_Pulsante_CompleteWithDevice
        '
        Me.Values_Pulsante_CompleteWithDevice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_Pulsante_CompleteWithDevice.Image = Global.My.Resources.Resources.doppiacopia
        Me.Values_Pulsante_CompleteWithDevice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Values_Pulsante_CompleteWithDevice.Name = "Values_Pulsante_CompleteWithDevice"
        Me.Values_Pulsante_CompleteWithDevice.Size = New System.Drawing.Size(23, 32)
        Me.Values_Pulsante_CompleteWithDevice.Text = "ToolStripButton1"
        Me.Values_Pulsante_CompleteWithDevice.Visible = False
        '
        'Values_pulsante_Esporta
        '
        Me.Values_pulsante_Esporta.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_pulsante_Esporta.Image = Global.My.Resources.Resources.export_icon_16
        Me.Values_pulsante_Esporta.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Values_pulsante_Esporta.Name = "Values_pulsante_Esporta"
        Me.Values_pulsante_Esporta.Size = New System.Drawing.Size(23, 32)
        Me.Values_pulsante_Esporta.Text = "ToolStripButton1"
        Me.Values_pulsante_Esporta.Visible = False
        '
        'Values_Pulsante_Elimina
        '
        Me.Values_Pulsante_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_Pulsante_Elimina.Image = CType(resources.GetObject("Values_Pulsante_Elimina.Image"), System.Drawing.Image)
        Me.Values_Pulsante_Elimina.Name = "Values_Pulsante_Elimina"
        Me.Values_Pulsante_Elimina.RightToLeftAutoMirrorImage = True
        Me.Values_Pulsante_Elimina.Size = New System.Drawing.Size(23, 32)
        Me.Values_Pulsante_Elimina.Text = "Delete"
        '
        'Values_pulsante_eredita
        '
        Me.Values_pulsante_eredita.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_pulsante_eredita.Image = Global.My.Resources.Resources.CopyHS
        Me.Values_pulsante_eredita.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Values_pulsante_eredita.Name = "Values_pulsante_eredita"
        Me.Values_pulsante_eredita.Size = New System.Drawing.Size(23, 32)
        Me.Values_pulsante_eredita.Text = "ToolStripButton1"
        '
        'Values_Pulsante_validazione
        '
        Me.Values_Pulsante_validazione.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Values_Pulsante_validazione.Image = Global.My.Resources.Resources.elfhat
        Me.Values_Pulsante_validazione.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Values_Pulsante_validazione.Name = "Values_Pulsante_validazione"
        Me.Values_Pulsante_validazione.Size = New System.Drawing.Size(23, 32)
        Me.Values_Pulsante_validazione.Text = "ToolStripButton1"
        Me.Values_Pulsante_validazione.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 35)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = Global.My.Resources.Resources.find_1196_16
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Value
        '
        Me.RICERCATO_Value.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Value.Name = "RICERCATO_Value"
        Me.RICERCATO_Value.Size = New System.Drawing.Size(250, 35)
        '
        'superLayout
        '
        Me.superLayout.ColumnCount = 1
        Me.superLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.superLayout.Controls.Add(Me.Values_Navigator, 0, 0)
        Me.superLayout.Controls.Add(Me.MainSplitContainer, 0, 1)
        Me.superLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.superLayout.Location = New System.Drawing.Point(0, 0)
        Me.superLayout.Name = "superLayout"
        Me.superLayout.RowCount = 2
        Me.superLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.superLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.superLayout.Size = New System.Drawing.Size(698, 560)
        Me.superLayout.TabIndex = 1
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(3, 38)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.LayOut_Main_Split)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.MaviLayout)
        Me.MainSplitContainer.Size = New System.Drawing.Size(692, 519)
        Me.MainSplitContainer.SplitterDistance = 406
        Me.MainSplitContainer.TabIndex = 1
        '
        'LayOut_Main_Split
        '
        Me.LayOut_Main_Split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOut_Main_Split.Location = New System.Drawing.Point(0, 0)
        Me.LayOut_Main_Split.Name = "LayOut_Main_Split"
        Me.LayOut_Main_Split.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'LayOut_Main_Split.Panel1
        '
        Me.LayOut_Main_Split.Panel1.Controls.Add(Me.tuttiGB)
        Me.LayOut_Main_Split.Panel1MinSize = 100
        '
        'LayOut_Main_Split.Panel2
        '
        Me.LayOut_Main_Split.Panel2.Controls.Add(Me.GroupBoxGruppi)
        Me.LayOut_Main_Split.Panel2MinSize = 100
        Me.LayOut_Main_Split.Size = New System.Drawing.Size(406, 519)
        Me.LayOut_Main_Split.SplitterDistance = 413
        Me.LayOut_Main_Split.TabIndex = 1
        '
        'MaviLayout
        '
        Me.MaviLayout.ColumnCount = 1
        Me.MaviLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MaviLayout.Controls.Add(Me.ValuesBar, 0, 0)
        Me.MaviLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MaviLayout.Location = New System.Drawing.Point(0, 0)
        Me.MaviLayout.Name = "MaviLayout"
        Me.MaviLayout.RowCount = 2
        Me.MaviLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MaviLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.MaviLayout.Size = New System.Drawing.Size(282, 519)
        Me.MaviLayout.TabIndex = 1
        '
        'ValuesBar
        '
        Me.ValuesBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValuesBar.Location = New System.Drawing.Point(3, 3)
        Me.ValuesBar.Name = "ValuesBar"
        Me.ValuesBar.Size = New System.Drawing.Size(276, 513)
        Me.ValuesBar.TabIndex = 1
        '
        'ContextMenuStrip_Values
        '
        Me.ContextMenuStrip_Values.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip_Values.Name = "ContextMenuStrip_Values"
        Me.ContextMenuStrip_Values.Size = New System.Drawing.Size(61, 4)
        '
        'Values_Control
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.superLayout)
        Me.Name = "Values_Control"
        Me.Size = New System.Drawing.Size(698, 560)
        Me.tuttiGB.ResumeLayout(False)
        CType(Me.VALUES_ALL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxGruppi.ResumeLayout(False)
        Me.GruppiPanel.ResumeLayout(False)
        Me.Values_GroupsLayOut.ResumeLayout(False)
        Me.Panel110.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel112.ResumeLayout(False)
        CType(Me.VALUES_AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel113.ResumeLayout(False)
        CType(Me.Values_Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel114.ResumeLayout(False)
        Me.Panel115.ResumeLayout(False)
        CType(Me.Values_Navigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Values_Navigator.ResumeLayout(False)
        Me.Values_Navigator.PerformLayout()
        Me.superLayout.ResumeLayout(False)
        Me.superLayout.PerformLayout()
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.LayOut_Main_Split.Panel1.ResumeLayout(False)
        Me.LayOut_Main_Split.Panel2.ResumeLayout(False)
        CType(Me.LayOut_Main_Split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayOut_Main_Split.ResumeLayout(False)
        Me.MaviLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
