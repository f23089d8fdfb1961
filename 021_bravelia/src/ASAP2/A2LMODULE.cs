/*
 * Models one controller module of an ASAP2 description: it parses the module name and description,
 * and derives memory layout and interface settings from its child nodes. GetMemoryRanges sorts
 * characteristics by address and merges spans that touch or overlap. CreateInitialMemorySegments
 * tries the MOD_PAR memory segments and layouts first, then CCP defined pages, then EPK,
 * characteristic and variant-coding addresses, and turns the merged ranges into typed segments.
 * The XCP and CCP getters scan IF_DATA children and use the first match. AddStdObligatoryObjects
 * adds a default MOD_COMMON when none exists.
 */
namespace bravelia.ASAP2
{
    #region Using Directives

    using bravelia.ASAP2.CCP;
    using bravelia.ASAP2.Helpers;
    using bravelia.ASAP2.Properties;
    using bravelia.ASAP2.XCP;
    using bravelia.Helpers;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing.Design;
    using System.Linq;
    using System.Xml.Serialization;

    #endregion

    /// <summary>
    /// The /begin MODULE...ASAP2 element that contains all information about one specific controller.
    /// </summary>
    [SuppressMessage("Style", "IDE1006:Naming Styles", Justification = "<>")]
    public sealed class A2LMODULE : A2LNAMEDNODE, IA2LDescription, IAsap2StdEnd
    {
        internal A2LMODULE(int startLine) : base(startLine) { }

        #region Properties

        private string description;

        [XmlAttribute]
        [Category("Data"), Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads the name from startIndex and the escaped description from startIndex + 1, so at
        /// least two entries from startIndex must exist or indexing throws; it always reports
        /// success.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            Name = parameterList[startIndex];
            Description = parameterList[startIndex + 1].unescapeStr();
            return true;
        }

        public MemoryRangeList GetMemoryRanges() => GetMemoryRanges(getNodeList<A2LRECORD_LAYOUT_REF>());

        /// <summary>
        /// Sorts the caller's list in place, so its order changes. Each range end is exclusive
        /// (Address + size), and a characteristic merges into the previous range when it starts at
        /// or before that range's Next, so touching ranges join: [0x100,0x104) and [0x104,0x108)
        /// become [0x100,0x108), while one at 0x10A starts a new range.
        /// </summary>
        public static MemoryRangeList GetMemoryRanges(List<A2LRECORD_LAYOUT_REF> characteristics)
        {
            // sort characteristics by address
            characteristics.Sort(A2LNODE.sortByAddress);

            // collect memory ranges
            // check for overlapping memory in characteristics
            MemoryRangeList memRanges = [];
            for (int i = 0, cnt = characteristics.Count; i < cnt; i++)
            {
                A2LRECORD_LAYOUT_REF layout = characteristics[i];
                uint addr = layout.Address;
                uint next = addr + (uint)layout.getSize();
                if (memRanges.Count > 0)
                {
                    MemoryRange mc = memRanges[memRanges.Count - 1];
                    if (addr <= mc.Next)
                    {
                        // Because the list is sorted, Start normally stays the same, and only Next
                        // grows to cover the larger end.
                        mc.Start = Math.Min(addr, mc.Start);
                        mc.Next = Math.Max(next, mc.Next);
                        continue;
                    }
                }

                memRanges.Add(new MemoryRange(addr, next));
            }

            return memRanges;
        }

