using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
	/// <summary>
	/// (AXIS_DESCR) Breakpoints can be explicitly enumerated once in an AXIS_PTS-object and bereferenced from all CHARACTERISTIC objects.
	/// An AXIS_DESCR is used as job offset for the start address given at the AXIS_PTS location.
	/// Overview of scenarios for the contents:
	/// * No axis points available -> no AXIS_DESCR
	/// * Std_axis -> only attribute of job "valuepairs"
	/// * Com_axis -> only inside COMPU_VTAB or COMPU_VTAB_RANGE(contains a list of readable identifiers instead of numerics conversion)
	/// * Res_axis+Curve_axis -> only inside axis_pts only to describe the behaviour of all CURVE_AXIS-CHARACTERISTICs which can be derived from the axis (e.g. KFACT)
	/// * Fix_Axis+Std_Axis -> fix_axis-job-call, if fix_axis is self-describing otherwise std_axis.
	/// </summary>
	public sealed class A2LAXIS_DESCR : A2LNODE
	{
		/// <summary>
		/// Raw byte order as read from the file or assigned through the setter; NotSet here means
		/// the module-wide value applies.
		/// </summary>
		private BYTEORDER_TYPE _ByteOrder_;
		private string _UnitConversion; // Ref2COMPU_METHOD
		private string _Format;
		private string _PhysUnit_;
		private string _MeasReference;
		private string _AxisPtsRef;
		private string _CurveAxisRef;
		private DEPOSIT_TYPE _Deposit;
		private A2LCOMPU_METHOD _compuMethod;
		private A2LMEASUREMENT _refMeasurement;
		private A2LRECORD_LAYOUT_REF _refAxisPtsRef, _refCurveAxisRef;
		/// <summary>
		/// Resolved byte order cached by the getter; NotSet means not yet resolved, so it is looked
		/// up again on the next read.
		/// </summary>
		private BYTEORDER_TYPE _byteOrder;

		internal A2LAXIS_DESCR(int startLine) : base(startLine)
		{
			// NaN marks "not given in the file", since 0 would be a valid step size; parsing
			// overwrites it only when the keyword appears.
			StepSize = double.NaN;
			MaxGrad = double.NaN;
		}

		/// <summary>
		/// [Ref2COMPU_METHOD]
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(TCConversionRef))]
		public string Conversion
		{
			get { return _UnitConversion; }
			set
			{
				// Changing the conversion clears the cached compu method and unit, so the next
				// read resolves both against the new name.
				_compuMethod = null;
				CachedUnit = null;
				_UnitConversion = value;
			}
		}

		/// <summary>
		/// Lower limit
		/// </summary>
		[XmlAttribute]
		[Category("Data.Limit")]
		public double LowerLimit { get; set; }

		/// <summary>
		/// Upper limit
		/// </summary>
		[XmlAttribute]
		[Category("Data.Limit")]
		public double UpperLimit { get; set; }

		/// <summary>
		/// Not used in case of enumerated axis points with a fixed conversion
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public double StepSize { get; set; }

		/// <summary>
		/// Maximum allowed gradient between two axis-points (for monotony test).
		/// Monotony test is only done if MAX_GRAD is specified and NOT_MONOTONE bit is not set.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public double MaxGrad { get; set; }

		/// <summary>
		/// Inherited from MODULE if NotSet.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(TCByteOrderWithNotSet))]
		[Description("If not explicitly set, the value from A2LMOD_COMMON is taken.")]
		public BYTEORDER_TYPE ByteOrder
		{
			get
			{
				// Resolved lazily: the axis's own value wins, otherwise the module's MOD_COMMON
				// byte order is used. The result is cached until the setter or resetAutoProperties
				// clears it.
				if (_byteOrder == BYTEORDER_TYPE.NotSet)
				{
					_byteOrder = _ByteOrder_;
					if (_byteOrder == BYTEORDER_TYPE.NotSet)
						_byteOrder = getParent<A2LMODULE>().getNode<A2LMOD_COMMON>().BYTE_ORDER;
				}
				return _byteOrder;
			}
			set
			{
				_ByteOrder_ = value;
				// Clearing the cache rather than copying value here keeps a NotSet assignment
				// falling back to the module value.
				_byteOrder = BYTEORDER_TYPE.NotSet; // will be set at first access by Property
			}
		}

		/// <summary>
		/// Helps the calibration system to handle scaling conversion tables, i.e. axis which displays correctly.
		/// The primary (first) axis is monotone by its definition. In case the monotony of the other axes is not guaranteed, use this attribute.
		/// If MONOTONY is ommitted, monotony is unknown.
		/// If the monotony is known to increase but not guaranteed to be strictly increasing use INCREASE.
		/// If the monotony is known to be strictly increasing, use STRICTLY_INCREASE.
		/// If the monotony is known to decrease but not grauanteed to be strictly decreasing, use DECREASE.
		/// If the monotony is known to be strictly decreasing, use STRICTLY_DECREASE.
		/// If the monotony is known not to be monotone, use NOT_MONOTONE.
		/// Note that NOT_MONOTONE simply turns off CDF&#39;s monotony test.
		/// It does not help to avoid a CDF-Error 90:non-monotone axispoints.
		/// </summary>
		[DefaultValue(MONOTONY_TYPE.NotSet)]
		[XmlAttribute]
		[Category("Data")]
		public MONOTONY_TYPE Monotony { get; set; }

		/// <summary>
		/// Caches the resolved unit. The Unit and Conversion setters clear it, so a changed compu
		/// method or physical unit is seen on the next read.
		/// </summary>
		private string CachedUnit { get; set; }

		/// <summary>
		/// Describes display format. If omitted, the COMPUMETHOD format will be used.
		/// </summary>
		[XmlAttribute]
		[TypeConverter(typeof(TCFormatRef))]
		[Category("Data")]
		public string Format
		{
			get
			{
				// An explicit format wins; an empty string counts as unset and falls through to
				// the compu method.
				if (_Format?.Length > 0)
					return _Format;

				// Falls back to the compu method's format without storing it, so a changed
				// conversion is seen on the next read and IsFormatNotSet is unaffected.
				return RefCompuMethod?.Format;
			}
			set => _Format = value;
		}

		[Browsable(false)]
		public bool IsFormatNotSet
		{
			get
			{
				// True only when no own format was ever stored and the conversion resolves to one
				// of the two shared compu method instances; reference comparison is used, not
				// equality.
				return _Format == null && (ReferenceEquals(RefCompuMethod, A2LCOMPU_METHOD.mDefaultCompuMethod) || ReferenceEquals(RefCompuMethod, A2LCOMPU_METHOD.mErrorCompuMethod));
			}
		}

		/// <summary>
		/// Describes the axes character
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public AXIS_TYPE AxisType { get; set; }

		/// <summary>
		/// [Ref2A2L_MEASUREMENT]
		/// Points to a measurement which contains the necessary scaling information.
		/// The measurement object referenced by INPUT_QUANTITY can also be an axis description for a curve axis, provided that
		/// * the same name is not referenced by one or more record_layouts.
		/// * it is not a referenced in a COMPU_VTAB.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(TCMeasurementRef))]
		public string InputQuantity
		{
			get { return _MeasReference; }
			set
			{
				// Drops the cached measurement so RefMeasurement looks up the new name.
				_refMeasurement = null;
				_MeasReference = value;
			}
		}

		/// <summary>
		/// Implicit maximum number of points in an axis.
		/// This value is used when trying to determine the axis length of an AXIS_DESCR, which
		/// is contained within a characteristic.
		/// The parameter MAX_AXIS_POINTS does not limit the number of axis points which can be
		/// read from the ECU.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public int MaxAxisPoints { get; set; }

		/// <summary>
		/// Defines values that can be displayed but are still out of limits,
		/// which means they are wrong, but not illegal.
		/// Values outside these limits are therefore still written to the ECU.
		/// </summary>
		[XmlAttribute]
		[Category("Data.Limit")]
		public double LowerLimitEx { get; set; }

		/// <summary>
		/// Defines values that can be displayed but are still out of limits,
		/// which means they are wrong, but not illegal.
		/// Values outside these limits are therefore still written to the ECU.
		/// </summary>
		[XmlAttribute]
		[Category("Data.Limit")]
		public double UpperLimitEx { get; set; }

		/// <summary>
		/// Indicates that the description is marked as read only.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		[DefaultValue(false)]
		public bool ReadOnly { get; set; }

		/// <summary>
		/// [Ref2A2L_RECORD_LAYOUT]
		/// A reference to an AXIS_PTS. (mostly the same as specified in REF_CHARACTERISTIC inside the referencing CHARACTERISTIC).
		/// This additional reference to the AXIS_PTS allows reconstruction of the characteristic (referenced by the CHARACTERISTIC)
		/// solely with the AXIS_DESCR.
		/// (an additional query of the CHARACTERISTIC for the AXIS_PTS is not necessary)
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public string AxisPtsRef
		{
			get { return _AxisPtsRef; }
			set { _AxisPtsRef = value; _refAxisPtsRef = null; }
		}

		/// <summary>
		/// [Ref2A2L_RECORD_LAYOUT]
		/// Required for curve axis.
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		public string CurveAxisRef
		{
			get { return _CurveAxisRef; }
			set { _CurveAxisRef = value; _refCurveAxisRef = null; }
		}

		/// <summary>
		/// Indicates whether the axis points in the ECU memory are absolute or relative to the reference value.
		/// If omitted, ABSOLUTE is the default.
		/// If relative axis points are used, it must be taken into account that the axis points which are
		/// stored in the ECU are not used directly as breakpoints in a characteristic's graph.
		/// Depending on the mode of calculation, either the axis point of the reference axis is added to
		/// (RELATIVE_AXIS_POINTS_SEGMENT), or multiplied with (RELATIVE_AXIS_POINTS_GRADIENT), the axis points in the case of RELATIVE_AXIS_POINTS the basis in the case of
		/// RELATIVE_BASE)
		/// Detailed information on the calculation modes - which seem to be far from being
		/// intuitive, - can be found in A2L-Converter Ref. [Ref. 13, chapter 6.5].
		/// </summary>
		[DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
		[ReadOnly(true)]
		[Category("Data")]
		public DEPOSIT_TYPE Deposit
		{
			// Not cached: NotSet is resolved from the module's MOD_COMMON on every read, so a
			// change there is picked up at once.
			get => _Deposit == DEPOSIT_TYPE.NotSet ? getParent<A2LMODULE>().getNode<A2LMOD_COMMON>().DEPOSIT : _Deposit;
			set => _Deposit = value;
		}

		[DefaultValue(null)]
		[Category("Data")]
		public FIX_AXIS_PAR FixAxisPar { get; set; }

		[Category("Data")]
		[DefaultValue(null)]
		public FIX_AXIS_PAR_DIST FixAxisParDist { get; set; }

		/// <summary>
		/// Physical unit for hovering over the "hot spot" of the axis in the 3-d graph.
		/// (e.g. pop-up "Engine Speed - rpm", if watching the hot spot in X-axis when applying a mouse pointer over it.)
		/// </summary>
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(TCUnitRef))]
		public string Unit
		{
			get
			{
				if (CachedUnit != null)
					return CachedUnit;

				// An empty physical unit counts as absent, so the compu method's unit is shown
				// instead.
				if (!string.IsNullOrEmpty(_PhysUnit_))
					CachedUnit = _PhysUnit_;
				else
					CachedUnit = RefCompuMethod?.Unit;
				return CachedUnit;
			}
			set
			{
				_PhysUnit_ = value;
				CachedUnit = null;
			}
		}

		[ReadOnly(true)]
		[Category("Data")]
		[XmlIgnore]
		public A2LMEASUREMENT RefMeasurement
		{
			get
			{
				// "NO_INPUT_QUANTITY" is a placeholder name and never a real measurement, so it
				// resolves to null.
				if (string.IsNullOrEmpty(InputQuantity) || InputQuantity == "NO_INPUT_QUANTITY")
					return null;

				// A name that is not in the dictionary leaves null, so the lookup is retried on
				// every read.
				if (_refMeasurement == null)
					getParent<A2LPROJECT>().MeasDict.TryGetValue(InputQuantity, out _refMeasurement);

				return _refMeasurement;
			}
		}

		[ReadOnly(true)]
		[Category("Data")]
		[XmlIgnore]
		public A2LCOMPU_METHOD RefCompuMethod
		{
			get
			{
				// A failed lookup leaves null, so it is retried on every read instead of being
				// cached.
				if (_compuMethod == null)
					getCompuMethod(getParent<A2LPROJECT>().CompDict, _UnitConversion, out _compuMethod);
				return _compuMethod;
			}
		}

		/// <summary>
		/// A fix axis (where the axis points are described by a formula instead of listed explicitly like for an AXIS_PTS object) is given as
		/// AXIS_DESCR: referencing the record_layout Axis_Pts_4_Byte (defining the width here) and then describing the distance
		/// between the points, offset and number of axis points.
		/// For displaying a characteristic on the screen or in a tool, you must know the axis points (real-world values) as well as
		/// the corresponding position in memory (where to read and where to write them).
		/// For fix axes, ASAM-MCD2 defines a formula which computes the correct positions in memory for each axis point.&quot;
		/// In case of equidistant or cosine distribution of the axis pts, the keywords FIX_AXIS_PAR_DIST and FIX_AXIS_PAR respectively
		/// hold the necessary parameters.
		/// </summary>
		[ReadOnly(true)]
		[Category("Data")]
		[XmlIgnore]
		public A2LAXIS_PTS RefAxisPtsRef
		{
			get
			{
				if (string.IsNullOrEmpty(AxisPtsRef))
					return null;

				if (_refAxisPtsRef == null)
					getParent<A2LPROJECT>().CharDict.TryGetValue(AxisPtsRef, out _refAxisPtsRef);

				// Entries in CharDict come back as the record layout base type; the cast throws
				// InvalidCastException if the name belongs to an entry that is not an AXIS_PTS.
				return (A2LAXIS_PTS)_refAxisPtsRef;
			}
		}

		[Category("Data")]
		[XmlIgnore]
		[ReadOnly(true)]
		public A2LCHARACTERISTIC RefCurveAxisRef
		{
			get
			{
				if (string.IsNullOrEmpty(CurveAxisRef))
					return null;

				if (_refCurveAxisRef == null)
					getParent<A2LPROJECT>().CharDict.TryGetValue(CurveAxisRef, out _refCurveAxisRef);

				// Throws InvalidCastException if the name resolves to an entry that is not a
				// CHARACTERISTIC.
				return (A2LCHARACTERISTIC)_refCurveAxisRef;
			}
		}

		/// <summary>
		/// Fixed positional order: axis type, input quantity, conversion, max axis points, two
		/// limits. Optional keyword groups follow in any order, each taking its own arguments.
		/// Fields are set directly, not through the setters, so no caches are cleared here.
		/// </summary>
		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			var e = startIndex;
			AxisType = parse2Enum<AXIS_TYPE>(parameterList[e++], parser);
			_MeasReference = parameterList[e++];
			_UnitConversion = parameterList[e++];
			MaxAxisPoints = (int)parameterList[e++].parse2IntVal();
			var limit1 = parameterList[e++].parse2DoubleVal();
			var limit2 = parameterList[e++].parse2DoubleVal();
			// The limits are sorted, so reversed input such as 100, -20 gives Lower = -20 and
			// Upper = 100. The extended limits start out equal to them and are replaced only by an
			// EXTENDED_LIMITS group.
			LowerLimitEx = LowerLimit = Math.Min(limit1, limit2);
			UpperLimitEx = UpperLimit = Math.Max(limit1, limit2);

			while (e < parameterList.Count)
			{
				switch (parameterList[e++])
				{
					case A2LC_ReadOnly:
						ReadOnly = true;
						break;
					case A2LC_ByteOrder:
						_ByteOrder_ = parse2Enum<BYTEORDER_TYPE>(parameterList[e++], parser);
						break;
					case A2LC_Monotony:
						Monotony = parse2Enum<MONOTONY_TYPE>(parameterList[e++], parser);
						break;
					case A2LC_Format:
						_Format = parameterList[e++];
						break;
					case A2LC_PhysUnit:
						_PhysUnit_ = parameterList[e++];
						break;
					case A2LC_AxisPtsRef:
						_AxisPtsRef = parameterList[e++];
						break;
					case A2LC_ExLimits:
						limit1 = parameterList[e++].parse2DoubleVal();
						limit2 = parameterList[e++].parse2DoubleVal();
						LowerLimitEx = Math.Min(limit1, limit2);
						UpperLimitEx = Math.Max(limit1, limit2);
						break;
					case A2LC_CurveAxisRef:
						_CurveAxisRef = parameterList[e++];
						break;
					case A2LC_StepSize:
						StepSize = parameterList[e++].parse2DoubleVal();
						break;
					case A2LC_MaxGrad:
						MaxGrad = parameterList[e++].parse2DoubleVal();
						break;
					case A2LC_Deposit:
						_Deposit = parse2Enum<DEPOSIT_TYPE>(parameterList[e++], parser);
						break;
					case A2LC_FixAxisPar:
						// C# evaluates arguments left to right, so the tokens map in order to
						// offset, shift and point count.
						FixAxisPar = new FIX_AXIS_PAR(parameterList[e++].parse2DoubleVal(), parameterList[e++].parse2DoubleVal(), (int)parameterList[e++].parse2IntVal());
						break;
					case A2LC_FixAxisParDist:
						FixAxisParDist = new FIX_AXIS_PAR_DIST(parameterList[e++].parse2DoubleVal(), parameterList[e++].parse2DoubleVal(), (int)parameterList[e++].parse2IntVal());
						break;
					// Unknown keywords are skipped as single tokens. Any arguments they carry are
					// then read as keywords in turn and, if they match no case, are ignored too.
					default:
						break;
				}
			}

			return true;
		}

		/// <summary>
		/// Forces ByteOrder to resolve from the module again on the next read, for use after the
		/// module's byte order has changed.
		/// </summary>
		internal void resetAutoProperties()
		{
			_byteOrder = BYTEORDER_TYPE.NotSet;
		}

		/// <summary>
		/// (FIX_AXIS_PAR) Used as BLOCK in the A2L context.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public sealed class FIX_AXIS_PAR
		{
			internal FIX_AXIS_PAR(double offset, double shift, int numberapo)
			{
				Offset = offset;
				Shift = shift;
				Numberapo = numberapo;
			}
			[XmlAttribute]
			public double Offset { get; set; }
			[XmlAttribute]
			public double Shift { get; set; }
			[XmlAttribute]
			public int Numberapo { get; set; }
		}

		/// <summary>
		/// (FIX_AXIS_PAR_DIST) Used as BLOCK in the A2L context.
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public sealed class FIX_AXIS_PAR_DIST
		{
			internal FIX_AXIS_PAR_DIST(double offset, double distance, int numberapo)
			{
				Offset = offset;
				Distance = distance;
				Numberapo = numberapo;
			}
			[XmlAttribute]
			public double Offset { get; set; }
			[XmlAttribute]
			public double Distance { get; set; }
			[XmlAttribute]
			public int Numberapo { get; set; }
		}
	}
}
