/*
 * Reads and writes MDF version 3 binary blocks. IDBLOCK parses the fixed identification header,
 * and BLOCKBASE reads and writes the two-byte id and ushort size header that the other blocks
 * share. Each subclass sets BlockSize before calling base.writeBlock, so the header carries the
 * final size, and each returns the stream position where its block began. TXBLOCK seeks to a link,
 * reads its text and then restores the reader's position. CEBLOCK carries one of two payloads
 * chosen by ExtensionType, and CDBLOCK keeps dependency link triples and drops any that cannot be
 * resolved against a map of block positions.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.IO;
using System.Text;
using bravelia.Helpers;
using static bravelia.Helpers.Tools;

namespace bravelia.MDF.V3 {

    public sealed class IDBLOCK : IIDBLOCK {

        /// <summary>
        /// Builds a header for writing. The file and format id strings are set here, while the byte
        /// order and both flag fields keep their default enum values.
        /// </summary>
        public IDBLOCK(string programID, ushort codePage, ushort version = 330, FPFormatType fpFormat = FPFormatType.IEEE_754) {
            _fileId = "MDF     ";
            _formatId = "3.30    ";
            _programId = programID;
            _fpFormat = fpFormat;
            _codePage = codePage;
            _version = version;
        }

        /// <summary>
        /// Reads the fields in file order: three 8-byte strings, then four ushorts, then 28
        /// reserved bytes and two flag words, which gives 24 + 8 + 28 + 4 = 64 bytes, the same as
        /// BlockSize.
        /// </summary>
        internal IDBLOCK(BinaryReader br) {
            byte[] val = new byte[8];
            br.Read(val, 0, val.Length);
            _fileId = MyString(val);
            br.Read(val, 0, val.Length);
            _formatId = MyString(val);
            br.Read(val, 0, val.Length);
            _programId = MyString(val);
            // Any non-zero value is taken as big endian; only zero means little endian.
            _byteOrder = br.ReadUInt16() > 0 ? BYTEORDER_TYPE.BigEndian : BYTEORDER_TYPE.LittleEndian;
            _fpFormat = (FPFormatType)br.ReadUInt16();
            _version = br.ReadUInt16();
            _codePage = br.ReadUInt16();
            // Seven uint reads skip the 28 reserved bytes so that the flag words are read from
            // their proper offsets.
            for (int i = 0; i < 7; i++) {
                br.ReadUInt32(); // Reserved
            }
            _unfFlags = (UnfinalizedFlagsType)br.ReadUInt16();
            _custFlags = (CustomFlagsType)br.ReadUInt16();
        }

        readonly string _fileId;

        readonly string _formatId;

        readonly string _programId;

        readonly ushort _version;

        readonly ushort _codePage;

        readonly BYTEORDER_TYPE _byteOrder;

        readonly FPFormatType _fpFormat;

        readonly UnfinalizedFlagsType _unfFlags;

        readonly CustomFlagsType _custFlags;

        [TypeConverter(typeof(TCByteOrder))]
        [Category("Data")]
        public BYTEORDER_TYPE ByteOrder => _byteOrder;

        [Category("Data")]
        [DefaultValue(FPFormatType.IEEE_754)]
        [DisplayName("Floating point format")]
        public FPFormatType FPFormat => _fpFormat;

        [Category("Data")]
        [DisplayName("Code page")]
        public ushort CodePage => _codePage;

        [Browsable(false)]
        public IMDFBlock Parent => null;

        [Browsable(false)]
        public MDFType Type => MDFType.V3;

        /// <summary>
        /// Fixed at the 64 bytes consumed by the reading constructor.
        /// </summary>
        [Browsable(false)]
        public long BlockSize => 64;

        [Category("Data")]
        public string FileID { get => _fileId; }

        [Category("Data")]
        public string FormatId { get => _formatId; }

        [Category("Data")]
        public string ProgramId { get => _programId; }

        [Category("Data")]
        public ushort Version { get => _version; }

        [Category("Data")]
        public UnfinalizedFlagsType UnfinalizedFlags { get => _unfFlags; }

        [Category("Data")]
        public CustomFlagsType CustomFlags { get => _custFlags; }

        [Browsable(false)]
        public string Name => "ID";

        [Browsable(false)]
        public object Tag { get; set; }

        /// <summary>
        /// Writes three 8-byte strings, four ushorts and 32 zero bytes, 64 bytes in all. The two
        /// flag words read by the reading constructor fall inside those zeros, and the method
        /// returns 0 instead of the stream position.
        /// </summary>
        public long writeBlock(BinaryWriter bw, bool isLast = true) {
            Tools.MyString(out byte[] tmp, 8, FileID, false); bw.Write(tmp);
            Tools.MyString(out tmp, 8, FormatId, false); bw.Write(tmp);
            Tools.MyString(out tmp, 8, ProgramId, false); bw.Write(tmp);
            // Always written as zero whatever ByteOrder holds, so written files are marked little
            // endian.
            bw.Write((ushort)0);  // byteOrder
            bw.Write((ushort)FPFormat);
            bw.Write(Version);
            bw.Write(CodePage);
            for (int i = 0; i < 4; i++) {
                bw.Write(0UL);    // reserved
            }
            return 0L;
        }
    }

    /// <summary>
    /// Holds the 4-byte header common to the blocks below: a 2-character id followed by a ushort
    /// size that includes those 4 bytes.
    /// </summary>
    public class BLOCKBASE : IMDFBlock {

        protected internal BLOCKBASE() { }

        /// <summary>
        /// The size is truncated to ushort here, to match the field width written by writeBlock.
        /// </summary>
        protected internal BLOCKBASE(string id, int blockSize) {
            Id = id;
            BlockSize = (ushort)blockSize;
        }

        [Browsable(false)]
        public IMDFBlock Parent { get; protected internal set; }

        /// <summary>
        /// Defaults to the block id; the setter discards whatever is assigned, and subclasses
        /// override the getter instead.
        /// </summary>
        [Browsable(false)]
        public virtual string Name { get => Id; protected set { } }

        [Browsable(false)]
        public long BlockSize { get; protected set; }

        [Browsable(false)]
        public string Id { get; private set; }

        [Browsable(false)]
        public object Tag { get; set; }

        /// <summary>
        /// The caller must place the stream at the start of the block; this consumes exactly 4
        /// bytes.
        /// </summary>
        protected void readData(BinaryReader br) {
            Id = Encoding.ASCII.GetString(br.ReadBytes(2));
            BlockSize = br.ReadUInt16();
        }

        /// <summary>
        /// Writes the header at the current position and returns that start position, so a caller
        /// can record it as a link. The id must encode to 2 ASCII bytes to match readData.
        /// </summary>
        public virtual long writeBlock(BinaryWriter bw, bool isLast = true) {
            long linkpos = bw.BaseStream.Position;
            bw.Write(Encoding.ASCII.GetBytes(Id));
            bw.Write((ushort)BlockSize);
            return linkpos;
        }

        public override string ToString() => Id;
    }

    public sealed partial class TXBLOCK : BLOCKBASE {

        /// <summary>
        /// A link of 0 means there is no text block, and Text stays empty. Otherwise the current
        /// position is saved, the block is read at the link, and the finally clause restores the
        /// position so the caller's sequential read carries on. Any read error is swallowed,
        /// leaving whatever text was set.
        /// </summary>
        internal TXBLOCK(BinaryReader br, uint link) {
            _text = string.Empty;
            if (link == 0) {
                return; // empty comment link
            }
            long pos = br.BaseStream.Position;
            try {
                br.BaseStream.Position = link;
                readData(br);
                // BlockSize counts the 4-byte header, so a size of 10 leaves 6 text bytes.
                int n = (int)(BlockSize - 4);
                if (n > 0) {
                    byte[] val = new byte[n];
                    br.Read(val, 0, n);
                    Text = MyString(val);
                }
            }
            catch {
                // text error, normally not existend
            }
            finally {
                br.BaseStream.Position = pos;
            }
        }

        private string _text;

        public string Text { get => _text; set => _text = value; }

        public override long writeBlock(BinaryWriter bw, bool isLast = true) {
            // Size is the header plus the encoded text plus one terminator. For "abc" in a
            // single-byte Encoding.Default this gives 4 + 3 + 1 = 8, and null or empty text gives
            // 5.
            BlockSize = 4 + (string.IsNullOrEmpty(Text) ? 0 : Encoding.Default.GetByteCount(Text)) + 1;
            long linkpos = base.writeBlock(bw);
            if (!string.IsNullOrEmpty(Text)) {
                bw.Write(Encoding.Default.GetBytes(Text));
            }
            // This is the terminator counted by the + 1 above.
            bw.Write('\0');
            return linkpos;
        }
    }

    public sealed class CEBLOCK : BLOCKBASE {

        #region SubTypes

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class DIMType {

            public DIMType(ushort module, uint address, string description, string ecuId) {
                Module = module;
                Address = address;
                Description = description;
                ECUId = ecuId;
            }

            private ushort _module;

            private uint _address;

            private string _description;

            private string _ecuId;

            public ushort Module {
                get { return _module; }
                set { _module = value; }
            }

            public uint Address {
                get { return _address; }
                set { _address = value; }
            }

            public string Description {
                get { return _description; }
                set { _description = value; }
            }


            public string ECUId {
                get { return _ecuId; }
                set { _ecuId = value; }
            }
        }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class VectorCANType {

            public VectorCANType(uint id, uint index, string message, string sender) {
                Id = id;
                Index = index;
                Message = message;
                Sender = sender;
            }

            private uint _id;

            private uint _index;

            private string _message;

            private string _sender;

            public uint Id {
                get { return _id; }
                set { _id = value; }
            }

            public uint Index {
                get { return _index; }
                set { _index = value; }
            }

            public string Message {
                get { return _message; }
                set { _message = value; }
            }

            public string Sender {
                get { return _sender; }
                set { _sender = value; }
            }
        }

        #endregion

        /// <summary>
        /// Reads the common header and the extension type word. Types other than DIM and VectorCAN
        /// read no payload and leave both DIM and VectorCAN null.
        /// </summary>
        internal CEBLOCK(BinaryReader br) {
            readData(br);
            _extension = (ExtensionType)br.ReadUInt16();
            switch (ExtensionType) {
                case ExtensionType.DIM:
                    ushort module = br.ReadUInt16();
                    uint address = br.ReadUInt32();
                    // The DIM payload is 2 + 4 + 80 + 32 = 118 bytes after the type word.
                    byte[] val = new byte[80];
                    br.Read(val, 0, val.Length);
                    byte[] desc = new byte[32];
                    br.Read(desc, 0, desc.Length);
                    DIM = new DIMType(module, address, MyString(val), MyString(desc));
                    break;
                case ExtensionType.VectorCAN:
                    uint id = br.ReadUInt32();
                    uint index = br.ReadUInt32();
                    // The VectorCAN payload is 4 + 4 + 36 + 36 = 80 bytes after the type word.
                    byte[] msg = new byte[36];
                    br.Read(msg, 0, msg.Length);
                    byte[] snder = new byte[36];
                    br.Read(snder, 0, snder.Length);
                    VectorCAN = new VectorCANType(id, index, MyString(msg), MyString(snder));
                    break;
            }
        }

        /// <summary>
        /// The size of 6 covers only the header and type word; writeBlock recomputes it from the
        /// payload.
        /// </summary>
        public CEBLOCK(DIMType dim)
            : base("CE", 6) {
            _extension = ExtensionType.DIM;
            DIM = dim;
        }

        public CEBLOCK(VectorCANType vectorCAN)
            : base("CE", 6) {
            _extension = ExtensionType.VectorCAN;
            VectorCAN = vectorCAN;
        }

        private readonly ExtensionType _extension;

        private DIMType _dimType;

        private VectorCANType _vectorCANType;

        [Category("Data")]
        public ExtensionType ExtensionType => _extension;

        [Category("Data")]
        public override string Name => ExtensionType.ToString();

        [Category("Data")]
        public DIMType DIM { get => _dimType; set => _dimType = value; }

        [Category("Data")]
        public VectorCANType VectorCAN { get => _vectorCANType; set => _vectorCANType = value; }

        public override long writeBlock(BinaryWriter bw, bool isLast = true) {
            // Six bytes of header and type word plus the payload: DIM gives 124, and any other
            // type gives 86.
            BlockSize = 6 + (ExtensionType == ExtensionType.DIM ? 118 : 80);
            long pos = base.writeBlock(bw);
            // CEBLOCK data    
            bw.Write((ushort)ExtensionType);
            byte[] tmp;
            switch (ExtensionType) {
                case ExtensionType.DIM:
                    bw.Write(DIM.Module);
                    bw.Write(DIM.Address);
                    // Strings are fitted to fixed widths so that the payload sizes match the
                    // BlockSize computed above.
                    MyString(out tmp, 80, DIM.Description, true);
                    bw.Write(tmp);
                    MyString(out tmp, 32, DIM.ECUId, true);
                    bw.Write(tmp);
                    break;
                case ExtensionType.VectorCAN:
                    bw.Write(VectorCAN.Id);
                    bw.Write(VectorCAN.Index);
                    MyString(out tmp, 36, VectorCAN.Message, true);
                    bw.Write(tmp);
                    MyString(out tmp, 36, VectorCAN.Sender, true);
                    bw.Write(tmp);
                    break;
                default:
                    // By the time this is thrown, the header and type word have already been
                    // written to the stream.
                    throw new NotSupportedException(ExtensionType.ToString());
            }
            return pos;
        }
    }

    public sealed class CDBLOCK : BLOCKBASE, IDependencyBlock {

        /// <summary>
        /// Reads the dependency type and a ushort count, then that many (DG, CG, CN) link triples
        /// of three uints each.
        /// </summary>
        internal CDBLOCK(BinaryReader br) {
            Dependencies = new List<DependencyType>();
            readData(br);
            _dependencyType = br.ReadUInt16();
            int d = br.ReadUInt16();
            for (int i = 0; i < d; i++) {
                Dependencies.Add(new DependencyType(br.ReadUInt32(), br.ReadUInt32(), br.ReadUInt32()));
            }
        }

        public CDBLOCK() : base("CD", 8) {
            Dependencies = new List<DependencyType>();
        }

        private readonly ushort _dependencyType;

        [Category("Data")]
        public ushort DependencyType => _dependencyType;

        [Category("Data")]
        public List<DependencyType> Dependencies { get; }

        public override string Name => "Dependency";

        public override long writeBlock(BinaryWriter bw, bool isLast = true) {
            // Eight bytes cover the header, type and count, plus 12 bytes per triple, so two
            // dependencies give 8 + 24 = 32.
            BlockSize = 8 + Dependencies.Count * 3 * 4; // dependencies
            long pos = base.writeBlock(bw);
            bw.Write(DependencyType);
            // The count is written as ushort, matching the field width read by the reading
            // constructor.
            bw.Write((ushort)Dependencies.Count);
            foreach (var dep in Dependencies) {
                bw.Write((uint)dep.LinkDG);
                bw.Write((uint)dep.LinkCG);
                bw.Write((uint)dep.LinkCN);
            }
            return pos;
        }

        /// <summary>
        /// Walks backwards so that RemoveAt only shifts entries already visited. Any dependency
        /// whose own resolution against the position map fails is dropped.
        /// </summary>
        void IDependencyBlock.createDependencies(System.Collections.Generic.IDictionary<long, IMDFBlock> references) {
            for (int i = Dependencies.Count - 1; i >= 0; i--) {
                if (!Dependencies[i].createDependencies(references)) {
                    Dependencies.RemoveAt(i);
                }
            }
        }
    }
}
