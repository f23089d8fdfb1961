using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using bravelia.Helpers;
using bravelia.MDF.V3;
using bravelia.MDF.V4;

namespace bravelia.MDF
{
    /// <summary>
    /// Opens an MDF 3 or MDF 4 file: its identification, its header with the data, channel group
    /// and channel blocks, and the samples of the channels (time of the group's master channel,
    /// stored value, value through the channel's conversion).
    /// </summary>
    public sealed class MDFReader : IDisposable
    {
        private readonly BinaryReader br;
        private readonly Dictionary<long, IMDFBlock> references = new Dictionary<long, IMDFBlock>();
        private readonly Dictionary<ICGBLOCK, byte[]> records = new Dictionary<ICGBLOCK, byte[]>();
        private readonly Dictionary<ICGBLOCK, double[]> times = new Dictionary<ICGBLOCK, double[]>();

        private MDFReader(Stream stream, IEnumerable<string> channelNames)
        {
            br = new BinaryReader(stream);
            if (stream.Length < 64 || !System.Text.Encoding.ASCII.GetString(br.ReadBytes(8)).StartsWith("MDF"))
                throw new InvalidDataException("Not an MDF file: the identification block is missing or damaged.");
            stream.Position = 28;
            ushort version = br.ReadUInt16();
            stream.Position = 0;
            if (version >= 300 && version < 400)
            {
                IDBLOCK id = new IDBLOCK(br);
                ID = id;
                stream.Position = 64;
                Header = new HDBLOCK(id, br, references, id.ByteOrder);
            }
            else if (version >= 400 && version < 500)
            {
                IDBLOCKV4 id = new IDBLOCKV4(br);
                ID = id;
                stream.Position = 64;
                Header = new HDBLOCKV4(id, br, references);
            }
            else
            {
                throw new NotSupportedException("MDF version " + version + " is not supported.");
            }

            HashSet<string> names = channelNames == null ? null : new HashSet<string>(channelNames);
            foreach (IDGBLOCK dg in Header.DGBlocks)
            {
                foreach (ICGBLOCK cg in dg.CGBlocks)
                {
                    OpenChannelGroups.Add(cg);
                    foreach (ICNBLOCK cn in cg.CNBlocks)
                    {
                        (cn as CNBLOCKV4)?.resolveAttachments(references);
                        (cn.CDBlock as IDependencyBlock)?.createDependencies(references);
                        if (names == null || names.Contains(cn.Name))
                            OpenChannels.Add(cn);
                    }
                }
            }
        }

        /// <summary>
        /// Opens the file; channelNames chooses the channels to open, null all.
        /// </summary>
        public static MDFReader open(string filename, IEnumerable<string> channelNames)
        {
            FileStream stream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            try
            {
                return new MDFReader(stream, channelNames);
            }
            catch
            {
                stream.Dispose();
                throw;
            }
        }

        public IIDBLOCK ID { get; }

        public IHDBLOCK Header { get; }

        public List<ICGBLOCK> OpenChannelGroups { get; } = new List<ICGBLOCK>();

        public List<ICNBLOCK> OpenChannels { get; } = new List<ICNBLOCK>();

        /// <summary>
        /// Time of the last record of all groups; NaN when the file holds no record.
        /// </summary>
        public double getLength()
        {
            double length = double.NaN;
            foreach (ICGBLOCK cg in OpenChannelGroups)
            {
                double[] t = getTimes(cg);
                if (t.Length > 0 && !(t[t.Length - 1] <= length))
                    length = t[t.Length - 1];
            }
            return length;
        }

        /// <summary>
        /// The records of the channel's group whose time lies from..to, each with its time and the
        /// record's bytes (without record id); limits gets the first and last time.
        /// </summary>
        public bool getRawData(double from, double to, ICNBLOCK channel, out IList<RawDataRecord> data, out DataLimits limits)
        {
            data = new List<RawDataRecord>();
            limits = new DataLimits { Min = double.NaN, Max = double.NaN };
            if (channel?.CGBlock == null)
                return false;
            ICGBLOCK cg = channel.CGBlock;
            byte[] all = getRecords(cg);
            double[] t = getTimes(cg);
            long size = cg.getRecordSize();
            int idLength = (int)channel.getReadPosition(0);
            for (int i = 0; i < t.Length; i++)
            {
                if (t[i] < from || t[i] > to)
                    continue;
                byte[] record = new byte[cg.RecordSize];
                Buffer.BlockCopy(all, (int)(i * size) + idLength, record, 0, record.Length);
                data.Add(new RawDataRecord { Timestamp = t[i], Data = record });
                if (!(limits.Min <= t[i])) limits.Min = t[i];
                if (!(limits.Max >= t[i])) limits.Max = t[i];
            }
            return true;
        }

