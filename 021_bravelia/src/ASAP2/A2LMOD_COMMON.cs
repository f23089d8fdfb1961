/*
 * Holds module-wide defaults: a comment, byte order, deposit mode, data size and per-type
 * alignment values. parseInternal reads a leading comment and then tag/value pairs, and
 * CreateDefault builds an instance without parsing. Setting BYTE_ORDER through the property pushes
 * the change to the parent module's conversion references and axis descriptions. Parsing and
 * CreateDefault write the backing field directly, so they trigger no such reset.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Collections.Generic;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
	public sealed class A2LMOD_COMMON : A2LNODE
	{
		BYTEORDER_TYPE _byteOrder = BYTEORDER_TYPE.MSB_LAST_INTEL;

		internal A2LMOD_COMMON(int startLine) : base(startLine)
		{
			Alignments = (int[])DEFAULT_ALIGNMENTS.Clone();
		}

		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor))]
		[XmlAttribute, Category("Data")]
		public string Comment { get; set; }

		[Category("Data")]
		[TypeConverter(typeof(TCByteOrder))]
		[DefaultValue(BYTEORDER_TYPE.MSB_LAST_INTEL)]
		public BYTEORDER_TYPE BYTE_ORDER 
		{
			get => _byteOrder;
			set
			{
				// Returns early when the value is unchanged or the node is not attached to a
				// module. Otherwise it calls resetByteOrder on every A2LCONVERSION_REF and
				// resetAutoProperties on every A2LAXIS_DESCR in that module.
				if(_byteOrder == value)
					return;
				_byteOrder = value;
				A2LMODULE module = getParent<A2LMODULE>();
				if(module == null)
					return;
				foreach(A2LCONVERSION_REF convRef in module.getNodeList<A2LCONVERSION_REF>())
					convRef.resetByteOrder();
				foreach(A2LAXIS_DESCR axis in module.getNodeList<A2LAXIS_DESCR>())
					axis.resetAutoProperties();
			}
	    }

		[XmlAttribute, DefaultValue(DEPOSIT_TYPE.ABSOLUTE), Category("Data")]
		public DEPOSIT_TYPE DEPOSIT { get; set; } = DEPOSIT_TYPE.ABSOLUTE;

		[XmlAttribute, DefaultValue(0), Category("Data")]
		public int DATA_SIZE { get; set; }

		[DefaultValue(null), Category("Data"),
		Description("The alignments mapped into indizes: " + nameof(ALIGNMENT_TYPE.BYTE) + "=0, " +
		nameof(ALIGNMENT_TYPE.WORD) + "=1, " + nameof(ALIGNMENT_TYPE.LONG) + "=2, " + nameof( ALIGNMENT_TYPE.FLOAT32_IEEE) + "=3, " +
		nameof(ALIGNMENT_TYPE.FLOAT64_IEEE) + "=4, " + nameof(ALIGNMENT_TYPE.INT64) + "=5.")]
		public int[] Alignments { get; set; }

		/// <summary>
		/// Seven defaults. Each alignment tag overwrites the slot indexed by its ALIGNMENT_TYPE
		/// value, and the constructor clones this array so instances never alter it.
		/// </summary>
		internal static readonly int[] DEFAULT_ALIGNMENTS = { 1, 2, 4, 4, 8, 8, 2 };

		#region ==================== INTERNALS ===========================

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			Comment = parameterList[i++];
			// Needs two tokens left to form a pair, so a lone trailing token is ignored.
			while(i < parameterList.Count - 1)
			{
				string tag = parameterList[i++];
				string value = parameterList[i++];
				switch(tag)
				{
					case A2LC_ByteOrder : _byteOrder = parse2Enum<BYTEORDER_TYPE>(value, parser); break;
					case A2LC_Deposit   : DEPOSIT = parse2Enum<DEPOSIT_TYPE>(value, parser); break;
					case A2LC_DataSize  : DATA_SIZE = (int)value.parse2IntVal(); break;
					case A2LC_AlByte    : Alignments[(int)ALIGNMENT_TYPE.BYTE] = (int)value.parse2IntVal(); break;
					case A2LC_AlWord    : Alignments[(int)ALIGNMENT_TYPE.WORD] = (int)value.parse2IntVal(); break;
					case A2LC_AlLong    : Alignments[(int)ALIGNMENT_TYPE.LONG] = (int)value.parse2IntVal(); break;
					case A2LC_AlFloat32 : Alignments[(int)ALIGNMENT_TYPE.FLOAT32_IEEE] = (int)value.parse2IntVal(); break;
					case A2LC_AlFloat64 : Alignments[(int)ALIGNMENT_TYPE.FLOAT64_IEEE] = (int)value.parse2IntVal(); break;
					case A2LC_AlInt64   : Alignments[(int)ALIGNMENT_TYPE.INT64] = (int)value.parse2IntVal(); break;
					case A2LC_AlFloat16 : Alignments[(int)ALIGNMENT_TYPE.FLOAT16_IEEE] = (int)value.parse2IntVal(); break;
					// An unknown tag consumes only itself. Stepping back makes its supposed value
					// the next tag, so with tokens [X, tag, value] X is skipped and the pair still
					// parses.
					default: i--; break;
				}
			}
			return true;
		}

		#endregion ================== INTERNALS =========================

		public static A2LMOD_COMMON CreateDefault(BYTEORDER_TYPE byteOrder)
			=> new A2LMOD_COMMON(int.MaxValue)
			{
				Type = A2LType.MOD_COMMON,
				_byteOrder = byteOrder,
				Comment = string.Format(Properties.Resources.strDefaultInstanceCreated, typeof(A2LMOD_COMMON).Name, typeof(A2LParser).Name, A2LParser.Version)
			};
	}
}
