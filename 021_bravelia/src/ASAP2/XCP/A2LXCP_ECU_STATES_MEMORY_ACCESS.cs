/*
 * Holds the read and write memory access of an ECU state. Both are XCP_MEMORY_ACCESS values with
 * NOT_ALLOWED as their XML default, and parseInternal sets them from two consecutive parameter
 * entries.
 */
namespace bravelia.ASAP2.XCP
{
	using System.Collections.Generic;
	using bravelia.Helpers;
	using System.ComponentModel;
	using System.Xml.Serialization;

	/// <summary>
	/// The XCP_ECU_STATES MEMORY_ACCESS(0-3)(4-7) node class
	/// </summary>
	public sealed class A2LXCP_ECU_STATES_MEMORY_ACCESS : A2LXCP_NODE
	{
		#region Member vars & properties

		XCP_MEMORY_ACCESS readAccess;
		[XmlAttribute]
		[DefaultValue(XCP_MEMORY_ACCESS.NOT_ALLOWED)]
		public XCP_MEMORY_ACCESS ReadAccess
		{
			get { return readAccess; }
			set { readAccess = value; }
		}

		XCP_MEMORY_ACCESS writeAccess;
		[XmlAttribute]
		[DefaultValue(XCP_MEMORY_ACCESS.NOT_ALLOWED)]
		public XCP_MEMORY_ACCESS WriteAccess
		{
			get { return writeAccess; }
			set { writeAccess = value; }
		}
		#endregion


		#region Constructors

		internal A2LXCP_ECU_STATES_MEMORY_ACCESS(int startLine)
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
			// Each entry begins with a fixed-length prefix that Substring removes before
			// parse2Enum sees the rest: 12 characters for the read entry and 13 for the write
			// entry. An entry shorter than its prefix throws ArgumentOutOfRangeException.
			ReadAccess = parse2Enum<XCP_MEMORY_ACCESS>(parameterList[i++].Substring(12), parser);
			WriteAccess = parse2Enum<XCP_MEMORY_ACCESS>(parameterList[i++].Substring(13), parser);
			return true;
		}
		#endregion
	}
}
