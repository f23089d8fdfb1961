Namespace Asap3
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Asap3MainForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Asap3MainForm))
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.SBL_IP = New System.Windows.Forms.ToolStripStatusLabel()
        Me.asap3comm = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ConnectionDetails = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.MainBarLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.StartWithCurrentDeviceButton = New System.Windows.Forms.ToolStripButton()
        Me.SelectDeviceAndStartButton = New System.Windows.Forms.ToolStripButton()
        Me.StopButton = New System.Windows.Forms.ToolStripButton()
        Me.CommunicationLine = New System.Windows.Forms.ToolStripButton()
        Me.CommonToolStrip = New System.Windows.Forms.ToolStrip()
        Me.SettingsMenu2 = New System.Windows.Forms.ToolStripButton()
        Me.AboutM = New System.Windows.Forms.ToolStripButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MainStatusStrip.SuspendLayout()
        Me.MainBarLayout.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.CommonToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBL_IP, Me.asap3comm, Me.ConnectionDetails})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 562)
        Me.MainStatusStrip.Name = "MainStatusStrip"
        Me.MainStatusStrip.Size = New System.Drawing.Size(784, 22)
        Me.MainStatusStrip.TabIndex = 0
        Me.MainStatusStrip.Text = "StatusStrip1"
        '
        'SBL_IP
        '
        Me.SBL_IP.LinkColor = System.Drawing.Color.White
        Me.SBL_IP.Name = "SBL_IP"
        Me.SBL_IP.Size = New System.Drawing.Size(12, 17)
        Me.SBL_IP.Text = "-"
        '
        'asap3comm
        '
        Me.asap3comm.LinkColor = System.Drawing.Color.White
        Me.asap3comm.Name = "asap3comm"
        Me.asap3comm.Size = New System.Drawing.Size(12, 17)
        Me.asap3comm.Text = "-"
        '
        'ConnectionDetails
        '
        Me.ConnectionDetails.LinkColor = System.Drawing.Color.White
        Me.ConnectionDetails.Name = "ConnectionDetails"
        Me.ConnectionDetails.Size = New System.Drawing.Size(12, 17)
        Me.ConnectionDetails.Text = "-"
        '
        'MainPanel
        '
        Me.MainPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MainPanel.Location = New System.Drawing.Point(0, 28)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(784, 534)
        Me.MainPanel.TabIndex = 2
        Me.MainPanel.Visible = False
        '
        'MainBarLayout
        '
        Me.MainBarLayout.BackColor = System.Drawing.Color.White
        Me.MainBarLayout.ColumnCount = 3
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.MainBarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.MainBarLayout.Controls.Add(Me.MainToolStrip, 0, 0)
        Me.MainBarLayout.Controls.Add(Me.CommonToolStrip, 2, 0)
        Me.MainBarLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.MainBarLayout.ForeColor = System.Drawing.Color.Black
        Me.MainBarLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainBarLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MainBarLayout.Name = "MainBarLayout"
        Me.MainBarLayout.RowCount = 1
        Me.MainBarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainBarLayout.Size = New System.Drawing.Size(784, 26)
        Me.MainBarLayout.TabIndex = 102
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StartWithCurrentDeviceButton, Me.SelectDeviceAndStartButton, Me.StopButton, Me.CommunicationLine})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(728, 25)
        Me.MainToolStrip.TabIndex = 1
        '
        'StartWithCurrentDeviceButton
        '
        Me.StartWithCurrentDeviceButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StartWithCurrentDeviceButton.Enabled = False
        If GetType(Asap3MainForm).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.StartWithCurrentDeviceButton.Image = CType(resources.GetObject("StartWithCurrentDeviceButton.Image"), System.Drawing.Image)
        Me.StartWithCurrentDeviceButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StartWithCurrentDeviceButton.Name = "StartWithCurrentDeviceButton"
        Me.StartWithCurrentDeviceButton.Size = New System.Drawing.Size(109, 22)
        Me.StartWithCurrentDeviceButton.Text = "start with device: x"
        '
        'SelectDeviceAndStartButton
        '
        Me.SelectDeviceAndStartButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SelectDeviceAndStartButton.Enabled = False
        If GetType(Asap3MainForm).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.SelectDeviceAndStartButton.Image = CType(resources.GetObject("SelectDeviceAndStartButton.Image"), System.Drawing.Image)
        Me.SelectDeviceAndStartButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SelectDeviceAndStartButton.Name = "SelectDeviceAndStartButton"
        Me.SelectDeviceAndStartButton.Size = New System.Drawing.Size(127, 22)
        Me.SelectDeviceAndStartButton.Text = "select device and start"
        '
        'StopButton
        '
        Me.StopButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StopButton.Enabled = False
        If GetType(Asap3MainForm).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(34, 22)
        Me.StopButton.Text = "stop"
        '
        'CommunicationLine
        '
        Me.CommunicationLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CommunicationLine.Image = My.Resources.Resources.semafororosso16x16
        Me.CommunicationLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CommunicationLine.Name = "CommunicationLine"
        Me.CommunicationLine.Size = New System.Drawing.Size(23, 22)
        Me.CommunicationLine.Visible = False
        '
        'CommonToolStrip
        '
        Me.CommonToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CommonToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsMenu2, Me.AboutM})
        Me.CommonToolStrip.Location = New System.Drawing.Point(728, 0)
        Me.CommonToolStrip.Name = "CommonToolStrip"
        Me.CommonToolStrip.Size = New System.Drawing.Size(56, 25)
        Me.CommonToolStrip.TabIndex = 5
        '
        'SettingsMenu2
        '
        Me.SettingsMenu2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SettingsMenu2.Image = My.Resources.Resources.gear_16
        Me.SettingsMenu2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SettingsMenu2.Name = "SettingsMenu2"
        Me.SettingsMenu2.Size = New System.Drawing.Size(23, 22)
        '
        'AboutM
        '
        Me.AboutM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AboutM.Image = My.Resources.Resources.info
        Me.AboutM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AboutM.Name = "AboutM"
        Me.AboutM.Size = New System.Drawing.Size(23, 22)
        '
        'Timer1
        '
        Me.Timer1.Interval = 15
        '
        'Asap3MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.Controls.Add(Me.MainBarLayout)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.MainStatusStrip)
        If GetType(Asap3MainForm).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(450, 450)
        Me.Name = "Asap3MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DORVADOR"
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.MainBarLayout.ResumeLayout(False)
        Me.MainBarLayout.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.CommonToolStrip.ResumeLayout(False)
        Me.CommonToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents MainBarLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents CommonToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents SettingsMenu2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AboutM As System.Windows.Forms.ToolStripButton
    Friend WithEvents StartWithCurrentDeviceButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SBL_IP As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents asap3comm As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ConnectionDetails As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SelectDeviceAndStartButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StopButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CommunicationLine As System.Windows.Forms.ToolStripButton

End Class
End Namespace
