Namespace MelriZa
Partial Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle56 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle57 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle58 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle59 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle60 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle69 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle70 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle71 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle72 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Controllo_tipo_CalibrationArray))
        Me.CalibrationArrayLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBoxPrincipaleArrayCalibrazione = New System.Windows.Forms.GroupBox()
        Me.LayOutVettore = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitGridE2D = New System.Windows.Forms.SplitContainer()
        Me.SplitGridE3d = New System.Windows.Forms.SplitContainer()
        Me.Grid_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.BPGrid_Row0 = New DBDataGridView()
        Me.BPGrid_Column0 = New DBDataGridView()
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
        Me.Menu3d = New System.Windows.Forms.ToolStrip()
        Me.ButtonALV = New System.Windows.Forms.ToolStripButton()
        Me.ButtonALH = New System.Windows.Forms.ToolStripButton()
        Me.Chart3d = New Nevron.Chart.WinForm.NChartControl()
        Me.LayoutMenuEGrafico2d = New System.Windows.Forms.TableLayoutPanel()
        Me.MenuStrip2d = New System.Windows.Forms.MenuStrip()
        Me.Panel2d = New System.Windows.Forms.Panel()
        Me.StripGrafico = New Nevron.Chart.WinForm.NChartControl()
        Me.ContenitoreDeiMenuPrincipali = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolStripVettore = New System.Windows.Forms.ToolStrip()
        Me.vettore2 = New System.Windows.Forms.Label()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SuperTooltip = New DevComponents.DotNetBar.SuperTooltip()
        Me.CalibrationArrayLayout.SuspendLayout()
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
        Me.Menu3d.SuspendLayout()
        Me.LayoutMenuEGrafico2d.SuspendLayout()
        Me.Panel2d.SuspendLayout()
        Me.ContenitoreDeiMenuPrincipali.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CalibrationArrayLayout
        '
        Me.CalibrationArrayLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CalibrationArrayLayout.ColumnCount = 1
        Me.CalibrationArrayLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CalibrationArrayLayout.Controls.Add(Me.GroupBoxPrincipaleArrayCalibrazione, 0, 0)
        Me.CalibrationArrayLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationArrayLayout.Location = New System.Drawing.Point(0, 0)
        Me.CalibrationArrayLayout.Name = "CalibrationArrayLayout"
        Me.CalibrationArrayLayout.RowCount = 1
        Me.CalibrationArrayLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CalibrationArrayLayout.Size = New System.Drawing.Size(687, 504)
        Me.CalibrationArrayLayout.TabIndex = 0
        '
        'GroupBoxPrincipaleArrayCalibrazione
        '
        Me.GroupBoxPrincipaleArrayCalibrazione.Controls.Add(Me.LayOutVettore)
        Me.GroupBoxPrincipaleArrayCalibrazione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxPrincipaleArrayCalibrazione.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxPrincipaleArrayCalibrazione.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBoxPrincipaleArrayCalibrazione.Name = "GroupBoxPrincipaleArrayCalibrazione"
        Me.GroupBoxPrincipaleArrayCalibrazione.Size = New System.Drawing.Size(687, 504)
        Me.GroupBoxPrincipaleArrayCalibrazione.TabIndex = 2
        Me.GroupBoxPrincipaleArrayCalibrazione.TabStop = False
        Me.GroupBoxPrincipaleArrayCalibrazione.Text = "-"
        '
        'LayOutVettore
        '
        Me.LayOutVettore.ColumnCount = 1
        Me.LayOutVettore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutVettore.Controls.Add(Me.SplitGridE2D, 0, 3)
        Me.LayOutVettore.Controls.Add(Me.ContenitoreDeiMenuPrincipali, 0, 1)
        Me.LayOutVettore.Controls.Add(Me.vettore2, 0, 0)
        Me.LayOutVettore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOutVettore.Location = New System.Drawing.Point(3, 16)
        Me.LayOutVettore.Margin = New System.Windows.Forms.Padding(0)
        Me.LayOutVettore.Name = "LayOutVettore"
        Me.LayOutVettore.RowCount = 4
        Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutVettore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LayOutVettore.Size = New System.Drawing.Size(681, 485)
        Me.LayOutVettore.TabIndex = 0
        '
        'SplitGridE2D
        '
        Me.SplitGridE2D.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitGridE2D.Location = New System.Drawing.Point(0, 79)
        Me.SplitGridE2D.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitGridE2D.Name = "SplitGridE2D"
        Me.SplitGridE2D.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitGridE2D.Panel1
        '
        Me.SplitGridE2D.Panel1.Controls.Add(Me.SplitGridE3d)
        '
        'SplitGridE2D.Panel2
        '
        Me.SplitGridE2D.Panel2.Controls.Add(Me.LayoutMenuEGrafico2d)
        Me.SplitGridE2D.Size = New System.Drawing.Size(681, 406)
        Me.SplitGridE2D.SplitterDistance = 187
        Me.SplitGridE2D.TabIndex = 37
        Me.SplitGridE2D.Visible = False
        '
        'SplitGridE3d
        '
        Me.SplitGridE3d.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitGridE3d.Location = New System.Drawing.Point(0, 0)
        Me.SplitGridE3d.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitGridE3d.Name = "SplitGridE3d"
        '
        'SplitGridE3d.Panel1
        '
        Me.SplitGridE3d.Panel1.Controls.Add(Me.Grid_layout)
        '
        'SplitGridE3d.Panel2
        '
        Me.SplitGridE3d.Panel2.Controls.Add(Me.Menu3d)
        Me.SplitGridE3d.Panel2.Controls.Add(Me.Chart3d)
        Me.SplitGridE3d.Size = New System.Drawing.Size(681, 187)
        Me.SplitGridE3d.SplitterDistance = 413
        Me.SplitGridE3d.TabIndex = 35
        '
        'Grid_layout
        '
        Me.Grid_layout.ColumnCount = 2
        Me.Grid_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.Grid_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Grid_layout.Controls.Add(Me.BPGrid_Row0, 1, 0)
        Me.Grid_layout.Controls.Add(Me.BPGrid_Column0, 0, 1)
        Me.Grid_layout.Controls.Add(Me.Sfondogrid, 1, 1)
        Me.Grid_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid_layout.Location = New System.Drawing.Point(0, 0)
        Me.Grid_layout.Margin = New System.Windows.Forms.Padding(0)
        Me.Grid_layout.Name = "Grid_layout"
        Me.Grid_layout.RowCount = 2
        Me.Grid_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.Grid_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Grid_layout.Size = New System.Drawing.Size(413, 187)
        Me.Grid_layout.TabIndex = 8
        '
        'BPGrid_Row0
        '
        Me.BPGrid_Row0.AllowUserToAddRows = False
        Me.BPGrid_Row0.AllowUserToDeleteRows = False
        Me.BPGrid_Row0.AllowUserToResizeColumns = False
        Me.BPGrid_Row0.AllowUserToResizeRows = False
        Me.BPGrid_Row0.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.BPGrid_Row0.BackgroundColor = System.Drawing.Color.White
        Me.BPGrid_Row0.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle56.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle56.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle56.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle56.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle56.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle56.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BPGrid_Row0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle56
        Me.BPGrid_Row0.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle57.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle57.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle57.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle57.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle57.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle57.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.BPGrid_Row0.DefaultCellStyle = DataGridViewCellStyle57
        Me.BPGrid_Row0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BPGrid_Row0.Location = New System.Drawing.Point(3, 3)
        Me.BPGrid_Row0.Name = "BPGrid_Row0"
        DataGridViewCellStyle58.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle58.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle58.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle58.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle58.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle58.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle58.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BPGrid_Row0.RowHeadersDefaultCellStyle = DataGridViewCellStyle58
        Me.BPGrid_Row0.RowHeadersVisible = False
        Me.BPGrid_Row0.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.BPGrid_Row0.Size = New System.Drawing.Size(407, 1)
        Me.BPGrid_Row0.StandardTab = True
        Me.BPGrid_Row0.TabIndex = 8
        Me.BPGrid_Row0.Visible = False
        '
        'BPGrid_Column0
        '
        Me.BPGrid_Column0.AllowUserToAddRows = False
        Me.BPGrid_Column0.AllowUserToDeleteRows = False
        Me.BPGrid_Column0.AllowUserToResizeColumns = False
        Me.BPGrid_Column0.AllowUserToResizeRows = False
        Me.BPGrid_Column0.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.BPGrid_Column0.BackgroundColor = System.Drawing.Color.White
        Me.BPGrid_Column0.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle59.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle59.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle59.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle59.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle59.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle59.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle59.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BPGrid_Column0.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle59
        Me.BPGrid_Column0.ColumnHeadersVisible = False
        DataGridViewCellStyle60.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle60.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle60.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle60.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle60.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle60.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle60.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.BPGrid_Column0.DefaultCellStyle = DataGridViewCellStyle60
        Me.BPGrid_Column0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BPGrid_Column0.Location = New System.Drawing.Point(3, 3)
        Me.BPGrid_Column0.Name = "BPGrid_Column0"
        DataGridViewCellStyle69.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle69.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle69.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle69.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle69.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle69.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle69.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BPGrid_Column0.RowHeadersDefaultCellStyle = DataGridViewCellStyle69
        Me.BPGrid_Column0.RowHeadersWidth = 40
        Me.BPGrid_Column0.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.BPGrid_Column0.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.BPGrid_Column0.Size = New System.Drawing.Size(1, 181)
        Me.BPGrid_Column0.StandardTab = True
        Me.BPGrid_Column0.TabIndex = 9
        Me.BPGrid_Column0.Visible = False
        '
        'Sfondogrid
        '
        Me.Sfondogrid.Controls.Add(Me.PanelExGrid)
        Me.Sfondogrid.Controls.Add(Me.GridExpandableSplitter)
        Me.Sfondogrid.Controls.Add(Me.EditOptions)
        Me.Sfondogrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sfondogrid.Location = New System.Drawing.Point(3, 3)
        Me.Sfondogrid.Name = "Sfondogrid"
        Me.Sfondogrid.Size = New System.Drawing.Size(407, 181)
        Me.Sfondogrid.TabIndex = 10
        '
        'PanelExGrid
        '
        Me.PanelExGrid.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelExGrid.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelExGrid.Controls.Add(Me.Grid_New)
        Me.PanelExGrid.DisabledBackColor = System.Drawing.Color.Empty
        Me.PanelExGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelExGrid.Location = New System.Drawing.Point(0, 0)
        Me.PanelExGrid.Name = "PanelExGrid"
        Me.PanelExGrid.Size = New System.Drawing.Size(401, 181)
        Me.PanelExGrid.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelExGrid.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelExGrid.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelExGrid.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelExGrid.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelExGrid.Style.GradientAngle = 90
        Me.PanelExGrid.TabIndex = 11
        '
        'Grid_New
        '
        Me.Grid_New.AllowUserToAddRows = False
        Me.Grid_New.AllowUserToDeleteRows = False
        Me.Grid_New.AllowUserToResizeColumns = False
        Me.Grid_New.AllowUserToResizeRows = False
        Me.Grid_New.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle70.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle70.BackColor = System.Drawing.Color.PowderBlue
        DataGridViewCellStyle70.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle70.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle70.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle70.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle70.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grid_New.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle70
        Me.Grid_New.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.Grid_New.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        DataGridViewCellStyle71.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle71.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle71.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle71.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle71.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle71.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle71.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grid_New.DefaultCellStyle = DataGridViewCellStyle71
        Me.Grid_New.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid_New.EnableHeadersVisualStyles = False
        Me.Grid_New.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.Grid_New.Location = New System.Drawing.Point(0, 0)
        Me.Grid_New.Name = "Grid_New"
        Me.Grid_New.ReadOnly = True
        DataGridViewCellStyle72.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle72.BackColor = System.Drawing.Color.PowderBlue
        DataGridViewCellStyle72.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle72.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle72.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle72.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle72.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grid_New.RowHeadersDefaultCellStyle = DataGridViewCellStyle72
        Me.Grid_New.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.Grid_New.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Grid_New.Size = New System.Drawing.Size(401, 181)
        Me.Grid_New.StandardTab = True
        Me.Grid_New.TabIndex = 7
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 73
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 73
        '
        'GridExpandableSplitter
        '
        Me.GridExpandableSplitter.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GridExpandableSplitter.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.GridExpandableSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GridExpandableSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GridExpandableSplitter.Dock = System.Windows.Forms.DockStyle.Right
        Me.GridExpandableSplitter.ExpandableControl = Me.EditOptions
        Me.GridExpandableSplitter.Expanded = False
        Me.GridExpandableSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.GridExpandableSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GridExpandableSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridExpandableSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.GridExpandableSplitter.ForeColor = System.Drawing.Color.Black
        Me.GridExpandableSplitter.GripDarkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridExpandableSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.GridExpandableSplitter.GripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GridExpandableSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.GridExpandableSplitter.HotBackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.GridExpandableSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.GridExpandableSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
        Me.GridExpandableSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground
        Me.GridExpandableSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.GridExpandableSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GridExpandableSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridExpandableSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.GridExpandableSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.GridExpandableSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GridExpandableSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GridExpandableSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.GridExpandableSplitter.Location = New System.Drawing.Point(401, 0)
        Me.GridExpandableSplitter.Name = "GridExpandableSplitter"
        Me.GridExpandableSplitter.Size = New System.Drawing.Size(6, 181)
        Me.GridExpandableSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
        Me.GridExpandableSplitter.TabIndex = 10
        Me.GridExpandableSplitter.TabStop = False
        '
        'EditOptions
        '
        Me.EditOptions.AutoScroll = True
        Me.EditOptions.BackColor = System.Drawing.Color.White
        Me.EditOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.EditOptions.Controls.Add(Me.EditLayout)
        Me.EditOptions.DisabledBackColor = System.Drawing.Color.Empty
        Me.EditOptions.Dock = System.Windows.Forms.DockStyle.Right
        Me.EditOptions.Location = New System.Drawing.Point(227, 0)
        Me.EditOptions.MinimumSize = New System.Drawing.Size(180, 0)
        Me.EditOptions.Name = "EditOptions"
        Me.EditOptions.Size = New System.Drawing.Size(180, 181)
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
        Me.EditOptions.Visible = False
        '
        'EditLayout
        '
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
        '
        '
        '
        Me.EditLayout.RootGroup.Items.AddRange(New DevComponents.DotNetBar.Layout.LayoutItemBase() {Me.AbsCheckLayoutControlItem, Me.AbsIncLayoutControlItem, Me.AbsShiftIncLayoutControlItem, Me.LayoutControlItem1, Me.PercIncLayoutControlItem, Me.PercShiftIncLayoutControlItem})
        Me.EditLayout.Size = New System.Drawing.Size(157, 200)
        Me.EditLayout.TabIndex = 0
        '
        'PercShiftDI
        '
        '
        '
        '
        Me.PercShiftDI.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.PercShiftDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PercShiftDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.PercShiftDI.Increment = 1.0R
        Me.PercShiftDI.Location = New System.Drawing.Point(78, 150)
        Me.PercShiftDI.Margin = New System.Windows.Forms.Padding(0)
        Me.PercShiftDI.Name = "PercShiftDI"
        Me.PercShiftDI.ShowUpDown = True
        Me.PercShiftDI.Size = New System.Drawing.Size(75, 20)
        Me.PercShiftDI.TabIndex = 5
        '
        'PercDI
        '
        '
        '
        '
        Me.PercDI.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.PercDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PercDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.PercDI.Increment = 1.0R
        Me.PercDI.Location = New System.Drawing.Point(78, 122)
        Me.PercDI.Margin = New System.Windows.Forms.Padding(0)
        Me.PercDI.Name = "PercDI"
        Me.PercDI.ShowUpDown = True
        Me.PercDI.Size = New System.Drawing.Size(75, 20)
        Me.PercDI.TabIndex = 4
        '
        'AbsShiftIncDI
        '
        '
        '
        '
        Me.AbsShiftIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.AbsShiftIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AbsShiftIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.AbsShiftIncDI.Increment = 1.0R
        Me.AbsShiftIncDI.Location = New System.Drawing.Point(78, 63)
        Me.AbsShiftIncDI.Margin = New System.Windows.Forms.Padding(0)
        Me.AbsShiftIncDI.Name = "AbsShiftIncDI"
        Me.AbsShiftIncDI.ShowUpDown = True
        Me.AbsShiftIncDI.Size = New System.Drawing.Size(75, 20)
        Me.AbsShiftIncDI.TabIndex = 2
        '
        'AbsIncDI
        '
        '
        '
        '
        Me.AbsIncDI.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.AbsIncDI.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AbsIncDI.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.AbsIncDI.Increment = 1.0R
        Me.AbsIncDI.Location = New System.Drawing.Point(78, 35)
        Me.AbsIncDI.Margin = New System.Windows.Forms.Padding(0)
        Me.AbsIncDI.Name = "AbsIncDI"
        Me.AbsIncDI.ShowUpDown = True
        Me.AbsIncDI.Size = New System.Drawing.Size(75, 20)
        Me.AbsIncDI.TabIndex = 1
        '
        'PercCheckBox
        '
        '
        '
        '
        Me.PercCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PercCheckBox.Location = New System.Drawing.Point(4, 91)
        Me.PercCheckBox.Margin = New System.Windows.Forms.Padding(0)
        Me.PercCheckBox.Name = "PercCheckBox"
        Me.PercCheckBox.Size = New System.Drawing.Size(149, 23)
        Me.PercCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PercCheckBox.TabIndex = 3
        Me.PercCheckBox.Text = "Perc"
        '
        'AbsCheckBox
        '
        '
        '
        '
        Me.AbsCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AbsCheckBox.Checked = True
        Me.AbsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AbsCheckBox.CheckValue = "Y"
        Me.AbsCheckBox.Location = New System.Drawing.Point(4, 4)
        Me.AbsCheckBox.Margin = New System.Windows.Forms.Padding(0)
        Me.AbsCheckBox.Name = "AbsCheckBox"
        Me.AbsCheckBox.Size = New System.Drawing.Size(149, 23)
        Me.AbsCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.AbsCheckBox.TabIndex = 0
        Me.AbsCheckBox.Text = "Abs"
        '
        'AbsCheckLayoutControlItem
        '
        Me.AbsCheckLayoutControlItem.Control = Me.AbsCheckBox
        Me.AbsCheckLayoutControlItem.Height = 31
        Me.AbsCheckLayoutControlItem.MinSize = New System.Drawing.Size(64, 18)
        Me.AbsCheckLayoutControlItem.Name = "AbsCheckLayoutControlItem"
        Me.AbsCheckLayoutControlItem.Width = 100
        Me.AbsCheckLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'AbsIncLayoutControlItem
        '
        Me.AbsIncLayoutControlItem.Control = Me.AbsIncDI
        Me.AbsIncLayoutControlItem.Height = 28
        Me.AbsIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 18)
        Me.AbsIncLayoutControlItem.Name = "AbsIncLayoutControlItem"
        Me.AbsIncLayoutControlItem.Text = "Abs inc:"
        Me.AbsIncLayoutControlItem.Width = 100
        Me.AbsIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'AbsShiftIncLayoutControlItem
        '
        Me.AbsShiftIncLayoutControlItem.Control = Me.AbsShiftIncDI
        Me.AbsShiftIncLayoutControlItem.Height = 28
        Me.AbsShiftIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 18)
        Me.AbsShiftIncLayoutControlItem.Name = "AbsShiftIncLayoutControlItem"
        Me.AbsShiftIncLayoutControlItem.Text = "Abs Shift Inc:"
        Me.AbsShiftIncLayoutControlItem.Width = 100
        Me.AbsShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.PercCheckBox
        Me.LayoutControlItem1.Height = 31
        Me.LayoutControlItem1.MinSize = New System.Drawing.Size(64, 18)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Width = 100
        Me.LayoutControlItem1.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'PercIncLayoutControlItem
        '
        Me.PercIncLayoutControlItem.Control = Me.PercDI
        Me.PercIncLayoutControlItem.Height = 28
        Me.PercIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 18)
        Me.PercIncLayoutControlItem.Name = "PercIncLayoutControlItem"
        Me.PercIncLayoutControlItem.Text = "Perc:"
        Me.PercIncLayoutControlItem.Width = 100
        Me.PercIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'PercShiftIncLayoutControlItem
        '
        Me.PercShiftIncLayoutControlItem.Control = Me.PercShiftDI
        Me.PercShiftIncLayoutControlItem.Height = 28
        Me.PercShiftIncLayoutControlItem.MinSize = New System.Drawing.Size(64, 18)
        Me.PercShiftIncLayoutControlItem.Name = "PercShiftIncLayoutControlItem"
        Me.PercShiftIncLayoutControlItem.Text = "Perc Shift:"
        Me.PercShiftIncLayoutControlItem.Width = 100
        Me.PercShiftIncLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent
        '
        'Menu3d
        '
        Me.Menu3d.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Menu3d.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ButtonALV, Me.ButtonALH})
        Me.Menu3d.Location = New System.Drawing.Point(0, 0)
        Me.Menu3d.Name = "Menu3d"
        Me.Menu3d.Size = New System.Drawing.Size(264, 25)
        Me.Menu3d.TabIndex = 4
        Me.Menu3d.Text = "ToolStrip1"
        '
        'ButtonALV
        '
        Me.ButtonALV.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonALV.Image = My.Resources.Resources.allinea_dx
        Me.ButtonALV.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonALV.Name = "ButtonALV"
        Me.ButtonALV.Size = New System.Drawing.Size(23, 22)
        Me.ButtonALV.Text = "ToolStripButton1"
        Me.ButtonALV.ToolTipText = " "
        '
        'ButtonALH
        '
        Me.ButtonALH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ButtonALH.Image = My.Resources.Resources.allinea_basso
        Me.ButtonALH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonALH.Name = "ButtonALH"
        Me.ButtonALH.Size = New System.Drawing.Size(23, 22)
        Me.ButtonALH.Text = "ToolStripButton2"
        Me.ButtonALH.ToolTipText = " "
        '
        'Chart3d
        '
        Me.Chart3d.AutoRefresh = False
        Me.Chart3d.BackColor = System.Drawing.SystemColors.Control
        Me.Chart3d.InputKeys = New System.Windows.Forms.Keys(-1) {}
        Me.Chart3d.Location = New System.Drawing.Point(21, 42)
        Me.Chart3d.Name = "Chart3d"
        Me.Chart3d.Size = New System.Drawing.Size(215, 131)
        Me.Chart3d.State = CType(resources.GetObject("Chart3d.State"), Nevron.Chart.WinForm.NState)
        Me.Chart3d.TabIndex = 0
        Me.Chart3d.Text = "NChartControl1"
        '
        'LayoutMenuEGrafico2d
        '
        Me.LayoutMenuEGrafico2d.ColumnCount = 1
        Me.LayoutMenuEGrafico2d.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutMenuEGrafico2d.Controls.Add(Me.MenuStrip2d, 0, 0)
        Me.LayoutMenuEGrafico2d.Controls.Add(Me.Panel2d, 0, 1)
        Me.LayoutMenuEGrafico2d.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutMenuEGrafico2d.Location = New System.Drawing.Point(0, 0)
        Me.LayoutMenuEGrafico2d.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutMenuEGrafico2d.Name = "LayoutMenuEGrafico2d"
        Me.LayoutMenuEGrafico2d.RowCount = 2
        Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.LayoutMenuEGrafico2d.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutMenuEGrafico2d.Size = New System.Drawing.Size(681, 215)
        Me.LayoutMenuEGrafico2d.TabIndex = 13
        '
        'MenuStrip2d
        '
        Me.MenuStrip2d.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MenuStrip2d.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip2d.Name = "MenuStrip2d"
        Me.MenuStrip2d.Size = New System.Drawing.Size(681, 24)
        Me.MenuStrip2d.TabIndex = 12
        Me.MenuStrip2d.TabStop = True
        Me.MenuStrip2d.Text = "MenuStrip1"
        '
        'Panel2d
        '
        Me.Panel2d.Controls.Add(Me.StripGrafico)
        Me.Panel2d.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2d.Location = New System.Drawing.Point(0, 24)
        Me.Panel2d.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2d.Name = "Panel2d"
        Me.Panel2d.Size = New System.Drawing.Size(681, 191)
        Me.Panel2d.TabIndex = 13
        '
        'StripGrafico
        '
        Me.StripGrafico.AutoRefresh = False
        Me.StripGrafico.BackColor = System.Drawing.SystemColors.Control
        Me.StripGrafico.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StripGrafico.InputKeys = New System.Windows.Forms.Keys(-1) {}
        Me.StripGrafico.Location = New System.Drawing.Point(0, 0)
        Me.StripGrafico.Name = "StripGrafico"
        Me.StripGrafico.Size = New System.Drawing.Size(681, 191)
        Me.StripGrafico.State = CType(resources.GetObject("StripGrafico.State"), Nevron.Chart.WinForm.NState)
        Me.StripGrafico.TabIndex = 0
        Me.StripGrafico.Text = "NChartControl1"
        '
        'ContenitoreDeiMenuPrincipali
        '
        Me.ContenitoreDeiMenuPrincipali.ColumnCount = 1
        Me.ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreDeiMenuPrincipali.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ContenitoreDeiMenuPrincipali.Controls.Add(Me.Panel1, 0, 0)
        Me.ContenitoreDeiMenuPrincipali.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreDeiMenuPrincipali.Location = New System.Drawing.Point(0, 22)
        Me.ContenitoreDeiMenuPrincipali.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitoreDeiMenuPrincipali.Name = "ContenitoreDeiMenuPrincipali"
        Me.ContenitoreDeiMenuPrincipali.RowCount = 1
        Me.ContenitoreDeiMenuPrincipali.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreDeiMenuPrincipali.Size = New System.Drawing.Size(681, 25)
        Me.ContenitoreDeiMenuPrincipali.TabIndex = 38
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStripVettore)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(681, 25)
        Me.Panel1.TabIndex = 0
        '
        'ToolStripVettore
        '
        Me.ToolStripVettore.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripVettore.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripVettore.Name = "ToolStripVettore"
        Me.ToolStripVettore.Size = New System.Drawing.Size(681, 25)
        Me.ToolStripVettore.TabIndex = 0
        Me.ToolStripVettore.TabStop = True
        Me.ToolStripVettore.Text = "ToolStrip1"
        Me.ToolStripVettore.Visible = False
        '
        'vettore2
        '
        Me.vettore2.AutoSize = True
        Me.vettore2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.vettore2.Location = New System.Drawing.Point(3, 0)
        Me.vettore2.Name = "vettore2"
        Me.vettore2.Size = New System.Drawing.Size(675, 22)
        Me.vettore2.TabIndex = 39
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 73
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Column2"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 73
        '
        'SuperTooltip
        '
        Me.SuperTooltip.DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.System)
        Me.SuperTooltip.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        '
        'Controllo_tipo_CalibrationArray
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.CalibrationArrayLayout)
        Me.Name = "Controllo_tipo_CalibrationArray"
        Me.Size = New System.Drawing.Size(687, 504)
        Me.CalibrationArrayLayout.ResumeLayout(False)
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
        Me.Menu3d.ResumeLayout(False)
        Me.Menu3d.PerformLayout()
        Me.LayoutMenuEGrafico2d.ResumeLayout(False)
        Me.LayoutMenuEGrafico2d.PerformLayout()
        Me.Panel2d.ResumeLayout(False)
        Me.ContenitoreDeiMenuPrincipali.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
