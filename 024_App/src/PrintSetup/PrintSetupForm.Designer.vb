Namespace PrintSetup
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class PrintSetupForm
        Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
        <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub
        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(Disposing)
        End Sub
        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        Public dlgCommonDialog As FontDialog
        Public WithEvents Preview As System.Windows.Forms.Button
        Public WithEvents RIGHT_MARG As System.Windows.Forms.TextBox
        Public WithEvents Font_scelto As System.Windows.Forms.TextBox
        Public WithEvents Stampante_Scelta As System.Windows.Forms.TextBox
        Public WithEvents Command4 As System.Windows.Forms.Button
        Public WithEvents LEFT_MARG As System.Windows.Forms.TextBox
        Public WithEvents BOTTOM_MARG As System.Windows.Forms.TextBox
        Public WithEvents TOP_MARG As System.Windows.Forms.TextBox
        Public WithEvents nome_file_testo As System.Windows.Forms.TextBox
        Public WithEvents BrowseTextFile As System.Windows.Forms.Button
        Public WithEvents Command2 As System.Windows.Forms.Button
        Public WithEvents _Option1_1 As System.Windows.Forms.RadioButton
        Public WithEvents _Option1_0 As System.Windows.Forms.RadioButton
        Public WithEvents _txt0_5 As System.Windows.Forms.Label
        Public WithEvents _txt0_4 As System.Windows.Forms.Label
        Public WithEvents _txt0_3 As System.Windows.Forms.Label
        Public WithEvents _txt0_2 As System.Windows.Forms.Label
        Public WithEvents outputdevice As System.Windows.Forms.GroupBox
        Public WithEvents DataAreSortedByVariable As System.Windows.Forms.CheckBox
        Public WithEvents DataAreSortedByGroup As System.Windows.Forms.CheckBox
        Public WithEvents order As System.Windows.Forms.GroupBox
        Public WithEvents _Check2_0 As System.Windows.Forms.CheckBox
        Public WithEvents separatore As System.Windows.Forms.TextBox
        Public WithEvents _txt0_1 As System.Windows.Forms.Label
        Public WithEvents tableformat As System.Windows.Forms.GroupBox
        Public WithEvents _lettere_incluse_2 As System.Windows.Forms.TextBox
        Public WithEvents _lettere_incluse_1 As System.Windows.Forms.TextBox
        Public WithEvents _lettere_incluse_0 As System.Windows.Forms.TextBox
        Public WithEvents _txt0_0 As System.Windows.Forms.Label
        Public WithEvents filter As System.Windows.Forms.GroupBox
        Public WithEvents gruppi As System.Windows.Forms.ComboBox
        Public WithEvents Export_Maps As System.Windows.Forms.CheckBox
        Public WithEvents Export_Curves As System.Windows.Forms.CheckBox
        Public WithEvents Export_Values As System.Windows.Forms.CheckBox
        Public WithEvents Export_Limits As System.Windows.Forms.CheckBox
        Public WithEvents gruppoDaStampare As System.Windows.Forms.Label
        Public WithEvents sections As System.Windows.Forms.GroupBox
        Public WithEvents CancelCommand As System.Windows.Forms.Button
        Public WithEvents PrintData As System.Windows.Forms.Button
        Public WithEvents tuttiigruppi As System.Windows.Forms.Label
        Public WithEvents ColumnsLabel As System.Windows.Forms.Label
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintSetupForm))
            Me.dlgCommonDialog = New System.Windows.Forms.FontDialog()
            Me.Preview = New System.Windows.Forms.Button()
            Me.outputdevice = New System.Windows.Forms.GroupBox()
            Me.nome_file_XSLT = New System.Windows.Forms.TextBox()
            Me.BrowseXSLTFile = New System.Windows.Forms.Button()
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.nome_file_XML = New System.Windows.Forms.TextBox()
            Me.BrowseXMLFile = New System.Windows.Forms.Button()
            Me._Option1_2 = New System.Windows.Forms.RadioButton()
            Me.Colonne = New DevComponents.Editors.IntegerInput()
            Me.ColumnsLabel = New System.Windows.Forms.Label()
            Me.RIGHT_MARG = New System.Windows.Forms.TextBox()
            Me.Font_scelto = New System.Windows.Forms.TextBox()
            Me.Stampante_Scelta = New System.Windows.Forms.TextBox()
            Me.Command4 = New System.Windows.Forms.Button()
            Me.LEFT_MARG = New System.Windows.Forms.TextBox()
            Me.BOTTOM_MARG = New System.Windows.Forms.TextBox()
            Me.TOP_MARG = New System.Windows.Forms.TextBox()
            Me.nome_file_testo = New System.Windows.Forms.TextBox()
            Me.BrowseTextFile = New System.Windows.Forms.Button()
            Me.Command2 = New System.Windows.Forms.Button()
            Me._Option1_1 = New System.Windows.Forms.RadioButton()
            Me._Option1_0 = New System.Windows.Forms.RadioButton()
            Me._txt0_5 = New System.Windows.Forms.Label()
            Me._txt0_4 = New System.Windows.Forms.Label()
            Me._txt0_3 = New System.Windows.Forms.Label()
            Me._txt0_2 = New System.Windows.Forms.Label()
            Me.order = New System.Windows.Forms.GroupBox()
            Me.DataAreSortedByVariable = New System.Windows.Forms.CheckBox()
            Me.DataAreSortedByGroup = New System.Windows.Forms.CheckBox()
            Me.tableformat = New System.Windows.Forms.GroupBox()
            Me._Check2_0 = New System.Windows.Forms.CheckBox()
            Me.separatore = New System.Windows.Forms.TextBox()
            Me._txt0_1 = New System.Windows.Forms.Label()
            Me.filter = New System.Windows.Forms.GroupBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.Label1 = New System.Windows.Forms.Label()
            Me._lettere_incluse_2 = New System.Windows.Forms.TextBox()
            Me._lettere_incluse_1 = New System.Windows.Forms.TextBox()
            Me._lettere_incluse_0 = New System.Windows.Forms.TextBox()
            Me._txt0_0 = New System.Windows.Forms.Label()
            Me.sections = New System.Windows.Forms.GroupBox()
            Me.gruppi = New System.Windows.Forms.ComboBox()
            Me.Export_Maps = New System.Windows.Forms.CheckBox()
            Me.Export_Curves = New System.Windows.Forms.CheckBox()
            Me.Export_Values = New System.Windows.Forms.CheckBox()
            Me.Export_Limits = New System.Windows.Forms.CheckBox()
            Me.gruppoDaStampare = New System.Windows.Forms.Label()
            Me.CancelCommand = New System.Windows.Forms.Button()
            Me.PrintData = New System.Windows.Forms.Button()
            Me.tuttiigruppi = New System.Windows.Forms.Label()
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
            Me.identifier = New System.Windows.Forms.GroupBox()
            Me.id_factoryname = New System.Windows.Forms.CheckBox()
            Me.id_displayid = New System.Windows.Forms.CheckBox()
            Me.id_description = New System.Windows.Forms.CheckBox()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            Me.outputdevice.SuspendLayout()
            CType(Me.Colonne, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.order.SuspendLayout()
            Me.tableformat.SuspendLayout()
            Me.filter.SuspendLayout()
            Me.sections.SuspendLayout()
            Me.TableLayoutPanel1.SuspendLayout()
            Me.identifier.SuspendLayout()
            Me.GroupBox1.SuspendLayout()
            Me.SuspendLayout()
            '
            'Preview
            '
            Me.Preview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Preview.BackColor = System.Drawing.SystemColors.Control
            Me.Preview.Cursor = System.Windows.Forms.Cursors.Default
            Me.Preview.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Preview.Location = New System.Drawing.Point(6, 15)
            Me.Preview.Name = "Preview"
            Me.Preview.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Preview.Size = New System.Drawing.Size(121, 26)
            Me.Preview.TabIndex = 0
            Me.Preview.Tag = "CMD4"
            Me.Preview.Text = "prev"
            Me.Preview.UseVisualStyleBackColor = False
            Me.Preview.Visible = False
            '
            'outputdevice
            '
            Me.outputdevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.outputdevice.BackColor = System.Drawing.SystemColors.Control
            Me.outputdevice.Controls.Add(Me.nome_file_XSLT)
            Me.outputdevice.Controls.Add(Me.BrowseXSLTFile)
            Me.outputdevice.Controls.Add(Me.Panel2)
            Me.outputdevice.Controls.Add(Me.Panel1)
            Me.outputdevice.Controls.Add(Me.nome_file_XML)
            Me.outputdevice.Controls.Add(Me.BrowseXMLFile)
            Me.outputdevice.Controls.Add(Me._Option1_2)
            Me.outputdevice.Controls.Add(Me.Colonne)
            Me.outputdevice.Controls.Add(Me.ColumnsLabel)
            Me.outputdevice.Controls.Add(Me.RIGHT_MARG)
            Me.outputdevice.Controls.Add(Me.Font_scelto)
            Me.outputdevice.Controls.Add(Me.Stampante_Scelta)
            Me.outputdevice.Controls.Add(Me.Command4)
            Me.outputdevice.Controls.Add(Me.LEFT_MARG)
            Me.outputdevice.Controls.Add(Me.BOTTOM_MARG)
            Me.outputdevice.Controls.Add(Me.TOP_MARG)
            Me.outputdevice.Controls.Add(Me.nome_file_testo)
            Me.outputdevice.Controls.Add(Me.BrowseTextFile)
            Me.outputdevice.Controls.Add(Me.Command2)
            Me.outputdevice.Controls.Add(Me._Option1_1)
            Me.outputdevice.Controls.Add(Me._Option1_0)
            Me.outputdevice.Controls.Add(Me._txt0_5)
            Me.outputdevice.Controls.Add(Me._txt0_4)
            Me.outputdevice.Controls.Add(Me._txt0_3)
            Me.outputdevice.Controls.Add(Me._txt0_2)
            Me.outputdevice.ForeColor = System.Drawing.SystemColors.ControlText
            Me.outputdevice.Location = New System.Drawing.Point(3, 291)
            Me.outputdevice.Name = "outputdevice"
            Me.outputdevice.Padding = New System.Windows.Forms.Padding(0)
            Me.outputdevice.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.outputdevice.Size = New System.Drawing.Size(497, 242)
            Me.outputdevice.TabIndex = 5
            Me.outputdevice.TabStop = False
            Me.outputdevice.Tag = "FRAME4"
            Me.outputdevice.Text = "Frame"
            '
            'nome_file_XSLT
            '
            Me.nome_file_XSLT.AcceptsReturn = True
            Me.nome_file_XSLT.BackColor = System.Drawing.SystemColors.Window
            Me.nome_file_XSLT.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.nome_file_XSLT.ForeColor = System.Drawing.SystemColors.WindowText
            Me.nome_file_XSLT.Location = New System.Drawing.Point(162, 216)
            Me.nome_file_XSLT.MaxLength = 0
            Me.nome_file_XSLT.Name = "nome_file_XSLT"
            Me.nome_file_XSLT.ReadOnly = True
            Me.nome_file_XSLT.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.nome_file_XSLT.Size = New System.Drawing.Size(248, 20)
            Me.nome_file_XSLT.TabIndex = 57
            Me.nome_file_XSLT.Text = "DEFAULT.XSLT"
            Me.nome_file_XSLT.Visible = False
            '
            'BrowseXSLTFile
            '
            Me.BrowseXSLTFile.BackColor = System.Drawing.SystemColors.Control
            Me.BrowseXSLTFile.Cursor = System.Windows.Forms.Cursors.Default
            Me.BrowseXSLTFile.ForeColor = System.Drawing.SystemColors.ControlText
            Me.BrowseXSLTFile.Location = New System.Drawing.Point(417, 216)
            Me.BrowseXSLTFile.Margin = New System.Windows.Forms.Padding(0)
            Me.BrowseXSLTFile.Name = "BrowseXSLTFile"
            Me.BrowseXSLTFile.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.BrowseXSLTFile.Size = New System.Drawing.Size(70, 22)
            Me.BrowseXSLTFile.TabIndex = 58
            Me.BrowseXSLTFile.Tag = "CMD3"
            Me.BrowseXSLTFile.Text = "sfoglia"
            Me.BrowseXSLTFile.UseVisualStyleBackColor = False
            Me.BrowseXSLTFile.Visible = False
            '
            'Panel2
            '
            Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel2.Location = New System.Drawing.Point(10, 182)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(476, 2)
            Me.Panel2.TabIndex = 58
            Me.Panel2.Visible = False
            '
            'Panel1
            '
            Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel1.Location = New System.Drawing.Point(10, 123)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(476, 2)
            Me.Panel1.TabIndex = 57
            '
            'nome_file_XML
            '
            Me.nome_file_XML.AcceptsReturn = True
            Me.nome_file_XML.BackColor = System.Drawing.SystemColors.Window
            Me.nome_file_XML.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.nome_file_XML.ForeColor = System.Drawing.SystemColors.WindowText
            Me.nome_file_XML.Location = New System.Drawing.Point(162, 190)
            Me.nome_file_XML.MaxLength = 0
            Me.nome_file_XML.Name = "nome_file_XML"
            Me.nome_file_XML.ReadOnly = True
            Me.nome_file_XML.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.nome_file_XML.Size = New System.Drawing.Size(248, 20)
            Me.nome_file_XML.TabIndex = 55
            Me.nome_file_XML.Text = "DEFAULT.ECSX"
            Me.nome_file_XML.Visible = False
            '
            'BrowseXMLFile
            '
            Me.BrowseXMLFile.BackColor = System.Drawing.SystemColors.Control
            Me.BrowseXMLFile.Cursor = System.Windows.Forms.Cursors.Default
            Me.BrowseXMLFile.ForeColor = System.Drawing.SystemColors.ControlText
            Me.BrowseXMLFile.Location = New System.Drawing.Point(417, 191)
            Me.BrowseXMLFile.Margin = New System.Windows.Forms.Padding(0)
            Me.BrowseXMLFile.Name = "BrowseXMLFile"
            Me.BrowseXMLFile.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.BrowseXMLFile.Size = New System.Drawing.Size(70, 22)
            Me.BrowseXMLFile.TabIndex = 56
            Me.BrowseXMLFile.Tag = "CMD3"
            Me.BrowseXMLFile.Text = "sfoglia"
            Me.BrowseXMLFile.UseVisualStyleBackColor = False
            Me.BrowseXMLFile.Visible = False
            '
            '_Option1_2
            '
            Me._Option1_2.BackColor = System.Drawing.SystemColors.Control
            Me._Option1_2.Cursor = System.Windows.Forms.Cursors.Default
            Me._Option1_2.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Option1_2.Location = New System.Drawing.Point(10, 191)
            Me._Option1_2.Name = "_Option1_2"
            Me._Option1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._Option1_2.Size = New System.Drawing.Size(146, 17)
            Me._Option1_2.TabIndex = 2
            Me._Option1_2.TabStop = True
            Me._Option1_2.Tag = "OPT2"
            Me._Option1_2.Text = "Option1-2"
            Me._Option1_2.UseVisualStyleBackColor = False
            Me._Option1_2.Visible = False
            '
            'Colonne
            '
            '
            '
            '
            Me.Colonne.BackgroundStyle.Class = "DateTimeInputBackground"
            Me.Colonne.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
            Me.Colonne.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
            Me.Colonne.Location = New System.Drawing.Point(161, 156)
            Me.Colonne.MaxValue = 400
            Me.Colonne.MinValue = 80
            Me.Colonne.Name = "Colonne"
            Me.Colonne.ShowUpDown = True
            Me.Colonne.Size = New System.Drawing.Size(250, 20)
            Me.Colonne.TabIndex = 29
            Me.Colonne.Value = 80
            '
            'ColumnsLabel
            '
            Me.ColumnsLabel.BackColor = System.Drawing.SystemColors.Control
            Me.ColumnsLabel.Cursor = System.Windows.Forms.Cursors.Default
            Me.ColumnsLabel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.ColumnsLabel.Location = New System.Drawing.Point(9, 156)
            Me.ColumnsLabel.Name = "ColumnsLabel"
            Me.ColumnsLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ColumnsLabel.Size = New System.Drawing.Size(148, 17)
            Me.ColumnsLabel.TabIndex = 54
            Me.ColumnsLabel.Tag = "TXT9"
            Me.ColumnsLabel.Text = "col"
            Me.ColumnsLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'RIGHT_MARG
            '
            Me.RIGHT_MARG.AcceptsReturn = True
            Me.RIGHT_MARG.BackColor = System.Drawing.SystemColors.Window
            Me.RIGHT_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.RIGHT_MARG.ForeColor = System.Drawing.SystemColors.WindowText
            Me.RIGHT_MARG.Location = New System.Drawing.Point(452, 39)
            Me.RIGHT_MARG.MaxLength = 0
            Me.RIGHT_MARG.Name = "RIGHT_MARG"
            Me.RIGHT_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.RIGHT_MARG.Size = New System.Drawing.Size(35, 20)
            Me.RIGHT_MARG.TabIndex = 22
            '
            'Font_scelto
            '
            Me.Font_scelto.AcceptsReturn = True
            Me.Font_scelto.BackColor = System.Drawing.SystemColors.Window
            Me.Font_scelto.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.Font_scelto.ForeColor = System.Drawing.SystemColors.WindowText
            Me.Font_scelto.Location = New System.Drawing.Point(273, 95)
            Me.Font_scelto.MaxLength = 0
            Me.Font_scelto.Name = "Font_scelto"
            Me.Font_scelto.ReadOnly = True
            Me.Font_scelto.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Font_scelto.Size = New System.Drawing.Size(214, 20)
            Me.Font_scelto.TabIndex = 26
            '
            'Stampante_Scelta
            '
            Me.Stampante_Scelta.AcceptsReturn = True
            Me.Stampante_Scelta.BackColor = System.Drawing.SystemColors.Window
            Me.Stampante_Scelta.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.Stampante_Scelta.ForeColor = System.Drawing.SystemColors.WindowText
            Me.Stampante_Scelta.Location = New System.Drawing.Point(272, 66)
            Me.Stampante_Scelta.MaxLength = 0
            Me.Stampante_Scelta.Name = "Stampante_Scelta"
            Me.Stampante_Scelta.ReadOnly = True
            Me.Stampante_Scelta.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Stampante_Scelta.Size = New System.Drawing.Size(215, 20)
            Me.Stampante_Scelta.TabIndex = 24
            '
            'Command4
            '
            Me.Command4.BackColor = System.Drawing.SystemColors.Control
            Me.Command4.Cursor = System.Windows.Forms.Cursors.Default
            Me.Command4.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Command4.Location = New System.Drawing.Point(163, 95)
            Me.Command4.Name = "Command4"
            Me.Command4.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Command4.Size = New System.Drawing.Size(103, 22)
            Me.Command4.TabIndex = 25
            Me.Command4.Tag = "CMD6"
            Me.Command4.Text = "fnt setup"
            Me.Command4.UseVisualStyleBackColor = False
            '
            'LEFT_MARG
            '
            Me.LEFT_MARG.AcceptsReturn = True
            Me.LEFT_MARG.BackColor = System.Drawing.SystemColors.Window
            Me.LEFT_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.LEFT_MARG.ForeColor = System.Drawing.SystemColors.WindowText
            Me.LEFT_MARG.Location = New System.Drawing.Point(298, 39)
            Me.LEFT_MARG.MaxLength = 0
            Me.LEFT_MARG.Name = "LEFT_MARG"
            Me.LEFT_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.LEFT_MARG.Size = New System.Drawing.Size(35, 20)
            Me.LEFT_MARG.TabIndex = 21
            '
            'BOTTOM_MARG
            '
            Me.BOTTOM_MARG.AcceptsReturn = True
            Me.BOTTOM_MARG.BackColor = System.Drawing.SystemColors.Window
            Me.BOTTOM_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.BOTTOM_MARG.ForeColor = System.Drawing.SystemColors.WindowText
            Me.BOTTOM_MARG.Location = New System.Drawing.Point(452, 16)
            Me.BOTTOM_MARG.MaxLength = 0
            Me.BOTTOM_MARG.Name = "BOTTOM_MARG"
            Me.BOTTOM_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.BOTTOM_MARG.Size = New System.Drawing.Size(35, 20)
            Me.BOTTOM_MARG.TabIndex = 20
            '
            'TOP_MARG
            '
            Me.TOP_MARG.AcceptsReturn = True
            Me.TOP_MARG.BackColor = System.Drawing.SystemColors.Window
            Me.TOP_MARG.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.TOP_MARG.ForeColor = System.Drawing.SystemColors.WindowText
            Me.TOP_MARG.Location = New System.Drawing.Point(298, 16)
            Me.TOP_MARG.MaxLength = 0
            Me.TOP_MARG.Name = "TOP_MARG"
            Me.TOP_MARG.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.TOP_MARG.Size = New System.Drawing.Size(35, 20)
            Me.TOP_MARG.TabIndex = 19
            '
            'nome_file_testo
            '
            Me.nome_file_testo.AcceptsReturn = True
            Me.nome_file_testo.BackColor = System.Drawing.SystemColors.Window
            Me.nome_file_testo.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.nome_file_testo.ForeColor = System.Drawing.SystemColors.WindowText
            Me.nome_file_testo.Location = New System.Drawing.Point(162, 132)
            Me.nome_file_testo.MaxLength = 0
            Me.nome_file_testo.Name = "nome_file_testo"
            Me.nome_file_testo.ReadOnly = True
            Me.nome_file_testo.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.nome_file_testo.Size = New System.Drawing.Size(248, 20)
            Me.nome_file_testo.TabIndex = 27
            Me.nome_file_testo.Text = "DEFAULT.PRT"
            '
            'BrowseTextFile
            '
            Me.BrowseTextFile.BackColor = System.Drawing.SystemColors.Control
            Me.BrowseTextFile.Cursor = System.Windows.Forms.Cursors.Default
            Me.BrowseTextFile.ForeColor = System.Drawing.SystemColors.ControlText
            Me.BrowseTextFile.Location = New System.Drawing.Point(417, 132)
            Me.BrowseTextFile.Margin = New System.Windows.Forms.Padding(0)
            Me.BrowseTextFile.Name = "BrowseTextFile"
            Me.BrowseTextFile.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.BrowseTextFile.Size = New System.Drawing.Size(70, 22)
            Me.BrowseTextFile.TabIndex = 28
            Me.BrowseTextFile.Tag = "CMD3"
            Me.BrowseTextFile.Text = "sfoglia"
            Me.BrowseTextFile.UseVisualStyleBackColor = False
            '
            'Command2
            '
            Me.Command2.BackColor = System.Drawing.SystemColors.Control
            Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
            Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Command2.Location = New System.Drawing.Point(163, 66)
            Me.Command2.Name = "Command2"
            Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Command2.Size = New System.Drawing.Size(103, 22)
            Me.Command2.TabIndex = 23
            Me.Command2.Tag = "CMD2"
            Me.Command2.Text = "prn setup"
            Me.Command2.UseVisualStyleBackColor = False
            '
            '_Option1_1
            '
            Me._Option1_1.BackColor = System.Drawing.SystemColors.Control
            Me._Option1_1.Checked = True
            Me._Option1_1.Cursor = System.Windows.Forms.Cursors.Default
            Me._Option1_1.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Option1_1.Location = New System.Drawing.Point(10, 132)
            Me._Option1_1.Name = "_Option1_1"
            Me._Option1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._Option1_1.Size = New System.Drawing.Size(146, 17)
            Me._Option1_1.TabIndex = 1
            Me._Option1_1.TabStop = True
            Me._Option1_1.Tag = "OPT1"
            Me._Option1_1.Text = "Option1-1"
            Me._Option1_1.UseVisualStyleBackColor = False
            '
            '_Option1_0
            '
            Me._Option1_0.BackColor = System.Drawing.SystemColors.Control
            Me._Option1_0.Cursor = System.Windows.Forms.Cursors.Default
            Me._Option1_0.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Option1_0.Location = New System.Drawing.Point(10, 19)
            Me._Option1_0.Name = "_Option1_0"
            Me._Option1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._Option1_0.Size = New System.Drawing.Size(163, 17)
            Me._Option1_0.TabIndex = 0
            Me._Option1_0.TabStop = True
            Me._Option1_0.Tag = "OPT0"
            Me._Option1_0.Text = "Option1-0"
            Me._Option1_0.UseVisualStyleBackColor = False
            '
            '_txt0_5
            '
            Me._txt0_5.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_5.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_5.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_5.Location = New System.Drawing.Point(333, 39)
            Me._txt0_5.Name = "_txt0_5"
            Me._txt0_5.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_5.Size = New System.Drawing.Size(112, 17)
            Me._txt0_5.TabIndex = 52
            Me._txt0_5.Tag = "TXT5"
            Me._txt0_5.Text = "txt5"
            Me._txt0_5.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            '_txt0_4
            '
            Me._txt0_4.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_4.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_4.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_4.Location = New System.Drawing.Point(179, 39)
            Me._txt0_4.Name = "_txt0_4"
            Me._txt0_4.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_4.Size = New System.Drawing.Size(112, 17)
            Me._txt0_4.TabIndex = 39
            Me._txt0_4.Tag = "TXT4"
            Me._txt0_4.Text = "txt4"
            Me._txt0_4.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            '_txt0_3
            '
            Me._txt0_3.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_3.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_3.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_3.Location = New System.Drawing.Point(342, 18)
            Me._txt0_3.Name = "_txt0_3"
            Me._txt0_3.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_3.Size = New System.Drawing.Size(103, 17)
            Me._txt0_3.TabIndex = 38
            Me._txt0_3.Tag = "TXT3"
            Me._txt0_3.Text = "txt3"
            Me._txt0_3.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            '_txt0_2
            '
            Me._txt0_2.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_2.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_2.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_2.Location = New System.Drawing.Point(179, 16)
            Me._txt0_2.Name = "_txt0_2"
            Me._txt0_2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_2.Size = New System.Drawing.Size(112, 17)
            Me._txt0_2.TabIndex = 37
            Me._txt0_2.Tag = "TXT2"
            Me._txt0_2.Text = "txt2"
            Me._txt0_2.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'order
            '
            Me.order.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.order.BackColor = System.Drawing.SystemColors.Control
            Me.order.Controls.Add(Me.DataAreSortedByVariable)
            Me.order.Controls.Add(Me.DataAreSortedByGroup)
            Me.order.ForeColor = System.Drawing.SystemColors.ControlText
            Me.order.Location = New System.Drawing.Point(3, 139)
            Me.order.Name = "order"
            Me.order.Padding = New System.Windows.Forms.Padding(0)
            Me.order.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.order.Size = New System.Drawing.Size(497, 54)
            Me.order.TabIndex = 2
            Me.order.TabStop = False
            Me.order.Tag = "FRAME3"
            Me.order.Text = "Frame"
            '
            'DataAreSortedByVariable
            '
            Me.DataAreSortedByVariable.BackColor = System.Drawing.SystemColors.Control
            Me.DataAreSortedByVariable.Cursor = System.Windows.Forms.Cursors.Default
            Me.DataAreSortedByVariable.ForeColor = System.Drawing.SystemColors.ControlText
            Me.DataAreSortedByVariable.Location = New System.Drawing.Point(9, 31)
            Me.DataAreSortedByVariable.Name = "DataAreSortedByVariable"
            Me.DataAreSortedByVariable.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.DataAreSortedByVariable.Size = New System.Drawing.Size(240, 17)
            Me.DataAreSortedByVariable.TabIndex = 11
            Me.DataAreSortedByVariable.Tag = "CHK22"
            Me.DataAreSortedByVariable.Text = "DataAreSortedByVariable"
            Me.DataAreSortedByVariable.UseVisualStyleBackColor = False
            '
            'DataAreSortedByGroup
            '
            Me.DataAreSortedByGroup.BackColor = System.Drawing.SystemColors.Control
            Me.DataAreSortedByGroup.Checked = True
            Me.DataAreSortedByGroup.CheckState = System.Windows.Forms.CheckState.Checked
            Me.DataAreSortedByGroup.Cursor = System.Windows.Forms.Cursors.Default
            Me.DataAreSortedByGroup.ForeColor = System.Drawing.SystemColors.ControlText
            Me.DataAreSortedByGroup.Location = New System.Drawing.Point(9, 16)
            Me.DataAreSortedByGroup.Name = "DataAreSortedByGroup"
            Me.DataAreSortedByGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.DataAreSortedByGroup.Size = New System.Drawing.Size(240, 17)
            Me.DataAreSortedByGroup.TabIndex = 10
            Me.DataAreSortedByGroup.Tag = "CHK21"
            Me.DataAreSortedByGroup.Text = "DataAreSortedByGroup"
            Me.DataAreSortedByGroup.UseVisualStyleBackColor = False
            '
            'tableformat
            '
            Me.tableformat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tableformat.BackColor = System.Drawing.SystemColors.Control
            Me.tableformat.Controls.Add(Me._Check2_0)
            Me.tableformat.Controls.Add(Me.separatore)
            Me.tableformat.Controls.Add(Me._txt0_1)
            Me.tableformat.ForeColor = System.Drawing.SystemColors.ControlText
            Me.tableformat.Location = New System.Drawing.Point(3, 245)
            Me.tableformat.Name = "tableformat"
            Me.tableformat.Padding = New System.Windows.Forms.Padding(0)
            Me.tableformat.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.tableformat.Size = New System.Drawing.Size(497, 40)
            Me.tableformat.TabIndex = 4
            Me.tableformat.TabStop = False
            Me.tableformat.Tag = "FRAME2"
            Me.tableformat.Text = "Frame"
            '
            '_Check2_0
            '
            Me._Check2_0.BackColor = System.Drawing.SystemColors.Control
            Me._Check2_0.Checked = True
            Me._Check2_0.CheckState = System.Windows.Forms.CheckState.Checked
            Me._Check2_0.Cursor = System.Windows.Forms.Cursors.Default
            Me._Check2_0.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Check2_0.Location = New System.Drawing.Point(196, 16)
            Me._Check2_0.Name = "_Check2_0"
            Me._Check2_0.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._Check2_0.Size = New System.Drawing.Size(291, 17)
            Me._Check2_0.TabIndex = 16
            Me._Check2_0.Tag = "CHK10"
            Me._Check2_0.Text = "Check2"
            Me._Check2_0.UseVisualStyleBackColor = False
            Me._Check2_0.Visible = False
            '
            'separatore
            '
            Me.separatore.AcceptsReturn = True
            Me.separatore.BackColor = System.Drawing.SystemColors.Window
            Me.separatore.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.separatore.ForeColor = System.Drawing.SystemColors.WindowText
            Me.separatore.Location = New System.Drawing.Point(111, 16)
            Me.separatore.MaxLength = 0
            Me.separatore.Name = "separatore"
            Me.separatore.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.separatore.Size = New System.Drawing.Size(26, 20)
            Me.separatore.TabIndex = 15
            '
            '_txt0_1
            '
            Me._txt0_1.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_1.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_1.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_1.Location = New System.Drawing.Point(9, 16)
            Me._txt0_1.Name = "_txt0_1"
            Me._txt0_1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_1.Size = New System.Drawing.Size(95, 17)
            Me._txt0_1.TabIndex = 34
            Me._txt0_1.Tag = "TXT1"
            Me._txt0_1.Text = "txt1"
            Me._txt0_1.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'filter
            '
            Me.filter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.filter.BackColor = System.Drawing.SystemColors.Control
            Me.filter.Controls.Add(Me.Label2)
            Me.filter.Controls.Add(Me.Label1)
            Me.filter.Controls.Add(Me._lettere_incluse_2)
            Me.filter.Controls.Add(Me._lettere_incluse_1)
            Me.filter.Controls.Add(Me._lettere_incluse_0)
            Me.filter.Controls.Add(Me._txt0_0)
            Me.filter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.filter.Location = New System.Drawing.Point(3, 199)
            Me.filter.Name = "filter"
            Me.filter.Padding = New System.Windows.Forms.Padding(0)
            Me.filter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.filter.Size = New System.Drawing.Size(497, 40)
            Me.filter.TabIndex = 3
            Me.filter.TabStop = False
            Me.filter.Tag = "FRAME1"
            Me.filter.Text = "Frame"
            '
            'Label2
            '
            Me.Label2.BackColor = System.Drawing.SystemColors.Control
            Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
            Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Label2.Location = New System.Drawing.Point(415, 16)
            Me.Label2.Name = "Label2"
            Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Label2.Size = New System.Drawing.Size(10, 17)
            Me.Label2.TabIndex = 34
            Me.Label2.Tag = ""
            Me.Label2.Text = "+"
            Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'Label1
            '
            Me.Label1.BackColor = System.Drawing.SystemColors.Control
            Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
            Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Label1.Location = New System.Drawing.Point(335, 16)
            Me.Label1.Name = "Label1"
            Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Label1.Size = New System.Drawing.Size(10, 17)
            Me.Label1.TabIndex = 33
            Me.Label1.Tag = ""
            Me.Label1.Text = "+"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            '_lettere_incluse_2
            '
            Me._lettere_incluse_2.AcceptsReturn = True
            Me._lettere_incluse_2.BackColor = System.Drawing.SystemColors.Window
            Me._lettere_incluse_2.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._lettere_incluse_2.ForeColor = System.Drawing.SystemColors.WindowText
            Me._lettere_incluse_2.Location = New System.Drawing.Point(428, 16)
            Me._lettere_incluse_2.MaxLength = 0
            Me._lettere_incluse_2.Name = "_lettere_incluse_2"
            Me._lettere_incluse_2.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lettere_incluse_2.Size = New System.Drawing.Size(60, 20)
            Me._lettere_incluse_2.TabIndex = 14
            '
            '_lettere_incluse_1
            '
            Me._lettere_incluse_1.AcceptsReturn = True
            Me._lettere_incluse_1.BackColor = System.Drawing.SystemColors.Window
            Me._lettere_incluse_1.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._lettere_incluse_1.ForeColor = System.Drawing.SystemColors.WindowText
            Me._lettere_incluse_1.Location = New System.Drawing.Point(351, 16)
            Me._lettere_incluse_1.MaxLength = 0
            Me._lettere_incluse_1.Name = "_lettere_incluse_1"
            Me._lettere_incluse_1.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lettere_incluse_1.Size = New System.Drawing.Size(60, 20)
            Me._lettere_incluse_1.TabIndex = 13
            '
            '_lettere_incluse_0
            '
            Me._lettere_incluse_0.AcceptsReturn = True
            Me._lettere_incluse_0.BackColor = System.Drawing.SystemColors.Window
            Me._lettere_incluse_0.Cursor = System.Windows.Forms.Cursors.IBeam
            Me._lettere_incluse_0.ForeColor = System.Drawing.SystemColors.WindowText
            Me._lettere_incluse_0.Location = New System.Drawing.Point(213, 16)
            Me._lettere_incluse_0.MaxLength = 0
            Me._lettere_incluse_0.Name = "_lettere_incluse_0"
            Me._lettere_incluse_0.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._lettere_incluse_0.Size = New System.Drawing.Size(116, 20)
            Me._lettere_incluse_0.TabIndex = 12
            '
            '_txt0_0
            '
            Me._txt0_0.BackColor = System.Drawing.SystemColors.Control
            Me._txt0_0.Cursor = System.Windows.Forms.Cursors.Default
            Me._txt0_0.ForeColor = System.Drawing.SystemColors.ControlText
            Me._txt0_0.Location = New System.Drawing.Point(9, 16)
            Me._txt0_0.Name = "_txt0_0"
            Me._txt0_0.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me._txt0_0.Size = New System.Drawing.Size(193, 17)
            Me._txt0_0.TabIndex = 32
            Me._txt0_0.Tag = "TXT0"
            Me._txt0_0.Text = "txt0"
            Me._txt0_0.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'sections
            '
            Me.sections.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.sections.BackColor = System.Drawing.SystemColors.Control
            Me.sections.Controls.Add(Me.gruppi)
            Me.sections.Controls.Add(Me.Export_Maps)
            Me.sections.Controls.Add(Me.Export_Curves)
            Me.sections.Controls.Add(Me.Export_Values)
            Me.sections.Controls.Add(Me.Export_Limits)
            Me.sections.Controls.Add(Me.gruppoDaStampare)
            Me.sections.ForeColor = System.Drawing.SystemColors.ControlText
            Me.sections.Location = New System.Drawing.Point(3, 51)
            Me.sections.Name = "sections"
            Me.sections.Padding = New System.Windows.Forms.Padding(0)
            Me.sections.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.sections.Size = New System.Drawing.Size(497, 82)
            Me.sections.TabIndex = 1
            Me.sections.TabStop = False
            Me.sections.Tag = "FRAME0"
            Me.sections.Text = "Frame"
            '
            'gruppi
            '
            Me.gruppi.BackColor = System.Drawing.SystemColors.Window
            Me.gruppi.Cursor = System.Windows.Forms.Cursors.Default
            Me.gruppi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.gruppi.ForeColor = System.Drawing.SystemColors.WindowText
            Me.gruppi.Location = New System.Drawing.Point(239, 22)
            Me.gruppi.Name = "gruppi"
            Me.gruppi.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.gruppi.Size = New System.Drawing.Size(248, 21)
            Me.gruppi.TabIndex = 5
            '
            'Export_Maps
            '
            Me.Export_Maps.BackColor = System.Drawing.SystemColors.Control
            Me.Export_Maps.Checked = True
            Me.Export_Maps.CheckState = System.Windows.Forms.CheckState.Checked
            Me.Export_Maps.Cursor = System.Windows.Forms.Cursors.Default
            Me.Export_Maps.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Export_Maps.Location = New System.Drawing.Point(239, 61)
            Me.Export_Maps.Name = "Export_Maps"
            Me.Export_Maps.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Export_Maps.Size = New System.Drawing.Size(249, 17)
            Me.Export_Maps.TabIndex = 9
            Me.Export_Maps.Tag = "CHK3"
            Me.Export_Maps.Text = "Export_Maps"
            Me.Export_Maps.UseVisualStyleBackColor = False
            '
            'Export_Curves
            '
            Me.Export_Curves.BackColor = System.Drawing.SystemColors.Control
            Me.Export_Curves.Checked = True
            Me.Export_Curves.CheckState = System.Windows.Forms.CheckState.Checked
            Me.Export_Curves.Cursor = System.Windows.Forms.Cursors.Default
            Me.Export_Curves.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Export_Curves.Location = New System.Drawing.Point(239, 46)
            Me.Export_Curves.Name = "Export_Curves"
            Me.Export_Curves.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Export_Curves.Size = New System.Drawing.Size(249, 17)
            Me.Export_Curves.TabIndex = 8
            Me.Export_Curves.Tag = "CHK2"
            Me.Export_Curves.Text = "Export_Curves"
            Me.Export_Curves.UseVisualStyleBackColor = False
            '
            'Export_Values
            '
            Me.Export_Values.BackColor = System.Drawing.SystemColors.Control
            Me.Export_Values.Checked = True
            Me.Export_Values.CheckState = System.Windows.Forms.CheckState.Checked
            Me.Export_Values.Cursor = System.Windows.Forms.Cursors.Default
            Me.Export_Values.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Export_Values.Location = New System.Drawing.Point(9, 61)
            Me.Export_Values.Name = "Export_Values"
            Me.Export_Values.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Export_Values.Size = New System.Drawing.Size(223, 17)
            Me.Export_Values.TabIndex = 7
            Me.Export_Values.Tag = "CHK1"
            Me.Export_Values.Text = "Export_Values"
            Me.Export_Values.UseVisualStyleBackColor = False
            '
            'Export_Limits
            '
            Me.Export_Limits.BackColor = System.Drawing.SystemColors.Control
            Me.Export_Limits.Checked = True
            Me.Export_Limits.CheckState = System.Windows.Forms.CheckState.Checked
            Me.Export_Limits.Cursor = System.Windows.Forms.Cursors.Default
            Me.Export_Limits.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Export_Limits.Location = New System.Drawing.Point(9, 46)
            Me.Export_Limits.Name = "Export_Limits"
            Me.Export_Limits.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.Export_Limits.Size = New System.Drawing.Size(223, 17)
            Me.Export_Limits.TabIndex = 6
            Me.Export_Limits.Tag = "CHK0"
            Me.Export_Limits.Text = "Export_Limits"
            Me.Export_Limits.UseVisualStyleBackColor = False
            '
            'gruppoDaStampare
            '
            Me.gruppoDaStampare.BackColor = System.Drawing.SystemColors.Control
            Me.gruppoDaStampare.Cursor = System.Windows.Forms.Cursors.Default
            Me.gruppoDaStampare.ForeColor = System.Drawing.SystemColors.ControlText
            Me.gruppoDaStampare.Location = New System.Drawing.Point(9, 22)
            Me.gruppoDaStampare.Name = "gruppoDaStampare"
            Me.gruppoDaStampare.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.gruppoDaStampare.Size = New System.Drawing.Size(214, 17)
            Me.gruppoDaStampare.TabIndex = 54
            Me.gruppoDaStampare.Tag = "TXT200"
            Me.gruppoDaStampare.Text = "group to print"
            Me.gruppoDaStampare.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'CancelCommand
            '
            Me.CancelCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CancelCommand.BackColor = System.Drawing.SystemColors.Control
            Me.CancelCommand.Cursor = System.Windows.Forms.Cursors.Default
            Me.CancelCommand.ForeColor = System.Drawing.SystemColors.ControlText
            Me.CancelCommand.Location = New System.Drawing.Point(6, 100)
            Me.CancelCommand.Name = "CancelCommand"
            Me.CancelCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.CancelCommand.Size = New System.Drawing.Size(121, 26)
            Me.CancelCommand.TabIndex = 2
            Me.CancelCommand.Tag = "CMD1"
            Me.CancelCommand.Text = "out"
            Me.CancelCommand.UseVisualStyleBackColor = False
            '
            'PrintData
            '
            Me.PrintData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PrintData.BackColor = System.Drawing.SystemColors.Control
            Me.PrintData.Cursor = System.Windows.Forms.Cursors.Default
            Me.PrintData.ForeColor = System.Drawing.SystemColors.ControlText
            Me.PrintData.Location = New System.Drawing.Point(6, 47)
            Me.PrintData.Name = "PrintData"
            Me.PrintData.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.PrintData.Size = New System.Drawing.Size(121, 26)
            Me.PrintData.TabIndex = 1
            Me.PrintData.Tag = "CMD0"
            Me.PrintData.Text = "sta"
            Me.PrintData.UseVisualStyleBackColor = False
            '
            'tuttiigruppi
            '
            Me.tuttiigruppi.BackColor = System.Drawing.SystemColors.HighlightText
            Me.tuttiigruppi.Cursor = System.Windows.Forms.Cursors.Default
            Me.tuttiigruppi.ForeColor = System.Drawing.SystemColors.ControlText
            Me.tuttiigruppi.Location = New System.Drawing.Point(19, 509)
            Me.tuttiigruppi.Name = "tuttiigruppi"
            Me.tuttiigruppi.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.tuttiigruppi.Size = New System.Drawing.Size(70, 17)
            Me.tuttiigruppi.TabIndex = 5
            Me.tuttiigruppi.Tag = "TXT100"
            Me.tuttiigruppi.Text = "tuttiigruppi"
            Me.tuttiigruppi.Visible = False
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.ColumnCount = 1
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
            Me.TableLayoutPanel1.Controls.Add(Me.outputdevice, 0, 5)
            Me.TableLayoutPanel1.Controls.Add(Me.tableformat, 0, 4)
            Me.TableLayoutPanel1.Controls.Add(Me.filter, 0, 3)
            Me.TableLayoutPanel1.Controls.Add(Me.order, 0, 2)
            Me.TableLayoutPanel1.Controls.Add(Me.sections, 0, 1)
            Me.TableLayoutPanel1.Controls.Add(Me.identifier, 0, 0)
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 3)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 8
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 248.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(503, 539)
            Me.TableLayoutPanel1.TabIndex = 9
            '
            'identifier
            '
            Me.identifier.Controls.Add(Me.id_factoryname)
            Me.identifier.Controls.Add(Me.id_displayid)
            Me.identifier.Controls.Add(Me.id_description)
            Me.identifier.Dock = System.Windows.Forms.DockStyle.Fill
            Me.identifier.Location = New System.Drawing.Point(3, 3)
            Me.identifier.Name = "identifier"
            Me.identifier.Size = New System.Drawing.Size(497, 42)
            Me.identifier.TabIndex = 0
            Me.identifier.TabStop = False
            Me.identifier.Tag = "FRAMEID"
            Me.identifier.Text = "ifbox"
            '
            'id_factoryname
            '
            Me.id_factoryname.AutoSize = True
            Me.id_factoryname.Location = New System.Drawing.Point(9, 21)
            Me.id_factoryname.Name = "id_factoryname"
            Me.id_factoryname.Size = New System.Drawing.Size(92, 17)
            Me.id_factoryname.TabIndex = 0
            Me.id_factoryname.Tag = "ID_FACTORYNAME"
            Me.id_factoryname.Text = "idfactoryname"
            Me.id_factoryname.UseVisualStyleBackColor = True
            '
            'id_displayid
            '
            Me.id_displayid.AutoSize = True
            Me.id_displayid.Location = New System.Drawing.Point(196, 21)
            Me.id_displayid.Name = "id_displayid"
            Me.id_displayid.Size = New System.Drawing.Size(97, 17)
            Me.id_displayid.TabIndex = 1
            Me.id_displayid.Tag = "ID_DISPLAYID"
            Me.id_displayid.Text = "displayidentifier"
            Me.id_displayid.UseVisualStyleBackColor = True
            '
            'id_description
            '
            Me.id_description.AutoSize = True
            Me.id_description.Checked = True
            Me.id_description.CheckState = System.Windows.Forms.CheckState.Checked
            Me.id_description.Location = New System.Drawing.Point(375, 21)
            Me.id_description.Name = "id_description"
            Me.id_description.Size = New System.Drawing.Size(77, 17)
            Me.id_description.TabIndex = 2
            Me.id_description.Tag = "ID_DESCRIPTION"
            Me.id_description.Text = "description"
            Me.id_description.UseVisualStyleBackColor = True
            '
            'GroupBox1
            '
            Me.GroupBox1.Controls.Add(Me.Preview)
            Me.GroupBox1.Controls.Add(Me.PrintData)
            Me.GroupBox1.Controls.Add(Me.tuttiigruppi)
            Me.GroupBox1.Controls.Add(Me.CancelCommand)
            Me.GroupBox1.Location = New System.Drawing.Point(520, 6)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(134, 530)
            Me.GroupBox1.TabIndex = 10
            Me.GroupBox1.TabStop = False
            '
            'frmPrint
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.AutoSize = True
            Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.ClientSize = New System.Drawing.Size(666, 546)
            Me.ControlBox = False
            Me.Controls.Add(Me.GroupBox1)
            Me.Controls.Add(Me.TableLayoutPanel1)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Location = New System.Drawing.Point(3, 22)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmPrint"
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "STAMPA"
            Me.outputdevice.ResumeLayout(False)
            Me.outputdevice.PerformLayout()
            CType(Me.Colonne, System.ComponentModel.ISupportInitialize).EndInit()
            Me.order.ResumeLayout(False)
            Me.tableformat.ResumeLayout(False)
            Me.tableformat.PerformLayout()
            Me.filter.ResumeLayout(False)
            Me.filter.PerformLayout()
            Me.sections.ResumeLayout(False)
            Me.TableLayoutPanel1.ResumeLayout(False)
            Me.identifier.ResumeLayout(False)
            Me.identifier.PerformLayout()
            Me.GroupBox1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents Colonne As DevComponents.Editors.IntegerInput
        Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
        Friend WithEvents identifier As GroupBox
        Friend WithEvents id_factoryname As CheckBox
        Friend WithEvents id_displayid As CheckBox
        Friend WithEvents id_description As CheckBox
        Public WithEvents Label2 As Label
        Public WithEvents Label1 As Label
        Public WithEvents _Option1_2 As RadioButton
        Public WithEvents nome_file_XML As TextBox
        Public WithEvents BrowseXMLFile As Button
        Friend WithEvents Panel2 As Panel
        Friend WithEvents Panel1 As Panel
        Public WithEvents nome_file_XSLT As TextBox
        Public WithEvents BrowseXSLTFile As Button
        Friend WithEvents GroupBox1 As GroupBox
#End Region
    End Class
End Namespace
