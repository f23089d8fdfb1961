Namespace Asap2Export
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ExportForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        Try
            If e AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(e)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportForm))
        Me.ASAP2_Main_Layout = New System.Windows.Forms.TableLayoutPanel()
        Me.outpufileGB = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.BrowseOutput = New System.Windows.Forms.Button()
        Me.LABEL_OUTPPUTNAME = New System.Windows.Forms.TextBox()
        Me.validationGB = New System.Windows.Forms.GroupBox()
        Me.ValidationLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_TEXTRECORDS = New System.Windows.Forms.Label()
        Me.CHECK_CalibrationsValidation = New System.Windows.Forms.Label()
        Me.CHECK_ChannelsValidation = New System.Windows.Forms.Label()
        Me.calibvalimage = New System.Windows.Forms.PictureBox()
        Me.channelvalimage = New System.Windows.Forms.PictureBox()
        Me.textrecords = New System.Windows.Forms.PictureBox()
        Me.SETTINGSFILEGB = New System.Windows.Forms.GroupBox()
        Me.INIFileLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BrowseSettingsFile = New System.Windows.Forms.Button()
        Me.LABEL_SETTINGSFILE_NAME = New System.Windows.Forms.TextBox()
        Me.ClearINI = New System.Windows.Forms.Button()
        Me.namesFormatGB = New System.Windows.Forms.GroupBox()
        Me.TABS_namesformat = New System.Windows.Forms.TabControl()
        Me.NF_Page1 = New System.Windows.Forms.TabPage()
        Me.NF_Page2 = New System.Windows.Forms.TabPage()
        Me.NF_Page3 = New System.Windows.Forms.TabPage()
        Me.NF_Page4 = New System.Windows.Forms.TabPage()
        Me.NF_Page5 = New System.Windows.Forms.TabPage()
        Me.NF_Page6 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.optionsGB = New System.Windows.Forms.GroupBox()
        Me.html_optionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_HTML_OPEN_ONLY = New System.Windows.Forms.CheckBox()
        Me.A2_optionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CHECK_A2_inversion = New System.Windows.Forms.CheckBox()
        Me.CHECK_A2_LogFile = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.COMMAND_save = New System.Windows.Forms.Button()
        Me.COMMAND_Export = New System.Windows.Forms.Button()
        Me.languagesGroup = New System.Windows.Forms.GroupBox()
        Me.idoptionslayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Lingue = New Ui.Controls.NoWheelComboBox()
        Me.Languagelabel = New System.Windows.Forms.Label()
        Me.replaceDisplayIdentifierWithAsap3Name = New System.Windows.Forms.CheckBox()
        Me.replaceNameWithAsap3Name = New System.Windows.Forms.CheckBox()
        Me.DescriptorGroups = New System.Windows.Forms.GroupBox()
        Me.Descrittori = New Ui.Controls.NoWheelComboBox()
        Me.StartupTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CloseTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ASAP2_Main_Layout.SuspendLayout()
        Me.outpufileGB.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.validationGB.SuspendLayout()
        Me.ValidationLayout.SuspendLayout()
        CType(Me.calibvalimage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.channelvalimage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.textrecords, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SETTINGSFILEGB.SuspendLayout()
        Me.INIFileLayout.SuspendLayout()
        Me.namesFormatGB.SuspendLayout()
        Me.TABS_namesformat.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.optionsGB.SuspendLayout()
        Me.html_optionsLayout.SuspendLayout()
        Me.A2_optionsLayout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.languagesGroup.SuspendLayout()
        Me.idoptionslayout.SuspendLayout()
        Me.DescriptorGroups.SuspendLayout()
        Me.SuspendLayout()
        '
        'ASAP2_Main_Layout
        '
        Me.ASAP2_Main_Layout.ColumnCount = 1
        Me.ASAP2_Main_Layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ASAP2_Main_Layout.Controls.Add(Me.outpufileGB, 0, 5)
        Me.ASAP2_Main_Layout.Controls.Add(Me.validationGB, 0, 0)
        Me.ASAP2_Main_Layout.Controls.Add(Me.SETTINGSFILEGB, 0, 4)
        Me.ASAP2_Main_Layout.Controls.Add(Me.namesFormatGB, 0, 3)
        Me.ASAP2_Main_Layout.Controls.Add(Me.TableLayoutPanel1, 0, 6)
        Me.ASAP2_Main_Layout.Controls.Add(Me.Panel1, 0, 7)
        Me.ASAP2_Main_Layout.Controls.Add(Me.languagesGroup, 0, 1)
        Me.ASAP2_Main_Layout.Controls.Add(Me.DescriptorGroups, 0, 2)
        Me.ASAP2_Main_Layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ASAP2_Main_Layout.Location = New System.Drawing.Point(0, 0)
        Me.ASAP2_Main_Layout.Margin = New System.Windows.Forms.Padding(0)
        Me.ASAP2_Main_Layout.Name = "ASAP2_Main_Layout"
        Me.ASAP2_Main_Layout.RowCount = 8
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.ASAP2_Main_Layout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.ASAP2_Main_Layout.Size = New System.Drawing.Size(814, 683)
        Me.ASAP2_Main_Layout.TabIndex = 0
        '
        'outpufileGB
        '
        Me.outpufileGB.Controls.Add(Me.TableLayoutPanel8)
        Me.outpufileGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.outpufileGB.Location = New System.Drawing.Point(3, 536)
        Me.outpufileGB.Name = "outpufileGB"
        Me.outpufileGB.Size = New System.Drawing.Size(808, 44)
        Me.outpufileGB.TabIndex = 5
        Me.outpufileGB.TabStop = False
        Me.outpufileGB.Tag = "LABEL_A2_OUTPUTFILE"
        Me.outpufileGB.Text = "outputfile"
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.BrowseOutput, 1, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.LABEL_OUTPPUTNAME, 0, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel8.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 1
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(802, 25)
        Me.TableLayoutPanel8.TabIndex = 0
        '
        'BrowseOutput
        '
        Me.BrowseOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowseOutput.Location = New System.Drawing.Point(702, 0)
        Me.BrowseOutput.Margin = New System.Windows.Forms.Padding(0)
        Me.BrowseOutput.Name = "BrowseOutput"
        Me.BrowseOutput.Size = New System.Drawing.Size(100, 25)
        Me.BrowseOutput.TabIndex = 0
        Me.BrowseOutput.Text = "..."
        Me.BrowseOutput.UseVisualStyleBackColor = True
        '
        'LABEL_OUTPPUTNAME
        '
        Me.LABEL_OUTPPUTNAME.BackColor = System.Drawing.Color.Red
        Me.LABEL_OUTPPUTNAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_OUTPPUTNAME.Location = New System.Drawing.Point(3, 3)
        Me.LABEL_OUTPPUTNAME.Name = "LABEL_OUTPPUTNAME"
        Me.LABEL_OUTPPUTNAME.ReadOnly = True
        Me.LABEL_OUTPPUTNAME.Size = New System.Drawing.Size(696, 20)
        Me.LABEL_OUTPPUTNAME.TabIndex = 1
        Me.LABEL_OUTPPUTNAME.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'validationGB
        '
        Me.validationGB.Controls.Add(Me.ValidationLayout)
        Me.validationGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.validationGB.Location = New System.Drawing.Point(3, 3)
        Me.validationGB.Name = "validationGB"
        Me.validationGB.Size = New System.Drawing.Size(808, 70)
        Me.validationGB.TabIndex = 0
        Me.validationGB.TabStop = False
        Me.validationGB.Tag = "LABEL_VALIDATIONS"
        Me.validationGB.Text = "val"
        '
        'ValidationLayout
        '
        Me.ValidationLayout.ColumnCount = 4
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ValidationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ValidationLayout.Controls.Add(Me.CHECK_TEXTRECORDS, 0, 1)
        Me.ValidationLayout.Controls.Add(Me.CHECK_CalibrationsValidation, 2, 0)
        Me.ValidationLayout.Controls.Add(Me.CHECK_ChannelsValidation, 0, 0)
        Me.ValidationLayout.Controls.Add(Me.calibvalimage, 3, 0)
        Me.ValidationLayout.Controls.Add(Me.channelvalimage, 1, 0)
        Me.ValidationLayout.Controls.Add(Me.textrecords, 1, 1)
        Me.ValidationLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValidationLayout.Location = New System.Drawing.Point(3, 16)
        Me.ValidationLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ValidationLayout.Name = "ValidationLayout"
        Me.ValidationLayout.RowCount = 3
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ValidationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ValidationLayout.Size = New System.Drawing.Size(802, 51)
        Me.ValidationLayout.TabIndex = 0
        '
        'CHECK_TEXTRECORDS
        '
        Me.CHECK_TEXTRECORDS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_TEXTRECORDS.Location = New System.Drawing.Point(3, 24)
        Me.CHECK_TEXTRECORDS.Name = "CHECK_TEXTRECORDS"
        Me.CHECK_TEXTRECORDS.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_TEXTRECORDS.TabIndex = 2
        Me.CHECK_TEXTRECORDS.Tag = "LABEL_TEXTRECORDS"
        Me.CHECK_TEXTRECORDS.Text = "chval"
        Me.CHECK_TEXTRECORDS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHECK_CalibrationsValidation
        '
        Me.CHECK_CalibrationsValidation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_CalibrationsValidation.Location = New System.Drawing.Point(403, 0)
        Me.CHECK_CalibrationsValidation.Name = "CHECK_CalibrationsValidation"
        Me.CHECK_CalibrationsValidation.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_CalibrationsValidation.TabIndex = 1
        Me.CHECK_CalibrationsValidation.Tag = "LABEL_CALIBRATIONSVALIDATION"
        Me.CHECK_CalibrationsValidation.Text = "calibval"
        Me.CHECK_CalibrationsValidation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CHECK_ChannelsValidation
        '
        Me.CHECK_ChannelsValidation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_ChannelsValidation.Location = New System.Drawing.Point(3, 0)
        Me.CHECK_ChannelsValidation.Name = "CHECK_ChannelsValidation"
        Me.CHECK_ChannelsValidation.Size = New System.Drawing.Size(364, 24)
        Me.CHECK_ChannelsValidation.TabIndex = 0
        Me.CHECK_ChannelsValidation.Tag = "LABEL_CHANNELSVALIDATION"
        Me.CHECK_ChannelsValidation.Text = "chval"
        Me.CHECK_ChannelsValidation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'calibvalimage
        '
        Me.calibvalimage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calibvalimage.Location = New System.Drawing.Point(773, 3)
        Me.calibvalimage.Name = "calibvalimage"
        Me.calibvalimage.Size = New System.Drawing.Size(26, 18)
        Me.calibvalimage.TabIndex = 0
        Me.calibvalimage.TabStop = False
        '
        'channelvalimage
        '
        Me.channelvalimage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.channelvalimage.Location = New System.Drawing.Point(373, 3)
        Me.channelvalimage.Name = "channelvalimage"
        Me.channelvalimage.Size = New System.Drawing.Size(24, 18)
        Me.channelvalimage.TabIndex = 0
        Me.channelvalimage.TabStop = False
        '
        'textrecords
        '
        Me.textrecords.Location = New System.Drawing.Point(373, 27)
        Me.textrecords.Name = "textrecords"
        Me.textrecords.Size = New System.Drawing.Size(24, 18)
        Me.textrecords.TabIndex = 3
        Me.textrecords.TabStop = False
        '
        'SETTINGSFILEGB
        '
        Me.SETTINGSFILEGB.Controls.Add(Me.INIFileLayout)
        Me.SETTINGSFILEGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SETTINGSFILEGB.Location = New System.Drawing.Point(3, 486)
        Me.SETTINGSFILEGB.Name = "SETTINGSFILEGB"
        Me.SETTINGSFILEGB.Size = New System.Drawing.Size(808, 44)
        Me.SETTINGSFILEGB.TabIndex = 4
        Me.SETTINGSFILEGB.TabStop = False
        Me.SETTINGSFILEGB.Tag = ""
        Me.SETTINGSFILEGB.Text = "inifile"
        '
        'INIFileLayout
        '
        Me.INIFileLayout.ColumnCount = 3
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.INIFileLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.INIFileLayout.Controls.Add(Me.BrowseSettingsFile, 1, 0)
        Me.INIFileLayout.Controls.Add(Me.LABEL_SETTINGSFILE_NAME, 0, 0)
        Me.INIFileLayout.Controls.Add(Me.ClearINI, 2, 0)
        Me.INIFileLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.INIFileLayout.Location = New System.Drawing.Point(3, 16)
        Me.INIFileLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.INIFileLayout.Name = "INIFileLayout"
        Me.INIFileLayout.RowCount = 1
        Me.INIFileLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.INIFileLayout.Size = New System.Drawing.Size(802, 25)
        Me.INIFileLayout.TabIndex = 0
        '
        'BrowseSettingsFile
        '
        Me.BrowseSettingsFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BrowseSettingsFile.Location = New System.Drawing.Point(702, 0)
        Me.BrowseSettingsFile.Margin = New System.Windows.Forms.Padding(0)
        Me.BrowseSettingsFile.Name = "BrowseSettingsFile"
        Me.BrowseSettingsFile.Size = New System.Drawing.Size(50, 25)
        Me.BrowseSettingsFile.TabIndex = 1
        Me.BrowseSettingsFile.Text = "..."
        Me.BrowseSettingsFile.UseVisualStyleBackColor = True
        '
        'LABEL_SETTINGSFILE_NAME
        '
        Me.LABEL_SETTINGSFILE_NAME.BackColor = System.Drawing.Color.Red
        Me.LABEL_SETTINGSFILE_NAME.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LABEL_SETTINGSFILE_NAME.Location = New System.Drawing.Point(3, 3)
        Me.LABEL_SETTINGSFILE_NAME.Name = "LABEL_SETTINGSFILE_NAME"
        Me.LABEL_SETTINGSFILE_NAME.ReadOnly = True
        Me.LABEL_SETTINGSFILE_NAME.Size = New System.Drawing.Size(696, 20)
        Me.LABEL_SETTINGSFILE_NAME.TabIndex = 0
        Me.LABEL_SETTINGSFILE_NAME.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ClearINI
        '
        Me.ClearINI.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClearINI.Image = Global.My.Resources.Resources.scopa
        Me.ClearINI.Location = New System.Drawing.Point(752, 0)
        Me.ClearINI.Margin = New System.Windows.Forms.Padding(0)
        Me.ClearINI.Name = "ClearINI"
        Me.ClearINI.Size = New System.Drawing.Size(50, 25)
        Me.ClearINI.TabIndex = 2
        Me.ClearINI.UseVisualStyleBackColor = True
        '
        'namesFormatGB
        '
        Me.namesFormatGB.Controls.Add(Me.TABS_namesformat)
        Me.namesFormatGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.namesFormatGB.Location = New System.Drawing.Point(3, 205)
        Me.namesFormatGB.Name = "namesFormatGB"
        Me.namesFormatGB.Size = New System.Drawing.Size(808, 275)
        Me.namesFormatGB.TabIndex = 3
        Me.namesFormatGB.TabStop = False
        Me.namesFormatGB.Tag = "LABEL_NAMESFORMAT"
        Me.namesFormatGB.Text = "namesformat"
        '
        'TABS_namesformat
        '
        Me.TABS_namesformat.Controls.Add(Me.NF_Page1)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page2)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page3)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page4)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page5)
        Me.TABS_namesformat.Controls.Add(Me.NF_Page6)
        Me.TABS_namesformat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TABS_namesformat.Location = New System.Drawing.Point(3, 16)
        Me.TABS_namesformat.Name = "TABS_namesformat"
        Me.TABS_namesformat.SelectedIndex = 0
        Me.TABS_namesformat.Size = New System.Drawing.Size(802, 256)
        Me.TABS_namesformat.TabIndex = 0
        '
        'NF_Page1
        '
        Me.NF_Page1.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page1.Name = "NF_Page1"
        Me.NF_Page1.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page1.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page1.TabIndex = 5
        Me.NF_Page1.Text = "channels"
        Me.NF_Page1.UseVisualStyleBackColor = True
        '
        'NF_Page2
        '
        Me.NF_Page2.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page2.Name = "NF_Page2"
        Me.NF_Page2.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page2.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page2.TabIndex = 1
        Me.NF_Page2.Text = "cal. values"
        Me.NF_Page2.UseVisualStyleBackColor = True
        '
        'NF_Page3
        '
        Me.NF_Page3.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page3.Name = "NF_Page3"
        Me.NF_Page3.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page3.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page3.TabIndex = 2
        Me.NF_Page3.Text = "cal. curves"
        Me.NF_Page3.UseVisualStyleBackColor = True
        '
        'NF_Page4
        '
        Me.NF_Page4.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page4.Name = "NF_Page4"
        Me.NF_Page4.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page4.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page4.TabIndex = 3
        Me.NF_Page4.Text = "cal. maps"
        Me.NF_Page4.UseVisualStyleBackColor = True
        '
        'NF_Page5
        '
        Me.NF_Page5.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page5.Name = "NF_Page5"
        Me.NF_Page5.Padding = New System.Windows.Forms.Padding(3)
        Me.NF_Page5.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page5.TabIndex = 4
        Me.NF_Page5.Text = "cal. cuboids"
        Me.NF_Page5.UseVisualStyleBackColor = True
        '
        'NF_Page6
        '
        Me.NF_Page6.Location = New System.Drawing.Point(4, 22)
        Me.NF_Page6.Name = "NF_Page6"
        Me.NF_Page6.Size = New System.Drawing.Size(794, 230)
        Me.NF_Page6.TabIndex = 6
        Me.NF_Page6.Text = "cal. shared axis"
        Me.NF_Page6.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.optionsGB, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 583)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(814, 50)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'optionsGB
        '
        Me.optionsGB.Controls.Add(Me.html_optionsLayout)
        Me.optionsGB.Controls.Add(Me.A2_optionsLayout)
        Me.optionsGB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.optionsGB.Location = New System.Drawing.Point(3, 3)
        Me.optionsGB.Name = "optionsGB"
        Me.optionsGB.Size = New System.Drawing.Size(808, 44)
        Me.optionsGB.TabIndex = 0
        Me.optionsGB.TabStop = False
        Me.optionsGB.Tag = "LABEL_A2_OPTIONS"
        Me.optionsGB.Text = "options"
        '
        'html_optionsLayout
        '
        Me.html_optionsLayout.ColumnCount = 1
        Me.html_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.html_optionsLayout.Controls.Add(Me.CHECK_HTML_OPEN_ONLY, 0, 0)
        Me.html_optionsLayout.Location = New System.Drawing.Point(461, 16)
        Me.html_optionsLayout.Name = "html_optionsLayout"
        Me.html_optionsLayout.RowCount = 1
        Me.html_optionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.html_optionsLayout.Size = New System.Drawing.Size(205, 24)
        Me.html_optionsLayout.TabIndex = 2
        Me.html_optionsLayout.Visible = False
        '
        'CHECK_HTML_OPEN_ONLY
        '
        Me.CHECK_HTML_OPEN_ONLY.AutoSize = True
        Me.CHECK_HTML_OPEN_ONLY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CHECK_HTML_OPEN_ONLY.Location = New System.Drawing.Point(3, 3)
        Me.CHECK_HTML_OPEN_ONLY.Name = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.Size = New System.Drawing.Size(199, 18)
        Me.CHECK_HTML_OPEN_ONLY.TabIndex = 0
        Me.CHECK_HTML_OPEN_ONLY.Tag = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.Text = "CHECK_HTML_OPEN_ONLY"
        Me.CHECK_HTML_OPEN_ONLY.UseVisualStyleBackColor = True
        '
        'A2_optionsLayout
        '
        Me.A2_optionsLayout.ColumnCount = 2
        Me.A2_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.A2_optionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.A2_optionsLayout.Controls.Add(Me.CHECK_A2_inversion, 0, 0)
        Me.A2_optionsLayout.Controls.Add(Me.CHECK_A2_LogFile, 0, 0)
        Me.A2_optionsLayout.Location = New System.Drawing.Point(9, 16)
        Me.A2_optionsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.A2_optionsLayout.Name = "A2_optionsLayout"
        Me.A2_optionsLayout.RowCount = 1
        Me.A2_optionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.A2_optionsLayout.Size = New System.Drawing.Size(373, 25)
        Me.A2_optionsLayout.TabIndex = 1
        Me.A2_optionsLayout.Visible = False
        '
        'CHECK_A2_inversion
        '
        Me.CHECK_A2_inversion.AutoSize = True
        Me.CHECK_A2_inversion.Enabled = False
        Me.CHECK_A2_inversion.Location = New System.Drawing.Point(189, 3)
        Me.CHECK_A2_inversion.Name = "CHECK_A2_inversion"
        Me.CHECK_A2_inversion.Size = New System.Drawing.Size(68, 17)
        Me.CHECK_A2_inversion.TabIndex = 1
        Me.CHECK_A2_inversion.Tag = "CHECK_A2_inversion"
        Me.CHECK_A2_inversion.Text = "inversion"
        Me.CHECK_A2_inversion.UseVisualStyleBackColor = True
        Me.CHECK_A2_inversion.Visible = False
        '
        'CHECK_A2_LogFile
        '
        Me.CHECK_A2_LogFile.AutoSize = True
        Me.CHECK_A2_LogFile.Location = New System.Drawing.Point(3, 3)
        Me.CHECK_A2_LogFile.Name = "CHECK_A2_LogFile"
        Me.CHECK_A2_LogFile.Size = New System.Drawing.Size(84, 17)
        Me.CHECK_A2_LogFile.TabIndex = 0
        Me.CHECK_A2_LogFile.Tag = "CHECK_A2_LogFile"
        Me.CHECK_A2_LogFile.Text = "logfileiferrors"
        Me.CHECK_A2_LogFile.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.COMMAND_save)
        Me.Panel1.Controls.Add(Me.COMMAND_Export)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 636)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(808, 44)
        Me.Panel1.TabIndex = 7
        '
        'COMMAND_save
        '
        Me.COMMAND_save.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.COMMAND_save.Enabled = False
        Me.COMMAND_save.Location = New System.Drawing.Point(601, 1)
        Me.COMMAND_save.Margin = New System.Windows.Forms.Padding(2)
        Me.COMMAND_save.Name = "COMMAND_save"
        Me.COMMAND_save.Size = New System.Drawing.Size(100, 34)
        Me.COMMAND_save.TabIndex = 0
        Me.COMMAND_save.Tag = "COMMAND_save"
        Me.COMMAND_save.Text = "save"
        Me.COMMAND_save.UseVisualStyleBackColor = True
        '
        'COMMAND_Export
        '
        Me.COMMAND_Export.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.COMMAND_Export.Enabled = False
        Me.COMMAND_Export.Location = New System.Drawing.Point(705, 1)
        Me.COMMAND_Export.Margin = New System.Windows.Forms.Padding(2)
        Me.COMMAND_Export.Name = "COMMAND_Export"
        Me.COMMAND_Export.Size = New System.Drawing.Size(100, 34)
        Me.COMMAND_Export.TabIndex = 1
        Me.COMMAND_Export.Tag = "COMMAND_Export"
        Me.COMMAND_Export.Text = "a2l"
        Me.COMMAND_Export.UseVisualStyleBackColor = True
        '
        'languagesGroup
        '
        Me.languagesGroup.Controls.Add(Me.idoptionslayout)
        Me.languagesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.languagesGroup.Location = New System.Drawing.Point(3, 79)
        Me.languagesGroup.Name = "languagesGroup"
        Me.languagesGroup.Size = New System.Drawing.Size(808, 70)
        Me.languagesGroup.TabIndex = 1
        Me.languagesGroup.TabStop = False
        Me.languagesGroup.Tag = "LABEL_LANGUAGE"
        Me.languagesGroup.Text = "lgb"
        '
        'idoptionslayout
        '
        Me.idoptionslayout.ColumnCount = 3
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.idoptionslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.idoptionslayout.Controls.Add(Me.Lingue, 1, 0)
        Me.idoptionslayout.Controls.Add(Me.Languagelabel, 0, 0)
        Me.idoptionslayout.Controls.Add(Me.replaceDisplayIdentifierWithAsap3Name, 2, 0)
        Me.idoptionslayout.Controls.Add(Me.replaceNameWithAsap3Name, 2, 1)
        Me.idoptionslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.idoptionslayout.Location = New System.Drawing.Point(3, 16)
        Me.idoptionslayout.Name = "idoptionslayout"
        Me.idoptionslayout.RowCount = 2
        Me.idoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.idoptionslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.idoptionslayout.Size = New System.Drawing.Size(802, 51)
        Me.idoptionslayout.TabIndex = 0
        '
        'Lingue
        '
        Me.Lingue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lingue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Lingue.FormattingEnabled = True
        Me.Lingue.Location = New System.Drawing.Point(123, 3)
        Me.Lingue.Name = "Lingue"
        Me.Lingue.Size = New System.Drawing.Size(194, 21)
        Me.Lingue.TabIndex = 0
        '
        'Languagelabel
        '
        Me.Languagelabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Languagelabel.AutoSize = True
        Me.Languagelabel.Location = New System.Drawing.Point(3, 6)
        Me.Languagelabel.Name = "Languagelabel"
        Me.Languagelabel.Size = New System.Drawing.Size(114, 13)
        Me.Languagelabel.TabIndex = 0
        Me.Languagelabel.Tag = "LABEL_LANGUAGE_SELECTION"
        Me.Languagelabel.Text = "lingua:"
        Me.Languagelabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'replaceDisplayIdentifierWithAsap3Name
        '
        Me.replaceDisplayIdentifierWithAsap3Name.AutoSize = True
        Me.replaceDisplayIdentifierWithAsap3Name.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceDisplayIdentifierWithAsap3Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.replaceDisplayIdentifierWithAsap3Name.Location = New System.Drawing.Point(323, 3)
        Me.replaceDisplayIdentifierWithAsap3Name.Name = "replaceDisplayIdentifierWithAsap3Name"
        Me.replaceDisplayIdentifierWithAsap3Name.Size = New System.Drawing.Size(476, 19)
        Me.replaceDisplayIdentifierWithAsap3Name.TabIndex = 1
        Me.replaceDisplayIdentifierWithAsap3Name.Tag = "CHECK_REPLACE_DISPLAY_IDENTIFIER_WITH_ASAP3_NAME"
        Me.replaceDisplayIdentifierWithAsap3Name.Text = "sostituisci DISPLAY IDENTIFIER con nome asap3 se disponibile"
        Me.replaceDisplayIdentifierWithAsap3Name.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceDisplayIdentifierWithAsap3Name.UseVisualStyleBackColor = True
        '
        'replaceNameWithAsap3Name
        '
        Me.replaceNameWithAsap3Name.AutoSize = True
        Me.replaceNameWithAsap3Name.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceNameWithAsap3Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.replaceNameWithAsap3Name.Location = New System.Drawing.Point(323, 28)
        Me.replaceNameWithAsap3Name.Name = "replaceNameWithAsap3Name"
        Me.replaceNameWithAsap3Name.Size = New System.Drawing.Size(476, 20)
        Me.replaceNameWithAsap3Name.TabIndex = 2
        Me.replaceNameWithAsap3Name.Tag = "CHECK_REPLACE_NAME_WITH_ASAP3_NAME"
        Me.replaceNameWithAsap3Name.Text = "sostituisci NOME con nome asap3 se disponibile"
        Me.replaceNameWithAsap3Name.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.replaceNameWithAsap3Name.UseVisualStyleBackColor = True
        '
        'DescriptorGroups
        '
        Me.DescriptorGroups.Controls.Add(Me.Descrittori)
        Me.DescriptorGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptorGroups.Location = New System.Drawing.Point(3, 155)
        Me.DescriptorGroups.Name = "DescriptorGroups"
        Me.DescriptorGroups.Size = New System.Drawing.Size(808, 44)
        Me.DescriptorGroups.TabIndex = 2
        Me.DescriptorGroups.TabStop = False
        Me.DescriptorGroups.Tag = "LABEL_DESCRIPTOR"
        Me.DescriptorGroups.Text = "dgb"
        '
        'Descrittori
        '
        Me.Descrittori.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Descrittori.Enabled = False
        Me.Descrittori.FormattingEnabled = True
        Me.Descrittori.Location = New System.Drawing.Point(3, 20)
        Me.Descrittori.Name = "Descrittori"
        Me.Descrittori.Size = New System.Drawing.Size(802, 21)
        Me.Descrittori.TabIndex = 0
        '
        'StartupTimer
        '
        Me.StartupTimer.Interval = 1000
        '
        'CloseTimer
        '
        Me.CloseTimer.Enabled = True
        Me.CloseTimer.Interval = 250
        '
        'frmExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(814, 683)
        Me.Controls.Add(Me.ASAP2_Main_Layout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(830, 722)
        Me.Name = "frmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmASAP2"
        Me.ASAP2_Main_Layout.ResumeLayout(False)
        Me.outpufileGB.ResumeLayout(False)
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.validationGB.ResumeLayout(False)
        Me.ValidationLayout.ResumeLayout(False)
        CType(Me.calibvalimage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.channelvalimage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.textrecords, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SETTINGSFILEGB.ResumeLayout(False)
        Me.INIFileLayout.ResumeLayout(False)
        Me.INIFileLayout.PerformLayout()
        Me.namesFormatGB.ResumeLayout(False)
        Me.TABS_namesformat.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.optionsGB.ResumeLayout(False)
        Me.html_optionsLayout.ResumeLayout(False)
        Me.html_optionsLayout.PerformLayout()
        Me.A2_optionsLayout.ResumeLayout(False)
        Me.A2_optionsLayout.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.languagesGroup.ResumeLayout(False)
        Me.idoptionslayout.ResumeLayout(False)
        Me.idoptionslayout.PerformLayout()
        Me.DescriptorGroups.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ASAP2_Main_Layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents COMMAND_Export As System.Windows.Forms.Button
    Friend WithEvents optionsGB As System.Windows.Forms.GroupBox
    Friend WithEvents A2_optionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CHECK_A2_inversion As System.Windows.Forms.CheckBox
    Friend WithEvents CHECK_A2_LogFile As System.Windows.Forms.CheckBox
    Friend WithEvents outpufileGB As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BrowseOutput As System.Windows.Forms.Button
    Friend WithEvents LABEL_OUTPPUTNAME As System.Windows.Forms.TextBox
    Friend WithEvents validationGB As System.Windows.Forms.GroupBox
    Friend WithEvents ValidationLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SETTINGSFILEGB As System.Windows.Forms.GroupBox
    Friend WithEvents INIFileLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LABEL_SETTINGSFILE_NAME As System.Windows.Forms.TextBox
    Friend WithEvents namesFormatGB As System.Windows.Forms.GroupBox
    Friend WithEvents TABS_namesformat As System.Windows.Forms.TabControl
    Friend WithEvents NF_Page2 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page3 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page4 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page5 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CHECK_ChannelsValidation As System.Windows.Forms.Label
    Friend WithEvents channelvalimage As System.Windows.Forms.PictureBox
    Friend WithEvents CHECK_CalibrationsValidation As System.Windows.Forms.Label
    Friend WithEvents calibvalimage As System.Windows.Forms.PictureBox
    Friend WithEvents NF_Page1 As System.Windows.Forms.TabPage
    Friend WithEvents COMMAND_save As System.Windows.Forms.Button
    Friend WithEvents languagesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptorGroups As System.Windows.Forms.GroupBox
    Friend WithEvents Lingue As Ui.Controls.NoWheelComboBox
    Friend WithEvents Descrittori As Ui.Controls.NoWheelComboBox
    Friend WithEvents CHECK_TEXTRECORDS As System.Windows.Forms.Label
    Friend WithEvents textrecords As System.Windows.Forms.PictureBox
    Friend WithEvents NF_Page6 As System.Windows.Forms.TabPage
    Friend WithEvents BrowseSettingsFile As System.Windows.Forms.Button
    Friend WithEvents ClearINI As System.Windows.Forms.Button
    Friend WithEvents StartupTimer As System.Windows.Forms.Timer
    Friend WithEvents html_optionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CHECK_HTML_OPEN_ONLY As System.Windows.Forms.CheckBox
    Friend WithEvents idoptionslayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Languagelabel As System.Windows.Forms.Label
    Friend WithEvents replaceDisplayIdentifierWithAsap3Name As System.Windows.Forms.CheckBox
    Friend WithEvents CloseTimer As System.Windows.Forms.Timer
    Friend WithEvents replaceNameWithAsap3Name As System.Windows.Forms.CheckBox
End Class
End Namespace
