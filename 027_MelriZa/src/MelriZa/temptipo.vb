Namespace MelriZa
''' <summary>
''' The raw-value conversions of a display control (CtrlWinClass.CustomConversionANDType, as the
''' properties form's conversion list sets them after the engineering codes 0 and 256): hexadecimal
''' 512, binary 768, bitmapped 1024, decimal 1280.
''' </summary>
Public Enum temptipo As Integer
    valHexadecimal = 512
    valBinary = 768
    valBitmapped = 1024
    valDecimal = 1280
End Enum
End Namespace
