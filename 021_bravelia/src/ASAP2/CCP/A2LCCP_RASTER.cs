using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP {
    public sealed class A2LCCP_RASTER : A2LCCP_NODE {
        // Keyword Generic
        // Description Defines a raster for DAQ lists for STATIC DAQ list types
        // Has Parameters Yes
        // Subblocks false

        // e.g.  C DAQ_RASTER MyRaster_0 Rst 0 C_8BIT 10
        // e.g.  C DAQ_RASTER MyRaster_1 Rst 1 C 20
        // e.g.  C DAQ_RASTER MyRaster_2 Rst 2 C 50

        #region Properties

        [XmlAttribute]
        [Category("Data")]
        public string NameLong { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public string NameShort { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public byte EvtChnNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public CCP_SCALING_UNIT ScalingUnit { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public uint Rate { get; set; }

        #endregion

        internal A2LCCP_RASTER(int startLine) : base(startLine) { }

        public A2LCCP_RASTER(A2LCCP_RASTER node, A2LNODE parent) : base(node, parent) {
            NameLong = node.NameLong;
            NameShort = node.NameShort;
            EvtChnNo = node.EvtChnNo;
            ScalingUnit = node.ScalingUnit;
            Rate = node.Rate;
        }

        /// <summary>
        /// Five fixed positional parameters are required: long name, short name, event channel,
        /// scaling unit code, rate. Fewer makes the list indexer throw.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;
            NameLong = parameterList[i++];
            NameShort = parameterList[i++];
            // The channel is clamped to 255 rather than wrapped, so 256 gives 255, not 0.
            EvtChnNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), 255);
            ScalingUnit = (CCP_SCALING_UNIT)(ushort)parameterList[i++].parse2IntVal();
            Rate = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
