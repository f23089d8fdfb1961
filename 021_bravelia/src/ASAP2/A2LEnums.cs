/*
 * Defines the enumerations used to type and classify ASAP2 (A2L) description data: node keyword
 * kinds, change states, characteristic and conversion kinds, axis, memory, checksum and index
 * layouts. None of them hold logic; some carry Description attributes with readable labels, and a
 * few pin explicit values or a byte base type where a value must be stored compactly or marked as
 * not set. Several enums start with a NotSet member at zero, so a field that was never assigned
 * reads as NotSet instead of a real keyword.
 */
using bravelia.ASAP2;
using bravelia.Helpers;

using System;
using System.ComponentModel;

namespace bravelia.ASAP2 {

    /// <summary>
    /// Change state of an object; None is 0 and so is the default of an unassigned field.
    /// </summary>
    public enum A2LChangedType {
        None,
        Added,
        Changed,
        Removed
    }

    /// <summary>
    /// One member per A2L keyword or block kind that a node can represent; UNSUPPORTED is 0, so any
    /// node not mapped to a known keyword defaults to it.
    /// </summary>
    public enum A2LType {
        UNSUPPORTED,
        PROJECT,
        HEADER,
        MODULE,
        A2ML,
        MOD_PAR,
        MEMORY_LAYOUT,
        IF_DATA,
        MOD_COMMON,
        AXIS_PTS,
        CHARACTERISTIC,
        AXIS_DESCR,
        MEASUREMENT,
        FUNCTION,
        GROUP,
        DEF_CHARACTERISTIC,
        REF_CHARACTERISTIC,
        REF_MEASUREMENT,
        REF_GROUP,
        IN_MEASUREMENT,
        OUT_MEASUREMENT,
        LOC_MEASUREMENT,
        SUB_FUNCTION,
        FUNCTION_LIST,
        SUB_GROUP,
        COMPU_METHOD,
        COMPU_VTAB_RANGE,
        COMPU_VTAB,
        RECORD_LAYOUT,
        CALIBRATION_METHOD,
        CALIBRATION_HANDLE,
        MEMORY_SEGMENT,
        ANNOTATION,
        ANNOTATION_TEXT,
        COMPU_TAB,
        FORMULA,
        FIX_AXIS_PAR_LIST,
        FRAME,
        DEPENDENT_CHARACTERISTIC,
        VIRTUAL_CHARACTERISTIC,
        UNIT,
        USER_RIGHTS,
        VIRTUAL,
        VAR_CRITERION,
        VAR_CHARACTERISTIC,
        VAR_ADDRESS,
        VAR_FORBIDDEN_COMB,
        BIT_OPERATION,
        VARIANT_CODING,
        BLOB,
        INSTANCE,
        TYPEDEF_STRUCTURE,
        TYPEDEF_BLOB,
        TYPEDEF_MEASUREMENT,
        TYPEDEF_AXIS,
        TYPEDEF_CHARACTERISTIC,
        STRUCTURE_COMPONENT,
        OVERWRITE,
        TRANSFORMER,
        TRANSFORMER_IN_OBJECTS,
        TRANSFORMER_OUT_OBJECTS,
        AR_COMPONENT,
        DAQ_LIST_CAN_ID,
        DEFINED_PAGES,
        CAN_PARAM,
        CHECKSUM_PARAM,
        TP_BLOB,
        SEED_KEY,
        SOURCE,
        RASTER,
        EVENT_GROUP,
        QP_BLOB,
        DP_BLOB,
        KP_BLOB,
        K_LINE,
        CAN,
        ADDRESS,
        NETWORK_LIMITS,
        TIME_DEF,
        COPY,
        FLASH_COPY,
        FLASH,
        DIAG_BAUD,
        PAGE_SWITCH,
        ROUTINE_PARA,
        DATA_ADDRESS,
        EVENT_CAN_ID_LIST,
        CAN_FD,
        PROTOCOL_LAYER,
        SEGMENT,
        CHECKSUM,
        PAGE,
        ADDRESS_MAPPING,
        DAQ,
        STIM,
        DAQ_LIST,
        EVENT,
        DAQ_EVENT,
        AVAILABLE_EVENT_LIST,
        DEFAULT_EVENT_LIST,
        CONSISTENCY_EVENT_LIST,
        TIMESTAMP_SUPPORTED,
        PAG,
        PGM,
        SECTOR,
        XCP_ON_UDP_IP,
        XCP_ON_TCP_IP,
        XCP_ON_CAN,
        TIME_CORRELATION,
        CLOCK,
        TIMESTAMP_CHARACTERIZATION,
        PREDEFINED,
        ODT,
        ECU_STATES,
        STATE,
        MEMORY_ACCESS,
        DAQ_MEMORY_CONSUMPTION,
        MIN_CYCLE_TIME,
        BUFFER_RESERVE,
        BUFFER_RESERVE_EVENT,
        DAQ_PACKED_MODE,
        CPU_LOAD_CONSUMPTION_DAQ,
        CPU_LOAD_CONSUMPTION_STIM,
        CPU_LOAD_CONSUMPTION_QUEUE,
        CPU_LOAD_CONSUMPTION_QUEUE_STIM,
        ODT_ENTRY_SIZE_FACTOR_TABLE,
        CORE_LOAD_MAX,
        CORE_LOAD_EP,
        XCP_ON_USB,
        DAQ_LIST_USB_ENDPOINT,
        OUT_EP_CMD_STIM,
        OUT_EP_ONLY_STIM,
        IN_EP_ONLY_DAQ,
        IN_EP_ONLY_EVSERV,
        IN_EP_RESERR_DAQ_EVSERV,
        XCP_ON_SxI,
        FRAMING,
		CANAPE_EXT,
        CONFIG,
        /// <summary>
        /// ROOT and AXIS sit after the keyword list and take the next values in declaration order,
        /// so inserting a member above them shifts their numeric values.
        /// </summary>
        ROOT,
        AXIS
    }

