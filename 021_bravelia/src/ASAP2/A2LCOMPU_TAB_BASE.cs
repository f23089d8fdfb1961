/*
 * Base for named conversion tables that are read from A2L text and shown in a property grid.
 * parseInternal fills the name, description and conversion type from the parsed parameters, and
 * getRefNodes finds the nodes that use this table by scanning the owning project.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class A2LCOMPU_TAB_BASE : A2LNAMEDNODE, IA2LDescription
    {
        [Category("Data")]
        [System.ComponentModel.Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [XmlAttribute]
        public string Description { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public CONVERSION_TYPE ConversionType { get; set; }

        [Category("Data")]
        [DefaultValue(null)]
        [XmlAttribute]
        public string DefaultValue { get; set; }

        #region A2LNAMEDNODE impl
        /// <summary>
        /// Parameters are read in a fixed order from startIndex: name, then the description
        /// (unescaped), then the conversion type as an enum; the method returns true in every case.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            ConversionType = this.parse2Enum<CONVERSION_TYPE>(parameterList[i++], parser, false);
            return true;
        }

        /// <summary>
        /// Scans every entry of the project's CompDict and keeps those whose RefCompuTab is this
        /// table; returns an empty array when none match.
        /// </summary>
        public override A2LNODE[] getRefNodes()
        {
            var a2l = getParent<A2LPROJECT>();
            var refs = new List<A2LNODE>();
            foreach (var node in a2l.CompDict.Values)
            {
                if (node.RefCompuTab == this)
                    refs.Add(node);
            }
            return refs.ToArray();
        }
        #endregion

        #region IA2LDESCRIPTION impl

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Hands its own Description to the three-argument overload that builds the combined
            // text.
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }
        #endregion

        internal A2LCOMPU_TAB_BASE(int startLine) : base(startLine) { }
    }
}
