/*
 * Reads and writes an MDF version 3 sample reduction block, which records a reduced-sample count,
 * the time interval it covers, and links to its data block and to the next reduction block.
 */
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V3
{
    public sealed class SRBLOCK : BLOCKBASE, ISRBLOCK
    {
        #region fields

        /// <summary>
        /// Link to next sample reduction block (SRBLOCK) (can be NIL)       
        /// </summary>
        [Browsable(false)]
        internal uint _nextBlockLink;
        /// <summary>
        /// Link to reduction data block (SDBLOCK)
        /// </summary>
        [Browsable(false)]
        private readonly uint _sampleReductionData;

        private readonly ulong _nrOfReducedSamples;
        private readonly double _interval;

        #endregion

        #region ctor

        internal SRBLOCK(BinaryReader br)
            : base()
        {
            readData(br);

            _nextBlockLink = br.ReadUInt32();
            _sampleReductionData = br.ReadUInt32();

            // The count is 32 bits on disk and is widened here; writeBlock narrows it back.
            _nrOfReducedSamples = (ulong)br.ReadUInt32();
            _interval = br.ReadDouble();
        }

        /// <summary>
        /// Builds an empty block for writing, whose count, interval and data link all remain zero.
        /// </summary>
        internal SRBLOCK()
            : base("SR", 24)
        { }

        #endregion

        #region properties

        [Category("Data")]
        [DisplayName("Number of reduced samples")]
        public ulong NrOfRedSamples => _nrOfReducedSamples;

        [Category("Data")]
        [DisplayName("Length of time interval[s]")]
        public double LenOfTimeInt => _interval;

        #endregion

        #region methods

        /// <summary>
        /// Reserves BlockSize bytes and fills them in place. Since there are no children, the
        /// next-block link points straight past this block. Returns the start offset and leaves the
        /// stream after the block.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long currentPos = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;

            long currentPos2 = bw.BaseStream.Position;
            // The next sample reduction block is expected directly after this one. The last block
            // links to nothing.
            _nextBlockLink = isLast ? 0 : (uint)currentPos2;

            bw.BaseStream.Position = currentPos;

            base.writeBlock(bw, isLast);

            bw.Write(_nextBlockLink);
            bw.Write(_sampleReductionData);

            bw.Write((uint)NrOfRedSamples);
            bw.Write(LenOfTimeInt);

            bw.BaseStream.Position = currentPos2;
            return currentPos;
        }

        #endregion
    }
}
