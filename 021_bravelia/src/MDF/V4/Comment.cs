/*
 * Describes the XML shape of MDF 4 comments for XmlSerializer. A comment is a TX text element plus
 * an optional common_properties list that mixes leaf e elements and nested tree elements, each
 * carrying name and desc attributes.
 */
namespace bravelia.MDF.V4 {
    using System.Xml.Serialization;

    using System.Collections.Generic;

    public abstract class EBase {
        [XmlAttribute] public string name;
        [XmlAttribute] public string desc;
    }

    public sealed class EType : EBase {
        [XmlText] public string Text;
        /// <summary>
        /// DefaultValue makes XmlSerializer omit an attribute whose value equals the default, such
        /// as a ci of 0 or a type of string.
        /// </summary>
        [XmlAttribute, System.ComponentModel.DefaultValue(0)] public int ci;
        [XmlAttribute, System.ComponentModel.DefaultValue("string")] public string type;
        [XmlAttribute, System.ComponentModel.DefaultValue(false)] public bool ro;
        [XmlAttribute, System.ComponentModel.DefaultValue(null)] public string unit;
        [XmlAttribute, System.ComponentModel.DefaultValue(null)] public string unit_ref;
    }

    public sealed class TreeType : EBase {
        [XmlElement("e", typeof(EType)), XmlElement("tree", typeof(TreeType)), System.ComponentModel.DefaultValue(null)]
        public List<EBase> SubNodes;
    }

    public abstract class CommentBase : XmlBase {
        public string TX = string.Empty;
        [XmlArray, XmlArrayItem("tree", Type = typeof(TreeType)), XmlArrayItem("e", Type = typeof(EType)), System.ComponentModel.DefaultValue(null)]
        public List<EBase> common_properties; 
    }
}
