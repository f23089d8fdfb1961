/*
 * Reads a text block at an absolute offset and puts the reader back where it was, so callers can
 * follow links in the middle of a read.
 */
using System;
using CalneZa;

namespace ElneTix
{
    /// <summary>
    /// MDF 3 text block (TX): a zero-terminated text in the file's code page.
    /// </summary>
    public class TXBLOCK3
    {
        public string Text { get; private set; } = "";

        public bool Read(System.IO.BinaryReader br, long pointer, int codePageNumber, ref MDFReader34.MDFReadError error)
        {
            try
            {
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;
                br.ReadBytes(2);   // "TX"
                ushort bytelength = br.ReadUInt16();
                // The block size counts the four bytes of ID and size, hence the minus 4.
                Text = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(bytelength - 4)).clean0();
                br.BaseStream.Position = startposition;
            }
            catch (Exception e)
            {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }
            // Returns false when the read failed or when error was already set on entry.
            return error == MDFReader34.MDFReadError.ok;
        }
    }
}
