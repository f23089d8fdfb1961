/*
 * Parses a component node: the first parameter after startIndex is stored as the component type.
 * The remaining parameters are scanned for a PROTOTYPE_OF keyword, whose following value is kept.
 * Both values are serialized as XML attributes.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    public sealed class A2LAR_COMPONENT : A2LNODE
    {
        private string componentType;
        private string prototypeOf;

        [System.Xml.Serialization.XmlAttribute]
        [Category("Data")]
        public string ComponentType
        {
            get => this.componentType;
            set => this.componentType = value;
        }

        [Category("Data")]
        [System.Xml.Serialization.XmlAttribute]
        public string PrototypeOf
        {
            get => this.prototypeOf;
            set => this.prototypeOf = value;
        }

        internal A2LAR_COMPONENT(int startLine)
          : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.ComponentType = parameterList[index++];
            // The bound is Count - 1 so a keyword and its value can both be read. With [T,
            // PROTOTYPE_OF, X] and startIndex 0, index 1 passes 1 < 2 and X is read at index 2. A
            // keyword in the last slot is never examined.
            while (index < parameterList.Count - 1)
            {
                if (parameterList[index++] == "PROTOTYPE_OF")
                    this.PrototypeOf = parameterList[index++];
            }
            return true;
        }
    }

}
