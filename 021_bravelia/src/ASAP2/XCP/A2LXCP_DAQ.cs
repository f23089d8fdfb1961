/*
 * Holds the DAQ settings read from an XCP IF_DATA block and, once cross references are built, a
 * map from each DAQ list number to the event channel that drives it. parseInternal fills the
 * properties from a token list, first by fixed position and then by optional keywords.
 * BuildCrossReferences then calls createDAQAndEvtMap, which reads the DAQ_LIST and EVENT nodes
 * from getNodeList and fills DAQAndEvtMap. The map stays empty until that call, so those nodes
 * must already be parsed when it runs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
	public sealed class A2LXCP_DAQ : A2LXCP_NODE, IA2LObject
	{
		internal A2LXCP_DAQ(A2LXCP_DAQ src, A2LXCP_DAQ defined) : base(src, defined) { }

		/// <summary>
		/// The ushort.MaxValue defaults match the DefaultValue attributes on those properties, so
		/// XmlSerializer leaves out any total that a block never set.
		/// </summary>
		internal A2LXCP_DAQ(int startLine)
			: base(startLine)
		{
			ODTEntrySize = XCP_ODT_ENTRY_SIZE.BYTE;
			DAQAlternatingSupported = ushort.MaxValue;
			MaxDAQTotal = ushort.MaxValue;
			MaxODTTotal = ushort.MaxValue;
			MaxODTDAQTotal = ushort.MaxValue;
			MaxODTSTIMTotal = ushort.MaxValue;
			MaxODTEntriesTotal = ushort.MaxValue;
			MaxODTEntriesDAQTotal = ushort.MaxValue;
			MaxODTEntriesSTIMTotal = ushort.MaxValue;
			// Created empty here; only createDAQAndEvtMap adds entries to it.
			DAQAndEvtMap = new SortedDictionary<ushort, DAQAndEvt>();
		}


		#region Properties

		[Category("Data")]
		[Description("Indicates whether the DAQ lists that are not PREDEFINED shall be configured statically or dynamically.")]
		[XmlAttribute]
		public XCP_DAQ_MODE Mode { get; set; }
		/// <summary>
		/// The maximum number of DAQ Lists (static and configurable ones.
		/// </summary>
		[Category("Data")]
		[Description("The maximum number of DAQ Lists (static and configurable ones.")]
		[XmlAttribute]
		public ushort MaxDAQ { get; set; }
		/// <summary>
		/// The maximum number of available event channels.
		/// </summary>
		[Category("Data")]
		[XmlAttribute]
		[Description("The maximum number of available event channels.")]
		public ushort MaxEvtChn { get; set; }
		/// <summary>
		/// The first configurable DAQ List number.
		/// </summary>
		[Category("Data")]
		[Description("The first configurable DAQ List number.")]
		[XmlAttribute]
		public byte MinDAQ { get; set; }
		[Category("Data")]
		[TypeConverter(typeof(EnumConverter))]
		[XmlAttribute]
		public XCP_OPTIMISATION_TYPE OptType { get; set; }
		[Category("Data")]
		[TypeConverter(typeof(EnumConverter))]
		[XmlAttribute]
		public XCP_ADDRESS_EXT AdrExt { get; set; }
		[Category("Data")]
		[TypeConverter(typeof(EnumConverter))]
		[XmlAttribute]
		public XCP_ID_FIELD_TYPE IDField { get; set; }
		[Category("Data")]
		[TypeConverter(typeof(EnumConverter))]
		[DefaultValue(XCP_ODT_ENTRY_SIZE.BYTE)]
		[XmlAttribute]
		public XCP_ODT_ENTRY_SIZE ODTEntrySize { get; set; }
		/// <summary>
		/// The maxmimum size in bytes of a single ODT entry.
		/// </summary>
		[Category("Data")]
		[Description("The maxmimum size in bytes of a single ODT entry.")]
		[TypeConverter(typeof(TCHexType))]
		[XmlAttribute]
		public byte MaxODTEntrySize { get; set; }
		[Category("Data")]
		[TypeConverter(typeof(EnumConverter))]
		[DefaultValue(XCP_OVERLOAD_IND.NotSet)]
		[XmlAttribute]
		public XCP_OVERLOAD_IND OverloadInd { get; set; }
		/// <summary>
		/// Display Event Channel Number.
		/// </summary>
		[Category("Data")]
		[Description("Display Event Channel Number.")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort DAQAlternatingSupported { get; set; }
		[Category("Data")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool PrescalerSupported { get; set; }
		[Category("Data")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool ResumeSupported { get; set; }
		[Category("Data")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool StoreDAQSupported { get; set; }
		[Category("Data")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool DtoCtrFieldSupported { get; set; }
		[Category("Data")]
		[DefaultValue(false)]
		[XmlAttribute]
		public bool PIDOffSupported { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxDAQTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTDAQTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTSTIMTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTEntriesTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTEntriesDAQTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(typeof(ushort), "65535")]
		[XmlAttribute]
		public ushort MaxODTEntriesSTIMTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(0f)]
		[XmlAttribute]
		public float CpuLoadMaxTotal { get; set; }
		[Category("Data.XCPpLus")]
		[Description("Requires IF_DATA defined as XCPplus")]
		[DefaultValue(0f)]
		[XmlAttribute]
		public float CoreLoadMaxTotal { get; set; }
		/// <summary>
		/// Keyed by DAQ list number, so entries come out in ascending list order. It is not
		/// serialized and is rebuilt from the parsed nodes.
		/// </summary>
		[Browsable(false)]
		[XmlIgnore]
		public SortedDictionary<ushort, DAQAndEvt> DAQAndEvtMap { get; private set; }

		#endregion

		#region Methods

		/// <summary>
		/// Ten tokens are read by position: Mode, MaxDAQ, MaxEvtChn, MinDAQ, optimisation type,
		/// address extension, ID field, ODT entry size, MaxODTEntrySize and overload indication. A
		/// shorter list makes the indexer throw. The method returns true whenever it finishes.
		/// </summary>
		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			// builtin components
			Mode = this.parse2Enum<XCP_DAQ_MODE>(parameterList[i++], parser, false);
			// Values above the target range are clamped rather than wrapped, so 70000 becomes
			// 65535 and not 4464.
			MaxDAQ = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
			MaxEvtChn = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
			MinDAQ = (byte)Math.Min( parameterList[i++].parse2IntVal(), byte.MaxValue);
			// Cuts after the second underscore, not the last one, so later underscores stay in the
			// name. "OPTIMISATION_TYPE_DEFAULT" gives n = 13, then 13 + 5 = 18, leaving "DEFAULT".
			// "OPTIMISATION_TYPE_ODT_TYPE_16" keeps "ODT_TYPE_16".
			int n = parameterList[i].IndexOf('_') + 1;
			n += parameterList[i].Substring(n).IndexOf('_') + 1;
			OptType = this.parse2Enum<XCP_OPTIMISATION_TYPE>(parameterList[i++].Substring(n), parser, false);
			// Only the text after the last underscore is kept, so "ADDRESS_EXTENSION_FREE" becomes
			// "FREE". A token without an underscore gives -1 + 1 = 0 and is passed through whole.
			n = parameterList[i].LastIndexOf('_');
			AdrExt = this.parse2Enum<XCP_ADDRESS_EXT>(parameterList[i++].Substring(n + 1), parser, false);
			n = parameterList[i].LastIndexOf('_');
			IDField = this.parse2Enum<XCP_ID_FIELD_TYPE>(parameterList[i++].Substring(n + 1), parser, false);
			n = parameterList[i].LastIndexOf('_');
			ODTEntrySize = this.parse2Enum<XCP_ODT_ENTRY_SIZE>(parameterList[i++].Substring(n + 1), parser, false);
			MaxODTEntrySize = (byte)Math.Min( parameterList[i++].parse2IntVal(), byte.MaxValue);
			n = parameterList[i].LastIndexOf('_');
			OverloadInd = this.parse2Enum<XCP_OVERLOAD_IND>(parameterList[i++].Substring(n + 1), parser, false);
			// Each remaining token is treated as a keyword. The flag keywords take no value. The
			// others consume the next token as their value. An unknown keyword is skipped alone,
			// so its values are then read as keywords too.
			while (i < parameterList.Count)
			{
				string key = parameterList[i++];
				switch (key)
				{
					// IF_DATA
					case A2LC_DAQ_ALTERNATING_SUPPORTED:
						DAQAlternatingSupported = (ushort)parameterList[i++].parse2IntVal();
						break;
					case A2LC_PRESCALER_SUPPORTED:
						PrescalerSupported = true;
						break;
					case A2LC_RESUME_SUPPORTED:
						ResumeSupported = true;
						break;
					case A2LC_STORE_DAQ_SUPPORTED:
						StoreDAQSupported = true;
						break;
					case A2LC_DTO_CTR_FIELD_SUPPORTED:
						DtoCtrFieldSupported = true;
						break;
					case A2LC_PID_OFF_SUPPORTED:
						PIDOffSupported = true;
						break;
					case A2LC_MAX_DAQ_TOTAL:
						MaxDAQTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_TOTAL:
						MaxODTTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_DAQ_TOTAL:
						MaxODTDAQTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_STIM_TOTAL:
						MaxODTSTIMTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_ENTRIES_TOTAL:
						MaxODTEntriesTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_ENTRIES_DAQ_TOTAL:
						MaxODTEntriesDAQTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_MAX_ODT_ENTRIES_STIM_TOTAL:
						MaxODTEntriesSTIMTotal = (ushort)Math.Min( parameterList[i++].parse2IntVal(), ushort.MaxValue);
						break;
					case A2LC_CPU_LOAD_MAX_TOTAL:
						// Read as a float and kept without any range check.
						CpuLoadMaxTotal = parameterList[i++].parse2SingleVal();
						break;
					case A2LC_CORE_LOAD_MAX_TOTAL:
						CoreLoadMaxTotal = parameterList[i++].parse2SingleVal();
						break;
				}
			}
			return true;
		}
		
		/// <summary>
		/// Returns 1, 2, 3 or 4 for ABSOLUTE, BYTE, WORD and ALIGNED, and 0 for any other IDField
		/// value.
		/// </summary>
		public byte getIDFieldSize()
		{
			byte resSize = 0;
			switch (IDField)
			{
				case XCP_ID_FIELD_TYPE.ABSOLUTE:
					resSize = 1;
					break;
				case XCP_ID_FIELD_TYPE.BYTE:
					resSize = 2;
					break;
				case XCP_ID_FIELD_TYPE.WORD:
					resSize = 3;
					break;
				case XCP_ID_FIELD_TYPE.ALIGNED:
					resSize = 4;
					break;
			}
			return resSize;
		}

		public bool isDAQDynamic()
		{
			// Tests the DYNAMIC bit in Mode, so any mode with that bit set counts as dynamic.
			return ((int)Mode & (int)XCP_DAQ_MODE.DYNAMIC) > 0;
		}

		/// <summary>
		/// Assigns DAQ lists to each DAQ or DAQ_STIM event in three passes, up to evt.MaxDAQList
		/// per event: first the lists fixed to that event, then lists from the unbound pool, then
		/// newly created lists.
		/// </summary>
		private void createDAQAndEvtMap()
		{
			// In dynamic mode list numbers may go up to 65535; otherwise MaxDAQ caps them.
			ushort maxDAQList = isDAQDynamic() ? ushort.MaxValue : MaxDAQ;
			var daqLists = this.getNodeList<A2LXCP_DAQ_LIST>(false);
			// EventFixed equal to 65535 marks a list that is bound to no event; these lists form a
			// shared pool.
			var fixedDAQLists = daqLists.Where(x => x.EventFixed == ushort.MaxValue).ToList();
			// New list numbers start one past the highest existing number. Lists 0, 1 and 5 give
			// 6; no lists give 0.
			ushort maxDAQNo = (ushort)(daqLists.Count > 0 ? daqLists.Max(x => x.DAQNo) + 1 : 0);
			foreach (var evt in this.getNodeList<A2LXCP_EVENT>(false).Where(x => x.DAQListType == XCP_DAQ_LIST_TYPE.DAQ || x.DAQListType == XCP_DAQ_LIST_TYPE.DAQ_STIM))
			{
				var dlLst = daqLists.Where(x => x.EventFixed == evt.Id).ToList();
				// first already fixed assigned DAQLists
				int j = 0;
				foreach (var daqList in dlLst)
				{
					// The indexer overwrites an entry, so a list number assigned again by a later
					// event keeps only that later event.
					DAQAndEvtMap[daqList.DAQNo] = new DAQAndEvt(daqList, evt);
					j++;
					if (j >= evt.MaxDAQList)
						break;
				}
				// than fixed released and unassigned daq lists
				while (j < evt.MaxDAQList && fixedDAQLists.Count > 0)
				{
					// Lists are taken from the end of the pool and removed, so each pooled list
					// goes to one event only.
					var dlist = fixedDAQLists[fixedDAQLists.Count - 1];
					fixedDAQLists.RemoveAt(fixedDAQLists.Count - 1);
					DAQAndEvtMap[dlist.DAQNo] = new DAQAndEvt(dlist, evt);
					j++;
				}
				// last assign dynamic daqlists
				while (j < evt.MaxDAQList && (maxDAQNo <= maxDAQList && Mode == XCP_DAQ_MODE.DYNAMIC))
				{
					// The created lists exist only inside the map and are never added to the
					// parsed node lists.
					var dynList = new A2LXCP_DAQ_LIST()
					{
						Active = true,
						Predefined = true,
						DAQListType = XCP_DAQ_LIST_TYPE.DAQ,
						MaxODT = 252,
						MaxODTEntries = 255,
						DAQNo = maxDAQNo++,
					};
					DAQAndEvtMap[dynList.DAQNo] = new DAQAndEvt(dynList, evt);
					j++;
				}
			}
		}

		#endregion

		#region Interface

		void IA2LObject.BuildCrossReferences(A2LParser parser)
		{
			// Cross-reference work for this node consists of building the DAQ-to-event map.
			createDAQAndEvtMap();
		}
		#endregion
	}
}
