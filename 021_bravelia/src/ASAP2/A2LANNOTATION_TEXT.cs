/*
 * Builds an annotation's text block by joining every remaining parser token after unescaping it,
 * and exposes the result as a multiline-editable Text property.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Text;

namespace bravelia.ASAP2
{
    public sealed class A2LANNOTATION_TEXT : A2LNODE
    {
        internal A2LANNOTATION_TEXT(int startLine) : base(startLine) { }

        string m_text;
        [Category("Data"),
        Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Text
        {
            get { return m_text; }
            set { m_text = value; }
        }

        /// <summary>
        /// Returns false when no token follows startIndex, leaving Text unchanged. Otherwise the
        /// unescaped tokens are appended with no separator, so tokens "ab" and "cd" give Text
        /// "abcd".
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            if (startIndex == parameterList.Count)
                return false;
            StringBuilder sb = new StringBuilder();
            for(int i=startIndex; i<parameterList.Count; i++)
                sb.Append(parameterList[i].unescapeStr());
            this.Text = sb.ToString();
            return true;
        }
    }
}
