using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;

namespace TALDARIO.ELF.Sections
{

/// <summary>
/// Keeps all parse state in instance fields that the recursive walk shares, so the lists built by
/// one Analyze call are rebuilt by Explore and Load_debug_abbrev and released again before Analyze
/// returns.
/// </summary>
public class Dwarf_analyzer
{
	/// <summary>
	/// Value kind stored as a byte in flagELFVarType. Debug_Info maps DWARF base-type encodings
	/// onto it, gives pointers UNSIGNED and gives enumerations SIGNED.
	/// </summary>
	public enum ELFVarTypeS
	{
		UNDEFINED = 0,
		UNSIGNED = 1,
		SIGNED = 2,
		FLOAT = 3
    }


    [Serializable()]
    public struct ElfObjectType
    {
        public string Name;
        /// <summary>
        /// Absolute target address of the leaf: the variable's location plus the offsets of every
        /// enclosing member and array element, accumulated while Debug_Info unwinds.
        /// </summary>
        public uint Address;
        /// <summary>
        /// Size in bytes. For an aggregate handled by Debug_Info it becomes the declared size, the
        /// sum of member sizes for a structure, or the largest member for a union; arrays end with
        /// element size times element count.
        /// </summary>
        public uint byteSize;
        public uint bitOffset;
        /// <summary>
        /// Filled from DW_AT_bit_size of enumeration and array types. Variables and members whose
        /// bit size is not a whole number of bytes are rejected instead of recorded.
        /// </summary>
        public uint bitSize;
        public byte flagBitValue;
        /// <summary>
        /// One of the ELFVarTypeS values, stored as a byte.
        /// </summary>
        public byte flagELFVarType;
        /// <summary>
        /// 1 for a variable without DW_AT_external set (the ClearVariables default), 0 for an
        /// external one. Analyze gives entries with 1 a STATIC_ name qualified by module and
        /// function.
        /// </summary>
        public byte flagStatic;
        /// <summary>
        /// Name of the compilation unit: the file name from its DW_AT_name with dots replaced by
        /// underscores, or "?" when the unit has no name.
        /// </summary>
        public string moduleName;
        /// <summary>
        /// Name of the enclosing subprogram. StoreWithScope sets it while a subprogram is open, and
        /// Explore may replace it by matching declaration file and line.
        /// </summary>
        public string functionName;
    };

    [Serializable()]
    public struct ElfObjectType_ECT
    {
        public ElfObjectType DaDll;
        /// <summary>
        /// Plain name kept apart from DaDll.Name, which Analyze rewrites to the STATIC_-qualified
        /// form for static entries.
        /// </summary>
        public string MyCleanName;
        /// <summary>
        /// False when the location could not be reduced to a fixed address, for example a frame- or
        /// register-relative or computed location. Explore hides such entries from export.
        /// </summary>
        public bool AddressIsValid;
        /// <summary>
        /// Set when a variable's type is walked before a valid address is known. The address found
        /// later is then added to the entries already stored.
        /// </summary>
        public bool TypeDefinedBeforeAddressAssignment;
        public bool StructuredVarArray;
    };

    /// <summary>
    /// Inclusive range: endAddress is the last byte, so a 0x100-byte section loaded at 0x8000 gives
    /// 0x8000..0x80FF.
    /// </summary>
    public struct AddressRange
    {
        public uint startAddress;
        public uint endAddress;
    }

    /// <summary>
    /// Header of one compilation unit in .debug_info. position is the file offset of its
    /// unit_length field and also the base that CU-relative references are added to.
    /// </summary>
    private struct CU_Header
    {
        public int index;
        public long position;
        /// <summary>
        /// Bytes that follow this 4-byte field in the unit (32-bit DWARF format only). Explore's
        /// loops use it to find where the unit's DIEs end and where the next header starts.
        /// </summary>
        public uint unit_length;
        public ushort version;
        /// <summary>
        /// Offset of the unit's abbreviation table from the start of .debug_abbrev; it is the key
        /// into CU_PositionDictionary.
        /// </summary>
        public uint debug_abbrev_offset;
        public byte address_size;
        public string moduleName;
        /// <summary>
        /// Named subprograms of this unit in the order they were met, used to give variables a
        /// functionName. The list is a reference, so adding through a copy of the struct reaches
        /// the entry held in CU_HeaderList.
        /// </summary>
        public List<VarEntry> CompilationUnitsList;
    };

    /// <summary>
    /// Result of decoding an address or a reference. When isValid is false, no static value could
    /// be obtained and address must be ignored.
    /// </summary>
    public struct ElfAddress
    {
        public ulong address;
        public bool isValid;

        public void Initialize()
        {
            address = 0;
            isValid = true;
        }
    };

    /// <summary>
    /// Signed result of decoding a member offset. isValid is false when the form or the location
    /// expression is not one that ReadOffsetStatic understands.
    /// </summary>
    public struct ElfOffset
    {
        public Int64 offset;
        public bool isValid;

        public void Initialize()
        {
            offset = 0;
            isValid = true;
        }
    };

    /// <summary>
    /// Working record passed by ref through Debug_Info while a variable's type chain is walked;
    /// copies of it become the stored leaf entries.
    /// </summary>
    private struct VarEntry
    {
        public ElfObjectType_ECT Ect;
        /// <summary>
        /// Index into CU_HeaderList of the unit the entry belongs to, used for its module name and
        /// its unit's subprogram list.
        /// </summary>
        public int CU_HeaderIndex;
        /// <summary>
        /// Element count of each array dimension, one item per DW_TAG_subrange_type met; for
        /// example int a[2][3] gives {2, 3}.
        /// </summary>
        public uint[] arrayIndexes;
        public uint ordering;
        /// <summary>
        /// Declaration file and line, -1 when absent. Explore matches static variables to the
        /// subprogram with the same pair to fill functionName.
        /// </summary>
        public int declFile;
        public int declLine;
        public int inlineValue;
        /// <summary>
        /// Cleared by Explore for entries that are empty, lack an address or are duplicates.
        /// Analyze copies only entries where it is still true, so hidden entries keep their list
        /// index.
        /// </summary>
        public bool exportItem;

        /// <summary>
        /// Resets the record to the state expected before a new DIE is walked. A variable counts as
        /// static until DW_AT_external says otherwise, and declaration file and line start as
        /// unknown (-1).
        /// </summary>
        public void ClearVariables()
        {
            Ect.DaDll.Name = "";
            Ect.DaDll.Address = 0;
            Ect.DaDll.byteSize = 0;
            Ect.DaDll.bitOffset = 0;
            Ect.DaDll.bitSize = 0;
            Ect.DaDll.flagBitValue = 0;
            Ect.DaDll.flagELFVarType = 0;
            Ect.DaDll.flagStatic = 1;
            Ect.DaDll.moduleName = "";
            Ect.DaDll.functionName = "";
            Ect.MyCleanName = "";
            Ect.AddressIsValid = false;
            Ect.StructuredVarArray = false;
            CU_HeaderIndex = 0;
            // Array.Resize on a null array creates an empty one, so this also works on a
            // default(VarEntry).
            Array.Resize<uint>(ref arrayIndexes, 0);
            ordering = 1;
            declFile = -1;
            declLine = -1;
            inlineValue = 0;
            exportItem = true;
        }
    }

    /// <summary>
    /// One entry of an abbreviation table: the DIE tag, whether DIEs using it have children, and
    /// its attribute-to-form pairs.
    /// </summary>
    private struct Abbreviation
    {
        public uint tag;
        public bool has_children;
        /// <summary>
        /// Maps attribute code to form code. Debug_Info reads the DIE's values by enumerating this
        /// dictionary, so its order has to match the order in which the attributes were declared;
        /// entries are only ever added to it.
        /// </summary>
        public Dictionary<uint, uint> AttributeDictionary;
    };

    private struct CompilationUnit
    {
        public Dictionary<uint, Abbreviation> AbbreviationDictionary; //May reference others only in the current Compilation Unit   
    };

    /// <summary>
    /// File offset and byte length of a section. A Length of 0 after Analyze's scan means the
    /// section was not found.
    /// </summary>
    private struct DwarfSection
    {
        public long Start;
        public long Length;

        public void Initialize()
        {
            Start = 0;
            Length = 0;
        }
    }

    // DWARF tags
    private const uint DW_TAG_array_type = 0x01;
    private const uint DW_TAG_class_type = 0x02;
    private const uint DW_TAG_enumeration_type = 0x04;
    private const uint DW_TAG_lexical_block = 0x0b;
    private const uint DW_TAG_member = 0x0d;
    private const uint DW_TAG_pointer_type = 0x0f;
    private const uint DW_TAG_compile_unit = 0x11;
    private const uint DW_TAG_structure_type = 0x13;
    private const uint DW_TAG_subroutine_type = 0x15;
    private const uint DW_TAG_typedef = 0x16;
    private const uint DW_TAG_union_type = 0x17;
    private const uint DW_TAG_inlined_subroutine = 0x1d;
    private const uint DW_TAG_subrange_type = 0x21;
    private const uint DW_TAG_base_type = 0x24;
    private const uint DW_TAG_const_type = 0x26;
    private const uint DW_TAG_subprogram = 0x2e;
    private const uint DW_TAG_variable = 0x34;
    private const uint DW_TAG_volatile_type = 0x35;

    // DWARF attributes
    private const uint DW_AT_location = 0x02;
    private const uint DW_AT_name = 0x03;
    private const uint DW_AT_ordering = 0x09;
    private const uint DW_AT_byte_size = 0x0b;
    private const uint DW_AT_bit_offset = 0x0c;
    private const uint DW_AT_bit_size = 0x0d;
    private const uint DW_AT_inline = 0x20;
    private const uint DW_AT_lower_bound = 0x22;
    private const uint DW_AT_upper_bound = 0x2f;
    private const uint DW_AT_abstract_origin = 0x31;
    private const uint DW_AT_address_class = 0x33;
    private const uint DW_AT_count = 0x37;
    private const uint DW_AT_data_member_location = 0x38;
    private const uint DW_AT_decl_file = 0x3a;
    private const uint DW_AT_decl_line = 0x3b;
    private const uint DW_AT_declaration = 0x3c;
    private const uint DW_AT_encoding = 0x3e;
    private const uint DW_AT_external = 0x3f;
    private const uint DW_AT_specification = 0x47;
    private const uint DW_AT_type = 0x49;

    // DWARF forms
    private const uint DW_FORM_addr = 0x01;
    private const uint DW_FORM_block2 = 0x03;
    private const uint DW_FORM_block4 = 0x04;
    private const uint DW_FORM_data2 = 0x05;
    private const uint DW_FORM_data4 = 0x06;
    private const uint DW_FORM_data8 = 0x07;
    private const uint DW_FORM_string = 0x08;
    private const uint DW_FORM_block = 0x09;
    private const uint DW_FORM_block1 = 0x0a;
    private const uint DW_FORM_data1 = 0x0b;
    private const uint DW_FORM_flag = 0x0c;
    private const uint DW_FORM_sdata = 0x0d;
    private const uint DW_FORM_strp = 0x0e;
    private const uint DW_FORM_udata = 0x0f;
    private const uint DW_FORM_ref_addr = 0x10;
    private const uint DW_FORM_ref1 = 0x11;
    private const uint DW_FORM_ref2 = 0x12;
    private const uint DW_FORM_ref4 = 0x13;
    private const uint DW_FORM_ref8 = 0x14;
    private const uint DW_FORM_ref_udata = 0x15;
    private const uint DW_FORM_indirect = 0x16;
    private const uint DW_FORM_sec_offset = 0x17;
    private const uint DW_FORM_exprloc = 0x18;
    private const uint DW_FORM_flag_present = 0x19;
    private const uint DW_FORM_ref_sig8 = 0x20;

    // DWARF base type encodings
    private const int DW_ATE_float = 0x04;
    private const int DW_ATE_signed = 0x05;
    private const int DW_ATE_signed_char = 0x06;
    private const int DW_ATE_unsigned = 0x07;
    private const int DW_ATE_unsigned_char = 0x08;

    // DWARF location operations
    private const byte DW_OP_addr = 0x03;
    private const byte DW_OP_const1u = 0x08;
    private const byte DW_OP_const1s = 0x09;
    private const byte DW_OP_const2u = 0x0a;
    private const byte DW_OP_const2s = 0x0b;
    private const byte DW_OP_const4u = 0x0c;
    private const byte DW_OP_const4s = 0x0d;
    private const byte DW_OP_const8u = 0x0e;
    private const byte DW_OP_const8s = 0x0f;
    private const byte DW_OP_constu = 0x10;
    private const byte DW_OP_consts = 0x11;
    private const byte DW_OP_plus_uconst = 0x23;
    /// <summary>
    /// DW_OP_breg0 and DW_OP_breg31 bound the register-relative opcodes, which the location
    /// decoders test as a range and skip.
    /// </summary>
    private const byte DW_OP_breg0 = 0x70;
    private const byte DW_OP_breg31 = 0x8f;
    private const byte DW_OP_fbreg = 0x91;
    private const byte DW_OP_bregx = 0x92;
    private const byte DW_OP_implicit_value = 0x9e;
    private const byte DW_OP_stack_value = 0x9f;

    /// <summary>
    /// Index of the unit being walked by Explore's second pass; StoreWithScope and the compile-unit
    /// and subprogram cases read it.
    /// </summary>
    private int currentCU;
    /// <summary>
    /// Index, in the current unit's CompilationUnitsList, of the subprogram whose children are
    /// being walked, or -1 outside any subprogram. It gives stored variables their functionName.
    /// </summary>
    private int currentIndex;

    /// <summary>
    /// Ranges that a variable must fall in when limitExecutionUsingAddress is true. A variable is
    /// kept only if its whole extent lies inside one range; arrays check only their start address.
    /// </summary>
    public List<AddressRange> UserDefinedIncludedAddressRangesList;
    /// <summary>
    /// Load-address ranges of the non-debug sections that have a size, rebuilt by each Analyze
    /// call.
    /// </summary>
    public List<AddressRange> SectionBasedIncludedAddressRangesList;
    
    /// <summary>
    /// When false, every address passes the range checks in Debug_Info and ProcessArrayVariable.
    /// </summary>
    private readonly bool limitExecutionUsingAddress;
    
    /// <summary>
    /// Variables and arrays whose name starts with any of these strings are dropped together with
    /// all entries their type produced.
    /// </summary>
    public List<string> ExcludedPrefixesList;

    /// <summary>
    /// Length of the in-memory copy of the file. String reads stop at this bound, and DW_AT_type
    /// targets of variables beyond it are rejected.
    /// </summary>
    private long bufferSize;
    /// <summary>
    /// Scratch buffer for GetStringValue. It is doubled whenever a string outgrows it and keeps its
    /// largest size between calls.
    /// </summary>
    private byte[] ValueBuffer;
    /// <summary>
    /// Cache that maps a file position to the index of the CU header containing it.
    /// Read_CU_PositionDictionary fills it, and each Analyze call creates it anew.
    /// </summary>
    private Dictionary<long, int> CU_HeadersIndexDictionary;

    /// <summary>
    /// Counter behind NextNameSuffix. It is not reset between calls, so suffixes stay unique for
    /// the lifetime of the instance.
    /// </summary>
    private int suffixCounter;
    /// <summary>
    /// Index in ObjectList of the first exported entry named searchedVarName, or -1. Explore sets
    /// it after all removals, so it stays valid when Analyze reads it.
    /// </summary>
    private int indexVarName;
    private string searchedVarName;
    /// <summary>
    /// Number of bytes used to read the searched variable's value. -1 means read until a control
    /// character; it is set to the array's total size when the searched name is an expanded array
    /// element.
    /// </summary>
    private int searchedVarSize;

