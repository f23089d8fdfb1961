' Declares the controls and state of a device editor form whose tab pages cover general and ELF
' data, scalings, increments, channels, calibration objects, memory map, groups and virtual
' channels. Most fields are WithEvents controls, so handlers anywhere in the class can bind to
' them with Handles, while the four common dialogs are plain public fields. Each kind of listed
' object gets its own BindingSource, so each list keeps its own current position. CAN identifier,
' bit rate, line and frame format controls come in application and kernel pairs, and the
' validation options sit beside the ELF data. The fields at the end hold tab pages and integers as
' state shared by the class's methods.
Namespace DeviceEditor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Fields marked WithEvents are what Handles clauses bind to. Assigning a new control to one of
    ''' them moves those handlers to the new instance, and setting it to Nothing unhooks them.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' OpenFileDialog1 through PrintDialog1 are Public and not WithEvents. Their events can be
    ''' attached only with AddHandler, not Handles, and any code holding the form can replace them.
    ''' </summary>
    Public OpenFileDialog1 As OpenFileDialog
    ''' <summary>
    ''' ShowDialog on these dialogs returns a DialogResult, and FileName only holds the user's
    ''' choice when that result is OK, so a cancelled dialog must not be read as a chosen path.
    ''' </summary>
    Public SaveFileDialog1 As SaveFileDialog
    Public FontDialog1 As FontDialog
    Public PrintDialog1 As PrintDialog
    ''' <summary>
    ''' A ToolStripMenuItem raises Click only while Enabled is True, so setting Enabled to False is
    ''' enough to keep its handler from running on a menu click.
    ''' </summary>
    Friend WithEvents salvaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents listadevicecommand As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each BindingSource keeps its own Position and Current item, so moving through values does
    ''' not move types, scalings or any other list declared here.
    ''' </summary>
    Friend WithEvents ValuesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TypesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ScalingsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents IncrementsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GroupsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents LimitsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents FormulasBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CurvesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents MapsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CuboidsBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Children of a TableLayoutPanel take their size from its row and column styles, so setting a
    ''' child's size directly can be overridden by the next layout pass.
    ''' </summary>
    Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' ResetBindings(False) on a BindingSource makes its bound controls reread the data after the
    ''' underlying list changes in a way the list does not report.
    ''' </summary>
    Friend WithEvents ChannelsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents MemoryMapNavigatorBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread. Its handler can touch controls without
    ''' Invoke, but the form stops responding while that handler runs.
    ''' </summary>
    Friend WithEvents TimerChannelUpdate As System.Windows.Forms.Timer
    Friend WithEvents ASAP2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HTMLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Info As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' Setting Value on a ToolStripProgressBar outside Minimum to Maximum throws
    ''' ArgumentOutOfRangeException rather than clamping; with the default range 0 to 100, a Value
    ''' of 150 fails.
    ''' </summary>
    Friend WithEvents GeneralProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Checked on a ToolStripMenuItem toggles on click only when CheckOnClick is True; otherwise
    ''' code must set Checked itself for the item to show a tick.
    ''' </summary>
    Friend WithEvents validaIstantaneo As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ExpertMode follows the same Checked rule as validaIstantaneo.
    ''' </summary>
    Friend WithEvents ExpertMode As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' One ToolTip component keeps a separate text for each control through SetToolTip, so this
    ''' single field can serve every control on the form.
    ''' </summary>
    Friend WithEvents ToolTipTool As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' This navigator source is a separate object from MemoryMapNavigatorBindingSource, so even
    ''' when both are bound to the same list each keeps its own Position.
    ''' </summary>
    Friend WithEvents MemoryDownloadNavigatorBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents SpeTabManToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Only pages in MainTabs.TabPages are shown; removing a page hides it without disposing it, so
    ''' a page can be kept in a field such as StoredTabPage1 and added back later.
    ''' </summary>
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
    Friend WithEvents LABEL_V_ENABLEAUTOVALIDATION As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents LABEL_V_LASTVALIDATIONRESULT As System.Windows.Forms.Label
    Friend WithEvents ElfMainDataLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents ElfIdBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' These are plain TextBoxes, so any number they show exists only as text: Integer.Parse throws
    ''' on input such as letters, while Integer.TryParse returns False and leaves the target at 0.
    ''' </summary>
    Friend WithEvents ElfStringIDSize As System.Windows.Forms.TextBox
    Friend WithEvents ElfStringIDNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ElfStringIDAddress As System.Windows.Forms.TextBox
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents ElfNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ContenitoreIDCAN2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GruppoCanidsApplicativo As System.Windows.Forms.GroupBox
    Friend WithEvents LineBitrateIdLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel13 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    ''' <summary>
    ''' With the default DropDown style a ComboBox accepts typed text, so Text can differ from every
    ''' item and SelectedIndex can then be -1.
    ''' </summary>
    Friend WithEvents LineApp As System.Windows.Forms.ComboBox
    Friend WithEvents GruppoCanidsKernel As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel12 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EcuInfoBox As System.Windows.Forms.TextBox
    Friend WithEvents EcuInfoLabel As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel11 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FrameDelayBox As System.Windows.Forms.TextBox
    Friend WithEvents ProtocolTypeLabel As System.Windows.Forms.Label
    Friend WithEvents FrameDelayLabel As System.Windows.Forms.Label
    Friend WithEvents ProtocolTypeBox As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel10 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents KernelIdLabel As System.Windows.Forms.Label
    Friend WithEvents KernelIdBox As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel9 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents onk As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelIndcanbaseLabel_ECU_PC_K As System.Windows.Forms.Label
    Friend WithEvents CanIDBaseToPC_Kernel As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelBitrateKernel As System.Windows.Forms.Label
    ''' <summary>
    ''' The same typed-text rule as LineApp applies, so a SelectedIndex of -1 means no list item was
    ''' chosen.
    ''' </summary>
    Friend WithEvents BitRateKer As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CanIDBaseToEcu_Kernel As System.Windows.Forms.TextBox
    Friend WithEvents LabelIndcanbaseLabel_PC_ECU_K As System.Windows.Forms.Label
    Friend WithEvents ByteOrderGroup As System.Windows.Forms.GroupBox
    Friend WithEvents xSBLayout As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' With AutoCheck left on, RadioButtons in the same parent container clear each other. The two
    ''' byte-order choices stay exclusive only while both remain in one container.
    ''' </summary>
    Friend WithEvents MSBLSB As System.Windows.Forms.RadioButton
    Friend WithEvents LSBMSB As System.Windows.Forms.RadioButton
    Friend WithEvents TopLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupDesc As System.Windows.Forms.GroupBox
    Friend WithEvents ModificaDes As System.Windows.Forms.Button
    Friend WithEvents DescrizioneDiTabCan As System.Windows.Forms.TextBox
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
    Friend WithEvents SharedAxesBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents TableLayoutPanel18 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelBitrateApp As System.Windows.Forms.Label
    ''' <summary>
    ''' Same SelectedIndex rule as LineApp; the application and kernel bit rate boxes hold separate
    ''' selections.
    ''' </summary>
    Friend WithEvents BitRateApp As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel19 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    ''' <summary>
    ''' Same SelectedIndex rule as LineApp; LineKer and LineApp are independent controls.
    ''' </summary>
    Friend WithEvents LineKer As System.Windows.Forms.ComboBox
    Friend WithEvents CommunicationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents KernelCombo As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' This CheckBox is separate from the MSBLSB and LSBMSB pair, so checking or clearing it never
    ''' changes which byte-order button is checked.
    ''' </summary>
    Friend WithEvents IgnoreByteOrderForHexAndBin As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayout_ELFName_ELFDate As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ELFDateBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' ToolStrip items that do not fit its width move to an overflow drop-down by default instead
    ''' of being clipped.
    ''' </summary>
    Friend WithEvents Toolbarmain As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' A second TabControl with its own SelectedIndex; switching its page leaves
    ''' MainTabs.SelectedTab unchanged.
    ''' </summary>
    Friend WithEvents TabCalibrationsObjects As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCalibrationTypes As System.Windows.Forms.TabPage
    Friend WithEvents TabPageCalibrationLimits As System.Windows.Forms.TabPage
    Friend WithEvents Limits_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationFormulas As System.Windows.Forms.TabPage
    Friend WithEvents Formulas_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationValues As System.Windows.Forms.TabPage
    Friend WithEvents Values_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationCurves As System.Windows.Forms.TabPage
    Friend WithEvents Curves_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationMaps As System.Windows.Forms.TabPage
    Friend WithEvents Maps_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationCuboids As System.Windows.Forms.TabPage
    Friend WithEvents Cuboids_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents TabPageCalibrationSharedAxes As System.Windows.Forms.TabPage
    Friend WithEvents SharedAxes_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents LayoutExtendedID_App As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CANFRAMEFORMATLIST_APP As System.Windows.Forms.ComboBox
    Friend WithEvents LayoutExtendedID_Kernel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' Same SelectedIndex rule as LineApp; the application and kernel frame-format lists keep
    ''' separate selections.
    ''' </summary>
    Friend WithEvents CANFRAMEFORMATLIST_KER As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The same UI-thread rule as TimerChannelUpdate applies to this Tick handler.
    ''' </summary>
    Friend WithEvents TimerChiusura As System.Windows.Forms.Timer
    Friend WithEvents Types_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents LABEL_V_VALIDATIONISENABLED As System.Windows.Forms.Label
    ''' <summary>
    ''' Each of the two validation check boxes keeps its own Checked state, and neither declaration
    ''' ties one to the other.
    ''' </summary>
    Friend WithEvents AutomaticValidationIsEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents ExclusionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LABEL_V_PREFIXESEXCLUDEDINVALIDATION As System.Windows.Forms.Label
    ''' <summary>
    ''' The whole entry arrives as one string in Text, so a list of prefixes exists only once code
    ''' splits it into parts.
    ''' </summary>
    Friend WithEvents ExcludedPrefixes As System.Windows.Forms.TextBox
    Friend WithEvents ExclusionsGroup As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Address ranges typed here are likewise one string and become numbers only once code parses
    ''' them.
    ''' </summary>
    Friend WithEvents IncludedAddressRanges As System.Windows.Forms.TextBox
    Friend WithEvents InclusionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel17 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION As System.Windows.Forms.Label
    ''' <summary>
    ''' With ThreeState off, a CheckBox is only Checked or Unchecked, so the Checked property fully
    ''' describes it.
    ''' </summary>
    Friend WithEvents useIncludedAddresses As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageVirtualChannels As System.Windows.Forms.TabPage
    Friend WithEvents VirtualChannels_Sfondo As System.Windows.Forms.Panel
    Friend WithEvents VirtualChannelsBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' A ToolStripButton is not a Control, so it never appears in the form's Controls collection
    ''' and is reached through this field or its ToolStrip's Items.
    ''' </summary>
    Friend WithEvents TestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents TabPageELF As System.Windows.Forms.TabPage
    Friend WithEvents ContenitorePaginaELF As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ContenitoreIDCAN1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents IDListLayout As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' With AllowUserToAddRows on, a DataGridView shows a blank new row, so three entered IDs give
    ''' Rows.Count of 4; code walking the rows must skip the row whose IsNewRow is True.
    ''' </summary>
    Friend WithEvents IDGrid As System.Windows.Forms.DataGridView
    Friend WithEvents IDCommandLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RemoveID As System.Windows.Forms.Button
    Friend WithEvents AddID As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel14 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelIndcanbaseLabel_PC_ECU As System.Windows.Forms.Label
    Friend WithEvents CanIDBaseToEcu_App As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel15 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelIndcanbaseLabel_ECU_PC As System.Windows.Forms.Label
    Friend WithEvents CanIDBaseToPC_App As System.Windows.Forms.TextBox
    Friend WithEvents TableLayout_ID_EFI As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EFI_id_label As System.Windows.Forms.Label
    Friend WithEvents CanAdrBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Holding each column in a field lets code read a cell as row.Cells(APP_EFI_ID.Index), which
    ''' still works when the user drags columns, since that changes DisplayIndex and not Index; a
    ''' cell never edited has Value Nothing.
    ''' </summary>
    Friend WithEvents APP_EFI_ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents APP_PC_ECU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents APP_ECU_PC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents KER_PC_ECU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents KER_ECU_PC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TranslationPanel As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Assigning a new Image to a PictureBox does not dispose the old one, which stays in memory
    ''' until disposed or collected.
    ''' </summary>
    Friend WithEvents TranslationPicture As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The same container rule as MSBLSB and LSBMSB keeps these two translation choices exclusive.
    ''' </summary>
    Friend WithEvents TranslationDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents TranslationEnabled As System.Windows.Forms.RadioButton
    Friend WithEvents TranslationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TraslationOptionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TranslationOptionsPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' The same range rule as GeneralProgressBar applies, and this bar keeps its own Value, Minimum
    ''' and Maximum.
    ''' </summary>
    Friend WithEvents TopProgressBar As System.Windows.Forms.ToolStripProgressBar
    ''' <summary>
    ''' A new Text on a ToolStripLabel appears only when the UI thread returns to its message loop,
    ''' so during long work on that thread the label keeps showing the old message.
    ''' </summary>
    Friend WithEvents TopMessage As System.Windows.Forms.ToolStripLabel

    ''' <summary>
    ''' Dim at class level makes these fields Private. stateFlag starts False, and storedValue1 to
    ''' storedValue4 start at 0 until assigned.
    ''' </summary>
    Dim stateFlag As Boolean
    ''' <summary>
    ''' The StoredTabPage fields are Public and stay Nothing until assigned. A page held here while
    ''' it is out of its TabControl is outside the form's control tree, so disposing the form does
    ''' not dispose that page.
    ''' </summary>
    Public StoredTabPage1 As TabPage
    Public StoredTabPage2 As TabPage
    Public StoredTabPage3 As TabPage
    Public StoredTabPage4 As TabPage
    Public StoredTabPage5 As TabPage
    Public StoredTabPage6 As TabPage

    ''' <summary>
    ''' Integer is 32-bit signed, from -2147483648 to 2147483647, and arithmetic past either end
    ''' throws OverflowException unless integer overflow checks are turned off.
    ''' </summary>
    Dim storedValue1 As Integer
    Dim storedValue2 As Integer
    Dim storedValue3 As Integer
    Dim storedValue4 As Integer
    ''' <summary>
    ''' Unlike ImageList1, ImageList2 is Private and not WithEvents, so only this class can reach it
    ''' and no Handles clause can target it.
    ''' </summary>
    Private ImageList2 As System.Windows.Forms.ImageList
End Class
End Namespace
