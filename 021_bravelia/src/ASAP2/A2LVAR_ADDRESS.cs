/*
 * Collects variant addresses by parsing every token after startIndex as an integer and storing it
 * as uint.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    public sealed class A2LVAR_ADDRESS : A2LNODE
    {
        internal A2LVAR_ADDRESS(int startLine) : base(startLine) { }

        // Address
        List<uint> m_addresses;
        [Category("Data")]
        public List<uint> Addresses
        {
            get { return this.m_addresses; }
            set { this.m_addresses = value; }
        }

        /// <summary>
        /// The list is created only when at least one token exists, so Addresses stays null if
        /// there are none. A later parse appends to any existing list.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            while (i < parameterList.Count)
            {
                if (this.Addresses == null)
                    this.Addresses = new List<uint>();
                this.Addresses.Add((uint)parameterList[i++].parse2IntVal());
            }
            return true;
        }
    }
}
