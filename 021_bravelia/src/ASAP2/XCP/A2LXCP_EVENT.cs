/*
 * Reads one XCP event channel definition from the token list. Eight positional values come first:
 * names, id, DAQ list type, list limit, cycle time, time unit and priority. Optional keywords
 * follow and set the bypass, consistency and XCPplus properties. Most numeric values are capped to
 * their target type before storing, and enum tokens go through parse2Enum with the owning parser.
 * Properties serialize as XML attributes, and XmlSerializer leaves out any property that still
 * holds its DefaultValue.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_EVENT : A2LXCP_NODE
    {
        string _nameLong;
        [XmlAttribute, Category("Data")]
        public string NameLong { get => _nameLong; set => _nameLong = value; }

        string _nameShort;
        [XmlAttribute, Category("Data")]
        public string NameShort { get => _nameShort; set => _nameShort = value; }

        ushort _id;
        [XmlAttribute, Category("Data")]
        public ushort Id { get => _id; set => _id = value; }

        XCP_DAQ_LIST_TYPE _daqListType;
        [XmlAttribute, Category("Data")]
        public XCP_DAQ_LIST_TYPE DAQListType { get => _daqListType; set => _daqListType = value; }

        byte _maxDaqList = 0;
        [XmlAttribute, Category("Data")]
        public byte MaxDAQList { get => _maxDaqList; set => _maxDaqList = value; }

        byte _timeCycle;
        [XmlAttribute, Category("Data")]
        public byte TimeCycle { get => _timeCycle; set => _timeCycle = value; }

        XCP_TIMESTAMP_RESOLUTION _timeUnit;
        [XmlAttribute, Category("Data")]
        public XCP_TIMESTAMP_RESOLUTION TimeUnit { get => _timeUnit; set => _timeUnit = value; }

        byte _priority;
        [XmlAttribute, Category("Data")]
        public byte Priority { get => _priority; set => _priority = value; }

        /// <summary>
        /// 65535 is kept when the keyword is absent, and it equals the DefaultValue, so the
        /// attribute is then omitted from XML.
        /// </summary>
        ushort _complementaryByPassEvtChl = UInt16.MaxValue;
        [DefaultValue(typeof(ushort), "65535"), XmlAttribute, Category("Data")]
        public ushort COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER { get => _complementaryByPassEvtChl; set => _complementaryByPassEvtChl = value; }

        XCP_ADDRESS_MODE _consistency;
        [DefaultValue(XCP_ADDRESS_MODE.NotSet), XmlAttribute, Category("Data")]
        public XCP_ADDRESS_MODE Consistency { get => _consistency; set => _consistency = value; }

        bool _eventCounterPresent = false;
        [DefaultValue(false), XmlAttribute, Category("Data.XCPpLus")]
        public bool EVENT_COUNTER_PRESENT { get => _eventCounterPresent; set => _eventCounterPresent = value; }

        /// <summary>
        /// Uses the same 65535 unset value as the bypass channel number, and is replaced only when
        /// the related-channel keyword appears.
        /// </summary>
        ushort _relatedEventChl = UInt16.MaxValue;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(typeof(ushort), "65535"), XmlAttribute, Category("Data.XCPpLus")]
        public ushort RELATED_EVENT_CHANNEL_NUMBER { get => _relatedEventChl; set => _relatedEventChl = value; }

        bool _relatedEventChlFixed = false;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(false), XmlAttribute, Category("Data.XCPpLus")]
        public bool RELATED_EVENT_CHANNEL_NUMBER_FIXED { get => _relatedEventChlFixed; set => _relatedEventChlFixed = value; }

        bool _dtoCtrDaqModeFixed = false;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(false), XmlAttribute, Category("Data.XCPpLus")]
        public bool DTO_CTR_DAQ_MODE_FIXED { get => _dtoCtrDaqModeFixed; set => _dtoCtrDaqModeFixed = value; }

        DTO_CTR_DAQ_MODE _dtoCtrDaqMode;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(DTO_CTR_DAQ_MODE.NotSet), XmlAttribute, Category("Data.XCPpLus")]
        public DTO_CTR_DAQ_MODE DTO_CTR_DAQ_MODE { get => _dtoCtrDaqMode; set => _dtoCtrDaqMode = value; }

        bool _dtoCtrStimModeFixed = false;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(false), XmlAttribute, Category("Data.XCPpLus")]
        public bool DTO_CTR_STIM_MODE_FIXED { get => _dtoCtrStimModeFixed; set => _dtoCtrStimModeFixed = value; }

        DTO_CTR_STIM_MODE _dtoCtrStimMode;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(DTO_CTR_STIM_MODE.NotSet), XmlAttribute, Category("Data.XCPpLus")]
        public DTO_CTR_STIM_MODE DTO_CTR_STIM_MODE { get => _dtoCtrStimMode; set => _dtoCtrStimMode = value; }

        bool _stimDtoCtrCopyPresent = false;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(false), XmlAttribute, Category("Data.XCPpLus")]
        public bool STIM_DTO_CTR_COPY_PRESENT { get => _stimDtoCtrCopyPresent; set => _stimDtoCtrCopyPresent = value; }

        float _cpuLoadMax = 0;
        [Description("Requires IF_DATA defined as XCPplus")]
        [DefaultValue(0f), XmlAttribute, Category("Data.XCPpLus")]
        public float CPU_LOAD_MAX { get => _cpuLoadMax; set => _cpuLoadMax = value; }

        internal A2LXCP_EVENT(int startLine) : base(startLine)
        {
            // Repeats the field initializers so that both channel numbers hold 65535 before any
            // parsing.
            _complementaryByPassEvtChl = UInt16.MaxValue;
            _relatedEventChl = UInt16.MaxValue;
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // At least eight tokens must follow startIndex, read in this fixed order. Fewer makes
            // the list indexer throw.
            var currIndex = startIndex;
            NameLong = parameterList[currIndex++];
            NameShort = parameterList[currIndex++];
            // The id is cast without a cap, so in an unchecked context 65536 would become 0.
            Id = (ushort)parameterList[currIndex++].parse2IntVal();
            DAQListType = this.parse2Enum<XCP_DAQ_LIST_TYPE>(parameterList[currIndex++], parser, false);
            // Byte-sized values are capped at 255 before the cast: 300 becomes 255, while 40
            // passes unchanged.
            MaxDAQList = (byte)Math.Min(parameterList[currIndex++].parse2IntVal(), byte.MaxValue);
            TimeCycle = (byte)Math.Min(parameterList[currIndex++].parse2IntVal(), byte.MaxValue);
            // The unit is capped to a byte and then cast to the enum, keeping the number even when
            // no named member matches it.
            TimeUnit = (XCP_TIMESTAMP_RESOLUTION)(byte)Math.Min(parameterList[currIndex++].parse2IntVal(), byte.MaxValue);
            Priority = (byte)Math.Min(parameterList[currIndex++].parse2IntVal(), byte.MaxValue);

            // Optional keywords may come in any order, and a repeated keyword overwrites the
            // earlier value. A token matching no case falls out of the switch, and the loop moves
            // past that token alone.
            while (currIndex < parameterList.Count)
            {
                var parameter = parameterList[currIndex++];
                switch (parameter)
                {
                    // Keywords with a value consume the following token, so such a keyword must
                    // not be the last token, or the indexer throws.
                    case A2LC_COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER:
                        // Capped at 65535: 70000 becomes 65535.
                        COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = (ushort)Math.Min(parameterList[currIndex++].parse2IntVal(), UInt16.MaxValue);
                        continue;

                    case A2LC_CONSISTENCY:
                        Consistency = this.parse2Enum<XCP_ADDRESS_MODE>(parameterList[currIndex++], parser, false);
                        continue;

                    // Flag keywords have no value token. Their presence sets the flag to true, and
                    // nothing in the input can set it back to false.
                    case A2LC_EVENT_COUNTER_PRESENT:
                        EVENT_COUNTER_PRESENT = true;
                        continue;

                    case A2LC_RELATED_EVENT_CHANNEL_NUMBER:
                        RELATED_EVENT_CHANNEL_NUMBER = (ushort)Math.Min(parameterList[currIndex++].parse2IntVal(), UInt16.MaxValue);
                        continue;

                    case A2LC_RELATED_EVENT_CHANNEL_NUMBER_FIXED:
                        RELATED_EVENT_CHANNEL_NUMBER_FIXED = true;
                        continue;

                    case A2LC_DTO_CTR_DAQ_MODE:
                        this.DTO_CTR_DAQ_MODE = this.parse2Enum<DTO_CTR_DAQ_MODE>(parameterList[currIndex++], parser, false);
                        continue;

                    case A2LC_DTO_CTR_DAQ_MODE_FIXED:
                        DTO_CTR_DAQ_MODE_FIXED = true;
                        continue;

                    case A2LC_DTO_CTR_STIM_MODE:
                        this.DTO_CTR_STIM_MODE = this.parse2Enum<DTO_CTR_STIM_MODE>(parameterList[currIndex++], parser, false);
                        continue;

                    case A2LC_DTO_CTR_STIM_MODE_FIXED:
                        DTO_CTR_STIM_MODE_FIXED = true;
                        continue;

                    case A2LC_STIM_DTO_CTR_COPY_PRESENT:
                        STIM_DTO_CTR_COPY_PRESENT = true;
                        continue;

                    case A2LC_CPU_LOAD_MAX:
                        // Read as a float, unlike the integer values above, and stored without a
                        // cap.
                        CPU_LOAD_MAX = parameterList[currIndex++].parse2SingleVal();
                        continue;
                }
            }
            // Returns true for any input that does not throw.
            return true;
        }
    }
}
