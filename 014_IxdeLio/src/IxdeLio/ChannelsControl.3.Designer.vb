Namespace IxdeLio
Partial Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ChannelsContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ChannelsToolTip As System.Windows.Forms.ToolTip
    Public WithEvents CanDatiDefault As System.Windows.Forms.TextBox
    Public WithEvents CanDatiO2 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiG2 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiO1 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiG1 As System.Windows.Forms.TextBox
    Public WithEvents CanDatiLoggerNBytes As System.Windows.Forms.TextBox
    Public WithEvents DTBSCROLL As System.Windows.Forms.HScrollBar
End Class
End Namespace
