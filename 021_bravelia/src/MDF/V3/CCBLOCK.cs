/*
 * Reads an MDF 3 conversion block and turns stored values into physical ones. The constructor
 * reads the fields in file order. It then fills the parameter array, the raw-to-physical table or
 * the formula text, chosen by the formula id; ConversionType and toPhysical later switch on that
 * same id. A second part sizes a text block for writing from its encoded byte count.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using bravelia.Helpers;

namespace bravelia.MDF.V3
{
    /// <summary>
    /// Conversion block of an MDF 3 file: the physical range, the unit and the formula from the
    /// stored value to the physical one.
    /// </summary>
    public sealed class CCBLOCK : BLOCKBASE, ICCBLOCK
    {
        private readonly ushort formulaId;
        private readonly double[] parameters = new double[0];
        private readonly SortedList<double, double> table = new SortedList<double, double>();

        internal CCBLOCK(BinaryReader br)
        {
            readData(br);
            // Min and Max are read even when the range flag is zero, which keeps the reader
            // aligned; they then both become NaN.
            bool rangeValid = br.ReadUInt16() != 0;
            Min = br.ReadDouble();
            Max = br.ReadDouble();
            if (!rangeValid) Min = Max = double.NaN;
            Unit = Tools.MyString(br.ReadBytes(20));
            formulaId = br.ReadUInt16();
            int size = br.ReadUInt16();
            // Other ids read nothing past the size field here, so parameters stays empty and table
            // stays empty.
            switch (formulaId)
            {
                case 0: case 6: case 7: case 8: case 9:
                    parameters = new double[size];
                    for (int i = 0; i < size; i++) parameters[i] = br.ReadDouble();
                    break;
                case 1: case 2:
                    for (int i = 0; i < size; i++)
                    {
                        double raw = br.ReadDouble();
                        // Pairs are kept sorted by raw value; a repeated raw value keeps only the
                        // last physical value read.
                        table[raw] = br.ReadDouble();
                    }
                    break;
                case 10:
                    Formula = Tools.MyString(br.ReadBytes(256));
                    break;
            }
        }

        [Category("Data")] public string Unit { get; }
        [Category("Data")] public string Formula { get; } = string.Empty;
        [Category("Data.Limit")] public double Min { get; }
        [Category("Data.Limit")] public double Max { get; }
        public override string Name => ConversionType.ToString();

        [Category("Data")]
        public ConversionType ConversionType
        {
            get
            {
                switch (formulaId)
                {
                    case 0: return ConversionType.ParametricLinear;
                    case 1: return ConversionType.TabInt;
                    case 2: return ConversionType.Tab;
                    case 9: return ConversionType.Rational;
                    case 10: return ConversionType.TextFormula;
                    case 11: return ConversionType.TextTable;
                    case 12: return ConversionType.TextRange;
                    case 6: case 7: case 8: return ConversionType.Algebraic;
                    default: return ConversionType.None;
                }
            }
        }

        /// <summary>
        /// Nothing to recalculate: toPhysical uses the parameters as they were read.
        /// </summary>
        void ICCBLOCK.recalcCoeffs() { }

        /// <summary>
        /// Stored value to physical value (useInversed: back); text conversions keep the value.
        /// </summary>
        public double toPhysical(double x, bool useInversed = false)
        {
            double[] p = parameters;
            switch (formulaId)
            {
                // Each guard sends a block with too few parameters to the default, which returns x
                // unchanged. Example: p = {1, 2} and x = 3 give 7, and the inverse of 7 gives 3.
                case 0 when p.Length >= 2:
                    return useInversed ? (x - p[0]) / p[1] : p[0] + p[1] * x;
                case 1 when table.Count > 0:
                case 2 when table.Count > 0:
                    // Linear search for the first key not below x; x below every key gives the
                    // first value, and x above every key gives the last.
                    int i = 0;
                    while (i < table.Count && table.Keys[i] < x) i++;
                    if (i == 0) return table.Values[0];
                    if (i == table.Count) return table.Values[i - 1];
                    // Id 2 takes the value of the nearer key, and a tie goes to the upper key; an
                    // exact key match lands here too. Example: keys 0 and 10 map to 0 and 100, and
                    // x = 4 gives 0 for id 2 but 40 by interpolation for id 1.
                    if (formulaId == 2 || table.Keys[i] == x)
                        return x - table.Keys[i - 1] < table.Keys[i] - x ? table.Values[i - 1] : table.Values[i];
                    return table.Values[i - 1] + (x - table.Keys[i - 1]) * (table.Values[i] - table.Values[i - 1]) / (table.Keys[i] - table.Keys[i - 1]);
                case 6 when p.Length >= 6:
                    return (p[1] - p[3] * (x - p[4] - p[5])) / (p[2] * (x - p[4] - p[5]) - p[0]);
                case 7 when p.Length >= 7:
                    // p[3] == 0 selects the first form.
                    return p[3] == 0 ? Math.Log(((x - p[6]) * p[5] - p[2]) / p[0]) / p[1] : Math.Log((p[2] / (x - p[6]) - p[5]) / p[3]) / p[4];
                case 8 when p.Length >= 7:
                    return p[3] == 0 ? Math.Exp(((x - p[6]) * p[5] - p[2]) / p[0]) / p[1] : Math.Exp((p[2] / (x - p[6]) - p[5]) / p[3]) / p[4];
                case 9 when p.Length >= 6:
                    return (p[0] * x * x + p[1] * x + p[2]) / (p[3] * x * x + p[4] * x + p[5]);
                default:
                    return x;
            }
        }
    }

    public sealed partial class TXBLOCK
    {
        /// <summary>
        /// A text block to write: the header, the text and a closing NUL.
        /// </summary>
        public TXBLOCK(string text) : base("TX", 4 + Encoding.Default.GetByteCount(text ?? string.Empty) + 1)
        {
            // A null text is stored as empty, matching the size given to base: four header bytes,
            // the Encoding.Default byte count, and one NUL.
            _text = text ?? string.Empty;
        }
    }
}