    /// <summary>
    /// Leaf entries produced by the walk, in the order found. The entries appended while one DIE is
    /// processed are later shifted or removed as a block, by index.
    /// </summary>
    private List<VarEntry> ObjectList;
    /// <summary>
    /// Cap on the size of ObjectList; 0 or less means no cap. AddVariable sets it to the current
    /// count when an Add fails, which stops further additions.
    /// </summary>
    private int limitOrMaxStructuresIndex;
    /// <summary>
    /// Second entry list that gets the same treatment as ObjectList in Explore and Analyze. It is
    /// checked first, so its entries win duplicate keys.
    /// </summary>
    private List<VarEntry> ObjectList_Assistance;

    /// <summary>
    /// CU headers in file order. Explore's first pass builds the list so that a reference into any
    /// unit can be mapped to its header before that unit is walked.
    /// </summary>
    private List<CU_Header> CU_HeaderList;
    /// <summary>
    /// Abbreviation tables keyed by their offset from the start of .debug_abbrev, the same value
    /// CU_Header.debug_abbrev_offset holds.
    /// </summary>
    private Dictionary<long, CompilationUnit> CU_PositionDictionary;

    /// <summary>
    /// Address size of the most recently read CU header. It sizes DW_FORM_addr, DW_FORM_ref_addr
    /// and pointer types, so it reflects the unit being walked.
    /// </summary>
    private uint address_size;
    private string FileName;
    private IELF Elf_v;

    private DwarfSection debug_abbrev_DwarfSection;
    private DwarfSection debug_info_DwarfSection;
    private DwarfSection debug_info_copy_DwarfSection;
    private DwarfSection debug_str_DwarfSection;
    private DwarfSection debug_loc_DwarfSection;
    private DwarfSection debug_frame_DwarfSection;

    /// <summary>
    /// Returns one byte. At end of stream ReadByte gives -1, which the cast turns into 0xFF.
    /// </summary>
    public byte Assignement_byte(MemoryStream reader)
    {
        return (byte)reader.ReadByte();
    }

    /// <summary>
    /// Reads len bytes as an unsigned integer in the file's byte order. Little-endian bytes are
    /// reversed so that the loop can always combine them most significant first: bytes 01 02 03
    /// give 0x030201 for a little-endian file and 0x010203 for a big-endian one.
    /// </summary>
    public ulong EndianessAwareAssignement_UIntX(MemoryStream reader, int len)
    {
        var bytearray = new byte[len];
        reader.Read(bytearray, 0, len);

        if (Elf_v.Endianess == Endianess.LittleEndian)
            Array.Reverse(bytearray);
        ulong value = 0;

        for (int i=0;i<len;i++)
            value |= (ulong)bytearray[i] << ((len - (i + 1)) * 8);

        return value;
    }

    /// <summary>
    /// Reads 8 bytes. BitConverter works in the host's byte order, which this method and the
    /// fixed-size readers below take to be little-endian: the bytes are used as read for a
    /// little-endian file and reversed for a big-endian one.
    /// </summary>
    public ulong EndianessAwareAssignement_UInt64(MemoryStream reader)
    {
        var b = new byte[8];
        reader.Read(b, 0, 8);
        if (Elf_v.Endianess == Endianess.LittleEndian)
            return BitConverter.ToUInt64(b, 0);
        else
        {
            Array.Reverse(b);
            return BitConverter.ToUInt64(b, 0);
        }
    }

    public uint EndianessAwareAssignement_UInt32(MemoryStream reader)
    {
        var b = new byte[4];
        reader.Read(b, 0, 4);
        if (Elf_v.Endianess == Endianess.LittleEndian)
        {
            return BitConverter.ToUInt32(b, 0);
        }
        else
        {
            Array.Reverse(b);
            return BitConverter.ToUInt32(b, 0);
        }
    }

    public ushort EndianessAwareAssignement_UInt16(MemoryStream reader)
    {
        var b = new byte[2];
        reader.Read(b, 0, 2);
        if (Elf_v.Endianess == Endianess.LittleEndian)
        {
            return BitConverter.ToUInt16(b, 0);
        }
        else
        {
            Array.Reverse(b);
            return BitConverter.ToUInt16(b, 0);
        }
    }

    public Int64 EndianessAwareAssignement_Int64(MemoryStream reader)
    {
        var b = new byte[8];
        reader.Read(b, 0, 8);
        if (Elf_v.Endianess == Endianess.LittleEndian)
        {
            return BitConverter.ToInt64(b, 0);
        }
        else
        {
            Array.Reverse(b);
            return BitConverter.ToInt64(b, 0);
        }
    }

    public int EndianessAwareAssignement_Int32(MemoryStream reader)
    {
        var b = new byte[4];
        reader.Read(b, 0, 4);
        if (Elf_v.Endianess == Endianess.LittleEndian)
        {
            return BitConverter.ToInt32(b, 0);
        }
        else
        {
            Array.Reverse(b);
            return BitConverter.ToInt32(b, 0);
        }
    }

    public Int16 EndianessAwareAssignement_Int16(MemoryStream reader)
    {
        var b = new byte[2];
        reader.Read(b, 0, 2);
        if (Elf_v.Endianess == Endianess.LittleEndian)
        {
            return BitConverter.ToInt16(b, 0);
        }
        else
        {
            Array.Reverse(b);
            return BitConverter.ToInt16(b, 0);
        }
    }

    /// <summary>
    /// Stores the settings only; the DWARF tables are built by Analyze, which opens the file named
    /// here. The range list is consulted only when useIncludedAddressRangesList_in is true.
    /// </summary>
    public Dwarf_analyzer(string _FileName_in, IELF _v_in, List<string> ExcludedPrefixesList_in, bool useIncludedAddressRangesList_in, List<AddressRange> IncludedAddressRangesList_in)
    {
        // Starting size of the string scratch buffer; GetStringValue doubles it when needed.
        ValueBuffer = new byte[2000];
        FileName = _FileName_in;
        Elf_v = _v_in;
        ExcludedPrefixesList = ExcludedPrefixesList_in;
        limitExecutionUsingAddress = useIncludedAddressRangesList_in;
        UserDefinedIncludedAddressRangesList = IncludedAddressRangesList_in;

        if (ObjectList != null)
        {
            ObjectList.Clear();
        }
        if (ObjectList_Assistance != null)
        {
            ObjectList_Assistance.Clear();
        }

        if (CU_HeaderList != null)
        {
            foreach (CU_Header header in CU_HeaderList)
            {
                header.CompilationUnitsList.Clear();
            }
            CU_HeaderList.Clear();
        }
        if (CU_PositionDictionary != null)
        {
            foreach (KeyValuePair<long, CompilationUnit> kv in CU_PositionDictionary)
            {
                Dictionary<uint, Abbreviation> dict = kv.Value.AbbreviationDictionary;
                foreach (KeyValuePair<uint, Abbreviation> kv2 in dict)
                {
                    kv2.Value.AttributeDictionary.Clear();
                }
                dict.Clear();
            }
            CU_PositionDictionary.Clear();
        }
    }

    /// <summary>
    /// Parses the whole file and returns a result code. ELFItem receives every exported entry.
    /// Indirizzovariabile and ValoreVariabile receive the address and the raw value text of the
    /// first exported entry named NomeVariabile, or 0 and "" when there is none. All parse lists
    /// are released before returning, whether the analysis succeeded or failed.
    /// </summary>
    public Consts.DWARF_ANALYSIS_RESULTCODE Analyze(string NomeVariabile, ref ElfObjectType_ECT[] ELFItem, ref long Indirizzovariabile, ref String ValoreVariabile)
    {
        Stopwatch stopWatch = new Stopwatch();
        stopWatch.Start();

        // Explore advances this form in steps of 10 percent.
        ProgressForm frmProgress = new ProgressForm();
        frmProgress.SetValue(0);
        frmProgress.Show();

        // Rebuilt on every call from the current section list.
        SectionBasedIncludedAddressRangesList = new List<AddressRange>();

        searchedVarName = NomeVariabile;
        Indirizzovariabile = 0;
        ValoreVariabile = "";
        // Each stage overwrites this code; it ends as UnhandledError when the catch below runs.
        Consts.DWARF_ANALYSIS_RESULTCODE err_code = Consts.DWARF_ANALYSIS_RESULTCODE.UnhandledError;

        System.Collections.IEnumerator enu = Elf_v.Sections.GetEnumerator();

        // The lengths are zeroed so that a section absent from this file cannot keep values from
        // an earlier call; the length check after the loop depends on this.
        debug_abbrev_DwarfSection.Initialize();
        debug_info_DwarfSection.Initialize();
        debug_info_copy_DwarfSection.Initialize();
        debug_str_DwarfSection.Initialize();
        debug_loc_DwarfSection.Initialize();
        debug_frame_DwarfSection.Initialize();

        while (enu.MoveNext())
        {
            ISection section = (ISection)enu.Current;

            // Every non-debug section with a size adds its load range; for example 0x100 bytes at
            // 0x8000 give 0x8000..0x80FF.
            if ((section.SectionSize > 0) && (!section.Name.StartsWith(".debug")))
            {
                var address_range = new AddressRange();
                address_range.startAddress = (uint)section.SectionLoadAddress;
                address_range.endAddress = (uint)((long)section.SectionLoadAddress + section.SectionSize - 1);
                
                SectionBasedIncludedAddressRangesList.Add(address_range);
            }

            // Matching uses Contains, so any section whose name includes the text is taken, and
            // when several match, the one met last wins. .debug_frame further down needs an exact
            // name.
            if (section.Name.Contains(".debug_abbrev"))
            {
                debug_abbrev_DwarfSection.Start = section.SectionOffset;
                debug_abbrev_DwarfSection.Length = section.SectionSize;
            }

            if (section.Name.Contains(".debug_info"))
            {
                debug_info_DwarfSection.Start = section.SectionOffset;
                debug_info_DwarfSection.Length = section.SectionSize;
                debug_info_copy_DwarfSection.Start = section.SectionOffset;
                debug_info_copy_DwarfSection.Length = section.SectionSize;

                // Published for other code that needs the file offset of .debug_info.
                DwarfGlobals.Offsets.DWARF_SECTION_INFO_OFFSET = debug_info_DwarfSection.Start;
            }

            if (section.Name.Contains(".debug_str"))
            {
                debug_str_DwarfSection.Start = section.SectionOffset;
                debug_str_DwarfSection.Length = section.SectionSize;
            }

            if (section.Name.Contains(".debug_loc"))
            {
                debug_loc_DwarfSection.Start = section.SectionOffset;
                debug_loc_DwarfSection.Length = section.SectionSize;
            }

            if (section.Name == ".debug_frame")
            {
                debug_frame_DwarfSection.Start = section.SectionOffset;
                debug_frame_DwarfSection.Length = section.SectionSize;
            }
        }

        // Without both the abbreviation tables and the DIEs there is nothing to walk.
        if (debug_abbrev_DwarfSection.Length > 0 && debug_info_DwarfSection.Length > 0)
        {
            // The whole file is copied into memory so that the walk can jump freely between
            // references. Every section Start is a file offset into this copy.
            MemoryStream file = new MemoryStream();

            using (FileStream a = File.Open(FileName, FileMode.Open))
            {
                a.CopyTo(file);
            }

            using (file)
            {
                try
                {
                    CU_HeadersIndexDictionary = new Dictionary<long, int>();

                    // Upper bound for string reads and for the DW_AT_type targets of variables in
                    // Debug_Info.
                    bufferSize = file.Length;

                    err_code = Load_debug_abbrev(file);
                    if (err_code == Consts.DWARF_ANALYSIS_RESULTCODE.Success)
                    {
                        // Reset before the walk. Explore sets the index when it meets the searched
                        // name, and array expansion may set the size.
                        indexVarName = -1;
                        searchedVarSize = -1;
                        err_code = Explore(file, frmProgress);
                        if (err_code == Consts.DWARF_ANALYSIS_RESULTCODE.Success)
                        {
                            // The value is read only when the searched name was found among the
                            // exported entries.
                            if (indexVarName >= 0)
                            {
                                Indirizzovariabile = ObjectList[indexVarName].Ect.DaDll.Address;

                                // The section list is scanned again for the PROGBITS section that
                                // holds the address, so that the value can be read from the file
                                // bytes.
                                enu.Reset();
                                while (enu.MoveNext())
                                {
                                    ISection section = (ISection)enu.Current;

                                    if (section.Type == SectionType.ProgBits && section.SectionSize > 0)
                                    {
                                        // Adding SectionOffset to both sides cancels out, so the
                                        // test is load <= address <= load + size - 1. The file
                                        // position is then offset + (address - load); a section
                                        // loaded at 0x1000 from file offset 0x200 maps 0x1010 to
                                        // 0x210.
                                        long sectionVIRTstartAddress = (long)section.SectionLoadAddress + section.SectionOffset;
                                        long sectionVIRTendAddress = (long)section.SectionLoadAddress + section.SectionOffset + section.SectionSize - 1;

                                        long variableVIRTAddress = (Int64)Indirizzovariabile + section.SectionOffset;

                                        if (variableVIRTAddress >= sectionVIRTstartAddress && variableVIRTAddress <= sectionVIRTendAddress)
                                        {
                                            long buffplace = section.SectionOffset + ((Int64)Indirizzovariabile - (Int64)section.SectionLoadAddress);

                                            file.Position = buffplace;

                                            // A searchedVarSize of -1 reads up to the first byte
                                            // below 32. The bytes are returned as text, not
                                            // converted according to the variable's type.
                                            ValoreVariabile = GetStringValue(file, searchedVarSize);

                                            break;
                                        }
                                    }
                                }
                            }

                            // Sized for the worst case of one item per entry and trimmed to the
                            // filled count at the end.
                            Array.Resize(ref ELFItem, ObjectList_Assistance.Count + ObjectList.Count);
                            int temp_index = -1;
                            Dictionary<string, long> nameDictionary;

                            // Shared by all four passes, so each name, plain or STATIC_-prefixed,
                            // appears once. The first occurrence wins, with ObjectList before
                            // ObjectList_Assistance and external entries before static ones.
                            nameDictionary = new Dictionary<string, long>();
                            nameDictionary.Clear();

                            // First pass: external entries keep their plain name and lose
                            // functionName, since a global is not tied to a subprogram.
                            for (int i = 0; i < ObjectList.Count; i++)
                            {
                                if ((ObjectList[i].Ect.DaDll.flagStatic == 0) && (ObjectList[i].exportItem))
                                {
                                    if (nameDictionary.ContainsKey(ObjectList[i].Ect.DaDll.Name) == false)
                                    {
                                        temp_index++;
                                        ELFItem[temp_index] = ObjectList[i].Ect;
                                        ELFItem[temp_index].DaDll.functionName = "";
                                        ELFItem[temp_index].MyCleanName = ObjectList[i].Ect.DaDll.Name;
                                        nameDictionary.Add(ObjectList[i].Ect.DaDll.Name, 0);
                                    }
                                }
                            }

                            for (int i = 0; i < ObjectList_Assistance.Count; i++)
                            {
                                if ((ObjectList_Assistance[i].Ect.DaDll.flagStatic == 0) && (ObjectList_Assistance[i].exportItem))
                                {
                                    if (nameDictionary.ContainsKey(ObjectList_Assistance[i].Ect.DaDll.Name) == false)
                                    {
                                        temp_index++;
                                        ELFItem[temp_index] = ObjectList_Assistance[i].Ect;
                                        ELFItem[temp_index].DaDll.functionName = "";
                                        ELFItem[temp_index].MyCleanName = ObjectList_Assistance[i].Ect.DaDll.Name;
                                        nameDictionary.Add(ObjectList_Assistance[i].Ect.DaDll.Name, 0);
                                    }
                                }
                            }

                            // Static entries get a qualified name: STATIC_, then the module and
                            // the function when known, then the name. Module main_c, function foo
                            // and variable cnt give STATIC_main_c.foo.cnt, while MyCleanName keeps
                            // cnt.
                            for (int i = 0; i < ObjectList.Count; i++)
                            {
                                if ((ObjectList[i].Ect.DaDll.flagStatic == 1) && (ObjectList[i].exportItem))
                                {
                                    StringBuilder st = new StringBuilder();
                                    st.Append("STATIC_");
                                    // The module comes from the entry's CU header, which holds the
                                    // unit's DW_AT_name in underscore form, or "?" when the unit
                                    // had none.
                                    if (CU_HeaderList[ObjectList[i].CU_HeaderIndex].moduleName != "")
                                    {
                                        st.Append(CU_HeaderList[ObjectList[i].CU_HeaderIndex].moduleName);
                                        st.Append(".");
                                    }
                                    if (ObjectList[i].Ect.DaDll.functionName != "")
                                    {
                                        st.Append(ObjectList[i].Ect.DaDll.functionName);
                                        st.Append(".");
                                    }
                                    st.Append(ObjectList[i].Ect.DaDll.Name);

                                    if (nameDictionary.ContainsKey(st.ToString()) == false)
                                    {
                                        temp_index++;
                                        ELFItem[temp_index] = ObjectList[i].Ect;
                                        ELFItem[temp_index].MyCleanName = ObjectList[i].Ect.DaDll.Name;
                                        ELFItem[temp_index].DaDll.Name = st.ToString();
                                        nameDictionary.Add(st.ToString(), 0);
                                    }
                                }
                            }

                            // Same naming for the second list; a key already produced from
                            // ObjectList is not added again.
                            for (int i = 0; i < ObjectList_Assistance.Count; i++)
                            {
                                if ((ObjectList_Assistance[i].Ect.DaDll.flagStatic == 1) && (ObjectList_Assistance[i].exportItem))
                                {
                                    StringBuilder st = new StringBuilder();
                                    st.Append("STATIC_");
                                    if (CU_HeaderList[ObjectList_Assistance[i].CU_HeaderIndex].moduleName != "")
                                    {
                                        st.Append(CU_HeaderList[ObjectList_Assistance[i].CU_HeaderIndex].moduleName);
                                        st.Append(".");
                                    }
                                    if (ObjectList_Assistance[i].Ect.DaDll.functionName != "")
                                    {
                                        st.Append(ObjectList_Assistance[i].Ect.DaDll.functionName);
                                        st.Append(".");
                                    }

                                    st.Append(ObjectList_Assistance[i].Ect.DaDll.Name);

                                    if (nameDictionary.ContainsKey(st.ToString()) == false)
                                    {
                                        temp_index++;
                                        ELFItem[temp_index] = ObjectList_Assistance[i].Ect;
                                        ELFItem[temp_index].MyCleanName = ObjectList_Assistance[i].Ect.DaDll.Name;
                                        ELFItem[temp_index].DaDll.Name = st.ToString();
                                        nameDictionary.Add(st.ToString(), 0);
                                    }
                                }
                            }

                            // Trims the array to the filled count; when nothing was exported the
                            // array becomes empty.
                            Array.Resize(ref ELFItem, temp_index + 1);
                        }
                    }
                }
                catch (Exception err)
                {
                    // Any exception thrown during parsing ends the analysis with UnhandledError.
                    // ELFItem keeps whatever size and content it had reached.
                    LogMessage(err.Message);
                    err_code = Consts.DWARF_ANALYSIS_RESULTCODE.UnhandledError;
                }
            }
        }
        else
            err_code = Consts.DWARF_ANALYSIS_RESULTCODE.CannotFindInfoOrAbbrevSections;

        // Runs on every path. The lists and dictionaries are cleared and dropped so that the parse
        // results do not stay alive with the instance; Explore and Load_debug_abbrev recreate them
        // on the next call.
        if (ObjectList != null)
        {
            ObjectList.Clear();
            ObjectList = null;
        }
        if (ObjectList_Assistance != null)
        {
            ObjectList_Assistance.Clear();
            ObjectList_Assistance = null;
        }
        
        if (CU_HeaderList != null)
        {
            foreach (CU_Header header in CU_HeaderList)
            {
                header.CompilationUnitsList.Clear();
            }
            CU_HeaderList.Clear();
            CU_HeaderList = null;
        }
        if (CU_PositionDictionary != null)
        {
            foreach (KeyValuePair<long, CompilationUnit> kv in CU_PositionDictionary)
            {
                Dictionary<uint, Abbreviation> dict = kv.Value.AbbreviationDictionary;
                foreach (KeyValuePair<uint, Abbreviation> kv2 in dict)
                {
                    // Abbreviation is a struct, but AttributeDictionary is a reference, so
                    // clearing through the copy empties the shared dictionary; setting it to null
                    // affects only the copy.
                    Abbreviation Abbr = kv2.Value;
                    Abbr.AttributeDictionary.Clear();
                    Abbr.AttributeDictionary = null;
                }
                dict.Clear();
            }
            CU_PositionDictionary.Clear();
            CU_PositionDictionary = null;
        }

        frmProgress.Close();
        frmProgress.Dispose();

        stopWatch.Stop();
        var elapsed_time = stopWatch.Elapsed;

        return err_code;
    }

