/*
 * Endpoint kind with no members of its own; its fields and parsing come from A2LXCP_ENDPOINT.
 */
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_IN_EP_ONLY_EVSERV : A2LXCP_ENDPOINT
    {
        public A2LXCP_IN_EP_ONLY_EVSERV(int startLine) : base(startLine) { }
    }
}
