Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSpecialFunctions
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSpecialFunctions))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.mainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OscilloscopePictureBox = New System.Windows.Forms.PictureBox()
        Me.AutomaticDescriptorSelectorPictureBox = New System.Windows.Forms.PictureBox()
        Me.ArrayGroupPictureBox = New System.Windows.Forms.PictureBox()
        Me.ResetDiagnosticaPictureBox = New System.Windows.Forms.PictureBox()
        Me.ResetPictureBox = New System.Windows.Forms.PictureBox()
        Me.DisgnosiUscitePictureBox = New System.Windows.Forms.PictureBox()
        Me.EngineOnOffPictureBox = New System.Windows.Forms.PictureBox()
        Me.LabelResetDatiDiagnostici = New System.Windows.Forms.Label()
        Me.LabelReset = New System.Windows.Forms.Label()
        Me.LabelDiagnosiUscite = New System.Windows.Forms.Label()
        Me.LabelEngineOnOff = New System.Windows.Forms.Label()
        Me.LabelDatalogger = New System.Windows.Forms.Label()
        Me.DataloggerPictureBox = New System.Windows.Forms.PictureBox()
        Me.ArrayGroupPanel = New System.Windows.Forms.Panel()
        Me.ASLabel = New System.Windows.Forms.Label()
        Me.AGS = New System.Windows.Forms.TextBox()
        Me.LabelArrayGroup = New System.Windows.Forms.Label()
        Me.ADescSelector = New System.Windows.Forms.Label()
        Me.LabelOscilloscope = New System.Windows.Forms.Label()
        Me.CloseTimer = New System.Windows.Forms.Timer(Me.components)
        Me.LabelMultiDevice = New System.Windows.Forms.Label()
        Me.MultiDevicePictureBox = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        Me.mainLayout.SuspendLayout()
        CType(Me.OscilloscopePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AutomaticDescriptorSelectorPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ArrayGroupPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResetDiagnosticaPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResetPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DisgnosiUscitePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EngineOnOffPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataloggerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ArrayGroupPanel.SuspendLayout()
        CType(Me.MultiDevicePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.mainLayout)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(549, 637)
        Me.Panel1.TabIndex = 1
        '
        'mainLayout
        '
        Me.mainLayout.ColumnCount = 2
        Me.mainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 92.85714!))
        Me.mainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 7.142857!))
        Me.mainLayout.Controls.Add(Me.OscilloscopePictureBox, 1, 7)
        Me.mainLayout.Controls.Add(Me.AutomaticDescriptorSelectorPictureBox, 1, 6)
        Me.mainLayout.Controls.Add(Me.ArrayGroupPictureBox, 1, 1)
        Me.mainLayout.Controls.Add(Me.ResetDiagnosticaPictureBox, 1, 5)
        Me.mainLayout.Controls.Add(Me.ResetPictureBox, 1, 4)
        Me.mainLayout.Controls.Add(Me.DisgnosiUscitePictureBox, 1, 3)
        Me.mainLayout.Controls.Add(Me.EngineOnOffPictureBox, 1, 2)
        Me.mainLayout.Controls.Add(Me.LabelResetDatiDiagnostici, 0, 5)
        Me.mainLayout.Controls.Add(Me.LabelReset, 0, 4)
        Me.mainLayout.Controls.Add(Me.LabelDiagnosiUscite, 0, 3)
        Me.mainLayout.Controls.Add(Me.LabelEngineOnOff, 0, 2)
        Me.mainLayout.Controls.Add(Me.LabelDatalogger, 0, 0)
        Me.mainLayout.Controls.Add(Me.DataloggerPictureBox, 1, 0)
        Me.mainLayout.Controls.Add(Me.ArrayGroupPanel, 0, 1)
        Me.mainLayout.Controls.Add(Me.ADescSelector, 0, 6)
        Me.mainLayout.Controls.Add(Me.LabelOscilloscope, 0, 7)
        Me.mainLayout.Controls.Add(Me.LabelMultiDevice, 0, 8)
        Me.mainLayout.Controls.Add(Me.MultiDevicePictureBox, 1, 8)
        Me.mainLayout.Location = New System.Drawing.Point(0, 0)
        Me.mainLayout.Name = "mainLayout"
        Me.mainLayout.RowCount = 10
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainLayout.Size = New System.Drawing.Size(546, 634)
        Me.mainLayout.TabIndex = 1
        '
        'OscilloscopePictureBox
        '
        Me.OscilloscopePictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OscilloscopePictureBox.Image = My.Resources.Resources.qoff
        Me.OscilloscopePictureBox.Location = New System.Drawing.Point(509, 493)
        Me.OscilloscopePictureBox.Name = "OscilloscopePictureBox"
        Me.OscilloscopePictureBox.Size = New System.Drawing.Size(34, 64)
        Me.OscilloscopePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.OscilloscopePictureBox.TabIndex = 22
        Me.OscilloscopePictureBox.TabStop = False
        '
        'AutomaticDescriptorSelectorPictureBox
        '
        Me.AutomaticDescriptorSelectorPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutomaticDescriptorSelectorPictureBox.Image = My.Resources.Resources.qoff
        Me.AutomaticDescriptorSelectorPictureBox.Location = New System.Drawing.Point(509, 423)
        Me.AutomaticDescriptorSelectorPictureBox.Name = "AutomaticDescriptorSelectorPictureBox"
        Me.AutomaticDescriptorSelectorPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.AutomaticDescriptorSelectorPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.AutomaticDescriptorSelectorPictureBox.TabIndex = 20
        Me.AutomaticDescriptorSelectorPictureBox.TabStop = False
        '
        'ArrayGroupPictureBox
        '
        Me.ArrayGroupPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArrayGroupPictureBox.Image = My.Resources.Resources.qoff
        Me.ArrayGroupPictureBox.Location = New System.Drawing.Point(509, 73)
        Me.ArrayGroupPictureBox.Name = "ArrayGroupPictureBox"
        Me.ArrayGroupPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.ArrayGroupPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ArrayGroupPictureBox.TabIndex = 18
        Me.ArrayGroupPictureBox.TabStop = False
        '
        'ResetDiagnosticaPictureBox
        '
        Me.ResetDiagnosticaPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResetDiagnosticaPictureBox.Image = My.Resources.Resources.qoff
        Me.ResetDiagnosticaPictureBox.Location = New System.Drawing.Point(509, 353)
        Me.ResetDiagnosticaPictureBox.Name = "ResetDiagnosticaPictureBox"
        Me.ResetDiagnosticaPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.ResetDiagnosticaPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ResetDiagnosticaPictureBox.TabIndex = 16
        Me.ResetDiagnosticaPictureBox.TabStop = False
        '
        'ResetPictureBox
        '
        Me.ResetPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResetPictureBox.Image = My.Resources.Resources.qoff
        Me.ResetPictureBox.Location = New System.Drawing.Point(509, 283)
        Me.ResetPictureBox.Name = "ResetPictureBox"
        Me.ResetPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.ResetPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ResetPictureBox.TabIndex = 15
        Me.ResetPictureBox.TabStop = False
        Me.ResetPictureBox.Visible = False
        '
        'DisgnosiUscitePictureBox
        '
        Me.DisgnosiUscitePictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DisgnosiUscitePictureBox.Image = My.Resources.Resources.qoff
        Me.DisgnosiUscitePictureBox.Location = New System.Drawing.Point(509, 213)
        Me.DisgnosiUscitePictureBox.Name = "DisgnosiUscitePictureBox"
        Me.DisgnosiUscitePictureBox.Size = New System.Drawing.Size(34, 64)
        Me.DisgnosiUscitePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.DisgnosiUscitePictureBox.TabIndex = 14
        Me.DisgnosiUscitePictureBox.TabStop = False
        Me.DisgnosiUscitePictureBox.Visible = False
        '
        'EngineOnOffPictureBox
        '
        Me.EngineOnOffPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EngineOnOffPictureBox.Image = My.Resources.Resources.qoff
        Me.EngineOnOffPictureBox.Location = New System.Drawing.Point(509, 143)
        Me.EngineOnOffPictureBox.Name = "EngineOnOffPictureBox"
        Me.EngineOnOffPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.EngineOnOffPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.EngineOnOffPictureBox.TabIndex = 13
        Me.EngineOnOffPictureBox.TabStop = False
        Me.EngineOnOffPictureBox.Visible = False
        '
        'LabelResetDatiDiagnostici
        '
        Me.LabelResetDatiDiagnostici.AutoSize = True
        Me.LabelResetDatiDiagnostici.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelResetDatiDiagnostici.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelResetDatiDiagnostici.Location = New System.Drawing.Point(3, 350)
        Me.LabelResetDatiDiagnostici.Name = "LabelResetDatiDiagnostici"
        Me.LabelResetDatiDiagnostici.Size = New System.Drawing.Size(500, 70)
        Me.LabelResetDatiDiagnostici.TabIndex = 5
        Me.LabelResetDatiDiagnostici.Tag = "Reset_dati_diagnostici"
        Me.LabelResetDatiDiagnostici.Text = "RSD"
        Me.LabelResetDatiDiagnostici.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelReset
        '
        Me.LabelReset.AutoSize = True
        Me.LabelReset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelReset.Location = New System.Drawing.Point(3, 280)
        Me.LabelReset.Name = "LabelReset"
        Me.LabelReset.Size = New System.Drawing.Size(500, 70)
        Me.LabelReset.TabIndex = 4
        Me.LabelReset.Tag = "Reset"
        Me.LabelReset.Text = "RS"
        Me.LabelReset.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelReset.Visible = False
        '
        'LabelDiagnosiUscite
        '
        Me.LabelDiagnosiUscite.AutoSize = True
        Me.LabelDiagnosiUscite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDiagnosiUscite.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDiagnosiUscite.Location = New System.Drawing.Point(3, 210)
        Me.LabelDiagnosiUscite.Name = "LabelDiagnosiUscite"
        Me.LabelDiagnosiUscite.Size = New System.Drawing.Size(500, 70)
        Me.LabelDiagnosiUscite.TabIndex = 3
        Me.LabelDiagnosiUscite.Tag = "Diagnosi_uscite"
        Me.LabelDiagnosiUscite.Text = "DU"
        Me.LabelDiagnosiUscite.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelDiagnosiUscite.Visible = False
        '
        'LabelEngineOnOff
        '
        Me.LabelEngineOnOff.AutoSize = True
        Me.LabelEngineOnOff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelEngineOnOff.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEngineOnOff.Location = New System.Drawing.Point(3, 140)
        Me.LabelEngineOnOff.Name = "LabelEngineOnOff"
        Me.LabelEngineOnOff.Size = New System.Drawing.Size(500, 70)
        Me.LabelEngineOnOff.TabIndex = 2
        Me.LabelEngineOnOff.Tag = "Engine_On_Off"
        Me.LabelEngineOnOff.Text = "EOO"
        Me.LabelEngineOnOff.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelEngineOnOff.Visible = False
        '
        'LabelDatalogger
        '
        Me.LabelDatalogger.AutoSize = True
        Me.LabelDatalogger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelDatalogger.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDatalogger.Location = New System.Drawing.Point(3, 0)
        Me.LabelDatalogger.Name = "LabelDatalogger"
        Me.LabelDatalogger.Size = New System.Drawing.Size(500, 70)
        Me.LabelDatalogger.TabIndex = 0
        Me.LabelDatalogger.Tag = "Datalogger"
        Me.LabelDatalogger.Text = "DL"
        Me.LabelDatalogger.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DataloggerPictureBox
        '
        Me.DataloggerPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataloggerPictureBox.Image = My.Resources.Resources.qoff
        Me.DataloggerPictureBox.Location = New System.Drawing.Point(509, 3)
        Me.DataloggerPictureBox.Name = "DataloggerPictureBox"
        Me.DataloggerPictureBox.Size = New System.Drawing.Size(34, 64)
        Me.DataloggerPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.DataloggerPictureBox.TabIndex = 12
        Me.DataloggerPictureBox.TabStop = False
        '
        'ArrayGroupPanel
        '
        Me.ArrayGroupPanel.Controls.Add(Me.ASLabel)
        Me.ArrayGroupPanel.Controls.Add(Me.AGS)
        Me.ArrayGroupPanel.Controls.Add(Me.LabelArrayGroup)
        Me.ArrayGroupPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ArrayGroupPanel.Location = New System.Drawing.Point(0, 70)
        Me.ArrayGroupPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ArrayGroupPanel.Name = "ArrayGroupPanel"
        Me.ArrayGroupPanel.Size = New System.Drawing.Size(506, 70)
        Me.ArrayGroupPanel.TabIndex = 1
        '
        'ASLabel
        '
        Me.ASLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ASLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ASLabel.Location = New System.Drawing.Point(3, 12)
        Me.ASLabel.Name = "ASLabel"
        Me.ASLabel.Size = New System.Drawing.Size(500, 22)
        Me.ASLabel.TabIndex = 2
        Me.ASLabel.Tag = "ArrayGroupingLabel"
        Me.ASLabel.Text = "AGS"
        Me.ASLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AGS
        '
        Me.AGS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AGS.Location = New System.Drawing.Point(404, 37)
        Me.AGS.Name = "AGS"
        Me.AGS.ReadOnly = True
        Me.AGS.Size = New System.Drawing.Size(81, 22)
        Me.AGS.TabIndex = 1
        Me.AGS.Text = "ECT"
        '
        'LabelArrayGroup
        '
        Me.LabelArrayGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelArrayGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelArrayGroup.Location = New System.Drawing.Point(3, 37)
        Me.LabelArrayGroup.Name = "LabelArrayGroup"
        Me.LabelArrayGroup.Size = New System.Drawing.Size(395, 22)
        Me.LabelArrayGroup.TabIndex = 0
        Me.LabelArrayGroup.Tag = "ArrayGroupingIDLabel"
        Me.LabelArrayGroup.Text = "AGS"
        Me.LabelArrayGroup.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ADescSelector
        '
        Me.ADescSelector.AutoSize = True
        Me.ADescSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ADescSelector.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ADescSelector.Location = New System.Drawing.Point(3, 420)
        Me.ADescSelector.Name = "ADescSelector"
        Me.ADescSelector.Size = New System.Drawing.Size(500, 70)
        Me.ADescSelector.TabIndex = 19
        Me.ADescSelector.Tag = "AutomaticDescriptorSelector"
        Me.ADescSelector.Text = "ADescSelector"
        Me.ADescSelector.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelOscilloscope
        '
        Me.LabelOscilloscope.AutoSize = True
        Me.LabelOscilloscope.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelOscilloscope.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.LabelOscilloscope.Location = New System.Drawing.Point(3, 490)
        Me.LabelOscilloscope.Name = "LabelOscilloscope"
        Me.LabelOscilloscope.Size = New System.Drawing.Size(500, 70)
        Me.LabelOscilloscope.TabIndex = 21
        Me.LabelOscilloscope.Tag = "Oscilloscope"
        Me.LabelOscilloscope.Text = "Osc"
        Me.LabelOscilloscope.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CloseTimer
        '
        Me.CloseTimer.Enabled = True
        Me.CloseTimer.Interval = 250
        '
        'LabelMultiDevice
        '
        Me.LabelMultiDevice.AutoSize = True
        Me.LabelMultiDevice.BackColor = System.Drawing.Color.White
        Me.LabelMultiDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelMultiDevice.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.LabelMultiDevice.Location = New System.Drawing.Point(3, 560)
        Me.LabelMultiDevice.Name = "LabelMultiDevice"
        Me.LabelMultiDevice.Size = New System.Drawing.Size(500, 70)
        Me.LabelMultiDevice.TabIndex = 23
        Me.LabelMultiDevice.Tag = "MultiDevice"
        Me.LabelMultiDevice.Text = "MuDe"
        Me.LabelMultiDevice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MultiDevicePictureBox
        '
        Me.MultiDevicePictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MultiDevicePictureBox.Image = My.Resources.Resources.qoff
        Me.MultiDevicePictureBox.Location = New System.Drawing.Point(509, 563)
        Me.MultiDevicePictureBox.Name = "MultiDevicePictureBox"
        Me.MultiDevicePictureBox.Size = New System.Drawing.Size(34, 64)
        Me.MultiDevicePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MultiDevicePictureBox.TabIndex = 24
        Me.MultiDevicePictureBox.TabStop = False
        '
        'frmSpecialFunctions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(549, 637)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSpecialFunctions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSpecialFunctions"
        Me.Panel1.ResumeLayout(False)
        Me.mainLayout.ResumeLayout(False)
        Me.mainLayout.PerformLayout()
        CType(Me.OscilloscopePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AutomaticDescriptorSelectorPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ArrayGroupPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResetDiagnosticaPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResetPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DisgnosiUscitePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EngineOnOffPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataloggerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ArrayGroupPanel.ResumeLayout(False)
        Me.ArrayGroupPanel.PerformLayout()
        CType(Me.MultiDevicePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseTimer As System.Windows.Forms.Timer
End Class
End Namespace
