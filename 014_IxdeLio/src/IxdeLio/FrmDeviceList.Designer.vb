Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDeviceList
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDeviceList))
        Me.ContextMenuDList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ListLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaDeviceSuperGrid = New DevComponents.DotNetBar.SuperGrid.SuperGridControl()
        Me.DeviceListStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.UsedMemory = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FilterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterPictureBox = New System.Windows.Forms.PictureBox()
        Me.SearchTextBox = New System.Windows.Forms.TextBox()
        Me.MainCommandItems = New DevComponents.DotNetBar.Bar()
        Me.CaricaDevice = New DevComponents.DotNetBar.ButtonItem()
        Me.ValidateMainMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.verificaEvalidaMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.verificaEvalidaTUTTIMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.NuovoDevice = New DevComponents.DotNetBar.ButtonItem()
        Me.aggiungiDevice = New DevComponents.DotNetBar.ButtonItem()
        Me.copiaDevice = New DevComponents.DotNetBar.ButtonItem()
        Me.eliminaDevice = New DevComponents.DotNetBar.ButtonItem()
        Me.DeviceExplorer = New DevComponents.DotNetBar.ButtonItem()
        Me.tipoprop = New DevComponents.DotNetBar.ButtonItem()
        Me.OptionsMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.infoMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.OBSOLETE_ExtendedCompact = New DevComponents.DotNetBar.ButtonItem()
        Me.ListLayout.SuspendLayout()
        Me.DeviceListStatusStrip.SuspendLayout()
        Me.FilterLayout.SuspendLayout()
        CType(Me.FilterPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainCommandItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuDList
        '
        Me.ContextMenuDList.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuDList.Name = "ContextMenuDList"
        Me.ContextMenuDList.Size = New System.Drawing.Size(61, 4)
        '
        'ListLayout
        '
        Me.ListLayout.ColumnCount = 1
        Me.ListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.Controls.Add(Me.ListaDeviceSuperGrid, 0, 2)
        Me.ListLayout.Controls.Add(Me.DeviceListStatusStrip, 0, 3)
        Me.ListLayout.Controls.Add(Me.FilterLayout, 0, 1)
        Me.ListLayout.Controls.Add(Me.MainCommandItems, 0, 0)
        Me.ListLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListLayout.Location = New System.Drawing.Point(0, 0)
        Me.ListLayout.Margin = New System.Windows.Forms.Padding(4)
        Me.ListLayout.Name = "ListLayout"
        Me.ListLayout.RowCount = 4
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.ListLayout.Size = New System.Drawing.Size(784, 761)
        Me.ListLayout.TabIndex = 0
        '
        'ListaDeviceSuperGrid
        '
        Me.ListaDeviceSuperGrid.BackColor = System.Drawing.Color.White
        Me.ListaDeviceSuperGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaDeviceSuperGrid.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed
        Me.ListaDeviceSuperGrid.ForeColor = System.Drawing.Color.Black
        Me.ListaDeviceSuperGrid.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ListaDeviceSuperGrid.Location = New System.Drawing.Point(4, 80)
        Me.ListaDeviceSuperGrid.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ListaDeviceSuperGrid.Name = "ListaDeviceSuperGrid"
        Me.ListaDeviceSuperGrid.PrimaryGrid.AllowEdit = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.Column
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.All
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnHeader.FilterImageVisibility = DevComponents.DotNetBar.SuperGrid.ImageVisibility.True
        Me.ListaDeviceSuperGrid.PrimaryGrid.ColumnHeader.ShowFilterToolTips = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableCellMerging = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableColumnFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.EnableRowFiltering = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.RowHeight = 20
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.ShowPanelFilterExpr = True
        Me.ListaDeviceSuperGrid.PrimaryGrid.Filter.ShowToolTips = False
        Me.ListaDeviceSuperGrid.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.FirstVisibleCell
        Me.ListaDeviceSuperGrid.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.Row
        Me.ListaDeviceSuperGrid.ShowCustomFilterHelp = False
        Me.ListaDeviceSuperGrid.Size = New System.Drawing.Size(776, 656)
        Me.ListaDeviceSuperGrid.TabIndex = 1
        Me.ListaDeviceSuperGrid.TabSelection = DevComponents.DotNetBar.SuperGrid.TabSelection.Row
        '
        'DeviceListStatusStrip
        '
        Me.DeviceListStatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.DeviceListStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UsedMemory})
        Me.DeviceListStatusStrip.Location = New System.Drawing.Point(0, 739)
        Me.DeviceListStatusStrip.Name = "DeviceListStatusStrip"
        Me.DeviceListStatusStrip.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.DeviceListStatusStrip.Size = New System.Drawing.Size(784, 22)
        Me.DeviceListStatusStrip.TabIndex = 1
        Me.DeviceListStatusStrip.Text = "StatusStrip1"
        '
        'UsedMemory
        '
        Me.UsedMemory.Name = "UsedMemory"
        Me.UsedMemory.Size = New System.Drawing.Size(0, 15)
        '
        'FilterLayout
        '
        Me.FilterLayout.BackColor = System.Drawing.Color.White
        Me.FilterLayout.ColumnCount = 2
        Me.FilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.FilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterLayout.Controls.Add(Me.FilterPictureBox, 0, 0)
        Me.FilterLayout.Controls.Add(Me.SearchTextBox, 1, 0)
        Me.FilterLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterLayout.Location = New System.Drawing.Point(4, 40)
        Me.FilterLayout.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.FilterLayout.Name = "FilterLayout"
        Me.FilterLayout.RowCount = 1
        Me.FilterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterLayout.Size = New System.Drawing.Size(776, 40)
        Me.FilterLayout.TabIndex = 0
        '
        'FilterPictureBox
        '
        Me.FilterPictureBox.BackColor = System.Drawing.Color.White
        Me.FilterPictureBox.Image = My.Resources.Resources.Filter16
        Me.FilterPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.FilterPictureBox.Margin = New System.Windows.Forms.Padding(0)
        Me.FilterPictureBox.Name = "FilterPictureBox"
        Me.FilterPictureBox.Size = New System.Drawing.Size(36, 30)
        Me.FilterPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.FilterPictureBox.TabIndex = 0
        Me.FilterPictureBox.TabStop = False
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchTextBox.Location = New System.Drawing.Point(36, 0)
        Me.SearchTextBox.Margin = New System.Windows.Forms.Padding(0)
        Me.SearchTextBox.Name = "SearchTextBox"
        Me.SearchTextBox.Size = New System.Drawing.Size(740, 26)
        Me.SearchTextBox.TabIndex = 0
        '
        'MainCommandItems
        '
        Me.MainCommandItems.CanAutoHide = False
        Me.MainCommandItems.CanCustomize = False
        Me.MainCommandItems.CanDockBottom = False
        Me.MainCommandItems.CanDockLeft = False
        Me.MainCommandItems.CanDockRight = False
        Me.MainCommandItems.CanDockTab = False
        Me.MainCommandItems.CanDockTop = False
        Me.MainCommandItems.CanMaximizeFloating = False
        Me.MainCommandItems.CanMove = False
        Me.MainCommandItems.CanReorderTabs = False
        Me.MainCommandItems.CanUndock = False
        Me.MainCommandItems.ColorScheme.BarBackground = System.Drawing.Color.White
        Me.MainCommandItems.ColorScheme.ItemExpandedBackground = System.Drawing.Color.White
        Me.MainCommandItems.ColorScheme.MenuSide = System.Drawing.Color.White
        Me.MainCommandItems.ColorScheme.MenuUnusedSide = System.Drawing.Color.White
        Me.MainCommandItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainCommandItems.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.MainCommandItems.DoubleClickBehavior = DevComponents.DotNetBar.eDoubleClickBarBehavior.None
        Me.MainCommandItems.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MainCommandItems.IsMaximized = False
        Me.MainCommandItems.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.CaricaDevice, Me.ValidateMainMenu, Me.NuovoDevice, Me.aggiungiDevice, Me.copiaDevice, Me.eliminaDevice, Me.DeviceExplorer, Me.tipoprop, Me.OptionsMenu, Me.infoMenu, Me.OBSOLETE_ExtendedCompact})
        Me.MainCommandItems.Location = New System.Drawing.Point(3, 3)
        Me.MainCommandItems.MinimumSize = New System.Drawing.Size(0, 45)
        Me.MainCommandItems.Name = "MainCommandItems"
        Me.MainCommandItems.Size = New System.Drawing.Size(778, 45)
        Me.MainCommandItems.Stretch = True
        Me.MainCommandItems.TabIndex = 0
        Me.MainCommandItems.TabStop = False
        '
        'CaricaDevice
        '
        Me.CaricaDevice.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.CaricaDevice.Image = CType(resources.GetObject("CaricaDevice.Image"), System.Drawing.Image)
        Me.CaricaDevice.Name = "CaricaDevice"
        Me.CaricaDevice.Tag = "CMD0"
        Me.CaricaDevice.Text = "carica"
        '
        'ValidateMainMenu
        '
        Me.ValidateMainMenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ValidateMainMenu.Image = My.Resources.Resources.Maybe
        Me.ValidateMainMenu.Name = "ValidateMainMenu"
        Me.ValidateMainMenu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.verificaEvalidaMenu, Me.verificaEvalidaTUTTIMenu})
        Me.ValidateMainMenu.Text = "validateMainMenu"
        '
        'verificaEvalidaMenu
        '
        Me.verificaEvalidaMenu.Image = My.Resources.Resources.Maybe
        Me.verificaEvalidaMenu.Name = "verificaEvalidaMenu"
        Me.verificaEvalidaMenu.Text = "V"
        '
        'verificaEvalidaTUTTIMenu
        '
        Me.verificaEvalidaTUTTIMenu.Image = My.Resources.Resources.MaybeS
        Me.verificaEvalidaTUTTIMenu.Name = "verificaEvalidaTUTTIMenu"
        Me.verificaEvalidaTUTTIMenu.Text = "VV"
        '
        'NuovoDevice
        '
        Me.NuovoDevice.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.NuovoDevice.Image = My.Resources.Resources.new_icon
        Me.NuovoDevice.Name = "NuovoDevice"
        Me.NuovoDevice.Tag = "CMD9"
        Me.NuovoDevice.Text = "nuovo"
        '
        'aggiungiDevice
        '
        Me.aggiungiDevice.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.aggiungiDevice.Image = CType(resources.GetObject("aggiungiDevice.Image"), System.Drawing.Image)
        Me.aggiungiDevice.Name = "aggiungiDevice"
        Me.aggiungiDevice.Tag = "CMD4"
        Me.aggiungiDevice.Text = "aggiungi"
        '
        'copiaDevice
        '
        Me.copiaDevice.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.copiaDevice.Image = CType(resources.GetObject("copiaDevice.Image"), System.Drawing.Image)
        Me.copiaDevice.Name = "copiaDevice"
        Me.copiaDevice.Tag = "CMD1"
        Me.copiaDevice.Text = "copia"
        '
        'eliminaDevice
        '
        Me.eliminaDevice.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.eliminaDevice.Image = CType(resources.GetObject("eliminaDevice.Image"), System.Drawing.Image)
        Me.eliminaDevice.Name = "eliminaDevice"
        Me.eliminaDevice.Tag = "CMD8"
        Me.eliminaDevice.Text = "elimina"
        '
        'DeviceExplorer
        '
        Me.DeviceExplorer.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.DeviceExplorer.Image = CType(resources.GetObject("DeviceExplorer.Image"), System.Drawing.Image)
        Me.DeviceExplorer.Name = "DeviceExplorer"
        Me.DeviceExplorer.Text = "explorer"
        '
        'tipoprop
        '
        Me.tipoprop.AutoCheckOnClick = True
        Me.tipoprop.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.tipoprop.Image = CType(resources.GetObject("tipoprop.Image"), System.Drawing.Image)
        Me.tipoprop.Name = "tipoprop"
        Me.tipoprop.Tag = "CMD6"
        Me.tipoprop.Text = "tipoprop"
        '
        'OptionsMenu
        '
        Me.OptionsMenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.OptionsMenu.Image = My.Resources.Resources.gear_16
        Me.OptionsMenu.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.OptionsMenu.Name = "OptionsMenu"
        '
        'infoMenu
        '
        Me.infoMenu.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.infoMenu.Image = CType(resources.GetObject("infoMenu.Image"), System.Drawing.Image)
        Me.infoMenu.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.infoMenu.Name = "infoMenu"
        Me.infoMenu.Tag = "CMD7"
        '
        'OBSOLETE_ExtendedCompact
        '
        Me.OBSOLETE_ExtendedCompact.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.OBSOLETE_ExtendedCompact.Image = CType(resources.GetObject("OBSOLETE_ExtendedCompact.Image"), System.Drawing.Image)
        Me.OBSOLETE_ExtendedCompact.Name = "OBSOLETE_ExtendedCompact"
        Me.OBSOLETE_ExtendedCompact.Text = "Compact list"
        Me.OBSOLETE_ExtendedCompact.Visible = False
        '
        'FrmDeviceList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(784, 761)
        Me.Controls.Add(Me.ListLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(800, 800)
        Me.Name = "FrmDeviceList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "devicelist"
        Me.ListLayout.ResumeLayout(False)
        Me.ListLayout.PerformLayout()
        Me.DeviceListStatusStrip.ResumeLayout(False)
        Me.DeviceListStatusStrip.PerformLayout()
        Me.FilterLayout.ResumeLayout(False)
        Me.FilterLayout.PerformLayout()
        CType(Me.FilterPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainCommandItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuDList As ContextMenuStrip
    Public WithEvents CaricaDevice As DevComponents.DotNetBar.ButtonItem
    Public WithEvents copiaDevice As DevComponents.DotNetBar.ButtonItem
    Public WithEvents eliminaDevice As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents MainCommandItems As DevComponents.DotNetBar.Bar
    Public WithEvents aggiungiDevice As DevComponents.DotNetBar.ButtonItem
    Public WithEvents tipoprop As DevComponents.DotNetBar.ButtonItem
    Public WithEvents infoMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents OptionsMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents NuovoDevice As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents DeviceExplorer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ValidateMainMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents verificaEvalidaMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents verificaEvalidaTUTTIMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ListaDeviceSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents DeviceListStatusStrip As StatusStrip
    Friend WithEvents ListLayout As TableLayoutPanel
    Friend WithEvents FilterLayout As TableLayoutPanel
    Friend WithEvents FilterPictureBox As PictureBox
    Friend WithEvents SearchTextBox As TextBox
    Friend WithEvents OBSOLETE_ExtendedCompact As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents UsedMemory As ToolStripStatusLabel
End Class
End Namespace
