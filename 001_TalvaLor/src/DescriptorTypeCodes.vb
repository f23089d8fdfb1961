''' <summary>
''' Type codes of the objects of a calibration descriptor (OggettoDescrittoreClass.tipo, the Type
''' column of the device tables) as Calibration.Leggi_descrittore_dtb reads them. The limits take
''' the codes of the CalibrationLimits rows (12 to 20 and 22 to 30, see
''' Costanti.constTipoOggetto*): each pair shares one block, the member 10 above sitting in its upper
''' half, as 014 exports it. The loader hands over 1 for a number, 9 for a bit, 50 for the name and
''' date field and 51 and 52 for the byte and bit spares. The types in no table take the codes after
''' the last one used (85, see eTipoVar), in the order the loader lists them.
''' </summary>
Public Enum TypeNumber As Short
    FloatValue = 1
    BooleanValue = 9
    IntegerLimit = 12
    Lowlimit = 13
    UintLowLimit = 14
    BiasLowLimit = 15
    Width1LowLimit = 16
    Width2LowLimit = 17
    Width3LowLimit = 18
    Width4LowLimit = 19
    Width5LowLimit = 20
    IntegerMAXLimit = 22
    HiLimit = 23
    UintHiLimit = 24
    BiasHiLimit = 25
    Width1HiLimit = 26
    Width2HiLimit = 27
    Width3HiLimit = 28
    Width4HiLimit = 29
    Width5HiLimit = 30
    AsciiTemp = 50
    AsciiValue = 51
    EmptyValue = 52
    UIntValue = 86
    IntValue = 87
    UintSensitivity = 88
    Coeff = 89
    CoeffSensitivity = 90
    UintConv = 91
    UintNameAndCoeff = 92
    ByteBooleanOTP = 93
    IntOrWord = 94
    FloatIntValue = 95
    FloatIntSensitivity = 96
    FloatCoeff = 97
    FloatCoeffSensitivity = 98
    FloatConv = 99
    FloatNameAndCoeff = 100
    BooleanOptionSelected = 101
    UintOrWordOptionSelected = 102
    BooleanOTPFieldType = 103
    UintOrWord = 104
    BinaryPoint = 105
    FloatBinaryPoint = 106
    FloatHiLimit = 107
    FloatLowLimit = 108
    FloatBiasLimit = 109
End Enum

''' <summary>
''' Type codes of the device tables: 1 the number of CalibrationValues (the only one 004 gives an
''' address and a scaling) and 1024 the text conversion of Channels (Costanti).
''' </summary>
Public Enum EC_Enumerations_Type As Short
    Eprom__LocalGatewayAddress = 1
    STRINGA = 1024
End Enum

''' <summary>
''' CalibrationType of the MemoryMap rows: 3 the start (setup) area, whose row holds
''' XA_ResetECUAddress (the main menu resets the unit through the same rows).
''' </summary>
Public Enum EC_CalibrationDataType As Byte
    Download_eeprom_gestore_canak_boot_only = 3
End Enum

''' <summary>Language index of the menus: 0 Italian.</summary>
Public Enum EC_FieldID
    Language_IT = 0
End Enum

''' <summary>
''' How an engineering value is shown, handed to ScaleConverter with a scaling computed from the
''' limits (RigaClass.Scaling keeps only its four coefficients).
''' </summary>
Public Enum IngegneristicaDefault
    AutoChoose
    CustomDecimalPoints
End Enum
