/*
 * Holds one KWP_TIMING block as six 16-bit values, which A2LKWP_TIME_DEF fills in the order p1Max,
 * p2Min, p2Max, p3Min, p3Max, p4Min.
 */
using System.ComponentModel;

namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// The expandable converter lets a property grid unfold each entry to edit its six values.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class KWP_TIME_DEF
    {
        private ushort mP1Max;
        private ushort mP2Min;
        private ushort mP2Max;
        private ushort mP3Min;
        private ushort mP3Max;
        private ushort mP4Min;
        /// <remarks/>
        public ushort p1Max { get => mP1Max; set => mP1Max = value; }
        /// <remarks/>
        public ushort p2Min { get => mP2Min; set => mP2Min = value; }
        /// <remarks/>
        public ushort p2Max { get => mP2Max; set => mP2Max = value; }
        /// <remarks/>
        public ushort p3Min { get => mP3Min; set => mP3Min = value; }
        /// <remarks/>
        public ushort p3Max { get => mP3Max; set => mP3Max = value; }
        /// <remarks/>
        public ushort p4Min { get => mP4Min; set => mP4Min = value; }
    }
}
