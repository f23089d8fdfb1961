''' <summary>
''' The kinds of limit of a calibration (the Type column of CalibrationLimits): full scales
''' (XD, YD), extended full scales (XD..K, YD..K), signed limits (XL, YL) and the rest. Only
''' the types 12 to 20 and 22 to 30 are read from a device; the place of each name inside
''' those ranges is the order the names are listed in.
''' </summary>
Public Enum LIMIT
    XL1 = 1
    XL2 = 2
    YL1 = 3
    YL2 = 4
    YL3 = 5
    YL4 = 6
    YL5 = 7
    XASSOLUTO_ZERO = 8
    SEGN = 9
    TNOM = 10
    XD1 = 12
    XD2 = 13
    YD1 = 14
    YD2 = 15
    YD3 = 16
    YD4 = 17
    YD5 = 18
    MIN = 19
    MAX = 20
    XD1K = 22
    XD2K = 23
    YD1K = 24
    YD2K = 25
    YD3K = 26
    YD4K = 27
    YD5K = 28
End Enum
