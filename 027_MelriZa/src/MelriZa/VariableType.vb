Namespace MelriZa
''' <summary>
''' The calibration table's variable kinds (its "Type" column, as the display builder tests them):
''' direct 1D values, curves on associated points (shared axes) or on a virtual breakpoint, and maps
''' on associated points or on virtual breakpoints.
''' </summary>
Public Enum VariableType As Integer
    BreakPoint1Direct = 1
    LookUp1DDirect = 2
    PuntiAssociatiBP = 3
    PuntiAssociatiBPDirect = 4
    PuntiAssociatiLurk = 5
    BreakPoint2 = 6
    BreakPoint2Direct = 7
    MappaPuntiAssociatiCDS = 8
    MappaPuntiAssociatiDirectCDS = 9
    MappaPuntiAssociatiDirectCDSLurk = 10
    BreakPoint3CDS = 11
    BreakPoint3CDSLurk = 12
End Enum
End Namespace
