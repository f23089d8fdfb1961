Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSetCom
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
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetCom))
        Me.SettingsTab = New System.Windows.Forms.TabControl()
        Me.mainPage = New System.Windows.Forms.TabPage()
        Me.MaxModPerc = New DevComponents.Editors.IntegerInput()
        Me.MAXMODPERCLABEL = New System.Windows.Forms.Label()
        Me.RemoveDuplicateChannelsFromRecordingCheck = New System.Windows.Forms.CheckBox()
        Me.ValueSliderEnable = New System.Windows.Forms.CheckBox()
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED = New System.Windows.Forms.CheckBox()
        Me.F8online = New System.Windows.Forms.CheckBox()
        Me.F8offline = New System.Windows.Forms.CheckBox()
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro = New System.Windows.Forms.CheckBox()
        Me.DefaultDbAlignment = New System.Windows.Forms.CheckBox()
        Me.ActivateDockedTabs = New System.Windows.Forms.CheckBox()
        Me.DisplayPreviewImageMaxSize = New DevComponents.Editors.IntegerInput()
        Me.PotSideGridColumnCount = New DevComponents.Editors.IntegerInput()
        Me.PSGCC = New System.Windows.Forms.Label()
        Me.CustomLogSaveCheck = New System.Windows.Forms.CheckBox()
        Me.AsyncCheck = New System.Windows.Forms.CheckBox()
        Me.EnableSerialPorts = New System.Windows.Forms.CheckBox()
        Me.QuickPropertyAccess = New System.Windows.Forms.CheckBox()
        Me.showAllBpCheck = New System.Windows.Forms.CheckBox()
        Me.DPIXS = New System.Windows.Forms.Label()
        Me.DisplayPreviewEnable = New System.Windows.Forms.CheckBox()
        Me.PotOffAfterStore = New System.Windows.Forms.CheckBox()
        Me.learnEnable = New System.Windows.Forms.CheckBox()
        Me.Serial = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TCPPORT = New System.Windows.Forms.TextBox()
        Me.LabelTCPPort = New System.Windows.Forms.Label()
        Me.tcptype = New System.Windows.Forms.RadioButton()
        Me.serialcomtype = New System.Windows.Forms.RadioButton()
        Me.f6 = New System.Windows.Forms.GroupBox()
        Me.frame2 = New System.Windows.Forms.GroupBox()
        Me.BaudRate_1 = New System.Windows.Forms.RadioButton()
        Me.BaudRate_0 = New System.Windows.Forms.RadioButton()
        Me.frame1 = New System.Windows.Forms.GroupBox()
        Me.ListaCOM_AMC = New System.Windows.Forms.ListBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TCPPORTASAP = New System.Windows.Forms.TextBox()
        Me.LabelTCPPortAsap = New System.Windows.Forms.Label()
        Me.tcptypeAsap = New System.Windows.Forms.RadioButton()
        Me.serialcomtypeAsap = New System.Windows.Forms.RadioButton()
        Me.ASAPCOMCONTAINER = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ListaCOM_ASAP = New System.Windows.Forms.ListBox()
        Me.frame5 = New System.Windows.Forms.GroupBox()
        Me.BaudRateASAP_5 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_4 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_3 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_2 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_1 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_0 = New System.Windows.Forms.RadioButton()
        Me.frame4 = New System.Windows.Forms.GroupBox()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.MainSettingsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelloComandi = New System.Windows.Forms.Panel()
        Me.AsapPanel = New System.Windows.Forms.Panel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SettingsTab.SuspendLayout()
        Me.mainPage.SuspendLayout()
        CType(Me.MaxModPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DisplayPreviewImageMaxSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PotSideGridColumnCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Serial.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.f6.SuspendLayout()
        Me.frame2.SuspendLayout()
        Me.frame1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.ASAPCOMCONTAINER.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.frame5.SuspendLayout()
        Me.MainSettingsLayout.SuspendLayout()
        Me.PanelloComandi.SuspendLayout()
        Me.AsapPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SettingsTab
        '
        Me.SettingsTab.Controls.Add(Me.mainPage)
        Me.SettingsTab.Controls.Add(Me.Serial)
        Me.SettingsTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsTab.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SettingsTab.Location = New System.Drawing.Point(3, 3)
        Me.SettingsTab.Name = "SettingsTab"
        Me.SettingsTab.SelectedIndex = 0
        Me.SettingsTab.Size = New System.Drawing.Size(778, 496)
        Me.SettingsTab.TabIndex = 0
        '
        'mainPage
        '
        Me.mainPage.Controls.Add(Me.MaxModPerc)
        Me.mainPage.Controls.Add(Me.MAXMODPERCLABEL)
        Me.mainPage.Controls.Add(Me.RemoveDuplicateChannelsFromRecordingCheck)
        Me.mainPage.Controls.Add(Me.ValueSliderEnable)
        Me.mainPage.Controls.Add(Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED)
        Me.mainPage.Controls.Add(Me.F8online)
        Me.mainPage.Controls.Add(Me.F8offline)
        Me.mainPage.Controls.Add(Me.IlPuntoDiModificaSegueIlPuntoDiLavoro)
        Me.mainPage.Controls.Add(Me.DefaultDbAlignment)
        Me.mainPage.Controls.Add(Me.ActivateDockedTabs)
        Me.mainPage.Controls.Add(Me.DisplayPreviewImageMaxSize)
        Me.mainPage.Controls.Add(Me.PotSideGridColumnCount)
        Me.mainPage.Controls.Add(Me.PSGCC)
        Me.mainPage.Controls.Add(Me.CustomLogSaveCheck)
        Me.mainPage.Controls.Add(Me.AsyncCheck)
        Me.mainPage.Controls.Add(Me.EnableSerialPorts)
        Me.mainPage.Controls.Add(Me.QuickPropertyAccess)
        Me.mainPage.Controls.Add(Me.showAllBpCheck)
        Me.mainPage.Controls.Add(Me.DPIXS)
        Me.mainPage.Controls.Add(Me.DisplayPreviewEnable)
        Me.mainPage.Controls.Add(Me.PotOffAfterStore)
        Me.mainPage.Controls.Add(Me.learnEnable)
        Me.mainPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mainPage.Location = New System.Drawing.Point(4, 24)
        Me.mainPage.Name = "mainPage"
        Me.mainPage.Padding = New System.Windows.Forms.Padding(3)
        Me.mainPage.Size = New System.Drawing.Size(770, 468)
        Me.mainPage.TabIndex = 1
        Me.mainPage.Tag = "TAB1"
        Me.mainPage.Text = "main"
        Me.mainPage.UseVisualStyleBackColor = True
        '
        'MaxModPerc
        '
        Me.MaxModPerc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.MaxModPerc.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.MaxModPerc.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MaxModPerc.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.MaxModPerc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxModPerc.Location = New System.Drawing.Point(718, 353)
        Me.MaxModPerc.MaxValue = 100
        Me.MaxModPerc.MinValue = 1
        Me.MaxModPerc.Name = "MaxModPerc"
        Me.MaxModPerc.ShowUpDown = True
        Me.MaxModPerc.Size = New System.Drawing.Size(46, 21)
        Me.MaxModPerc.TabIndex = 16
        Me.MaxModPerc.Value = 1
        '
        'MAXMODPERCLABEL
        '
        Me.MAXMODPERCLABEL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MAXMODPERCLABEL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MAXMODPERCLABEL.Location = New System.Drawing.Point(289, 354)
        Me.MAXMODPERCLABEL.Name = "MAXMODPERCLABEL"
        Me.MAXMODPERCLABEL.Size = New System.Drawing.Size(423, 18)
        Me.MAXMODPERCLABEL.TabIndex = 21
        Me.MAXMODPERCLABEL.Tag = "MaxStepBetweenCurrentValueAndNewValue"
        Me.MAXMODPERCLABEL.Text = "max mod %"
        Me.MAXMODPERCLABEL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RemoveDuplicateChannelsFromRecordingCheck
        '
        Me.RemoveDuplicateChannelsFromRecordingCheck.AutoSize = True
        Me.RemoveDuplicateChannelsFromRecordingCheck.BackColor = System.Drawing.Color.Transparent
        Me.RemoveDuplicateChannelsFromRecordingCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.RemoveDuplicateChannelsFromRecordingCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveDuplicateChannelsFromRecordingCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RemoveDuplicateChannelsFromRecordingCheck.Location = New System.Drawing.Point(6, 290)
        Me.RemoveDuplicateChannelsFromRecordingCheck.Name = "RemoveDuplicateChannelsFromRecordingCheck"
        Me.RemoveDuplicateChannelsFromRecordingCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RemoveDuplicateChannelsFromRecordingCheck.Size = New System.Drawing.Size(262, 19)
        Me.RemoveDuplicateChannelsFromRecordingCheck.TabIndex = 13
        Me.RemoveDuplicateChannelsFromRecordingCheck.Tag = "CHKREMOVEDUPLICATECHANNELS"
        Me.RemoveDuplicateChannelsFromRecordingCheck.Text = "RemoveDuplicateChannelsFromRecording"
        Me.RemoveDuplicateChannelsFromRecordingCheck.UseVisualStyleBackColor = False
        '
        'ValueSliderEnable
        '
        Me.ValueSliderEnable.AutoSize = True
        Me.ValueSliderEnable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValueSliderEnable.Location = New System.Drawing.Point(6, 353)
        Me.ValueSliderEnable.Name = "ValueSliderEnable"
        Me.ValueSliderEnable.Size = New System.Drawing.Size(128, 19)
        Me.ValueSliderEnable.TabIndex = 15
        Me.ValueSliderEnable.Tag = "CHK15"
        Me.ValueSliderEnable.Text = "ValueSliderEnable"
        Me.ValueSliderEnable.UseVisualStyleBackColor = True
        '
        'MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED
        '
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.AutoSize = True
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.BackColor = System.Drawing.Color.Transparent
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Cursor = System.Windows.Forms.Cursors.Default
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Location = New System.Drawing.Point(6, 373)
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Name = "MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED"
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Size = New System.Drawing.Size(532, 19)
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.TabIndex = 17
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Tag = "MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED"
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.Text = "+/- or mouse or slider driven changes made to a value in the edit box are immedia" &
    "tely applied"
        Me.MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED.UseVisualStyleBackColor = False
        '
        'F8online
        '
        Me.F8online.AutoSize = True
        Me.F8online.BackColor = System.Drawing.Color.Transparent
        Me.F8online.Cursor = System.Windows.Forms.Cursors.Default
        Me.F8online.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.F8online.ForeColor = System.Drawing.SystemColors.ControlText
        Me.F8online.Location = New System.Drawing.Point(6, 443)
        Me.F8online.Name = "F8online"
        Me.F8online.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.F8online.Size = New System.Drawing.Size(221, 19)
        Me.F8online.TabIndex = 20
        Me.F8online.Tag = "F8_TO_CONFIRM_ONLINE_CHANGES"
        Me.F8online.Text = "F8 per confermare modifiche online"
        Me.F8online.UseVisualStyleBackColor = False
        '
        'F8offline
        '
        Me.F8offline.AutoSize = True
        Me.F8offline.BackColor = System.Drawing.Color.Transparent
        Me.F8offline.Cursor = System.Windows.Forms.Cursors.Default
        Me.F8offline.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.F8offline.ForeColor = System.Drawing.SystemColors.ControlText
        Me.F8offline.Location = New System.Drawing.Point(324, 443)
        Me.F8offline.Name = "F8offline"
        Me.F8offline.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.F8offline.Size = New System.Drawing.Size(220, 19)
        Me.F8offline.TabIndex = 21
        Me.F8offline.Tag = "F8_TO_CONFIRM_OFFLINE_CHANGES"
        Me.F8offline.Text = "F8 per confermare modifiche offline"
        Me.F8offline.UseVisualStyleBackColor = False
        Me.F8offline.Visible = False
        '
        'IlPuntoDiModificaSegueIlPuntoDiLavoro
        '
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.AutoSize = True
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.BackColor = System.Drawing.Color.Transparent
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Cursor = System.Windows.Forms.Cursors.Default
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Location = New System.Drawing.Point(6, 423)
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Name = "IlPuntoDiModificaSegueIlPuntoDiLavoro"
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Size = New System.Drawing.Size(177, 19)
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.TabIndex = 19
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Tag = "EDIT_POINT_WORKING_POINT"
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.Text = "punto modifica punto lavoro"
        Me.IlPuntoDiModificaSegueIlPuntoDiLavoro.UseVisualStyleBackColor = False
        '
        'DefaultDbAlignment
        '
        Me.DefaultDbAlignment.AutoSize = True
        Me.DefaultDbAlignment.BackColor = System.Drawing.Color.Transparent
        Me.DefaultDbAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.DefaultDbAlignment.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DefaultDbAlignment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DefaultDbAlignment.Location = New System.Drawing.Point(6, 207)
        Me.DefaultDbAlignment.Name = "DefaultDbAlignment"
        Me.DefaultDbAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DefaultDbAlignment.Size = New System.Drawing.Size(89, 19)
        Me.DefaultDbAlignment.TabIndex = 10
        Me.DefaultDbAlignment.Tag = "CHKDBALIGNDEFAULT"
        Me.DefaultDbAlignment.Text = "DefDBAlign"
        Me.DefaultDbAlignment.UseVisualStyleBackColor = False
        '
        'ActivateDockedTabs
        '
        Me.ActivateDockedTabs.AutoSize = True
        Me.ActivateDockedTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActivateDockedTabs.Location = New System.Drawing.Point(6, 97)
        Me.ActivateDockedTabs.Name = "ActivateDockedTabs"
        Me.ActivateDockedTabs.Size = New System.Drawing.Size(136, 19)
        Me.ActivateDockedTabs.TabIndex = 5
        Me.ActivateDockedTabs.Tag = "CHK14"
        Me.ActivateDockedTabs.Text = "ActivateDockedTabs"
        Me.ActivateDockedTabs.UseVisualStyleBackColor = True
        '
        'DisplayPreviewImageMaxSize
        '
        Me.DisplayPreviewImageMaxSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.DisplayPreviewImageMaxSize.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.DisplayPreviewImageMaxSize.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.DisplayPreviewImageMaxSize.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.DisplayPreviewImageMaxSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisplayPreviewImageMaxSize.Location = New System.Drawing.Point(691, 147)
        Me.DisplayPreviewImageMaxSize.MaxValue = 500
        Me.DisplayPreviewImageMaxSize.MinValue = 1
        Me.DisplayPreviewImageMaxSize.Name = "DisplayPreviewImageMaxSize"
        Me.DisplayPreviewImageMaxSize.ShowUpDown = True
        Me.DisplayPreviewImageMaxSize.Size = New System.Drawing.Size(72, 21)
        Me.DisplayPreviewImageMaxSize.TabIndex = 8
        Me.DisplayPreviewImageMaxSize.Value = 1
        '
        'PotSideGridColumnCount
        '
        Me.PotSideGridColumnCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.PotSideGridColumnCount.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.PotSideGridColumnCount.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.PotSideGridColumnCount.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.PotSideGridColumnCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PotSideGridColumnCount.Location = New System.Drawing.Point(691, 67)
        Me.PotSideGridColumnCount.MaxValue = 100
        Me.PotSideGridColumnCount.MinValue = 3
        Me.PotSideGridColumnCount.Name = "PotSideGridColumnCount"
        Me.PotSideGridColumnCount.ShowUpDown = True
        Me.PotSideGridColumnCount.Size = New System.Drawing.Size(73, 21)
        Me.PotSideGridColumnCount.TabIndex = 4
        Me.PotSideGridColumnCount.Value = 3
        '
        'PSGCC
        '
        Me.PSGCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PSGCC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PSGCC.Location = New System.Drawing.Point(6, 67)
        Me.PSGCC.Name = "PSGCC"
        Me.PSGCC.Size = New System.Drawing.Size(679, 20)
        Me.PSGCC.TabIndex = 3
        Me.PSGCC.Tag = "PotSideGridColumnCountLabel"
        Me.PSGCC.Text = "PotSideGridColumnCountLabel"
        Me.PSGCC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CustomLogSaveCheck
        '
        Me.CustomLogSaveCheck.AutoSize = True
        Me.CustomLogSaveCheck.BackColor = System.Drawing.Color.Transparent
        Me.CustomLogSaveCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.CustomLogSaveCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CustomLogSaveCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CustomLogSaveCheck.Location = New System.Drawing.Point(6, 267)
        Me.CustomLogSaveCheck.Name = "CustomLogSaveCheck"
        Me.CustomLogSaveCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CustomLogSaveCheck.Size = New System.Drawing.Size(57, 19)
        Me.CustomLogSaveCheck.TabIndex = 12
        Me.CustomLogSaveCheck.Tag = "CHKCUSTOMLOGFILE"
        Me.CustomLogSaveCheck.Text = "Cslog"
        Me.CustomLogSaveCheck.UseVisualStyleBackColor = False
        '
        'AsyncCheck
        '
        Me.AsyncCheck.AutoSize = True
        Me.AsyncCheck.BackColor = System.Drawing.Color.Transparent
        Me.AsyncCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.AsyncCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AsyncCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AsyncCheck.Location = New System.Drawing.Point(6, 237)
        Me.AsyncCheck.Name = "AsyncCheck"
        Me.AsyncCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AsyncCheck.Size = New System.Drawing.Size(57, 19)
        Me.AsyncCheck.TabIndex = 11
        Me.AsyncCheck.Tag = "CHKASYNC"
        Me.AsyncCheck.Text = "Async"
        Me.AsyncCheck.UseVisualStyleBackColor = False
        '
        'EnableSerialPorts
        '
        Me.EnableSerialPorts.AutoSize = True
        Me.EnableSerialPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EnableSerialPorts.Location = New System.Drawing.Point(6, 323)
        Me.EnableSerialPorts.Name = "EnableSerialPorts"
        Me.EnableSerialPorts.Size = New System.Drawing.Size(86, 19)
        Me.EnableSerialPorts.TabIndex = 14
        Me.EnableSerialPorts.Tag = "CHK11"
        Me.EnableSerialPorts.Text = "serial ports"
        Me.EnableSerialPorts.UseVisualStyleBackColor = True
        '
        'QuickPropertyAccess
        '
        Me.QuickPropertyAccess.AutoSize = True
        Me.QuickPropertyAccess.BackColor = System.Drawing.Color.Transparent
        Me.QuickPropertyAccess.Cursor = System.Windows.Forms.Cursors.Default
        Me.QuickPropertyAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuickPropertyAccess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.QuickPropertyAccess.Location = New System.Drawing.Point(6, 177)
        Me.QuickPropertyAccess.Name = "QuickPropertyAccess"
        Me.QuickPropertyAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QuickPropertyAccess.Size = New System.Drawing.Size(50, 19)
        Me.QuickPropertyAccess.TabIndex = 9
        Me.QuickPropertyAccess.Tag = "CHKQPA"
        Me.QuickPropertyAccess.Text = "QPA"
        Me.QuickPropertyAccess.UseVisualStyleBackColor = False
        '
        'showAllBpCheck
        '
        Me.showAllBpCheck.AutoSize = True
        Me.showAllBpCheck.BackColor = System.Drawing.Color.Transparent
        Me.showAllBpCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.showAllBpCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.showAllBpCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.showAllBpCheck.Location = New System.Drawing.Point(6, 403)
        Me.showAllBpCheck.Name = "showAllBpCheck"
        Me.showAllBpCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.showAllBpCheck.Size = New System.Drawing.Size(109, 19)
        Me.showAllBpCheck.TabIndex = 18
        Me.showAllBpCheck.Tag = "CHK20"
        Me.showAllBpCheck.Text = "mostra tutti i bp"
        Me.showAllBpCheck.UseVisualStyleBackColor = False
        '
        'DPIXS
        '
        Me.DPIXS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DPIXS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DPIXS.Location = New System.Drawing.Point(6, 147)
        Me.DPIXS.Name = "DPIXS"
        Me.DPIXS.Size = New System.Drawing.Size(679, 18)
        Me.DPIXS.TabIndex = 7
        Me.DPIXS.Tag = "TXT1"
        Me.DPIXS.Text = "maxsize"
        Me.DPIXS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DisplayPreviewEnable
        '
        Me.DisplayPreviewEnable.AutoSize = True
        Me.DisplayPreviewEnable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisplayPreviewEnable.Location = New System.Drawing.Point(6, 127)
        Me.DisplayPreviewEnable.Name = "DisplayPreviewEnable"
        Me.DisplayPreviewEnable.Size = New System.Drawing.Size(140, 19)
        Me.DisplayPreviewEnable.TabIndex = 6
        Me.DisplayPreviewEnable.Tag = "CHK12"
        Me.DisplayPreviewEnable.Text = "ShowDisplayPreview"
        Me.DisplayPreviewEnable.UseVisualStyleBackColor = True
        '
        'PotOffAfterStore
        '
        Me.PotOffAfterStore.AutoSize = True
        Me.PotOffAfterStore.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PotOffAfterStore.Location = New System.Drawing.Point(6, 47)
        Me.PotOffAfterStore.Name = "PotOffAfterStore"
        Me.PotOffAfterStore.Size = New System.Drawing.Size(112, 19)
        Me.PotOffAfterStore.TabIndex = 2
        Me.PotOffAfterStore.Tag = "CHK9"
        Me.PotOffAfterStore.Text = "PotOffAfterStore"
        Me.PotOffAfterStore.UseVisualStyleBackColor = True
        '
        'learnEnable
        '
        Me.learnEnable.AutoSize = True
        Me.learnEnable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.learnEnable.Location = New System.Drawing.Point(6, 17)
        Me.learnEnable.Name = "learnEnable"
        Me.learnEnable.Size = New System.Drawing.Size(93, 19)
        Me.learnEnable.TabIndex = 0
        Me.learnEnable.Tag = "CHK0"
        Me.learnEnable.Text = "learnEnable"
        Me.learnEnable.UseVisualStyleBackColor = True
        '
        'Serial
        '
        Me.Serial.Controls.Add(Me.GroupBox1)
        Me.Serial.Controls.Add(Me.tcptype)
        Me.Serial.Controls.Add(Me.serialcomtype)
        Me.Serial.Controls.Add(Me.f6)
        Me.Serial.Location = New System.Drawing.Point(4, 24)
        Me.Serial.Name = "Serial"
        Me.Serial.Padding = New System.Windows.Forms.Padding(3)
        Me.Serial.Size = New System.Drawing.Size(770, 468)
        Me.Serial.TabIndex = 0
        Me.Serial.Tag = "TAB0"
        Me.Serial.Text = "externalkbobs"
        Me.Serial.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TCPPORT)
        Me.GroupBox1.Controls.Add(Me.LabelTCPPort)
        Me.GroupBox1.Location = New System.Drawing.Point(170, 375)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(205, 39)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        '
        'TCPPORT
        '
        Me.TCPPORT.Location = New System.Drawing.Point(105, 13)
        Me.TCPPORT.Name = "TCPPORT"
        Me.TCPPORT.Size = New System.Drawing.Size(91, 21)
        Me.TCPPORT.TabIndex = 1
        '
        'LabelTCPPort
        '
        Me.LabelTCPPort.Location = New System.Drawing.Point(10, 12)
        Me.LabelTCPPort.Name = "LabelTCPPort"
        Me.LabelTCPPort.Size = New System.Drawing.Size(92, 21)
        Me.LabelTCPPort.TabIndex = 0
        Me.LabelTCPPort.Tag = "TCPPortLabel"
        Me.LabelTCPPort.Text = "port:"
        Me.LabelTCPPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tcptype
        '
        Me.tcptype.AutoSize = True
        Me.tcptype.Location = New System.Drawing.Point(14, 391)
        Me.tcptype.Name = "tcptype"
        Me.tcptype.Size = New System.Drawing.Size(41, 19)
        Me.tcptype.TabIndex = 2
        Me.tcptype.Tag = "Tcp"
        Me.tcptype.Text = "tcp"
        Me.tcptype.UseVisualStyleBackColor = True
        '
        'serialcomtype
        '
        Me.serialcomtype.AutoSize = True
        Me.serialcomtype.Checked = True
        Me.serialcomtype.Location = New System.Drawing.Point(14, 50)
        Me.serialcomtype.Name = "serialcomtype"
        Me.serialcomtype.Size = New System.Drawing.Size(76, 19)
        Me.serialcomtype.TabIndex = 0
        Me.serialcomtype.TabStop = True
        Me.serialcomtype.Tag = "SerialPort"
        Me.serialcomtype.Text = "serialport"
        Me.serialcomtype.UseVisualStyleBackColor = True
        '
        'f6
        '
        Me.f6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.f6.Controls.Add(Me.frame2)
        Me.f6.Controls.Add(Me.frame1)
        Me.f6.Location = New System.Drawing.Point(170, 6)
        Me.f6.Name = "f6"
        Me.f6.Size = New System.Drawing.Size(444, 307)
        Me.f6.TabIndex = 1
        Me.f6.TabStop = False
        Me.f6.Tag = ""
        '
        'frame2
        '
        Me.frame2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frame2.Controls.Add(Me.BaudRate_1)
        Me.frame2.Controls.Add(Me.BaudRate_0)
        Me.frame2.Location = New System.Drawing.Point(288, 18)
        Me.frame2.Name = "frame2"
        Me.frame2.Size = New System.Drawing.Size(150, 283)
        Me.frame2.TabIndex = 1
        Me.frame2.TabStop = False
        Me.frame2.Tag = "FRAME2"
        Me.frame2.Text = "f2"
        '
        'BaudRate_1
        '
        Me.BaudRate_1.AutoSize = True
        Me.BaudRate_1.Location = New System.Drawing.Point(6, 42)
        Me.BaudRate_1.Name = "BaudRate_1"
        Me.BaudRate_1.Size = New System.Drawing.Size(60, 19)
        Me.BaudRate_1.TabIndex = 1
        Me.BaudRate_1.TabStop = True
        Me.BaudRate_1.Text = "19200"
        Me.BaudRate_1.UseVisualStyleBackColor = True
        '
        'BaudRate_0
        '
        Me.BaudRate_0.AutoSize = True
        Me.BaudRate_0.Location = New System.Drawing.Point(6, 18)
        Me.BaudRate_0.Name = "BaudRate_0"
        Me.BaudRate_0.Size = New System.Drawing.Size(53, 19)
        Me.BaudRate_0.TabIndex = 0
        Me.BaudRate_0.TabStop = True
        Me.BaudRate_0.Text = "9600"
        Me.BaudRate_0.UseVisualStyleBackColor = True
        '
        'frame1
        '
        Me.frame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.frame1.Controls.Add(Me.ListaCOM_AMC)
        Me.frame1.Location = New System.Drawing.Point(6, 18)
        Me.frame1.Name = "frame1"
        Me.frame1.Size = New System.Drawing.Size(276, 283)
        Me.frame1.TabIndex = 0
        Me.frame1.TabStop = False
        Me.frame1.Tag = "FRAME1"
        Me.frame1.Text = "f1"
        '
        'ListaCOM_AMC
        '
        Me.ListaCOM_AMC.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaCOM_AMC.FormattingEnabled = True
        Me.ListaCOM_AMC.ItemHeight = 15
        Me.ListaCOM_AMC.Location = New System.Drawing.Point(6, 22)
        Me.ListaCOM_AMC.Name = "ListaCOM_AMC"
        Me.ListaCOM_AMC.Size = New System.Drawing.Size(264, 214)
        Me.ListaCOM_AMC.Sorted = True
        Me.ListaCOM_AMC.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TCPPORTASAP)
        Me.GroupBox3.Controls.Add(Me.LabelTCPPortAsap)
        Me.GroupBox3.Location = New System.Drawing.Point(198, 372)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(205, 39)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        '
        'TCPPORTASAP
        '
        Me.TCPPORTASAP.Location = New System.Drawing.Point(105, 13)
        Me.TCPPORTASAP.Name = "TCPPORTASAP"
        Me.TCPPORTASAP.Size = New System.Drawing.Size(91, 20)
        Me.TCPPORTASAP.TabIndex = 1
        Me.TCPPORTASAP.TabStop = False
        '
        'LabelTCPPortAsap
        '
        Me.LabelTCPPortAsap.Location = New System.Drawing.Point(10, 12)
        Me.LabelTCPPortAsap.Name = "LabelTCPPortAsap"
        Me.LabelTCPPortAsap.Size = New System.Drawing.Size(92, 21)
        Me.LabelTCPPortAsap.TabIndex = 0
        Me.LabelTCPPortAsap.Tag = "TCPPortLabel"
        Me.LabelTCPPortAsap.Text = "port:"
        Me.LabelTCPPortAsap.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tcptypeAsap
        '
        Me.tcptypeAsap.AutoSize = True
        Me.tcptypeAsap.Location = New System.Drawing.Point(42, 388)
        Me.tcptypeAsap.Name = "tcptypeAsap"
        Me.tcptypeAsap.Size = New System.Drawing.Size(40, 17)
        Me.tcptypeAsap.TabIndex = 2
        Me.tcptypeAsap.Tag = "Tcp"
        Me.tcptypeAsap.Text = "tcp"
        Me.tcptypeAsap.UseVisualStyleBackColor = True
        '
        'serialcomtypeAsap
        '
        Me.serialcomtypeAsap.AutoSize = True
        Me.serialcomtypeAsap.Checked = True
        Me.serialcomtypeAsap.Location = New System.Drawing.Point(42, 47)
        Me.serialcomtypeAsap.Name = "serialcomtypeAsap"
        Me.serialcomtypeAsap.Size = New System.Drawing.Size(67, 17)
        Me.serialcomtypeAsap.TabIndex = 0
        Me.serialcomtypeAsap.TabStop = True
        Me.serialcomtypeAsap.Tag = "SerialPort"
        Me.serialcomtypeAsap.Text = "serialport"
        Me.serialcomtypeAsap.UseVisualStyleBackColor = True
        '
        'ASAPCOMCONTAINER
        '
        Me.ASAPCOMCONTAINER.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ASAPCOMCONTAINER.Controls.Add(Me.GroupBox2)
        Me.ASAPCOMCONTAINER.Controls.Add(Me.frame5)
        Me.ASAPCOMCONTAINER.Controls.Add(Me.frame4)
        Me.ASAPCOMCONTAINER.Location = New System.Drawing.Point(316, 3)
        Me.ASAPCOMCONTAINER.Name = "ASAPCOMCONTAINER"
        Me.ASAPCOMCONTAINER.Size = New System.Drawing.Size(444, 310)
        Me.ASAPCOMCONTAINER.TabIndex = 1
        Me.ASAPCOMCONTAINER.TabStop = False
        Me.ASAPCOMCONTAINER.Tag = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ListaCOM_ASAP)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 18)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(276, 285)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "FRAME1"
        Me.GroupBox2.Text = "f1"
        '
        'ListaCOM_ASAP
        '
        Me.ListaCOM_ASAP.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaCOM_ASAP.FormattingEnabled = True
        Me.ListaCOM_ASAP.Location = New System.Drawing.Point(6, 22)
        Me.ListaCOM_ASAP.Name = "ListaCOM_ASAP"
        Me.ListaCOM_ASAP.Size = New System.Drawing.Size(264, 251)
        Me.ListaCOM_ASAP.Sorted = True
        Me.ListaCOM_ASAP.TabIndex = 0
        Me.ListaCOM_ASAP.TabStop = False
        '
        'frame5
        '
        Me.frame5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frame5.Controls.Add(Me.BaudRateASAP_5)
        Me.frame5.Controls.Add(Me.BaudRateASAP_4)
        Me.frame5.Controls.Add(Me.BaudRateASAP_3)
        Me.frame5.Controls.Add(Me.BaudRateASAP_2)
        Me.frame5.Controls.Add(Me.BaudRateASAP_1)
        Me.frame5.Controls.Add(Me.BaudRateASAP_0)
        Me.frame5.Location = New System.Drawing.Point(288, 18)
        Me.frame5.Name = "frame5"
        Me.frame5.Size = New System.Drawing.Size(150, 285)
        Me.frame5.TabIndex = 2
        Me.frame5.TabStop = False
        Me.frame5.Tag = "FRAME5"
        Me.frame5.Text = "f5"
        '
        'BaudRateASAP_5
        '
        Me.BaudRateASAP_5.AutoSize = True
        Me.BaudRateASAP_5.Location = New System.Drawing.Point(6, 132)
        Me.BaudRateASAP_5.Name = "BaudRateASAP_5"
        Me.BaudRateASAP_5.Size = New System.Drawing.Size(61, 17)
        Me.BaudRateASAP_5.TabIndex = 5
        Me.BaudRateASAP_5.Text = "115200"
        Me.BaudRateASAP_5.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_4
        '
        Me.BaudRateASAP_4.AutoSize = True
        Me.BaudRateASAP_4.Location = New System.Drawing.Point(6, 110)
        Me.BaudRateASAP_4.Name = "BaudRateASAP_4"
        Me.BaudRateASAP_4.Size = New System.Drawing.Size(55, 17)
        Me.BaudRateASAP_4.TabIndex = 4
        Me.BaudRateASAP_4.Text = "57600"
        Me.BaudRateASAP_4.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_3
        '
        Me.BaudRateASAP_3.AutoSize = True
        Me.BaudRateASAP_3.Location = New System.Drawing.Point(6, 86)
        Me.BaudRateASAP_3.Name = "BaudRateASAP_3"
        Me.BaudRateASAP_3.Size = New System.Drawing.Size(55, 17)
        Me.BaudRateASAP_3.TabIndex = 3
        Me.BaudRateASAP_3.Text = "38400"
        Me.BaudRateASAP_3.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_2
        '
        Me.BaudRateASAP_2.AutoSize = True
        Me.BaudRateASAP_2.Location = New System.Drawing.Point(6, 64)
        Me.BaudRateASAP_2.Name = "BaudRateASAP_2"
        Me.BaudRateASAP_2.Size = New System.Drawing.Size(55, 17)
        Me.BaudRateASAP_2.TabIndex = 2
        Me.BaudRateASAP_2.Text = "28800"
        Me.BaudRateASAP_2.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_1
        '
        Me.BaudRateASAP_1.AutoSize = True
        Me.BaudRateASAP_1.Location = New System.Drawing.Point(6, 42)
        Me.BaudRateASAP_1.Name = "BaudRateASAP_1"
        Me.BaudRateASAP_1.Size = New System.Drawing.Size(55, 17)
        Me.BaudRateASAP_1.TabIndex = 1
        Me.BaudRateASAP_1.Text = "19200"
        Me.BaudRateASAP_1.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_0
        '
        Me.BaudRateASAP_0.AutoSize = True
        Me.BaudRateASAP_0.Location = New System.Drawing.Point(6, 18)
        Me.BaudRateASAP_0.Name = "BaudRateASAP_0"
        Me.BaudRateASAP_0.Size = New System.Drawing.Size(49, 17)
        Me.BaudRateASAP_0.TabIndex = 0
        Me.BaudRateASAP_0.Text = "9600"
        Me.BaudRateASAP_0.UseVisualStyleBackColor = True
        '
        'frame4
        '
        Me.frame4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frame4.Location = New System.Drawing.Point(6, 18)
        Me.frame4.Name = "frame4"
        Me.frame4.Size = New System.Drawing.Size(50, 285)
        Me.frame4.TabIndex = 1
        Me.frame4.TabStop = False
        Me.frame4.Tag = "FRAME4"
        Me.frame4.Text = "f4"
        '
        'ButtonOk
        '
        Me.ButtonOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonOk.Location = New System.Drawing.Point(516, 2)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(118, 28)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Tag = "CMD0"
        Me.ButtonOk.Text = "o"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.Location = New System.Drawing.Point(656, 2)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(118, 28)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Tag = "CMD1"
        Me.ButtonCancel.Text = "c"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'MainSettingsLayout
        '
        Me.MainSettingsLayout.ColumnCount = 1
        Me.MainSettingsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainSettingsLayout.Controls.Add(Me.PanelloComandi, 0, 2)
        Me.MainSettingsLayout.Controls.Add(Me.SettingsTab, 0, 0)
        Me.MainSettingsLayout.Controls.Add(Me.AsapPanel, 0, 1)
        Me.MainSettingsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSettingsLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainSettingsLayout.Name = "MainSettingsLayout"
        Me.MainSettingsLayout.RowCount = 3
        Me.MainSettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainSettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
        Me.MainSettingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.MainSettingsLayout.Size = New System.Drawing.Size(784, 542)
        Me.MainSettingsLayout.TabIndex = 3
        '
        'PanelloComandi
        '
        Me.PanelloComandi.Controls.Add(Me.ButtonCancel)
        Me.PanelloComandi.Controls.Add(Me.ButtonOk)
        Me.PanelloComandi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelloComandi.Location = New System.Drawing.Point(3, 506)
        Me.PanelloComandi.Name = "PanelloComandi"
        Me.PanelloComandi.Size = New System.Drawing.Size(778, 33)
        Me.PanelloComandi.TabIndex = 4
        '
        'AsapPanel
        '
        Me.AsapPanel.Controls.Add(Me.GroupBox3)
        Me.AsapPanel.Controls.Add(Me.ASAPCOMCONTAINER)
        Me.AsapPanel.Controls.Add(Me.tcptypeAsap)
        Me.AsapPanel.Controls.Add(Me.serialcomtypeAsap)
        Me.AsapPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AsapPanel.Location = New System.Drawing.Point(3, 505)
        Me.AsapPanel.Name = "AsapPanel"
        Me.AsapPanel.Size = New System.Drawing.Size(778, 1)
        Me.AsapPanel.TabIndex = 5
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'frmSetCom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(784, 542)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainSettingsLayout)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmSetCom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "TAB0"
        Me.Text = "frmSetCom"
        Me.SettingsTab.ResumeLayout(False)
        Me.mainPage.ResumeLayout(False)
        Me.mainPage.PerformLayout()
        CType(Me.MaxModPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DisplayPreviewImageMaxSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PotSideGridColumnCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Serial.ResumeLayout(False)
        Me.Serial.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.f6.ResumeLayout(False)
        Me.frame2.ResumeLayout(False)
        Me.frame2.PerformLayout()
        Me.frame1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ASAPCOMCONTAINER.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.frame5.ResumeLayout(False)
        Me.frame5.PerformLayout()
        Me.MainSettingsLayout.ResumeLayout(False)
        Me.PanelloComandi.ResumeLayout(False)
        Me.AsapPanel.ResumeLayout(False)
        Me.AsapPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SettingsTab As System.Windows.Forms.TabControl
    Friend WithEvents Serial As System.Windows.Forms.TabPage
    Friend WithEvents mainPage As System.Windows.Forms.TabPage
    Friend WithEvents ASAPCOMCONTAINER As System.Windows.Forms.GroupBox
    Friend WithEvents f6 As System.Windows.Forms.GroupBox
    Friend WithEvents frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents EnableSerialPorts As System.Windows.Forms.CheckBox
    Friend WithEvents frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents BaudRateASAP_3 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_2 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_1 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_0 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRate_1 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRate_0 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_5 As System.Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_4 As System.Windows.Forms.RadioButton
    Friend WithEvents PotOffAfterStore As System.Windows.Forms.CheckBox
    Friend WithEvents learnEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents MainSettingsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelloComandi As System.Windows.Forms.Panel
    Friend WithEvents ListaCOM_ASAP As System.Windows.Forms.ListBox
    Friend WithEvents ListaCOM_AMC As System.Windows.Forms.ListBox
    Friend WithEvents DPIXS As System.Windows.Forms.Label
    Friend WithEvents DisplayPreviewEnable As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents showAllBpCheck As System.Windows.Forms.CheckBox
    Public WithEvents QuickPropertyAccess As System.Windows.Forms.CheckBox
    Public WithEvents AsyncCheck As System.Windows.Forms.CheckBox
    Public WithEvents CustomLogSaveCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TCPPORT As System.Windows.Forms.TextBox
    Friend WithEvents LabelTCPPort As System.Windows.Forms.Label
    Friend WithEvents tcptype As System.Windows.Forms.RadioButton
    Friend WithEvents serialcomtype As System.Windows.Forms.RadioButton
    Friend WithEvents PSGCC As System.Windows.Forms.Label
    Friend WithEvents PotSideGridColumnCount As DevComponents.Editors.IntegerInput
    Friend WithEvents DisplayPreviewImageMaxSize As DevComponents.Editors.IntegerInput
    Friend WithEvents ActivateDockedTabs As System.Windows.Forms.CheckBox
    Public WithEvents DefaultDbAlignment As System.Windows.Forms.CheckBox
    Public WithEvents IlPuntoDiModificaSegueIlPuntoDiLavoro As System.Windows.Forms.CheckBox
    Public WithEvents F8online As System.Windows.Forms.CheckBox
    Public WithEvents F8offline As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TCPPORTASAP As System.Windows.Forms.TextBox
    Friend WithEvents LabelTCPPortAsap As System.Windows.Forms.Label
    Friend WithEvents tcptypeAsap As System.Windows.Forms.RadioButton
    Friend WithEvents serialcomtypeAsap As System.Windows.Forms.RadioButton
    Public WithEvents MOUSE_OR_SLIDER_DRIVEN_CHANGES_IN_THE_EDIT_BOX_ARE_IMMEDIATELY_APPLIED As System.Windows.Forms.CheckBox
    Friend WithEvents ValueSliderEnable As System.Windows.Forms.CheckBox
    Friend WithEvents AsapPanel As System.Windows.Forms.Panel
    Public WithEvents RemoveDuplicateChannelsFromRecordingCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MaxModPerc As DevComponents.Editors.IntegerInput
    Friend WithEvents MAXMODPERCLABEL As System.Windows.Forms.Label
End Class
End Namespace
