/*
 * Helpers for the MDF wrapper that turn byte fields into strings and back, order channels with
 * masters first, and read conversion coefficient arrays from a binary stream. readConversion reads
 * the raw doubles and hands them to ApplyConversion, which may return one of the shared static
 * arrays, so callers must not modify a returned array.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using bravelia.MDF;

namespace MdfHelpers
{
    /// <summary>
    /// Package fuer Hilfsfunktionen, nicht für außen nutzbar
    /// </summary>
	internal static class MdfUtil
    {
        /// <summary>
        /// Set once in the static constructor to midnight 1 January 1970, with unspecified
        /// DateTimeKind.
        /// </summary>
        internal static DateTime UnixEpoch;
        /// <summary>
        /// Identity coefficients (offset 0, factor 1); returned as a shared instance whenever read
        /// values match exactly.
        /// </summary>
        internal static readonly double[] ConversionParametricLinearValues;
        internal static readonly double[] ConversionRationalValues;

        static MdfUtil() // static constructor
        {
            UnixEpoch = new DateTime(1970, 1, 1);
            ConversionParametricLinearValues = new[] { 0.0, 1.0 };
            ConversionRationalValues = new[] { 0.0, 1.0, 0.0, 0.0, 0.0, 1.0 };
        }

        internal static string BytesToString(ref byte[] a)
        {
            return GetString(ref a, Encoding.Default);
        }

        internal static string GetString(ref byte[] a, Encoding encoding)
        {
            // Trimming with a one-element char array strips NUL characters at both ends; a null
            // array gives an empty string.
            return a != null ? encoding.GetString(a).Trim(new char[1]) : string.Empty;
        }

        /// <summary>
        /// With set_0 at most size-1 characters are copied, so the last byte stays zero: size 4 and
        /// "ABCDE" gives "ABC" then 0.
        /// </summary>
        internal static void StringToFixedBytes(out byte[] a, int size, string value, bool set_0 = true)
        {
            a = new byte[size];
            if (!string.IsNullOrEmpty(value))
                Buffer.BlockCopy(Encoding.Default.GetBytes(value), 0, a, 0, Math.Min(value.Length, set_0 ? size - 1 : size));
        }

        internal static int CompareChannels(ICNBLOCK x, ICNBLOCK y)
        {
            if (x == y)
                return 0;

            // always order master channel at begining
            if (x.ChannelType == ChannelType.Master || x.ChannelType == ChannelType.VirtualMaster)
                return -1;
            // Reached only when x is not a master, so a master y sorts before x.
            if (y.ChannelType == ChannelType.Master || y.ChannelType == ChannelType.VirtualMaster)
                return 1;

            return (x.Name.CompareTo(y.Name));
        }

        /// <summary>
        /// Reads numParams doubles in stream order, advancing the reader by 8 bytes each.
        /// </summary>
        internal static double[] readConversion(BinaryReader reader, int numParams, ConversionType conv)
        {
            double[] cc = new double[numParams];
            for (int i = 0; i < numParams; i++)
                cc[i] = reader.ReadDouble();

            return ApplyConversion(cc, conv); ;
        }

        internal static double[] ApplyConversion(double[] cc, ConversionType conv)
        {
            switch (conv)
            {
                case ConversionType.ParametricLinear: // don't provide copies (GC)
                    if (cc.SequenceEqual(ConversionParametricLinearValues))
                        return ConversionParametricLinearValues;
                    break;

                case ConversionType.Rational:
                    if (cc.SequenceEqual(ConversionRationalValues))
                        return ConversionRationalValues;

                    // The input is copied so that the caller's array is not changed by the
                    // in-place inversion below.
                    var copy_c = cc;
                    cc = new double[cc.Length];
                    Buffer.BlockCopy(copy_c, 0, cc, 0, Buffer.ByteLength(copy_c));
                    
                    // Zero entries stay zero; index 2 is negated and every other entry inverted,
                    // so {2,4,5,0,0,1} becomes {0.5,0.25,-5,0,0,1}.
                    for (int i = 0; i < cc.Length; i++)
                    {
                        if (cc[i] == 0)
                            continue;
                        switch (i)
                        {
                            case 2:
                                cc[i] = -cc[i]; // Vorzeihenänderung c
                                break;
                            default:
                                cc[i] = 1.0 / cc[i]; // kehrwert bilden
                                break;
                        }
                    }
                    break;
            }
            return cc;
        }
    }
}
