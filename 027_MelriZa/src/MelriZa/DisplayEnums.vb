Namespace MelriZa
''' <summary>A control's Byte flags (UMisEn): 1 is on.</summary>
Public Enum BooleanEnum As Byte
    BooleanFALSE = 0
    BooleanTRUE = 1
End Enum

''' <summary>
''' How a calibration's equispaced break points are corrected (RangeCorrectionModeForEquiSpacedBP):
''' 0 is the default layout, the break points ahead of the values; NotDefined is none set.
''' </summary>
Public Enum ScalingCorrectionModeType
    NotDefined = -1
    ProgrammingSubFolder = 0
End Enum

''' <summary>A calibration's category (DescriptorCategory): 2 learn table (.LDS), 3 map (.CDS).</summary>
Public Enum CategorieCalibrazione
    LookUp1D = 2
    LookUp2D = 3
End Enum
End Namespace
