''' <summary>
''' Control type codes of the display windows (CtrlWinClass.tipo, see ECTConst.Informations) and
''' conversion types of their channels.
''' </summary>
Public Module Costanti

    ' Control types that LoadControlFromDatabase refreshes from the Channels table: 2 the text
    ' (measure) control, 4 the two-state control, 6 the potentiometer; the alarm, valve state,
    ' operation and chart controls take codes of their own.
    Public Const CST_CTRL_TEXT As Short = 2
    Public Const CST_CTRL_2STATE_CHECKBOX As Short = 4
    Public Const CST_CTRL_2STATEC As Short = 6
    Public Const CST_CTRL_ALLARME As Short = 3
    Public Const CST_CTRL_STATO_EV As Short = 7
    Public Const CST_CTRL_OPERATION As Short = 8
    Public Const CST_CTRL_CHART As Short = 9

    ' Conversion types go in steps of 256: 0 unsigned, 256 signed (EvneZa.IsSigned), 512 and 1280
    ' binary, 768 hexadecimal, 1024 text; an enable-only channel is read as unsigned.
    Public Const CST_CONVERSION_ANDTYPE_signed As Integer = 256
    Public Const CST_CONVERSION_ANDTYPE_ENABLE_ONLY As Integer = 1536

End Module
