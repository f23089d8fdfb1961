' The codes the editor's modules compare with under their own names: the table kinds of
' CalibrationInfoType.TabelType (1 an ECU calibration page, 0 a calibration file), the
' calibration kinds, the compare modes, the limit objects and the descriptor object types.

Public Enum enmTableType As Integer
    Calibration = 1
    Table = 2
End Enum

Public Enum TableType As Integer
    CALIBRATION_TABLE = 1
    RAMDATA_TABLE = 2
End Enum

''' <summary>The two table kinds a window is compared in: an ECU page and a calibration file.</summary>
Public Enum TableTypes As Integer
    ANALOGICO = 1
    SPECIALE = 0
End Enum

Public Enum TabelType As Integer
    EcuWellKnownBinary = 1
    EcuReadedBinary = 2
End Enum

Public Enum TemplaType As Integer
    NON_STATISTICA = 1
    ELFVIP = 2
End Enum

Public Enum tipo_vettore As Integer
    Sing = 1
    mult = 2
End Enum

Public Enum TabCalibEnum As Integer
    notabella0 = 0
    statica2 = 2
End Enum

Public Enum CalibrationTypeEnum As Integer
    EditorCalibration = 1
End Enum

''' <summary>How a window is compared with its compare window (Calibration.memberCompareMode), as the
''' main window's compare menu numbers its buttons: odd byte by byte (BB), even by physical value.</summary>
Public Enum ComparisonModes As Integer
    COMPARE_OFF = 0
    COMPARE_TS_BB = 1
    COMPARE_TS_VAL = 2
    COMPARE_FACTORYNAME_BB = 3
    COMPARE_FACTORYNAME_CORR = 4
    COMPARE_DISPLAY_ID_BB = 5
    COMPARE_DISPLAY_ID_VAL = 6
End Enum

''' <summary>Where a device's addresses are resolved (SyneBex: 0 static table, 2 variable map).</summary>
Public Enum LocationType As Integer
    StaticTable = 0
    EnterpriseTable = 2
End Enum

''' <summary>The limit objects of a calibration, by their descriptor type (Calibration.IndiceOggettoLim).</summary>
Public Enum e_limit As Integer
    limite_bordo_inf_cura_pz = TalvaLor.TypeNumber.IntegerLimit
    minOfChart = TalvaLor.TypeNumber.Lowlimit
    limite_bordo_sup_cura_pz = TalvaLor.TypeNumber.IntegerMAXLimit
    MaxOfChart = TalvaLor.TypeNumber.HiLimit
End Enum

''' <summary>The descriptor object types the value editor treats apart.</summary>
Public Enum eTipoOggetto As Integer
    var_float = TalvaLor.TypeNumber.FloatValue
    var_bordo_inf_non_visibile = TalvaLor.TypeNumber.Lowlimit
    var_bordo_sup_non_visibile = TalvaLor.TypeNumber.HiLimit
    Testo_fisso = TalvaLor.TypeNumber.AsciiValue
    stringa_pw = TalvaLor.TypeNumber.AsciiTemp
    var_float_not_txtlist = TalvaLor.TypeNumber.FloatIntValue
    var_float_N_1_non_visibile = TalvaLor.TypeNumber.FloatCoeff
    var_float_N_2_not_txtlist = 202
    var_float_N_8_not_txtlist = 208
    var_float_D_2_not_txtlist = 212
    var_float_D_8_not_txtlist = 218
End Enum

Public Enum CurrentTabelType As Integer
    ECT_Editor = 1
End Enum

Public Enum DMNode_RWType As Integer
    ReadOnlyFromDevice = 1
End Enum

Namespace DevExpressObjects
    ''' <summary>The tables whose edits are kept off line (0) or sent to the ECU (1).</summary>
    Public Enum TabelTypes As Integer
        TabTempoXDiagramma = 0
        TabXDiagramma = 1
    End Enum
End Namespace

Namespace ECTClassFORM
    ''' <summary>The compare modes of calibrations matched by address (the reference calibration's too)
    ''' that compare raw values and physical values.</summary>
    Public Enum MemberCompareEnum As Integer
        memberValue = ComparisonModes.COMPARE_TS_BB
        memberPhysical = ComparisonModes.COMPARE_TS_VAL
    End Enum
End Namespace
