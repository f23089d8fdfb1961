Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListaVariabiliElfe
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.LayoutListaBruta = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaElfa = New System.Windows.Forms.DataGridView()
        Me.LayoutConteggiorisultati = New System.Windows.Forms.TableLayoutPanel()
        Me.MaxResult_BFL_TableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ResultsCount = New System.Windows.Forms.TextBox()
        Me.MAXRESULTCOUNT_LABEL = New System.Windows.Forms.Label()
        Me.RESULTCOUNT_LABEL = New System.Windows.Forms.Label()
        Me.MaxResultCount = New System.Windows.Forms.TextBox()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.LayoutListaBruta.SuspendLayout()
        CType(Me.ListaElfa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutConteggiorisultati.SuspendLayout()
        Me.MaxResult_BFL_TableLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayoutListaBruta
        '
        Me.LayoutListaBruta.BackColor = System.Drawing.Color.White
        Me.LayoutListaBruta.ColumnCount = 1
        Me.LayoutListaBruta.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutListaBruta.Controls.Add(Me.ListaElfa, 0, 1)
        Me.LayoutListaBruta.Controls.Add(Me.LayoutConteggiorisultati, 0, 0)
        Me.LayoutListaBruta.Controls.Add(Me.ButtonOk, 0, 2)
        Me.LayoutListaBruta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutListaBruta.Location = New System.Drawing.Point(0, 0)
        Me.LayoutListaBruta.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutListaBruta.Name = "LayoutListaBruta"
        Me.LayoutListaBruta.RowCount = 3
        Me.LayoutListaBruta.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.LayoutListaBruta.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutListaBruta.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.LayoutListaBruta.Size = New System.Drawing.Size(478, 467)
        Me.LayoutListaBruta.TabIndex = 2
        '
        'ListaElfa
        '
        Me.ListaElfa.AllowUserToAddRows = False
        Me.ListaElfa.AllowUserToDeleteRows = False
        Me.ListaElfa.AllowUserToResizeRows = False
        Me.ListaElfa.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.ListaElfa.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaElfa.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.ListaElfa.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ListaElfa.DefaultCellStyle = DataGridViewCellStyle2
        Me.ListaElfa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaElfa.Location = New System.Drawing.Point(3, 33)
        Me.ListaElfa.Name = "ListaElfa"
        Me.ListaElfa.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ListaElfa.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.ListaElfa.RowHeadersVisible = False
        Me.ListaElfa.RowTemplate.Height = 17
        Me.ListaElfa.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ListaElfa.Size = New System.Drawing.Size(472, 423)
        Me.ListaElfa.StandardTab = True
        Me.ListaElfa.TabIndex = 2
        Me.ListaElfa.Visible = False
        '
        'LayoutConteggiorisultati
        '
        Me.LayoutConteggiorisultati.ColumnCount = 1
        Me.LayoutConteggiorisultati.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutConteggiorisultati.Controls.Add(Me.MaxResult_BFL_TableLayout, 0, 0)
        Me.LayoutConteggiorisultati.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutConteggiorisultati.Location = New System.Drawing.Point(0, 0)
        Me.LayoutConteggiorisultati.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutConteggiorisultati.Name = "LayoutConteggiorisultati"
        Me.LayoutConteggiorisultati.RowCount = 1
        Me.LayoutConteggiorisultati.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutConteggiorisultati.Size = New System.Drawing.Size(478, 30)
        Me.LayoutConteggiorisultati.TabIndex = 3
        '
        'MaxResult_BFL_TableLayout
        '
        Me.MaxResult_BFL_TableLayout.ColumnCount = 4
        Me.MaxResult_BFL_TableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.MaxResult_BFL_TableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.MaxResult_BFL_TableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.MaxResult_BFL_TableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.MaxResult_BFL_TableLayout.Controls.Add(Me.ResultsCount, 3, 0)
        Me.MaxResult_BFL_TableLayout.Controls.Add(Me.MAXRESULTCOUNT_LABEL, 0, 0)
        Me.MaxResult_BFL_TableLayout.Controls.Add(Me.RESULTCOUNT_LABEL, 2, 0)
        Me.MaxResult_BFL_TableLayout.Controls.Add(Me.MaxResultCount, 1, 0)
        Me.MaxResult_BFL_TableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MaxResult_BFL_TableLayout.Location = New System.Drawing.Point(3, 3)
        Me.MaxResult_BFL_TableLayout.Name = "MaxResult_BFL_TableLayout"
        Me.MaxResult_BFL_TableLayout.RowCount = 1
        Me.MaxResult_BFL_TableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MaxResult_BFL_TableLayout.Size = New System.Drawing.Size(472, 24)
        Me.MaxResult_BFL_TableLayout.TabIndex = 1
        '
        'ResultsCount
        '
        Me.ResultsCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultsCount.BackColor = System.Drawing.Color.White
        Me.ResultsCount.Location = New System.Drawing.Point(399, 2)
        Me.ResultsCount.Margin = New System.Windows.Forms.Padding(0)
        Me.ResultsCount.Name = "ResultsCount"
        Me.ResultsCount.ReadOnly = True
        Me.ResultsCount.Size = New System.Drawing.Size(73, 20)
        Me.ResultsCount.TabIndex = 3
        Me.ResultsCount.Text = "0"
        '
        'MAXRESULTCOUNT_LABEL
        '
        Me.MAXRESULTCOUNT_LABEL.BackColor = System.Drawing.Color.White
        Me.MAXRESULTCOUNT_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MAXRESULTCOUNT_LABEL.Location = New System.Drawing.Point(3, 0)
        Me.MAXRESULTCOUNT_LABEL.Name = "MAXRESULTCOUNT_LABEL"
        Me.MAXRESULTCOUNT_LABEL.Size = New System.Drawing.Size(182, 24)
        Me.MAXRESULTCOUNT_LABEL.TabIndex = 0
        Me.MAXRESULTCOUNT_LABEL.Tag = "MAXRESULTCOUNT"
        Me.MAXRESULTCOUNT_LABEL.Text = "max result count"
        Me.MAXRESULTCOUNT_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RESULTCOUNT_LABEL
        '
        Me.RESULTCOUNT_LABEL.BackColor = System.Drawing.Color.White
        Me.RESULTCOUNT_LABEL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RESULTCOUNT_LABEL.Location = New System.Drawing.Point(261, 0)
        Me.RESULTCOUNT_LABEL.Name = "RESULTCOUNT_LABEL"
        Me.RESULTCOUNT_LABEL.Size = New System.Drawing.Size(135, 24)
        Me.RESULTCOUNT_LABEL.TabIndex = 2
        Me.RESULTCOUNT_LABEL.Tag = "RESULTCOUNT"
        Me.RESULTCOUNT_LABEL.Text = "result count"
        Me.RESULTCOUNT_LABEL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MaxResultCount
        '
        Me.MaxResultCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxResultCount.Location = New System.Drawing.Point(188, 2)
        Me.MaxResultCount.Margin = New System.Windows.Forms.Padding(0)
        Me.MaxResultCount.Name = "MaxResultCount"
        Me.MaxResultCount.Size = New System.Drawing.Size(70, 20)
        Me.MaxResultCount.TabIndex = 1
        Me.MaxResultCount.Text = "100"
        '
        'ButtonOk
        '
        Me.ButtonOk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonOk.Location = New System.Drawing.Point(3, 462)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(472, 2)
        Me.ButtonOk.TabIndex = 4
        Me.ButtonOk.Tag = "OKBUTTON"
        Me.ButtonOk.Text = "Ok"
        Me.ButtonOk.UseVisualStyleBackColor = True
        Me.ButtonOk.Visible = False
        '
        'ListaVariabiliElfe
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.LayoutListaBruta)
        Me.Name = "ListaVariabiliElfe"
        Me.Size = New System.Drawing.Size(478, 467)
        Me.LayoutListaBruta.ResumeLayout(False)
        CType(Me.ListaElfa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutConteggiorisultati.ResumeLayout(False)
        Me.MaxResult_BFL_TableLayout.ResumeLayout(False)
        Me.MaxResult_BFL_TableLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutListaBruta As TableLayoutPanel
    Friend WithEvents ListaElfa As DataGridView
    Friend WithEvents LayoutConteggiorisultati As TableLayoutPanel
    Friend WithEvents MaxResult_BFL_TableLayout As TableLayoutPanel
    Friend WithEvents ResultsCount As TextBox
    Friend WithEvents MAXRESULTCOUNT_LABEL As Label
    Friend WithEvents RESULTCOUNT_LABEL As Label
    Friend WithEvents MaxResultCount As TextBox
    Friend WithEvents ButtonOk As Button
End Class
End Namespace