    /// <summary>
    /// Walks .debug_info in two passes. The first reads every CU header into CU_HeaderList so that
    /// references into later units can be mapped to their header. The second reads each unit's
    /// top-level DIEs and hands them to Debug_Info, which fills ObjectList. Finally it hides
    /// entries that are empty, lack an address or are duplicates, and finds the searched variable.
    /// It returns UnmanagedDWARFVersion for a version outside 2 to 4 and UnhandledError when a
    /// unit's abbreviation table is not in CU_PositionDictionary.
    /// </summary>
    private Consts.DWARF_ANALYSIS_RESULTCODE Explore(MemoryStream file, ProgressForm frmProgress)
    {
        file.Seek(debug_info_DwarfSection.Start, SeekOrigin.Begin);

        CU_HeaderList = new List<CU_Header>();
        ObjectList = new List<VarEntry>();
        ObjectList_Assistance = new List<VarEntry>();

        int percentageLoaded = 0;
        currentCU = -1;

        do
        {
            currentCU++;

            long start = file.Position;

            CU_Header cu_header = new CU_Header();

            cu_header.CompilationUnitsList = new List<VarEntry>();
            cu_header.index = currentCU;
            cu_header.moduleName = "?";
            cu_header.position = file.Position;
            // Only the 32-bit DWARF format is read: unit_length and debug_abbrev_offset take 4
            // bytes each.
            cu_header.unit_length = EndianessAwareAssignement_UInt32(file);
            cu_header.version = EndianessAwareAssignement_UInt16(file);

            switch (cu_header.version)
            {
                case 2:
                case 3:
                case 4:
                    break;
                default:
                    return Consts.DWARF_ANALYSIS_RESULTCODE.UnmanagedDWARFVersion;
            }

            cu_header.debug_abbrev_offset = EndianessAwareAssignement_UInt32(file);
            cu_header.address_size = Assignement_byte(file);

            address_size = cu_header.address_size;

            CU_HeaderList.Add(cu_header);

            // The next unit follows this one's length and the 4-byte unit_length field before it
            file.Seek(start + cu_header.unit_length + 4, SeekOrigin.Begin);

        } while (file.Position < debug_info_DwarfSection.Start + debug_info_DwarfSection.Length);

        // Second pass over the same units. The headers are read again only to position the stream
        // and to find the unit's abbreviation table.
        file.Seek(debug_info_DwarfSection.Start, SeekOrigin.Begin);

        currentCU = -1;

        do
        {
            currentCU++;

            CU_Header entry = new CU_Header();
            entry.CompilationUnitsList = new List<VarEntry>();
            entry.index = currentCU;
            entry.moduleName = "?";
            entry.position = file.Position;
            entry.unit_length = EndianessAwareAssignement_UInt32(file);
            entry.version = EndianessAwareAssignement_UInt16(file);

            // No subprogram is open at the start of a unit.
            currentIndex = -1;

            switch (entry.version)
            {
                case 2:
                case 3:
                case 4:
                    break;
                default:
                    return Consts.DWARF_ANALYSIS_RESULTCODE.UnmanagedDWARFVersion;
            }

            entry.debug_abbrev_offset = EndianessAwareAssignement_UInt32(file);
            entry.address_size = Assignement_byte(file);
            // Updated for each unit, since DW_FORM_addr values and pointer sizes follow the unit
            // being walked.
            address_size = entry.address_size;

            CompilationUnit cu;
            // A key that is not present leaves cu as default, and its null dictionary is caught on
            // the next line.
            CU_PositionDictionary.TryGetValue((long)entry.debug_abbrev_offset, out cu);

            if (cu.AbbreviationDictionary == null)
                return Consts.DWARF_ANALYSIS_RESULTCODE.UnhandledError;

            do
            {
                // A code of 0 is a null entry, such as padding or the end of a sibling list, and
                // is skipped.
                uint debug_entry_comp_unit_int = Unsigned_LEB128(file);

                if (debug_entry_comp_unit_int > 0)
                {
                    Abbreviation abbrev;
                    // An unknown code yields a default Abbreviation with a null dictionary. Such a
                    // DIE cannot be sized, so it is only logged and the loop reads on from the
                    // current position.
                    cu.AbbreviationDictionary.TryGetValue(debug_entry_comp_unit_int, out abbrev);

                    if (abbrev.AttributeDictionary != null)
                    {
                        int var_counter = 0;
                        // Each top-level DIE starts from a cleared record and a fresh depth
                        // counter. It is walked with struct_flag true, so the leaves it reaches
                        // are stored.
                        VarEntry obj = default(VarEntry);
                        obj.ClearVariables();
                        obj.CU_HeaderIndex = CU_HeaderList[currentCU].index;

                        Debug_Info(file, abbrev, true, ref obj, ref var_counter);
                    }
                    else
                    {
                        LogMessage("abbrev.AbbreviationAttributeDictionary == null");
                    }
                }

            } while (file.Position < entry.position + (long)entry.unit_length);

            // Rounds down to whole tens: with 37% of .debug_info walked, 10 * (int)3.7 gives 30,
            // so the form changes only when a new step of ten is reached.
            int perc = 10 * (int)((10d * ((double)(file.Position - debug_info_DwarfSection.Start) / (double)debug_info_DwarfSection.Length)));
            if (perc > percentageLoaded)
            {
                percentageLoaded = perc;
                frmProgress.SetValue(percentageLoaded);
            }

            // The next header is found from this header's own offset rather than from where the
            // DIE walk stopped, so every unit starts at its true offset whatever the walk
            // consumed.
            file.Position = entry.position + entry.unit_length + 4;
        } while (file.Position < debug_info_DwarfSection.Start + debug_info_DwarfSection.Length);

        percentageLoaded = 100;
        frmProgress.SetValue(percentageLoaded);

        ///////////////////////////////////////////////////////////////////
        // Remove duplicates
        ///////////////////////////////////////////////////////////////////

        Dictionary<string, int> dup_dict;
        // Keys have the form module.function.name. The dictionary is shared by both lists, so a
        // static key met in ObjectList_Assistance first blocks the same key in ObjectList.
        dup_dict = new Dictionary<string, int>();

        for (int i = 0; i < ObjectList_Assistance.Count; i++)
        {
            // Entries without a size or without a static address cannot be read, so they are
            // hidden from export instead of removed, which keeps list indexes stable.
            if ((ObjectList_Assistance[i].Ect.DaDll.byteSize == 0) || (!ObjectList_Assistance[i].Ect.AddressIsValid))
            {
                VarEntry obj = ObjectList_Assistance[i];
                obj.exportItem = false;
                ObjectList_Assistance[i] = obj;
            }
            else if (ObjectList_Assistance[i].Ect.DaDll.flagStatic == 1)
            {
                // A static variable's function is taken from the first named subprogram of its
                // unit whose declaration file and line equal the variable's. This replaces any
                // functionName that StoreWithScope set.
                List<VarEntry> units = CU_HeaderList[ObjectList_Assistance[i].CU_HeaderIndex].CompilationUnitsList;
                for (int j = 0; j < units.Count; j++)
                {
                    if ((ObjectList_Assistance[i].declFile == units[j].declFile) && (ObjectList_Assistance[i].declLine == units[j].declLine))
                    {
                        VarEntry obj = ObjectList_Assistance[i];
                        obj.Ect.DaDll.functionName = units[j].Ect.DaDll.Name;
                        ObjectList_Assistance[i] = obj;
                        break;
                    }
                }

                var tempString = ObjectList_Assistance[i].Ect.DaDll.moduleName + "." + ObjectList_Assistance[i].Ect.DaDll.functionName + "." + ObjectList_Assistance[i].Ect.DaDll.Name;

                if (dup_dict.ContainsKey(tempString))
                {
                    VarEntry obj = ObjectList_Assistance[i];
                    obj.exportItem = false;
                    ObjectList_Assistance[i] = obj;
                }
                else
                    dup_dict.Add(tempString, i);
            }
        }

        for (int i = 0; i < ObjectList.Count; i++)
        {
            // 8-byte FLOAT entries (double-precision values) are also hidden. A hidden entry is
            // skipped for the name search and for static deduplication.
            if ((ObjectList[i].Ect.DaDll.byteSize == 0) || ((ObjectList[i].Ect.DaDll.byteSize == 8) && (ObjectList[i].Ect.DaDll.flagELFVarType == 3)) || (!ObjectList[i].Ect.AddressIsValid))
            {
                VarEntry obj = ObjectList[i];
                obj.exportItem = false;
                ObjectList[i] = obj;
                continue;
            }

            // Only the first exported entry with exactly this name counts. Stored entries are
            // leaves, so a structure is found by a member path such as s.b, not by its own name.
            if (indexVarName == -1 && ObjectList[i].Ect.DaDll.Name == searchedVarName)
            {
                indexVarName = i;
            }

            // Non-static entries are not deduplicated here; Analyze does that by name.
            if (ObjectList[i].Ect.DaDll.flagStatic == 1)
            {
                List<VarEntry> units = CU_HeaderList[ObjectList[i].CU_HeaderIndex].CompilationUnitsList;
                for (int j = 0; j < units.Count; j++)
                {
                    if ((ObjectList[i].declFile == units[j].declFile) && (ObjectList[i].declLine == units[j].declLine))
                    {
                        VarEntry obj = ObjectList[i];
                        obj.Ect.DaDll.functionName = units[j].Ect.DaDll.Name;
                        ObjectList[i] = obj;
                        break;
                    }
                }

                var newString = ObjectList[i].Ect.DaDll.moduleName + "." + ObjectList[i].Ect.DaDll.functionName + "." + ObjectList[i].Ect.DaDll.Name;

                if (dup_dict.ContainsKey(newString))
                {
                    VarEntry obj = ObjectList[i];
                    obj.exportItem = false;
                    ObjectList[i] = obj;
                }
                else
                    dup_dict.Add(newString, i);
            }
        }

        return Consts.DWARF_ANALYSIS_RESULTCODE.Success;
    }

