/*
 * Describes one ECU state: its number, its name, and whether the calibration paging, DAQ, STIM and
 * PGM resources are active in it. parseInternal fills all six properties from six consecutive
 * parameter entries, in that order. The four resource states have NOT_ACTIVE as their XML default.
 */
namespace bravelia.ASAP2.XCP
{
	using System;
	using System.Collections.Generic;
	using bravelia.Helpers;
	using System.ComponentModel;
	using System.Xml.Serialization;

	/// <summary>
	/// The XCP_ECU_STATES STATE node class
	/// </summary>
	public sealed class A2LXCP_ECU_STATES_STATE : A2LXCP_NODE
	{
		#region Member vars & properties

		byte stateNumber = 0;
		[XmlAttribute]
		public byte StateNumber
		{
			get { return stateNumber; }
			set { stateNumber = value; }
		}

		string stateName;
		[XmlAttribute]
		public string StateName
		{
			get { return stateName; }
			set { stateName = value; }
		}

		XCP_RESOURCE_STATE cal_pag;
		[XmlAttribute]
		[DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
		public XCP_RESOURCE_STATE CAL_PAG
		{
			get { return cal_pag; }
			set { cal_pag = value; }
		}

		XCP_RESOURCE_STATE daq;
		[XmlAttribute]
		[DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
		public XCP_RESOURCE_STATE DAQ
		{
			get { return daq; }
			set { daq = value; }
		}

		XCP_RESOURCE_STATE stim;
		[XmlAttribute]
		[DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
		public XCP_RESOURCE_STATE STIM
		{
			get { return stim; }
			set { stim = value; }
		}

		XCP_RESOURCE_STATE pgm;
		[XmlAttribute]        
		[DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
		public XCP_RESOURCE_STATE PGM
		{
			get { return pgm; }
			set { pgm = value; }
		}
		#endregion


		#region Constructors

		internal A2LXCP_ECU_STATES_STATE(int startLine)
			: base(startLine)
		{
		}
		#endregion


		#region Protected methods

		/// <summary>
		/// Called by A2L parser to read node parameters from list
		/// </summary>
		/// <param name="parameterList"></param>
		/// <param name="startIndex"></param>
		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			// parse2IntVal results above 255 are capped at byte.MaxValue before the cast, so an
			// entry of 300 is stored as 255 rather than wrapping.
			StateNumber = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			// The name entry is stored exactly as given, with no parsing or trimming.
			StateName = parameterList[i++];
			// The four resource states are positional. Reordering these lines would assign each
			// parsed value to the wrong resource.
			CAL_PAG = parse2Enum<XCP_RESOURCE_STATE>(parameterList[i++], parser);
			DAQ = parse2Enum<XCP_RESOURCE_STATE>(parameterList[i++], parser);
			STIM = parse2Enum<XCP_RESOURCE_STATE>(parameterList[i++], parser);
			PGM = parse2Enum<XCP_RESOURCE_STATE>(parameterList[i++], parser);
			return true;
		}
		#endregion

	}
}
