Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSamplingValueList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSamplingValueList))
        Me.SamplingValueList = New DBDataGridView()
        Me.VariableName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Interval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.SamplingValueList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SamplingValueList
        '
        Me.SamplingValueList.AllowUserToAddRows = False
        Me.SamplingValueList.AllowUserToDeleteRows = False
        Me.SamplingValueList.AllowUserToResizeColumns = False
        Me.SamplingValueList.AllowUserToResizeRows = False
        Me.SamplingValueList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SamplingValueList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SamplingValueList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VariableName, Me.Interval})
        Me.SamplingValueList.Location = New System.Drawing.Point(13, 12)
        Me.SamplingValueList.Name = "SamplingValueList"
        Me.SamplingValueList.ReadOnly = True
        Me.SamplingValueList.RowHeadersVisible = False
        Me.SamplingValueList.Size = New System.Drawing.Size(574, 408)
        Me.SamplingValueList.TabIndex = 0
        '
        'VariableName
        '
        Me.VariableName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.VariableName.HeaderText = "n"
        Me.VariableName.Name = "VariableName"
        Me.VariableName.ReadOnly = True
        Me.VariableName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Interval
        '
        Me.Interval.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Interval.HeaderText = "i"
        Me.Interval.Name = "Interval"
        Me.Interval.ReadOnly = True
        Me.Interval.Width = 34
        '
        'frmSamplingValueList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(599, 431)
        Me.Controls.Add(Me.SamplingValueList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmSamplingValueList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fr"
        CType(Me.SamplingValueList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SamplingValueList As DBDataGridView
    Friend WithEvents VariableName As DataGridViewTextBoxColumn
    Friend WithEvents Interval As DataGridViewTextBoxColumn
End Class
End Namespace
