/*
 * Writes small MDF 3 and MDF 4 measurement files byte by byte into the temp directory, then reads
 * them back with MDFReader. A2L description files are written as text and parsed with A2LParser.
 * Put and Records write at absolute offsets, and each block's links are those offsets, so a block
 * can only move if every link to it moves with it. Several MDF 4 tests start from MakeMdf4 and
 * patch single links or fields in place, so their offsets depend on the layout MakeMdf4 writes.
 * The A2L tests either add a line to the MakeA2l template or write a whole small project.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using bravelia.ASAP2;
using bravelia.MDF;
using bravelia.Helpers;
using Xunit;

public class BraveliaTests
{
    /// <summary>
    /// Three records shared by the file builders and the assertions. With phys = 10 + 0.5 raw, the
    /// speeds read 60, 110 and 160.
    /// </summary>
    static readonly double[] Times = { 0.0, 0.1, 0.2 };
    static readonly ushort[] Raw = { 100, 200, 300 };

    /// <summary>
    /// A fixed-size ASCII field, zero-filled after the text. Text longer than size makes GetBytes
    /// throw.
    /// </summary>
    static byte[] Text(string s, int size)
    {
        var b = new byte[size];
        Encoding.ASCII.GetBytes(s, 0, s.Length, b, 0);
        return b;
    }

    // Writes values at a position: byte[], string (ASCII), and numbers as their own type.
    static void Put(BinaryWriter w, long pos, params object[] values)
    {
        // Seeks to an absolute offset, so writes may leave gaps between blocks.
        w.BaseStream.Position = pos;
        foreach (object v in values)
        {
            // Each value's static type sets its width, so (ushort)0 writes 2 bytes and 0u writes
            // 4. BinaryWriter writes little-endian. A value of a type not listed here, such as
            // float or sbyte, writes nothing.
            switch (v)
            {
                case byte[] b: w.Write(b); break;
                case string s: w.Write(Encoding.ASCII.GetBytes(s)); break;
                case byte x: w.Write(x); break;
                case ushort x: w.Write(x); break;
                case short x: w.Write(x); break;
                case uint x: w.Write(x); break;
                case int x: w.Write(x); break;
                case ulong x: w.Write(x); break;
                case long x: w.Write(x); break;
                case double x: w.Write(x); break;
            }
        }
    }

    /// <summary>
    /// Each record is 10 bytes: the 8-byte double time, then the 2-byte raw speed. Hence a record
    /// size of 10 and speed at byte 8 (bit 64).
    /// </summary>
    static void Records(BinaryWriter w, long pos, int first = 0, int count = 3)
    {
        w.BaseStream.Position = pos;
        for (int i = first; i < first + count; i++) { w.Write(Times[i]); w.Write(Raw[i]); }
    }

    // MDF 3.30: a time channel (double) and "speed" (uint16 at byte 8, phys = 10 + 0.5 raw, rpm).
    static string MakeMdf3()
    {
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".mdf");
        using (var w = new BinaryWriter(File.Create(file)))
        {
            // The 64-byte identification block: three 8-byte texts, byte order 0, float format 0,
            // version 330, code page 1252 and 32 reserved bytes.
            Put(w, 0, "MDF     ", "3.30    ", "TEST    ", (ushort)0, (ushort)0, (ushort)330, (ushort)1252, new byte[32]);
            // The header at 64 is 208 bytes and links to the first data group at 272.
            Put(w, 64, "HD", (ushort)208, 272u, 0u, 0u, (ushort)1, "16:12:2026", "10:00:00", Text("Tester", 32), Text("ELVENO", 32), Text("Bench", 32), Text("Engine", 32), 0UL, (short)0, (ushort)0, new byte[32]);
            // The data group links to its channel group at 300 and its records at 900, and holds
            // one channel group with no record id.
            Put(w, 272, "DG", (ushort)28, 0u, 300u, 0u, 900u, (ushort)1, (ushort)0, 0u);
            // One channel group of two channels, 10-byte records, 3 records, first channel at 330.
            Put(w, 300, "CG", (ushort)30, 0u, 330u, 0u, (ushort)0, (ushort)2, (ushort)10, (uint)Times.Length, 0u);
            // The time channel (type 1): a 64-bit IEEE double at bit 0, linking on to the speed
            // channel at 558.
            Put(w, 330, "CN", (ushort)228, 558u, 0u, 0u, 0u, 0u, (ushort)1, Text("time", 32), new byte[128], (ushort)0, (ushort)64, (ushort)3, (ushort)0, 0.0, 0.0, 0.0, 0u, 0u, (ushort)0);
            // A data channel (type 0): a 16-bit unsigned integer at bit 64, with its conversion at
            // 786.
            Put(w, 558, "CN", (ushort)228, 0u, 786u, 0u, 0u, 0u, (ushort)0, Text("speed", 32), new byte[128], (ushort)64, (ushort)16, (ushort)0, (ushort)0, 0.0, 0.0, 0.0, 0u, 0u, (ushort)0);
            // A linear conversion (type 0) with two parameters: offset 10 and factor 0.5, so raw
            // 100 gives 60. Its unit is "rpm", its range 0 to 200.
            Put(w, 786, "CC", (ushort)62, (ushort)1, 0.0, 200.0, Text("rpm", 20), (ushort)0, (ushort)2, 10.0, 0.5);
            // The records go at 900, where the data group points.
            Records(w, 900);
        }
        return file;
    }

    // MDF 4.10 with the same channels, the data in one DT block, or split over a chain of two DL blocks.
    static string MakeMdf4(bool chained)
    {
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".mf4");
        using (var w = new BinaryWriter(File.Create(file)))
        {
            // The 64-byte MDF 4 identification block: three texts, 4 reserved bytes, version 410,
            // 34 reserved bytes.
            Put(w, 0, "MDF     ", "4.10    ", "TEST    ", 0u, (ushort)410, new byte[34]);
            // Header at 64, 104 bytes with 6 links: the first data group at 168, no file history,
            // and the channel hierarchy link (offset 104) zero. The fixed fields then run from
            // start time to start angle at 152 and start distance at 160, which later tests patch.
            Put(w, 64, "##HD", 0u, 104L, 6L, 168L, 0L, 0L, 0L, 0L, 0L, 0UL, (short)0, (short)0, (byte)0, (byte)0, (byte)0, (byte)0, 0.0, 0.0);
            // Data group at 168 with 4 links: no next group, its channel group at 232, its data at
            // 1000, no comment. Record id size 0.
            Put(w, 168, "##DG", 0u, 64L, 4L, 0L, 232L, 1000L, 0L, (byte)0, new byte[7]);
            // Channel group at 232 with 6 links: its first channel at 336 and a zero
            // sample-reduction link (offset 288). Then record id 0, 3 cycles, flags, path
            // separator, 10 data bytes, 0 invalidation bytes.
            Put(w, 232, "##CG", 0u, 104L, 6L, 0L, 336L, 0L, 0L, 0L, 0L, 0UL, (ulong)Times.Length, (ushort)0, (ushort)0, 0u, 10u, 0u);
            // The master channel (type 2) with time sync (1) and data type 4, a little-endian
            // float: 64 bits at byte 0. Name at 800, next channel at 496, no conversion. The 48
            // zero bytes are its range fields.
            Put(w, 336, "##CN", 0u, 160L, 8L, 496L, 0L, 800L, 0L, 0L, 0L, 0L, 0L, (byte)2, (byte)1, (byte)4, (byte)0, 0u, 64u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            // Speed: data type 0, unsigned little-endian, 16 bits at byte 8. Name at 832,
            // conversion at 656, unit at 864.
            Put(w, 496, "##CN", 0u, 160L, 8L, 0L, 0L, 832L, 0L, 656L, 0L, 864L, 0L, (byte)0, (byte)0, (byte)0, (byte)0, 8u, 16u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            // A linear conversion (type 1) with two values, phys = 10 + 0.5 raw.
            Put(w, 656, "##CC", 0u, 96L, 4L, 0L, 0L, 0L, 0L, (byte)1, (byte)0, (ushort)0, (ushort)0, (ushort)2, 0.0, 0.0, 10.0, 0.5);
            // Each text block is 32 bytes long: a 24-byte block header and 8 text bytes.
            Put(w, 800, "##TX", 0u, 32L, 0L, Text("time", 8));
            Put(w, 832, "##TX", 0u, 32L, 0L, Text("speed", 8));
            Put(w, 864, "##TX", 0u, 32L, 0L, Text("rpm", 8));
            if (chained)
            {
                // First data list at 1000: next list at 1104 (link at 1024), one data block at
                // 1056 (link at 1032). Block length 24 + 2 * 8 + 16 = 56.
                Put(w, 1000, "##DL", 0u, 56L, 2L, 1104L, 1056L, (byte)0, new byte[3], 1u, 0UL);
                // This data block holds records 0 and 1: length 24 + 2 * 10 = 44, records from
                // 1080.
                Put(w, 1056, "##DT", 0u, 44L, 0L);
                Records(w, 1080, 0, 2);
                // Second and last data list at 1104; its data link, at 1136, points to the block
                // at 1160.
                Put(w, 1104, "##DL", 0u, 56L, 2L, 0L, 1160L, (byte)0, new byte[3], 1u, 0UL);
                // This data block holds record 2: length 24 + 10 = 34, record at 1184.
                Put(w, 1160, "##DT", 0u, 34L, 0L);
                Records(w, 1184, 2, 1);
            }
            else
            {
                // One data block of 24 + 3 * 10 = 54 bytes, records from 1024.
                Put(w, 1000, "##DT", 0u, 24L + 10 * Times.Length, 0L);
                Records(w, 1024);
            }
        }
        return file;
    }

    [Theory]
    [InlineData(3, false)]
    [InlineData(4, false)]
    [InlineData(4, true)]
    public void MdfLogReadsBackChannelValuesAndTimes(int version, bool chained)
    {
        string file = version == 3 ? MakeMdf3() : MakeMdf4(chained);
        using (MDFReader mdf = MDFReader.open(file, null))
        {
            Assert.Equal(version == 3 ? MDFType.MDF3 : MDFType.MDF4, mdf.ID.Type);
            // Length is the last timestamp minus the first, 0.2 - 0.0.
            Assert.Equal(0.2, mdf.getLength(), 6);
            ICNBLOCK speed = mdf.OpenChannels.Find(c => c.Name == "speed");
            Assert.Equal(ChannelType.Data, speed.ChannelType);
            Assert.Equal("rpm", speed.Unit);

            // The window 0 to 0.15 takes the records at 0.0 and 0.1. The limits' maximum, 0.1, is
            // the later of their two timestamps.
            Assert.True(mdf.getRawData(0, 0.15, speed, out IList<RawDataRecord> raw, out DataLimits rawLimits));
            Assert.Equal(2, raw.Count);
            Assert.Equal(0.1, rawLimits.Max, 6);

            // count holds the buffer's capacity on the way in and the number of points written on
            // the way out.
            uint[] count = { 10 };
            // Unmanaged room for ten points, freed in the finally block even if an assertion
            // fails.
            IntPtr[] buffer = { Marshal.AllocHGlobal(DataPoint.Size * 10) };
            try
            {
                Assert.True(mdf.getData(ValueObjectFormat.PhyValues, 0, mdf.getLength(), new[] { speed }, count, buffer, out _, out DataLimits[] values));
                Assert.Equal(3u, count[0]);
                for (int i = 0; i < 3; i++)
                {
                    Assert.Equal(Times[i], MDFReader.getDatafromMemory(buffer[0], i).X, 6);
                    Assert.Equal(10 + 0.5 * Raw[i], MDFReader.getDatafromMemory(buffer[0], i).Y, 6);
                }
                // The largest physical value, 10 + 0.5 * 300.
                Assert.Equal(160.0, values[0].Max, 6);
            }
            finally
            {
                Marshal.FreeHGlobal(buffer[0]);
            }
            // Only the MDF 3 header has this author field, filled from the "Tester" text.
            if (version == 3)
                Assert.Equal("Tester", ((bravelia.MDF.V3.HDBLOCK)mdf.Header).Author);
        }
    }

    // The header's start angle and distance follow its timestamp flags and one reserved byte.
    [Fact]
    public void Mdf4HeaderStartAngleAndDistanceAreRead()
    {
        string file = MakeMdf4(false);
        // Writes the header's flags at 150 as 3, its reserved byte as 0, then start angle 1.5 at
        // 152 and start distance 250 at 160.
        using (var w = new BinaryWriter(File.OpenWrite(file)))
            Put(w, 150, (byte)3, (byte)0, 1.5, 250.0);
        using (MDFReader mdf = MDFReader.open(file, null))
        {
            var header = (bravelia.MDF.V4.HDBLOCKV4)mdf.Header;
            Assert.Equal(1.5, header.StartAngle);
            Assert.Equal(250.0, header.StartDistance);
        }
    }

    // A channel hierarchy whose first element is a channel group (its channel link zero), and the
    // group's reduction data held in an RD block.
    [Fact]
    public void Mdf4HierarchyAndReductionDataAreRead()
    {
        string file = MakeMdf4(false);
        using (var w = new BinaryWriter(File.OpenWrite(file)))
        {
            // Points the header's hierarchy link at a new block at 1104, past the end of the
            // single-block data.
            Put(w, 104, 1104L);
            // A hierarchy of 112 bytes with 10 links: no next or child, name 832, no comment. Then
            // two (data group, channel group, channel) triples: (168, 232, 0) names the group
            // itself, (168, 232, 496) the speed channel. The element count is 2.
            Put(w, 1104, "##CH", 0u, 112L, 10L, 0L, 0L, 832L, 0L, 168L, 232L, 0L, 168L, 232L, 496L, 2u, (byte)1, new byte[3]);
            // Sets the channel group's sample-reduction link (offset 288) to a new block at 1216.
            Put(w, 288, 1216L);
            // A 64-byte reduction block with its data at 1280: 3 cycles, interval 0.1, sync type
            // 1.
            Put(w, 1216, "##SR", 0u, 64L, 2L, 0L, 1280L, 3UL, 0.1, (byte)1, (byte)0, new byte[6]);
            // The reduction data block: 24 header bytes and the 4 payload bytes the test expects
            // back.
            Put(w, 1280, "##RD", 0u, 28L, 0L, new byte[] { 1, 2, 3, 4 });
        }
        using (MDFReader mdf = MDFReader.open(file, null))
        {
            var hierarchy = ((bravelia.MDF.V4.HDBLOCKV4)mdf.Header).CHBlocks[0];
            Assert.Equal(new[] { 0L, 496L }, hierarchy.Dependencies.ConvertAll(d => d.LinkCN));
            var reduction = (bravelia.MDF.V4.SRBLOCKV4)mdf.OpenChannelGroups[0].SRBlocks[0];
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, ((bravelia.MDF.V4.RDSDBLOCKV4)reduction.Blocks[0]).Data);
        }
    }

    // A chain of two data lists where only the second holds its record zipped: the first list's records come first.
    [Fact]
    public void Mdf4DataListChainZippedOnlyInItsSecondListReadsEveryRecord()
    {
        // The third record alone (time 0.2, raw 300), the part zipped into the second data list.
        var record = new MemoryStream();
        var r = new BinaryWriter(record);
        r.Write(Times[2]); r.Write(Raw[2]);
        var zipped = new MemoryStream();
        // The two bytes of a zlib header, since DeflateStream writes raw deflate data.
        zipped.WriteByte(0x78); zipped.WriteByte(0x9C);
        // leaveOpen keeps zipped readable after the using block flushes and disposes the
        // compressor.
        using (var deflate = new System.IO.Compression.DeflateStream(zipped, System.IO.Compression.CompressionMode.Compress, true))
            deflate.Write(record.ToArray(), 0, (int)record.Length);
        string file = MakeMdf4(true);
        using (var w = new BinaryWriter(File.OpenWrite(file)))
        {
            // Overwrites the second data list's data link, so it points to the zipped block at
            // 1200 instead of the plain block at 1160.
            Put(w, 1136, 1200L);
            // The zipped block: length 48 plus the compressed bytes. It records "DT" as the
            // original block type, zip type 0, a zero parameter, then the original and compressed
            // lengths.
            Put(w, 1200, "##DZ", 0u, 48L + zipped.Length, 0L, "DT", (byte)0, (byte)0, 0u, record.Length, zipped.Length, zipped.ToArray());
        }
        using (MDFReader mdf = MDFReader.open(file, null))
        {
            ICNBLOCK speed = mdf.OpenChannels.Find(c => c.Name == "speed");
            Assert.True(mdf.getRawData(0, 1, speed, out IList<RawDataRecord> raw, out _));
            Assert.Equal(Times, new[] { raw[0].Timestamp, raw[1].Timestamp, raw[2].Timestamp });
            // The second record's raw 200 gives 10 + 0.5 * 200 = 110.
            Assert.Equal(110.0, MDFReader.getValue(speed, raw[1].Data, ValueObjectFormat.PhyValues));
        }
    }

    [Fact]
    public void DamagedMdfHeaderIsRefused()
    {
        string file = MakeMdf3();
        byte[] bytes = File.ReadAllBytes(file);
        // Overwrites the first three bytes of the file identifier, so opening must fail.
        Encoding.ASCII.GetBytes("XYZ").CopyTo(bytes, 0);
        File.WriteAllBytes(file, bytes);
        Assert.Throws<InvalidDataException>(() => MDFReader.open(file, null));
    }

    // An A2L file with a MEASUREMENT and a CHARACTERISTIC on a linear conversion (phys = 0.5 raw + 10).
    static string MakeA2l(string measurementLine)
    {
        // measurementLine becomes the file's eighth line, after the RECORD_LAYOUT and before the
        // CHARACTERISTIC. Some tests pass another block instead of a measurement.
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".a2l");
        File.WriteAllText(file, string.Join("\n",
            "ASAP2_VERSION 1 60",
            "/begin PROJECT Engine \"Test project\"",
            "  /begin MODULE ECU \"Engine ECU\"",
            "    /begin MOD_PAR \"\" /end MOD_PAR",
            "    /begin MOD_COMMON \"\" BYTE_ORDER MSB_LAST ALIGNMENT_BYTE 1 ALIGNMENT_WORD 2 /end MOD_COMMON",
            "    /begin COMPU_METHOD CM_RPM \"\" LINEAR \"%6.1\" \"rpm\" COEFFS_LINEAR 0.5 10 /end COMPU_METHOD",
            "    /begin RECORD_LAYOUT RL_UWORD FNC_VALUES 1 UWORD COLUMN_DIR DIRECT /end RECORD_LAYOUT",
            measurementLine,
            "    /begin CHARACTERISTIC IdleTarget \"Idle speed target\" VALUE 0x8000 RL_UWORD 0 CM_RPM 500 1500 /end CHARACTERISTIC",
            "  /end MODULE",
            "/end PROJECT"));
        return file;
    }

    [Fact]
    public void A2lMeasurementAndCharacteristicAreParsed()
    {
        string file = MakeA2l("    /begin MEASUREMENT EngineSpeed \"Engine speed\" UWORD CM_RPM 0 0 0 8000 ECU_ADDRESS 0x4000 /end MEASUREMENT");
        var messages = new List<string>();
        using (var parser = new A2LParser())
        {
            parser.ParserMessage += (s, e) => messages.Add(e.ToString());
            // The collected parser messages are shown if parsing fails.
            Assert.True(parser.parse(file), string.Join("\n", messages));
            Assert.Equal(0, parser.CountErrors);

            A2LMEASUREMENT speed = parser.Project.MeasDict["EngineSpeed"];
            Assert.Equal(DATA_TYPE.UWORD, speed.DataType);
            Assert.Equal(0x4000u, speed.Address);
            // 0.5 * 100 + 10 = 60, and back: (60 - 10) / 0.5 = 100.
            Assert.Equal(60.0, speed.RefCompuMethod.ToPhysical(100), 6);
            Assert.Equal(100.0, speed.RefCompuMethod.ToRaw(DATA_TYPE.UWORD, 60), 6);

            A2LRECORD_LAYOUT_REF idle = parser.Project.CharDict["IdleTarget"];
            Assert.IsType<A2LCHARACTERISTIC>(idle);
            Assert.Equal(0x8000u, idle.Address);
            // Two bytes, from the single UWORD value of RL_UWORD.
            Assert.Equal(2, idle.getSize());
            Assert.Equal(1500.0, idle.UpperLimit);
            Assert.Equal("rpm", idle.RefCompuMethod.Unit);
        }
    }

    [Fact]
    public void A2lSyntaxErrorIsReportedWithItsLine()
    {
        // Line 8 has a word where the resolution (a number) belongs.
        string file = MakeA2l("    /begin MEASUREMENT EngineSpeed \"Engine speed\" UWORD CM_RPM zero 0 0 8000 /end MEASUREMENT");
        var errors = new List<ParserEventArgs>();
        using (var parser = new A2LParser())
        {
            // Only error messages are kept, so warnings do not change the count.
            parser.ParserMessage += (s, e) => { if (e.Type == bravelia.Helpers.MessageType.Error) errors.Add(e); };
            parser.parse(file);
            Assert.Equal(1, parser.CountErrors);
            Assert.Equal("EngineSpeed", errors[0].Node.Name);
            // StartLine counts from zero, so 7 plus 1 matches the eighth line of the file.
            Assert.Equal(8, errors[0].Node.StartLine + 1);
        }
    }

    [Fact]
    public void A2lFormulaConversionIsCompiledWithItsSystemConstant()
    {
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".a2l");
        // Gain is a system constant of 2.5. The formula and its inverse use it through $(Gain).
        File.WriteAllText(file, string.Join("\n",
            "/begin PROJECT P \"\" /begin MODULE M \"\"",
            "  /begin MOD_PAR \"\" SYSTEM_CONSTANT \"Gain\" \"2.5\" /end MOD_PAR",
            "  /begin COMPU_METHOD CMF \"\" FORM \"%6.2\" \"V\"",
            "    /begin FORMULA \"sqrt(X1)*$(Gain)\" FORMULA_INV \"X1*X1/($(Gain)*$(Gain))\" /end FORMULA",
            "  /end COMPU_METHOD",
            "  /begin MEASUREMENT M1 \"\" UWORD CMF 0 0 0 100 ECU_ADDRESS 0x100 /end MEASUREMENT",
            "/end MODULE /end PROJECT"));
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            Assert.Equal(0, parser.CountErrors);
            A2LCOMPU_METHOD form = parser.Project.MeasDict["M1"].RefCompuMethod;
            // sqrt(16) * 2.5 = 10, and the inverse gives 10 * 10 / (2.5 * 2.5) = 16.
            Assert.Equal(10.0, form.ToPhysical(16), 6);
            Assert.Equal(16.0, form.ToRaw(DATA_TYPE.UWORD, 10), 6);
        }
    }

    // The second conversion's formula is the first one's inverse, and its own inverse is written
    // differently, so it must be compiled on its own.
    [Fact]
    public void A2lFormulaThatIsAnotherFormulasInverseKeepsItsOwnInverse()
    {
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".a2l");
        File.WriteAllText(file, string.Join("\n",
            "/begin PROJECT P \"\" /begin MODULE M \"\" /begin MOD_PAR \"\" /end MOD_PAR",
            "  /begin COMPU_METHOD CMA \"\" FORM \"%6.2\" \"V\" /begin FORMULA \"X1*2\" FORMULA_INV \"X1/2\" /end FORMULA /end COMPU_METHOD",
            "  /begin COMPU_METHOD CMB \"\" FORM \"%6.2\" \"V\" /begin FORMULA \"X1/2\" FORMULA_INV \"2*X1\" /end FORMULA /end COMPU_METHOD",
            "  /begin MEASUREMENT M1 \"\" UWORD CMA 0 0 0 100 ECU_ADDRESS 0x100 /end MEASUREMENT",
            "  /begin MEASUREMENT M2 \"\" UWORD CMB 0 0 0 100 ECU_ADDRESS 0x102 /end MEASUREMENT",
            "/end MODULE /end PROJECT"));
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            A2LCOMPU_METHOD half = parser.Project.MeasDict["M2"].RefCompuMethod;
            // CMB gives 16 / 2 = 8, and its own inverse 2 * 8 = 16.
            Assert.Equal(8.0, half.ToPhysical(16), 6);
            Assert.Equal(16.0, half.ToRaw(DATA_TYPE.UWORD, 8), 6);
        }
    }

    // A conversion table value that a float cannot hold exactly, one tenth, gives its raw key back from its text.
    [Fact]
    public void A2lConversionTableGivesTheRawKeyOfAValueText()
    {
        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".a2l");
        // A two-entry table with no interpolation: raw 1 maps to 0.1 and raw 2 to 0.2.
        File.WriteAllText(file, string.Join("\n",
            "/begin PROJECT P \"\" /begin MODULE M \"\" /begin MOD_PAR \"\" /end MOD_PAR",
            "  /begin COMPU_TAB CT \"\" TAB_NOINTP 2 1 0.1 2 0.2 /end COMPU_TAB",
            "/end MODULE /end PROJECT"));
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            // The text "0.1" finds raw key 1 even though 0.1 is not held exactly.
            Assert.Equal(1.0, parser.Project.CompTabDict["CT"].ToRaw("0.1"));
        }
    }

    // A measurement's XCP preset events: read from its IF_DATA, and added to one that has none.
    [Fact]
    public void A2lXcpPresetDaqEventsAreReadAndAdded()
    {
        // EngineSpeed has a fixed event list with event 2; Lambda has no IF_DATA.
        string file = MakeA2l(string.Join("\n",
            "    /begin MEASUREMENT EngineSpeed \"\" UWORD CM_RPM 0 0 0 8000 ECU_ADDRESS 0x4000",
            "      /begin IF_DATA XCP /begin DAQ_EVENT FIXED_EVENT_LIST EVENT 2 /end DAQ_EVENT /end IF_DATA",
            "    /end MEASUREMENT",
            "    /begin MEASUREMENT Lambda \"\" UWORD CM_RPM 0 0 0 8000 ECU_ADDRESS 0x4002 /end MEASUREMENT"));
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            Assert.Equal(2, parser.Project.MeasDict["EngineSpeed"].GetPresetDAQEvent(DAQEventType.XCP));
            A2LMEASUREMENT lambda = parser.Project.MeasDict["Lambda"];
            lambda.AddPresetDAQEvent(DAQEventType.XCP, 5);
            // The second call also passes 0, and 3 comes before 5 in the result.
            lambda.AddPresetDAQEvent(DAQEventType.XCP, 3, 0);
            Assert.Equal(new ushort[] { 3, 5 }, lambda.GetPresetDAQEvents(DAQEventType.XCP));
            Assert.Equal("Lambda", lambda.Name);
        }
    }

    // XCP on USB: a DAQ list's fixed IN and OUT endpoints with their numbers.
    [Fact]
    public void A2lXcpUsbDaqListEndpointKeepsItsNumber()
    {
        // An XCP-on-USB IF_DATA takes the measurement's place, with endpoints for DAQ lists 0 and
        // 1.
        string file = MakeA2l(string.Join("\n",
            "    /begin IF_DATA XCP /begin XCP_ON_USB 0x0100 0x1234 0x5678 1 HEADER_LEN_BYTE",
            "      /begin DAQ_LIST_USB_ENDPOINT 0 FIXED_IN 0x81 /end DAQ_LIST_USB_ENDPOINT",
            "      /begin DAQ_LIST_USB_ENDPOINT 1 FIXED_OUT 0x02 /end DAQ_LIST_USB_ENDPOINT",
            "    /end XCP_ON_USB /end IF_DATA"));
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            var endpoints = parser.Project.getNodeList<bravelia.ASAP2.XCP.A2LXCP_DAQ_LIST_USB_ENDPOINT>(true);
            Assert.Equal(new byte[] { 0x81, 0x02 }, new[] { endpoints[0].EPNo, endpoints[1].EPNo });
            Assert.Equal(new[] { bravelia.ASAP2.XCP.XCP_ENDPOINT.IN, bravelia.ASAP2.XCP.XCP_ENDPOINT.OUT }, new[] { endpoints[0].EPType, endpoints[1].EPType });
        }
    }

    // A record layout's own ALIGNMENT keyword wins over the module's MOD_COMMON alignment.
    [Fact]
    public void A2lRecordLayoutAlignmentOverridesTheModuleAlignment()
    {
        // The packed layout takes line eight. RL_UWORD keeps the module's ALIGNMENT_WORD 2, while
        // RL_PACKED sets its own 1.
        string file = MakeA2l("    /begin RECORD_LAYOUT RL_PACKED ALIGNMENT_WORD 1 FNC_VALUES 1 UWORD COLUMN_DIR DIRECT /end RECORD_LAYOUT");
        using (var parser = new A2LParser())
        {
            Assert.True(parser.parse(file));
            Assert.Equal(2, parser.Project.RecLayDict["RL_UWORD"].GetAlignment(DATA_TYPE.UWORD));
            Assert.Equal(1, parser.Project.RecLayDict["RL_PACKED"].GetAlignment(DATA_TYPE.UWORD));
        }
    }

    // MDF 4 with two channel groups in one data group told apart by a 1-byte record id (unsorted),
    // the records zipped in a DZ block.
    [Fact]
    public void UnsortedZippedMdf4LogIsSplitByRecordId()
    {
        // Unsorted records: a 1-byte id, then the group's own bytes. Group 1 has time and uint16
        // speed (10 bytes), group 2 time and int8 temp (9 bytes).
        var records = new MemoryStream();
        var r = new BinaryWriter(records);
        r.Write((byte)1); r.Write(0.0); r.Write((ushort)100);
        r.Write((byte)2); r.Write(0.05); r.Write((sbyte)-5);
        r.Write((byte)1); r.Write(0.1); r.Write((ushort)200);
        r.Write((byte)2); r.Write(0.15); r.Write((sbyte)7);
        // The four records zipped as one stream behind a two-byte zlib header.
        var zipped = new MemoryStream();
        zipped.WriteByte(0x78); zipped.WriteByte(0x9C);
        using (var deflate = new System.IO.Compression.DeflateStream(zipped, System.IO.Compression.CompressionMode.Compress, true))
            deflate.Write(records.ToArray(), 0, (int)records.Length);

        string file = Path.Combine(Path.GetTempPath(), "bravelia_" + Guid.NewGuid().ToString("N") + ".mf4");
        using (var w = new BinaryWriter(File.Create(file)))
        {
            Put(w, 0, "MDF     ", "4.10    ", "TEST    ", 0u, (ushort)410, new byte[34]);
            Put(w, 64, "##HD", 0u, 104L, 6L, 168L, 0L, 0L, 0L, 0L, 0L, 0UL, (short)0, (short)0, (byte)0, (byte)0, (byte)0, (byte)0, 0.0, 0.0);
            // Record id size 1 makes the data group unsorted; its data sits in the zipped block at
            // 1500.
            Put(w, 168, "##DG", 0u, 64L, 4L, 0L, 232L, 1500L, 0L, (byte)1, new byte[7]);
            // Group 1: next group at 1000, record id 1, 2 cycles, 10 data bytes not counting the
            // id byte.
            Put(w, 232, "##CG", 0u, 104L, 6L, 1000L, 336L, 0L, 0L, 0L, 0L, 1UL, 2UL, (ushort)0, (ushort)0, 0u, 10u, 0u);
            Put(w, 336, "##CN", 0u, 160L, 8L, 496L, 0L, 800L, 0L, 0L, 0L, 0L, 0L, (byte)2, (byte)1, (byte)4, (byte)0, 0u, 64u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            Put(w, 496, "##CN", 0u, 160L, 8L, 0L, 0L, 832L, 0L, 0L, 0L, 0L, 0L, (byte)0, (byte)0, (byte)0, (byte)0, 8u, 16u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            // Group 2: record id 2, 2 cycles, 9 data bytes, first channel at 1104.
            Put(w, 1000, "##CG", 0u, 104L, 6L, 0L, 1104L, 0L, 0L, 0L, 0L, 2UL, 2UL, (ushort)0, (ushort)0, 0u, 9u, 0u);
            // Group 2's time channel reuses the "time" text block at 800.
            Put(w, 1104, "##CN", 0u, 160L, 8L, 1264L, 0L, 800L, 0L, 0L, 0L, 0L, 0L, (byte)2, (byte)1, (byte)4, (byte)0, 0u, 64u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            // Temp: data type 2, signed little-endian, 8 bits at byte 8, with no conversion, so
            // its physical value is the raw value.
            Put(w, 1264, "##CN", 0u, 160L, 8L, 0L, 0L, 864L, 0L, 0L, 0L, 0L, 0L, (byte)0, (byte)0, (byte)2, (byte)0, 8u, 8u, 0u, 0u, (byte)0, (byte)0, (ushort)0, new byte[48]);
            Put(w, 800, "##TX", 0u, 32L, 0L, Text("time", 8));
            Put(w, 832, "##TX", 0u, 32L, 0L, Text("speed", 8));
            Put(w, 864, "##TX", 0u, 32L, 0L, Text("temp", 8));
            // One zipped block holding both groups' records in the order written above.
            Put(w, 1500, "##DZ", 0u, 48L + zipped.Length, 0L, "DT", (byte)0, (byte)0, 0u, records.Length, zipped.Length, zipped.ToArray());
        }
        using (MDFReader mdf = MDFReader.open(file, null))
        {
            ICNBLOCK temp = mdf.OpenChannels.Find(c => c.Name == "temp");
            Assert.True(mdf.getRawData(0, 1, temp, out IList<RawDataRecord> raw, out _));
            // Only the records with id 2 are temp's: times 0.05 and 0.15, values -5 and 7.
            Assert.Equal(new[] { 0.05, 0.15 }, new[] { raw[0].Timestamp, raw[1].Timestamp });
            Assert.Equal(new[] { -5.0, 7.0 }, new[] { MDFReader.getValue(temp, raw[0].Data, ValueObjectFormat.PhyValues), MDFReader.getValue(temp, raw[1].Data, ValueObjectFormat.PhyValues) });
            // Spans 0.0 to 0.15, the last timestamp across both groups.
            Assert.Equal(0.15, mdf.getLength(), 6);
        }
    }
}
