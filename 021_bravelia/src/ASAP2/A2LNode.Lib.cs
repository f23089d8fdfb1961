/*
 * Base for nodes with a name: Name is serialized as an XML attribute, ToString returns it, and
 * DisplayName defaults to it.
 */
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public abstract class A2LNAMEDNODE : A2LNODE
    {
        protected A2LNAMEDNODE(int startLine) : base(startLine)
        { }

        protected A2LNAMEDNODE(int startLine, string mA2MLType) : base(startLine)
        {
            Name = mA2MLType;
        }

        [XmlAttribute, System.ComponentModel.Description("The unique name of the A2LNAMEDNODE."), System.ComponentModel.Category("Data")]
        public override string Name { get; set; }

        [XmlIgnore, System.ComponentModel.Category("Data"), System.ComponentModel.Browsable(false)]
        public virtual string DisplayName { get { return Name; } set { } }

        public override string ToString() => Name;
    }
}
