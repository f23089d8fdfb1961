<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainMenuForm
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
        Me.MainToolBar = New System.Windows.Forms.MenuStrip()
        Me.MenuStripEnd = New System.Windows.Forms.MenuStrip()
        Me.profilefunctions = New System.Windows.Forms.ToolStripMenuItem()
        Me.profileT = New System.Windows.Forms.ToolStripMenuItem()
        Me.deviceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.displayT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mapeditorT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ASAP3T = New System.Windows.Forms.ToolStripMenuItem()
        Me.meminterfaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.WelneRexT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ECTOscilloscopeT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ECU_LoggerT = New System.Windows.Forms.ToolStripMenuItem()
        Me.alignmentT = New System.Windows.Forms.ToolStripMenuItem()
        Me.alignVertical = New System.Windows.Forms.ToolStripMenuItem()
        Me.WorkSpaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteWorkspaceT = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalibrationsBeingEdited = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsT = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Language_0_t = New System.Windows.Forms.ToolStripMenuItem()
        Me.Language_1_T = New System.Windows.Forms.ToolStripMenuItem()
        Me.EFILoggerModeT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.websiteT = New System.Windows.Forms.ToolStripMenuItem()
        Me.Efiwikidoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportIssue = New System.Windows.Forms.ToolStripMenuItem()
        Me.collectinfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenEFIInfoFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutT = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisclaimerT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitT = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MonitorTimer = New System.Windows.Forms.Timer(Me.components)
        Me.dialogOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.dialogSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.MainToolBar.SuspendLayout()
        Me.MenuStripEnd.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolBar
        '
        Me.MainToolBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.profilefunctions, Me.deviceT, Me.displayT, Me.mapeditorT, Me.ASAP3T, Me.meminterfaceT, Me.WelneRexT, Me.ECTOscilloscopeT, Me.ECU_LoggerT, Me.alignmentT, Me.WorkSpaceT, Me.CalibrationsBeingEdited, Me.ToolsT})
        Me.MainToolBar.Location = New System.Drawing.Point(0, 0)
        Me.MainToolBar.Name = "MainToolBar"
        Me.MainToolBar.Size = New System.Drawing.Size(984, 30)
        Me.MainToolBar.TabIndex = 0
        '
        'MenuStripEnd
        '
        Me.MenuStripEnd.Dock = System.Windows.Forms.DockStyle.Right
        Me.MenuStripEnd.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitT})
        Me.MenuStripEnd.Location = New System.Drawing.Point(984, 0)
        Me.MenuStripEnd.Name = "MenuStripEnd"
        Me.MenuStripEnd.Size = New System.Drawing.Size(40, 30)
        Me.MenuStripEnd.TabIndex = 1
        '
        'profilefunctions
        '
        Me.profilefunctions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.profileT})
        Me.profilefunctions.Name = "profilefunctions"
        Me.profilefunctions.Text = "DEFAULT"
        '
        'profileT
        '
        Me.profileT.Name = "profileT"
        Me.profileT.Text = "&Profiles..."
        '
        'deviceT
        '
        Me.deviceT.Name = "deviceT"
        Me.deviceT.Text = "&Devices"
        '
        'displayT
        '
        Me.displayT.Name = "displayT"
        Me.displayT.Text = "D&isplays"
        '
        'mapeditorT
        '
        Me.mapeditorT.Name = "mapeditorT"
        Me.mapeditorT.Text = "&Calibration editor"
        '
        'ASAP3T
        '
        Me.ASAP3T.Name = "ASAP3T"
        Me.ASAP3T.Text = "ASAP3"
        Me.ASAP3T.Visible = False
        '
        'meminterfaceT
        '
        Me.meminterfaceT.Name = "meminterfaceT"
        Me.meminterfaceT.Text = "&Memory interface"
        '
        'WelneRexT
        '
        Me.WelneRexT.Name = "WelneRexT"
        Me.WelneRexT.Text = "C&harting tool"
        '
        'ECTOscilloscopeT
        '
        Me.ECTOscilloscopeT.Name = "ECTOscilloscopeT"
        Me.ECTOscilloscopeT.Text = "&Oscilloscope"
        Me.ECTOscilloscopeT.Visible = False
        '
        'ECU_LoggerT
        '
        Me.ECU_LoggerT.Name = "ECU_LoggerT"
        Me.ECU_LoggerT.Text = "ECU &Logger"
        Me.ECU_LoggerT.Visible = False
        '
        'alignmentT
        '
        Me.alignmentT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.alignVertical})
        Me.alignmentT.Name = "alignmentT"
        Me.alignmentT.Text = "&Alignment"
        '
        'alignVertical
        '
        Me.alignVertical.Name = "alignVertical"
        Me.alignVertical.Text = "&Vertical"
        '
        'WorkSpaceT
        '
        Me.WorkSpaceT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadWorkspaceT, Me.SaveWorkspaceT, Me.DeleteWorkspaceT})
        Me.WorkSpaceT.Name = "WorkSpaceT"
        Me.WorkSpaceT.Text = "&Workspace"
        '
        'LoadWorkspaceT
        '
        Me.LoadWorkspaceT.Name = "LoadWorkspaceT"
        Me.LoadWorkspaceT.Text = "&Load..."
        '
        'SaveWorkspaceT
        '
        Me.SaveWorkspaceT.Name = "SaveWorkspaceT"
        Me.SaveWorkspaceT.Text = "&Save..."
        '
        'DeleteWorkspaceT
        '
        Me.DeleteWorkspaceT.Name = "DeleteWorkspaceT"
        Me.DeleteWorkspaceT.Text = "&Delete autosaved"
        '
        'CalibrationsBeingEdited
        '
        Me.CalibrationsBeingEdited.Name = "CalibrationsBeingEdited"
        Me.CalibrationsBeingEdited.Text = "Calibrations being edited"
        Me.CalibrationsBeingEdited.Visible = False
        '
        'ToolsT
        '
        Me.ToolsT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsT, Me.Language_0_t, Me.Language_1_T, Me.EFILoggerModeT, Me.ToolsSeparator1, Me.websiteT, Me.Efiwikidoc, Me.ChangeLog, Me.ReportIssue, Me.collectinfo, Me.OpenEFIInfoFile, Me.CheckForUpdates, Me.ToolsSeparator2, Me.AboutT, Me.DisclaimerT})
        Me.ToolsT.Name = "ToolsT"
        Me.ToolsT.Text = "&Tools"
        '
        'SettingsT
        '
        Me.SettingsT.Name = "SettingsT"
        Me.SettingsT.Text = "&Settings..."
        '
        'Language_0_t
        '
        Me.Language_0_t.Name = "Language_0_t"
        Me.Language_0_t.Text = "Italiano"
        '
        'Language_1_T
        '
        Me.Language_1_T.Name = "Language_1_T"
        Me.Language_1_T.Text = "English"
        '
        'EFILoggerModeT
        '
        Me.EFILoggerModeT.Name = "EFILoggerModeT"
        Me.EFILoggerModeT.Text = "Logger mode"
        Me.EFILoggerModeT.Visible = False
        '
        'ToolsSeparator1
        '
        Me.ToolsSeparator1.Name = "ToolsSeparator1"
        '
        'websiteT
        '
        Me.websiteT.Name = "websiteT"
        Me.websiteT.Text = "Web site"
        '
        'Efiwikidoc
        '
        Me.Efiwikidoc.Name = "Efiwikidoc"
        Me.Efiwikidoc.Text = "Documentation"
        '
        'ChangeLog
        '
        Me.ChangeLog.Name = "ChangeLog"
        Me.ChangeLog.Text = "Version history"
        '
        'ReportIssue
        '
        Me.ReportIssue.Name = "ReportIssue"
        Me.ReportIssue.Text = "Report an issue"
        '
        'collectinfo
        '
        Me.collectinfo.Name = "collectinfo"
        Me.collectinfo.Text = "Export diagnostics (.efiinfo)..."
        '
        'OpenEFIInfoFile
        '
        Me.OpenEFIInfoFile.Name = "OpenEFIInfoFile"
        Me.OpenEFIInfoFile.Text = "Open profile archive..."
        '
        'CheckForUpdates
        '
        Me.CheckForUpdates.Name = "CheckForUpdates"
        Me.CheckForUpdates.Text = "Check for updates"
        '
        'ToolsSeparator2
        '
        Me.ToolsSeparator2.Name = "ToolsSeparator2"
        '
        'AboutT
        '
        Me.AboutT.Name = "AboutT"
        Me.AboutT.Text = "&About"
        '
        'DisclaimerT
        '
        Me.DisclaimerT.Name = "DisclaimerT"
        Me.DisclaimerT.Text = "Disclaimer"
        '
        'ExitT
        '
        Me.ExitT.Name = "ExitT"
        Me.ExitT.Text = "X"
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 1000
        '
        'MonitorTimer
        '
        Me.MonitorTimer.Interval = 200
        '
        'MainMenuForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 30)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainToolBar)
        Me.Controls.Add(Me.MenuStripEnd)
        Me.Enabled = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MainMenuStrip = Me.MainToolBar
        Me.MaximizeBox = False
        Me.Name = "MainMenuForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ECT"
        Me.MainToolBar.ResumeLayout(False)
        Me.MainToolBar.PerformLayout()
        Me.MenuStripEnd.ResumeLayout(False)
        Me.MenuStripEnd.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolBar As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuStripEnd As System.Windows.Forms.MenuStrip
    Friend WithEvents profilefunctions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents profileT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents deviceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents displayT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mapeditorT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ASAP3T As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents meminterfaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WelneRexT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ECTOscilloscopeT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ECU_LoggerT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignmentT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignVertical As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WorkSpaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteWorkspaceT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CalibrationsBeingEdited As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Language_0_t As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Language_1_T As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EFILoggerModeT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents websiteT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Efiwikidoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportIssue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents collectinfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenEFIInfoFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisclaimerT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents MonitorTimer As System.Windows.Forms.Timer
    Friend WithEvents dialogOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dialogSaveFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
End Class
