Namespace MelriZa
''' <summary>
''' What a LogClass logs: the general log (F3), the fixed-area (background) log, the manual log of
''' single rows, a strip chart's snapshot, and one row. GENERAL and FIXEDAREA are the slots 0 and 1
''' of the log service's arrays.
''' </summary>
Public Enum LogModeEnum
    GENERAL = 0
    FIXEDAREA = 1
    MANUAL = 2
    STRIPCHARTSNAPSHOT = 3
    ONE = 4
End Enum
End Namespace
