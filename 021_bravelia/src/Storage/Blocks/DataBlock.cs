/*
 * Wraps a block that is either read from a stream at an offset or built from a string, and exposes
 * its Data as UTF-8 text.
 */
using bravelia.MDF.V4;
using Storage.Blocks.Helpers;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

namespace Storage.Blocks
{
    internal sealed class DataBlock : RDSDBLOCKV4
    {
        /// <summary>
        /// Both constructors only forward to the base class, and this type adds no state of its
        /// own.
        /// </summary>
        internal DataBlock(BinaryReader reader, long offset) : base(reader, offset)
        {
        }

        internal DataBlock(string text, bool flag = false) : base(text, flag)
        {
        }

        [SpecialName]
        public string DecodedText()
        {
            return TextConversion.ToText(Data, Encoding.UTF8);
        }
    }
}
