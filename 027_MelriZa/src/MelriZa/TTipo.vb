Namespace MelriZa
''' <summary>
''' The calibration controls as the display builder ties them to the calibration table: a value
''' (Vatt, also TuC, which the builder treats alike), a curve on its breakpoint (BP) and a map (CUt),
''' on the codes of enumDisplayObjectType.
''' </summary>
Public Enum TTipo As Short
    Vatt = enumDisplayObjectType.TIPO_CALIBRATION_VALUE
    TuC = enumDisplayObjectType.TIPO_CALIBRATION_VALUE
    BP = enumDisplayObjectType.TIPO_CALIBRATION_CURVE
    CUt = enumDisplayObjectType.TIPO_CALIBRATION_MAP
End Enum
End Namespace
