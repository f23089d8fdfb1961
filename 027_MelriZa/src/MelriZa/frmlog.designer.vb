Imports TalvaLor

Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLog
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents OutputFileGroup As System.Windows.Forms.GroupBox
    Friend WithEvents WriteSpeedGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LogTime As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimeInFile As System.Windows.Forms.CheckBox
    Friend WithEvents TimeFormatGroup As System.Windows.Forms.GroupBox
    Friend WithEvents idcaninfile As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents puntoevirgola As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LogDesc As System.Windows.Forms.TextBox
    Friend WithEvents CommandsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Topt_0 As System.Windows.Forms.RadioButton
    Friend WithEvents Topt_1 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionalFieldsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ChannelNameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents channelname_factoryname_option As System.Windows.Forms.RadioButton
    Friend WithEvents channelname_customtitle_option As System.Windows.Forms.RadioButton
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutputFileLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents WriteSpeedLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TimeFormatLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ChannelNameLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ActivationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents conditionLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AMC As System.Windows.Forms.CheckBox
    Friend WithEvents ConditionEditorLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents conditionResultGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ConditionResultTextBox As System.Windows.Forms.TextBox
    Friend WithEvents conditionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ConditionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BeforeAfterlayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ConditionEnablePanel As System.Windows.Forms.Panel
    Friend WithEvents AfterLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents forEverFlag As System.Windows.Forms.RadioButton
    Friend WithEvents LabelAfter As System.Windows.Forms.Label
    Friend WithEvents TimeAfterEnabled As System.Windows.Forms.RadioButton
    Friend WithEvents BeforeLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelBefore As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LabelSep As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents standardPeriodlayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents AlternateIntervalGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AlternateLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AlternativeIntervalConditionLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ConditionResultTextBoxAlternativeInterval As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ConditionTextBoxAlternativeInterval As System.Windows.Forms.TextBox
    Friend WithEvents alternatePeriodLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents LogAlternativeTime As System.Windows.Forms.TextBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents AlternativeIntervalEnable As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutputLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutputDirectoryLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutputDirectoryValue As System.Windows.Forms.TextBox
    Friend WithEvents OutputDirectoryBrowse As System.Windows.Forms.Button
    Friend WithEvents OutputDirectoryLabel As System.Windows.Forms.Label
    Friend WithEvents MarkerGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MarkerColorCommand As System.Windows.Forms.Button
    Friend WithEvents MarkerColorPreview As System.Windows.Forms.Panel
    Friend WithEvents MarkerColorLabel As System.Windows.Forms.Label
    Friend WithEvents ETL As System.Windows.Forms.CheckBox
    Friend WithEvents EBL As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnHeaderFormat As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelAfterHF As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents TAfterAlternativeInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents TAfter As System.Windows.Forms.NumericUpDown
    Friend WithEvents TBefore As System.Windows.Forms.NumericUpDown
    Friend WithEvents AutoSaveIntervalLyoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents AutoSaveIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents AutoSaveInterval As System.Windows.Forms.TextBox
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PlaySound As System.Windows.Forms.CheckBox
    Friend WithEvents SplitterLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StopAndRestartLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents NewIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents StopAndRestartInterval As System.Windows.Forms.TextBox
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MDF As System.Windows.Forms.CheckBox
    Friend WithEvents MDFCustomExtension As System.Windows.Forms.TextBox
    Friend WithEvents GroupPanel1 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents VScrollBarAdv1 As DevComponents.DotNetBar.VScrollBarAdv
    Friend WithEvents channelnamesupergroup As System.Windows.Forms.GroupBox
    Friend WithEvents AddDeviceNameAsPrexif As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

    Dim TargetHeight As Integer
    Private _currentLog As LogClass
    Dim _alternativeIntervalEnableValue As String
    Dim _alternativeIntervalConditionValue As String
    Dim _alternativeIntervalAfterValue As String
    Dim _loggingEnableValue As String
    Dim _loggingConditionValue As String
    Dim _loggingBeforeValue As String
    Dim _loggingAfterValue As String
    Dim _loggingForeverValue As String
    Dim _logDirectory As String
End Class
End Namespace
