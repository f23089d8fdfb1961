''' <summary>
''' Constants of the suite: grid colours, the kinds of address a variable can have, sampling
''' modes, array states and the file dialog filters for calibration files.
''' </summary>
Public Module ECTConst

    ' Colours of the calibration grids and of the comparison views.
    Public ReadOnly COLORE_VALORI As Color = Color.White
    Public ReadOnly COLORE_INTESTAZIONI As Color = Color.Gainsboro
    Public ReadOnly COLORE_MODIFICHE_G As Color = Color.Yellow
    Public ReadOnly COLORE_MODIFICHE_PLUS As Color = Color.LightGreen
    Public ReadOnly COLORE_MODIFICHE_MINUS As Color = Color.LightSalmon
    Public ReadOnly COLORE_GRUPPI_VALORI As Color = Color.Lavender
    Public ReadOnly COLORE_GRUPPI_DIVERSI As Color = Color.Orange
    Public ReadOnly COLORE_GRUPPI_DIVERSI_DA_REFERENCE As Color = Color.Khaki
    Public ReadOnly COLORE_VALORI_SOLITARI As Color = Color.LightCyan
    Public ReadOnly COLORE_VALORI_ASSENTE_ALTRO_GRUPPO As Color = Color.Silver
    Public ReadOnly COLORE_VALORI_DIVERSI_CHIARO As Color = Color.MistyRose
    Public ReadOnly COLORE_VALORI_DIVERSI_DA_REFERENCE As Color = Color.LightPink
    Public ReadOnly COLORE_VALORI_DIVERSI_2_CALIBRAZIONI_AFFIANCATE As Color = Color.Salmon

    ''' <summary>Default largest step of a slider, in percent of its range.</summary>
    Public Const CONST_DEFAULT_maxchangesteppercentage As Integer = 10

    ' File dialog filters that are appended to a program's own ones, hence the leading "|".
    Public Const filtroAltreCalibrazioniBin As String = "|Binary calibration file (*.BIN)|*.BIN"
    Public Const filtroAltreCalibrazioniSxx_Open As String = "|S-record calibration file (*.S19;*.S28;*.S37;*.SX)|*.S19;*.S28;*.S37;*.SX"
    Public Const filtroAltreCalibrazioniSxx_Save As String = "|S-record calibration file (*.S37)|*.S37"
    Public Const filtroAltreCalibrazioniSxx_Save1 As String = "|S-record calibration file (*.S19)|*.S19"
    Public Const filtroAltreCalibrazioniSxx_Save2 As String = "|S-record calibration file (*.S28)|*.S28"
    Public Const filtroCSV As String = "CSV file (*.CSV)|*.CSV"

    ''' <summary>
    ''' Where a variable's address comes from: 1 a fixed memory address, 2 an index in the
    ''' device's static table (written "*n"), 3 a factory (ELF symbol) name. The parts name these
    ''' three kinds in many ways, and every such name stands for one of them; the other names are
    ''' kinds of their own. 0 is no address.
    ''' </summary>
    Public Enum AddressType
        VOID = 0
        TYPE_GENERIC = 1
        ABSOLUTE_ADDRESS = 1
        Absolute = 1
        AbsoluteAddress = 1
        AbsoluteFromELF = 1
        At_Fisic_Address = 1
        FixedIndirizzoAssoluto = 1
        fixed_address_type = 1
        INFO_ADDRESS_DIRECT = 1
        Numeric = 1
        address = 1
        TYPE_SPECIAL_INDEXED = 2
        SCOAddress = 2
        ADDRESS_STATIC_TABLE = 2
        _api_Type_RealIndirect = 2
        At_Static_Table = 2
        StaticTable = 2
        Static_Table = 2
        StaticTableAddress = 2
        STATIC_ADDRESS = 2
        STATICADD = 2
        [Static] = 2
        StaticIndirizzoTabelleStatiche = 2
        StaticByFile = 2
        ECU_StaticTable_simple = 2
        INFO_ADDRESS_STATIC = 2
        TABADR = 2
        PRG_fixedAddress = 2
        AddressMicroWareUser = 2
        TYPE_FACTORY = 3
        FACTORYAddress = 3
        ADDRESS_ELF = 3
        ELF_ADDRESS = 3
        ELF = 3
        ELF_fixedAddress = 3
        ELF_SingleValue = 3
        At_Factory_Name = 3
        FACTORY = 3
        FACTORY_NAME = 3
        FactoryName = 3
        FactoryNamed = 3
        FloatingIndirizzoFactoryName = 3
        INFO_ADDRESS_FACTORY = 3
        factory_address_type = 3
        ParolaPura = 4
        CONSTADD = 5
        Variable = 6
        FileOffset = 7
        FunctionTable = 8
        IEC61499Function = 9
        SourceDeviceAndFunction = 10
        SlowEnum = 12
        datasheet_address_type = 14
        eCT_CalibrationItem = 15
        BSEGxOFFS = 16
        BSEGxOFFSxDEA = 17
        DEA = 18
        ' The display pages' names: CAN an address (saved as 0x…), ETH a channel of the static table (a device not read from an ELF).
        CAN = 1
        ETH = 2
        ' A channel of the static table (in flash), stored by the display pages as "*index".
        FLASH = 2
        OPSTACK = 22
        ''' <summary>A channel of the device's custom formulas, found by its index (StaticTableIndex).</summary>
        CUSTOMFORMULAS_INDEX = 23
    End Enum

    ''' <summary>How a display control reads its channel.</summary>
    Public Enum SamplingTypes
        Continuous = 0
        AllChanges = 1
        AllEvents = 2
        Custom = 3
        eST_UserDefined = 3
        eST_AdimitOnlyEngineeringRel = 4
    End Enum

    ''' <summary>
    ''' The state of a calibration array while it is set up, read and shown. A table goes
    ''' STATIC_OFF, WAIT_CALIB_ARRAY_PREF_SETTINGS, WAIT_NUM_COL_GRIDS, one step a refresh, and is
    ''' then RUNNING, shown and coherent with the device; lowering it to 2 makes it read again.
    ''' </summary>
    Public Enum ArrayStabilitylevels
        None = 0
        STATIC_OFF = 0
        WAIT_CALIB_ARRAY_PREF_SETTINGS = 1
        WAIT_NUM_COL_GRIDS = 2
        RUNNING = 3
        Mostrata_Tabella_Coerente_Corrente = 3
        ARRAY_PARTIALLY_IN_PROGRESS = 4
        Stable = 5
        Statica = 6
        Disordered = 7
        Corrupted = 8
        Array_Valid_None = 9
        Array_Valid_Total = 10
        minima = 11
        media = 12
    End Enum

    ''' <summary>What a display control shows: its CtrlWinClass.tipo code.</summary>
    Public Enum Informations
        INFO_TEXT = 1
        INFO_VALUE = 2
        INFO_LED = 4
        INFO_GAUGE_CIRCULAR = 5
        INFO_SLIDER = 6
        INFO_MEMORY_ADDRESS = 11
        INFO_MEMORY_mdV = 13
        INFO_CALIBRATION_VALUE = 103
        INFO_CALIBRATION_TWODCURVE = 104
        INFO_CALIBRATION_MAPS = 105
    End Enum

    ''' <summary>Kinds of calibration element: the display codes of their controls (Informations), which a calibration page keeps as its List.</summary>
    Public Enum ObjectElementTipoElementoApplicativo
        eTEA_520_Calibrazioni = 103
        eTEA_530_Curve_Calibrate = 104
        eTEA_540_Mappe_Calibrate = 105
    End Enum

    Public Enum SoftwareCategory
        Undefined = 0
    End Enum

End Module
