namespace TALDARIO.ELF
{
    public static class Consts
    {
        /// <summary>
        /// Result of the ELF load and of the DWARF analysis. TALDARIOReader.exe exits with it, and the
        /// device manager reads 0 as done and 4 as "let the native DWARF library try".
        /// </summary>
        public enum DWARF_ANALYSIS_RESULTCODE
        {
            Success = 0,
            FileNotFound = 2,
            UnmanagedDWARFVersion = 4,
            CannotFindInfoOrAbbrevSections = 6,
            HeaderTooLarge = 100,
            BodyTooLarge = 101,
            UnhandledError = 255
        }
    }
}
