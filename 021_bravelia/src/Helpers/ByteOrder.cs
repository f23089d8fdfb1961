using System.ComponentModel;

namespace bravelia.Helpers {

    /// <summary>
    /// Byte order of ASAP2 objects and MDF files (ASAP2 BYTE_ORDER: MSB_LAST = Intel, MSB_FIRST = Motorola).
    /// </summary>
    public enum BYTEORDER_TYPE {
        NotSet = -1,
        LittleEndian = 0,
        BigEndian = 1,
        MSB_LAST = LittleEndian,
        MSB_FIRST = BigEndian,
        LITTLE_ENDIAN = LittleEndian,
        BIG_ENDIAN = BigEndian,
        NOT_SET = NotSet,
        MSB_LAST_INTEL = LittleEndian,
    }

    /// <summary>
    /// Shows a byte order in the property grid as its name.
    /// </summary>
    public class TCByteOrder : EnumConverter {
        public TCByteOrder() : base(typeof(BYTEORDER_TYPE)) { }
    }
}
