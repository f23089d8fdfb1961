Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_SliderDouble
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
        Me.MySlider = New Global.DevComponents.DotNetBar.Controls.Slider()
        Me.SuspendLayout()
        '
        'MySlider
        '
        Me.MySlider.BackColor = System.Drawing.Color.Blue
        '
        '
        '
        Me.MySlider.BackgroundStyle.CornerType = Global.DevComponents.DotNetBar.eCornerType.Square
        Me.MySlider.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MySlider.LabelVisible = False
        Me.MySlider.Location = New System.Drawing.Point(0, 0)
        Me.MySlider.Margin = New System.Windows.Forms.Padding(0)
        Me.MySlider.Maximum = 2147483462
        Me.MySlider.Minimum = -2147483648
        Me.MySlider.Name = "MySlider"
        Me.MySlider.Size = New System.Drawing.Size(140, 21)
        Me.MySlider.TabIndex = 20
        Me.MySlider.TabStop = False
        Me.MySlider.Value = 0
        '
        'Controllo_SliderDouble
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.MySlider)
        Me.Name = "Controllo_SliderDouble"
        Me.Size = New System.Drawing.Size(140, 21)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents MySlider As DevComponents.DotNetBar.Controls.Slider
End Class
End Namespace
