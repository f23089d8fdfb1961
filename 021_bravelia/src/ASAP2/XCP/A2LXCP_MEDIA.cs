/*
 * Serves as the shared base for XCP transport layer nodes: a version, a transport layer instance
 * name, a bus load limit and optional transport layer commands. getSettings resolves the protocol,
 * PAG, DAQ and PGM settings that apply to this transport layer. It prefers nodes under the
 * enclosing IF_DATA and merges them with nodes defined under the transport layer itself. It also
 * finds the checksum settings in the module's segments.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.XCP
{
    public abstract class A2LXCP_MEDIA : A2LXCP_NODE
    {
        #region Private members

        private ushort version;
        private string transportLayerInstance;
        private uint maxBusLoad;
        private OptionalCommandSet optionalTLCmds;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds a copy node: it takes the source's Parent and a new list holding the same child
        /// nodes. The optional command set starts empty and is not copied from src.
        /// </summary>
        protected A2LXCP_MEDIA(A2LXCP_MEDIA src) : base(2147483647)
        {
            optionalTLCmds = new OptionalCommandSet();
            Parent = src.Parent;
            if (src.Childs != null)
                Childs = new List<A2LNODE>(src.Childs);
        }

        protected A2LXCP_MEDIA(int startLine) : base(startLine) => optionalTLCmds = new OptionalCommandSet();

        #endregion  // Constructors

        #region Properties

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(bravelia.Helpers.TCHexType))]
        public ushort Version { get => version; set => version = value; }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        public string TransportLayerInstance { get => transportLayerInstance; set => transportLayerInstance = value; }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0"),
        Description("Maximum available bus load in percent (only valid for XCP > v1.1).")]
        public uint MaxBusLoad { get => maxBusLoad; set => maxBusLoad = value; }

        [Category("Data.XCPpLus")]
        public OptionalCommandSet OptionalTLCmds { get => optionalTLCmds; set => optionalTLCmds = value; }

        #endregion  // Properties

        #region Methods

        /// <summary>
        /// This node must sit below an A2LIF_DATA whose Parent is set, because both are
        /// dereferenced without null checks. When a section exists both under IF_DATA and under
        /// this node, the two-argument constructor gets the IF_DATA node first and the local one
        /// second.
        /// </summary>
        public void getSettings(out A2LXCP_PROTOCOL_LAYER protocolLayer, out A2LXCP_CHECKSUM checksum, out A2LXCP_PAG pag, out A2LXCP_DAQ daq, out A2LXCP_PGM pgm)
        {
            var ifData = getParent<A2LIF_DATA>();

            // get XCP protocol layer settings
            var definedProtocolLayer = getNode<A2LXCP_PROTOCOL_LAYER>(false);
            var definedPag = getNode<A2LXCP_PAG>(false);
            var definedDaq = getNode<A2LXCP_DAQ>(false);
            var definedPgm = getNode<A2LXCP_PGM>(false);

            protocolLayer = ifData.getNode<A2LXCP_PROTOCOL_LAYER>(false) ?? definedProtocolLayer;
            pag = ifData.getNode<A2LXCP_PAG>(false) ?? definedPag;
            daq = ifData.getNode<A2LXCP_DAQ>(false) ?? definedDaq;
            pgm = ifData.getNode<A2LXCP_PGM>(false) ?? definedPgm;

            // If only the local protocol layer exists, protocolLayer equals it, so the else branch
            // copies it instead. Any protocol layer that is returned is a new object whose Parent
            // is ifData.
            if (definedProtocolLayer != null && protocolLayer != definedProtocolLayer)
                protocolLayer = new A2LXCP_PROTOCOL_LAYER(protocolLayer, definedProtocolLayer) { Parent = ifData };
            else if (protocolLayer != null)
                protocolLayer = new A2LXCP_PROTOCOL_LAYER(protocolLayer) { Parent = ifData };
            if (definedPag != null && pag != definedPag)
                pag = new A2LXCP_PAG(pag, definedPag);
            if (definedDaq != null && daq != definedDaq)
                daq = new A2LXCP_DAQ(daq, definedDaq);
            if (definedPgm != null && pgm != definedPgm)
                pgm = new A2LXCP_PGM(pgm, definedPgm);

            // get XCP checksum settings
            checksum = null;
            // The first segment under MOD_PAR that has a CHECKSUM wins. If none has one, the
            // IF_DATA segment is tried, and checksum may still end up null.
            var segList = ifData.Parent.getNode<A2LMOD_PAR>(false)?.getNodeList<A2LXCP_SEGMENT>(true);
            if (segList != null)
            {
                foreach (var seg in segList)
                {
                    if ((checksum = seg.getNode<A2LXCP_CHECKSUM>(false)) != null)
                        break;
                }
            }
            if (checksum == null)
                checksum = ifData.getNode<A2LXCP_SEGMENT>(false)?.getNode<A2LXCP_CHECKSUM>(false);
        }

        /// <summary>
        /// For example, the instance "ETH1" gives " (ETH1)", and a null or empty instance gives "".
        /// </summary>
        protected internal string getTsStr() => !string.IsNullOrEmpty(TransportLayerInstance) ? " (" + TransportLayerInstance + ")" : string.Empty;

        #endregion  // Methods
    }
}
