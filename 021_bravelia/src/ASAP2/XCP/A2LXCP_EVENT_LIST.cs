/*
 * Collects the event numbers of an XCP EVENT_LIST block into Events without duplicates. The parser
 * hands over the block's tokens, and parseInternal fills the list from them.
 */
namespace bravelia.ASAP2.XCP
{
    using bravelia.Helpers;

    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/EVENT_LIST.
    /// </summary>
    public sealed class A2LXCP_EVENT_LIST : A2LXCP_NODE
    {
        List<ushort> events;

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_EVENT_LIST(int startLine) : base(startLine) 
        {
            this.events = new List<ushort>();
        }
        #endregion

        [Category("Data")]
        [Description("Events of a fixed event list.")]
        public List<ushort> Events
        {
            get { return this.events; }
            set { this.events = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            // Stops one token short of the end so that each EVENT keyword has a value token after
            // it. Tokens other than EVENT are passed over one at a time, and a repeated number
            // such as EVENT 3 EVENT 3 is stored once.
            while (pP < parameterList.Count - 1)
            {
                if (parameterList[pP++] == A2LXCP_NODE.A2LC_EVENT)
                {
                    ushort eventCode = (ushort)parameterList[pP++].parse2IntVal();
                    if (!Events.Contains(eventCode)) Events.Add(eventCode);
                }
            }
            return true;
        }

    }
}
