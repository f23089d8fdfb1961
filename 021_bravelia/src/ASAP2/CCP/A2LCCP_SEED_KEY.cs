using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_SEED_KEY : A2LCCP_NODE {
        // Keyword Generic
        // Description Defines the specific name and path of the dlls for the open CAL_DAQ_PGM ECU interface
        // Has Parameters Yes
        // Subblocks true

        // use variants for seed and key (dll: DLL name)
        //
        // e.g. SEED_KEY CALK32.DLL DAQK32.DLL PGMK32.DLL

        /// <summary>
        /// DLL name
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public string CalDll { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string DaqDll { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string PgmDll { get; set; }

        internal A2LCCP_SEED_KEY(int startLine) : base(startLine) { }

        /// <summary>
        /// Each DLL name is optional and positional (CAL, DAQ, PGM). Missing trailing names stay
        /// null and extra parameters are ignored, so parsing never fails here.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            if (i < parameterList.Count) CalDll = parameterList[i++];
            if (i < parameterList.Count) DaqDll = parameterList[i++];
            if (i < parameterList.Count) PgmDll = parameterList[i++];
            return true;
        }
    }
}
