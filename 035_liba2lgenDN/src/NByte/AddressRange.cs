/*
 * Holds an inclusive address span built from a start address and a byte count, and tests whether
 * another span lies inside it.
 */
namespace NByte
{
    internal class AddressRange
    {
        private uint _start;
        private uint _length;
        private uint _end;

        internal AddressRange(uint par_address, uint par_nbyte)
        {
            _start = par_address;
            _length = par_nbyte;
            // The end is computed in ulong and capped at uint.MaxValue, e.g. start 0x100 with 4
            // bytes ends at 0x103, and start 0 with 0 bytes ends at 0.
            ulong sum = (ulong)_start + _length;
            if (sum > 0)
            {
                _end = (sum - 1) > uint.MaxValue ? uint.MaxValue : (uint)(sum - 1);
            }
            else
            {
                _end = _start;
            }
        }
        internal bool Contains(uint par_address, uint par_nbyte)
        {
            return (par_address >= _start) && (((par_address + par_nbyte) - 1) <= _end);
        }
    }
}
