using System.IO;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Block class for attachment block (ATBLOCKV4).
    /// </summary>
    /// <remarks>
    /// There are both embedded attachments as well as external files referenced by this ATBLOCK.
    /// </remarks>
    /// <seealso cref="BLOCKBASEV4" />
    /// <seealso cref="IMDFBlock" />
    public sealed class ATBLOCKV4 : BLOCKBASEV4, IMDFBlock
	{
        /// <summary>
        /// Offset of the next attachment block in the chain, kept internal so the chain can be
        /// walked outside this class.
        /// </summary>
        internal long nextATBlockPos;
        private readonly string filename;
        private readonly string mimeType;
        private string comment;
        private readonly AttachmentFlags flags;
        private readonly ushort creatorIndex;

        /// <summary>
        /// Initializes a new instance of the <see cref="ATBLOCKV4"/> class.
        /// </summary>
        /// <param name="br">Binary reader.</param>
        internal ATBLOCKV4(BinaryReader br)
        {
            // Start with empty strings so the properties never return null even if reading stops
            // early.
            filename = string.Empty;
            mimeType = string.Empty;
            comment = string.Empty;
            long[] links;
            readData(br, out links);
            long posFilename = 0;
            long posMimeType = 0;
            long posComment = 0;
            // Link order is fixed: next attachment, file name, MIME type, comment; any extra links
            // are ignored.
            for (int i = 0; i < links.Length; i++)
            {
                long l = links[i];
                switch (i)
                {
                    case 0:
                        this.nextATBlockPos = l;
                        break;
                    case 1:
                        posFilename = l;
                        break;
                    case 2:
                        posMimeType = l;
                        break;
                    case 3:
                        posComment = l;
                        break;
                }
            }

            // Fixed data after the links: 2-byte flags, 2-byte creator index and 4 reserved bytes,
            // read only to advance the stream.
            this.flags = (AttachmentFlags )br.ReadUInt16(); 
            // The creator index selects one of the file's creator entries; it is stored as read
            // and not checked here.
            this.creatorIndex = br.ReadUInt16();
            // The text blocks are read last because each read moves the reader to the linked
            // position, away from this block's data.
            br.ReadUInt32(); // reserved
            // link1
            filename = new TXBLOCKV4(br, posFilename).Text;
            // link2
            mimeType = new TXBLOCKV4(br, posMimeType).Text;
            // link3
            Comment = new TXBLOCKV4(br, posComment).Text;
        }

        #region properties

        /// <summary>
        /// Gets the path and file name of attached file.
        /// </summary>
        /// <value>
        /// The filename.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public string Filename { get { return this.filename; } }

        /// <summary>
        /// Gets the MIME type of attachment data.
        /// </summary>
        /// <value>
        /// The MIME type.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public string MimeType { get { return this.mimeType; } }

        /// <summary>
        /// Gets or sets the comment.
        /// </summary>
        /// <value>
        /// The comment.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public string Comment { get { return this.comment; } set { this.comment = value; } }

        /// <summary>
        /// Gets the attachment flags.
        /// </summary>
        /// <value>
        /// The flags.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public AttachmentFlags AttachmentFlags { get { return this.flags;  } }

        /// <summary>
        /// Gets the creator index.
        /// </summary>
        /// <value>
        /// The creator index.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public ushort CreatorIndex { get { return this.creatorIndex;  } }
        #endregion
    }
}
