namespace TALDARIO.ELF.Sections
{
    /// <summary>Values the DWARF analysis leaves for later readers.</summary>
    public static class DwarfGlobals
    {
        public static class Offsets
        {
            /// <summary>File offset of .debug_info in the last analysed ELF.</summary>
            public static long DWARF_SECTION_INFO_OFFSET;
        }
    }

    /// <summary>The text one array index adds to an element name, as in table[3] or map[1][2].</summary>
    public static class ArrayIndexString
    {
        public static string IndexString(int index)
        {
            return "[" + index + "]";
        }
    }
}
