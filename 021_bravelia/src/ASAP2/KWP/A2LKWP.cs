/*
 * Turns a tokenized parameter list into typed properties for several KWP sub-blocks: a
 * flash-to-RAM copy description, a RAM-to-flash description, a combined variant of both, a
 * checksum routine, CAN bit-timing and network settings, and a measurement source with an optional
 * QP_BLOB. Each class overrides parseInternal, which reads a fixed run of positional tokens from
 * startIndex and then scans any remaining tokens for keyword markers that choose where the
 * following values go. A byte-array property is assigned only when its section yields at least one
 * value, so an absent or empty section leaves it null. Each parseInternal shown returns true once
 * it reaches its end.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;
using static bravelia.ASAP2.KWP.A2LKWP_COPY;
using static bravelia.ASAP2.KWP.A2LKWP_FLASH;
using static bravelia.ASAP2.KWP.A2LKWP_CHECKSUM;
using static bravelia.ASAP2.KWP.A2LKWP_CAN;
using static bravelia.ASAP2.KWP.A2LKWP_SOURCE;
using bravelia.ASAP2.KWP;

namespace bravelia.ASAP2.KWP {
    /// <summary>
    /// Holds the flash-to-RAM copy settings: a copy mode, a diagnostic mode byte and an optional
    /// COPY_PARA byte sequence.
    /// </summary>
    public sealed class A2LKWP_COPY : A2LKWP_NODE {
        internal A2LKWP_COPY(int startLine) : base(startLine) {
        }

        KWP_COPY_MODE _flashToRAMMode;
        byte _flashToRAMDiagMode = 0;
        byte[] _copyPara;

        /// <summary>
        /// DefaultValue only informs serialization and the property grid; the field itself starts
        /// at the enum's zero value until parsing sets it.
        /// </summary>
        [DefaultValue(KWP_COPY_MODE.RAM_InitByECU)]
        [XmlAttribute]
        [Category("Data")]
        public KWP_COPY_MODE FLASHToRAMMode {
            get { return _flashToRAMMode; }
            set { _flashToRAMMode = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public byte FLASHToRAMDiagMode {
            get { return _flashToRAMDiagMode; }
            set { _flashToRAMDiagMode = value; }
        }

        [Category("Data")]
        public byte[] COPY_PARA {
            get { return _copyPara; }
            set { _copyPara = value; }
        }

        /// <summary>
        /// Needs at least two tokens from startIndex, or indexing throws. Example: [mode, "0x12",
        /// COPY_PARA, "1", "2"] gives FLASHToRAMDiagMode 0x12 and COPY_PARA {1, 2}; if the third
        /// token is anything but the COPY_PARA keyword, it and everything after it are ignored.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            FLASHToRAMMode = parse2Enum<KWP_COPY_MODE>(parameterList[i++], parser);
            // The byte cast keeps only the low eight bits in the default unchecked context, so a
            // value of 0x1FF is stored as 0xFF.
            FLASHToRAMDiagMode = (byte)parameterList[i++].parse2IntVal();
            if (i < parameterList.Count) {
                var t = parameterList[i++];
                if (t == A2LC_COPY_PARA) {
                    var paraList = new List<byte>();
                    // Once COPY_PARA is seen, every remaining token is read as a number; no other
                    // keyword is recognized here.
                    while (i < parameterList.Count) {
                        paraList.Add((byte)parameterList[i++].parse2IntVal());
                    }
                    // A bare COPY_PARA keyword with nothing after it leaves COPY_PARA null rather
                    // than an empty array.
                    if (paraList.Count > 0)
                        COPY_PARA = paraList.ToArray();
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Not sealed: A2LKWP_FLASH_COPY derives from it and replaces its parsing with its own.
    /// </summary>
    public class A2LKWP_FLASH : A2LKWP_NODE {

        internal A2LKWP_FLASH(int startLine) : base(startLine) {
        }

        KWP_FLASH_MODE _ramToFlashMode;
        ushort _raramToFlashRoutineNo = 0;
        KWP_FLASH_RESULT _result;
        byte[] _copyFrame;
        byte[] _rncResult;
        byte[] _copyPara;

        [DefaultValue(KWP_FLASH_MODE.TOOLFLASHBACK)]
        [Category("Data")]
        [XmlAttribute]
        public KWP_FLASH_MODE RAMToFLASHMode {
            get { return _ramToFlashMode; }
            set { _ramToFlashMode = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public ushort RAMToFLASHRoutineNo {
            get { return _raramToFlashRoutineNo; }
            set { _raramToFlashRoutineNo = value; }
        }

        [DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        [XmlAttribute]
        [Category("Data")]
        public KWP_FLASH_RESULT Result {
            get { return _result; }
            set { _result = value; }
        }

        [Category("Data")]
        public byte[] COPY_FRAME {
            get { return _copyFrame; }
            set { _copyFrame = value; }
        }

        [Category("Data")]
        public byte[] RNC_RESULT {
            get { return _rncResult; }
            set { _rncResult = value; }
        }

        [Category("Data")]
        public byte[] COPY_PARA {
            get { return _copyPara; }
            set { _copyPara = value; }
        }

        /// <summary>
        /// Three positional tokens (mode, routine number, result) come first; after that, each
        /// COPY_FRAME, RNC_RESULT or COPY_PARA keyword redirects the following numbers into its
        /// list. Keywords may come in any order, and a repeated keyword appends to the same list.
        /// Example: [mode, "5", result, COPY_FRAME, "1", "2", RNC_RESULT, "3"] gives routine 5,
        /// COPY_FRAME {1, 2} and RNC_RESULT {3}.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            RAMToFLASHMode = parse2Enum<KWP_FLASH_MODE>(parameterList[i++], parser);
            RAMToFLASHRoutineNo = (ushort)parameterList[i++].parse2IntVal();
            Result = parse2Enum<KWP_FLASH_RESULT>(parameterList[i++], parser);

            var copyFrameList = new List<byte>();
            var rncResultList = new List<byte>();
            var copyParaList = new List<byte>();
            // Stays null until the first keyword, so no list is filled before a section starts.
            List<byte> addList = null;
            while (i < parameterList.Count) {
                var t = parameterList[i++];
                switch (t) {
                    case A2LC_COPY_FRAME:
                        addList = copyFrameList;
                        break;
                    case A2LC_RNC_RESULT:
                        addList = rncResultList;
                        break;
                    case A2LC_COPY_PARA:
                        addList = copyParaList;
                        break;
                    default:
                        // Numbers that appear before any keyword are dropped by the
                        // null-conditional call.
                        addList?.Add((byte)t.parse2IntVal());
                        break;
                }
            }
            if (copyFrameList.Count > 0)
                COPY_FRAME = copyFrameList.ToArray();

            if (rncResultList.Count > 0)
                RNC_RESULT = rncResultList.ToArray();

            if (copyParaList.Count > 0)
                COPY_PARA = copyParaList.ToArray();

            return true;
        }
    }

    /// <summary>
    /// Adds the copy mode and diagnostic mode to the flash settings. Its parser does not call the
    /// base parser but repeats the same section scan, so any change to section handling has to be
    /// made in both classes.
    /// </summary>
    public sealed class A2LKWP_FLASH_COPY : A2LKWP_FLASH {
        internal A2LKWP_FLASH_COPY(int startLine) : base(startLine) {
        }

        /// <summary>
        /// These fields are separate from those of A2LKWP_COPY, which is not a base of this class.
        /// </summary>
        KWP_COPY_MODE _flashToRAMMode;
        byte _flashToRAMDiagMode = 0;

        [DefaultValue(KWP_COPY_MODE.RAM_InitByECU)]
        [XmlAttribute]
        [Category("Data")]
        public KWP_COPY_MODE FLASHToRAMMode {
            get { return _flashToRAMMode; }
            set { _flashToRAMMode = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte FLASHToRAMDiagMode {
            get { return _flashToRAMDiagMode; }
            set { _flashToRAMDiagMode = value; }
        }

        /// <summary>
        /// Five positional tokens come first, in this order: flash mode, routine number, result,
        /// copy mode and diagnostic mode. The two copy values sit between Result and the keyword
        /// sections.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            RAMToFLASHMode = parse2Enum<KWP_FLASH_MODE>(parameterList[i++], parser);
            RAMToFLASHRoutineNo = (ushort)parameterList[i++].parse2IntVal();
            Result = parse2Enum<KWP_FLASH_RESULT>(parameterList[i++], parser);
            FLASHToRAMMode = parse2Enum<KWP_COPY_MODE>(parameterList[i++], parser);
            FLASHToRAMDiagMode = (byte)parameterList[i++].parse2IntVal();

            var copyFrameList = new List<byte>();
            var rncResultList = new List<byte>();
            var copyParaList = new List<byte>();
            List<byte> addList = null;
            while (i < parameterList.Count) {
                var t = parameterList[i++];
                switch (t) {
                    case A2LC_COPY_FRAME:
                        addList = copyFrameList;
                        break;
                    case A2LC_RNC_RESULT:
                        addList = rncResultList;
                        break;
                    case A2LC_COPY_PARA:
                        addList = copyParaList;
                        break;
                    default:
                        addList?.Add((byte)t.parse2IntVal());
                        break;
                }
            }
            if (copyFrameList.Count > 0)
                COPY_FRAME = copyFrameList.ToArray();

            if (rncResultList.Count > 0)
                RNC_RESULT = rncResultList.ToArray();

            if (copyParaList.Count > 0)
                COPY_PARA = copyParaList.ToArray();

            return true;
        }
    }


    /// <summary>
    /// Holds a checksum routine description: checksum type, active-page flag, local routine number,
    /// result kind and optional RNC_RESULT bytes.
    /// </summary>
    public sealed class A2LKWP_CHECKSUM : A2LKWP_NODE {

        internal A2LKWP_CHECKSUM(int startLine) : base(startLine) {
        }

        uint _chkSumType = 0u;
        bool _onlyOnActivePage = false;
        ushort _localRoutineNo = 0;
        KWP_FLASH_RESULT _result;
        byte[] _rncResult;

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public uint ChkSumType {
            get { return _chkSumType; }
            set { _chkSumType = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public bool OnlyOnActivePage {
            get { return _onlyOnActivePage; }
            set { _onlyOnActivePage = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public ushort LocalRoutineNo {
            get { return _localRoutineNo; }
            set { _localRoutineNo = value; }
        }

        [DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        [Category("Data")]
        [XmlAttribute]
        public KWP_FLASH_RESULT Result {
            get { return _result; }
            set { _result = value; }
        }

        [Category("Data")]
        public byte[] RNC_RESULT {
            get { return _rncResult; }
            set { _rncResult = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            // The uint cast keeps the checksum type's bit pattern, which the property grid shows
            // in hex through TCHexType.
            ChkSumType = (uint)parameterList[i++].parse2IntVal();
            // Only the exact token "1" gives true; "01", "0x1" or any other text gives false.
            OnlyOnActivePage = parameterList[i++] == "1" ? true : false;
            LocalRoutineNo = (ushort)parameterList[i++].parse2IntVal();
            Result = parse2Enum<KWP_FLASH_RESULT>(parameterList[i++], parser);

            var rncResultList = new List<byte>();
            List<byte> addList = null;
            // RNC_RESULT is the only keyword recognized here; after it, every other token is read
            // as a byte value, and tokens before it are dropped.
            while (i < parameterList.Count) {
                var t = parameterList[i++];
                if (t == A2LC_RNC_RESULT) {
                    addList = rncResultList;
                } else {
                    addList?.Add((byte)t.parse2IntVal());
                }
            }
            if (rncResultList.Count > 0)
                RNC_RESULT = rncResultList.ToArray();

            return true;
        }
    }

    /// <summary>
    /// Holds CAN settings: baud rate, sampling and bit-timing bytes, optional network limits and an
    /// optional start/stop routine number.
    /// </summary>
    public sealed class A2LKWP_CAN : A2LKWP_NODE {

        internal A2LKWP_CAN(int startLine) : base(startLine) {
        }

        uint _baudrate = 0u;
        byte _samplePoints = 0;
        byte _sampleCount = 0;
        byte _btlCycles = 0;
        byte _sjwLength = 0;
        byte _syncEdge = 0;
        NETWORK_LIMITS _networkLimits;
        ushort _StartStopRoutineNo = 0;

        [XmlAttribute]
        [Category("Data")]
        public uint Baudrate {
            get { return _baudrate; }
            set { _baudrate = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte SamplePoints {
            get { return _samplePoints; }
            set { _samplePoints = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte SampleCount {
            get { return _sampleCount; }
            set { _sampleCount = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte BTLCycles {
            get { return _btlCycles; }
            set { _btlCycles = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte SJWLength {
            get { return _sjwLength; }
            set { _sjwLength = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte SyncEdge {
            get { return _syncEdge; }
            set { _syncEdge = value; }
        }

        [Category("Data")]
        public NETWORK_LIMITS NetworkLimits {
            get { return _networkLimits; }
            set { _networkLimits = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public ushort StartStopRoutineNo {
            get { return _StartStopRoutineNo; }
            set { _StartStopRoutineNo = value; }
        }

        /// <summary>
        /// Six positional tokens come first. Example tail: [NETWORK_LIMITS, "2", "0xFF",
        /// START_STOP, "0x31"] gives WFT_MAX 2, XDL_MAX 0xFF and StartStopRoutineNo 0x31.
        /// Unrecognized tokens are skipped one at a time. A keyword at the very end without its
        /// values makes indexing throw.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            Baudrate = (uint)parameterList[i++].parse2IntVal();
            SamplePoints = (byte)parameterList[i++].parse2IntVal();
            SampleCount = (byte)parameterList[i++].parse2IntVal();
            BTLCycles = (byte)parameterList[i++].parse2IntVal();
            SJWLength = (byte)parameterList[i++].parse2IntVal();
            SyncEdge = (byte)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count) {
                var t = parameterList[i++];
                if (t == A2LC_NETWORK_LIMITS) {
                    // NetworkLimits stays null when the keyword is absent; a second NETWORK_LIMITS
                    // replaces the first object.
                    NetworkLimits = new NETWORK_LIMITS() {
                        WFT_MAX = (byte)parameterList[i++].parse2IntVal(),
                        XDL_MAX = (ushort)parameterList[i++].parse2IntVal(),
                    };
                }
                else if (t == A2LC_START_STOP) {
                    StartStopRoutineNo = (ushort)parameterList[i++].parse2IntVal();
                }
            }
            return true;
        }

        /// <summary>
        /// ExpandableObjectConverter lets the property grid expand this nested object to show its
        /// two values.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class NETWORK_LIMITS {
            byte _WFTMax = 0;
            ushort _XDLMax = 0;

            [XmlAttribute]
            public byte WFT_MAX {
                get { return _WFTMax; }
                set { _WFTMax = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort XDL_MAX {
                get { return _XDLMax; }
                set { _XDLMax = value; }
            }
        }
    }


    /// <summary>
    /// Holds a measurement source: long name, unit, rate and an optional QP_BLOB whose token layout
    /// depends on the physical layer.
    /// </summary>
    public sealed class A2LKWP_SOURCE : A2LKWP_NODE {
        /// <summary>
        /// The property grid can expand this object. Which members get filled depends on the branch
        /// taken in parseInternal, and unfilled members stay 0.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class QP_BLOB {
            KWP_PHYSICAL_LAYER _physicalLayer;
            ushort _noOfSamplings = 0;
            KWP_MEASUREMENT_MODE _measurementMode;
            ushort _blockModeID = 0;
            ushort _maxSamplingRate = 0;
            ushort _maxNoOfSignals = 0;
            ushort _maxNoOfBytes = 0;
            uint _canId = 0;
            ushort _discriminator = 0;

            [XmlAttribute]
            public KWP_PHYSICAL_LAYER PhysicalLayer {
                get { return _physicalLayer; }
                set { _physicalLayer = value; }
            }

            [XmlAttribute]
            public ushort NoOfSamplings {
                get { return _noOfSamplings; }
                set { _noOfSamplings = value; }
            }

            [XmlAttribute]
            public KWP_MEASUREMENT_MODE MeasuremntMode {
                get { return _measurementMode; }
                set { _measurementMode = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort BlockModeID {
                get { return _blockModeID; }
                set { _blockModeID = value; }
            }

            [XmlAttribute]
            public ushort MaxSamplingRate {
                get { return _maxSamplingRate; }
                set { _maxSamplingRate = value; }
            }

            [XmlAttribute]
            public ushort MaxNoOfSignals {
                get { return _maxNoOfSignals; }
                set { _maxNoOfSignals = value; }
            }

            [XmlAttribute]
            public ushort MaxNoOfBytes {
                get { return _maxNoOfBytes; }
                set { _maxNoOfBytes = value; }
            }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint CANId {
                get { return _canId; }
                set { _canId = value; }
            }

            [XmlAttribute]
            public ushort Discriminator {
                get { return _discriminator; }
                set { _discriminator = value; }
            }
        }

        internal A2LKWP_SOURCE(int startLine) : base(startLine) {
        }

        string _nameLong;
        short _cseUnit = 0;
        int _rate = 0;
        QP_BLOB _qpBlob;

        [Category("Data")]
        [XmlAttribute]
        public string NameLong {
            get { return _nameLong; }
            set { _nameLong = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public short CSEUnit {
            get { return _cseUnit; }
            set { _cseUnit = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public int Rate {
            get { return _rate; }
            set { _rate = value; }
        }

        [Category("Data")]
        public QP_BLOB QPBlob {
            get { return _qpBlob; }
            set { _qpBlob = value; }
        }

        /// <summary>
        /// Three positional tokens (name, unit, rate) come first. After them, only a QP_BLOB
        /// keyword is acted on; any other fourth token ends parsing.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) {
            int i = startIndex;

            NameLong = parameterList[i++];
            CSEUnit = (short)parameterList[i++].parse2IntVal();
            Rate = (int)parameterList[i++].parse2IntVal();
            if (i < parameterList.Count) {
                var t = parameterList[i++];
                if (A2LC_QP_BLOB == t) {
                    QPBlob = new QP_BLOB();
                    // No bounds check here, so a QP_BLOB keyword as the last token makes indexing
                    // throw.
                    t = parameterList[i++];
                    // '+' is replaced by '_' because '+' cannot appear in an enum member name, so
                    // the token could not otherwise match a member.
                    var t2 = t.Replace('+', '_');
                    QPBlob.PhysicalLayer = parse2Enum<KWP_PHYSICAL_LAYER>(t2, parser);

                    // A nonzero layer selects a six-value layout: mode, block ID, max signals, max
                    // bytes, CAN ID and discriminator, which leaves NoOfSamplings and
                    // MaxSamplingRate at 0. If the enum parse yields the zero value, the same
                    // token t is reread as NoOfSamplings, and four values follow: mode, block ID,
                    // max sampling rate and max signals. In that case CANId, Discriminator and
                    // MaxNoOfBytes stay 0.
                    if (QPBlob.PhysicalLayer > default(KWP_PHYSICAL_LAYER)) {
                        QPBlob.MeasuremntMode = parse2Enum<KWP_MEASUREMENT_MODE>(parameterList[i++], parser);
                        QPBlob.BlockModeID = (ushort)parameterList[i++].parse2IntVal();
                        QPBlob.MaxNoOfSignals = (ushort)parameterList[i++].parse2IntVal();
                        QPBlob.MaxNoOfBytes = (ushort)parameterList[i++].parse2IntVal();
                        QPBlob.CANId = (uint)parameterList[i++].parse2IntVal();
                        QPBlob.Discriminator = (ushort)parameterList[i++].parse2IntVal();
                    } else {
                        QPBlob.NoOfSamplings = (ushort)t.parse2IntVal();
                        QPBlob.MeasuremntMode = parse2Enum<KWP_MEASUREMENT_MODE>(parameterList[i++], parser);
                        QPBlob.BlockModeID = (ushort)parameterList[i++].parse2IntVal();
                        QPBlob.MaxSamplingRate = (ushort)parameterList[i++].parse2IntVal();
                        QPBlob.MaxNoOfSignals = (ushort)parameterList[i++].parse2IntVal();
                    }
                }
            }

            return true;
        }
    }
}
