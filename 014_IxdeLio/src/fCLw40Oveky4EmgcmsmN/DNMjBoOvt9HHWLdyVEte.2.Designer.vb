Namespace fCLw40Oveky4EmgcmsmN
Partial Class DNMjBoOvt9HHWLdyVEte
    Inherits System.Windows.Forms.Form

    Friend WithEvents ElfIdBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ElfStringIDSize As System.Windows.Forms.TextBox
    Friend WithEvents ElfStringIDNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ElfStringIDAddress As System.Windows.Forms.TextBox
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Public WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents ElfNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ContenitoreIDCAN2 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents GruppoCanidsApplicativo As System.Windows.Forms.GroupBox
    Friend WithEvents LineBitrateIdLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel13 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents LineApp As System.Windows.Forms.ComboBox
    Public WithEvents GruppoCanidsKernel As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel12 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents EcuInfoBox As System.Windows.Forms.TextBox
    Public WithEvents EcuInfoLabel As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel11 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents FrameDelayBox As System.Windows.Forms.TextBox
    Public WithEvents ProtocolTypeLabel As System.Windows.Forms.Label
    Public WithEvents FrameDelayLabel As System.Windows.Forms.Label
    Public WithEvents ProtocolTypeBox As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel10 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents KernelIdLabel As System.Windows.Forms.Label
    Public WithEvents KernelIdBox As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel9 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents onk As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents LabelIndcanbaseLabel_ECU_PC_K As System.Windows.Forms.Label
    Public WithEvents CanIDBaseToPC_Kernel As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents LabelBitrateKernel As System.Windows.Forms.Label
    Public WithEvents BitRateKer As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents CanIDBaseToEcu_Kernel As System.Windows.Forms.TextBox
    Public WithEvents LabelIndcanbaseLabel_PC_ECU_K As System.Windows.Forms.Label
    Friend WithEvents ByteOrderGroup As System.Windows.Forms.GroupBox
    Friend WithEvents xSBLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MSBLSB As System.Windows.Forms.RadioButton
    Friend WithEvents LSBMSB As System.Windows.Forms.RadioButton
    Friend WithEvents TopLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupDesc As System.Windows.Forms.GroupBox
    Friend WithEvents ModificaDes As System.Windows.Forms.Button
    Public WithEvents DescrizioneDiTabCan As System.Windows.Forms.TextBox
    Friend WithEvents TabPageScalings As System.Windows.Forms.TabPage
    Friend WithEvents Scalings_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageIncrements As System.Windows.Forms.TabPage
    Friend WithEvents Increments_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageChannels As System.Windows.Forms.TabPage
    Friend WithEvents Channels_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrations As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMemoryMap As System.Windows.Forms.TabPage
    Friend WithEvents TabPageGroups As System.Windows.Forms.TabPage
    Friend WithEvents Groups_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents DeviceBindingSource As System.Windows.Forms.BindingSource

End Class
End Namespace
