/*
 * Represents ASAP2 blocks without a dedicated node type. Type is set to UNSUPPORTED, parseInternal
 * accepts any parameters, and the block's raw text is kept in Content through setContent, which
 * derived classes may override.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public class A2LUNSUPPORTEDNODE : A2LNAMEDNODE
    {
        protected A2LUNSUPPORTEDNODE(int startLine) : base(startLine) => Type = A2LType.UNSUPPORTED;

        internal A2LUNSUPPORTEDNODE(int startLine, string name) : base(startLine, name) => Type = A2LType.UNSUPPORTED;

        [XmlIgnore, System.ComponentModel.Category("Data"), System.ComponentModel.Editor(typeof(System.ComponentModel.Design.MultilineStringEditor),
            typeof(System.Drawing.Design.UITypeEditor))]
        public string Content { get; set; }

        internal sealed override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) => true;

        /// <summary>
        /// Stores the text exactly as the caller collected it; the parser and parameter list are
        /// not used here.
        /// </summary>
        protected internal virtual void setContent(A2LParser parser, ref List<string> parameterList, int startIndex, StringBuilder content) => Content = content.ToString();
    }
}
