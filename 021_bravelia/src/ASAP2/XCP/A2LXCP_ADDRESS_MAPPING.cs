/*
 * Holds one XCP address mapping: a source address, a destination address and a length.
 * parseInternal fills all three as unsigned 32-bit values from three consecutive parameter
 * entries, and each is exposed as an XML attribute.
 */
namespace bravelia.ASAP2.XCP
{
	using System.Collections.Generic;
	using System.Xml.Serialization;
	using System.ComponentModel;
	using bravelia.Helpers;
	/// <summary>
	/// The A2L XCP_ADDRESS_MAPPING node class
	/// </summary>
	public sealed class A2LXCP_ADDRESS_MAPPING : A2LXCP_NODE
	{
		#region Member vars & properties

		uint srcAddress;
		[Category("Data")]
		[XmlAttribute]
		[TypeConverter(typeof(TCHexType))]
		public uint SrcAddress
		{
			get { return srcAddress; }
			set { srcAddress = value; }
		}

		uint dstAddress;
		[Category("Data")]
		[XmlAttribute]
		[TypeConverter(typeof(TCHexType))]
		public uint DstAddress
		{
			get { return dstAddress; }
			set { dstAddress = value; }
		}

		uint length;
		[XmlAttribute]
		[TypeConverter(typeof(TCHexType))]
		[Category("Data")]
		public uint Length
		{
			get { return length; }
			set { length = value; }
		}
		#endregion


		#region Constructors

		internal A2LXCP_ADDRESS_MAPPING(int startLine)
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
			// The values are positional. The entry at startIndex becomes SrcAddress, the next
			// DstAddress and the third Length. Later entries are not read, and fewer than three
			// entries makes the indexer throw ArgumentOutOfRangeException.
			SrcAddress = (uint)parameterList[i++].parse2IntVal();
			DstAddress = (uint)parameterList[i++].parse2IntVal();
			Length = (uint)parameterList[i++].parse2IntVal();
			return true;
		}
		#endregion
	}
}
