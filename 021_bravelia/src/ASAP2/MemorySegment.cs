using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace bravelia.ASAP2
{
    /// <summary>
    /// A MemorySegment in an ECU memory file corresponds to a loaded ROM or RAM block segment
    /// </summary>
    public sealed class MemorySegment : ICloneable, IDisposable
    {
        private Int64 _address;
        private Int32 _size;
        private Boolean _isInitialized;
        private IntPtr _bytes;
        private MEMORYPRG_TYPE _prgType;
        private IDataFile _file;
        private Int64 _binFileOffset;

        #region Constructors

        /// <summary>Constructor for creating memory segment from an actual memory location</summary>
        internal MemorySegment(Int64 address, Int32 size, IntPtr data, bool isInitialized)
        {
            Address = address;
            Size = size;
            // The bytes are copied into a buffer this segment owns; the caller keeps ownership of
            // data.
            _bytes = Marshal.AllocHGlobal(Size);
            Extensions.copyMemory(_bytes, data, (uint)size);
            IsInitialized = isInitialized;
        }

        /// <summary>Constructor for creating memory segment when reading data from BIN file</summary>
        internal MemorySegment(IDataFile dataFile, Int64 address, ref List<byte> data)
        {
            PrgType = MEMORYPRG_TYPE.DATA;
            DataFile = dataFile;
            Address = address;
            Size = data.Count;
            _bytes = Marshal.AllocHGlobal(Size);
            IsInitialized = true;
            // For an empty list the buffer is allocated but nothing is copied.
            if (Size > 0)
                Marshal.Copy(data.ToArray(), 0, _bytes, Size);
            // The caller's list is emptied once its bytes are copied in.
            data.Clear();
        }

        public MemorySegment(Int64 address, uint size, MEMORYPRG_TYPE prgType)
        {
            Address = address;
            PrgType = prgType;
            Size = (int)size;
            _bytes = Marshal.AllocHGlobal(Size);
            // New segments start filled with 0xFF and stay uninitialized until data is written.
            setDataBytes(0xFF);
        }

        #endregion

        #region Properties

        /// <summary>Segment address</summary>
        public Int64 Address
        {
            get { return _address; }
            set { _address = value; }
        }
        /// <summary>Segment size</summary>
        public int Size
        {
            get { return _size; }
            private set { _size = value; }
        }
        /// <summary>Segment initialization state, false == uninitialized mem</summary>
        public Boolean IsInitialized
        {
            get { return _isInitialized; }
            internal set { _isInitialized = value; }
        }
        /// <summary>Data buffer holding segment data</summary>
        public IntPtr Data
        {
            get { return _bytes; }
            private set { _bytes = value; }
        }
        /// <summary>Segment PRG type</summary>
        public MEMORYPRG_TYPE PrgType
        {
            get { return _prgType; }
            private set { _prgType = value; }
        }
        /// <summary>The segment's data file</summary>
        public IDataFile DataFile
        {
            get { return _file; }
            set { _file = value; }
        }
        /// <summary>Is this segment a data segment</summary>
        public bool IsDataSegment
        {
            get
            {
                switch (PrgType)
                {
                    // UNKNOWN counts as a data segment; a type not listed here throws.
                    case MEMORYPRG_TYPE.UNKNOWN:
                    case MEMORYPRG_TYPE.DATA:
                    case MEMORYPRG_TYPE.OFFLINE_DATA:
                    case MEMORYPRG_TYPE.VARIABLES:
                    case MEMORYPRG_TYPE.SERAM:
                    case MEMORYPRG_TYPE.CALIBRATION_VARIABLES:
                        return true;
                    case MEMORYPRG_TYPE.CODE:
                    case MEMORYPRG_TYPE.RESERVED:
                    case MEMORYPRG_TYPE.EXCLUDE_FROM_FLASH:
                        return false;
                    default:
                        throw new NotSupportedException(PrgType.ToString());
                }
            }
        }
        /// <summary>Offset of data in BIN file</summary>
        public Int64 BinFileOffset
        {
            get { return _binFileOffset; }
            set { _binFileOffset = value; }
        }
        #endregion

        #region Methods
        
        /// <summary>Gets bytes at specified address</summary>
        /// <param name="address">Address of data (must be located within memory segment)</param>
        /// <param name="len">Number of bytes to copy from memory segment</param>
        /// <returns>Size bytes of data</returns>
        public byte[] getDataBytes(Int64 address, uint len)
        {
            // Inclusive last address of the request; reading 4 bytes at 0x1000 gives 0x1003, which
            // must lie below Address + Size.
            Int64 addrEnd = address + len - 1;
            if (address < Address || addrEnd >= Address + Size)
                throw new ArgumentOutOfRangeException("address", "address not within memory segment");
            byte[] res = new byte[len];
            int localAddr = (int)(address - Address);
            Marshal.Copy(IntPtr.Add(_bytes, localAddr), res, 0, res.Length);
            return res;
        }

        /// <summary>Fills memory segment with the specified value</summary>
        public void setDataBytes(byte value)
        {
            _bytes.fillMemory(Size, value);
        }

        /// <summary>
        /// Replaces memory at the specified address with the specified set of bytes.
        /// Note that it does not change the memory size of the memory segment; only
        /// the specified bytes within the segment are replaced.
        /// </summary>
        public void setDataBytes(byte[] data, uint address = 0)
        {
            // An address of 0 is taken as offset 0, not as an absolute address; any other value is
            // turned into an offset from the segment start.
            Int64 offset = address > 0 ? address - Address : address;
            setDataBytes((int)offset, data);
        }

        /// <summary>
        /// Replaces memory at the specified address with the specified set of bytes.
        /// Note that it does not change the memory size of the memory segment; only
        /// the specified bytes within the segment are replaced.
        /// </summary>
        public void setDataBytes(int offset, byte[] data)
        {
            if (data == null)
                throw new ArgumentException("may not be null", "data");
            IsInitialized = true;
            // Data running past the end of the segment is cut off and the segment size stays
            // unchanged.
            int len = Math.Min(data.Length, Size - offset);
            Marshal.Copy(data, 0, IntPtr.Add(_bytes, offset), len);
            // Writing through this overload marks the owning file as changed.
            if (DataFile != null)
                DataFile.IsDirty = true;
        }

        /// <summary>Sets block at specified address</summary>
        public void setDataBytes(IntPtr data, int size)
        {
            if (data == IntPtr.Zero)
                throw new ArgumentException("may not be null", "data");
            IsInitialized = true;
            // Copies to the start of the segment, never more than Size bytes.
            int len = Math.Min(size, Size);
            _bytes.copyMemory(data, (uint)len);
        }

        /// <summary>Do the preceeding data match the string?</summary>
        internal Boolean checkString(UInt32 addr, string str)
        {
            // An empty or null string always matches.
            if (string.IsNullOrEmpty(str))
                return true;
            // Uninitialized memory never matches.
            if (!IsInitialized)
                return false;
            if ((Int64)addr + str.Length > Address + Size)
                return false;
            try
            {
                byte[] b = getDataBytes(addr, (uint)str.Length);
                return str == Encoding.ASCII.GetString(b, 0, b.Length);
            }
            catch (ArgumentOutOfRangeException)
            {
                return false;
            }
        }

        public Boolean isMemoryIn(Int64 address, int len)
        {
            Int64 endAddress = Address + Size;
            // A start inside the segment is enough, whatever the length.
            if (address >= Address && address < endAddress)
                return true;
            // An address of UInt32.MaxValue is checked on its own, with len ignored; otherwise the
            // end one past the request must lie above the segment start and not beyond its end.
            Int64 endAddressOffs = address == UInt32.MaxValue ? UInt32.MaxValue : address + len;
            return endAddressOffs > Address && endAddressOffs <= endAddress;
        }

        public double getUsageInPercent(MemoryRangeList ranges)
        {
            // An empty segment reports 0 rather than dividing by zero.
            if (Size == 0)
                return 0;
            long btMem = getUsedBytes(ranges);
            // 512 used bytes in a 2048-byte segment give 25.0.
            return (btMem * 100.0) / Size;
        }

        public long getUsedBytes(MemoryRangeList ranges)
        {
            long btMem = 0;
            long mmStartAddress = Address;
            long mmEndAddress = Address + Size;
            for (int i = 0; i < ranges.Count; i++)
            {
                MemoryRange memRange = ranges[i];
                // Both ends are compared inclusively, so a range that only touches the segment
                // edge adds zero bytes.
                if (memRange.Start <= (ulong)mmEndAddress && memRange.Next >= (ulong)mmStartAddress)
                {
                    if (memRange.Start < (ulong)mmStartAddress)
                        btMem += Math.Min((long)memRange.Next, mmEndAddress) - mmStartAddress;
                    else if (memRange.Next > (ulong)mmEndAddress)
                        btMem += mmEndAddress - (long)memRange.Start;
                    else
                        btMem += (long)(memRange.Next - memRange.Start);
                }
            }
            return btMem;
        }

        public override string ToString()
        {
            // The CRC is computed only over initialized data; otherwise 0 is shown.
            return string.Format(Properties.Resources.strMemorySegmentDesc, PrgType, Address, Size,
                IsInitialized ? bravelia.ASAP2.Helpers.Checksum.CRC32(_bytes, 0, Size) : 0,
                IsInitialized ? "initialized" : "not initialized",
                DataFile != null && DataFile.IsDirty ? "changed" : "unchanged");
        }

        #endregion

        public object Clone()
        {
            // The new buffer gets its own copy of the bytes, so disposing either segment leaves
            // the other's data in place.
            return new MemorySegment(Address, Size, Data, IsInitialized) { DataFile = DataFile, PrgType = PrgType, BinFileOffset = BinFileOffset };
        }

        #region IDisposable

        public void Dispose()
        {
            freeData();
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Frees the unmanaged buffer when Dispose was never called.
        /// </summary>
        ~MemorySegment()
        {
            freeData();
        }

        private void freeData()
        {
            if (_bytes != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(_bytes);
                // Clearing the pointer makes a second call do nothing.
                _bytes = IntPtr.Zero;
            }
        }

        #endregion
    }

    /// <summary>
    /// A list of memory segments in an ECU memory file corresponds to a
    /// collection of one or more loaded ROM or RAM block segments.
    /// </summary>
    public sealed class MemorySegmentList : List<MemorySegment>, ICloneable
    {
        public MemorySegmentList()
        {
        }

        public MemorySegmentList(IEnumerable<MemorySegment> list)
        {
            AddRange(list);
            // DATA segments come first, and each group is ordered by address.
            this.Sort(sortDataSegsToFront);
        }

        /// <summary>Locates a MemSegment in a memory collection addressed by <paramref name="address"/>.</summary>
        public MemorySegment findMemSeg(uint address, int len)
        {
            // Searches from the end, so when several segments hold the address the last one in
            // list order is returned.
            for (int i = Count - 1; i >= 0; i--)
            {
                MemorySegment ms = this[i];
                if (ms.isMemoryIn(address, len))
                    return ms;
            }
            return null;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat(Properties.Resources.strMemorySegmentCount, Count);
            for (int i = 0; i < Count; i++)
                sb.Append(string.Format("{0}\n", this[i]));
            // Drops the newline after the last segment.
            sb.Remove(sb.Length - 1, 1);
            return sb.ToString();
        }

        public static int sortDataSegsToFront(MemorySegment seg1, MemorySegment seg2)
        {
            if (seg1 == seg2)
                return 0;
            // Only DATA is pulled forward; other differing types are ordered by address alone.
            if (seg1.PrgType != seg2.PrgType)
            {
                if (seg1.PrgType == MEMORYPRG_TYPE.DATA)
                    return -1;
                if (seg2.PrgType == MEMORYPRG_TYPE.DATA)
                    return 1;
            }
            return compareByAddress(seg1, seg2);
        }

        internal static int compareByAddress(MemorySegment seg1, MemorySegment seg2)
        {
            return seg1.Address.CompareTo(seg2.Address);
        }

        public object Clone()
        {
            List<MemorySegment> ms = new List<MemorySegment>();
            for (int i = 0; i < Count; i++)
                ms.Add((MemorySegment)this[i].Clone());
            // The clone goes through the sorting constructor, so it is ordered by DATA first and
            // then address, whatever the source order.
            return new MemorySegmentList(ms);
        }
    }
}
