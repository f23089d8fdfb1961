Namespace MelriZa
''' <summary>
''' The control codes as the display editor's context menu tests them (CtrlWinClass.tipo): the
''' numeric display is the measure, the variable-and-text display the memory value, the calibration
''' value and array the calibration value and curve of enumDisplayObjectType. The command, block and
''' value-list codes are made by no builder of this program; they keep codes no page holds.
''' </summary>
Public Enum Ctrl_Type As Short
    VARIABLE_NUMERIC_DISPLAY = enumDisplayObjectType.TIPO_MISURE
    VARIABLE_AND_TEXT_DISPLAY = enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA
    CALIBRATION_VALUE = enumDisplayObjectType.TIPO_CALIBRATION_VALUE
    CALIBRATION_ARRAY = enumDisplayObjectType.TIPO_CALIBRATION_CURVE
    DIMMI = 210
    CALBLOCK_DO_SCRITTURA = 211
    CALBLOCK_DO_CONFRONTO = 212
    CUSTOMDB_VALUELIST = 213
    ALARM_VALUELIST = 214
End Enum
End Namespace
