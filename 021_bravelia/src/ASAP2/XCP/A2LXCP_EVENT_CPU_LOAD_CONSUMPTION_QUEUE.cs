/*
 * Reads an event's queue-related CPU load figures: an ODT factor and an ODT element load, both
 * floats in a fixed order.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE : A2LXCP_NODE
    {
        float _odtFactor;
        [XmlAttribute, Category("Data")]
        public float ODT_FACTOR { get => _odtFactor; set => _odtFactor = value; }

        float _odtElementLoad;
        [XmlAttribute, Category("Data")]
        public float ODT_ELEMENT_LOAD { get => _odtElementLoad; set => _odtElementLoad = value; }

        internal A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Needs two tokens from startIndex. Trailing tokens are ignored, and the method
            // returns true without checking the values.
            var currIndex = startIndex;
            ODT_FACTOR = parameterList[currIndex++].parse2SingleVal();
            ODT_ELEMENT_LOAD = parameterList[currIndex++].parse2SingleVal();
            return true;
        }
    }
}
