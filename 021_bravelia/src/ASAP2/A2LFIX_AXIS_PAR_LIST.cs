/*
 * Holds the fixed axis parameter list as doubles, parsed from every token after startIndex.
 */
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    public sealed class A2LFIX_AXIS_PAR_LIST : A2LNODE
    {
        /// <summary>
        /// Values is created here, so it is never null for a constructed node.
        /// </summary>
        internal A2LFIX_AXIS_PAR_LIST(int startLine) : base(startLine) { Values = new List<double>(); }

        List<double> m_list;
        [Category("Data")]
        public List<double> Values
        {
            get { return m_list; }
            private set { m_list = value; }
        }

        /// <summary>
        /// Appends rather than replaces, so parsing the same node twice would accumulate values.
        /// Always returns true, even when no tokens are present.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i=startIndex;
            while (i < parameterList.Count)
                Values.Add(parameterList[i++].parse2DoubleVal(false));
            return true;
        }
    }
}
