Namespace MelriZa
''' <summary>
''' The codes of a display page's objects (CtrlWinClass.tipo, as the display builder reads them):
''' text, measure, LED, gauge, potentiometer, memory value, memory dump, calibration value, curve
''' and map.
''' </summary>
Public Enum enumDisplayObjectType As Short
    TIPO_TESTO = 1
    TIPO_MISURE = 2
    TIPO_LED_DI_STATO = 4
    TIPO_GAUGE = 5
    TIPO_CONTROLLO = 6
    TIPO_INDIRIZZO_MEMORIA = 11
    TIPO_MEMORY_DUMP = 13
    TIPO_CALIBRATION_VALUE = 103
    TIPO_CALIBRATION_CURVE = 104
    TIPO_CALIBRATION_MAP = 105
End Enum
End Namespace
