/*
 * Endpoint kind that adds nothing; A2LXCP_ENDPOINT supplies all of its fields and parsing.
 */
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_IN_EP_RESERR_DAQ_EVSERV : A2LXCP_ENDPOINT
    {
        public A2LXCP_IN_EP_RESERR_DAQ_EVSERV(int startLine) : base(startLine) { }
    }
}