        public MemorySegmentList CreateInitialMemorySegments(bool excludeRAM)
        {
            // Maps a range start address to its program type; a later entry with the same address
            // overwrites an earlier one, and the merge and segment steps look types up by start.
            Dictionary<uint, MEMORYPRG_TYPE> diType = [];
            MemoryRangeList memRanges = [];

            // use MEMORY_SEGMENTs
            A2LMOD_PAR mod_par = getNode<A2LMOD_PAR>();
            List<A2LMEMORY_SEGMENT> memorySegments = mod_par?.getNodeList<A2LMEMORY_SEGMENT>();
            if (memorySegments != null)
            {
                foreach (A2LMEMORY_SEGMENT mem_seg in memorySegments)
                {
                    // Zero-size segments would produce empty ranges, so they are dropped.
                    if (mem_seg.Size == 0)
                    {
                        continue;
                    }

                    // With excludeRAM, DATA segments are skipped only when they live in RAM or
                    // REGISTER memory; other DATA segments are kept.
                    if (excludeRAM && mem_seg.PrgType == MEMORYPRG_TYPE.DATA)
                    {
                        switch (mem_seg.MemoryType)
                        {
                            case MEMORY_TYPE.RAM:
                            case MEMORY_TYPE.REGISTER:
                                continue;
                        }
                    }

                    diType[mem_seg.Address] = mem_seg.PrgType;
                    memRanges.Add(new MemoryRange(mem_seg.Address, mem_seg.Address + mem_seg.Size));
                }
            }

            // use MEMORY_LAYOUT
            List<A2LMEMORY_LAYOUT> memoryLayouts = mod_par?.getNodeList<A2LMEMORY_LAYOUT>();
            // Layouts are added alongside any segments rather than replacing them; duplicates are
            // handled by the merge below.
            if (memoryLayouts != null)
            {
                foreach (A2LMEMORY_LAYOUT mem_lay in memoryLayouts)
                {
                    if (mem_lay.Size == 0)
                    {
                        continue;
                    }

                    diType[mem_lay.Address] = ToMemoryPrgType(mem_lay.PrgType);
                    memRanges.Add(new MemoryRange(mem_lay.Address, mem_lay.Address + mem_lay.Size));
                }
            }

            // use CCP DEFINED PAGES
            if (memRanges.Count == 0)
            {
                // CCP pages are consulted only when neither segments nor layouts yielded a range.
                foreach (A2LIF_DATA ifData in getNodeList<A2LIF_DATA>().ToArray())
                {
                    foreach (A2LCCP_DEFINED_PAGES segment in ifData.enumChildNodes<A2LCCP_DEFINED_PAGES>())
                    {
                        if (segment.Length == 0)
                        {
                            continue;
                        }

                        // Any page with the RAM flag set is skipped, even if other flags are also
                        // set.
                        if (excludeRAM && (segment.PageType & CCP_MEMORY_PAGE_TYPE.RAM) > 0)
                        {
                            continue;
                        }

                        diType[segment.Address] = ToMemoryPrgType(segment.PageType);
                        memRanges.Add(new MemoryRange(segment.Address, segment.Address + segment.Length));
                    }
                }
            }

            // sort memory ranges
            memRanges.Sort(static (x, y) => x.Start.CompareTo(y.Start));

            // reduce / merge memory ranges of same type
            for (int i = memRanges.Count - 1; i >= 1; i--)
            {
                // The loop walks backwards so RemoveAt(i) never shifts an index still to be
                // visited, and a merged range at i-1 is compared again with i-2, collapsing
                // chains. For example, [0x0,0x1000) CODE and [0x1000,0x2000) CODE become
                // [0x0,0x2000); if the second were DATA, both would stay separate.
                MemoryRange m = memRanges[i];
                MemoryRange rangeLast = memRanges[i - 1];
                if (rangeLast.Next >= m.Start && diType[rangeLast.Start] == diType[m.Start])
                {
                    // After sorting, rangeLast.Start is already the lower bound, so its diType key
                    // still matches for the next comparison.
                    rangeLast.Start = Math.Min(rangeLast.Start, m.Start);
                    rangeLast.Next = Math.Max(rangeLast.Next, m.Next);
                    memRanges.RemoveAt(i);
                }
            }

            // did not work
            if (memRanges.Count == 0)
            {
                // add EPK Address as one range
                if (!string.IsNullOrEmpty(mod_par?.EPK))
                {
                    // The EPK range spans the EPK string length starting at EPKAddress.
                    memRanges.Add(new MemoryRange(mod_par.EPKAddress, mod_par.EPKAddress + (uint)mod_par.EPK.Length));
                }

                // add CHARACTERISTIC Addresses as own ranges
                A2LPROJECT parent = getParent<A2LPROJECT>();
                // Adds every characteristic in the project's dictionary, not only those under this
                // module; overlaps are left to reduce.
                foreach (A2LRECORD_LAYOUT_REF rec in parent.CharDict.Values)
                {
                    memRanges.Add(new MemoryRange(rec.Address, rec.Address + (uint)rec.getSize()));
                }

                // add vardef addresses if defined
                A2LVARIANT_CODING varCoding = getNode<A2LVARIANT_CODING>(false);
                if (varCoding != null)
                {
                    foreach (A2LVAR_CHARACTERISTIC child in varCoding.enumChildNodes<A2LVAR_CHARACTERISTIC>())
                    {
                        // Variant characteristics without a matching entry in CharDict have no
                        // known size and are skipped.
                        if (!parent.CharDict.TryGetValue(child.Name, out A2LRECORD_LAYOUT_REF rec))
                        {
                            continue;
                        }

                        var size = rec.getSize();
                        A2LVAR_ADDRESS addr = child.getNode<A2LVAR_ADDRESS>(false);
                        if (addr != null)
                        {
                            foreach (uint offset in addr.Addresses)
                            {
                                // Each variant address gets a range the size of the base
                                // characteristic.
                                memRanges.Add(new MemoryRange(offset, (uint)(offset + size)));
                            }
                        }
                    }
                }

                // reduce runs only on these fallback ranges; ranges from the earlier stages are
                // merged only by the type-aware loop.
                memRanges.reduce(8, 0);
            }

            if (memRanges.Count == 0)
            {
                // Callers get null, not an empty list, when no source produced a range.
                return null;
            }

            // create memoryblock objects
            List<MemorySegment> memory_segment = [];

            foreach (MemoryRange mem_Range in memRanges)
            {
                // Fallback ranges have no diType entry, so ptType stays at the enum's default
                // value; merged ranges take the type of their lowest start.
                diType.TryGetValue(mem_Range.Start, out MEMORYPRG_TYPE ptType);
                memory_segment.Add(new MemorySegment(mem_Range.Start, mem_Range.Next - mem_Range.Start, ptType));
            }

            return new MemorySegmentList(memory_segment);
        }

