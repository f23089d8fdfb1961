/*
 * Holds one USDTP_TIMING block as three 16-bit values that A2LKWP_TIME_DEF fills in the order AS,
 * BS, CD; an expandable converter lets property grids unfold it.
 */
using System.ComponentModel;

namespace bravelia.ASAP2.KWP
{
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class KWP_USDTP_TIMING
    {
        private ushort mAS;
        private ushort mBS;
        private ushort mCD;
        /// <remarks/>
        public ushort AS { get => mAS; set => mAS = value; }
        /// <remarks/>
        public ushort BS { get => mBS; set => mBS = value; }
        /// <remarks/>
        public ushort CD { get => mCD; set => mCD = value; }
    }
}
