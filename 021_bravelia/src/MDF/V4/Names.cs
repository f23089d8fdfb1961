/*
 * Defines XmlSerializer types for small MDF 4 XML values. These are a text with a ci attribute,
 * shared by the name, display, vendor and description elements, an address with a byte count, and
 * a raster value with optional limits and unit.
 */
namespace bravelia.MDF.V4 {
    using System.Xml.Serialization;


    public sealed class AddressType {
        [XmlText] public string Address;
        /// <summary>
        /// DefaultValue(0) leaves byte_count out of the output when it is zero.
        /// </summary>
        [XmlAttribute, System.ComponentModel.DefaultValue(0)] public int byte_count;
    }

    public abstract class NamesBase {
        [XmlText] public string Text;
        [XmlAttribute, System.ComponentModel.DefaultValue(0)] public int ci;
    }

    public sealed class NamesType : NamesBase {
    }

    public sealed class DisplayType : NamesBase {
    }

    public sealed class VendorType : NamesBase {
    }

    public sealed class DescType : NamesBase {
    }

    public sealed class RasterType {
        [XmlText] public double value;
        [XmlAttribute, System.ComponentModel.DefaultValue(0d)] public double min;
        [XmlAttribute, System.ComponentModel.DefaultValue(0d)] public double max;
        [XmlAttribute, System.ComponentModel.DefaultValue(null)] public string unit;
        [XmlAttribute, System.ComponentModel.DefaultValue(null)] public string unit_ref;
    }
}