        /// <summary>
        /// Any PRG_TYPE other than code, data or reserved throws, and the exception propagates out
        /// of CreateInitialMemorySegments.
        /// </summary>
        static MEMORYPRG_TYPE ToMemoryPrgType(PRG_TYPE prgType)
        {
            switch (prgType)
            {
                case PRG_TYPE.PRG_CODE:
                    return MEMORYPRG_TYPE.CODE;
                case PRG_TYPE.PRG_DATA:
                    return MEMORYPRG_TYPE.DATA;
                case PRG_TYPE.PRG_RESERVED:
                    return MEMORYPRG_TYPE.RESERVED;
                default:
                    throw new NotSupportedException(prgType.ToString());
            }
        }

        static MEMORYPRG_TYPE ToMemoryPrgType(CCP_MEMORY_PAGE_TYPE pageType)
        {
            // The ROM flag takes precedence: a page flagged both ROM and RAM maps to CODE, and
            // every page without ROM maps to DATA.
            if ((pageType & CCP_MEMORY_PAGE_TYPE.ROM) > 0)
            {
                return MEMORYPRG_TYPE.CODE;
            }

            return MEMORYPRG_TYPE.DATA;
        }

        /// <summary>
        /// Gets the XCP interface media.
        /// </summary>
        /// <returns>List of A2LXCP_MEDIA</returns>
        public IList<A2LXCP_MEDIA> GetXCPInterfaces()
        {
            // Only the first IF_DATA whose name starts with A2LC_XCP is used; any later ones are
            // ignored.
            foreach (A2LIF_DATA ifData in getNodeList<A2LIF_DATA>())
            {
                if (ifData.Name.StartsWith(A2LC_XCP))
                {
                    return ifData.getNodeList<A2LXCP_MEDIA>();
                }
            }

            // When no XCP interface exists, a new empty list is returned.
            return new List<A2LXCP_MEDIA>();
        }

