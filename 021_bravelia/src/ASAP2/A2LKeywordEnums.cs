// ASAP2 keyword sets of the parser (A2L keywords and the IF_DATA protocol keywords): the members
// the library names, and for the common XCP and CCP keywords their standard values; parse2Enum matches
// the keyword text (less the prefix the caller cuts off) to the member name.

namespace bravelia.ASAP2 {
    /// <summary>
    /// Members take implicit values 0 to 6 in the order listed, so FLOAT16_IEEE is 6, and inserting
    /// a member renumbers every member after it.
    /// </summary>
    public enum ALIGNMENT_TYPE {
        BYTE,
        WORD,
        LONG,
        FLOAT32_IEEE,
        FLOAT64_IEEE,
        INT64,
        FLOAT16_IEEE,
    }
    /// <summary>
    /// A flags set: a memory page may combine kinds, so RAM | FLASH is 5, and NotSet (0) is the
    /// empty set.
    /// </summary>
    [System.Flags]
    public enum CCP_MEMORY_PAGE_TYPE {
        NotSet = 0,
        RAM = 1,
        ROM = 2,
        FLASH = 4,
    }
    /// <summary>
    /// Values are implicit from UBYTE = 0, so UNKNOWN is 11. Extensions.getSizeInByte throws
    /// NotSupportedException for UNKNOWN, and toHexString and toBinaryString check for UNKNOWN
    /// before they ask for a size.
    /// </summary>
    public enum DATA_TYPE {
        UBYTE,
        SBYTE,
        UWORD,
        SWORD,
        ULONG,
        SLONG,
        UINT64,
        SINT64,
        FLOAT32_IEEE,
        FLOAT64_IEEE,
        FLOAT16_IEEE,
        UNKNOWN,
        /// <summary>
        /// A_UINT64 and A_INT64 are second names for 6 and 7, so both spellings stand for the same
        /// value and getSizeInByte gives 8 for them. .NET does not define which of the two names
        /// ToString returns for such a value.
        /// </summary>
        A_UINT64 = UINT64,
        A_INT64 = SINT64,
    }
    public enum DTO_CTR_DAQ_MODE {
        NotSet,
    }
    public enum DTO_CTR_STIM_MODE {
        NotSet,
    }
    public enum ScalingUnits {
        NotSet,
    }
    public enum TriggerType {
        ON_CHANGE,
        ON_USER_REQUEST,
    }
    public enum UNIT_TYPE {
        DERIVED,
        EXTENDED_SI,
    }
    public enum VarNamingType {
        NUMERIC,
        ALPHA,
    }
    public enum XCP_DAQ_LIST_CAN_TYPE {
        NotSet,
        VARIABLE,
        FIXED,
    }
}

namespace bravelia.ASAP2.CCP {
    public enum CCP_ADDRESS_MODE {
        NotSet,
        DAQ,
        ODT,
    }
    public enum CCP_CHECKSUM_CALC_TYPE {
        NotSet,
    }
    public enum CCP_DAQ_MODE {
        NotSet,
        ALTERNATING,
        BURST,
    }
    /// <summary>
    /// Values are explicit, so the order of the members here does not matter: the time units count
    /// up from 0 to 10 and the others start at 100.
    /// </summary>
    public enum CCP_SCALING_UNIT {
        /// <summary>
        /// Members whose name would begin with a digit carry a leading underscore, because a C#
        /// identifier cannot start with a digit.
        /// </summary>
        _1US = 0,
        _10US = 1,
        _100US = 2,
        _1MS = 3,
        _10MS = 4,
        _100MS = 5,
        _1S = 6,
        _10S = 7,
        _1MIN = 8,
        _1H = 9,
        _1D = 10,
        ANGULAR_DEGREE = 100,
        REVOLUTION = 101,
        CYCLE = 102,
        CYLINDER_SEGMENT = 103,
        FRAME_AVAILABLE = 104,
        ALWAYS = 105,
    }
}

namespace bravelia.ASAP2.KWP {
    public enum AddressLocation {
    }
    public enum KWP_COPY_MODE {
        RAM_InitByECU,
    }
    /// <summary>
    /// A flags set without a zero member: default(KWP_DATA_ACCESS_FLAGS) is 0 and prints as "0",
    /// and ReadData | ReadCode is 5.
    /// </summary>
    [System.Flags]
    public enum KWP_DATA_ACCESS_FLAGS {
        ReadData = 1,
        VerifyCode = 2,
        ReadCode = 4,
        RWOnlyOnActivePage = 8,
    }
    public enum KWP_FLASH_MODE {
        TOOLFLASHBACK,
    }
    public enum KWP_FLASH_RESULT {
        RequestRoutineResults,
    }
    public enum KWP_MEASUREMENT_MODE {
    }
    public enum KWP_PAGE_SWITCH_MODE {
    }
    public enum KWP_PHYSICAL_LAYER {
    }
    public enum KWP_STIMULATION_MODE {
        NotSet,
        _WuP,
        _5Baud,
    }
    public enum KWP_VERSION {
    }
}

