<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddressSpace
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
    Public WithEvents _comandi_1 As System.Windows.Forms.Button
    Public WithEvents _comandi_0 As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddressSpace))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._comandi_1 = New System.Windows.Forms.Button
        Me._comandi_0 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.bit32 = New System.Windows.Forms.RadioButton
        Me.bit24 = New System.Windows.Forms.RadioButton
        Me.bit16 = New System.Windows.Forms.RadioButton
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_comandi_1
        '
        Me._comandi_1.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_1.Location = New System.Drawing.Point(251, 141)
        Me._comandi_1.Name = "_comandi_1"
        Me._comandi_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_1.Size = New System.Drawing.Size(89, 32)
        Me._comandi_1.TabIndex = 1
        Me._comandi_1.Tag = "BUTTON_CANCEL"
        Me._comandi_1.Text = "CANC"
        Me._comandi_1.UseVisualStyleBackColor = False
        '
        '_comandi_0
        '
        Me._comandi_0.BackColor = System.Drawing.SystemColors.Control
        Me._comandi_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._comandi_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._comandi_0.Location = New System.Drawing.Point(156, 141)
        Me._comandi_0.Name = "_comandi_0"
        Me._comandi_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._comandi_0.Size = New System.Drawing.Size(89, 32)
        Me._comandi_0.TabIndex = 0
        Me._comandi_0.Tag = "BUTTON_OK"
        Me._comandi_0.Text = "OK"
        Me._comandi_0.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(337, 131)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'bit32
        '
        Me.bit32.AutoSize = True
        Me.bit32.Enabled = False
        Me.bit32.Location = New System.Drawing.Point(3, 75)
        Me.bit32.Name = "bit32"
        Me.bit32.Size = New System.Drawing.Size(48, 17)
        Me.bit32.TabIndex = 2
        Me.bit32.TabStop = True
        Me.bit32.Tag = "TXT_32BIT"
        Me.bit32.Text = "bit32"
        Me.bit32.UseVisualStyleBackColor = True
        '
        'bit24
        '
        Me.bit24.AutoSize = True
        Me.bit24.Enabled = False
        Me.bit24.Location = New System.Drawing.Point(3, 39)
        Me.bit24.Name = "bit24"
        Me.bit24.Size = New System.Drawing.Size(48, 17)
        Me.bit24.TabIndex = 1
        Me.bit24.TabStop = True
        Me.bit24.Tag = "TXT_24BIT"
        Me.bit24.Text = "bit24"
        Me.bit24.UseVisualStyleBackColor = True
        '
        'bit16
        '
        Me.bit16.AutoSize = True
        Me.bit16.Enabled = False
        Me.bit16.Location = New System.Drawing.Point(3, 3)
        Me.bit16.Name = "bit16"
        Me.bit16.Size = New System.Drawing.Size(48, 17)
        Me.bit16.TabIndex = 0
        Me.bit16.TabStop = True
        Me.bit16.Tag = "TXT_16BIT"
        Me.bit16.Text = "bit16"
        Me.bit16.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.bit16, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.bit32, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.bit24, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 14)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(325, 111)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'frmAddressSpace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(345, 194)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._comandi_1)
        Me.Controls.Add(Me._comandi_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        If GetType(frmAddressSpace).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddressSpace"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "address space"
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents bit32 As System.Windows.Forms.RadioButton
    Friend WithEvents bit24 As System.Windows.Forms.RadioButton
    Friend WithEvents bit16 As System.Windows.Forms.RadioButton
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
#End Region
End Class
