/*
 * Holds an XCP PGM block: the programming mode, the sector and CTO limits and, optionally, the
 * supported communication modes. parseInternal reads these by position from the token list the
 * parser hands in. It passes the communication-mode part to the base node's getCommModes helper,
 * giving it the position by reference.
 */
namespace bravelia.ASAP2.XCP
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Xml.Serialization;

    using bravelia.Helpers;

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/PGM
    /// </summary>
    public sealed class A2LXCP_PGM : A2LXCP_NODE
    {
        XCP_PGM_MODE mode;
        byte maxSectors;
        byte maxCTO;
        XCPCommModes commModes;

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_PGM(A2LXCP_PGM src, A2LXCP_PGM defined) : base(src, defined) { }

        internal A2LXCP_PGM(int startLine) : base(startLine) { }
        #endregion

        #region Properties
        [XmlAttribute]
        [Category("Data")]
        public XCP_PGM_MODE Mode
        {
            get { return this.mode; }
            set { this.mode = value; }
        }

        [Category("Data")]
        [DefaultValue(typeof(byte), "0")]
        [XmlAttribute]
        public byte MaxSectors
        {
            get { return this.maxSectors; }
            set { this.maxSectors = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(byte), "0")]
        public byte MaxCTO
        {
            get { return this.maxCTO; }
            set { this.maxCTO = value; }
        }

        [Category("Data")]
        [Description("Supported communication modes")]
        public XCPCommModes CommModesSupported
        {
            get { return this.commModes; }
            set { this.commModes = value; }
        }
        #endregion

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            // The first token selects the mode, and ABS_FUNC combines both flags. An unrecognised
            // token leaves Mode unchanged, but the position still moves past it.
            switch (parameterList[pP++])
            {
                case A2LC_PGMMODE_ABS:
                    this.Mode = XCP_PGM_MODE.ABSOLUTE;
                    break;
                case A2LC_PGMMODE_FUNC:
                    this.Mode = XCP_PGM_MODE.FUNCTIONAL;
                    break;
                case A2LC_PGMMODE_ABS_FUNC:
                    this.Mode = XCP_PGM_MODE.ABSOLUTE | XCP_PGM_MODE.FUNCTIONAL;
                    break;
            }
            // Values are clamped to 255 before the byte cast, so a sector count of 300 is stored
            // as 255.
            this.MaxSectors = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            this.MaxCTO = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            // Only checked when at least two tokens remain, and only a COMM_MODE_SUPPORTED keyword
            // at exactly this position is read. Any other token here is consumed and ignored.
            if (pP < parameterList.Count - 1)
            {
                if (parameterList[pP++] == A2LXCP_NODE.A2LC_COMM_MODE_SUPPORTED)
                {
                    this.CommModesSupported = getCommModes(this, parser, ref parameterList, ref pP);
                }
            }
            return true;
        }
    }
}
