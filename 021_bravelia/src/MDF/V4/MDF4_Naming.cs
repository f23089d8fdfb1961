/*
 * Defines XML comment payloads for MDF 4 blocks. Each sealed class pairs public serializable
 * fields with a static XmlSerializer for its own type, an internal factory that turns a string
 * into an instance through CommentBase.deserialize, and a serialize override that uses the same
 * serializer. Fields marked with DefaultValue are left out of the XML when they hold that value.
 * BaseNames supplies the shared names list to the system and channel comments.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2;
using bravelia.Helpers;

namespace bravelia.MDF.V4 {
    public sealed class HDcomment : CommentBase {

        [DefaultValue(null)]
        public string time_source;

        internal static HDcomment ToHeader(string value) => deserialize<HDcomment>(_serializer, value);

        protected internal override string serialize() => serialize(_serializer);

        /// <summary>
        /// Built once per type and shared by the factory and serialize, since building an
        /// XmlSerializer is costly.
        /// </summary>
        static readonly XmlSerializer _serializer = new(typeof(HDcomment));
    }

    public sealed class FHcomment : CommentBase {

        public string tool_id;

        public string tool_vendor;

        public string tool_version;

        public string user_name;

        internal static FHcomment ToFileHistory(string value) => deserialize<FHcomment>(_serializer, value);

        protected internal override string serialize() => serialize(_serializer);

        /// <summary>
        /// Setting the strings to empty makes them appear as empty elements; null strings would be
        /// omitted from the XML.
        /// </summary>
        public FHcomment() {
            tool_id = string.Empty;
            tool_vendor = string.Empty;
            tool_version = string.Empty;
            user_name = string.Empty;
        }

        static readonly XmlSerializer _serializer = new(typeof(FHcomment));
    }

    public abstract class BaseNames : CommentBase {

        /// <summary>
        /// Each list item's element name selects its type: description maps to DescType, vendor to
        /// VendorType, display to DisplayType and name to NamesType.
        /// </summary>
        [XmlArray]
        [XmlArrayItem(typeof(DescType), ElementName = "description")]
        [XmlArrayItem(typeof(VendorType), ElementName = "vendor")]
        [XmlArrayItem(typeof(DisplayType), ElementName = "display")]
        [XmlArrayItem(typeof(NamesType), ElementName = "name")]
        [DefaultValue(null)]
        public List<NamesBase> names;//<common:vendor|common:name|display|description>
    }

    public sealed class SIcomment : BaseNames {

        /// <summary>
        /// Declared as NamesBase but always serialized and read as NamesType.
        /// </summary>
        [DefaultValue(null)]
        [XmlElement(typeof(NamesType))]
        public NamesBase path;//si2:path

        [DefaultValue(null)]
        [XmlElement(typeof(NamesType))]
        public NamesBase bus;//si2:bus

        [DefaultValue(null)]
        public string protocol;

        internal static SIcomment ParseSI(string value) => deserialize<SIcomment>(_serializer, value);

        protected internal override string serialize() => serialize(_serializer);

        static readonly XmlSerializer _serializer = new(typeof(SIcomment));
    }

    public sealed class CNcomment : BaseNames {

        [DefaultValue(null)]
        public RasterType raster;

        [DefaultValue(null)]
        public string linker_name;

        [DefaultValue(null)]
        public AddressType linker_address;

        /// <summary>
        /// Omitted from the XML while it is NotSet.
        /// </summary>
        [DefaultValue(MONOTONY_TYPE.NotSet)]
        public MONOTONY_TYPE axis_monotony;

        internal static CNcomment ToChannelNames(string value) => deserialize<CNcomment>(_serializer, value);

        protected internal override string serialize() => serialize(_serializer);

        static readonly XmlSerializer _serializer = new(typeof(CNcomment));
    }
}
