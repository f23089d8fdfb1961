Option Explicit On
Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScreenContent
    Inherits System.Windows.Forms.UserControl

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
        Me.ContextMS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SessionStrip = New System.Windows.Forms.StatusStrip()
        Me.RollToolBar_R = New DevComponents.DotNetBar.RibbonControl()
        Me.RibbonPanel1 = New DevComponents.DotNetBar.RibbonPanel()
        Me.GalleryRibbonBar = New DevComponents.DotNetBar.RibbonBar()
        Me.SnapshotsGalleryContainer = New DevComponents.DotNetBar.GalleryContainer()
        Me.ROLLTOOLBAR_R_PROP_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_CONTINUO_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_INTERVALLO_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_PAUSA_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_LEGENDA_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.LegendDockModeTop = New DevComponents.DotNetBar.ButtonItem()
        Me.LegendDockModeRight = New DevComponents.DotNetBar.ButtonItem()
        Me.LegendDockModeBottom = New DevComponents.DotNetBar.ButtonItem()
        Me.LegendDockModeLeft = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_ESCI_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_ZOOM_IN_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON = New DevComponents.DotNetBar.ButtonItem()
        Me.ROLLTOOLBAR_R_GALLERYTAB = New DevComponents.DotNetBar.RibbonTabItem()
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.StyleManager2 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.VScrollBarO = New System.Windows.Forms.VScrollBar()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RollToolBar_R.SuspendLayout()
        Me.RibbonPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMS
        '
        Me.ContextMS.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMS.Name = "ContextMS"
        Me.ContextMS.Size = New System.Drawing.Size(61, 4)
        '
        'SessionStrip
        '
        Me.SessionStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.SessionStrip.Location = New System.Drawing.Point(0, 389)
        Me.SessionStrip.Name = "SessionStrip"
        Me.SessionStrip.Size = New System.Drawing.Size(745, 22)
        Me.SessionStrip.SizingGrip = False
        Me.SessionStrip.TabIndex = 4
        Me.SessionStrip.Visible = False
        '
        'RollToolBar_R
        '
        Me.RollToolBar_R.AllowMerge = False
        Me.RollToolBar_R.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.RollToolBar_R.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RollToolBar_R.CanCustomize = False
        Me.RollToolBar_R.Controls.Add(Me.RibbonPanel1)
        Me.RollToolBar_R.Dock = System.Windows.Forms.DockStyle.Top
        Me.RollToolBar_R.ForeColor = System.Drawing.Color.Black
        Me.RollToolBar_R.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ROLLTOOLBAR_R_PROP_BUTTON, Me.ROLLTOOLBAR_R_CONTINUO_BUTTON, Me.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON, Me.ROLLTOOLBAR_R_INTERVALLO_BUTTON, Me.ROLLTOOLBAR_R_PAUSA_BUTTON, Me.ROLLTOOLBAR_R_LEGENDA_BUTTON, Me.ROLLTOOLBAR_R_ESCI_BUTTON, Me.ROLLTOOLBAR_R_ZOOM_IN_BUTTON, Me.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON, Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON, Me.ROLLTOOLBAR_R_GALLERYTAB})
        Me.RollToolBar_R.KeyTipsFont = New System.Drawing.Font("Tahoma", 7.0!)
        Me.RollToolBar_R.Location = New System.Drawing.Point(0, 0)
        Me.RollToolBar_R.Name = "RollToolBar_R"
        Me.RollToolBar_R.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.RollToolBar_R.Size = New System.Drawing.Size(745, 115)
        Me.RollToolBar_R.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2013
        Me.RollToolBar_R.SystemText.MaximizeRibbonText = "&Maximize the Ribbon"
        Me.RollToolBar_R.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon"
        Me.RollToolBar_R.SystemText.QatAddItemText = "&Add to Quick Access Toolbar"
        Me.RollToolBar_R.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>"
        Me.RollToolBar_R.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar..."
        Me.RollToolBar_R.SystemText.QatDialogAddButton = "&Add >>"
        Me.RollToolBar_R.SystemText.QatDialogCancelButton = "Cancel"
        Me.RollToolBar_R.SystemText.QatDialogCaption = "Customize Quick Access Toolbar"
        Me.RollToolBar_R.SystemText.QatDialogCategoriesLabel = "&Choose commands from:"
        Me.RollToolBar_R.SystemText.QatDialogOkButton = "OK"
        Me.RollToolBar_R.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon"
        Me.RollToolBar_R.SystemText.QatDialogRemoveButton = "&Remove"
        Me.RollToolBar_R.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon"
        Me.RollToolBar_R.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon"
        Me.RollToolBar_R.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar"
        Me.RollToolBar_R.TabGroupHeight = 14
        Me.RollToolBar_R.TabIndex = 5
        Me.RollToolBar_R.Visible = False
        '
        'RibbonPanel1
        '
        Me.RibbonPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2013
        Me.RibbonPanel1.Controls.Add(Me.GalleryRibbonBar)
        Me.RibbonPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonPanel1.Location = New System.Drawing.Point(0, 25)
        Me.RibbonPanel1.Name = "RibbonPanel1"
        Me.RibbonPanel1.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.RibbonPanel1.Size = New System.Drawing.Size(745, 87)
        '
        '
        '
        Me.RibbonPanel1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.RibbonPanel1.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.RibbonPanel1.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel1.TabIndex = 1
        '
        'GalleryRibbonBar
        '
        Me.GalleryRibbonBar.AutoOverflowEnabled = True
        '
        '
        '
        Me.GalleryRibbonBar.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.GalleryRibbonBar.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GalleryRibbonBar.ContainerControlProcessDialogKey = True
        Me.GalleryRibbonBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GalleryRibbonBar.DragDropSupport = True
        Me.GalleryRibbonBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SnapshotsGalleryContainer})
        Me.GalleryRibbonBar.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.GalleryRibbonBar.Location = New System.Drawing.Point(3, 0)
        Me.GalleryRibbonBar.Name = "GalleryRibbonBar"
        Me.GalleryRibbonBar.Size = New System.Drawing.Size(739, 84)
        Me.GalleryRibbonBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2013
        Me.GalleryRibbonBar.TabIndex = 0
        Me.GalleryRibbonBar.Text = "Gallery"
        '
        '
        '
        Me.GalleryRibbonBar.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.GalleryRibbonBar.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GalleryRibbonBar.TitleVisible = False
        '
        'SnapshotsGalleryContainer
        '
        '
        '
        '
        Me.SnapshotsGalleryContainer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.SnapshotsGalleryContainer.DefaultSize = New System.Drawing.Size(156, 100)
        Me.SnapshotsGalleryContainer.MinimumSize = New System.Drawing.Size(58, 58)
        Me.SnapshotsGalleryContainer.Name = "SnapshotsGalleryContainer"
        Me.SnapshotsGalleryContainer.StretchGallery = True
        '
        '
        '
        Me.SnapshotsGalleryContainer.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.SnapshotsGalleryContainer.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ROLLTOOLBAR_R_PROP_BUTTON
        '
        Me.ROLLTOOLBAR_R_PROP_BUTTON.Name = "ROLLTOOLBAR_R_PROP_BUTTON"
        Me.ROLLTOOLBAR_R_PROP_BUTTON.Text = "PROP"
        '
        'ROLLTOOLBAR_R_CONTINUO_BUTTON
        '
        Me.ROLLTOOLBAR_R_CONTINUO_BUTTON.Name = "ROLLTOOLBAR_R_CONTINUO_BUTTON"
        Me.ROLLTOOLBAR_R_CONTINUO_BUTTON.SubItemsExpandWidth = 14
        Me.ROLLTOOLBAR_R_CONTINUO_BUTTON.Text = "CONTINUO"
        Me.ROLLTOOLBAR_R_CONTINUO_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON
        '
        Me.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Name = "ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON"
        Me.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Text = "SINGOLO / MULTIPLO"
        '
        'ROLLTOOLBAR_R_INTERVALLO_BUTTON
        '
        Me.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Name = "ROLLTOOLBAR_R_INTERVALLO_BUTTON"
        Me.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Text = "INTERVALLO"
        Me.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_PAUSA_BUTTON
        '
        Me.ROLLTOOLBAR_R_PAUSA_BUTTON.Name = "ROLLTOOLBAR_R_PAUSA_BUTTON"
        Me.ROLLTOOLBAR_R_PAUSA_BUTTON.Text = "PAUSA"
        Me.ROLLTOOLBAR_R_PAUSA_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_LEGENDA_BUTTON
        '
        Me.ROLLTOOLBAR_R_LEGENDA_BUTTON.Name = "ROLLTOOLBAR_R_LEGENDA_BUTTON"
        Me.ROLLTOOLBAR_R_LEGENDA_BUTTON.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LegendDockModeTop, Me.LegendDockModeRight, Me.LegendDockModeBottom, Me.LegendDockModeLeft})
        Me.ROLLTOOLBAR_R_LEGENDA_BUTTON.Text = "Legend"
        '
        'LegendDockModeTop
        '
        Me.LegendDockModeTop.Checked = True
        Me.LegendDockModeTop.Name = "LegendDockModeTop"
        Me.LegendDockModeTop.Text = "T"
        '
        'LegendDockModeRight
        '
        Me.LegendDockModeRight.Name = "LegendDockModeRight"
        Me.LegendDockModeRight.Text = "R"
        '
        'LegendDockModeBottom
        '
        Me.LegendDockModeBottom.Name = "LegendDockModeBottom"
        Me.LegendDockModeBottom.Text = "B"
        '
        'LegendDockModeLeft
        '
        Me.LegendDockModeLeft.Name = "LegendDockModeLeft"
        Me.LegendDockModeLeft.Text = "L"
        '
        'ROLLTOOLBAR_R_ESCI_BUTTON
        '
        Me.ROLLTOOLBAR_R_ESCI_BUTTON.Name = "ROLLTOOLBAR_R_ESCI_BUTTON"
        Me.ROLLTOOLBAR_R_ESCI_BUTTON.Text = "ESCI"
        '
        'ROLLTOOLBAR_R_ZOOM_IN_BUTTON
        '
        Me.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Name = "ROLLTOOLBAR_R_ZOOM_IN_BUTTON"
        Me.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Text = "ZOOM_IN"
        Me.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_ZOOM_OUT_BUTTON
        '
        Me.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Name = "ROLLTOOLBAR_R_ZOOM_OUT_BUTTON"
        Me.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Text = "ZOOM_OUT"
        Me.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_SNAPSHOT_BUTTON
        '
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Image = Global.My.Resources.Resources.camera_16
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Name = "ROLLTOOLBAR_R_SNAPSHOT_BUTTON"
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Text = "SNAPSHOT"
        Me.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = False
        '
        'ROLLTOOLBAR_R_GALLERYTAB
        '
        Me.ROLLTOOLBAR_R_GALLERYTAB.Checked = True
        Me.ROLLTOOLBAR_R_GALLERYTAB.Name = "ROLLTOOLBAR_R_GALLERYTAB"
        Me.ROLLTOOLBAR_R_GALLERYTAB.Panel = Me.RibbonPanel1
        Me.ROLLTOOLBAR_R_GALLERYTAB.Text = "GALLERY"
        Me.ROLLTOOLBAR_R_GALLERYTAB.Visible = False
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Blue
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer)))
        '
        'StyleManager2
        '
        Me.StyleManager2.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2010Blue
        Me.StyleManager2.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer)))
        '
        'VScrollBarO
        '
        Me.VScrollBarO.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBarO.LargeChange = 1
        Me.VScrollBarO.Location = New System.Drawing.Point(728, 115)
        Me.VScrollBarO.Maximum = 1
        Me.VScrollBarO.Minimum = 1
        Me.VScrollBarO.Name = "VScrollBarO"
        Me.VScrollBarO.Size = New System.Drawing.Size(17, 274)
        Me.VScrollBarO.TabIndex = 6
        Me.VScrollBarO.Value = 1
        '
        'ToolTip1
        '
        Me.ToolTip1.ShowAlways = True
        '
        'ScreenContent
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Controls.Add(Me.VScrollBarO)
        Me.Controls.Add(Me.RollToolBar_R)
        Me.Controls.Add(Me.SessionStrip)
        Me.Name = "ScreenContent"
        Me.Size = New System.Drawing.Size(745, 411)
        Me.RollToolBar_R.ResumeLayout(False)
        Me.RollToolBar_R.PerformLayout()
        Me.RibbonPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ContextMS As Windows.Forms.ContextMenuStrip
    Friend WithEvents SessionStrip As Windows.Forms.StatusStrip
    Friend WithEvents RollToolBar_R As DevComponents.DotNetBar.RibbonControl
    Friend WithEvents StyleManager1 As DevComponents.DotNetBar.StyleManager
    Friend WithEvents ROLLTOOLBAR_R_CONTINUO_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents RibbonPanel1 As DevComponents.DotNetBar.RibbonPanel
    Friend WithEvents GalleryRibbonBar As DevComponents.DotNetBar.RibbonBar
    Friend WithEvents SnapshotsGalleryContainer As DevComponents.DotNetBar.GalleryContainer
    Friend WithEvents ROLLTOOLBAR_R_PROP_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_GALLERYTAB As DevComponents.DotNetBar.RibbonTabItem
    Friend WithEvents ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_INTERVALLO_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_PAUSA_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_ESCI_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_ZOOM_IN_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_ZOOM_OUT_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ROLLTOOLBAR_R_SNAPSHOT_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents StyleManager2 As DevComponents.DotNetBar.StyleManager
    Friend WithEvents VScrollBarO As VScrollBar
    Friend WithEvents ROLLTOOLBAR_R_LEGENDA_BUTTON As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LegendDockModeTop As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LegendDockModeRight As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LegendDockModeBottom As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LegendDockModeLeft As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ToolTip1 As ToolTip
End Class
End Namespace
