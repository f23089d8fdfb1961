using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Holds in memory the data of a chain of data blocks once one of them is zipped (or a data
    /// group is split by record id): the blocks' data one after the other, read through one reader.
    /// </summary>
    internal sealed class MemoryManager : IDisposable
    {
        private readonly MemoryStream stream = new MemoryStream();
        private readonly BinaryReader reader;

        internal MemoryManager()
        {
            reader = new BinaryReader(stream);
        }

        /// <summary>
        /// Starts with the data of the plain blocks of the lists read before the first zipped one.
        /// </summary>
        internal MemoryManager(IEnumerable<BLOCKBASEV4> blocksBefore, BinaryReader br) : this()
        {
            foreach (var block in blocksBefore)
                if (block is DTBLOCKV4 dt) set(dt, br);
        }

        internal void set(DTBLOCKV4 dt, BinaryReader br)
        {
            long pos = br.BaseStream.Position;
            br.BaseStream.Position = dt.BasePosition;
            stream.Seek(0, SeekOrigin.End);
            byte[] data = br.ReadBytes((int)dt.Size);
            stream.Write(data, 0, data.Length);
            br.BaseStream.Position = pos;
        }

        /// <summary>
        /// Unzips a DZ block's data (zlib: two header bytes, then deflate) and adds it; transposed
        /// data is turned back to records of ZipParameter bytes.
        /// </summary>
        internal void set(DZBLOCKV4 dz, byte[] compressedData)
        {
            byte[] data = new byte[dz.Size];
            using (var deflate = new DeflateStream(new MemoryStream(compressedData, 2, compressedData.Length - 2), CompressionMode.Decompress))
            {
                int read = 0, n;
                while (read < data.Length && (n = deflate.Read(data, read, data.Length - read)) > 0)
                    read += n;
            }
            if (dz.ZipType == ZipType.TranspositionDeflate && dz.ZipParameter > 0)
            {
                long columns = dz.ZipParameter, rows = data.Length / columns;
                byte[] records = (byte[])data.Clone();
                for (long c = 0; c < columns; c++)
                    for (long r = 0; r < rows; r++)
                        records[r * columns + c] = data[c * rows + r];
                data = records;
            }
            stream.Seek(0, SeekOrigin.End);
            stream.Write(data, 0, data.Length);
        }

        internal void write(byte[] data, int count)
        {
            stream.Seek(0, SeekOrigin.End);
            stream.Write(data, 0, count);
        }

        internal void validate(bool rewind)
        {
            if (rewind) stream.Position = 0;
        }

        internal BinaryReader getReader() => reader;

        internal void setReaderPosition(long offset) => stream.Position = offset;

        public void Dispose() => reader.Dispose();
    }

    /// <summary>
    /// The records of one channel group taken out of a data group that holds several groups with
    /// record ids.
    /// </summary>
    internal sealed class DGExpander : IDisposable
    {
        internal readonly ICGBLOCK cgBlock;
        private readonly MemoryManager memory = new MemoryManager();

        internal DGExpander(ICGBLOCK cgBlock)
        {
            this.cgBlock = cgBlock;
        }

        /// <summary>
        /// Copies one record (its id included) from the reader; false when the data ends first.
        /// </summary>
        internal bool move(BinaryReader br, long recordSize)
        {
            byte[] record = br.ReadBytes((int)recordSize);
            if (record.Length < recordSize) return false;
            memory.write(record, record.Length);
            cgBlock.RecordCount++;
            return true;
        }

        /// <summary>
        /// True when records were copied; the data is then read from its start.
        /// </summary>
        internal bool read()
        {
            memory.validate(true);
            return memory.getReader().BaseStream.Length > 0;
        }

        internal MemoryManager getReader() => memory;

        public void Dispose() => memory.Dispose();
    }

    internal static class MDFHelper
    {
        internal static readonly DateTime EpochDateTime = MdfHelpers.MdfUtil.UnixEpoch;

        internal static class CGRecordFlag
        {
            internal const ChannelGroupFlags VariableLength = ChannelGroupFlags.VLSD;
        }
    }

    internal static class V4Data
    {
        internal static readonly DateTime OriginTime = MDFHelper.EpochDateTime;
    }

    internal static class CoeffsHelper
    {
        internal static double[] readParams(BinaryReader br, int count, out RationalCoeffs coeffs)
        {
            double[] p = new double[count];
            for (int i = 0; i < count; i++) p[i] = br.ReadDouble();
            coeffs = getCoeffs(p);
            return p;
        }

        internal static RationalCoeffs getCoeffs(double[] p)
        {
            if (p == null) return null;
            return p.Length == 2 ? new RationalCoeffs(0, 1, -p[0], 0, 0, p[1]) : new RationalCoeffs(p[0], p[1], p[2], p[3], p[4], p[5]);
        }

        /// <summary>
        /// inversed: the formula itself; else its inverse.
        /// </summary>
        internal static double calcValue(double x, RationalCoeffs k, bool inversed)
        {
            if (k == null) return x;
            return inversed ? k.toRaw(x) : k.toPhysical(x);
        }
    }

    public partial class RDSDBLOCKV4
    {
        /// <summary>
        /// A text block to write: MD when it holds XML and may, else TX; the text ends with a NUL.
        /// </summary>
        internal RDSDBLOCKV4(string text, bool isMultiLine)
            : base(isMultiLine && text != null && text.TrimStart().StartsWith("<") ? MD : "TX", 0, 0)
        {
            _data = System.Text.Encoding.UTF8.GetBytes(text ?? string.Empty);
            BlockSize = 24 + _data.Length + 1;
        }
    }
}
