/*
 * Reads one size-to-factor row: an integer entry size and a float factor. Without XmlAttribute,
 * XmlSerializer writes both as child elements rather than attributes.
 */
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE : A2LXCP_NODE
    {
        uint _size;
        [Category("Data")]
        public uint SIZE { get => _size; set => _size = value; }

        float _sizeFactor;
        [Category("Data")]
        public float SIZE_FACTOR { get => _sizeFactor; set => _sizeFactor = value; }

        internal A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var currIndex = startIndex;
            // Reads two tokens in fixed order from startIndex, and the size is cast to uint
            // without a cap.
            SIZE = (uint)parameterList[currIndex++].parse2IntVal();
            SIZE_FACTOR = parameterList[currIndex++].parse2SingleVal();
            return true;
        }
    }
}
