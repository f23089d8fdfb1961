/*
 * Reads three float factors that describe an event's CPU load consumption: one for DAQ lists, one
 * for ODTs and one for ODT entries. XmlSerializer writes them as attributes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_CPU_LOAD_CONSUMPTION : A2LXCP_NODE
    {
        float _daqFactor;
        [XmlAttribute, Category("Data")]
        public float DAQ_FACTOR { get => _daqFactor; set => _daqFactor = value; }

        float _odtFactor;
        [XmlAttribute, Category("Data")]
        public float ODT_FACTOR { get => _odtFactor; set => _odtFactor = value; }

        float _odtEntryFactor;
        [XmlAttribute, Category("Data")]
        public float ODT_ENTRY_FACTOR { get => _odtEntryFactor; set => _odtEntryFactor = value; }

        internal A2LXCP_EVENT_CPU_LOAD_CONSUMPTION(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The order is fixed: DAQ factor, ODT factor, ODT entry factor. At least three tokens
            // must follow startIndex, or the indexer throws, and nothing after the third token is
            // read.
            var currIndex = startIndex;
            DAQ_FACTOR = parameterList[currIndex++].parse2SingleVal();
            ODT_FACTOR = parameterList[currIndex++].parse2SingleVal();
            ODT_ENTRY_FACTOR = parameterList[currIndex++].parse2SingleVal();
            return true;
        }
    }
}
