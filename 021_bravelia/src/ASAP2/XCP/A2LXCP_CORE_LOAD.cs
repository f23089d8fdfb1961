/*
 * Reads one core's load entry from the token list: an integer core number followed by a float load
 * value. XmlSerializer writes both properties as attributes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_CORE_LOAD : A2LXCP_NODE
    {
        uint _coreNr;
        [XmlAttribute, Category("Data")]
        public uint CORE_NR { get => _coreNr; set => _coreNr = value; }

        float _coreLoad;
        [XmlAttribute, Category("Data")]
        public float CORE_LOAD { get => _coreLoad; set => _coreLoad = value; }

        internal A2LXCP_CORE_LOAD(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var currIndex = startIndex;
            // Expects two tokens from startIndex in this fixed order, and the list indexer throws
            // if either is missing. Tokens after the second are ignored and the method returns
            // true without checking the values.
            CORE_NR = (uint)parameterList[currIndex++].parse2IntVal();
            CORE_LOAD = parameterList[currIndex++].parse2SingleVal();
            return true;
        }
    }
}