    /// <summary>
    /// Consumes a DIE's attribute values without interpreting them, then its children, leaving the
    /// stream at the next sibling. With a null dictionary nothing is consumed, since the DIE's size
    /// is then unknown.
    /// </summary>
    private void SkipDIE(MemoryStream file, Abbreviation abbrev)
    {
        if (abbrev.AttributeDictionary != null)
        {
            uint[] temp_attr_array = abbrev.AttributeDictionary.Keys.ToArray<uint>();
            uint[] temp_form_array = abbrev.AttributeDictionary.Values.ToArray<uint>();

            for (int i = 0; i < temp_attr_array.Length; i++)
            {
                Assignement_Form_Value(file, temp_form_array[i]);
            }

            SkipChildren(file, abbrev);
        }
    }

    /// <summary>
    /// Skips a child list up to its terminating 0 code, using the abbreviation table of the unit
    /// that contains the current position. Nothing is read when the DIE has no children.
    /// </summary>
    private void SkipChildren(MemoryStream file, Abbreviation abbrev)
    {
        if (abbrev.has_children)
        {
            CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
            CompilationUnit cu;
            CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

            if (cu.AbbreviationDictionary != null)
            {
                uint child_code;
                while ((child_code = Unsigned_LEB128(file)) != 0)
                {
                    Abbreviation childAbbrev;
                    cu.AbbreviationDictionary.TryGetValue(child_code, out childAbbrev);
                    SkipDIE(file, childAbbrev);
                }
            }
        }
    }

    /// <summary>
    /// Reads a string attribute, either inline (DW_FORM_string, the stream ends after its
    /// terminator) or as a 4-byte offset into .debug_str (DW_FORM_strp, the stream ends after the
    /// offset). Other forms give an empty string and read nothing.
    /// </summary>
    private string ReadElfDataValue(MemoryStream file, uint value)
    {
        string return_string = "";

        switch (value)
        {
            case DW_FORM_string:
                return_string = GetStringValue(file, 0);
                break;

            case DW_FORM_strp:
                uint str_offset = EndianessAwareAssignement_UInt32(file);
                return_string = ReadStringFromStrSection(file, str_offset);
                break;
        }

        return return_string;
    }

    /// <summary>
    /// Decodes DW_AT_data_member_location. Constant forms are the offset itself; block forms hold a
    /// location expression evaluated by ReadOffsetStatic, so block1 bytes 02 23 08
    /// (DW_OP_plus_uconst 8) give 8. Other forms give isValid false and read nothing.
    /// </summary>
    private ElfOffset ReadElfDataAddress(MemoryStream file, uint value)
    {
        ElfOffset return_address;
        return_address.offset = 0;
        return_address.isValid = true;

        switch (value)
        {
            case DW_FORM_data1:
                return_address.offset = Assignement_byte(file);
                return return_address;

            case DW_FORM_data2:
                return_address.offset = EndianessAwareAssignement_UInt16(file);
                return return_address;

            case DW_FORM_data4:
                return_address.offset = EndianessAwareAssignement_UInt32(file);
                return return_address;

            case DW_FORM_data8:
                return_address.offset = (Int64)EndianessAwareAssignement_UInt64(file);
                return return_address;

            case DW_FORM_sdata:
                return_address.offset = Signed_LEB128(file);
                return return_address;

            case DW_FORM_udata:
                return_address.offset = Unsigned_LEB128(file);
                return return_address;
    
            case DW_FORM_block1:      //location
                byte block1_temp_value = Assignement_byte(file);
                return ReadOffsetStatic(file, block1_temp_value);

            case DW_FORM_block2:
                ushort block2_temp_value = EndianessAwareAssignement_UInt16(file);
                return ReadOffsetStatic(file, block2_temp_value);

            case DW_FORM_block4:
                uint block4_temp_value = EndianessAwareAssignement_UInt32(file);
                return ReadOffsetStatic(file, block4_temp_value);

            case DW_FORM_block:
                uint block_temp_value = Unsigned_LEB128(file);
                return ReadOffsetStatic(file, block_temp_value);

            default:
                return_address.isValid = false;
                return return_address;
        }
    }

    /// <summary>
    /// Resolves a location list from its offset into .debug_loc. Only the first entry is decoded,
    /// and the stream is put back where it was so that the caller's attribute walk continues.
    /// </summary>
    private ElfAddress ReadLocationListAddress(MemoryStream file, ulong offset)
    {
        long file_position = file.Position;
        file.Position = debug_loc_DwarfSection.Start + (long)offset;

        ElfAddress return_address = ReadAddressItemStatic(file);
        file.Position = file_position;

        return return_address;
    }

    /// <summary>
    /// Decodes a DW_AT_location or DW_AT_abstract_origin value. Reference forms give a file offset
    /// in the in-memory copy, DW_FORM_addr gives the value itself, data forms are offsets into
    /// .debug_loc, and block and exprloc forms hold an expression evaluated by ReadAddressStatic.
    /// </summary>
    private ElfAddress ReadElfDataAddressConstantDecoder(MemoryStream file, uint value)
    {
        ElfAddress return_address;
        return_address.address = 0;
        return_address.isValid = true;

        switch (value)
        {
            // CU-relative reference: the base is the file offset of the header of the unit that
            // holds the attribute, looked up before the value is read. A header at 0x5000 and a
            // ref4 value of 0x2B give 0x502B.
            case DW_FORM_ref1:
                return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + Assignement_byte(file);
                return return_address;

            case DW_FORM_ref2:
                return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt16(file);
                return return_address;

            case DW_FORM_ref4:
                return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt32(file);
                return return_address;

            case DW_FORM_ref8:
                return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt64(file);
                return return_address;

            case DW_FORM_ref_udata:
                // This branch reads a length, then a fixed-width value of that many bytes; any
                // other length skips those bytes and gives isValid false.
                uint ref_size = Unsigned_LEB128(file);
                switch (ref_size)
                {
                    case 1:
                        return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + Assignement_byte(file);
                        return return_address;
                    case 2:
                        return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt16(file);
                        return return_address;
                    case 4:
                        return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt32(file);
                        return return_address;
                    case 8:
                        return_address.address = (ulong)Read_CU_PositionDictionary(file.Position).position + EndianessAwareAssignement_UInt64(file);
                        return return_address;
                    default:
                        file.Position += ref_size;
                        return_address.isValid = false;
                        return return_address;
                }

            case DW_FORM_addr:
                switch (address_size)
                {
                    case 2: // 16 bit
                        return_address.address = EndianessAwareAssignement_UInt16(file);
                        return return_address;
                    case 4: // 32 bit
                        return_address.address = EndianessAwareAssignement_UInt32(file);
                        return return_address;
                    case 8: // 64 bit size
                        return_address.address = EndianessAwareAssignement_UInt64(file);
                        return return_address;
                    default:
                        return_address.isValid = false;
                        return return_address;
                }

            case DW_FORM_ref_addr:
                // DW_FORM_ref_addr is an offset from the start of .debug_info, read here with the
                // unit's address size as DWARF 2 defines it.
                switch (address_size)
                {
                    case 2: // 16 bit
                        return_address.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt16(file);
                        return return_address;
                    case 4: // 32 bit
                        return_address.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt32(file);
                        return return_address;
                    case 8: // 64 bit size
                        return_address.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt64(file);
                        return return_address;
                    default:
                        return_address.isValid = false;
                        return return_address;
                }

            // A constant on a location is an offset into .debug_loc; ReadLocationListAddress
            // decodes the list and the stream returns here afterwards.
            case DW_FORM_data1:
                return ReadLocationListAddress(file, Assignement_byte(file));

            case DW_FORM_data2:
                return ReadLocationListAddress(file, EndianessAwareAssignement_UInt16(file));

            case DW_FORM_data4:
                return ReadLocationListAddress(file, EndianessAwareAssignement_UInt32(file));

            case DW_FORM_data8:
                return ReadLocationListAddress(file, EndianessAwareAssignement_UInt64(file));

            case DW_FORM_sdata:
                return ReadLocationListAddress(file, (ulong)Signed_LEB128(file));

            case DW_FORM_udata:
                return ReadLocationListAddress(file, Unsigned_LEB128(file));

            case DW_FORM_block:
                uint block_temp_value = Unsigned_LEB128(file);
                return ReadAddressStatic(file, block_temp_value);

            case DW_FORM_block1:      //location
                byte block1_temp_value = Assignement_byte(file);
                return ReadAddressStatic(file, block1_temp_value);

            case DW_FORM_block2:
                ushort block2_temp_value = EndianessAwareAssignement_UInt16(file);
                return ReadAddressStatic(file, block2_temp_value);

            case DW_FORM_block4:
                uint block4_temp_value = EndianessAwareAssignement_UInt32(file);
                return ReadAddressStatic(file, block4_temp_value);

            case DW_FORM_sec_offset:
                // An offset of the 32-bit DWARF format (the units' lengths are read as such): 4 bytes
                // whatever the address size
                EndianessAwareAssignement_UInt32(file);
                return_address.isValid = false;
                return return_address;

            case DW_FORM_exprloc:
                uint expr_len = Unsigned_LEB128(file);
                return ReadAddressStatic(file, expr_len);

            case DW_FORM_ref_sig8:
                file.Position += 8;
                return_address.isValid = false;
                return return_address;

            default:
                return_address.isValid = false;
                return return_address;
        }
    }

    /// <summary>
    /// Decodes the first entry of a location list. It skips the begin and end addresses (2 ×
    /// address_size bytes, so 8 for 4-byte addresses), reads the 2-byte expression length and
    /// evaluates the expression. An unsupported address size gives isValid false before anything
    /// else is read.
    /// </summary>
    private ElfAddress ReadAddressItemStatic(MemoryStream file)
    {
        ElfAddress return_address;
        return_address.address = 0;
        return_address.isValid = true;

        switch (address_size)
        {
            case 2:
                EndianessAwareAssignement_UInt16(file);
                EndianessAwareAssignement_UInt16(file);
                break;
            case 4:
                EndianessAwareAssignement_UInt32(file);
                EndianessAwareAssignement_UInt32(file);
                break;
            case 8:
                EndianessAwareAssignement_UInt64(file);
                EndianessAwareAssignement_UInt64(file);
                break;
            default:
                return_address.isValid = false;
                return return_address;
        }

        ushort len = EndianessAwareAssignement_UInt16(file);
        return_address = ReadAddressStatic(file, len);
        return return_address;
    }

    /// <summary>
    /// Evaluates only the first operation of a location expression of len bytes. A fixed address or
    /// a constant gives a valid result. Frame-relative, register-relative and computed locations
    /// give isValid false, and those branches move the stream to the end of the expression; valid
    /// branches leave it just after the first operation.
    /// </summary>
    private ElfAddress ReadAddressStatic(MemoryStream file, uint len)
    {
        ElfAddress return_address;
        return_address.address = 0;
        return_address.isValid = true;

        long old_position = file.Position;

        byte opcode = Assignement_byte(file);

        switch (opcode)
        {
            case DW_OP_addr:
                {
                    // The operand fills the rest of the expression, capped at address_size. One
                    // extra byte is read and makes the result invalid; more than one extra skips
                    // the expression. With 4-byte addresses, len 5 reads a valid address, len 6
                    // reads it plus one byte and is invalid, and len 7 is skipped.
                    uint addr_size = len - 1;
                    uint offset = 0;
                    if (addr_size > address_size)
                    {
                        offset = addr_size - address_size;
                        addr_size = address_size;
                    }
                    if (offset > 1)
                    {
                        file.Position = old_position + len;
                        return_address.isValid = false;
                        return return_address;
                    }
                    switch (addr_size)
                    {
                        case 1: // 8 bit
                            return_address.address = Assignement_byte(file);
                            break;
                        case 2: // 16 bit
                            return_address.address = EndianessAwareAssignement_UInt16(file);
                            break;
                        case 4: // 32 bit
                            return_address.address = EndianessAwareAssignement_UInt32(file);
                            break;
                        case 8: // 64 bit size
                            return_address.address = EndianessAwareAssignement_UInt64(file);
                            break;
                        default:
                            file.Position = old_position + len;
                            return_address.isValid = false;
                            return return_address;
                    }

                    if (offset != 0)
                    {
                        file.ReadByte();
                        return_address.isValid = false;
                    }
                    return return_address;
                }
            // Constants are returned as the address itself; the signed ones are sign-extended into
            // the ulong.
            case DW_OP_const1u:
            case DW_OP_const1s:
                return_address.address = Assignement_byte(file);
                return return_address;

            case DW_OP_const2u:
                return_address.address = EndianessAwareAssignement_UInt16(file);
                return return_address;

            case DW_OP_const2s:
                return_address.address = (ulong)EndianessAwareAssignement_Int16(file);
                return return_address;

            case DW_OP_const4u:
                return_address.address = EndianessAwareAssignement_UInt32(file);
                return return_address;

            case DW_OP_const4s:
                return_address.address = (ulong)EndianessAwareAssignement_Int32(file);
                return return_address;

            case DW_OP_const8u:
                return_address.address = EndianessAwareAssignement_UInt64(file);
                return return_address;

            case DW_OP_const8s:
                return_address.address = (ulong)EndianessAwareAssignement_Int64(file);
                return return_address;

            case DW_OP_consts:
                return_address.address = (ulong)Signed_LEB128(file);
                return return_address;

            case DW_OP_constu:
                return_address.address = Unsigned_LEB128(file);
                return return_address;

            // Frame-base, register-relative and stack-value locations have no fixed address.
            case DW_OP_fbreg:
            case DW_OP_bregx:
            case DW_OP_stack_value:
                file.Position = old_position + len;
                return_address.isValid = false;
                return return_address;

            // Returns the operand alone, as an offset rather than a full address.
            case DW_OP_plus_uconst:
                {
                    uint address = Unsigned_LEB128(file);
                    return_address.address = address;
                    return return_address;
                }

            // The value is stored inline. Only sizes of 1, 2, 4 and 8 bytes are decoded; other
            // sizes skip the expression.
            case DW_OP_implicit_value:
                {
                    uint value_size = Unsigned_LEB128(file);
                    switch (value_size)
                    {
                        case 1:
                            return_address.address = Assignement_byte(file);
                            return return_address;
                        case 2:
                            return_address.address = (ulong)EndianessAwareAssignement_Int16(file);
                            return return_address;
                        case 4:
                            return_address.address = (ulong)EndianessAwareAssignement_Int32(file);
                            return return_address;
                        case 8:
                            return_address.address = (ulong)EndianessAwareAssignement_Int64(file);
                            return return_address;
                    }
                    file.Position = old_position + len;
                    return_address.isValid = false;
                    return return_address;
                }

            default:
                // DW_OP_breg0..31 carry a signed LEB128 offset, which is read before the jump;
                // every other opcode here is passed over by the jump alone.
                if (opcode >= DW_OP_breg0 && opcode <= DW_OP_breg31)
                    Signed_LEB128(file);
                file.Position = old_position + len;
                return_address.isValid = false;
                return return_address;
        }
    }

