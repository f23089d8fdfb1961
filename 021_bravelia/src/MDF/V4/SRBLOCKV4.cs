using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Diagnostics;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Block class for signal reduction data (SRBLOCKV4).
    /// </summary>
    /// <remarks>
    /// The signal reduction data block contains conversion data to calculate the reduced values of a
    /// channel with "Signal reduction" sync type at a specific relative time. This signal reduction
    /// conversion data block overrides all other conversion data blocks, where "overrides" means
    /// that when conversion has to be performed, the data value(s) have to be calculated just from
    /// this signal reduction conversion data block, without any further conversions.
    /// The signal reduction data block is used in all devices where the recorded reduction signal data
    /// cannot be converted with instantaneous conversions per data value. For example, this would
    /// occur if the original sample period is actually a time interval and there are additional status
    /// changes recorded within this time interval.
    /// It is an extension of a data container.
    /// </remarks>
    /// <seealso cref="DataContainerV4" />
    /// <seealso cref="ISRBLOCK" />
    /// <seealso cref="IMDFBlock" />
    public sealed class SRBLOCKV4 : DataContainerV4, ISRBLOCK
    {
        /// <summary>
        /// Handler list for raw data writing; it is read once in writeBlock, so with no subscriber
        /// the block is written without raw data and its raw data link is 0.
        /// </summary>
        private EventHandler<WriteRawDataEventArgs> onWriteRawData;
        private readonly ulong nrOfRedSamples;
        private readonly double lenOfTimeInt;
        private readonly byte syncType;
        private readonly SRFlags flags;

        /// <summary>
        /// Occurs when the data should be written due to writing no raw data.
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData
        {
            add 
            {
                // Lock-free add: retry until no other thread has swapped the delegate between
                // reading it and storing the combined one.
                EventHandler<WriteRawDataEventArgs> lEvtHandler;
                EventHandler<WriteRawDataEventArgs> lNewEvent;
                do
                {
                    lEvtHandler = onWriteRawData;
                    lNewEvent = (EventHandler<WriteRawDataEventArgs>)
                        System.Delegate.Combine(lEvtHandler, value);
                } while (lEvtHandler !=
                    System.Threading.Interlocked.CompareExchange<EventHandler<WriteRawDataEventArgs>>
                    (ref onWriteRawData, lNewEvent, lEvtHandler));
            }
            remove
            {
                // Lock-free remove, same retry loop as add; removing a handler that was never
                // added leaves the list unchanged.
                EventHandler<WriteRawDataEventArgs> lEvtHandler;
                EventHandler<WriteRawDataEventArgs> lNewEvent;
                do
                {
                    lEvtHandler = onWriteRawData;
                    lNewEvent = (EventHandler<WriteRawDataEventArgs>)
                        System.Delegate.Remove(lEvtHandler, value);
                } while (lEvtHandler !=
                    System.Threading.Interlocked.CompareExchange<EventHandler<WriteRawDataEventArgs>>
                    (ref onWriteRawData, lNewEvent, lEvtHandler));
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SRBLOCKV4"/> class.
        /// </summary>
        /// <param name="br">Binary reader.</param>
        internal SRBLOCKV4(BinaryReader br)
        {
            long[] links;
            // Passing 1 reads the links of a data container; the second link is expected to be
            // empty for a signal reduction block.
            readDataContainer(br, out links, 1);
            Debug.Assert(links[1] == EMPTY_LINK);
            // The data section follows the links in fixed order: 8-byte sample count, 8-byte
            // interval, 1-byte sync type, 1-byte flags.
            nrOfRedSamples = br.ReadUInt64();
            lenOfTimeInt = br.ReadDouble();
            syncType = br.ReadByte();
            flags = (SRFlags)br.ReadByte();
        }

        #region properties

        /// <summary>
        /// Gets the number of reduced samples
        /// </summary>
        [DisplayName("Number of reduced samples")]
        [Category("Data")]
        public ulong NrOfRedSamples { get { return nrOfRedSamples; } }

        /// <summary>
        /// Gets the length of time interval.
        /// </summary>
        /// <value>
        /// The length of time interval.
        /// </value>
        [DisplayName("Length of time interval[s]")]
        [Category("Data")]
        public double LenOfTimeInt { get { return lenOfTimeInt; } }

        /// <summary>
        /// Gets the block flags.
        /// </summary>
        [Category("Data")]
        public SRFlags Flags { get { return flags; } }
        #endregion

        /// <summary>
        /// Writes the block.
        /// </summary>
        /// <param name="bw">Binary writer.</param>
        /// <param name="isLast">Defines if the link to the next block shall be written as default NIL link.</param>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            // The header is written last because the raw data link and the next block link are
            // only known after the raw data is written.
            long pos = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize; // save space for block header
            // raw data start
            long posLinksRaw = 0;
            // Only a subscriber writes raw data; it writes at the current stream position, right
            // after the reserved header space.
            if (onWriteRawData != null)
            {
                posLinksRaw = bw.BaseStream.Position;
                onWriteRawData(this, new WriteRawDataEventArgs(this, bw));
            }
            long posPostRawData = bw.BaseStream.Position; // position after the raw data
            // When more blocks follow, the next block starts right after this block's raw data, so
            // the next link is set to that position; the last block links to nothing.
            next = isLast ? 0 : posPostRawData; // set data continues before block to write it as link
            // Jump back to fill in the reserved header, then return to the end so the caller keeps
            // writing after the raw data.
            bw.BaseStream.Position = pos;
            base.writeBlock(bw);
            bw.Write(next);
            bw.Write(posLinksRaw);
            bw.Write(NrOfRedSamples);
            bw.Write(LenOfTimeInt);
            bw.Write(syncType);
            bw.Write((byte)Flags);
            bw.BaseStream.Position = posPostRawData;
            // The returned start position is what a parent block uses as its link to this block.
            return pos;
        }
    }
}
