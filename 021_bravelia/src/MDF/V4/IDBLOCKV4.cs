/*
 * Reads and writes the 64-byte identification block of an MDF 4 file. This block has no "##"
 * header, so it does not derive from the common block base. It holds three 8-byte text fields, a
 * version number, and the unfinalized and custom flag words. One constructor parses the block from
 * a stream; the other sets up a new file's identity with version 4.10 defaults.
 */
using System.ComponentModel;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    public sealed class IDBLOCKV4 : IIDBLOCK, IMDFBlock
    {
        private readonly string _fileID;
        private readonly string _formatId;
        private readonly string _programId;
        private readonly ushort _version;

        private readonly UnfinalizedFlagsType _unfinalizedFlags;
        private readonly CustomFlagsType _supportFlags;

        internal IDBLOCKV4(BinaryReader br)
        {
            // The same 8-byte buffer is reused for all three identifier fields; each one is
            // converted to text before the next read overwrites it.
            var buf = new byte[8];
            _ = br.Read(buf, 0, buf.Length);
            _fileID = buf.Bytes2String();

            _ = br.Read(buf, 0, buf.Length);
            _formatId = buf.Bytes2String();

            _ = br.Read(buf, 0, buf.Length);
            _programId = buf.Bytes2String();

            _ = br.ReadUInt32(); // Reserved
            _version = br.ReadUInt16();
            // With the two flag words that follow, the layout totals 8 + 8 + 8 + 4 + 2 + 30 + 2 +
            // 2 = 64 bytes.
            _ = br.BaseStream.Position += 30; // Reserved

            _unfinalizedFlags = (UnfinalizedFlagsType)br.ReadUInt16();
            _supportFlags = (CustomFlagsType)br.ReadUInt16();
        }

        public IDBLOCKV4(string programID, ushort version = 410)
        {
            // Both defaults are padded with spaces to 8 characters.
            _fileID = "MDF     ";
            _formatId = "4.10    ";
            _programId = programID;
            _version = version;
        }

        [Browsable(false)] public IMDFBlock Parent => null;
        [Browsable(false)] public MDFType Type => MDFType.V4;
        [Browsable(false)] public long BlockSize => 64;
        [Category("Data")] public string FileID => _fileID;
        [Category("Data")] public string FormatId => _formatId;
        [Category("Data")] public string ProgramId => _programId;
        [Category("Data")] public ushort Version => _version;
        [Category("Data")] public UnfinalizedFlagsType UnfinalizedFlags => _unfinalizedFlags;
        [Category("Data")] public CustomFlagsType CustomFlags => _supportFlags;
        [Browsable(false)] public string Name => "ID";
        [Browsable(false)] public object Tag { get; set; }

        public long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            _fileID.String2Bytes(8, out byte[] b);
            bw.Write(b);
            _formatId.String2Bytes(8, out b);
            bw.Write(b);
            _programId.String2Bytes(8, out b);
            bw.Write(b);
            bw.Write(0u); // Reserved
            bw.Write(_version);
            // 17 zero words cover the 30 reserved bytes and both flag words, so the written flags
            // are zero whatever values this object holds.
            for (var i = 0; i < 17; i++)
            {
                bw.Write((ushort)0); // Reserved
            }

            // Returns 0 rather than the stream position.
            return 0;
        }
    }
}
