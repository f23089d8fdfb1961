/*
 * Turns the flat token list of a KWP transport block into one object graph for property-grid
 * display and XML serialization. parseInternal reads the version and then picks a layout from the
 * next token. It reads any positional fields first, then runs a loop that matches keyword tokens
 * and reads each keyword's arguments in a fixed order into nested SERAM, DATA_ACCESS, K_LINE,
 * baud, timing and security objects. Repeatable sections gather in local lists and are copied to
 * arrays only after the loop.
 */
using bravelia.ASAP2;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// Transport settings for the KWP protocol, filled from one parameter token list. Which
    /// properties end up set depends on which layout parseInternal detects. Properties from the other
    /// layout keep their defaults.
    /// </summary>
    public sealed class A2LKWP_TP_BLOB : A2LKWP_NODE
    {
        /// <summary>
        /// Written directly by Enum.TryParse in parseInternal, not through the EVersion setter. It
        /// is left unchanged when the second token is not a defined member name.
        /// </summary>
        private KWP_VERSION mVersionType;
        private ushort mVersion;
        private ushort mEcuAddress;
        private ushort mTesterAddress;
        private BYTEORDER_TYPE mByteOrder;
        private KWP_STIMULATION_MODE mStimulation;
        private bool mStartDiagWithoutBdSwitch;
        private uint mProjectBaseAdress;
        private KWP_SERAM mSERAM;
        private KWP_DATA_ACCESS mDATA_ACCESS;
        private KWP_K_LINE mK_LINE;
        /// <summary>
        /// These arrays hold the repeatable sections and are assigned only at the end of
        /// parseInternal.
        /// </summary>
        private BAUD_DEF[] mBAUD_DEF;
        private KWP_TIME_DEF[] mTIME_DEF;
        private SECURITY_ACCESS[] SecurityAccess;

        [TypeConverter(typeof(TCHexType))]
        [Category("Data"), XmlAttribute]
        public ushort Version { get => mVersion; set => mVersion = value; }
        [Category("Data"), XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        [TypeConverter(typeof(TCHexType))]
        public ushort ECUAddress { get => mEcuAddress; set => mEcuAddress = value; }
        [TypeConverter(typeof(TCHexType))]
        [Description("Only valid if version is smaller v2000")]
        [Category("Data"), XmlAttribute]
        public ushort TesterAddress { get => mTesterAddress; set => mTesterAddress = value; }
        [TypeConverter(typeof(TCByteOrder))]
        [Category("Data"), XmlAttribute]
        public BYTEORDER_TYPE ByteOrder { get => mByteOrder; set => mByteOrder = value; }
        /// <summary>
        /// XmlSerializer omits this attribute when the value equals NotSet. DefaultValue does not
        /// initialize the field, which the older layout always overwrites.
        /// </summary>
        [Category("Data"), XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        [DefaultValue(KWP_STIMULATION_MODE.NotSet)]
        public KWP_STIMULATION_MODE StimulationMode { get => mStimulation; set => mStimulation = value; }
        [Category("Data"), XmlAttribute]
        [Description("Only valid if version is equal or greater v2000")]
        public KWP_VERSION EVersion { get => mVersionType; set => mVersionType = value; }
        [Category("Data"), XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        public bool StartDiagWithoutBdSwitch { get => mStartDiagWithoutBdSwitch; set => mStartDiagWithoutBdSwitch = value; }
        [Category("Data"), XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        [TypeConverter(typeof(TCHexType))]
        public uint ProjectBaseAdress { get => mProjectBaseAdress; set => mProjectBaseAdress = value; }
        /// <summary>
        /// SERAM, DATA_ACCESS and K_LINE carry no XmlAttribute, so XmlSerializer writes them as
        /// child elements. Each stays null unless its keyword appears in the token list.
        /// </summary>
        [Category("Data")]
        [Description("Only valid if version is smaller v2000")]
        public KWP_SERAM SERAM { get => mSERAM; set => mSERAM = value; }
        [Category("Data")]
        [Description("Only valid if version is equal or greater v2000")]
        public KWP_DATA_ACCESS DATA_ACCESS { get => mDATA_ACCESS; set => mDATA_ACCESS = value; }
        [Category("Data")]
        [Description("Only valid if version is equal or greater v2000")]
        public KWP_K_LINE K_LINE { get => mK_LINE; set => mK_LINE = value; }
        [Category("Data")]
        [Description("Only valid if version is smaller v2000")]
        public BAUD_DEF[] BAUD_DEFs { get => mBAUD_DEF; set => mBAUD_DEF = value; }
        [Category("Data")]
        [Description("Only valid if version is smaller v2000")]
        public KWP_TIME_DEF[] TIME_DEFs { get => mTIME_DEF; set => mTIME_DEF = value; }
        [Category("Data")]
        public SECURITY_ACCESS[] SECURITY_ACCESSs { get => SecurityAccess; set => SecurityAccess = value; }

        internal A2LKWP_TP_BLOB(int startLine) : base(startLine)
        {
        }

        #region Overrides
        /// <summary>
        /// Consumes tokens from startIndex onward and always returns true. Each section reads a
        /// fixed number of arguments with index++ and no bounds check, so a list that ends partway
        /// through a section throws ArgumentOutOfRangeException from the List indexer.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // The first token is always the numeric version, whichever layout follows.
            Version = (ushort)parameterList[index++].parse2IntVal();

            string rnd = parameterList[index++];
            // Shared by both layouts and copied to SECURITY_ACCESSs after the branch.
            List<SECURITY_ACCESS> secItems = new List<SECURITY_ACCESS>();
            // The second token decides the layout. If it parses as a KWP_VERSION, the newer layout
            // follows: byte order, then keyword sections. Otherwise the token is the ECU address
            // of the older positional layout. Only a defined member name is accepted, so a
            // plain number here takes the second path.
            if (System.Enum.IsDefined(typeof(KWP_VERSION), rnd) && System.Enum.TryParse(rnd, out mVersionType))
            {
                // In the newer layout, byte order is the only positional field and everything
                // after it is keyword-driven.
                ByteOrder = this.parse2Enum<BYTEORDER_TYPE>(parameterList[index++], parser, false);

                // Each pass takes one keyword token, and the matching case body takes that
                // keyword's arguments.
                while (index < parameterList.Count)
                {
                    string param = parameterList[index++];
                    switch (param)
                    {
                        // Reads three arguments: access mode, calc mode, delay time. Repeated
                        // sections accumulate, one entry each.
                        case A2LC_SECURITY_ACCESS:
                            secItems.Add(new SECURITY_ACCESS
                            {
                                AccessMode = (ushort)parameterList[index++].parse2IntVal(),
                                CalcMode = (ushort)parameterList[index++].parse2IntVal(),
                                Delaytime = (ushort)parameterList[index++].parse2IntVal()
                            });
                            break;
                        // Reads two addresses, then four flag tokens. A repeated DATA_ACCESS
                        // replaces the earlier object, so only the last one is kept.
                        case A2LC_DATA_ACCESS:
                            DATA_ACCESS = new KWP_DATA_ACCESS
                            {
                                AdrFLASH = (uint)parameterList[index++].parse2IntVal(),
                                AdrRAM = (uint)parameterList[index++].parse2IntVal(),
                            };
                            // A flag is set only when its token is exactly "1", so "0", "01" or a
                            // hex form leaves it clear. The four tokens map in fixed order to
                            // ReadData, VerifyCode, ReadCode and RWOnlyOnActivePage, and each new
                            // object starts with no flags set.
                            if (parameterList[index++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.ReadData;
                            if (parameterList[index++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.VerifyCode;
                            if (parameterList[index++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.ReadCode;
                            if (parameterList[index++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage;
                            break;
                        // Reads three arguments: stimulation mode, ECU address, tester address. A
                        // repeated K_LINE replaces the earlier one.
                        case A2LC_KLINE:
                            K_LINE = new KWP_K_LINE();
                            // An unrecognized stimulation token leaves the mode at the enum's zero
                            // value, unlike the older layout. The token is still consumed, so the
                            // two addresses stay aligned.
                            switch (parameterList[index++])
                            {
                                case "WuP":
                                    K_LINE.StimulationMode = KWP_STIMULATION_MODE._WuP;
                                    break;
                                case A2LC_STIMULATION5BAUD:
                                    K_LINE.StimulationMode = KWP_STIMULATION_MODE._5Baud;
                                    break;
                            }
                            K_LINE.ECUAddress = (ushort)parameterList[index++].parse2IntVal();
                            K_LINE.TesterAddress = (ushort)parameterList[index++].parse2IntVal();

                            break;
                        // An unknown token is skipped on its own, without its arguments. Those
                        // arguments are then tried as keywords and ignored, unless one matches a
                        // known keyword and starts a section there.
                        default:
                            break;
                    }
                }
            }
            else
            {
                // In the older layout the token already taken as rnd is the ECU address, so index
                // already points at the tester address. Five positional tokens follow: tester
                // address, stimulation, byte order, start-diag flag and project base address.
                ECUAddress = (ushort)rnd.parse2IntVal();
                TesterAddress = (ushort)parameterList[index++].parse2IntVal();
                // The 5-baud keyword sets _5Baud; any other stimulation token sets the mode
                // to _WuP.
                StimulationMode = parameterList[index++] == A2LC_STIMULATION5BAUD ? KWP_STIMULATION_MODE._5Baud : KWP_STIMULATION_MODE._WuP;
                ByteOrder = this.parse2Enum<BYTEORDER_TYPE>(parameterList[index++], parser, false);
                // True only for the exact token "1".
                StartDiagWithoutBdSwitch = parameterList[index++] == "1";
                ProjectBaseAdress = (uint)parameterList[index++].parse2IntVal();
                // Built up locally and copied to the properties after the loop, so any number of
                // BAUD_DEF or TIME_DEF sections, in any order, each end up in one array.
                List<BAUD_DEF> bauds = new List<BAUD_DEF>();
                List<KWP_TIME_DEF> times = new List<KWP_TIME_DEF>();
                while (index < parameterList.Count)
                {
                    string param = parameterList[index++];
                    switch (param)
                    {
                        // Reads six values, then four flag tokens. The values come in the order A,
                        // O, U, E, flash address, RAM address, so O and U are read in a different
                        // order from their declaration. The flags follow the exact-"1" rule of
                        // DATA_ACCESS, and a repeated SERAM replaces the earlier one.
                        case A2LC_DATA_SERAM:
                            SERAM = new KWP_SERAM
                            {
                                A = (uint)parameterList[index++].parse2IntVal(),
                                O = (uint)parameterList[index++].parse2IntVal(),
                                U = (uint)parameterList[index++].parse2IntVal(),
                                E = (uint)parameterList[index++].parse2IntVal(),
                                AdrFLASH = (uint)parameterList[index++].parse2IntVal(),
                                AdrRAM = (uint)parameterList[index++].parse2IntVal(),
                            };
                            if (parameterList[index++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.ReadData;
                            if (parameterList[index++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.VerifyCode;
                            if (parameterList[index++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.ReadCode;
                            if (parameterList[index++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage;
                            break;
                        // Reads three arguments: baud rate, diag mode, ik. ik is cast to ushort
                        // before it is stored in the uint property, so it stays within 0 to 65535.
                        case A2LC_BAUD_DEF:
                            bauds.Add(new BAUD_DEF
                            {
                                BaudRate = (uint)parameterList[index++].parse2IntVal(),
                                DiagMode = (ushort)parameterList[index++].parse2IntVal(),
                                ik = (ushort)parameterList[index++].parse2IntVal()
                            });
                            break;
                        // Reads six timing values in the order p1Max, p2Min, p2Max, p3Min, p3Max,
                        // p4Min. Each section adds one entry.
                        case A2LC_TIME_DEF:
                            times.Add(new KWP_TIME_DEF
                            {
                                p1Max = (ushort)parameterList[index++].parse2IntVal(),
                                p2Min = (ushort)parameterList[index++].parse2IntVal(),
                                p2Max = (ushort)parameterList[index++].parse2IntVal(),
                                p3Min = (ushort)parameterList[index++].parse2IntVal(),
                                p3Max = (ushort)parameterList[index++].parse2IntVal(),
                                p4Min = (ushort)parameterList[index++].parse2IntVal()
                            });
                            break;
                        // Same three-argument form as in the newer layout.
                        case A2LC_SECURITY_ACCESS:
                            secItems.Add(new SECURITY_ACCESS
                            {
                                AccessMode = (ushort)parameterList[index++].parse2IntVal(),
                                CalcMode = (ushort)parameterList[index++].parse2IntVal(),
                                Delaytime = (ushort)parameterList[index++].parse2IntVal()
                            });
                            break;
                        default:
                            break;
                    }
                }
                // Arrays are assigned only when non-empty, so a missing section leaves the
                // property null rather than an empty array.
                if (bauds.Count > 0)
                    BAUD_DEFs = bauds.ToArray();
                if (times.Count > 0)
                    TIME_DEFs = times.ToArray();
            }
            // Runs for both layouts and gathers the security entries of either branch.
            if (secItems.Count > 0)
                SECURITY_ACCESSs = secItems.ToArray();
            return true;
        }

        /// <summary>
        /// Prints the version as four uppercase hex digits, so 0x100 gives "KWP, Version: 0100".
        /// </summary>
        public override string ToString() => $"KWP, Version: {Version:X4}";
        #endregion

        /// <summary>
        /// Holds one security access section. ExpandableObjectConverter lets a property grid expand
        /// it into its three values.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class SECURITY_ACCESS
        {
            private ushort mAccessMode;
            private ushort mCalcMode;
            private ushort mDelaytime;

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort AccessMode { get => mAccessMode; set => mAccessMode = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort CalcMode { get => mCalcMode; set => mCalcMode = value; }
            [XmlAttribute]
            public ushort Delaytime { get => mDelaytime; set => mDelaytime = value; }
        }

        /// <summary>
        /// Holds one BAUD_DEF section of the older layout.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class BAUD_DEF
        {
            private uint mBaudRate;
            private ushort mDiagMode;
            private uint mik;

            [XmlAttribute]
            public uint BaudRate { get => mBaudRate; set => mBaudRate = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort DiagMode { get => mDiagMode; set => mDiagMode = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint ik { get => mik; set => mik = value; }
        }

        /// <summary>
        /// Holds the SERAM section of the older layout. U is backed by A2 and O by A3, so field
        /// order and property names do not line up.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_SERAM
        {
            private uint A1;
            private uint A2;
            private uint A3;
            private uint A4;
            private uint mAdrFLASH;
            private uint mAdrRAM;
            private KWP_DATA_ACCESS_FLAGS mFlags;

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint A { get => A1; set => A1 = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint U { get => A2; set => A2 = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint O { get => A3; set => A3 = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint E { get => A4; set => A4 = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint AdrFLASH { get => mAdrFLASH; set => mAdrFLASH = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint AdrRAM { get => mAdrRAM; set => mAdrRAM = value; }
            [XmlAttribute]
            public KWP_DATA_ACCESS_FLAGS Flags { get => mFlags; set => mFlags = value; }
        }

        /// <summary>
        /// Holds the DATA_ACCESS section of the newer layout. Flags combines the bits set by its
        /// four flag tokens.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_DATA_ACCESS
        {
            private uint mAdrFLASH;
            private uint mAdrRAM;
            private KWP_DATA_ACCESS_FLAGS mFlags;

            [XmlAttribute]
            public uint AdrFLASH { get => mAdrFLASH; set => mAdrFLASH = value; }
            [XmlAttribute]
            public uint AdrRAM { get => mAdrRAM; set => mAdrRAM = value; }
            [XmlAttribute]
            public KWP_DATA_ACCESS_FLAGS Flags { get => mFlags; set => mFlags = value; }
        }

        /// <summary>
        /// Holds the K_LINE section of the newer layout, which carries the stimulation mode and
        /// both addresses that the older layout keeps on the outer object.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_K_LINE
        {
            KWP_STIMULATION_MODE mStimulation;
            ushort mEcuAddress;
            ushort mTesterAddress;

            [XmlAttribute]
            public KWP_STIMULATION_MODE StimulationMode { get => mStimulation; set => mStimulation = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort ECUAddress { get => mEcuAddress; set => mEcuAddress = value; }
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort TesterAddress { get => mTesterAddress; set => mTesterAddress = value; }
        }
    }
}