    public enum ADDR_TYPE {
        DIRECT,
        PBYTE,
        PWORD,
        PLONG,
        PLONGLONG
    }

    public enum AXIS_TYPE {
        STD_AXIS,
        FIX_AXIS,
        COM_AXIS,
        RES_AXIS,
        CURVE_AXIS
    }

    /// <summary>
    /// Members number 0 to 4 in declaration order, XAxis = 0 through _5Axis = 4, so a cast to int
    /// gives a zero-based axis position.
    /// </summary>
    public enum AxisValueType {
        XAxis,
        YAxis,
        ZAxis,
        _4Axis,
        _5Axis
    }

    public enum BITOPERATION_TYPE {
        NotSet,
        RIGHT_SHIFT,
        LEFT_SHIFT
    }

    public enum CALIBRATION_ACCESS {
        NotSet,
        CALIBRATION,
        NO_CALIBRATION,
        NOT_IN_MCD_SYSTEM,
        OFFLINE_CALIBRATION
    }

    /// <summary>
    /// Each member is a distinct power of two, so kinds can be combined and tested bitwise; for
    /// example CURVE | MAP is 8 + 16 = 24.
    /// </summary>
    [Flags]
    public enum CHAR_TYPE {
        /// <summary>
        /// NotSet is 0, so Enum.HasFlag(NotSet) returns true for every value; test for it with
        /// equality instead.
        /// </summary>
        NotSet = 0,
        [Description("Single value")]
        VALUE = 1,
        [Description("ASCII value")]
        ASCII = 2,
        [Description("Value block")]
        VAL_BLK = 4,
        [Description("Curve value")]
        CURVE = 8,
        [Description("Map value")]
        MAP = 16,
        [Description("Cuboid value")]
        CUBOID = 32,
        [Description("Cube (4 axes) value")]
        CUBE_4 = 64,
        [Description("Cube (5 axes) value")]
        CUBE_5 = 128
    }