    /// <summary>
    /// Evaluates the first operation of a member-location expression of len bytes and returns the
    /// member's offset: DW_OP_plus_uconst n, which adds n to the structure's address, gives n.
    /// Unlike ReadAddressStatic, DW_OP_addr has to fill the rest exactly with 2, 4 or 8 bytes, and
    /// constants keep their sign.
    /// </summary>
    private ElfOffset ReadOffsetStatic(MemoryStream file, uint len)
    {
        ElfOffset return_offset;
        return_offset.offset = 0;
        return_offset.isValid = true;

        long position = file.Position;

        byte opcode = Assignement_byte(file);

        switch (opcode)
        {
            case DW_OP_addr:
                switch (len - 1)
                {
                    case 2:
                        return_offset.offset = EndianessAwareAssignement_UInt16(file);
                        return return_offset;
                    case 4:
                        return_offset.offset = EndianessAwareAssignement_UInt32(file);
                        return return_offset;
                    case 8:
                        return_offset.offset = (long)EndianessAwareAssignement_UInt64(file);
                        return return_offset;
                    default:
                        return_offset.isValid = false;
                        return return_offset;
                }

            case DW_OP_const1u:
            case DW_OP_const1s:
                return_offset.offset = Assignement_byte(file);
                return return_offset;

            case DW_OP_const2u:
                return_offset.offset = EndianessAwareAssignement_UInt16(file);
                return return_offset;

            case DW_OP_const2s:
                return_offset.offset = EndianessAwareAssignement_Int16(file);
                return return_offset;

            case DW_OP_const4u:
                return_offset.offset = EndianessAwareAssignement_UInt32(file);
                return return_offset;

            case DW_OP_const4s:
                return_offset.offset = EndianessAwareAssignement_Int32(file);
                return return_offset;

            case DW_OP_const8u:
                return_offset.offset = (long)EndianessAwareAssignement_UInt64(file);
                return return_offset;

            case DW_OP_const8s:
                return_offset.offset = EndianessAwareAssignement_Int64(file);
                return return_offset;

            case DW_OP_consts:
                return_offset.offset = Signed_LEB128(file);
                return return_offset;

            case DW_OP_constu:
                return_offset.offset = Unsigned_LEB128(file);
                return return_offset;

            case DW_OP_fbreg:
            case DW_OP_bregx:
                file.Position = position + len;
                return_offset.isValid = false;
                return return_offset;

            case DW_OP_plus_uconst:
                {
                    uint address_uleb128 = Unsigned_LEB128(file);
                    return_offset.offset = address_uleb128;
                    return return_offset;
                }

            default:
                if (opcode >= DW_OP_breg0 && opcode <= DW_OP_breg31)
                    Signed_LEB128(file);
                file.Position = position + len;
                return_offset.isValid = false;
                return return_offset;
        }
    }

    /// <summary>
    /// Advances the stream past one attribute value of the given form without decoding it. Every
    /// attribute that a DIE case does not need goes through here, so each form must consume exactly
    /// its size or the following attributes are read from the wrong place. DW_FORM_indirect reads
    /// the real form from the stream and loops once more. Forms without a case, such as
    /// DW_FORM_flag_present, consume nothing.
    /// </summary>
    private void Assignement_Form_Value(MemoryStream file, uint attr_form)
    {
        bool indirect;

        do
        {
            indirect = false;

            switch (attr_form)
            {
                case DW_FORM_addr:
                    // DW_FORM_addr here, and DW_FORM_ref_addr further down, take address_size
                    // bytes.
                    file.Position += address_size;
                    break;

                case DW_FORM_block1:
                    {
                        byte val = Assignement_byte(file);
                        file.Position += val;
                        break;
                    }
                case DW_FORM_block2:
                    {
                        ushort val = EndianessAwareAssignement_UInt16(file);
                        file.Position += val;
                        break;
                    }
                case DW_FORM_block4:
                    {
                        uint val = EndianessAwareAssignement_UInt32(file);
                        file.Position += val;
                        break;
                    }
                case DW_FORM_block:
                    {
                        uint val = Unsigned_LEB128(file);
                        file.Position += val;
                        break;
                    }
                case DW_FORM_flag:
                case DW_FORM_data1:
                case DW_FORM_ref1:
                    file.Position += 1;
                    break;
                case DW_FORM_data2:
                case DW_FORM_ref2:
                    file.Position += 2;
                    break;
                case DW_FORM_data4:
                case DW_FORM_ref4:
                case DW_FORM_strp:
                case DW_FORM_sec_offset:
                    file.Position += 4;
                    break;
                case DW_FORM_data8:
                case DW_FORM_ref8:
                case DW_FORM_ref_sig8:
                    file.Position += 8;
                    break;
                case DW_FORM_sdata:
                    Signed_LEB128(file);
                    break;
                case DW_FORM_udata:
                case DW_FORM_ref_udata:
                    Unsigned_LEB128(file);
                    break;
                case DW_FORM_ref_addr:
                    file.Position += address_size;
                    break;
                case DW_FORM_indirect:
                    attr_form = Unsigned_LEB128(file);
                    indirect = true;
                    break;
                case DW_FORM_string:
                    GetStringValue(file, 0);
                    break;
                case DW_FORM_exprloc:
                    {
                        uint val = Unsigned_LEB128(file);
                        file.Position += val;
                        break;
                    }
            }
        } while (indirect);
    }

    /// <summary>
    /// Moves the stream to the DIE at address (a file offset), reads its abbreviation code and
    /// looks it up in the table of the unit containing that offset. It returns false when that
    /// table is not found or the code is 0. An unknown code still returns true with a default
    /// Abbreviation, which Debug_Info then rejects. The stream is left after the code, ready for
    /// Debug_Info to read the attributes, so callers save and restore their own position around the
    /// call.
    /// </summary>
    private bool ReadReferencedAbbreviation(MemoryStream file, ulong address, out Abbreviation referencedAbbrev)
    {
        referencedAbbrev = default(Abbreviation);

        file.Position = (long)address;

        CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
        CompilationUnit cu;
        CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

        if (cu.AbbreviationDictionary == null)
            return false;

        uint component_int = Unsigned_LEB128(file);
        if (component_int == 0)
            return false;

        cu.AbbreviationDictionary.TryGetValue(component_int, out referencedAbbrev);
        return true;
    }

    /// <summary>
    /// Stamps a leaf with the module name and index of the unit being walked and, while a
    /// subprogram is open, with that subprogram's name, then passes it to AddVariable. The scope
    /// comes from currentCU and currentIndex, so it is that of the DIE being walked, even when the
    /// leaf was reached through a type stored elsewhere.
    /// </summary>
    private void StoreWithScope(ref VarEntry entry, int attr_counter)
    {
        CU_Header cuHeader = CU_HeaderList[currentCU];
        entry.Ect.DaDll.moduleName = cuHeader.moduleName;
        entry.CU_HeaderIndex = cuHeader.index;

        if (currentIndex >= 0)
        {
            if (cuHeader.CompilationUnitsList.Count > currentIndex)
                entry.Ect.DaDll.functionName = cuHeader.CompilationUnitsList[currentIndex].Ect.DaDll.Name;
            else
                LogMessage("index error");
        }

        AddVariable(entry, attr_counter);
    }

    /// <summary>
    /// Walks one DIE whose abbreviation code has just been read, and through DW_AT_type and similar
    /// references the DIEs it depends on. itemOfCurrentVariable carries the name, address and size
    /// collected so far. Leaf types (base, pointer, enumeration) store a copy of it through
    /// StoreWithScope when struct_flag is true, and aggregates give each member its own copy and
    /// add sizes and offsets back. attr_counter tracks the recursion depth. The method returns
    /// false when the DIE cannot be used, for example because of an unknown abbreviation, a
    /// non-static location, a partial-byte size or an excluded name.
    /// </summary>
    private bool Debug_Info(MemoryStream file, Abbreviation abbrev, bool struct_flag, ref VarEntry itemOfCurrentVariable, ref int attr_counter)
    {
        bool isDefinition = true;

        // Depth of the walk; the exits below decrement it again.
        attr_counter++;

        bool isSubprogram = false;
        bool childrenExplored = false;
        // Cleared by any attribute that makes the DIE unusable. Once it is cleared, DW_AT_type is
        // skipped instead of followed, so nothing is stored from that type.
        bool validDIE = true;

        VarEntry typeEntry;
        int firstNewVarIndex;
        long savedPosition;
        Abbreviation referencedAbbrev;

        ElfAddress typeAddress;
        typeAddress.address = 0;
        typeAddress.isValid = true;

        if (abbrev.AttributeDictionary == null)
        {
            attr_counter--;
            return false;
        }

        // Keys and values come out in the same order, so index i pairs attribute i with its form,
        // in the order the values lie in the DIE.
        uint[] temp_attr_array = abbrev.AttributeDictionary.Keys.ToArray<uint>();
        uint[] temp_form_array = abbrev.AttributeDictionary.Values.ToArray<uint>();

        switch (abbrev.tag)
        {
            case DW_TAG_compile_unit:
                {
                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        if (temp_attr_array[i] == DW_AT_name)
                        {
                            CU_Header cuHeader = CU_HeaderList[currentCU];
                            string unitName = ReadElfDataValue(file, temp_form_array[i]);
                            try
                            {
                                // Only the file name is kept, with dots turned into underscores,
                                // so src/main.c gives main_c. The header is a struct, so the
                                // changed copy is written back to the list.
                                cuHeader.moduleName = Path.GetFileName(unitName).Replace(".", "_");
                            }
                            catch (Exception err)
                            {
                                // Path.GetFileName can throw on a name it cannot parse; the raw
                                // name is used in that case.
                                cuHeader.moduleName = unitName;
                                LogMessage(unitName + " " + err.Message);
                            }
                            CU_HeaderList[currentCU] = cuHeader;
                        }
                        else
                        {
                            Assignement_Form_Value(file, temp_form_array[i]);
                        }
                    }
                    break;
                }

            // Only DW_AT_abstract_origin is followed, and the origin DIE is walked with
            // struct_flag false, so nothing is stored from it. The block's own children are walked
            // by the generic child loop at the end of the method.
            case DW_TAG_lexical_block:
                {
                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        if (temp_attr_array[i] == DW_AT_abstract_origin)
                        {
                            ElfAddress origin = ReadElfDataAddressConstantDecoder(file, temp_form_array[i]);
                            // Saved after the value has been consumed, so that the attribute loop
                            // resumes at the next attribute after the jump to the origin.
                            long returnPosition = file.Position;
                            if (ReadReferencedAbbreviation(file, origin.address, out referencedAbbrev))
                                Debug_Info(file, referencedAbbrev, false, ref itemOfCurrentVariable, ref attr_counter);
                            file.Position = returnPosition;
                        }
                        else
                        {
                            Assignement_Form_Value(file, temp_form_array[i]);
                        }
                    }
                    break;
                }

            case DW_TAG_subroutine_type:
            case DW_TAG_inlined_subroutine:
            case DW_TAG_subprogram:
                {
                    // A subprogram opens a scope: variables found among its children get its name
                    // as functionName until the scope closes.
                    isSubprogram = true;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_abstract_origin:
                                {
                                    ElfAddress origin = ReadElfDataAddressConstantDecoder(file, temp_form_array[i]);
                                    long returnPosition = file.Position;
                                    if (ReadReferencedAbbreviation(file, origin.address, out referencedAbbrev))
                                        Debug_Info(file, referencedAbbrev, false, ref itemOfCurrentVariable, ref attr_counter);
                                    file.Position = returnPosition;
                                    continue;
                                }
                            case DW_AT_name:
                                itemOfCurrentVariable.Ect.DaDll.Name = ReadElfDataValue(file, temp_form_array[i]);
                                continue;
                            case DW_AT_decl_file:
                                itemOfCurrentVariable.declFile = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_decl_line:
                                itemOfCurrentVariable.declLine = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_inline:
                                itemOfCurrentVariable.inlineValue = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);

                    // The subprogram is registered only when it has a name, a declaration file and
                    // a line, and lies in the unit being walked; one reached by reference from
                    // another unit is not added. currentIndex then points at it while its children
                    // are walked.
                    if (itemOfCurrentVariable.Ect.DaDll.Name != "" && itemOfCurrentVariable.declFile >= 0 && itemOfCurrentVariable.declLine >= 0 && cuHeader.index == currentCU)
                    {
                        cuHeader.CompilationUnitsList.Add(itemOfCurrentVariable);
                        currentIndex = cuHeader.CompilationUnitsList.Count - 1;
                    }

                    // Without children there is no scope to keep open; with children, the generic
                    // child loop closes the scope after walking them.
                    if (!abbrev.has_children)
                        currentIndex = -1;
                    break;
                }

