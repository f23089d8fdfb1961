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

    ' Limit kinds of a descriptor (the Type of its CalibrationLimits rows), as Calibration.Calcola_limite
    ' computes them from the two words of the block. Each pair shares one block; the code 10 above
    ' holds the minimum: 12 the frequency maximum (LF) and 22 its minimum (SW), 13 the word pair
    ' maximum (CD) and 23 its minimum (IC), 14 to 20 the span-plus-minimum maxima and 24 to 30 their
    ' minima, in the order the computation lists them.
    Public Const constTipoOggettoLF As Short = 12
    Public Const constTipoOggettoCD As Short = 13
    Public Const constTipoOggettoTC25 As Short = 14
    Public Const constTipoOggettoTC27 As Short = 15
    Public Const constTipoOggettoTC30 As Short = 16
    Public Const constTipoOggettoTC35 As Short = 17
    Public Const constTipoOggettoTC40 As Short = 18
    Public Const constTipoOggettoTC42 As Short = 19
    Public Const constTipoOggettoSS As Short = 20
    Public Const constTipoOggettoSW As Short = 22
    Public Const constTipoOggettoIC As Short = 23
    Public Const constTipoOggettoTC28 As Short = 24
    Public Const constTipoOggettoTC33 As Short = 25
    Public Const constTipoOggettoTC34 As Short = 26
    Public Const constTipoOggettoTC37 As Short = 27
    Public Const constTipoOggettoTC38 As Short = 28
    Public Const constTipoOggettoTC39 As Short = 29
    Public Const constTipoOggettoTC41 As Short = 30

    ' Sign of a limit's minimum word (XD1 of its row): 0 negative, 1 positive, 2 two's complement.
    Public Const constSegnoTipoCODIFICATO As Short = 0
    Public Const constSegnoTipoRIDONDANZA As Short = 1
    Public Const constSegnoTipoCOMPLEMENTodue As Short = 2

End Module
