/*
 * Describes one memory region by program type, start address, size and offset values. It can be
 * filled by the positional constructor, which advances a caller-owned offset, or by parseInternal.
 * Through IA2LMemory it reports whether an address falls inside the region, and it treats every
 * program type except PRG_DATA as read-only. getRefNodes lists the project's characteristics whose
 * address lies in the region.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
	public sealed class A2LMEMORY_LAYOUT : A2LNODE, IA2LMemory
	{
		internal A2LMEMORY_LAYOUT(int startLine) : base(startLine)
		{
			// Cloned so each instance can overwrite its own offsets without changing the shared
			// defaults.
			Offsets = (int[])DEFAULT_OFFSETS.Clone();
		}

		internal A2LMEMORY_LAYOUT(A2LParser parser, int startLine, List<string> parameterList, ref int offset) : base(startLine)
		{
			Offsets = (int[])DEFAULT_OFFSETS.Clone();
			EndLine = startLine;
			Type = A2LType.MEMORY_LAYOUT;
			PrgType = parse2Enum<PRG_TYPE>(parameterList[offset++], parser);
			Address = (uint)parameterList[offset++].parse2IntVal();
			Size = (uint)parameterList[offset++].parse2IntVal();
			// Fills Offsets[0] to Offsets[4] from the next five tokens. The offset ends eight
			// tokens past its starting value, ready for the caller's next read.
			for(int i=3; i<8; i++)
				Offsets[i-3] = (int)parameterList[offset++].parse2IntVal();
		}

		[XmlAttribute, Category("Data")]
		public PRG_TYPE PrgType { get; set; }

		[XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
		public uint Address { get; set; }

		[XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
		public uint Size { get; set; }

		[DefaultValue(null), Category("Data")]
		public int[] Offsets { get; set; }

		#region ==================== INTERNALS ===========================

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			PrgType = parse2Enum<PRG_TYPE>(parameterList[i++], parser);
			Address = (uint)parameterList[i++].parse2IntVal();
			Size = (uint)parameterList[i++].parse2IntVal();
			for(int j=0; j<Offsets.Length; j++)
				Offsets[j] = (int)parameterList[i++].parse2IntVal();
			return true;
		}

		#endregion ================== INTERNALS =========================

		public override A2LNODE[] getRefNodes()
		{
			A2LPROJECT project = getParent<A2LPROJECT>();
			List<A2LNODE> nodes = new List<A2LNODE>();
			foreach(A2LRECORD_LAYOUT_REF recoord in project.CharDict.Values)
			{
				// Half-open range: with Address 0x1000 and Size 0x100, addresses 0x1000 through
				// 0x10FF match and 0x1100 does not.
				if(recoord.Address >= Address && recoord.Address < Address + Size)
					nodes.Add(recoord);
			}
			return nodes.ToArray();
		}

		string IA2LMemory.toUserDescriptrion()
			=> string.Format("Memory layout\n\tType\t{0}\n\tAddress\t0x{1:X8}\n\tSize\t0x{2:X8}", PrgType, Address, Size);

		bool IA2LMemory.contains(uint address)
			=> address >= Address && address < Address + Size;

		bool IA2LMemory.IsReadOnly
			=> PrgType != PRG_TYPE.PRG_DATA;
	}
}
