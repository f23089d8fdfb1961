/*
 * Represents a characteristic, a calibration object, built in one of two ways. A parser can create
 * it from a start line and then fill it through parseInternal. It can also be built from a module,
 * an instance and a typedef: the typedef's fields are copied, the instance's OVERWRITE entries are
 * applied to the axis descriptors, and the object is registered in the project's CharDict. getSize
 * and GetNumberOfElements turn the record layout and dimensions into a byte count.
 * getDescriptionAndAnnotation turns the same data into display text, and the comparison quantity
 * is resolved lazily through the project's MeasDict.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
	public sealed class A2LCHARACTERISTIC : A2LRECORD_LAYOUT_REF
	{
		/// <summary>
		/// Parser path; the bitmask starts as all ones, the value that getDescriptionAndAnnotation
		/// treats as "no mask" and leaves out of the text.
		/// </summary>
		internal A2LCHARACTERISTIC(int startLine) : base(startLine)
		{
			mBitmask = ulong.MaxValue;
		}

		/// <summary>
		/// Instance path: data fields come from the typedef, and the base constructor receives
		/// module, instance and typedef before any of this runs.
		/// </summary>
		internal A2LCHARACTERISTIC(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_CHARACTERISTIC tdChar)
			: base(module, instance, tdChar)
		{
			mBitmask = ulong.MaxValue;
			CharType = tdChar.CharType;
			Encoding = tdChar.Encoding;
			Bitmask = tdChar.Bitmask;
			Number = tdChar.Number;
			Discrete = tdChar.Discrete;
			if (tdChar.MatrixDim != null)
			{
				// The clone gives this characteristic its own array, so editing one element here
				// leaves the typedef's dimensions unchanged.
				MatrixDim = (int[])tdChar.MatrixDim.Clone();
			}

			// overwrite axis props
			List<A2LOVERWRITE> ovs = instance.getNodeList<A2LOVERWRITE>(false);
			List<A2LAXIS_DESCR> axes = getNodeList<A2LAXIS_DESCR>(false);
			// AxisNo is one-based, so AxisNo 1 patches axes[0]; an AxisNo of 0 or above the axis
			// count matches nothing and is ignored. An empty InputQuantity or a NotSet monotony
			// leaves that axis value as it was.
			foreach (A2LOVERWRITE ov in ovs)
				for (int i = 1; i < axes.Count + 1; i++)
					if (i == ov.AxisNo)
					{
						if (!string.IsNullOrEmpty(ov.InputQuantity))
							axes[i - 1].InputQuantity = ov.InputQuantity;
						if (ov.Monotony != MONOTONY_TYPE.NotSet)
						{
							axes[i - 1].Monotony = ov.Monotony;
						}
						break;
					}

			addFromInstance(module, A2LType.CHARACTERISTIC, tdChar);
			A2LPROJECT proj = module.getParent<A2LPROJECT>();
			// The indexer replaces any earlier entry with the same Name, so the last
			// characteristic built under a name wins.
			proj.CharDict[Name] = this;
		}

		#region Properties

		[Category("Data")]
		[XmlAttribute]
		public CHAR_TYPE CharType
		{
			get { return mCharType; }
			set { mCharType = value; }
		}

		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(EncodingType.ASCII)]
		[Description("Encoding to use for ASCII-typed characteristics.")]
		public EncodingType Encoding
		{
			get { return mEncoding; }
			set { mEncoding = value; }
		}

		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(typeof(ulong), "0xFFFFFFFFFFFFFFFF")]
		[TypeConverter(typeof(TCHexType))]
		public ulong Bitmask
		{
			get { return mBitmask; }
			set { mBitmask = value; }
		}

		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(0)]
		public int Number
		{
			get { return mNumber; }
			set { mNumber = value; }
		}

		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(false)]
		public bool Discrete
		{
			get { return mDiscrete; }
			set { mDiscrete = value; }
		}

		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(null)]
		[TypeConverter(typeof(Helpers.TCMeasurementRef))]
		public string ComparisonQuantity
		{
			get { return mComparisonQuantity; }
			set
			{
				mComparisonQuantity = value;
				// Dropping the cached reference makes the next RefComparisonQuantity read look the
				// new name up again.
				mRefComparisonQuantity = null;
			}
		}

		[Category("Data")]
		public int[] MatrixDim
		{
			get { return mMatrixDim; }
			set { mMatrixDim = value; }
		}
		#endregion

		#region Readonly properties

		[Category("Data")]
		[ReadOnly(true), XmlIgnore]
		public A2LMEASUREMENT RefComparisonQuantity
		{
			get
			{
				if (string.IsNullOrEmpty(mComparisonQuantity))
					return null;
				// When the name is missing from MeasDict, TryGetValue stores null, so the lookup
				// is repeated on every read until a match exists.
				if (mRefComparisonQuantity == null)
				{
					A2LPROJECT proj = getParent<A2LPROJECT>();
					proj.MeasDict.TryGetValue(mComparisonQuantity, out mRefComparisonQuantity);
				}
				return mRefComparisonQuantity;
			}
		}
		#endregion

		#region Methods

		/// <summary>
		/// VALUE counts as one element. ASCII and VAL_BLK use the product of MatrixDim when it is
		/// set and Number otherwise; for example MatrixDim {2,3} gives 6 whatever Number holds.
		/// Every other type throws NotSupportedException.
		/// </summary>
		public int GetNumberOfElements()
		{
			switch (CharType)
			{
				case CHAR_TYPE.VALUE:
					return 1;

				case CHAR_TYPE.ASCII:
				case CHAR_TYPE.VAL_BLK:
					{
						int number = Number;
						if (MatrixDim != null)
						{
							number = 1;
							foreach (int dim in MatrixDim)
								number *= dim;
						}
						return number;
					}
			}
			throw new NotSupportedException(CharType.ToString());
		}

		public override int getSize()
		{
			List<A2LAXIS_DESCR> axes = getNodeList<A2LAXIS_DESCR>(false);
			int size = findMaxLayoutItemSize(int.MaxValue, RefRecordLayout, axes, 0);
			// Only ASCII and VAL_BLK multiply the layout size by the element count; every other
			// type returns the layout result unchanged.
			switch (CharType)
			{
				case CHAR_TYPE.ASCII:
				case CHAR_TYPE.VAL_BLK:
					size *= GetNumberOfElements();
					break;
			}
			return size;
		}

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			base.parseInternal(parser, ref parameterList, startIndex);
			// The two entries after startIndex are passed over here and handed to the base parse.
			// After them come seven fixed positional values: type, address, record layout, max
			// diff, conversion, lower limit and upper limit.
			int i = startIndex + 2;
			CharType = parse2Enum<CHAR_TYPE>(parameterList[i++], parser, false);
			Address = (uint)parameterList[i++].parse2IntVal();
			mRecordLayout = parameterList[i++];
			MaxDiff = parameterList[i++].parse2DoubleVal(false);
			mConversion = parameterList[i++];
			double lower = parameterList[i++].parse2DoubleVal(false);
			double upper = parameterList[i++].parse2DoubleVal(false);
			// Reversed limits are put in order, so lower 10 and upper -5 give -5..10; the extended
			// limits start equal to these.
			LowerLimitEx = LowerLimit = Math.Min(lower, upper);
			UpperLimitEx = UpperLimit = Math.Max(lower, upper);

			// Optional keywords follow. Each case consumes its own arguments by advancing i, so an
			// unrecognised keyword advances by one token only and any arguments it has are read as
			// keywords.
			while (i < parameterList.Count)
			{
				string p = parameterList[i++];
				switch (p)
				{
					case A2LC_ReadOnly:
						ReadOnly = true; break;

					case A2LC_GuardRails:
						GuardRails = true; break;

					case A2LC_Discrete:
						Discrete = true; break;

					case A2LC_Format:
						mFormat = parameterList[i++]; break;

					case A2LC_PhysUnit:
						mPhysUnit = parameterList[i++]; break;

					case A2LC_ByteOrder:
						mByteOrder = parse2Enum<BYTEORDER_TYPE>(parameterList[i++], parser, false); break;

					case A2LC_StepSize:
						StepSize = parameterList[i++].parse2DoubleVal(false); break;

					case A2LC_ENCODING:
						Encoding = parse2Enum<EncodingType>(parameterList[i++], parser, false);
						break;

					case A2LC_MaxRefresh:
						// MAX_REFRESH has two arguments, read in this order: the scaling unit and
						// then the rate.
						MaxRefreshUnit = (ScalingUnits)parameterList[i++].parse2IntVal();
						MaxRefreshRate = (int)parameterList[i++].parse2IntVal();
						break;

					case A2LC_ExLimits:
						lower = parameterList[i++].parse2DoubleVal(false);
						upper = parameterList[i++].parse2DoubleVal(false);
						LowerLimitEx = Math.Min(lower, upper);
						UpperLimitEx = Math.Max(lower, upper);
						break;

					case A2LC_SymbolLink:
						SymbolLink = (string)parameterList[i++];
						SymbolOffset = (int)parameterList[i++].parse2IntVal();
						break;

					case A2LC_ModelLink:
						ModelLink = (string)parameterList[i++];
						break;

					case A2LC_EcuAdrExt:
						AddressExtension = (int)parameterList[i++].parse2IntVal();
						break;

					case A2LC_Number:
						Number = (int)parameterList[i++].parse2IntVal();
						break;

					case A2LC_BitMask:
						Bitmask = (ulong)parameterList[i++].parse2IntVal();
						break;

					case A2LC_CalAccess:
						CalibAccess = parse2Enum<CALIBRATION_ACCESS>(parameterList[i++], parser, false);
						break;

					case A2LC_DisplayId:
						mDisplayName = parameterList[i++];
						break;

					case "COMPARISON_QUANTITY":
						// This writes the field directly rather than the property, so any cached
						// measurement reference is left as it was.
						mComparisonQuantity = parameterList[i++];
						break;

					case A2LC_RefMemSeg:
						mMemorySegmentRef = parameterList[i++];
						break;

					case A2LC_MatrixDim:
						// parseIntArray receives i by reference and moves it past all the
						// dimension values it reads.
						MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList);
						break;
				}
			}
			return true;
		}

		/// <summary>
		/// Any exception while building the text is swallowed, so whatever was appended before the
		/// failure is still passed on to the base overload.
		/// </summary>
		public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
		{
			StringBuilder sb = new StringBuilder();
			try
			{
				addMaxText(sb, Description);
				if (!string.IsNullOrEmpty(mDisplayName) && mDisplayName != Name)
				{
					// The display name goes in front of the description, and only when it is set
					// and differs from Name.
					sb.Insert(0, $"Displayname:\t{DisplayName}\n");
				}

				A2LRECORD_LAYOUT recordLayout = RefRecordLayout;
				string fncUnit = string.IsNullOrEmpty(Unit) ? string.Empty : Unit;
				sb.Append("\n");
				switch (CharType)
				{
					case CHAR_TYPE.VALUE:
					case CHAR_TYPE.ASCII:
					case CHAR_TYPE.VAL_BLK:
						if (CharType == CHAR_TYPE.ASCII && Encoding != EncodingType.UNDEFINED)
							sb.Append($"Encoding:\t\t{Encoding}\n");
						int numberOf = GetNumberOfElements();
						if (numberOf > 1)
						{
							string elem;
							if (MatrixDim != null)
							{
								// At most the first three dimensions are shown, e.g. "2x3x4"; a
								// fourth dimension would still count in numberOf but not in the
								// text.
								if (MatrixDim.Length > 2)
									elem = $"{MatrixDim[0]}x{MatrixDim[1]}x{MatrixDim[2]}";
								else if (MatrixDim.Length > 1)
									elem = $"{MatrixDim[0]}x{MatrixDim[1]}";
								else
									elem = $"{MatrixDim[0]}";
							}
							else
								elem = numberOf.ToString();
							sb.Append($"Address:\t\t0x{Address:X}" + "\n" +
								$"Elements:\t{elem}" + "\n");
						}
						else
						{
							sb.Append($"Address:\t\t0x{Address:X}" + "\n");
						}
						break;

					// Types with axes get one block per axis descriptor, labelled X, Y, Z, 4 and 5
					// by position; this relies on recordLayout.AxisPts having an entry at each
					// axis index.
					default:
						List<A2LAXIS_DESCR> axis = getNodeList<A2LAXIS_DESCR>(false);
						for (int i = 0; i < axis.Count; i++)
						{
							A2LAXIS_DESCR ad = axis[i];
							string axUnit = string.IsNullOrEmpty(ad.Unit) ? string.Empty : ad.Unit;
							sb.Append($"\n{(i == 0 ? "X" : i == 1 ? "Y" : i == 2 ? "Z" : i == 3 ? "4" : "5")}-Axis:\n");
							if (recordLayout.AxisPts[i] != null)
							{
								sb.Append($"Data type:\t{recordLayout.AxisPts[i].DataType}\n");
								// Table conversions without interpolation and verbal tables get no
								// increment line.
								if (ad.RefCompuMethod.ConversionType != CONVERSION_TYPE.TAB_NOINTP && ad.RefCompuMethod.ConversionType != CONVERSION_TYPE.TAB_VERB)
								{
									sb.Append($"Increment:\t{ad.RefCompuMethod.GetMinIncrement(ad.LowerLimit, ad.UpperLimit, A2LCONVERSION_REF.getDecimalCount(ad.Format), recordLayout.AxisPts[i].DataType)} {axUnit}\n");
								}
							}
							sb.Append($"Limits:\t\t{ad.LowerLimit}..{ad.UpperLimit} {axUnit}\n");
							// Extended limits are printed only when they differ from the normal
							// limits and do not collapse to a single value.
							if (ad.LowerLimitEx != ad.LowerLimit || ad.UpperLimitEx != ad.UpperLimit)
							{
								if (ad.LowerLimitEx != ad.UpperLimitEx)
									sb.Append($"Limits(ext):\t{ad.LowerLimitEx}..{ad.UpperLimitEx} {axUnit}" + "\n");
							}
							if (!string.IsNullOrEmpty(ad.InputQuantity) && ad.InputQuantity != "NO_INPUT_QUANTITY")
								sb.Append("Input quantity:\t" + ad.InputQuantity + "\n");
							if (ad.Conversion != A2LCONVERSION_REF.NoCompuMethod)
								sb.Append("Conversion:\t" + ad.Conversion + "\n");
						}
						sb.Append("\nFunction values:\n");
						break;
				}

				// All ones is the default mask, so the line appears only when a real mask is set.
				if (Bitmask != ulong.MaxValue)
					sb.Append($"Bitmask:\t\t0x{Bitmask:X}" + "\n");

				sb.Append($"Data type:\t{recordLayout.FncValues.DataType}" + "\n");
				switch (RefCompuMethod.ConversionType)
				{
					default:
						sb.Append($"Increment:\t{RefCompuMethod.GetMinIncrement(LowerLimit, UpperLimit, A2LCONVERSION_REF.getDecimalCount(Format), recordLayout.FncValues.DataType)} {fncUnit}\n");
						break;
					case CONVERSION_TYPE.TAB_NOINTP:
					case CONVERSION_TYPE.TAB_VERB:
						break;
				}

				sb.Append($"Limits:\t\t{LowerLimit}..{UpperLimit} {fncUnit}\n");
				if (LowerLimitEx != LowerLimit || UpperLimitEx != UpperLimit)
				{
					if (LowerLimitEx != UpperLimitEx)
						sb.Append($"Limits(ext):\t{LowerLimitEx}..{UpperLimitEx} {fncUnit}" + "\n");
				}
				// The conversion name is listed only when the method differs from the shared
				// default compu method.
				if (A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod && A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod)
				{
					sb.Append("Conversion:\t" + mConversion + "\n");
				}
				if (MaxRefreshUnit != ScalingUnits.NotSet)
				{
					// A rate above 1 is appended as a multiplier, e.g. the unit followed by "*10";
					// a rate of 0 or 1 shows the unit alone.
					sb.Append($"Refreshrate:\t{MaxRefreshUnit}{(MaxRefreshRate > 1 ? $"*{MaxRefreshRate}" : string.Empty)}" + "\n");
				}
			}

			catch { }

			// The base overload adds annotations, user objects if requested, and applies the
			// maxLines limit to the collected text.
			return getDescriptionAndAnnotation(sb.ToString(), addUserObjects, maxLines);
		}
		#endregion
		#region Private

		private string mComparisonQuantity; // COMPARISON_QUANTITY
		private A2LMEASUREMENT mRefComparisonQuantity;
		private CHAR_TYPE mCharType;
		private EncodingType mEncoding;
		private ulong mBitmask;
		private int mNumber;
		private bool mDiscrete;
		private int[] mMatrixDim;

		#endregion
	}
}
