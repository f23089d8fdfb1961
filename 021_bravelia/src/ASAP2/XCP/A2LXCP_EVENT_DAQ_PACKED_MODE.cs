/*
 * Reads an event's packed DAQ mode. Group, STS and pack mode tokens are parsed as enums, then
 * comes a sample count. Any number of alternative sample counts may follow, each after an
 * ALT_SAMPLE_COUNT keyword.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_DAQ_PACKED_MODE : A2LXCP_NODE
    {
        XCP_GROUP_MODE _groupMode;
        [XmlAttribute, Category("Data")]
        public XCP_GROUP_MODE GroupMode { get => _groupMode; set => _groupMode = value; }

        XCP_STS_MODE _stsMode;
        [XmlAttribute, Category("Data")]
        public XCP_STS_MODE STSMode { get => _stsMode; set => _stsMode = value; }

        XCP_PACK_MODE _packMode;
        [XmlAttribute, Category("Data")]
        public XCP_PACK_MODE PackMode { get => _packMode; set => _packMode = value; }

        ushort _sampleCount;
        [XmlAttribute, Category("Data")]
        public ushort SampleCount { get => _sampleCount; set => _sampleCount = value; }

        List<ushort> _altSampleCounts = new List<ushort>();
        [Category("Data")]
        public List<ushort> AltSampleCounts { get => _altSampleCounts; set => _altSampleCounts = value; }

        internal A2LXCP_EVENT_DAQ_PACKED_MODE(int startLine) : base(startLine)
        {
            _altSampleCounts = new List<ushort>();
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var currIndex = startIndex;
            GroupMode = this.parse2Enum<XCP_GROUP_MODE>(parameterList[currIndex++], parser, false);
            // The first four characters of this token are dropped before enum parsing, and a token
            // shorter than four characters makes Substring throw.
            STSMode = this.parse2Enum<XCP_STS_MODE>(parameterList[currIndex++].Substring(4), parser, false);
            PackMode = this.parse2Enum<XCP_PACK_MODE>(parameterList[currIndex++], parser, false);
            // Not capped, so in an unchecked context 65536 would become 0.
            SampleCount = (ushort)parameterList[currIndex++].parse2IntVal();

            // Alternative counts are appended in input order, with duplicates kept. Other tokens
            // are skipped one at a time, and the keyword as the last token makes the indexer
            // throw.
            while (currIndex < parameterList.Count)
            {
                string parameter = parameterList[currIndex++];
                if (parameter == A2LC_ALT_SAMPLE_COUNT)
                    AltSampleCounts.Add((ushort)parameterList[currIndex++].parse2IntVal());
            }
            return true;
        }
    }
}
