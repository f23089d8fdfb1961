Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeviceEditor))
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Toolbarmain = New System.Windows.Forms.ToolStrip()
        Me.listadevicecommand = New System.Windows.Forms.ToolStripMenuItem()
        Me.validaIstantaneo = New System.Windows.Forms.ToolStripMenuItem()
        Me.salvaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ASAP2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HTMLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpertMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpeTabManToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestButton = New System.Windows.Forms.ToolStripButton()
        Me.TopProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.TopMessage = New System.Windows.Forms.ToolStripLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.TabPageGeneral = New System.Windows.Forms.TabPage()
        Me.ContenitorePrimaPagina = New System.Windows.Forms.TableLayoutPanel()
        Me.TopLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupDesc = New System.Windows.Forms.GroupBox()
        Me.ModificaDes = New System.Windows.Forms.Button()
        Me.DescrizioneDiTabCan = New System.Windows.Forms.TextBox()
        Me.ByteOrderGroup = New System.Windows.Forms.GroupBox()
        Me.xSBLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MSBLSB = New System.Windows.Forms.RadioButton()
        Me.LSBMSB = New System.Windows.Forms.RadioButton()
        Me.IgnoreByteOrderForHexAndBin = New System.Windows.Forms.CheckBox()
        Me.CommunicationGroup = New System.Windows.Forms.GroupBox()
        Me.ContenitoreIDCAN1 = New System.Windows.Forms.TableLayoutPanel()
        Me.IDListLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.IDGrid = New System.Windows.Forms.DataGridView()
        Me.APP_EFI_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.APP_PC_ECU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.APP_ECU_PC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.KER_PC_ECU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.KER_ECU_PC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IDCommandLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.RemoveID = New System.Windows.Forms.Button()
        Me.AddID = New System.Windows.Forms.Button()
        Me.ContenitoreIDCAN2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GruppoCanidsApplicativo = New System.Windows.Forms.GroupBox()
        Me.LineBitrateIdLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutExtendedID_App = New System.Windows.Forms.TableLayoutPanel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CANFRAMEFORMATLIST_APP = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LineApp = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel18 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelBitrateApp = New System.Windows.Forms.Label()
        Me.BitRateApp = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelIndcanbaseLabel_PC_ECU = New System.Windows.Forms.Label()
        Me.CanIDBaseToEcu_App = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel15 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelIndcanbaseLabel_ECU_PC = New System.Windows.Forms.Label()
        Me.CanIDBaseToPC_App = New System.Windows.Forms.TextBox()
        Me.TableLayout_ID_EFI = New System.Windows.Forms.TableLayoutPanel()
        Me.EFI_id_label = New System.Windows.Forms.Label()
        Me.CanAdrBox = New System.Windows.Forms.TextBox()
        Me.onk = New System.Windows.Forms.Button()
        Me.GruppoCanidsKernel = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel()
        Me.EcuInfoBox = New System.Windows.Forms.TextBox()
        Me.EcuInfoLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.FrameDelayBox = New System.Windows.Forms.TextBox()
        Me.ProtocolTypeLabel = New System.Windows.Forms.Label()
        Me.FrameDelayLabel = New System.Windows.Forms.Label()
        Me.ProtocolTypeBox = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.KernelIdLabel = New System.Windows.Forms.Label()
        Me.KernelIdBox = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelIndcanbaseLabel_ECU_PC_K = New System.Windows.Forms.Label()
        Me.CanIDBaseToPC_Kernel = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelBitrateKernel = New System.Windows.Forms.Label()
        Me.BitRateKer = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.CanIDBaseToEcu_Kernel = New System.Windows.Forms.TextBox()
        Me.LabelIndcanbaseLabel_PC_ECU_K = New System.Windows.Forms.Label()
        Me.TableLayoutPanel19 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LineKer = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.KernelCombo = New System.Windows.Forms.ComboBox()
        Me.LayoutExtendedID_Kernel = New System.Windows.Forms.TableLayoutPanel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CANFRAMEFORMATLIST_KER = New System.Windows.Forms.ComboBox()
        Me.TranslationGroup = New System.Windows.Forms.GroupBox()
        Me.TranslationPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TranslationPicture = New System.Windows.Forms.PictureBox()
        Me.TraslationOptionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.TranslationOptionsPanel = New System.Windows.Forms.Panel()
        Me.TranslationDisabled = New System.Windows.Forms.RadioButton()
        Me.TranslationEnabled = New System.Windows.Forms.RadioButton()
        Me.TabPageELF = New System.Windows.Forms.TabPage()
        Me.ContenitorePaginaELF = New System.Windows.Forms.TableLayoutPanel()
        Me.ELFGroup = New System.Windows.Forms.GroupBox()
        Me.ElfMainDataLayout2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.CambiaVariabileID = New System.Windows.Forms.Button()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.ButtonLoadElf = New System.Windows.Forms.Button()
        Me.ButtonElfOriented = New System.Windows.Forms.Button()
        Me.ELFValidationGroup = New System.Windows.Forms.GroupBox()
        Me.InclusionsGroup = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel17 = New System.Windows.Forms.TableLayoutPanel()
        Me.IncludedAddressRanges = New System.Windows.Forms.TextBox()
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION = New System.Windows.Forms.Label()
        Me.useIncludedAddresses = New System.Windows.Forms.CheckBox()
        Me.ExclusionsGroup = New System.Windows.Forms.GroupBox()
        Me.ExclusionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION = New System.Windows.Forms.Label()
        Me.ExcludedPrefixes = New System.Windows.Forms.TextBox()
        Me.ElfValidationLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.StatoELF = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.AutomaticValidationIsEnabled = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.AutomaticValidationIsRequiredByUser = New System.Windows.Forms.CheckBox()
        Me.LABEL_V_LASTVALIDATIONRESULT = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LABEL_V_ENABLEAUTOVALIDATION = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.LABEL_V_VALIDATIONISENABLED = New System.Windows.Forms.Label()
        Me.ElfMainDataLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.ElfIdBox = New System.Windows.Forms.TextBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.ElfStringIDSize = New System.Windows.Forms.TextBox()
        Me.ElfStringIDNameBox = New System.Windows.Forms.TextBox()
        Me.ElfStringIDAddress = New System.Windows.Forms.TextBox()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TableLayout_ELFName_ELFDate = New System.Windows.Forms.TableLayoutPanel()
        Me.ELFDateBox = New System.Windows.Forms.TextBox()
        Me.ElfNameBox = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPageScalings = New System.Windows.Forms.TabPage()
        Me.Scalings_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageIncrements = New System.Windows.Forms.TabPage()
        Me.Increments_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageGroups = New System.Windows.Forms.TabPage()
        Me.Groups_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageChannels = New System.Windows.Forms.TabPage()
        Me.Channels_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageVirtualChannels = New System.Windows.Forms.TabPage()
        Me.VirtualChannels_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrations = New System.Windows.Forms.TabPage()
        Me.TabCalibrationsObjects = New System.Windows.Forms.TabControl()
        Me.TabPageCalibrationTypes = New System.Windows.Forms.TabPage()
        Me.Types_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationLimits = New System.Windows.Forms.TabPage()
        Me.Limits_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationFormulas = New System.Windows.Forms.TabPage()
        Me.Formulas_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationValues = New System.Windows.Forms.TabPage()
        Me.Values_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationCurves = New System.Windows.Forms.TabPage()
        Me.Curves_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationMaps = New System.Windows.Forms.TabPage()
        Me.Maps_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationCuboids = New System.Windows.Forms.TabPage()
        Me.Cuboids_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageCalibrationSharedAxes = New System.Windows.Forms.TabPage()
        Me.SharedAxes_Sfondo = New System.Windows.Forms.Panel()
        Me.TabPageMemoryMap = New System.Windows.Forms.TabPage()
        Me.MainLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.Info = New System.Windows.Forms.StatusStrip()
        Me.GeneralProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource2 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource3 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource4 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource5 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource6 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource7 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource8 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource9 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource10 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource11 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource12 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource13 = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSource14 = New System.Windows.Forms.BindingSource(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.BindingSource15 = New System.Windows.Forms.BindingSource(Me.components)
        Me.Toolbarmain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.MainTabs.SuspendLayout()
        Me.TabPageGeneral.SuspendLayout()
        Me.ContenitorePrimaPagina.SuspendLayout()
        Me.TopLayout.SuspendLayout()
        Me.GroupDesc.SuspendLayout()
        Me.ByteOrderGroup.SuspendLayout()
        Me.xSBLayout.SuspendLayout()
        Me.CommunicationGroup.SuspendLayout()
        Me.ContenitoreIDCAN1.SuspendLayout()
        Me.IDListLayout.SuspendLayout()
        CType(Me.IDGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.IDCommandLayout.SuspendLayout()
        Me.ContenitoreIDCAN2.SuspendLayout()
        Me.GruppoCanidsApplicativo.SuspendLayout()
        Me.LineBitrateIdLayout.SuspendLayout()
        Me.LayoutExtendedID_App.SuspendLayout()
        Me.TableLayoutPanel13.SuspendLayout()
        Me.TableLayoutPanel18.SuspendLayout()
        Me.TableLayoutPanel14.SuspendLayout()
        Me.TableLayoutPanel15.SuspendLayout()
        Me.TableLayout_ID_EFI.SuspendLayout()
        Me.GruppoCanidsKernel.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel12.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.TableLayoutPanel19.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.LayoutExtendedID_Kernel.SuspendLayout()
        Me.TranslationGroup.SuspendLayout()
        Me.TranslationPanel.SuspendLayout()
        CType(Me.TranslationPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TraslationOptionsLayout.SuspendLayout()
        Me.TranslationOptionsPanel.SuspendLayout()
        Me.TabPageELF.SuspendLayout()
        Me.ContenitorePaginaELF.SuspendLayout()
        Me.ELFGroup.SuspendLayout()
        Me.ElfMainDataLayout2.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.ELFValidationGroup.SuspendLayout()
        Me.InclusionsGroup.SuspendLayout()
        Me.TableLayoutPanel17.SuspendLayout()
        Me.ExclusionsGroup.SuspendLayout()
        Me.ExclusionsLayout.SuspendLayout()
        Me.ElfValidationLayout.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.ElfMainDataLayout.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TableLayout_ELFName_ELFDate.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabPageScalings.SuspendLayout()
        Me.TabPageIncrements.SuspendLayout()
        Me.TabPageGroups.SuspendLayout()
        Me.TabPageChannels.SuspendLayout()
        Me.TabPageVirtualChannels.SuspendLayout()
        Me.TabPageCalibrations.SuspendLayout()
        Me.TabCalibrationsObjects.SuspendLayout()
        Me.TabPageCalibrationTypes.SuspendLayout()
        Me.TabPageCalibrationLimits.SuspendLayout()
        Me.TabPageCalibrationFormulas.SuspendLayout()
        Me.TabPageCalibrationValues.SuspendLayout()
        Me.TabPageCalibrationCurves.SuspendLayout()
        Me.TabPageCalibrationMaps.SuspendLayout()
        Me.TabPageCalibrationCuboids.SuspendLayout()
        Me.TabPageCalibrationSharedAxes.SuspendLayout()
        Me.MainLayOut.SuspendLayout()
        Me.Info.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        '
        'Toolbarmain
        '
        Me.Toolbarmain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbarmain.ImageList = Me.ImageList1
        Me.Toolbarmain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.listadevicecommand, Me.validaIstantaneo, Me.salvaToolStripMenuItem, Me.ASAP2ToolStripMenuItem, Me.HTMLToolStripMenuItem, Me.ExpertMode, Me.SpeTabManToolStripMenuItem, Me.TestButton, Me.TopProgressBar, Me.TopMessage})
        Me.Toolbarmain.Location = New System.Drawing.Point(0, 0)
        Me.Toolbarmain.Name = "Toolbarmain"
        Me.Toolbarmain.Size = New System.Drawing.Size(814, 25)
        Me.Toolbarmain.TabIndex = 0
        Me.Toolbarmain.Tag = "TOOLBAR"
        '
        'listadevicecommand
        '
        Me.listadevicecommand.Image = CType(resources.GetObject("listadevicecommand.Image"), System.Drawing.Image)
        Me.listadevicecommand.Name = "listadevicecommand"
        Me.listadevicecommand.Size = New System.Drawing.Size(56, 25)
        Me.listadevicecommand.Text = "lista"
        '
        'validaIstantaneo
        '
        Me.validaIstantaneo.Image = CType(resources.GetObject("validaIstantaneo.Image"), System.Drawing.Image)
        Me.validaIstantaneo.Name = "validaIstantaneo"
        Me.validaIstantaneo.Size = New System.Drawing.Size(66, 25)
        Me.validaIstantaneo.Text = "valida"
        '
        'salvaToolStripMenuItem
        '
        Me.salvaToolStripMenuItem.Enabled = False
        Me.salvaToolStripMenuItem.Image = CType(resources.GetObject("salvaToolStripMenuItem.Image"), System.Drawing.Image)
        Me.salvaToolStripMenuItem.Name = "salvaToolStripMenuItem"
        Me.salvaToolStripMenuItem.Size = New System.Drawing.Size(61, 25)
        Me.salvaToolStripMenuItem.Tag = "CMD2"
        Me.salvaToolStripMenuItem.Text = "salva"
        '
        'ASAP2ToolStripMenuItem
        '
        Me.ASAP2ToolStripMenuItem.Image = My.Resources.Resources.ASAM_16
        Me.ASAP2ToolStripMenuItem.Name = "ASAP2ToolStripMenuItem"
        Me.ASAP2ToolStripMenuItem.Size = New System.Drawing.Size(70, 25)
        Me.ASAP2ToolStripMenuItem.Text = "ASAP2"
        Me.ASAP2ToolStripMenuItem.Visible = False
        '
        'HTMLToolStripMenuItem
        '
        Me.HTMLToolStripMenuItem.Image = My.Resources.Resources.html
        Me.HTMLToolStripMenuItem.Name = "HTMLToolStripMenuItem"
        Me.HTMLToolStripMenuItem.Size = New System.Drawing.Size(67, 25)
        Me.HTMLToolStripMenuItem.Text = "HTML"
        Me.HTMLToolStripMenuItem.Visible = False
        '
        'ExpertMode
        '
        Me.ExpertMode.Image = My.Resources.Resources.glasses_disable
        Me.ExpertMode.Name = "ExpertMode"
        Me.ExpertMode.Size = New System.Drawing.Size(28, 25)
        '
        'SpeTabManToolStripMenuItem
        '
        Me.SpeTabManToolStripMenuItem.Name = "SpeTabManToolStripMenuItem"
        Me.SpeTabManToolStripMenuItem.Size = New System.Drawing.Size(86, 25)
        Me.SpeTabManToolStripMenuItem.Tag = "BUTTON_SPECIAL_TABLES_MANAGEMENT"
        Me.SpeTabManToolStripMenuItem.Text = "Spe Tab Man"
        Me.SpeTabManToolStripMenuItem.Visible = False
        '
        'TestButton
        '
        Me.TestButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TestButton.Image = CType(resources.GetObject("TestButton.Image"), System.Drawing.Image)
        Me.TestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(31, 22)
        Me.TestButton.Text = "Test"
        Me.TestButton.Visible = False
        '
        'TopProgressBar
        '
        Me.TopProgressBar.Name = "TopProgressBar"
        Me.TopProgressBar.Size = New System.Drawing.Size(100, 22)
        Me.TopProgressBar.Visible = False
        '
        'TopMessage
        '
        Me.TopMessage.Name = "TopMessage"
        Me.TopMessage.Size = New System.Drawing.Size(12, 22)
        Me.TopMessage.Text = "-"
        Me.TopMessage.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.MainTabs)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 33)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(808, 550)
        Me.Panel1.TabIndex = 1
        '
        'MainTabs
        '
        Me.MainTabs.Controls.Add(Me.TabPageGeneral)
        Me.MainTabs.Controls.Add(Me.TabPageELF)
        Me.MainTabs.Controls.Add(Me.TabPageScalings)
        Me.MainTabs.Controls.Add(Me.TabPageIncrements)
        Me.MainTabs.Controls.Add(Me.TabPageGroups)
        Me.MainTabs.Controls.Add(Me.TabPageChannels)
        Me.MainTabs.Controls.Add(Me.TabPageVirtualChannels)
        Me.MainTabs.Controls.Add(Me.TabPageCalibrations)
        Me.MainTabs.Controls.Add(Me.TabPageMemoryMap)
        Me.MainTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTabs.Location = New System.Drawing.Point(0, 0)
        Me.MainTabs.Margin = New System.Windows.Forms.Padding(0)
        Me.MainTabs.Name = "MainTabs"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(808, 550)
        Me.MainTabs.TabIndex = 0
        '
        'TabPageGeneral
        '
        Me.TabPageGeneral.Controls.Add(Me.ContenitorePrimaPagina)
        Me.TabPageGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabPageGeneral.Name = "TabPageGeneral"
        Me.TabPageGeneral.Size = New System.Drawing.Size(800, 524)
        Me.TabPageGeneral.TabIndex = 0
        Me.TabPageGeneral.Text = "generale"
        Me.TabPageGeneral.UseVisualStyleBackColor = True
        '
        'ContenitorePrimaPagina
        '
        Me.ContenitorePrimaPagina.ColumnCount = 1
        Me.ContenitorePrimaPagina.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 800.0!))
        Me.ContenitorePrimaPagina.Controls.Add(Me.TopLayout, 0, 0)
        Me.ContenitorePrimaPagina.Controls.Add(Me.ByteOrderGroup, 0, 1)
        Me.ContenitorePrimaPagina.Controls.Add(Me.CommunicationGroup, 0, 2)
        Me.ContenitorePrimaPagina.Controls.Add(Me.TranslationGroup, 0, 3)
        Me.ContenitorePrimaPagina.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitorePrimaPagina.Location = New System.Drawing.Point(0, 0)
        Me.ContenitorePrimaPagina.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitorePrimaPagina.Name = "ContenitorePrimaPagina"
        Me.ContenitorePrimaPagina.RowCount = 4
        Me.ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 47.0!))
        Me.ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitorePrimaPagina.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ContenitorePrimaPagina.Size = New System.Drawing.Size(800, 524)
        Me.ContenitorePrimaPagina.TabIndex = 0
        '
        'TopLayout
        '
        Me.TopLayout.ColumnCount = 1
        Me.TopLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TopLayout.Controls.Add(Me.GroupDesc, 0, 0)
        Me.TopLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopLayout.Location = New System.Drawing.Point(3, 3)
        Me.TopLayout.Name = "TopLayout"
        Me.TopLayout.RowCount = 1
        Me.TopLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TopLayout.Size = New System.Drawing.Size(794, 42)
        Me.TopLayout.TabIndex = 4
        '
        'GroupDesc
        '
        Me.GroupDesc.Controls.Add(Me.ModificaDes)
        Me.GroupDesc.Controls.Add(Me.DescrizioneDiTabCan)
        Me.GroupDesc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupDesc.Location = New System.Drawing.Point(0, 0)
        Me.GroupDesc.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupDesc.Name = "GroupDesc"
        Me.GroupDesc.Size = New System.Drawing.Size(794, 42)
        Me.GroupDesc.TabIndex = 0
        Me.GroupDesc.TabStop = False
        Me.GroupDesc.Tag = "GROUP_DESCRIPTION"
        Me.GroupDesc.Text = "des"
        '
        'ModificaDes
        '
        Me.ModificaDes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModificaDes.BackColor = System.Drawing.Color.Transparent
        Me.ModificaDes.Location = New System.Drawing.Point(604, 17)
        Me.ModificaDes.Name = "ModificaDes"
        Me.ModificaDes.Size = New System.Drawing.Size(185, 22)
        Me.ModificaDes.TabIndex = 22
        Me.ModificaDes.Tag = "BUTTON_CHANGEDESCRIPTION"
        Me.ModificaDes.Text = "md"
        Me.ModificaDes.UseVisualStyleBackColor = False
        '
        'DescrizioneDiTabCan
        '
        Me.DescrizioneDiTabCan.AcceptsReturn = True
        Me.DescrizioneDiTabCan.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescrizioneDiTabCan.BackColor = System.Drawing.Color.Teal
        Me.DescrizioneDiTabCan.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.DescrizioneDiTabCan.ForeColor = System.Drawing.Color.White
        Me.DescrizioneDiTabCan.Location = New System.Drawing.Point(4, 18)
        Me.DescrizioneDiTabCan.MaxLength = 0
        Me.DescrizioneDiTabCan.Name = "DescrizioneDiTabCan"
        Me.DescrizioneDiTabCan.ReadOnly = True
        Me.DescrizioneDiTabCan.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DescrizioneDiTabCan.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescrizioneDiTabCan.Size = New System.Drawing.Size(595, 20)
        Me.DescrizioneDiTabCan.TabIndex = 21
        Me.DescrizioneDiTabCan.TabStop = False
        Me.DescrizioneDiTabCan.Text = "---"
        '
        'ByteOrderGroup
        '
        Me.ByteOrderGroup.Controls.Add(Me.xSBLayout)
        Me.ByteOrderGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ByteOrderGroup.Location = New System.Drawing.Point(3, 51)
        Me.ByteOrderGroup.Name = "ByteOrderGroup"
        Me.ByteOrderGroup.Size = New System.Drawing.Size(794, 41)
        Me.ByteOrderGroup.TabIndex = 0
        Me.ByteOrderGroup.TabStop = False
        Me.ByteOrderGroup.Tag = "BYTEORDERGROUP"
        Me.ByteOrderGroup.Text = "bog"
        '
        'xSBLayout
        '
        Me.xSBLayout.ColumnCount = 4
        Me.xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.xSBLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.xSBLayout.Controls.Add(Me.MSBLSB, 0, 0)
        Me.xSBLayout.Controls.Add(Me.LSBMSB, 2, 0)
        Me.xSBLayout.Controls.Add(Me.IgnoreByteOrderForHexAndBin, 3, 0)
        Me.xSBLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xSBLayout.Location = New System.Drawing.Point(3, 16)
        Me.xSBLayout.Name = "xSBLayout"
        Me.xSBLayout.RowCount = 1
        Me.xSBLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.xSBLayout.Size = New System.Drawing.Size(788, 22)
        Me.xSBLayout.TabIndex = 0
        '
        'MSBLSB
        '
        Me.MSBLSB.AutoSize = True
        Me.MSBLSB.Checked = True
        Me.MSBLSB.Location = New System.Drawing.Point(3, 3)
        Me.MSBLSB.Name = "MSBLSB"
        Me.MSBLSB.Size = New System.Drawing.Size(35, 16)
        Me.MSBLSB.TabIndex = 0
        Me.MSBLSB.TabStop = True
        Me.MSBLSB.Tag = "MC_MSBLSB"
        Me.MSBLSB.Text = "ml"
        Me.MSBLSB.UseVisualStyleBackColor = True
        '
        'LSBMSB
        '
        Me.LSBMSB.AutoSize = True
        Me.LSBMSB.Location = New System.Drawing.Point(207, 3)
        Me.LSBMSB.Name = "LSBMSB"
        Me.LSBMSB.Size = New System.Drawing.Size(35, 16)
        Me.LSBMSB.TabIndex = 1
        Me.LSBMSB.Tag = "MC_LSBMSB"
        Me.LSBMSB.Text = "lm"
        Me.LSBMSB.UseVisualStyleBackColor = True
        '
        'IgnoreByteOrderForHexAndBin
        '
        Me.IgnoreByteOrderForHexAndBin.AutoSize = True
        Me.IgnoreByteOrderForHexAndBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IgnoreByteOrderForHexAndBin.Location = New System.Drawing.Point(401, 3)
        Me.IgnoreByteOrderForHexAndBin.Name = "IgnoreByteOrderForHexAndBin"
        Me.IgnoreByteOrderForHexAndBin.Size = New System.Drawing.Size(384, 16)
        Me.IgnoreByteOrderForHexAndBin.TabIndex = 3
        Me.IgnoreByteOrderForHexAndBin.Tag = "MC_IGNOREBYTEORDERFORHEXANDBIN"
        Me.IgnoreByteOrderForHexAndBin.Text = "IBOFHAB"
        Me.IgnoreByteOrderForHexAndBin.UseVisualStyleBackColor = True
        Me.IgnoreByteOrderForHexAndBin.Visible = False
        '
        'CommunicationGroup
        '
        Me.CommunicationGroup.Controls.Add(Me.ContenitoreIDCAN1)
        Me.CommunicationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommunicationGroup.Location = New System.Drawing.Point(3, 98)
        Me.CommunicationGroup.Name = "CommunicationGroup"
        Me.CommunicationGroup.Size = New System.Drawing.Size(794, 353)
        Me.CommunicationGroup.TabIndex = 1
        Me.CommunicationGroup.TabStop = False
        Me.CommunicationGroup.Tag = "GROUP_COMMUNICATION"
        Me.CommunicationGroup.Text = "CP"
        '
        'ContenitoreIDCAN1
        '
        Me.ContenitoreIDCAN1.ColumnCount = 1
        Me.ContenitoreIDCAN1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreIDCAN1.Controls.Add(Me.IDListLayout, 0, 1)
        Me.ContenitoreIDCAN1.Controls.Add(Me.ContenitoreIDCAN2, 0, 0)
        Me.ContenitoreIDCAN1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreIDCAN1.Location = New System.Drawing.Point(3, 16)
        Me.ContenitoreIDCAN1.Name = "ContenitoreIDCAN1"
        Me.ContenitoreIDCAN1.RowCount = 2
        Me.ContenitoreIDCAN1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        Me.ContenitoreIDCAN1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreIDCAN1.Size = New System.Drawing.Size(788, 334)
        Me.ContenitoreIDCAN1.TabIndex = 2
        '
        'IDListLayout
        '
        Me.IDListLayout.ColumnCount = 2
        Me.IDListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IDListLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IDListLayout.Controls.Add(Me.IDGrid, 1, 0)
        Me.IDListLayout.Controls.Add(Me.IDCommandLayout, 0, 0)
        Me.IDListLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IDListLayout.Location = New System.Drawing.Point(0, 240)
        Me.IDListLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.IDListLayout.Name = "IDListLayout"
        Me.IDListLayout.RowCount = 1
        Me.IDListLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IDListLayout.Size = New System.Drawing.Size(788, 94)
        Me.IDListLayout.TabIndex = 7
        Me.IDListLayout.Visible = False
        '
        'IDGrid
        '
        Me.IDGrid.AllowUserToAddRows = False
        Me.IDGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle16.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.IDGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle16
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IDGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.IDGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.IDGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.APP_EFI_ID, Me.APP_PC_ECU, Me.APP_ECU_PC, Me.KER_PC_ECU, Me.KER_ECU_PC})
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.IDGrid.DefaultCellStyle = DataGridViewCellStyle18
        Me.IDGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IDGrid.Location = New System.Drawing.Point(33, 3)
        Me.IDGrid.Name = "IDGrid"
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.IDGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle19
        Me.IDGrid.RowHeadersVisible = False
        Me.IDGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.IDGrid.Size = New System.Drawing.Size(752, 88)
        Me.IDGrid.TabIndex = 5
        '
        'APP_EFI_ID
        '
        Me.APP_EFI_ID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.APP_EFI_ID.HeaderText = "app efi id"
        Me.APP_EFI_ID.MinimumWidth = 55
        Me.APP_EFI_ID.Name = "APP_EFI_ID"
        Me.APP_EFI_ID.ReadOnly = True
        Me.APP_EFI_ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'APP_PC_ECU
        '
        Me.APP_PC_ECU.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.APP_PC_ECU.FillWeight = 50.0!
        Me.APP_PC_ECU.HeaderText = "app pc ecu"
        Me.APP_PC_ECU.Name = "APP_PC_ECU"
        Me.APP_PC_ECU.ReadOnly = True
        Me.APP_PC_ECU.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.APP_PC_ECU.Width = 67
        '
        'APP_ECU_PC
        '
        Me.APP_ECU_PC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.APP_ECU_PC.FillWeight = 50.0!
        Me.APP_ECU_PC.HeaderText = "app ecu pc"
        Me.APP_ECU_PC.Name = "APP_ECU_PC"
        Me.APP_ECU_PC.ReadOnly = True
        Me.APP_ECU_PC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.APP_ECU_PC.Width = 67
        '
        'KER_PC_ECU
        '
        Me.KER_PC_ECU.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.KER_PC_ECU.HeaderText = "ker pc ecu"
        Me.KER_PC_ECU.Name = "KER_PC_ECU"
        Me.KER_PC_ECU.ReadOnly = True
        Me.KER_PC_ECU.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.KER_PC_ECU.Width = 64
        '
        'KER_ECU_PC
        '
        Me.KER_ECU_PC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.KER_ECU_PC.HeaderText = "ker ecu pc"
        Me.KER_ECU_PC.Name = "KER_ECU_PC"
        Me.KER_ECU_PC.ReadOnly = True
        Me.KER_ECU_PC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.KER_ECU_PC.Width = 64
        '
        'IDCommandLayout
        '
        Me.IDCommandLayout.ColumnCount = 1
        Me.IDCommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IDCommandLayout.Controls.Add(Me.RemoveID, 0, 1)
        Me.IDCommandLayout.Controls.Add(Me.AddID, 0, 0)
        Me.IDCommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IDCommandLayout.Location = New System.Drawing.Point(0, 0)
        Me.IDCommandLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.IDCommandLayout.Name = "IDCommandLayout"
        Me.IDCommandLayout.RowCount = 3
        Me.IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IDCommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IDCommandLayout.Size = New System.Drawing.Size(30, 94)
        Me.IDCommandLayout.TabIndex = 6
        '
        'RemoveID
        '
        Me.RemoveID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RemoveID.Enabled = False
        Me.RemoveID.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveID.Location = New System.Drawing.Point(0, 30)
        Me.RemoveID.Margin = New System.Windows.Forms.Padding(0)
        Me.RemoveID.Name = "RemoveID"
        Me.RemoveID.Size = New System.Drawing.Size(30, 30)
        Me.RemoveID.TabIndex = 1
        Me.RemoveID.Text = "-"
        Me.RemoveID.UseVisualStyleBackColor = True
        '
        'AddID
        '
        Me.AddID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AddID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddID.Location = New System.Drawing.Point(0, 0)
        Me.AddID.Margin = New System.Windows.Forms.Padding(0)
        Me.AddID.Name = "AddID"
        Me.AddID.Size = New System.Drawing.Size(30, 30)
        Me.AddID.TabIndex = 0
        Me.AddID.Text = "+"
        Me.AddID.UseVisualStyleBackColor = True
        '
        'ContenitoreIDCAN2
        '
        Me.ContenitoreIDCAN2.ColumnCount = 2
        Me.ContenitoreIDCAN2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ContenitoreIDCAN2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ContenitoreIDCAN2.Controls.Add(Me.GruppoCanidsApplicativo, 0, 0)
        Me.ContenitoreIDCAN2.Controls.Add(Me.GruppoCanidsKernel, 1, 0)
        Me.ContenitoreIDCAN2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreIDCAN2.Location = New System.Drawing.Point(3, 3)
        Me.ContenitoreIDCAN2.Name = "ContenitoreIDCAN2"
        Me.ContenitoreIDCAN2.RowCount = 1
        Me.ContenitoreIDCAN2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreIDCAN2.Size = New System.Drawing.Size(782, 234)
        Me.ContenitoreIDCAN2.TabIndex = 1
        '
        'GruppoCanidsApplicativo
        '
        Me.GruppoCanidsApplicativo.BackColor = System.Drawing.Color.Transparent
        Me.GruppoCanidsApplicativo.Controls.Add(Me.LineBitrateIdLayout)
        Me.GruppoCanidsApplicativo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GruppoCanidsApplicativo.Location = New System.Drawing.Point(3, 3)
        Me.GruppoCanidsApplicativo.Name = "GruppoCanidsApplicativo"
        Me.GruppoCanidsApplicativo.Padding = New System.Windows.Forms.Padding(0)
        Me.GruppoCanidsApplicativo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GruppoCanidsApplicativo.Size = New System.Drawing.Size(385, 228)
        Me.GruppoCanidsApplicativo.TabIndex = 23
        Me.GruppoCanidsApplicativo.TabStop = False
        Me.GruppoCanidsApplicativo.Tag = "FRAME0"
        Me.GruppoCanidsApplicativo.Text = "A  id"
        '
        'LineBitrateIdLayout
        '
        Me.LineBitrateIdLayout.ColumnCount = 1
        Me.LineBitrateIdLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LineBitrateIdLayout.Controls.Add(Me.LayoutExtendedID_App, 0, 0)
        Me.LineBitrateIdLayout.Controls.Add(Me.TableLayoutPanel13, 0, 1)
        Me.LineBitrateIdLayout.Controls.Add(Me.TableLayoutPanel18, 0, 2)
        Me.LineBitrateIdLayout.Controls.Add(Me.TableLayoutPanel14, 0, 3)
        Me.LineBitrateIdLayout.Controls.Add(Me.TableLayoutPanel15, 0, 4)
        Me.LineBitrateIdLayout.Controls.Add(Me.TableLayout_ID_EFI, 0, 5)
        Me.LineBitrateIdLayout.Controls.Add(Me.onk, 0, 7)
        Me.LineBitrateIdLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LineBitrateIdLayout.Location = New System.Drawing.Point(0, 13)
        Me.LineBitrateIdLayout.Name = "LineBitrateIdLayout"
        Me.LineBitrateIdLayout.RowCount = 8
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.LineBitrateIdLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LineBitrateIdLayout.Size = New System.Drawing.Size(385, 215)
        Me.LineBitrateIdLayout.TabIndex = 29
        '
        'LayoutExtendedID_App
        '
        Me.LayoutExtendedID_App.ColumnCount = 2
        Me.LayoutExtendedID_App.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.LayoutExtendedID_App.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutExtendedID_App.Controls.Add(Me.Label6, 0, 0)
        Me.LayoutExtendedID_App.Controls.Add(Me.CANFRAMEFORMATLIST_APP, 1, 0)
        Me.LayoutExtendedID_App.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutExtendedID_App.Location = New System.Drawing.Point(0, 0)
        Me.LayoutExtendedID_App.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutExtendedID_App.Name = "LayoutExtendedID_App"
        Me.LayoutExtendedID_App.RowCount = 1
        Me.LayoutExtendedID_App.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutExtendedID_App.Size = New System.Drawing.Size(385, 22)
        Me.LayoutExtendedID_App.TabIndex = 0
        Me.LayoutExtendedID_App.Visible = False
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(3, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(225, 20)
        Me.Label6.TabIndex = 28
        Me.Label6.Tag = "CANFRAMEFORMAT"
        Me.Label6.Text = "-"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CANFRAMEFORMATLIST_APP
        '
        Me.CANFRAMEFORMATLIST_APP.BackColor = System.Drawing.Color.White
        Me.CANFRAMEFORMATLIST_APP.Cursor = System.Windows.Forms.Cursors.Default
        Me.CANFRAMEFORMATLIST_APP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CANFRAMEFORMATLIST_APP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CANFRAMEFORMATLIST_APP.Enabled = False
        Me.CANFRAMEFORMATLIST_APP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CANFRAMEFORMATLIST_APP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CANFRAMEFORMATLIST_APP.Location = New System.Drawing.Point(234, 1)
        Me.CANFRAMEFORMATLIST_APP.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.CANFRAMEFORMATLIST_APP.Name = "CANFRAMEFORMATLIST_APP"
        Me.CANFRAMEFORMATLIST_APP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CANFRAMEFORMATLIST_APP.Size = New System.Drawing.Size(148, 21)
        Me.CANFRAMEFORMATLIST_APP.TabIndex = 1
        '
        'TableLayoutPanel13
        '
        Me.TableLayoutPanel13.ColumnCount = 2
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel13.Controls.Add(Me.Label5, 0, 0)
        Me.TableLayoutPanel13.Controls.Add(Me.LineApp, 1, 0)
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Location = New System.Drawing.Point(0, 22)
        Me.TableLayoutPanel13.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.TableLayoutPanel13.RowCount = 1
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel13.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(3, 2)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(225, 20)
        Me.Label5.TabIndex = 28
        Me.Label5.Tag = "LINE"
        Me.Label5.Text = "line"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LineApp
        '
        Me.LineApp.BackColor = System.Drawing.Color.White
        Me.LineApp.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineApp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LineApp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineApp.Enabled = False
        Me.LineApp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LineApp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LineApp.Location = New System.Drawing.Point(234, 1)
        Me.LineApp.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.LineApp.Name = "LineApp"
        Me.LineApp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LineApp.Size = New System.Drawing.Size(148, 21)
        Me.LineApp.TabIndex = 1
        '
        'TableLayoutPanel18
        '
        Me.TableLayoutPanel18.ColumnCount = 2
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel18.Controls.Add(Me.LabelBitrateApp, 0, 0)
        Me.TableLayoutPanel18.Controls.Add(Me.BitRateApp, 1, 0)
        Me.TableLayoutPanel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel18.Location = New System.Drawing.Point(0, 44)
        Me.TableLayoutPanel18.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel18.Name = "TableLayoutPanel18"
        Me.TableLayoutPanel18.RowCount = 1
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel18.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel18.TabIndex = 5
        '
        'LabelBitrateApp
        '
        Me.LabelBitrateApp.BackColor = System.Drawing.Color.Transparent
        Me.LabelBitrateApp.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBitrateApp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelBitrateApp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBitrateApp.Location = New System.Drawing.Point(3, 2)
        Me.LabelBitrateApp.Name = "LabelBitrateApp"
        Me.LabelBitrateApp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBitrateApp.Size = New System.Drawing.Size(225, 20)
        Me.LabelBitrateApp.TabIndex = 28
        Me.LabelBitrateApp.Tag = "BITRATE"
        Me.LabelBitrateApp.Text = "bitrate"
        Me.LabelBitrateApp.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BitRateApp
        '
        Me.BitRateApp.BackColor = System.Drawing.Color.White
        Me.BitRateApp.Cursor = System.Windows.Forms.Cursors.Default
        Me.BitRateApp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BitRateApp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BitRateApp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BitRateApp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.BitRateApp.Items.AddRange(New Object() {"100", "125", "250", "500", "1000"})
        Me.BitRateApp.Location = New System.Drawing.Point(234, 1)
        Me.BitRateApp.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BitRateApp.Name = "BitRateApp"
        Me.BitRateApp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BitRateApp.Size = New System.Drawing.Size(148, 21)
        Me.BitRateApp.TabIndex = 1
        '
        'TableLayoutPanel14
        '
        Me.TableLayoutPanel14.ColumnCount = 2
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel14.Controls.Add(Me.LabelIndcanbaseLabel_PC_ECU, 0, 0)
        Me.TableLayoutPanel14.Controls.Add(Me.CanIDBaseToEcu_App, 1, 0)
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Location = New System.Drawing.Point(0, 66)
        Me.TableLayoutPanel14.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.TableLayoutPanel14.RowCount = 1
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel14.TabIndex = 14
        '
        'LabelIndcanbaseLabel_PC_ECU
        '
        Me.LabelIndcanbaseLabel_PC_ECU.BackColor = System.Drawing.Color.Transparent
        Me.LabelIndcanbaseLabel_PC_ECU.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelIndcanbaseLabel_PC_ECU.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelIndcanbaseLabel_PC_ECU.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelIndcanbaseLabel_PC_ECU.Location = New System.Drawing.Point(3, 2)
        Me.LabelIndcanbaseLabel_PC_ECU.Name = "LabelIndcanbaseLabel_PC_ECU"
        Me.LabelIndcanbaseLabel_PC_ECU.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelIndcanbaseLabel_PC_ECU.Size = New System.Drawing.Size(225, 20)
        Me.LabelIndcanbaseLabel_PC_ECU.TabIndex = 24
        Me.LabelIndcanbaseLabel_PC_ECU.Tag = "LABEL_M_CANBASEADDRESS_PCTOECU"
        Me.LabelIndcanbaseLabel_PC_ECU.Text = "Id base PC ECU:"
        Me.LabelIndcanbaseLabel_PC_ECU.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToEcu_App
        '
        Me.CanIDBaseToEcu_App.AcceptsReturn = True
        Me.CanIDBaseToEcu_App.BackColor = System.Drawing.Color.White
        Me.CanIDBaseToEcu_App.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanIDBaseToEcu_App.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CanIDBaseToEcu_App.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanIDBaseToEcu_App.Location = New System.Drawing.Point(233, 2)
        Me.CanIDBaseToEcu_App.Margin = New System.Windows.Forms.Padding(2)
        Me.CanIDBaseToEcu_App.MaxLength = 0
        Me.CanIDBaseToEcu_App.Name = "CanIDBaseToEcu_App"
        Me.CanIDBaseToEcu_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanIDBaseToEcu_App.Size = New System.Drawing.Size(150, 20)
        Me.CanIDBaseToEcu_App.TabIndex = 2
        '
        'TableLayoutPanel15
        '
        Me.TableLayoutPanel15.ColumnCount = 2
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel15.Controls.Add(Me.LabelIndcanbaseLabel_ECU_PC, 0, 0)
        Me.TableLayoutPanel15.Controls.Add(Me.CanIDBaseToPC_App, 1, 0)
        Me.TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Location = New System.Drawing.Point(0, 88)
        Me.TableLayoutPanel15.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel15.Name = "TableLayoutPanel15"
        Me.TableLayoutPanel15.RowCount = 1
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel15.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel15.TabIndex = 15
        '
        'LabelIndcanbaseLabel_ECU_PC
        '
        Me.LabelIndcanbaseLabel_ECU_PC.BackColor = System.Drawing.Color.Transparent
        Me.LabelIndcanbaseLabel_ECU_PC.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelIndcanbaseLabel_ECU_PC.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelIndcanbaseLabel_ECU_PC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelIndcanbaseLabel_ECU_PC.Location = New System.Drawing.Point(3, 2)
        Me.LabelIndcanbaseLabel_ECU_PC.Name = "LabelIndcanbaseLabel_ECU_PC"
        Me.LabelIndcanbaseLabel_ECU_PC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelIndcanbaseLabel_ECU_PC.Size = New System.Drawing.Size(225, 20)
        Me.LabelIndcanbaseLabel_ECU_PC.TabIndex = 25
        Me.LabelIndcanbaseLabel_ECU_PC.Tag = "LABEL_M_CANBASEADDRESS_ECUTOPC"
        Me.LabelIndcanbaseLabel_ECU_PC.Text = "Id base ECU PC:"
        Me.LabelIndcanbaseLabel_ECU_PC.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToPC_App
        '
        Me.CanIDBaseToPC_App.AcceptsReturn = True
        Me.CanIDBaseToPC_App.BackColor = System.Drawing.Color.White
        Me.CanIDBaseToPC_App.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanIDBaseToPC_App.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CanIDBaseToPC_App.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanIDBaseToPC_App.Location = New System.Drawing.Point(233, 2)
        Me.CanIDBaseToPC_App.Margin = New System.Windows.Forms.Padding(2)
        Me.CanIDBaseToPC_App.MaxLength = 0
        Me.CanIDBaseToPC_App.Name = "CanIDBaseToPC_App"
        Me.CanIDBaseToPC_App.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanIDBaseToPC_App.Size = New System.Drawing.Size(150, 20)
        Me.CanIDBaseToPC_App.TabIndex = 3
        '
        'TableLayout_ID_EFI
        '
        Me.TableLayout_ID_EFI.ColumnCount = 2
        Me.TableLayout_ID_EFI.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayout_ID_EFI.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayout_ID_EFI.Controls.Add(Me.EFI_id_label, 0, 0)
        Me.TableLayout_ID_EFI.Controls.Add(Me.CanAdrBox, 1, 0)
        Me.TableLayout_ID_EFI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayout_ID_EFI.Location = New System.Drawing.Point(0, 110)
        Me.TableLayout_ID_EFI.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayout_ID_EFI.Name = "TableLayout_ID_EFI"
        Me.TableLayout_ID_EFI.RowCount = 1
        Me.TableLayout_ID_EFI.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayout_ID_EFI.Size = New System.Drawing.Size(385, 22)
        Me.TableLayout_ID_EFI.TabIndex = 16
        '
        'EFI_id_label
        '
        Me.EFI_id_label.BackColor = System.Drawing.Color.Transparent
        Me.EFI_id_label.Cursor = System.Windows.Forms.Cursors.Default
        Me.EFI_id_label.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EFI_id_label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EFI_id_label.Location = New System.Drawing.Point(3, 2)
        Me.EFI_id_label.Name = "EFI_id_label"
        Me.EFI_id_label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EFI_id_label.Size = New System.Drawing.Size(225, 20)
        Me.EFI_id_label.TabIndex = 27
        Me.EFI_id_label.Tag = "LABEL_M_APPEFIID"
        Me.EFI_id_label.Text = "id efi"
        Me.EFI_id_label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanAdrBox
        '
        Me.CanAdrBox.AcceptsReturn = True
        Me.CanAdrBox.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.CanAdrBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanAdrBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CanAdrBox.ForeColor = System.Drawing.Color.White
        Me.CanAdrBox.Location = New System.Drawing.Point(233, 2)
        Me.CanAdrBox.Margin = New System.Windows.Forms.Padding(2)
        Me.CanAdrBox.MaxLength = 0
        Me.CanAdrBox.Name = "CanAdrBox"
        Me.CanAdrBox.ReadOnly = True
        Me.CanAdrBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanAdrBox.Size = New System.Drawing.Size(150, 20)
        Me.CanAdrBox.TabIndex = 4
        Me.CanAdrBox.TabStop = False
        '
        'onk
        '
        Me.onk.Location = New System.Drawing.Point(0, 215)
        Me.onk.Margin = New System.Windows.Forms.Padding(0)
        Me.onk.Name = "onk"
        Me.onk.Size = New System.Drawing.Size(140, 1)
        Me.onk.TabIndex = 13
        Me.onk.Text = "onk"
        Me.onk.UseVisualStyleBackColor = True
        Me.onk.Visible = False
        '
        'GruppoCanidsKernel
        '
        Me.GruppoCanidsKernel.BackColor = System.Drawing.Color.Transparent
        Me.GruppoCanidsKernel.Controls.Add(Me.TableLayoutPanel1)
        Me.GruppoCanidsKernel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GruppoCanidsKernel.Location = New System.Drawing.Point(394, 3)
        Me.GruppoCanidsKernel.Name = "GruppoCanidsKernel"
        Me.GruppoCanidsKernel.Padding = New System.Windows.Forms.Padding(0)
        Me.GruppoCanidsKernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GruppoCanidsKernel.Size = New System.Drawing.Size(385, 228)
        Me.GruppoCanidsKernel.TabIndex = 28
        Me.GruppoCanidsKernel.TabStop = False
        Me.GruppoCanidsKernel.Tag = "FRAME1"
        Me.GruppoCanidsKernel.Text = "K  id"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel12, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel11, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel10, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel8, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel6, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel7, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel19, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel9, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.LayoutExtendedID_Kernel, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 13)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(385, 215)
        Me.TableLayoutPanel1.TabIndex = 41
        '
        'TableLayoutPanel12
        '
        Me.TableLayoutPanel12.ColumnCount = 2
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel12.Controls.Add(Me.EcuInfoBox, 1, 0)
        Me.TableLayoutPanel12.Controls.Add(Me.EcuInfoLabel, 0, 0)
        Me.TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel12.Location = New System.Drawing.Point(0, 180)
        Me.TableLayoutPanel12.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel12.Name = "TableLayoutPanel12"
        Me.TableLayoutPanel12.RowCount = 1
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel12.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel12.TabIndex = 6
        '
        'EcuInfoBox
        '
        Me.EcuInfoBox.AcceptsReturn = True
        Me.EcuInfoBox.BackColor = System.Drawing.Color.White
        Me.EcuInfoBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.EcuInfoBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EcuInfoBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EcuInfoBox.Location = New System.Drawing.Point(117, 2)
        Me.EcuInfoBox.Margin = New System.Windows.Forms.Padding(2)
        Me.EcuInfoBox.MaxLength = 0
        Me.EcuInfoBox.Name = "EcuInfoBox"
        Me.EcuInfoBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EcuInfoBox.Size = New System.Drawing.Size(266, 20)
        Me.EcuInfoBox.TabIndex = 40
        Me.EcuInfoBox.Visible = False
        '
        'EcuInfoLabel
        '
        Me.EcuInfoLabel.BackColor = System.Drawing.Color.Transparent
        Me.EcuInfoLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.EcuInfoLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EcuInfoLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EcuInfoLabel.Location = New System.Drawing.Point(3, 2)
        Me.EcuInfoLabel.Name = "EcuInfoLabel"
        Me.EcuInfoLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EcuInfoLabel.Size = New System.Drawing.Size(109, 20)
        Me.EcuInfoLabel.TabIndex = 41
        Me.EcuInfoLabel.Tag = "LABEL_M_ECUINFO"
        Me.EcuInfoLabel.Text = "ecu info"
        Me.EcuInfoLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.EcuInfoLabel.Visible = False
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.ColumnCount = 4
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.FrameDelayBox, 3, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.ProtocolTypeLabel, 0, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.FrameDelayLabel, 2, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.ProtocolTypeBox, 1, 0)
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(0, 158)
        Me.TableLayoutPanel11.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 1
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel11.TabIndex = 5
        '
        'FrameDelayBox
        '
        Me.FrameDelayBox.AcceptsReturn = True
        Me.FrameDelayBox.BackColor = System.Drawing.Color.White
        Me.FrameDelayBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FrameDelayBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FrameDelayBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FrameDelayBox.Location = New System.Drawing.Point(309, 2)
        Me.FrameDelayBox.Margin = New System.Windows.Forms.Padding(2)
        Me.FrameDelayBox.MaxLength = 0
        Me.FrameDelayBox.Name = "FrameDelayBox"
        Me.FrameDelayBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameDelayBox.Size = New System.Drawing.Size(74, 20)
        Me.FrameDelayBox.TabIndex = 16
        Me.FrameDelayBox.Visible = False
        '
        'ProtocolTypeLabel
        '
        Me.ProtocolTypeLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProtocolTypeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProtocolTypeLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProtocolTypeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProtocolTypeLabel.Location = New System.Drawing.Point(3, 2)
        Me.ProtocolTypeLabel.Name = "ProtocolTypeLabel"
        Me.ProtocolTypeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ProtocolTypeLabel.Size = New System.Drawing.Size(109, 20)
        Me.ProtocolTypeLabel.TabIndex = 36
        Me.ProtocolTypeLabel.Tag = "LABEL_M_PROTOCOLTYPE"
        Me.ProtocolTypeLabel.Text = "ProtocolType"
        Me.ProtocolTypeLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ProtocolTypeLabel.Visible = False
        '
        'FrameDelayLabel
        '
        Me.FrameDelayLabel.BackColor = System.Drawing.Color.Transparent
        Me.FrameDelayLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FrameDelayLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FrameDelayLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FrameDelayLabel.Location = New System.Drawing.Point(195, 2)
        Me.FrameDelayLabel.Name = "FrameDelayLabel"
        Me.FrameDelayLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameDelayLabel.Size = New System.Drawing.Size(109, 20)
        Me.FrameDelayLabel.TabIndex = 38
        Me.FrameDelayLabel.Tag = "LABEL_M_FRAMEDELAY"
        Me.FrameDelayLabel.Text = "frame delay"
        Me.FrameDelayLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.FrameDelayLabel.Visible = False
        '
        'ProtocolTypeBox
        '
        Me.ProtocolTypeBox.AcceptsReturn = True
        Me.ProtocolTypeBox.BackColor = System.Drawing.Color.White
        Me.ProtocolTypeBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ProtocolTypeBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProtocolTypeBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ProtocolTypeBox.Location = New System.Drawing.Point(117, 2)
        Me.ProtocolTypeBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ProtocolTypeBox.MaxLength = 0
        Me.ProtocolTypeBox.Name = "ProtocolTypeBox"
        Me.ProtocolTypeBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ProtocolTypeBox.Size = New System.Drawing.Size(73, 20)
        Me.ProtocolTypeBox.TabIndex = 15
        Me.ProtocolTypeBox.Visible = False
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 2
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel10.Controls.Add(Me.KernelIdLabel, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.KernelIdBox, 1, 0)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(0, 136)
        Me.TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel10.TabIndex = 4
        '
        'KernelIdLabel
        '
        Me.KernelIdLabel.BackColor = System.Drawing.Color.Transparent
        Me.KernelIdLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.KernelIdLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.KernelIdLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.KernelIdLabel.Location = New System.Drawing.Point(3, 2)
        Me.KernelIdLabel.Name = "KernelIdLabel"
        Me.KernelIdLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KernelIdLabel.Size = New System.Drawing.Size(302, 20)
        Me.KernelIdLabel.TabIndex = 33
        Me.KernelIdLabel.Tag = "LABEL_M_KERNELEFIID"
        Me.KernelIdLabel.Text = "id efi"
        Me.KernelIdLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.KernelIdLabel.Visible = False
        '
        'KernelIdBox
        '
        Me.KernelIdBox.AcceptsReturn = True
        Me.KernelIdBox.BackColor = System.Drawing.Color.White
        Me.KernelIdBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KernelIdBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.KernelIdBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KernelIdBox.Location = New System.Drawing.Point(310, 2)
        Me.KernelIdBox.Margin = New System.Windows.Forms.Padding(2)
        Me.KernelIdBox.MaxLength = 0
        Me.KernelIdBox.Name = "KernelIdBox"
        Me.KernelIdBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KernelIdBox.Size = New System.Drawing.Size(73, 20)
        Me.KernelIdBox.TabIndex = 14
        Me.KernelIdBox.Visible = False
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.LabelIndcanbaseLabel_ECU_PC_K, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.CanIDBaseToPC_Kernel, 1, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(0, 88)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel8.TabIndex = 2
        '
        'LabelIndcanbaseLabel_ECU_PC_K
        '
        Me.LabelIndcanbaseLabel_ECU_PC_K.BackColor = System.Drawing.Color.Transparent
        Me.LabelIndcanbaseLabel_ECU_PC_K.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelIndcanbaseLabel_ECU_PC_K.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelIndcanbaseLabel_ECU_PC_K.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelIndcanbaseLabel_ECU_PC_K.Location = New System.Drawing.Point(3, 2)
        Me.LabelIndcanbaseLabel_ECU_PC_K.Name = "LabelIndcanbaseLabel_ECU_PC_K"
        Me.LabelIndcanbaseLabel_ECU_PC_K.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelIndcanbaseLabel_ECU_PC_K.Size = New System.Drawing.Size(225, 20)
        Me.LabelIndcanbaseLabel_ECU_PC_K.TabIndex = 29
        Me.LabelIndcanbaseLabel_ECU_PC_K.Tag = "LABEL_M_CANBASEADDRESS_ECUTOPC"
        Me.LabelIndcanbaseLabel_ECU_PC_K.Text = "Ind base:"
        Me.LabelIndcanbaseLabel_ECU_PC_K.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CanIDBaseToPC_Kernel
        '
        Me.CanIDBaseToPC_Kernel.AcceptsReturn = True
        Me.CanIDBaseToPC_Kernel.BackColor = System.Drawing.Color.White
        Me.CanIDBaseToPC_Kernel.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanIDBaseToPC_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CanIDBaseToPC_Kernel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanIDBaseToPC_Kernel.Location = New System.Drawing.Point(233, 2)
        Me.CanIDBaseToPC_Kernel.Margin = New System.Windows.Forms.Padding(2)
        Me.CanIDBaseToPC_Kernel.MaxLength = 0
        Me.CanIDBaseToPC_Kernel.Name = "CanIDBaseToPC_Kernel"
        Me.CanIDBaseToPC_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanIDBaseToPC_Kernel.Size = New System.Drawing.Size(150, 20)
        Me.CanIDBaseToPC_Kernel.TabIndex = 12
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.LabelBitrateKernel, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.BitRateKer, 1, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 44)
        Me.TableLayoutPanel6.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'LabelBitrateKernel
        '
        Me.LabelBitrateKernel.BackColor = System.Drawing.Color.Transparent
        Me.LabelBitrateKernel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBitrateKernel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelBitrateKernel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBitrateKernel.Location = New System.Drawing.Point(3, 2)
        Me.LabelBitrateKernel.Name = "LabelBitrateKernel"
        Me.LabelBitrateKernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBitrateKernel.Size = New System.Drawing.Size(225, 20)
        Me.LabelBitrateKernel.TabIndex = 31
        Me.LabelBitrateKernel.Tag = "BITRATE"
        Me.LabelBitrateKernel.Text = "bitrate"
        Me.LabelBitrateKernel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BitRateKer
        '
        Me.BitRateKer.BackColor = System.Drawing.Color.White
        Me.BitRateKer.Cursor = System.Windows.Forms.Cursors.Default
        Me.BitRateKer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BitRateKer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BitRateKer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BitRateKer.Items.AddRange(New Object() {"100", "125", "250", "500", "1000"})
        Me.BitRateKer.Location = New System.Drawing.Point(234, 1)
        Me.BitRateKer.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BitRateKer.Name = "BitRateKer"
        Me.BitRateKer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BitRateKer.Size = New System.Drawing.Size(148, 21)
        Me.BitRateKer.TabIndex = 1
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.CanIDBaseToEcu_Kernel, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.LabelIndcanbaseLabel_PC_ECU_K, 0, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 66)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel7.TabIndex = 1
        '
        'CanIDBaseToEcu_Kernel
        '
        Me.CanIDBaseToEcu_Kernel.AcceptsReturn = True
        Me.CanIDBaseToEcu_Kernel.BackColor = System.Drawing.Color.White
        Me.CanIDBaseToEcu_Kernel.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CanIDBaseToEcu_Kernel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CanIDBaseToEcu_Kernel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CanIDBaseToEcu_Kernel.Location = New System.Drawing.Point(233, 2)
        Me.CanIDBaseToEcu_Kernel.Margin = New System.Windows.Forms.Padding(2)
        Me.CanIDBaseToEcu_Kernel.MaxLength = 0
        Me.CanIDBaseToEcu_Kernel.Name = "CanIDBaseToEcu_Kernel"
        Me.CanIDBaseToEcu_Kernel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CanIDBaseToEcu_Kernel.Size = New System.Drawing.Size(150, 20)
        Me.CanIDBaseToEcu_Kernel.TabIndex = 11
        '
        'LabelIndcanbaseLabel_PC_ECU_K
        '
        Me.LabelIndcanbaseLabel_PC_ECU_K.BackColor = System.Drawing.Color.Transparent
        Me.LabelIndcanbaseLabel_PC_ECU_K.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelIndcanbaseLabel_PC_ECU_K.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelIndcanbaseLabel_PC_ECU_K.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelIndcanbaseLabel_PC_ECU_K.Location = New System.Drawing.Point(3, 2)
        Me.LabelIndcanbaseLabel_PC_ECU_K.Name = "LabelIndcanbaseLabel_PC_ECU_K"
        Me.LabelIndcanbaseLabel_PC_ECU_K.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelIndcanbaseLabel_PC_ECU_K.Size = New System.Drawing.Size(225, 20)
        Me.LabelIndcanbaseLabel_PC_ECU_K.TabIndex = 30
        Me.LabelIndcanbaseLabel_PC_ECU_K.Tag = "LABEL_M_CANBASEADDRESS_PCTOECU"
        Me.LabelIndcanbaseLabel_PC_ECU_K.Text = "Ind base:"
        Me.LabelIndcanbaseLabel_PC_ECU_K.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TableLayoutPanel19
        '
        Me.TableLayoutPanel19.ColumnCount = 2
        Me.TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel19.Controls.Add(Me.Label8, 0, 0)
        Me.TableLayoutPanel19.Controls.Add(Me.LineKer, 1, 0)
        Me.TableLayoutPanel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel19.Location = New System.Drawing.Point(0, 22)
        Me.TableLayoutPanel19.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel19.Name = "TableLayoutPanel19"
        Me.TableLayoutPanel19.RowCount = 1
        Me.TableLayoutPanel19.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel19.Size = New System.Drawing.Size(385, 22)
        Me.TableLayoutPanel19.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(3, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(225, 20)
        Me.Label8.TabIndex = 28
        Me.Label8.Tag = "LINE"
        Me.Label8.Text = "line"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LineKer
        '
        Me.LineKer.BackColor = System.Drawing.Color.White
        Me.LineKer.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineKer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LineKer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LineKer.Enabled = False
        Me.LineKer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LineKer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LineKer.Location = New System.Drawing.Point(234, 1)
        Me.LineKer.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.LineKer.Name = "LineKer"
        Me.LineKer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LineKer.Size = New System.Drawing.Size(148, 21)
        Me.LineKer.TabIndex = 1
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.KernelCombo, 0, 0)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(0, 110)
        Me.TableLayoutPanel9.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 1
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(385, 26)
        Me.TableLayoutPanel9.TabIndex = 3
        '
        'KernelCombo
        '
        Me.KernelCombo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KernelCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KernelCombo.FormattingEnabled = True
        Me.KernelCombo.Location = New System.Drawing.Point(3, 3)
        Me.KernelCombo.Name = "KernelCombo"
        Me.KernelCombo.Size = New System.Drawing.Size(379, 21)
        Me.KernelCombo.TabIndex = 0
        '
        'LayoutExtendedID_Kernel
        '
        Me.LayoutExtendedID_Kernel.ColumnCount = 2
        Me.LayoutExtendedID_Kernel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.LayoutExtendedID_Kernel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.LayoutExtendedID_Kernel.Controls.Add(Me.Label7, 0, 0)
        Me.LayoutExtendedID_Kernel.Controls.Add(Me.CANFRAMEFORMATLIST_KER, 1, 0)
        Me.LayoutExtendedID_Kernel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutExtendedID_Kernel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutExtendedID_Kernel.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutExtendedID_Kernel.Name = "LayoutExtendedID_Kernel"
        Me.LayoutExtendedID_Kernel.RowCount = 1
        Me.LayoutExtendedID_Kernel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutExtendedID_Kernel.Size = New System.Drawing.Size(385, 22)
        Me.LayoutExtendedID_Kernel.TabIndex = 0
        Me.LayoutExtendedID_Kernel.Visible = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(3, 2)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(225, 20)
        Me.Label7.TabIndex = 28
        Me.Label7.Tag = "CANFRAMEFORMAT"
        Me.Label7.Text = "-"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CANFRAMEFORMATLIST_KER
        '
        Me.CANFRAMEFORMATLIST_KER.BackColor = System.Drawing.Color.White
        Me.CANFRAMEFORMATLIST_KER.Cursor = System.Windows.Forms.Cursors.Default
        Me.CANFRAMEFORMATLIST_KER.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CANFRAMEFORMATLIST_KER.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CANFRAMEFORMATLIST_KER.Enabled = False
        Me.CANFRAMEFORMATLIST_KER.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CANFRAMEFORMATLIST_KER.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CANFRAMEFORMATLIST_KER.Location = New System.Drawing.Point(234, 1)
        Me.CANFRAMEFORMATLIST_KER.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.CANFRAMEFORMATLIST_KER.Name = "CANFRAMEFORMATLIST_KER"
        Me.CANFRAMEFORMATLIST_KER.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CANFRAMEFORMATLIST_KER.Size = New System.Drawing.Size(148, 21)
        Me.CANFRAMEFORMATLIST_KER.TabIndex = 1
        '
        'TranslationGroup
        '
        Me.TranslationGroup.Controls.Add(Me.TranslationPanel)
        Me.TranslationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TranslationGroup.Location = New System.Drawing.Point(3, 457)
        Me.TranslationGroup.Name = "TranslationGroup"
        Me.TranslationGroup.Size = New System.Drawing.Size(794, 64)
        Me.TranslationGroup.TabIndex = 6
        Me.TranslationGroup.TabStop = False
        Me.TranslationGroup.Tag = "TRANSLATION_GROUP"
        Me.TranslationGroup.Text = "translation"
        '
        'TranslationPanel
        '
        Me.TranslationPanel.ColumnCount = 2
        Me.TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TranslationPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TranslationPanel.Controls.Add(Me.TranslationPicture, 0, 0)
        Me.TranslationPanel.Controls.Add(Me.TraslationOptionsLayout, 1, 0)
        Me.TranslationPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TranslationPanel.Location = New System.Drawing.Point(3, 16)
        Me.TranslationPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TranslationPanel.Name = "TranslationPanel"
        Me.TranslationPanel.RowCount = 1
        Me.TranslationPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TranslationPanel.Size = New System.Drawing.Size(788, 45)
        Me.TranslationPanel.TabIndex = 5
        '
        'TranslationPicture
        '
        Me.TranslationPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TranslationPicture.ErrorImage = Nothing
        Me.TranslationPicture.Image = My.Resources.Resources.translate
        Me.TranslationPicture.Location = New System.Drawing.Point(0, 6)
        Me.TranslationPicture.Margin = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.TranslationPicture.Name = "TranslationPicture"
        Me.TranslationPicture.Size = New System.Drawing.Size(40, 39)
        Me.TranslationPicture.TabIndex = 0
        Me.TranslationPicture.TabStop = False
        '
        'TraslationOptionsLayout
        '
        Me.TraslationOptionsLayout.ColumnCount = 1
        Me.TraslationOptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TraslationOptionsLayout.Controls.Add(Me.TranslationOptionsPanel, 0, 0)
        Me.TraslationOptionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TraslationOptionsLayout.Location = New System.Drawing.Point(40, 0)
        Me.TraslationOptionsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.TraslationOptionsLayout.Name = "TraslationOptionsLayout"
        Me.TraslationOptionsLayout.RowCount = 1
        Me.TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TraslationOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TraslationOptionsLayout.Size = New System.Drawing.Size(748, 45)
        Me.TraslationOptionsLayout.TabIndex = 3
        '
        'TranslationOptionsPanel
        '
        Me.TranslationOptionsPanel.Controls.Add(Me.TranslationDisabled)
        Me.TranslationOptionsPanel.Controls.Add(Me.TranslationEnabled)
        Me.TranslationOptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TranslationOptionsPanel.Location = New System.Drawing.Point(0, 0)
        Me.TranslationOptionsPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TranslationOptionsPanel.Name = "TranslationOptionsPanel"
        Me.TranslationOptionsPanel.Size = New System.Drawing.Size(748, 45)
        Me.TranslationOptionsPanel.TabIndex = 3
        '
        'TranslationDisabled
        '
        Me.TranslationDisabled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TranslationDisabled.Location = New System.Drawing.Point(0, 22)
        Me.TranslationDisabled.Name = "TranslationDisabled"
        Me.TranslationDisabled.Size = New System.Drawing.Size(751, 20)
        Me.TranslationDisabled.TabIndex = 2
        Me.TranslationDisabled.TabStop = True
        Me.TranslationDisabled.Tag = "TRANSLATION_DISABLED"
        Me.TranslationDisabled.Text = "A single version of Display identifier and Description regardless of the languag" & _
            "e selected"
        Me.TranslationDisabled.UseVisualStyleBackColor = True
        '
        'TranslationEnabled
        '
        Me.TranslationEnabled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TranslationEnabled.Location = New System.Drawing.Point(0, 1)
        Me.TranslationEnabled.Name = "TranslationEnabled"
        Me.TranslationEnabled.Size = New System.Drawing.Size(748, 20)
        Me.TranslationEnabled.TabIndex = 1
        Me.TranslationEnabled.TabStop = True
        Me.TranslationEnabled.Tag = "TRANSLATION_ENABLED"
        Me.TranslationEnabled.Text = "Translations for Display identifiers and Descriptions are enabled"
        Me.TranslationEnabled.UseVisualStyleBackColor = True
        '
        'TabPageELF
        '
        Me.TabPageELF.Controls.Add(Me.ContenitorePaginaELF)
        Me.TabPageELF.Location = New System.Drawing.Point(4, 22)
        Me.TabPageELF.Name = "TabPageELF"
        Me.TabPageELF.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageELF.Size = New System.Drawing.Size(800, 524)
        Me.TabPageELF.TabIndex = 7
        Me.TabPageELF.Text = "ELF"
        Me.TabPageELF.UseVisualStyleBackColor = True
        '
        'ContenitorePaginaELF
        '
        Me.ContenitorePaginaELF.ColumnCount = 1
        Me.ContenitorePaginaELF.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ContenitorePaginaELF.Controls.Add(Me.ELFGroup, 0, 0)
        Me.ContenitorePaginaELF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitorePaginaELF.Location = New System.Drawing.Point(3, 3)
        Me.ContenitorePaginaELF.Margin = New System.Windows.Forms.Padding(0)
        Me.ContenitorePaginaELF.Name = "ContenitorePaginaELF"
        Me.ContenitorePaginaELF.RowCount = 1
        Me.ContenitorePaginaELF.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ContenitorePaginaELF.Size = New System.Drawing.Size(794, 518)
        Me.ContenitorePaginaELF.TabIndex = 0
        '
        'ELFGroup
        '
        Me.ELFGroup.Controls.Add(Me.ElfMainDataLayout2)
        Me.ELFGroup.Controls.Add(Me.ButtonElfOriented)
        Me.ELFGroup.Controls.Add(Me.ELFValidationGroup)
        Me.ELFGroup.Controls.Add(Me.ElfMainDataLayout)
        Me.ELFGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ELFGroup.Location = New System.Drawing.Point(3, 3)
        Me.ELFGroup.Name = "ELFGroup"
        Me.ELFGroup.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.ELFGroup.Size = New System.Drawing.Size(788, 291)
        Me.ELFGroup.TabIndex = 3
        Me.ELFGroup.TabStop = False
        Me.ELFGroup.Tag = "TXT70"
        Me.ELFGroup.Text = "elf"
        '
        'ElfMainDataLayout2
        '
        Me.ElfMainDataLayout2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElfMainDataLayout2.ColumnCount = 1
        Me.ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 185.0!))
        Me.ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout2.Controls.Add(Me.Panel16, 0, 1)
        Me.ElfMainDataLayout2.Controls.Add(Me.Panel19, 0, 0)
        Me.ElfMainDataLayout2.Location = New System.Drawing.Point(598, 35)
        Me.ElfMainDataLayout2.Name = "ElfMainDataLayout2"
        Me.ElfMainDataLayout2.RowCount = 4
        Me.ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ElfMainDataLayout2.Size = New System.Drawing.Size(185, 70)
        Me.ElfMainDataLayout2.TabIndex = 115
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.CambiaVariabileID)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel16.Location = New System.Drawing.Point(0, 22)
        Me.Panel16.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(185, 22)
        Me.Panel16.TabIndex = 5
        '
        'CambiaVariabileID
        '
        Me.CambiaVariabileID.BackColor = System.Drawing.Color.Transparent
        Me.CambiaVariabileID.Cursor = System.Windows.Forms.Cursors.Default
        Me.CambiaVariabileID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CambiaVariabileID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CambiaVariabileID.Location = New System.Drawing.Point(0, 0)
        Me.CambiaVariabileID.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.CambiaVariabileID.Name = "CambiaVariabileID"
        Me.CambiaVariabileID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CambiaVariabileID.Size = New System.Drawing.Size(185, 22)
        Me.CambiaVariabileID.TabIndex = 1
        Me.CambiaVariabileID.Tag = "CMD33"
        Me.CambiaVariabileID.Text = "..."
        Me.CambiaVariabileID.UseVisualStyleBackColor = False
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.ButtonLoadElf)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel19.Location = New System.Drawing.Point(0, 0)
        Me.Panel19.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(185, 22)
        Me.Panel19.TabIndex = 2
        '
        'ButtonLoadElf
        '
        Me.ButtonLoadElf.BackColor = System.Drawing.Color.Transparent
        Me.ButtonLoadElf.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonLoadElf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonLoadElf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonLoadElf.Location = New System.Drawing.Point(0, 0)
        Me.ButtonLoadElf.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonLoadElf.Name = "ButtonLoadElf"
        Me.ButtonLoadElf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonLoadElf.Size = New System.Drawing.Size(185, 22)
        Me.ButtonLoadElf.TabIndex = 1
        Me.ButtonLoadElf.Tag = "CMD30"
        Me.ButtonLoadElf.Text = "load new elf"
        Me.ButtonLoadElf.UseVisualStyleBackColor = False
        '
        'ButtonElfOriented
        '
        Me.ButtonElfOriented.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonElfOriented.Location = New System.Drawing.Point(598, 9)
        Me.ButtonElfOriented.Name = "ButtonElfOriented"
        Me.ButtonElfOriented.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ButtonElfOriented.Size = New System.Drawing.Size(185, 22)
        Me.ButtonElfOriented.TabIndex = 1
        Me.ButtonElfOriented.TabStop = False
        Me.ButtonElfOriented.Text = "eo"
        Me.ButtonElfOriented.UseVisualStyleBackColor = True
        '
        'ELFValidationGroup
        '
        Me.ELFValidationGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ELFValidationGroup.Controls.Add(Me.InclusionsGroup)
        Me.ELFValidationGroup.Controls.Add(Me.ExclusionsGroup)
        Me.ELFValidationGroup.Controls.Add(Me.ElfValidationLayout)
        Me.ELFValidationGroup.Location = New System.Drawing.Point(4, 107)
        Me.ELFValidationGroup.Name = "ELFValidationGroup"
        Me.ELFValidationGroup.Size = New System.Drawing.Size(780, 181)
        Me.ELFValidationGroup.TabIndex = 114
        Me.ELFValidationGroup.TabStop = False
        Me.ELFValidationGroup.Tag = "GROUP_M_VALIDATION"
        Me.ELFValidationGroup.Text = "v"
        '
        'InclusionsGroup
        '
        Me.InclusionsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InclusionsGroup.Controls.Add(Me.TableLayoutPanel17)
        Me.InclusionsGroup.Location = New System.Drawing.Point(2, 133)
        Me.InclusionsGroup.Name = "InclusionsGroup"
        Me.InclusionsGroup.Size = New System.Drawing.Size(775, 44)
        Me.InclusionsGroup.TabIndex = 117
        Me.InclusionsGroup.TabStop = False
        Me.InclusionsGroup.Tag = "GROUP_INCLUSIONS"
        Me.InclusionsGroup.Text = "GROUP_INCLUSIONS"
        '
        'TableLayoutPanel17
        '
        Me.TableLayoutPanel17.ColumnCount = 3
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel17.Controls.Add(Me.IncludedAddressRanges, 2, 0)
        Me.TableLayoutPanel17.Controls.Add(Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION, 1, 0)
        Me.TableLayoutPanel17.Controls.Add(Me.useIncludedAddresses, 0, 0)
        Me.TableLayoutPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel17.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel17.Name = "TableLayoutPanel17"
        Me.TableLayoutPanel17.RowCount = 2
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel17.Size = New System.Drawing.Size(769, 25)
        Me.TableLayoutPanel17.TabIndex = 114
        '
        'IncludedAddressRanges
        '
        Me.IncludedAddressRanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncludedAddressRanges.Enabled = False
        Me.IncludedAddressRanges.Location = New System.Drawing.Point(578, 2)
        Me.IncludedAddressRanges.Margin = New System.Windows.Forms.Padding(2)
        Me.IncludedAddressRanges.Name = "IncludedAddressRanges"
        Me.IncludedAddressRanges.Size = New System.Drawing.Size(189, 20)
        Me.IncludedAddressRanges.TabIndex = 117
        '
        'LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION
        '
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.AutoSize = True
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Enabled = False
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Location = New System.Drawing.Point(195, 0)
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Name = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Size = New System.Drawing.Size(378, 22)
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.TabIndex = 0
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Tag = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Text = "LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION"
        Me.LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'useIncludedAddresses
        '
        Me.useIncludedAddresses.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.useIncludedAddresses.AutoSize = True
        Me.useIncludedAddresses.Location = New System.Drawing.Point(3, 5)
        Me.useIncludedAddresses.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.useIncludedAddresses.Name = "useIncludedAddresses"
        Me.useIncludedAddresses.Size = New System.Drawing.Size(186, 17)
        Me.useIncludedAddresses.TabIndex = 118
        Me.useIncludedAddresses.Tag = "LABEL_V_USEADDRESSRANGESINCLUDEDINVALIDATION"
        Me.useIncludedAddresses.Text = "LABEL_V_USEADDRESSRANGESINCLUDEDINVALIDATION"
        Me.useIncludedAddresses.UseVisualStyleBackColor = True
        '
        'ExclusionsGroup
        '
        Me.ExclusionsGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExclusionsGroup.Controls.Add(Me.ExclusionsLayout)
        Me.ExclusionsGroup.Location = New System.Drawing.Point(2, 85)
        Me.ExclusionsGroup.Name = "ExclusionsGroup"
        Me.ExclusionsGroup.Size = New System.Drawing.Size(775, 44)
        Me.ExclusionsGroup.TabIndex = 116
        Me.ExclusionsGroup.TabStop = False
        Me.ExclusionsGroup.Tag = "GROUP_EXCLUSIONS"
        Me.ExclusionsGroup.Text = "exclusions"
        '
        'ExclusionsLayout
        '
        Me.ExclusionsLayout.ColumnCount = 2
        Me.ExclusionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.74747!))
        Me.ExclusionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.25253!))
        Me.ExclusionsLayout.Controls.Add(Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION, 0, 0)
        Me.ExclusionsLayout.Controls.Add(Me.ExcludedPrefixes, 1, 0)
        Me.ExclusionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExclusionsLayout.Location = New System.Drawing.Point(3, 16)
        Me.ExclusionsLayout.Name = "ExclusionsLayout"
        Me.ExclusionsLayout.RowCount = 2
        Me.ExclusionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ExclusionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ExclusionsLayout.Size = New System.Drawing.Size(769, 25)
        Me.ExclusionsLayout.TabIndex = 114
        '
        'LABEL_V_PREFIXESEXCLUDEDINVALIDATION
        '
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.AutoSize = True
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Location = New System.Drawing.Point(3, 0)
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Name = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Size = New System.Drawing.Size(568, 22)
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.TabIndex = 0
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Tag = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.Text = "LABEL_V_PREFIXESEXCLUDEDINVALIDATION"
        Me.LABEL_V_PREFIXESEXCLUDEDINVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ExcludedPrefixes
        '
        Me.ExcludedPrefixes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcludedPrefixes.Location = New System.Drawing.Point(576, 2)
        Me.ExcludedPrefixes.Margin = New System.Windows.Forms.Padding(2)
        Me.ExcludedPrefixes.Name = "ExcludedPrefixes"
        Me.ExcludedPrefixes.Size = New System.Drawing.Size(191, 20)
        Me.ExcludedPrefixes.TabIndex = 1
        '
        'ElfValidationLayout
        '
        Me.ElfValidationLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElfValidationLayout.ColumnCount = 2
        Me.ElfValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ElfValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.ElfValidationLayout.Controls.Add(Me.StatoELF, 1, 2)
        Me.ElfValidationLayout.Controls.Add(Me.Panel3, 1, 1)
        Me.ElfValidationLayout.Controls.Add(Me.Panel2, 1, 0)
        Me.ElfValidationLayout.Controls.Add(Me.LABEL_V_LASTVALIDATIONRESULT, 0, 2)
        Me.ElfValidationLayout.Controls.Add(Me.Panel4, 0, 0)
        Me.ElfValidationLayout.Controls.Add(Me.Panel5, 0, 1)
        Me.ElfValidationLayout.Location = New System.Drawing.Point(3, 16)
        Me.ElfValidationLayout.Name = "ElfValidationLayout"
        Me.ElfValidationLayout.RowCount = 4
        Me.ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ElfValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ElfValidationLayout.Size = New System.Drawing.Size(771, 67)
        Me.ElfValidationLayout.TabIndex = 113
        '
        'StatoELF
        '
        Me.StatoELF.BackColor = System.Drawing.Color.Transparent
        Me.StatoELF.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatoELF.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatoELF.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatoELF.Image = My.Resources.Resources.ExclamationMark
        Me.StatoELF.Location = New System.Drawing.Point(702, 44)
        Me.StatoELF.Margin = New System.Windows.Forms.Padding(0)
        Me.StatoELF.Name = "StatoELF"
        Me.StatoELF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatoELF.Size = New System.Drawing.Size(69, 22)
        Me.StatoELF.TabIndex = 109
        Me.StatoELF.Tag = ""
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.AutomaticValidationIsEnabled)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(702, 22)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(69, 22)
        Me.Panel3.TabIndex = 115
        '
        'AutomaticValidationIsEnabled
        '
        Me.AutomaticValidationIsEnabled.AutoSize = True
        Me.AutomaticValidationIsEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.AutomaticValidationIsEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutomaticValidationIsEnabled.Location = New System.Drawing.Point(0, 0)
        Me.AutomaticValidationIsEnabled.Name = "AutomaticValidationIsEnabled"
        Me.AutomaticValidationIsEnabled.Size = New System.Drawing.Size(69, 22)
        Me.AutomaticValidationIsEnabled.TabIndex = 115
        Me.AutomaticValidationIsEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.AutomaticValidationIsEnabled.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.AutomaticValidationIsRequiredByUser)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(702, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(69, 22)
        Me.Panel2.TabIndex = 114
        '
        'AutomaticValidationIsRequiredByUser
        '
        Me.AutomaticValidationIsRequiredByUser.AutoSize = True
        Me.AutomaticValidationIsRequiredByUser.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.AutomaticValidationIsRequiredByUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutomaticValidationIsRequiredByUser.Location = New System.Drawing.Point(0, 0)
        Me.AutomaticValidationIsRequiredByUser.Name = "AutomaticValidationIsRequiredByUser"
        Me.AutomaticValidationIsRequiredByUser.Size = New System.Drawing.Size(69, 22)
        Me.AutomaticValidationIsRequiredByUser.TabIndex = 114
        Me.AutomaticValidationIsRequiredByUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.AutomaticValidationIsRequiredByUser.UseVisualStyleBackColor = True
        '
        'LABEL_V_LASTVALIDATIONRESULT
        '
        Me.LABEL_V_LASTVALIDATIONRESULT.BackColor = System.Drawing.Color.Transparent
        Me.LABEL_V_LASTVALIDATIONRESULT.Cursor = System.Windows.Forms.Cursors.Default
        Me.LABEL_V_LASTVALIDATIONRESULT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_V_LASTVALIDATIONRESULT.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LABEL_V_LASTVALIDATIONRESULT.Location = New System.Drawing.Point(3, 44)
        Me.LABEL_V_LASTVALIDATIONRESULT.Name = "LABEL_V_LASTVALIDATIONRESULT"
        Me.LABEL_V_LASTVALIDATIONRESULT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LABEL_V_LASTVALIDATIONRESULT.Size = New System.Drawing.Size(696, 22)
        Me.LABEL_V_LASTVALIDATIONRESULT.TabIndex = 108
        Me.LABEL_V_LASTVALIDATIONRESULT.Tag = "LABEL_V_LASTVALIDATIONRESULT"
        Me.LABEL_V_LASTVALIDATIONRESULT.Text = "LABEL_V_LASTVALIDATIONRESULT"
        Me.LABEL_V_LASTVALIDATIONRESULT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.LABEL_V_ENABLEAUTOVALIDATION)
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(652, 22)
        Me.Panel4.TabIndex = 116
        '
        'LABEL_V_ENABLEAUTOVALIDATION
        '
        Me.LABEL_V_ENABLEAUTOVALIDATION.BackColor = System.Drawing.Color.Transparent
        Me.LABEL_V_ENABLEAUTOVALIDATION.Cursor = System.Windows.Forms.Cursors.Default
        Me.LABEL_V_ENABLEAUTOVALIDATION.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LABEL_V_ENABLEAUTOVALIDATION.Location = New System.Drawing.Point(0, 0)
        Me.LABEL_V_ENABLEAUTOVALIDATION.Name = "LABEL_V_ENABLEAUTOVALIDATION"
        Me.LABEL_V_ENABLEAUTOVALIDATION.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LABEL_V_ENABLEAUTOVALIDATION.Size = New System.Drawing.Size(632, 22)
        Me.LABEL_V_ENABLEAUTOVALIDATION.TabIndex = 110
        Me.LABEL_V_ENABLEAUTOVALIDATION.Tag = "LABEL_V_ENABLEAUTOVALIDATION"
        Me.LABEL_V_ENABLEAUTOVALIDATION.Text = "LABEL_V_ENABLEAUTOVALIDATION"
        Me.LABEL_V_ENABLEAUTOVALIDATION.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.LABEL_V_VALIDATIONISENABLED)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 22)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(702, 22)
        Me.Panel5.TabIndex = 117
        '
        'LABEL_V_VALIDATIONISENABLED
        '
        Me.LABEL_V_VALIDATIONISENABLED.BackColor = System.Drawing.Color.Transparent
        Me.LABEL_V_VALIDATIONISENABLED.Cursor = System.Windows.Forms.Cursors.Default
        Me.LABEL_V_VALIDATIONISENABLED.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_V_VALIDATIONISENABLED.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LABEL_V_VALIDATIONISENABLED.Location = New System.Drawing.Point(0, 0)
        Me.LABEL_V_VALIDATIONISENABLED.Name = "LABEL_V_VALIDATIONISENABLED"
        Me.LABEL_V_VALIDATIONISENABLED.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LABEL_V_VALIDATIONISENABLED.Size = New System.Drawing.Size(702, 22)
        Me.LABEL_V_VALIDATIONISENABLED.TabIndex = 111
        Me.LABEL_V_VALIDATIONISENABLED.Tag = "LABEL_V_VALIDATIONISENABLED"
        Me.LABEL_V_VALIDATIONISENABLED.Text = "LABEL_V_VALIDATIONISENABLED"
        Me.LABEL_V_VALIDATIONISENABLED.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ElfMainDataLayout
        '
        Me.ElfMainDataLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElfMainDataLayout.ColumnCount = 2
        Me.ElfMainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.16415!))
        Me.ElfMainDataLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.83585!))
        Me.ElfMainDataLayout.Controls.Add(Me.Panel13, 1, 2)
        Me.ElfMainDataLayout.Controls.Add(Me.Panel12, 0, 2)
        Me.ElfMainDataLayout.Controls.Add(Me.Panel10, 1, 1)
        Me.ElfMainDataLayout.Controls.Add(Me.Panel9, 0, 1)
        Me.ElfMainDataLayout.Controls.Add(Me.Panel7, 1, 0)
        Me.ElfMainDataLayout.Controls.Add(Me.Panel6, 0, 0)
        Me.ElfMainDataLayout.Location = New System.Drawing.Point(4, 35)
        Me.ElfMainDataLayout.Name = "ElfMainDataLayout"
        Me.ElfMainDataLayout.RowCount = 4
        Me.ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.ElfMainDataLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ElfMainDataLayout.Size = New System.Drawing.Size(589, 70)
        Me.ElfMainDataLayout.TabIndex = 112
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.ElfIdBox)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel13.Location = New System.Drawing.Point(283, 44)
        Me.Panel13.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(306, 22)
        Me.Panel13.TabIndex = 7
        '
        'ElfIdBox
        '
        Me.ElfIdBox.BackColor = System.Drawing.Color.White
        Me.ElfIdBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElfIdBox.Enabled = False
        Me.ElfIdBox.Location = New System.Drawing.Point(0, 0)
        Me.ElfIdBox.Margin = New System.Windows.Forms.Padding(0)
        Me.ElfIdBox.Name = "ElfIdBox"
        Me.ElfIdBox.ReadOnly = True
        Me.ElfIdBox.Size = New System.Drawing.Size(306, 20)
        Me.ElfIdBox.TabIndex = 102
        Me.ElfIdBox.TabStop = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.Label4)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(0, 44)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(283, 22)
        Me.Panel12.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(283, 22)
        Me.Label4.TabIndex = 109
        Me.Label4.Tag = "TXT72"
        Me.Label4.Text = "TXT72"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.TableLayoutPanel3)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(283, 22)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(306, 22)
        Me.Panel10.TabIndex = 4
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.5535!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 31.73432!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.34317!))
        Me.TableLayoutPanel3.Controls.Add(Me.ElfStringIDSize, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ElfStringIDNameBox, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.ElfStringIDAddress, 1, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(306, 22)
        Me.TableLayoutPanel3.TabIndex = 109
        '
        'ElfStringIDSize
        '
        Me.ElfStringIDSize.BackColor = System.Drawing.Color.White
        Me.ElfStringIDSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElfStringIDSize.Enabled = False
        Me.ElfStringIDSize.Location = New System.Drawing.Point(252, 0)
        Me.ElfStringIDSize.Margin = New System.Windows.Forms.Padding(0)
        Me.ElfStringIDSize.Name = "ElfStringIDSize"
        Me.ElfStringIDSize.ReadOnly = True
        Me.ElfStringIDSize.Size = New System.Drawing.Size(54, 20)
        Me.ElfStringIDSize.TabIndex = 2
        Me.ElfStringIDSize.TabStop = False
        '
        'ElfStringIDNameBox
        '
        Me.ElfStringIDNameBox.BackColor = System.Drawing.Color.White
        Me.ElfStringIDNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElfStringIDNameBox.Enabled = False
        Me.ElfStringIDNameBox.Location = New System.Drawing.Point(0, 0)
        Me.ElfStringIDNameBox.Margin = New System.Windows.Forms.Padding(0)
        Me.ElfStringIDNameBox.Name = "ElfStringIDNameBox"
        Me.ElfStringIDNameBox.ReadOnly = True
        Me.ElfStringIDNameBox.Size = New System.Drawing.Size(155, 20)
        Me.ElfStringIDNameBox.TabIndex = 0
        Me.ElfStringIDNameBox.TabStop = False
        '
        'ElfStringIDAddress
        '
        Me.ElfStringIDAddress.BackColor = System.Drawing.Color.White
        Me.ElfStringIDAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElfStringIDAddress.Enabled = False
        Me.ElfStringIDAddress.Location = New System.Drawing.Point(155, 0)
        Me.ElfStringIDAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.ElfStringIDAddress.Name = "ElfStringIDAddress"
        Me.ElfStringIDAddress.ReadOnly = True
        Me.ElfStringIDAddress.Size = New System.Drawing.Size(97, 20)
        Me.ElfStringIDAddress.TabIndex = 1
        Me.ElfStringIDAddress.TabStop = False
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Label26)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(0, 22)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(283, 22)
        Me.Panel9.TabIndex = 3
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(0, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label26.Size = New System.Drawing.Size(283, 22)
        Me.Label26.TabIndex = 108
        Me.Label26.Tag = "TXT75"
        Me.Label26.Text = "TXT75"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.TableLayout_ELFName_ELFDate)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(283, 0)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(306, 22)
        Me.Panel7.TabIndex = 1
        '
        'TableLayout_ELFName_ELFDate
        '
        Me.TableLayout_ELFName_ELFDate.ColumnCount = 2
        Me.TableLayout_ELFName_ELFDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayout_ELFName_ELFDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 138.0!))
        Me.TableLayout_ELFName_ELFDate.Controls.Add(Me.ELFDateBox, 1, 0)
        Me.TableLayout_ELFName_ELFDate.Controls.Add(Me.ElfNameBox, 0, 0)
        Me.TableLayout_ELFName_ELFDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayout_ELFName_ELFDate.Location = New System.Drawing.Point(0, 0)
        Me.TableLayout_ELFName_ELFDate.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayout_ELFName_ELFDate.Name = "TableLayout_ELFName_ELFDate"
        Me.TableLayout_ELFName_ELFDate.RowCount = 1
        Me.TableLayout_ELFName_ELFDate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayout_ELFName_ELFDate.Size = New System.Drawing.Size(306, 22)
        Me.TableLayout_ELFName_ELFDate.TabIndex = 0
        '
        'ELFDateBox
        '
        Me.ELFDateBox.BackColor = System.Drawing.Color.White
        Me.ELFDateBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ELFDateBox.Enabled = False
        Me.ELFDateBox.Location = New System.Drawing.Point(168, 1)
        Me.ELFDateBox.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.ELFDateBox.Name = "ELFDateBox"
        Me.ELFDateBox.ReadOnly = True
        Me.ELFDateBox.Size = New System.Drawing.Size(138, 20)
        Me.ELFDateBox.TabIndex = 102
        Me.ELFDateBox.TabStop = False
        '
        'ElfNameBox
        '
        Me.ElfNameBox.BackColor = System.Drawing.Color.White
        Me.ElfNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElfNameBox.Enabled = False
        Me.ElfNameBox.Location = New System.Drawing.Point(0, 1)
        Me.ElfNameBox.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.ElfNameBox.Name = "ElfNameBox"
        Me.ElfNameBox.ReadOnly = True
        Me.ElfNameBox.Size = New System.Drawing.Size(168, 20)
        Me.ElfNameBox.TabIndex = 101
        Me.ElfNameBox.TabStop = False
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(283, 22)
        Me.Panel6.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(283, 22)
        Me.Label3.TabIndex = 108
        Me.Label3.Tag = "TXT71"
        Me.Label3.Text = "TXT71"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageScalings
        '
        Me.TabPageScalings.Controls.Add(Me.Scalings_Sfondo)
        Me.TabPageScalings.Location = New System.Drawing.Point(4, 22)
        Me.TabPageScalings.Name = "TabPageScalings"
        Me.TabPageScalings.Size = New System.Drawing.Size(800, 524)
        Me.TabPageScalings.TabIndex = 4
        Me.TabPageScalings.Text = "scalings"
        Me.TabPageScalings.UseVisualStyleBackColor = True
        '
        'Scalings_Sfondo
        '
        Me.Scalings_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Scalings_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Scalings_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Me.Scalings_Sfondo.Name = "Scalings_Sfondo"
        Me.Scalings_Sfondo.Size = New System.Drawing.Size(800, 524)
        Me.Scalings_Sfondo.TabIndex = 1
        '
        'TabPageIncrements
        '
        Me.TabPageIncrements.Controls.Add(Me.Increments_Sfondo)
        Me.TabPageIncrements.Location = New System.Drawing.Point(4, 22)
        Me.TabPageIncrements.Name = "TabPageIncrements"
        Me.TabPageIncrements.Size = New System.Drawing.Size(800, 524)
        Me.TabPageIncrements.TabIndex = 4
        Me.TabPageIncrements.Text = "increments"
        Me.TabPageIncrements.UseVisualStyleBackColor = True
        '
        'Increments_Sfondo
        '
        Me.Increments_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Increments_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Increments_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Me.Increments_Sfondo.Name = "Increments_Sfondo"
        Me.Increments_Sfondo.Size = New System.Drawing.Size(800, 524)
        Me.Increments_Sfondo.TabIndex = 1
        '
        'TabPageGroups
        '
        Me.TabPageGroups.Controls.Add(Me.Groups_Sfondo)
        Me.TabPageGroups.Location = New System.Drawing.Point(4, 22)
        Me.TabPageGroups.Name = "TabPageGroups"
        Me.TabPageGroups.Size = New System.Drawing.Size(800, 524)
        Me.TabPageGroups.TabIndex = 5
        Me.TabPageGroups.Text = "gruppi"
        Me.TabPageGroups.UseVisualStyleBackColor = True
        '
        'Groups_Sfondo
        '
        Me.Groups_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Groups_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Groups_Sfondo.Name = "Groups_Sfondo"
        Me.Groups_Sfondo.Size = New System.Drawing.Size(800, 524)
        Me.Groups_Sfondo.TabIndex = 8
        '
        'TabPageChannels
        '
        Me.TabPageChannels.Controls.Add(Me.Channels_Sfondo)
        Me.TabPageChannels.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChannels.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPageChannels.Name = "TabPageChannels"
        Me.TabPageChannels.Size = New System.Drawing.Size(800, 524)
        Me.TabPageChannels.TabIndex = 1
        Me.TabPageChannels.Text = "canali"
        Me.TabPageChannels.UseVisualStyleBackColor = True
        '
        'Channels_Sfondo
        '
        Me.Channels_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Channels_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Channels_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Me.Channels_Sfondo.Name = "Channels_Sfondo"
        Me.Channels_Sfondo.Size = New System.Drawing.Size(800, 524)
        Me.Channels_Sfondo.TabIndex = 0
        '
        'TabPageVirtualChannels
        '
        Me.TabPageVirtualChannels.Controls.Add(Me.VirtualChannels_Sfondo)
        Me.TabPageVirtualChannels.Location = New System.Drawing.Point(4, 22)
        Me.TabPageVirtualChannels.Name = "TabPageVirtualChannels"
        Me.TabPageVirtualChannels.Size = New System.Drawing.Size(800, 524)
        Me.TabPageVirtualChannels.TabIndex = 6
        Me.TabPageVirtualChannels.Text = "Virtual Channels"
        Me.TabPageVirtualChannels.UseVisualStyleBackColor = True
        '
        'VirtualChannels_Sfondo
        '
        Me.VirtualChannels_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VirtualChannels_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.VirtualChannels_Sfondo.Margin = New System.Windows.Forms.Padding(0)
        Me.VirtualChannels_Sfondo.Name = "VirtualChannels_Sfondo"
        Me.VirtualChannels_Sfondo.Size = New System.Drawing.Size(800, 524)
        Me.VirtualChannels_Sfondo.TabIndex = 1
        '
        'TabPageCalibrations
        '
        Me.TabPageCalibrations.Controls.Add(Me.TabCalibrationsObjects)
        Me.TabPageCalibrations.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrations.Name = "TabPageCalibrations"
        Me.TabPageCalibrations.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCalibrations.Size = New System.Drawing.Size(800, 524)
        Me.TabPageCalibrations.TabIndex = 2
        Me.TabPageCalibrations.Text = "Cal  parameters "
        Me.TabPageCalibrations.UseVisualStyleBackColor = True
        '
        'TabCalibrationsObjects
        '
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationTypes)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationLimits)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationFormulas)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationValues)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationCurves)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationMaps)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationCuboids)
        Me.TabCalibrationsObjects.Controls.Add(Me.TabPageCalibrationSharedAxes)
        Me.TabCalibrationsObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabCalibrationsObjects.Location = New System.Drawing.Point(3, 3)
        Me.TabCalibrationsObjects.Name = "TabCalibrationsObjects"
        Me.TabCalibrationsObjects.SelectedIndex = 0
        Me.TabCalibrationsObjects.Size = New System.Drawing.Size(794, 518)
        Me.TabCalibrationsObjects.TabIndex = 0
        '
        'TabPageCalibrationTypes
        '
        Me.TabPageCalibrationTypes.Controls.Add(Me.Types_Sfondo)
        Me.TabPageCalibrationTypes.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationTypes.Name = "TabPageCalibrationTypes"
        Me.TabPageCalibrationTypes.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationTypes.TabIndex = 0
        Me.TabPageCalibrationTypes.Tag = "Types"
        Me.TabPageCalibrationTypes.Text = "Types"
        Me.TabPageCalibrationTypes.UseVisualStyleBackColor = True
        '
        'Types_Sfondo
        '
        Me.Types_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Types_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Types_Sfondo.Name = "Types_Sfondo"
        Me.Types_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Types_Sfondo.TabIndex = 0
        '
        'TabPageCalibrationLimits
        '
        Me.TabPageCalibrationLimits.Controls.Add(Me.Limits_Sfondo)
        Me.TabPageCalibrationLimits.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationLimits.Name = "TabPageCalibrationLimits"
        Me.TabPageCalibrationLimits.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationLimits.TabIndex = 5
        Me.TabPageCalibrationLimits.Tag = "Limits"
        Me.TabPageCalibrationLimits.Text = "Limits"
        Me.TabPageCalibrationLimits.UseVisualStyleBackColor = True
        '
        'Limits_Sfondo
        '
        Me.Limits_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Limits_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Limits_Sfondo.Name = "Limits_Sfondo"
        Me.Limits_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Limits_Sfondo.TabIndex = 110
        '
        'TabPageCalibrationFormulas
        '
        Me.TabPageCalibrationFormulas.Controls.Add(Me.Formulas_Sfondo)
        Me.TabPageCalibrationFormulas.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationFormulas.Name = "TabPageCalibrationFormulas"
        Me.TabPageCalibrationFormulas.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationFormulas.TabIndex = 6
        Me.TabPageCalibrationFormulas.Tag = "Formulas"
        Me.TabPageCalibrationFormulas.Text = "Formulas"
        Me.TabPageCalibrationFormulas.UseVisualStyleBackColor = True
        '
        'Formulas_Sfondo
        '
        Me.Formulas_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formulas_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Formulas_Sfondo.Name = "Formulas_Sfondo"
        Me.Formulas_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Formulas_Sfondo.TabIndex = 110
        '
        'TabPageCalibrationValues
        '
        Me.TabPageCalibrationValues.Controls.Add(Me.Values_Sfondo)
        Me.TabPageCalibrationValues.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationValues.Name = "TabPageCalibrationValues"
        Me.TabPageCalibrationValues.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationValues.TabIndex = 6
        Me.TabPageCalibrationValues.Tag = ""
        Me.TabPageCalibrationValues.Text = "Values"
        Me.TabPageCalibrationValues.UseVisualStyleBackColor = True
        '
        'Values_Sfondo
        '
        Me.Values_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Values_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Values_Sfondo.Name = "Values_Sfondo"
        Me.Values_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Values_Sfondo.TabIndex = 111
        '
        'TabPageCalibrationCurves
        '
        Me.TabPageCalibrationCurves.Controls.Add(Me.Curves_Sfondo)
        Me.TabPageCalibrationCurves.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationCurves.Name = "TabPageCalibrationCurves"
        Me.TabPageCalibrationCurves.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationCurves.TabIndex = 7
        Me.TabPageCalibrationCurves.Text = "Curves"
        Me.TabPageCalibrationCurves.UseVisualStyleBackColor = True
        '
        'Curves_Sfondo
        '
        Me.Curves_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Curves_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Curves_Sfondo.Name = "Curves_Sfondo"
        Me.Curves_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Curves_Sfondo.TabIndex = 112
        '
        'TabPageCalibrationMaps
        '
        Me.TabPageCalibrationMaps.Controls.Add(Me.Maps_Sfondo)
        Me.TabPageCalibrationMaps.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationMaps.Name = "TabPageCalibrationMaps"
        Me.TabPageCalibrationMaps.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationMaps.TabIndex = 8
        Me.TabPageCalibrationMaps.Text = "Maps"
        Me.TabPageCalibrationMaps.UseVisualStyleBackColor = True
        '
        'Maps_Sfondo
        '
        Me.Maps_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Maps_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Maps_Sfondo.Name = "Maps_Sfondo"
        Me.Maps_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Maps_Sfondo.TabIndex = 0
        '
        'TabPageCalibrationCuboids
        '
        Me.TabPageCalibrationCuboids.Controls.Add(Me.Cuboids_Sfondo)
        Me.TabPageCalibrationCuboids.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationCuboids.Name = "TabPageCalibrationCuboids"
        Me.TabPageCalibrationCuboids.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationCuboids.TabIndex = 9
        Me.TabPageCalibrationCuboids.Text = "Cuboids"
        Me.TabPageCalibrationCuboids.UseVisualStyleBackColor = True
        '
        'Cuboids_Sfondo
        '
        Me.Cuboids_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cuboids_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.Cuboids_Sfondo.Name = "Cuboids_Sfondo"
        Me.Cuboids_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.Cuboids_Sfondo.TabIndex = 13
        '
        'TabPageCalibrationSharedAxes
        '
        Me.TabPageCalibrationSharedAxes.Controls.Add(Me.SharedAxes_Sfondo)
        Me.TabPageCalibrationSharedAxes.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalibrationSharedAxes.Name = "TabPageCalibrationSharedAxes"
        Me.TabPageCalibrationSharedAxes.Size = New System.Drawing.Size(786, 492)
        Me.TabPageCalibrationSharedAxes.TabIndex = 10
        Me.TabPageCalibrationSharedAxes.Text = "Shared Axes"
        Me.TabPageCalibrationSharedAxes.UseVisualStyleBackColor = True
        '
        'SharedAxes_Sfondo
        '
        Me.SharedAxes_Sfondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SharedAxes_Sfondo.Location = New System.Drawing.Point(0, 0)
        Me.SharedAxes_Sfondo.Name = "SharedAxes_Sfondo"
        Me.SharedAxes_Sfondo.Size = New System.Drawing.Size(786, 492)
        Me.SharedAxes_Sfondo.TabIndex = 14
        '
        'TabPageMemoryMap
        '
        Me.TabPageMemoryMap.Location = New System.Drawing.Point(4, 22)
        Me.TabPageMemoryMap.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPageMemoryMap.Name = "TabPageMemoryMap"
        Me.TabPageMemoryMap.Size = New System.Drawing.Size(800, 524)
        Me.TabPageMemoryMap.TabIndex = 3
        Me.TabPageMemoryMap.Text = "Memory Map"
        Me.TabPageMemoryMap.UseVisualStyleBackColor = True
        '
        'MainLayOut
        '
        Me.MainLayOut.BackColor = System.Drawing.Color.Transparent
        Me.MainLayOut.ColumnCount = 1
        Me.MainLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.Controls.Add(Me.Panel1, 0, 1)
        Me.MainLayOut.Controls.Add(Me.Info, 0, 2)
        Me.MainLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayOut.Location = New System.Drawing.Point(0, 0)
        Me.MainLayOut.Margin = New System.Windows.Forms.Padding(0)
        Me.MainLayOut.Name = "MainLayOut"
        Me.MainLayOut.RowCount = 3
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.MainLayOut.Size = New System.Drawing.Size(814, 611)
        Me.MainLayOut.TabIndex = 1
        '
        'Info
        '
        Me.Info.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GeneralProgressBar})
        Me.Info.Location = New System.Drawing.Point(0, 589)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(1, 0, 15, 0)
        Me.Info.Size = New System.Drawing.Size(814, 22)
        Me.Info.TabIndex = 0
        Me.Info.Text = "StatusStrip1"
        '
        'GeneralProgressBar
        '
        Me.GeneralProgressBar.AutoSize = False
        Me.GeneralProgressBar.Name = "GeneralProgressBar"
        Me.GeneralProgressBar.Size = New System.Drawing.Size(206, 16)
        Me.GeneralProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.GeneralProgressBar.Visible = False
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 90.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.Label24, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'Label24
        '
        Me.Label24.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label24.Location = New System.Drawing.Point(3, 43)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(174, 13)
        Me.Label24.TabIndex = 2
        Me.Label24.Tag = "TXT226"
        Me.Label24.Text = "resetvar"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(437, 3)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(43, 20)
        Me.TextBox2.TabIndex = 7
        Me.TextBox2.Tag = "XA_ResetECUAddress"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 250
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 100)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(455, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(34, 20)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Tag = "CalibrationType"
        Me.TextBox1.Visible = False
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 5
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.Label1, 2, 0)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(53, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 18)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "TXT202"
        Me.Label1.Text = "mode"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(3, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 18)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = "TXT201"
        Me.Label2.Text = "id"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 250
        '
        'frmDeviceEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(814, 611)
        Me.Controls.Add(Me.Toolbarmain)
        Me.Controls.Add(Me.MainLayOut)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 28)
        Me.MinimumSize = New System.Drawing.Size(830, 567)
        Me.Name = "frmDeviceEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "-"
        Me.Toolbarmain.ResumeLayout(False)
        Me.Toolbarmain.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.MainTabs.ResumeLayout(False)
        Me.TabPageGeneral.ResumeLayout(False)
        Me.ContenitorePrimaPagina.ResumeLayout(False)
        Me.TopLayout.ResumeLayout(False)
        Me.GroupDesc.ResumeLayout(False)
        Me.GroupDesc.PerformLayout()
        Me.ByteOrderGroup.ResumeLayout(False)
        Me.xSBLayout.ResumeLayout(False)
        Me.xSBLayout.PerformLayout()
        Me.CommunicationGroup.ResumeLayout(False)
        Me.ContenitoreIDCAN1.ResumeLayout(False)
        Me.IDListLayout.ResumeLayout(False)
        CType(Me.IDGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.IDCommandLayout.ResumeLayout(False)
        Me.ContenitoreIDCAN2.ResumeLayout(False)
        Me.GruppoCanidsApplicativo.ResumeLayout(False)
        Me.LineBitrateIdLayout.ResumeLayout(False)
        Me.LayoutExtendedID_App.ResumeLayout(False)
        Me.TableLayoutPanel13.ResumeLayout(False)
        Me.TableLayoutPanel18.ResumeLayout(False)
        Me.TableLayoutPanel14.ResumeLayout(False)
        Me.TableLayoutPanel14.PerformLayout()
        Me.TableLayoutPanel15.ResumeLayout(False)
        Me.TableLayoutPanel15.PerformLayout()
        Me.TableLayout_ID_EFI.ResumeLayout(False)
        Me.TableLayout_ID_EFI.PerformLayout()
        Me.GruppoCanidsKernel.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel12.ResumeLayout(False)
        Me.TableLayoutPanel12.PerformLayout()
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel11.PerformLayout()
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.TableLayoutPanel19.ResumeLayout(False)
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.LayoutExtendedID_Kernel.ResumeLayout(False)
        Me.TranslationGroup.ResumeLayout(False)
        Me.TranslationPanel.ResumeLayout(False)
        CType(Me.TranslationPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TraslationOptionsLayout.ResumeLayout(False)
        Me.TranslationOptionsPanel.ResumeLayout(False)
        Me.TabPageELF.ResumeLayout(False)
        Me.ContenitorePaginaELF.ResumeLayout(False)
        Me.ELFGroup.ResumeLayout(False)
        Me.ElfMainDataLayout2.ResumeLayout(False)
        Me.Panel16.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.ELFValidationGroup.ResumeLayout(False)
        Me.InclusionsGroup.ResumeLayout(False)
        Me.TableLayoutPanel17.ResumeLayout(False)
        Me.TableLayoutPanel17.PerformLayout()
        Me.ExclusionsGroup.ResumeLayout(False)
        Me.ExclusionsLayout.ResumeLayout(False)
        Me.ExclusionsLayout.PerformLayout()
        Me.ElfValidationLayout.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ElfMainDataLayout.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.Panel13.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.TableLayout_ELFName_ELFDate.ResumeLayout(False)
        Me.TableLayout_ELFName_ELFDate.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.TabPageScalings.ResumeLayout(False)
        Me.TabPageIncrements.ResumeLayout(False)
        Me.TabPageGroups.ResumeLayout(False)
        Me.TabPageChannels.ResumeLayout(False)
        Me.TabPageVirtualChannels.ResumeLayout(False)
        Me.TabPageCalibrations.ResumeLayout(False)
        Me.TabCalibrationsObjects.ResumeLayout(False)
        Me.TabPageCalibrationTypes.ResumeLayout(False)
        Me.TabPageCalibrationLimits.ResumeLayout(False)
        Me.TabPageCalibrationFormulas.ResumeLayout(False)
        Me.TabPageCalibrationValues.ResumeLayout(False)
        Me.TabPageCalibrationCurves.ResumeLayout(False)
        Me.TabPageCalibrationMaps.ResumeLayout(False)
        Me.TabPageCalibrationCuboids.ResumeLayout(False)
        Me.TabPageCalibrationSharedAxes.ResumeLayout(False)
        Me.MainLayOut.ResumeLayout(False)
        Me.MainLayOut.PerformLayout()
        Me.Info.ResumeLayout(False)
        Me.Info.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource15, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
