/*
 * Describes one memory segment: segment number, page count, address extension, compression and
 * encryption methods, plus an optional PGM verify value and default page number. parseInternal
 * reads five fixed-position entries, each capped at 255. It then scans the rest for the two
 * optional keywords, each followed by its value.
 */
namespace bravelia.ASAP2.XCP
{
	using System.Collections.Generic;
	using bravelia.Helpers;
	using System.ComponentModel;
	using System.Xml.Serialization;
	using System;

	/// <summary>
	/// The A2L XCP_SEGMENT node class
	/// </summary>
	public sealed class A2LXCP_SEGMENT : A2LXCP_NODE
	{
		#region Member vars & properties

		byte segmentNo;
		/// <summary>
		/// Number of the segment
		/// </summary>
		[Description("The Segment number.")]
		[XmlAttribute]
		[Category("Data")]
		public byte SegmentNo
		{
			get { return segmentNo; }
			set { segmentNo = value; }
		}

		byte noOfPages;
		/// <summary>
		/// Number of pages
		/// </summary>
		[Category("Data")]
		[XmlAttribute]
		[Description("The number of pages.")]
		public byte NoOfPages
		{
			get { return noOfPages; }
			set { noOfPages = value; }
		}

		byte addressExtension = 0;
		[Description("The Address extension of the segment.")]
		[DefaultValue(typeof(byte), "0")]
		[Category("Data")]
		[XmlAttribute]
		public byte AddressExtension
		{
			get { return addressExtension; }
			set { addressExtension = value; }
		}

		byte compressionMethod = 0;
		[Description("The compression method")]
		[DefaultValue(typeof(byte), "0")]
		[XmlAttribute]
		[Category("Data")]
		public byte CompressionMethod
		{
			get { return compressionMethod; }
			set { compressionMethod = value; }
		}

		byte encryptionMethod = 0;
		[XmlAttribute]
		[DefaultValue(typeof(byte), "0")]
		[Category("Data")]
		[Description("The encryption method")]
		public byte EncryptionMethod
		{
			get { return encryptionMethod; }
			set { encryptionMethod = value; }
		}

		/// <summary>
		/// 0 No verify value specified
		/// </summary>
		uint pgmVerify = 0;
		[DefaultValue(typeof(uint), "0")]
		[Description("The verification value for PGM")]
		[XmlAttribute]
		[Category("Data.XCPpLus")]
		public uint PgmVerify
		{
			get { return pgmVerify; }
			set { pgmVerify = value; }
		}

		/// <summary>
		/// Stays 255 unless the A2LC_DEFAULT_PAGE_NUMBER keyword is parsed, because that keyword is
		/// the only place parseInternal sets it.
		/// </summary>
		byte defaultPageNumber = 0xFF;
		[Description("Number of the default page")]
		[DefaultValue(typeof(byte), "255")]
		[XmlAttribute]
		[Category("Data.XCPpLus")]
		public byte DefaultPageNumber
		{
			get { return defaultPageNumber; }
			set { defaultPageNumber = value; }
		}
		#endregion


		#region Constructors

		internal A2LXCP_SEGMENT(int startLine)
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
			// Each positional value above 255 is stored as 255. For example, a page count of 256
			// is kept as 255.
			SegmentNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			NoOfPages = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			AddressExtension = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			CompressionMethod = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			EncryptionMethod = (byte)Math.Min(parameterList[i++].parse2IntVal(), byte.MaxValue);
			// Stopping at Count - 1 means the last entry is never read as a keyword, so any
			// keyword matched here still has a value entry after it. For example, with Count 9 and
			// entries 5 to 8 holding PGM_VERIFY, value, DEFAULT_PAGE_NUMBER, value, i visits 5 and
			// 7 and ends at 9.
			while (i < parameterList.Count - 1)
			{
				switch (parameterList[i++])
				{
					case A2LC_PGM_VERIFY:
						// The verify value is cast to uint with no range check. It stays 0 when
						// the keyword is absent.
						PgmVerify = (uint)parameterList[i++].parse2IntVal();
						break;
					case A2LC_DEFAULT_PAGE_NUMBER:
						// Unlike the positional bytes, this cast is not capped. A value of 300
						// keeps only its low eight bits and is stored as 44.
						DefaultPageNumber = (byte)parameterList[i++].parse2IntVal();
						break;
				}
			}
			return true;
		}
		#endregion
	}
}
