/*
 * Describes an XCP transport over a serial interface and fills itself from A2L tokens.
 * parseInternal reads the version and baud rate by position and then scans the remaining tokens;
 * some keywords take their value from the following tokens, others carry it as a suffix of the
 * token itself, and any unmatched token is tried as a checksum type. The nested
 * AsyncFullDuplexMode groups parity and stop bits, and the copy constructor duplicates it, so a
 * copy never shares that object with its source. ToString combines these values with an optional
 * A2LXCP_FRAMING child into a one-line summary.
 */
using bravelia.Helpers;
using System;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// RS232, UART bzw. USART
    /// </summary>
    public sealed class A2LXCP_ON_SxI : A2LXCP_MEDIA
    {
        // members
        private uint mBaudrate;
        /// <summary>
        /// Null until an asynchronous full duplex block is parsed or assigned.
        /// </summary>
        private AsyncFullDuplexMode mAsyncFullDuplexMode;
        private SyncModeSize mSyncFullDuplexMode;
        private SyncModeSize mSyncMasterSlaveMode;
        private XCP_HEADER_LEN mHeaderLen;
        private ChecksumSxI mChecksum;

        internal A2LXCP_ON_SxI(int startLine) : base(startLine)
        {
            // Checksum starts as NotSet, so when no token falls through to the checksum lookup it
            // keeps the value that its DefaultValue marks as unset.
            mChecksum = ChecksumSxI.NotSet;
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="src">source element</param>
        public A2LXCP_ON_SxI(A2LXCP_ON_SxI src) : base(src)
        {
            mChecksum = ChecksumSxI.NotSet;

            Version = src.Version;
            Baudrate = src.Baudrate;
            // A new AsyncFullDuplexMode is built so that editing parity or stop bits on the copy
            // leaves the source untouched, and a null source mode stays null; the other members
            // are enums or numbers, copied by value.
            if (src.DuplexMode != null)
                DuplexMode = new AsyncFullDuplexMode(src.DuplexMode);
            SyncFullDuplexMode = src.SyncFullDuplexMode;
            SyncMasterSlaveMode = src.SyncMasterSlaveMode;
            HeaderLen = src.HeaderLen;
            Checksum = src.Checksum;
        }

        //
        // Implements: A2L member
        //
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public uint Baudrate
        {
            get { return mBaudrate; }
            set { mBaudrate = value; }
        }

        /// <remarks/>
        [System.ComponentModel.DefaultValue(null)]
        [System.ComponentModel.Category(mCategoryData)]
        public AsyncFullDuplexMode DuplexMode
        {
            get { return mAsyncFullDuplexMode; }
            set { mAsyncFullDuplexMode = value; }
        }

        [System.ComponentModel.DefaultValue(SyncModeSize.NotSet)]
        [System.ComponentModel.Category(mCategoryData)]
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public SyncModeSize SyncFullDuplexMode
        {
            get { return mSyncFullDuplexMode; }
            set { mSyncFullDuplexMode = value; }
        }

        [System.ComponentModel.DefaultValue(SyncModeSize.NotSet)]
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        public SyncModeSize SyncMasterSlaveMode
        {
            get { return mSyncMasterSlaveMode; }
            set { mSyncMasterSlaveMode = value; }
        }

        [System.ComponentModel.DefaultValue(XCP_HEADER_LEN.NotSet)]
        [System.ComponentModel.Category(mCategoryData)]
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public XCP_HEADER_LEN HeaderLen
        {
            get { return mHeaderLen; }
            set { mHeaderLen = value; }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.Category(mCategoryData)]
        [System.ComponentModel.DefaultValue(ChecksumSxI.NotSet)]
        public ChecksumSxI Checksum
        {
            get { return mChecksum; }
            set { mChecksum = value; }
        }

        //
        // Overrides: A2LNODE
        //
        internal override bool parseInternal(A2LParser parser,
            ref System.Collections.Generic.List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The first two tokens are the version and the baud rate in that order; the loop below
            // takes the optional parts in any order, with a later occurrence overwriting an
            // earlier one.
            Version = (ushort)parameterList[i++].parse2IntVal();
            Baudrate = (uint)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count)
            {
                string element = parameterList[i++];
                switch (element)
                {
                    case A2LC_ASYNCH_FULL_DUPLEX_MODE:
                        // This keyword consumes two more tokens: the first loses as many leading
                        // characters as A2LC_PARITY_ is long, and the rest names the parity; the
                        // second names the stop bits.
                        DuplexMode = new AsyncFullDuplexMode()
                        {
                            Parity = parse2Enum<ParityType>(parameterList[i++].Substring(A2LC_PARITY_.Length), parser),
                            StopBits = parse2Enum<StopBitsType>(parameterList[i++], parser)
                        };
                        break;
                    case A2LC_OPTIONAL_TL_SUBCMD:
                        // Sub commands accumulate in OptionalTLCmds, one per keyword, in file
                        // order.
                        OptionalTLCmds.Add(parameterList[i++]);
                        break;
                    case A2LC_MAX_BUS_LOAD:
                        MaxBusLoad = (uint)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_TRANSPORT_LAYER_INSTANCE:
                        TransportLayerInstance = parameterList[i++];
                        break;
                    default:
                        // Tokens that carry their value after a known prefix are checked first,
                        // e.g. for a header length token the part after A2LC_HEADER_LEN_ names the
                        // XCP_HEADER_LEN member. Any other token, an unknown keyword included,
                        // goes to the checksum lookup.
                        if (element.StartsWith(A2LC_SYNCH_FULL_DUPLEX_MODE_))
                            SyncFullDuplexMode = parse2Enum<SyncModeSize>(element.Substring(A2LC_SYNCH_FULL_DUPLEX_MODE_.Length), parser);
                        else if (element.StartsWith(A2LC_SYNCH_MASTER_SLAVE_MODE_))
                            SyncMasterSlaveMode = parse2Enum<SyncModeSize>(element.Substring(A2LC_SYNCH_MASTER_SLAVE_MODE_.Length), parser);
                        else if (element.StartsWith(A2LC_HEADER_LEN_))
                            HeaderLen = parse2Enum<XCP_HEADER_LEN>(element.Substring(A2LC_HEADER_LEN_.Length), parser);
                        else
                            Checksum = parse2Enum<ChecksumSxI>(element, parser, true);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Provides a string that reflects the value of the <see cref="A2LXCP_ON_SxI"/> node.
        /// </summary>
        /// <returns>String version of the node value.</returns>
        public override string ToString()
        {
            // The checksum appears only when its enum value is above zero, and the framing only
            // when an A2LXCP_FRAMING child is found; SYNC and ESC print as two hex digits.
            string checksum = Checksum > 0 ? string.Format(", {0}", Checksum) : string.Empty;
            A2LXCP_FRAMING frame = getNode<A2LXCP_FRAMING>(false);
            // With Baudrate 115200 the rate prints as 115.2, using the current culture's decimal
            // separator, so a German locale gives 115,2.
            string framing = frame != null ? string.Format(", Framing(SYNC={0:X2}, ESC={1:X2})", frame.SYNC, frame.ESC) : string.Empty;
            // Baudrate is converted from Bit/s and printed with a kBit/s label next to it.
            return string.Format("XCPonSxI{0}, {1} kBit/s{2}{3}", getTsStr(), Baudrate / 1000.0, checksum, framing);
        }

        /// <summary>
        /// Represents an asynchronous, full duplice data transfer mode (Point-to-Point)
        /// </summary>
        [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        public sealed class AsyncFullDuplexMode
        {
            private ParityType mParityType;
            /// <summary>
            /// Starts at ONE_STOP_BIT to match its DefaultValue, so XML serialization omits it
            /// while it is unchanged.
            /// </summary>
            private StopBitsType mStopBitsType = StopBitsType.ONE_STOP_BIT;

            /// <summary>
            /// Constructor
            /// </summary>
            public AsyncFullDuplexMode()
            {
            }

            /// <summary>
            /// Copy constructor
            /// </summary>
            /// <param name="src">source element</param>
            public AsyncFullDuplexMode(AsyncFullDuplexMode src) : base()
            {
                // Copies both values; the nested type holds only enums, so this copy fully
                // separates the two instances.
                Parity = src.Parity;
                StopBits = src.StopBits;
            }

            /// <remarks/>
            [System.Xml.Serialization.XmlAttributeAttribute()]
            [System.ComponentModel.DefaultValue(ParityType.NONE)]
            [System.ComponentModel.Category(mCategoryData)]
            public ParityType Parity
            {
                get { return mParityType; }
                set { mParityType = value; }
            }

            /// <remarks/>
            [System.ComponentModel.DefaultValue(StopBitsType.ONE_STOP_BIT)]
            [System.Xml.Serialization.XmlAttributeAttribute()]
            [System.ComponentModel.Category(mCategoryData)]
            public StopBitsType StopBits
            {
                get { return mStopBitsType; }
                set { mStopBitsType = value; }
            }
        }
    }
}
