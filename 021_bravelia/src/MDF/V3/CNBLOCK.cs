/*
 * Represents one MDF version 3 channel block. It parses the channel's fixed fields from a
 * BinaryReader, follows the links to its conversion, extension, dependency and text blocks, and
 * writes all of it back out through writeBlock. The reading constructor needs the stream at the
 * block start, and it needs the file's byte order to resolve legacy type codes. The second
 * constructor builds a channel in memory for writing. On write, child blocks go after a reserved
 * gap and their offsets are patched into the fixed part afterwards, so the link fields only hold
 * valid offsets after writeBlock has run.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    public sealed class CNBLOCK : BLOCKBASE, ICNBLOCK, IMDFComment
    {
        #region fields

        /// <summary>
        /// Link fields hold absolute file offsets of related blocks, and zero means no block. They
        /// are set from the file when reading and recomputed by writeBlock just before being
        /// written.
        /// </summary>
        [Browsable(false)]
        internal uint _nextBlockLink;
        [Browsable(false)]
        private uint _ccBlockLink;
        [Browsable(false)]
        private uint _ceBlockLink;
        [Browsable(false)]
        private uint _cdBlockLink;
        [Browsable(false)]
        private uint _longNameBlkLink;
        [Browsable(false)]
        private uint _displayNameBlkLink;
        [Browsable(false)]
        private uint _commentBlkLink;
        private string _name;
        private readonly string _description;
        /// <summary>
        /// _bitOffset and _additionalOffset together locate the channel within a record. The
        /// writing constructor keeps _bitOffset below 8 and moves whole bytes into
        /// _additionalOffset.
        /// </summary>
        private ushort _bitOffset;
        private uint _noOfBits;
        private readonly SignalType _signalType;
        private readonly ChannelType _channelType;
        private uint _additionalOffset;
        /// <summary>
        /// NaN in either raw limit means no raw range is known, and writeBlock then writes the
        /// range-valid flag as 0.
        /// </summary>
        private double _minRaw = Double.NaN;
        private double _maxRaw = Double.NaN;
        /// <summary>
        /// Exposed as Rate and written back unchanged after the raw limits.
        /// </summary>
        private double _timeResolution;
        private string _comment = string.Empty;
        private string _longName = string.Empty;
        private string _displayName = string.Empty;
        private readonly ICGBLOCK _cgBlock;
        private readonly ICCBLOCK _ccBlock;
        private readonly IMDFBlock _ceBlock;
        private readonly IMDFBlock _cdBlock;
        private readonly IList<ICNBLOCK> _cnBlocks;
        private ulong _bitmaskCache;

        #endregion

        #region ctor

        /// <summary>
        /// Reads CNBLOCK from file
        /// </summary>
        /// <param name="br"></param>
        /// <param name="byteOrder"></param>
        internal CNBLOCK(ICGBLOCK cgBlock, BinaryReader br, BYTEORDER_TYPE byteOrder)
            : base()
        {
            // The parent channel group is kept for navigation and for the record size lookup in
            // getReadPosition.
            _cgBlock = cgBlock;
            // Start offset of the block, used below to tell how many bytes of it have been
            // consumed so far.
            long p = br.BaseStream.Position;

            // Reads the common block header first. The fixed fields that follow are read strictly
            // in file order, so this sequence must not be reordered.
            readData(br);

            _nextBlockLink = br.ReadUInt32();
            _ccBlockLink = br.ReadUInt32();

            _ceBlockLink = br.ReadUInt32();
            _cdBlockLink = br.ReadUInt32();
            _commentBlkLink = br.ReadUInt32();

            // Channel type code: 0 is a data channel and 1 is the master channel.
            ushort ach = br.ReadUInt16();
            switch (ach)
            {
                case 0:
                    _channelType = ChannelType.Data;
                    break;
                case 1:
                    _channelType = ChannelType.Master;
                    break;
            }
            // Name and description are fixed-width fields of 32 and 128 bytes, turned into strings
            // by the Validator helper.
            byte[] bName = new byte[32];
            br.Read(bName, 0, bName.Length);
            _name = Validator.convertByteArray2Str(bName);

            byte[] bComment = new byte[128];
            br.Read(bComment, 0, bComment.Length);
            _description = Validator.convertByteArray2Str(bComment);

            ushort ab = br.ReadUInt16();                    //bit offset
            _bitOffset = ab;

            // The bit count is only 16 bits wide on disk, although the field is 32-bit.
            _noOfBits = br.ReadUInt16();
            // The file's byte order matters here only for legacy codes that carry no byte order of
            // their own.
            _signalType = SignalTypeFromUShort((SIGNAL_DATA_TYPE)br.ReadUInt16(), byteOrder);

            // Range-valid flag. When it is non-zero the two raw limits follow. Otherwise they stay
            // NaN and their 16 bytes are skipped, so the time resolution is still read at the
            // right offset.
            if (br.ReadUInt16() > 0)
            {
                _minRaw = br.ReadDouble();
                _maxRaw = br.ReadDouble();
            }
            else
            {
                br.BaseStream.Position += 16;     //  skip range raw values
            }

            _timeResolution = br.ReadDouble();

            // Block information for various enhancements
            if (br.BaseStream.Position - p < BlockSize) { _longNameBlkLink = br.ReadUInt32(); }
            if (br.BaseStream.Position - p < BlockSize) { _displayNameBlkLink = br.ReadUInt32(); }
            if (br.BaseStream.Position - p < BlockSize) { _additionalOffset = br.ReadUInt16(); }

            // Child blocks are read by seeking to their absolute offsets, so after construction
            // the stream is no longer at the end of this block and callers must reposition it.
            if (_ccBlockLink > 0)
            {
                br.BaseStream.Position = _ccBlockLink;
                _ccBlock = new CCBLOCK(br);
            }

            if (_ceBlockLink > 0)
            {
                br.BaseStream.Position = _ceBlockLink;
                _ceBlock = new CEBLOCK(br);
            }

            if (_cdBlockLink > 0)
            {
                br.BaseStream.Position = _cdBlockLink;
                _cdBlock = new CDBLOCK(br);
            }

            // All three texts are read through their links and assigned through the public
            // setters.
            Comment = new TXBLOCK(br, _commentBlkLink).Text;
            LongName = new TXBLOCK(br, _longNameBlkLink).Text;
            DisplayName = new TXBLOCK(br, _displayNameBlkLink).Text;
        }

        internal CNBLOCK(SignalType signalType, ChannelType channelType, string name, string description,
            uint bitOffset, uint addOffset, uint noOfBits, ICCBLOCK ccBlock,
            string comment = "", string longName = "", string displayName = "")
            : base("CN", 228)
        {
            _signalType = signalType;
            switch (channelType)
            {
                case ChannelType.Data:
                case ChannelType.Master:
                    _channelType = channelType;
                    _name = name;
                    _description = description;

                    _noOfBits = noOfBits;
                    // Whole bytes of the bit offset move into the byte offset. For example,
                    // bitOffset 19 with addOffset 2 gives AddOffset 2 + 19/8 = 4 and BitOffset 19
                    // % 8 = 3.
                    _additionalOffset = (ushort)(addOffset + bitOffset / 8);
                    _bitOffset = (ushort)(bitOffset % 8);


                    _ccBlock = ccBlock;
                    _comment = comment;
                    _longName = longName;
                    _displayName = displayName;

                    break;
                // Any channel type other than Data or Master is rejected before a channel is
                // built.
                default:
                    throw new NotSupportedException(string.Format("{0} is not supported for MDFv3", channelType));
            }
        }

        #endregion

        #region properties

        /// <summary>
        /// Signal name as ASAM-MCD2 identifier string
        /// </summary>
        [Category("Data")]
        public override string Name
        {
            get { return _name; }
            protected set { _name = value; }
        }

        [Category("Data")]
        public string Unit
        {
            // Unit, Min and Max come from the attached conversion block. They fall back to an
            // empty string or NaN when the channel has none.
            get { return CCBlock == null ? string.Empty : ((CCBLOCK)CCBlock).Unit; }
        }

        /// <summary>
        /// Consists short description text of signal.
        /// </summary>
        [Category("Data")]
        public string Description { get { return _description; } }

        /// <summary>
        /// Bit offset(0-63)
        /// </summary>
        [Category("Data")]
        [DisplayName("Bit offset")]
        public UInt16 BitOffset
        {
            get { return _bitOffset; }
            internal set { _bitOffset = value; }
        }

        /// <summary>
        /// Number of bits (range depends on SignalType)
        /// </summary>
        [DisplayName("Number of Bits")]
        [Category("Data")]
        [ReadOnly(true)]
        public UInt32 NoOfBits
        {
            get { return _noOfBits; }
            set { _noOfBits = value; }
        }

        /// <summary>
        /// Type of channel (MDF 3 only Data and Master)
        /// </summary>
        [DisplayName("Type")]
        [Category("Data")]
        public ChannelType ChannelType { get { return _channelType; } }

        /// <summary>
        /// Sync type is always time in MDF3
        /// </summary>
        [Browsable(false)]
        public SyncType SyncType { get { return SyncType.Time; } }

        /// <summary>
        /// Signal type
        /// </summary>
        [Category("Data")]
        [DisplayName("Signal type")]
        public SignalType SignalType { get { return _signalType; } }

        /// <summary>
        /// Additional bytes(for example padding) from the beginning of the channel
        /// </summary>
        [Category("Data")]
        [DisplayName("Additional byte offset")]
        public UInt32 AddOffset
        {
            get { return _additionalOffset; }
            internal set { _additionalOffset = value; }
        }

        /// <summary>
        /// Raw value minimum
        /// </summary>
        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double MinRaw
        {
            get { return _minRaw; }
            set { _minRaw = value; }
        }

        /// <summary>
        /// Raw value maximum
        /// </summary>
        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double MaxRaw
        {
            get { return _maxRaw; }
            set { _maxRaw = value; }
        }

        /// <summary>
        /// Physical value minimum
        /// </summary>
        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double Min { get { return CCBlock == null ? Double.NaN : ((CCBLOCK)CCBlock).Min; } }

        /// <summary>
        /// Physical value maximum
        /// </summary>
        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double Max { get { return CCBlock == null ? Double.NaN : ((CCBLOCK)CCBlock).Max; } }

        /// <summary>
        /// The extended limits repeat the physical limits, since this block keeps no separate
        /// extended range.
        /// </summary>
        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double MinEx { get { return Min; } }

        [Category("Data.Limit")]
        [DefaultValue(double.NaN)]
        [ReadOnly(true)]
        public double MaxEx { get { return Max; } }

        /// <summary>
        /// Mean(=mean value of time resolution)
        /// </summary>
        [Category("Data")]
        [DefaultValue(0.0)]
        [ReadOnly(true)]
        public double Rate
        {
            get { return _timeResolution; }
            set { _timeResolution = value; }
        }

        /// <summary>
        /// comment
        /// </summary>
        [Category("Data")]
        public string Comment
        {
            get { return _comment; }
            set { _comment = value; }
        }

        [Category("Data")]
        [DisplayName("Long name")]
        public string LongName
        {
            get { return _longName; }
            set { _longName = value; }
        }

        [Category("Data")]
        [DisplayName("Display name")]
        public string DisplayName
        {
            get { return _displayName; }
            set { _displayName = value; }
        }

        [Category("Navigation")]
        public ICGBLOCK CGBlock { get => _cgBlock; }


        [Category("Data.Link")]
        public ICCBLOCK CCBlock { get => _ccBlock; }

        [Category("Data.Link")]
        public IMDFBlock CEBlock { get => _ceBlock; }

        [Category("Data.Link")]
        public IMDFBlock CDBlock { get => _cdBlock; }

        [Category("Data.Link")]
        public IList<ICNBLOCK> CNBlocks { get => _cnBlocks; }

        [Browsable(false)]
        public ulong BitmaskCache { get => _bitmaskCache; set => _bitmaskCache = value; }
        #endregion

        #region methods

        /// <summary>
        /// Reserves BlockSize bytes for the fixed part and writes the text, conversion, extension
        /// and dependency blocks after that gap. It then seeks back and writes the fixed fields
        /// with the now-known offsets. Returns this block's start offset for use as a link, and
        /// leaves the stream after the last child so the next block can follow.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long currentPos = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;

            // Block information for various enhancements
            _longNameBlkLink = string.IsNullOrEmpty(LongName) ? 0 : (uint)new TXBLOCK(LongName).writeBlock(bw);
            _displayNameBlkLink = string.IsNullOrEmpty(DisplayName) ? 0 : (uint)new TXBLOCK(DisplayName).writeBlock(bw);
            _commentBlkLink = string.IsNullOrEmpty(Comment) ? 0 : (uint)new TXBLOCK(Comment).writeBlock(bw);

            if (CCBlock != null)
            {
                _ccBlockLink = (uint)CCBlock.writeBlock(bw);
            }

            if (CEBlock != null) { _ceBlockLink = (uint)CEBlock.writeBlock(bw); }
            if (CDBlock != null) { _cdBlockLink = (uint)CDBlock.writeBlock(bw); }

            // End of this channel's children. Writing resumes here once the fixed part is filled
            // in.
            long currentPos2 = bw.BaseStream.Position;
            // The next channel is expected right after this block's children. The last channel
            // links to nothing.
            _nextBlockLink = isLast ? 0 : (uint)currentPos2;

            bw.BaseStream.Position = currentPos;
            base.writeBlock(bw);

            bw.Write(_nextBlockLink);
            bw.Write(_ccBlockLink);
            bw.Write(_ceBlockLink);
            bw.Write(_cdBlockLink);
            bw.Write(_commentBlkLink);
            // Inverse of the reading constructor's code: 1 for master, 0 for data.
            bw.Write((ushort)(ChannelType == ChannelType.Master ? 1 : 0));
            byte[] data;
            Validator.convertStr2ByteArray(out data, 32, Name, true);
            bw.Write(data);
            Validator.convertStr2ByteArray(out data, 128, Description, true);
            bw.Write(data);

            bw.Write(BitOffset);
            // NoOfBits is narrowed to 16 bits to match the on-disk field.
            bw.Write((ushort)NoOfBits);
            bw.Write(convertToSignalDataType(SignalType, NoOfBits));
            // The raw limits are written even when the flag is 0, which keeps the fixed layout
            // that the reader skips over.
            bw.Write((ushort)((double.IsNaN(MinRaw) || double.IsNaN(MaxRaw)) ? 0 : 1));
            bw.Write(MinRaw);
            bw.Write(MaxRaw);
            bw.Write(Rate);
            bw.Write(_longNameBlkLink);
            bw.Write(_displayNameBlkLink);
            // AddOffset is narrowed to 16 bits, matching the ReadUInt16 used when reading.
            bw.Write((ushort)AddOffset);

            bw.BaseStream.Position = currentPos2;
            return currentPos;
        }

        /// <summary>
        /// Computes a record's byte position within the data as record index times the channel
        /// group's record size, plus one when an 8-bit record ID precedes each record. With a
        /// record size of 10 and index 3 that is 30, or 31 with a leading ID. It can be called only
        /// through the ICNBLOCK interface.
        /// </summary>
        long ICNBLOCK.getReadPosition(long recordIndex)
        {
            long pos = recordIndex * CGBlock.getRecordSize();
            switch (CGBlock.DGBlock.RecordIDType)
            {
                case RecordIDType.Before8Bit:
                case RecordIDType.BeforeAndAfter8Bit:
                    pos++;
                    break;
            }

            return pos;
        }

        /// <summary>
        /// Maps a SignalType to the on-disk type code. Floats choose single or double precision
        /// from the bit count, so FLOAT_LE with 32 bits writes 15 and with 64 bits writes 16. Types
        /// not listed throw NotSupportedException.
        /// </summary>
        static UInt16 convertToSignalDataType(SignalType signalType, uint noOfBits)
        {
            int type;
            switch (signalType)
            {
                case SignalType.BYTE_ARRAY:
                    type = (int)SIGNAL_DATA_TYPE.BYTE_ARRAY;
                    break;
                case SignalType.STRING:
                    type = (int)SIGNAL_DATA_TYPE.STRING;
                    break;
                case SignalType.UINT_BE:
                    type = (int)SIGNAL_DATA_TYPE.UINT_BigEndian;
                    break;
                case SignalType.UINT_LE:
                    type = (int)SIGNAL_DATA_TYPE.UINT_LittleEndian;
                    break;
                case SignalType.SINT_BE:
                    type = (int)SIGNAL_DATA_TYPE.SINT_BigEndian;
                    break;
                case SignalType.SINT_LE:
                    type = (int)SIGNAL_DATA_TYPE.SINT_LittleEndian;
                    break;
                case SignalType.FLOAT_BE:
                    type = noOfBits < 64 ? (int)SIGNAL_DATA_TYPE.FLOAT_BigEndian : (int)SIGNAL_DATA_TYPE.DOUBLE_BigEndian;
                    break;
                case SignalType.FLOAT_LE:
                    type = noOfBits < 64 ? (int)SIGNAL_DATA_TYPE.FLOAT_LittleEndian : (int)SIGNAL_DATA_TYPE.DOUBLE_LittleEndian;
                    break;
                default:
                    throw new NotSupportedException(signalType.ToString());
            }

            return (ushort)type;
        }

        /// <summary>
        /// Inverse mapping used when reading. Float and double codes collapse into one FLOAT type,
        /// so only the bit count tells them apart afterwards. Codes 0 to 3 have no byte order and
        /// take the file's. The F, G and D float codes and unknown values throw
        /// NotSupportedException.
        /// </summary>
        static SignalType SignalTypeFromUShort(SIGNAL_DATA_TYPE value, BYTEORDER_TYPE byteOrder)
        {
            switch (value)
            {
                case SIGNAL_DATA_TYPE.UINT_BigEndian: return SignalType.UINT_BE;
                case SIGNAL_DATA_TYPE.UINT_LittleEndian: return SignalType.UINT_LE;
                case SIGNAL_DATA_TYPE.SINT_BigEndian: return SignalType.SINT_BE;
                case SIGNAL_DATA_TYPE.SINT_LittleEndian: return SignalType.SINT_LE;
                case SIGNAL_DATA_TYPE.FLOAT_BigEndian:
                case SIGNAL_DATA_TYPE.DOUBLE_BigEndian: return SignalType.FLOAT_BE;
                case SIGNAL_DATA_TYPE.FLOAT_LittleEndian:
                case SIGNAL_DATA_TYPE.DOUBLE_LittleEndian: return SignalType.FLOAT_LE;
                case SIGNAL_DATA_TYPE.STRING: return SignalType.STRING;
                case SIGNAL_DATA_TYPE.BYTE_ARRAY: return SignalType.BYTE_ARRAY;
                // if compatibility to MDF-2, only for historic reasons, not in MDF spec
                case SIGNAL_DATA_TYPE.UINT:
                    if (byteOrder == BYTEORDER_TYPE.LittleEndian) return SignalType.UINT_LE;
                    return SignalType.UINT_BE;
                case SIGNAL_DATA_TYPE.SINT:
                    if (byteOrder == BYTEORDER_TYPE.LittleEndian) return SignalType.SINT_LE;
                    return SignalType.SINT_BE;
                case SIGNAL_DATA_TYPE.FLOAT:
                case SIGNAL_DATA_TYPE.DOUBLE:
                    if (byteOrder == BYTEORDER_TYPE.LittleEndian) return SignalType.FLOAT_LE;
                    return SignalType.FLOAT_BE;
                default:
                    throw new NotSupportedException(value.ToString());
            }
        }


        #endregion

        /// <summary>
        /// On-disk numeric signal type codes. They are written and read as raw numbers, so each
        /// value must stay exactly as listed.
        /// </summary>
        private enum SIGNAL_DATA_TYPE : int
        {
            UINT = 0,
            SINT = 1,
            FLOAT = 2,
            DOUBLE = 3,
            F_FLOAT = 4,
            G_FLOAT = 5,
            D_FLOAT = 6,
            STRING = 7,
            BYTE_ARRAY = 8,
            UINT_BigEndian = 9,
            SINT_BigEndian = 10,
            FLOAT_BigEndian = 11,
            DOUBLE_BigEndian = 12,
            UINT_LittleEndian = 13,
            SINT_LittleEndian = 14,
            FLOAT_LittleEndian = 15,
            DOUBLE_LittleEndian = 16,
        }
    }
}
