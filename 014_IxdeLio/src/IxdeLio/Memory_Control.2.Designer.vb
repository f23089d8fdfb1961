Namespace IxdeLio
Partial Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    'IMPORTANT: The following procedure is necessary for the VB.net Windows Form Designer
    'It can be modified with VB.net Windows Form Designer.
    'Do not modify it with the Code Editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Memory_Control))
        Me.MainGroup = New System.Windows.Forms.GroupBox()
        Me.MM_tabControl = New DevComponents.DotNetBar.TabControl()
        Me.TabControlPanel5 = New DevComponents.DotNetBar.TabControlPanel()
        Me.SRecordGroup = New System.Windows.Forms.GroupBox()
        Me.SRecordLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SRecordStartAddress = New System.Windows.Forms.TextBox()
        Me.SRecordMaxSize = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SRecordFill = New System.Windows.Forms.TextBox()
        Me.AutomaticallyCreateS19CopyOfHdrCptFile = New System.Windows.Forms.CheckBox()
        Me.MSRecordTab = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel3 = New DevComponents.DotNetBar.TabControlPanel()
        Me.CalibrationEditLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MMReceptionGB = New System.Windows.Forms.GroupBox()
        Me.DowloadParLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.OutputMode = New System.Windows.Forms.TextBox()
        Me.MaxDownloadBuffer = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Comparison = New System.Windows.Forms.CheckBox()
        Me.MMAddressGB = New System.Windows.Forms.GroupBox()
        Me.IndirizziLetturaEditazione_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.LayOutIndirizzi = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelSize = New System.Windows.Forms.Label()
        Me.XAV_SizeBox = New System.Windows.Forms.TextBox()
        Me.LabelStop = New System.Windows.Forms.Label()
        Me.XA_AMMStopAddress = New System.Windows.Forms.TextBox()
        Me.XA_AMMStartAddress = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.page_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.XAV_PageSizeValue = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Pause_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.ByteUpdateDelay = New System.Windows.Forms.TextBox()
        Me.Label_calibrationpause = New System.Windows.Forms.Label()
        Me.ReadOnlyBox = New System.Windows.Forms.CheckBox()
        Me.CalibrationEditingTab = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel4 = New DevComponents.DotNetBar.TabControlPanel()
        Me.MainCalibrationParametersGroup = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.LearnEnable = New System.Windows.Forms.CheckBox()
        Me.learnGB = New System.Windows.Forms.GroupBox()
        Me.LearnDataGrid = New System.Windows.Forms.DataGridView()
        Me.MMainCalibrationParametersTab = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel1 = New DevComponents.DotNetBar.TabControlPanel()
        Me.MMMainGB = New System.Windows.Forms.GroupBox()
        Me.Main_MainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainDataLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.IDLabel = New System.Windows.Forms.Label()
        Me.IDBox = New System.Windows.Forms.TextBox()
        Me.ToDeviceViaComboBox = New System.Windows.Forms.ComboBox()
        Me.modeLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ModeComboBox = New System.Windows.Forms.ComboBox()
        Me.EditableBox = New System.Windows.Forms.CheckBox()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.ReadableByApplicationCheck = New System.Windows.Forms.CheckBox()
        Me.BinaryBox = New System.Windows.Forms.CheckBox()
        Me.DesLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.MemoryItemDescription = New System.Windows.Forms.TextBox()
        Me.ModeBox = New System.Windows.Forms.TextBox()
        Me.ToDeviceViaBox = New System.Windows.Forms.TextBox()
        Me.MainTab = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel2 = New DevComponents.DotNetBar.TabControlPanel()
        Me.MMTransmissionGB = New System.Windows.Forms.GroupBox()
        Me.TActivePanel = New System.Windows.Forms.Panel()
        Me.FlashingLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.NKPanel = New System.Windows.Forms.Panel()
        Me.NK_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.ExternalApplicationParametersLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ExternalApplicationParameters = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.NK_var_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.FlashCodeStart = New System.Windows.Forms.TextBox()
        Me.FlashCodeSize = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ExternalApplicationLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ApplicationFileNameLabel = New System.Windows.Forms.Label()
        Me.BrowseExternalApplicationFile = New System.Windows.Forms.Button()
        Me.ExternalApplicationFileName = New System.Windows.Forms.TextBox()
        Me.APPPanel = New System.Windows.Forms.Panel()
        Me.AP_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.ResetLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.XA_ResetECUAddress = New System.Windows.Forms.TextBox()
        Me.LabelReset = New System.Windows.Forms.Label()
        Me.IndirizziTrasmissioneCalibrazione_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.XAV_SizeBox_PermanentWrite = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.XA_AMMStopAddress_PermanentWrite = New System.Windows.Forms.TextBox()
        Me.XA_AMMStartAddress_PermanentWrite = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.XAV_PageSizeValue_PermanentWrite = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.ByteUpdateDelay_PermanentWrite = New System.Windows.Forms.TextBox()
        Me.labebudpw = New System.Windows.Forms.Label()
        Me.OKPanel = New System.Windows.Forms.Panel()
        Me.OK_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.ManualOffOn = New System.Windows.Forms.CheckBox()
        Me.AllowRetry = New System.Windows.Forms.CheckBox()
        Me.mSecPauseAfterACK = New System.Windows.Forms.TextBox()
        Me.OK_OPZlayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TogetherWith = New System.Windows.Forms.TextBox()
        Me.MaxSize = New System.Windows.Forms.TextBox()
        Me.TestIdDevice = New System.Windows.Forms.CheckBox()
        Me.OK_sendaddresslayout = New System.Windows.Forms.TableLayoutPanel()
        Me.SendStartAddressAndSizeAfterACK = New System.Windows.Forms.RadioButton()
        Me.SendSizeAfterACK = New System.Windows.Forms.RadioButton()
        Me.SendStartAddressAndSize = New System.Windows.Forms.RadioButton()
        Me.OK_generaldata_layout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TimeOutToCheckSum = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PacketPacketuSecInterval = New System.Windows.Forms.TextBox()
        Me.OK_POVlayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.G1ScalingShutDownTime = New System.Windows.Forms.TextBox()
        Me.O1ScalingShutDownTime = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.XA_ShutDownTimeAddressBox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.G2ScalingShutDownTime = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.O2ScalingShutDownTime = New System.Windows.Forms.TextBox()
        Me.MaxShutDownTime = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.XA_FlashStartAddress = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.ByteOrderComboBox = New System.Windows.Forms.ComboBox()
        Me.FlashingTab = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.MemoryMapNavigator = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorCountItem1 = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorMoveFirstItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MemoryMapNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem1 = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Main_MainLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Main_flashinglayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Main_CalibrationParametersLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Main_SRecordLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MainGroup.SuspendLayout()
        CType(Me.MM_tabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MM_tabControl.SuspendLayout()
        Me.TabControlPanel5.SuspendLayout()
        Me.SRecordGroup.SuspendLayout()
        Me.SRecordLayout.SuspendLayout()
        Me.TabControlPanel3.SuspendLayout()
        Me.CalibrationEditLayout.SuspendLayout()
        Me.MMReceptionGB.SuspendLayout()
        Me.DowloadParLayout.SuspendLayout()
        Me.MMAddressGB.SuspendLayout()
        Me.IndirizziLetturaEditazione_Layout.SuspendLayout()
        Me.LayOutIndirizzi.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.page_layout.SuspendLayout()
        Me.Pause_Layout.SuspendLayout()
        Me.TabControlPanel4.SuspendLayout()
        Me.MainCalibrationParametersGroup.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.learnGB.SuspendLayout()
        CType(Me.LearnDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPanel1.SuspendLayout()
        Me.MMMainGB.SuspendLayout()
        Me.Main_MainLayout.SuspendLayout()
        Me.MainDataLayout.SuspendLayout()
        Me.modeLayout.SuspendLayout()
        Me.DesLayout.SuspendLayout()
        Me.TabControlPanel2.SuspendLayout()
        Me.MMTransmissionGB.SuspendLayout()
        Me.TActivePanel.SuspendLayout()
        Me.FlashingLayout.SuspendLayout()
        Me.NKPanel.SuspendLayout()
        Me.NK_layout.SuspendLayout()
        Me.ExternalApplicationParametersLayout.SuspendLayout()
        Me.NK_var_layout.SuspendLayout()
        Me.ExternalApplicationLayout.SuspendLayout()
        Me.APPPanel.SuspendLayout()
        Me.AP_layout.SuspendLayout()
        Me.ResetLayout.SuspendLayout()
        Me.IndirizziTrasmissioneCalibrazione_layout.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.OKPanel.SuspendLayout()
        Me.OK_layout.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.OK_OPZlayout.SuspendLayout()
        Me.OK_sendaddresslayout.SuspendLayout()
        Me.OK_generaldata_layout.SuspendLayout()
        Me.OK_POVlayout.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.MemoryMapNavigator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MemoryMapNavigator.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.Main_MainLayout2.SuspendLayout()
        Me.Main_flashinglayout.SuspendLayout()
        Me.Main_CalibrationParametersLayout.SuspendLayout()
        Me.Main_SRecordLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainGroup
        '
        Me.MainGroup.BackColor = System.Drawing.Color.Transparent
        Me.MainGroup.Controls.Add(Me.MM_tabControl)
        Me.MainGroup.Controls.Add(Me.MemoryMapNavigator)
        Me.MainGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.MainGroup.Name = "MainGroup"
        Me.MainGroup.Padding = New System.Windows.Forms.Padding(0)
        Me.MainGroup.Size = New System.Drawing.Size(953, 729)
        Me.MainGroup.TabIndex = 0
        Me.MainGroup.TabStop = False
        '
        'MM_tabControl
        '
        Me.MM_tabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MM_tabControl.BackColor = System.Drawing.Color.Transparent
        Me.MM_tabControl.CanReorderTabs = True
        Me.MM_tabControl.Controls.Add(Me.TabControlPanel5)
        Me.MM_tabControl.Controls.Add(Me.TabControlPanel3)
        Me.MM_tabControl.Controls.Add(Me.TabControlPanel4)
        Me.MM_tabControl.Controls.Add(Me.TabControlPanel1)
        Me.MM_tabControl.Controls.Add(Me.TabControlPanel2)
        Me.MM_tabControl.Location = New System.Drawing.Point(2, 45)
        Me.MM_tabControl.Name = "MM_tabControl"
        Me.MM_tabControl.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MM_tabControl.SelectedTabIndex = 0
        Me.MM_tabControl.Size = New System.Drawing.Size(951, 681)
        Me.MM_tabControl.TabIndex = 5
        Me.MM_tabControl.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.MM_tabControl.Tabs.Add(Me.MainTab)
        Me.MM_tabControl.Tabs.Add(Me.FlashingTab)
        Me.MM_tabControl.Tabs.Add(Me.CalibrationEditingTab)
        Me.MM_tabControl.Tabs.Add(Me.MMainCalibrationParametersTab)
        Me.MM_tabControl.Tabs.Add(Me.MSRecordTab)
        '
        'TabControlPanel5
        '
        Me.TabControlPanel5.Controls.Add(Me.Main_SRecordLayout)
        Me.TabControlPanel5.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel5.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel5.Name = "TabControlPanel5"
        Me.TabControlPanel5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPanel5.Size = New System.Drawing.Size(951, 655)
        Me.TabControlPanel5.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel5.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel5.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel5.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel5.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
            Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel5.Style.GradientAngle = 90
        Me.TabControlPanel5.TabIndex = 17
        Me.TabControlPanel5.TabItem = Me.MSRecordTab
        '
        'SRecordGroup
        '
        Me.SRecordGroup.Controls.Add(Me.SRecordLayout)
        Me.SRecordGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SRecordGroup.Location = New System.Drawing.Point(3, 3)
        Me.SRecordGroup.Name = "SRecordGroup"
        Me.SRecordGroup.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.SRecordGroup.Size = New System.Drawing.Size(939, 643)
        Me.SRecordGroup.TabIndex = 4
        Me.SRecordGroup.TabStop = False
        Me.SRecordGroup.Tag = "FRAME_MM_SRecordSection"
        Me.SRecordGroup.Text = "SRecord"
        Me.SRecordGroup.Visible = False
        '
        'SRecordLayout
        '
        Me.SRecordLayout.ColumnCount = 7
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33332!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.SRecordLayout.Controls.Add(Me.SRecordStartAddress, 1, 0)
        Me.SRecordLayout.Controls.Add(Me.SRecordMaxSize, 3, 0)
        Me.SRecordLayout.Controls.Add(Me.Label2, 0, 0)
        Me.SRecordLayout.Controls.Add(Me.Label3, 2, 0)
        Me.SRecordLayout.Controls.Add(Me.Label4, 4, 0)
        Me.SRecordLayout.Controls.Add(Me.SRecordFill, 5, 0)
        Me.SRecordLayout.Controls.Add(Me.AutomaticallyCreateS19CopyOfHdrCptFile, 6, 0)
        Me.SRecordLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SRecordLayout.Location = New System.Drawing.Point(3, 23)
        Me.SRecordLayout.Name = "SRecordLayout"
        Me.SRecordLayout.RowCount = 2
        Me.SRecordLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.SRecordLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SRecordLayout.Size = New System.Drawing.Size(933, 617)
        Me.SRecordLayout.TabIndex = 0
        '
        'SRecordStartAddress
        '
        Me.SRecordStartAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SRecordStartAddress.Location = New System.Drawing.Point(162, 10)
        Me.SRecordStartAddress.Name = "SRecordStartAddress"
        Me.SRecordStartAddress.Size = New System.Drawing.Size(144, 20)
        Me.SRecordStartAddress.TabIndex = 0
        Me.SRecordStartAddress.Tag = "SRecordStartAddress"
        '
        'SRecordMaxSize
        '
        Me.SRecordMaxSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SRecordMaxSize.Location = New System.Drawing.Point(472, 10)
        Me.SRecordMaxSize.Name = "SRecordMaxSize"
        Me.SRecordMaxSize.Size = New System.Drawing.Size(144, 20)
        Me.SRecordMaxSize.TabIndex = 1
        Me.SRecordMaxSize.Tag = "SRecordMaxSize"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(153, 40)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "LABEL_MM_SRecordStartAddress"
        Me.Label2.Text = "SRSA"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(312, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(154, 40)
        Me.Label3.TabIndex = 3
        Me.Label3.Tag = "LABEL_MM_SRecordMaxSize"
        Me.Label3.Text = "SRMS"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(622, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(154, 40)
        Me.Label4.TabIndex = 4
        Me.Label4.Tag = "LABEL_MM_SRecordFill"
        Me.Label4.Text = "SRFILL"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SRecordFill
        '
        Me.SRecordFill.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SRecordFill.Location = New System.Drawing.Point(782, 10)
        Me.SRecordFill.MaxLength = 4
        Me.SRecordFill.Name = "SRecordFill"
        Me.SRecordFill.Size = New System.Drawing.Size(94, 20)
        Me.SRecordFill.TabIndex = 5
        Me.SRecordFill.Tag = "SRecordFill"
        '
        'AutomaticallyCreateS19CopyOfHdrCptFile
        '
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.AutoSize = True
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Location = New System.Drawing.Point(882, 11)
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Name = "AutomaticallyCreateS19CopyOfHdrCptFile"
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Size = New System.Drawing.Size(48, 17)
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.TabIndex = 6
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Tag = "CHECK_AUTO_SRecord"
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.Text = "auto"
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AutomaticallyCreateS19CopyOfHdrCptFile.UseVisualStyleBackColor = True
        '
        'MSRecordTab
        '
        Me.MSRecordTab.AttachedControl = Me.TabControlPanel5
        Me.MSRecordTab.Name = "MSRecordTab"
        Me.MSRecordTab.Text = "MSRecordTab"
        '
        'TabControlPanel3
        '
        Me.TabControlPanel3.Controls.Add(Me.CalibrationEditLayout)
        Me.TabControlPanel3.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel3.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel3.Name = "TabControlPanel3"
        Me.TabControlPanel3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPanel3.Size = New System.Drawing.Size(951, 655)
        Me.TabControlPanel3.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel3.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel3.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel3.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
            Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel3.Style.GradientAngle = 90
        Me.TabControlPanel3.TabIndex = 9
        Me.TabControlPanel3.TabItem = Me.CalibrationEditingTab
        '
        'CalibrationEditLayout
        '
        Me.CalibrationEditLayout.ColumnCount = 1
        Me.CalibrationEditLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CalibrationEditLayout.Controls.Add(Me.MMAddressGB, 0, 0)
        Me.CalibrationEditLayout.Controls.Add(Me.MMReceptionGB, 0, 1)
        Me.CalibrationEditLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalibrationEditLayout.Location = New System.Drawing.Point(3, 3)
        Me.CalibrationEditLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.CalibrationEditLayout.Name = "CalibrationEditLayout"
        Me.CalibrationEditLayout.RowCount = 3
        Me.CalibrationEditLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 125.0!))
        Me.CalibrationEditLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.CalibrationEditLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CalibrationEditLayout.Size = New System.Drawing.Size(945, 649)
        Me.CalibrationEditLayout.TabIndex = 4
        '
        'MMReceptionGB
        '
        Me.MMReceptionGB.Controls.Add(Me.DowloadParLayout)
        Me.MMReceptionGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MMReceptionGB.Location = New System.Drawing.Point(3, 128)
        Me.MMReceptionGB.Name = "MMReceptionGB"
        Me.MMReceptionGB.Size = New System.Drawing.Size(939, 74)
        Me.MMReceptionGB.TabIndex = 5
        Me.MMReceptionGB.TabStop = False
        Me.MMReceptionGB.Tag = "FRAME5"
        Me.MMReceptionGB.Text = "device to pc"
        Me.MMReceptionGB.Visible = False
        '
        'DowloadParLayout
        '
        Me.DowloadParLayout.ColumnCount = 5
        Me.DowloadParLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.DowloadParLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.DowloadParLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.DowloadParLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.DowloadParLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.DowloadParLayout.Controls.Add(Me.Label18, 0, 0)
        Me.DowloadParLayout.Controls.Add(Me.OutputMode, 4, 0)
        Me.DowloadParLayout.Controls.Add(Me.MaxDownloadBuffer, 1, 0)
        Me.DowloadParLayout.Controls.Add(Me.Label23, 3, 0)
        Me.DowloadParLayout.Controls.Add(Me.Comparison, 2, 0)
        Me.DowloadParLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DowloadParLayout.Location = New System.Drawing.Point(3, 16)
        Me.DowloadParLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.DowloadParLayout.Name = "DowloadParLayout"
        Me.DowloadParLayout.RowCount = 2
        Me.DowloadParLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.DowloadParLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DowloadParLayout.Size = New System.Drawing.Size(933, 55)
        Me.DowloadParLayout.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label18.Location = New System.Drawing.Point(3, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(180, 40)
        Me.Label18.TabIndex = 2
        Me.Label18.Tag = "TXT227"
        Me.Label18.Text = "maxdownloadbuffer"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OutputMode
        '
        Me.OutputMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputMode.Location = New System.Drawing.Point(840, 10)
        Me.OutputMode.Name = "OutputMode"
        Me.OutputMode.Size = New System.Drawing.Size(90, 20)
        Me.OutputMode.TabIndex = 2
        Me.OutputMode.Tag = "OutputMode"
        '
        'MaxDownloadBuffer
        '
        Me.MaxDownloadBuffer.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxDownloadBuffer.Location = New System.Drawing.Point(189, 10)
        Me.MaxDownloadBuffer.Name = "MaxDownloadBuffer"
        Me.MaxDownloadBuffer.Size = New System.Drawing.Size(133, 20)
        Me.MaxDownloadBuffer.TabIndex = 0
        Me.MaxDownloadBuffer.Tag = "MaxDownloadBuffer"
        '
        'Label23
        '
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label23.Location = New System.Drawing.Point(514, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(320, 40)
        Me.Label23.TabIndex = 6
        Me.Label23.Tag = "TXT229"
        Me.Label23.Text = "outputmode"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Comparison
        '
        Me.Comparison.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Comparison.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Comparison.Location = New System.Drawing.Point(328, 3)
        Me.Comparison.Name = "Comparison"
        Me.Comparison.Size = New System.Drawing.Size(180, 34)
        Me.Comparison.TabIndex = 1
        Me.Comparison.Tag = "TXT228"
        Me.Comparison.Text = "Comparison"
        Me.Comparison.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Comparison.UseVisualStyleBackColor = True
        '
        'MMAddressGB
        '
        Me.MMAddressGB.Controls.Add(Me.IndirizziLetturaEditazione_Layout)
        Me.MMAddressGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MMAddressGB.Location = New System.Drawing.Point(3, 3)
        Me.MMAddressGB.Name = "MMAddressGB"
        Me.MMAddressGB.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.MMAddressGB.Size = New System.Drawing.Size(939, 119)
        Me.MMAddressGB.TabIndex = 3
        Me.MMAddressGB.TabStop = False
        Me.MMAddressGB.Tag = "FRAME_MM_CALIBRATIONEDITINGADDRESSES"
        Me.MMAddressGB.Text = "addresses area management via application"
        Me.MMAddressGB.Visible = False
        '
        'IndirizziLetturaEditazione_Layout
        '
        Me.IndirizziLetturaEditazione_Layout.ColumnCount = 1
        Me.IndirizziLetturaEditazione_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IndirizziLetturaEditazione_Layout.Controls.Add(Me.LayOutIndirizzi, 0, 0)
        Me.IndirizziLetturaEditazione_Layout.Controls.Add(Me.TableLayoutPanel8, 0, 1)
        Me.IndirizziLetturaEditazione_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IndirizziLetturaEditazione_Layout.Location = New System.Drawing.Point(3, 23)
        Me.IndirizziLetturaEditazione_Layout.Margin = New System.Windows.Forms.Padding(0)
        Me.IndirizziLetturaEditazione_Layout.Name = "IndirizziLetturaEditazione_Layout"
        Me.IndirizziLetturaEditazione_Layout.RowCount = 3
        Me.IndirizziLetturaEditazione_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.IndirizziLetturaEditazione_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.IndirizziLetturaEditazione_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.IndirizziLetturaEditazione_Layout.Size = New System.Drawing.Size(933, 93)
        Me.IndirizziLetturaEditazione_Layout.TabIndex = 0
        '
        'LayOutIndirizzi
        '
        Me.LayOutIndirizzi.ColumnCount = 6
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.LayOutIndirizzi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LayOutIndirizzi.Controls.Add(Me.LabelSize, 2, 0)
        Me.LayOutIndirizzi.Controls.Add(Me.XAV_SizeBox, 3, 0)
        Me.LayOutIndirizzi.Controls.Add(Me.LabelStop, 4, 0)
        Me.LayOutIndirizzi.Controls.Add(Me.XA_AMMStopAddress, 5, 0)
        Me.LayOutIndirizzi.Controls.Add(Me.XA_AMMStartAddress, 1, 0)
        Me.LayOutIndirizzi.Controls.Add(Me.Label6, 0, 0)
        Me.LayOutIndirizzi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayOutIndirizzi.Location = New System.Drawing.Point(0, 0)
        Me.LayOutIndirizzi.Margin = New System.Windows.Forms.Padding(0)
        Me.LayOutIndirizzi.Name = "LayOutIndirizzi"
        Me.LayOutIndirizzi.RowCount = 1
        Me.LayOutIndirizzi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayOutIndirizzi.Size = New System.Drawing.Size(933, 40)
        Me.LayOutIndirizzi.TabIndex = 0
        '
        'LabelSize
        '
        Me.LabelSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSize.Location = New System.Drawing.Point(313, 0)
        Me.LabelSize.Name = "LabelSize"
        Me.LabelSize.Size = New System.Drawing.Size(149, 40)
        Me.LabelSize.TabIndex = 5
        Me.LabelSize.Tag = "TXT205"
        Me.LabelSize.Text = "size"
        Me.LabelSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'XAV_SizeBox
        '
        Me.XAV_SizeBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XAV_SizeBox.Enabled = False
        Me.XAV_SizeBox.Location = New System.Drawing.Point(468, 10)
        Me.XAV_SizeBox.Name = "XAV_SizeBox"
        Me.XAV_SizeBox.Size = New System.Drawing.Size(149, 20)
        Me.XAV_SizeBox.TabIndex = 1
        Me.XAV_SizeBox.Tag = "XAV_SizeValue"
        '
        'LabelStop
        '
        Me.LabelStop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelStop.Location = New System.Drawing.Point(623, 0)
        Me.LabelStop.Name = "LabelStop"
        Me.LabelStop.Size = New System.Drawing.Size(149, 40)
        Me.LabelStop.TabIndex = 1
        Me.LabelStop.Tag = "TXT206"
        Me.LabelStop.Text = "stop"
        Me.LabelStop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'XA_AMMStopAddress
        '
        Me.XA_AMMStopAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_AMMStopAddress.Enabled = False
        Me.XA_AMMStopAddress.Location = New System.Drawing.Point(778, 10)
        Me.XA_AMMStopAddress.Name = "XA_AMMStopAddress"
        Me.XA_AMMStopAddress.Size = New System.Drawing.Size(152, 20)
        Me.XA_AMMStopAddress.TabIndex = 2
        Me.XA_AMMStopAddress.Tag = "XA_AMMStopAddress"
        '
        'XA_AMMStartAddress
        '
        Me.XA_AMMStartAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_AMMStartAddress.Location = New System.Drawing.Point(158, 10)
        Me.XA_AMMStartAddress.Name = "XA_AMMStartAddress"
        Me.XA_AMMStartAddress.Size = New System.Drawing.Size(149, 20)
        Me.XA_AMMStartAddress.TabIndex = 0
        Me.XA_AMMStartAddress.Tag = "XA_AMMStartAddress"
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(149, 40)
        Me.Label6.TabIndex = 3
        Me.Label6.Tag = "TXT204"
        Me.Label6.Text = "start"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 4
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.page_layout, 1, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Pause_Layout, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.ReadOnlyBox, 3, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(0, 40)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(933, 40)
        Me.TableLayoutPanel8.TabIndex = 2
        '
        'page_layout
        '
        Me.page_layout.ColumnCount = 2
        Me.page_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.page_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.page_layout.Controls.Add(Me.XAV_PageSizeValue, 0, 0)
        Me.page_layout.Controls.Add(Me.Label10, 0, 0)
        Me.page_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.page_layout.Location = New System.Drawing.Point(310, 0)
        Me.page_layout.Margin = New System.Windows.Forms.Padding(0)
        Me.page_layout.Name = "page_layout"
        Me.page_layout.RowCount = 1
        Me.page_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.page_layout.Size = New System.Drawing.Size(310, 40)
        Me.page_layout.TabIndex = 1
        '
        'XAV_PageSizeValue
        '
        Me.XAV_PageSizeValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XAV_PageSizeValue.Location = New System.Drawing.Point(158, 10)
        Me.XAV_PageSizeValue.Name = "XAV_PageSizeValue"
        Me.XAV_PageSizeValue.Size = New System.Drawing.Size(149, 20)
        Me.XAV_PageSizeValue.TabIndex = 0
        Me.XAV_PageSizeValue.Tag = "XAV_PageSizeValue"
        '
        'Label10
        '
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(149, 40)
        Me.Label10.TabIndex = 1
        Me.Label10.Tag = "TXT224"
        Me.Label10.Text = "pagesize"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Pause_Layout
        '
        Me.Pause_Layout.ColumnCount = 2
        Me.Pause_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Pause_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Pause_Layout.Controls.Add(Me.ByteUpdateDelay, 0, 0)
        Me.Pause_Layout.Controls.Add(Me.Label_calibrationpause, 0, 0)
        Me.Pause_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pause_Layout.Location = New System.Drawing.Point(0, 0)
        Me.Pause_Layout.Margin = New System.Windows.Forms.Padding(0)
        Me.Pause_Layout.Name = "Pause_Layout"
        Me.Pause_Layout.RowCount = 1
        Me.Pause_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Pause_Layout.Size = New System.Drawing.Size(310, 40)
        Me.Pause_Layout.TabIndex = 0
        '
        'ByteUpdateDelay
        '
        Me.ByteUpdateDelay.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ByteUpdateDelay.Location = New System.Drawing.Point(158, 10)
        Me.ByteUpdateDelay.Name = "ByteUpdateDelay"
        Me.ByteUpdateDelay.Size = New System.Drawing.Size(149, 20)
        Me.ByteUpdateDelay.TabIndex = 0
        Me.ByteUpdateDelay.Tag = "ByteUpdateDelay"
        '
        'Label_calibrationpause
        '
        Me.Label_calibrationpause.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_calibrationpause.Location = New System.Drawing.Point(3, 0)
        Me.Label_calibrationpause.Name = "Label_calibrationpause"
        Me.Label_calibrationpause.Size = New System.Drawing.Size(149, 40)
        Me.Label_calibrationpause.TabIndex = 1
        Me.Label_calibrationpause.Tag = "TXT225"
        Me.Label_calibrationpause.Text = "editorpause"
        Me.Label_calibrationpause.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ReadOnlyBox
        '
        Me.ReadOnlyBox.AutoSize = True
        Me.ReadOnlyBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ReadOnlyBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReadOnlyBox.Location = New System.Drawing.Point(778, 3)
        Me.ReadOnlyBox.Name = "ReadOnlyBox"
        Me.ReadOnlyBox.Size = New System.Drawing.Size(152, 34)
        Me.ReadOnlyBox.TabIndex = 2
        Me.ReadOnlyBox.Tag = "LABEL_M_READONLY"
        Me.ReadOnlyBox.Text = "ro"
        Me.ReadOnlyBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ReadOnlyBox.UseVisualStyleBackColor = True
        '
        'CalibrationEditingTab
        '
        Me.CalibrationEditingTab.AttachedControl = Me.TabControlPanel3
        Me.CalibrationEditingTab.Name = "CalibrationEditingTab"
        Me.CalibrationEditingTab.Text = "CalibrationEditingTab"
        '
        'TabControlPanel4
        '
        Me.TabControlPanel4.Controls.Add(Me.Main_CalibrationParametersLayout)
        Me.TabControlPanel4.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel4.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel4.Name = "TabControlPanel4"
        Me.TabControlPanel4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPanel4.Size = New System.Drawing.Size(951, 655)
        Me.TabControlPanel4.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel4.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel4.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel4.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel4.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
            Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel4.Style.GradientAngle = 90
        Me.TabControlPanel4.TabIndex = 13
        Me.TabControlPanel4.TabItem = Me.MMainCalibrationParametersTab
        '
        'MainCalibrationParametersGroup
        '
        Me.MainCalibrationParametersGroup.Controls.Add(Me.TableLayoutPanel7)
        Me.MainCalibrationParametersGroup.Controls.Add(Me.learnGB)
        Me.MainCalibrationParametersGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainCalibrationParametersGroup.Location = New System.Drawing.Point(3, 3)
        Me.MainCalibrationParametersGroup.Name = "MainCalibrationParametersGroup"
        Me.MainCalibrationParametersGroup.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.MainCalibrationParametersGroup.Size = New System.Drawing.Size(939, 643)
        Me.MainCalibrationParametersGroup.TabIndex = 6
        Me.MainCalibrationParametersGroup.TabStop = False
        Me.MainCalibrationParametersGroup.Tag = "FRAME_MM_MAINCALIBRATIONPARAMETERS"
        Me.MainCalibrationParametersGroup.Text = "calib data"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 31.96126!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 68.03874!))
        Me.TableLayoutPanel7.Controls.Add(Me.LearnEnable, 0, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 23)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 2
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(933, 62)
        Me.TableLayoutPanel7.TabIndex = 1
        '
        'LearnEnable
        '
        Me.LearnEnable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LearnEnable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LearnEnable.Location = New System.Drawing.Point(3, 3)
        Me.LearnEnable.Name = "LearnEnable"
        Me.LearnEnable.Size = New System.Drawing.Size(292, 34)
        Me.LearnEnable.TabIndex = 4
        Me.LearnEnable.Tag = "TXT230"
        Me.LearnEnable.Text = "learnenable"
        Me.LearnEnable.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LearnEnable.UseVisualStyleBackColor = True
        '
        'learnGB
        '
        Me.learnGB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.learnGB.Controls.Add(Me.LearnDataGrid)
        Me.learnGB.Location = New System.Drawing.Point(3, 88)
        Me.learnGB.Name = "learnGB"
        Me.learnGB.Size = New System.Drawing.Size(933, 155)
        Me.learnGB.TabIndex = 6
        Me.learnGB.TabStop = False
        Me.learnGB.Tag = "FRAME6"
        Me.learnGB.Text = "learn"
        '
        'LearnDataGrid
        '
        Me.LearnDataGrid.AllowUserToAddRows = False
        Me.LearnDataGrid.AllowUserToDeleteRows = False
        Me.LearnDataGrid.AllowUserToResizeColumns = False
        Me.LearnDataGrid.AllowUserToResizeRows = False
        Me.LearnDataGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.LearnDataGrid.ColumnHeadersHeight = 40
        Me.LearnDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.LearnDataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LearnDataGrid.Location = New System.Drawing.Point(3, 16)
        Me.LearnDataGrid.Name = "LearnDataGrid"
        Me.LearnDataGrid.RowHeadersVisible = False
        Me.LearnDataGrid.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.LearnDataGrid.Size = New System.Drawing.Size(927, 136)
        Me.LearnDataGrid.StandardTab = True
        Me.LearnDataGrid.TabIndex = 0
        '
        'MMainCalibrationParametersTab
        '
        Me.MMainCalibrationParametersTab.AttachedControl = Me.TabControlPanel4
        Me.MMainCalibrationParametersTab.Name = "MMainCalibrationParametersTab"
        Me.MMainCalibrationParametersTab.Text = "MMainCalibrationParametersTab"
        '
        'TabControlPanel1
        '
        Me.TabControlPanel1.Controls.Add(Me.Main_MainLayout2)
        Me.TabControlPanel1.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel1.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel1.Name = "TabControlPanel1"
        Me.TabControlPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPanel1.Size = New System.Drawing.Size(951, 655)
        Me.TabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
            Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel1.Style.GradientAngle = 90
        Me.TabControlPanel1.TabIndex = 1
        Me.TabControlPanel1.TabItem = Me.MainTab
        '
        'MMMainGB
        '
        Me.MMMainGB.Controls.Add(Me.Main_MainLayout)
        Me.MMMainGB.Controls.Add(Me.ModeBox)
        Me.MMMainGB.Controls.Add(Me.ToDeviceViaBox)
        Me.MMMainGB.Dock = System.Windows.Forms.DockStyle.Top
        Me.MMMainGB.Location = New System.Drawing.Point(3, 3)
        Me.MMMainGB.Name = "MMMainGB"
        Me.MMMainGB.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.MMMainGB.Size = New System.Drawing.Size(939, 156)
        Me.MMMainGB.TabIndex = 1
        Me.MMMainGB.TabStop = False
        Me.MMMainGB.Tag = "FRAME_MM_MAIN"
        Me.MMMainGB.Text = "main data"
        '
        'Main_MainLayout
        '
        Me.Main_MainLayout.ColumnCount = 1
        Me.Main_MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Main_MainLayout.Controls.Add(Me.MainDataLayout, 0, 0)
        Me.Main_MainLayout.Controls.Add(Me.modeLayout, 0, 1)
        Me.Main_MainLayout.Controls.Add(Me.DesLayout, 0, 2)
        Me.Main_MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Main_MainLayout.Location = New System.Drawing.Point(3, 23)
        Me.Main_MainLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.Main_MainLayout.Name = "Main_MainLayout"
        Me.Main_MainLayout.RowCount = 4
        Me.Main_MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.Main_MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.Main_MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.Main_MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.Main_MainLayout.Size = New System.Drawing.Size(933, 130)
        Me.Main_MainLayout.TabIndex = 6
        '
        'MainDataLayout
        '
        Me.MainDataLayout.ColumnCount = 3
        Me.MainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.MainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 6.0!))
        Me.MainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 84.0!))
        Me.MainDataLayout.Controls.Add(Me.IDLabel, 0, 0)
        Me.MainDataLayout.Controls.Add(Me.IDBox, 1, 0)
        Me.MainDataLayout.Controls.Add(Me.ToDeviceViaComboBox, 2, 0)
        Me.MainDataLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainDataLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainDataLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MainDataLayout.Name = "MainDataLayout"
        Me.MainDataLayout.RowCount = 1
        Me.MainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainDataLayout.Size = New System.Drawing.Size(933, 40)
        Me.MainDataLayout.TabIndex = 0
        '
        'IDLabel
        '
        Me.IDLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IDLabel.Location = New System.Drawing.Point(3, 0)
        Me.IDLabel.Name = "IDLabel"
        Me.IDLabel.Size = New System.Drawing.Size(87, 40)
        Me.IDLabel.TabIndex = 0
        Me.IDLabel.Tag = "TXT201"
        Me.IDLabel.Text = "id"
        Me.IDLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'IDBox
        '
        Me.IDBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IDBox.Location = New System.Drawing.Point(93, 10)
        Me.IDBox.Margin = New System.Windows.Forms.Padding(0)
        Me.IDBox.Name = "IDBox"
        Me.IDBox.Size = New System.Drawing.Size(55, 20)
        Me.IDBox.TabIndex = 1
        Me.IDBox.Tag = "ID"
        '
        'ToDeviceViaComboBox
        '
        Me.ToDeviceViaComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToDeviceViaComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToDeviceViaComboBox.FormattingEnabled = True
        Me.ToDeviceViaComboBox.Location = New System.Drawing.Point(148, 9)
        Me.ToDeviceViaComboBox.Margin = New System.Windows.Forms.Padding(0)
        Me.ToDeviceViaComboBox.Name = "ToDeviceViaComboBox"
        Me.ToDeviceViaComboBox.Size = New System.Drawing.Size(785, 21)
        Me.ToDeviceViaComboBox.TabIndex = 2
        '
        'modeLayout
        '
        Me.modeLayout.ColumnCount = 5
        Me.modeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.modeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.0!))
        Me.modeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.modeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.modeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.modeLayout.Controls.Add(Me.ModeComboBox, 1, 0)
        Me.modeLayout.Controls.Add(Me.EditableBox, 4, 0)
        Me.modeLayout.Controls.Add(Me.ModeLabel, 0, 0)
        Me.modeLayout.Controls.Add(Me.ReadableByApplicationCheck, 3, 0)
        Me.modeLayout.Controls.Add(Me.BinaryBox, 2, 0)
        Me.modeLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.modeLayout.Location = New System.Drawing.Point(0, 40)
        Me.modeLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.modeLayout.Name = "modeLayout"
        Me.modeLayout.RowCount = 1
        Me.modeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.modeLayout.Size = New System.Drawing.Size(933, 40)
        Me.modeLayout.TabIndex = 1
        '
        'ModeComboBox
        '
        Me.ModeComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModeComboBox.FormattingEnabled = True
        Me.ModeComboBox.Location = New System.Drawing.Point(149, 9)
        Me.ModeComboBox.Margin = New System.Windows.Forms.Padding(0)
        Me.ModeComboBox.Name = "ModeComboBox"
        Me.ModeComboBox.Size = New System.Drawing.Size(223, 21)
        Me.ModeComboBox.TabIndex = 1
        '
        'EditableBox
        '
        Me.EditableBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.EditableBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditableBox.Enabled = False
        Me.EditableBox.Location = New System.Drawing.Point(747, 3)
        Me.EditableBox.Name = "EditableBox"
        Me.EditableBox.Size = New System.Drawing.Size(183, 34)
        Me.EditableBox.TabIndex = 4
        Me.EditableBox.Tag = "LABEL_M_EDITABLE"
        Me.EditableBox.Text = "editable"
        Me.EditableBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.EditableBox.UseVisualStyleBackColor = True
        '
        'ModeLabel
        '
        Me.ModeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModeLabel.Location = New System.Drawing.Point(3, 0)
        Me.ModeLabel.Name = "ModeLabel"
        Me.ModeLabel.Size = New System.Drawing.Size(143, 40)
        Me.ModeLabel.TabIndex = 0
        Me.ModeLabel.Tag = "TXT202"
        Me.ModeLabel.Text = "mode"
        Me.ModeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ReadableByApplicationCheck
        '
        Me.ReadableByApplicationCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ReadableByApplicationCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReadableByApplicationCheck.Enabled = False
        Me.ReadableByApplicationCheck.Location = New System.Drawing.Point(561, 3)
        Me.ReadableByApplicationCheck.Name = "ReadableByApplicationCheck"
        Me.ReadableByApplicationCheck.Size = New System.Drawing.Size(180, 34)
        Me.ReadableByApplicationCheck.TabIndex = 3
        Me.ReadableByApplicationCheck.Tag = "LABEL_M_READABLEBYAPPLICATION"
        Me.ReadableByApplicationCheck.Text = "readapp"
        Me.ReadableByApplicationCheck.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ReadableByApplicationCheck.UseVisualStyleBackColor = True
        '
        'BinaryBox
        '
        Me.BinaryBox.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BinaryBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BinaryBox.Location = New System.Drawing.Point(375, 3)
        Me.BinaryBox.Name = "BinaryBox"
        Me.BinaryBox.Size = New System.Drawing.Size(180, 34)
        Me.BinaryBox.TabIndex = 2
        Me.BinaryBox.Tag = "CHECKBOX_M_BINARYCALIBRATION"
        Me.BinaryBox.Text = "binary"
        Me.BinaryBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.BinaryBox.UseVisualStyleBackColor = True
        Me.BinaryBox.Visible = False
        '
        'DesLayout
        '
        Me.DesLayout.ColumnCount = 2
        Me.DesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.DesLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 84.0!))
        Me.DesLayout.Controls.Add(Me.Label11, 0, 0)
        Me.DesLayout.Controls.Add(Me.MemoryItemDescription, 1, 0)
        Me.DesLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DesLayout.Location = New System.Drawing.Point(0, 80)
        Me.DesLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.DesLayout.Name = "DesLayout"
        Me.DesLayout.RowCount = 1
        Me.DesLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DesLayout.Size = New System.Drawing.Size(933, 40)
        Me.DesLayout.TabIndex = 3
        '
        'Label11
        '
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Location = New System.Drawing.Point(3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(143, 40)
        Me.Label11.TabIndex = 0
        Me.Label11.Tag = "LABEL_MM_DESCRIPTION"
        Me.Label11.Text = "des"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MemoryItemDescription
        '
        Me.MemoryItemDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MemoryItemDescription.Location = New System.Drawing.Point(149, 10)
        Me.MemoryItemDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.MemoryItemDescription.Name = "MemoryItemDescription"
        Me.MemoryItemDescription.Size = New System.Drawing.Size(784, 20)
        Me.MemoryItemDescription.TabIndex = 1
        Me.MemoryItemDescription.Tag = ""
        '
        'ModeBox
        '
        Me.ModeBox.Location = New System.Drawing.Point(88, 0)
        Me.ModeBox.Name = "ModeBox"
        Me.ModeBox.Size = New System.Drawing.Size(11, 20)
        Me.ModeBox.TabIndex = 7
        Me.ModeBox.Tag = "CalibrationType"
        Me.ModeBox.Visible = False
        '
        'ToDeviceViaBox
        '
        Me.ToDeviceViaBox.Location = New System.Drawing.Point(275, 25)
        Me.ToDeviceViaBox.Name = "ToDeviceViaBox"
        Me.ToDeviceViaBox.Size = New System.Drawing.Size(42, 20)
        Me.ToDeviceViaBox.TabIndex = 3
        Me.ToDeviceViaBox.Tag = "ToDeviceVia"
        Me.ToDeviceViaBox.Visible = False
        '
        'MainTab
        '
        Me.MainTab.AttachedControl = Me.TabControlPanel1
        Me.MainTab.Name = "MainTab"
        Me.MainTab.Text = "MainTab"
        '
        'TabControlPanel2
        '
        Me.TabControlPanel2.Controls.Add(Me.Main_flashinglayout)
        Me.TabControlPanel2.DisabledBackColor = System.Drawing.Color.Empty
        Me.TabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel2.Location = New System.Drawing.Point(0, 26)
        Me.TabControlPanel2.Name = "TabControlPanel2"
        Me.TabControlPanel2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPanel2.Size = New System.Drawing.Size(951, 655)
        Me.TabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TabControlPanel2.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.TabControlPanel2.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
            Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel2.Style.GradientAngle = 90
        Me.TabControlPanel2.TabIndex = 5
        Me.TabControlPanel2.TabItem = Me.FlashingTab
        '
        'MMTransmissionGB
        '
        Me.MMTransmissionGB.Controls.Add(Me.TActivePanel)
        Me.MMTransmissionGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MMTransmissionGB.Location = New System.Drawing.Point(3, 3)
        Me.MMTransmissionGB.Name = "MMTransmissionGB"
        Me.MMTransmissionGB.Padding = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.MMTransmissionGB.Size = New System.Drawing.Size(939, 643)
        Me.MMTransmissionGB.TabIndex = 2
        Me.MMTransmissionGB.TabStop = False
        Me.MMTransmissionGB.Tag = "FRAME_MM_FLASHING"
        Me.MMTransmissionGB.Text = "pc to device"
        Me.MMTransmissionGB.Visible = False
        '
        'TActivePanel
        '
        Me.TActivePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TActivePanel.Controls.Add(Me.FlashingLayout)
        Me.TActivePanel.Location = New System.Drawing.Point(2, 26)
        Me.TActivePanel.Name = "TActivePanel"
        Me.TActivePanel.Size = New System.Drawing.Size(934, 610)
        Me.TActivePanel.TabIndex = 0
        '
        'FlashingLayout
        '
        Me.FlashingLayout.ColumnCount = 1
        Me.FlashingLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FlashingLayout.Controls.Add(Me.NKPanel, 0, 0)
        Me.FlashingLayout.Controls.Add(Me.APPPanel, 0, 2)
        Me.FlashingLayout.Controls.Add(Me.OKPanel, 0, 1)
        Me.FlashingLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlashingLayout.Location = New System.Drawing.Point(0, 0)
        Me.FlashingLayout.Name = "FlashingLayout"
        Me.FlashingLayout.RowCount = 3
        Me.FlashingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.FlashingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FlashingLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.FlashingLayout.Size = New System.Drawing.Size(934, 610)
        Me.FlashingLayout.TabIndex = 5
        '
        'NKPanel
        '
        Me.NKPanel.BackColor = System.Drawing.Color.Transparent
        Me.NKPanel.Controls.Add(Me.NK_layout)
        Me.NKPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NKPanel.Location = New System.Drawing.Point(3, 3)
        Me.NKPanel.Name = "NKPanel"
        Me.NKPanel.Size = New System.Drawing.Size(928, 146)
        Me.NKPanel.TabIndex = 3
        Me.NKPanel.Visible = False
        '
        'NK_layout
        '
        Me.NK_layout.BackColor = System.Drawing.Color.Transparent
        Me.NK_layout.ColumnCount = 1
        Me.NK_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NK_layout.Controls.Add(Me.ExternalApplicationParametersLayout, 0, 2)
        Me.NK_layout.Controls.Add(Me.NK_var_layout, 0, 0)
        Me.NK_layout.Controls.Add(Me.ExternalApplicationLayout, 0, 1)
        Me.NK_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NK_layout.Location = New System.Drawing.Point(0, 0)
        Me.NK_layout.Name = "NK_layout"
        Me.NK_layout.RowCount = 4
        Me.NK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.NK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.NK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.NK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NK_layout.Size = New System.Drawing.Size(928, 146)
        Me.NK_layout.TabIndex = 1
        '
        'ExternalApplicationParametersLayout
        '
        Me.ExternalApplicationParametersLayout.ColumnCount = 2
        Me.ExternalApplicationParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ExternalApplicationParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExternalApplicationParametersLayout.Controls.Add(Me.ExternalApplicationParameters, 0, 0)
        Me.ExternalApplicationParametersLayout.Controls.Add(Me.Label28, 0, 0)
        Me.ExternalApplicationParametersLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExternalApplicationParametersLayout.Location = New System.Drawing.Point(0, 80)
        Me.ExternalApplicationParametersLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ExternalApplicationParametersLayout.Name = "ExternalApplicationParametersLayout"
        Me.ExternalApplicationParametersLayout.RowCount = 1
        Me.ExternalApplicationParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExternalApplicationParametersLayout.Size = New System.Drawing.Size(928, 40)
        Me.ExternalApplicationParametersLayout.TabIndex = 2
        Me.ExternalApplicationParametersLayout.Visible = False
        '
        'ExternalApplicationParameters
        '
        Me.ExternalApplicationParameters.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExternalApplicationParameters.Location = New System.Drawing.Point(150, 10)
        Me.ExternalApplicationParameters.Margin = New System.Windows.Forms.Padding(0)
        Me.ExternalApplicationParameters.Name = "ExternalApplicationParameters"
        Me.ExternalApplicationParameters.Size = New System.Drawing.Size(778, 20)
        Me.ExternalApplicationParameters.TabIndex = 0
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label28.Location = New System.Drawing.Point(3, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(144, 40)
        Me.Label28.TabIndex = 1
        Me.Label28.Tag = "LABEL_M_EXTERNALAPPLICATIONCOMMANDLINEPARAMETERS"
        Me.Label28.Text = "Parameters:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NK_var_layout
        '
        Me.NK_var_layout.ColumnCount = 4
        Me.NK_var_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.NK_var_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.NK_var_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.NK_var_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 101.0!))
        Me.NK_var_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.NK_var_layout.Controls.Add(Me.FlashCodeStart, 1, 0)
        Me.NK_var_layout.Controls.Add(Me.FlashCodeSize, 3, 0)
        Me.NK_var_layout.Controls.Add(Me.Label20, 0, 0)
        Me.NK_var_layout.Controls.Add(Me.Label21, 2, 0)
        Me.NK_var_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NK_var_layout.Location = New System.Drawing.Point(0, 0)
        Me.NK_var_layout.Margin = New System.Windows.Forms.Padding(0)
        Me.NK_var_layout.Name = "NK_var_layout"
        Me.NK_var_layout.RowCount = 1
        Me.NK_var_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NK_var_layout.Size = New System.Drawing.Size(928, 40)
        Me.NK_var_layout.TabIndex = 0
        '
        'FlashCodeStart
        '
        Me.FlashCodeStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlashCodeStart.Location = New System.Drawing.Point(366, 10)
        Me.FlashCodeStart.Name = "FlashCodeStart"
        Me.FlashCodeStart.Size = New System.Drawing.Size(94, 20)
        Me.FlashCodeStart.TabIndex = 1
        Me.FlashCodeStart.Tag = "FlashCodeStart"
        '
        'FlashCodeSize
        '
        Me.FlashCodeSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlashCodeSize.Location = New System.Drawing.Point(829, 10)
        Me.FlashCodeSize.Name = "FlashCodeSize"
        Me.FlashCodeSize.Size = New System.Drawing.Size(96, 20)
        Me.FlashCodeSize.TabIndex = 2
        Me.FlashCodeSize.Tag = "FlashCodeSize"
        '
        'Label20
        '
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Location = New System.Drawing.Point(3, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(357, 40)
        Me.Label20.TabIndex = 2
        Me.Label20.Tag = "TXT222"
        Me.Label20.Text = "flashcodestart"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label21.Location = New System.Drawing.Point(466, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(357, 40)
        Me.Label21.TabIndex = 4
        Me.Label21.Tag = "TXT223"
        Me.Label21.Text = "flashcodesize"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ExternalApplicationLayout
        '
        Me.ExternalApplicationLayout.ColumnCount = 3
        Me.ExternalApplicationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ExternalApplicationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExternalApplicationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.ExternalApplicationLayout.Controls.Add(Me.ApplicationFileNameLabel, 0, 0)
        Me.ExternalApplicationLayout.Controls.Add(Me.BrowseExternalApplicationFile, 2, 0)
        Me.ExternalApplicationLayout.Controls.Add(Me.ExternalApplicationFileName, 1, 0)
        Me.ExternalApplicationLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExternalApplicationLayout.Location = New System.Drawing.Point(0, 40)
        Me.ExternalApplicationLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ExternalApplicationLayout.Name = "ExternalApplicationLayout"
        Me.ExternalApplicationLayout.RowCount = 1
        Me.ExternalApplicationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExternalApplicationLayout.Size = New System.Drawing.Size(928, 40)
        Me.ExternalApplicationLayout.TabIndex = 1
        Me.ExternalApplicationLayout.Visible = False
        '
        'ApplicationFileNameLabel
        '
        Me.ApplicationFileNameLabel.AutoSize = True
        Me.ApplicationFileNameLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ApplicationFileNameLabel.Location = New System.Drawing.Point(3, 0)
        Me.ApplicationFileNameLabel.Name = "ApplicationFileNameLabel"
        Me.ApplicationFileNameLabel.Size = New System.Drawing.Size(144, 40)
        Me.ApplicationFileNameLabel.TabIndex = 0
        Me.ApplicationFileNameLabel.Tag = "LABEL_M_EXTERNALAPPLICATIONFILENAME"
        Me.ApplicationFileNameLabel.Text = "File name:"
        Me.ApplicationFileNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BrowseExternalApplicationFile
        '
        Me.BrowseExternalApplicationFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowseExternalApplicationFile.Location = New System.Drawing.Point(888, 0)
        Me.BrowseExternalApplicationFile.Margin = New System.Windows.Forms.Padding(0)
        Me.BrowseExternalApplicationFile.Name = "BrowseExternalApplicationFile"
        Me.BrowseExternalApplicationFile.Size = New System.Drawing.Size(40, 40)
        Me.BrowseExternalApplicationFile.TabIndex = 1
        Me.BrowseExternalApplicationFile.Tag = "BUTTON_BROWSE"
        Me.BrowseExternalApplicationFile.Text = "..."
        Me.BrowseExternalApplicationFile.UseVisualStyleBackColor = True
        '
        'ExternalApplicationFileName
        '
        Me.ExternalApplicationFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExternalApplicationFileName.Location = New System.Drawing.Point(150, 10)
        Me.ExternalApplicationFileName.Margin = New System.Windows.Forms.Padding(0)
        Me.ExternalApplicationFileName.Name = "ExternalApplicationFileName"
        Me.ExternalApplicationFileName.Size = New System.Drawing.Size(738, 20)
        Me.ExternalApplicationFileName.TabIndex = 0
        '
        'APPPanel
        '
        Me.APPPanel.BackColor = System.Drawing.Color.Transparent
        Me.APPPanel.Controls.Add(Me.AP_layout)
        Me.APPPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.APPPanel.Location = New System.Drawing.Point(3, 460)
        Me.APPPanel.Name = "APPPanel"
        Me.APPPanel.Size = New System.Drawing.Size(928, 147)
        Me.APPPanel.TabIndex = 4
        Me.APPPanel.Visible = False
        '
        'AP_layout
        '
        Me.AP_layout.BackColor = System.Drawing.Color.Transparent
        Me.AP_layout.ColumnCount = 1
        Me.AP_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AP_layout.Controls.Add(Me.ResetLayout, 0, 1)
        Me.AP_layout.Controls.Add(Me.IndirizziTrasmissioneCalibrazione_layout, 0, 0)
        Me.AP_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AP_layout.Location = New System.Drawing.Point(0, 0)
        Me.AP_layout.Name = "AP_layout"
        Me.AP_layout.RowCount = 3
        Me.AP_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.AP_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.AP_layout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.AP_layout.Size = New System.Drawing.Size(928, 147)
        Me.AP_layout.TabIndex = 2
        '
        'ResetLayout
        '
        Me.ResetLayout.ColumnCount = 2
        Me.ResetLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 84.0!))
        Me.ResetLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.ResetLayout.Controls.Add(Me.XA_ResetECUAddress, 0, 0)
        Me.ResetLayout.Controls.Add(Me.LabelReset, 0, 0)
        Me.ResetLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResetLayout.Location = New System.Drawing.Point(0, 80)
        Me.ResetLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ResetLayout.Name = "ResetLayout"
        Me.ResetLayout.RowCount = 1
        Me.ResetLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ResetLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ResetLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ResetLayout.Size = New System.Drawing.Size(928, 40)
        Me.ResetLayout.TabIndex = 1
        '
        'XA_ResetECUAddress
        '
        Me.XA_ResetECUAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_ResetECUAddress.Location = New System.Drawing.Point(782, 10)
        Me.XA_ResetECUAddress.Name = "XA_ResetECUAddress"
        Me.XA_ResetECUAddress.Size = New System.Drawing.Size(143, 20)
        Me.XA_ResetECUAddress.TabIndex = 4
        Me.XA_ResetECUAddress.Tag = "XA_ResetECUAddress"
        '
        'LabelReset
        '
        Me.LabelReset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelReset.Location = New System.Drawing.Point(3, 0)
        Me.LabelReset.Name = "LabelReset"
        Me.LabelReset.Size = New System.Drawing.Size(773, 40)
        Me.LabelReset.TabIndex = 3
        Me.LabelReset.Tag = "TXT226"
        Me.LabelReset.Text = "resetvar"
        Me.LabelReset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'IndirizziTrasmissioneCalibrazione_layout
        '
        Me.IndirizziTrasmissioneCalibrazione_layout.ColumnCount = 1
        Me.IndirizziTrasmissioneCalibrazione_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IndirizziTrasmissioneCalibrazione_layout.Controls.Add(Me.TableLayoutPanel6, 0, 0)
        Me.IndirizziTrasmissioneCalibrazione_layout.Controls.Add(Me.TableLayoutPanel9, 0, 1)
        Me.IndirizziTrasmissioneCalibrazione_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IndirizziTrasmissioneCalibrazione_layout.Location = New System.Drawing.Point(0, 0)
        Me.IndirizziTrasmissioneCalibrazione_layout.Margin = New System.Windows.Forms.Padding(0)
        Me.IndirizziTrasmissioneCalibrazione_layout.Name = "IndirizziTrasmissioneCalibrazione_layout"
        Me.IndirizziTrasmissioneCalibrazione_layout.RowCount = 3
        Me.IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.IndirizziTrasmissioneCalibrazione_layout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.IndirizziTrasmissioneCalibrazione_layout.Size = New System.Drawing.Size(928, 80)
        Me.IndirizziTrasmissioneCalibrazione_layout.TabIndex = 0
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 6
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.Label19, 2, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.XAV_SizeBox_PermanentWrite, 3, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.Label24, 4, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.XA_AMMStopAddress_PermanentWrite, 5, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.XA_AMMStartAddress_PermanentWrite, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.Label26, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(928, 40)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'Label19
        '
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Location = New System.Drawing.Point(311, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(148, 40)
        Me.Label19.TabIndex = 2
        Me.Label19.Tag = "TXT205"
        Me.Label19.Text = "size"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'XAV_SizeBox_PermanentWrite
        '
        Me.XAV_SizeBox_PermanentWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XAV_SizeBox_PermanentWrite.Location = New System.Drawing.Point(465, 10)
        Me.XAV_SizeBox_PermanentWrite.Name = "XAV_SizeBox_PermanentWrite"
        Me.XAV_SizeBox_PermanentWrite.Size = New System.Drawing.Size(148, 20)
        Me.XAV_SizeBox_PermanentWrite.TabIndex = 1
        Me.XAV_SizeBox_PermanentWrite.Tag = "XAV_SizeValue_PermanentWrite"
        '
        'Label24
        '
        Me.Label24.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label24.Location = New System.Drawing.Point(619, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(148, 40)
        Me.Label24.TabIndex = 5
        Me.Label24.Tag = "TXT206"
        Me.Label24.Text = "stop"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'XA_AMMStopAddress_PermanentWrite
        '
        Me.XA_AMMStopAddress_PermanentWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_AMMStopAddress_PermanentWrite.Location = New System.Drawing.Point(773, 10)
        Me.XA_AMMStopAddress_PermanentWrite.Name = "XA_AMMStopAddress_PermanentWrite"
        Me.XA_AMMStopAddress_PermanentWrite.Size = New System.Drawing.Size(152, 20)
        Me.XA_AMMStopAddress_PermanentWrite.TabIndex = 2
        Me.XA_AMMStopAddress_PermanentWrite.Tag = "XA_AMMStopAddress_PermanentWrite"
        '
        'XA_AMMStartAddress_PermanentWrite
        '
        Me.XA_AMMStartAddress_PermanentWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_AMMStartAddress_PermanentWrite.Location = New System.Drawing.Point(157, 10)
        Me.XA_AMMStartAddress_PermanentWrite.Name = "XA_AMMStartAddress_PermanentWrite"
        Me.XA_AMMStartAddress_PermanentWrite.Size = New System.Drawing.Size(148, 20)
        Me.XA_AMMStartAddress_PermanentWrite.TabIndex = 0
        Me.XA_AMMStartAddress_PermanentWrite.Tag = "XA_AMMStartAddress_PermanentWrite"
        '
        'Label26
        '
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.Location = New System.Drawing.Point(3, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(148, 40)
        Me.Label26.TabIndex = 1
        Me.Label26.Tag = "TXT204"
        Me.Label26.Text = "start"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.ColumnCount = 4
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.TableLayoutPanel10, 1, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.TableLayoutPanel11, 0, 0)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(0, 40)
        Me.TableLayoutPanel9.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 1
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(928, 40)
        Me.TableLayoutPanel9.TabIndex = 2
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 2
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel10.Controls.Add(Me.XAV_PageSizeValue_PermanentWrite, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.Label27, 0, 0)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(309, 0)
        Me.TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(309, 40)
        Me.TableLayoutPanel10.TabIndex = 9
        '
        'XAV_PageSizeValue_PermanentWrite
        '
        Me.XAV_PageSizeValue_PermanentWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XAV_PageSizeValue_PermanentWrite.Location = New System.Drawing.Point(157, 10)
        Me.XAV_PageSizeValue_PermanentWrite.Name = "XAV_PageSizeValue_PermanentWrite"
        Me.XAV_PageSizeValue_PermanentWrite.Size = New System.Drawing.Size(149, 20)
        Me.XAV_PageSizeValue_PermanentWrite.TabIndex = 12
        Me.XAV_PageSizeValue_PermanentWrite.Tag = "XAV_PageSizeValue_PermanentWrite"
        '
        'Label27
        '
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label27.Location = New System.Drawing.Point(3, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(148, 40)
        Me.Label27.TabIndex = 11
        Me.Label27.Tag = "TXT224"
        Me.Label27.Text = "pagesize"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.ColumnCount = 2
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.ByteUpdateDelay_PermanentWrite, 0, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.labebudpw, 0, 0)
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel11.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 1
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(309, 40)
        Me.TableLayoutPanel11.TabIndex = 0
        '
        'ByteUpdateDelay_PermanentWrite
        '
        Me.ByteUpdateDelay_PermanentWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ByteUpdateDelay_PermanentWrite.Location = New System.Drawing.Point(157, 10)
        Me.ByteUpdateDelay_PermanentWrite.Name = "ByteUpdateDelay_PermanentWrite"
        Me.ByteUpdateDelay_PermanentWrite.Size = New System.Drawing.Size(149, 20)
        Me.ByteUpdateDelay_PermanentWrite.TabIndex = 10
        Me.ByteUpdateDelay_PermanentWrite.Tag = "ByteUpdateDelay_PermanentWrite"
        '
        'labebudpw
        '
        Me.labebudpw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labebudpw.Location = New System.Drawing.Point(3, 0)
        Me.labebudpw.Name = "labebudpw"
        Me.labebudpw.Size = New System.Drawing.Size(148, 40)
        Me.labebudpw.TabIndex = 9
        Me.labebudpw.Tag = "TXT225"
        Me.labebudpw.Text = "pause"
        Me.labebudpw.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OKPanel
        '
        Me.OKPanel.BackColor = System.Drawing.Color.Transparent
        Me.OKPanel.Controls.Add(Me.OK_layout)
        Me.OKPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OKPanel.Location = New System.Drawing.Point(3, 155)
        Me.OKPanel.Name = "OKPanel"
        Me.OKPanel.Size = New System.Drawing.Size(928, 299)
        Me.OKPanel.TabIndex = 2
        Me.OKPanel.Visible = False
        '
        'OK_layout
        '
        Me.OK_layout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.OK_layout.ColumnCount = 1
        Me.OK_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_layout.Controls.Add(Me.TableLayoutPanel1, 0, 5)
        Me.OK_layout.Controls.Add(Me.OK_OPZlayout, 0, 3)
        Me.OK_layout.Controls.Add(Me.OK_sendaddresslayout, 0, 1)
        Me.OK_layout.Controls.Add(Me.OK_generaldata_layout, 0, 2)
        Me.OK_layout.Controls.Add(Me.OK_POVlayout, 0, 4)
        Me.OK_layout.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.OK_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_layout.Location = New System.Drawing.Point(0, 0)
        Me.OK_layout.Name = "OK_layout"
        Me.OK_layout.RowCount = 7
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.OK_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_layout.Size = New System.Drawing.Size(928, 299)
        Me.OK_layout.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label25, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ManualOffOn, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.AllowRetry, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.mSecPauseAfterACK, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(1, 206)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(926, 40)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label25.Location = New System.Drawing.Point(3, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(179, 40)
        Me.Label25.TabIndex = 3
        Me.Label25.Tag = "TXT232"
        Me.Label25.Text = "mSecPauseAfterACK"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ManualOffOn
        '
        Me.ManualOffOn.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ManualOffOn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManualOffOn.Location = New System.Drawing.Point(280, 3)
        Me.ManualOffOn.Name = "ManualOffOn"
        Me.ManualOffOn.Size = New System.Drawing.Size(318, 34)
        Me.ManualOffOn.TabIndex = 9
        Me.ManualOffOn.Tag = "TXT233"
        Me.ManualOffOn.Text = "ManualOffOn"
        Me.ManualOffOn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ManualOffOn.UseVisualStyleBackColor = True
        '
        'AllowRetry
        '
        Me.AllowRetry.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AllowRetry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AllowRetry.Location = New System.Drawing.Point(604, 3)
        Me.AllowRetry.Name = "AllowRetry"
        Me.AllowRetry.Size = New System.Drawing.Size(319, 34)
        Me.AllowRetry.TabIndex = 10
        Me.AllowRetry.Tag = "TXT231"
        Me.AllowRetry.Text = "AllowRetry"
        Me.AllowRetry.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AllowRetry.UseVisualStyleBackColor = True
        '
        'mSecPauseAfterACK
        '
        Me.mSecPauseAfterACK.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mSecPauseAfterACK.Location = New System.Drawing.Point(188, 10)
        Me.mSecPauseAfterACK.Name = "mSecPauseAfterACK"
        Me.mSecPauseAfterACK.Size = New System.Drawing.Size(86, 20)
        Me.mSecPauseAfterACK.TabIndex = 8
        Me.mSecPauseAfterACK.Tag = "mSecPauseAfterACK"
        '
        'OK_OPZlayout
        '
        Me.OK_OPZlayout.ColumnCount = 6
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_OPZlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.OK_OPZlayout.Controls.Add(Me.Label15, 0, 0)
        Me.OK_OPZlayout.Controls.Add(Me.Label16, 3, 0)
        Me.OK_OPZlayout.Controls.Add(Me.TogetherWith, 4, 0)
        Me.OK_OPZlayout.Controls.Add(Me.MaxSize, 1, 0)
        Me.OK_OPZlayout.Controls.Add(Me.TestIdDevice, 2, 0)
        Me.OK_OPZlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_OPZlayout.Location = New System.Drawing.Point(1, 124)
        Me.OK_OPZlayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OK_OPZlayout.Name = "OK_OPZlayout"
        Me.OK_OPZlayout.RowCount = 1
        Me.OK_OPZlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_OPZlayout.Size = New System.Drawing.Size(926, 40)
        Me.OK_OPZlayout.TabIndex = 2
        '
        'Label15
        '
        Me.Label15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label15.Location = New System.Drawing.Point(3, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(179, 40)
        Me.Label15.TabIndex = 2
        Me.Label15.Tag = "TXT213"
        Me.Label15.Text = "ms"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label16.Location = New System.Drawing.Point(557, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(179, 40)
        Me.Label16.TabIndex = 6
        Me.Label16.Tag = "TXT215"
        Me.Label16.Text = "tw"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TogetherWith
        '
        Me.TogetherWith.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TogetherWith.Location = New System.Drawing.Point(742, 10)
        Me.TogetherWith.Name = "TogetherWith"
        Me.TogetherWith.Size = New System.Drawing.Size(86, 20)
        Me.TogetherWith.TabIndex = 2
        Me.TogetherWith.Tag = "TogetherWith"
        '
        'MaxSize
        '
        Me.MaxSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxSize.Location = New System.Drawing.Point(188, 10)
        Me.MaxSize.Name = "MaxSize"
        Me.MaxSize.Size = New System.Drawing.Size(86, 20)
        Me.MaxSize.TabIndex = 0
        Me.MaxSize.Tag = "MaxSize"
        '
        'TestIdDevice
        '
        Me.TestIdDevice.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.TestIdDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestIdDevice.Location = New System.Drawing.Point(280, 3)
        Me.TestIdDevice.Name = "TestIdDevice"
        Me.TestIdDevice.Size = New System.Drawing.Size(271, 34)
        Me.TestIdDevice.TabIndex = 1
        Me.TestIdDevice.Tag = "TXT214"
        Me.TestIdDevice.Text = "tid"
        Me.TestIdDevice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.TestIdDevice.UseVisualStyleBackColor = True
        '
        'OK_sendaddresslayout
        '
        Me.OK_sendaddresslayout.ColumnCount = 4
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.OK_sendaddresslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.OK_sendaddresslayout.Controls.Add(Me.SendStartAddressAndSizeAfterACK, 2, 0)
        Me.OK_sendaddresslayout.Controls.Add(Me.SendSizeAfterACK, 1, 0)
        Me.OK_sendaddresslayout.Controls.Add(Me.SendStartAddressAndSize, 0, 0)
        Me.OK_sendaddresslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_sendaddresslayout.Location = New System.Drawing.Point(1, 42)
        Me.OK_sendaddresslayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OK_sendaddresslayout.Name = "OK_sendaddresslayout"
        Me.OK_sendaddresslayout.RowCount = 1
        Me.OK_sendaddresslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_sendaddresslayout.Size = New System.Drawing.Size(926, 40)
        Me.OK_sendaddresslayout.TabIndex = 1
        '
        'SendStartAddressAndSizeAfterACK
        '
        Me.SendStartAddressAndSizeAfterACK.AutoSize = True
        Me.SendStartAddressAndSizeAfterACK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendStartAddressAndSizeAfterACK.Location = New System.Drawing.Point(557, 3)
        Me.SendStartAddressAndSizeAfterACK.Name = "SendStartAddressAndSizeAfterACK"
        Me.SendStartAddressAndSizeAfterACK.Size = New System.Drawing.Size(271, 34)
        Me.SendStartAddressAndSizeAfterACK.TabIndex = 2
        Me.SendStartAddressAndSizeAfterACK.TabStop = True
        Me.SendStartAddressAndSizeAfterACK.Tag = "TXT210"
        Me.SendStartAddressAndSizeAfterACK.Text = "SSAASAA"
        Me.SendStartAddressAndSizeAfterACK.UseVisualStyleBackColor = True
        '
        'SendSizeAfterACK
        '
        Me.SendSizeAfterACK.AutoSize = True
        Me.SendSizeAfterACK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendSizeAfterACK.Location = New System.Drawing.Point(280, 3)
        Me.SendSizeAfterACK.Name = "SendSizeAfterACK"
        Me.SendSizeAfterACK.Size = New System.Drawing.Size(271, 34)
        Me.SendSizeAfterACK.TabIndex = 1
        Me.SendSizeAfterACK.TabStop = True
        Me.SendSizeAfterACK.Tag = "TXT209"
        Me.SendSizeAfterACK.Text = "SSAA"
        Me.SendSizeAfterACK.UseVisualStyleBackColor = True
        '
        'SendStartAddressAndSize
        '
        Me.SendStartAddressAndSize.AutoSize = True
        Me.SendStartAddressAndSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendStartAddressAndSize.Location = New System.Drawing.Point(3, 3)
        Me.SendStartAddressAndSize.Name = "SendStartAddressAndSize"
        Me.SendStartAddressAndSize.Size = New System.Drawing.Size(271, 34)
        Me.SendStartAddressAndSize.TabIndex = 0
        Me.SendStartAddressAndSize.TabStop = True
        Me.SendStartAddressAndSize.Tag = "TXT208"
        Me.SendStartAddressAndSize.Text = "SSAASBA"
        Me.SendStartAddressAndSize.UseVisualStyleBackColor = True
        '
        'OK_generaldata_layout
        '
        Me.OK_generaldata_layout.ColumnCount = 4
        Me.OK_generaldata_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.OK_generaldata_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_generaldata_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.OK_generaldata_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.OK_generaldata_layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.OK_generaldata_layout.Controls.Add(Me.Label5, 0, 0)
        Me.OK_generaldata_layout.Controls.Add(Me.TimeOutToCheckSum, 3, 0)
        Me.OK_generaldata_layout.Controls.Add(Me.Label7, 2, 0)
        Me.OK_generaldata_layout.Controls.Add(Me.PacketPacketuSecInterval, 1, 0)
        Me.OK_generaldata_layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_generaldata_layout.Location = New System.Drawing.Point(1, 83)
        Me.OK_generaldata_layout.Margin = New System.Windows.Forms.Padding(0)
        Me.OK_generaldata_layout.Name = "OK_generaldata_layout"
        Me.OK_generaldata_layout.RowCount = 1
        Me.OK_generaldata_layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_generaldata_layout.Size = New System.Drawing.Size(926, 40)
        Me.OK_generaldata_layout.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Location = New System.Drawing.Point(3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(364, 40)
        Me.Label5.TabIndex = 2
        Me.Label5.Tag = "TXT211"
        Me.Label5.Text = "PPusecInterval"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TimeOutToCheckSum
        '
        Me.TimeOutToCheckSum.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TimeOutToCheckSum.Location = New System.Drawing.Point(835, 10)
        Me.TimeOutToCheckSum.Name = "TimeOutToCheckSum"
        Me.TimeOutToCheckSum.Size = New System.Drawing.Size(88, 20)
        Me.TimeOutToCheckSum.TabIndex = 1
        Me.TimeOutToCheckSum.Tag = "TimeOutToCheckSum"
        '
        'Label7
        '
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(465, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(364, 40)
        Me.Label7.TabIndex = 4
        Me.Label7.Tag = "TXT212"
        Me.Label7.Text = "TimeOutToCheckSum"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PacketPacketuSecInterval
        '
        Me.PacketPacketuSecInterval.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PacketPacketuSecInterval.Location = New System.Drawing.Point(373, 10)
        Me.PacketPacketuSecInterval.Name = "PacketPacketuSecInterval"
        Me.PacketPacketuSecInterval.Size = New System.Drawing.Size(86, 20)
        Me.PacketPacketuSecInterval.TabIndex = 0
        Me.PacketPacketuSecInterval.Tag = "PacketPacketuSecInterval"
        '
        'OK_POVlayout
        '
        Me.OK_POVlayout.ColumnCount = 12
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.0!))
        Me.OK_POVlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 8.0!))
        Me.OK_POVlayout.Controls.Add(Me.Label1, 0, 0)
        Me.OK_POVlayout.Controls.Add(Me.Label12, 2, 0)
        Me.OK_POVlayout.Controls.Add(Me.G1ScalingShutDownTime, 5, 0)
        Me.OK_POVlayout.Controls.Add(Me.O1ScalingShutDownTime, 7, 0)
        Me.OK_POVlayout.Controls.Add(Me.Label14, 4, 0)
        Me.OK_POVlayout.Controls.Add(Me.XA_ShutDownTimeAddressBox, 3, 0)
        Me.OK_POVlayout.Controls.Add(Me.Label13, 6, 0)
        Me.OK_POVlayout.Controls.Add(Me.Label8, 8, 0)
        Me.OK_POVlayout.Controls.Add(Me.G2ScalingShutDownTime, 9, 0)
        Me.OK_POVlayout.Controls.Add(Me.Label9, 10, 0)
        Me.OK_POVlayout.Controls.Add(Me.O2ScalingShutDownTime, 11, 0)
        Me.OK_POVlayout.Controls.Add(Me.MaxShutDownTime, 1, 0)
        Me.OK_POVlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_POVlayout.Location = New System.Drawing.Point(1, 165)
        Me.OK_POVlayout.Margin = New System.Windows.Forms.Padding(0)
        Me.OK_POVlayout.Name = "OK_POVlayout"
        Me.OK_POVlayout.RowCount = 1
        Me.OK_POVlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OK_POVlayout.Size = New System.Drawing.Size(926, 40)
        Me.OK_POVlayout.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 40)
        Me.Label1.TabIndex = 12
        Me.Label1.Tag = "LABEL_M_MAXSHUTDOWNTIME"
        Me.Label1.Text = "msdt"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label12.Location = New System.Drawing.Point(225, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(142, 40)
        Me.Label12.TabIndex = 2
        Me.Label12.Tag = "TXT216"
        Me.Label12.Text = "pov"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'G1ScalingShutDownTime
        '
        Me.G1ScalingShutDownTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.G1ScalingShutDownTime.Location = New System.Drawing.Point(493, 10)
        Me.G1ScalingShutDownTime.Name = "G1ScalingShutDownTime"
        Me.G1ScalingShutDownTime.Size = New System.Drawing.Size(68, 20)
        Me.G1ScalingShutDownTime.TabIndex = 2
        Me.G1ScalingShutDownTime.Tag = "G1ScalingShutDownTime"
        '
        'O1ScalingShutDownTime
        '
        Me.O1ScalingShutDownTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.O1ScalingShutDownTime.Location = New System.Drawing.Point(613, 10)
        Me.O1ScalingShutDownTime.Name = "O1ScalingShutDownTime"
        Me.O1ScalingShutDownTime.Size = New System.Drawing.Size(68, 20)
        Me.O1ScalingShutDownTime.TabIndex = 3
        Me.O1ScalingShutDownTime.Tag = "O1ScalingShutDownTime"
        '
        'Label14
        '
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(447, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(40, 40)
        Me.Label14.TabIndex = 4
        Me.Label14.Tag = "LABEL_X_G1_SHORT"
        Me.Label14.Text = "g1"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'XA_ShutDownTimeAddressBox
        '
        Me.XA_ShutDownTimeAddressBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XA_ShutDownTimeAddressBox.Location = New System.Drawing.Point(373, 10)
        Me.XA_ShutDownTimeAddressBox.Name = "XA_ShutDownTimeAddressBox"
        Me.XA_ShutDownTimeAddressBox.Size = New System.Drawing.Size(68, 20)
        Me.XA_ShutDownTimeAddressBox.TabIndex = 1
        Me.XA_ShutDownTimeAddressBox.Tag = "XA_ShutDownTimeAddress"
        '
        'Label13
        '
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(567, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 40)
        Me.Label13.TabIndex = 6
        Me.Label13.Tag = "LABEL_X_O1_SHORT"
        Me.Label13.Text = "o1"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(687, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 40)
        Me.Label8.TabIndex = 8
        Me.Label8.Tag = "LABEL_X_G2_SHORT"
        Me.Label8.Text = "g2"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'G2ScalingShutDownTime
        '
        Me.G2ScalingShutDownTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.G2ScalingShutDownTime.Location = New System.Drawing.Point(733, 10)
        Me.G2ScalingShutDownTime.Name = "G2ScalingShutDownTime"
        Me.G2ScalingShutDownTime.Size = New System.Drawing.Size(68, 20)
        Me.G2ScalingShutDownTime.TabIndex = 4
        Me.G2ScalingShutDownTime.Tag = "G2ScalingShutDownTime"
        '
        'Label9
        '
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Location = New System.Drawing.Point(807, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 40)
        Me.Label9.TabIndex = 10
        Me.Label9.Tag = "LABEL_X_O2_SHORT"
        Me.Label9.Text = "o2"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'O2ScalingShutDownTime
        '
        Me.O2ScalingShutDownTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.O2ScalingShutDownTime.Location = New System.Drawing.Point(853, 10)
        Me.O2ScalingShutDownTime.Name = "O2ScalingShutDownTime"
        Me.O2ScalingShutDownTime.Size = New System.Drawing.Size(70, 20)
        Me.O2ScalingShutDownTime.TabIndex = 5
        Me.O2ScalingShutDownTime.Tag = "O2ScalingShutDownTime"
        '
        'MaxShutDownTime
        '
        Me.MaxShutDownTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxShutDownTime.Location = New System.Drawing.Point(151, 10)
        Me.MaxShutDownTime.Name = "MaxShutDownTime"
        Me.MaxShutDownTime.Size = New System.Drawing.Size(68, 20)
        Me.MaxShutDownTime.TabIndex = 0
        Me.MaxShutDownTime.Tag = "MaxShutDownTime"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.XA_FlashStartAddress, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label22, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ByteOrderComboBox, 2, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(1, 1)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(926, 40)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'XA_FlashStartAddress
        '
        Me.XA_FlashStartAddress.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.XA_FlashStartAddress.Location = New System.Drawing.Point(188, 10)
        Me.XA_FlashStartAddress.Name = "XA_FlashStartAddress"
        Me.XA_FlashStartAddress.Size = New System.Drawing.Size(364, 20)
        Me.XA_FlashStartAddress.TabIndex = 0
        Me.XA_FlashStartAddress.Tag = "XA_FlashStartAddress"
        '
        'Label22
        '
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Location = New System.Drawing.Point(3, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(179, 40)
        Me.Label22.TabIndex = 8
        Me.Label22.Tag = "TXT200"
        Me.Label22.Text = "start"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ByteOrderComboBox
        '
        Me.ByteOrderComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ByteOrderComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ByteOrderComboBox.FormattingEnabled = True
        Me.ByteOrderComboBox.Items.AddRange(New Object() {"MSB-LSB", "LSB-MSB"})
        Me.ByteOrderComboBox.Location = New System.Drawing.Point(558, 9)
        Me.ByteOrderComboBox.Name = "ByteOrderComboBox"
        Me.ByteOrderComboBox.Size = New System.Drawing.Size(365, 21)
        Me.ByteOrderComboBox.TabIndex = 1
        '
        'FlashingTab
        '
        Me.FlashingTab.AttachedControl = Me.TabControlPanel2
        Me.FlashingTab.Name = "FlashingTab"
        Me.FlashingTab.Text = "FlashingTab"
        '
        'MemoryMapNavigator
        '
        Me.MemoryMapNavigator.AddNewItem = Nothing
        Me.MemoryMapNavigator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MemoryMapNavigator.AutoSize = False
        Me.MemoryMapNavigator.CountItem = Me.BindingNavigatorCountItem1
        Me.MemoryMapNavigator.DeleteItem = Nothing
        Me.MemoryMapNavigator.Dock = System.Windows.Forms.DockStyle.None
        Me.MemoryMapNavigator.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MemoryMapNavigator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem1, Me.BindingNavigatorMovePreviousItem1, Me.BindingNavigatorSeparator3, Me.MemoryMapNavigatorPositionItem, Me.BindingNavigatorCountItem1, Me.BindingNavigatorSeparator4, Me.BindingNavigatorMoveNextItem1, Me.BindingNavigatorMoveLastItem1, Me.BindingNavigatorSeparator5, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        Me.MemoryMapNavigator.Location = New System.Drawing.Point(2, 7)
        Me.MemoryMapNavigator.MoveFirstItem = Me.BindingNavigatorMoveFirstItem1
        Me.MemoryMapNavigator.MoveLastItem = Me.BindingNavigatorMoveLastItem1
        Me.MemoryMapNavigator.MoveNextItem = Me.BindingNavigatorMoveNextItem1
        Me.MemoryMapNavigator.MovePreviousItem = Me.BindingNavigatorMovePreviousItem1
        Me.MemoryMapNavigator.Name = "MemoryMapNavigator"
        Me.MemoryMapNavigator.PositionItem = Me.MemoryMapNavigatorPositionItem
        Me.MemoryMapNavigator.Size = New System.Drawing.Size(949, 35)
        Me.MemoryMapNavigator.TabIndex = 0
        Me.MemoryMapNavigator.Text = "BindingNavigator1"
        '
        'BindingNavigatorCountItem1
        '
        Me.BindingNavigatorCountItem1.Name = "BindingNavigatorCountItem1"
        Me.BindingNavigatorCountItem1.Size = New System.Drawing.Size(35, 32)
        Me.BindingNavigatorCountItem1.Text = "of {0}"
        Me.BindingNavigatorCountItem1.ToolTipText = "Total number of items"
        '
        'BindingNavigatorMoveFirstItem1
        '
        Me.BindingNavigatorMoveFirstItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem1.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem1.Name = "BindingNavigatorMoveFirstItem1"
        Me.BindingNavigatorMoveFirstItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMovePreviousItem1
        '
        Me.BindingNavigatorMovePreviousItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem1.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem1.Name = "BindingNavigatorMovePreviousItem1"
        Me.BindingNavigatorMovePreviousItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator3
        '
        Me.BindingNavigatorSeparator3.Name = "BindingNavigatorSeparator3"
        Me.BindingNavigatorSeparator3.Size = New System.Drawing.Size(6, 35)
        '
        'MemoryMapNavigatorPositionItem
        '
        Me.MemoryMapNavigatorPositionItem.AccessibleName = "Position"
        Me.MemoryMapNavigatorPositionItem.AutoSize = False
        Me.MemoryMapNavigatorPositionItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MemoryMapNavigatorPositionItem.Name = "MemoryMapNavigatorPositionItem"
        Me.MemoryMapNavigatorPositionItem.Size = New System.Drawing.Size(50, 23)
        Me.MemoryMapNavigatorPositionItem.Text = "0"
        Me.MemoryMapNavigatorPositionItem.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator4
        '
        Me.BindingNavigatorSeparator4.Name = "BindingNavigatorSeparator4"
        Me.BindingNavigatorSeparator4.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorMoveNextItem1
        '
        Me.BindingNavigatorMoveNextItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem1.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem1.Name = "BindingNavigatorMoveNextItem1"
        Me.BindingNavigatorMoveNextItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorMoveLastItem1
        '
        Me.BindingNavigatorMoveLastItem1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem1.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem1.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem1.Name = "BindingNavigatorMoveLastItem1"
        Me.BindingNavigatorMoveLastItem1.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem1.Size = New System.Drawing.Size(23, 32)
        '
        'BindingNavigatorSeparator5
        '
        Me.BindingNavigatorSeparator5.Name = "BindingNavigatorSeparator5"
        Me.BindingNavigatorSeparator5.Size = New System.Drawing.Size(6, 35)
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(23, 32)
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(23, 32)
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 84.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.Label17, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'Label17
        '
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(3, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(26, 100)
        Me.Label17.TabIndex = 0
        Me.Label17.Tag = "LABEL_MM_DESCRIPTION"
        Me.Label17.Text = "des"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Location = New System.Drawing.Point(135, 3)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(692, 20)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Tag = "Description"
        '
        'Main_MainLayout2
        '
        Me.Main_MainLayout2.ColumnCount = 1
        Me.Main_MainLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_MainLayout2.Controls.Add(Me.MMMainGB, 0, 0)
        Me.Main_MainLayout2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Main_MainLayout2.Location = New System.Drawing.Point(3, 3)
        Me.Main_MainLayout2.Name = "Main_MainLayout2"
        Me.Main_MainLayout2.RowCount = 1
        Me.Main_MainLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_MainLayout2.Size = New System.Drawing.Size(945, 649)
        Me.Main_MainLayout2.TabIndex = 2
        '
        'Main_flashinglayout
        '
        Me.Main_flashinglayout.ColumnCount = 1
        Me.Main_flashinglayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_flashinglayout.Controls.Add(Me.MMTransmissionGB, 0, 0)
        Me.Main_flashinglayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Main_flashinglayout.Location = New System.Drawing.Point(3, 3)
        Me.Main_flashinglayout.Name = "Main_flashinglayout"
        Me.Main_flashinglayout.RowCount = 1
        Me.Main_flashinglayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_flashinglayout.Size = New System.Drawing.Size(945, 649)
        Me.Main_flashinglayout.TabIndex = 3
        '
        'Main_CalibrationParametersLayout
        '
        Me.Main_CalibrationParametersLayout.ColumnCount = 1
        Me.Main_CalibrationParametersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_CalibrationParametersLayout.Controls.Add(Me.MainCalibrationParametersGroup, 0, 0)
        Me.Main_CalibrationParametersLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Main_CalibrationParametersLayout.Location = New System.Drawing.Point(3, 3)
        Me.Main_CalibrationParametersLayout.Name = "Main_CalibrationParametersLayout"
        Me.Main_CalibrationParametersLayout.RowCount = 1
        Me.Main_CalibrationParametersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_CalibrationParametersLayout.Size = New System.Drawing.Size(945, 649)
        Me.Main_CalibrationParametersLayout.TabIndex = 7
        '
        'Main_SRecordLayout
        '
        Me.Main_SRecordLayout.ColumnCount = 1
        Me.Main_SRecordLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_SRecordLayout.Controls.Add(Me.SRecordGroup, 0, 0)
        Me.Main_SRecordLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Main_SRecordLayout.Location = New System.Drawing.Point(3, 3)
        Me.Main_SRecordLayout.Name = "Main_SRecordLayout"
        Me.Main_SRecordLayout.RowCount = 1
        Me.Main_SRecordLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Main_SRecordLayout.Size = New System.Drawing.Size(945, 649)
        Me.Main_SRecordLayout.TabIndex = 5
        '
        'Memory_Control
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.MainGroup)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "Memory_Control"
        Me.Size = New System.Drawing.Size(953, 729)
        Me.MainGroup.ResumeLayout(False)
        CType(Me.MM_tabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MM_tabControl.ResumeLayout(False)
        Me.TabControlPanel5.ResumeLayout(False)
        Me.SRecordGroup.ResumeLayout(False)
        Me.SRecordLayout.ResumeLayout(False)
        Me.SRecordLayout.PerformLayout()
        Me.TabControlPanel3.ResumeLayout(False)
        Me.CalibrationEditLayout.ResumeLayout(False)
        Me.MMReceptionGB.ResumeLayout(False)
        Me.DowloadParLayout.ResumeLayout(False)
        Me.DowloadParLayout.PerformLayout()
        Me.MMAddressGB.ResumeLayout(False)
        Me.IndirizziLetturaEditazione_Layout.ResumeLayout(False)
        Me.LayOutIndirizzi.ResumeLayout(False)
        Me.LayOutIndirizzi.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.page_layout.ResumeLayout(False)
        Me.page_layout.PerformLayout()
        Me.Pause_Layout.ResumeLayout(False)
        Me.Pause_Layout.PerformLayout()
        Me.TabControlPanel4.ResumeLayout(False)
        Me.MainCalibrationParametersGroup.ResumeLayout(False)
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.learnGB.ResumeLayout(False)
        CType(Me.LearnDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPanel1.ResumeLayout(False)
        Me.MMMainGB.ResumeLayout(False)
        Me.MMMainGB.PerformLayout()
        Me.Main_MainLayout.ResumeLayout(False)
        Me.MainDataLayout.ResumeLayout(False)
        Me.MainDataLayout.PerformLayout()
        Me.modeLayout.ResumeLayout(False)
        Me.DesLayout.ResumeLayout(False)
        Me.DesLayout.PerformLayout()
        Me.TabControlPanel2.ResumeLayout(False)
        Me.MMTransmissionGB.ResumeLayout(False)
        Me.TActivePanel.ResumeLayout(False)
        Me.FlashingLayout.ResumeLayout(False)
        Me.NKPanel.ResumeLayout(False)
        Me.NK_layout.ResumeLayout(False)
        Me.ExternalApplicationParametersLayout.ResumeLayout(False)
        Me.ExternalApplicationParametersLayout.PerformLayout()
        Me.NK_var_layout.ResumeLayout(False)
        Me.NK_var_layout.PerformLayout()
        Me.ExternalApplicationLayout.ResumeLayout(False)
        Me.ExternalApplicationLayout.PerformLayout()
        Me.APPPanel.ResumeLayout(False)
        Me.AP_layout.ResumeLayout(False)
        Me.ResetLayout.ResumeLayout(False)
        Me.ResetLayout.PerformLayout()
        Me.IndirizziTrasmissioneCalibrazione_layout.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel11.PerformLayout()
        Me.OKPanel.ResumeLayout(False)
        Me.OK_layout.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.OK_OPZlayout.ResumeLayout(False)
        Me.OK_OPZlayout.PerformLayout()
        Me.OK_sendaddresslayout.ResumeLayout(False)
        Me.OK_sendaddresslayout.PerformLayout()
        Me.OK_generaldata_layout.ResumeLayout(False)
        Me.OK_generaldata_layout.PerformLayout()
        Me.OK_POVlayout.ResumeLayout(False)
        Me.OK_POVlayout.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.MemoryMapNavigator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MemoryMapNavigator.ResumeLayout(False)
        Me.MemoryMapNavigator.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.Main_MainLayout2.ResumeLayout(False)
        Me.Main_flashinglayout.ResumeLayout(False)
        Me.Main_CalibrationParametersLayout.ResumeLayout(False)
        Me.Main_SRecordLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
