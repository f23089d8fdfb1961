/*
 * Reads the SYNC and ESC framing bytes, in that order, from the two tokens starting at startIndex.
 */
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_FRAMING : A2LXCP_NODE
    {
        [XmlAttribute]
        [Category("Data")]
        public byte SYNC { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte ESC { get; set; }

        internal A2LXCP_FRAMING(int startLine) : base(startLine)
        { }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            // This is a plain byte cast with no clamping, so in the default unchecked context only
            // the low eight bits survive; for example, 0x1F5 becomes 0xF5.
            SYNC = (byte)parameterList[paramIdx++].parse2IntVal();
            ESC = (byte)parameterList[paramIdx++].parse2IntVal();
            return true;
        }
    }
}
