Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeviceChannel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeviceChannel))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("*")
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.ListaDevice_Scartati = New CalneZa.DBDataGridView()
        Me.SelectB = New System.Windows.Forms.Button()
        Me.CancelB = New System.Windows.Forms.Button()
        Me.SplitDeviceChannel = New System.Windows.Forms.SplitContainer()
        Me.SplitDeviceDescrittore = New System.Windows.Forms.SplitContainer()
        Me.ListaDevice = New CalneZa.DBDataGridView()
        Me.SplitDescrittoreTabella = New System.Windows.Forms.SplitContainer()
        Me.ListaDescrittori = New System.Windows.Forms.ComboBox()
        Me.LayoutTabella = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaTabelle = New System.Windows.Forms.ComboBox()
        Me.Labeltabella = New System.Windows.Forms.Label()
        Me.LayOutZonaCanali = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelFind = New System.Windows.Forms.Panel()
        Me.TestoDaRicercare = New System.Windows.Forms.TextBox()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.Splitter_Gruppi_caanali = New System.Windows.Forms.SplitContainer()
        Me.Tree_gruppi = New System.Windows.Forms.TreeView()
        Me.Tree_ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ListaCanali = New CalneZa.DBDataGridView()
        Me.ReloadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonPanel.SuspendLayout()
        CType(Me.ListaDevice_Scartati, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitDeviceChannel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitDeviceChannel.Panel1.SuspendLayout()
        Me.SplitDeviceChannel.Panel2.SuspendLayout()
        Me.SplitDeviceChannel.SuspendLayout()
        CType(Me.SplitDeviceDescrittore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitDeviceDescrittore.Panel1.SuspendLayout()
        Me.SplitDeviceDescrittore.Panel2.SuspendLayout()
        Me.SplitDeviceDescrittore.SuspendLayout()
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitDescrittoreTabella, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitDescrittoreTabella.Panel1.SuspendLayout()
        Me.SplitDescrittoreTabella.Panel2.SuspendLayout()
        Me.SplitDescrittoreTabella.SuspendLayout()
        Me.LayoutTabella.SuspendLayout()
        Me.LayOutZonaCanali.SuspendLayout()
        Me.PanelFind.SuspendLayout()
        CType(Me.Splitter_Gruppi_caanali, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Splitter_Gruppi_caanali.Panel1.SuspendLayout()
        Me.Splitter_Gruppi_caanali.Panel2.SuspendLayout()
        Me.Splitter_Gruppi_caanali.SuspendLayout()
        CType(Me.ListaCanali, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.ListaDevice_Scartati)
        Me.ButtonPanel.Controls.Add(Me.SelectB)
        Me.ButtonPanel.Controls.Add(Me.CancelB)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 435)
        Me.ButtonPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonPanel.Name = "ButtonPanel"
        Me.ButtonPanel.Size = New System.Drawing.Size(633, 34)
        Me.ButtonPanel.TabIndex = 1
        '
        'ListaDevice_Scartati
        '
        Me.ListaDevice_Scartati.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaDevice_Scartati.Location = New System.Drawing.Point(84, 8)
        Me.ListaDevice_Scartati.Name = "ListaDevice_Scartati"
        Me.ListaDevice_Scartati.Size = New System.Drawing.Size(109, 22)
        Me.ListaDevice_Scartati.TabIndex = 4
        Me.ListaDevice_Scartati.Visible = False
        '
        'SelectB
        '
        Me.SelectB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectB.Location = New System.Drawing.Point(368, 3)
        Me.SelectB.Name = "SelectB"
        Me.SelectB.Size = New System.Drawing.Size(129, 29)
        Me.SelectB.TabIndex = 3
        Me.SelectB.Tag = "CMD0"
        Me.SelectB.Text = "select"
        Me.SelectB.UseVisualStyleBackColor = True
        Me.SelectB.Visible = False
        '
        'CancelB
        '
        Me.CancelB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelB.Location = New System.Drawing.Point(499, 3)
        Me.CancelB.Name = "CancelB"
        Me.CancelB.Size = New System.Drawing.Size(130, 29)
        Me.CancelB.TabIndex = 0
        Me.CancelB.Tag = "CMD1"
        Me.CancelB.Text = "cancel"
        Me.CancelB.UseVisualStyleBackColor = True
        Me.CancelB.Visible = False
        '
        'SplitDeviceChannel
        '
        Me.SplitDeviceChannel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitDeviceChannel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitDeviceChannel.Location = New System.Drawing.Point(3, 3)
        Me.SplitDeviceChannel.Name = "SplitDeviceChannel"
        Me.SplitDeviceChannel.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitDeviceChannel.Panel1
        '
        Me.SplitDeviceChannel.Panel1.Controls.Add(Me.SplitDeviceDescrittore)
        '
        'SplitDeviceChannel.Panel2
        '
        Me.SplitDeviceChannel.Panel2.Controls.Add(Me.LayOutZonaCanali)
        Me.SplitDeviceChannel.Size = New System.Drawing.Size(627, 429)
        Me.SplitDeviceChannel.SplitterDistance = 159
        Me.SplitDeviceChannel.TabIndex = 2
        '
        'SplitDeviceDescrittore
        '
        Me.SplitDeviceDescrittore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitDeviceDescrittore.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitDeviceDescrittore.IsSplitterFixed = True
        Me.SplitDeviceDescrittore.Location = New System.Drawing.Point(0, 0)
        Me.SplitDeviceDescrittore.Name = "SplitDeviceDescrittore"
        Me.SplitDeviceDescrittore.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitDeviceDescrittore.Panel1
        '
        Me.SplitDeviceDescrittore.Panel1.Controls.Add(Me.ListaDevice)
        '
        'SplitDeviceDescrittore.Panel2
        '
        Me.SplitDeviceDescrittore.Panel2.Controls.Add(Me.SplitDescrittoreTabella)
        Me.SplitDeviceDescrittore.Size = New System.Drawing.Size(625, 157)
        Me.SplitDeviceDescrittore.SplitterDistance = 127
        Me.SplitDeviceDescrittore.TabIndex = 2
        '
        'ListaDevice
        '
        Me.ListaDevice.AllowUserToAddRows = False
        Me.ListaDevice.AllowUserToDeleteRows = False
        Me.ListaDevice.AllowUserToOrderColumns = True
        Me.ListaDevice.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDevice.Location = New System.Drawing.Point(0, 0)
        Me.ListaDevice.Name = "ListaDevice"
        Me.ListaDevice.ReadOnly = True
        Me.ListaDevice.RowHeadersVisible = False
        Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaDevice.Size = New System.Drawing.Size(625, 127)
        Me.ListaDevice.StandardTab = True
        Me.ListaDevice.TabIndex = 1
        '
        'SplitDescrittoreTabella
        '
        Me.SplitDescrittoreTabella.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitDescrittoreTabella.IsSplitterFixed = True
        Me.SplitDescrittoreTabella.Location = New System.Drawing.Point(0, 0)
        Me.SplitDescrittoreTabella.Name = "SplitDescrittoreTabella"
        '
        'SplitDescrittoreTabella.Panel1
        '
        Me.SplitDescrittoreTabella.Panel1.Controls.Add(Me.ListaDescrittori)
        '
        'SplitDescrittoreTabella.Panel2
        '
        Me.SplitDescrittoreTabella.Panel2.Controls.Add(Me.LayoutTabella)
        Me.SplitDescrittoreTabella.Size = New System.Drawing.Size(625, 26)
        Me.SplitDescrittoreTabella.SplitterDistance = 412
        Me.SplitDescrittoreTabella.TabIndex = 0
        '
        'ListaDescrittori
        '
        Me.ListaDescrittori.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ListaDescrittori.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaDescrittori.FormattingEnabled = True
        Me.ListaDescrittori.Location = New System.Drawing.Point(0, 5)
        Me.ListaDescrittori.Name = "ListaDescrittori"
        Me.ListaDescrittori.Size = New System.Drawing.Size(412, 21)
        Me.ListaDescrittori.TabIndex = 0
        '
        'LayoutTabella
        '
        Me.LayoutTabella.ColumnCount = 2
        Me.LayoutTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.28947!))
        Me.LayoutTabella.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.71053!))
        Me.LayoutTabella.Controls.Add(Me.ListaTabelle, 1, 0)
        Me.LayoutTabella.Controls.Add(Me.Labeltabella, 0, 0)
        Me.LayoutTabella.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutTabella.Location = New System.Drawing.Point(0, 0)
        Me.LayoutTabella.Name = "LayoutTabella"
        Me.LayoutTabella.RowCount = 1
        Me.LayoutTabella.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutTabella.Size = New System.Drawing.Size(209, 26)
        Me.LayoutTabella.TabIndex = 0
        '
        'ListaTabelle
        '
        Me.ListaTabelle.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ListaTabelle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ListaTabelle.FormattingEnabled = True
        Me.ListaTabelle.Location = New System.Drawing.Point(114, 3)
        Me.ListaTabelle.Name = "ListaTabelle"
        Me.ListaTabelle.Size = New System.Drawing.Size(92, 21)
        Me.ListaTabelle.TabIndex = 1
        '
        'Labeltabella
        '
        Me.Labeltabella.AutoSize = True
        Me.Labeltabella.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Labeltabella.Location = New System.Drawing.Point(3, 0)
        Me.Labeltabella.Name = "Labeltabella"
        Me.Labeltabella.Size = New System.Drawing.Size(105, 26)
        Me.Labeltabella.TabIndex = 2
        Me.Labeltabella.Tag = "LABEL_CALIBRATION"
        Me.Labeltabella.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LayOutZonaCanali
        '
        Me.LayOutZonaCanali.ColumnCount = 1
        Me.LayOutZonaCanali.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutZonaCanali.Controls.Add(Me.PanelFind, 0, 0)
        Me.LayOutZonaCanali.Controls.Add(Me.Splitter_Gruppi_caanali, 0, 1)
        Me.LayOutZonaCanali.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOutZonaCanali.Location = New System.Drawing.Point(0, 0)
        Me.LayOutZonaCanali.Name = "LayOutZonaCanali"
        Me.LayOutZonaCanali.RowCount = 2
        Me.LayOutZonaCanali.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.LayOutZonaCanali.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutZonaCanali.Size = New System.Drawing.Size(625, 264)
        Me.LayOutZonaCanali.TabIndex = 3
        '
        'PanelFind
        '
        Me.PanelFind.Controls.Add(Me.TestoDaRicercare)
        Me.PanelFind.Controls.Add(Me.SearchButton)
        Me.PanelFind.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFind.Location = New System.Drawing.Point(3, 3)
        Me.PanelFind.Name = "PanelFind"
        Me.PanelFind.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelFind.Size = New System.Drawing.Size(619, 33)
        Me.PanelFind.TabIndex = 3
        '
        'TestoDaRicercare
        '
        Me.TestoDaRicercare.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestoDaRicercare.Location = New System.Drawing.Point(6, 7)
        Me.TestoDaRicercare.Margin = New System.Windows.Forms.Padding(0)
        Me.TestoDaRicercare.Name = "TestoDaRicercare"
        Me.TestoDaRicercare.Size = New System.Drawing.Size(477, 20)
        Me.TestoDaRicercare.TabIndex = 1
        '
        'SearchButton
        '
        Me.SearchButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.SearchButton.Location = New System.Drawing.Point(486, 1)
        Me.SearchButton.Name = "SearchButton"
        Me.SearchButton.Size = New System.Drawing.Size(130, 29)
        Me.SearchButton.TabIndex = 4
        Me.SearchButton.Tag = "CMD2"
        Me.SearchButton.Text = "search"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'Splitter_Gruppi_caanali
        '
        Me.Splitter_Gruppi_caanali.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Splitter_Gruppi_caanali.Location = New System.Drawing.Point(3, 42)
        Me.Splitter_Gruppi_caanali.Name = "Splitter_Gruppi_caanali"
        Me.Splitter_Gruppi_caanali.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Splitter_Gruppi_caanali.Panel1
        '
        Me.Splitter_Gruppi_caanali.Panel1.Controls.Add(Me.Tree_gruppi)
        '
        'Splitter_Gruppi_caanali.Panel2
        '
        Me.Splitter_Gruppi_caanali.Panel2.Controls.Add(Me.ListaCanali)
        Me.Splitter_Gruppi_caanali.Size = New System.Drawing.Size(619, 219)
        Me.Splitter_Gruppi_caanali.SplitterDistance = 52
        Me.Splitter_Gruppi_caanali.TabIndex = 4
        '
        'Tree_gruppi
        '
        Me.Tree_gruppi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tree_gruppi.ImageIndex = 0
        Me.Tree_gruppi.ImageList = Me.Tree_ImageList
        Me.Tree_gruppi.Location = New System.Drawing.Point(0, 0)
        Me.Tree_gruppi.Name = "Tree_gruppi"
        TreeNode1.Name = "0"
        TreeNode1.Text = "*"
        Me.Tree_gruppi.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1})
        Me.Tree_gruppi.SelectedImageIndex = 1
        Me.Tree_gruppi.Size = New System.Drawing.Size(619, 52)
        Me.Tree_gruppi.TabIndex = 0
        '
        'Tree_ImageList
        '
        Me.Tree_ImageList.ImageStream = CType(resources.GetObject("Tree_ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Tree_ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.Tree_ImageList.Images.SetKeyName(0, "FOLDER.ICO")
        Me.Tree_ImageList.Images.SetKeyName(1, "BulletArrowOrange.png")
        Me.Tree_ImageList.Images.SetKeyName(2, "tree_leaf_last.gif")
        Me.Tree_ImageList.Images.SetKeyName(3, "emptyimage.gif")
        '
        'ListaCanali
        '
        Me.ListaCanali.AllowUserToAddRows = False
        Me.ListaCanali.AllowUserToDeleteRows = False
        Me.ListaCanali.AllowUserToResizeRows = False
        Me.ListaCanali.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.ListaCanali.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListaCanali.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaCanali.Location = New System.Drawing.Point(0, 0)
        Me.ListaCanali.Margin = New System.Windows.Forms.Padding(0)
        Me.ListaCanali.Name = "ListaCanali"
        Me.ListaCanali.ReadOnly = True
        Me.ListaCanali.RowHeadersVisible = False
        Me.ListaCanali.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaCanali.Size = New System.Drawing.Size(619, 163)
        Me.ListaCanali.StandardTab = True
        Me.ListaCanali.TabIndex = 2
        Me.ListaCanali.Visible = False
        '
        'ReloadTimer
        '
        Me.ReloadTimer.Enabled = True
        Me.ReloadTimer.Interval = 250
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.ButtonPanel, 0, 1)
        Me.MainLayout.Controls.Add(Me.SplitDeviceChannel, 0, 0)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.MainLayout.Size = New System.Drawing.Size(633, 469)
        Me.MainLayout.TabIndex = 3
        '
        'frmDeviceChannel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(633, 469)
        Me.Controls.Add(Me.MainLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(372, 344)
        Me.Name = "frmDeviceChannel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Device sel"
        Me.TopMost = True
        Me.ButtonPanel.ResumeLayout(False)
        CType(Me.ListaDevice_Scartati, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitDeviceChannel.Panel1.ResumeLayout(False)
        Me.SplitDeviceChannel.Panel2.ResumeLayout(False)
        CType(Me.SplitDeviceChannel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitDeviceChannel.ResumeLayout(False)
        Me.SplitDeviceDescrittore.Panel1.ResumeLayout(False)
        Me.SplitDeviceDescrittore.Panel2.ResumeLayout(False)
        CType(Me.SplitDeviceDescrittore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitDeviceDescrittore.ResumeLayout(False)
        CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitDescrittoreTabella.Panel1.ResumeLayout(False)
        Me.SplitDescrittoreTabella.Panel2.ResumeLayout(False)
        CType(Me.SplitDescrittoreTabella, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitDescrittoreTabella.ResumeLayout(False)
        Me.LayoutTabella.ResumeLayout(False)
        Me.LayoutTabella.PerformLayout()
        Me.LayOutZonaCanali.ResumeLayout(False)
        Me.PanelFind.ResumeLayout(False)
        Me.PanelFind.PerformLayout()
        Me.Splitter_Gruppi_caanali.Panel1.ResumeLayout(False)
        Me.Splitter_Gruppi_caanali.Panel2.ResumeLayout(False)
        CType(Me.Splitter_Gruppi_caanali, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Splitter_Gruppi_caanali.ResumeLayout(False)
        CType(Me.ListaCanali, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListaDevice As CalneZa.DBDataGridView
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents SelectB As System.Windows.Forms.Button
    Friend WithEvents CancelB As System.Windows.Forms.Button
    Friend WithEvents SplitDeviceChannel As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaCanali As CalneZa.DBDataGridView
    Friend WithEvents LayOutZonaCanali As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents PanelFind As System.Windows.Forms.Panel
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents TestoDaRicercare As System.Windows.Forms.TextBox
    Friend WithEvents ReloadTimer As System.Windows.Forms.Timer

    Friend WithEvents SplitDeviceDescrittore As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaDescrittori As System.Windows.Forms.ComboBox
    Friend WithEvents SplitDescrittoreTabella As System.Windows.Forms.SplitContainer
    Friend WithEvents LayoutTabella As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaTabelle As System.Windows.Forms.ComboBox
    Friend WithEvents Labeltabella As System.Windows.Forms.Label
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaDevice_Scartati As DBDataGridView
    Friend WithEvents Splitter_Gruppi_caanali As System.Windows.Forms.SplitContainer
    Friend WithEvents Tree_gruppi As System.Windows.Forms.TreeView
    Friend WithEvents Tree_ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
