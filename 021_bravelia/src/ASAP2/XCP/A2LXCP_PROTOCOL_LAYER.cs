/*
 * Holds the XCP protocol layer settings: version, seven timing values, maximum CTO and DTO sizes,
 * basic communication mode flags, optional commands, supported communication modes and the
 * Seed&Key function name. parseInternal reads ten fixed-position entries, then scans the rest for
 * keywords; some keywords set flags and others consume their own arguments. ByteOrder is not
 * stored but derived from the BigEndian flag in CommModeBasic. The copy constructor gives the copy
 * its own timings array and its own optional command set.
 */
namespace bravelia.ASAP2.XCP
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using bravelia.Helpers;
	using System.Xml.Serialization;
	using System.ComponentModel;

	/// <summary>
	/// The A2L PROTOCOL_LAYER object class
	/// </summary>
	public sealed class A2LXCP_PROTOCOL_LAYER : A2LXCP_NODE
	{
		#region Member vars & properties

		ushort version;
		[TypeConverter(typeof(TCHexType))]
		[XmlAttribute]
		[Category("Data")]
		public ushort Version
		{
			get { return version; }
			set { version = value; }
		}

		/// <summary>
		/// Holds exactly seven values. parseInternal writes indexes 0 to 6 in the order the entries
		/// follow Version.
		/// </summary>
		ushort[] timings = new ushort[7];
		[Category("Data")]
		public ushort[] Timings
		{
			get { return timings; }
			set { timings = value; }
		}

		/// <summary>
		/// parseInternal always overwrites MaxCTO and MaxDTO, so these maximum byte and ushort
		/// values remain only on instances that are neither parsed nor copied.
		/// </summary>
		byte maxCTO = 0xFF;
		[Description("Indicates the maximum length of a CTO packet in bytes.")]
		[XmlAttribute]
		[Category("Data")]
		[TypeConverter(typeof(TCHexType))]
		public byte MaxCTO
		{
			get { return maxCTO; }
			set { maxCTO = value; }
		}

		ushort maxDTO = 0xFFFF;
		[Description("Indicates the maximum length of a DTO packet in bytes.")]
		[TypeConverter(typeof(TCHexType))]
		[XmlAttribute]
		[Category("Data")]
		public ushort MaxDTO
		{
			get { return maxDTO; }
			set { maxDTO = value; }
		}
				
		/// <summary>
		/// Keeps 0xFFFF unless the A2LC_MAX_DTO_STIM keyword is parsed, because that keyword is the
		/// only place parseInternal sets it.
		/// </summary>
		ushort maxDTOStim = 0xFFFF;
		[Description("Overrules MaxDTO for STIM use case.")]
		[TypeConverter(typeof(TCHexType))]
		[XmlAttribute]
		[Category("Data.XCPpLus")]
		public ushort MaxDTOStim
		{
			get { return maxDTOStim; }
			set { maxDTOStim = value; }
		}

		[TypeConverter(typeof(TCByteOrder))]
		[XmlIgnore]
		[Category("Data")]
		public BYTEORDER_TYPE ByteOrder
		{
			// Only the BigEndian bit is tested. After A2LC_MSB_FIRST the masked value is nonzero
			// and BigEndian is returned. With the bit clear the masked value is zero and
			// LittleEndian is returned.
			get { return (CommModeBasic & CommModeBasic.BigEndian) <= 0 ? BYTEORDER_TYPE.LittleEndian : BYTEORDER_TYPE.BigEndian; }
		}

		CommModeBasic commModeBasic;
		[Category("Data")]
		[XmlAttribute]
		[DefaultValue(CommModeBasic.NotSet)]
		public CommModeBasic CommModeBasic
		{
			get { return commModeBasic; }
			set { commModeBasic = value; }
		}

		/// <summary>
		/// Starts empty and gains one entry for each A2LC_OPTIONAL_CMD keyword that parseInternal
		/// meets.
		/// </summary>
		OptionalCommandSet optionalCmds = new OptionalCommandSet();
		[Category("Data")]
		[Description("Allowed optional commands")]
		[ReadOnly(true)]
		public OptionalCommandSet OptionalCmds
		{
			get { return optionalCmds; }
			set { optionalCmds= value; }
		}
				
		XCPCommModes commModesSupported;
		/// <summary>
		/// Supported communication modes
		/// </summary>
		[Category("Data")]
		[Description("Supported communication modes")]
		public XCPCommModes CommModesSupported
		{
			get { return commModesSupported; }
			set { commModesSupported = value; }
		}

		string seedAndKeyExternalFunction;
		[Description("Name of the Seed&Key function including file extension without path.")]
		[XmlAttribute]
		[Category("Data")]
		public string SeedAndKeyExternalFunction
		{
			get { return seedAndKeyExternalFunction; }
			set { seedAndKeyExternalFunction = value; }
		}
		#endregion


		#region Constructors

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="src"></param>
		internal A2LXCP_PROTOCOL_LAYER(A2LXCP_PROTOCOL_LAYER src)
		{
			Version = src.Version;
			// The timings array is copied, so a change to one instance's elements does not show
			// in the other.
			Timings = (ushort[])src.Timings.Clone();
			MaxCTO = src.MaxCTO;
			MaxDTO = src.MaxDTO;
			MaxDTOStim = src.MaxDTOStim;
			CommModeBasic = src.CommModeBasic;
			CommModesSupported = src.CommModesSupported;
			SeedAndKeyExternalFunction = src.SeedAndKeyExternalFunction;

			// A new set is built from a list of src's commands instead of sharing src's set, so a
			// command added to one instance does not appear in the other.
			OptionalCmds = new OptionalCommandSet(src.OptionalCmds.ToList());
		}

		/// <summary>
		/// Passes both instances to the base constructor; no property of this class is set here.
		/// </summary>
		internal A2LXCP_PROTOCOL_LAYER(A2LXCP_PROTOCOL_LAYER src, A2LXCP_PROTOCOL_LAYER defined) : base(src, defined) { }


		internal A2LXCP_PROTOCOL_LAYER(int startLine)
			: base(startLine)
		{
		}
		#endregion

		#region Protected methods

		/// <summary>
		/// Called by A2L parser to read node parameters from list
		/// </summary>
		/// <param name="parser"></param>
		/// <param name="parameterList"></param>
		/// <param name="startIndex"></param>
		/// <returns></returns>
		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			Version = (ushort)parameterList[i++].parse2IntVal();
			Timings[0] = (ushort)parameterList[i++].parse2IntVal();
			Timings[1] = (ushort)parameterList[i++].parse2IntVal();
			Timings[2] = (ushort)parameterList[i++].parse2IntVal();
			Timings[3] = (ushort)parameterList[i++].parse2IntVal();
			Timings[4] = (ushort)parameterList[i++].parse2IntVal();
			Timings[5] = (ushort)parameterList[i++].parse2IntVal();
			Timings[6] = (ushort)parameterList[i++].parse2IntVal();
			// Values above the target type's maximum are capped, so a MaxCTO entry of 300 becomes
			// 255. Version and the timings are cast without capping and keep only their low 16
			// bits.
			MaxCTO = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			MaxDTO = (ushort)Math.Min(parameterList[i++].parse2IntVal(), ushort.MaxValue);
			// Every list entry up to the last is read as a keyword. A keyword that takes an argument
			// reads the next entry through i++.
			while (i < parameterList.Count)
			{
				// An entry that matches no case is skipped on its own, because the switch has no
				// default branch.
				switch (parameterList[i++])
				{
					case A2LC_MSB_FIRST:
						// A2LC_MSB_FIRST sets the BigEndian bit and A2LC_MSB_LAST clears it. When
						// both appear, whichever comes later decides ByteOrder.
						CommModeBasic |= CommModeBasic.BigEndian;
						break;
					case A2LC_MSB_LAST:
						CommModeBasic &= ~CommModeBasic.BigEndian;
						break;
					case A2LC_ADR_GRAN_BYTE:
						CommModeBasic |= CommModeBasic.NotSet;
						break;
					case A2LC_ADR_GRAN_WORD:
						CommModeBasic |= CommModeBasic.AddressGranularityWORD;
						break;
					case A2LC_ADR_GRAN_DWORD:
						CommModeBasic |= CommModeBasic.AddressGranularityDWORD;
						break;
					case A2LC_OPTIONAL_CMD:
						// The entry after the keyword is taken as the command name. If the keyword
						// is the last entry, parameterList[i++] throws
						// ArgumentOutOfRangeException.
						OptionalCmds.Add( parameterList[i++]);
						break;
					case A2LC_SK_EXT_FUNC:
						SeedAndKeyExternalFunction = parameterList[i++];
						break;
					case A2LC_COMM_MODE_SUPPORTED:
						// getCommModes receives i by reference and advances it past the entries it
						// consumes, so the loop resumes after them.
						CommModesSupported = getCommModes(this, parser, ref parameterList, ref i);
						break;
					case A2LC_MAX_DTO_STIM:
						MaxDTOStim = (ushort)Math.Min(parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
				}
			}
			return true;
		}

		#endregion
	}
}
