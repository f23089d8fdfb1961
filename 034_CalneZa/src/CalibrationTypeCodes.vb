''' <summary>
''' Type codes of a calibration item (OggettoDescrittoreClass.tipo, the "Type" column of the device
''' tables) under the names the calibration report gives them. The report adds a row for a text (6),
''' a bit (9) and a number (1); it takes the shared axes (60, 61) and the curves (2, 4, 7, 62, 64,
''' 67, 72, 74) with its first array option and the maps (3, 5, 8, 63, 65, 68, 73, 75) with its
''' second, in the order the text report lists them; the types 66, 69, 70 and 71 write nothing, as
''' in every other writer. The one-row texts and the unions are in no table: they take the codes
''' after the last one used (75).
''' </summary>
Public Enum eTipoVar As Short
    NumericVar = 1
    dataVetAperto = 2
    dataVetChiuso = 3
    dataMatrice = 4
    dataMatriceChiusa = 5
    daText = 6
    databyteVet4ValoriFissiChiuso = 7
    databyteVet4ValoriFissiAperto = 8
    BitVar = 9
    databitVetAperto = 60
    databitVetChiuso = 61
    databit4ValoriFissiChiuso = 62
    databit4ValoriFissiAperto = 63
    BitVetChiuso_4_valori_fissi = 64
    BitVetAperto_4_valori_fissi = 65
    databytevetApertoRiga2per_ETICHETTE_LISTA_VET_APERTO = 66
    NumVetChiuso_4_valori_fissi = 67
    NumVetAperto_4_valori_fissi = 68
    databitvetApertoRiga2da_ETICHETTE_LISTA_VET_APERTO = 69
    databyteApertoNo_ETICHETTE_LISTA_VET_APERTO = 70
    databitApertoNo_ETICHETTE_LISTA_VET_APERTO = 71
    Numeric2DArray = 72
    Numeric2DArrayChiuso = 73
    databitMatrice = 74
    databitMatriceChiusa = 75
    daTextVetApertoUnicaRiga = 76
    daTextVetChiusoUnicaRiga = 77
    UNION_2x8bits = 78
    UNION_4x8bits = 79
    UNION_2x8bits2valfissiunvet = 80
    UNION_4x8bits4valfissiunvet = 81
    UNION_2x8bits2valfissiunvet_nobit = 82
    UNION_4x8bits4valfissiunvet_nobit = 83
    UNION_Floatx4Int16x8 = 84
    UNION_Floatx4Int16x8Float = 85
End Enum

''' <summary>
''' The same type codes as the array editor groups them: curves with their own axis (2, 4, 7, 72,
''' 74) and on a shared axis (62, 64, 67), maps with their own axes (3, 5, 8, 73, 75) and on shared
''' axes (63, 65, 68); 66, 69, 70 and 71 change nothing. DoubleBPMatrixBp2Bp3 is in no table and
''' takes the code after the last one used (75).
''' </summary>
Public Enum ClassCalibrationSubType As Short
    SingleBPFixedArray = 2
    DoubleBPFixedArray = 3
    SingleBPFixedArrayMSB_LSB = 4
    DoubleBPFixedArrayMSB_LSB = 5
    SingleBPVariableArray = 7
    DoubleBPVariableArray = 8
    DoubleBPMatrixBp1ByteImplicit = 62
    DoubleBPMatrixBp1Byte = 63
    DoubleBPMatrixBp2ByteImplicit = 64
    DoubleBPMatrixBp2Byte = 65
    OneByOneBpArray = 66
    DoubleBPMatrixCore2ByteImplicit = 67
    DoubleBPMatrixCore2Byte = 68
    DoubleBPMatrixBp1ByteImplicitShared = 69
    DoubleBPMatrixBp2ByteImplicitShared = 70
    DoubleMixedShift = 71
    SingleBPVariableArrayMSB_LSB = 72
    DoubleBPVariableArray1ByteAdressable = 73
    SingleBPFixedArrayByteValued = 74
    DoubleBPVariableArrayMSB_LSB = 75
    DoubleBPMatrixBp2Bp3 = 76
End Enum

''' <summary>
''' Which strip of an array the chart shows (OggettoDescrittoreClass.StripRC), as the editor's
''' toolbar sets it: 1 a row (BUTTON11, 2D view), 2 rows with moves along both axes (BUTTON12, 3D
''' view), 3 a column (BUTTON13). A point picked on the chart moves the row for 1 and 2, the
''' column for 3.
''' </summary>
Public Enum StripRCEnum
    StripRow = 1
    Both = 2
    StripCol = 3
End Enum

Partial Public Module EvneZa
    ''' <summary>CalibrationType of the MemoryMap rows: 1 is the calibration of the arrays.</summary>
    Public Enum TipoAreaDati
        CalibrazioneArray = 1
    End Enum
End Module

Partial Public Module ECTCalibrationMethods
    ''' <summary>
    ''' True for a shared axis (types 60 and 61), which keeps its values in row 3, not row 2.
    ''' </summary>
    Public Function ArrayIsSharedAxis(ByVal tipo As Integer) As Boolean
        Return tipo = 60 OrElse tipo = 61
    End Function
End Module
