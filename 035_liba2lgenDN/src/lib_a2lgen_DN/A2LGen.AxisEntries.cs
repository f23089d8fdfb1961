/*
 * Writes ASAP2 (A2L) text blocks for axis entries and calibration curves into the shared output
 * builder. WriteCharacteristic writes a COMPU_METHOD and then a CHARACTERISTIC that refers to it
 * by name, reading scaling limits from scalingList and table names from tableNames.
 * WriteAsciiCharacteristic writes a string characteristic that names a fixed conversion and needs
 * no lookup. WriteAllEntries walks calibrationCurves and hands each curve to one of two curve
 * writers, chosen by its DataType and the selected flag. The one failure path, a missing scaling
 * id, adds to warnings and errorCount and truncates output back to where the entry began.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        private void WriteCharacteristic(AxisEntry var, bool refreshInfo)
        {
            // key only carries var.Suffix as the id for the scalingList lookups below.
            ScalingEntry key = default(ScalingEntry);
            string sTemp;
            string temp = "";
            // s is the indent prefix placed before every line this method emits.
            string s = ChangeIndent(0);
            // start is the builder length before this entry, so a failed scaling lookup can cut
            // output back to it and leave no partial block.
            int start = output.Length;
            // The conversion is named ReferenceName plus ".val.CONV", and the CHARACTERISTIC below
            // refers to the same name, so the two spellings must stay identical.
            output.Append(s).Append("/begin COMPU_METHOD ");
            output.Append(var.ReferenceName).Append(".val.CONV");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\"\"");
            output.Append(StaticClass.ErrorLineEnd);
            // A suffix listed in tableNames gets a verbal table conversion that refers to that
            // table by name; any other suffix gets a rational function whose coefficients come
            // from its scaling entry.
            if (tableNames.Contains(var.Suffix))
            {
                // sTemp is also written later as the CHARACTERISTIC FORMAT value, so both branches
                // must set it.
                sTemp = "\"%3.0\"";
                output.Append(s).Append("\t" + "TAB_VERB ").Append("\"" + "%3.0" + "\" \"\"" + StaticClass.ErrorLineEnd);
                output.Append(s).Append("\t" + "COMPU_TAB_REF ").Append(var.Suffix);
                output.Append(StaticClass.ErrorLineEnd);
                key.Id = var.Suffix;
                scalingList.ScalingsById.TryGetValue(key.Id, out ScalingEntry variablesOfTable);
                variablesOfTable.Min = 1;
                variablesOfTable.Max = 0;
                variablesOfTable.MinEdit = 0;
                variablesOfTable.MaxEdit = 1;
            }
            else
            {
                // Format is given the entry's Prefix, and its result is used both as the RAT_FUNC
                // display format here and as the FORMAT line further down.
                sTemp = Format(var.Prefix);
                output.Append(s).Append("\t" + "RAT_FUNC " + sTemp).Append(StaticClass.ErrorLineEnd);
                output.Append(s).Append("\t" + "\"" + var.Label + "\"").Append(StaticClass.ErrorLineEnd);
                // Six RAT_FUNC coefficients a to f follow in this order: 0, -MaxEdit, Max, 0,
                // MinEdit, -Min. For example MaxEdit 2, Max 10, MinEdit 1 and Min 3 give the
                // values 0, -2, 10, 0, 1, -3.
                output.Append(s).Append("\t" + "COEFFS");
                output.Append(StaticClass.ErrorLineEnd);
                // Coefficient a is always zero.
                output.Append(s).Append("\t" + "0");
                output.Append(StaticClass.ErrorLineEnd);
                key.Id = var.Suffix;
                // When the scaling id is missing, a warning is logged and the error count goes up.
                // The method then drops the partly written COMPU_METHOD block and returns, and no
                // CHARACTERISTIC block follows for this variable.
                if (!scalingList.ScalingsById.ContainsKey(key.Id))
                {
                    warnings.Append("Var_ScalingID" + " >" + var.Suffix + "< not found!!!" + " Variable name : " + var.ReferenceName + StaticClass.ErrorLineEnd);
                    errorCount++;
                    output.Length = start;
                    return;
                }
                scalingList.ScalingsById.TryGetValue(key.Id, out ScalingEntry variablesOfTable);
                // Coefficient b is MaxEdit with its sign flipped.
                output.Append(s).Append("\t").Append(FormatDouble(-1 * variablesOfTable.MaxEdit, 'f'));
                output.Append(StaticClass.ErrorLineEnd);
                output.Append(s).Append("\t").Append(FormatDouble(variablesOfTable.Max, 'f'));
                output.Append(StaticClass.ErrorLineEnd);
                // Coefficient d is always zero.
                output.Append(s).Append("\t" + "0");
                output.Append(StaticClass.ErrorLineEnd);
                output.Append(s).Append("\t").Append(FormatDouble(variablesOfTable.MinEdit, 'f'));
                output.Append(StaticClass.ErrorLineEnd);
                // Coefficient f is Min with its sign flipped; d and f are the last two values
                // before the block closes.
                output.Append(s).Append("\t").Append(FormatDouble(-1 * variablesOfTable.Min, 'f'));
                output.Append(StaticClass.ErrorLineEnd);
            }
            // Both branches reach this point unless the scaling id was missing, so every
            // CHARACTERISTIC written here follows its own COMPU_METHOD.
            output.Append(s).Append("/end COMPU_METHOD");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("/begin CHARACTERISTIC ");
            output.Append(var.ReferenceName);
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\"" + var.Note + "\"");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "VALUE");
            output.Append(StaticClass.ErrorLineEnd);
            // Priority is written as uppercase hex, so 255 becomes 0xFF. The same value is
            // repeated in DP_BLOB and in the CANAPE_EXT block.
            output.Append(s).Append("\t" + "0x").Append(var.Priority.ToString("X"));
            output.Append(StaticClass.ErrorLineEnd);
            // Selects the record layout name. IsRequired picks a float layout for Access 4 or 8
            // and leaves it empty for any other size. Otherwise IsEnabled picks signed or
            // unsigned, and Access 1, 2 or 4 adds Byte, Word or Long; any other size leaves the
            // bare name. For example IsRequired false, IsEnabled true and Access 2 give
            // ValueSignedWord.
            if (var.IsRequired)
            {
                switch (var.Access)
                {
                    case 4:
                        temp = "ValueFLOAT32_IEEE";
                        break;
                    case 8:
                        temp = "ValueFLOAT64_IEEE";
                        break;
                    default:
                        temp = "";
                        break;
                }
            }
            else
            {
                if (var.IsEnabled)
                {
                    temp = "ValueSigned";
                }
                else
                {
                    temp = "ValueUnsigned";
                }
                switch (var.Access)
                {
                    case 0x01:
                        temp = temp + "Byte";
                        break;
                    case 0x02:
                        temp = temp + "Word";
                        break;
                    case 0x04:
                        temp = temp + "Long";
                        break;
                }
            }
            // temp is written even when empty, which leaves a tab-only line in the block.
            output.Append(s).Append("\t" + temp);
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            // Links to the conversion written at the top of this method.
            output.Append(s).Append("\t").Append(var.ReferenceName).Append(".val.CONV");
            output.Append(StaticClass.ErrorLineEnd);
            // Increment and Tolerance are written as the plain limit pair, and Minimum and Maximum
            // follow as the extended limits.
            output.Append(s + "\t").Append(FormatDouble(var.Increment, 'f'));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t").Append(FormatDouble(var.Tolerance, 'f'));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "EXTENDED_LIMITS");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t").Append(FormatDouble(var.Minimum, 'f'));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t").Append(FormatDouble(var.Maximum, 'f'));
            output.Append(StaticClass.ErrorLineEnd);
            // The MAX_REFRESH line is written only when the caller asks for it; its values are
            // fixed.
            if (refreshInfo)
            {
                output.Append(s + "\t" + "MAX_REFRESH 3 250");
                output.Append(StaticClass.ErrorLineEnd);
            }
            output.Append(s).Append("\t" + "FORMAT ").Append(sTemp);
            output.Append(StaticClass.ErrorLineEnd);
            // DISPLAY_IDENTIFIER is written only when Symbol matches IdentifierPattern, ignoring
            // case; otherwise the line is left out.
            if (Regex.Match(var.Symbol, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(s).Append("\t" + "DISPLAY_IDENTIFIER ").Append(var.Symbol);
                output.Append(StaticClass.ErrorLineEnd);
            }
            output.Append(s).Append("\t" + "/begin IF_DATA ASAP1B_CCP");
            output.Append(StaticClass.ErrorLineEnd);
            // DP_BLOB uses address space 0x0, the hex Priority as address, and Access, formatted
            // by FormatPlain, as the size.
            output.Append(s).Append("\t" + "\t" + "DP_BLOB 0x0 0x").Append(var.Priority.ToString("X"));
            output.Append(" ").Append(FormatPlain(var.Access)).Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "/end IF_DATA");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "/begin IF_DATA CANAPE_EXT");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "100");
            output.Append(StaticClass.ErrorLineEnd);
            // The LINK_MAP name replaces brackets in ReferenceName, so "tab[3]" becomes "tab._3_".
            string strArray11 = var.ReferenceName;
            strArray11 = strArray11.Replace("[", "._");
            strArray11 = strArray11.Replace("]", "_");
            output.Append(s).Append("\t" + "\t" + "LINK_MAP " + strArray11);
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "0x").Append(var.Priority.ToString("X"));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "1");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t").Append(HexCode((int)var.Access, var.IsEnabled));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            // DISPLAY repeats the Increment and Tolerance limits written above, so the two places
            // stay consistent only if both use the same fields.
            output.Append(s).Append("\t" + "\t" + "DISPLAY 0 ").Append(FormatDouble(var.Increment, 'f')).Append(" ").Append(FormatDouble(var.Tolerance, 'f'));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("\t" + "/end IF_DATA");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s).Append("/end CHARACTERISTIC");
            output.Append(StaticClass.ErrorLineEnd);
        }
        /// <summary>
        /// Writes a string CHARACTERISTIC that names the fixed ASCII_COMPU_METHOD instead of
        /// writing its own conversion. Its limits are fixed at 0 to 255 and Access is used as the
        /// character count. It does no scaling lookup and has no early return, so it always writes
        /// a complete block.
        /// </summary>
        private void WriteAsciiCharacteristic(AxisEntry var)
        {
            string s = ChangeIndent(0);
            output.Append(s).Append("/begin CHARACTERISTIC ");
            output.Append(var.ReferenceName);
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\"" + var.Note + "\"");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "ASCII");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "0x").Append(var.Priority.ToString("X"));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "ValueStringRecordLayout");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "ASCII_COMPU_METHOD");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "255");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "EXTENDED_LIMITS");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "255");
            output.Append(StaticClass.ErrorLineEnd);
            // Access serves as the string length here and as the DP_BLOB size below.
            output.Append(s + "\t" + "NUMBER ").Append(FormatPlain(var.Access));
            output.Append(StaticClass.ErrorLineEnd);
            if (Regex.Match(var.Symbol, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(s + "\t" + "DISPLAY_IDENTIFIER ").Append(var.Symbol);
                output.Append(StaticClass.ErrorLineEnd);
            }
            output.Append(s + "\t" + "/begin IF_DATA ASAP1B_CCP");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "DP_BLOB 0x0 0x").Append(var.Priority.ToString("X"));
            output.Append(" ").Append(FormatPlain(var.Access)).Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "/end IF_DATA");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "/begin IF_DATA CANAPE_EXT");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "100");
            output.Append(StaticClass.ErrorLineEnd);
            // Brackets are rewritten the same way as in WriteCharacteristic, so both writers
            // produce matching LINK_MAP names.
            string strArray10 = var.ReferenceName;
            strArray10 = strArray10.Replace("[", "._");
            strArray10 = strArray10.Replace("]", "_");
            output.Append(s + "\t" + "\t" + "LINK_MAP " + strArray10);
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "0x").Append(var.Priority.ToString("X"));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "1");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t").Append(HexCode((int)var.Access, var.IsEnabled));
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "\t" + "0x0");
            output.Append(StaticClass.ErrorLineEnd);
            // The fixed display range matches the 0 to 255 limits written above.
            output.Append(s + "\t" + "\t" + "DISPLAY 0 0 255");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "\t" + "/end IF_DATA");
            output.Append(StaticClass.ErrorLineEnd);
            output.Append(s + "/end CHARACTERISTIC");
            output.Append(StaticClass.ErrorLineEnd);
        }
        /// <summary>
        /// With selected false, curves of DataType 2 or 4 go to WriteCurveCharacteristic2; with
        /// selected true, DataType 62 or 64 go to WriteCurveCharacteristic. Curves of any other
        /// DataType are skipped. Output follows the dictionary's enumeration order.
        /// </summary>
        private void WriteAllEntries(bool selected)
        {
            foreach (KeyValuePair<string, CurveRecord> CalibrationEntry in calibrationCurves.Curves)
            {
                CurveRecord obj = CalibrationEntry.Value;
                // The two conditions test opposite values of selected, so each curve is written at
                // most once per call.
                if (!selected && (obj.DataType == 2 || obj.DataType == 4))
                {
                    WriteCurveCharacteristic2(obj);
                    // Each written curve is followed by a blank line to separate blocks.
                    output.Append(StaticClass.ErrorLineEnd);
                }
                if (selected && (obj.DataType == 62 || obj.DataType == 64))
                {
                    WriteCurveCharacteristic(obj);
                    output.Append(StaticClass.ErrorLineEnd);
                }
            }
            // One more line end is written after the loop, even when no curve matched or the
            // dictionary is empty.
            output.Append(StaticClass.ErrorLineEnd);
        }
    }
}
