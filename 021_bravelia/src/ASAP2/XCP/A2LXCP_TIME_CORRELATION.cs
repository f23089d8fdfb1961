namespace bravelia.ASAP2.XCP
{
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Xml.Serialization;

	/// <summary>
	/// The A2L XCP_TIME_CORRELATION node class
	/// </summary>
	public sealed class A2LXCP_TIME_CORRELATION : A2LXCP_NODE
	{
		#region Member vars & properties

		XCP_TS_RELATION timestampsRelateTo;
		[Description("")]
		[Category("Data")]
		[XmlAttribute]
		public XCP_TS_RELATION TimestampsRelateTo
		{
			get { return timestampsRelateTo; }
			set { timestampsRelateTo = value; }
		}
		#endregion

		#region Constructors

		internal A2LXCP_TIME_CORRELATION(int startLine)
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
			// Only DAQ_TIMESTAMPS_RELATE_TO is recognised. Other tokens are skipped, and the last
			// list entry is never treated as a keyword.
			while (i < parameterList.Count - 1)
			{
				if (parameterList[i++] == A2LC_DAQ_TIMESTAMPS_RELATE_TO)
				{
					// If the keyword appears more than once, the last one wins.
					TimestampsRelateTo = parse2Enum<XCP_TS_RELATION>(parameterList[i++], parser);
				}
			}
			return true;
		}
		#endregion
	}
}
