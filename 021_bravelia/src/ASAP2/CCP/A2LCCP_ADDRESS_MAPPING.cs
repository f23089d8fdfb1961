using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_ADDRESS_MAPPING : A2LCCP_NAMEDNODE {
        // Keyword Generic
        // Description Defines the calibration values which may change due to cold start conditions and are stored in a E2 memory
        // Has Parameters No

        // e.g. E2PROM_START 0x77FF8000 0x8000 0x1386 
        // =>
        // A2L-address 0x8000 mapped to 0x77FF8000 with 0x1386 Bytes

        #region Properties

        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        [XmlAttribute]
        public uint BaseAddress { get; set; }

        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        [XmlAttribute]
        public uint MapAddress { get; set; }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Category("Data")]
        public uint Length { get; set; }

        #endregion

        internal A2LCCP_ADDRESS_MAPPING(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(parent, startLine, endLine, subType) { }

        /// <summary>
        /// Parameter order is base address, then map address, then length. In the class example
        /// these are 0x77FF8000, 0x8000 and 0x1386.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            BaseAddress = (uint)parameterList[i++].parse2IntVal();
            MapAddress = (uint)parameterList[i++].parse2IntVal();
            Length = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
