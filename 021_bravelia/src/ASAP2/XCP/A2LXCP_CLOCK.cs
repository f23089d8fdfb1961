/*
 * Holds one XCP clock description read from an A2L parameter list: an eight-byte UUID, then mode,
 * readability, sync feature, quality, the maximum timestamp before wraparound, and the epoch. The
 * parser calls parseInternal with the token list and the index of the first value. Each value is
 * read strictly in that order through one shared index, so the token layout must match exactly.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_CLOCK : A2LXCP_NODE
    {
        internal A2LXCP_CLOCK(int startLine) : base(startLine)
        {
            // The UUID is allocated at eight bytes up front because parseInternal uses its length
            // to decide how many tokens to consume, one per byte.
            UUID = new byte[8];
        }

        [Category("Data")]
        public byte[] UUID { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_CLOCK_MODE Mode { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_CLOCK_READABILITY Readability { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_CLOCK_SYNC_FEATURE Feature { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte Quality { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public UInt64 MaxTimestmampValueBeforeWraparound { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_CLOCK_EPOCH Epoch { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            // The UUID takes exactly UUID.Length tokens, so the mode token is always found eight
            // positions after startIndex.
            for (int i = 0; i < UUID.Length; i++)
                UUID[i] = Math.Min((byte)parameterList[paramIdx++].parse2IntVal(), (byte)255);

            Mode = this.parse2Enum<XCP_CLOCK_MODE>(parameterList[paramIdx++], parser, false);
            Readability = this.parse2Enum<XCP_CLOCK_READABILITY>(parameterList[paramIdx++], parser, false);
            Feature = this.parse2Enum<XCP_CLOCK_SYNC_FEATURE>(parameterList[paramIdx++], parser, false);
            Quality = Math.Min((byte)parameterList[paramIdx++].parse2IntVal(), (byte)255);
            MaxTimestmampValueBeforeWraparound = (UInt64)parameterList[paramIdx++].parse2IntVal();
            Epoch = this.parse2Enum<XCP_CLOCK_EPOCH>(parameterList[paramIdx++], parser, false);
            // A short list throws from the List indexer rather than returning false, so reaching
            // this line means every field was assigned.
            return true;
        }
    }
}
