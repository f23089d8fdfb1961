/*
 * Reads an event's minimum cycle time as two positional integers: a cycle count and a timestamp
 * resolution unit, each capped to a byte.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_MIN_CYCLE_TIME : A2LXCP_NODE
    {
        byte _timeCycle;
        [XmlAttribute, Category("Data")]
        public byte TimeCycle { get => _timeCycle; set => _timeCycle = value; }

        XCP_TIMESTAMP_RESOLUTION _timeUnit;
        [XmlAttribute, Category("Data")]
        public XCP_TIMESTAMP_RESOLUTION TimeUnit { get => _timeUnit; set => _timeUnit = value; }

        internal A2LXCP_EVENT_MIN_CYCLE_TIME(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var currIndex = startIndex;
            long val = parameterList[currIndex++].parse2IntVal();
            // Only the top is capped: 1000 gives 255, while values up to 255 pass through
            // unchanged.
            TimeCycle = (byte)Math.Min(val, byte.MaxValue);
            val = parameterList[currIndex++].parse2IntVal();
            // The capped byte is cast to the enum even when no named member has that number.
            TimeUnit = (XCP_TIMESTAMP_RESOLUTION)(byte)Math.Min(val, byte.MaxValue);

            return true;
        }
    }
}
