/*
 * Holds an XCP PAG block. The first token gives the maximum segment count, and any later
 * FREEZE_SUPPORTED keyword sets a flag in Properties. The parser calls parseInternal with the
 * block's tokens, while the two-argument constructor passes a source node and a defined node to
 * the base.
 */
namespace bravelia.ASAP2.XCP
{
    using bravelia.Helpers;

    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Xml.Serialization;

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/PAG.
    /// </summary>
    public sealed class A2LXCP_PAG : A2LXCP_NODE
    {
        byte nSegs;
        PAGProperties properties;

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_PAG(A2LXCP_PAG src, A2LXCP_PAG defined) : base(src, defined) { }

        internal A2LXCP_PAG(int startLine)
            : base(startLine) { }
        #endregion

        #region Properties
        [XmlAttribute]
        [Category("Data")]
        public byte MaxSegments
        {
            get { return this.nSegs; }
            set { this.nSegs = value; }
        }

        [Category("Data")]
        [DefaultValue(PAGProperties.NotSet)]
        [XmlAttribute]
        public PAGProperties Properties
        {
            get { return this.properties; }
            set { this.properties = value; }
        }
        #endregion

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            // The first token is always read as the segment count, so the block must hold at least
            // one token from startIndex.
            this.MaxSegments = (byte)parameterList[pP++].parse2IntVal();
            while (pP < parameterList.Count)
            {
                // Scans every remaining token. FREEZE_SUPPORTED is ORed into Properties wherever
                // it appears, and any other token is ignored.
                if (parameterList[pP++] == A2LXCP_NODE.A2LC_FREEZE_SUPPORTED)
                {
                    this.Properties |= PAGProperties.FreezeSupported;
                }
            }
            return true;
        }
    }
}
