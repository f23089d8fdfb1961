global using Endianess = ELFSharp.Endianess;
global using SectionType = ELFSharp.ELF.Sections.SectionType;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace TALDARIO.ELF
{
    /// <summary>An ELF file as the DWARF analyser reads it: its byte order and its section table.</summary>
    public interface IELF
    {
        Endianess Endianess { get; }
        IEnumerable<ISection> Sections { get; }
    }

    /// <summary>One section header: where the section lies in the file and where it is loaded.</summary>
    public interface ISection
    {
        string Name { get; }
        SectionType Type { get; }
        long SectionOffset { get; }
        long SectionSize { get; }
        ulong SectionLoadAddress { get; }
    }

    /// <summary>Reads the section table through ELFSharp; the file is not held open afterwards.</summary>
    public static class ELFReader
    {
        private sealed class ElfFile : IELF
        {
            public Endianess Endianess { get; set; }
            public IEnumerable<ISection> Sections { get; set; }
        }

        private sealed class Section : ISection
        {
            public string Name { get; set; }
            public SectionType Type { get; set; }
            public long SectionOffset { get; set; }
            public long SectionSize { get; set; }
            public ulong SectionLoadAddress { get; set; }
        }

        public static Consts.DWARF_ANALYSIS_RESULTCODE Load2(string fileName, out IELF elf)
        {
            elf = null;
            if (!File.Exists(fileName))
                return Consts.DWARF_ANALYSIS_RESULTCODE.FileNotFound;
            if (!ELFSharp.ELF.ELFReader.TryLoad(new MemoryStream(File.ReadAllBytes(fileName)), true, out ELFSharp.ELF.IELF read))
                return Consts.DWARF_ANALYSIS_RESULTCODE.UnhandledError;
            using (read)
            {
                // A list, so that the analyser can Reset its enumerator and walk the sections again.
                elf = new ElfFile { Endianess = read.Endianess, Sections = read is ELFSharp.ELF.ELF<uint> elf32 ? ReadSections(elf32) : ReadSections((ELFSharp.ELF.ELF<ulong>)read) };
            }
            return Consts.DWARF_ANALYSIS_RESULTCODE.Success;
        }

        private static List<ISection> ReadSections<T>(ELFSharp.ELF.ELF<T> elf) where T : struct
        {
            return elf.Sections.Select(s => (ISection)new Section
            {
                Name = s.Name,
                Type = s.Type,
                SectionOffset = Convert.ToInt64(s.Offset),
                SectionSize = Convert.ToInt64(s.Size),
                SectionLoadAddress = Convert.ToUInt64(s.LoadAddress)
            }).ToList();
        }
    }
}
