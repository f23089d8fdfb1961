/*
 * Describes a plain DT data block, whose payload holds record bytes stored uncompressed in the
 * file. It records where the payload starts, so readers can seek straight to an offset within it.
 */
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Xml.Schema;
using bravelia.Helpers;
using bravelia.ASAP2.Properties;

namespace bravelia.MDF.V4
{
    public sealed class DTBLOCKV4 : BLOCKBASEV4
    {
        private readonly long basePosition;

        internal DTBLOCKV4(BinaryReader br)
        {
            long[] linkList;
            base.readData(br, out linkList);
            // After the header and links are read, the stream sits at the first payload byte; this
            // position is later combined with a data offset to seek.
            basePosition = br.BaseStream.Position;
        }

        /// <summary>
        /// Block size is a 24-byte header plus the payload, with no links; Size reverses this, e.g.
        /// a BlockSize of 124 gives 100.
        /// </summary>
        internal DTBLOCKV4(long size) : base("DT", 24 + size, 0) { }

        public long Size { get { return BlockSize - 24; } }

        public long BasePosition { get { return basePosition; } }
    }
}