namespace bravelia.ASAP2.XCP {
    public enum ChecksumSxI {
        NotSet,
    }
    /// <summary>
    /// NotSet = 0 is the type's default. The A2LXCP_NODE merge constructor treats a property of
    /// value 0 as unset and takes the source node's value instead, and it does so for any enum
    /// property here whose value is 0.
    /// </summary>
    [System.Flags]
    public enum CommModeBasic {
        NotSet = 0,
        BigEndian = 1,
        AddressGranularityWORD = 2,
        AddressGranularityDWORD = 4,
    }
    [System.Flags]
    public enum PAGProperties {
        NotSet = 0,
        FreezeSupported = 1,
    }
    public enum ParityType {
        NONE,
    }
    public enum StopBitsType {
        ONE_STOP_BIT,
    }
    public enum SyncModeSize {
        NotSet,
    }
    /// <summary>
    /// A2LXCP_NODE.getCommModes ORs in each token that names a member other than NotSet, so BLOCK
    /// followed by INTERLEAVED gives 9.
    /// </summary>
    [System.Flags]
    public enum XCPCommModes {
        NotSet = 0,
        BLOCK = 1,
        SLAVE = 2,
        MASTER = 4,
        INTERLEAVED = 8,
    }
    public enum XCP_ADDRESS_EXT {
        FREE,
        ODT,
        DAQ,
    }
    public enum XCP_ADDRESS_MODE {
        NotSet,
    }
    public enum XCP_ALIGNMENT {
        _8_BIT,
    }
    public enum XCP_CLOCK_EPOCH {
    }
    public enum XCP_CLOCK_MODE {
    }
    public enum XCP_CLOCK_READABILITY {
    }
    public enum XCP_CLOCK_SYNC_FEATURE {
    }
    public enum XCP_DAQ_LIST_CAN_SAMPLE_RATE {
        NotSet,
    }
    [System.Flags]
    public enum XCP_DAQ_LIST_TYPE {
        DAQ = 1,
        STIM = 2,
        /// <summary>
        /// DAQ_STIM equals DAQ | STIM, so a list marked with both flags compares equal to it, and
        /// HasFlag(DAQ) is true for it.
        /// </summary>
        DAQ_STIM = 3,
    }
    public enum XCP_DAQ_MODE {
        STATIC = 0,
        DYNAMIC = 1,
    }
    public enum XCP_ECU_ACCESS {
        NOT_ALLOWED,
        WITHOUT_XCP_ONLY,
        WITH_XCP_ONLY,
        DONT_CARE,
    }
    public enum XCP_ENDPOINT {
        NotSet,
        USB_CMD_STIM,
        USB_ONLY_STIM,
        IN,
        OUT,
    }
    public enum XCP_GROUP_MODE {
    }
    public enum XCP_HEADER_LEN {
        NotSet,
    }
    public enum XCP_ID_FIELD_TYPE {
        ABSOLUTE,
        BYTE,
        WORD,
        ALIGNED,
    }
    public enum XCP_MEMORY_ACCESS {
        NOT_ALLOWED,
    }
    public enum XCP_MESSAGE_PACKING {
    }
    public enum XCP_NATIVE_TIMESTAMP_SIZE {
    }
    public enum XCP_ODT_ENTRY_SIZE {
        BYTE,
        WORD,
        DWORD,
        DLONG,
    }
    public enum XCP_OPTIMISATION_TYPE {
        DEFAULT,
        ODT_TYPE_16,
        ODT_TYPE_32,
        ODT_TYPE_64,
        ODT_TYPE_ALIGNMENT,
        MAX_ENTRY_SIZE,
    }
    public enum XCP_OVERLOAD_IND {
        NotSet,
        PID,
        EVENT,
        INDICATION,
    }
    public enum XCP_PACKET_ALIGMENT {
        NotSet,
    }
    public enum XCP_PACK_MODE {
    }
    /// <summary>
    /// A flags set without a zero member; ABSOLUTE | FUNCTIONAL is 3.
    /// </summary>
    [System.Flags]
    public enum XCP_PGM_MODE {
        ABSOLUTE = 1,
        FUNCTIONAL = 2,
    }
    public enum XCP_READ_WRITE_ACCESS {
        NOT_ALLOWED,
        WITHOUT_ECU_ONLY,
        WITH_ECU_ONLY,
        DONT_CARE,
    }
    public enum XCP_RESOURCE_STATE {
        NOT_ACTIVE,
    }
    public enum XCP_STS_MODE {
    }
    public enum XCP_SYNCEDGE {
        NotSet,
    }
    /// <summary>
    /// Values are implicit from 0 to 12, and _1PS to _100PS come after _1S, so comparing members by
    /// value does not order them by resolution.
    /// </summary>
    public enum XCP_TIMESTAMP_RESOLUTION {
        _1NS,
        _10NS,
        _100NS,
        _1US,
        _10US,
        _100US,
        _1MS,
        _10MS,
        _100MS,
        _1S,
        _1PS,
        _10PS,
        _100PS,
    }
    /// <summary>
    /// BYTE, WORD and DWORD hold 1, 2 and 4, the byte widths of those names, and NotSet is 0.
    /// </summary>
    public enum XCP_TIMESTAMP_SIZE {
        NotSet = 0,
        BYTE = 1,
        WORD = 2,
        DWORD = 4,
    }
    public enum XCP_TRANSCEIVER_DELAY_COMPENSATION {
        NotSet,
    }
    public enum XCP_TRANSFER {
    }
    public enum XCP_TS_RELATION {
    }
}
