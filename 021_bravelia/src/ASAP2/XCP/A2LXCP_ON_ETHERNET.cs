/*
 * Parses and holds the Ethernet transport settings of XCP: port, address or host name, IPv6
 * address, bit rate, bus load and packet alignment. The TCP and UDP variants both derive from it.
 * parseInternal reads version and port by position, then reads keyword-value pairs in any order.
 * ToString labels the node by its concrete type.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public abstract class A2LXCP_ON_ETHERNET : A2LXCP_MEDIA
    {
        #region Private members

        private ushort port;
        private string address;
        private string hostName;
        private string ipv6;
        private uint maxBitRate;
        private XCP_PACKET_ALIGMENT packetAlignment;
        
        #endregion

        #region Constructors

        protected A2LXCP_ON_ETHERNET(int startLine) : base(startLine) => packetAlignment = XCP_PACKET_ALIGMENT.NotSet;

        /// <summary>
        /// Only Version, Address and Port are copied from src. HostName, IPV6, MaxBitRate,
        /// MaxBusLoad and TransportLayerInstance keep their defaults, and PacketAlignment is
        /// NotSet.
        /// </summary>
        protected A2LXCP_ON_ETHERNET(A2LXCP_ON_ETHERNET src) : base(src)
        {
            packetAlignment = XCP_PACKET_ALIGMENT.NotSet;
            Version = src.Version;
            Address = src.Address;
            Port = src.Port;
        }

        #endregion  // Constructors

        #region Properties

        [XmlAttribute]
        [Category("Data")]
        [Description("The ethernet port to connect to.")]
        public ushort Port { get => port; set => port = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("The ethernet address to connect to. May be an IP(V4) address or a host name.")]
        public string Address { get => address; set => address = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("The ethernet host to connect to.")]
        public string HostName { get => hostName; set => hostName = value; }

        [Category("Data")]
        [XmlAttribute]
        [Description("IPV6 address.")]
        public string IPV6 { get => ipv6; set => ipv6 = value; }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [DefaultValue(typeof(uint), "0")]
        [Description("Network speed which is the base for MAX_BUS_LOAD in Mbit.")]
        public uint MaxBitRate { get => maxBitRate; set => maxBitRate = value; }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [DefaultValue(XCP_PACKET_ALIGMENT.NotSet)]
        public XCP_PACKET_ALIGMENT PacketAlignment { get => packetAlignment; set => packetAlignment = value; }

        #endregion  // Properties

        #region Methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // The first two tokens after startIndex must be the version and the port, because they
            // are read without checking for a keyword.
            Version = (ushort)parameterList[idx++].parse2IntVal();
            Port = (ushort)parameterList[idx++].parse2IntVal();
            
            while (idx < parameterList.Count)
            {
                string item = parameterList[idx++];

                switch (item)
                {
                    // Each OPTIONAL_TL_SUBCMD adds one more entry, so repeated keywords add up.
                    case A2LC_OPTIONAL_TL_SUBCMD: OptionalTLCmds.Add(parameterList[idx++]); break;
                    case A2LC_ADDRESS: Address = parameterList[idx++]; break;
                    case A2LC_HOST_NAME: HostName = parameterList[idx++]; break;
                    case A2LC_IPV6: IPV6 = parameterList[idx++]; break;
                    case A2LC_MAX_BUS_LOAD: MaxBusLoad = (uint)parameterList[idx++].parse2IntVal(); break;
                    case A2LC_MAX_BIT_RATE: MaxBitRate = (uint)parameterList[idx++].parse2IntVal(); break;
                    
                    default:
                        // The alignment value is glued to the keyword, so the 16 characters of
                        // "PACKET_ALIGNMENT" are cut off. For example, "PACKET_ALIGNMENT_8" passes
                        // "_8" to parse2Enum. Other unknown tokens are skipped.
                        if (item.StartsWith("PACKET_ALIGNMENT")) // has no space
                            PacketAlignment = this.parse2Enum<XCP_PACKET_ALIGMENT>(item.Substring(16), parser, false);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Any subclass other than A2LXCP_ON_TCP_IP is shown as UDP. A TCP node with port 5555
        /// shows as "XCPonTCP, " followed by the address and ":5555".
        /// </summary>
        public override string ToString() => string.Format("XCPon{0}, {1}:{2}", this is A2LXCP_ON_TCP_IP ? "TCP" : "UDP", Address, Port);
        #endregion  // Methods
    }
}
