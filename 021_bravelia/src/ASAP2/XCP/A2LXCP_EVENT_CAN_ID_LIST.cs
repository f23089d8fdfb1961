/*
 * Reads an XCP event number and the set of fixed CAN identifiers bound to it from an A2L parameter
 * list. The first token is the event number. Each FIXED keyword after it adds the identifier that
 * follows, and duplicate identifiers are kept only once.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT_CAN_ID_LIST : A2LXCP_NODE
    {
        #region Private members

        private ushort eventNo;
        private uint[] fixedCanIds;

        #endregion

        #region Constructors

        internal A2LXCP_EVENT_CAN_ID_LIST(int startLine) : base(startLine) { }

        #endregion  // Constructors

        #region Properties

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public ushort EvtNo { get => eventNo; set => eventNo = value; }

        [Category("Data")]
        public uint[] FixedCANIds { get => fixedCanIds; set => fixedCanIds = value; }

        #endregion  // Properties

        #region Methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            EvtNo = (ushort)parameterList[idx++].parse2IntVal();

            var canIds = new HashSet<uint>();
            // The bound is Count - 1, so every FIXED token that is checked still has a value token
            // after it. A trailing lone token is never read.
            while (idx < parameterList.Count - 1)
            {
                string item = parameterList[idx++];
                if (item == A2LC_FIXED)
                    canIds.Add((uint)parameterList[idx++].parse2IntVal());
            }

            // If no FIXED entries were found, FixedCANIds is not assigned.
            if (canIds.Count > 0)
            {
                FixedCANIds = new uint[canIds.Count];
                canIds.CopyTo(FixedCANIds);
            }

            return true;
        }
        #endregion  // Methods
    }
}
