Namespace IxdeLio
Partial Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    'Richiesto da Progettazione Windows Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChannelsControl))
        Me.ContenitoreCanali_EX = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelBarra = New System.Windows.Forms.Panel()
        Me.ChannelsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChannelsNavigator_AddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_CompleteWithDevice = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_DeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_Inherits = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_Links = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_TSSizeChecker = New System.Windows.Forms.ToolStripButton()
        Me.ChannelsNavigator_Validazione = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Channel = New System.Windows.Forms.ToolStripTextBox()
        Me.Filterlabel = New System.Windows.Forms.ToolStripLabel()
        Me.FiltratoChannel = New System.Windows.Forms.ToolStripTextBox()
        Me.PanelDati = New System.Windows.Forms.Panel()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ContenitoreCanali_split = New System.Windows.Forms.SplitContainer()
        Me.tuttiGB = New System.Windows.Forms.GroupBox()
        Me.CanDatiO2 = New System.Windows.Forms.TextBox()
        Me.CanDatiDefault = New System.Windows.Forms.TextBox()
        Me.CanDatiG2 = New System.Windows.Forms.TextBox()
        Me.CanDatiO1 = New System.Windows.Forms.TextBox()
        Me.CanDatiG1 = New System.Windows.Forms.TextBox()
        Me.CanDatiLoggerNBytes = New System.Windows.Forms.TextBox()
        Me.DTBSCROLL = New System.Windows.Forms.HScrollBar()
        Me.CHANNELS_ALL = New System.Windows.Forms.DataGridView()
        Me.GroupBoxGruppi = New System.Windows.Forms.GroupBox()
        Me.Values_GroupsLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel110 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel111 = New System.Windows.Forms.Panel()
        Me.CHANNELS_AggiungiLinkAGruppo = New System.Windows.Forms.Button()
        Me.CHANNELS_eliminaLinkAGruppo = New System.Windows.Forms.Button()
        Me.Panel112 = New System.Windows.Forms.Panel()
        Me.CHANNELS_AvailableGroups = New System.Windows.Forms.DataGridView()
        Me.Panel113 = New System.Windows.Forms.Panel()
        Me.CHANNELS_Groups = New System.Windows.Forms.DataGridView()
        Me.Panel114 = New System.Windows.Forms.Panel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Panel115 = New System.Windows.Forms.Panel()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.ExplorerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ChannelsBar = New ValnoTix.PropertyControl()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContenitoreCanali_EX.SuspendLayout()
        Me.PanelBarra.SuspendLayout()
        CType(Me.ChannelsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChannelsNavigator.SuspendLayout()
        Me.PanelDati.SuspendLayout()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContenitoreCanali_split.Panel1.SuspendLayout()
        Me.ContenitoreCanali_split.Panel2.SuspendLayout()
        Me.ContenitoreCanali_split.SuspendLayout()
        Me.tuttiGB.SuspendLayout()
        CType(Me.CHANNELS_ALL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxGruppi.SuspendLayout()
        Me.Values_GroupsLayOut.SuspendLayout()
        Me.Panel110.SuspendLayout()
        Me.Panel111.SuspendLayout()
        Me.Panel112.SuspendLayout()
        CType(Me.CHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel113.SuspendLayout()
        CType(Me.CHANNELS_Groups, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel114.SuspendLayout()
        Me.Panel115.SuspendLayout()
        Me.ExplorerLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContenitoreCanali_EX
        '
        Me.ContenitoreCanali_EX.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.ContenitoreCanali_EX.ColumnCount = 1
        Me.ContenitoreCanali_EX.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.Controls.Add(Me.PanelBarra, 0, 0)
        Me.ContenitoreCanali_EX.Controls.Add(Me.PanelDati, 0, 1)
        Me.ContenitoreCanali_EX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCanali_EX.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreCanali_EX.Name = "ContenitoreCanali_EX"
        Me.ContenitoreCanali_EX.RowCount = 2
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.ContenitoreCanali_EX.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreCanali_EX.Size = New System.Drawing.Size(743, 792)
        Me.ContenitoreCanali_EX.TabIndex = 34
        '
        'PanelBarra
        '
        Me.PanelBarra.Controls.Add(Me.ChannelsNavigator)
        Me.PanelBarra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBarra.Location = New System.Drawing.Point(1, 1)
        Me.PanelBarra.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBarra.Name = "PanelBarra"
        Me.PanelBarra.Size = New System.Drawing.Size(741, 35)
        Me.PanelBarra.TabIndex = 0
        '
        'ChannelsNavigator
        '
        Me.ChannelsNavigator.AddNewItem = Nothing
        Me.ChannelsNavigator.AutoSize = False
        Me.ChannelsNavigator.CountItem = Me.BindingNavigatorCountItem
        Me.ChannelsNavigator.DeleteItem = Nothing
        Me.ChannelsNavigator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelsNavigator.Enabled = False
        Me.ChannelsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ChannelsNavigator.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ChannelsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.ChannelsNavigator_AddNewItem, Me.ChannelsNavigator_CompleteWithDevice, Me.ChannelsNavigator_DeleteItem, Me.ChannelsNavigator_Inherits, Me.ChannelsNavigator_Links, Me.ChannelsNavigator_TSSizeChecker, Me.ChannelsNavigator_Validazione, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Channel, Me.Filterlabel, Me.FiltratoChannel})
        Me.ChannelsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.ChannelsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.ChannelsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.ChannelsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.ChannelsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.ChannelsNavigator.Name = "ChannelsNavigator"
        Me.ChannelsNavigator.PositionItem = Me.BindingNavigatorPositionItem
        Me.ChannelsNavigator.Size = New System.Drawing.Size(741, 35)
        Me.ChannelsNavigator.TabIndex = 0
        Me.ChannelsNavigator.Text = "BindingNavigator1"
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
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 23)
        Me.BindingNavigatorPositionItem.Text = "0"
        Me.BindingNavigatorPositionItem.ToolTipText = "Current position"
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
        'ChannelsNavigator_AddNewItem
        '
        Me.ChannelsNavigator_AddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_AddNewItem.Image = CType(resources.GetObject("ChannelsNavigator_AddNewItem.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_AddNewItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_AddNewItem.Name = "ChannelsNavigator_AddNewItem"
        Me.ChannelsNavigator_AddNewItem.RightToLeftAutoMirrorImage = True
        Me.ChannelsNavigator_AddNewItem.Size = New System.Drawing.Size(23, 32)
        '
        'ChannelsNavigator_CompleteWithDevice
        '
        Me.ChannelsNavigator_CompleteWithDevice.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_CompleteWithDevice.Image = CType(resources.GetObject("ChannelsNavigator_CompleteWithDevice.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_CompleteWithDevice.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_CompleteWithDevice.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_CompleteWithDevice.Name = "ChannelsNavigator_CompleteWithDevice"
        Me.ChannelsNavigator_CompleteWithDevice.Size = New System.Drawing.Size(23, 32)
        '
        'ChannelsNavigator_DeleteItem
        '
        Me.ChannelsNavigator_DeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_DeleteItem.Enabled = False
        Me.ChannelsNavigator_DeleteItem.Image = CType(resources.GetObject("ChannelsNavigator_DeleteItem.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_DeleteItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_DeleteItem.Name = "ChannelsNavigator_DeleteItem"
        Me.ChannelsNavigator_DeleteItem.RightToLeftAutoMirrorImage = True
        Me.ChannelsNavigator_DeleteItem.Size = New System.Drawing.Size(23, 32)
        '
        'ChannelsNavigator_Inherits
        '
        Me.ChannelsNavigator_Inherits.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_Inherits.Image = My.Resources.Resources.CopyHS
        Me.ChannelsNavigator_Inherits.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_Inherits.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_Inherits.Name = "ChannelsNavigator_Inherits"
        Me.ChannelsNavigator_Inherits.Size = New System.Drawing.Size(23, 32)
        '
        'ChannelsNavigator_Links
        '
        Me.ChannelsNavigator_Links.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_Links.Image = CType(resources.GetObject("ChannelsNavigator_Links.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_Links.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_Links.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_Links.Name = "ChannelsNavigator_Links"
        Me.ChannelsNavigator_Links.Size = New System.Drawing.Size(23, 32)
        '
        'ChannelsNavigator_TSSizeChecker
        '
        Me.ChannelsNavigator_TSSizeChecker.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_TSSizeChecker.Image = CType(resources.GetObject("ChannelsNavigator_TSSizeChecker.Image"), System.Drawing.Image)
        Me.ChannelsNavigator_TSSizeChecker.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_TSSizeChecker.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_TSSizeChecker.Name = "ChannelsNavigator_TSSizeChecker"
        Me.ChannelsNavigator_TSSizeChecker.Size = New System.Drawing.Size(28, 32)
        Me.ChannelsNavigator_TSSizeChecker.Visible = False
        '
        'ChannelsNavigator_Validazione
        '
        Me.ChannelsNavigator_Validazione.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChannelsNavigator_Validazione.Image = My.Resources.Resources.elfhat
        Me.ChannelsNavigator_Validazione.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChannelsNavigator_Validazione.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ChannelsNavigator_Validazione.Name = "ChannelsNavigator_Validazione"
        Me.ChannelsNavigator_Validazione.Size = New System.Drawing.Size(23, 32)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = My.Resources.Resources.find_1196_16
        Me.cerca.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 32)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Channel
        '
        Me.RICERCATO_Channel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Channel.Name = "RICERCATO_Channel"
        Me.RICERCATO_Channel.Size = New System.Drawing.Size(250, 35)
        '
        'Filterlabel
        '
        Me.Filterlabel.Image = My.Resources.Resources.Filter161
        Me.Filterlabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Filterlabel.Name = "Filterlabel"
        Me.Filterlabel.Size = New System.Drawing.Size(16, 32)
        Me.Filterlabel.Visible = False
        '
        'FiltratoChannel
        '
        Me.FiltratoChannel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FiltratoChannel.Name = "FiltratoChannel"
        Me.FiltratoChannel.Size = New System.Drawing.Size(170, 23)
        Me.FiltratoChannel.Visible = False
        '
        'PanelDati
        '
        Me.PanelDati.Controls.Add(Me.MainSplitContainer)
        Me.PanelDati.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDati.Location = New System.Drawing.Point(1, 37)
        Me.PanelDati.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelDati.Name = "PanelDati"
        Me.PanelDati.Size = New System.Drawing.Size(741, 754)
        Me.PanelDati.TabIndex = 1
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.BackColor = System.Drawing.Color.Transparent
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.ContenitoreCanali_split)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ExplorerLayout)
        Me.MainSplitContainer.Size = New System.Drawing.Size(741, 754)
        Me.MainSplitContainer.SplitterDistance = 374
        Me.MainSplitContainer.TabIndex = 1
        '
        'ContenitoreCanali_split
        '
        Me.ContenitoreCanali_split.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreCanali_split.Location = New System.Drawing.Point(0, 0)
        Me.ContenitoreCanali_split.Name = "ContenitoreCanali_split"
        Me.ContenitoreCanali_split.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ContenitoreCanali_split.Panel1
        '
        Me.ContenitoreCanali_split.Panel1.Controls.Add(Me.tuttiGB)
        Me.ContenitoreCanali_split.Panel1MinSize = 100
        '
        'ContenitoreCanali_split.Panel2
        '
        Me.ContenitoreCanali_split.Panel2.Controls.Add(Me.GroupBoxGruppi)
        Me.ContenitoreCanali_split.Panel2MinSize = 100
        Me.ContenitoreCanali_split.Size = New System.Drawing.Size(374, 754)
        Me.ContenitoreCanali_split.SplitterDistance = 583
        Me.ContenitoreCanali_split.TabIndex = 1
        '
        'tuttiGB
        '
        Me.tuttiGB.BackColor = System.Drawing.Color.Transparent
        Me.tuttiGB.Controls.Add(Me.CanDatiO2)
        Me.tuttiGB.Controls.Add(Me.CanDatiDefault)
        Me.tuttiGB.Controls.Add(Me.CanDatiG2)
        Me.tuttiGB.Controls.Add(Me.CanDatiO1)
        Me.tuttiGB.Controls.Add(Me.CanDatiG1)
        Me.tuttiGB.Controls.Add(Me.CanDatiLoggerNBytes)
        Me.tuttiGB.Controls.Add(Me.DTBSCROLL)
        Me.tuttiGB.Controls.Add(Me.CHANNELS_ALL)
        Me.tuttiGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tuttiGB.Location = New System.Drawing.Point(0, 0)
        Me.tuttiGB.Name = "tuttiGB"
        Me.tuttiGB.Size = New System.Drawing.Size(374, 583)
        Me.tuttiGB.TabIndex = 1
        Me.tuttiGB.TabStop = False
        Me.tuttiGB.Tag = "LABEL_C_ALL"
        Me.tuttiGB.Text = "listaCompleta"
        '
        'CanDatiO2
        '
        Me.CanDatiO2.AcceptsReturn = True
        Me.CanDatiO2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiO2.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiO2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiO2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiO2.Location = New System.Drawing.Point(181, 446)
        Me.CanDatiO2.MaxLength = 0
        Me.CanDatiO2.Name = "CanDatiO2"
        Me.CanDatiO2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiO2.Size = New System.Drawing.Size(148, 20)
        Me.CanDatiO2.TabIndex = 123
        Me.CanDatiO2.Tag = "O2"
        Me.CanDatiO2.Text = "CanDatiO2"
        Me.CanDatiO2.Visible = False
        '
        'CanDatiDefault
        '
        Me.CanDatiDefault.AcceptsReturn = True
        Me.CanDatiDefault.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.CanDatiDefault.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiDefault.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiDefault.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiDefault.Location = New System.Drawing.Point(315, -3)
        Me.CanDatiDefault.Margin = New System.Windows.Forms.Padding(0)
        Me.CanDatiDefault.MaxLength = 0
        Me.CanDatiDefault.Name = "CanDatiDefault"
        Me.CanDatiDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiDefault.Size = New System.Drawing.Size(45, 20)
        Me.CanDatiDefault.TabIndex = 1
        Me.CanDatiDefault.Tag = "Default"
        Me.CanDatiDefault.Visible = False
        '
        'CanDatiG2
        '
        Me.CanDatiG2.AcceptsReturn = True
        Me.CanDatiG2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiG2.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiG2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiG2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiG2.Location = New System.Drawing.Point(122, 446)
        Me.CanDatiG2.MaxLength = 0
        Me.CanDatiG2.Name = "CanDatiG2"
        Me.CanDatiG2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiG2.Size = New System.Drawing.Size(148, 20)
        Me.CanDatiG2.TabIndex = 122
        Me.CanDatiG2.Tag = "G2"
        Me.CanDatiG2.Text = "CanDatiG2"
        Me.CanDatiG2.Visible = False
        '
        'CanDatiO1
        '
        Me.CanDatiO1.AcceptsReturn = True
        Me.CanDatiO1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiO1.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiO1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiO1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiO1.Location = New System.Drawing.Point(67, 446)
        Me.CanDatiO1.MaxLength = 0
        Me.CanDatiO1.Name = "CanDatiO1"
        Me.CanDatiO1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiO1.Size = New System.Drawing.Size(148, 20)
        Me.CanDatiO1.TabIndex = 0
        Me.CanDatiO1.Tag = "O1"
        Me.CanDatiO1.Text = "CanDatiO1"
        Me.CanDatiO1.Visible = False
        '
        'CanDatiG1
        '
        Me.CanDatiG1.AcceptsReturn = True
        Me.CanDatiG1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CanDatiG1.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiG1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiG1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiG1.Location = New System.Drawing.Point(6, 446)
        Me.CanDatiG1.MaxLength = 0
        Me.CanDatiG1.Name = "CanDatiG1"
        Me.CanDatiG1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiG1.Size = New System.Drawing.Size(148, 20)
        Me.CanDatiG1.TabIndex = 0
        Me.CanDatiG1.Tag = "G1"
        Me.CanDatiG1.Text = "CanDatiG1"
        Me.CanDatiG1.Visible = False
        '
        'CanDatiLoggerNBytes
        '
        Me.CanDatiLoggerNBytes.AcceptsReturn = True
        Me.CanDatiLoggerNBytes.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CanDatiLoggerNBytes.BackColor = System.Drawing.SystemColors.Window
        Me.CanDatiLoggerNBytes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanDatiLoggerNBytes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanDatiLoggerNBytes.Location = New System.Drawing.Point(126, 57)
        Me.CanDatiLoggerNBytes.MaxLength = 0
        Me.CanDatiLoggerNBytes.Name = "CanDatiLoggerNBytes"
        Me.CanDatiLoggerNBytes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanDatiLoggerNBytes.Size = New System.Drawing.Size(47, 20)
        Me.CanDatiLoggerNBytes.TabIndex = 121
        Me.CanDatiLoggerNBytes.Tag = "LoggerNBytes"
        Me.CanDatiLoggerNBytes.Text = "CanDatiLoggerNBytes"
        Me.CanDatiLoggerNBytes.Visible = False
        '
        'DTBSCROLL
        '
        Me.DTBSCROLL.Cursor = System.Windows.Forms.Cursors.Default
        Me.DTBSCROLL.LargeChange = 1
        Me.DTBSCROLL.Location = New System.Drawing.Point(162, -3)
        Me.DTBSCROLL.Maximum = 32776
        Me.DTBSCROLL.Name = "DTBSCROLL"
        Me.DTBSCROLL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DTBSCROLL.Size = New System.Drawing.Size(77, 20)
        Me.DTBSCROLL.TabIndex = 0
        Me.DTBSCROLL.TabStop = True
        Me.DTBSCROLL.Visible = False
        '
        'CHANNELS_ALL
        '
        Me.CHANNELS_ALL.AllowUserToAddRows = False
        Me.CHANNELS_ALL.AllowUserToDeleteRows = False
        Me.CHANNELS_ALL.AllowUserToResizeRows = False
        Me.CHANNELS_ALL.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CHANNELS_ALL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CHANNELS_ALL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_ALL.Location = New System.Drawing.Point(3, 16)
        Me.CHANNELS_ALL.Name = "CHANNELS_ALL"
        Me.CHANNELS_ALL.RowHeadersVisible = False
        Me.CHANNELS_ALL.RowTemplate.Height = 18
        Me.CHANNELS_ALL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.CHANNELS_ALL.Size = New System.Drawing.Size(368, 564)
        Me.CHANNELS_ALL.StandardTab = True
        Me.CHANNELS_ALL.TabIndex = 0
        '
        'GroupBoxGruppi
        '
        Me.GroupBoxGruppi.Controls.Add(Me.Values_GroupsLayOut)
        Me.GroupBoxGruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxGruppi.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxGruppi.Name = "GroupBoxGruppi"
        Me.GroupBoxGruppi.Size = New System.Drawing.Size(374, 167)
        Me.GroupBoxGruppi.TabIndex = 2
        Me.GroupBoxGruppi.TabStop = False
        Me.GroupBoxGruppi.Tag = "LABEL_C_GROUPS"
        Me.GroupBoxGruppi.Text = "GRUPPI"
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
        Me.Values_GroupsLayOut.Location = New System.Drawing.Point(3, 16)
        Me.Values_GroupsLayOut.Name = "Values_GroupsLayOut"
        Me.Values_GroupsLayOut.RowCount = 2
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Values_GroupsLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Values_GroupsLayOut.Size = New System.Drawing.Size(368, 148)
        Me.Values_GroupsLayOut.TabIndex = 0
        '
        'Panel110
        '
        Me.Panel110.Controls.Add(Me.Label38)
        Me.Panel110.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel110.Location = New System.Drawing.Point(139, 0)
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
        Me.Panel111.Controls.Add(Me.CHANNELS_AggiungiLinkAGruppo)
        Me.Panel111.Controls.Add(Me.CHANNELS_eliminaLinkAGruppo)
        Me.Panel111.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel111.Location = New System.Drawing.Point(139, 24)
        Me.Panel111.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel111.Name = "Panel111"
        Me.Panel111.Size = New System.Drawing.Size(90, 124)
        Me.Panel111.TabIndex = 1
        '
        'CHANNELS_AggiungiLinkAGruppo
        '
        Me.CHANNELS_AggiungiLinkAGruppo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHANNELS_AggiungiLinkAGruppo.Image = My.Resources.Resources.DataContainer_MovePreviousHS
        Me.CHANNELS_AggiungiLinkAGruppo.Location = New System.Drawing.Point(46, 30)
        Me.CHANNELS_AggiungiLinkAGruppo.Name = "CHANNELS_AggiungiLinkAGruppo"
        Me.CHANNELS_AggiungiLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.CHANNELS_AggiungiLinkAGruppo.TabIndex = 1
        Me.CHANNELS_AggiungiLinkAGruppo.UseVisualStyleBackColor = True
        '
        'CHANNELS_eliminaLinkAGruppo
        '
        Me.CHANNELS_eliminaLinkAGruppo.Image = My.Resources.Resources.DataContainer_MoveNextHS1
        Me.CHANNELS_eliminaLinkAGruppo.Location = New System.Drawing.Point(3, 3)
        Me.CHANNELS_eliminaLinkAGruppo.Name = "CHANNELS_eliminaLinkAGruppo"
        Me.CHANNELS_eliminaLinkAGruppo.Size = New System.Drawing.Size(40, 21)
        Me.CHANNELS_eliminaLinkAGruppo.TabIndex = 0
        Me.CHANNELS_eliminaLinkAGruppo.UseVisualStyleBackColor = True
        '
        'Panel112
        '
        Me.Panel112.Controls.Add(Me.CHANNELS_AvailableGroups)
        Me.Panel112.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel112.Location = New System.Drawing.Point(229, 24)
        Me.Panel112.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel112.Name = "Panel112"
        Me.Panel112.Size = New System.Drawing.Size(139, 124)
        Me.Panel112.TabIndex = 2
        '
        'CHANNELS_AvailableGroups
        '
        Me.CHANNELS_AvailableGroups.AllowUserToAddRows = False
        Me.CHANNELS_AvailableGroups.AllowUserToDeleteRows = False
        Me.CHANNELS_AvailableGroups.AllowUserToResizeColumns = False
        Me.CHANNELS_AvailableGroups.AllowUserToResizeRows = False
        Me.CHANNELS_AvailableGroups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CHANNELS_AvailableGroups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CHANNELS_AvailableGroups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.CHANNELS_AvailableGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CHANNELS_AvailableGroups.ColumnHeadersVisible = False
        Me.CHANNELS_AvailableGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_AvailableGroups.Location = New System.Drawing.Point(0, 0)
        Me.CHANNELS_AvailableGroups.MultiSelect = False
        Me.CHANNELS_AvailableGroups.Name = "CHANNELS_AvailableGroups"
        Me.CHANNELS_AvailableGroups.ReadOnly = True
        Me.CHANNELS_AvailableGroups.RowHeadersVisible = False
        Me.CHANNELS_AvailableGroups.RowTemplate.Height = 17
        Me.CHANNELS_AvailableGroups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CHANNELS_AvailableGroups.Size = New System.Drawing.Size(139, 124)
        Me.CHANNELS_AvailableGroups.StandardTab = True
        Me.CHANNELS_AvailableGroups.TabIndex = 0
        '
        'Panel113
        '
        Me.Panel113.Controls.Add(Me.CHANNELS_Groups)
        Me.Panel113.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel113.Location = New System.Drawing.Point(0, 24)
        Me.Panel113.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel113.Name = "Panel113"
        Me.Panel113.Size = New System.Drawing.Size(139, 124)
        Me.Panel113.TabIndex = 0
        '
        'CHANNELS_Groups
        '
        Me.CHANNELS_Groups.AllowUserToAddRows = False
        Me.CHANNELS_Groups.AllowUserToDeleteRows = False
        Me.CHANNELS_Groups.AllowUserToResizeColumns = False
        Me.CHANNELS_Groups.AllowUserToResizeRows = False
        Me.CHANNELS_Groups.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.CHANNELS_Groups.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.CHANNELS_Groups.BackgroundColor = System.Drawing.SystemColors.Window
        Me.CHANNELS_Groups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CHANNELS_Groups.ColumnHeadersVisible = False
        Me.CHANNELS_Groups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHANNELS_Groups.Location = New System.Drawing.Point(0, 0)
        Me.CHANNELS_Groups.MultiSelect = False
        Me.CHANNELS_Groups.Name = "CHANNELS_Groups"
        Me.CHANNELS_Groups.ReadOnly = True
        Me.CHANNELS_Groups.RowHeadersVisible = False
        Me.CHANNELS_Groups.RowTemplate.Height = 17
        Me.CHANNELS_Groups.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CHANNELS_Groups.Size = New System.Drawing.Size(139, 124)
        Me.CHANNELS_Groups.StandardTab = True
        Me.CHANNELS_Groups.TabIndex = 0
        '
        'Panel114
        '
        Me.Panel114.Controls.Add(Me.Label39)
        Me.Panel114.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel114.Location = New System.Drawing.Point(229, 0)
        Me.Panel114.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel114.Name = "Panel114"
        Me.Panel114.Size = New System.Drawing.Size(139, 24)
        Me.Panel114.TabIndex = 7
        '
        'Label39
        '
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(0, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(139, 24)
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
        Me.Panel115.Size = New System.Drawing.Size(139, 24)
        Me.Panel115.TabIndex = 8
        '
        'Label40
        '
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(0, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(139, 24)
        Me.Label40.TabIndex = 0
        Me.Label40.Tag = "LABEL_C_CURRENT"
        Me.Label40.Text = "Correnti"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ExplorerLayout
        '
        Me.ExplorerLayout.ColumnCount = 1
        Me.ExplorerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExplorerLayout.Controls.Add(Me.ChannelsBar, 0, 0)
        Me.ExplorerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExplorerLayout.Location = New System.Drawing.Point(0, 0)
        Me.ExplorerLayout.Name = "ExplorerLayout"
        Me.ExplorerLayout.RowCount = 2
        Me.ExplorerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExplorerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.ExplorerLayout.Size = New System.Drawing.Size(363, 754)
        Me.ExplorerLayout.TabIndex = 1
        '
        'ChannelsBar
        '
        Me.ChannelsBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelsBar.Location = New System.Drawing.Point(3, 3)
        Me.ChannelsBar.Name = "ChannelsBar"
        Me.ChannelsBar.Size = New System.Drawing.Size(357, 748)
        Me.ChannelsBar.TabIndex = 1
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'ChannelsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ContenitoreCanali_EX)
        Me.Name = "ChannelsControl"
        Me.Size = New System.Drawing.Size(743, 792)
        Me.ContenitoreCanali_EX.ResumeLayout(False)
        Me.PanelBarra.ResumeLayout(False)
        CType(Me.ChannelsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChannelsNavigator.ResumeLayout(False)
        Me.ChannelsNavigator.PerformLayout()
        Me.PanelDati.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel1.ResumeLayout(False)
        Me.ContenitoreCanali_split.Panel2.ResumeLayout(False)
        CType(Me.ContenitoreCanali_split, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContenitoreCanali_split.ResumeLayout(False)
        Me.tuttiGB.ResumeLayout(False)
        Me.tuttiGB.PerformLayout()
        CType(Me.CHANNELS_ALL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxGruppi.ResumeLayout(False)
        Me.Values_GroupsLayOut.ResumeLayout(False)
        Me.Panel110.ResumeLayout(False)
        Me.Panel111.ResumeLayout(False)
        Me.Panel112.ResumeLayout(False)
        CType(Me.CHANNELS_AvailableGroups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel113.ResumeLayout(False)
        CType(Me.CHANNELS_Groups, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel114.ResumeLayout(False)
        Me.Panel115.ResumeLayout(False)
        Me.ExplorerLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip

End Class
End Namespace
