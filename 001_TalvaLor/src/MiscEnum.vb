''' <summary>
''' Codes of the display program's controls (CtrlWinClass.tipo, as its builder and polling read
''' them: 1 text that can act as a command, 2 measure, 3 chart, 4 LED, 5 gauge, 6 potentiometer,
''' 13 memory dump) and of the potentiometer's slider kinds (CtrlWinClass.PotSliderID, 1 to 7,
''' 7 being the default the loader puts for 0).
''' </summary>
Public NotInheritable Class MiscEnum
    Public Enum TipoControllo As Short
        Switch = 1
        Misura = 2
        Grafico = 3
        CBitPushButton = 4
        Gauge = 5
        Potenziometro = 6
        PushButton = 7
        CtrlTestoAggiornabileApparizioneDaDatoVar = 13
    End Enum

    Public Enum PotSliderEnum As Short
        slider_JOG_to_SET_blind_log = 7
    End Enum
End Class

''' <summary>
''' Field types of the device-table files (EFIDtbTableAddField), the codes the suite's loaders write:
''' 1 Boolean, 3 Int16, 4 Int32, 7 Double (10 is text).
''' </summary>
Public Module ECTBaseModule
    Public Enum EFIDTBFieldType As Integer
        eFRC_DbTypeBool = 1
        eFRC_DbTypeInt16 = 3
        eFRC_DbTypeInt32 = 4
        eFRC_DbTypeDouble = 7
    End Enum

    ''' <summary>The same field types under the names the display program's setting tables use.</summary>
    Public Enum EFITypeCode As Integer
        ETInteger = EFIDTBFieldType.eFRC_DbTypeInt32
        ETdouble = EFIDTBFieldType.eFRC_DbTypeDouble
    End Enum
End Module

''' <summary>
''' Sampling of a display control (CtrlWinClass.SamplingType as the polling reads it): -1 not
''' sampled, 0 every round, the timed kinds after their minimum interval.
''' </summary>
Public Enum SampleType As Integer
    Disabled_Type = -1
    Continous = 0
    TimePolling_type = 1
    TimeOnChange_Type = 2
    TimeOnRequest_Type = 3
End Enum

''' <summary>
''' Control types outside the display program's own codes (MiscEnum.TipoControllo): the diagnostic
''' network control, which the display lists leave out.
''' </summary>
Public Enum CtrlWinType As Short
    CTRL_TYPE_DIAGCONTROLNET = 200
End Enum
