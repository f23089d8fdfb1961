/*
 * Models a source information block: name, path and comment are held in text blocks referenced by
 * three links, followed by one byte each for source type, bus type and flags. The reading
 * constructor takes those links and bytes, then loads the three texts. The creation constructor
 * sets id "SI", a 56-byte block and 3 links. writeBlock writes any non-empty texts after a gap
 * left for the header, then returns to fill in the header with their offsets and leaves the stream
 * after the texts.
 */
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    public sealed class SIBLOCKV4 : BLOCKBASEV4, IMDFComment
    {
        #region Private fields

        private string name;
        private string path;
        private string comment;
        private SourceType sourceType;
        private BusType busType;
        private SourceFlags flags;

        #endregion

        #region Properties

        [DefaultValue("")]
        [Category("Data")]
        public override string Name
        {
            get => name;
            protected set => name = value;
        }

        [Category("Data")]
        [DefaultValue("")]
        public string Path
        {
            get => path;
            set => path = value;
        }

        [Category("Data")]
        [DefaultValue("")]
        public string Comment
        {
            get => comment;
            set => comment = value;
        }

        [DefaultValue(SourceType.OTHER)]
        [Category("Data")]
        public SourceType Source
        {
            get => sourceType;
            set => sourceType = value;
        }

        [DefaultValue(BusType.NONE)]
        [Category("Data")]
        public BusType Bus
        {
            get => busType;
            set => busType = value;
        }

        [DefaultValue(SourceFlags.None)]
        [Category("Data")]
        public SourceFlags Flags
        {
            get => flags;
            set => flags = value;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Path and comment start as empty strings, but all three texts are then replaced by
        /// whatever the text blocks return.
        /// </summary>
        internal SIBLOCKV4(BinaryReader br) : base()
        {
            this.path = string.Empty;
            this.comment = string.Empty;

            readData(br, out long[] refs);
            // A link not present in refs is treated as 0.
            long nameRef = refs.Length > 0 ? refs[0] : 0;
            long pathRef = refs.Length > 1 ? refs[1] : 0;
            long commentRef = refs.Length > 2 ? refs[2] : 0;

            // The three one-byte fields follow the links directly, in this order.
            Source = (SourceType)br.ReadByte();
            Bus = (BusType)br.ReadByte();
            Flags = (SourceFlags)br.ReadByte();

            Name = new TXBLOCKV4(br, nameRef).Text;
            Path = new TXBLOCKV4(br, pathRef).Text;
            Comment = new TXBLOCKV4(br, commentRef).Text;
        }

        /// <summary>
        /// Any of the texts may be null; writeBlock writes no text block for null or empty values.
        /// </summary>
        internal SIBLOCKV4(SourceType source, BusType bus = BusType.NONE, string name = null, string path = null, string comment = null,
            SourceFlags flags = SourceFlags.None) : base("SI", 56, 3)
        {
            Source = source;
            Name = name;
            Path = path;
            Comment = comment;
            Bus = bus;
            Flags = flags;
        }

        #endregion

        #region Write

        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long SavedPosition = bw.BaseStream.Position;
            // Skips the header so the text blocks can be written first and their offsets known.
            bw.BaseStream.Position += BlockSize;
            long nameRef = 0, pathRef = 0, commentRef = 0;
            // An empty text leaves its link at 0, so reading the block back passes 0 to TXBLOCKV4
            // for that text.
            if (!string.IsNullOrEmpty(Name))
            {
                nameRef = new TXBLOCKV4(Name).writeBlock(bw);
            }
            if (!string.IsNullOrEmpty(Path))
            {
                pathRef = new TXBLOCKV4(Path).writeBlock(bw);
            }
            if (!string.IsNullOrEmpty(Comment))
            {
                commentRef = new TXBLOCKV4(Comment).writeBlock(bw);
            }
            long tmpPos = bw.BaseStream.Position;
            bw.BaseStream.Position = SavedPosition;

            // write block data
            base.writeBlock(bw);
            bw.Write(nameRef);
            bw.Write(pathRef);
            bw.Write(commentRef);
            bw.Write((byte)Source);
            bw.Write((byte)Bus);
            bw.Write((byte)Flags);
            // One reserved byte and four zero bytes pad the fixed part after the three field
            // bytes.
            bw.Write((byte)0);  //reserved
            bw.Write(0U);

            // The stream is left after the text blocks so the caller continues writing there.
            bw.BaseStream.Position = tmpPos;

            return SavedPosition;
        }

        #endregion
    }
}
