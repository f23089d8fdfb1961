/*
 * Holds one record pairing a double timestamp with its raw bytes.
 */
namespace bravelia.MDF
{
    public sealed class RawDataRecord
    {
        public double Timestamp;

        public byte[] Data;
    }
}