        /// <summary>
        /// Writes for each channel at most numberOfRecords[k] DataPoints (time, value) of from..to to
        /// the memory at buffers[k] and sets numberOfRecords[k] to the number written; limits gets
        /// each channel's time range, valueLimits its value range.
        /// </summary>
        public bool getData(ValueObjectFormat format, double from, double to, ICNBLOCK[] channels, uint[] numberOfRecords, IntPtr[] buffers,
            out DataLimits[] limits, out DataLimits[] valueLimits)
        {
            limits = new DataLimits[channels.Length];
            valueLimits = new DataLimits[channels.Length];
            for (int k = 0; k < channels.Length; k++)
            {
                if (!getRawData(from, to, channels[k], out IList<RawDataRecord> data, out limits[k]))
                    return false;
                valueLimits[k] = new DataLimits { Min = double.NaN, Max = double.NaN };
                uint n = (uint)Math.Min(numberOfRecords[k], (uint)data.Count);
                for (int i = 0; i < n; i++)
                {
                    double y = getValue(channels[k], data[i].Data, format);
                    Marshal.StructureToPtr(new DataPoint { X = data[i].Timestamp, Y = y }, buffers[k] + i * DataPoint.Size, false);
                    if (!(valueLimits[k].Min <= y)) valueLimits[k].Min = y;
                    if (!(valueLimits[k].Max >= y)) valueLimits[k].Max = y;
                }
                numberOfRecords[k] = n;
            }
            return true;
        }

        public static DataPoint getDatafromMemory(IntPtr buffer, int index)
        {
            return (DataPoint)Marshal.PtrToStructure(buffer + index * DataPoint.Size, typeof(DataPoint));
        }

        /// <summary>
        /// The channel's value in a record (bytes without record id): stored, or through its conversion.
        /// </summary>
        public static double getValue(ICNBLOCK channel, byte[] record, ValueObjectFormat format)
        {
            int byteOffset = (int)(channel.AddOffset + channel.BitOffset / 8u);
            int bit = channel.BitOffset % 8;
            int bits = (int)channel.NoOfBits;
            double raw;
            bool bigEndian = channel.SignalType == SignalType.UINT_BE || channel.SignalType == SignalType.SINT_BE || channel.SignalType == SignalType.FLOAT_BE;
            int length = Math.Min((bit + bits + 7) / 8, 8);
            if (byteOffset + length > record.Length)
                return double.NaN;
            byte[] bytes = new byte[length];
            Buffer.BlockCopy(record, byteOffset, bytes, 0, length);
            if (bigEndian != !BitConverter.IsLittleEndian)
                Array.Reverse(bytes);
            switch (channel.SignalType)
            {
                case SignalType.FLOAT_LE:
                case SignalType.FLOAT_BE:
                    raw = bits >= 64 ? BitConverter.ToDouble(bytes, 0) : BitConverter.ToSingle(bytes, 0);
                    break;
                case SignalType.UINT_LE:
                case SignalType.UINT_BE:
                case SignalType.SINT_LE:
                case SignalType.SINT_BE:
                    ulong value = 0;
                    for (int i = length - 1; i >= 0; i--)
                        value = (value << 8) | bytes[BitConverter.IsLittleEndian ? i : length - 1 - i];
                    value >>= bit;
                    if (bits < 64)
                        value &= (1UL << bits) - 1;
                    bool signed = channel.SignalType == SignalType.SINT_LE || channel.SignalType == SignalType.SINT_BE;
                    if (signed && bits < 64 && (value & (1UL << (bits - 1))) != 0)
                        value |= ~((1UL << bits) - 1);
                    raw = signed ? (double)(long)value : value;
                    break;
                default:
                    return 0;
            }
            return format == ValueObjectFormat.PhyValues && channel.CCBlock != null ? channel.CCBlock.toPhysical(raw) : raw;
        }

        /// <summary>
        /// All records of a group as stored (record ids included), read once.
        /// </summary>
        private byte[] getRecords(ICGBLOCK cg)
        {
            if (records.TryGetValue(cg, out byte[] all))
                return all;
            long size = cg.getRecordSize();
            long count = (long)cg.RecordCount;
            all = new byte[size * count];
            byte[] record = new byte[size];
            if (cg.DGBlock is IDataContainer container && size > 0)
            {
                for (long i = 0; i < count; i++)
                {
                    container.readData(i * size, record);
                    Buffer.BlockCopy(record, 0, all, (int)(i * size), record.Length);
                }
            }
            records[cg] = all;
            return all;
        }

        /// <summary>
        /// The time of each record of a group: its master channel's value, the record's index
        /// through a virtual master's conversion, or the index when the group has no master.
        /// </summary>
        private double[] getTimes(ICGBLOCK cg)
        {
            if (times.TryGetValue(cg, out double[] t))
                return t;
            t = new double[cg.RecordCount];
            ICNBLOCK master = cg.CNBlocks.FirstOrDefault(c => c.ChannelType == ChannelType.Master || c.ChannelType == ChannelType.VirtualMaster);
            byte[] all = getRecords(cg);
            long size = cg.getRecordSize();
            int idLength = master == null ? 0 : (int)master.getReadPosition(0);
            byte[] record = new byte[cg.RecordSize];
            for (int i = 0; i < t.Length; i++)
            {
                if (master == null)
                    t[i] = i;
                else if (master.ChannelType == ChannelType.VirtualMaster)
                    t[i] = master.CCBlock == null ? i : master.CCBlock.toPhysical(i);
                else
                {
                    Buffer.BlockCopy(all, (int)(i * size) + idLength, record, 0, record.Length);
                    t[i] = getValue(master, record, ValueObjectFormat.PhyValues);
                }
            }
            times[cg] = t;
            return t;
        }

        public void Dispose()
        {
            Header?.Dispose();
            br.Dispose();
        }
    }
}
