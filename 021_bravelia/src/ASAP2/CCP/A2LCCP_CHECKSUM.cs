/*
 * Holds the optional DLL name that may follow a checksum entry. Parsing copies one parameter when
 * it is present and otherwise leaves Dll unset.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    /// <summary>  
    /// Checksum <see cref="A2LCCP_NODE"/>
    /// </summary>
    public sealed class A2LCCP_CHECKSUM : A2LCCP_NODE {
        /// <summary>
        /// DLL name for open CAL_DAQ_PGM interface
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public string Dll { get; set; }

        internal A2LCCP_CHECKSUM(int startLine) : base(startLine) { }

        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex) {
            int i = startIndex;
            // The count check lets an entry with no parameters parse without an index error, and
            // Dll stays null in that case.
            if (i < parameterList.Count) Dll = parameterList[i++];
            return true;
        }
    }
}
