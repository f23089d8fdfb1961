/*
 * Endpoint kind with no members of its own; its fields and parsing come from A2LXCP_ENDPOINT.
 */
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_OUT_EP_ONLY_STIM : A2LXCP_ENDPOINT
    {
        public A2LXCP_OUT_EP_ONLY_STIM(int startLine) : base(startLine) { }
    }
}
