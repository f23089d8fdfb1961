/*
 * Reads a DAQ event entry in one of two forms. The variable form keeps only the name. Otherwise
 * the entry is a list of fixed event numbers, each after an EVENT token, which is collected into
 * Events.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_DAQ_EVENT : A2LXCP_NAMEDNODE
    {
        ushort[] _events;
        [Category("Data"), Description("Events of a fixed event list.")]
        public ushort[] Events { get => _events; set => _events = value; }

        internal A2LXCP_DAQ_EVENT(int startLine) : base(startLine)
        {
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            // The match is exact under StrictParsing and case-insensitive otherwise. The variable
            // form returns here, before Events is touched.
            if (Name.Equals(A2LC_VARIABLE, Settings.Default.StrictParsing ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase))
                return true;

            // Duplicates collapse: EVENT 3 EVENT 3 EVENT 5 gives two entries, and their array
            // order is not guaranteed to follow input order.
            var evtIds = new HashSet<ushort>();
            var currIndex = startIndex + 1;
            // Skips the token at startIndex and stops before the last token, so each EVENT
            // examined has a value token after it.
            while (currIndex < parameterList.Count - 1)
            {
                if (parameterList[currIndex++] == A2LC_EVENT)
                    evtIds.Add((ushort)parameterList[currIndex++].parse2IntVal());
            }

            if (evtIds.Count > 0)
            {
                Events = new ushort[evtIds.Count];
                evtIds.CopyTo(Events);
            }
            return true;
        }
    }
}
