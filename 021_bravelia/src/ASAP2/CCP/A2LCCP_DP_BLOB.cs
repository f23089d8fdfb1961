/*
 * Reads three numeric parameters into hex-displayed properties, in a fixed order: address
 * extension, address and size. The KP_BLOB subclass runs this same parse first and then scans the
 * parameters that come after these three.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public class A2LCCP_DP_BLOB : A2LCCP_NAMEDNODE {
        // Keyword Generic
        // Description Defines the start address and the size of variables in RAM or Non-Volatile memories
        // Has Parameters No

        // e.g. RAM <start-addr>

        #region Properties

        [DefaultValue(0)]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public ushort AddressExt { get; set; }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint Address { get; set; }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint Size { get; set; }

        #endregion

        internal A2LCCP_DP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(parent, startLine, endLine, subType) { }

        /// <summary>
        /// Always returns true. It does no validation beyond what the indexer and parse2IntVal do.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            // Expects at least three parameters from startIndex, in the order extension, address,
            // size. The parameter count is not checked here.
            AddressExt = (ushort)parameterList[i++].parse2IntVal();
            Address = (uint)parameterList[i++].parse2IntVal();
            Size = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
