/*
 * Parses a timestamp characterization from three tokens in fixed order: the tick count, then the
 * resolution and the native size. The last two carry fixed-length prefixes that are removed before
 * the enum lookup.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_TIMESTAMP_CHARACTERIZATION : A2LXCP_NODE
    {
        internal A2LXCP_TIMESTAMP_CHARACTERIZATION(int startLine) : base(startLine)
        { }

        [XmlAttribute]
        [Category("Data")]
        public uint TimestampTicks { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_TIMESTAMP_RESOLUTION Resolution { get; set; }

        [XmlAttribute]
        [Description("Native timestamp size")]
        [Category("Data")]
        public XCP_NATIVE_TIMESTAMP_SIZE Size { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            TimestampTicks = Math.Min((uint)parameterList[paramIdx++].parse2IntVal(), uint.MaxValue);
            // The resolution token loses its first four characters and the size token its first
            // five. A token shorter than its prefix makes Substring throw instead of returning
            // false.
            Resolution = this.parse2Enum<XCP_TIMESTAMP_RESOLUTION>(parameterList[paramIdx++].Substring(4), parser, false);
            Size = this.parse2Enum<XCP_NATIVE_TIMESTAMP_SIZE>(parameterList[paramIdx++].Substring(5), parser, false);
            return true;
        }
    }
}
