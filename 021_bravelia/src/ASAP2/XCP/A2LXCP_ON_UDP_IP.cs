/*
 * Marks Ethernet XCP settings as UDP, which ToString reports as XCPonUDP.
 */
namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_ON_UDP_IP : A2LXCP_ON_ETHERNET
    {
        #region Constructors

        internal A2LXCP_ON_UDP_IP(int startLine) : base(startLine) { }

        public A2LXCP_ON_UDP_IP(A2LXCP_ON_UDP_IP src) : base(src) { }

        #endregion  // Constructors
    }
}
