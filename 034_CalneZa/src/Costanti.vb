''' <summary>
''' Control type codes of the display windows (CtrlWinClass.tipo) and conversion types of
''' their channels.
''' </summary>
Public Module Costanti

    Public Const CST_CTRL_TEXT As Short = 1
    Public Const CST_CTRL_ALLARME As Short = 3
    Public Const CST_CTRL_STATO_EV As Short = 7
    Public Const CST_CTRL_OPERATION As Short = 8
    Public Const CST_CTRL_CHART As Short = 103
    Public Const CST_CTRL_2STATEC As Short = 104
    Public Const CST_CTRL_2STATE_CHECKBOX As Short = 105

    Public Const CST_CONVERSION_ANDTYPE_signed As Integer = 1
    Public Const CST_CONVERSION_ANDTYPE_ENABLE_ONLY As Integer = 99

End Module
