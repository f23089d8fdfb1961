/*
 * Reads the address blobs of KWP interface data. Each parseInternal takes its values by position
 * from the token list, starting at startIndex, ignores any later tokens and always returns true.
 * The KP blob expects an address, a location keyword and a size; the DP blob expects an address
 * and a length.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;


namespace bravelia.ASAP2.KWP
{
    public sealed class A2LKWP_KP_BLOB : A2LKWP_NAMEDNODE
    {
        uint address;
        AddressLocation location;
        uint size;

        internal A2LKWP_KP_BLOB(A2LNODE parent, Int32 startLine, Int32 endLine, A2LType subType) :
            base(parent, startLine, endLine, subType)
        { }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Address { get => address; set => address = value; }
        [Category("Data"), XmlAttribute]
        public AddressLocation Location { get => location; set => location = value; }
        [Category("Data"), XmlAttribute]
        public uint Size { get => size; set => size = value; }

        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            // Tokens are consumed in fixed order without a count check, so a list with fewer than
            // three values throws when indexed.
            Address = (uint)parameterList[i++].parse2IntVal();
            Location = this.parse2Enum<AddressLocation>(parameterList[i++], parser, false);
            Size = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }

    public sealed class A2LKWP_DP_BLOB : A2LKWP_NAMEDNODE
    {
        uint address;
        uint length;

        internal A2LKWP_DP_BLOB(A2LNODE parent, Int32 startLine, Int32 endLine, A2LType subType) :
            base(parent, startLine, endLine, subType)
        { }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Address { get => address; set => address = value; }
        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Length { get => length; set => length = value; }

        internal override Boolean parseInternal(A2LParser parser, ref List<String> parameterList, int startIndex)
        {
            int i = startIndex;
            // Both values are read by position with no count check, so fewer than two tokens
            // throws when indexed.
            Address = (uint)parameterList[i++].parse2IntVal();
            Length = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
