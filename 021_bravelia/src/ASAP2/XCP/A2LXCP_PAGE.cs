/*
 * Describes one page of a memory segment: its page number and its ECU, read and write access
 * types. parseInternal reads four consecutive parameter entries. It caps the page number to a
 * byte, and for each access entry it strips a fixed-length prefix before passing the remainder to
 * parse2Enum.
 */
namespace bravelia.ASAP2.XCP
{
	using System.Collections.Generic;
	using System.Xml.Serialization;
	using System.ComponentModel;
	using System;
	using bravelia.Helpers;

	/// <summary>
	/// The MEMORY_SEGMENT PAGE(0-2)(5-6) node class
	/// </summary>
	public sealed class A2LXCP_PAGE : A2LXCP_NODE
	{
		#region Member vars & properties

		byte pageNo;
		[XmlAttribute]
		[Description("Page number for this segment.")]
		[Category("Data")]
		public byte PageNo
		{
			get { return pageNo; }
			set { pageNo = value; }
		}

		XCP_ECU_ACCESS accessECU;
		[Category("Data")]
		[XmlAttribute]
		[Description("ECU Access type.")]
		[TypeConverter(typeof(EnumConverter))]
		public XCP_ECU_ACCESS AccessECU
		{
			get { return accessECU; }
			set { accessECU = value; }
		}

		XCP_READ_WRITE_ACCESS accessRead;
		[Category("Data")]
		[XmlAttribute]
		[Description("Read Access type.")]
		[TypeConverter(typeof(EnumConverter))]
		public XCP_READ_WRITE_ACCESS AccessRead
		{
			get { return accessRead; }
			set { accessRead = value; }
		}

		XCP_READ_WRITE_ACCESS accessWrite;
		[Category("Data")]
		[XmlAttribute]
		[Description("Write Access type.")]
		[TypeConverter(typeof(EnumConverter))]
		public XCP_READ_WRITE_ACCESS AccessWrite
		{
			get { return accessWrite; }
			set { accessWrite = value; }
		}
		#endregion

		#region Constructors

		internal A2LXCP_PAGE(int startLine)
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
			// A page number above 255 is stored as 255. For example, 256 becomes 255.
			PageNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			// The prefix lengths are 11, 16 and 17 characters for the ECU, read and write entries.
			// An entry shorter than its prefix makes Substring throw ArgumentOutOfRangeException,
			// and entries after the fourth are not read.
			string s = parameterList[i++].Substring(11);
			AccessECU = parse2Enum<XCP_ECU_ACCESS>(s, parser);
			s = parameterList[i++].Substring(16);
			AccessRead = parse2Enum<XCP_READ_WRITE_ACCESS>(s, parser);
			s = parameterList[i++].Substring(17);
			AccessWrite = parse2Enum<XCP_READ_WRITE_ACCESS>(s, parser);
			return true;
		}
		#endregion
	}
}
