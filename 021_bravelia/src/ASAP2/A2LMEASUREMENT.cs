using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// One element of a DAQ list: a measurement together with the flat index of the matrix entry it
    /// stands for, plus the preferred event channels, which may be null when none are preset.
    /// </summary>
    public sealed class DAQMeasurement
    {
        #region Fields

        public readonly A2LMEASUREMENT Measurement;
        public readonly int Index;
        public readonly IList<ushort> DesiredEventChannels;

        #endregion

        #region Constructors

        /// <summary>
        /// Create a DAQ measurement element
        /// </summary>
        /// <param name="measurement"></param>
        /// <param name="index"></param>
        /// <param name="desiredEventChannels"></param>
        public DAQMeasurement(A2LMEASUREMENT measurement, int index = 0, IList<ushort> desiredEventChannels = null)
        {
            Measurement = measurement;
            Index = index;
            DesiredEventChannels = desiredEventChannels;
        }

        #endregion
    }

    /// <summary>
    /// <para>
    /// A MEASUREMENT designates a variable value of an ECU.
    /// A value can be a single value, or a 1-,  2- or 3-dimensional field of values
    /// of data type UBYTE/SBYTE,  UWORD/SWORD, ULONG/SLONG.
    /// The value could stand for an input signal or for an output signal
    /// or it may be used for adaption.
    /// It is defined by an RAM address in the ECU and a conversion formula into a physical value.
    /// This conversion formula is defined in the COMPU_METHOD section.
    /// The value may have a limit range; if so, the ASAM-MCD 2MC system checks
    /// the range for violation errors.
    /// Some calibration systems allow variations of MEASUREMENT input values during
    /// aunning ECU program if certain circumstances are fulfilled, the so-called
    /// XCP (Universal Calibration Protocol).
    /// This is described by object lists in secondary files.
    /// Th esefiels start with IF_DATA XCP.<br></br>
    /// . If bit_mask is set, the bit value stored in the location MAX_EDIT within the ECU
    /// is interpreted to represent a logical state; in this case the bit_mask may be
    /// used to separate one logical state from another.
    /// For a complete list of feature definitions see: "ASAP2 Meta Language Specification V1.7"<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin MEASUREMENT
    ///		oldname
    ///		string
    ///		data_type
    ///		conv
    ///		resol
    ///		acc
    ///		addr
    ///		lower_limit
    ///		upper_limit
    ///		( display_ident )
    ///		( symbol_link )
    ///		( format )
    ///		( phys_unit )
    ///		( layout )
    ///		( bit_mask )
    ///		( byte_order )
    ///		( ecu_address )
    ///		( error_mask )
    ///		( calibration_access )
    ///		( discrete )
    ///		( dependent )
    ///		( deposit )
    ///		( name )
    ///		( max_refresh )
    ///		( ref_mem_segment )
    ///		( read_only )
    ///		( sym_link )
    ///		( var_addr_mode )
    ///		( virtual )
    ///		( virtual_characteristic )
    ///		( var_characteristic )
    ///		( var_forbidden_comb )
    ///		( var_criterion )
    ///		( var_naming )
    ///		( var_implement )
    ///		( var_separator )
    /// /end MEASUREMENT
    /// </b></code>
    /// </para>
    /// <para>At data_type we often find:<br></br>
    /// . BYTE
    ///		Signed 8 bit integer, type char, take care of compilers which use
    ///		unsigned 8 bit as "char"
    /// , UBYTE
    ///		Unsigned 8 bit integer, C-Type "unsigned char"
    /// , UWORD
    ///		Unsigned 16 bit integer, C-Type "unsigned short"
    /// , ULONG
    ///		Unsigned 32 bit integer, C-Type "unsigned long"
    /// , F32
    ///		floating point with min 6 digits, C-Type "float"
    /// , F64
    ///		floating point with min 12 digits, C-Type "double"
    /// </para>
    /// <para><b>
    /// displayIdent         References a IF_DATA DISPLAY Block.<br></br>
    /// symbolLink            References a IF_DATA A2ML CANAPE_ADDRESS_MAPPING Block.<br></br>
    /// </b></para>
    /// </summary>
    public sealed class A2LMEASUREMENT : A2LCONVERSION_REF
    {
        #region Fields

        DATA_TYPE mDataType;
        INDEX_MODE mLayout;
        /// <summary>
        /// A measurement defaults to a resolution of one, which matches the attribute's
        /// DefaultValue, so serialization leaves it out when unchanged.
        /// </summary>
        int mResolution = 1;
        double mAccuracy;
        /// <summary>
        /// All bits set means no mask is applied; the description summary prints the mask only when
        /// it differs from this.
        /// </summary>
        UInt64 mBitMask = UInt64.MaxValue;
        UInt64 mErrorMask;
        bool mDiscrete;
        bool mReadWrite;
        int[] mMatrixDim;
        ADDR_TYPE mAddrType;

        #endregion

        #region Constructors

        /// <summary>
        /// Create MEASUREMENT element from parser with startline info
        /// </summary>
        /// <param name="startLine"></param>
        internal A2LMEASUREMENT(int startLine) : base(startLine)
        {
        }
        /// <summary>
        /// Create MEASUREMENT element from type-definition
        /// </summary>
        /// <param name="module"></param>
        /// <param name="instance"></param>
        /// <param name="tdMeasurement"></param>
        internal A2LMEASUREMENT(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_MEASUREMENT tdMeasurement)
            : base(module, instance, tdMeasurement)
        {
            DataType = tdMeasurement.DataType;
            Layout = tdMeasurement.Layout;
            Resolution = tdMeasurement.Resolution;
            Accuracy = tdMeasurement.Accuracy;
            BitMask = tdMeasurement.BitMask;
            ErrorMask = tdMeasurement.ErrorMask;
            Discrete = tdMeasurement.Discrete;
            AddrType = tdMeasurement.AddrType;

            // The array is cloned so that the instance and its type definition never share one
            // dimension array.
            if (tdMeasurement.MatrixDim != null)
                MatrixDim = (int[])tdMeasurement.MatrixDim.Clone();

            // Must run only after every value has been copied from the type definition.
            this.addFromInstance(module, A2LType.MEASUREMENT, tdMeasurement); // has to be after finished creating characteristic
            // The project dictionary is keyed by Name, so an instance with a name already present
            // replaces the earlier entry instead of being added twice.
            module.getParent<A2LPROJECT>().MeasDict[Name] = this; // add to dict AFTER write-protections is set within this.addFromInstance
        }

        #endregion

        #region A2ML Attributes

        [Category("Data")]
        [ReadOnly(true)]
        [XmlAttribute]
        public DATA_TYPE DataType
        {
            get => mDataType;
            set => mDataType = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(INDEX_MODE.NotSet)]
        public INDEX_MODE Layout
        {
            get => mLayout;
            set => mLayout = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(1)]
        public int Resolution
        {
            get => mResolution;
            set => mResolution = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(0d)]
        public double Accuracy
        {
            get => mAccuracy;
            set => mAccuracy = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(UInt64), "0xFFFFFFFFFFFFFFFF")]
        [TypeConverter(typeof(TCHexType))]
        public UInt64 BitMask
        {
            get => mBitMask;
            set => mBitMask = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(typeof(UInt64), "0x0000000000000000")]
        [TypeConverter(typeof(TCHexType))]
        public UInt64 ErrorMask
        {
            get => mErrorMask;
            set => mErrorMask = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(false)]
        public bool Discrete
        {
            get => mDiscrete;
            set => mDiscrete = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(false)]
        public bool ReadWrite
        {
            get => mReadWrite;
            set => mReadWrite = value;
        }

        [Category("Data")]
        public int[] MatrixDim
        {
            get => mMatrixDim;
            set => mMatrixDim = value;
        }

        [Category("Data")]
        [XmlAttribute]
        [DefaultValue(ADDR_TYPE.DIRECT)]
        public ADDR_TYPE AddrType
        {
            get => mAddrType;
            set => mAddrType = value;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Build the MEASUREMENT element from the parsed parameters
        /// </summary>
        /// <returns></returns>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The base build consumes the name and the long identifier, so the fixed fields start
            // two parameters further on.
            base.parseInternal(parser, ref parameterList, startIndex);

            int param = startIndex + 2;

            DataType = parse2Enum<DATA_TYPE>(parameterList[param++], parser);
            mConversion = parameterList[param++];
            Resolution = (int)parameterList[param++].parse2IntVal();
            Accuracy = parameterList[param++].parse2DoubleVal(false);
            double lowerLimit = parameterList[param++].parse2DoubleVal(false);
            double upperLimit = parameterList[param++].parse2DoubleVal(false);
            // Limits given in reverse order are swapped, so LowerLimit is never greater than
            // UpperLimit.
            LowerLimit = Math.Min(lowerLimit, upperLimit);
            UpperLimit = Math.Max(lowerLimit, upperLimit);

            int arraySize = 0;

            // read other optional fields
            while (param < parameterList.Count)
            {
                // Keywords not listed below are skipped one token at a time, so any values that
                // follow them are read as keywords in turn.
                string attr = parameterList[param++];
                switch (attr)
                {
                    // SYMBOL_LINK carries two values, the symbol name and then its offset.
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[param++];
                        SymbolOffset = (int)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_Format:
                        mFormat = parameterList[param++];
                        break;
                    case A2LC_PhysUnit:
                        mPhysUnit = parameterList[param++];
                        break;
                    case A2LC_ByteOrder:
                        mByteOrder = parse2Enum<BYTEORDER_TYPE>(parameterList[param++], parser);
                        break;
                    case A2LC_Layout:
                        Layout = parse2Enum<INDEX_MODE>(parameterList[param++], parser);
                        break;
                    // MAX_REFRESH carries two values, the scaling unit and then the rate.
                    case A2LC_MaxRefresh:
                        MaxRefreshUnit = (ScalingUnits)parameterList[param++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_ModelLink:
                        ModelLink = parameterList[param++];
                        break;
                    case A2LC_EcuAdr:
                        Address = (UInt32)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_EcuAdrExt:
                        AddressExtension = (Int32)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_BitMask:
                        BitMask = (UInt64)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_ErrorMask:
                        ErrorMask = (UInt64)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_CalAccess:
                        CalibAccess = parse2Enum<CALIBRATION_ACCESS>(parameterList[param++], parser);
                        break;
                    // Flag keywords such as DISCRETE and READ_WRITE take no value, so param is not
                    // advanced again.
                    case A2LC_Discrete:
                        Discrete = true;
                        break;
                    case A2LC_ReadWrite:
                        ReadWrite = true;
                        break;
                    case A2LC_DisplayId:
                        mDisplayName = parameterList[param++];
                        break;
                    case A2LC_RefMemSeg:
                        mMemorySegmentRef = parameterList[param++];
                        break;
                    case A2LC_MatrixDim:
                        MatrixDim = A2LParser.parseIntArray(ref param, ref parameterList);
                        break;
                    case "ARRAY_SIZE":
                        arraySize = (int)parameterList[param++].parse2IntVal();
                        break;
                    case A2LC_ADDRESS_TYPE:
                        AddrType = parse2Enum<ADDR_TYPE>(parameterList[param++], parser);
                        break;
                }
            }

            // ARRAY_SIZE only fills in MatrixDim when no MATRIX_DIM was given, and a size of one
            // or less leaves the measurement scalar.
            if (arraySize > 1 && MatrixDim == null)
                MatrixDim = new int[] { arraySize };

            return true;
        }

        /// <summary>
        /// Get the count of elements (matrix and related elements)
        /// </summary>
        /// <returns></returns>
        public int GetArraySize()
        {
            // With no MatrixDim the count is one. Dimensions 4, 3 and 2 give 24, and any zero
            // dimension gives zero.
            int numElements = 1;
            if (MatrixDim != null)
            {
                foreach (int s in MatrixDim)
                    numElements *= s;
            }
            return numElements;
        }

        /// <summary>
        /// Get the memory address related to the given matrix entry
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public UInt32 GetAddressOffset(int x, int y)
        {
            // A measurement with no dimensions always sits at offset zero.
            if (MatrixDim == null)
                return 0;

            int maxX = MatrixDim[0];
            // The layout is row-major over the first dimension. For a 2-byte type with
            // MatrixDim[0] = 8, entry x=3, y=2 is at offset 2 * (2*8 + 3) = 38.
            return (UInt32)(DataType.getSizeInByte() * ((y * maxX) + x));
        }
        /// <summary>
        /// Get all referencing nodes using the MEASUREMENT
        /// </summary>
        /// <returns></returns>
        public override A2LNODE[] getRefNodes()
        {
            A2LPROJECT project = getParent<A2LPROJECT>();
            List<A2LNODE> nodes = new List<A2LNODE>();
            // Axis points count as users only through their own RefMeasurement. Characteristics
            // count only when they are curve, map or higher-dimensional types.
            foreach (A2LRECORD_LAYOUT_REF recordLayout in project.CharDict.Values)
            {
                if (recordLayout is A2LAXIS_PTS axisPts)
                {
                    if (axisPts.RefMeasurement == this)
                        nodes.Add(axisPts);
                    continue;
                }

                // This cast assumes every entry that is not an axis-points object is a
                // characteristic.
                A2LCHARACTERISTIC c = recordLayout as A2LCHARACTERISTIC;
                switch (c.CharType)
                {
                    case CHAR_TYPE.CURVE:
                    case CHAR_TYPE.MAP:
                    case CHAR_TYPE.CUBOID:
                    case CHAR_TYPE.CUBE_4:
                    case CHAR_TYPE.CUBE_5:
                        // A characteristic is added at most once, even when several axes or its
                        // comparison quantity all refer to this measurement.
                        bool added = false;

                        // per axis
                        foreach (A2LAXIS_DESCR a in c.enumChildNodes<A2LAXIS_DESCR>())
                        {
                            if (a.RefMeasurement == this)
                            {
                                nodes.Add(c);
                                added = true;
                                break;
                            }
                        }
                        if (!added && c.RefComparisonQuantity == this)
                            nodes.Add(c);
                        
                        break;
                }
            }
            return nodes.ToArray();
        }

        /// <summary>
        /// Convert value to string representation using the format and data type
        /// </summary>
        /// <param name="value"></param>
        /// <param name="format"></param>
        /// <returns></returns>
        public string ToStringValue(double value, ValueObjectFormat format)
        {
            return toStringValue(value, format, DataType);
        }

        /// <summary>
        /// Get the byte size of the underlying type
        /// </summary>
        /// <returns></returns>
        public override int getMemorySize()
        {
            // This is the total byte size of all elements. For example, a 4-byte type with 24
            // elements gives 96 bytes.
            return DataType.getSizeInByte() * GetArraySize();
        }

        /// <summary>
        /// Build a list of DAQ measurements
        /// </summary>
        /// <param name="measurements"></param>
        /// <returns></returns>
        public static IList<DAQMeasurement> BuildDAQMeasurements(IEnumerable<A2LMEASUREMENT> measurements, DAQEventType eventType = DAQEventType.None)
        {
            List<DAQMeasurement> daqMeasurements = new List<DAQMeasurement>();

            foreach (A2LMEASUREMENT m in measurements)
            {
                // Each matrix entry becomes its own DAQ element, and all of them share the same
                // channel array.
                int size = m.GetArraySize();

                ushort[] desiredChannels = m.GetPresetDAQEvents(eventType);

                // Add all matrix entries
                for (int i = 0; i < size; i++)
                    daqMeasurements.Add(new DAQMeasurement(m, i, desiredChannels));
            }

            return daqMeasurements;
        }

        /// <summary>
        /// Get the preset DAQ event based on event type
        /// </summary>
        /// <param name="eventType"></param>
        /// <returns></returns>
        public ushort GetPresetDAQEvent(DAQEventType eventType)
        {
            ushort[] values = GetPresetDAQEvents(eventType);
            // ushort.MaxValue is the value that means no preset event. The description summary
            // relies on this and prints only values below it.
            if (values == null || (values != null && values.Length < 1))
                return ushort.MaxValue;

            return values[0];
        }
        /// <summary>
        /// Get all preset DAQ events based on event type
        /// </summary>
        /// <param name="eventType"></param>
        /// <returns></returns>
        public ushort[] GetPresetDAQEvents(DAQEventType eventType)
        {
            switch (eventType)
            {
                case DAQEventType.XCP:
                    A2LXCP_DAQ_EVENT pd = getNode<A2LXCP_DAQ_EVENT>(true);
                    if (pd != null && pd.Events?.Length > 0)
                        return pd.Events;
                    break;
                case DAQEventType.CCP:
                    A2LCCP_KP_BLOB pb = getNode<A2LCCP_KP_BLOB>(false);
                    if (pb != null && pb.Rasters?.Length > 0)
                        return pb.Rasters;
                    break;
            }
            // This also returns null for DAQEventType.None and any other type not handled above.
            return null; // signal not available
        }
        /// <summary>
        /// Add a preset DAQ event based on event type
        /// </summary>
        /// <param name="eventType"></param>
        /// <param name="evt"></param>
        public void AddPresetDAQEvent(DAQEventType eventType, ushort evt, int index = -1)
        {
            switch (eventType)
            {
                case DAQEventType.XCP:
                    // The XCP event node stands in the measurement's IF_DATA, so it is looked up
                    // recursively, unlike the CCP lookup that passes false.
                    A2LXCP_DAQ_EVENT presetDAQEvent = getNode<A2LXCP_DAQ_EVENT>(true);
                    if (presetDAQEvent == null)
                    {
                        presetDAQEvent = new A2LXCP_DAQ_EVENT(-1) { Type = A2LType.DAQ_EVENT, Name = A2LC_FIXED_EVENT_LIST };
                        // IF_DATA.Content
                        A2LIF_DATA ifData = getNode<A2LIF_DATA>(false);
                        if (ifData == null)
                        {
                            // This assignment sets Content to A2LC_XCP.
                            ifData = new A2LIF_DATA(-1) { Content = A2LC_XCP };
                            addChild(ifData);
                        }
                        ifData.addChild(presetDAQEvent);
                    }

                    List<ushort> evts = presetDAQEvent.Events == null ?
                        new List<ushort>() :
                        new List<ushort>(presetDAQEvent.Events);

                    // An index past the end, or any negative index, appends the event instead of
                    // inserting it.
                    if (index > -1 && evts.Count > index)
                        evts.Insert(index, evt);
                    else
                        evts.Add(evt);

                    presetDAQEvent.Events = evts.ToArray();
                    break;
                case DAQEventType.CCP:
                    A2LCCP_KP_BLOB pb = getNode<A2LCCP_KP_BLOB>(false);
                    if (pb == null)
                    {
                        // A new KP_BLOB takes the measurement's address, its address extension,
                        // and its full memory size.
                        pb = new A2LCCP_KP_BLOB(this, -1, -1, A2LType.KP_BLOB)
                        {
                            AddressExt = (ushort)AddressExtension,
                            Address = Address,
                            Size = (uint)getMemorySize()
                        };
                        addChild(pb);
                    }

                    List<ushort> assigned = pb.Rasters == null ?
                        new List<ushort>() :
                        new List<ushort>(pb.Rasters);

                    if (index > -1 && assigned.Count > index)
                        assigned.Insert(index, evt);
                    else
                        assigned.Add(evt);

                    pb.Rasters = assigned.ToArray();
                    break;
                default:
                    // Only XCP and CCP can be modified; any other type throws.
                    throw new NotSupportedException(eventType.ToString());
            }
        }

        /// <summary>
        /// Compute string for description
        /// </summary>
        /// <returns></returns>
        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            try
            {
                addMaxText(sb, Description);
                string unit = (string.IsNullOrEmpty(Unit) ? string.Empty : Unit);

                sb.Append($"\n\nAddress:\t\t0x{Address:X}\n");
                sb.Append($"Data type:\t{DataType}\n");

                // The bitmask is shown only when it narrows the value, and the error mask only
                // when it is nonzero.
                if (BitMask != UInt64.MaxValue)
                    sb.Append($"Bitmask:\t\t0x{BitMask:X}\n");
                if (ErrorMask != UInt64.MinValue)
                    sb.Append($"Errormask:\t{ErrorMask:X}\n");

                sb.Append($"Limits:\t\t{LowerLimit}..{UpperLimit} {unit}\n");

                // The conversion line is left out when the reference is the default compu method
                // or the identity compu method.
                if (A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod && A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod)
                    sb.Append($"Conversion:\t{mConversion}\n");

                // Check for DIM
                if (MatrixDim != null)
                {
                    sb.Append($"Dimensions:\t");
                    foreach (int d in MatrixDim)
                        sb.Append($"{d}x");
                    // The trailing 'x' after the last dimension becomes a line break, so
                    // dimensions 4 and 3 print as "4x3" followed by a newline.
                    sb.Replace('x', '\n', sb.Length - 1, 1);
                }

                ushort xcpPredifined = GetPresetDAQEvent(DAQEventType.XCP);
                if (xcpPredifined < ushort.MaxValue)
                    sb.Append($"XCP Preset Event:\t{xcpPredifined}");

                ushort ccpPredifined = GetPresetDAQEvent(DAQEventType.CCP);
                if (ccpPredifined < ushort.MaxValue)
                    sb.Append($"{(xcpPredifined < ushort.MaxValue ? "\n" : string.Empty)}CCP Preset Event:\t{ccpPredifined}");
            }
            catch { }
            return getDescriptionAndAnnotation(sb.ToString(), addUserObjects, maxLines);
        }

        #endregion
    }
}
