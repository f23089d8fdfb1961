/*
 * Works out every block's file offset before writing, since each MDF 3 block links to others by
 * absolute position. The blocks go out in this order: identification, header, comment text,
 * trigger block, data group, channel group, then a channel and conversion block pair for time and
 * for each channel, then the channels' long-name texts and finally the records. Write emits them
 * in exactly that order, so each computed offset matches where its block lands. Errors are logged,
 * added to warnmessages, and make the result false.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using CalneZa;

namespace ElneTix
{
    /// <summary>
    /// Writes a part as an MDF 3.30 file that MDFReader34 reads back: one data group whose records
    /// hold the common time (master channel) and one 8-byte float per channel (NaN where a sample
    /// has no value); the session header becomes the file comment and each band a trigger event
    /// (its start as trigger time, its length as post-trigger time). The header's start counts from
    /// 1970 (its time stamp is unsigned nanoseconds since then): a part with no start date, such as
    /// an oscilloscope record (DateTime.MinValue), starts at 01:01:1970.
    /// </summary>
    public class MDFWriter
    {
        private readonly string fileName, comment;
        private readonly DateTime start;
        private readonly int utcOffsetMinutes;
        private readonly DataTable channels;
        private readonly List<BandClass> bands;

        public MDFWriter(string targetfile, string header, double duration, DateTime startTime, int utcTimeOffsetInMinutes, DataTable channelTable,
            MemoryBasedChannel[] timeChannels, MemoryBasedChannel[] yChannels, List<BandClass> bandList)
        {
            // Dates before 1970 are moved to 1970 because the header's time stamp is an unsigned
            // count from then.
            fileName = targetfile; comment = header ?? ""; start = startTime < new DateTime(1970, 1, 1) ? new DateTime(1970, 1, 1) : startTime; utcOffsetMinutes = utcTimeOffsetInMinutes;
            channels = channelTable; bands = bandList;
        }

        public bool Write(ref List<string> warnings, ref List<string> warnmessages, double[] times, double[,] values)
        {
            try
            {
                // count comes from the first dimension of values (channels) and records from
                // times. values needs at least records columns; otherwise the index error ends in
                // false through the catch.
                int count = values.GetLength(0), records = times.Length;
                var enc = Encoding.GetEncoding(1252);
                using (var w = new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.Write), enc))
                {
                    // Writes s as exactly n bytes, cut or padded with zeros, for the fixed-width
                    // string fields.
                    Action<string, int> text = (s, n) => { byte[] b = new byte[n]; enc.GetBytes(s ?? "", 0, Math.Min((s ?? "").Length, n), b, 0); w.Write(b); };
                    // identification block
                    text("MDF     ", 8); text("3.30    ", 8); text("WelneRex", 8);
                    w.Write((ushort)0); w.Write((ushort)0); w.Write((ushort)330); w.Write((ushort)1252); w.Write(new byte[32]);
                    // Worked example with two channels, one band and the comment "ab": hd is 64
                    // after the identification block, tx 272, tr 279 (three comment bytes with the
                    // terminator), dg 313, cg 341, cn 371, and texts 371 + 274 × 3 = 1193.
                    long hd = w.BaseStream.Position, tx = hd + 208;
                    byte[] commentBytes = enc.GetBytes(comment + "\0");
                    long tr = tx + 4 + commentBytes.Length, dg = tr + 10 + 24 * bands.Count, cg = dg + 28, cn = cg + 30;
                    const int cnSize = 228, ccSize = 46;
                    // Time and each channel take one channel block followed directly by its
                    // conversion block, 274 bytes a pair.
                    long texts = cn + (cnSize + ccSize) * (count + 1);
                    // header block
                    w.Write(Encoding.ASCII.GetBytes("HD")); w.Write((ushort)208); w.Write((uint)dg); w.Write((uint)tx); w.Write(0u); w.Write((ushort)1);
                    text(start.ToString("dd:MM:yyyy", System.Globalization.CultureInfo.InvariantCulture), 10); text(start.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), 8);
                    text(Environment.UserName, 32); text("", 32); text("", 32); text("", 32);
                    // Ticks are 100 ns, so multiplying by 100 gives nanoseconds; the offset in
                    // hours uses integer division, so 90 minutes writes 1.
                    w.Write((ulong)((start.Ticks - new DateTime(1970, 1, 1).Ticks) * 100)); w.Write((short)(utcOffsetMinutes / 60)); w.Write((ushort)0); text("Local PC Reference Time", 32);
                    w.Write(Encoding.ASCII.GetBytes("TX")); w.Write((ushort)(4 + commentBytes.Length)); w.Write(commentBytes);
                    // trigger block: the bands
                    w.Write(Encoding.ASCII.GetBytes("TR")); w.Write((ushort)(10 + 24 * bands.Count)); w.Write(0u); w.Write((ushort)bands.Count);
                    // Each band writes its StartValue as trigger time, 0 as pre-trigger and its
                    // length as post-trigger: a band from 2 to 5 gives 2, 0, 3.
                    foreach (BandClass band in bands) { w.Write(band.StartValue); w.Write(0.0); w.Write(band.EndValue - band.StartValue); }
                    long dt = texts;
                    var longNames = new List<byte[]>();
                    for (int i = 0; i < count; i++) longNames.Add(enc.GetBytes(Convert.ToString(channels.Rows[i]["Name"]) + "\0"));
                    // Records start after all the long-name text blocks, each 4 header bytes plus
                    // the name and its terminator.
                    foreach (byte[] b in longNames) dt += 4 + b.Length;
                    // data group and channel group
                    w.Write(Encoding.ASCII.GetBytes("DG")); w.Write((ushort)28); w.Write(0u); w.Write((uint)cg); w.Write((uint)(bands.Count > 0 ? tr : 0)); w.Write((uint)dt); w.Write((ushort)1); w.Write((ushort)0); w.Write(0u);
                    w.Write(Encoding.ASCII.GetBytes("CG")); w.Write((ushort)30); w.Write(0u); w.Write((uint)cn); w.Write(0u); w.Write((ushort)0); w.Write((ushort)(count + 1)); w.Write((ushort)(8 * (count + 1))); w.Write((uint)records); w.Write(0u);
                    long textPos = texts;
                    for (int i = 0; i <= count; i++)
                    {
                        long here = cn + (cnSize + ccSize) * i, next = i < count ? here + cnSize + ccSize : 0;
                        string name = i == 0 ? "time" : Convert.ToString(channels.Rows[i - 1]["Name"]);
                        w.Write(Encoding.ASCII.GetBytes("CN")); w.Write((ushort)cnSize); w.Write((uint)next); w.Write((uint)(here + cnSize)); w.Write(0u); w.Write(0u); w.Write(0u);
                        // Channel type 1 marks the time column as master; the name fills both the
                        // 32-byte short name and the 128-byte description.
                        w.Write((ushort)(i == 0 ? 1 : 0)); text(name, 32); text(name, 128);
                        // Bit offset 64 × i puts channel i at byte 8i of the record, 64 bits long,
                        // with data type 3 being MDF 3's 8-byte float.
                        w.Write((ushort)(64 * i)); w.Write((ushort)64); w.Write((ushort)3); w.Write((ushort)0); w.Write(0.0); w.Write(0.0); w.Write(0.0);
                        // The time channel has no long-name link; every other channel points at
                        // its text block, and those follow in the same channel order.
                        w.Write((uint)(i == 0 ? 0 : textPos)); w.Write(0u); w.Write((ushort)0);
                        if (i > 0) textPos += 4 + longNames[i - 1].Length;
                        w.Write(Encoding.ASCII.GetBytes("CC")); w.Write((ushort)ccSize); w.Write((ushort)0); w.Write(0.0); w.Write(0.0);
                        // Conversion type 65535 is the 1:1 conversion, so stored values are read
                        // back as they are.
                        text(i == 0 ? "s" : Convert.ToString(channels.Rows[i - 1]["Unit"]), 20); w.Write((ushort)65535); w.Write((ushort)0);
                    }
                    foreach (byte[] b in longNames) { w.Write(Encoding.ASCII.GetBytes("TX")); w.Write((ushort)(4 + b.Length)); w.Write(b); }
                    // data records
                    for (int r = 0; r < records; r++)
                    {
                        w.Write(times[r]);
                        // Each record holds the time and then every channel's value in table
                        // order, matching the bit offsets above.
                        for (int i = 0; i < count; i++) w.Write(values[i, r]);
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                warnmessages.Add(ex.Message);
                return false;
            }
        }
    }
}
