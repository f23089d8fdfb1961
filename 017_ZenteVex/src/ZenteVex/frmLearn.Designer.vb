Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLearn
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    Dim DataGridViewCellStyle33 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Dim DataGridViewCellStyle34 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Dim DataGridViewCellStyle35 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Dim DataGridViewCellStyle36 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
    Me.Info = New System.Windows.Forms.StatusStrip
    Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
    Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
    Me.ListaDevice = New AdvancedDataGridView.TreeGridView
    Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel
    Me._Testo_1 = New System.Windows.Forms.Label
    Me.TipoDiReset = New System.Windows.Forms.ComboBox
    Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.CMD1 = New System.Windows.Forms.Button
    Me.Panel2 = New System.Windows.Forms.Panel
    Me.ListaDestTab = New System.Windows.Forms.ComboBox
    Me.Panel5 = New System.Windows.Forms.Panel
    Me._Testo_3 = New System.Windows.Forms.Label
    Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel
    Me._Testo_2 = New System.Windows.Forms.Label
    Me.TipoDiRegolazione = New System.Windows.Forms.ComboBox
    Me.Panel3 = New System.Windows.Forms.Panel
    Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel
    Me.MinLabel_1 = New System.Windows.Forms.Label
    Me.MinCommand = New System.Windows.Forms.Button
    Me.MinSetAndConfirm = New System.Windows.Forms.Label
    Me.MaxLabel_2 = New System.Windows.Forms.Label
    Me.MaxSetAndConfirm = New System.Windows.Forms.Label
    Me.MaxCommand = New System.Windows.Forms.Button
    Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
    Me.TableLayoutPanel1.SuspendLayout()
    Me.Info.SuspendLayout()
    Me.TableLayoutPanel2.SuspendLayout()
    CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TableLayoutPanel3.SuspendLayout()
    Me.TableLayoutPanel4.SuspendLayout()
    Me.Panel1.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.Panel5.SuspendLayout()
    Me.TableLayoutPanel5.SuspendLayout()
    Me.Panel3.SuspendLayout()
    Me.TableLayoutPanel6.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
    Me.TableLayoutPanel1.ColumnCount = 1
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.Info, 0, 3)
    Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 1)
    Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel5, 0, 2)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.MinimumSize = New System.Drawing.Size(300, 400)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 4
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 99.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 128.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(500, 400)
    Me.TableLayoutPanel1.TabIndex = 17
    '
    'Info
    '
    Me.Info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
    Me.Info.Location = New System.Drawing.Point(1, 379)
    Me.Info.Name = "Info"
    Me.Info.ShowItemToolTips = True
    Me.Info.Size = New System.Drawing.Size(498, 20)
    Me.Info.SizingGrip = False
    Me.Info.TabIndex = 5
    Me.Info.Text = "StatusStrip1"
    '
    'ToolStripStatusLabel1
    '
    Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
    Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 15)
    '
    'TableLayoutPanel2
    '
    Me.TableLayoutPanel2.ColumnCount = 1
    Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel2.Controls.Add(Me.ListaDevice, 0, 0)
    Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel2.Location = New System.Drawing.Point(4, 4)
    Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
    Me.TableLayoutPanel2.RowCount = 1
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 142.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 142.0!))
    Me.TableLayoutPanel2.Size = New System.Drawing.Size(492, 142)
    Me.TableLayoutPanel2.TabIndex = 0
    '
    'ListaDevice
    '
    Me.ListaDevice.AllowUserToAddRows = False
    Me.ListaDevice.AllowUserToDeleteRows = False
    Me.ListaDevice.AllowUserToResizeRows = False
    DataGridViewCellStyle33.BackColor = System.Drawing.SystemColors.Window
    Me.ListaDevice.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle33
    Me.ListaDevice.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
    Me.ListaDevice.BackgroundColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle34.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle34.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    DataGridViewCellStyle34.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle34.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle34.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle34.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.ListaDevice.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle34
    Me.ListaDevice.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    DataGridViewCellStyle35.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle35.BackColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    DataGridViewCellStyle35.ForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle35.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle35.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle35.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
    Me.ListaDevice.DefaultCellStyle = DataGridViewCellStyle35
    Me.ListaDevice.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ListaDevice.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
    Me.ListaDevice.ImageList = Nothing
    Me.ListaDevice.Location = New System.Drawing.Point(3, 3)
    Me.ListaDevice.MultiSelect = False
    Me.ListaDevice.Name = "ListaDevice"
    DataGridViewCellStyle36.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle36.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    DataGridViewCellStyle36.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle36.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle36.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle36.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.ListaDevice.RowHeadersDefaultCellStyle = DataGridViewCellStyle36
    Me.ListaDevice.RowHeadersVisible = False
    Me.ListaDevice.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.ListaDevice.Size = New System.Drawing.Size(486, 136)
    Me.ListaDevice.StandardTab = True
    Me.ListaDevice.TabIndex = 9
    '
    'TableLayoutPanel3
    '
    Me.TableLayoutPanel3.ColumnCount = 1
    Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel3.Controls.Add(Me._Testo_1, 0, 0)
    Me.TableLayoutPanel3.Controls.Add(Me.TipoDiReset, 0, 1)
    Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel4, 0, 2)
    Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel3.Location = New System.Drawing.Point(4, 153)
    Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
    Me.TableLayoutPanel3.RowCount = 3
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
    Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
    Me.TableLayoutPanel3.Size = New System.Drawing.Size(492, 93)
    Me.TableLayoutPanel3.TabIndex = 1
    '
    '_Testo_1
    '
    Me._Testo_1.AutoSize = True
    Me._Testo_1.BackColor = System.Drawing.SystemColors.Control
    Me._Testo_1.Cursor = System.Windows.Forms.Cursors.Default
    Me._Testo_1.Dock = System.Windows.Forms.DockStyle.Fill
    Me._Testo_1.ForeColor = System.Drawing.SystemColors.ControlText
    Me._Testo_1.Location = New System.Drawing.Point(3, 0)
    Me._Testo_1.Name = "_Testo_1"
    Me._Testo_1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._Testo_1.Size = New System.Drawing.Size(486, 17)
    Me._Testo_1.TabIndex = 9
    Me._Testo_1.Tag = "TXT1"
    Me._Testo_1.Text = "TXT1"
    '
    'TipoDiReset
    '
    Me.TipoDiReset.BackColor = System.Drawing.SystemColors.Window
    Me.TipoDiReset.Cursor = System.Windows.Forms.Cursors.Default
    Me.TipoDiReset.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TipoDiReset.Enabled = False
    Me.TipoDiReset.ForeColor = System.Drawing.SystemColors.WindowText
    Me.TipoDiReset.Location = New System.Drawing.Point(3, 20)
    Me.TipoDiReset.Name = "TipoDiReset"
    Me.TipoDiReset.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.TipoDiReset.Size = New System.Drawing.Size(486, 21)
    Me.TipoDiReset.TabIndex = 2
    '
    'TableLayoutPanel4
    '
    Me.TableLayoutPanel4.ColumnCount = 3
    Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
    Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 105.0!))
    Me.TableLayoutPanel4.Controls.Add(Me.Panel1, 2, 0)
    Me.TableLayoutPanel4.Controls.Add(Me.Panel2, 1, 0)
    Me.TableLayoutPanel4.Controls.Add(Me.Panel5, 0, 0)
    Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 47)
    Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
    Me.TableLayoutPanel4.RowCount = 1
    Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel4.Size = New System.Drawing.Size(486, 43)
    Me.TableLayoutPanel4.TabIndex = 10
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.CMD1)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel1.Location = New System.Drawing.Point(384, 3)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(99, 37)
    Me.Panel1.TabIndex = 0
    '
    'CMD1
    '
    Me.CMD1.Location = New System.Drawing.Point(0, 6)
    Me.CMD1.Name = "CMD1"
    Me.CMD1.Size = New System.Drawing.Size(99, 28)
    Me.CMD1.TabIndex = 4
    Me.CMD1.Tag = "CMD1"
    Me.CMD1.Text = "CMD1"
    Me.CMD1.UseVisualStyleBackColor = True
    '
    'Panel2
    '
    Me.Panel2.Controls.Add(Me.ListaDestTab)
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel2.Location = New System.Drawing.Point(304, 3)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(74, 37)
    Me.Panel2.TabIndex = 1
    '
    'ListaDestTab
    '
    Me.ListaDestTab.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ListaDestTab.BackColor = System.Drawing.SystemColors.Window
    Me.ListaDestTab.Cursor = System.Windows.Forms.Cursors.Default
    Me.ListaDestTab.Enabled = False
    Me.ListaDestTab.ForeColor = System.Drawing.SystemColors.WindowText
    Me.ListaDestTab.Location = New System.Drawing.Point(3, 9)
    Me.ListaDestTab.Name = "ListaDestTab"
    Me.ListaDestTab.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ListaDestTab.Size = New System.Drawing.Size(68, 21)
    Me.ListaDestTab.TabIndex = 3
    '
    'Panel5
    '
    Me.Panel5.Controls.Add(Me._Testo_3)
    Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel5.Location = New System.Drawing.Point(3, 3)
    Me.Panel5.Name = "Panel5"
    Me.Panel5.Size = New System.Drawing.Size(295, 37)
    Me.Panel5.TabIndex = 2
    '
    '_Testo_3
    '
    Me._Testo_3.BackColor = System.Drawing.SystemColors.Control
    Me._Testo_3.Cursor = System.Windows.Forms.Cursors.Default
    Me._Testo_3.Dock = System.Windows.Forms.DockStyle.Fill
    Me._Testo_3.ForeColor = System.Drawing.SystemColors.ControlText
    Me._Testo_3.Location = New System.Drawing.Point(0, 0)
    Me._Testo_3.Name = "_Testo_3"
    Me._Testo_3.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._Testo_3.Size = New System.Drawing.Size(295, 37)
    Me._Testo_3.TabIndex = 11
    Me._Testo_3.Tag = "TXT3"
    Me._Testo_3.Text = "TXT3"
    Me._Testo_3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TableLayoutPanel5
    '
    Me.TableLayoutPanel5.ColumnCount = 1
    Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel5.Controls.Add(Me._Testo_2, 0, 0)
    Me.TableLayoutPanel5.Controls.Add(Me.TipoDiRegolazione, 0, 1)
    Me.TableLayoutPanel5.Controls.Add(Me.Panel3, 0, 2)
    Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel5.Location = New System.Drawing.Point(4, 253)
    Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
    Me.TableLayoutPanel5.RowCount = 3
    Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
    Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
    Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
    Me.TableLayoutPanel5.Size = New System.Drawing.Size(492, 122)
    Me.TableLayoutPanel5.TabIndex = 2
    '
    '_Testo_2
    '
    Me._Testo_2.AutoSize = True
    Me._Testo_2.BackColor = System.Drawing.SystemColors.Control
    Me._Testo_2.Cursor = System.Windows.Forms.Cursors.Default
    Me._Testo_2.Dock = System.Windows.Forms.DockStyle.Fill
    Me._Testo_2.ForeColor = System.Drawing.SystemColors.ControlText
    Me._Testo_2.Location = New System.Drawing.Point(3, 0)
    Me._Testo_2.Name = "_Testo_2"
    Me._Testo_2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._Testo_2.Size = New System.Drawing.Size(486, 17)
    Me._Testo_2.TabIndex = 10
    Me._Testo_2.Tag = "TXT2"
    Me._Testo_2.Text = "TXT2"
    '
    'TipoDiRegolazione
    '
    Me.TipoDiRegolazione.BackColor = System.Drawing.SystemColors.Window
    Me.TipoDiRegolazione.Cursor = System.Windows.Forms.Cursors.Default
    Me.TipoDiRegolazione.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TipoDiRegolazione.Enabled = False
    Me.TipoDiRegolazione.ForeColor = System.Drawing.SystemColors.WindowText
    Me.TipoDiRegolazione.Location = New System.Drawing.Point(3, 20)
    Me.TipoDiRegolazione.Name = "TipoDiRegolazione"
    Me.TipoDiRegolazione.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.TipoDiRegolazione.Size = New System.Drawing.Size(486, 21)
    Me.TipoDiRegolazione.TabIndex = 5
    '
    'Panel3
    '
    Me.Panel3.Controls.Add(Me.TableLayoutPanel6)
    Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel3.Location = New System.Drawing.Point(3, 46)
    Me.Panel3.Name = "Panel3"
    Me.Panel3.Size = New System.Drawing.Size(486, 73)
    Me.Panel3.TabIndex = 11
    '
    'TableLayoutPanel6
    '
    Me.TableLayoutPanel6.ColumnCount = 3
    Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
    Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 105.0!))
    Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
    Me.TableLayoutPanel6.Controls.Add(Me.MinLabel_1, 0, 0)
    Me.TableLayoutPanel6.Controls.Add(Me.MinCommand, 2, 0)
    Me.TableLayoutPanel6.Controls.Add(Me.MinSetAndConfirm, 1, 0)
    Me.TableLayoutPanel6.Controls.Add(Me.MaxLabel_2, 0, 1)
    Me.TableLayoutPanel6.Controls.Add(Me.MaxSetAndConfirm, 1, 1)
    Me.TableLayoutPanel6.Controls.Add(Me.MaxCommand, 2, 1)
    Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
    Me.TableLayoutPanel6.RowCount = 2
    Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel6.Size = New System.Drawing.Size(486, 73)
    Me.TableLayoutPanel6.TabIndex = 16
    '
    'MinLabel_1
    '
    Me.MinLabel_1.AutoSize = True
    Me.MinLabel_1.BackColor = System.Drawing.SystemColors.Control
    Me.MinLabel_1.Cursor = System.Windows.Forms.Cursors.Default
    Me.MinLabel_1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MinLabel_1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.MinLabel_1.Location = New System.Drawing.Point(3, 0)
    Me.MinLabel_1.Name = "MinLabel_1"
    Me.MinLabel_1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.MinLabel_1.Size = New System.Drawing.Size(94, 36)
    Me.MinLabel_1.TabIndex = 13
    Me.MinLabel_1.Text = "1"
    Me.MinLabel_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'MinCommand
    '
    Me.MinCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MinCommand.Location = New System.Drawing.Point(384, 4)
    Me.MinCommand.Name = "MinCommand"
    Me.MinCommand.Size = New System.Drawing.Size(99, 28)
    Me.MinCommand.TabIndex = 6
    Me.MinCommand.Tag = "CMD2"
    Me.MinCommand.Text = "CMD2"
    Me.MinCommand.UseVisualStyleBackColor = True
    '
    'MinSetAndConfirm
    '
    Me.MinSetAndConfirm.AutoSize = True
    Me.MinSetAndConfirm.BackColor = System.Drawing.SystemColors.Control
    Me.MinSetAndConfirm.Cursor = System.Windows.Forms.Cursors.Default
    Me.MinSetAndConfirm.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MinSetAndConfirm.ForeColor = System.Drawing.SystemColors.ControlText
    Me.MinSetAndConfirm.Location = New System.Drawing.Point(103, 0)
    Me.MinSetAndConfirm.Name = "MinSetAndConfirm"
    Me.MinSetAndConfirm.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.MinSetAndConfirm.Size = New System.Drawing.Size(275, 36)
    Me.MinSetAndConfirm.TabIndex = 14
    Me.MinSetAndConfirm.Tag = "TXT4"
    Me.MinSetAndConfirm.Text = "TXT4"
    Me.MinSetAndConfirm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'MaxLabel_2
    '
    Me.MaxLabel_2.AutoSize = True
    Me.MaxLabel_2.BackColor = System.Drawing.SystemColors.Control
    Me.MaxLabel_2.Cursor = System.Windows.Forms.Cursors.Default
    Me.MaxLabel_2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MaxLabel_2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.MaxLabel_2.Location = New System.Drawing.Point(3, 36)
    Me.MaxLabel_2.Name = "MaxLabel_2"
    Me.MaxLabel_2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.MaxLabel_2.Size = New System.Drawing.Size(94, 37)
    Me.MaxLabel_2.TabIndex = 12
    Me.MaxLabel_2.Text = "2"
    Me.MaxLabel_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'MaxSetAndConfirm
    '
    Me.MaxSetAndConfirm.AutoSize = True
    Me.MaxSetAndConfirm.BackColor = System.Drawing.SystemColors.Control
    Me.MaxSetAndConfirm.Cursor = System.Windows.Forms.Cursors.Default
    Me.MaxSetAndConfirm.Dock = System.Windows.Forms.DockStyle.Fill
    Me.MaxSetAndConfirm.ForeColor = System.Drawing.SystemColors.ControlText
    Me.MaxSetAndConfirm.Location = New System.Drawing.Point(103, 36)
    Me.MaxSetAndConfirm.Name = "MaxSetAndConfirm"
    Me.MaxSetAndConfirm.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.MaxSetAndConfirm.Size = New System.Drawing.Size(275, 37)
    Me.MaxSetAndConfirm.TabIndex = 15
    Me.MaxSetAndConfirm.Tag = "TXT5"
    Me.MaxSetAndConfirm.Text = "TXT5"
    Me.MaxSetAndConfirm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'MaxCommand
    '
    Me.MaxCommand.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MaxCommand.Location = New System.Drawing.Point(384, 40)
    Me.MaxCommand.Name = "MaxCommand"
    Me.MaxCommand.Size = New System.Drawing.Size(99, 28)
    Me.MaxCommand.TabIndex = 7
    Me.MaxCommand.Tag = "CMD3"
    Me.MaxCommand.Text = "CMD3"
    Me.MaxCommand.UseVisualStyleBackColor = True
    '
    'MyTimer
    '
    Me.MyTimer.Interval = 2500
    '
    'frmLearn
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.Name = "frmLearn"
    Me.Size = New System.Drawing.Size(500, 400)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    Me.Info.ResumeLayout(False)
    Me.Info.PerformLayout()
    Me.TableLayoutPanel2.ResumeLayout(False)
    CType(Me.ListaDevice, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TableLayoutPanel3.ResumeLayout(False)
    Me.TableLayoutPanel3.PerformLayout()
    Me.TableLayoutPanel4.ResumeLayout(False)
    Me.Panel1.ResumeLayout(False)
    Me.Panel2.ResumeLayout(False)
    Me.Panel5.ResumeLayout(False)
    Me.TableLayoutPanel5.ResumeLayout(False)
    Me.TableLayoutPanel5.PerformLayout()
    Me.Panel3.ResumeLayout(False)
    Me.TableLayoutPanel6.ResumeLayout(False)
    Me.TableLayoutPanel6.PerformLayout()
    Me.ResumeLayout(False)

End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents _Testo_1 As System.Windows.Forms.Label
    Public WithEvents TipoDiReset As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD1 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents ListaDestTab As System.Windows.Forms.ComboBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Public WithEvents _Testo_3 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents _Testo_2 As System.Windows.Forms.Label
    Public WithEvents TipoDiRegolazione As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MaxCommand As System.Windows.Forms.Button
    Friend WithEvents MinCommand As System.Windows.Forms.Button
    Public WithEvents MinSetAndConfirm As System.Windows.Forms.Label
    Public WithEvents MaxLabel_2 As System.Windows.Forms.Label
    Public WithEvents MinLabel_1 As System.Windows.Forms.Label
    Public WithEvents MaxSetAndConfirm As System.Windows.Forms.Label
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
