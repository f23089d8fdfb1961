''' <summary>
''' Control type codes of the display windows (CtrlWinClass.tipo) and conversion types of
''' their channels.
''' </summary>
Public Module Costanti

    ' Control types: 1 text box, 103 chart, 104 three-state and 105 check box as the display
    ' code switches on them; the alarm, valve state and operation controls take their own codes.
    Public Const CST_CTRL_TEXT As Short = 1
    Public Const CST_CTRL_ALLARME As Short = 3
    Public Const CST_CTRL_STATO_EV As Short = 7
    Public Const CST_CTRL_OPERATION As Short = 8
    Public Const CST_CTRL_CHART As Short = 103
    Public Const CST_CTRL_2STATEC As Short = 104
    Public Const CST_CTRL_2STATE_CHECKBOX As Short = 105

    ' Conversion types go in steps of 256: 0 unsigned, 256 signed (EvneZa.IsSigned), 512 and 1280
    ' binary, 768 hexadecimal, 1024 text; an enable-only channel is read as unsigned.
    Public Const CST_CONVERSION_ANDTYPE_signed As Integer = 256
    Public Const CST_CONVERSION_ANDTYPE_ENABLE_ONLY As Integer = 1536

End Module
