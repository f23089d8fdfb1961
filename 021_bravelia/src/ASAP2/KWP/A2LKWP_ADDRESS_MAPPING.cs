/*
 * Holds one address mapping: a base address, the address it maps to and a length, all filled from
 * three consecutive parameter tokens by parseInternal and exposed as XML attributes in the Data
 * category.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
    public sealed class A2LKWP_ADDRESS_MAPPING : A2LKWP_NAMEDNODE
    {

        private uint mBaseAddress;
        private uint mMapAddress;
        private uint mLength;

        internal A2LKWP_ADDRESS_MAPPING(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(parent, startLine, endLine, subType)
        {
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint BaseAddress { get => mBaseAddress; set => mBaseAddress = value; }
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint MapAddress { get => mMapAddress; set => mMapAddress = value; }
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint Length { get => mLength; set => mLength = value; }

        /// <summary>
        /// Reads exactly three tokens from startIndex, in the order base, map, length, and ignores
        /// any tokens after them. Fewer than three tokens throws from the list indexer. It always
        /// returns true.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            BaseAddress = (uint)parameterList[index++].parse2IntVal();
            MapAddress = (uint)parameterList[index++].parse2IntVal();
            Length = (uint)parameterList[index++].parse2IntVal();
            return true;
        }
    }
}