            case DW_TAG_subrange_type:
                {
                    // Each subrange adds one dimension, so a[2][3] has two subranges giving {2,
                    // 3}. DW_AT_upper_bound is the last index and gets 1 added, while DW_AT_count
                    // is already the count. A subrange with neither attribute leaves 0, which
                    // ProcessArrayVariable rejects.
                    Array.Resize<uint>(ref itemOfCurrentVariable.arrayIndexes, itemOfCurrentVariable.arrayIndexes.Length + 1);

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_upper_bound:
                                long n = Get_DW_FORM_Value(file, temp_form_array[i]);
                                // With an sdata upper bound of -1, (uint)n + 1 wraps to 0 and the
                                // array is rejected later.
                                itemOfCurrentVariable.arrayIndexes[itemOfCurrentVariable.arrayIndexes.GetUpperBound(0)] = (uint)n + 1;
                                continue;
                            case DW_AT_count:
                                uint count = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                itemOfCurrentVariable.arrayIndexes[itemOfCurrentVariable.arrayIndexes.GetUpperBound(0)] = count;
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }
                    break;
                }

            case DW_TAG_enumeration_type:
                {
                    // An enumeration is stored as a signed integer of its declared size. Its
                    // enumerator children are walked by the generic child loop, which skips them
                    // as unhandled tags.
                    itemOfCurrentVariable.Ect.DaDll.flagELFVarType = (byte)ELFVarTypeS.SIGNED;
                    uint byteSize = 0;
                    uint bitSize = 0;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_name:
                                // The enumeration's own name is read only to consume it; the entry
                                // keeps the variable's name.
                                ReadElfDataValue(file, temp_form_array[i]);
                                continue;
                            case DW_AT_bit_size:
                                bitSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_byte_size:
                                byteSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    itemOfCurrentVariable.Ect.DaDll.byteSize = byteSize;
                    itemOfCurrentVariable.Ect.DaDll.bitSize = bitSize;

                    if (struct_flag)
                        StoreWithScope(ref itemOfCurrentVariable, attr_counter);
                    break;
                }

            case DW_TAG_array_type:
                {
                    isDefinition = true;
                    // Entries added to ObjectList after this index belong to this array;
                    // ProcessArrayVariable either expands them or removes them.
                    firstNewVarIndex = ObjectList.Count - 1;
                    typeAddress.address = 0;
                    typeAddress.isValid = false;
                    // A unique marker such as {7} is appended to the element names so that
                    // ExpandArrayElements can replace it with each element's index text.
                    string nameSuffix = NextNameSuffix();

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_ordering:
                                itemOfCurrentVariable.ordering = (byte)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_bit_size:
                                itemOfCurrentVariable.Ect.DaDll.bitSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_byte_size:
                                itemOfCurrentVariable.Ect.DaDll.byteSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_type:
                                if (!validDIE)
                                {
                                    Assignement_Form_Value(file, temp_form_array[i]);
                                    continue;
                                }
                                typeAddress = ReadReference(file, temp_form_array[i]);
                                continue;
                            case DW_AT_declaration:
                                if (ReadFlag(file, temp_form_array[i]) != 0)
                                    isDefinition = false;
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    if (isDefinition)
                    {
                        if (typeAddress.isValid)
                        {
                            savedPosition = file.Position;
                            if (ReadReferencedAbbreviation(file, typeAddress.address, out referencedAbbrev))
                            {
                                // The element type is walked once, on a copy with the marker in
                                // its name and a size of zero, which produces template entries at
                                // offset 0 of the array. The element size found is copied back for
                                // the expansion step.
                                typeEntry = itemOfCurrentVariable;
                                typeEntry.Ect.DaDll.Name = itemOfCurrentVariable.Ect.DaDll.Name + nameSuffix;
                                typeEntry.Ect.DaDll.byteSize = 0;
                                typeEntry.Ect.DaDll.bitSize = 0;
                                Debug_Info(file, referencedAbbrev, struct_flag, ref typeEntry, ref attr_counter);
                                itemOfCurrentVariable.Ect.DaDll.byteSize = typeEntry.Ect.DaDll.byteSize;
                                itemOfCurrentVariable.Ect.DaDll.bitSize = typeEntry.Ect.DaDll.bitSize;
                            }
                            file.Position = savedPosition;
                        }

                        if (abbrev.has_children)
                        {
                            childrenExplored = true;
                            // Arrays without a name are not expanded, and their subranges are
                            // skipped.
                            if (itemOfCurrentVariable.Ect.DaDll.Name != "")
                            {
                                CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
                                CompilationUnit cu;
                                CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

                                uint child_code;
                                // The children are the subranges. They are walked on the array's
                                // own record, so each one appends a dimension to arrayIndexes.
                                while ((child_code = Unsigned_LEB128(file)) != 0)
                                {
                                    Abbreviation childAbbrev;
                                    cu.AbbreviationDictionary.TryGetValue(child_code, out childAbbrev);
                                    Debug_Info(file, childAbbrev, struct_flag, ref itemOfCurrentVariable, ref attr_counter);
                                }

                                ProcessArrayVariable(file, struct_flag, ref itemOfCurrentVariable, firstNewVarIndex, nameSuffix, attr_counter);
                            }
                            else
                            {
                                SkipChildren(file, abbrev);
                            }
                        }
                    }
                    break;
                }

            case DW_TAG_typedef:
            case DW_TAG_const_type:
            case DW_TAG_volatile_type:
                {
                    // Typedefs and qualifiers add nothing of their own. The referenced type is
                    // walked on the same record, so the leaf keeps the current name and address.
                    typeAddress.isValid = false;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        if (temp_attr_array[i] == DW_AT_type)
                        {
                            if (!validDIE)
                                Assignement_Form_Value(file, temp_form_array[i]);
                            else
                                typeAddress = ReadReference(file, temp_form_array[i]);
                        }
                        else
                        {
                            Assignement_Form_Value(file, temp_form_array[i]);
                        }
                    }

                    // A target beyond the end of the file is ignored.
                    if (typeAddress.isValid && (long)typeAddress.address < file.Length)
                    {
                        savedPosition = file.Position;
                        if (ReadReferencedAbbreviation(file, typeAddress.address, out referencedAbbrev))
                            Debug_Info(file, referencedAbbrev, struct_flag, ref itemOfCurrentVariable, ref attr_counter);
                        file.Position = savedPosition;
                    }
                    break;
                }

            case DW_TAG_pointer_type:
                {
                    typeAddress.isValid = false;
                    // A pointer is a leaf the size of an address unless DW_AT_byte_size says
                    // otherwise. The pointed-to type is not walked, so pointer targets produce no
                    // entries.
                    itemOfCurrentVariable.Ect.DaDll.byteSize = address_size;
                    itemOfCurrentVariable.Ect.DaDll.flagELFVarType = (byte)ELFVarTypeS.UNSIGNED;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_type:
                                if (!validDIE)
                                {
                                    Assignement_Form_Value(file, temp_form_array[i]);
                                    continue;
                                }
                                typeAddress = ReadReference(file, temp_form_array[i]);
                                continue;
                            case DW_AT_byte_size:
                                itemOfCurrentVariable.Ect.DaDll.byteSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    if (typeAddress.isValid)
                    {
                        savedPosition = file.Position;
                        // With a type reference, the pointer is stored only when the referenced
                        // DIE has a non-zero code in a known table. A pointer without DW_AT_type
                        // is stored directly.
                        if (ReadReferencedAbbreviation(file, typeAddress.address, out referencedAbbrev) && struct_flag)
                            StoreWithScope(ref itemOfCurrentVariable, attr_counter);
                        file.Position = savedPosition;
                    }
                    else if (struct_flag)
                    {
                        StoreWithScope(ref itemOfCurrentVariable, attr_counter);
                    }
                    break;
                }

            case DW_TAG_base_type:
                {
                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_byte_size:
                                {
                                    uint val = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);

                                    // A zero byte size does not overwrite a size already set on
                                    // the record.
                                    if (val == 0 && (itemOfCurrentVariable.Ect.DaDll.byteSize > 0))
                                    {
                                        LogMessage("pointer to void? " + itemOfCurrentVariable.Ect.DaDll.Name);
                                        continue;
                                    }
                                    itemOfCurrentVariable.Ect.DaDll.byteSize = val;
                                    continue;
                                }
                            case DW_AT_encoding:
                                {
                                    // DWARF encodings map onto the three value kinds: signed and
                                    // signed char to SIGNED, unsigned and unsigned char to
                                    // UNSIGNED, float to FLOAT. Other encodings, for example
                                    // boolean, stay UNDEFINED.
                                    int encodingValue = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                    byte varType = (byte)ELFVarTypeS.UNDEFINED;
                                    switch (encodingValue)
                                    {
                                        case DW_ATE_unsigned:
                                            varType = (byte)ELFVarTypeS.UNSIGNED;
                                            break;
                                        case DW_ATE_signed:
                                            varType = (byte)ELFVarTypeS.SIGNED;
                                            break;
                                        case DW_ATE_float:
                                            varType = (byte)ELFVarTypeS.FLOAT;
                                            break;
                                        case DW_ATE_unsigned_char:
                                            varType = (byte)ELFVarTypeS.UNSIGNED;
                                            break;
                                        case DW_ATE_signed_char:
                                            varType = (byte)ELFVarTypeS.SIGNED;
                                            break;
                                        default:
                                            LogMessage("unknown encoding number: " + encodingValue.ToString());
                                            break;
                                    }
                                    itemOfCurrentVariable.Ect.DaDll.flagELFVarType = varType;
                                    continue;
                                }
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    // Base types are the usual leaves: with struct_flag set, the record now has
                    // its name, address, size and kind and is stored.
                    if (struct_flag)
                        StoreWithScope(ref itemOfCurrentVariable, attr_counter);
                    break;
                }

            // Handled in two passes over the same attributes. The first collects name, location,
            // linkage and declaration data, so the address is known before anything else is
            // walked. The second follows DW_AT_type, DW_AT_abstract_origin and DW_AT_specification
            // with that data in place.
            case DW_TAG_variable:
                {
                    typeAddress.isValid = false;
                    // Entries after this index are the ones this variable's type produces; they
                    // are fixed up or removed as a block below.
                    firstNewVarIndex = ObjectList.Count - 1;
                    isDefinition = true;
                    itemOfCurrentVariable.Ect.TypeDefinedBeforeAddressAssignment = false;
                    savedPosition = file.Position;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_name:
                                itemOfCurrentVariable.Ect.DaDll.Name = ReadElfDataValue(file, temp_form_array[i]);
                                continue;
                            case DW_AT_location:
                                {
                                    ElfAddress location = ReadElfDataAddressConstantDecoder(file, temp_form_array[i]);
                                    // A location that is not a fixed address, such as a stack or
                                    // register location, invalidates the variable, and its type is
                                    // then not walked.
                                    itemOfCurrentVariable.Ect.AddressIsValid = location.isValid;
                                    if (location.isValid)
                                    {
                                        itemOfCurrentVariable.Ect.DaDll.Address = (uint)location.address;
                                        continue;
                                    }
                                    validDIE = false;
                                    continue;
                                }
                            case DW_AT_external:
                                // DW_AT_external set makes the variable global (flagStatic 0);
                                // absent or clear, the variable stays static.
                                itemOfCurrentVariable.Ect.DaDll.flagStatic = (byte)((ReadFlag(file, temp_form_array[i]) != 0) ? 0 : 1);
                                continue;
                            case DW_AT_declaration:
                                if (ReadFlag(file, temp_form_array[i]) != 0)
                                    isDefinition = false;
                                continue;
                            case DW_AT_decl_file:
                                itemOfCurrentVariable.declFile = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                            case DW_AT_decl_line:
                                itemOfCurrentVariable.declLine = (int)Get_DW_FORM_Value(file, temp_form_array[i]);
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    // Back to the first attribute value for the second pass.
                    file.Position = savedPosition;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_abstract_origin:
                                {
                                    ElfAddress origin = ReadElfDataAddressConstantDecoder(file, temp_form_array[i]);
                                    long returnPosition = file.Position;
                                    // The origin DIE is walked on this record with struct_flag
                                    // true, so it can supply name and type data and store leaves.
                                    if (ReadReferencedAbbreviation(file, origin.address, out referencedAbbrev))
                                        Debug_Info(file, referencedAbbrev, true, ref itemOfCurrentVariable, ref attr_counter);
                                    file.Position = returnPosition;
                                    continue;
                                }
                            case DW_AT_type:
                                {
                                    if (!validDIE)
                                    {
                                        Assignement_Form_Value(file, temp_form_array[i]);
                                        continue;
                                    }
                                    typeAddress = ReadReference(file, temp_form_array[i]);
                                    if (!typeAddress.isValid)
                                        continue;

                                    savedPosition = file.Position;
                                    // The target must lie inside the in-memory copy of the file.
                                    if ((long)typeAddress.address < bufferSize)
                                    {
                                        // The type may be declared before the address assignment: in that case
                                        // the address found later is added to the members already collected
                                        if (ReadReferencedAbbreviation(file, typeAddress.address, out referencedAbbrev))
                                        {
                                            // The type is walked on a copy with zero size, so the
                                            // variable's own record is not changed by the walk;
                                            // the entries the walk stores carry the variable's
                                            // address.
                                            typeEntry = itemOfCurrentVariable;
                                            typeEntry.Ect.DaDll.byteSize = 0;
                                            if (!itemOfCurrentVariable.Ect.AddressIsValid)
                                                itemOfCurrentVariable.Ect.TypeDefinedBeforeAddressAssignment = true;
                                            if (!Debug_Info(file, referencedAbbrev, struct_flag, ref typeEntry, ref attr_counter))
                                            {
                                                LogMessage("Error while trying to explore type of " + itemOfCurrentVariable.Ect.DaDll.Name);
                                                validDIE = false;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        LogMessage("typeAddress " + typeAddress.address.ToString() + " is greater than buffer length " + bufferSize.ToString());
                                        validDIE = false;
                                    }
                                    file.Position = savedPosition;
                                    continue;
                                }
                            case DW_AT_bit_offset:
                                // A non-zero bit offset, or a bit size that is not a whole number
                                // of bytes, means the value does not start and end on byte
                                // boundaries, and the variable is rejected.
                                if ((uint)Get_DW_FORM_Value(file, temp_form_array[i]) != 0)
                                {
                                    LogMessage("Bit Offset != 0 " + itemOfCurrentVariable.Ect.DaDll.Name);
                                    validDIE = false;
                                }
                                continue;
                            case DW_AT_bit_size:
                                if ((uint)Get_DW_FORM_Value(file, temp_form_array[i]) % 8 != 0)
                                {
                                    LogMessage("Bit Size != 0 " + itemOfCurrentVariable.Ect.DaDll.Name);
                                    validDIE = false;
                                }
                                continue;
                            case DW_AT_specification:
                                {
                                    // For a definition that refers to its declaration, the
                                    // declaration DIE is walked on this record and supplies name,
                                    // linkage and type. Its own declaration handling stays local
                                    // to that nested call.
                                    ElfAddress specificationAddress = ReadReference(file, temp_form_array[i]);
                                    if (!specificationAddress.isValid)
                                        continue;
                                    long returnPosition = file.Position;
                                    if (ReadReferencedAbbreviation(file, specificationAddress.address, out referencedAbbrev))
                                        Debug_Info(file, referencedAbbrev, struct_flag, ref itemOfCurrentVariable, ref attr_counter);
                                    file.Position = returnPosition;
                                    continue;
                                }
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    // A declaration finalises nothing here. Its entries are finalised by the
                    // definition that refers to it, or otherwise keep no valid address and are
                    // hidden by Explore.
                    if (isDefinition)
                    {
                        string varName = itemOfCurrentVariable.Ect.DaDll.Name;
                        if (validDIE && varName != "" && itemOfCurrentVariable.Ect.AddressIsValid)
                        {
                            // An excluded prefix, or an address outside all user ranges, drops the
                            // variable and everything its type produced.
                            foreach (string excludedPrefix in ExcludedPrefixesList)
                            {
                                if (itemOfCurrentVariable.Ect.DaDll.Name.StartsWith(excludedPrefix))
                                {
                                    validDIE = false;
                                    break;
                                }
                            }

                            if (validDIE)
                            {
                                bool addressIncludedInRange = false;

                                if (!limitExecutionUsingAddress)
                                {
                                    addressIncludedInRange = true;
                                }
                                else
                                {
                                    foreach (AddressRange addressRange in UserDefinedIncludedAddressRangesList)
                                    {
                                        // The whole extent must fit: a variable at 0x2000 with
                                        // byteSize 4 needs a range that ends at 0x2003 or later.
                                        if (itemOfCurrentVariable.Ect.DaDll.Address >= addressRange.startAddress && itemOfCurrentVariable.Ect.DaDll.Address + itemOfCurrentVariable.Ect.DaDll.byteSize - 1 <= addressRange.endAddress)
                                        {
                                            addressIncludedInRange = true;
                                            break;
                                        }
                                    }
                                }

                                if (!addressIncludedInRange)
                                    validDIE = false;
                            }
                        }

                        if (validDIE && itemOfCurrentVariable.Ect.AddressIsValid)
                        {
                            // Every entry from this variable gets a valid address and the
                            // variable's linkage. When the type came before the address, the
                            // entries hold only member offsets, and the variable's address is
                            // added now.
                            for (int j = firstNewVarIndex + 1; j < ObjectList.Count; j++)
                            {
                                VarEntry v = ObjectList[j];
                                if (itemOfCurrentVariable.Ect.TypeDefinedBeforeAddressAssignment) v.Ect.DaDll.Address += itemOfCurrentVariable.Ect.DaDll.Address;
                                v.Ect.AddressIsValid = true;
                                v.Ect.DaDll.flagStatic = itemOfCurrentVariable.Ect.DaDll.flagStatic;
                                ObjectList[j] = v;
                            }
                        }
                        else
                        {
                            // Otherwise the entries are removed from the end back to the mark, so
                            // earlier entries keep their indexes.
                            for (int j = ObjectList.Count - 1; j > firstNewVarIndex; j--)
                            {
                                ObjectList.RemoveAt(j);
                            }
                        }
                    }
                    break;
                }

            // Structures and classes: each child is walked on a copy with zero size, and the sizes
            // returned are summed. Children other than DW_TAG_member are walked with struct_flag
            // false and store nothing. A declared DW_AT_byte_size replaces the sum, which leaves
            // out padding: {char c; int i;} sums to 5 but declares 8 with 4-byte alignment.
            case DW_TAG_class_type:
            case DW_TAG_structure_type:
                {
                    uint declaredByteSize = 0;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        if (temp_attr_array[i] == DW_AT_byte_size)
                            declaredByteSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                        else
                            Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    long firstMemberAddress = -1;

                    if (abbrev.has_children)
                    {
                        childrenExplored = true;

                        CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
                        CompilationUnit cu;
                        CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

                        uint child_code;
                        while ((child_code = Unsigned_LEB128(file)) != 0)
                        {
                            if (cu.AbbreviationDictionary != null)
                            {
                                Abbreviation abbrevStructChild;
                                cu.AbbreviationDictionary.TryGetValue(child_code, out abbrevStructChild);

                                typeEntry = itemOfCurrentVariable;
                                typeEntry.Ect.DaDll.byteSize = 0;

                                bool memberStructFlag = struct_flag && abbrevStructChild.tag == DW_TAG_member;

                                if (abbrevStructChild.AttributeDictionary != null)
                                    Debug_Info(file, abbrevStructChild, memberStructFlag, ref typeEntry, ref attr_counter);
                                else
                                    LogMessage("abbrevStructChild.AbbreviationAttributeDictionary = null " + typeEntry.Ect.DaDll.Name);

                                itemOfCurrentVariable.Ect.DaDll.byteSize += typeEntry.Ect.DaDll.byteSize;

                                // The first child with a valid address marks where the structure
                                // starts, for OnStructureFound.
                                if (firstMemberAddress < 0 && typeEntry.Ect.AddressIsValid)
                                    firstMemberAddress = typeEntry.Ect.DaDll.Address;
                            }
                        }
                    }

                    if (declaredByteSize > 0 && declaredByteSize != itemOfCurrentVariable.Ect.DaDll.byteSize)
                        itemOfCurrentVariable.Ect.DaDll.byteSize = declaredByteSize;

                    if (struct_flag && declaredByteSize > 0 && itemOfCurrentVariable.Ect.AddressIsValid && firstMemberAddress >= 0)
                    {
                        itemOfCurrentVariable.Ect.DaDll.Address = (uint)firstMemberAddress;
                        OnStructureFound(itemOfCurrentVariable, itemOfCurrentVariable.Ect.DaDll.byteSize, attr_counter);
                    }
                    break;
                }

            // A union takes its declared size, raised to the size of its largest member if that is
            // bigger; members of 2 and 8 bytes with a declared size of 8 stay at 8.
            case DW_TAG_union_type:
                {
                    uint declaredByteSize = 0;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        if (temp_attr_array[i] == DW_AT_byte_size)
                            declaredByteSize = (uint)Get_DW_FORM_Value(file, temp_form_array[i]);
                        else
                            Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    itemOfCurrentVariable.Ect.DaDll.byteSize = declaredByteSize;
                    long firstMemberAddress = -1;

                    if (abbrev.has_children)
                    {
                        childrenExplored = true;

                        CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
                        CompilationUnit cu;
                        CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

                        uint child_code;
                        while ((child_code = Unsigned_LEB128(file)) != 0)
                        {
                            if (cu.AbbreviationDictionary != null)
                            {
                                Abbreviation abbrevUnionChild;
                                cu.AbbreviationDictionary.TryGetValue(child_code, out abbrevUnionChild);

                                typeEntry = itemOfCurrentVariable;
                                typeEntry.Ect.DaDll.byteSize = 0;

                                bool memberStructFlag = struct_flag && abbrevUnionChild.tag == DW_TAG_member;
                                Debug_Info(file, abbrevUnionChild, memberStructFlag, ref typeEntry, ref attr_counter);

                                if (itemOfCurrentVariable.Ect.DaDll.byteSize < typeEntry.Ect.DaDll.byteSize)
                                    itemOfCurrentVariable.Ect.DaDll.byteSize = typeEntry.Ect.DaDll.byteSize;

                                if (firstMemberAddress < 0 && typeEntry.Ect.AddressIsValid)
                                    firstMemberAddress = typeEntry.Ect.DaDll.Address;
                            }
                        }
                    }

                    if (struct_flag && itemOfCurrentVariable.Ect.DaDll.byteSize > 0 && itemOfCurrentVariable.Ect.AddressIsValid && firstMemberAddress >= 0)
                    {
                        itemOfCurrentVariable.Ect.DaDll.Address = (uint)firstMemberAddress;
                        OnStructureFound(itemOfCurrentVariable, itemOfCurrentVariable.Ect.DaDll.byteSize, attr_counter);
                    }
                    break;
                }

            // One member: its type is walked on a copy named parent.member, which produces entries
            // at the parent's address. DW_AT_data_member_location is then added to every entry the
            // walk appended, so nested members accumulate their offsets. For s at 0x2000 with an
            // int member b at offset 4, the leaf is stored as s.b at 0x2000 and moved to 0x2004.
            case DW_TAG_member:
                {
                    string memberName = "";
                    ElfOffset memberOffset;
                    memberOffset.offset = 0;
                    memberOffset.isValid = true;
                    typeAddress.isValid = false;
                    // Marks are taken in both lists so that the offset is applied only to entries
                    // this member produced.
                    firstNewVarIndex = ObjectList.Count - 1;
                    int firstNewAssistanceIndex = ObjectList_Assistance.Count - 1;

                    for (int i = 0; i < temp_attr_array.Length; i++)
                    {
                        switch (temp_attr_array[i])
                        {
                            case DW_AT_name:
                                memberName = ReadElfDataValue(file, temp_form_array[i]);
                                continue;
                            case DW_AT_type:
                                if (!validDIE)
                                {
                                    Assignement_Form_Value(file, temp_form_array[i]);
                                    continue;
                                }
                                typeAddress = ReadReference(file, temp_form_array[i]);
                                continue;
                            case DW_AT_data_member_location:
                                memberOffset = ReadElfDataAddress(file, temp_form_array[i]);
                                if (!memberOffset.isValid)
                                {
                                    LogMessage("Invalid form of address " + itemOfCurrentVariable.Ect.DaDll.Name);
                                    validDIE = false;
                                }
                                continue;
                            case DW_AT_bit_offset:
                                // A member with a bit offset, or with a size that is not a whole
                                // number of bytes, is invalid, and its entries are removed below.
                                if ((uint)Get_DW_FORM_Value(file, temp_form_array[i]) != 0)
                                    validDIE = false;
                                continue;
                            case DW_AT_bit_size:
                                if ((uint)Get_DW_FORM_Value(file, temp_form_array[i]) % 8 != 0)
                                    validDIE = false;
                                continue;
                            case DW_AT_byte_size:
                                if ((uint)Get_DW_FORM_Value(file, temp_form_array[i]) == 0)
                                {
                                    LogMessage("Byte Size == 0 " + itemOfCurrentVariable.Ect.DaDll.Name);
                                    validDIE = false;
                                }
                                continue;
                        }
                        Assignement_Form_Value(file, temp_form_array[i]);
                    }

                    if (typeAddress.isValid)
                    {
                        savedPosition = file.Position;
                        if (ReadReferencedAbbreviation(file, typeAddress.address, out referencedAbbrev))
                        {
                            typeEntry = itemOfCurrentVariable;
                            // An unnamed member, such as an anonymous union inside a structure,
                            // adds no level to the name.
                            if (memberName != "")
                                typeEntry.Ect.DaDll.Name = itemOfCurrentVariable.Ect.DaDll.Name + "." + memberName;
                            else
                                typeEntry.Ect.DaDll.Name = itemOfCurrentVariable.Ect.DaDll.Name;
                            typeEntry.Ect.DaDll.byteSize = 0;
                            Debug_Info(file, referencedAbbrev, struct_flag, ref typeEntry, ref attr_counter);
                            // The member's size is whatever its type reported; the enclosing
                            // structure sums these sizes.
                            itemOfCurrentVariable.Ect.DaDll.byteSize = typeEntry.Ect.DaDll.byteSize;
                        }
                        file.Position = savedPosition;
                    }

                    if (validDIE && memberOffset.isValid)
                    {
                        for (int j = firstNewVarIndex + 1; j < ObjectList.Count; j++)
                        {
                            VarEntry v = ObjectList[j];
                            v.Ect.DaDll.Address += (uint)memberOffset.offset;
                            ObjectList[j] = v;
                        }
                        for (int j = firstNewAssistanceIndex + 1; j < ObjectList_Assistance.Count; j++)
                        {
                            VarEntry v = ObjectList_Assistance[j];
                            v.Ect.DaDll.Address += (uint)memberOffset.offset;
                            ObjectList_Assistance[j] = v;
                        }
                    }
                    else
                    {
                        for (int j = ObjectList.Count - 1; j > firstNewVarIndex; j--)
                        {
                            ObjectList.RemoveAt(j);
                        }
                    }
                    break;
                }

            default:
                childrenExplored = true;
                SkipDIE(file, abbrev);
                break;
        }

        // Generic child walk for DIEs whose children were not consumed above, such as compile
        // units, lexical blocks, subprograms and enumerations. Each child starts from a cleared
        // record, so no name or address carries over from the parent, while currentIndex still
        // holds the open subprogram.
        if (abbrev.has_children && !childrenExplored)
        {
            CU_Header cuHeader = Read_CU_PositionDictionary(file.Position);
            CompilationUnit cu;
            CU_PositionDictionary.TryGetValue((long)cuHeader.debug_abbrev_offset, out cu);

            if (cu.AbbreviationDictionary != null)
            {
                uint child_code;
                while ((child_code = Unsigned_LEB128(file)) != 0)
                {
                    // Guard near the end of the unit: a child code read at the unit's last byte
                    // forces the stream to the unit's end and leaves the loop.
                    if (file.Position >= cuHeader.position + (long)cuHeader.unit_length - 1)
                    {
                        file.Position = cuHeader.position + cuHeader.unit_length;
                        break;
                    }

                    Abbreviation childAbbrev;
                    cu.AbbreviationDictionary.TryGetValue(child_code, out childAbbrev);

                    VarEntry childEntry = default(VarEntry);
                    childEntry.ClearVariables();
                    Debug_Info(file, childAbbrev, struct_flag, ref childEntry, ref attr_counter);
                }
            }

            // Closes the subprogram scope once its children are done, so later variables of the
            // unit get no functionName from it.
            if (isSubprogram)
                currentIndex = -1;
        }

        attr_counter--;
        return validDIE;
    }

    /// <summary>
    /// Appends a leaf to ObjectList unless its name is empty or starts with a dot. Once an Add
    /// throws, the cap is set to the current count and every later leaf is dropped; a cap of 0 or
    /// less means unlimited.
    /// </summary>
    private void AddVariable(VarEntry objTemp, int attr_counter)
    {
        if ((objTemp.Ect.DaDll.Name != "") && (!objTemp.Ect.DaDll.Name.StartsWith(".")))
        {
            if ((limitOrMaxStructuresIndex <= 0) || (ObjectList.Count < limitOrMaxStructuresIndex))
            {
                try
                {
                    ObjectList.Add(objTemp);
                }
                catch (Exception err)
                {
                    LogMessage("Cannot store !!!! : " + objTemp.Ect.DaDll.Name + "  " + err.Message);
                    limitOrMaxStructuresIndex = ObjectList.Count;
                }
            }
        }
    }

    /// <summary>
    /// Reads an integer attribute in a constant form: sdata is sign-extended, the other forms are
    /// unsigned, and a block of 2, 4 or 8 bytes is read as one integer. Other forms return 0 and
    /// consume nothing; a block of another length consumes only its length.
    /// </summary>
    private long Get_DW_FORM_Value(MemoryStream file, uint attr_form)
    {
        long value = 0;

        switch (attr_form)
        {
            case DW_FORM_data1:
                value = Assignement_byte(file);
                break;

            case DW_FORM_data2:
                value = EndianessAwareAssignement_UInt16(file);
                break;

            case DW_FORM_data4:
                value = EndianessAwareAssignement_UInt32(file);
                break;

            case DW_FORM_data8:
                value = (long)EndianessAwareAssignement_UInt64(file);
                break;

            case DW_FORM_sdata:
                value = Signed_LEB128(file);
                break;

            case DW_FORM_udata:
                value = Unsigned_LEB128(file);
                break;

            case DW_FORM_block:
                switch (Unsigned_LEB128(file))
                {
                    case 2:
                        value = EndianessAwareAssignement_UInt16(file);
                        break;
                    case 4:
                        value = EndianessAwareAssignement_UInt32(file);
                        break;
                    case 8:
                        value = (long)EndianessAwareAssignement_UInt64(file);
                        break;
                }
                break;
        }

        return value;
    }

    /// <summary>
    /// Reads a boolean attribute. DW_FORM_flag and data1 read one byte, and DW_FORM_flag_present
    /// means set without any data. Other forms give 0 and read nothing.
    /// </summary>
    private byte ReadFlag(MemoryStream file, uint attr_form)
    {
        if (attr_form == DW_FORM_flag)
            return (byte)file.ReadByte();

        if (attr_form == DW_FORM_flag_present)
            return 1;

        if (attr_form == DW_FORM_data1)
            return Assignement_byte(file);

        return 0;
    }

    /// <summary>
    /// Decodes a reference attribute such as DW_AT_type or DW_AT_specification into a file offset
    /// in the in-memory copy, ready for ReadReferencedAbbreviation. CU-relative forms add the file
    /// offset of the containing unit's header, DW_FORM_ref_addr adds the start of .debug_info,
    /// block forms are evaluated as expressions, and DW_FORM_indirect reads the real form and
    /// loops. Forms without a case return 0 as valid and read nothing.
    /// </summary>
    private ElfAddress ReadReference(MemoryStream file, uint attr_form)
    {
        ElfAddress reference;
        reference.address = 0;
        reference.isValid = true;

        bool indirect;

        do
        {
            indirect = false;

            switch (attr_form)
            {
                case DW_FORM_addr:
                    switch (address_size)
                    {
                        case 1:
                            reference.address = Assignement_byte(file);
                            break;
                        case 2:
                            reference.address = EndianessAwareAssignement_UInt16(file);
                            break;
                        case 4:
                            reference.address = EndianessAwareAssignement_UInt32(file);
                            break;
                        case 8:
                            reference.address = EndianessAwareAssignement_UInt64(file);
                            break;
                    }
                    break;

                case DW_FORM_block1:
                    {
                        byte len = Assignement_byte(file);
                        reference = ReadAddressStatic(file, len);
                        break;
                    }
                case DW_FORM_block2:
                    {
                        ushort len = EndianessAwareAssignement_UInt16(file);
                        reference = ReadAddressStatic(file, len);
                        break;
                    }
                case DW_FORM_block4:
                    {
                        uint len = EndianessAwareAssignement_UInt32(file);
                        reference = ReadAddressStatic(file, len);
                        break;
                    }
                case DW_FORM_block:
                    {
                        uint len = Unsigned_LEB128(file);
                        reference = ReadAddressStatic(file, len);
                        break;
                    }

                case DW_FORM_ref1:
                    {
                        byte value = Assignement_byte(file);
                        // The value is read first, so the header is looked up from the position
                        // just after it; both positions lie in the same unit.
                        reference.address = (ulong)Read_CU_PositionDictionary(file.Position).position + value;
                        break;
                    }
                case DW_FORM_ref2:
                    {
                        ushort value = EndianessAwareAssignement_UInt16(file);
                        reference.address = (ulong)Read_CU_PositionDictionary(file.Position).position + value;
                        break;
                    }
                case DW_FORM_ref4:
                    {
                        uint value = EndianessAwareAssignement_UInt32(file);
                        reference.address = (ulong)Read_CU_PositionDictionary(file.Position).position + value;
                        break;
                    }
                case DW_FORM_ref8:
                    {
                        ulong value = EndianessAwareAssignement_UInt64(file);
                        reference.address = (ulong)Read_CU_PositionDictionary(file.Position).position + value;
                        break;
                    }
                case DW_FORM_ref_udata:
                    {
                        uint value = Unsigned_LEB128(file);
                        reference.address = (ulong)Read_CU_PositionDictionary(file.Position).position + value;
                        break;
                    }

                case DW_FORM_ref_addr:
                    switch (address_size)
                    {
                        case 1:
                            reference.address = (ulong)debug_info_DwarfSection.Start + Assignement_byte(file);
                            break;
                        case 2:
                            reference.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt16(file);
                            break;
                        case 4:
                            reference.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt32(file);
                            break;
                        case 8:
                            reference.address = (ulong)debug_info_DwarfSection.Start + EndianessAwareAssignement_UInt64(file);
                            break;
                    }
                    break;

                case DW_FORM_indirect:
                    indirect = true;
                    attr_form = Unsigned_LEB128(file);
                    break;
            }
        } while (indirect);

        return reference;
    }

    /// <summary>
    /// Returns the header of the unit that contains a file position, that is the last header
    /// starting strictly before it: with headers at 100, 500 and 900, position 600 gives the header
    /// at 500. A position at or before the first header gives the first one, because TryGetValue
    /// leaves index at 0. Each result is cached under its exact position.
    /// </summary>
    private CU_Header Read_CU_PositionDictionary(long position)
    {
        int index;

        if (CU_HeadersIndexDictionary.TryGetValue(position, out index))
            return CU_HeaderList[index];

        for (int i = 0; i < CU_HeaderList.Count; i++)
        {
            if (CU_HeaderList[i].position >= position)
                break;
            index = i;
        }

        CU_HeadersIndexDictionary.Add(position, index);
        return CU_HeaderList[index];
    }

    /// <summary>
    /// Reads a NUL-terminated string at an offset from the start of .debug_str and restores the
    /// stream, so the attribute walk continues after the 4-byte offset.
    /// </summary>
    private string ReadStringFromStrSection(MemoryStream file, uint offset)
    {
        long file_abbrev_position = file.Position;

        file.Position = debug_str_DwarfSection.Start + offset;

        var s = GetStringValue(file, 0);
        file.Position = file_abbrev_position;

        return s;
    }

    /// <summary>
    /// Reads bytes until one is below 32 (the NUL terminator or any control character), until the
    /// end of the buffer, or until max_len bytes when max_len is positive. The stopping byte is
    /// consumed, which moves the stream past an inline string's terminator. The bytes are decoded
    /// with the system's default encoding.
    /// </summary>
    private string GetStringValue(MemoryStream file, int max_len)
    {
        int len = 0;
        while (file.Position < bufferSize)
        {
            byte current_char = (byte)file.ReadByte();

            if (current_char < 32) break;

            if (len == ValueBuffer.Length)
                Array.Resize(ref ValueBuffer, ValueBuffer.Length * 2);

            ValueBuffer[len++] = current_char;

            if (max_len > 0 && len == max_len) break;
        }

        var returnString = Encoding.Default.GetString(ValueBuffer, 0, len);

        return returnString;
    }

    /// <summary>
    /// Parses all of .debug_abbrev into one dictionary per table. Each abbreviation is a ULEB128
    /// code, a ULEB128 tag, a children byte (1 means children) and ULEB128 attribute/form pairs
    /// ended by 0,0; a code of 0 ends a table. Each finished table is stored under its start offset
    /// relative to the section, the same key CU headers use, so the first table is stored under 0.
    /// The method returns Success on every path.
    /// </summary>
    private Consts.DWARF_ANALYSIS_RESULTCODE Load_debug_abbrev(MemoryStream file)
    {
        CU_PositionDictionary = new Dictionary<long, CompilationUnit>();

        CompilationUnit current_CU = new CompilationUnit();
        current_CU.AbbreviationDictionary = new Dictionary<uint, Abbreviation>();

        Abbreviation abbrev = new Abbreviation();
        abbrev.AttributeDictionary = new Dictionary<uint, uint>();

        int num_of_abbreviations = 0;

        long current_position = debug_abbrev_DwarfSection.Start;

        file.Seek(current_position, SeekOrigin.Begin);

        long last_cu_position = 0;

        do
        {
            uint int_value = Unsigned_LEB128(file);

            // End of a table: it is stored and a new one starts at the next non-zero code. Runs of
            // zero bytes used as padding move the recorded start past them.
            if (int_value == 0)
            {
                CU_PositionDictionary.Add(last_cu_position, current_CU);
                current_CU = new CompilationUnit();
                current_CU.AbbreviationDictionary = new Dictionary<uint, Abbreviation>();

                if (file.Position > debug_abbrev_DwarfSection.Start + debug_abbrev_DwarfSection.Length - 1)
                    return Consts.DWARF_ANALYSIS_RESULTCODE.Success;

                last_cu_position = file.Position - debug_abbrev_DwarfSection.Start;
                while ((int_value = Unsigned_LEB128(file)) == 0)
                {
                    last_cu_position = file.Position - debug_abbrev_DwarfSection.Start;
                    if (file.Position > debug_abbrev_DwarfSection.Start + debug_abbrev_DwarfSection.Length - 1)
                        return Consts.DWARF_ANALYSIS_RESULTCODE.Success;
                }
            }

            abbrev.tag = Unsigned_LEB128(file);
            abbrev.has_children = (Assignement_byte(file) == 1);

            uint attr_int = 0, form_int = 0;

            do
            {
                attr_int = Unsigned_LEB128(file);
                form_int = Unsigned_LEB128(file);

                if (attr_int > 0)
                {
                    // A repeated vendor attribute (0x2000 and above) is renamed to 0x4000, 0x4001
                    // and so on within this abbreviation, so both pairs keep their place and their
                    // values are still consumed in order. A repeated standard attribute keeps only
                    // its first form.
                    if (attr_int >= 0x2000 && abbrev.AttributeDictionary.ContainsKey(attr_int))
                    {
                        ++num_of_abbreviations;
                        attr_int = (uint)(0x3fff + num_of_abbreviations);
                    }

                    if (!abbrev.AttributeDictionary.ContainsKey(attr_int))
                        abbrev.AttributeDictionary.Add(attr_int, form_int);
                }
                else
                {
                    // The closing 0,0 pair stores the finished abbreviation under its code and
                    // starts a new one.
                    current_CU.AbbreviationDictionary.Add(int_value, abbrev);

                    abbrev = new Abbreviation();
                    abbrev.AttributeDictionary = new Dictionary<uint, uint>();

                    num_of_abbreviations = 0;
                }
            } while (attr_int > 0);

        } while (file.Position <= debug_abbrev_DwarfSection.Start + debug_abbrev_DwarfSection.Length - 1);

        return Consts.DWARF_ANALYSIS_RESULTCODE.Success;
    }

    /// <summary>
    /// Decodes an unsigned LEB128 number: 7 bits per byte, lowest group first, continuing while the
    /// high bit is set. E5 8E 26 gives 0x65 + (0x0E &lt;&lt; 7) + (0x26 &lt;&lt; 14) = 624485. At
    /// end of stream it returns 0 without reading, which callers treat as a 0 code.
    /// </summary>
    public uint Unsigned_LEB128(MemoryStream reader)
    {
        if (reader.Position >= reader.Length) return 0;

        uint result = 0;
        byte shift = 0;

        while (true)
        {
            byte byte_value = (byte)reader.ReadByte();
            byte byte_value_chopped7 = (byte)(byte_value & 0x7F);
            result |= (uint)byte_value_chopped7 << shift;

            if ((byte_value >> 7) == 0) break;
            shift += 7;
        }

        return result;
    }

    /// <summary>
    /// Decodes a signed LEB128 number the same way, then sign-extends from bit 6 of the last byte.
    /// The single byte 7F gives 127 with shift 7; bit 6 is set, so -(1 &lt;&lt; 7) is ORed in and
    /// the result is -1. It returns 0 at end of stream.
    /// </summary>
    public int Signed_LEB128(MemoryStream reader)
    {
        if (reader.Position >= reader.Length) return 0;

        int result = 0;
        byte shift = 0;
        uint size = 32;
        byte byte_value = 0;

        do
        {
            byte_value = (byte)reader.ReadByte();
            byte byte_value_chopped7 = (byte)(byte_value & 0x7F);
            result |= byte_value_chopped7 << shift;
            shift += 7;
        } while (((byte_value & 0x80) >> 7) != 0);

        if (shift < size && (byte_value & 0x40) >> 6 == 1)
            result |= -(1 << shift);

        return result;
    }

    /// <summary>
    /// Gives {1}, {2} and so on. The braces set the marker apart from ordinary name text so that
    /// the Replace in ExpandArrayElements finds it.
    /// </summary>
    private string NextNameSuffix()
    {
        suffixCounter++;

        return "{" + suffixCounter.ToString() + "}";
    }

    private void LogMessage(string message)
    {
    }

    private void OnStructureFound(VarEntry entry, uint byteSize, int attr_counter)
    {
    }

    /// <summary>
    /// Creates the stored entries for each array element. For each element index, every template
    /// entry between indexOfVar and endIndex is copied, its address moved by element × element size
    /// and its marker replaced by that element's index text, and the copy is stored through
    /// StoreWithScope after the templates. Three 4-byte elements at 0x100 give copies at 0x100,
    /// 0x104 and 0x108. Nothing is stored when struct_flag is false. firstStoredIndex receives the
    /// ObjectList index of the first copy.
    /// </summary>
    private void ExpandArrayElements(MemoryStream file, bool struct_flag, VarEntry content, uint elementCount, int indexOfVar, uint endIndex, string[] list_of_array_indexes, string name, int attr_counter, ref int firstStoredIndex)
    {
        if (struct_flag)
        {
            for (uint element = 0; element < elementCount; element++)
            {
                string indexString = list_of_array_indexes[(int)element];

                // Element offset in bytes. content.byteSize is still the element size here, since
                // ProcessArrayVariable multiplies it only after this call.
                uint index_calc = element * content.Ect.DaDll.byteSize;

                for (int j = indexOfVar + 1; j < endIndex; j++)
                {
                    VarEntry source = ObjectList[j];
                    VarEntry copyContent = source;

                    copyContent.arrayIndexes = content.arrayIndexes;
                    copyContent.Ect.DaDll.Address = source.Ect.DaDll.Address + index_calc;
                    copyContent.Ect.DaDll.Name = source.Ect.DaDll.Name.Replace(name, indexString);

                    StoreWithScope(ref copyContent, attr_counter);

                    if (firstStoredIndex == -1)
                    {
                        firstStoredIndex = ObjectList.Count - 1;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Checks an array's dimensions and turns its template entries into one entry per element.
    /// Every dimension must be non-zero, the element count must fit in int and the total size in
    /// uint, the name must not start with an excluded prefix, and the start address must lie in a
    /// user range when ranges are used. If any check fails, every entry added after indexOfVar is
    /// removed. Otherwise the elements are expanded, the templates removed, and content.byteSize
    /// becomes the size of the whole array.
    /// </summary>
    private void ProcessArrayVariable(MemoryStream file, bool struct_flag, ref VarEntry content, int indexOfVar, string suffix, int attr_counter)
    {
        bool index_validiy_flag = true;

        for (int i = 0; i <= content.arrayIndexes.GetUpperBound(0); i++)
        {
            if (content.arrayIndexes[i] <= 0)
            {
                index_validiy_flag = false;
                break;
            }
        }

        ulong totalElements = 1;
        for (int i = 0; index_validiy_flag && i <= content.arrayIndexes.GetUpperBound(0); i++)
        {
            totalElements *= content.arrayIndexes[i];
            // Dimensions 1000 × 1000 × 3000 give 3 000 000 000 elements, more than int.MaxValue,
            // so such an array is rejected rather than expanded.
            if (totalElements > int.MaxValue || totalElements * content.Ect.DaDll.byteSize > uint.MaxValue)
                index_validiy_flag = false;
        }

        foreach (string excludedPrefix in ExcludedPrefixesList)
        {
            if (content.Ect.DaDll.Name.StartsWith(excludedPrefix))
            {
                index_validiy_flag = false;
                break;
            }
        }

        bool addressIncludedInRange = false;

        if (!limitExecutionUsingAddress)
        {
            addressIncludedInRange = true;
        }
        else
        {
            foreach (AddressRange addressRange in UserDefinedIncludedAddressRangesList)
            {
                // Unlike the check for variables, only the start address has to fall inside a
                // range.
                if (content.Ect.DaDll.Address >= addressRange.startAddress && content.Ect.DaDll.Address <= addressRange.endAddress)
                {
                    addressIncludedInRange = true;
                    break;
                }
            }
        }

        if (!addressIncludedInRange)
        {
            index_validiy_flag = false;
        }

        if (index_validiy_flag == false)
        {
            int ObjectListBackupIndex = ObjectList.Count;

            ObjectList.RemoveRange(indexOfVar + 1, ObjectListBackupIndex - indexOfVar - 1);

            return;
        }

        try
        {
            // Count before expansion: the templates sit from indexOfVar + 1 up to this index, and
            // the copies are appended after it.
            uint t_index_total = (uint)ObjectList.Count;
            uint anIndex = 1;

            for (int i = 0; i <= content.arrayIndexes.GetUpperBound(0); i++)
            {
                anIndex *= content.arrayIndexes[i];
            }

            // One index text per element, built from ArrayIndexString.IndexString in row-major
            // order with the last index changing fastest, the same order in which
            // ExpandArrayElements assigns offsets.
            string[] list_of_array_indexes = new string[(int)anIndex];

            if (content.arrayIndexes.Length == 1)
            {
                for (int cc1 = 0; cc1 < anIndex; cc1++)
                {
                    list_of_array_indexes[cc1] = ArrayIndexString.IndexString(cc1);
                }
            }
            else if (content.arrayIndexes.Length == 2)
            {
                int index = 0;
                for (int c1 = 0; c1 < content.arrayIndexes[0]; c1++)
                {
                    for (int c2 = 0; c2 < content.arrayIndexes[1]; c2++)
                    {
                        list_of_array_indexes[index] = string.Concat(ArrayIndexString.IndexString(c1), ArrayIndexString.IndexString(c2));
                        index++;
                    }
                }
            }
            else if (content.arrayIndexes.Length == 3)
            {
                int index = 0;
                for (int c1 = 0; c1 < content.arrayIndexes[0]; c1++)
                {
                    for (int c2 = 0; c2 < content.arrayIndexes[1]; c2++)
                    {
                        for (int c3 = 0; c3 < content.arrayIndexes[2]; c3++)
                        {
                            list_of_array_indexes[index] = string.Concat(ArrayIndexString.IndexString(c1), ArrayIndexString.IndexString(c2), ArrayIndexString.IndexString(c3));
                            index++;
                        }
                    }
                }
            }

            int firstStoredIndex = -1;

            ExpandArrayElements(file, struct_flag, content, anIndex, indexOfVar, t_index_total, list_of_array_indexes, suffix, attr_counter, ref firstStoredIndex);

            // Element size becomes the size of the whole array, for example 4 × 3 = 12; the caller
            // receives it through the ref record.
            content.Ect.DaDll.byteSize *= anIndex;

            // The templates are removed now that the copies exist, and the copies move down by the
            // same count: with the mark at 9, templates at 10..11 and the first copy at 12,
            // removing 2 puts the copy at 10.
            int removedCount = (int)((long)t_index_total - indexOfVar - 1);

            if (removedCount > 0)
            {
                ObjectList.RemoveRange(indexOfVar + 1, removedCount);

                firstStoredIndex -= removedCount;

                // When the first element copy has the searched name, the size of the whole array
                // becomes the read length for its value.
                if (searchedVarSize == -1 && ObjectList[firstStoredIndex].Ect.DaDll.Name == searchedVarName)
                    searchedVarSize = (int)content.Ect.DaDll.byteSize;
            }
        }
        catch (Exception err)
        {
            LogMessage("ERROR: " + err.Message);
        }
    }
}

}
