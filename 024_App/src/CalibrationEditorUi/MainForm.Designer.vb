Namespace CalibrationEditorUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents MainTime As System.Windows.Forms.Timer
    Public WithEvents EndTimer As System.Windows.Forms.Timer
    Public WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Public WithEvents FiledialogFont As System.Windows.Forms.FontDialog
    Public WithEvents FiledialogSave As System.Windows.Forms.SaveFileDialog
    Public WithEvents FiledialogOpen As System.Windows.Forms.OpenFileDialog
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MainTime = New System.Windows.Forms.Timer(Me.components)
        Me.EndTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me._StatusBar_Panel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._StatusBar_Panel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Progresso = New System.Windows.Forms.ToolStripProgressBar()
        Me.FiledialogFont = New System.Windows.Forms.FontDialog()
        Me.FiledialogSave = New System.Windows.Forms.SaveFileDialog()
        Me.FiledialogOpen = New System.Windows.Forms.OpenFileDialog()
        Me.CalibSplitter = New System.Windows.Forms.SplitContainer()
        Me.CalibTab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ContainerSContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.Start1 = New DalmeTra.Start()
        Me.SuperMainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainBarLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.mapmanagermenu2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.Newmapenginemenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.newmapsetupmenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.newmaplearnmenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeletemapSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.deletemapmenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.viewmenu2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.view_controlcontainter = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.alternatetreearrayviewmenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.viewoptionsmenu2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Compare2 = New System.Windows.Forms.ToolStripButton()
        Me.CommunicationToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Line = New System.Windows.Forms.ToolStripButton()
        Me.CommonToolStrip = New System.Windows.Forms.ToolStrip()
        Me.settingsmenu = New System.Windows.Forms.ToolStripButton()
        Me.aboutmenu2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatusBar.SuspendLayout()
        CType(Me.CalibSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CalibSplitter.SuspendLayout()
        Me.CalibTab.SuspendLayout()
        Me.ContainerSContainer.SuspendLayout()
        Me.SuperMainLayout.SuspendLayout()
        Me.MainBarLayout.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.CommunicationToolStrip.SuspendLayout()
        Me.CommonToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainTime
        '
        Me.MainTime.Interval = 60
        '
        'EndTimer
        '
        Me.EndTimer.Interval = 250
        '
        'StatusBar
        '
        Me.StatusBar.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._StatusBar_Panel1, Me._StatusBar_Panel2, Me._StatusBar_Panel3, Me._StatusBar_Panel4, Me._StatusBar_Panel5, Me._StatusBar_Panel6, Me.Progresso})
        Me.StatusBar.Location = New System.Drawing.Point(0, 562)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(784, 22)
        Me.StatusBar.TabIndex = 0
        '
        '_StatusBar_Panel1
        '
        Me._StatusBar_Panel1.Name = "_StatusBar_Panel1"
        Me._StatusBar_Panel1.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel1.Visible = False
        '
        '_StatusBar_Panel2
        '
        Me._StatusBar_Panel2.Name = "_StatusBar_Panel2"
        Me._StatusBar_Panel2.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel2.Visible = False
        '
        '_StatusBar_Panel3
        '
        Me._StatusBar_Panel3.Name = "_StatusBar_Panel3"
        Me._StatusBar_Panel3.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel3.Visible = False
        '
        '_StatusBar_Panel4
        '
        Me._StatusBar_Panel4.Name = "_StatusBar_Panel4"
        Me._StatusBar_Panel4.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel4.Visible = False
        '
        '_StatusBar_Panel5
        '
        Me._StatusBar_Panel5.Name = "_StatusBar_Panel5"
        Me._StatusBar_Panel5.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel5.Visible = False
        '
        '_StatusBar_Panel6
        '
        Me._StatusBar_Panel6.Name = "_StatusBar_Panel6"
        Me._StatusBar_Panel6.Size = New System.Drawing.Size(0, 17)
        Me._StatusBar_Panel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._StatusBar_Panel6.Visible = False
        '
        'Progresso
        '
        Me.Progresso.Name = "Progresso"
        Me.Progresso.Size = New System.Drawing.Size(100, 16)
        Me.Progresso.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Progresso.Visible = False
        '
        'CalibSplitter
        '
        Me.CalibSplitter.BackColor = System.Drawing.Color.Transparent
        Me.CalibSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibSplitter.Location = New System.Drawing.Point(3, 179)
        Me.CalibSplitter.Name = "CalibSplitter"
        Me.CalibSplitter.Panel2Collapsed = True
        Me.CalibSplitter.Size = New System.Drawing.Size(772, 170)
        Me.CalibSplitter.SplitterDistance = 214
        Me.CalibSplitter.TabIndex = 72
        '
        'CalibTab
        '
        Me.CalibTab.Controls.Add(Me.TabPage1)
        Me.CalibTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibTab.Location = New System.Drawing.Point(0, 0)
        Me.CalibTab.Margin = New System.Windows.Forms.Padding(0)
        Me.CalibTab.Name = "CalibTab"
        Me.CalibTab.SelectedIndex = 0
        Me.CalibTab.Size = New System.Drawing.Size(778, 176)
        Me.CalibTab.TabIndex = 73
        Me.CalibTab.Visible = False
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(770, 150)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ContainerSContainer
        '
        Me.ContainerSContainer.ColumnCount = 1
        Me.ContainerSContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContainerSContainer.Controls.Add(Me.CalibTab, 0, 0)
        Me.ContainerSContainer.Controls.Add(Me.CalibSplitter, 0, 1)
        Me.ContainerSContainer.Controls.Add(Me.Start1, 0, 2)
        Me.ContainerSContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContainerSContainer.Location = New System.Drawing.Point(3, 29)
        Me.ContainerSContainer.Name = "ContainerSContainer"
        Me.ContainerSContainer.RowCount = 3
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ContainerSContainer.Size = New System.Drawing.Size(778, 530)
        Me.ContainerSContainer.TabIndex = 74
        '
        'Start1
        '
        Me.Start1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Start1.Location = New System.Drawing.Point(4, 357)
        Me.Start1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Start1.Name = "Start1"
        Me.Start1.Size = New System.Drawing.Size(770, 168)
        Me.Start1.TabIndex = 74
        '
        'SuperMainLayout
        '
        Me.SuperMainLayout.ColumnCount = 1
        Me.SuperMainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SuperMainLayout.Controls.Add(Me.ContainerSContainer, 0, 1)
        Me.SuperMainLayout.Controls.Add(Me.MainBarLayout, 0, 0)
        Me.SuperMainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperMainLayout.Location = New System.Drawing.Point(0, 0)
        Me.SuperMainLayout.Name = "SuperMainLayout"
        Me.SuperMainLayout.RowCount = 1
        Me.SuperMainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.SuperMainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SuperMainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SuperMainLayout.Size = New System.Drawing.Size(784, 562)
        Me.SuperMainLayout.TabIndex = 98
        '
        'MainBarLayout
        '
        Me.MainBarLayout.BackColor = System.Drawing.Color.White
        Me.MainBarLayout.ColumnCount = 3
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.MainBarLayout.Controls.Add(Me.MainToolStrip, 0, 0)
        Me.MainBarLayout.Controls.Add(Me.CommunicationToolStrip, 1, 0)
        Me.MainBarLayout.Controls.Add(Me.CommonToolStrip, 2, 0)
        Me.MainBarLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainBarLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainBarLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MainBarLayout.Name = "MainBarLayout"
        Me.MainBarLayout.RowCount = 1
        Me.MainBarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.Size = New System.Drawing.Size(784, 26)
        Me.MainBarLayout.TabIndex = 100
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mapmanagermenu2, Me.viewmenu2, Me.Compare2})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(728, 25)
        Me.MainToolStrip.TabIndex = 1
        '
        'mapmanagermenu2
        '
        Me.mapmanagermenu2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Newmapenginemenu2, Me.newmapsetupmenu2, Me.newmaplearnmenu2, Me.DeletemapSeparator2, Me.deletemapmenu2})
        Me.mapmanagermenu2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mapmanagermenu2.Name = "mapmanagermenu2"
        Me.mapmanagermenu2.Size = New System.Drawing.Size(122, 22)
        Me.mapmanagermenu2.Tag = "mapmanagermenu"
        Me.mapmanagermenu2.Text = "mapmanagermenu"
        '
        'Newmapenginemenu2
        '
        Me.Newmapenginemenu2.Name = "Newmapenginemenu2"
        Me.Newmapenginemenu2.Size = New System.Drawing.Size(189, 22)
        Me.Newmapenginemenu2.Tag = "Newmapenginemenu"
        Me.Newmapenginemenu2.Text = "Newmapenginemenu"
        '
        'newmapsetupmenu2
        '
        Me.newmapsetupmenu2.Name = "newmapsetupmenu2"
        Me.newmapsetupmenu2.Size = New System.Drawing.Size(189, 22)
        Me.newmapsetupmenu2.Tag = "newmapsetupmenu"
        Me.newmapsetupmenu2.Text = "newmapsetupmenu"
        '
        'newmaplearnmenu2
        '
        Me.newmaplearnmenu2.Name = "newmaplearnmenu2"
        Me.newmaplearnmenu2.Size = New System.Drawing.Size(189, 22)
        Me.newmaplearnmenu2.Tag = "newmaplearnmenu"
        Me.newmaplearnmenu2.Text = "newmaplearnmenu"
        '
        'DeletemapSeparator2
        '
        Me.DeletemapSeparator2.Name = "DeletemapSeparator2"
        Me.DeletemapSeparator2.Size = New System.Drawing.Size(186, 6)
        '
        'deletemapmenu2
        '
        Me.deletemapmenu2.Name = "deletemapmenu2"
        Me.deletemapmenu2.Size = New System.Drawing.Size(189, 22)
        Me.deletemapmenu2.Tag = "deletemapmenu"
        Me.deletemapmenu2.Text = "deletemapmenu"
        '
        'viewmenu2
        '
        Me.viewmenu2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.view_controlcontainter, Me.ToolStripSeparator2, Me.alternatetreearrayviewmenu2, Me.ToolStripSeparator1, Me.viewoptionsmenu2})
        Me.viewmenu2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.viewmenu2.Name = "viewmenu2"
        Me.viewmenu2.Size = New System.Drawing.Size(75, 22)
        Me.viewmenu2.Tag = "viewmenu"
        Me.viewmenu2.Text = "viewmenu"
        '
        'view_controlcontainter
        '
        Me.view_controlcontainter.AutoCompleteCustomSource.AddRange(New String() {"0", "1"})
        Me.view_controlcontainter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.view_controlcontainter.Name = "view_controlcontainter"
        Me.view_controlcontainter.Size = New System.Drawing.Size(121, 23)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(218, 6)
        '
        'alternatetreearrayviewmenu2
        '
        Me.alternatetreearrayviewmenu2.CheckOnClick = True
        Me.alternatetreearrayviewmenu2.Name = "alternatetreearrayviewmenu2"
        Me.alternatetreearrayviewmenu2.Size = New System.Drawing.Size(221, 22)
        Me.alternatetreearrayviewmenu2.Tag = "alternatetreearrayviewmenu"
        Me.alternatetreearrayviewmenu2.Text = "alternatetreearrayviewmenu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(218, 6)
        '
        'viewoptionsmenu2
        '
        Me.viewoptionsmenu2.Name = "viewoptionsmenu2"
        Me.viewoptionsmenu2.Size = New System.Drawing.Size(221, 22)
        Me.viewoptionsmenu2.Tag = "viewoptionsmenu"
        Me.viewoptionsmenu2.Text = "viewoptionsmenu"
        '
        'Compare2
        '
        Me.Compare2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Compare2.Name = "Compare2"
        Me.Compare2.Size = New System.Drawing.Size(78, 22)
        Me.Compare2.Text = "Compare off"
        Me.Compare2.Visible = False
        '
        'CommunicationToolStrip
        '
        Me.CommunicationToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CommunicationToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Line})
        Me.CommunicationToolStrip.Location = New System.Drawing.Point(728, 0)
        Me.CommunicationToolStrip.Name = "CommunicationToolStrip"
        Me.CommunicationToolStrip.Size = New System.Drawing.Size(1, 25)
        Me.CommunicationToolStrip.TabIndex = 6
        Me.CommunicationToolStrip.Text = "ToolStrip1"
        '
        'Line
        '
        Me.Line.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Line.Image = My.Resources.Resources.I16c_semafororosso16x16
        Me.Line.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Line.Name = "Line"
        Me.Line.Size = New System.Drawing.Size(23, 20)
        Me.Line.Text = "ToolStripButton1"
        '
        'CommonToolStrip
        '
        Me.CommonToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CommonToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.settingsmenu, Me.aboutmenu2})
        Me.CommonToolStrip.Location = New System.Drawing.Point(728, 0)
        Me.CommonToolStrip.Name = "CommonToolStrip"
        Me.CommonToolStrip.Size = New System.Drawing.Size(56, 25)
        Me.CommonToolStrip.TabIndex = 5
        Me.CommonToolStrip.Text = "ToolStrip1"
        '
        'settingsmenu
        '
        Me.settingsmenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.settingsmenu.Image = My.Resources.Resources.gear_16
        Me.settingsmenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.settingsmenu.Name = "settingsmenu"
        Me.settingsmenu.Size = New System.Drawing.Size(23, 22)
        Me.settingsmenu.Tag = "settingsmenu"
        '
        'aboutmenu2
        '
        Me.aboutmenu2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.aboutmenu2.Image = My.Resources.Resources.info
        Me.aboutmenu2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.aboutmenu2.Name = "aboutmenu2"
        Me.aboutmenu2.Size = New System.Drawing.Size(23, 22)
        Me.aboutmenu2.Tag = "aboutmenu"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'frmMDI
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.Controls.Add(Me.SuperMainLayout)
        Me.Controls.Add(Me.StatusBar)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Enabled = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 37)
        Me.MinimumSize = New System.Drawing.Size(450, 450)
        Me.Name = "frmMDI"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calibration Editor"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        CType(Me.CalibSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CalibSplitter.ResumeLayout(False)
        Me.CalibTab.ResumeLayout(False)
        Me.ContainerSContainer.ResumeLayout(False)
        Me.SuperMainLayout.ResumeLayout(False)
        Me.MainBarLayout.ResumeLayout(False)
        Me.MainBarLayout.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.CommunicationToolStrip.ResumeLayout(False)
        Me.CommunicationToolStrip.PerformLayout()
        Me.CommonToolStrip.ResumeLayout(False)
        Me.CommonToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents _StatusBar_Panel1 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel2 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel3 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel4 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel5 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _StatusBar_Panel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CalibSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents Progresso As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents CalibTab As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ContainerSContainer As TableLayoutPanel
    Friend WithEvents Start1 As DalmeTra.Start
    Friend WithEvents SuperMainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainBarLayout As TableLayoutPanel
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents mapmanagermenu2 As ToolStripDropDownButton
    Friend WithEvents Newmapenginemenu2 As ToolStripMenuItem
    Friend WithEvents newmapsetupmenu2 As ToolStripMenuItem
    Friend WithEvents newmaplearnmenu2 As ToolStripMenuItem
    Friend WithEvents DeletemapSeparator2 As ToolStripSeparator
    Friend WithEvents deletemapmenu2 As ToolStripMenuItem
    Friend WithEvents viewmenu2 As ToolStripDropDownButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents alternatetreearrayviewmenu2 As ToolStripMenuItem
    Friend WithEvents CommonToolStrip As ToolStrip
    Friend WithEvents Line As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents settingsmenu As ToolStripButton
    Friend WithEvents aboutmenu2 As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents viewoptionsmenu2 As ToolStripMenuItem
    Friend WithEvents CommunicationToolStrip As ToolStrip
    Friend WithEvents Compare2 As ToolStripButton
    Public WithEvents view_controlcontainter As System.Windows.Forms.ToolStripComboBox

End Class
End Namespace
