Namespace MelriZa
Partial Class frmLog
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLog))
        Me.OutputFileGroup = New System.Windows.Forms.GroupBox
        Me.SplitterLayout = New System.Windows.Forms.TableLayoutPanel
        Me.StopAndRestartLayout = New System.Windows.Forms.TableLayoutPanel
        Me.Panel13 = New System.Windows.Forms.Panel
        Me.NewIntervalLabel = New System.Windows.Forms.Label
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.StopAndRestartInterval = New System.Windows.Forms.TextBox
        Me.Panel15 = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.AutoSaveIntervalLyoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.AutoSaveIntervalLabel = New System.Windows.Forms.Label
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.AutoSaveInterval = New System.Windows.Forms.TextBox
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.PlaySound = New System.Windows.Forms.CheckBox
        Me.OutputLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OutputFileLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OutputDirectoryLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OutputDirectoryValue = New System.Windows.Forms.TextBox
        Me.OutputDirectoryBrowse = New System.Windows.Forms.Button
        Me.OutputDirectoryLabel = New System.Windows.Forms.Label
        Me.EBL = New System.Windows.Forms.CheckBox
        Me.ETL = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.MDF = New System.Windows.Forms.CheckBox
        Me.MDFCustomExtension = New System.Windows.Forms.TextBox
        Me.WriteSpeedGroup = New System.Windows.Forms.GroupBox
        Me.WriteSpeedLayout = New System.Windows.Forms.TableLayoutPanel
        Me.standardPeriodlayout = New System.Windows.Forms.TableLayoutPanel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LogTime = New System.Windows.Forms.TextBox
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.AlternateIntervalGroup = New System.Windows.Forms.GroupBox
        Me.AlternateLayout = New System.Windows.Forms.TableLayoutPanel
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
        Me.LabelAfterHF = New System.Windows.Forms.Label
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.TAfterAlternativeInterval = New System.Windows.Forms.NumericUpDown
        Me.AlternativeIntervalConditionLayout = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ConditionResultTextBoxAlternativeInterval = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ConditionTextBoxAlternativeInterval = New System.Windows.Forms.TextBox
        Me.alternatePeriodLayout = New System.Windows.Forms.TableLayoutPanel
        Me.AlternativeIntervalEnable = New System.Windows.Forms.CheckBox
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.LogAlternativeTime = New System.Windows.Forms.TextBox
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.TimeInFile = New System.Windows.Forms.CheckBox
        Me.TimeFormatGroup = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TimeFormatLayout = New System.Windows.Forms.TableLayoutPanel
        Me.Topt_1 = New System.Windows.Forms.RadioButton
        Me.Topt_0 = New System.Windows.Forms.RadioButton
        Me.idcaninfile = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.puntoevirgola = New System.Windows.Forms.TextBox
        Me.DescriptionGroup = New System.Windows.Forms.GroupBox
        Me.LogDesc = New System.Windows.Forms.TextBox
        Me.CommandsLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.OptionalFieldsGroup = New System.Windows.Forms.GroupBox
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me._components)
        Me.ChannelNameGroup = New System.Windows.Forms.GroupBox
        Me.ChannelNameLayout = New System.Windows.Forms.TableLayoutPanel
        Me.channelname_customtitle_option = New System.Windows.Forms.RadioButton
        Me.channelname_factoryname_option = New System.Windows.Forms.RadioButton
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ActivationGroup = New System.Windows.Forms.GroupBox
        Me.conditionLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ConditionEditorLayout = New System.Windows.Forms.TableLayoutPanel
        Me.conditionResultGroup = New System.Windows.Forms.GroupBox
        Me.ConditionResultTextBox = New System.Windows.Forms.TextBox
        Me.conditionGroup = New System.Windows.Forms.GroupBox
        Me.ConditionTextBox = New System.Windows.Forms.TextBox
        Me.BeforeAfterlayout = New System.Windows.Forms.TableLayoutPanel
        Me.AfterLayout = New System.Windows.Forms.TableLayoutPanel
        Me.forEverFlag = New System.Windows.Forms.RadioButton
        Me.LabelAfter = New System.Windows.Forms.Label
        Me.TimeAfterEnabled = New System.Windows.Forms.RadioButton
        Me.LabelSep = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.TAfter = New System.Windows.Forms.NumericUpDown
        Me.BeforeLayout = New System.Windows.Forms.TableLayoutPanel
        Me.LabelBefore = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TBefore = New System.Windows.Forms.NumericUpDown
        Me.ConditionEnablePanel = New System.Windows.Forms.Panel
        Me.AMC = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.MarkerGroup = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.MarkerColorCommand = New System.Windows.Forms.Button
        Me.MarkerColorPreview = New System.Windows.Forms.Panel
        Me.MarkerColorLabel = New System.Windows.Forms.Label
        Me.ColumnHeaderFormat = New System.Windows.Forms.TableLayoutPanel
        Me.channelnamesupergroup = New System.Windows.Forms.GroupBox
        Me.AddDeviceNameAsPrexif = New System.Windows.Forms.CheckBox
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.GroupPanel1 = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.VScrollBarAdv1 = New DevComponents.DotNetBar.VScrollBarAdv
        Me.OutputFileGroup.SuspendLayout()
        Me.SplitterLayout.SuspendLayout()
        Me.StopAndRestartLayout.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.AutoSaveIntervalLyoutPanel.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.OutputLayout.SuspendLayout()
        Me.OutputFileLayout.SuspendLayout()
        Me.OutputDirectoryLayout.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.WriteSpeedGroup.SuspendLayout()
        Me.WriteSpeedLayout.SuspendLayout()
        Me.standardPeriodlayout.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.AlternateIntervalGroup.SuspendLayout()
        Me.AlternateLayout.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.TAfterAlternativeInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AlternativeIntervalConditionLayout.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.alternatePeriodLayout.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.TimeFormatGroup.SuspendLayout()
        Me.TimeFormatLayout.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.DescriptionGroup.SuspendLayout()
        Me.CommandsLayout.SuspendLayout()
        Me.OptionalFieldsGroup.SuspendLayout()
        Me.ChannelNameGroup.SuspendLayout()
        Me.ChannelNameLayout.SuspendLayout()
        Me.MainLayout.SuspendLayout()
        Me.ActivationGroup.SuspendLayout()
        Me.conditionLayout.SuspendLayout()
        Me.ConditionEditorLayout.SuspendLayout()
        Me.conditionResultGroup.SuspendLayout()
        Me.conditionGroup.SuspendLayout()
        Me.BeforeAfterlayout.SuspendLayout()
        Me.AfterLayout.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.TAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BeforeLayout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.TBefore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConditionEnablePanel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.MarkerGroup.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.ColumnHeaderFormat.SuspendLayout()
        Me.channelnamesupergroup.SuspendLayout()
        Me.GroupPanel1.SuspendLayout()
        Me.SuspendLayout()
        'OutputFileGroup
        Me.OutputFileGroup.Controls.Add(Me.SplitterLayout)
        Me.OutputFileGroup.Controls.Add(Me.OutputLayout)
        Me.OutputFileGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputFileGroup.Location = New System.Drawing.Point(0, 0)
        Me.OutputFileGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputFileGroup.Name = "OutputFileGroup"
        Me.OutputFileGroup.Size = New System.Drawing.Size(751, 105)
        Me.OutputFileGroup.TabIndex = 0
        Me.OutputFileGroup.TabStop = False
        Me.OutputFileGroup.Tag = "FRAME_FILE"
        Me.OutputFileGroup.Text = "output file"
        'SplitterLayout
        Me.SplitterLayout.ColumnCount = 1
        Me.SplitterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SplitterLayout.Controls.Add(Me.StopAndRestartLayout, 0, 1)
        Me.SplitterLayout.Controls.Add(Me.AutoSaveIntervalLyoutPanel, 0, 0)
        Me.SplitterLayout.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterLayout.Location = New System.Drawing.Point(3, 52)
        Me.SplitterLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitterLayout.Name = "SplitterLayout"
        Me.SplitterLayout.RowCount = 2
        Me.SplitterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.SplitterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.SplitterLayout.Size = New System.Drawing.Size(745, 50)
        Me.SplitterLayout.TabIndex = 5
        'StopAndRestartLayout
        Me.StopAndRestartLayout.ColumnCount = 5
        Me.StopAndRestartLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StopAndRestartLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.StopAndRestartLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.StopAndRestartLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.StopAndRestartLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.StopAndRestartLayout.Controls.Add(Me.Panel13, 0, 0)
        Me.StopAndRestartLayout.Controls.Add(Me.Panel14, 1, 0)
        Me.StopAndRestartLayout.Controls.Add(Me.Panel15, 2, 0)
        Me.StopAndRestartLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.StopAndRestartLayout.Location = New System.Drawing.Point(0, 25)
        Me.StopAndRestartLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.StopAndRestartLayout.Name = "StopAndRestartLayout"
        Me.StopAndRestartLayout.RowCount = 1
        Me.StopAndRestartLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.StopAndRestartLayout.Size = New System.Drawing.Size(745, 20)
        Me.StopAndRestartLayout.TabIndex = 5
        'Panel13
        Me.Panel13.Controls.Add(Me.NewIntervalLabel)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(0, 0)
        Me.Panel13.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(372, 20)
        Me.Panel13.TabIndex = 1
        'NewIntervalLabel
        Me.NewIntervalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewIntervalLabel.Location = New System.Drawing.Point(0, 0)
        Me.NewIntervalLabel.Name = "NewIntervalLabel"
        Me.NewIntervalLabel.Size = New System.Drawing.Size(372, 20)
        Me.NewIntervalLabel.TabIndex = 0
        Me.NewIntervalLabel.Tag = "STOPANDRESTARTINTERVALLABEL"
        Me.NewIntervalLabel.Text = "stop and restart interval (0= disabled)"
        Me.NewIntervalLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel14
        Me.Panel14.Controls.Add(Me.StopAndRestartInterval)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel14.Location = New System.Drawing.Point(372, 0)
        Me.Panel14.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(74, 20)
        Me.Panel14.TabIndex = 2
        'StopAndRestartInterval
        Me.StopAndRestartInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopAndRestartInterval.Location = New System.Drawing.Point(0, 0)
        Me.StopAndRestartInterval.Name = "StopAndRestartInterval"
        Me.StopAndRestartInterval.Size = New System.Drawing.Size(74, 20)
        Me.StopAndRestartInterval.TabIndex = 1
        'Panel15
        Me.Panel15.Controls.Add(Me.Label7)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel15.Location = New System.Drawing.Point(446, 0)
        Me.Panel15.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(37, 20)
        Me.Panel15.TabIndex = 3
        'Label7
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(0, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 20)
        Me.Label7.TabIndex = 2
        Me.Label7.Tag = "TEXT4"
        Me.Label7.Text = "s"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'AutoSaveIntervalLyoutPanel
        Me.AutoSaveIntervalLyoutPanel.ColumnCount = 5
        Me.AutoSaveIntervalLyoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AutoSaveIntervalLyoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.AutoSaveIntervalLyoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.AutoSaveIntervalLyoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.AutoSaveIntervalLyoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.AutoSaveIntervalLyoutPanel.Controls.Add(Me.Panel10, 0, 0)
        Me.AutoSaveIntervalLyoutPanel.Controls.Add(Me.Panel11, 1, 0)
        Me.AutoSaveIntervalLyoutPanel.Controls.Add(Me.Panel12, 2, 0)
        Me.AutoSaveIntervalLyoutPanel.Controls.Add(Me.PlaySound, 4, 0)
        Me.AutoSaveIntervalLyoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.AutoSaveIntervalLyoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.AutoSaveIntervalLyoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.AutoSaveIntervalLyoutPanel.Name = "AutoSaveIntervalLyoutPanel"
        Me.AutoSaveIntervalLyoutPanel.RowCount = 1
        Me.AutoSaveIntervalLyoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AutoSaveIntervalLyoutPanel.Size = New System.Drawing.Size(745, 20)
        Me.AutoSaveIntervalLyoutPanel.TabIndex = 4
        'Panel10
        Me.Panel10.Controls.Add(Me.AutoSaveIntervalLabel)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(0, 0)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(372, 20)
        Me.Panel10.TabIndex = 1
        'AutoSaveIntervalLabel
        Me.AutoSaveIntervalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutoSaveIntervalLabel.Location = New System.Drawing.Point(0, 0)
        Me.AutoSaveIntervalLabel.Name = "AutoSaveIntervalLabel"
        Me.AutoSaveIntervalLabel.Size = New System.Drawing.Size(372, 20)
        Me.AutoSaveIntervalLabel.TabIndex = 0
        Me.AutoSaveIntervalLabel.Tag = "AUTOSAVEINTERVALLABEL"
        Me.AutoSaveIntervalLabel.Text = "auto save interval (0= disabled)"
        Me.AutoSaveIntervalLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel11
        Me.Panel11.Controls.Add(Me.AutoSaveInterval)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(372, 0)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(74, 20)
        Me.Panel11.TabIndex = 2
        'AutoSaveInterval
        Me.AutoSaveInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutoSaveInterval.Location = New System.Drawing.Point(0, 0)
        Me.AutoSaveInterval.Name = "AutoSaveInterval"
        Me.AutoSaveInterval.Size = New System.Drawing.Size(74, 20)
        Me.AutoSaveInterval.TabIndex = 1
        'Panel12
        Me.Panel12.Controls.Add(Me.Label6)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(446, 0)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(37, 20)
        Me.Panel12.TabIndex = 3
        'Label6
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 20)
        Me.Label6.TabIndex = 2
        Me.Label6.Tag = "TEXT4"
        Me.Label6.Text = "s"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'PlaySound
        Me.PlaySound.AutoSize = True
        Me.PlaySound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PlaySound.Location = New System.Drawing.Point(520, 0)
        Me.PlaySound.Margin = New System.Windows.Forms.Padding(0)
        Me.PlaySound.Name = "PlaySound"
        Me.PlaySound.Size = New System.Drawing.Size(225, 20)
        Me.PlaySound.TabIndex = 4
        Me.PlaySound.Tag = "AUTOSAVEPLAYSOUNDLABEL"
        Me.PlaySound.Text = "play sound"
        Me.PlaySound.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.PlaySound.UseVisualStyleBackColor = True
        'OutputLayout
        Me.OutputLayout.ColumnCount = 1
        Me.OutputLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OutputLayout.Controls.Add(Me.OutputFileLayout, 0, 0)
        Me.OutputLayout.Location = New System.Drawing.Point(3, 16)
        Me.OutputLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputLayout.Name = "OutputLayout"
        Me.OutputLayout.RowCount = 2
        Me.OutputLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.OutputLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OutputLayout.Size = New System.Drawing.Size(727, 25)
        Me.OutputLayout.TabIndex = 3
        'OutputFileLayout
        Me.OutputFileLayout.ColumnCount = 4
        Me.OutputFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.OutputFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.OutputFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.OutputFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.OutputFileLayout.Controls.Add(Me.OutputDirectoryLayout, 3, 0)
        Me.OutputFileLayout.Controls.Add(Me.EBL, 0, 0)
        Me.OutputFileLayout.Controls.Add(Me.ETL, 1, 0)
        Me.OutputFileLayout.Controls.Add(Me.TableLayoutPanel4, 2, 0)
        Me.OutputFileLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputFileLayout.Location = New System.Drawing.Point(0, 0)
        Me.OutputFileLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputFileLayout.Name = "OutputFileLayout"
        Me.OutputFileLayout.RowCount = 1
        Me.OutputFileLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OutputFileLayout.Size = New System.Drawing.Size(727, 26)
        Me.OutputFileLayout.TabIndex = 0
        'OutputDirectoryLayout
        Me.OutputDirectoryLayout.ColumnCount = 3
        Me.OutputDirectoryLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.OutputDirectoryLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OutputDirectoryLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.OutputDirectoryLayout.Controls.Add(Me.OutputDirectoryValue, 1, 0)
        Me.OutputDirectoryLayout.Controls.Add(Me.OutputDirectoryBrowse, 2, 0)
        Me.OutputDirectoryLayout.Controls.Add(Me.OutputDirectoryLabel, 0, 0)
        Me.OutputDirectoryLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputDirectoryLayout.Location = New System.Drawing.Point(435, 0)
        Me.OutputDirectoryLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputDirectoryLayout.Name = "OutputDirectoryLayout"
        Me.OutputDirectoryLayout.RowCount = 1
        Me.OutputDirectoryLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OutputDirectoryLayout.Size = New System.Drawing.Size(292, 26)
        Me.OutputDirectoryLayout.TabIndex = 3
        'OutputDirectoryValue
        Me.OutputDirectoryValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputDirectoryValue.Location = New System.Drawing.Point(103, 3)
        Me.OutputDirectoryValue.Name = "OutputDirectoryValue"
        Me.OutputDirectoryValue.ReadOnly = True
        Me.OutputDirectoryValue.Size = New System.Drawing.Size(157, 20)
        Me.OutputDirectoryValue.TabIndex = 1
        'OutputDirectoryBrowse
        Me.OutputDirectoryBrowse.Dock = System.Windows.Forms.DockStyle.Top
        Me.OutputDirectoryBrowse.Location = New System.Drawing.Point(263, 0)
        Me.OutputDirectoryBrowse.Margin = New System.Windows.Forms.Padding(0)
        Me.OutputDirectoryBrowse.Name = "OutputDirectoryBrowse"
        Me.OutputDirectoryBrowse.Size = New System.Drawing.Size(29, 25)
        Me.OutputDirectoryBrowse.TabIndex = 2
        Me.OutputDirectoryBrowse.Text = "..."
        Me.OutputDirectoryBrowse.UseVisualStyleBackColor = True
        'OutputDirectoryLabel
        Me.OutputDirectoryLabel.AutoSize = True
        Me.OutputDirectoryLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputDirectoryLabel.Location = New System.Drawing.Point(3, 0)
        Me.OutputDirectoryLabel.Name = "OutputDirectoryLabel"
        Me.OutputDirectoryLabel.Size = New System.Drawing.Size(94, 26)
        Me.OutputDirectoryLabel.TabIndex = 0
        Me.OutputDirectoryLabel.Tag = "LABELOUTPUTFULLPATH"
        Me.OutputDirectoryLabel.Text = "dir"
        Me.OutputDirectoryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'EBL
        Me.EBL.AutoSize = True
        Me.EBL.Location = New System.Drawing.Point(3, 3)
        Me.EBL.Name = "EBL"
        Me.EBL.Size = New System.Drawing.Size(46, 17)
        Me.EBL.TabIndex = 0
        Me.EBL.Tag = "OPT_EBL"
        Me.EBL.Text = "EBL"
        Me.EBL.UseVisualStyleBackColor = True
        'ETL
        Me.ETL.AutoSize = True
        Me.ETL.Location = New System.Drawing.Point(148, 3)
        Me.ETL.Name = "ETL"
        Me.ETL.Size = New System.Drawing.Size(46, 17)
        Me.ETL.TabIndex = 1
        Me.ETL.Tag = "OPT_ETL"
        Me.ETL.Text = "ETL"
        Me.ETL.UseVisualStyleBackColor = True
        'TableLayoutPanel4
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.75862!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 37.24138!))
        Me.TableLayoutPanel4.Controls.Add(Me.MDF, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.MDFCustomExtension, 1, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(290, 0)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(145, 26)
        Me.TableLayoutPanel4.TabIndex = 2
        'MDF
        Me.MDF.AutoSize = True
        Me.MDF.Location = New System.Drawing.Point(3, 3)
        Me.MDF.Name = "MDF"
        Me.MDF.Size = New System.Drawing.Size(49, 17)
        Me.MDF.TabIndex = 0
        Me.MDF.Tag = "OPT_MDF"
        Me.MDF.Text = "MDF"
        Me.MDF.UseVisualStyleBackColor = True
        'MDFCustomExtension
        Me.MDFCustomExtension.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MDFCustomExtension.Location = New System.Drawing.Point(94, 3)
        Me.MDFCustomExtension.Name = "MDFCustomExtension"
        Me.MDFCustomExtension.Size = New System.Drawing.Size(48, 20)
        Me.MDFCustomExtension.TabIndex = 1
        'WriteSpeedGroup
        Me.WriteSpeedGroup.Controls.Add(Me.WriteSpeedLayout)
        Me.WriteSpeedGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WriteSpeedGroup.Location = New System.Drawing.Point(0, 298)
        Me.WriteSpeedGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.WriteSpeedGroup.Name = "WriteSpeedGroup"
        Me.WriteSpeedGroup.Size = New System.Drawing.Size(751, 176)
        Me.WriteSpeedGroup.TabIndex = 3
        Me.WriteSpeedGroup.TabStop = False
        Me.WriteSpeedGroup.Tag = "FRAME_SPEED"
        Me.WriteSpeedGroup.Text = "write speed"
        'WriteSpeedLayout
        Me.WriteSpeedLayout.ColumnCount = 1
        Me.WriteSpeedLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.WriteSpeedLayout.Controls.Add(Me.standardPeriodlayout, 0, 0)
        Me.WriteSpeedLayout.Controls.Add(Me.AlternateIntervalGroup, 0, 1)
        Me.WriteSpeedLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WriteSpeedLayout.Location = New System.Drawing.Point(3, 16)
        Me.WriteSpeedLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.WriteSpeedLayout.Name = "WriteSpeedLayout"
        Me.WriteSpeedLayout.RowCount = 2
        Me.WriteSpeedLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.WriteSpeedLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.WriteSpeedLayout.Size = New System.Drawing.Size(745, 157)
        Me.WriteSpeedLayout.TabIndex = 3
        'standardPeriodlayout
        Me.standardPeriodlayout.ColumnCount = 3
        Me.standardPeriodlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.standardPeriodlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.standardPeriodlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.standardPeriodlayout.Controls.Add(Me.Panel3, 0, 0)
        Me.standardPeriodlayout.Controls.Add(Me.Panel2, 1, 0)
        Me.standardPeriodlayout.Controls.Add(Me.Panel5, 2, 0)
        Me.standardPeriodlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.standardPeriodlayout.Location = New System.Drawing.Point(0, 0)
        Me.standardPeriodlayout.Margin = New System.Windows.Forms.Padding(0)
        Me.standardPeriodlayout.Name = "standardPeriodlayout"
        Me.standardPeriodlayout.RowCount = 1
        Me.standardPeriodlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.standardPeriodlayout.Size = New System.Drawing.Size(745, 20)
        Me.standardPeriodlayout.TabIndex = 2
        'Panel3
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(372, 20)
        Me.Panel3.TabIndex = 1
        'Label1
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(372, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "STANDARDINTERVALLABEL"
        Me.Label1.Text = "min timer interval (<.1= fastest)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel2
        Me.Panel2.Controls.Add(Me.LogTime)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(372, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(74, 20)
        Me.Panel2.TabIndex = 2
        'LogTime
        Me.LogTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogTime.Location = New System.Drawing.Point(0, 0)
        Me.LogTime.Name = "LogTime"
        Me.LogTime.Size = New System.Drawing.Size(74, 20)
        Me.LogTime.TabIndex = 1
        'Panel5
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(446, 0)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(299, 20)
        Me.Panel5.TabIndex = 3
        'Label2
        Me.Label2.Location = New System.Drawing.Point(3, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "TEXT4"
        Me.Label2.Text = "s"
        'AlternateIntervalGroup
        Me.AlternateIntervalGroup.Controls.Add(Me.AlternateLayout)
        Me.AlternateIntervalGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlternateIntervalGroup.Location = New System.Drawing.Point(3, 23)
        Me.AlternateIntervalGroup.Name = "AlternateIntervalGroup"
        Me.AlternateIntervalGroup.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.AlternateIntervalGroup.Size = New System.Drawing.Size(739, 131)
        Me.AlternateIntervalGroup.TabIndex = 3
        Me.AlternateIntervalGroup.TabStop = False
        Me.AlternateIntervalGroup.Tag = "FRAME_ALTERNATIVEINTERVAL"
        Me.AlternateIntervalGroup.Text = "alternative interval"
        'AlternateLayout
        Me.AlternateLayout.ColumnCount = 1
        Me.AlternateLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AlternateLayout.Controls.Add(Me.TableLayoutPanel3, 0, 2)
        Me.AlternateLayout.Controls.Add(Me.AlternativeIntervalConditionLayout, 0, 1)
        Me.AlternateLayout.Controls.Add(Me.alternatePeriodLayout, 0, 0)
        Me.AlternateLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlternateLayout.Location = New System.Drawing.Point(3, 13)
        Me.AlternateLayout.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.AlternateLayout.Name = "AlternateLayout"
        Me.AlternateLayout.RowCount = 3
        Me.AlternateLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.AlternateLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AlternateLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.AlternateLayout.Size = New System.Drawing.Size(733, 115)
        Me.AlternateLayout.TabIndex = 4
        'TableLayoutPanel3
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.LabelAfterHF, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel9, 2, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 89)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(733, 26)
        Me.TableLayoutPanel3.TabIndex = 5
        'LabelAfterHF
        Me.LabelAfterHF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelAfterHF.Location = New System.Drawing.Point(39, 0)
        Me.LabelAfterHF.Name = "LabelAfterHF"
        Me.LabelAfterHF.Size = New System.Drawing.Size(470, 22)
        Me.LabelAfterHF.TabIndex = 1
        Me.LabelAfterHF.Tag = "LABELAFTER"
        Me.LabelAfterHF.Text = "LA"
        Me.LabelAfterHF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel9
        Me.Panel9.Controls.Add(Me.TAfterAlternativeInterval)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(512, 0)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(73, 22)
        Me.Panel9.TabIndex = 5
        'TAfterAlternativeInterval
        Me.TAfterAlternativeInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TAfterAlternativeInterval.Location = New System.Drawing.Point(0, 0)
        Me.TAfterAlternativeInterval.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TAfterAlternativeInterval.Name = "TAfterAlternativeInterval"
        Me.TAfterAlternativeInterval.Size = New System.Drawing.Size(73, 20)
        Me.TAfterAlternativeInterval.TabIndex = 0
        'AlternativeIntervalConditionLayout
        Me.AlternativeIntervalConditionLayout.ColumnCount = 2
        Me.AlternativeIntervalConditionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AlternativeIntervalConditionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AlternativeIntervalConditionLayout.Controls.Add(Me.GroupBox2, 1, 0)
        Me.AlternativeIntervalConditionLayout.Controls.Add(Me.GroupBox3, 0, 0)
        Me.AlternativeIntervalConditionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlternativeIntervalConditionLayout.Location = New System.Drawing.Point(3, 20)
        Me.AlternativeIntervalConditionLayout.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.AlternativeIntervalConditionLayout.Name = "AlternativeIntervalConditionLayout"
        Me.AlternativeIntervalConditionLayout.RowCount = 1
        Me.AlternativeIntervalConditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AlternativeIntervalConditionLayout.Size = New System.Drawing.Size(727, 69)
        Me.AlternativeIntervalConditionLayout.TabIndex = 4
        'GroupBox2
        Me.GroupBox2.Controls.Add(Me.ConditionResultTextBoxAlternativeInterval)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(363, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(364, 69)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "FRAME_CONDITION_CHECK"
        Me.GroupBox2.Text = "cond res"
        'ConditionResultTextBoxAlternativeInterval
        Me.ConditionResultTextBoxAlternativeInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionResultTextBoxAlternativeInterval.Location = New System.Drawing.Point(3, 16)
        Me.ConditionResultTextBoxAlternativeInterval.Multiline = True
        Me.ConditionResultTextBoxAlternativeInterval.Name = "ConditionResultTextBoxAlternativeInterval"
        Me.ConditionResultTextBoxAlternativeInterval.ReadOnly = True
        Me.ConditionResultTextBoxAlternativeInterval.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ConditionResultTextBoxAlternativeInterval.Size = New System.Drawing.Size(358, 50)
        Me.ConditionResultTextBoxAlternativeInterval.TabIndex = 0
        'GroupBox3
        Me.GroupBox3.Controls.Add(Me.ConditionTextBoxAlternativeInterval)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(363, 69)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "FRAME_CONDITION"
        Me.GroupBox3.Text = "cond"
        'ConditionTextBoxAlternativeInterval
        Me.ConditionTextBoxAlternativeInterval.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ConditionTextBoxAlternativeInterval.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ConditionTextBoxAlternativeInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionTextBoxAlternativeInterval.Location = New System.Drawing.Point(3, 16)
        Me.ConditionTextBoxAlternativeInterval.Name = "ConditionTextBoxAlternativeInterval"
        Me.ConditionTextBoxAlternativeInterval.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ConditionTextBoxAlternativeInterval.Size = New System.Drawing.Size(357, 20)
        Me.ConditionTextBoxAlternativeInterval.TabIndex = 0
        'alternatePeriodLayout
        Me.alternatePeriodLayout.ColumnCount = 4
        Me.alternatePeriodLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.alternatePeriodLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.alternatePeriodLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.alternatePeriodLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.alternatePeriodLayout.Controls.Add(Me.AlternativeIntervalEnable, 0, 0)
        Me.alternatePeriodLayout.Controls.Add(Me.Panel6, 1, 0)
        Me.alternatePeriodLayout.Controls.Add(Me.Panel7, 2, 0)
        Me.alternatePeriodLayout.Controls.Add(Me.Panel8, 3, 0)
        Me.alternatePeriodLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.alternatePeriodLayout.Location = New System.Drawing.Point(3, 0)
        Me.alternatePeriodLayout.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.alternatePeriodLayout.Name = "alternatePeriodLayout"
        Me.alternatePeriodLayout.RowCount = 1
        Me.alternatePeriodLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.alternatePeriodLayout.Size = New System.Drawing.Size(727, 20)
        Me.alternatePeriodLayout.TabIndex = 3
        'AlternativeIntervalEnable
        Me.AlternativeIntervalEnable.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AlternativeIntervalEnable.Location = New System.Drawing.Point(0, 0)
        Me.AlternativeIntervalEnable.Margin = New System.Windows.Forms.Padding(0)
        Me.AlternativeIntervalEnable.Name = "AlternativeIntervalEnable"
        Me.AlternativeIntervalEnable.Size = New System.Drawing.Size(98, 20)
        Me.AlternativeIntervalEnable.TabIndex = 4
        Me.AlternativeIntervalEnable.Tag = "CHK3"
        Me.AlternativeIntervalEnable.Text = "en"
        Me.AlternativeIntervalEnable.UseVisualStyleBackColor = True
        'Panel6
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(109, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(254, 20)
        Me.Panel6.TabIndex = 1
        'Label3
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(254, 20)
        Me.Label3.TabIndex = 0
        Me.Label3.Tag = "ALTERNATIVEINTERVALLABEL"
        Me.Label3.Text = "min timer interval (<.1= fastest)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel7
        Me.Panel7.Controls.Add(Me.LogAlternativeTime)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(363, 0)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(72, 20)
        Me.Panel7.TabIndex = 2
        'LogAlternativeTime
        Me.LogAlternativeTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.LogAlternativeTime.Location = New System.Drawing.Point(0, 0)
        Me.LogAlternativeTime.Name = "LogAlternativeTime"
        Me.LogAlternativeTime.Size = New System.Drawing.Size(72, 20)
        Me.LogAlternativeTime.TabIndex = 1
        'Panel8
        Me.Panel8.Controls.Add(Me.Label4)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(435, 0)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(292, 20)
        Me.Panel8.TabIndex = 3
        'Label4
        Me.Label4.Location = New System.Drawing.Point(3, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(13, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Tag = "TEXT4"
        Me.Label4.Text = "s"
        'TimeInFile
        Me.TimeInFile.AutoSize = True
        Me.TimeInFile.Location = New System.Drawing.Point(121, 9)
        Me.TimeInFile.Name = "TimeInFile"
        Me.TimeInFile.Size = New System.Drawing.Size(72, 17)
        Me.TimeInFile.TabIndex = 3
        Me.TimeInFile.Tag = "CHK0"
        Me.TimeInFile.Text = "time in file"
        Me.TimeInFile.UseVisualStyleBackColor = True
        Me.TimeInFile.Visible = False
        'TimeFormatGroup
        Me.TimeFormatGroup.Controls.Add(Me.Label5)
        Me.TimeFormatGroup.Controls.Add(Me.TimeFormatLayout)
        Me.TimeFormatGroup.Controls.Add(Me.TimeInFile)
        Me.TimeFormatGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFormatGroup.Location = New System.Drawing.Point(0, 0)
        Me.TimeFormatGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.TimeFormatGroup.Name = "TimeFormatGroup"
        Me.TimeFormatGroup.Size = New System.Drawing.Size(225, 64)
        Me.TimeFormatGroup.TabIndex = 0
        Me.TimeFormatGroup.TabStop = False
        Me.TimeFormatGroup.Tag = "FRAME_TIME"
        Me.TimeFormatGroup.Text = "time format"
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(48, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "s.mmm"
        'TimeFormatLayout
        Me.TimeFormatLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TimeFormatLayout.ColumnCount = 2
        Me.TimeFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.40078!))
        Me.TimeFormatLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 78.59922!))
        Me.TimeFormatLayout.Controls.Add(Me.Topt_1, 1, 0)
        Me.TimeFormatLayout.Controls.Add(Me.Topt_0, 0, 0)
        Me.TimeFormatLayout.Location = New System.Drawing.Point(88, 26)
        Me.TimeFormatLayout.Name = "TimeFormatLayout"
        Me.TimeFormatLayout.RowCount = 1
        Me.TimeFormatLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TimeFormatLayout.Size = New System.Drawing.Size(137, 26)
        Me.TimeFormatLayout.TabIndex = 5
        'Topt_1
        Me.Topt_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Topt_1.Location = New System.Drawing.Point(32, 3)
        Me.Topt_1.Name = "Topt_1"
        Me.Topt_1.Size = New System.Drawing.Size(102, 20)
        Me.Topt_1.TabIndex = 1
        Me.Topt_1.TabStop = True
        Me.Topt_1.Text = "yyyy/MM/dd HH:mm:ss.000"
        Me.Topt_1.UseVisualStyleBackColor = True
        Me.Topt_1.Visible = False
        'Topt_0
        Me.Topt_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Topt_0.Location = New System.Drawing.Point(3, 3)
        Me.Topt_0.Name = "Topt_0"
        Me.Topt_0.Size = New System.Drawing.Size(23, 20)
        Me.Topt_0.TabIndex = 0
        Me.Topt_0.TabStop = True
        Me.Topt_0.Text = "ms"
        Me.Topt_0.UseVisualStyleBackColor = True
        Me.Topt_0.Visible = False
        'idcaninfile
        Me.idcaninfile.AutoSize = True
        Me.idcaninfile.Location = New System.Drawing.Point(10, 15)
        Me.idcaninfile.Name = "idcaninfile"
        Me.idcaninfile.Size = New System.Drawing.Size(60, 17)
        Me.idcaninfile.TabIndex = 5
        Me.idcaninfile.Tag = "CHK1"
        Me.idcaninfile.Text = "IdInFile"
        Me.idcaninfile.UseVisualStyleBackColor = True
        'GroupBox4
        Me.GroupBox4.Controls.Add(Me.puntoevirgola)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(225, 0)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(526, 48)
        Me.GroupBox4.TabIndex = 6
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Tag = "TEXT3"
        Me.GroupBox4.Text = "semi-colon replacement string (if ; occurs in a text variable)"
        'puntoevirgola
        Me.puntoevirgola.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.puntoevirgola.Location = New System.Drawing.Point(10, 18)
        Me.puntoevirgola.Name = "puntoevirgola"
        Me.puntoevirgola.Size = New System.Drawing.Size(505, 20)
        Me.puntoevirgola.TabIndex = 0
        'DescriptionGroup
        Me.DescriptionGroup.Controls.Add(Me.LogDesc)
        Me.DescriptionGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionGroup.Location = New System.Drawing.Point(0, 592)
        Me.DescriptionGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.DescriptionGroup.Name = "DescriptionGroup"
        Me.DescriptionGroup.Size = New System.Drawing.Size(751, 42)
        Me.DescriptionGroup.TabIndex = 6
        Me.DescriptionGroup.TabStop = False
        Me.DescriptionGroup.Tag = "TEXT1"
        Me.DescriptionGroup.Text = "description"
        'LogDesc
        Me.LogDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LogDesc.Location = New System.Drawing.Point(10, 17)
        Me.LogDesc.Name = "LogDesc"
        Me.LogDesc.Size = New System.Drawing.Size(731, 20)
        Me.LogDesc.TabIndex = 0
        'CommandsLayout
        Me.CommandsLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandsLayout.ColumnCount = 2
        Me.CommandsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandsLayout.Controls.Add(Me.OK_Button, 0, 0)
        Me.CommandsLayout.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.CommandsLayout.Location = New System.Drawing.Point(563, 637)
        Me.CommandsLayout.Name = "CommandsLayout"
        Me.CommandsLayout.RowCount = 1
        Me.CommandsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CommandsLayout.Size = New System.Drawing.Size(185, 31)
        Me.CommandsLayout.TabIndex = 8
        'OK_Button
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(10, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(71, 25)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "CMD0"
        Me.OK_Button.Text = "OK"
        'Cancel_Button
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(103, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(71, 25)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "CMD1"
        Me.Cancel_Button.Text = "Cancel"
        'OptionalFieldsGroup
        Me.OptionalFieldsGroup.Controls.Add(Me.idcaninfile)
        Me.OptionalFieldsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionalFieldsGroup.Location = New System.Drawing.Point(0, 0)
        Me.OptionalFieldsGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.OptionalFieldsGroup.Name = "OptionalFieldsGroup"
        Me.OptionalFieldsGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.OptionalFieldsGroup.Size = New System.Drawing.Size(225, 48)
        Me.OptionalFieldsGroup.TabIndex = 5
        Me.OptionalFieldsGroup.TabStop = False
        Me.OptionalFieldsGroup.Tag = "FRAME_OPTIONS"
        Me.OptionalFieldsGroup.Text = "optional fields"
        'UpdateTimer
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 500
        'ChannelNameGroup
        Me.ChannelNameGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChannelNameGroup.Controls.Add(Me.ChannelNameLayout)
        Me.ChannelNameGroup.Location = New System.Drawing.Point(213, 13)
        Me.ChannelNameGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.ChannelNameGroup.Name = "ChannelNameGroup"
        Me.ChannelNameGroup.Size = New System.Drawing.Size(310, 45)
        Me.ChannelNameGroup.TabIndex = 1
        Me.ChannelNameGroup.TabStop = False
        Me.ChannelNameGroup.Tag = ""
        'ChannelNameLayout
        Me.ChannelNameLayout.ColumnCount = 2
        Me.ChannelNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChannelNameLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChannelNameLayout.Controls.Add(Me.channelname_customtitle_option, 0, 0)
        Me.ChannelNameLayout.Controls.Add(Me.channelname_factoryname_option, 1, 0)
        Me.ChannelNameLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChannelNameLayout.Location = New System.Drawing.Point(3, 16)
        Me.ChannelNameLayout.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.ChannelNameLayout.Name = "ChannelNameLayout"
        Me.ChannelNameLayout.RowCount = 1
        Me.ChannelNameLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChannelNameLayout.Size = New System.Drawing.Size(304, 26)
        Me.ChannelNameLayout.TabIndex = 0
        'channelname_customtitle_option
        Me.channelname_customtitle_option.AutoSize = True
        Me.channelname_customtitle_option.Dock = System.Windows.Forms.DockStyle.Fill
        Me.channelname_customtitle_option.Location = New System.Drawing.Point(3, 3)
        Me.channelname_customtitle_option.Name = "channelname_customtitle_option"
        Me.channelname_customtitle_option.Size = New System.Drawing.Size(146, 20)
        Me.channelname_customtitle_option.TabIndex = 0
        Me.channelname_customtitle_option.Tag = "CHANNELNAME_OPT0"
        Me.channelname_customtitle_option.Text = "customtitle_option"
        Me.channelname_customtitle_option.UseVisualStyleBackColor = True
        'channelname_factoryname_option
        Me.channelname_factoryname_option.AutoSize = True
        Me.channelname_factoryname_option.Dock = System.Windows.Forms.DockStyle.Fill
        Me.channelname_factoryname_option.Location = New System.Drawing.Point(155, 3)
        Me.channelname_factoryname_option.Name = "channelname_factoryname_option"
        Me.channelname_factoryname_option.Size = New System.Drawing.Size(146, 20)
        Me.channelname_factoryname_option.TabIndex = 1
        Me.channelname_factoryname_option.Tag = "CHANNELNAME_OPT1"
        Me.channelname_factoryname_option.Text = "factoryname_option"
        Me.channelname_factoryname_option.UseVisualStyleBackColor = True
        'MainLayout
        Me.MainLayout.BackColor = System.Drawing.Color.Transparent
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.OutputFileGroup, 0, 0)
        Me.MainLayout.Controls.Add(Me.CommandsLayout, 0, 9)
        Me.MainLayout.Controls.Add(Me.DescriptionGroup, 0, 8)
        Me.MainLayout.Controls.Add(Me.WriteSpeedGroup, 0, 3)
        Me.MainLayout.Controls.Add(Me.ActivationGroup, 0, 2)
        Me.MainLayout.Controls.Add(Me.TableLayoutPanel1, 0, 7)
        Me.MainLayout.Controls.Add(Me.MarkerGroup, 0, 1)
        Me.MainLayout.Controls.Add(Me.ColumnHeaderFormat, 0, 5)
        Me.MainLayout.Location = New System.Drawing.Point(3, 3)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 11
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 105.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.MainLayout.Size = New System.Drawing.Size(751, 703)
        Me.MainLayout.TabIndex = 8
        'ActivationGroup
        Me.ActivationGroup.Controls.Add(Me.conditionLayout)
        Me.ActivationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActivationGroup.Location = New System.Drawing.Point(0, 148)
        Me.ActivationGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.ActivationGroup.Name = "ActivationGroup"
        Me.ActivationGroup.Size = New System.Drawing.Size(751, 150)
        Me.ActivationGroup.TabIndex = 2
        Me.ActivationGroup.TabStop = False
        Me.ActivationGroup.Tag = "FRAME_ENABLING_CONDITION"
        Me.ActivationGroup.Text = "condition enable"
        'conditionLayout
        Me.conditionLayout.ColumnCount = 1
        Me.conditionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.conditionLayout.Controls.Add(Me.ConditionEditorLayout, 0, 1)
        Me.conditionLayout.Controls.Add(Me.BeforeAfterlayout, 0, 2)
        Me.conditionLayout.Controls.Add(Me.ConditionEnablePanel, 0, 0)
        Me.conditionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.conditionLayout.Location = New System.Drawing.Point(3, 16)
        Me.conditionLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.conditionLayout.Name = "conditionLayout"
        Me.conditionLayout.RowCount = 4
        Me.conditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.conditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.conditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 43.0!))
        Me.conditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.conditionLayout.Size = New System.Drawing.Size(745, 131)
        Me.conditionLayout.TabIndex = 0
        'ConditionEditorLayout
        Me.ConditionEditorLayout.ColumnCount = 2
        Me.ConditionEditorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ConditionEditorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ConditionEditorLayout.Controls.Add(Me.conditionResultGroup, 1, 0)
        Me.ConditionEditorLayout.Controls.Add(Me.conditionGroup, 0, 0)
        Me.ConditionEditorLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionEditorLayout.Location = New System.Drawing.Point(0, 20)
        Me.ConditionEditorLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ConditionEditorLayout.Name = "ConditionEditorLayout"
        Me.ConditionEditorLayout.RowCount = 1
        Me.ConditionEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ConditionEditorLayout.Size = New System.Drawing.Size(745, 69)
        Me.ConditionEditorLayout.TabIndex = 1
        'conditionResultGroup
        Me.conditionResultGroup.Controls.Add(Me.ConditionResultTextBox)
        Me.conditionResultGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.conditionResultGroup.Location = New System.Drawing.Point(372, 0)
        Me.conditionResultGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.conditionResultGroup.Name = "conditionResultGroup"
        Me.conditionResultGroup.Size = New System.Drawing.Size(373, 69)
        Me.conditionResultGroup.TabIndex = 1
        Me.conditionResultGroup.TabStop = False
        Me.conditionResultGroup.Tag = "FRAME_CONDITION_CHECK"
        Me.conditionResultGroup.Text = "cond res"
        'ConditionResultTextBox
        Me.ConditionResultTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionResultTextBox.Location = New System.Drawing.Point(3, 16)
        Me.ConditionResultTextBox.Multiline = True
        Me.ConditionResultTextBox.Name = "ConditionResultTextBox"
        Me.ConditionResultTextBox.ReadOnly = True
        Me.ConditionResultTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ConditionResultTextBox.Size = New System.Drawing.Size(367, 50)
        Me.ConditionResultTextBox.TabIndex = 0
        'conditionGroup
        Me.conditionGroup.Controls.Add(Me.ConditionTextBox)
        Me.conditionGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.conditionGroup.Location = New System.Drawing.Point(0, 0)
        Me.conditionGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.conditionGroup.Name = "conditionGroup"
        Me.conditionGroup.Size = New System.Drawing.Size(372, 69)
        Me.conditionGroup.TabIndex = 0
        Me.conditionGroup.TabStop = False
        Me.conditionGroup.Tag = "FRAME_CONDITION"
        Me.conditionGroup.Text = "cond"
        'ConditionTextBox
        Me.ConditionTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ConditionTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ConditionTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionTextBox.Location = New System.Drawing.Point(3, 16)
        Me.ConditionTextBox.Name = "ConditionTextBox"
        Me.ConditionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ConditionTextBox.Size = New System.Drawing.Size(366, 20)
        Me.ConditionTextBox.TabIndex = 0
        'BeforeAfterlayout
        Me.BeforeAfterlayout.ColumnCount = 1
        Me.BeforeAfterlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BeforeAfterlayout.Controls.Add(Me.AfterLayout, 0, 1)
        Me.BeforeAfterlayout.Controls.Add(Me.BeforeLayout, 0, 0)
        Me.BeforeAfterlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeforeAfterlayout.Location = New System.Drawing.Point(0, 89)
        Me.BeforeAfterlayout.Margin = New System.Windows.Forms.Padding(0)
        Me.BeforeAfterlayout.Name = "BeforeAfterlayout"
        Me.BeforeAfterlayout.RowCount = 2
        Me.BeforeAfterlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.BeforeAfterlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.BeforeAfterlayout.Size = New System.Drawing.Size(745, 43)
        Me.BeforeAfterlayout.TabIndex = 2
        'AfterLayout
        Me.AfterLayout.ColumnCount = 5
        Me.AfterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.AfterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.AfterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.AfterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.AfterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.AfterLayout.Controls.Add(Me.forEverFlag, 4, 0)
        Me.AfterLayout.Controls.Add(Me.LabelAfter, 1, 0)
        Me.AfterLayout.Controls.Add(Me.TimeAfterEnabled, 0, 0)
        Me.AfterLayout.Controls.Add(Me.LabelSep, 3, 0)
        Me.AfterLayout.Controls.Add(Me.Panel4, 2, 0)
        Me.AfterLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AfterLayout.Location = New System.Drawing.Point(0, 22)
        Me.AfterLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.AfterLayout.Name = "AfterLayout"
        Me.AfterLayout.RowCount = 1
        Me.AfterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.AfterLayout.Size = New System.Drawing.Size(745, 22)
        Me.AfterLayout.TabIndex = 1
        'forEverFlag
        Me.forEverFlag.Dock = System.Windows.Forms.DockStyle.Fill
        Me.forEverFlag.Location = New System.Drawing.Point(635, 3)
        Me.forEverFlag.Name = "forEverFlag"
        Me.forEverFlag.Size = New System.Drawing.Size(107, 16)
        Me.forEverFlag.TabIndex = 3
        Me.forEverFlag.TabStop = True
        Me.forEverFlag.Tag = "OPT3"
        Me.forEverFlag.Text = "ns"
        Me.forEverFlag.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.forEverFlag.UseVisualStyleBackColor = True
        'LabelAfter
        Me.LabelAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelAfter.Location = New System.Drawing.Point(40, 0)
        Me.LabelAfter.Name = "LabelAfter"
        Me.LabelAfter.Size = New System.Drawing.Size(478, 22)
        Me.LabelAfter.TabIndex = 0
        Me.LabelAfter.Tag = "LABELAFTER"
        Me.LabelAfter.Text = "LA"
        Me.LabelAfter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TimeAfterEnabled
        Me.TimeAfterEnabled.AutoSize = True
        Me.TimeAfterEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TimeAfterEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeAfterEnabled.Location = New System.Drawing.Point(3, 3)
        Me.TimeAfterEnabled.Name = "TimeAfterEnabled"
        Me.TimeAfterEnabled.Size = New System.Drawing.Size(31, 16)
        Me.TimeAfterEnabled.TabIndex = 0
        Me.TimeAfterEnabled.TabStop = True
        Me.TimeAfterEnabled.UseVisualStyleBackColor = True
        'LabelSep
        Me.LabelSep.AutoSize = True
        Me.LabelSep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSep.Location = New System.Drawing.Point(598, 0)
        Me.LabelSep.Name = "LabelSep"
        Me.LabelSep.Size = New System.Drawing.Size(31, 22)
        Me.LabelSep.TabIndex = 1
        Me.LabelSep.Text = "|"
        Me.LabelSep.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'Panel4
        Me.Panel4.Controls.Add(Me.TAfter)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(521, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(74, 22)
        Me.Panel4.TabIndex = 5
        'TAfter
        Me.TAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TAfter.Location = New System.Drawing.Point(0, 0)
        Me.TAfter.Name = "TAfter"
        Me.TAfter.Size = New System.Drawing.Size(74, 20)
        Me.TAfter.TabIndex = 0
        'BeforeLayout
        Me.BeforeLayout.ColumnCount = 3
        Me.BeforeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.BeforeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.BeforeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.BeforeLayout.Controls.Add(Me.LabelBefore, 0, 0)
        Me.BeforeLayout.Controls.Add(Me.Panel1, 1, 0)
        Me.BeforeLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeforeLayout.Location = New System.Drawing.Point(0, 0)
        Me.BeforeLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.BeforeLayout.Name = "BeforeLayout"
        Me.BeforeLayout.RowCount = 1
        Me.BeforeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.BeforeLayout.Size = New System.Drawing.Size(745, 22)
        Me.BeforeLayout.TabIndex = 0
        'LabelBefore
        Me.LabelBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelBefore.Location = New System.Drawing.Point(3, 0)
        Me.LabelBefore.Name = "LabelBefore"
        Me.LabelBefore.Size = New System.Drawing.Size(515, 22)
        Me.LabelBefore.TabIndex = 0
        Me.LabelBefore.Tag = "LABELBEFORE"
        Me.LabelBefore.Text = "LB"
        Me.LabelBefore.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Panel1
        Me.Panel1.Controls.Add(Me.TBefore)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(521, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(74, 22)
        Me.Panel1.TabIndex = 2
        'TBefore
        Me.TBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TBefore.Location = New System.Drawing.Point(0, 0)
        Me.TBefore.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TBefore.Name = "TBefore"
        Me.TBefore.Size = New System.Drawing.Size(74, 20)
        Me.TBefore.TabIndex = 0
        'ConditionEnablePanel
        Me.ConditionEnablePanel.Controls.Add(Me.AMC)
        Me.ConditionEnablePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionEnablePanel.Location = New System.Drawing.Point(0, 0)
        Me.ConditionEnablePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ConditionEnablePanel.Name = "ConditionEnablePanel"
        Me.ConditionEnablePanel.Size = New System.Drawing.Size(745, 20)
        Me.ConditionEnablePanel.TabIndex = 0
        'AMC
        Me.AMC.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AMC.Location = New System.Drawing.Point(10, 0)
        Me.AMC.Margin = New System.Windows.Forms.Padding(0)
        Me.AMC.Name = "AMC"
        Me.AMC.Size = New System.Drawing.Size(663, 20)
        Me.AMC.TabIndex = 0
        Me.AMC.Tag = "CHK2"
        Me.AMC.Text = "en"
        Me.AMC.UseVisualStyleBackColor = True
        'TableLayoutPanel1
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OptionalFieldsGroup, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox4, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 541)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(751, 48)
        Me.TableLayoutPanel1.TabIndex = 5
        'MarkerGroup
        Me.MarkerGroup.Controls.Add(Me.TableLayoutPanel2)
        Me.MarkerGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MarkerGroup.Location = New System.Drawing.Point(0, 105)
        Me.MarkerGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.MarkerGroup.Name = "MarkerGroup"
        Me.MarkerGroup.Size = New System.Drawing.Size(751, 43)
        Me.MarkerGroup.TabIndex = 1
        Me.MarkerGroup.TabStop = False
        Me.MarkerGroup.Tag = "FRAME_MARKER"
        Me.MarkerGroup.Text = "marker"
        'TableLayoutPanel2
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.MarkerColorCommand, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.MarkerColorPreview, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.MarkerColorLabel, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(727, 26)
        Me.TableLayoutPanel2.TabIndex = 0
        'MarkerColorCommand
        Me.MarkerColorCommand.Dock = System.Windows.Forms.DockStyle.Top
        Me.MarkerColorCommand.Location = New System.Drawing.Point(698, 0)
        Me.MarkerColorCommand.Margin = New System.Windows.Forms.Padding(0)
        Me.MarkerColorCommand.Name = "MarkerColorCommand"
        Me.MarkerColorCommand.Size = New System.Drawing.Size(29, 25)
        Me.MarkerColorCommand.TabIndex = 0
        Me.MarkerColorCommand.Text = "..."
        Me.MarkerColorCommand.UseVisualStyleBackColor = True
        'MarkerColorPreview
        Me.MarkerColorPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MarkerColorPreview.Location = New System.Drawing.Point(659, 3)
        Me.MarkerColorPreview.Name = "MarkerColorPreview"
        Me.MarkerColorPreview.Size = New System.Drawing.Size(36, 20)
        Me.MarkerColorPreview.TabIndex = 1
        'MarkerColorLabel
        Me.MarkerColorLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MarkerColorLabel.Location = New System.Drawing.Point(3, 0)
        Me.MarkerColorLabel.Name = "MarkerColorLabel"
        Me.MarkerColorLabel.Size = New System.Drawing.Size(650, 26)
        Me.MarkerColorLabel.TabIndex = 2
        Me.MarkerColorLabel.Tag = "LABELMARKERCOLOR"
        Me.MarkerColorLabel.Text = "marker color"
        Me.MarkerColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'ColumnHeaderFormat
        Me.ColumnHeaderFormat.ColumnCount = 2
        Me.ColumnHeaderFormat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ColumnHeaderFormat.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.ColumnHeaderFormat.Controls.Add(Me.TimeFormatGroup, 0, 0)
        Me.ColumnHeaderFormat.Controls.Add(Me.channelnamesupergroup, 1, 0)
        Me.ColumnHeaderFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColumnHeaderFormat.Location = New System.Drawing.Point(0, 474)
        Me.ColumnHeaderFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.ColumnHeaderFormat.Name = "ColumnHeaderFormat"
        Me.ColumnHeaderFormat.RowCount = 1
        Me.ColumnHeaderFormat.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.ColumnHeaderFormat.Size = New System.Drawing.Size(751, 64)
        Me.ColumnHeaderFormat.TabIndex = 4
        'channelnamesupergroup
        Me.channelnamesupergroup.Controls.Add(Me.AddDeviceNameAsPrexif)
        Me.channelnamesupergroup.Controls.Add(Me.ChannelNameGroup)
        Me.channelnamesupergroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.channelnamesupergroup.Location = New System.Drawing.Point(225, 0)
        Me.channelnamesupergroup.Margin = New System.Windows.Forms.Padding(0)
        Me.channelnamesupergroup.Name = "channelnamesupergroup"
        Me.channelnamesupergroup.Size = New System.Drawing.Size(526, 64)
        Me.channelnamesupergroup.TabIndex = 1
        Me.channelnamesupergroup.TabStop = False
        Me.channelnamesupergroup.Tag = "FRAME_CHANNELNAME"
        Me.channelnamesupergroup.Text = "channel name"
        'AddDeviceNameAsPrexif
        Me.AddDeviceNameAsPrexif.AutoSize = True
        Me.AddDeviceNameAsPrexif.Location = New System.Drawing.Point(6, 33)
        Me.AddDeviceNameAsPrexif.Name = "AddDeviceNameAsPrexif"
        Me.AddDeviceNameAsPrexif.Size = New System.Drawing.Size(130, 17)
        Me.AddDeviceNameAsPrexif.TabIndex = 0
        Me.AddDeviceNameAsPrexif.Tag = "CHANNELNAME_DEVICENAMEASPREFIX"
        Me.AddDeviceNameAsPrexif.Text = "DeviceName as prefix"
        Me.AddDeviceNameAsPrexif.UseVisualStyleBackColor = True
        'HintToolTip
        Me.HintToolTip.AutomaticDelay = 250
        Me.HintToolTip.AutoPopDelay = 10000
        Me.HintToolTip.InitialDelay = 250
        Me.HintToolTip.ReshowDelay = 50
        'GroupPanel1
        Me.GroupPanel1.BackColor = System.Drawing.Color.White
        Me.GroupPanel1.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel1.Controls.Add(Me.VScrollBarAdv1)
        Me.GroupPanel1.Controls.Add(Me.MainLayout)
        Me.GroupPanel1.DisabledBackColor = System.Drawing.Color.Empty
        Me.GroupPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupPanel1.Location = New System.Drawing.Point(0, 0)
        Me.GroupPanel1.Name = "GroupPanel1"
        Me.GroupPanel1.Size = New System.Drawing.Size(793, 691)
        Me.GroupPanel1.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.GroupPanel1.Style.BackColorGradientAngle = 90
        Me.GroupPanel1.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel1.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderBottomWidth = 1
        Me.GroupPanel1.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GroupPanel1.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderLeftWidth = 1
        Me.GroupPanel1.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderRightWidth = 1
        Me.GroupPanel1.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderTopWidth = 1
        Me.GroupPanel1.Style.CornerDiameter = 4
        Me.GroupPanel1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded
        Me.GroupPanel1.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        Me.GroupPanel1.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.GroupPanel1.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.GroupPanel1.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GroupPanel1.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GroupPanel1.TabIndex = 0
        'VScrollBarAdv1
        Me.VScrollBarAdv1.BackColor = System.Drawing.Color.White
        Me.VScrollBarAdv1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBarAdv1.ForeColor = System.Drawing.Color.Black
        Me.VScrollBarAdv1.LargeChange = 1
        Me.VScrollBarAdv1.Location = New System.Drawing.Point(760, 0)
        Me.VScrollBarAdv1.Maximum = 1
        Me.VScrollBarAdv1.Name = "VScrollBarAdv1"
        Me.VScrollBarAdv1.Size = New System.Drawing.Size(27, 685)
        Me.VScrollBarAdv1.TabIndex = 9
        'frmLog
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(793, 691)
        Me.Controls.Add(Me.GroupPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(809, 730)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(809, 600)
        Me.Name = "frmLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLog"
        Me.OutputFileGroup.ResumeLayout(False)
        Me.SplitterLayout.ResumeLayout(False)
        Me.StopAndRestartLayout.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.Panel15.ResumeLayout(False)
        Me.AutoSaveIntervalLyoutPanel.ResumeLayout(False)
        Me.AutoSaveIntervalLyoutPanel.PerformLayout()
        Me.Panel10.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.OutputLayout.ResumeLayout(False)
        Me.OutputFileLayout.ResumeLayout(False)
        Me.OutputFileLayout.PerformLayout()
        Me.OutputDirectoryLayout.ResumeLayout(False)
        Me.OutputDirectoryLayout.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.WriteSpeedGroup.ResumeLayout(False)
        Me.WriteSpeedLayout.ResumeLayout(False)
        Me.standardPeriodlayout.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.AlternateIntervalGroup.ResumeLayout(False)
        Me.AlternateLayout.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        CType(Me.TAfterAlternativeInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AlternativeIntervalConditionLayout.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.alternatePeriodLayout.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.TimeFormatGroup.ResumeLayout(False)
        Me.TimeFormatGroup.PerformLayout()
        Me.TimeFormatLayout.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.DescriptionGroup.ResumeLayout(False)
        Me.DescriptionGroup.PerformLayout()
        Me.CommandsLayout.ResumeLayout(False)
        Me.OptionalFieldsGroup.ResumeLayout(False)
        Me.OptionalFieldsGroup.PerformLayout()
        Me.ChannelNameGroup.ResumeLayout(False)
        Me.ChannelNameLayout.ResumeLayout(False)
        Me.ChannelNameLayout.PerformLayout()
        Me.MainLayout.ResumeLayout(False)
        Me.ActivationGroup.ResumeLayout(False)
        Me.conditionLayout.ResumeLayout(False)
        Me.ConditionEditorLayout.ResumeLayout(False)
        Me.conditionResultGroup.ResumeLayout(False)
        Me.conditionResultGroup.PerformLayout()
        Me.conditionGroup.ResumeLayout(False)
        Me.conditionGroup.PerformLayout()
        Me.BeforeAfterlayout.ResumeLayout(False)
        Me.AfterLayout.ResumeLayout(False)
        Me.AfterLayout.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        CType(Me.TAfter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BeforeLayout.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.TBefore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConditionEnablePanel.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.MarkerGroup.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ColumnHeaderFormat.ResumeLayout(False)
        Me.channelnamesupergroup.ResumeLayout(False)
        Me.channelnamesupergroup.PerformLayout()
        Me.GroupPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
