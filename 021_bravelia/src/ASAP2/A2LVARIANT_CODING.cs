/*
 * Reads variant coding settings from keyword-value token pairs: the separator string used in
 * variant names and the naming scheme as an enum. Only those two keywords are acted on.
 */
using System.Collections.Generic;

namespace bravelia.ASAP2
{
    public sealed class A2LVARIANT_CODING : A2LNODE
    {
        internal A2LVARIANT_CODING(int startLine) : base(startLine) { }

        string m_varSeparator;
        public string VAR_SEPARATOR
        {
            get { return m_varSeparator; }
            set { m_varSeparator = value; }
        }

        VarNamingType m_varNaming;
        public VarNamingType VAR_NAMING
        {
            get { return m_varNaming; }
            set { m_varNaming = value; }
        }

        /// <summary>
        /// Each recognised keyword consumes the following token as its value. Any other token is
        /// skipped singly, so the scan can pass over content it does not handle. A repeated keyword
        /// overwrites the earlier value. Always returns true.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_VAR_SEPARATOR:
                        VAR_SEPARATOR = parameterList[i++];
                        break;
                    case A2LC_VAR_NAMING:
                        // The enum parse is routed through this node and the parser, so the parser
                        // is available to the conversion.
                        VAR_NAMING = this.parse2Enum<VarNamingType>(parameterList[i++], parser, false);
                        break;
                }
            }
            return true;
        }
    }
}
