Namespace ECTMainMenu
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Settings))
        Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.ProxyGroup = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.HTTPProxyURID = New System.Windows.Forms.TextBox()
        Me.HTTPProxyPortD = New System.Windows.Forms.TextBox()
        Me.HTTPProxyURI_labelD = New System.Windows.Forms.Label()
        Me.HTTPProxyPort_labelD = New System.Windows.Forms.Label()
        Me.DefualtProxyO = New System.Windows.Forms.RadioButton()
        Me.CustomProxyO = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ProxySettingsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.HTTPProxyURI = New System.Windows.Forms.TextBox()
        Me.HTTPProxyPort = New System.Windows.Forms.TextBox()
        Me.HTTPProxyURI_label = New System.Windows.Forms.Label()
        Me.HTTPProxyPort_label = New System.Windows.Forms.Label()
        Me.ProxyEnable = New System.Windows.Forms.CheckBox()
        Me.look = New System.Windows.Forms.GroupBox()
        Me.MainWindowBorderIsVisible = New System.Windows.Forms.CheckBox()
        Me.autohide = New System.Windows.Forms.CheckBox()
        Me.AllowDataDownloadToCheckForUpdates = New System.Windows.Forms.CheckBox()
        Me.Connection = New System.Windows.Forms.GroupBox()
        Me.XMLserver = New System.Windows.Forms.GroupBox()
        Me.UseXMLServer = New System.Windows.Forms.CheckBox()
        Me.ELVENOLogger = New System.Windows.Forms.GroupBox()
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery = New System.Windows.Forms.CheckBox()
        Me.FontSizeGroup = New System.Windows.Forms.GroupBox()
        Me.FontSizeInput = New DevComponents.Editors.IntegerInput()
        Me.ASAPMenu = New System.Windows.Forms.CheckBox()
        Me.Asap3Group = New System.Windows.Forms.GroupBox()
        Me.LanguageGroup = New System.Windows.Forms.GroupBox()
        Me.LanguageCombo = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.Italiano = New DevComponents.Editors.ComboItem()
        Me.English = New DevComponents.Editors.ComboItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ServerGroup = New System.Windows.Forms.GroupBox()
        Me.iplayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ThisPcOption = New System.Windows.Forms.RadioButton()
        Me.IPTEXT = New DevComponents.Editors.IpAddressInput()
        Me.OtherPcOption = New System.Windows.Forms.RadioButton()
        Me.SearchForServer = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.WorkSpace = New System.Windows.Forms.GroupBox()
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup = New System.Windows.Forms.CheckBox()
        Me.OscilloscopeGroup = New System.Windows.Forms.GroupBox()
        Me.OSCILLOSCOPEMenu = New System.Windows.Forms.CheckBox()
        Me.DeviceEditorGroup = New System.Windows.Forms.GroupBox()
        Me.DEVICEEDITORMenu = New System.Windows.Forms.CheckBox()
        Me.Applications = New System.Windows.Forms.TableLayoutPanel()
        Me.ECULoggerGroup = New System.Windows.Forms.GroupBox()
        Me.ECULOGGERMenu = New System.Windows.Forms.CheckBox()
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.DataFolderGroup = New System.Windows.Forms.GroupBox()
        Me.OpenDataFolder = New System.Windows.Forms.Button()
        Me.DataFolderIsSubDirOfProgramdataOrCustom = New System.Windows.Forms.RadioButton()
        Me.DataFolderIsInstallationFolder = New System.Windows.Forms.RadioButton()
        Me.CommandLayout.SuspendLayout()
        Me.ProxyGroup.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ProxySettingsLayout.SuspendLayout()
        Me.look.SuspendLayout()
        Me.Connection.SuspendLayout()
        Me.XMLserver.SuspendLayout()
        Me.ELVENOLogger.SuspendLayout()
        Me.FontSizeGroup.SuspendLayout()
        CType(Me.FontSizeInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Asap3Group.SuspendLayout()
        Me.LanguageGroup.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ServerGroup.SuspendLayout()
        Me.iplayout.SuspendLayout()
        CType(Me.IPTEXT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WorkSpace.SuspendLayout()
        Me.OscilloscopeGroup.SuspendLayout()
        Me.DeviceEditorGroup.SuspendLayout()
        Me.Applications.SuspendLayout()
        Me.ECULoggerGroup.SuspendLayout()
        Me.MainTableLayout.SuspendLayout()
        Me.DataFolderGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommandLayout
        '
        Me.CommandLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandLayout.ColumnCount = 2
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.[Percent], 50.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.[Percent], 50.0!))
        Me.CommandLayout.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.CommandLayout.Controls.Add(Me.OK_Button, 0, 0)
        Me.CommandLayout.Location = New System.Drawing.Point(552, 412)
        Me.CommandLayout.Name = "CommandLayout"
        Me.CommandLayout.RowCount = 1
        Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.[Percent], 50.0!))
        Me.CommandLayout.Size = New System.Drawing.Size(242, 36)
        Me.CommandLayout.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(124, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(115, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "Cancel_Button"
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(115, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "Ok_Button"
        Me.OK_Button.Text = "OK"
        '
        'ProxyGroup
        '
        Me.ProxyGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProxyGroup.Controls.Add(Me.GroupBox1)
        Me.ProxyGroup.Controls.Add(Me.ProxyEnable)
        Me.ProxyGroup.Location = New System.Drawing.Point(6, 19)
        Me.ProxyGroup.Name = "ProxyGroup"
        Me.ProxyGroup.Size = New System.Drawing.Size(765, 197)
        Me.ProxyGroup.TabIndex = 0
        Me.ProxyGroup.TabStop = False
        Me.ProxyGroup.Tag = "ProxyGroup"
        Me.ProxyGroup.Text = "ProxyGroup"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.DefualtProxyO)
        Me.GroupBox1.Controls.Add(Me.CustomProxyO)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 42)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(753, 147)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox3.Location = New System.Drawing.Point(252, 9)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(495, 66)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 41.10787!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.89213!))
        Me.TableLayoutPanel2.Controls.Add(Me.HTTPProxyURID, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.HTTPProxyPortD, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.HTTPProxyURI_labelD, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.HTTPProxyPort_labelD, 0, 1)
        Me.TableLayoutPanel2.Enabled = False
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 10)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(483, 50)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'HTTPProxyURID
        '
        Me.HTTPProxyURID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyURID.Location = New System.Drawing.Point(201, 3)
        Me.HTTPProxyURID.Name = "HTTPProxyURID"
        Me.HTTPProxyURID.ReadOnly = True
        Me.HTTPProxyURID.Size = New System.Drawing.Size(279, 20)
        Me.HTTPProxyURID.TabIndex = 0
        '
        'HTTPProxyPortD
        '
        Me.HTTPProxyPortD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyPortD.Location = New System.Drawing.Point(201, 27)
        Me.HTTPProxyPortD.Name = "HTTPProxyPortD"
        Me.HTTPProxyPortD.ReadOnly = True
        Me.HTTPProxyPortD.Size = New System.Drawing.Size(279, 20)
        Me.HTTPProxyPortD.TabIndex = 1
        '
        'HTTPProxyURI_labelD
        '
        Me.HTTPProxyURI_labelD.AutoSize = True
        Me.HTTPProxyURI_labelD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyURI_labelD.Location = New System.Drawing.Point(3, 0)
        Me.HTTPProxyURI_labelD.Name = "HTTPProxyURI_labelD"
        Me.HTTPProxyURI_labelD.Size = New System.Drawing.Size(192, 24)
        Me.HTTPProxyURI_labelD.TabIndex = 0
        Me.HTTPProxyURI_labelD.Tag = "HTTPProxyURI_label"
        Me.HTTPProxyURI_labelD.Text = "HTTPProxyURI_label"
        Me.HTTPProxyURI_labelD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'HTTPProxyPort_labelD
        '
        Me.HTTPProxyPort_labelD.AutoSize = True
        Me.HTTPProxyPort_labelD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyPort_labelD.Location = New System.Drawing.Point(3, 24)
        Me.HTTPProxyPort_labelD.Name = "HTTPProxyPort_labelD"
        Me.HTTPProxyPort_labelD.Size = New System.Drawing.Size(192, 24)
        Me.HTTPProxyPort_labelD.TabIndex = 2
        Me.HTTPProxyPort_labelD.Tag = "HTTPProxyPort_label"
        Me.HTTPProxyPort_labelD.Text = "HTTPProxyPort_label"
        Me.HTTPProxyPort_labelD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DefualtProxyO
        '
        Me.DefualtProxyO.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.DefualtProxyO.Location = New System.Drawing.Point(7, 22)
        Me.DefualtProxyO.Name = "DefualtProxyO"
        Me.DefualtProxyO.Size = New System.Drawing.Size(240, 40)
        Me.DefualtProxyO.TabIndex = 0
        Me.DefualtProxyO.TabStop = True
        Me.DefualtProxyO.Tag = "DefaultProxy"
        Me.DefualtProxyO.Text = "cp"
        Me.DefualtProxyO.UseVisualStyleBackColor = True
        '
        'CustomProxyO
        '
        Me.CustomProxyO.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CustomProxyO.Location = New System.Drawing.Point(7, 85)
        Me.CustomProxyO.Name = "CustomProxyO"
        Me.CustomProxyO.Size = New System.Drawing.Size(240, 41)
        Me.CustomProxyO.TabIndex = 1
        Me.CustomProxyO.TabStop = True
        Me.CustomProxyO.Tag = "CustomProxy"
        Me.CustomProxyO.Text = "cp"
        Me.CustomProxyO.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ProxySettingsLayout)
        Me.GroupBox2.Location = New System.Drawing.Point(253, 75)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(495, 66)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        '
        'ProxySettingsLayout
        '
        Me.ProxySettingsLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProxySettingsLayout.ColumnCount = 2
        Me.ProxySettingsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 41.10787!))
        Me.ProxySettingsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.89213!))
        Me.ProxySettingsLayout.Controls.Add(Me.HTTPProxyURI, 1, 0)
        Me.ProxySettingsLayout.Controls.Add(Me.HTTPProxyPort, 1, 1)
        Me.ProxySettingsLayout.Controls.Add(Me.HTTPProxyURI_label, 0, 0)
        Me.ProxySettingsLayout.Controls.Add(Me.HTTPProxyPort_label, 0, 1)
        Me.ProxySettingsLayout.Enabled = False
        Me.ProxySettingsLayout.Location = New System.Drawing.Point(6, 10)
        Me.ProxySettingsLayout.Name = "ProxySettingsLayout"
        Me.ProxySettingsLayout.RowCount = 3
        Me.ProxySettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ProxySettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ProxySettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ProxySettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ProxySettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ProxySettingsLayout.Size = New System.Drawing.Size(483, 50)
        Me.ProxySettingsLayout.TabIndex = 1
        '
        'HTTPProxyURI
        '
        Me.HTTPProxyURI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyURI.Location = New System.Drawing.Point(201, 3)
        Me.HTTPProxyURI.Name = "HTTPProxyURI"
        Me.HTTPProxyURI.Size = New System.Drawing.Size(279, 20)
        Me.HTTPProxyURI.TabIndex = 0
        '
        'HTTPProxyPort
        '
        Me.HTTPProxyPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyPort.Location = New System.Drawing.Point(201, 27)
        Me.HTTPProxyPort.Name = "HTTPProxyPort"
        Me.HTTPProxyPort.Size = New System.Drawing.Size(279, 20)
        Me.HTTPProxyPort.TabIndex = 1
        '
        'HTTPProxyURI_label
        '
        Me.HTTPProxyURI_label.AutoSize = True
        Me.HTTPProxyURI_label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyURI_label.Location = New System.Drawing.Point(3, 0)
        Me.HTTPProxyURI_label.Name = "HTTPProxyURI_label"
        Me.HTTPProxyURI_label.Size = New System.Drawing.Size(192, 24)
        Me.HTTPProxyURI_label.TabIndex = 0
        Me.HTTPProxyURI_label.Tag = "HTTPProxyURI_label"
        Me.HTTPProxyURI_label.Text = "HTTPProxyURI_label"
        Me.HTTPProxyURI_label.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'HTTPProxyPort_label
        '
        Me.HTTPProxyPort_label.AutoSize = True
        Me.HTTPProxyPort_label.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HTTPProxyPort_label.Location = New System.Drawing.Point(3, 24)
        Me.HTTPProxyPort_label.Name = "HTTPProxyPort_label"
        Me.HTTPProxyPort_label.Size = New System.Drawing.Size(192, 24)
        Me.HTTPProxyPort_label.TabIndex = 2
        Me.HTTPProxyPort_label.Tag = "HTTPProxyPort_label"
        Me.HTTPProxyPort_label.Text = "HTTPProxyPort_label"
        Me.HTTPProxyPort_label.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProxyEnable
        '
        Me.ProxyEnable.AutoSize = True
        Me.ProxyEnable.Location = New System.Drawing.Point(13, 19)
        Me.ProxyEnable.Name = "ProxyEnable"
        Me.ProxyEnable.Size = New System.Drawing.Size(85, 17)
        Me.ProxyEnable.TabIndex = 0
        Me.ProxyEnable.Tag = "ProxyEnable"
        Me.ProxyEnable.Text = "ProxyEnable"
        Me.ProxyEnable.UseVisualStyleBackColor = True
        '
        'look
        '
        Me.look.Controls.Add(Me.MainWindowBorderIsVisible)
        Me.look.Controls.Add(Me.autohide)
        Me.look.Dock = System.Windows.Forms.DockStyle.Fill
        Me.look.Location = New System.Drawing.Point(3, 217)
        Me.look.Name = "look"
        Me.look.Size = New System.Drawing.Size(781, 51)
        Me.look.TabIndex = 3
        Me.look.TabStop = False
        Me.look.Tag = "Look"
        Me.look.Text = "size"
        '
        'MainWindowBorderIsVisible
        '
        Me.MainWindowBorderIsVisible.AutoSize = True
        Me.MainWindowBorderIsVisible.Location = New System.Drawing.Point(19, 23)
        Me.MainWindowBorderIsVisible.Name = "MainWindowBorderIsVisible"
        Me.MainWindowBorderIsVisible.Size = New System.Drawing.Size(157, 17)
        Me.MainWindowBorderIsVisible.TabIndex = 0
        Me.MainWindowBorderIsVisible.Tag = "MainWindowBorderIsVisible"
        Me.MainWindowBorderIsVisible.Text = "MainWindowBorderIsVisible"
        Me.MainWindowBorderIsVisible.UseVisualStyleBackColor = True
        '
        'autohide
        '
        Me.autohide.AutoSize = True
        Me.autohide.Location = New System.Drawing.Point(410, 23)
        Me.autohide.Name = "autohide"
        Me.autohide.Size = New System.Drawing.Size(70, 17)
        Me.autohide.TabIndex = 1
        Me.autohide.Tag = "AutoHide"
        Me.autohide.Text = "auto hide"
        Me.autohide.UseVisualStyleBackColor = True
        '
        'AllowDataDownloadToCheckForUpdates
        '
        Me.AllowDataDownloadToCheckForUpdates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AllowDataDownloadToCheckForUpdates.AutoSize = True
        Me.AllowDataDownloadToCheckForUpdates.Location = New System.Drawing.Point(19, 223)
        Me.AllowDataDownloadToCheckForUpdates.Name = "AllowDataDownloadToCheckForUpdates"
        Me.AllowDataDownloadToCheckForUpdates.Size = New System.Drawing.Size(221, 17)
        Me.AllowDataDownloadToCheckForUpdates.TabIndex = 1
        Me.AllowDataDownloadToCheckForUpdates.Tag = "AllowUpdateCheck"
        Me.AllowDataDownloadToCheckForUpdates.Text = "AllowDataDownloadToCheckForUpdates"
        Me.AllowDataDownloadToCheckForUpdates.UseVisualStyleBackColor = True
        '
        'Connection
        '
        Me.Connection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Connection.Controls.Add(Me.AllowDataDownloadToCheckForUpdates)
        Me.Connection.Controls.Add(Me.ProxyGroup)
        Me.Connection.Location = New System.Drawing.Point(785, 108)
        Me.Connection.Name = "Connection"
        Me.Connection.Size = New System.Drawing.Size(777, 246)
        Me.Connection.TabIndex = 2
        Me.Connection.TabStop = False
        Me.Connection.Tag = "ConnectionGroup"
        Me.Connection.Text = "Connection"
        Me.Connection.Visible = False
        '
        'XMLserver
        '
        Me.XMLserver.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XMLserver.Controls.Add(Me.UseXMLServer)
        Me.XMLserver.Location = New System.Drawing.Point(18, 412)
        Me.XMLserver.Name = "XMLserver"
        Me.XMLserver.Size = New System.Drawing.Size(177, 43)
        Me.XMLserver.TabIndex = 9
        Me.XMLserver.TabStop = False
        Me.XMLserver.Tag = "XMLserver"
        Me.XMLserver.Text = "XMLserver"
        Me.XMLserver.Visible = False
        '
        'UseXMLServer
        '
        Me.UseXMLServer.AutoSize = True
        Me.UseXMLServer.Location = New System.Drawing.Point(47, 19)
        Me.UseXMLServer.Name = "UseXMLServer"
        Me.UseXMLServer.Size = New System.Drawing.Size(98, 17)
        Me.UseXMLServer.TabIndex = 0
        Me.UseXMLServer.Tag = "UseXMLServer"
        Me.UseXMLServer.Text = "UseXMLServer"
        Me.UseXMLServer.UseVisualStyleBackColor = True
        '
        'ELVENOLogger
        '
        Me.ELVENOLogger.Controls.Add(Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery)
        Me.ELVENOLogger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ELVENOLogger.Location = New System.Drawing.Point(3, 401)
        Me.ELVENOLogger.Name = "ELVENOLogger"
        Me.ELVENOLogger.Size = New System.Drawing.Size(781, 51)
        Me.ELVENOLogger.TabIndex = 5
        Me.ELVENOLogger.TabStop = False
        Me.ELVENOLogger.Tag = "ELVENOLogger"
        Me.ELVENOLogger.Text = "ELVENOLogger"
        Me.ELVENOLogger.Visible = False
        '
        'PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery
        '
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.AutoSize = True
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Location = New System.Drawing.Point(19, 23)
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Name = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Size = New System.Drawing.Size(310, 17)
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.TabIndex = 0
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Tag = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.Text = "PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery"
        Me.PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery.UseVisualStyleBackColor = True
        '
        'FontSizeGroup
        '
        Me.FontSizeGroup.Controls.Add(Me.FontSizeInput)
        Me.FontSizeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FontSizeGroup.Location = New System.Drawing.Point(3, 3)
        Me.FontSizeGroup.Name = "FontSizeGroup"
        Me.FontSizeGroup.Size = New System.Drawing.Size(92, 64)
        Me.FontSizeGroup.TabIndex = 0
        Me.FontSizeGroup.TabStop = False
        Me.FontSizeGroup.Tag = ""
        Me.FontSizeGroup.Text = "Font"
        '
        'FontSizeInput
        '
        Me.FontSizeInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.FontSizeInput.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.FontSizeInput.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.FontSizeInput.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.FontSizeInput.Location = New System.Drawing.Point(6, 28)
        Me.FontSizeInput.MaxValue = 11
        Me.FontSizeInput.MinValue = 8
        Me.FontSizeInput.Name = "FontSizeInput"
        Me.FontSizeInput.ShowUpDown = True
        Me.FontSizeInput.Size = New System.Drawing.Size(80, 20)
        Me.FontSizeInput.TabIndex = 0
        Me.FontSizeInput.Value = 8
        '
        'ASAPMenu
        '
        Me.ASAPMenu.AutoSize = True
        Me.ASAPMenu.Location = New System.Drawing.Point(6, 31)
        Me.ASAPMenu.Name = "ASAPMenu"
        Me.ASAPMenu.Size = New System.Drawing.Size(29, 17)
        Me.ASAPMenu.TabIndex = 2
        Me.ASAPMenu.Tag = "ASAP3"
        Me.ASAPMenu.Text = "-"
        Me.ASAPMenu.UseVisualStyleBackColor = True
        '
        'Asap3Group
        '
        Me.Asap3Group.Controls.Add(Me.ASAPMenu)
        Me.Asap3Group.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Asap3Group.Location = New System.Drawing.Point(273, 3)
        Me.Asap3Group.Name = "Asap3Group"
        Me.Asap3Group.Size = New System.Drawing.Size(166, 64)
        Me.Asap3Group.TabIndex = 6
        Me.Asap3Group.TabStop = False
        Me.Asap3Group.Tag = "ASAP3GROUP"
        Me.Asap3Group.Text = "ASAP3"
        '
        'LanguageGroup
        '
        Me.LanguageGroup.Controls.Add(Me.LanguageCombo)
        Me.LanguageGroup.Controls.Add(Me.PictureBox1)
        Me.LanguageGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LanguageGroup.Location = New System.Drawing.Point(3, 3)
        Me.LanguageGroup.Name = "LanguageGroup"
        Me.LanguageGroup.Size = New System.Drawing.Size(781, 51)
        Me.LanguageGroup.TabIndex = 0
        Me.LanguageGroup.TabStop = False
        Me.LanguageGroup.Tag = "LanguageGroup"
        Me.LanguageGroup.Text = "lang"
        '
        'LanguageCombo
        '
        Me.LanguageCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LanguageCombo.DisplayMember = "Text"
        Me.LanguageCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LanguageCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageCombo.FormattingEnabled = True
        Me.LanguageCombo.ItemHeight = 15
        Me.LanguageCombo.Items.AddRange(New Object() {Me.Italiano, Me.English})
        Me.LanguageCombo.Location = New System.Drawing.Point(53, 23)
        Me.LanguageCombo.Name = "LanguageCombo"
        Me.LanguageCombo.Size = New System.Drawing.Size(721, 21)
        Me.LanguageCombo.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.LanguageCombo.TabIndex = 2
        '
        'Italiano
        '
        Me.Italiano.Image = Global.My.Resources.Resources.italian_flag
        Me.Italiano.Text = "Italiano"
        '
        'English
        '
        Me.English.Image = Global.My.Resources.Resources.English_Language_Flag
        Me.English.Text = "English"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.My.Resources.Resources.translate
        Me.PictureBox1.Location = New System.Drawing.Point(19, 21)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(22, 22)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'ServerGroup
        '
        Me.ServerGroup.Controls.Add(Me.iplayout)
        Me.ServerGroup.Controls.Add(Me.PictureBox2)
        Me.ServerGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServerGroup.Location = New System.Drawing.Point(3, 60)
        Me.ServerGroup.Name = "ServerGroup"
        Me.ServerGroup.Size = New System.Drawing.Size(781, 51)
        Me.ServerGroup.TabIndex = 1
        Me.ServerGroup.TabStop = False
        Me.ServerGroup.Tag = "ServerGroup"
        Me.ServerGroup.Text = "server"
        '
        'iplayout
        '
        Me.iplayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iplayout.ColumnCount = 4
        Me.iplayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.iplayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.iplayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.75706!))
        Me.iplayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.24294!))
        Me.iplayout.Controls.Add(Me.ThisPcOption, 0, 0)
        Me.iplayout.Controls.Add(Me.IPTEXT, 2, 0)
        Me.iplayout.Controls.Add(Me.OtherPcOption, 1, 0)
        Me.iplayout.Controls.Add(Me.SearchForServer, 3, 0)
        Me.iplayout.Location = New System.Drawing.Point(53, 16)
        Me.iplayout.Name = "iplayout"
        Me.iplayout.RowCount = 1
        Me.iplayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.iplayout.Size = New System.Drawing.Size(722, 33)
        Me.iplayout.TabIndex = 2
        '
        'ThisPcOption
        '
        Me.ThisPcOption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThisPcOption.AutoSize = True
        Me.ThisPcOption.Location = New System.Drawing.Point(3, 8)
        Me.ThisPcOption.Name = "ThisPcOption"
        Me.ThisPcOption.Size = New System.Drawing.Size(108, 17)
        Me.ThisPcOption.TabIndex = 3
        Me.ThisPcOption.TabStop = True
        Me.ThisPcOption.Tag = "OPT0"
        Me.ThisPcOption.Text = "Questa macchina"
        Me.ThisPcOption.UseVisualStyleBackColor = True
        '
        'IPTEXT
        '
        Me.IPTEXT.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IPTEXT.AutoOverwrite = True
        '
        '
        '
        Me.IPTEXT.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.IPTEXT.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.IPTEXT.ButtonClear.Visible = True
        Me.IPTEXT.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.IPTEXT.ButtonFreeText.Visible = True
        Me.IPTEXT.Location = New System.Drawing.Point(363, 6)
        Me.IPTEXT.Name = "IPTEXT"
        Me.IPTEXT.Size = New System.Drawing.Size(237, 20)
        Me.IPTEXT.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.IPTEXT.TabIndex = 1
        '
        'OtherPcOption
        '
        Me.OtherPcOption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.OtherPcOption.AutoSize = True
        Me.OtherPcOption.Location = New System.Drawing.Point(183, 8)
        Me.OtherPcOption.Name = "OtherPcOption"
        Me.OtherPcOption.Size = New System.Drawing.Size(91, 17)
        Me.OtherPcOption.TabIndex = 0
        Me.OtherPcOption.TabStop = True
        Me.OtherPcOption.Tag = "OPT1"
        Me.OtherPcOption.Text = "Specificare IP"
        Me.OtherPcOption.UseVisualStyleBackColor = True
        '
        'SearchForServer
        '
        Me.SearchForServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SearchForServer.Location = New System.Drawing.Point(604, 2)
        Me.SearchForServer.Margin = New System.Windows.Forms.Padding(1, 2, 1, 1)
        Me.SearchForServer.Name = "SearchForServer"
        Me.SearchForServer.Size = New System.Drawing.Size(117, 30)
        Me.SearchForServer.TabIndex = 2
        Me.SearchForServer.Text = "..."
        Me.SearchForServer.UseVisualStyleBackColor = True
        Me.SearchForServer.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = Global.My.Resources.Resources.server
        Me.PictureBox2.Location = New System.Drawing.Point(19, 21)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(22, 22)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'WorkSpace
        '
        Me.WorkSpace.Controls.Add(Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup)
        Me.WorkSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkSpace.Location = New System.Drawing.Point(3, 344)
        Me.WorkSpace.Name = "WorkSpace"
        Me.WorkSpace.Size = New System.Drawing.Size(781, 51)
        Me.WorkSpace.TabIndex = 5
        Me.WorkSpace.TabStop = False
        Me.WorkSpace.Tag = "Workspace"
        Me.WorkSpace.Text = "Workspace"
        '
        'AutomaticallySaveWorkspaceOnExitAndReloadOnStartup
        '
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.AutoSize = True
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Location = New System.Drawing.Point(19, 23)
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Name = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Size = New System.Drawing.Size(300, 17)
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.TabIndex = 0
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Tag = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.Text = "AutomaticallySaveWorkspaceOnExitAndReloadOnStartup"
        Me.AutomaticallySaveWorkspaceOnExitAndReloadOnStartup.UseVisualStyleBackColor = True
        '
        'OscilloscopeGroup
        '
        Me.OscilloscopeGroup.Controls.Add(Me.OSCILLOSCOPEMenu)
        Me.OscilloscopeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OscilloscopeGroup.Location = New System.Drawing.Point(445, 3)
        Me.OscilloscopeGroup.Name = "OscilloscopeGroup"
        Me.OscilloscopeGroup.Size = New System.Drawing.Size(166, 64)
        Me.OscilloscopeGroup.TabIndex = 7
        Me.OscilloscopeGroup.TabStop = False
        Me.OscilloscopeGroup.Tag = "OSCILLOSCOPEGROUP"
        Me.OscilloscopeGroup.Text = "OSCILLOSCOPE"
        '
        'OSCILLOSCOPEMenu
        '
        Me.OSCILLOSCOPEMenu.AutoSize = True
        Me.OSCILLOSCOPEMenu.Location = New System.Drawing.Point(6, 31)
        Me.OSCILLOSCOPEMenu.Name = "OSCILLOSCOPEMenu"
        Me.OSCILLOSCOPEMenu.Size = New System.Drawing.Size(29, 17)
        Me.OSCILLOSCOPEMenu.TabIndex = 2
        Me.OSCILLOSCOPEMenu.Tag = "OSCILLOSCOPE"
        Me.OSCILLOSCOPEMenu.Text = "-"
        Me.OSCILLOSCOPEMenu.UseVisualStyleBackColor = True
        '
        'DeviceEditorGroup
        '
        Me.DeviceEditorGroup.Controls.Add(Me.DEVICEEDITORMenu)
        Me.DeviceEditorGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeviceEditorGroup.Location = New System.Drawing.Point(101, 3)
        Me.DeviceEditorGroup.Name = "DeviceEditorGroup"
        Me.DeviceEditorGroup.Size = New System.Drawing.Size(166, 64)
        Me.DeviceEditorGroup.TabIndex = 5
        Me.DeviceEditorGroup.TabStop = False
        Me.DeviceEditorGroup.Tag = "DEVICEEDITORGROUP"
        Me.DeviceEditorGroup.Text = "DEVICE"
        '
        'DEVICEEDITORMenu
        '
        Me.DEVICEEDITORMenu.AutoSize = True
        Me.DEVICEEDITORMenu.Location = New System.Drawing.Point(6, 31)
        Me.DEVICEEDITORMenu.Name = "DEVICEEDITORMenu"
        Me.DEVICEEDITORMenu.Size = New System.Drawing.Size(29, 17)
        Me.DEVICEEDITORMenu.TabIndex = 2
        Me.DEVICEEDITORMenu.Tag = "DEVICEEDITOR"
        Me.DEVICEEDITORMenu.Text = "-"
        Me.DEVICEEDITORMenu.UseVisualStyleBackColor = True
        '
        'Applications
        '
        Me.Applications.ColumnCount = 5
        Me.Applications.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5!))
        Me.Applications.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.875!))
        Me.Applications.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.875!))
        Me.Applications.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.875!))
        Me.Applications.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.875!))
        Me.Applications.Controls.Add(Me.ECULoggerGroup, 4, 0)
        Me.Applications.Controls.Add(Me.FontSizeGroup, 0, 0)
        Me.Applications.Controls.Add(Me.OscilloscopeGroup, 3, 0)
        Me.Applications.Controls.Add(Me.DeviceEditorGroup, 1, 0)
        Me.Applications.Controls.Add(Me.Asap3Group, 2, 0)
        Me.Applications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Applications.Location = New System.Drawing.Point(0, 271)
        Me.Applications.Margin = New System.Windows.Forms.Padding(0)
        Me.Applications.Name = "Applications"
        Me.Applications.RowCount = 1
        Me.Applications.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Applications.Size = New System.Drawing.Size(787, 70)
        Me.Applications.TabIndex = 4
        '
        'ECULoggerGroup
        '
        Me.ECULoggerGroup.Controls.Add(Me.ECULOGGERMenu)
        Me.ECULoggerGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ECULoggerGroup.Location = New System.Drawing.Point(617, 3)
        Me.ECULoggerGroup.Name = "ECULoggerGroup"
        Me.ECULoggerGroup.Size = New System.Drawing.Size(167, 64)
        Me.ECULoggerGroup.TabIndex = 8
        Me.ECULoggerGroup.TabStop = False
        Me.ECULoggerGroup.Tag = "ECULOGGERGROUP"
        Me.ECULoggerGroup.Text = "ECULOGGER"
        '
        'ECULOGGERMenu
        '
        Me.ECULOGGERMenu.AutoSize = True
        Me.ECULOGGERMenu.Location = New System.Drawing.Point(6, 31)
        Me.ECULOGGERMenu.Name = "ECULOGGERMenu"
        Me.ECULOGGERMenu.Size = New System.Drawing.Size(29, 17)
        Me.ECULOGGERMenu.TabIndex = 2
        Me.ECULOGGERMenu.Tag = "ECULOGGER"
        Me.ECULOGGERMenu.Text = "-"
        Me.ECULOGGERMenu.UseVisualStyleBackColor = True
        '
        'MainTableLayout
        '
        Me.MainTableLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.Controls.Add(Me.LanguageGroup, 0, 0)
        Me.MainTableLayout.Controls.Add(Me.ELVENOLogger, 0, 6)
        Me.MainTableLayout.Controls.Add(Me.Applications, 0, 4)
        Me.MainTableLayout.Controls.Add(Me.WorkSpace, 0, 5)
        Me.MainTableLayout.Controls.Add(Me.ServerGroup, 0, 1)
        Me.MainTableLayout.Controls.Add(Me.look, 0, 3)
        Me.MainTableLayout.Controls.Add(Me.DataFolderGroup, 0, 2)
        Me.MainTableLayout.Location = New System.Drawing.Point(9, 5)
        Me.MainTableLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MainTableLayout.Name = "MainTableLayout"
        Me.MainTableLayout.RowCount = 8
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainTableLayout.Size = New System.Drawing.Size(787, 390)
        Me.MainTableLayout.TabIndex = 1
        '
        'DataFolderGroup
        '
        Me.DataFolderGroup.Controls.Add(Me.OpenDataFolder)
        Me.DataFolderGroup.Controls.Add(Me.DataFolderIsSubDirOfProgramdataOrCustom)
        Me.DataFolderGroup.Controls.Add(Me.DataFolderIsInstallationFolder)
        Me.DataFolderGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataFolderGroup.Location = New System.Drawing.Point(3, 117)
        Me.DataFolderGroup.Name = "DataFolderGroup"
        Me.DataFolderGroup.Size = New System.Drawing.Size(781, 94)
        Me.DataFolderGroup.TabIndex = 2
        Me.DataFolderGroup.TabStop = False
        Me.DataFolderGroup.Tag = "DataFolderGroup"
        Me.DataFolderGroup.Text = "data directory"
        '
        'OpenDataFolder
        '
        Me.OpenDataFolder.Location = New System.Drawing.Point(510, 33)
        Me.OpenDataFolder.Name = "OpenDataFolder"
        Me.OpenDataFolder.Size = New System.Drawing.Size(265, 30)
        Me.OpenDataFolder.TabIndex = 2
        Me.OpenDataFolder.Tag = "OpenDataFolder"
        Me.OpenDataFolder.Text = "open"
        Me.OpenDataFolder.UseVisualStyleBackColor = True
        '
        'DataFolderIsSubDirOfProgramdataOrCustom
        '
        Me.DataFolderIsSubDirOfProgramdataOrCustom.AutoSize = True
        Me.DataFolderIsSubDirOfProgramdataOrCustom.Location = New System.Drawing.Point(19, 56)
        Me.DataFolderIsSubDirOfProgramdataOrCustom.Name = "DataFolderIsSubDirOfProgramdataOrCustom"
        Me.DataFolderIsSubDirOfProgramdataOrCustom.Size = New System.Drawing.Size(118, 17)
        Me.DataFolderIsSubDirOfProgramdataOrCustom.TabIndex = 1
        Me.DataFolderIsSubDirOfProgramdataOrCustom.TabStop = True
        Me.DataFolderIsSubDirOfProgramdataOrCustom.Tag = "DataFolderIsCustom"
        Me.DataFolderIsSubDirOfProgramdataOrCustom.Text = "root data folder is ..."
        Me.DataFolderIsSubDirOfProgramdataOrCustom.UseVisualStyleBackColor = True
        '
        'DataFolderIsInstallationFolder
        '
        Me.DataFolderIsInstallationFolder.AutoSize = True
        Me.DataFolderIsInstallationFolder.Location = New System.Drawing.Point(19, 24)
        Me.DataFolderIsInstallationFolder.Name = "DataFolderIsInstallationFolder"
        Me.DataFolderIsInstallationFolder.Size = New System.Drawing.Size(205, 17)
        Me.DataFolderIsInstallationFolder.TabIndex = 0
        Me.DataFolderIsInstallationFolder.TabStop = True
        Me.DataFolderIsInstallationFolder.Tag = "DataFolderIsInstallationFolder"
        Me.DataFolderIsInstallationFolder.Text = "root data folder is the installation folder"
        Me.DataFolderIsInstallationFolder.UseVisualStyleBackColor = True
        '
        'Settings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(804, 457)
        Me.Controls.Add(Me.MainTableLayout)
        Me.Controls.Add(Me.XMLserver)
        Me.Controls.Add(Me.Connection)
        Me.Controls.Add(Me.CommandLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "-"
        Me.CommandLayout.ResumeLayout(False)
        Me.ProxyGroup.ResumeLayout(False)
        Me.ProxyGroup.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ProxySettingsLayout.ResumeLayout(False)
        Me.ProxySettingsLayout.PerformLayout()
        Me.look.ResumeLayout(False)
        Me.look.PerformLayout()
        Me.Connection.ResumeLayout(False)
        Me.Connection.PerformLayout()
        Me.XMLserver.ResumeLayout(False)
        Me.XMLserver.PerformLayout()
        Me.ELVENOLogger.ResumeLayout(False)
        Me.ELVENOLogger.PerformLayout()
        Me.FontSizeGroup.ResumeLayout(False)
        CType(Me.FontSizeInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Asap3Group.ResumeLayout(False)
        Me.Asap3Group.PerformLayout()
        Me.LanguageGroup.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ServerGroup.ResumeLayout(False)
        Me.iplayout.ResumeLayout(False)
        Me.iplayout.PerformLayout()
        CType(Me.IPTEXT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WorkSpace.ResumeLayout(False)
        Me.WorkSpace.PerformLayout()
        Me.OscilloscopeGroup.ResumeLayout(False)
        Me.OscilloscopeGroup.PerformLayout()
        Me.DeviceEditorGroup.ResumeLayout(False)
        Me.DeviceEditorGroup.PerformLayout()
        Me.Applications.ResumeLayout(False)
        Me.ECULoggerGroup.ResumeLayout(False)
        Me.ECULoggerGroup.PerformLayout()
        Me.MainTableLayout.ResumeLayout(False)
        Me.DataFolderGroup.ResumeLayout(False)
        Me.DataFolderGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ProxyGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ProxySettingsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HTTPProxyURI As System.Windows.Forms.TextBox
    Friend WithEvents HTTPProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents HTTPProxyURI_label As System.Windows.Forms.Label
    Friend WithEvents HTTPProxyPort_label As System.Windows.Forms.Label
    Friend WithEvents ProxyEnable As System.Windows.Forms.CheckBox
    Friend WithEvents look As System.Windows.Forms.GroupBox
    Friend WithEvents autohide As System.Windows.Forms.CheckBox
    Friend WithEvents MainWindowBorderIsVisible As System.Windows.Forms.CheckBox
    Friend WithEvents AllowDataDownloadToCheckForUpdates As System.Windows.Forms.CheckBox
    Friend WithEvents Connection As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents DefualtProxyO As System.Windows.Forms.RadioButton
    Friend WithEvents CustomProxyO As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents XMLserver As System.Windows.Forms.GroupBox
    Friend WithEvents UseXMLServer As System.Windows.Forms.CheckBox
    Friend WithEvents ELVENOLogger As System.Windows.Forms.GroupBox
    Friend WithEvents PowerOffIfELVENOLoggerIsInContinuousModeAndPCIsOnBattery As System.Windows.Forms.CheckBox
    Friend WithEvents FontSizeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FontSizeInput As DevComponents.Editors.IntegerInput
    Friend WithEvents ASAPMenu As System.Windows.Forms.CheckBox
    Friend WithEvents Asap3Group As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HTTPProxyURID As System.Windows.Forms.TextBox
    Friend WithEvents HTTPProxyPortD As System.Windows.Forms.TextBox
    Friend WithEvents HTTPProxyURI_labelD As System.Windows.Forms.Label
    Friend WithEvents HTTPProxyPort_labelD As System.Windows.Forms.Label
    Friend WithEvents LanguageGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ServerGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents iplayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents IPTEXT As DevComponents.Editors.IpAddressInput
    Friend WithEvents OtherPcOption As System.Windows.Forms.RadioButton
    Friend WithEvents SearchForServer As System.Windows.Forms.Button
    Friend WithEvents ThisPcOption As System.Windows.Forms.RadioButton
    Friend WithEvents LanguageCombo As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents Italiano As DevComponents.Editors.ComboItem
    Friend WithEvents English As DevComponents.Editors.ComboItem
    Friend WithEvents WorkSpace As System.Windows.Forms.GroupBox
    Friend WithEvents AutomaticallySaveWorkspaceOnExitAndReloadOnStartup As System.Windows.Forms.CheckBox
    Friend WithEvents OscilloscopeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OSCILLOSCOPEMenu As System.Windows.Forms.CheckBox
    Friend WithEvents DeviceEditorGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DEVICEEDITORMenu As System.Windows.Forms.CheckBox
    Friend WithEvents Applications As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ECULoggerGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ECULOGGERMenu As System.Windows.Forms.CheckBox
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataFolderGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DataFolderIsSubDirOfProgramdataOrCustom As System.Windows.Forms.RadioButton
    Friend WithEvents DataFolderIsInstallationFolder As System.Windows.Forms.RadioButton
    Friend WithEvents OpenDataFolder As System.Windows.Forms.Button

End Class
End Namespace
