Namespace App.DeviceStatus
''' <summary>
''' The data types of a memory value or dump (CtrlWinClass.CustomConversionANDType of control types
''' 11 and 13), each with the bit a page database keeps for it in ControlStep; 255 to 257 are the
''' signed conversions.
''' </summary>
Module ECTINTERFACEPUBLIC
    Public Enum CONVERSIONE As Integer
        BYTE_ = 0
        INTEGER_ = 4
        SIGNED_INTEGER_ = 8
        WORD_ = 16
        REAL_ = 32
    End Enum
End Module
End Namespace