    /// <summary>
    /// The Description texts give readable labels for each conversion kind; IDENTICAL is 0 and so
    /// is the default.
    /// </summary>
    public enum CONVERSION_TYPE {
        [Description("No conversion")]
        IDENTICAL,
        [Description("Formula")]
        FORM,
        [Description("Linear function")]
        LINEAR,
        [Description("Rational function")]
        RAT_FUNC,
        [Description("Numeric table (interpolated)")]
        TAB_INTP,
        [Description("Numeric table")]
        TAB_NOINTP,
        [Description("String table")]
        TAB_VERB
    }

    /// <summary>
    /// Byte base type keeps stored values to one byte; the thirteen members run 0 to 12 with NotSet
    /// as 0.
    /// </summary>
    public enum ChecksumType : byte {
        NotSet,
        ADD_11,
        ADD_12,
        ADD_14,
        CRC_8,
        CRC_16,
        CRC_32,
        CRC_2_16,
        ADD_22,
        ADD_24,
        ADD_44,
        USER_DEFINED,
        CRC_16_CITT
    }

    public enum DAQEventType {
        None,
        XCP,
        CCP
    }

    public enum DATA_SIZE {
        BYTE,
        WORD,
        LONG
    }

    public enum DEPOSIT_TYPE {
        NotSet,
        ABSOLUTE,
        DIFFERENCE
    }

    /// <summary>
    /// Flash is 0 and RAM is 1; NotSet is pinned to 0xff so it cannot collide with either page when
    /// stored as a byte.
    /// </summary>
    public enum ECUPage : byte {
        [Description("FLASH page")]
        Flash,
        [Description("RAM page")]
        RAM,
        NotSet = 0xff
    }

    /// <summary>
    /// The four encodings take 0 to 3 and UNDEFINED is pinned to -1, outside that range.
    /// </summary>
    public enum EncodingType {
        ASCII,
        UTF8,
        UTF16,
        UTF32,
        UNDEFINED = -1
    }

    /// <summary>
    /// NotSet is 0 and INVALID takes the last value, 6, after the five real layouts.
    /// </summary>
    public enum INDEX_MODE {
        NotSet,
        [Description("Row direction")]
        ROW_DIR,
        [Description("Column direction")]
        COLUMN_DIR,
        [Description("Alternate with X")]
        ALTERNATE_WITH_X,
        [Description("Alternate with Y")]
        ALTERNATE_WITH_Y,
        [Description("Alternate curves")]
        ALTERNATE_CURVES,
        INVALID
    }

    public enum INDEX_ORDER {
        INDEX_INCR,
        INDEX_DECR
    }

    public enum MEMORYPRG_TYPE {
        UNKNOWN,
        CODE,
        DATA,
        OFFLINE_DATA,
        VARIABLES,
        SERAM,
        RESERVED,
        CALIBRATION_VARIABLES,
        EXCLUDE_FROM_FLASH
    }

    public enum MEMORY_ATTRIBUTE {
        INTERN,
        EXTERN
    }

    public enum MEMORY_TYPE {
        RAM,
        EEPROM,
        EPROM,
        ROM,
        REGISTER,
        FLASH,
        NOT_IN_ECU
    }

    /// <summary>
    /// NotSet is 0; the remaining members follow in declaration order starting at 1.
    /// </summary>
    public enum MONOTONY_TYPE {
        NotSet,
        NOT_MON,
        MON_DECREASE,
        MON_INCREASE,
        STRICT_DECREASE,
        STRICT_INCREASE,
        MONOTONOUS,
        STRICT_MON,
    }

    public enum MODIFY_TYPE {
        NotSet,
        NoMod,
        Copy,
        Init,
        Inc
    }

    public enum PRG_TYPE {
        PRG_CODE,
        PRG_DATA,
        PRG_RESERVED
    }
}
