/*
 * Holds CAN frames under ulong keys and enumerates them in ascending key order.
 */
using System.Collections.Generic;

namespace bravelia.Comm.CAN
{
    public sealed class CANFrameDict : SortedDictionary<ulong, CANFrame>
    {
        public CANFrameDict() { }
    }
}
