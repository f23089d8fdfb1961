Namespace IxdeLio
''' <summary>
''' The breakpoint bar's names: ControlList are the keys of the items that BpControl's property bar
''' (frmDeviceEditor.BPControlDefinitions) adds, ECTDEVType the codes of a calibration's Type column.
''' </summary>
Partial Module BreakPoint_Generic

    ''' <summary>Item keys of BpControl.BpBar. The bar holds no axis-values or axis-table item: ChangeItem leaves those keys alone.</summary>
    Public Enum ControlList
        ScalingID = 20
        Increment = 95
        Factoryname = 96
        AxisValues = 97
        AxisTable = 98
    End Enum

    ''' <summary>Codes of the Type column: the string kinds start at TalvaLor.EC_Enumerations_Type.STRINGA (1024).</summary>
    Public Enum ECTDEVType
        CURVA = 12
        SCURVA = 13
        MAPPA = 14
        SMAPPA = 15
        ASSEXMAPPA = 16
        ASSEYMAPPA = 17
        STRINGA = 1024
        STRINGAC = 1025
        WSTRINGA = 1026
        WSTRINGAC = 1027
    End Enum

End Module
End Namespace
