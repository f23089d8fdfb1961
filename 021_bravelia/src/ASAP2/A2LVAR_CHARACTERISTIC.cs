/*
 * Reads a variant characteristic: the first token is its name, and every later token is stored
 * verbatim as a criterion value.
 */
using bravelia.ASAP2.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LVAR_CHARACTERISTIC : A2LNAMEDNODE
    {
        internal A2LVAR_CHARACTERISTIC(int startLine) : base(startLine) { }

        List<string> m_values;
        [Category("Data")]
        public List<string> CriterionValues
        {
            get { return m_values; }
            set { m_values = value; }
        }

        /// <summary>
        /// CriterionValues is allocated lazily inside the loop, so it remains null when only the
        /// name is present. For tokens C1, "A", "B" the result is Name C1 and values A, B.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            this.Name = parameterList[i++];
            while (i < parameterList.Count)
            {
                if (this.CriterionValues == null)
                    this.CriterionValues = new List<string>();
                this.CriterionValues.Add(parameterList[i++]);
            }
            return true;
        }
    }
}
