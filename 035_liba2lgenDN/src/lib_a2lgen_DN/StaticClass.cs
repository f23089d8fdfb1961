using System;

namespace lib_a2lgen_DN
{
    /// <summary>
    /// Constants and helpers shared by the A2L writers and the device table loaders.
    /// </summary>
    internal static class StaticClass
    {
        /// <summary>
        /// End of an A2L line (the file is written for Windows tools). The writers and the error
        /// log use it under these five names.
        /// </summary>
        internal const string NewLine = "\r\n";
        internal const string strLineEnd = NewLine;
        internal const string LineEnding = NewLine;
        internal const string ErrorLineEnd = NewLine;
        internal const string LongSep = NewLine;

        /// <summary>
        /// A C identifier, with array indices and structure members, e.g. "engine.map[3]".
        /// </summary>
        internal const string AnsiCrule = @"^[A-Za-z_][A-Za-z0-9_]*(\[[0-9]+\])*(\.[A-Za-z_][A-Za-z0-9_]*(\[[0-9]+\])*)*$";

        /// <summary>
        /// An ASAP2 identifier, the only text a DISPLAY_IDENTIFIER may hold.
        /// </summary>
        internal const string IdentifierPattern = @"^[A-Za-z_][A-Za-z0-9_.\[\]]*$";

        /// <summary>
        /// Raw range of an integer of size bytes: 1 unsigned gives 0..255, 2 signed -32768..32767.
        /// </summary>
        internal static void GetValueRange(int size, bool signedFlag, out double min, out double max)
        {
            double span = Math.Pow(2, 8 * size);
            min = signedFlag ? -span / 2 : 0;
            max = signedFlag ? span / 2 - 1 : span - 1;
        }

        /// <summary>
        /// Lower or upper physical limit of an integer of size bytes under the device scaling
        /// physical = (raw * ratio + offset) / (raw * shift + factor), i.e. (raw*G1 + O1) / (raw*G2 + O2).
        /// </summary>
        internal static double CalculateLimit(int size, bool signedFlag, bool lower, double ratio, double offset, double shift, double factor)
        {
            GetValueRange(size, signedFlag, out double min, out double max);
            double a = (min * ratio + offset) / (min * shift + factor);
            double b = (max * ratio + offset) / (max * shift + factor);
            return lower ? Math.Min(a, b) : Math.Max(a, b);
        }
    }
}
