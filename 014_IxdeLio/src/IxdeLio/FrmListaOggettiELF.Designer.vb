Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmListaOggettiELF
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _cmd_1 As System.Windows.Forms.Button
    Public WithEvents _cmd_0 As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmListaOggettiELF))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._cmd_1 = New System.Windows.Forms.Button
        Me._cmd_0 = New System.Windows.Forms.Button
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Fondo = New System.Windows.Forms.TableLayoutPanel
        Me.ContenitoreQelementi = New System.Windows.Forms.TableLayoutPanel
        Me.MOQ = New System.Windows.Forms.Label
        Me.LabelMOQ = New System.Windows.Forms.Label
        Me.AOQ = New System.Windows.Forms.Label
        Me.LabelTQ = New System.Windows.Forms.Label
        Me.Opzioni = New System.Windows.Forms.TableLayoutPanel
        Me.ALLVALUES = New System.Windows.Forms.CheckBox
        Me.ShowAllExistingItems = New System.Windows.Forms.CheckBox
        Me.StructuredVariablesAsArrays = New System.Windows.Forms.CheckBox
        Me.staticVariables = New System.Windows.Forms.CheckBox
        Me.Comandi = New System.Windows.Forms.TableLayoutPanel
        Me.valori_discreti = New System.Windows.Forms.DataGridView
        Me.MyBar = New DevComponents.DotNetBar.Bar
        Me.Searchimage = New DevComponents.DotNetBar.LabelItem
        Me.ricercato = New DevComponents.DotNetBar.TextBoxItem
        Me.TimerChiusura = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Fondo.SuspendLayout()
        Me.ContenitoreQelementi.SuspendLayout()
        Me.Opzioni.SuspendLayout()
        Me.Comandi.SuspendLayout()
        CType(Me.valori_discreti, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_cmd_1
        '
        Me._cmd_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmd_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmd_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmd_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmd_1.Location = New System.Drawing.Point(573, 3)
        Me._cmd_1.Name = "_cmd_1"
        Me._cmd_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmd_1.Size = New System.Drawing.Size(100, 30)
        Me._cmd_1.TabIndex = 1
        Me._cmd_1.Tag = "CMD1"
        Me._cmd_1.Text = "Annulla"
        Me._cmd_1.UseVisualStyleBackColor = False
        '
        '_cmd_0
        '
        Me._cmd_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmd_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmd_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmd_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmd_0.Location = New System.Drawing.Point(467, 3)
        Me._cmd_0.Name = "_cmd_0"
        Me._cmd_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmd_0.Size = New System.Drawing.Size(100, 30)
        Me._cmd_0.TabIndex = 0
        Me._cmd_0.Tag = "CMD0"
        Me._cmd_0.Text = "Ok"
        Me._cmd_0.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.valori_discreti, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.MyBar, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(684, 462)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Fondo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 345)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(678, 114)
        Me.Panel1.TabIndex = 0
        '
        'Fondo
        '
        Me.Fondo.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.Fondo.ColumnCount = 1
        Me.Fondo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Fondo.Controls.Add(Me.ContenitoreQelementi, 0, 0)
        Me.Fondo.Controls.Add(Me.Opzioni, 0, 1)
        Me.Fondo.Controls.Add(Me.Comandi, 0, 2)
        Me.Fondo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Fondo.Location = New System.Drawing.Point(0, 0)
        Me.Fondo.Name = "Fondo"
        Me.Fondo.RowCount = 3
        Me.Fondo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.Fondo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Fondo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.Fondo.Size = New System.Drawing.Size(678, 114)
        Me.Fondo.TabIndex = 0
        '
        'ContenitoreQelementi
        '
        Me.ContenitoreQelementi.ColumnCount = 4
        Me.ContenitoreQelementi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ContenitoreQelementi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ContenitoreQelementi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ContenitoreQelementi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ContenitoreQelementi.Controls.Add(Me.MOQ, 3, 0)
        Me.ContenitoreQelementi.Controls.Add(Me.LabelMOQ, 2, 0)
        Me.ContenitoreQelementi.Controls.Add(Me.AOQ, 1, 0)
        Me.ContenitoreQelementi.Controls.Add(Me.LabelTQ, 0, 0)
        Me.ContenitoreQelementi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContenitoreQelementi.Location = New System.Drawing.Point(4, 4)
        Me.ContenitoreQelementi.Name = "ContenitoreQelementi"
        Me.ContenitoreQelementi.RowCount = 1
        Me.ContenitoreQelementi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContenitoreQelementi.Size = New System.Drawing.Size(670, 30)
        Me.ContenitoreQelementi.TabIndex = 4
        '
        'MOQ
        '
        Me.MOQ.AutoSize = True
        Me.MOQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MOQ.Location = New System.Drawing.Point(539, 0)
        Me.MOQ.Name = "MOQ"
        Me.MOQ.Size = New System.Drawing.Size(128, 30)
        Me.MOQ.TabIndex = 3
        Me.MOQ.Tag = ""
        Me.MOQ.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelMOQ
        '
        Me.LabelMOQ.AutoSize = True
        Me.LabelMOQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelMOQ.Location = New System.Drawing.Point(338, 0)
        Me.LabelMOQ.Name = "LabelMOQ"
        Me.LabelMOQ.Size = New System.Drawing.Size(195, 30)
        Me.LabelMOQ.TabIndex = 2
        Me.LabelMOQ.Tag = "MOQ"
        Me.LabelMOQ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AOQ
        '
        Me.AOQ.AutoSize = True
        Me.AOQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AOQ.Location = New System.Drawing.Point(204, 0)
        Me.AOQ.Name = "AOQ"
        Me.AOQ.Size = New System.Drawing.Size(128, 30)
        Me.AOQ.TabIndex = 1
        Me.AOQ.Tag = ""
        Me.AOQ.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelTQ
        '
        Me.LabelTQ.AutoSize = True
        Me.LabelTQ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTQ.Location = New System.Drawing.Point(3, 0)
        Me.LabelTQ.Name = "LabelTQ"
        Me.LabelTQ.Size = New System.Drawing.Size(195, 30)
        Me.LabelTQ.TabIndex = 0
        Me.LabelTQ.Tag = "AOQ"
        Me.LabelTQ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Opzioni
        '
        Me.Opzioni.ColumnCount = 4
        Me.Opzioni.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.Opzioni.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.Opzioni.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 0.0!))
        Me.Opzioni.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Opzioni.Controls.Add(Me.ALLVALUES, 0, 0)
        Me.Opzioni.Controls.Add(Me.ShowAllExistingItems, 3, 0)
        Me.Opzioni.Controls.Add(Me.StructuredVariablesAsArrays, 2, 0)
        Me.Opzioni.Controls.Add(Me.staticVariables, 1, 0)
        Me.Opzioni.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Opzioni.Location = New System.Drawing.Point(1, 38)
        Me.Opzioni.Margin = New System.Windows.Forms.Padding(0)
        Me.Opzioni.Name = "Opzioni"
        Me.Opzioni.RowCount = 1
        Me.Opzioni.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Opzioni.Size = New System.Drawing.Size(676, 38)
        Me.Opzioni.TabIndex = 5
        '
        'ALLVALUES
        '
        Me.ALLVALUES.AutoSize = True
        Me.ALLVALUES.Location = New System.Drawing.Point(3, 3)
        Me.ALLVALUES.Name = "ALLVALUES"
        Me.ALLVALUES.Size = New System.Drawing.Size(40, 17)
        Me.ALLVALUES.TabIndex = 2
        Me.ALLVALUES.Tag = "ALLVALUES"
        Me.ALLVALUES.Text = "AV"
        Me.ALLVALUES.UseVisualStyleBackColor = True
        '
        'ShowAllExistingItems
        '
        Me.ShowAllExistingItems.AutoSize = True
        Me.ShowAllExistingItems.Location = New System.Drawing.Point(341, 3)
        Me.ShowAllExistingItems.Name = "ShowAllExistingItems"
        Me.ShowAllExistingItems.Size = New System.Drawing.Size(125, 17)
        Me.ShowAllExistingItems.TabIndex = 3
        Me.ShowAllExistingItems.Tag = "ShowAllExistingItems"
        Me.ShowAllExistingItems.Text = "ShowAllExistingItems"
        Me.ShowAllExistingItems.UseVisualStyleBackColor = True
        '
        'StructuredVariablesAsArrays
        '
        Me.StructuredVariablesAsArrays.AutoSize = True
        Me.StructuredVariablesAsArrays.Location = New System.Drawing.Point(341, 3)
        Me.StructuredVariablesAsArrays.Name = "StructuredVariablesAsArrays"
        Me.StructuredVariablesAsArrays.Size = New System.Drawing.Size(1, 17)
        Me.StructuredVariablesAsArrays.TabIndex = 5
        Me.StructuredVariablesAsArrays.Tag = "STRUCTUREDVARIABLESASARRAYS"
        Me.StructuredVariablesAsArrays.Text = "Show structured variables as arrays"
        Me.StructuredVariablesAsArrays.UseVisualStyleBackColor = True
        Me.StructuredVariablesAsArrays.Visible = False
        '
        'staticVariables
        '
        Me.staticVariables.AutoSize = True
        Me.staticVariables.Location = New System.Drawing.Point(172, 3)
        Me.staticVariables.Name = "staticVariables"
        Me.staticVariables.Size = New System.Drawing.Size(40, 17)
        Me.staticVariables.TabIndex = 4
        Me.staticVariables.Tag = "STATICVARIABLES"
        Me.staticVariables.Text = "SV"
        Me.staticVariables.UseVisualStyleBackColor = True
        '
        'Comandi
        '
        Me.Comandi.ColumnCount = 3
        Me.Comandi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Comandi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.Comandi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.Comandi.Controls.Add(Me._cmd_0, 1, 0)
        Me.Comandi.Controls.Add(Me._cmd_1, 2, 0)
        Me.Comandi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Comandi.Location = New System.Drawing.Point(1, 77)
        Me.Comandi.Margin = New System.Windows.Forms.Padding(0)
        Me.Comandi.Name = "Comandi"
        Me.Comandi.RowCount = 1
        Me.Comandi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Comandi.Size = New System.Drawing.Size(676, 36)
        Me.Comandi.TabIndex = 6
        '
        'valori_discreti
        '
        Me.valori_discreti.AllowUserToAddRows = False
        Me.valori_discreti.AllowUserToDeleteRows = False
        Me.valori_discreti.AllowUserToOrderColumns = True
        Me.valori_discreti.AllowUserToResizeRows = False
        Me.valori_discreti.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.valori_discreti.BackgroundColor = System.Drawing.Color.White
        Me.valori_discreti.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.valori_discreti.DefaultCellStyle = DataGridViewCellStyle2
        Me.valori_discreti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.valori_discreti.Location = New System.Drawing.Point(3, 34)
        Me.valori_discreti.MultiSelect = False
        Me.valori_discreti.Name = "valori_discreti"
        Me.valori_discreti.ReadOnly = True
        Me.valori_discreti.RowHeadersVisible = False
        Me.valori_discreti.RowTemplate.Height = 17
        Me.valori_discreti.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.valori_discreti.Size = New System.Drawing.Size(678, 305)
        Me.valori_discreti.StandardTab = True
        Me.valori_discreti.TabIndex = 1
        '
        'MyBar
        '
        Me.MyBar.AntiAlias = True
        Me.MyBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyBar.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.MyBar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MyBar.IsMaximized = False
        Me.MyBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Searchimage, Me.ricercato})
        Me.MyBar.Location = New System.Drawing.Point(3, 3)
        Me.MyBar.Name = "MyBar"
        Me.MyBar.Size = New System.Drawing.Size(678, 24)
        Me.MyBar.Stretch = True
        Me.MyBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.MyBar.TabIndex = 2
        Me.MyBar.TabStop = False
        '
        'Searchimage
        '
        Me.Searchimage.Image = My.Resources.Resources.find_1196_16
        Me.Searchimage.Name = "Searchimage"
        '
        'ricercato
        '
        Me.ricercato.Name = "ricercato"
        Me.ricercato.TextBoxWidth = 400
        Me.ricercato.WatermarkColor = System.Drawing.SystemColors.GrayText
        '
        'TimerChiusura
        '
        Me.TimerChiusura.Enabled = True
        Me.TimerChiusura.Interval = 250
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'FrmListaOggettiELF
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(684, 462)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        If GetType(FrmListaOggettiELF).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(1, 1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(700, 500)
        Me.Name = "FrmListaOggettiELF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Fondo.ResumeLayout(False)
        Me.ContenitoreQelementi.ResumeLayout(False)
        Me.ContenitoreQelementi.PerformLayout()
        Me.Opzioni.ResumeLayout(False)
        Me.Opzioni.PerformLayout()
        Me.Comandi.ResumeLayout(False)
        CType(Me.valori_discreti, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents valori_discreti As System.Windows.Forms.DataGridView
    Friend WithEvents ALLVALUES As System.Windows.Forms.CheckBox
    Friend WithEvents ContenitoreQelementi As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MOQ As System.Windows.Forms.Label
    Friend WithEvents LabelMOQ As System.Windows.Forms.Label
    Friend WithEvents AOQ As System.Windows.Forms.Label
    Friend WithEvents LabelTQ As System.Windows.Forms.Label
    Friend WithEvents ShowAllExistingItems As System.Windows.Forms.CheckBox
    Friend WithEvents Fondo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Opzioni As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Comandi As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents staticVariables As System.Windows.Forms.CheckBox
    Friend WithEvents TimerChiusura As System.Windows.Forms.Timer
    Friend WithEvents MyBar As DevComponents.DotNetBar.Bar
    Friend WithEvents Searchimage As DevComponents.DotNetBar.LabelItem
    Friend WithEvents ricercato As DevComponents.DotNetBar.TextBoxItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents StructuredVariablesAsArrays As System.Windows.Forms.CheckBox
#End Region
End Class
End Namespace
