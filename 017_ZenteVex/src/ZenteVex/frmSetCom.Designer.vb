Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetCom
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata in Progettazione Windows Form.  
    ' Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainLayOut = New System.Windows.Forms.TableLayoutPanel()
        Me.NewKernelFilesTransmission = New System.Windows.Forms.CheckBox()
        Me.LetturaMemoriaEnabled = New System.Windows.Forms.CheckBox()
        Me.showActiveDeviceCheck = New System.Windows.Forms.CheckBox()
        Me.GroupNameDate = New System.Windows.Forms.GroupBox()
        Me.NameAndDateChange = New System.Windows.Forms.CheckBox()
        Me.NameAndDateChangeConfirmation = New System.Windows.Forms.CheckBox()
        Me.continuouslyReadECUID = New System.Windows.Forms.CheckBox()
        Me._DiagnosiOutput_0 = New System.Windows.Forms.CheckBox()
        Me._CRPenable_0 = New System.Windows.Forms.CheckBox()
        Me.HDPCRPGroup = New System.Windows.Forms.GroupBox()
        Me._HDRCRPManagement_0 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ShowDeviceName = New System.Windows.Forms.CheckBox()
        Me.IncludeDeviceNameInCRPFiles = New System.Windows.Forms.CheckBox()
        Me.VisualizzaStatoCriptatura = New System.Windows.Forms.CheckBox()
        Me.RemovableDrivesDetectionCheckBox = New System.Windows.Forms.CheckBox()
        Me.AutomaticallySelectTheSameDeviceInAllPages = New System.Windows.Forms.CheckBox()
        Me.CustomToolsCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupMD5 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanelMD5 = New System.Windows.Forms.TableLayoutPanel()
        Me.calculateMD5ofDownloadedCalibrations = New System.Windows.Forms.CheckBox()
        Me.ShowMD5VerificationCommand = New System.Windows.Forms.CheckBox()
        Me.ResetTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me._ResetDiagEnable_0 = New System.Windows.Forms.CheckBox()
        Me._CounterReset_0 = New System.Windows.Forms.CheckBox()
        Me.SpecialCalibrationLayout = New System.Windows.Forms.TableLayoutPanel()
        Me._LEARNENABLE_0 = New System.Windows.Forms.CheckBox()
        Me._setupmap_0 = New System.Windows.Forms.CheckBox()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DriveOptionsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.NetworkDrivesDetectionCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainLayOut.SuspendLayout()
        Me.GroupNameDate.SuspendLayout()
        Me.HDPCRPGroup.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupMD5.SuspendLayout()
        Me.TableLayoutPanelMD5.SuspendLayout()
        Me.ResetTableLayoutPanel.SuspendLayout()
        Me.SpecialCalibrationLayout.SuspendLayout()
        Me.DriveOptionsLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainLayOut
        '
        Me.MainLayOut.ColumnCount = 1
        Me.MainLayOut.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.Controls.Add(Me.NewKernelFilesTransmission, 0, 5)
        Me.MainLayOut.Controls.Add(Me.LetturaMemoriaEnabled, 0, 8)
        Me.MainLayOut.Controls.Add(Me.showActiveDeviceCheck, 0, 18)
        Me.MainLayOut.Controls.Add(Me.GroupNameDate, 0, 16)
        Me.MainLayOut.Controls.Add(Me.continuouslyReadECUID, 0, 12)
        Me.MainLayOut.Controls.Add(Me._DiagnosiOutput_0, 0, 10)
        Me.MainLayOut.Controls.Add(Me._CRPenable_0, 0, 6)
        Me.MainLayOut.Controls.Add(Me.HDPCRPGroup, 0, 4)
        Me.MainLayOut.Controls.Add(Me.VisualizzaStatoCriptatura, 0, 13)
        Me.MainLayOut.Controls.Add(Me.AutomaticallySelectTheSameDeviceInAllPages, 0, 19)
        Me.MainLayOut.Controls.Add(Me.CustomToolsCheckBox, 0, 1)
        Me.MainLayOut.Controls.Add(Me.GroupMD5, 0, 2)
        Me.MainLayOut.Controls.Add(Me.ResetTableLayoutPanel, 0, 9)
        Me.MainLayOut.Controls.Add(Me.SpecialCalibrationLayout, 0, 0)
        Me.MainLayOut.Controls.Add(Me.DriveOptionsLayout, 0, 15)
        Me.MainLayOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayOut.Location = New System.Drawing.Point(0, 0)
        Me.MainLayOut.Name = "MainLayOut"
        Me.MainLayOut.RowCount = 21
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 53.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.MainLayOut.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayOut.Size = New System.Drawing.Size(400, 700)
        Me.MainLayOut.TabIndex = 0
        '
        'NewKernelFilesTransmission
        '
        Me.NewKernelFilesTransmission.BackColor = System.Drawing.SystemColors.Control
        Me.NewKernelFilesTransmission.Cursor = System.Windows.Forms.Cursors.Default
        Me.NewKernelFilesTransmission.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewKernelFilesTransmission.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NewKernelFilesTransmission.Location = New System.Drawing.Point(0, 191)
        Me.NewKernelFilesTransmission.Margin = New System.Windows.Forms.Padding(0)
        Me.NewKernelFilesTransmission.Name = "NewKernelFilesTransmission"
        Me.NewKernelFilesTransmission.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NewKernelFilesTransmission.Size = New System.Drawing.Size(400, 24)
        Me.NewKernelFilesTransmission.TabIndex = 4
        Me.NewKernelFilesTransmission.Tag = "CHK6"
        Me.NewKernelFilesTransmission.Text = "NKFT"
        Me.NewKernelFilesTransmission.UseVisualStyleBackColor = False
        '
        'LetturaMemoriaEnabled
        '
        Me.LetturaMemoriaEnabled.BackColor = System.Drawing.SystemColors.Control
        Me.LetturaMemoriaEnabled.Cursor = System.Windows.Forms.Cursors.Default
        Me.LetturaMemoriaEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LetturaMemoriaEnabled.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LetturaMemoriaEnabled.Location = New System.Drawing.Point(0, 249)
        Me.LetturaMemoriaEnabled.Margin = New System.Windows.Forms.Padding(0)
        Me.LetturaMemoriaEnabled.Name = "LetturaMemoriaEnabled"
        Me.LetturaMemoriaEnabled.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LetturaMemoriaEnabled.Size = New System.Drawing.Size(400, 24)
        Me.LetturaMemoriaEnabled.TabIndex = 6
        Me.LetturaMemoriaEnabled.Tag = "MEMORY_AREAS_READING"
        Me.LetturaMemoriaEnabled.Text = "ReadMemory"
        Me.LetturaMemoriaEnabled.UseVisualStyleBackColor = False
        '
        'showActiveDeviceCheck
        '
        Me.showActiveDeviceCheck.BackColor = System.Drawing.SystemColors.Control
        Me.showActiveDeviceCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.showActiveDeviceCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.showActiveDeviceCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.showActiveDeviceCheck.Location = New System.Drawing.Point(0, 503)
        Me.showActiveDeviceCheck.Margin = New System.Windows.Forms.Padding(0)
        Me.showActiveDeviceCheck.Name = "showActiveDeviceCheck"
        Me.showActiveDeviceCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.showActiveDeviceCheck.Size = New System.Drawing.Size(400, 24)
        Me.showActiveDeviceCheck.TabIndex = 13
        Me.showActiveDeviceCheck.Tag = "SHOW_DEVICE_STATUS_ICON"
        Me.showActiveDeviceCheck.Text = "mostra colonna 'usato da display' nelle liste device"
        Me.showActiveDeviceCheck.UseVisualStyleBackColor = False
        Me.showActiveDeviceCheck.Visible = False
        '
        'GroupNameDate
        '
        Me.GroupNameDate.Controls.Add(Me.NameAndDateChange)
        Me.GroupNameDate.Controls.Add(Me.NameAndDateChangeConfirmation)
        Me.GroupNameDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupNameDate.Location = New System.Drawing.Point(3, 416)
        Me.GroupNameDate.Name = "GroupNameDate"
        Me.GroupNameDate.Size = New System.Drawing.Size(394, 74)
        Me.GroupNameDate.TabIndex = 12
        Me.GroupNameDate.TabStop = False
        Me.GroupNameDate.Tag = "GROUP_NAMEDATE"
        Me.GroupNameDate.Text = "name date"
        '
        'NameAndDateChange
        '
        Me.NameAndDateChange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NameAndDateChange.AutoSize = True
        Me.NameAndDateChange.Location = New System.Drawing.Point(6, 18)
        Me.NameAndDateChange.Margin = New System.Windows.Forms.Padding(0)
        Me.NameAndDateChange.Name = "NameAndDateChange"
        Me.NameAndDateChange.Size = New System.Drawing.Size(195, 17)
        Me.NameAndDateChange.TabIndex = 0
        Me.NameAndDateChange.Tag = "CHK20"
        Me.NameAndDateChange.Text = "modifica nome e data in salvataggio"
        Me.NameAndDateChange.UseVisualStyleBackColor = True
        '
        'NameAndDateChangeConfirmation
        '
        Me.NameAndDateChangeConfirmation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NameAndDateChangeConfirmation.AutoSize = True
        Me.NameAndDateChangeConfirmation.Enabled = False
        Me.NameAndDateChangeConfirmation.Location = New System.Drawing.Point(12, 44)
        Me.NameAndDateChangeConfirmation.Margin = New System.Windows.Forms.Padding(0)
        Me.NameAndDateChangeConfirmation.Name = "NameAndDateChangeConfirmation"
        Me.NameAndDateChangeConfirmation.Size = New System.Drawing.Size(154, 17)
        Me.NameAndDateChangeConfirmation.TabIndex = 1
        Me.NameAndDateChangeConfirmation.Tag = "CHK21"
        Me.NameAndDateChangeConfirmation.Text = "richiesta conferma modifica"
        Me.NameAndDateChangeConfirmation.UseVisualStyleBackColor = True
        '
        'continuouslyReadECUID
        '
        Me.continuouslyReadECUID.BackColor = System.Drawing.SystemColors.Control
        Me.continuouslyReadECUID.Cursor = System.Windows.Forms.Cursors.Default
        Me.continuouslyReadECUID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.continuouslyReadECUID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.continuouslyReadECUID.Location = New System.Drawing.Point(0, 331)
        Me.continuouslyReadECUID.Margin = New System.Windows.Forms.Padding(0)
        Me.continuouslyReadECUID.Name = "continuouslyReadECUID"
        Me.continuouslyReadECUID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.continuouslyReadECUID.Size = New System.Drawing.Size(400, 24)
        Me.continuouslyReadECUID.TabIndex = 9
        Me.continuouslyReadECUID.Tag = "CONTINUOUSLY_CHECK_SOURCE_ID"
        Me.continuouslyReadECUID.Text = "verifica continua coerenza device firmware"
        Me.continuouslyReadECUID.UseVisualStyleBackColor = False
        '
        '_DiagnosiOutput_0
        '
        Me._DiagnosiOutput_0.BackColor = System.Drawing.SystemColors.Control
        Me._DiagnosiOutput_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._DiagnosiOutput_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._DiagnosiOutput_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DiagnosiOutput_0.Location = New System.Drawing.Point(0, 297)
        Me._DiagnosiOutput_0.Margin = New System.Windows.Forms.Padding(0)
        Me._DiagnosiOutput_0.Name = "_DiagnosiOutput_0"
        Me._DiagnosiOutput_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._DiagnosiOutput_0.Size = New System.Drawing.Size(400, 24)
        Me._DiagnosiOutput_0.TabIndex = 8
        Me._DiagnosiOutput_0.Tag = "CHK10"
        Me._DiagnosiOutput_0.Text = "OutputDiagnosis"
        Me._DiagnosiOutput_0.UseVisualStyleBackColor = False
        '
        '_CRPenable_0
        '
        Me._CRPenable_0.BackColor = System.Drawing.SystemColors.Control
        Me._CRPenable_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._CRPenable_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._CRPenable_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CRPenable_0.Location = New System.Drawing.Point(0, 215)
        Me._CRPenable_0.Margin = New System.Windows.Forms.Padding(0)
        Me._CRPenable_0.Name = "_CRPenable_0"
        Me._CRPenable_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CRPenable_0.Size = New System.Drawing.Size(400, 24)
        Me._CRPenable_0.TabIndex = 5
        Me._CRPenable_0.Tag = "CHK8"
        Me._CRPenable_0.Text = "crpenable"
        Me._CRPenable_0.UseVisualStyleBackColor = False
        '
        'HDPCRPGroup
        '
        Me.HDPCRPGroup.Controls.Add(Me._HDRCRPManagement_0)
        Me.HDPCRPGroup.Controls.Add(Me.TableLayoutPanel2)
        Me.HDPCRPGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HDPCRPGroup.Location = New System.Drawing.Point(3, 114)
        Me.HDPCRPGroup.Name = "HDPCRPGroup"
        Me.HDPCRPGroup.Size = New System.Drawing.Size(394, 74)
        Me.HDPCRPGroup.TabIndex = 3
        Me.HDPCRPGroup.TabStop = False
        Me.HDPCRPGroup.Text = "HDP/CRP"
        '
        '_HDRCRPManagement_0
        '
        Me._HDRCRPManagement_0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._HDRCRPManagement_0.AutoSize = True
        Me._HDRCRPManagement_0.BackColor = System.Drawing.SystemColors.Control
        Me._HDRCRPManagement_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._HDRCRPManagement_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._HDRCRPManagement_0.Location = New System.Drawing.Point(6, 18)
        Me._HDRCRPManagement_0.Margin = New System.Windows.Forms.Padding(0)
        Me._HDRCRPManagement_0.Name = "_HDRCRPManagement_0"
        Me._HDRCRPManagement_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._HDRCRPManagement_0.Size = New System.Drawing.Size(137, 17)
        Me._HDRCRPManagement_0.TabIndex = 0
        Me._HDRCRPManagement_0.Tag = "CHK5"
        Me._HDRCRPManagement_0.Text = "HDRCRP Management"
        Me._HDRCRPManagement_0.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ShowDeviceName, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.IncludeDeviceNameInCRPFiles, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(12, 42)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(376, 28)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'ShowDeviceName
        '
        Me.ShowDeviceName.AutoSize = True
        Me.ShowDeviceName.BackColor = System.Drawing.SystemColors.Control
        Me.ShowDeviceName.Cursor = System.Windows.Forms.Cursors.Default
        Me.ShowDeviceName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowDeviceName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ShowDeviceName.Location = New System.Drawing.Point(0, 0)
        Me.ShowDeviceName.Margin = New System.Windows.Forms.Padding(0)
        Me.ShowDeviceName.Name = "ShowDeviceName"
        Me.ShowDeviceName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowDeviceName.Size = New System.Drawing.Size(188, 28)
        Me.ShowDeviceName.TabIndex = 0
        Me.ShowDeviceName.Tag = "CHK30"
        Me.ShowDeviceName.Text = "show device name"
        Me.ShowDeviceName.UseVisualStyleBackColor = False
        '
        'IncludeDeviceNameInCRPFiles
        '
        Me.IncludeDeviceNameInCRPFiles.AutoSize = True
        Me.IncludeDeviceNameInCRPFiles.BackColor = System.Drawing.SystemColors.Control
        Me.IncludeDeviceNameInCRPFiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.IncludeDeviceNameInCRPFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncludeDeviceNameInCRPFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IncludeDeviceNameInCRPFiles.Location = New System.Drawing.Point(188, 0)
        Me.IncludeDeviceNameInCRPFiles.Margin = New System.Windows.Forms.Padding(0)
        Me.IncludeDeviceNameInCRPFiles.Name = "IncludeDeviceNameInCRPFiles"
        Me.IncludeDeviceNameInCRPFiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.IncludeDeviceNameInCRPFiles.Size = New System.Drawing.Size(188, 28)
        Me.IncludeDeviceNameInCRPFiles.TabIndex = 1
        Me.IncludeDeviceNameInCRPFiles.Tag = "CHK31"
        Me.IncludeDeviceNameInCRPFiles.Text = "include device name in CRP files"
        Me.IncludeDeviceNameInCRPFiles.UseVisualStyleBackColor = False
        '
        'VisualizzaStatoCriptatura
        '
        Me.VisualizzaStatoCriptatura.BackColor = System.Drawing.SystemColors.Control
        Me.VisualizzaStatoCriptatura.Cursor = System.Windows.Forms.Cursors.Default
        Me.VisualizzaStatoCriptatura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VisualizzaStatoCriptatura.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VisualizzaStatoCriptatura.Location = New System.Drawing.Point(0, 355)
        Me.VisualizzaStatoCriptatura.Margin = New System.Windows.Forms.Padding(0)
        Me.VisualizzaStatoCriptatura.Name = "VisualizzaStatoCriptatura"
        Me.VisualizzaStatoCriptatura.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.VisualizzaStatoCriptatura.Size = New System.Drawing.Size(400, 24)
        Me.VisualizzaStatoCriptatura.TabIndex = 10
        Me.VisualizzaStatoCriptatura.Tag = "CONTINUOUSLY_CHECK_ENCRYPTION"
        Me.VisualizzaStatoCriptatura.Text = "verifica continua stato criptatura"
        Me.VisualizzaStatoCriptatura.UseVisualStyleBackColor = False
        '
        'RemovableDrivesDetectionCheckBox
        '
        Me.RemovableDrivesDetectionCheckBox.BackColor = System.Drawing.SystemColors.Control
        Me.RemovableDrivesDetectionCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.RemovableDrivesDetectionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RemovableDrivesDetectionCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RemovableDrivesDetectionCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.RemovableDrivesDetectionCheckBox.Margin = New System.Windows.Forms.Padding(0)
        Me.RemovableDrivesDetectionCheckBox.Name = "RemovableDrivesDetectionCheckBox"
        Me.RemovableDrivesDetectionCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RemovableDrivesDetectionCheckBox.Size = New System.Drawing.Size(200, 24)
        Me.RemovableDrivesDetectionCheckBox.TabIndex = 0
        Me.RemovableDrivesDetectionCheckBox.Tag = "REMOVABLE_DRIVES_DETECTION"
        Me.RemovableDrivesDetectionCheckBox.Text = "detect removable drives"
        Me.RemovableDrivesDetectionCheckBox.UseVisualStyleBackColor = False
        '
        'AutomaticallySelectTheSameDeviceInAllPages
        '
        Me.AutomaticallySelectTheSameDeviceInAllPages.BackColor = System.Drawing.SystemColors.Control
        Me.AutomaticallySelectTheSameDeviceInAllPages.Cursor = System.Windows.Forms.Cursors.Default
        Me.AutomaticallySelectTheSameDeviceInAllPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutomaticallySelectTheSameDeviceInAllPages.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AutomaticallySelectTheSameDeviceInAllPages.Location = New System.Drawing.Point(0, 527)
        Me.AutomaticallySelectTheSameDeviceInAllPages.Margin = New System.Windows.Forms.Padding(0)
        Me.AutomaticallySelectTheSameDeviceInAllPages.Name = "AutomaticallySelectTheSameDeviceInAllPages"
        Me.AutomaticallySelectTheSameDeviceInAllPages.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AutomaticallySelectTheSameDeviceInAllPages.Size = New System.Drawing.Size(400, 24)
        Me.AutomaticallySelectTheSameDeviceInAllPages.TabIndex = 14
        Me.AutomaticallySelectTheSameDeviceInAllPages.Tag = "AUTOMATICALLY_SELECT_THE_SAME_DEVICE_IN_ALL_PAGES"
        Me.AutomaticallySelectTheSameDeviceInAllPages.Text = "automatically Select The Same Device In All Pages"
        Me.AutomaticallySelectTheSameDeviceInAllPages.UseVisualStyleBackColor = False
        Me.AutomaticallySelectTheSameDeviceInAllPages.Visible = False
        '
        'CustomToolsCheckBox
        '
        Me.CustomToolsCheckBox.BackColor = System.Drawing.SystemColors.Control
        Me.CustomToolsCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.CustomToolsCheckBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CustomToolsCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CustomToolsCheckBox.Location = New System.Drawing.Point(0, 24)
        Me.CustomToolsCheckBox.Margin = New System.Windows.Forms.Padding(0)
        Me.CustomToolsCheckBox.Name = "CustomToolsCheckBox"
        Me.CustomToolsCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CustomToolsCheckBox.Size = New System.Drawing.Size(400, 24)
        Me.CustomToolsCheckBox.TabIndex = 1
        Me.CustomToolsCheckBox.Tag = "CHK11"
        Me.CustomToolsCheckBox.Text = "custom tools"
        Me.CustomToolsCheckBox.UseVisualStyleBackColor = False
        Me.CustomToolsCheckBox.Visible = False
        '
        'GroupMD5
        '
        Me.GroupMD5.Controls.Add(Me.TableLayoutPanelMD5)
        Me.GroupMD5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupMD5.Location = New System.Drawing.Point(3, 51)
        Me.GroupMD5.Name = "GroupMD5"
        Me.GroupMD5.Size = New System.Drawing.Size(394, 47)
        Me.GroupMD5.TabIndex = 2
        Me.GroupMD5.TabStop = False
        Me.GroupMD5.Text = "MD5"
        '
        'TableLayoutPanelMD5
        '
        Me.TableLayoutPanelMD5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanelMD5.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelMD5.ColumnCount = 2
        Me.TableLayoutPanelMD5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelMD5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelMD5.Controls.Add(Me.calculateMD5ofDownloadedCalibrations, 0, 0)
        Me.TableLayoutPanelMD5.Controls.Add(Me.ShowMD5VerificationCommand, 1, 0)
        Me.TableLayoutPanelMD5.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanelMD5.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelMD5.Name = "TableLayoutPanelMD5"
        Me.TableLayoutPanelMD5.RowCount = 1
        Me.TableLayoutPanelMD5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanelMD5.Size = New System.Drawing.Size(382, 27)
        Me.TableLayoutPanelMD5.TabIndex = 0
        '
        'calculateMD5ofDownloadedCalibrations
        '
        Me.calculateMD5ofDownloadedCalibrations.BackColor = System.Drawing.SystemColors.Control
        Me.calculateMD5ofDownloadedCalibrations.Cursor = System.Windows.Forms.Cursors.Default
        Me.calculateMD5ofDownloadedCalibrations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.calculateMD5ofDownloadedCalibrations.ForeColor = System.Drawing.SystemColors.ControlText
        Me.calculateMD5ofDownloadedCalibrations.Location = New System.Drawing.Point(0, 0)
        Me.calculateMD5ofDownloadedCalibrations.Margin = New System.Windows.Forms.Padding(0)
        Me.calculateMD5ofDownloadedCalibrations.Name = "calculateMD5ofDownloadedCalibrations"
        Me.calculateMD5ofDownloadedCalibrations.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.calculateMD5ofDownloadedCalibrations.Size = New System.Drawing.Size(191, 27)
        Me.calculateMD5ofDownloadedCalibrations.TabIndex = 0
        Me.calculateMD5ofDownloadedCalibrations.Tag = "CALCULATE_MD5"
        Me.calculateMD5ofDownloadedCalibrations.Text = "calculate md5"
        Me.calculateMD5ofDownloadedCalibrations.UseVisualStyleBackColor = False
        '
        'ShowMD5VerificationCommand
        '
        Me.ShowMD5VerificationCommand.BackColor = System.Drawing.SystemColors.Control
        Me.ShowMD5VerificationCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.ShowMD5VerificationCommand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowMD5VerificationCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ShowMD5VerificationCommand.Location = New System.Drawing.Point(191, 0)
        Me.ShowMD5VerificationCommand.Margin = New System.Windows.Forms.Padding(0)
        Me.ShowMD5VerificationCommand.Name = "ShowMD5VerificationCommand"
        Me.ShowMD5VerificationCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowMD5VerificationCommand.Size = New System.Drawing.Size(191, 27)
        Me.ShowMD5VerificationCommand.TabIndex = 1
        Me.ShowMD5VerificationCommand.Tag = "ENABLE_MD5_CHECK"
        Me.ShowMD5VerificationCommand.Text = "show MD5 check command"
        Me.ShowMD5VerificationCommand.UseVisualStyleBackColor = False
        '
        'ResetTableLayoutPanel
        '
        Me.ResetTableLayoutPanel.ColumnCount = 2
        Me.ResetTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ResetTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ResetTableLayoutPanel.Controls.Add(Me._ResetDiagEnable_0, 0, 0)
        Me.ResetTableLayoutPanel.Controls.Add(Me._CounterReset_0, 1, 0)
        Me.ResetTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResetTableLayoutPanel.Location = New System.Drawing.Point(0, 273)
        Me.ResetTableLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ResetTableLayoutPanel.Name = "ResetTableLayoutPanel"
        Me.ResetTableLayoutPanel.RowCount = 1
        Me.ResetTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ResetTableLayoutPanel.Size = New System.Drawing.Size(400, 24)
        Me.ResetTableLayoutPanel.TabIndex = 7
        '
        '_ResetDiagEnable_0
        '
        Me._ResetDiagEnable_0.BackColor = System.Drawing.SystemColors.Control
        Me._ResetDiagEnable_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._ResetDiagEnable_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._ResetDiagEnable_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ResetDiagEnable_0.Location = New System.Drawing.Point(0, 0)
        Me._ResetDiagEnable_0.Margin = New System.Windows.Forms.Padding(0)
        Me._ResetDiagEnable_0.Name = "_ResetDiagEnable_0"
        Me._ResetDiagEnable_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._ResetDiagEnable_0.Size = New System.Drawing.Size(200, 24)
        Me._ResetDiagEnable_0.TabIndex = 0
        Me._ResetDiagEnable_0.Tag = "CHK7"
        Me._ResetDiagEnable_0.Text = "ResetdiagEnable"
        Me._ResetDiagEnable_0.UseVisualStyleBackColor = False
        '
        '_CounterReset_0
        '
        Me._CounterReset_0.BackColor = System.Drawing.SystemColors.Control
        Me._CounterReset_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._CounterReset_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._CounterReset_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._CounterReset_0.Location = New System.Drawing.Point(200, 0)
        Me._CounterReset_0.Margin = New System.Windows.Forms.Padding(0)
        Me._CounterReset_0.Name = "_CounterReset_0"
        Me._CounterReset_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._CounterReset_0.Size = New System.Drawing.Size(200, 24)
        Me._CounterReset_0.TabIndex = 1
        Me._CounterReset_0.Tag = "CHK9"
        Me._CounterReset_0.Text = "CounterReset"
        Me._CounterReset_0.UseVisualStyleBackColor = False
        '
        'SpecialCalibrationLayout
        '
        Me.SpecialCalibrationLayout.ColumnCount = 2
        Me.SpecialCalibrationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SpecialCalibrationLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SpecialCalibrationLayout.Controls.Add(Me._LEARNENABLE_0, 0, 0)
        Me.SpecialCalibrationLayout.Controls.Add(Me._setupmap_0, 1, 0)
        Me.SpecialCalibrationLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpecialCalibrationLayout.Location = New System.Drawing.Point(0, 0)
        Me.SpecialCalibrationLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.SpecialCalibrationLayout.Name = "SpecialCalibrationLayout"
        Me.SpecialCalibrationLayout.RowCount = 1
        Me.SpecialCalibrationLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SpecialCalibrationLayout.Size = New System.Drawing.Size(400, 24)
        Me.SpecialCalibrationLayout.TabIndex = 0
        '
        '_LEARNENABLE_0
        '
        Me._LEARNENABLE_0.BackColor = System.Drawing.SystemColors.Control
        Me._LEARNENABLE_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._LEARNENABLE_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._LEARNENABLE_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LEARNENABLE_0.Location = New System.Drawing.Point(0, 0)
        Me._LEARNENABLE_0.Margin = New System.Windows.Forms.Padding(0)
        Me._LEARNENABLE_0.Name = "_LEARNENABLE_0"
        Me._LEARNENABLE_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._LEARNENABLE_0.Size = New System.Drawing.Size(200, 24)
        Me._LEARNENABLE_0.TabIndex = 0
        Me._LEARNENABLE_0.Tag = "CHK0"
        Me._LEARNENABLE_0.Text = "LEARNENABLE"
        Me._LEARNENABLE_0.UseVisualStyleBackColor = False
        '
        '_setupmap_0
        '
        Me._setupmap_0.BackColor = System.Drawing.SystemColors.Control
        Me._setupmap_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._setupmap_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._setupmap_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._setupmap_0.Location = New System.Drawing.Point(200, 0)
        Me._setupmap_0.Margin = New System.Windows.Forms.Padding(0)
        Me._setupmap_0.Name = "_setupmap_0"
        Me._setupmap_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._setupmap_0.Size = New System.Drawing.Size(200, 24)
        Me._setupmap_0.TabIndex = 1
        Me._setupmap_0.Tag = "CHK3"
        Me._setupmap_0.Text = "config table enable"
        Me._setupmap_0.UseVisualStyleBackColor = False
        '
        'MyTimer
        '
        Me.MyTimer.Enabled = True
        Me.MyTimer.Interval = 2500
        '
        'DriveOptionsLayout
        '
        Me.DriveOptionsLayout.ColumnCount = 2
        Me.DriveOptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DriveOptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DriveOptionsLayout.Controls.Add(Me.NetworkDrivesDetectionCheckBox, 1, 0)
        Me.DriveOptionsLayout.Controls.Add(Me.RemovableDrivesDetectionCheckBox, 0, 0)
        Me.DriveOptionsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DriveOptionsLayout.Location = New System.Drawing.Point(0, 389)
        Me.DriveOptionsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.DriveOptionsLayout.Name = "DriveOptionsLayout"
        Me.DriveOptionsLayout.RowCount = 1
        Me.DriveOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DriveOptionsLayout.Size = New System.Drawing.Size(400, 24)
        Me.DriveOptionsLayout.TabIndex = 11
        '
        'NetworkDrivesDetectionCheckBox
        '
        Me.NetworkDrivesDetectionCheckBox.BackColor = System.Drawing.SystemColors.Control
        Me.NetworkDrivesDetectionCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.NetworkDrivesDetectionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NetworkDrivesDetectionCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NetworkDrivesDetectionCheckBox.Location = New System.Drawing.Point(200, 0)
        Me.NetworkDrivesDetectionCheckBox.Margin = New System.Windows.Forms.Padding(0)
        Me.NetworkDrivesDetectionCheckBox.Name = "NetworkDrivesDetectionCheckBox"
        Me.NetworkDrivesDetectionCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NetworkDrivesDetectionCheckBox.Size = New System.Drawing.Size(200, 24)
        Me.NetworkDrivesDetectionCheckBox.TabIndex = 1
        Me.NetworkDrivesDetectionCheckBox.Tag = "NETWORK_DRIVES_DETECTION"
        Me.NetworkDrivesDetectionCheckBox.Text = "detect network drives"
        Me.NetworkDrivesDetectionCheckBox.UseVisualStyleBackColor = False
        '
        'frmSetCom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.MainLayOut)
        Me.Name = "frmSetCom"
        Me.Size = New System.Drawing.Size(400, 700)
        Me.MainLayOut.ResumeLayout(False)
        Me.GroupNameDate.ResumeLayout(False)
        Me.GroupNameDate.PerformLayout()
        Me.HDPCRPGroup.ResumeLayout(False)
        Me.HDPCRPGroup.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupMD5.ResumeLayout(False)
        Me.TableLayoutPanelMD5.ResumeLayout(False)
        Me.ResetTableLayoutPanel.ResumeLayout(False)
        Me.SpecialCalibrationLayout.ResumeLayout(False)
        Me.DriveOptionsLayout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainLayOut As System.Windows.Forms.TableLayoutPanel
    Public WithEvents _HDRCRPManagement_0 As System.Windows.Forms.CheckBox
    Public WithEvents _CounterReset_0 As System.Windows.Forms.CheckBox
    Public WithEvents _CRPenable_0 As System.Windows.Forms.CheckBox
    Public WithEvents _DiagnosiOutput_0 As System.Windows.Forms.CheckBox
    Public WithEvents _ResetDiagEnable_0 As System.Windows.Forms.CheckBox
    Public WithEvents _setupmap_0 As System.Windows.Forms.CheckBox
    Public WithEvents _LEARNENABLE_0 As System.Windows.Forms.CheckBox
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Public WithEvents showActiveDeviceCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupNameDate As System.Windows.Forms.GroupBox
    Friend WithEvents NameAndDateChange As System.Windows.Forms.CheckBox
    Friend WithEvents NameAndDateChangeConfirmation As System.Windows.Forms.CheckBox
    Public WithEvents continuouslyReadECUID As System.Windows.Forms.CheckBox
    Public WithEvents LetturaMemoriaEnabled As System.Windows.Forms.CheckBox
    Public WithEvents AutomaticallySelectTheSameDeviceInAllPages As System.Windows.Forms.CheckBox
    Public WithEvents NewKernelFilesTransmission As System.Windows.Forms.CheckBox
    Friend WithEvents HDPCRPGroup As System.Windows.Forms.GroupBox
    Public WithEvents IncludeDeviceNameInCRPFiles As System.Windows.Forms.CheckBox
    Public WithEvents ShowDeviceName As System.Windows.Forms.CheckBox
    Public WithEvents VisualizzaStatoCriptatura As System.Windows.Forms.CheckBox
    Public WithEvents RemovableDrivesDetectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents CustomToolsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupMD5 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanelMD5 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents calculateMD5ofDownloadedCalibrations As System.Windows.Forms.CheckBox
    Public WithEvents ShowMD5VerificationCommand As System.Windows.Forms.CheckBox
    Friend WithEvents ResetTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SpecialCalibrationLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DriveOptionsLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents NetworkDrivesDetectionCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
