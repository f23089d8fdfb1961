Namespace IxdeLio
Partial Class MasterControl
    Inherits System.Windows.Forms.Form

    ' Layout principale
    Friend WithEvents TableLayoutPanel18 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Public, unlike most controls in this class, so code outside this assembly can reach it.
    ''' Narrowing it or the other Public controls to Friend could break such callers.
    ''' </summary>
    Public WithEvents LabelBitrateApp As System.Windows.Forms.Label
    Public WithEvents BitRateApp As System.Windows.Forms.ComboBox

    Friend WithEvents TableLayoutPanel19 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents LineKer As System.Windows.Forms.ComboBox

    Friend WithEvents CommunicationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents KernelCombo As System.Windows.Forms.ComboBox
    Friend WithEvents IgnoreByteOrderForHexAndBin As System.Windows.Forms.CheckBox

    Friend WithEvents TableLayout_ELFName_ELFDate As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ELFDateBox As System.Windows.Forms.TextBox
    Public WithEvents Toolbarmain As System.Windows.Forms.ToolStrip
    Friend WithEvents TabCalibrationsObjects As TabControl
    Friend WithEvents TabPageCalibrationTypes As TabPage
    Friend WithEvents TabPageCalibrationLimits As TabPage
    Friend WithEvents Limits_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationFormulas As TabPage
    Friend WithEvents Formulas_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationValues As TabPage
    Friend WithEvents Values_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationCurves As TabPage
    Friend WithEvents Curves_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationMaps As TabPage
    Friend WithEvents Maps_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationCuboids As TabPage
    Friend WithEvents Cuboids_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationSharedAxes As TabPage
    Friend WithEvents SharedAxes_Sfondo As System.Windows.Forms.Panel

    Friend WithEvents LayoutExtendedID_App As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents CANFRAMEFORMATLIST_APP As System.Windows.Forms.ComboBox

    Friend WithEvents LayoutExtendedID_Kernel As TableLayoutPanel
    Public WithEvents Label7 As Label
    Public WithEvents CANFRAMEFORMATLIST_KER As ComboBox
    ''' <summary>
    ''' WithEvents lets a method attach to Tick with a Handles clause. Assigning a new Timer to this
    ''' field moves those handlers to the new instance and detaches them from the old one.
    ''' </summary>
    Friend WithEvents OPTTimer As Timer
    Friend WithEvents Types_Sfondo As Panel
    Public WithEvents LABEL_V_VALIDATIONISENABLED As Label
    Friend WithEvents AutomaticValidationIsEnabled As CheckBox
    Friend WithEvents ExclusionsLayout As TableLayoutPanel
    Friend WithEvents LABEL_V_PREFIXESEXCLUDEDINVALIDATION As Label
    Friend WithEvents ExcludedPrefixes As TextBox
    Friend WithEvents ExclusionsGroup As GroupBox
    Friend WithEvents IncludedAddressRanges As TextBox
    Friend WithEvents InclusionsGroup As GroupBox
    Friend WithEvents TableLayoutPanel17 As TableLayoutPanel
    Friend WithEvents LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION As Label
    Friend WithEvents useIncludedAddresses As CheckBox
    Friend WithEvents TabPageVirtualChannels As TabPage
    Friend WithEvents VirtualChannels_Sfondo As Panel
    ''' <summary>
    ''' WithEvents, so handlers bound with Handles follow whichever BindingSource this field holds.
    ''' Swapping the instance rewires them without explicit AddHandler or RemoveHandler calls.
    ''' </summary>
    Friend WithEvents IDBindingCurves As System.Windows.Forms.BindingSource
    Friend WithEvents TestButton As ToolStripButton
    Friend WithEvents TabPageELF As TabPage
    Friend WithEvents ContenitorePaginaELF As TableLayoutPanel
    Friend WithEvents ContenitoreIDCAN1 As TableLayoutPanel
    Friend WithEvents IDListLayout As TableLayoutPanel
    Friend WithEvents IDGrid As DataGridView
    Friend WithEvents IDCommandLayout As TableLayoutPanel
    Friend WithEvents RemoveID As Button
    Friend WithEvents AddID As Button
    Friend WithEvents TableLayoutPanel14 As TableLayoutPanel
    Public WithEvents LabelIndcanbaseLabel_PC_ECU As Label
    Public WithEvents CanIDBaseToEcu_App As TextBox
End Class

End Namespace
