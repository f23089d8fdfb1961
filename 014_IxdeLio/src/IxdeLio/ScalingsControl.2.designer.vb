Namespace IxdeLio
Partial Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScalingsControl))
        Me.ScalingsNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem1 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Scalings_Navigator_text = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.Scalings_Navigator_Aggiungi = New System.Windows.Forms.ToolStripButton()
        Me.Scalings_Navigator_Elimina = New System.Windows.Forms.ToolStripButton()
        Me.Scalings_Navigator_EliminaInutilizzati = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cerca = New System.Windows.Forms.ToolStripLabel()
        Me.RICERCATO_Scaling = New System.Windows.Forms.ToolStripTextBox()
        Me.ScalingScenariosLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Scaling_formula_data_group = New System.Windows.Forms.GroupBox()
        Me.ScalingFormulaPreviewLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ScalingParametersLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.SCALING_O2 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.SCALING_G2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel34 = New System.Windows.Forms.Panel()
        Me.SCALING_G1 = New System.Windows.Forms.Label()
        Me.Panel32 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel30 = New System.Windows.Forms.Panel()
        Me.SCALING_O1 = New System.Windows.Forms.Label()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Button_Edit_Scaling = New System.Windows.Forms.Button()
        Me.SCALINGTYPE_2 = New System.Windows.Forms.RadioButton()
        Me.SCALINGTYPE_1 = New System.Windows.Forms.RadioButton()
        Me.Scaling_limits_data_group = New System.Windows.Forms.GroupBox()
        Me.ScalingLimitsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel47 = New System.Windows.Forms.Panel()
        Me.LimitTypeLabel = New System.Windows.Forms.Label()
        Me.Panel48 = New System.Windows.Forms.Panel()
        Me.LIMITMODELabel = New System.Windows.Forms.Label()
        Me.Panel49 = New System.Windows.Forms.Panel()
        Me.labelesp = New System.Windows.Forms.Label()
        Me.Panel50 = New System.Windows.Forms.Panel()
        Me.LabelESBPRANGE = New System.Windows.Forms.Label()
        Me.Panel51 = New System.Windows.Forms.Panel()
        Me.LimitTypeList = New System.Windows.Forms.ComboBox()
        Me.SCALING_LIMIT_CODE = New System.Windows.Forms.TextBox()
        Me.Panel52 = New System.Windows.Forms.Panel()
        Me.LimitModeList = New System.Windows.Forms.ComboBox()
        Me.SCALING_LIMIT_MODE = New System.Windows.Forms.TextBox()
        Me.Panel53 = New System.Windows.Forms.Panel()
        Me.SCALING_LIMIT_BPCOUNT = New System.Windows.Forms.TextBox()
        Me.Panel54 = New System.Windows.Forms.Panel()
        Me.SCALING_LIMIT_BPRANGE = New System.Windows.Forms.TextBox()
        Me.BPRANGEList = New System.Windows.Forms.ComboBox()
        Me.SCALINGTYPE_1E = New System.Windows.Forms.RadioButton()
        Me.Scaling_enumerators_data_group = New System.Windows.Forms.GroupBox()
        Me.ScalingIDGroup = New System.Windows.Forms.GroupBox()
        Me.ScalingIDNameLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.SCALING_ID = New System.Windows.Forms.Label()
        Me.BUTTON_CHANGESCALINGNAME = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel55 = New System.Windows.Forms.Panel()
        Me.labeltype = New System.Windows.Forms.Label()
        Me.Panel56 = New System.Windows.Forms.Panel()
        Me.SCALING_TYPE = New System.Windows.Forms.Label()
        Me.ReferenceList = New System.Windows.Forms.GroupBox()
        Me.ScalingRelatedObjectsList = New System.Windows.Forms.DataGridView()
        Me.ScalingsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        CType(Me.ScalingsNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScalingsNavigator.SuspendLayout()
        Me.ScalingScenariosLayout.SuspendLayout()
        Me.Scaling_formula_data_group.SuspendLayout()
        Me.ScalingFormulaPreviewLayout.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ScalingParametersLayout.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel34.SuspendLayout()
        Me.Panel32.SuspendLayout()
        Me.Panel30.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.Scaling_limits_data_group.SuspendLayout()
        Me.ScalingLimitsLayout.SuspendLayout()
        Me.Panel47.SuspendLayout()
        Me.Panel48.SuspendLayout()
        Me.Panel49.SuspendLayout()
        Me.Panel50.SuspendLayout()
        Me.Panel51.SuspendLayout()
        Me.Panel52.SuspendLayout()
        Me.Panel53.SuspendLayout()
        Me.Panel54.SuspendLayout()
        Me.ScalingIDGroup.SuspendLayout()
        Me.ScalingIDNameLayout.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel55.SuspendLayout()
        Me.Panel56.SuspendLayout()
        Me.ReferenceList.SuspendLayout()
        CType(Me.ScalingRelatedObjectsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScalingsLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ScalingsNavigator
        '
        Me.ScalingsNavigator.AddNewItem = Nothing
        Me.ScalingsNavigator.CountItem = Me.BindingNavigatorCountItem1
        Me.ScalingsNavigator.DeleteItem = Nothing
        Me.ScalingsNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ScalingsNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem1, Me.BindingNavigatorMovePreviousItem1, Me.BindingNavigatorSeparator3, Me.Scalings_Navigator_text, Me.BindingNavigatorCountItem1, Me.BindingNavigatorSeparator4, Me.BindingNavigatorMoveNextItem1, Me.BindingNavigatorMoveLastItem1, Me.BindingNavigatorSeparator5, Me.Scalings_Navigator_Aggiungi, Me.Scalings_Navigator_Elimina, Me.Scalings_Navigator_EliminaInutilizzati, Me.ToolStripSeparator1, Me.cerca, Me.RICERCATO_Scaling})
        Me.ScalingsNavigator.Location = New System.Drawing.Point(0, 0)
        Me.ScalingsNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem1
        Me.ScalingsNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem1
        Me.ScalingsNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem1
        Me.ScalingsNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem1
        Me.ScalingsNavigator.Name = "ScalingsNavigator"
        Me.ScalingsNavigator.PositionItem = Me.Scalings_Navigator_text
        Me.ScalingsNavigator.ShowItemToolTips = False
        Me.ScalingsNavigator.Size = New System.Drawing.Size(699, 25)
        Me.ScalingsNavigator.TabIndex = 0
        '
        'BindingNavigatorCountItem1
        '
        Me.BindingNavigatorCountItem1.Name = "BindingNavigatorCountItem1"
        Me.BindingNavigatorCountItem1.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem1.Text = "of {0}"
        Me.BindingNavigatorCountItem1.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem1
        '
        Me.BindingNavigatorMoveFirstItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem1.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem1.Name = "BindingNavigatorMoveFirstItem1"
        Me.BindingNavigatorMoveFirstItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMovePreviousItem1
        '
        Me.BindingNavigatorMovePreviousItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem1.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem1.Name = "BindingNavigatorMovePreviousItem1"
        Me.BindingNavigatorMovePreviousItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator3
        '
        Me.BindingNavigatorSeparator3.Name = "BindingNavigatorSeparator3"
        Me.BindingNavigatorSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'Scalings_Navigator_text
        '
        Me.Scalings_Navigator_text.AccessibleName = "Position"
        Me.Scalings_Navigator_text.AutoSize = False
        Me.Scalings_Navigator_text.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Scalings_Navigator_text.Name = "Scalings_Navigator_text"
        Me.Scalings_Navigator_text.Size = New System.Drawing.Size(50, 23)
        Me.Scalings_Navigator_text.Text = "0"
        Me.Scalings_Navigator_text.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator4
        '
        Me.BindingNavigatorSeparator4.Name = "BindingNavigatorSeparator4"
        Me.BindingNavigatorSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem1
        '
        Me.BindingNavigatorMoveNextItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem1.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem1.Name = "BindingNavigatorMoveNextItem1"
        Me.BindingNavigatorMoveNextItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorMoveLastItem1
        '
        Me.BindingNavigatorMoveLastItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem1.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem1.Name = "BindingNavigatorMoveLastItem1"
        Me.BindingNavigatorMoveLastItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem1.Size = New System.Drawing.Size(23, 22)
        '
        'BindingNavigatorSeparator5
        '
        Me.BindingNavigatorSeparator5.Name = "BindingNavigatorSeparator5"
        Me.BindingNavigatorSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'Scalings_Navigator_Aggiungi
        '
        Me.Scalings_Navigator_Aggiungi.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Scalings_Navigator_Aggiungi.Image = CType(resources.GetObject("Scalings_Navigator_Aggiungi.Image"), System.Drawing.Image)
        Me.Scalings_Navigator_Aggiungi.Name = "Scalings_Navigator_Aggiungi"
        Me.Scalings_Navigator_Aggiungi.RightToLeftAutoMirrorImage = True
        Me.Scalings_Navigator_Aggiungi.Size = New System.Drawing.Size(23, 22)
        Me.Scalings_Navigator_Aggiungi.Text = "Add new"
        '
        'Scalings_Navigator_Elimina
        '
        Me.Scalings_Navigator_Elimina.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Scalings_Navigator_Elimina.Image = CType(resources.GetObject("Scalings_Navigator_Elimina.Image"), System.Drawing.Image)
        Me.Scalings_Navigator_Elimina.Name = "Scalings_Navigator_Elimina"
        Me.Scalings_Navigator_Elimina.RightToLeftAutoMirrorImage = True
        Me.Scalings_Navigator_Elimina.Size = New System.Drawing.Size(23, 22)
        Me.Scalings_Navigator_Elimina.Text = "Delete"
        '
        'Scalings_Navigator_EliminaInutilizzati
        '
        Me.Scalings_Navigator_EliminaInutilizzati.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Scalings_Navigator_EliminaInutilizzati.Image = CType(resources.GetObject("Scalings_Navigator_EliminaInutilizzati.Image"), System.Drawing.Image)
        Me.Scalings_Navigator_EliminaInutilizzati.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Scalings_Navigator_EliminaInutilizzati.Name = "Scalings_Navigator_EliminaInutilizzati"
        Me.Scalings_Navigator_EliminaInutilizzati.Size = New System.Drawing.Size(23, 22)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cerca
        '
        Me.cerca.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cerca.Image = Global.My.Resources.Resources.find_1196_16
        Me.cerca.Name = "cerca"
        Me.cerca.Size = New System.Drawing.Size(16, 22)
        Me.cerca.Tag = "TXT35"
        Me.cerca.Text = "cerca"
        '
        'RICERCATO_Scaling
        '
        Me.RICERCATO_Scaling.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RICERCATO_Scaling.Name = "RICERCATO_Scaling"
        Me.RICERCATO_Scaling.Size = New System.Drawing.Size(250, 25)
        '
        'ScalingScenariosLayout
        '
        Me.ScalingScenariosLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.ScalingScenariosLayout.ColumnCount = 2
        Me.ScalingScenariosLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ScalingScenariosLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.0!))
        Me.ScalingScenariosLayout.Controls.Add(Me.Scaling_formula_data_group, 1, 0)
        Me.ScalingScenariosLayout.Controls.Add(Me.SCALINGTYPE_2, 0, 1)
        Me.ScalingScenariosLayout.Controls.Add(Me.SCALINGTYPE_1, 0, 0)
        Me.ScalingScenariosLayout.Controls.Add(Me.Scaling_limits_data_group, 1, 1)
        Me.ScalingScenariosLayout.Controls.Add(Me.SCALINGTYPE_1E, 0, 2)
        Me.ScalingScenariosLayout.Controls.Add(Me.Scaling_enumerators_data_group, 1, 2)
        Me.ScalingScenariosLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingScenariosLayout.Location = New System.Drawing.Point(0, 105)
        Me.ScalingScenariosLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingScenariosLayout.Name = "ScalingScenariosLayout"
        Me.ScalingScenariosLayout.RowCount = 4
        Me.ScalingScenariosLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.ScalingScenariosLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.ScalingScenariosLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 133.0!))
        Me.ScalingScenariosLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingScenariosLayout.Size = New System.Drawing.Size(699, 423)
        Me.ScalingScenariosLayout.TabIndex = 2
        '
        'Scaling_formula_data_group
        '
        Me.Scaling_formula_data_group.Controls.Add(Me.ScalingFormulaPreviewLayout)
        Me.Scaling_formula_data_group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Scaling_formula_data_group.Location = New System.Drawing.Point(144, 4)
        Me.Scaling_formula_data_group.Name = "Scaling_formula_data_group"
        Me.Scaling_formula_data_group.Size = New System.Drawing.Size(551, 127)
        Me.Scaling_formula_data_group.TabIndex = 1
        Me.Scaling_formula_data_group.TabStop = False
        Me.Scaling_formula_data_group.Tag = "LABEL_C_SCALINGFORMULA"
        Me.Scaling_formula_data_group.Text = "SCALING FORMULA"
        '
        'ScalingFormulaPreviewLayout
        '
        Me.ScalingFormulaPreviewLayout.ColumnCount = 2
        Me.ScalingFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.ScalingFormulaPreviewLayout.Controls.Add(Me.Panel2, 0, 0)
        Me.ScalingFormulaPreviewLayout.Controls.Add(Me.Button_Edit_Scaling, 1, 0)
        Me.ScalingFormulaPreviewLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingFormulaPreviewLayout.Location = New System.Drawing.Point(3, 16)
        Me.ScalingFormulaPreviewLayout.Name = "ScalingFormulaPreviewLayout"
        Me.ScalingFormulaPreviewLayout.RowCount = 1
        Me.ScalingFormulaPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingFormulaPreviewLayout.Size = New System.Drawing.Size(545, 108)
        Me.ScalingFormulaPreviewLayout.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ScalingParametersLayout)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(445, 108)
        Me.Panel2.TabIndex = 3
        '
        'ScalingParametersLayout
        '
        Me.ScalingParametersLayout.ColumnCount = 2
        Me.ScalingParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.ScalingParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.ScalingParametersLayout.Controls.Add(Me.Panel8, 1, 4)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel7, 0, 4)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel6, 1, 3)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel3, 0, 3)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel34, 1, 1)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel32, 0, 1)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel30, 1, 2)
        Me.ScalingParametersLayout.Controls.Add(Me.Panel28, 0, 2)
        Me.ScalingParametersLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingParametersLayout.Location = New System.Drawing.Point(0, 0)
        Me.ScalingParametersLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingParametersLayout.Name = "ScalingParametersLayout"
        Me.ScalingParametersLayout.RowCount = 5
        Me.ScalingParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.ScalingParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingParametersLayout.Size = New System.Drawing.Size(445, 108)
        Me.ScalingParametersLayout.TabIndex = 1
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.SCALING_O2)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(178, 80)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(267, 28)
        Me.Panel8.TabIndex = 7
        '
        'SCALING_O2
        '
        Me.SCALING_O2.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_O2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SCALING_O2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_O2.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_O2.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_O2.Name = "SCALING_O2"
        Me.SCALING_O2.Size = New System.Drawing.Size(267, 28)
        Me.SCALING_O2.TabIndex = 0
        Me.SCALING_O2.Tag = "O2"
        Me.SCALING_O2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label19)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 80)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(178, 28)
        Me.Panel7.TabIndex = 6
        '
        'Label19
        '
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(178, 28)
        Me.Label19.TabIndex = 1
        Me.Label19.Tag = "LABEL_X_O2"
        Me.Label19.Text = "O2"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.SCALING_G2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(178, 55)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(267, 25)
        Me.Panel6.TabIndex = 5
        '
        'SCALING_G2
        '
        Me.SCALING_G2.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_G2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SCALING_G2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_G2.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_G2.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_G2.Name = "SCALING_G2"
        Me.SCALING_G2.Size = New System.Drawing.Size(267, 25)
        Me.SCALING_G2.TabIndex = 0
        Me.SCALING_G2.Tag = "G2"
        Me.SCALING_G2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 55)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(178, 25)
        Me.Panel3.TabIndex = 4
        '
        'Label17
        '
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(0, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(178, 25)
        Me.Label17.TabIndex = 1
        Me.Label17.Tag = "LABEL_X_G2"
        Me.Label17.Text = "G2"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel34
        '
        Me.Panel34.Controls.Add(Me.SCALING_G1)
        Me.Panel34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel34.Location = New System.Drawing.Point(178, 5)
        Me.Panel34.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel34.Name = "Panel34"
        Me.Panel34.Size = New System.Drawing.Size(267, 25)
        Me.Panel34.TabIndex = 2
        '
        'SCALING_G1
        '
        Me.SCALING_G1.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_G1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SCALING_G1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_G1.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_G1.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_G1.Name = "SCALING_G1"
        Me.SCALING_G1.Size = New System.Drawing.Size(267, 25)
        Me.SCALING_G1.TabIndex = 0
        Me.SCALING_G1.Tag = "G1"
        Me.SCALING_G1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel32
        '
        Me.Panel32.Controls.Add(Me.Label13)
        Me.Panel32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel32.Location = New System.Drawing.Point(0, 5)
        Me.Panel32.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel32.Name = "Panel32"
        Me.Panel32.Size = New System.Drawing.Size(178, 25)
        Me.Panel32.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(0, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(178, 25)
        Me.Label13.TabIndex = 1
        Me.Label13.Tag = "LABEL_X_G1"
        Me.Label13.Text = "G1"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel30
        '
        Me.Panel30.Controls.Add(Me.SCALING_O1)
        Me.Panel30.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel30.Location = New System.Drawing.Point(178, 30)
        Me.Panel30.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel30.Name = "Panel30"
        Me.Panel30.Size = New System.Drawing.Size(267, 25)
        Me.Panel30.TabIndex = 0
        '
        'SCALING_O1
        '
        Me.SCALING_O1.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_O1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SCALING_O1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_O1.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_O1.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_O1.Name = "SCALING_O1"
        Me.SCALING_O1.Size = New System.Drawing.Size(267, 25)
        Me.SCALING_O1.TabIndex = 0
        Me.SCALING_O1.Tag = "O1"
        Me.SCALING_O1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.Label14)
        Me.Panel28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel28.Location = New System.Drawing.Point(0, 30)
        Me.Panel28.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(178, 25)
        Me.Panel28.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(178, 25)
        Me.Label14.TabIndex = 1
        Me.Label14.Tag = "LABEL_X_O1"
        Me.Label14.Text = "O1"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Edit_Scaling
        '
        Me.Button_Edit_Scaling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button_Edit_Scaling.Enabled = False
        Me.Button_Edit_Scaling.Image = CType(resources.GetObject("Button_Edit_Scaling.Image"), System.Drawing.Image)
        Me.Button_Edit_Scaling.Location = New System.Drawing.Point(448, 3)
        Me.Button_Edit_Scaling.Name = "Button_Edit_Scaling"
        Me.Button_Edit_Scaling.Size = New System.Drawing.Size(94, 102)
        Me.Button_Edit_Scaling.TabIndex = 4
        Me.Button_Edit_Scaling.Tag = "BUTTON_SCALINGS_EDIT"
        Me.Button_Edit_Scaling.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.Button_Edit_Scaling.UseVisualStyleBackColor = True
        '
        'SCALINGTYPE_2
        '
        Me.SCALINGTYPE_2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALINGTYPE_2.Location = New System.Drawing.Point(4, 138)
        Me.SCALINGTYPE_2.Name = "SCALINGTYPE_2"
        Me.SCALINGTYPE_2.Size = New System.Drawing.Size(133, 134)
        Me.SCALINGTYPE_2.TabIndex = 3
        Me.SCALINGTYPE_2.TabStop = True
        Me.SCALINGTYPE_2.Tag = "LABEL_C_LIMITS"
        Me.SCALINGTYPE_2.Text = "LIMITS"
        Me.SCALINGTYPE_2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_2.UseVisualStyleBackColor = True
        '
        'SCALINGTYPE_1
        '
        Me.SCALINGTYPE_1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALINGTYPE_1.Location = New System.Drawing.Point(4, 4)
        Me.SCALINGTYPE_1.Name = "SCALINGTYPE_1"
        Me.SCALINGTYPE_1.Size = New System.Drawing.Size(133, 127)
        Me.SCALINGTYPE_1.TabIndex = 0
        Me.SCALINGTYPE_1.TabStop = True
        Me.SCALINGTYPE_1.Tag = "LABEL_C_FORMULA"
        Me.SCALINGTYPE_1.Text = "FORMULA"
        Me.SCALINGTYPE_1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_1.UseVisualStyleBackColor = True
        '
        'Scaling_limits_data_group
        '
        Me.Scaling_limits_data_group.Controls.Add(Me.ScalingLimitsLayout)
        Me.Scaling_limits_data_group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Scaling_limits_data_group.Location = New System.Drawing.Point(144, 138)
        Me.Scaling_limits_data_group.Name = "Scaling_limits_data_group"
        Me.Scaling_limits_data_group.Size = New System.Drawing.Size(551, 134)
        Me.Scaling_limits_data_group.TabIndex = 4
        Me.Scaling_limits_data_group.TabStop = False
        Me.Scaling_limits_data_group.Tag = "LABEL_C_SCALINGLIMITSDATA"
        Me.Scaling_limits_data_group.Text = "SCALING_LIMITS_DATA"
        '
        'ScalingLimitsLayout
        '
        Me.ScalingLimitsLayout.ColumnCount = 2
        Me.ScalingLimitsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.48101!))
        Me.ScalingLimitsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 71.51899!))
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel47, 0, 1)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel48, 0, 2)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel49, 0, 4)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel50, 0, 5)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel51, 1, 1)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel52, 1, 2)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel53, 1, 4)
        Me.ScalingLimitsLayout.Controls.Add(Me.Panel54, 1, 5)
        Me.ScalingLimitsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingLimitsLayout.Location = New System.Drawing.Point(3, 16)
        Me.ScalingLimitsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingLimitsLayout.Name = "ScalingLimitsLayout"
        Me.ScalingLimitsLayout.RowCount = 7
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.ScalingLimitsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ScalingLimitsLayout.Size = New System.Drawing.Size(545, 115)
        Me.ScalingLimitsLayout.TabIndex = 3
        '
        'Panel47
        '
        Me.Panel47.Controls.Add(Me.LimitTypeLabel)
        Me.Panel47.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel47.Location = New System.Drawing.Point(0, 5)
        Me.Panel47.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel47.Name = "Panel47"
        Me.Panel47.Size = New System.Drawing.Size(155, 25)
        Me.Panel47.TabIndex = 0
        '
        'LimitTypeLabel
        '
        Me.LimitTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LimitTypeLabel.Location = New System.Drawing.Point(0, 0)
        Me.LimitTypeLabel.Name = "LimitTypeLabel"
        Me.LimitTypeLabel.Size = New System.Drawing.Size(155, 25)
        Me.LimitTypeLabel.TabIndex = 2
        Me.LimitTypeLabel.Tag = "LABEL_C_SCALINGLIMITTYPE"
        Me.LimitTypeLabel.Text = "SCALING_LimitType"
        Me.LimitTypeLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel48
        '
        Me.Panel48.Controls.Add(Me.LIMITMODELabel)
        Me.Panel48.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel48.Location = New System.Drawing.Point(0, 30)
        Me.Panel48.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel48.Name = "Panel48"
        Me.Panel48.Size = New System.Drawing.Size(155, 25)
        Me.Panel48.TabIndex = 1
        '
        'LIMITMODELabel
        '
        Me.LIMITMODELabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LIMITMODELabel.Location = New System.Drawing.Point(0, 0)
        Me.LIMITMODELabel.Name = "LIMITMODELabel"
        Me.LIMITMODELabel.Size = New System.Drawing.Size(155, 25)
        Me.LIMITMODELabel.TabIndex = 3
        Me.LIMITMODELabel.Tag = "LABEL_C_SCALINGLIMITMODE"
        Me.LIMITMODELabel.Text = "SCALING_LIMITMODE"
        Me.LIMITMODELabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel49
        '
        Me.Panel49.Controls.Add(Me.labelesp)
        Me.Panel49.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel49.Location = New System.Drawing.Point(0, 65)
        Me.Panel49.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel49.Name = "Panel49"
        Me.Panel49.Size = New System.Drawing.Size(155, 25)
        Me.Panel49.TabIndex = 2
        '
        'labelesp
        '
        Me.labelesp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labelesp.Location = New System.Drawing.Point(0, 0)
        Me.labelesp.Name = "labelesp"
        Me.labelesp.Size = New System.Drawing.Size(155, 25)
        Me.labelesp.TabIndex = 4
        Me.labelesp.Tag = "LABEL_C_SCALINGLIMIT_EQS_BPCOUNT"
        Me.labelesp.Text = "SCALING_ESBPCOUNT"
        Me.labelesp.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel50
        '
        Me.Panel50.Controls.Add(Me.LabelESBPRANGE)
        Me.Panel50.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel50.Location = New System.Drawing.Point(0, 90)
        Me.Panel50.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel50.Name = "Panel50"
        Me.Panel50.Size = New System.Drawing.Size(155, 25)
        Me.Panel50.TabIndex = 3
        '
        'LabelESBPRANGE
        '
        Me.LabelESBPRANGE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelESBPRANGE.Location = New System.Drawing.Point(0, 0)
        Me.LabelESBPRANGE.Name = "LabelESBPRANGE"
        Me.LabelESBPRANGE.Size = New System.Drawing.Size(155, 25)
        Me.LabelESBPRANGE.TabIndex = 5
        Me.LabelESBPRANGE.Tag = "LABEL_C_SCALINGLIMIT_EQS_RANGETYPE"
        Me.LabelESBPRANGE.Text = "SCALING_ESBPRANGE"
        Me.LabelESBPRANGE.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel51
        '
        Me.Panel51.Controls.Add(Me.LimitTypeList)
        Me.Panel51.Controls.Add(Me.SCALING_LIMIT_CODE)
        Me.Panel51.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel51.Location = New System.Drawing.Point(155, 5)
        Me.Panel51.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel51.Name = "Panel51"
        Me.Panel51.Size = New System.Drawing.Size(390, 25)
        Me.Panel51.TabIndex = 4
        '
        'LimitTypeList
        '
        Me.LimitTypeList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LimitTypeList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LimitTypeList.FormattingEnabled = True
        Me.LimitTypeList.Location = New System.Drawing.Point(0, 0)
        Me.LimitTypeList.Name = "LimitTypeList"
        Me.LimitTypeList.Size = New System.Drawing.Size(350, 21)
        Me.LimitTypeList.TabIndex = 10
        '
        'SCALING_LIMIT_CODE
        '
        Me.SCALING_LIMIT_CODE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SCALING_LIMIT_CODE.Location = New System.Drawing.Point(353, 0)
        Me.SCALING_LIMIT_CODE.Name = "SCALING_LIMIT_CODE"
        Me.SCALING_LIMIT_CODE.ReadOnly = True
        Me.SCALING_LIMIT_CODE.Size = New System.Drawing.Size(34, 20)
        Me.SCALING_LIMIT_CODE.TabIndex = 11
        Me.SCALING_LIMIT_CODE.TabStop = False
        Me.SCALING_LIMIT_CODE.Tag = "LimitType"
        '
        'Panel52
        '
        Me.Panel52.Controls.Add(Me.LimitModeList)
        Me.Panel52.Controls.Add(Me.SCALING_LIMIT_MODE)
        Me.Panel52.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel52.Location = New System.Drawing.Point(155, 30)
        Me.Panel52.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel52.Name = "Panel52"
        Me.Panel52.Size = New System.Drawing.Size(390, 25)
        Me.Panel52.TabIndex = 5
        '
        'LimitModeList
        '
        Me.LimitModeList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LimitModeList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LimitModeList.FormattingEnabled = True
        Me.LimitModeList.Location = New System.Drawing.Point(0, 0)
        Me.LimitModeList.Name = "LimitModeList"
        Me.LimitModeList.Size = New System.Drawing.Size(350, 21)
        Me.LimitModeList.TabIndex = 13
        '
        'SCALING_LIMIT_MODE
        '
        Me.SCALING_LIMIT_MODE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SCALING_LIMIT_MODE.Location = New System.Drawing.Point(353, 0)
        Me.SCALING_LIMIT_MODE.Name = "SCALING_LIMIT_MODE"
        Me.SCALING_LIMIT_MODE.ReadOnly = True
        Me.SCALING_LIMIT_MODE.Size = New System.Drawing.Size(34, 20)
        Me.SCALING_LIMIT_MODE.TabIndex = 14
        Me.SCALING_LIMIT_MODE.TabStop = False
        Me.SCALING_LIMIT_MODE.Tag = "LimitMode"
        '
        'Panel53
        '
        Me.Panel53.Controls.Add(Me.SCALING_LIMIT_BPCOUNT)
        Me.Panel53.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel53.Location = New System.Drawing.Point(155, 65)
        Me.Panel53.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel53.Name = "Panel53"
        Me.Panel53.Size = New System.Drawing.Size(390, 25)
        Me.Panel53.TabIndex = 6
        '
        'SCALING_LIMIT_BPCOUNT
        '
        Me.SCALING_LIMIT_BPCOUNT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SCALING_LIMIT_BPCOUNT.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_LIMIT_BPCOUNT.Name = "SCALING_LIMIT_BPCOUNT"
        Me.SCALING_LIMIT_BPCOUNT.Size = New System.Drawing.Size(350, 20)
        Me.SCALING_LIMIT_BPCOUNT.TabIndex = 15
        Me.SCALING_LIMIT_BPCOUNT.Tag = "EquiSpacedBPCount"
        '
        'Panel54
        '
        Me.Panel54.Controls.Add(Me.SCALING_LIMIT_BPRANGE)
        Me.Panel54.Controls.Add(Me.BPRANGEList)
        Me.Panel54.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel54.Location = New System.Drawing.Point(155, 90)
        Me.Panel54.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel54.Name = "Panel54"
        Me.Panel54.Size = New System.Drawing.Size(390, 25)
        Me.Panel54.TabIndex = 7
        '
        'SCALING_LIMIT_BPRANGE
        '
        Me.SCALING_LIMIT_BPRANGE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SCALING_LIMIT_BPRANGE.Location = New System.Drawing.Point(353, 0)
        Me.SCALING_LIMIT_BPRANGE.Name = "SCALING_LIMIT_BPRANGE"
        Me.SCALING_LIMIT_BPRANGE.ReadOnly = True
        Me.SCALING_LIMIT_BPRANGE.Size = New System.Drawing.Size(34, 20)
        Me.SCALING_LIMIT_BPRANGE.TabIndex = 17
        Me.SCALING_LIMIT_BPRANGE.TabStop = False
        Me.SCALING_LIMIT_BPRANGE.Tag = "RangeCorrectionModeForEquiSpacedBP"
        '
        'BPRANGEList
        '
        Me.BPRANGEList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BPRANGEList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BPRANGEList.FormattingEnabled = True
        Me.BPRANGEList.Location = New System.Drawing.Point(1, 0)
        Me.BPRANGEList.Name = "BPRANGEList"
        Me.BPRANGEList.Size = New System.Drawing.Size(350, 21)
        Me.BPRANGEList.TabIndex = 16
        '
        'SCALINGTYPE_1E
        '
        Me.SCALINGTYPE_1E.AutoSize = True
        Me.SCALINGTYPE_1E.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_1E.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALINGTYPE_1E.Location = New System.Drawing.Point(4, 279)
        Me.SCALINGTYPE_1E.Name = "SCALINGTYPE_1E"
        Me.SCALINGTYPE_1E.Size = New System.Drawing.Size(133, 127)
        Me.SCALINGTYPE_1E.TabIndex = 5
        Me.SCALINGTYPE_1E.TabStop = True
        Me.SCALINGTYPE_1E.Tag = "LABEL_C_ENUMERATORS"
        Me.SCALINGTYPE_1E.Text = "ENUMERATORS"
        Me.SCALINGTYPE_1E.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SCALINGTYPE_1E.UseVisualStyleBackColor = True
        '
        'Scaling_enumerators_data_group
        '
        Me.Scaling_enumerators_data_group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Scaling_enumerators_data_group.Location = New System.Drawing.Point(144, 279)
        Me.Scaling_enumerators_data_group.Name = "Scaling_enumerators_data_group"
        Me.Scaling_enumerators_data_group.Size = New System.Drawing.Size(551, 127)
        Me.Scaling_enumerators_data_group.TabIndex = 6
        Me.Scaling_enumerators_data_group.TabStop = False
        Me.Scaling_enumerators_data_group.Tag = "LABEL_C_SCALINGENUMERATORSDATA"
        Me.Scaling_enumerators_data_group.Text = "SCALING_ENUMERATORS_DATA"
        '
        'ScalingIDGroup
        '
        Me.ScalingIDGroup.Controls.Add(Me.ScalingIDNameLayout)
        Me.ScalingIDGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingIDGroup.Location = New System.Drawing.Point(3, 38)
        Me.ScalingIDGroup.Name = "ScalingIDGroup"
        Me.ScalingIDGroup.Size = New System.Drawing.Size(693, 64)
        Me.ScalingIDGroup.TabIndex = 1
        Me.ScalingIDGroup.TabStop = False
        Me.ScalingIDGroup.Tag = "LABEL_C_SCALINGID"
        Me.ScalingIDGroup.Text = "SCALINGID"
        '
        'ScalingIDNameLayout
        '
        Me.ScalingIDNameLayout.ColumnCount = 7
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 19.76574!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2.0!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.10249!))
        Me.ScalingIDNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.ScalingIDNameLayout.Controls.Add(Me.Panel4, 1, 0)
        Me.ScalingIDNameLayout.Controls.Add(Me.BUTTON_CHANGESCALINGNAME, 3, 0)
        Me.ScalingIDNameLayout.Controls.Add(Me.Panel1, 0, 0)
        Me.ScalingIDNameLayout.Controls.Add(Me.Panel55, 5, 0)
        Me.ScalingIDNameLayout.Controls.Add(Me.Panel56, 6, 0)
        Me.ScalingIDNameLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScalingIDNameLayout.Location = New System.Drawing.Point(3, 16)
        Me.ScalingIDNameLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingIDNameLayout.Name = "ScalingIDNameLayout"
        Me.ScalingIDNameLayout.RowCount = 1
        Me.ScalingIDNameLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingIDNameLayout.Size = New System.Drawing.Size(687, 35)
        Me.ScalingIDNameLayout.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.SCALING_ID)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(136, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(273, 35)
        Me.Panel4.TabIndex = 1
        '
        'SCALING_ID
        '
        Me.SCALING_ID.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_ID.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_ID.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_ID.Name = "SCALING_ID"
        Me.SCALING_ID.Size = New System.Drawing.Size(273, 35)
        Me.SCALING_ID.TabIndex = 0
        Me.SCALING_ID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BUTTON_CHANGESCALINGNAME
        '
        Me.BUTTON_CHANGESCALINGNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BUTTON_CHANGESCALINGNAME.Location = New System.Drawing.Point(411, 0)
        Me.BUTTON_CHANGESCALINGNAME.Margin = New System.Windows.Forms.Padding(0)
        Me.BUTTON_CHANGESCALINGNAME.Name = "BUTTON_CHANGESCALINGNAME"
        Me.BUTTON_CHANGESCALINGNAME.Size = New System.Drawing.Size(135, 35)
        Me.BUTTON_CHANGESCALINGNAME.TabIndex = 10
        Me.BUTTON_CHANGESCALINGNAME.Tag = "BUTTON_CHANGESCALINGNAME"
        Me.BUTTON_CHANGESCALINGNAME.Text = "CHANGESCALINGNAME"
        Me.BUTTON_CHANGESCALINGNAME.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(136, 35)
        Me.Panel1.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(0, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(136, 35)
        Me.Label8.TabIndex = 0
        Me.Label8.Tag = "LABEL_C_ID"
        Me.Label8.Text = "ID"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel55
        '
        Me.Panel55.Controls.Add(Me.labeltype)
        Me.Panel55.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel55.Location = New System.Drawing.Point(548, 0)
        Me.Panel55.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel55.Name = "Panel55"
        Me.Panel55.Size = New System.Drawing.Size(69, 35)
        Me.Panel55.TabIndex = 4
        '
        'labeltype
        '
        Me.labeltype.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labeltype.Location = New System.Drawing.Point(0, 0)
        Me.labeltype.Name = "labeltype"
        Me.labeltype.Size = New System.Drawing.Size(69, 35)
        Me.labeltype.TabIndex = 2
        Me.labeltype.Tag = "LABEL_C_TYPE"
        Me.labeltype.Text = "TYPE"
        Me.labeltype.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel56
        '
        Me.Panel56.Controls.Add(Me.SCALING_TYPE)
        Me.Panel56.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel56.Location = New System.Drawing.Point(617, 0)
        Me.Panel56.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel56.Name = "Panel56"
        Me.Panel56.Size = New System.Drawing.Size(70, 35)
        Me.Panel56.TabIndex = 5
        '
        'SCALING_TYPE
        '
        Me.SCALING_TYPE.BackColor = System.Drawing.SystemColors.Control
        Me.SCALING_TYPE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_TYPE.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_TYPE.Name = "SCALING_TYPE"
        Me.SCALING_TYPE.Size = New System.Drawing.Size(70, 35)
        Me.SCALING_TYPE.TabIndex = 1
        Me.SCALING_TYPE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReferenceList
        '
        Me.ReferenceList.Controls.Add(Me.ScalingRelatedObjectsList)
        Me.ReferenceList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReferenceList.Location = New System.Drawing.Point(3, 531)
        Me.ReferenceList.Name = "ReferenceList"
        Me.ReferenceList.Size = New System.Drawing.Size(693, 39)
        Me.ReferenceList.TabIndex = 4
        Me.ReferenceList.TabStop = False
        Me.ReferenceList.Tag = "LABEL_C_SCALINGRELATEDOBJECTS"
        Me.ReferenceList.Text = "REL OBJ"
        '
        'ScalingRelatedObjectsList
        '
        Me.ScalingRelatedObjectsList.AllowUserToAddRows = False
        Me.ScalingRelatedObjectsList.AllowUserToDeleteRows = False
        Me.ScalingRelatedObjectsList.AllowUserToResizeColumns = False
        Me.ScalingRelatedObjectsList.AllowUserToResizeRows = False
        Me.ScalingRelatedObjectsList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ScalingRelatedObjectsList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ScalingRelatedObjectsList.BackgroundColor = System.Drawing.Color.White
        Me.ScalingRelatedObjectsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ScalingRelatedObjectsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingRelatedObjectsList.Location = New System.Drawing.Point(3, 16)
        Me.ScalingRelatedObjectsList.Name = "ScalingRelatedObjectsList"
        Me.ScalingRelatedObjectsList.ReadOnly = True
        Me.ScalingRelatedObjectsList.RowHeadersVisible = False
        Me.ScalingRelatedObjectsList.RowTemplate.Height = 17
        Me.ScalingRelatedObjectsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ScalingRelatedObjectsList.Size = New System.Drawing.Size(687, 20)
        Me.ScalingRelatedObjectsList.StandardTab = True
        Me.ScalingRelatedObjectsList.TabIndex = 0
        '
        'ScalingsLayout
        '
        Me.ScalingsLayout.ColumnCount = 1
        Me.ScalingsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingsLayout.Controls.Add(Me.ScalingScenariosLayout, 0, 2)
        Me.ScalingsLayout.Controls.Add(Me.ReferenceList, 0, 3)
        Me.ScalingsLayout.Controls.Add(Me.ScalingsNavigator, 0, 0)
        Me.ScalingsLayout.Controls.Add(Me.ScalingIDGroup, 0, 1)
        Me.ScalingsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingsLayout.Location = New System.Drawing.Point(0, 0)
        Me.ScalingsLayout.Name = "ScalingsLayout"
        Me.ScalingsLayout.RowCount = 4
        Me.ScalingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.ScalingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ScalingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 423.0!))
        Me.ScalingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingsLayout.Size = New System.Drawing.Size(699, 573)
        Me.ScalingsLayout.TabIndex = 5
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'ScalingsControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ScalingsLayout)
        Me.Name = "ScalingsControl"
        Me.Size = New System.Drawing.Size(699, 573)
        CType(Me.ScalingsNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScalingsNavigator.ResumeLayout(False)
        Me.ScalingsNavigator.PerformLayout()
        Me.ScalingScenariosLayout.ResumeLayout(False)
        Me.ScalingScenariosLayout.PerformLayout()
        Me.Scaling_formula_data_group.ResumeLayout(False)
        Me.ScalingFormulaPreviewLayout.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ScalingParametersLayout.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel34.ResumeLayout(False)
        Me.Panel32.ResumeLayout(False)
        Me.Panel30.ResumeLayout(False)
        Me.Panel28.ResumeLayout(False)
        Me.Scaling_limits_data_group.ResumeLayout(False)
        Me.ScalingLimitsLayout.ResumeLayout(False)
        Me.Panel47.ResumeLayout(False)
        Me.Panel48.ResumeLayout(False)
        Me.Panel49.ResumeLayout(False)
        Me.Panel50.ResumeLayout(False)
        Me.Panel51.ResumeLayout(False)
        Me.Panel51.PerformLayout()
        Me.Panel52.ResumeLayout(False)
        Me.Panel52.PerformLayout()
        Me.Panel53.ResumeLayout(False)
        Me.Panel53.PerformLayout()
        Me.Panel54.ResumeLayout(False)
        Me.Panel54.PerformLayout()
        Me.ScalingIDGroup.ResumeLayout(False)
        Me.ScalingIDNameLayout.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel55.ResumeLayout(False)
        Me.Panel56.ResumeLayout(False)
        Me.ReferenceList.ResumeLayout(False)
        CType(Me.ScalingRelatedObjectsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScalingsLayout.ResumeLayout(False)
        Me.ScalingsLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
