Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataLoggerControl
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ValueLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.Value_XA_LoggerRunAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_StopLoggerReqAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_ChannelInfoBeginAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_HeaderBeginAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_SetupBeginAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_DataEndAddress = New System.Windows.Forms.TextBox()
        Me.Value_XA_DataBeginAddress = New System.Windows.Forms.TextBox()
        Me.Value_PageAlignment = New System.Windows.Forms.TextBox()
        Me.Value_MaxDownloadBuffer = New System.Windows.Forms.TextBox()
        Me.Value_ChannelsCount_OffLine = New System.Windows.Forms.TextBox()
        Me.Value_AvailableBytes = New System.Windows.Forms.TextBox()
        Me.Value_XA_ClearLoggerDataReqAddress = New System.Windows.Forms.TextBox()
        Me.Value_ClearTimeOutSec = New System.Windows.Forms.TextBox()
        Me.Value_XA_SpeedChannelAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label_ChannelsCount_OffLine = New System.Windows.Forms.Label()
        Me.Label_MaxDownloadBuffer = New System.Windows.Forms.Label()
        Me.Label_PageAlignment = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label_ChannelInfoBeginAddress = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label_ClearTimeOutSec = New System.Windows.Forms.Label()
        Me.Label_SpeedChannelAddress = New System.Windows.Forms.Label()
        Me.Label_ChannelInfoSizeAddress = New System.Windows.Forms.Label()
        Me.Value_XA_ChannelInfoSizeAddress = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ValueLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ValueLayoutPanel
        '
        Me.ValueLayoutPanel.ColumnCount = 2
        Me.ValueLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 457.0!))
        Me.ValueLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_LoggerRunAddress, 1, 15)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_StopLoggerReqAddress, 1, 14)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_ChannelInfoBeginAddress, 1, 11)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_HeaderBeginAddress, 1, 10)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_SetupBeginAddress, 1, 9)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_DataEndAddress, 1, 7)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_DataBeginAddress, 1, 6)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_PageAlignment, 1, 4)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_MaxDownloadBuffer, 1, 3)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_ChannelsCount_OffLine, 1, 2)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_AvailableBytes, 1, 1)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_ClearLoggerDataReqAddress, 1, 17)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_ClearTimeOutSec, 1, 18)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_SpeedChannelAddress, 1, 20)
        Me.ValueLayoutPanel.Controls.Add(Me.Label2, 1, 5)
        Me.ValueLayoutPanel.Controls.Add(Me.Label42, 0, 1)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_ChannelsCount_OffLine, 0, 2)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_MaxDownloadBuffer, 0, 3)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_PageAlignment, 0, 4)
        Me.ValueLayoutPanel.Controls.Add(Me.Label32, 0, 6)
        Me.ValueLayoutPanel.Controls.Add(Me.Label34, 0, 7)
        Me.ValueLayoutPanel.Controls.Add(Me.Label35, 0, 9)
        Me.ValueLayoutPanel.Controls.Add(Me.Label36, 0, 10)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_ChannelInfoBeginAddress, 0, 11)
        Me.ValueLayoutPanel.Controls.Add(Me.Label39, 0, 14)
        Me.ValueLayoutPanel.Controls.Add(Me.Label33, 0, 15)
        Me.ValueLayoutPanel.Controls.Add(Me.Label37, 0, 17)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_ClearTimeOutSec, 0, 18)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_SpeedChannelAddress, 0, 20)
        Me.ValueLayoutPanel.Controls.Add(Me.Label_ChannelInfoSizeAddress, 0, 12)
        Me.ValueLayoutPanel.Controls.Add(Me.Value_XA_ChannelInfoSizeAddress, 1, 12)
        Me.ValueLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValueLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.ValueLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ValueLayoutPanel.Name = "ValueLayoutPanel"
        Me.ValueLayoutPanel.RowCount = 22
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ValueLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ValueLayoutPanel.Size = New System.Drawing.Size(615, 548)
        Me.ValueLayoutPanel.TabIndex = 1
        Me.ValueLayoutPanel.Tag = "AVAILABLEBYTES"
        '
        'Value_XA_LoggerRunAddress
        '
        Me.Value_XA_LoggerRunAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_LoggerRunAddress.Location = New System.Drawing.Point(457, 390)
        Me.Value_XA_LoggerRunAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_LoggerRunAddress.Name = "Value_XA_LoggerRunAddress"
        Me.Value_XA_LoggerRunAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_LoggerRunAddress.TabIndex = 23
        Me.Value_XA_LoggerRunAddress.Tag = "XA_LoggerRunAddress"
        '
        'Value_XA_StopLoggerReqAddress
        '
        Me.Value_XA_StopLoggerReqAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_StopLoggerReqAddress.Location = New System.Drawing.Point(457, 364)
        Me.Value_XA_StopLoggerReqAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_StopLoggerReqAddress.Name = "Value_XA_StopLoggerReqAddress"
        Me.Value_XA_StopLoggerReqAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_StopLoggerReqAddress.TabIndex = 21
        Me.Value_XA_StopLoggerReqAddress.Tag = "XA_StopLoggerReqAddress"
        '
        'Value_XA_ChannelInfoBeginAddress
        '
        Me.Value_XA_ChannelInfoBeginAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_ChannelInfoBeginAddress.Location = New System.Drawing.Point(457, 286)
        Me.Value_XA_ChannelInfoBeginAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_ChannelInfoBeginAddress.Name = "Value_XA_ChannelInfoBeginAddress"
        Me.Value_XA_ChannelInfoBeginAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_ChannelInfoBeginAddress.TabIndex = 19
        Me.Value_XA_ChannelInfoBeginAddress.TabStop = False
        Me.Value_XA_ChannelInfoBeginAddress.Tag = "XA_ChannelInfoBeginAddress"
        '
        'Value_XA_HeaderBeginAddress
        '
        Me.Value_XA_HeaderBeginAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_HeaderBeginAddress.Location = New System.Drawing.Point(457, 260)
        Me.Value_XA_HeaderBeginAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_HeaderBeginAddress.Name = "Value_XA_HeaderBeginAddress"
        Me.Value_XA_HeaderBeginAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_HeaderBeginAddress.TabIndex = 17
        Me.Value_XA_HeaderBeginAddress.Tag = "XA_HeaderBeginAddress"
        '
        'Value_XA_SetupBeginAddress
        '
        Me.Value_XA_SetupBeginAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_SetupBeginAddress.Location = New System.Drawing.Point(457, 234)
        Me.Value_XA_SetupBeginAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_SetupBeginAddress.Name = "Value_XA_SetupBeginAddress"
        Me.Value_XA_SetupBeginAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_SetupBeginAddress.TabIndex = 15
        Me.Value_XA_SetupBeginAddress.Tag = "XA_SetupBeginAddress"
        '
        'Value_XA_DataEndAddress
        '
        Me.Value_XA_DataEndAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_DataEndAddress.Location = New System.Drawing.Point(457, 182)
        Me.Value_XA_DataEndAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_DataEndAddress.Name = "Value_XA_DataEndAddress"
        Me.Value_XA_DataEndAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_DataEndAddress.TabIndex = 13
        Me.Value_XA_DataEndAddress.Tag = "XA_DataEndAddress"
        '
        'Value_XA_DataBeginAddress
        '
        Me.Value_XA_DataBeginAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_DataBeginAddress.Location = New System.Drawing.Point(457, 156)
        Me.Value_XA_DataBeginAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_DataBeginAddress.Name = "Value_XA_DataBeginAddress"
        Me.Value_XA_DataBeginAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_DataBeginAddress.TabIndex = 11
        Me.Value_XA_DataBeginAddress.Tag = "XA_DataBeginAddress"
        '
        'Value_PageAlignment
        '
        Me.Value_PageAlignment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_PageAlignment.Location = New System.Drawing.Point(457, 104)
        Me.Value_PageAlignment.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_PageAlignment.Name = "Value_PageAlignment"
        Me.Value_PageAlignment.Size = New System.Drawing.Size(158, 20)
        Me.Value_PageAlignment.TabIndex = 7
        Me.Value_PageAlignment.Tag = "PageAlignment"
        '
        'Value_MaxDownloadBuffer
        '
        Me.Value_MaxDownloadBuffer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_MaxDownloadBuffer.Location = New System.Drawing.Point(457, 78)
        Me.Value_MaxDownloadBuffer.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_MaxDownloadBuffer.Name = "Value_MaxDownloadBuffer"
        Me.Value_MaxDownloadBuffer.Size = New System.Drawing.Size(158, 20)
        Me.Value_MaxDownloadBuffer.TabIndex = 5
        Me.Value_MaxDownloadBuffer.Tag = "MaxDownloadBuffer"
        '
        'Value_ChannelsCount_OffLine
        '
        Me.Value_ChannelsCount_OffLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_ChannelsCount_OffLine.Location = New System.Drawing.Point(457, 52)
        Me.Value_ChannelsCount_OffLine.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_ChannelsCount_OffLine.Name = "Value_ChannelsCount_OffLine"
        Me.Value_ChannelsCount_OffLine.Size = New System.Drawing.Size(158, 20)
        Me.Value_ChannelsCount_OffLine.TabIndex = 3
        Me.Value_ChannelsCount_OffLine.Tag = "ChannelsCount_OffLine"
        '
        'Value_AvailableBytes
        '
        Me.Value_AvailableBytes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_AvailableBytes.Location = New System.Drawing.Point(457, 26)
        Me.Value_AvailableBytes.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_AvailableBytes.Name = "Value_AvailableBytes"
        Me.Value_AvailableBytes.Size = New System.Drawing.Size(158, 20)
        Me.Value_AvailableBytes.TabIndex = 1
        Me.Value_AvailableBytes.Tag = "AvailableBytes"
        '
        'Value_XA_ClearLoggerDataReqAddress
        '
        Me.Value_XA_ClearLoggerDataReqAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_ClearLoggerDataReqAddress.Location = New System.Drawing.Point(457, 442)
        Me.Value_XA_ClearLoggerDataReqAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_ClearLoggerDataReqAddress.Name = "Value_XA_ClearLoggerDataReqAddress"
        Me.Value_XA_ClearLoggerDataReqAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_ClearLoggerDataReqAddress.TabIndex = 25
        Me.Value_XA_ClearLoggerDataReqAddress.TabStop = False
        Me.Value_XA_ClearLoggerDataReqAddress.Tag = "XA_ClearLoggerDataReqAddress"
        '
        'Value_ClearTimeOutSec
        '
        Me.Value_ClearTimeOutSec.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_ClearTimeOutSec.Location = New System.Drawing.Point(457, 468)
        Me.Value_ClearTimeOutSec.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_ClearTimeOutSec.Name = "Value_ClearTimeOutSec"
        Me.Value_ClearTimeOutSec.Size = New System.Drawing.Size(158, 20)
        Me.Value_ClearTimeOutSec.TabIndex = 27
        Me.Value_ClearTimeOutSec.Tag = "ClearTimeOutSec"
        '
        'Value_XA_SpeedChannelAddress
        '
        Me.Value_XA_SpeedChannelAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_SpeedChannelAddress.Location = New System.Drawing.Point(457, 520)
        Me.Value_XA_SpeedChannelAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_SpeedChannelAddress.Name = "Value_XA_SpeedChannelAddress"
        Me.Value_XA_SpeedChannelAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_SpeedChannelAddress.TabIndex = 29
        Me.Value_XA_SpeedChannelAddress.Tag = "XA_SpeedChannelAddress"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(457, 130)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Tag = "LABEL_D_CHANNELSCOUNT_OFFLINE"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label42.Location = New System.Drawing.Point(0, 26)
        Me.Label42.Margin = New System.Windows.Forms.Padding(0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(457, 26)
        Me.Label42.TabIndex = 0
        Me.Label42.Tag = "LABEL_D_AVAILABLEBYTES"
        Me.Label42.Text = "LABEL_D_AVAILABLEBYTES"
        '
        'Label_ChannelsCount_OffLine
        '
        Me.Label_ChannelsCount_OffLine.AutoSize = True
        Me.Label_ChannelsCount_OffLine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_ChannelsCount_OffLine.Location = New System.Drawing.Point(0, 52)
        Me.Label_ChannelsCount_OffLine.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_ChannelsCount_OffLine.Name = "Label_ChannelsCount_OffLine"
        Me.Label_ChannelsCount_OffLine.Size = New System.Drawing.Size(457, 26)
        Me.Label_ChannelsCount_OffLine.TabIndex = 2
        Me.Label_ChannelsCount_OffLine.Tag = "LABEL_D_CHANNELCOUNT_OFFLINE"
        Me.Label_ChannelsCount_OffLine.Text = "LABEL_D_CHANNELCOUNT_OFFLINE"
        '
        'Label_MaxDownloadBuffer
        '
        Me.Label_MaxDownloadBuffer.AutoSize = True
        Me.Label_MaxDownloadBuffer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_MaxDownloadBuffer.Location = New System.Drawing.Point(0, 78)
        Me.Label_MaxDownloadBuffer.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_MaxDownloadBuffer.Name = "Label_MaxDownloadBuffer"
        Me.Label_MaxDownloadBuffer.Size = New System.Drawing.Size(457, 26)
        Me.Label_MaxDownloadBuffer.TabIndex = 4
        Me.Label_MaxDownloadBuffer.Tag = "LABEL_D_MAXDOWNLOADBUFFER"
        Me.Label_MaxDownloadBuffer.Text = "LABEL_D_MAXDOWNLOADBUFFER"
        '
        'Label_PageAlignment
        '
        Me.Label_PageAlignment.AutoSize = True
        Me.Label_PageAlignment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_PageAlignment.Location = New System.Drawing.Point(0, 104)
        Me.Label_PageAlignment.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_PageAlignment.Name = "Label_PageAlignment"
        Me.Label_PageAlignment.Size = New System.Drawing.Size(457, 26)
        Me.Label_PageAlignment.TabIndex = 6
        Me.Label_PageAlignment.Tag = "LABEL_D_PAGEALIGNMENT"
        Me.Label_PageAlignment.Text = "LABEL_D_PAGEALIGNMENT"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label32.Location = New System.Drawing.Point(0, 156)
        Me.Label32.Margin = New System.Windows.Forms.Padding(0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(457, 26)
        Me.Label32.TabIndex = 10
        Me.Label32.Tag = "LABEL_D_XA_DATABEGINADDRESS"
        Me.Label32.Text = "LABEL_D_XA_DATABEGINADDRESS"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label34.Location = New System.Drawing.Point(0, 182)
        Me.Label34.Margin = New System.Windows.Forms.Padding(0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(457, 26)
        Me.Label34.TabIndex = 12
        Me.Label34.Tag = "LABEL_D_XA_DATAENDADDRESS"
        Me.Label34.Text = "LABEL_D_XA_DATAENDADDRESS"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label35.Location = New System.Drawing.Point(0, 234)
        Me.Label35.Margin = New System.Windows.Forms.Padding(0)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(457, 26)
        Me.Label35.TabIndex = 14
        Me.Label35.Tag = "LABEL_D_XA_SETUPBEGINADDRESS"
        Me.Label35.Text = "LABEL_D_XA_SETUPBEGINADDRESS"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label36.Location = New System.Drawing.Point(0, 260)
        Me.Label36.Margin = New System.Windows.Forms.Padding(0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(457, 26)
        Me.Label36.TabIndex = 16
        Me.Label36.Tag = "LABEL_D_XA_HEADERBEGINADDRESS"
        Me.Label36.Text = "LABEL_D_XA_HEADERBEGINADDRESS"
        '
        'Label_ChannelInfoBeginAddress
        '
        Me.Label_ChannelInfoBeginAddress.AutoSize = True
        Me.Label_ChannelInfoBeginAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_ChannelInfoBeginAddress.Location = New System.Drawing.Point(0, 286)
        Me.Label_ChannelInfoBeginAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_ChannelInfoBeginAddress.Name = "Label_ChannelInfoBeginAddress"
        Me.Label_ChannelInfoBeginAddress.Size = New System.Drawing.Size(457, 26)
        Me.Label_ChannelInfoBeginAddress.TabIndex = 18
        Me.Label_ChannelInfoBeginAddress.Tag = "LABEL_D_XA_CHANNELINFOBEGINADDRESS"
        Me.Label_ChannelInfoBeginAddress.Text = "LABEL_D_XA_CHANNELINFOBEGINADDRESS"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(0, 364)
        Me.Label39.Margin = New System.Windows.Forms.Padding(0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(457, 26)
        Me.Label39.TabIndex = 20
        Me.Label39.Tag = "LABEL_D_XA_STOPLOGGERREQADDRESS"
        Me.Label39.Text = "LABEL_D_XA_STOPLOGGERREQADDRESS"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label33.Location = New System.Drawing.Point(0, 390)
        Me.Label33.Margin = New System.Windows.Forms.Padding(0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(457, 26)
        Me.Label33.TabIndex = 22
        Me.Label33.Tag = "LABEL_D_XA_LOGGERRUNADDRESS"
        Me.Label33.Text = "LABEL_D_XA_LOGGERRUNADDRESS"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label37.Location = New System.Drawing.Point(0, 442)
        Me.Label37.Margin = New System.Windows.Forms.Padding(0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(457, 26)
        Me.Label37.TabIndex = 24
        Me.Label37.Tag = "LABEL_D_XA_CLEARLOGGERDATAREQADDRESS"
        Me.Label37.Text = "LABEL_D_XA_CLEARLOGGERDATAREQADDRESS"
        '
        'Label_ClearTimeOutSec
        '
        Me.Label_ClearTimeOutSec.AutoSize = True
        Me.Label_ClearTimeOutSec.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_ClearTimeOutSec.Location = New System.Drawing.Point(0, 468)
        Me.Label_ClearTimeOutSec.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_ClearTimeOutSec.Name = "Label_ClearTimeOutSec"
        Me.Label_ClearTimeOutSec.Size = New System.Drawing.Size(457, 26)
        Me.Label_ClearTimeOutSec.TabIndex = 26
        Me.Label_ClearTimeOutSec.Tag = "LABEL_D_CLEARTIMEOUTSEC"
        Me.Label_ClearTimeOutSec.Text = "LABEL_D_CLEARTIMEOUTSEC"
        '
        'Label_SpeedChannelAddress
        '
        Me.Label_SpeedChannelAddress.AutoSize = True
        Me.Label_SpeedChannelAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_SpeedChannelAddress.Location = New System.Drawing.Point(0, 520)
        Me.Label_SpeedChannelAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_SpeedChannelAddress.Name = "Label_SpeedChannelAddress"
        Me.Label_SpeedChannelAddress.Size = New System.Drawing.Size(457, 26)
        Me.Label_SpeedChannelAddress.TabIndex = 28
        Me.Label_SpeedChannelAddress.Tag = "LABEL_D_XA_SPEEDCHANNELADDRESS"
        Me.Label_SpeedChannelAddress.Text = "LABEL_D_XA_SPEEDCHANNELADDRESS"
        '
        'Label_ChannelInfoSizeAddress
        '
        Me.Label_ChannelInfoSizeAddress.AutoSize = True
        Me.Label_ChannelInfoSizeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label_ChannelInfoSizeAddress.Location = New System.Drawing.Point(0, 312)
        Me.Label_ChannelInfoSizeAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Label_ChannelInfoSizeAddress.Name = "Label_ChannelInfoSizeAddress"
        Me.Label_ChannelInfoSizeAddress.Size = New System.Drawing.Size(457, 26)
        Me.Label_ChannelInfoSizeAddress.TabIndex = 30
        Me.Label_ChannelInfoSizeAddress.Tag = "LABEL_D_XA_CHANNELINFOSIZEADDRESS"
        Me.Label_ChannelInfoSizeAddress.Text = "LABEL_D_XA_CHANNELINFOSIZEADDRESS"
        '
        'Value_XA_ChannelInfoSizeAddress
        '
        Me.Value_XA_ChannelInfoSizeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Value_XA_ChannelInfoSizeAddress.Location = New System.Drawing.Point(457, 312)
        Me.Value_XA_ChannelInfoSizeAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.Value_XA_ChannelInfoSizeAddress.Name = "Value_XA_ChannelInfoSizeAddress"
        Me.Value_XA_ChannelInfoSizeAddress.Size = New System.Drawing.Size(158, 20)
        Me.Value_XA_ChannelInfoSizeAddress.TabIndex = 20
        Me.Value_XA_ChannelInfoSizeAddress.Tag = "XA_ChannelInfoSizeAddress"
        '
        'DataLoggerControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ValueLayoutPanel)
        Me.Enabled = False
        Me.Name = "DataLoggerControl"
        Me.Size = New System.Drawing.Size(615, 548)
        Me.ValueLayoutPanel.ResumeLayout(False)
        Me.ValueLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ValueLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Value_XA_LoggerRunAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_StopLoggerReqAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_ChannelInfoBeginAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_HeaderBeginAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_SetupBeginAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_DataEndAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_DataBeginAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_PageAlignment As System.Windows.Forms.TextBox
    Friend WithEvents Value_MaxDownloadBuffer As System.Windows.Forms.TextBox
    Friend WithEvents Value_ChannelsCount_OffLine As System.Windows.Forms.TextBox
    Friend WithEvents Value_AvailableBytes As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_ClearLoggerDataReqAddress As System.Windows.Forms.TextBox
    Friend WithEvents Value_ClearTimeOutSec As System.Windows.Forms.TextBox
    Friend WithEvents Value_XA_SpeedChannelAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label_ChannelsCount_OffLine As System.Windows.Forms.Label
    Friend WithEvents Label_MaxDownloadBuffer As System.Windows.Forms.Label
    Friend WithEvents Label_PageAlignment As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label_ChannelInfoBeginAddress As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label_ClearTimeOutSec As System.Windows.Forms.Label
    Friend WithEvents Label_SpeedChannelAddress As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label_ChannelInfoSizeAddress As System.Windows.Forms.Label
    Friend WithEvents Value_XA_ChannelInfoSizeAddress As System.Windows.Forms.TextBox

End Class
End Namespace
