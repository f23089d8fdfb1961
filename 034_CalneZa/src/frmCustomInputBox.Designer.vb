<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomInputBox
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
	Public WithEvents TestoMultiline As System.Windows.Forms.TextBox
	Public WithEvents _comandi_1 As System.Windows.Forms.Button
	Public WithEvents _comandi_0 As System.Windows.Forms.Button
	Public WithEvents Testo As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomInputBox))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.TestoMultiline = New System.Windows.Forms.TextBox()
		Me._comandi_1 = New System.Windows.Forms.Button()
		Me._comandi_0 = New System.Windows.Forms.Button()
		Me.Testo = New System.Windows.Forms.TextBox()
		Me.PromptLayout = New System.Windows.Forms.TableLayoutPanel()
		Me.MainLayout = New System.Windows.Forms.TableLayoutPanel()
		Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel()
		Me.TextSplitter = New System.Windows.Forms.SplitContainer()
		Me.MainLayout.SuspendLayout()
		Me.CommandLayout.SuspendLayout()
		CType(Me.TextSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TextSplitter.Panel1.SuspendLayout()
		Me.TextSplitter.Panel2.SuspendLayout()
		Me.TextSplitter.SuspendLayout()
		Me.SuspendLayout()
		'
		'TestoMultiline
		'
		Me.TestoMultiline.AcceptsReturn = True
		Me.TestoMultiline.BackColor = System.Drawing.SystemColors.Window
		Me.TestoMultiline.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TestoMultiline.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TestoMultiline.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TestoMultiline.Location = New System.Drawing.Point(0, 0)
		Me.TestoMultiline.MaxLength = 0
		Me.TestoMultiline.Multiline = True
		Me.TestoMultiline.Name = "TestoMultiline"
		Me.TestoMultiline.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TestoMultiline.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.TestoMultiline.Size = New System.Drawing.Size(96, 100)
		Me.TestoMultiline.TabIndex = 0
		'
		'_comandi_1
		'
		Me._comandi_1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._comandi_1.BackColor = System.Drawing.SystemColors.Control
		Me._comandi_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._comandi_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me._comandi_1.Location = New System.Drawing.Point(434, 7)
		Me._comandi_1.Name = "_comandi_1"
		Me._comandi_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._comandi_1.Size = New System.Drawing.Size(94, 26)
		Me._comandi_1.TabIndex = 2
		Me._comandi_1.Tag = "CMD1"
		Me._comandi_1.Text = "Cancel"
		Me._comandi_1.UseVisualStyleBackColor = False
		'
		'_comandi_0
		'
		Me._comandi_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me._comandi_0.BackColor = System.Drawing.SystemColors.Control
		Me._comandi_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._comandi_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._comandi_0.Location = New System.Drawing.Point(334, 7)
		Me._comandi_0.Name = "_comandi_0"
		Me._comandi_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._comandi_0.Size = New System.Drawing.Size(94, 26)
		Me._comandi_0.TabIndex = 1
		Me._comandi_0.Tag = "CMD0"
		Me._comandi_0.Text = "Ok"
		Me._comandi_0.UseVisualStyleBackColor = False
		'
		'Testo
		'
		Me.Testo.AcceptsReturn = True
		Me.Testo.BackColor = System.Drawing.SystemColors.Window
		Me.Testo.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Testo.Dock = System.Windows.Forms.DockStyle.Top
		Me.Testo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Testo.Location = New System.Drawing.Point(0, 0)
		Me.Testo.MaxLength = 0
		Me.Testo.Name = "Testo"
		Me.Testo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Testo.Size = New System.Drawing.Size(531, 20)
		Me.Testo.TabIndex = 0
		'
		'PromptLayout
		'
		Me.PromptLayout.ColumnCount = 1
		Me.PromptLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 471.0!))
		Me.PromptLayout.Dock = System.Windows.Forms.DockStyle.Top
		Me.PromptLayout.Location = New System.Drawing.Point(3, 3)
		Me.PromptLayout.Name = "PromptLayout"
		Me.PromptLayout.RowCount = 1
		Me.PromptLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.PromptLayout.Size = New System.Drawing.Size(531, 90)
		Me.PromptLayout.TabIndex = 3
		'
		'MainLayout
		'
		Me.MainLayout.ColumnCount = 1
		Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainLayout.Controls.Add(Me.CommandLayout, 0, 2)
		Me.MainLayout.Controls.Add(Me.PromptLayout, 0, 0)
		Me.MainLayout.Controls.Add(Me.TextSplitter, 0, 1)
		Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainLayout.Location = New System.Drawing.Point(0, 0)
		Me.MainLayout.Name = "MainLayout"
		Me.MainLayout.RowCount = 3
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
		Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
		Me.MainLayout.Size = New System.Drawing.Size(537, 304)
		Me.MainLayout.TabIndex = 4
		'
		'CommandLayout
		'
		Me.CommandLayout.ColumnCount = 3
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
		Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
		Me.CommandLayout.Controls.Add(Me._comandi_1, 2, 1)
		Me.CommandLayout.Controls.Add(Me._comandi_0, 1, 1)
		Me.CommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CommandLayout.Location = New System.Drawing.Point(3, 261)
		Me.CommandLayout.Name = "CommandLayout"
		Me.CommandLayout.RowCount = 3
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
		Me.CommandLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.CommandLayout.Size = New System.Drawing.Size(531, 40)
		Me.CommandLayout.TabIndex = 5
		'
		'TextSplitter
		'
		Me.TextSplitter.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TextSplitter.Location = New System.Drawing.Point(3, 221)
		Me.TextSplitter.Name = "TextSplitter"
		'
		'TextSplitter.Panel1
		'
		Me.TextSplitter.Panel1.Controls.Add(Me.Testo)
		'
		'TextSplitter.Panel2
		'
		Me.TextSplitter.Panel2.Controls.Add(Me.TestoMultiline)
		Me.TextSplitter.Panel2Collapsed = True
		Me.TextSplitter.Size = New System.Drawing.Size(531, 34)
		Me.TextSplitter.SplitterDistance = 155
		Me.TextSplitter.TabIndex = 4
		'
		'frmCustomInputBox
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(537, 304)
		Me.ControlBox = False
		Me.Controls.Add(Me.MainLayout)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		If GetType(frmCustomInputBox).Assembly.GetManifestResourceInfo(resources.BaseName & ".resources") IsNot Nothing Then Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmCustomInputBox"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Input Box"
		Me.TopMost = True
		Me.MainLayout.ResumeLayout(False)
		Me.CommandLayout.ResumeLayout(False)
		Me.TextSplitter.Panel1.ResumeLayout(False)
		Me.TextSplitter.Panel1.PerformLayout()
		Me.TextSplitter.Panel2.ResumeLayout(False)
		Me.TextSplitter.Panel2.PerformLayout()
		CType(Me.TextSplitter, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TextSplitter.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents PromptLayout As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents TextSplitter As System.Windows.Forms.SplitContainer
	Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
#End Region
End Class
