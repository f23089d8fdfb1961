/*
 * Stores the long and short names of an event group, taken in that order from the first two
 * parameters. Both are required, because parsing reads them without checking how many parameters
 * there are.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_EVENT_GROUP : A2LCCP_NODE {
        #region Properties

        [XmlAttribute]
        [Category("Data")]
        public string NameLong { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string NameShort { get; set; }

        #endregion

        internal A2LCCP_EVENT_GROUP(int startLine) : base(startLine) { }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex) {
            int i = startIndex;
            NameLong = parameterList[i++];
            NameShort = parameterList[i++];
            return true;
        }
    }
}
