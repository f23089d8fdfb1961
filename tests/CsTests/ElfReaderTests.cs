/*
 * Tests of the DWARF reader, run against ELF files that gcc builds from C source given inline. Elf
 * builds the 32-bit image once, lazily. Symbols reads the ELF symbol table with ELFSharp, so every
 * address the analyzer reports can be checked against an independent reader. Analyze calls
 * Dwarf_analyzer directly with exclusion prefixes and address ranges. RunReader instead starts the
 * separate reader executable, passes the request through a named memory-mapped file and reads the
 * XML answers back from the same mapping.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.IO.MemoryMappedFiles;
using System.Linq;
using System.Text;
using TALDARIO.ELF;
using TALDARIO.ELF.Sections;
using Xunit;

public class ElfReaderTests
{
    /// <summary>
    /// -nostdlib leaves no C runtime, so _start is the entry point. Its loop keeps counter in use.
    /// </summary>
    const string Source = @"
struct Cal { unsigned short rpm; signed char trim[3]; float gain; };
const char ecu_id[] = ""ECU-4711"";
unsigned int counter = 7;
struct Cal cal = { 1000, { 1, 2, 3 }, 1.5f };
short table[4] = { 1, 2, 3, 4 };
unsigned char dbg_flag = 1;
void _start(void) { for (;;) counter++; }
";

    // A 32-bit ELF with DWARF 4, like the ECU's, built once per run by gcc.
    static readonly Lazy<string> Elf = new Lazy<string>(() =>
    {
        // The process id in the folder name keeps parallel test runs in separate folders.
        string dir = Path.Combine(Path.GetTempPath(), "taldario_tests_" + Process.GetCurrentProcess().Id);
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "ecu.c"), Source);
        var gcc = Process.Start(new ProcessStartInfo("gcc", "-m32 -g -gdwarf-4 -nostdlib -static -o ecu.elf ecu.c") { WorkingDirectory = dir, UseShellExecute = false });
        gcc.WaitForExit();
        // A missing gcc or 32-bit support fails here, on first use of Elf.Value, in whichever test
        // touches it first.
        Assert.Equal(0, gcc.ExitCode);
        return Path.Combine(dir, "ecu.elf");
    });

    // Addresses from the ELF symbol table, to hold the DWARF addresses against.
    static Dictionary<string, uint> Symbols()
    {
        // The symbol table is read as 32-bit (uint) entries, matching the -m32 build. Entries with
        // empty names are dropped so ToDictionary gets unique keys.
        using (var elf = ELFSharp.ELF.ELFReader.Load<uint>(Elf.Value))
            return ((ELFSharp.ELF.Sections.SymbolTable<uint>)elf.GetSection(".symtab")).Entries.Where(e => e.Name != "").ToDictionary(e => e.Name, e => e.Value);
    }

    static Dictionary<string, Dwarf_analyzer.ElfObjectType> Analyze(List<string> excludedPrefixes, List<Dwarf_analyzer.AddressRange> ranges, out long idAddress, out string idValue, string elfFile = null)
    {
        // A null elfFile falls back to the shared 32-bit image.
        elfFile = elfFile ?? Elf.Value;
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.Success, ELFReader.Load2(elfFile, out IELF elf));
        // The range filter is switched on only when at least one range is given.
        var analyzer = new Dwarf_analyzer(elfFile, elf, excludedPrefixes, ranges.Count > 0, ranges);
        var items = new Dwarf_analyzer.ElfObjectType_ECT[0];
        idAddress = 0;
        idValue = "";
        // "ecu_id[0]" names the id symbol, whose address and string value come back through the
        // ref parameters.
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.Success, analyzer.Analyze("ecu_id[0]", ref items, ref idAddress, ref idValue));
        // Items are keyed by name, so two items with the same name would make ToDictionary throw.
        return items.ToDictionary(i => i.DaDll.Name, i => i.DaDll);
    }

    [Fact]
    public void AnalyzeListsGlobalsWithAddressesAndSizesAndReadsTheIdSymbol()
    {
        var vars = Analyze(new List<string>(), new List<Dwarf_analyzer.AddressRange>(), out long idAddress, out string idValue);
        var symbols = Symbols();
        Assert.Equal((symbols["counter"], 4u), (vars["counter"].Address, vars["counter"].byteSize));
        // rpm is the first member of cal, so it shares cal's address.
        Assert.Equal((symbols["cal"], 2u), (vars["cal.rpm"].Address, vars["cal.rpm"].byteSize));
        // trim starts after the 2-byte rpm, so trim[2] sits at offset 2 + 2 = 4 and is 1 byte
        // long.
        Assert.Equal((symbols["cal"] + 4, 1u), (vars["cal.trim[2]"].Address, vars["cal.trim[2]"].byteSize));
        // trim ends at offset 5. The float is padded to 4-byte alignment, which puts gain at
        // offset 8.
        Assert.Equal((symbols["cal"] + 8, 4u), (vars["cal.gain"].Address, vars["cal.gain"].byteSize));
        // table[3] sits at offset 3 × 2 = 6 bytes. Array elements are listed one by one, and index
        // 4 is past the end of a table of 4.
        Assert.Equal((symbols["table"] + 6, 2u), (vars["table[3]"].Address, vars["table[3]"].byteSize));
        Assert.False(vars.ContainsKey("table[4]"));
        Assert.Equal(symbols["ecu_id"], idAddress);
        Assert.Equal("ECU-4711", idValue);
    }

    [Fact]
    public void AnalyzeLeavesOutExcludedPrefixesAndAddressesOutsideTheRanges()
    {
        var symbols = Symbols();
        // cal is 12 bytes (2 + 3 + 3 of padding + 4), so cal + 11 is its last byte.
        var counterAndCal = new Dwarf_analyzer.AddressRange { startAddress = symbols["counter"], endAddress = symbols["cal"] + 11 };
        // Excluding the prefix "cal" removes every cal member, leaving counter as the only global
        // in the range.
        var vars = Analyze(new List<string> { "cal" }, new List<Dwarf_analyzer.AddressRange> { counterAndCal }, out _, out _);
        Assert.Equal(new[] { "counter" }, vars.Keys);
    }

    // A 64-bit ELF built as a user builds one, of two C files: 8-byte addresses beside the 32-bit DWARF format's
    // 4-byte offsets (the unit's line table offset read as 8 bytes hid the variables after it) and unit lengths
    // (the next unit sought 8 bytes past this one's end refused the ELF).
    [Fact]
    public void AnalyzeListsTheScalarGlobalsOfA64BitElf()
    {
        // Using Elf.Value's folder also builds the 32-bit image first if no test has built it yet.
        string dir = Path.GetDirectoryName(Elf.Value);
        File.WriteAllText(Path.Combine(dir, "small.c"), "int counter=3; unsigned short speed=100; int table[4]={1,2}; int other(void); int main(void){return counter+speed+table[1]+other();}");
        File.WriteAllText(Path.Combine(dir, "other.c"), "int level=5; int other(void){return level;}");
        // Without -m32 gcc builds a 64-bit ELF. -no-pie keeps the addresses fixed in the file.
        var gcc = Process.Start(new ProcessStartInfo("gcc", "-g -gdwarf-4 -no-pie -o small.elf small.c other.c") { WorkingDirectory = dir, UseShellExecute = false });
        gcc.WaitForExit();
        Assert.Equal(0, gcc.ExitCode);
        var vars = Analyze(new List<string>(), new List<Dwarf_analyzer.AddressRange>(), out _, out _, Path.Combine(dir, "small.elf"));
        // level is defined in other.c, so it appears only if the analyzer reads the second
        // compilation unit.
        Assert.Equal(new[] { "counter", "speed", "table[0]", "table[1]", "table[2]", "table[3]", "level" }, vars.Keys);
        // speed must follow the 4-byte counter directly and be 2 bytes long.
        Assert.Equal((vars["counter"].Address + 4, 2u), (vars["speed"].Address, vars["speed"].byteSize));
    }

    [Fact]
    public void ReaderAnswersTheRequestInTheMappedFileAndExitsWithItsResultCode()
    {
        // Exit code 0 means both answers were written and have been read back.
        Assert.Equal(0, RunReader(Elf.Value, out DataSet header, out DataSet variables));
        DataRow main = header.Tables["MainData"].Rows[0];
        Assert.Equal("ECU-4711", main["idSymbolValue"]);
        Assert.Equal((long)Symbols()["ecu_id"], main["idSymbolAddress"]);
        // Select returns the Variable rows named cal.gain, and Single requires exactly one.
        DataRow gain = variables.Tables["Variable"].Select("name = 'cal.gain'").Single();
        Assert.Equal(Symbols()["cal"] + 8, gain["address"]);

        // A missing file ends the process with FileNotFound as its exit code, and no answer is
        // read.
        Assert.Equal((int)Consts.DWARF_ANALYSIS_RESULTCODE.FileNotFound, RunReader(Elf.Value + ".missing", out _, out _));
    }

    // Puts the request into the mapped file and starts the reader as the device manager does
    // (014, ElfClass.DatiElfAttivo_Only_FormatoXLM), then reads the answer back.
    static int RunReader(string elfFile, out DataSet header, out DataSet variables)
    {
        // The request is a DataSet named elf with MainData, ExcludedPrefix and IncludedRange
        // tables. The last two are left empty here.
        var request = new DataSet("elf");
        DataTable main = request.Tables.Add("MainData");
        main.Columns.Add("fileName", typeof(string));
        main.Columns.Add("idSymbolName", typeof(string));
        main.Columns.Add("idSymbolAddress", typeof(long));
        main.Columns.Add("idSymbolValue", typeof(string));
        main.Columns.Add("useIncludedAddressRangesList", typeof(bool));
        main.Columns.Add("resultFileName", typeof(string));
        main.Rows.Add(elfFile, "ecu_id[0]", 0L, "", false, "");
        request.Tables.Add("ExcludedPrefix").Columns.Add("prefix", typeof(string));
        DataTable ranges = request.Tables.Add("IncludedRange");
        ranges.Columns.Add("startAddress", typeof(uint));
        ranges.Columns.Add("endAddress", typeof(uint));
        var xml = new StringWriter();
        // WriteSchema includes the column types, so the reader can load the XML without knowing
        // the schema beforehand.
        request.WriteXml(xml, XmlWriteMode.WriteSchema);
        byte[] parameters = Encoding.GetEncoding(1252).GetBytes(xml.ToString());

        header = variables = null;
        // The tick count names the mapping, and the same id is passed to the reader in the -m
        // argument.
        string mmapId = Environment.TickCount.ToString();
        // The 30000000-byte capacity is the size passed to the reader as -s.
        using (MemoryMappedFile mmf = MemoryMappedFile.CreateNew("_elfxml_" + mmapId + "_", 30000000))
        using (MemoryMappedViewAccessor view = mmf.CreateViewAccessor())
        {
            // The mapping starts with a 4-byte length, followed by the request bytes at offset 4.
            view.Write(0, parameters.Length);
            view.WriteArray(4, parameters, 0, parameters.Length);
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TALDARIOReader.exe");
            // -h20000 gives the offset where the variables answer begins. ReadXml below reads it
            // at that offset.
            var reader = new Process { StartInfo = { FileName = exe, Arguments = " -m" + mmapId + " -s30000000 -h20000", WorkingDirectory = Path.GetDirectoryName(exe) } };
            reader.Start();
            reader.WaitForExit();
            // The answers are read only on success, so header and variables stay null for any
            // other exit code.
            if (reader.ExitCode == 0)
            {
                header = ReadXml(view, 0, false);
                variables = ReadXml(view, 20000, true);
            }
            return reader.ExitCode;
        }
    }

    static DataSet ReadXml(MemoryMappedViewAccessor view, int offset, bool deflated)
    {
        // Each answer starts with an Int32 byte count, followed by the bytes themselves.
        var bytes = new byte[view.ReadInt32(offset)];
        view.ReadArray(offset + 4, bytes, 0, bytes.Length);
        if (deflated)
        {
            var inflated = new MemoryStream();
            // DeflateStream reads raw deflate data with no zlib header, so the reader must write
            // raw deflate too.
            using (var deflate = new DeflateStream(new MemoryStream(bytes), CompressionMode.Decompress))
                deflate.CopyTo(inflated);
            bytes = inflated.ToArray();
        }
        var data = new DataSet();
        // The text is decoded as code page 1252, the same encoding used to write the request.
        data.ReadXml(new StringReader(Encoding.GetEncoding(1252).GetString(bytes)));
        return data;
    }
}
