Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMDI
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMDI))
        Me.EndTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.SBL_PROFILE = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_IP = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_SAMPLINGRATE = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_COMUNICAZIONE_POT = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_IDWARNING = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CheckLearn = New System.Windows.Forms.ToolStripButton()
        Me.Engine = New System.Windows.Forms.ToolStripButton()
        Me.SBL_Message = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pazienza = New System.Windows.Forms.ToolStripProgressBar()
        Me.SerialPortPot = New System.IO.Ports.SerialPort(Me.components)
        Me.ImageListTab = New System.Windows.Forms.ImageList(Me.components)
        Me.DataListBackgroundReader = New System.ComponentModel.BackgroundWorker()
        Me.SBL_LogGeneraleInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_LogInfoSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SBL_LogManualeInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FixedScreensContainer = New System.Windows.Forms.Panel()
        Me.FixedAreaRadialMenu = New DevComponents.DotNetBar.RadialMenu()
        Me.LogFixedAreaCommand = New DevComponents.DotNetBar.RadialMenuItem()
        Me.LogFixedAreaStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.SBL_LogFixedAreaInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_LogFixedAreaAutoIco = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FixedScreensExpandableSplitter = New DevComponents.DotNetBar.ExpandableSplitter()
        Me.LogStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.SBL_LogAutoIco = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBL_LogManRec = New System.Windows.Forms.ToolStripButton()
        Me.PagesTabStrip = New DevComponents.DotNetBar.SuperTabStrip()
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer2 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer3 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer4 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer5 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer6 = New DevComponents.DotNetBar.ItemContainer()
        Me.MainBarLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DisplayList = New System.Windows.Forms.ToolStripButton()
        Me.WindowListMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.space12 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.space22 = New System.Windows.Forms.ToolStripSeparator()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AlarmCommand = New System.Windows.Forms.ToolStripButton()
        Me.AlarmSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.LogF3Command = New System.Windows.Forms.ToolStripButton()
        Me.LogManMainCommand = New System.Windows.Forms.ToolStripButton()
        Me.WriteReadablePageCommand = New System.Windows.Forms.ToolStripButton()
        Me.WriteReadableXLSPageCommand = New System.Windows.Forms.ToolStripButton()
        Me.StoreCommand = New System.Windows.Forms.ToolStripButton()
        Me.LogSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PotCommand = New System.Windows.Forms.ToolStripButton()
        Me.PotSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Immaginericerca2 = New System.Windows.Forms.ToolStripLabel()
        Me.Testoricerca = New System.Windows.Forms.ToolStripTextBox()
        Me.debugbutton = New System.Windows.Forms.ToolStripButton()
        Me.CommonToolStrip = New System.Windows.Forms.ToolStrip()
        Me.SettingsMenu2 = New System.Windows.Forms.ToolStripButton()
        Me.AboutM = New System.Windows.Forms.ToolStripButton()
        Me.LineToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CommunicationLine = New System.Windows.Forms.ToolStripButton()
        Me.CommunicationLine_pro = New System.Windows.Forms.ToolStripProgressBar()
        Me.SuperTooltip1 = New DevComponents.DotNetBar.SuperTooltip()
        Me.MainStatusStrip.SuspendLayout()
        Me.FixedScreensContainer.SuspendLayout()
        Me.LogFixedAreaStatusStrip.SuspendLayout()
        Me.LogStatusStrip.SuspendLayout()
        CType(Me.PagesTabStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainBarLayout.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.CommonToolStrip.SuspendLayout()
        Me.LineToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'EndTimer
        '
        Me.EndTimer.Interval = 500
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.BackColor = System.Drawing.Color.White
        Me.MainStatusStrip.ForeColor = System.Drawing.Color.Black
        Me.MainStatusStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBL_PROFILE, Me.SBL_IP, Me.SBL_SAMPLINGRATE, Me.SBL_COMUNICAZIONE_POT, Me.SBL_IDWARNING, Me.CheckLearn, Me.Engine, Me.SBL_Message, Me.pazienza})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 562)
        Me.MainStatusStrip.Name = "MainStatusStrip"
        Me.MainStatusStrip.ShowItemToolTips = True
        Me.MainStatusStrip.Size = New System.Drawing.Size(784, 22)
        Me.MainStatusStrip.TabIndex = 6
        '
        'SBL_PROFILE
        '
        Me.SBL_PROFILE.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.SBL_PROFILE.Name = "SBL_PROFILE"
        Me.SBL_PROFILE.Size = New System.Drawing.Size(18, 19)
        Me.SBL_PROFILE.Text = "p"
        Me.SBL_PROFILE.Visible = False
        '
        'SBL_IP
        '
        Me.SBL_IP.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.SBL_IP.Name = "SBL_IP"
        Me.SBL_IP.Size = New System.Drawing.Size(17, 19)
        Me.SBL_IP.Text = "1"
        Me.SBL_IP.Visible = False
        '
        'SBL_SAMPLINGRATE
        '
        Me.SBL_SAMPLINGRATE.Name = "SBL_SAMPLINGRATE"
        Me.SBL_SAMPLINGRATE.Size = New System.Drawing.Size(16, 19)
        Me.SBL_SAMPLINGRATE.Text = "sr"
        Me.SBL_SAMPLINGRATE.Visible = False
        '
        'SBL_COMUNICAZIONE_POT
        '
        Me.SBL_COMUNICAZIONE_POT.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.SBL_COMUNICAZIONE_POT.Name = "SBL_COMUNICAZIONE_POT"
        Me.SBL_COMUNICAZIONE_POT.Size = New System.Drawing.Size(17, 19)
        Me.SBL_COMUNICAZIONE_POT.Text = "c"
        Me.SBL_COMUNICAZIONE_POT.Visible = False
        '
        'SBL_IDWARNING
        '
        Me.SBL_IDWARNING.BackColor = System.Drawing.Color.Red
        Me.SBL_IDWARNING.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.SBL_IDWARNING.DoubleClickEnabled = True
        Me.SBL_IDWARNING.Name = "SBL_IDWARNING"
        Me.SBL_IDWARNING.Size = New System.Drawing.Size(20, 19)
        Me.SBL_IDWARNING.Text = "w"
        Me.SBL_IDWARNING.Visible = False
        '
        'CheckLearn
        '
        Me.CheckLearn.Image = CType(resources.GetObject("CheckLearn.Image"), System.Drawing.Image)
        Me.CheckLearn.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CheckLearn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CheckLearn.Name = "CheckLearn"
        Me.CheckLearn.Size = New System.Drawing.Size(23, 22)
        Me.CheckLearn.Visible = False
        '
        'Engine
        '
        Me.Engine.Image = Global.My.Resources.Resources.Engine_Off
        Me.Engine.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Engine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Engine.Name = "Engine"
        Me.Engine.Size = New System.Drawing.Size(23, 22)
        Me.Engine.Visible = False
        '
        'SBL_Message
        '
        Me.SBL_Message.BackColor = System.Drawing.Color.Yellow
        Me.SBL_Message.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.SBL_Message.Name = "SBL_Message"
        Me.SBL_Message.Size = New System.Drawing.Size(22, 19)
        Me.SBL_Message.Text = "m"
        Me.SBL_Message.Visible = False
        '
        'pazienza
        '
        Me.pazienza.Name = "pazienza"
        Me.pazienza.Size = New System.Drawing.Size(100, 18)
        Me.pazienza.Visible = False
        '
        'ImageListTab
        '
        Me.ImageListTab.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListTab.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListTab.TransparentColor = System.Drawing.Color.Transparent
        '
        'DataListBackgroundReader
        '
        Me.DataListBackgroundReader.WorkerSupportsCancellation = True
        '
        'SBL_LogGeneraleInfo
        '
        Me.SBL_LogGeneraleInfo.Name = "SBL_LogGeneraleInfo"
        Me.SBL_LogGeneraleInfo.Size = New System.Drawing.Size(21, 18)
        Me.SBL_LogGeneraleInfo.Text = "GL"
        Me.SBL_LogGeneraleInfo.Visible = False
        '
        'SBL_LogInfoSeparator
        '
        Me.SBL_LogInfoSeparator.Name = "SBL_LogInfoSeparator"
        Me.SBL_LogInfoSeparator.Size = New System.Drawing.Size(6, 23)
        '
        'SBL_LogManualeInfo
        '
        Me.SBL_LogManualeInfo.Name = "SBL_LogManualeInfo"
        Me.SBL_LogManualeInfo.Size = New System.Drawing.Size(24, 18)
        Me.SBL_LogManualeInfo.Text = "ML"
        Me.SBL_LogManualeInfo.Visible = False
        '
        'FixedScreensContainer
        '
        Me.FixedScreensContainer.BackColor = System.Drawing.Color.Transparent
        Me.FixedScreensContainer.Controls.Add(Me.FixedAreaRadialMenu)
        Me.FixedScreensContainer.Controls.Add(Me.LogFixedAreaStatusStrip)
        Me.FixedScreensContainer.Dock = System.Windows.Forms.DockStyle.Right
        Me.FixedScreensContainer.Location = New System.Drawing.Point(684, 36)
        Me.FixedScreensContainer.Name = "FixedScreensContainer"
        Me.FixedScreensContainer.Size = New System.Drawing.Size(100, 526)
        Me.FixedScreensContainer.TabIndex = 92
        Me.FixedScreensContainer.Visible = False
        '
        'FixedAreaRadialMenu
        '
        Me.FixedAreaRadialMenu.Colors.RadialMenuItemDisabledForeground = System.Drawing.Color.Empty
        Me.FixedAreaRadialMenu.ForeColor = System.Drawing.Color.Black
        Me.FixedAreaRadialMenu.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LogFixedAreaCommand})
        Me.FixedAreaRadialMenu.Location = New System.Drawing.Point(0, 0)
        Me.FixedAreaRadialMenu.Margin = New System.Windows.Forms.Padding(0)
        Me.FixedAreaRadialMenu.Name = "FixedAreaRadialMenu"
        Me.FixedAreaRadialMenu.Size = New System.Drawing.Size(20, 20)
        Me.FixedAreaRadialMenu.Symbol = ChrW(&HF102)
        Me.FixedAreaRadialMenu.SymbolSize = 13.0!
        Me.FixedAreaRadialMenu.TabIndex = 75
        '
        'LogFixedAreaCommand
        '
        Me.LogFixedAreaCommand.Image = Global.My.Resources.Resources.ClockStill
        Me.LogFixedAreaCommand.Name = "LogFixedAreaCommand"
        '
        'LogFixedAreaStatusStrip
        '
        Me.LogFixedAreaStatusStrip.BackColor = System.Drawing.SystemColors.Control
        Me.LogFixedAreaStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBL_LogFixedAreaInfo, Me.SBL_LogFixedAreaAutoIco})
        Me.LogFixedAreaStatusStrip.Location = New System.Drawing.Point(0, 78)
        Me.LogFixedAreaStatusStrip.Name = "LogFixedAreaStatusStrip"
        Me.LogFixedAreaStatusStrip.Size = New System.Drawing.Size(737, 22)
        Me.LogFixedAreaStatusStrip.SizingGrip = False
        Me.LogFixedAreaStatusStrip.TabIndex = 72
        Me.LogFixedAreaStatusStrip.Text = "StatusStrip2"
        Me.LogFixedAreaStatusStrip.Visible = False
        '
        'SBL_LogFixedAreaInfo
        '
        Me.SBL_LogFixedAreaInfo.Name = "SBL_LogFixedAreaInfo"
        Me.SBL_LogFixedAreaInfo.Size = New System.Drawing.Size(21, 17)
        Me.SBL_LogFixedAreaInfo.Text = "GL"
        Me.SBL_LogFixedAreaInfo.Visible = False
        '
        'SBL_LogFixedAreaAutoIco
        '
        Me.SBL_LogFixedAreaAutoIco.Image = Global.My.Resources.Resources.pause_16
        Me.SBL_LogFixedAreaAutoIco.Name = "SBL_LogFixedAreaAutoIco"
        Me.SBL_LogFixedAreaAutoIco.Size = New System.Drawing.Size(16, 17)
        '
        'FixedScreensExpandableSplitter
        '
        Me.FixedScreensExpandableSplitter.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FixedScreensExpandableSplitter.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.FixedScreensExpandableSplitter.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.FixedScreensExpandableSplitter.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.FixedScreensExpandableSplitter.Dock = System.Windows.Forms.DockStyle.Right
        Me.FixedScreensExpandableSplitter.ExpandableControl = Me.FixedScreensContainer
        Me.FixedScreensExpandableSplitter.Expanded = False
        Me.FixedScreensExpandableSplitter.ExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.FixedScreensExpandableSplitter.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.FixedScreensExpandableSplitter.ExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FixedScreensExpandableSplitter.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.FixedScreensExpandableSplitter.ForeColor = System.Drawing.Color.Black
        Me.FixedScreensExpandableSplitter.GripDarkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FixedScreensExpandableSplitter.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.FixedScreensExpandableSplitter.GripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FixedScreensExpandableSplitter.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.FixedScreensExpandableSplitter.HotBackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
        Me.FixedScreensExpandableSplitter.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground
        Me.FixedScreensExpandableSplitter.HotExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.FixedScreensExpandableSplitter.HotExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.FixedScreensExpandableSplitter.HotGripDarkColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.FixedScreensExpandableSplitter.HotGripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.FixedScreensExpandableSplitter.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.FixedScreensExpandableSplitter.Location = New System.Drawing.Point(777, 36)
        Me.FixedScreensExpandableSplitter.Name = "FixedScreensExpandableSplitter"
        Me.FixedScreensExpandableSplitter.Size = New System.Drawing.Size(7, 526)
        Me.FixedScreensExpandableSplitter.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
        Me.FixedScreensExpandableSplitter.TabIndex = 90
        Me.FixedScreensExpandableSplitter.TabStop = False
        '
        'LogStatusStrip
        '
        Me.LogStatusStrip.BackColor = System.Drawing.SystemColors.Control
        Me.LogStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBL_LogGeneraleInfo, Me.SBL_LogAutoIco, Me.SBL_LogInfoSeparator, Me.SBL_LogManualeInfo, Me.SBL_LogManRec})
        Me.LogStatusStrip.Location = New System.Drawing.Point(0, 539)
        Me.LogStatusStrip.Name = "LogStatusStrip"
        Me.LogStatusStrip.Size = New System.Drawing.Size(777, 23)
        Me.LogStatusStrip.SizingGrip = False
        Me.LogStatusStrip.TabIndex = 71
        Me.LogStatusStrip.Text = "StatusStrip2"
        Me.LogStatusStrip.Visible = False
        '
        'SBL_LogAutoIco
        '
        Me.SBL_LogAutoIco.Image = Global.My.Resources.Resources.pause_16
        Me.SBL_LogAutoIco.Name = "SBL_LogAutoIco"
        Me.SBL_LogAutoIco.Size = New System.Drawing.Size(16, 18)
        '
        'SBL_LogManRec
        '
        Me.SBL_LogManRec.Image = Global.My.Resources.Resources.record
        Me.SBL_LogManRec.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SBL_LogManRec.Name = "SBL_LogManRec"
        Me.SBL_LogManRec.Size = New System.Drawing.Size(23, 21)
        Me.SBL_LogManRec.Tag = "RECORDSINGLEROW"
        Me.SBL_LogManRec.Visible = False
        '
        'PagesTabStrip
        '
        Me.PagesTabStrip.AutoSelectAttachedControl = False
        Me.PagesTabStrip.BackColor = System.Drawing.Color.White
        Me.PagesTabStrip.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PagesTabStrip.CloseButtonOnTabsVisible = True
        Me.PagesTabStrip.ContainerControlProcessDialogKey = True
        Me.PagesTabStrip.ControlBox.CloseBox.Name = ""
        '
        '
        '
        Me.PagesTabStrip.ControlBox.MenuBox.Name = ""
        Me.PagesTabStrip.ControlBox.Name = ""
        Me.PagesTabStrip.ControlBox.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.PagesTabStrip.ControlBox.MenuBox, Me.PagesTabStrip.ControlBox.CloseBox})
        Me.PagesTabStrip.Dock = System.Windows.Forms.DockStyle.Top
        Me.PagesTabStrip.ForeColor = System.Drawing.Color.Black
        Me.PagesTabStrip.Location = New System.Drawing.Point(0, 26)
        Me.PagesTabStrip.Name = "PagesTabStrip"
        Me.PagesTabStrip.ReorderTabsEnabled = True
        Me.PagesTabStrip.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.PagesTabStrip.SelectedTabIndex = -1
        Me.PagesTabStrip.Size = New System.Drawing.Size(784, 10)
        Me.PagesTabStrip.TabCloseButtonHot = Nothing
        Me.PagesTabStrip.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PagesTabStrip.TabIndex = 83
        Me.PagesTabStrip.Text = "sts"
        '
        'ItemContainer1
        '
        Me.ItemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer1.Name = "ItemContainer1"
        Me.ItemContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer2
        '
        Me.ItemContainer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer2.Name = "ItemContainer2"
        Me.ItemContainer2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer3
        '
        Me.ItemContainer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer3.Name = "ItemContainer3"
        Me.ItemContainer3.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer3.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer4
        '
        Me.ItemContainer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer4.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer4.Name = "ItemContainer4"
        Me.ItemContainer4.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer4.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer5
        '
        Me.ItemContainer5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer5.Name = "ItemContainer5"
        Me.ItemContainer5.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer5.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer6
        '
        Me.ItemContainer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer6.Name = "ItemContainer6"
        Me.ItemContainer6.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer6.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'MainBarLayout
        '
        Me.MainBarLayout.BackColor = System.Drawing.Color.White
        Me.MainBarLayout.ColumnCount = 3
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.MainBarLayout.Controls.Add(Me.MainToolStrip, 0, 0)
        Me.MainBarLayout.Controls.Add(Me.CommonToolStrip, 2, 0)
        Me.MainBarLayout.Controls.Add(Me.LineToolStrip, 1, 0)
        Me.MainBarLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainBarLayout.ForeColor = System.Drawing.Color.Black
        Me.MainBarLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainBarLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MainBarLayout.Name = "MainBarLayout"
        Me.MainBarLayout.RowCount = 1
        Me.MainBarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.Size = New System.Drawing.Size(784, 26)
        Me.MainBarLayout.TabIndex = 101
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Enabled = False
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(28, 28)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.DisplayList, Me.WindowListMenu, Me.FirstSeparator, Me.AlarmCommand, Me.AlarmSeparator, Me.LogF3Command, Me.LogManMainCommand, Me.WriteReadablePageCommand, Me.WriteReadableXLSPageCommand, Me.StoreCommand, Me.LogSeparator, Me.PotCommand, Me.PotSeparator, Me.Immaginericerca2, Me.Testoricerca, Me.debugbutton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(672, 25)
        Me.MainToolStrip.TabIndex = 1
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator1.Visible = False
        '
        'DisplayList
        '
        Me.DisplayList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DisplayList.Image = Global.My.Resources.Resources.openHS
        Me.DisplayList.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DisplayList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DisplayList.Name = "DisplayList"
        Me.DisplayList.Size = New System.Drawing.Size(23, 22)
        Me.DisplayList.Text = "ToolStripButton1"
        '
        'WindowListMenu
        '
        Me.WindowListMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.WindowListMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeToolStripMenuItem, Me.HorizontalToolStripMenuItem, Me.VerticalToolStripMenuItem, Me.space12, Me.CloseAllToolStripMenuItem, Me.space22})
        Me.WindowListMenu.Image = Global.My.Resources.Resources.arrange_layers_stack
        Me.WindowListMenu.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.WindowListMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.WindowListMenu.Name = "WindowListMenu"
        Me.WindowListMenu.Size = New System.Drawing.Size(29, 22)
        '
        'CascadeToolStripMenuItem
        '
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.CascadeToolStripMenuItem.Text = "Cascade"
        '
        'HorizontalToolStripMenuItem
        '
        Me.HorizontalToolStripMenuItem.Name = "HorizontalToolStripMenuItem"
        Me.HorizontalToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.HorizontalToolStripMenuItem.Text = "Horizontal"
        '
        'VerticalToolStripMenuItem
        '
        Me.VerticalToolStripMenuItem.Name = "VerticalToolStripMenuItem"
        Me.VerticalToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.VerticalToolStripMenuItem.Text = "Vertical"
        '
        'space12
        '
        Me.space12.Name = "space12"
        Me.space12.Size = New System.Drawing.Size(126, 6)
        '
        'CloseAllToolStripMenuItem
        '
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.CloseAllToolStripMenuItem.Text = "Close all"
        '
        'space22
        '
        Me.space22.Name = "space22"
        Me.space22.Size = New System.Drawing.Size(126, 6)
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "FirstSeparator"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'AlarmCommand
        '
        Me.AlarmCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlarmCommand.Enabled = False
        Me.AlarmCommand.Image = Global.My.Resources.Resources.blue_light
        Me.AlarmCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AlarmCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AlarmCommand.Name = "AlarmCommand"
        Me.AlarmCommand.Size = New System.Drawing.Size(23, 22)
        Me.AlarmCommand.Text = "Alarm"
        Me.AlarmCommand.Visible = False
        '
        'AlarmSeparator
        '
        Me.AlarmSeparator.Name = "AlarmSeparator"
        Me.AlarmSeparator.Size = New System.Drawing.Size(6, 25)
        Me.AlarmSeparator.Visible = False
        '
        'LogF3Command
        '
        Me.LogF3Command.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LogF3Command.Image = Global.My.Resources.Resources.c16c_cronometro16_16
        Me.LogF3Command.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LogF3Command.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LogF3Command.Name = "LogF3Command"
        Me.LogF3Command.Size = New System.Drawing.Size(23, 22)
        Me.LogF3Command.Visible = False
        '
        'LogManMainCommand
        '
        Me.LogManMainCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LogManMainCommand.Image = Global.My.Resources.Resources.fotogrammi2
        Me.LogManMainCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LogManMainCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LogManMainCommand.Name = "LogManMainCommand"
        Me.LogManMainCommand.Size = New System.Drawing.Size(23, 22)
        Me.LogManMainCommand.Visible = False
        '
        'WriteReadablePageCommand
        '
        Me.WriteReadablePageCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.WriteReadablePageCommand.Image = Global.My.Resources.Resources.page
        Me.WriteReadablePageCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.WriteReadablePageCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.WriteReadablePageCommand.Name = "WriteReadablePageCommand"
        Me.WriteReadablePageCommand.Size = New System.Drawing.Size(23, 22)
        Me.WriteReadablePageCommand.Visible = False
        '
        'WriteReadableXLSPageCommand
        '
        Me.WriteReadableXLSPageCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.WriteReadableXLSPageCommand.Image = Global.My.Resources.Resources.MsExcel
        Me.WriteReadableXLSPageCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.WriteReadableXLSPageCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.WriteReadableXLSPageCommand.Name = "WriteReadableXLSPageCommand"
        Me.WriteReadableXLSPageCommand.Size = New System.Drawing.Size(23, 22)
        Me.WriteReadableXLSPageCommand.Visible = False
        '
        'StoreCommand
        '
        Me.StoreCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.StoreCommand.Image = Global.My.Resources.Resources.record
        Me.StoreCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StoreCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StoreCommand.Name = "StoreCommand"
        Me.StoreCommand.Size = New System.Drawing.Size(23, 22)
        Me.StoreCommand.Visible = False
        '
        'LogSeparator
        '
        Me.LogSeparator.Name = "LogSeparator"
        Me.LogSeparator.Size = New System.Drawing.Size(6, 25)
        Me.LogSeparator.Visible = False
        '
        'PotCommand
        '
        Me.PotCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PotCommand.Image = Global.My.Resources.Resources.lock_R
        Me.PotCommand.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PotCommand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PotCommand.Name = "PotCommand"
        Me.PotCommand.Size = New System.Drawing.Size(23, 22)
        Me.PotCommand.Text = "ToolStripButton1"
        Me.PotCommand.Visible = False
        '
        'PotSeparator
        '
        Me.PotSeparator.Name = "PotSeparator"
        Me.PotSeparator.Size = New System.Drawing.Size(6, 25)
        Me.PotSeparator.Visible = False
        '
        'Immaginericerca2
        '
        Me.Immaginericerca2.Image = Global.My.Resources.Resources.find_1196_16
        Me.Immaginericerca2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Immaginericerca2.Name = "Immaginericerca2"
        Me.Immaginericerca2.Size = New System.Drawing.Size(16, 22)
        '
        'Testoricerca
        '
        Me.Testoricerca.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Testoricerca.Name = "Testoricerca"
        Me.Testoricerca.Size = New System.Drawing.Size(250, 25)
        '
        'debugbutton
        '
        Me.debugbutton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.debugbutton.Image = CType(resources.GetObject("debugbutton.Image"), System.Drawing.Image)
        Me.debugbutton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.debugbutton.Name = "debugbutton"
        Me.debugbutton.Size = New System.Drawing.Size(45, 22)
        Me.debugbutton.Text = "debug"
        Me.debugbutton.Visible = False
        '
        'CommonToolStrip
        '
        Me.CommonToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CommonToolStrip.ImageScalingSize = New System.Drawing.Size(28, 28)
        Me.CommonToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsMenu2, Me.AboutM})
        Me.CommonToolStrip.Location = New System.Drawing.Point(728, 0)
        Me.CommonToolStrip.Name = "CommonToolStrip"
        Me.CommonToolStrip.Size = New System.Drawing.Size(56, 25)
        Me.CommonToolStrip.TabIndex = 5
        Me.CommonToolStrip.Text = "ToolStrip1"
        '
        'SettingsMenu2
        '
        Me.SettingsMenu2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SettingsMenu2.Image = Global.My.Resources.Resources.gear_16
        Me.SettingsMenu2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SettingsMenu2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SettingsMenu2.Name = "SettingsMenu2"
        Me.SettingsMenu2.Size = New System.Drawing.Size(23, 22)
        '
        'AboutM
        '
        Me.AboutM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AboutM.Image = Global.My.Resources.Resources.info
        Me.AboutM.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AboutM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AboutM.Name = "AboutM"
        Me.AboutM.Size = New System.Drawing.Size(23, 22)
        Me.AboutM.Text = "ToolStripButton1"
        '
        'LineToolStrip
        '
        Me.LineToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.LineToolStrip.ImageScalingSize = New System.Drawing.Size(28, 28)
        Me.LineToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CommunicationLine, Me.CommunicationLine_pro})
        Me.LineToolStrip.Location = New System.Drawing.Point(672, 0)
        Me.LineToolStrip.Name = "LineToolStrip"
        Me.LineToolStrip.Size = New System.Drawing.Size(56, 25)
        Me.LineToolStrip.TabIndex = 6
        '
        'CommunicationLine
        '
        Me.CommunicationLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CommunicationLine.Image = Global.My.Resources.Resources.i16c_semafororosso16_161
        Me.CommunicationLine.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CommunicationLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CommunicationLine.Name = "CommunicationLine"
        Me.CommunicationLine.Size = New System.Drawing.Size(23, 22)
        '
        'CommunicationLine_pro
        '
        Me.CommunicationLine_pro.AutoSize = False
        Me.CommunicationLine_pro.BackColor = System.Drawing.Color.IndianRed
        Me.CommunicationLine_pro.ForeColor = System.Drawing.Color.LightGreen
        Me.CommunicationLine_pro.Maximum = 1
        Me.CommunicationLine_pro.Name = "CommunicationLine_pro"
        Me.CommunicationLine_pro.Size = New System.Drawing.Size(20, 16)
        Me.CommunicationLine_pro.Step = 1
        Me.CommunicationLine_pro.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.CommunicationLine_pro.Visible = False
        '
        'SuperTooltip1
        '
        Me.SuperTooltip1.DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.Office2003)
        Me.SuperTooltip1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        '
        'frmMDI
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.Controls.Add(Me.LogStatusStrip)
        Me.Controls.Add(Me.FixedScreensExpandableSplitter)
        Me.Controls.Add(Me.FixedScreensContainer)
        Me.Controls.Add(Me.PagesTabStrip)
        Me.Controls.Add(Me.MainBarLayout)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Enabled = False
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(450, 120)
        Me.Name = "frmMDI"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRISATIX Displays"
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.FixedScreensContainer.ResumeLayout(False)
        Me.FixedScreensContainer.PerformLayout()
        Me.LogFixedAreaStatusStrip.ResumeLayout(False)
        Me.LogFixedAreaStatusStrip.PerformLayout()
        Me.LogStatusStrip.ResumeLayout(False)
        Me.LogStatusStrip.PerformLayout()
        CType(Me.PagesTabStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainBarLayout.ResumeLayout(False)
        Me.MainBarLayout.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.CommonToolStrip.ResumeLayout(False)
        Me.CommonToolStrip.PerformLayout()
        Me.LineToolStrip.ResumeLayout(False)
        Me.LineToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EndTimer As System.Windows.Forms.Timer
    Friend WithEvents CheckLearn As System.Windows.Forms.ToolStripButton
    Friend WithEvents Engine As System.Windows.Forms.ToolStripButton
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents SBL_PROFILE As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBL_IP As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBL_COMUNICAZIONE_POT As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SerialPortPot As System.IO.Ports.SerialPort
    Friend WithEvents SBL_Message As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pazienza As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ImageListTab As System.Windows.Forms.ImageList
    Friend WithEvents DataListBackgroundReader As System.ComponentModel.BackgroundWorker
    Friend WithEvents SBL_IDWARNING As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LogStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents SBL_LogGeneraleInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBL_LogInfoSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SBL_LogManualeInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBL_LogManRec As System.Windows.Forms.ToolStripButton
    Friend WithEvents FixedScreensExpandableSplitter As DevComponents.DotNetBar.ExpandableSplitter
    Public WithEvents PagesTabStrip As DevComponents.DotNetBar.SuperTabStrip
    Friend WithEvents SBL_LogAutoIco As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FixedScreensContainer As System.Windows.Forms.Panel
    Friend WithEvents LogFixedAreaStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents SBL_LogFixedAreaInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBL_LogFixedAreaAutoIco As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FixedAreaRadialMenu As DevComponents.DotNetBar.RadialMenu
    Friend WithEvents LogFixedAreaCommand As DevComponents.DotNetBar.RadialMenuItem
    Friend WithEvents SBL_SAMPLINGRATE As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ItemContainer1 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer2 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer3 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer4 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer5 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer6 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents MainBarLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents CommonToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DisplayList As System.Windows.Forms.ToolStripButton
    Friend WithEvents WindowListMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents space12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents space22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LogF3Command As System.Windows.Forms.ToolStripButton
    Friend WithEvents LogManMainCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents WriteReadablePageCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents WriteReadableXLSPageCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents StoreCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents LogSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PotCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents PotSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Immaginericerca2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Testoricerca As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents SettingsMenu2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AboutM As System.Windows.Forms.ToolStripButton
    Friend WithEvents LineToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AlarmCommand As System.Windows.Forms.ToolStripButton
    Friend WithEvents AlarmSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CommunicationLine_pro As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents CommunicationLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents debugbutton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip

End Class
End Namespace
