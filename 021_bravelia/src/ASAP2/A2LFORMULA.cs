/*
 * Holds a conversion formula and an optional inverse formula read from parser tokens. A second
 * constructor builds a one-line FORMULA node directly from a formula string, bypassing parsing.
 */
using System;

namespace bravelia.ASAP2
{
    public class A2LFORMULA : A2LNODE
    {
        internal A2LFORMULA(int startLine) : base(startLine) { }
        /// <summary>
        /// Sets EndLine equal to startLine and the node type explicitly, since no parse step runs
        /// to fill them.
        /// </summary>
        internal A2LFORMULA(int startLine, string formula) : base(startLine)
        {
            this.EndLine = startLine;
            this.Type = A2LType.FORMULA;
            this.Formula = formula;
        }

        string m_formula;
        [System.ComponentModel.Category("Data")]
        public string Formula
        {
            get { return m_formula; }
            set { m_formula = value; }
        }

        string m_formulaInv;
        [System.ComponentModel.Category("Data")]
        public string FormulaInv
        {
            get { return this.m_formulaInv; }
            set { this.m_formulaInv = value; }
        }

        /// <summary>
        /// The token at startIndex is the formula. If more tokens follow, the next token is skipped
        /// and the one after it becomes FormulaInv. For tokens "X*2", kw, "X/2" this gives Formula
        /// "X*2" and FormulaInv "X/2".
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Formula = parameterList[i++];
            if (parameterList.Count > i)
            {
                i++;
                FormulaInv = parameterList[i++];
            }
            return true;
        }
    }
}
