Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmScalingEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmScalingEdit))
        Me.ScalingFormulaPreviewLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.RANGE_PREVIEW = New System.Windows.Forms.GroupBox()
        Me.ScalingPreviewDatalayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.LabeldBMax = New System.Windows.Forms.Label()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.ScalingPreviewSigned = New System.Windows.Forms.CheckBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.ScalingPreviewMin = New System.Windows.Forms.TextBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.LabeldBMin = New System.Windows.Forms.Label()
        Me.Panel36 = New System.Windows.Forms.Panel()
        Me.ScalingPreviewBytesCombo = New System.Windows.Forms.ComboBox()
        Me.Panel35 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.ScalingPreviewMax = New System.Windows.Forms.TextBox()
        Me.xdmin = New System.Windows.Forms.Label()
        Me.xdmax = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ScalingFormulaLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.SCALING_O2 = New System.Windows.Forms.TextBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.SCALING_G2 = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel34 = New System.Windows.Forms.Panel()
        Me.SCALING_G1 = New System.Windows.Forms.TextBox()
        Me.Panel32 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel30 = New System.Windows.Forms.Panel()
        Me.SCALING_O1 = New System.Windows.Forms.TextBox()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GeneralLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me._cmd_1 = New System.Windows.Forms.Button()
        Me._cmd_0 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerChiusura = New System.Windows.Forms.Timer(Me.components)
        Me.ScalingFormulaPreviewLayout.SuspendLayout()
        Me.RANGE_PREVIEW.SuspendLayout()
        Me.ScalingPreviewDatalayout.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel36.SuspendLayout()
        Me.Panel35.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ScalingFormulaLayout.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel34.SuspendLayout()
        Me.Panel32.SuspendLayout()
        Me.Panel30.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.GeneralLayout.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ScalingFormulaPreviewLayout
        '
        Me.ScalingFormulaPreviewLayout.ColumnCount = 2
        Me.ScalingFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScalingFormulaPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScalingFormulaPreviewLayout.Controls.Add(Me.RANGE_PREVIEW, 1, 0)
        Me.ScalingFormulaPreviewLayout.Controls.Add(Me.Panel2, 0, 0)
        Me.ScalingFormulaPreviewLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingFormulaPreviewLayout.Location = New System.Drawing.Point(3, 3)
        Me.ScalingFormulaPreviewLayout.Name = "ScalingFormulaPreviewLayout"
        Me.ScalingFormulaPreviewLayout.RowCount = 1
        Me.ScalingFormulaPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScalingFormulaPreviewLayout.Size = New System.Drawing.Size(686, 109)
        Me.ScalingFormulaPreviewLayout.TabIndex = 3
        '
        'RANGE_PREVIEW
        '
        Me.RANGE_PREVIEW.Controls.Add(Me.ScalingPreviewDatalayout)
        Me.RANGE_PREVIEW.Dock = System.Windows.Forms.DockStyle.Top
        Me.RANGE_PREVIEW.Location = New System.Drawing.Point(346, 3)
        Me.RANGE_PREVIEW.Name = "RANGE_PREVIEW"
        Me.RANGE_PREVIEW.Size = New System.Drawing.Size(337, 94)
        Me.RANGE_PREVIEW.TabIndex = 2
        Me.RANGE_PREVIEW.TabStop = False
        Me.RANGE_PREVIEW.Tag = "LABEL_C_RANGEPREVIEW"
        Me.RANGE_PREVIEW.Text = "RANGE_PREVIEW"
        '
        'ScalingPreviewDatalayout
        '
        Me.ScalingPreviewDatalayout.ColumnCount = 4
        Me.ScalingPreviewDatalayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 31.41994!))
        Me.ScalingPreviewDatalayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.34743!))
        Me.ScalingPreviewDatalayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.14804!))
        Me.ScalingPreviewDatalayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.78248!))
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel18, 0, 3)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel16, 3, 1)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel12, 1, 2)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel11, 0, 2)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel36, 1, 1)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel35, 0, 1)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel9, 2, 1)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.Panel19, 1, 3)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.xdmin, 2, 2)
        Me.ScalingPreviewDatalayout.Controls.Add(Me.xdmax, 2, 3)
        Me.ScalingPreviewDatalayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScalingPreviewDatalayout.Location = New System.Drawing.Point(3, 16)
        Me.ScalingPreviewDatalayout.Name = "ScalingPreviewDatalayout"
        Me.ScalingPreviewDatalayout.RowCount = 4
        Me.ScalingPreviewDatalayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.ScalingPreviewDatalayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingPreviewDatalayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingPreviewDatalayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ScalingPreviewDatalayout.Size = New System.Drawing.Size(331, 74)
        Me.ScalingPreviewDatalayout.TabIndex = 0
        '
        'Panel18
        '
        Me.Panel18.Controls.Add(Me.LabeldBMax)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel18.Location = New System.Drawing.Point(0, 53)
        Me.Panel18.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(104, 20)
        Me.Panel18.TabIndex = 21
        '
        'LabeldBMax
        '
        Me.LabeldBMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabeldBMax.Location = New System.Drawing.Point(0, 0)
        Me.LabeldBMax.Name = "LabeldBMax"
        Me.LabeldBMax.Size = New System.Drawing.Size(104, 20)
        Me.LabeldBMax.TabIndex = 4
        Me.LabeldBMax.Tag = ""
        Me.LabeldBMax.Text = "-"
        Me.LabeldBMax.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.ScalingPreviewSigned)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel16.Location = New System.Drawing.Point(291, 5)
        Me.Panel16.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(40, 24)
        Me.Panel16.TabIndex = 18
        '
        'ScalingPreviewSigned
        '
        Me.ScalingPreviewSigned.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingPreviewSigned.Location = New System.Drawing.Point(0, 0)
        Me.ScalingPreviewSigned.Name = "ScalingPreviewSigned"
        Me.ScalingPreviewSigned.Size = New System.Drawing.Size(40, 24)
        Me.ScalingPreviewSigned.TabIndex = 1
        Me.ScalingPreviewSigned.UseVisualStyleBackColor = True
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.ScalingPreviewMin)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(104, 29)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(117, 24)
        Me.Panel12.TabIndex = 10
        '
        'ScalingPreviewMin
        '
        Me.ScalingPreviewMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingPreviewMin.Location = New System.Drawing.Point(0, 0)
        Me.ScalingPreviewMin.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingPreviewMin.Name = "ScalingPreviewMin"
        Me.ScalingPreviewMin.Size = New System.Drawing.Size(117, 20)
        Me.ScalingPreviewMin.TabIndex = 1
        Me.ScalingPreviewMin.TabStop = False
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.LabeldBMin)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel11.Location = New System.Drawing.Point(0, 29)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(104, 24)
        Me.Panel11.TabIndex = 9
        '
        'LabeldBMin
        '
        Me.LabeldBMin.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabeldBMin.Location = New System.Drawing.Point(0, 0)
        Me.LabeldBMin.Name = "LabeldBMin"
        Me.LabeldBMin.Size = New System.Drawing.Size(104, 20)
        Me.LabeldBMin.TabIndex = 4
        Me.LabeldBMin.Tag = ""
        Me.LabeldBMin.Text = "-"
        Me.LabeldBMin.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel36
        '
        Me.Panel36.Controls.Add(Me.ScalingPreviewBytesCombo)
        Me.Panel36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel36.Location = New System.Drawing.Point(104, 5)
        Me.Panel36.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel36.Name = "Panel36"
        Me.Panel36.Size = New System.Drawing.Size(117, 24)
        Me.Panel36.TabIndex = 0
        '
        'ScalingPreviewBytesCombo
        '
        Me.ScalingPreviewBytesCombo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingPreviewBytesCombo.FormattingEnabled = True
        Me.ScalingPreviewBytesCombo.Items.AddRange(New Object() {"1", "2"})
        Me.ScalingPreviewBytesCombo.Location = New System.Drawing.Point(0, 0)
        Me.ScalingPreviewBytesCombo.Name = "ScalingPreviewBytesCombo"
        Me.ScalingPreviewBytesCombo.Size = New System.Drawing.Size(117, 21)
        Me.ScalingPreviewBytesCombo.TabIndex = 0
        Me.ScalingPreviewBytesCombo.Text = "1"
        '
        'Panel35
        '
        Me.Panel35.Controls.Add(Me.Label10)
        Me.Panel35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel35.Location = New System.Drawing.Point(0, 5)
        Me.Panel35.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel35.Name = "Panel35"
        Me.Panel35.Size = New System.Drawing.Size(104, 24)
        Me.Panel35.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 24)
        Me.Label10.TabIndex = 2
        Me.Label10.Tag = "LABEL_C_RP_NBYTE"
        Me.Label10.Text = "BYTES"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Label16)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(221, 5)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(70, 24)
        Me.Panel9.TabIndex = 17
        '
        'Label16
        '
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label16.Location = New System.Drawing.Point(0, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(70, 24)
        Me.Label16.TabIndex = 4
        Me.Label16.Tag = "LABEL_C_RP_SIGNED"
        Me.Label16.Text = "SIGNED"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.ScalingPreviewMax)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel19.Location = New System.Drawing.Point(104, 53)
        Me.Panel19.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(117, 21)
        Me.Panel19.TabIndex = 20
        '
        'ScalingPreviewMax
        '
        Me.ScalingPreviewMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingPreviewMax.Location = New System.Drawing.Point(0, 0)
        Me.ScalingPreviewMax.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingPreviewMax.Name = "ScalingPreviewMax"
        Me.ScalingPreviewMax.Size = New System.Drawing.Size(117, 20)
        Me.ScalingPreviewMax.TabIndex = 1
        Me.ScalingPreviewMax.TabStop = False
        '
        'xdmin
        '
        Me.xdmin.AutoSize = True
        Me.xdmin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xdmin.Location = New System.Drawing.Point(224, 29)
        Me.xdmin.Name = "xdmin"
        Me.xdmin.Size = New System.Drawing.Size(64, 24)
        Me.xdmin.TabIndex = 22
        '
        'xdmax
        '
        Me.xdmax.AutoSize = True
        Me.xdmax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xdmax.Location = New System.Drawing.Point(224, 53)
        Me.xdmax.Name = "xdmax"
        Me.xdmax.Size = New System.Drawing.Size(64, 21)
        Me.xdmax.TabIndex = 23
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ScalingFormulaLayout)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(343, 109)
        Me.Panel2.TabIndex = 3
        '
        'ScalingFormulaLayout
        '
        Me.ScalingFormulaLayout.ColumnCount = 2
        Me.ScalingFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.ScalingFormulaLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel8, 1, 4)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel7, 0, 4)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel6, 1, 3)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel3, 0, 3)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel34, 1, 1)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel32, 0, 1)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel30, 1, 2)
        Me.ScalingFormulaLayout.Controls.Add(Me.Panel28, 0, 2)
        Me.ScalingFormulaLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScalingFormulaLayout.Location = New System.Drawing.Point(0, 0)
        Me.ScalingFormulaLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScalingFormulaLayout.Name = "ScalingFormulaLayout"
        Me.ScalingFormulaLayout.RowCount = 6
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScalingFormulaLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScalingFormulaLayout.Size = New System.Drawing.Size(343, 109)
        Me.ScalingFormulaLayout.TabIndex = 1
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.SCALING_O2)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(137, 77)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(206, 24)
        Me.Panel8.TabIndex = 7
        '
        'SCALING_O2
        '
        Me.SCALING_O2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_O2.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_O2.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_O2.Name = "SCALING_O2"
        Me.SCALING_O2.Size = New System.Drawing.Size(206, 20)
        Me.SCALING_O2.TabIndex = 0
        Me.SCALING_O2.Tag = "O2"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label19)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 77)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(137, 24)
        Me.Panel7.TabIndex = 6
        '
        'Label19
        '
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Location = New System.Drawing.Point(0, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(137, 24)
        Me.Label19.TabIndex = 1
        Me.Label19.Tag = "LABEL_X_O2"
        Me.Label19.Text = "O2"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.SCALING_G2)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(137, 53)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(206, 24)
        Me.Panel6.TabIndex = 5
        '
        'SCALING_G2
        '
        Me.SCALING_G2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_G2.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_G2.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_G2.Name = "SCALING_G2"
        Me.SCALING_G2.Size = New System.Drawing.Size(206, 20)
        Me.SCALING_G2.TabIndex = 0
        Me.SCALING_G2.Tag = "G2"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 53)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(137, 24)
        Me.Panel3.TabIndex = 4
        '
        'Label17
        '
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(0, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(137, 24)
        Me.Label17.TabIndex = 1
        Me.Label17.Tag = "LABEL_X_G2"
        Me.Label17.Text = "G2"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel34
        '
        Me.Panel34.Controls.Add(Me.SCALING_G1)
        Me.Panel34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel34.Location = New System.Drawing.Point(137, 5)
        Me.Panel34.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel34.Name = "Panel34"
        Me.Panel34.Size = New System.Drawing.Size(206, 24)
        Me.Panel34.TabIndex = 2
        '
        'SCALING_G1
        '
        Me.SCALING_G1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_G1.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_G1.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_G1.Name = "SCALING_G1"
        Me.SCALING_G1.Size = New System.Drawing.Size(206, 20)
        Me.SCALING_G1.TabIndex = 0
        Me.SCALING_G1.Tag = "G1"
        '
        'Panel32
        '
        Me.Panel32.Controls.Add(Me.Label13)
        Me.Panel32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel32.Location = New System.Drawing.Point(0, 5)
        Me.Panel32.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel32.Name = "Panel32"
        Me.Panel32.Size = New System.Drawing.Size(137, 24)
        Me.Panel32.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(0, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(137, 24)
        Me.Label13.TabIndex = 1
        Me.Label13.Tag = "LABEL_X_G1"
        Me.Label13.Text = "G1"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel30
        '
        Me.Panel30.Controls.Add(Me.SCALING_O1)
        Me.Panel30.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel30.Location = New System.Drawing.Point(137, 29)
        Me.Panel30.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel30.Name = "Panel30"
        Me.Panel30.Size = New System.Drawing.Size(206, 24)
        Me.Panel30.TabIndex = 0
        '
        'SCALING_O1
        '
        Me.SCALING_O1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SCALING_O1.Location = New System.Drawing.Point(0, 0)
        Me.SCALING_O1.Margin = New System.Windows.Forms.Padding(0)
        Me.SCALING_O1.Name = "SCALING_O1"
        Me.SCALING_O1.Size = New System.Drawing.Size(206, 20)
        Me.SCALING_O1.TabIndex = 0
        Me.SCALING_O1.Tag = "O1"
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.Label14)
        Me.Panel28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel28.Location = New System.Drawing.Point(0, 29)
        Me.Panel28.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(137, 24)
        Me.Panel28.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(0, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(137, 24)
        Me.Label14.TabIndex = 1
        Me.Label14.Tag = "LABEL_X_O1"
        Me.Label14.Text = "O1"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GeneralLayout
        '
        Me.GeneralLayout.ColumnCount = 1
        Me.GeneralLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GeneralLayout.Controls.Add(Me.ScalingFormulaPreviewLayout, 0, 0)
        Me.GeneralLayout.Controls.Add(Me.Panel1, 0, 2)
        Me.GeneralLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GeneralLayout.Location = New System.Drawing.Point(0, 0)
        Me.GeneralLayout.Name = "GeneralLayout"
        Me.GeneralLayout.RowCount = 3
        Me.GeneralLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.GeneralLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GeneralLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.GeneralLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.GeneralLayout.Size = New System.Drawing.Size(692, 466)
        Me.GeneralLayout.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._cmd_1)
        Me.Panel1.Controls.Add(Me._cmd_0)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 431)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(692, 35)
        Me.Panel1.TabIndex = 5
        '
        '_cmd_1
        '
        Me._cmd_1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cmd_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmd_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmd_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmd_1.Location = New System.Drawing.Point(604, 3)
        Me._cmd_1.Name = "_cmd_1"
        Me._cmd_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmd_1.Size = New System.Drawing.Size(85, 25)
        Me._cmd_1.TabIndex = 4
        Me._cmd_1.Tag = "CMD_CANCEL"
        Me._cmd_1.Text = "Annulla"
        Me._cmd_1.UseVisualStyleBackColor = False
        '
        '_cmd_0
        '
        Me._cmd_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cmd_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmd_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmd_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmd_0.Location = New System.Drawing.Point(513, 3)
        Me._cmd_0.Name = "_cmd_0"
        Me._cmd_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmd_0.Size = New System.Drawing.Size(85, 25)
        Me._cmd_0.TabIndex = 3
        Me._cmd_0.Tag = "CMD_OK"
        Me._cmd_0.Text = "Ok"
        Me._cmd_0.UseVisualStyleBackColor = False
        '
        'TimerChiusura
        '
        Me.TimerChiusura.Enabled = True
        Me.TimerChiusura.Interval = 250
        '
        'FrmScalingEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(692, 466)
        Me.Controls.Add(Me.GeneralLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(698, 494)
        Me.Name = "FrmScalingEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form2"
        Me.ScalingFormulaPreviewLayout.ResumeLayout(False)
        Me.RANGE_PREVIEW.ResumeLayout(False)
        Me.ScalingPreviewDatalayout.ResumeLayout(False)
        Me.ScalingPreviewDatalayout.PerformLayout()
        Me.Panel18.ResumeLayout(False)
        Me.Panel16.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel36.ResumeLayout(False)
        Me.Panel35.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel19.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ScalingFormulaLayout.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel34.ResumeLayout(False)
        Me.Panel34.PerformLayout()
        Me.Panel32.ResumeLayout(False)
        Me.Panel30.ResumeLayout(False)
        Me.Panel30.PerformLayout()
        Me.Panel28.ResumeLayout(False)
        Me.GeneralLayout.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ScalingFormulaPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RANGE_PREVIEW As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingPreviewDatalayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents ScalingPreviewSigned As System.Windows.Forms.CheckBox
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents ScalingPreviewMin As System.Windows.Forms.TextBox
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents LabeldBMin As System.Windows.Forms.Label
    Friend WithEvents Panel36 As System.Windows.Forms.Panel
    Friend WithEvents ScalingPreviewBytesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Panel35 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ScalingFormulaLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_O2 As System.Windows.Forms.TextBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_G2 As System.Windows.Forms.TextBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel34 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_G1 As System.Windows.Forms.TextBox
    Friend WithEvents Panel32 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel30 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_O1 As System.Windows.Forms.TextBox
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GeneralLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents LabeldBMax As System.Windows.Forms.Label
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents ScalingPreviewMax As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents _cmd_1 As System.Windows.Forms.Button
    Public WithEvents _cmd_0 As System.Windows.Forms.Button
    Friend WithEvents xdmin As System.Windows.Forms.Label
    Friend WithEvents xdmax As System.Windows.Forms.Label
    Friend WithEvents TimerChiusura As System.Windows.Forms.Timer
End Class
End Namespace
