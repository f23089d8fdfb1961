' Holds a process-wide scale factor and a debug switch as shared module fields.
Namespace CalibrationConstants
Module ProgramSettings
    Public ScaleFactor As Double
    Public IsDebugEnabled As Boolean
End Module
End Namespace
