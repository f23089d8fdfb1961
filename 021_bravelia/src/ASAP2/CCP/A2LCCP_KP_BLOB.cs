/*
 * Adds a set of raster numbers to the DP_BLOB address block. The base parse takes the first three
 * parameters, and the remaining ones are scanned for raster keyword/value pairs.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_KP_BLOB : A2LCCP_DP_BLOB {
        // Keyword Generic
        // Description Defines the start address and the size of calibration variables in Flash or Non-Volatile memories
        // Has Parameters No

        [Category("Data")]
        public ushort[] Rasters { get; set; }

        internal A2LCCP_KP_BLOB(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(parent, startLine, endLine, subType) { }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            base.parseInternal(parser, ref parameterList, startIndex);
            int i = startIndex + 3;
            HashSet<ushort> hashSet = new HashSet<ushort>();
            // The loop bound leaves a trailing keyword without its value unread. Other tokens are
            // skipped one at a time, so RASTER 1 RASTER 1 RASTER 2 gives Rasters two entries.
            while (i < parameterList.Count - 1) {
                if (parameterList[i++] == A2LC_RASTER) hashSet.Add((ushort)parameterList[i++].parse2IntVal());
            }
            // When no raster is found, Rasters stays null rather than becoming an empty array.
            if (hashSet.Count > 0) {
                Rasters = new ushort[hashSet.Count];
                hashSet.CopyTo(Rasters);
            }
            return true;
        }
    }
}