        /// <summary>
        /// Gets the XCP interface media.
        /// </summary>
        /// <param name="xcpMediaList">List to receive XCP medias</param>
        /// <param name="xcpProtocolLayer">ProtocolLayer settings</param>
        /// <param name="xcpChecksum">Checksum settings</param>
        /// <param name="xcpPAG">PAG settings</param>
        /// <param name="xcpDAQ">DAQ settings</param>
        /// <param name="xcpPGM">PGM settings</param>
        /// <returns>False if XCP is not defined in A2L</returns>
        [Obsolete("This is the legacy method, use the getXCPInterfaces method")]
        public bool GetXCPSettings(ref List<A2LXCP_MEDIA> xcpMediaList, out A2LXCP_PROTOCOL_LAYER xcpProtocolLayer, out A2LXCP_CHECKSUM xcpChecksum, out A2LXCP_PAG xcpPAG, out A2LXCP_DAQ xcpDAQ, out A2LXCP_PGM xcpPGM)
        {
            // The out values are cleared first, so they stay null when no IF_DATA holds a protocol
            // layer.
            xcpProtocolLayer = null;
            xcpPAG = null;
            xcpDAQ = null;
            xcpPGM = null;

            foreach (A2LIF_DATA ifData in getNodeList<A2LIF_DATA>())
            {
                // The first IF_DATA that has a protocol layer also supplies PAG, DAQ, PGM and
                // media; the loop then stops.
                xcpProtocolLayer = ifData.getNode<A2LXCP_PROTOCOL_LAYER>();
                if (xcpProtocolLayer != null)
                {
                    xcpPAG = ifData.getNode<A2LXCP_PAG>();
                    xcpDAQ = ifData.getNode<A2LXCP_DAQ>();
                    xcpPGM = ifData.getNode<A2LXCP_PGM>();
                    // Media are appended to the caller's list rather than replacing its contents,
                    // so the list must be non-null.
                    xcpMediaList.AddRange(ifData.getNodeList<A2LXCP_MEDIA>());
                    break;
                }
            }

            xcpChecksum = null;
            // The checksum comes from the MOD_PAR XCP segment, independent of which IF_DATA
            // matched.
            A2LXCP_SEGMENT memorySegment = getNode<A2LMOD_PAR>()?.getNode<A2LXCP_SEGMENT>(true);
            if (memorySegment != null)
            {
                xcpChecksum = memorySegment.getNode<A2LXCP_CHECKSUM>(true);
            }

            // Success needs both at least one media entry and a protocol layer; a checksum alone
            // is not enough.
            return xcpMediaList != null && xcpMediaList.Count > 0 && xcpProtocolLayer != null;
        }

        public A2LCCP_TP_BLOB GetCCPInterface()
        {
            A2LCCP_TP_BLOB ccpProtocolLayer = null;

            // Returns the first TP_BLOB found across IF_DATA children, or null when none has one.
            foreach (A2LIF_DATA ifData in getNodeList<A2LIF_DATA>())
            {
                ccpProtocolLayer = ifData.getNode<A2LCCP_TP_BLOB>();
                if (ccpProtocolLayer != null)
                {
                    break;
                }
            }

            return ccpProtocolLayer;
        }

        /// <summary>
        /// Forwards this module's own Description to the shared overload.
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);

        void IAsap2StdEnd.AddStdObligatoryObjects(A2LParser parser)
        {
            // Returns early when a MOD_COMMON already exists, so repeated calls add at most one
            // default.
            if (getNode<A2LMOD_COMMON>() != null)
            {
                return;
            }

            // if no MOD_COMMON created, add standard object
            A2LMOD_COMMON modCommon = A2LMOD_COMMON.CreateDefault(Settings.Default.ModCommonBO);
            // The default is built from the ModCommonBO setting, attached as a child, and then
            // reported to the parser as an informational message.
            addChild(modCommon, true);
            parser.onParserMessage(new ParserEventArgs(modCommon, bravelia.Helpers.MessageType.INFORMATION, string.Format(Resources.strModCommonCreated, Settings.Default.ModCommonBO)));
        }

        #endregion
    }
}
