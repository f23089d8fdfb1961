/*
 * Describes one memory segment of an A2L module. parseInternal reads it from a fixed sequence of
 * tokens, and its properties are then exposed for editing and XML serialization. The half-open
 * range from Address up to Address + Size drives two things: the containment test offered through
 * IA2LMemory, and the search for record layouts that lie inside the segment.
 */
using bravelia.ASAP2.Properties;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LMEMORY_SEGMENT : A2LNAMEDNODE, IA2LMemory, IA2LDescription
    {
        string mDescr;
        MEMORYPRG_TYPE mPrgType;
        MEMORY_TYPE mMemoryType;
        MEMORY_ATTRIBUTE mMemoryAttribute;
        uint mAddress;
        uint mSize;
        int[] mOffsets;

        internal A2LMEMORY_SEGMENT(int startLine) : base(startLine)
        {
            // Each segment gets its own copy of the default offsets because parseInternal writes
            // parsed values into this array in place, which would otherwise change the shared
            // defaults.
            mOffsets = (int[])DEFAULT_OFFSETS.Clone();
        }

        [XmlAttribute, Category("Data"), Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get => mDescr; set => mDescr = value; }

        [XmlAttribute, Category("Data")]
        public MEMORYPRG_TYPE PrgType { get => mPrgType; set => mPrgType = value; }

        [Category("Data"), XmlAttribute]
        public MEMORY_TYPE MemoryType { get => mMemoryType; set => mMemoryType = value; }

        [Category("Data"), XmlAttribute]
        public MEMORY_ATTRIBUTE MemoryAttribute { get => mMemoryAttribute; set => mMemoryAttribute = value; }

        [XmlAttribute, Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint Address { get => mAddress; set => mAddress = value; }

        [XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
        public uint Size { get => mSize; set => mSize = value; }

        [Category("Data"), DefaultValue(null)]
        public int[] Offsets { get => mOffsets; set => mOffsets = value; }

        /// <summary>
        /// Reads tokens in fixed order from startIndex: name, unescaped description, program type,
        /// memory type, attribute, address and size, then one offset per entry of Offsets. The list
        /// must hold all of them.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Name = parameterList[i++];
            Description = parameterList[i++].unescapeStr();
            PrgType = parse2Enum<MEMORYPRG_TYPE>(parameterList[i++], parser, false);
            MemoryType = parse2Enum<MEMORY_TYPE>(parameterList[i++], parser, false);
            MemoryAttribute = parse2Enum<MEMORY_ATTRIBUTE>(parameterList[i++], parser, false);
            Address = (uint)parameterList[i++].parse2IntVal();
            Size = (uint)parameterList[i++].parse2IntVal();

            // The number of offsets read comes from Offsets.Length, not from the tokens, so any
            // tokens beyond that count are left unread.
            for (int j = 0; j < Offsets.Length; )
                Offsets[j++] = (int)parameterList[i++].parse2IntVal();
            return true;
        }

        /// <summary>
        /// Collects the record layouts in the project's CharDict whose address falls in the
        /// segment. With Address 0x1000 and Size 0x100, a layout at 0x10FF is included and one at
        /// 0x1100 is not.
        /// </summary>
        public override A2LNODE[] getRefNodes()
        {
            var project = getParent<A2LPROJECT>();
            List<A2LNODE> list = new List<A2LNODE>();
            foreach (A2LRECORD_LAYOUT_REF lay in project.CharDict.Values)
                if (lay.Address >= Address && lay.Address < Address + Size)
                    list.Add((A2LNODE)lay);
            return list.ToArray();
        }

        string IA2LMemory.toUserDescriptrion()
        {
            return string.Format("Memory segment {0}{1}\n\tType\t{2}\n\tAddress\t0x{3:X}\n\tSize\t0x{4:X}", Name, string.IsNullOrEmpty(Description) ? string.Empty : string.Format("\n{0}", Description),
                                              PrgType.ToString(), Address, Size);
        }
        bool IA2LMemory.contains(uint address) => ((address >= Address) && (address < (Address + Size)));
#pragma warning disable CA1822
        /// <summary>
        /// Only CODE, DATA and RESERVED segments count as writable, and any other program type
        /// reports read-only.
        /// </summary>
        bool IA2LMemory.IsReadOnly => !(PrgType == MEMORYPRG_TYPE.CODE || PrgType == MEMORYPRG_TYPE.DATA || PrgType == MEMORYPRG_TYPE.RESERVED);
#pragma warning restore CA1822

        /// <summary>
        /// Starts from the text built by the base overload for the description and annotations,
        /// then adds the program, memory and attribute types and the hex start and length.
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            var text = new System.Text.StringBuilder(getDescriptionAndAnnotation(Description, addUserObjects, maxLines));
            text.Append(string.Format("\n\nType:{0}({1}/{2})\nStart:0x{3:X} Length:0x{4:X}", PrgType, MemoryType, MemoryAttribute, Address, Size));
            return text.ToString();
        }
    }
}
