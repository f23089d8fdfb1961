Namespace DeviceEditor
    Partial Friend Class Form1
        Inherits System.Windows.Forms.Form

        Friend WithEvents salvaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents listadevicecommand As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource2 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource3 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource4 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource5 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource6 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource7 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource8 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource9 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource10 As System.Windows.Forms.BindingSource
        Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents BindingSource11 As System.Windows.Forms.BindingSource
        Friend WithEvents BindingSource12 As System.Windows.Forms.BindingSource
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Label24 As System.Windows.Forms.Label
        Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
        Friend WithEvents Timer1 As System.Windows.Forms.Timer
        Friend WithEvents ASAP2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents HTMLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents Info As System.Windows.Forms.StatusStrip
        Friend WithEvents GeneralProgressBar As System.Windows.Forms.ToolStripProgressBar
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
        Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents validaIstantaneo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ExpertMode As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents BindingSource13 As System.Windows.Forms.BindingSource
        Friend WithEvents SpeTabManToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MainTabs As System.Windows.Forms.TabControl
        Friend WithEvents TabPageGeneral As System.Windows.Forms.TabPage
        Friend WithEvents ContenitorePrimaPagina As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents ELFGroup As System.Windows.Forms.GroupBox
        Friend WithEvents ElfMainDataLayout2 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel16 As System.Windows.Forms.Panel
        Friend WithEvents CambiaVariabileID As System.Windows.Forms.Button
        Friend WithEvents Panel19 As System.Windows.Forms.Panel
        Friend WithEvents ButtonLoadElf As System.Windows.Forms.Button
        Friend WithEvents ButtonElfOriented As System.Windows.Forms.Button
        Friend WithEvents ELFValidationGroup As System.Windows.Forms.GroupBox
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents AutomaticValidationIsRequiredByUser As System.Windows.Forms.CheckBox
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents StatoELF As System.Windows.Forms.Label
        Friend WithEvents ElfValidationLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel4 As System.Windows.Forms.Panel
        Public WithEvents LABEL_V_ENABLEAUTOVALIDATION As System.Windows.Forms.Label
        Friend WithEvents Panel5 As System.Windows.Forms.Panel
        Public WithEvents LABEL_V_LASTVALIDATIONRESULT As System.Windows.Forms.Label
        Friend WithEvents ElfMainDataLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents Panel13 As System.Windows.Forms.Panel
    End Class

End Namespace
