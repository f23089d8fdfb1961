/*
 * Turns the token lists of XCP-related A2L nodes into typed properties that are written as XML
 * attributes and grouped by category for a property grid. Each class overrides parseInternal,
 * which gets the parser, the node's tokens and the index of its first value. It reads the fixed
 * positional values first, then for several nodes walks the remaining tokens for optional
 * keywords. Numbers go through parse2IntVal and are capped with Math.Min before the narrowing
 * cast. Keyword values are mapped with parse2Enum after a known prefix is cut off. Constructors
 * preset non-zero defaults that match the DefaultValue attributes.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_DAQ_MEMORY_CONSUMPTION : A2LXCP_NODE
    {
        internal A2LXCP_DAQ_MEMORY_CONSUMPTION(int startLine) : base(startLine) { }

        [XmlAttribute]
        [DefaultValue(typeof(uint), "0")]
        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        public uint DAQMemoryLimit { get; set; }
        
        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        public ushort DAQSize { get; set; }
        
        [XmlAttribute]
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        public ushort ODTSize { get; set; }
        
        [XmlAttribute]
        [Category("Data.XCPpLus")]
        [DefaultValue(typeof(ushort), "0")]
        [Description("Requires IF_DATA defined as XCPplus")]
        public ushort ODTEntrySize { get; set; }

        [Description("Requires IF_DATA defined as XCPplus")]
        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        public ushort ODTDAQBufferElementSize { get; set; }

        [Description("Requires IF_DATA defined as XCPplus")]
        [Category("Data.XCPpLus")]
        [DefaultValue(typeof(ushort), "0")]
        [XmlAttribute]
        public ushort ODTSTIMBufferElementSize { get; set; }

        /// <summary>
        /// Reads exactly six positional values in this order: memory limit, DAQ size, ODT size,
        /// entry size, DAQ buffer element size and STIM buffer element size. Each value is capped
        /// at its type's maximum, so 70000 for DAQSize is stored as 65535. Returns true
        /// unconditionally.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.DAQMemoryLimit = (uint)Math.Min(parameterList[index++].parse2IntVal(), uint.MaxValue);
            this.DAQSize = (ushort)Math.Min(parameterList[index++].parse2IntVal(), ushort.MaxValue);
            this.ODTSize = (ushort)Math.Min(parameterList[index++].parse2IntVal(), ushort.MaxValue);
            this.ODTEntrySize = (ushort)Math.Min(parameterList[index++].parse2IntVal(), ushort.MaxValue);
            this.ODTDAQBufferElementSize = (ushort)Math.Min(parameterList[index++].parse2IntVal(), ushort.MaxValue);
            this.ODTSTIMBufferElementSize = (ushort)Math.Min(parameterList[index++].parse2IntVal(), ushort.MaxValue);
            return true;
        }
    }
    
    public sealed class A2LXCP_BUFFER_RESERVE : A2LXCP_NODE
    {
        internal A2LXCP_BUFFER_RESERVE(int startLine) : base(startLine) { }
        
        [Category("Data")]
        [XmlAttribute]
        public byte ODT_DAQ { get; set; }
        
        [XmlAttribute]
        [Category("Data")]
        public byte ODT_STIM { get; set; }

        /// <summary>
        /// Reads two positional values, DAQ then STIM, each capped at 255. A value of 300, for
        /// example, is stored as 255.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.ODT_DAQ = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);
            this.ODT_STIM = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);
            return true;
        }
    }

    public sealed class A2LXCP_STIM : A2LXCP_NODE
    {
        /// <summary>
        /// Presets the maximum entry size to 0xFF, the same value as its DefaultValue attribute, so
        /// it holds that value when the parsed token is absent from the property grid's view of
        /// changes.
        /// </summary>
        internal A2LXCP_STIM(int startLine) : base(startLine) { this.MaxODTEntrySize = byte.MaxValue; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_ODT_ENTRY_SIZE ODTEntrySize { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(byte), "0xFF")]
        public byte MaxODTEntrySize { get; set; }

        [Description("bitwise stimulation supported.")]
        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [DefaultValue(false)]
        public bool BitSTIMSupported { get; set; }

        [Category("Data.XCPpLus")]
        [XmlAttribute]
        [Description("Separation time between DTOs time in units of 100 microseconds.")]
        [DefaultValue(typeof(byte), "0")]
        public byte MinSTSTIM { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Keeps only the text after the last underscore, so a token "A_B_WORD" yields "WORD".
            // A token with no underscore gives -1 here and is passed on whole.
            int lastIndex = parameterList[index].LastIndexOf('_');
            this.ODTEntrySize = this.parse2Enum<XCP_ODT_ENTRY_SIZE>(parameterList[index++].Substring(lastIndex + 1), parser, false);
            this.MaxODTEntrySize = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue);

            // Scans optional keywords until the tokens run out. The flag keyword consumes only
            // itself, the separation-time keyword also consumes the following value, and any other
            // token is skipped.
            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case A2LC_BIT_STIM_SUPPORTED: this.BitSTIMSupported = true; break;
                    case A2LC_MIN_ST_STIM: this.MinSTSTIM = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue); break;
                }
            }

            return true;
        }
    }

    public sealed class A2LXCP_CHECKSUM : A2LXCP_NODE
    {
        /// <summary>
        /// Presets MaxBlockSize to 0xFFFFFFFF, matching its DefaultValue, for when no MAX keyword
        /// appears.
        /// </summary>
        internal A2LXCP_CHECKSUM(int startLine) : base(startLine) { this.MaxBlockSize = uint.MaxValue; }

        [Category("Data")]
        [Description("The checksum computation method defined to compute checksums.")]
        [XmlAttribute]
        public ChecksumType CheckSum { get; set; }

        [Category("Data")]
        [Description("Maximum block size for checksum calculation (optional).")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        public uint MaxBlockSize { get; set; }

        [Category("Data")]
        [Description("Name of the Checksum function including file extension without path (optional).")]
        [XmlAttribute]
        public string ExternalFunction { get; set; }

        [Category("Data.XCPpLus")]
        [Description("Required alignment of MTA and block size.")]
        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0")]
        public ushort MTABlockSizeAlign { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Dispatches on the first three characters of each token, so every token in the list
            // must be at least three characters long. Tokens whose prefix matches no case are
            // skipped one at a time.
            while (index < parameterList.Count)
            {
                switch (parameterList[index++].Substring(0, 3))
                {
                    // Uses the token just consumed (index - 1). It drops the three-character
                    // prefix plus its separator, the first four characters, and parses the
                    // remainder as the checksum type.
                    case A2LC_XCP: this.CheckSum = this.parse2Enum<ChecksumType>(parameterList[index - 1].Substring(4, parameterList[index - 1].Length - 4), parser, false); break;
                    // Consumes the following token as the maximum block size.
                    case "MAX": this.MaxBlockSize = Math.Min((uint)parameterList[index++].parse2IntVal(), uint.MaxValue); break;
                    // Both prefixes store the following token as the external function name, and a
                    // later one overwrites an earlier one.
                    case "DLL":
                    case "EXT": this.ExternalFunction = parameterList[index++]; break;
                    case "MTA": this.MTABlockSizeAlign = Math.Min((ushort)parameterList[index++].parse2IntVal(), ushort.MaxValue); break;
                }
            }

            return true;
        }
    }

    public sealed class A2LXCP_TIMESTAMP_SUPPORTED : A2LXCP_NODE
    {
        internal A2LXCP_TIMESTAMP_SUPPORTED(int startLine) : base(startLine) { }

        [Category("Data")]
        [XmlAttribute]
        public ushort Ticks { get; set; }

        [XmlAttribute]
        [Category("Data")]
        public XCP_TIMESTAMP_SIZE Size { get; set; }
        
        [XmlAttribute]
        [Category("Data")]
        public XCP_TIMESTAMP_RESOLUTION Resolution { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(false)]
        [Description("Indicates if the timestamps are fixed.")]
        public bool IsFixed { get; set; }

        /// <summary>
        /// Reads three positional values, ticks, size and resolution, then an optional fixed
        /// marker.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.Ticks = (ushort)parameterList[index++].parse2IntVal();
            string sVal;
            // A size token beginning with "NO_" leaves Size at its default. Otherwise the first
            // five characters are dropped, so "SIZE_WORD" is parsed as "WORD".
            if (!(sVal = parameterList[index++]).StartsWith("NO_"))
                this.Size = this.parse2Enum<XCP_TIMESTAMP_SIZE>(sVal.Substring(5), parser, false);
            // Drops the first four characters of the resolution token, so "UNIT_1MS" is parsed as
            // "1MS".
            this.Resolution = this.parse2Enum<XCP_TIMESTAMP_RESOLUTION>(parameterList[index++].Substring(4), parser, false);
            // IsFixed becomes true only when a fourth token is present and equals the
            // fixed-timestamp keyword. Any other fourth token leaves it false.
            if (parameterList.Count > index)
                this.IsFixed = parameterList[index++] == A2LC_TIMESTAMP_FIXED;

            return true;
        }
    }

    public sealed class A2LXCP_DAQ_LIST : A2LXCP_NODE
    {
        [Category("Data")]
        public bool Predefined { get; set; }

        /// <summary>
        /// Backing field for Active. It is set only by the constructors and the Active setter, and
        /// is never parsed or serialized.
        /// </summary>
        private bool active;

        /// <summary>
        /// Parameterless constructor for creation outside the parser; it sets the node type
        /// explicitly. Both constructors use 0xFFFF as the "no fixed event" sentinel and 0xFF for
        /// FirstPID, matching their DefaultValue attributes.
        /// </summary>
        public A2LXCP_DAQ_LIST()
        {
            this.EventFixed = ushort.MaxValue;
            this.FirstPID = byte.MaxValue;
            this.active = true;
            this.Type = A2LType.DAQ_LIST;
        }
        internal A2LXCP_DAQ_LIST(int startLine) : base(startLine) 
        {
            this.EventFixed = ushort.MaxValue;
            this.FirstPID = byte.MaxValue;
            this.active = true;
        }

        [XmlAttribute]
        [Category("Data")]
        public ushort DAQNo { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public XCP_DAQ_LIST_TYPE DAQListType { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public byte MaxODT { get; set; }

        [Category("Data")]
        [XmlAttribute]
        public byte MaxODTEntries { get; set; }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [DefaultValue(typeof(ushort), "0xFFFF")]
        [Category("Data")]
        [Description("Always fixed to this A2LXCP_EVENT")]
        public ushort EventFixed { get; set; }

        [XmlAttribute]
        [DefaultValue(typeof(byte), "0xFF")]
        [Category("Data")]
        public byte FirstPID { get; set; }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(false)]
        public bool PackedModeSupported { get; set; }

        [DefaultValue(true)]
        [Category("Data")]
        [Description("Used from the XCPMaster to mark as available for online measuring.")]
        [XmlIgnore]
        public bool Active { get => this.active; set => active = value; }

        /// <summary>
        /// Derived at the end of parsing from the EventFixed sentinel. It is hidden from both
        /// serialization and the property grid.
        /// </summary>
        [XmlIgnore]
        [Browsable(false)]
        internal bool NoFixedEvent { get; set; }

        /// <summary>
        /// Reads the DAQ list number first, then any number of optional keywords in any order.
        /// Keywords with a value consume the following token, and unknown tokens are skipped.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            this.DAQNo = (ushort)parameterList[index++].parse2IntVal();

            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case A2LC_DAQ_LIST_TYPE: this.DAQListType = this.parse2Enum<XCP_DAQ_LIST_TYPE>(parameterList[index++], parser, false); break;
                    case A2LC_MAX_ODT: this.MaxODT = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue); break;
                    case A2LC_MAX_ODT_ENTRIES: this.MaxODTEntries = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue); break;
                    // Unlike the neighbouring byte values, this one is cast without Math.Min.
                    case A2LC_EVENT_FIXED: this.EventFixed = (ushort)parameterList[index++].parse2IntVal(); break;
                    case A2LC_FIRST_PID: this.FirstPID = (byte)Math.Min(parameterList[index++].parse2IntVal(), byte.MaxValue); break;
                    case A2LC_PACKED_MODE_SUPPORTED: this.PackedModeSupported = true; break;
                }
            }

            // Evaluated after all keywords are read. If no EVENT_FIXED appears, EventFixed keeps
            // 0xFFFF and NoFixedEvent is true; an explicit 0xFFFF gives the same result.
            this.NoFixedEvent = this.EventFixed == ushort.MaxValue;

            return true;
        }
    }

    public sealed class A2LXCP_ODT : A2LXCP_NODE
    {
        internal A2LXCP_ODT(int startLine) : base(startLine) 
        {
            // Starts with an empty list so entries can be appended during parsing without a null
            // check in the common path.
            this.ODTEntries = new List<ODT_ENTRY>();
        }

        [Category("Data")]
        [XmlAttribute]
        public byte ODTNo { get; set; }

        [Category("Data")]
        public List<ODT_ENTRY> ODTEntries { get; set; }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class ODT_ENTRY
        {
            internal ODT_ENTRY(byte odtEntryNo, uint address, byte addressExtension, byte size, byte bitOffset)
            {
                this.OdtEntryNo = odtEntryNo;
                this.Address = address;
                this.AddressExtension = addressExtension;
                this.Size = size;
                this.BitOffset = bitOffset;
            }

            [XmlAttribute]
            public byte OdtEntryNo { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public uint Address { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            [DefaultValue(typeof(byte), "0")]
            public byte AddressExtension { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public byte Size { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            [DefaultValue(typeof(byte), "0")]
            public byte BitOffset { get; set; }
        }

        /// <summary>
        /// Reads the ODT number, then collects every ODT_ENTRY keyword together with the five
        /// values that follow it.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Seven counts the keyword plus its five values plus one. The loop bound Count - 5
            // therefore guarantees five tokens after any keyword read.
            const int ODT_ENTRY_SIZE = 7;
            int index = startIndex;

            this.ODTNo = (byte)parameterList[index++].parse2IntVal();

            // Example: with 7 tokens (ODT number plus one entry), index is 1 and 1 < 2, so the
            // keyword at 1 and values 2 to 6 are read. Index then becomes 7 and the loop stops.
            // Trailing tokens too short to form an entry are never examined.
            while (index < parameterList.Count - (ODT_ENTRY_SIZE - 2)) 
            {
                // Non-keyword tokens advance the index by one and are ignored.
                if (parameterList[index++] == A2LC_ODT_ENTRY)
                {
                    // ODTEntries has a public setter, so it may have been replaced with null since
                    // construction; the list is recreated before adding.
                    if (this.ODTEntries == null)
                        this.ODTEntries = new List<ODT_ENTRY>();

                    // Arguments are evaluated left to right, so the five values are consumed in
                    // entry number, address, extension, size, bit-offset order. Apart from the
                    // address, each is truncated to a byte without capping.
                    this.ODTEntries.Add(new ODT_ENTRY(
                        (byte)parameterList[index++].parse2IntVal(),
                        (uint)parameterList[index++].parse2IntVal(),
                        (byte)parameterList[index++].parse2IntVal(),
                        (byte)parameterList[index++].parse2IntVal(),
                        (byte)parameterList[index++].parse2IntVal()));
                }
            }

            return true;
        }
    }
}
