/*
 * Writes A2L-style text for a two-axis calibration map into the shared output buffer. The map gets
 * a COMPU_METHOD named after it, then a CHARACTERISTIC of type MAP with two COM_AXIS descriptions
 * drawn from the shared-axis dictionary, then IF_DATA blocks for ASAP1B_CCP and CANAPE_EXT.
 * WriteCharacteristic2 reads the scaling list and that dictionary, adding any problem to warnings
 * and counting it in errorCount. When a scaling or axis lookup fails, the buffer is cut back to
 * where the record began, so none of that map's text is left behind. WriteSharedAxes separately
 * writes every entry of the same dictionary through WriteAxisPts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Writes one map record in a fixed order that the rollback depends on: every line appended
        /// after start belongs to this record, so truncating to start removes the COMPU_METHOD and
        /// any partial CHARACTERISTIC together. Returns early, with nothing written, on a missing
        /// scaling or a missing shared axis. An out-of-range monotonicity only adds a warning and
        /// does not stop the record.
        /// </summary>
        private void WriteCharacteristic2(CalibrationMapRecord map)
        {
            // s1 is reused three times: first for the record layout keyword, then for each axis's
            // MONOTONY keyword. Each switch below reassigns it, so the earlier value never leaks
            // into an axis block.
            String s1 = "";
            // Comment is set in either branch and written again on the FORMAT line near the end.
            // In the table branch it is the quoted "%3.0" text, and otherwise it is whatever
            // Format(map.Conversion) returns, which also follows RAT_FUNC.
            String Comment;
            String INDENT = ChangeIndent(0);

            // The buffer length before anything is appended for this map. Every failure path below
            // restores it, which removes exactly this record's text and nothing written earlier.
            int start = output.Length;
            output.Append(INDENT)
                .Append("/begin COMPU_METHOD ");

            // The method name is map.Name followed by ".val.CONV". The CHARACTERISTIC later refers
            // to it by the same text, so the two appends must keep building the name identically.
            output.Append(map.Name)
                .Append(".val.CONV \"Conversione valori\"")
                .Append(StaticClass.ErrorLineEnd);

            ScalingEntry conv = new ScalingEntry();
            AxisRecord axis;

            // A RecordLayout listed in tableNames selects a verbal-table conversion that refers to
            // a COMPU_TAB by that same name. Any other layout selects RAT_FUNC with coefficients
            // taken from the scaling entry whose id equals RecordLayout.
            if (tableNames.Contains(map.RecordLayout))
            {
                Comment = "\"%3.0\"";
                output.Append(INDENT).Append("\t")
                    .Append("TAB_VERB ")
                    .Append("\"").Append("%3.0").Append("\"").Append(" ")
                    .Append("\"").Append("\"")
                    .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                    .Append("COMPU_TAB_REF ").Append(map.RecordLayout)
                    .Append(StaticClass.ErrorLineEnd);

                conv.Id = map.RecordLayout;
                scalingList.ScalingsById.TryGetValue(conv.Id, out ScalingEntry scaling);
                scaling.Min = 1.0;
                scaling.Max = 0.0;
                scaling.MinEdit = 0.0;
                scaling.MaxEdit = 1.0;
            }
            else
            {
                // Format(map.Conversion) is written here after RAT_FUNC and again on the FORMAT
                // line, so both lines carry the same text.
                Comment = Format(map.Conversion);
                output.Append(INDENT).Append("\t")
                  .Append("RAT_FUNC ")
                  .Append(Comment).Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                    .Append("\"").Append(map.LongIdentifier).Append("\"")
                    .Append(StaticClass.ErrorLineEnd);
                    
                // Six coefficient lines follow COEFFS, each on its own line, in this order: 0,
                // -MaxEdit, Max, 0, MinEdit, -Min. For example, MaxEdit 10, Max 255, MinEdit 0 and
                // Min 0 give 0, -10, 255, 0, 0 and -0 (as produced by -1.0 * 0), each passed
                // through FormatDouble.
                output.Append(INDENT).Append("\t")
                   .Append("COEFFS")
                   .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                    .Append("0")
                    .Append(StaticClass.ErrorLineEnd);

                conv.Id = map.RecordLayout;

                // The lookup key is RecordLayout. The warning names both that id and the map, so
                // the missing scaling can be traced to the variable that needs it.
                if (!scalingList.ScalingsById.ContainsKey(conv.Id))
                {
                    warnings.Append("Var_ScalingID >").Append(map.RecordLayout).Append("< not found!!! Variable name : ").Append(map.Name).Append(StaticClass.ErrorLineEnd);
                    errorCount++;

                    // The lines already written for this record are removed, and nothing more is
                    // written for it.
                    output.Length = start;
                    return;
                }

                // The entry is read again by indexer. The ContainsKey check above guarantees it
                // exists.
                ScalingEntry scaling = scalingList.ScalingsById[conv.Id];

                output.Append(INDENT).Append("\t")
                   .Append(FormatDouble(-1.0 * scaling.MaxEdit, 'f'))
                   .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                   .Append(FormatDouble(scaling.Max, 'f'))
                   .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                  .Append("0")
                  .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                  .Append(FormatDouble(scaling.MinEdit, 'f'))
                  .Append(StaticClass.ErrorLineEnd);

                output.Append(INDENT).Append("\t")
                 .Append(FormatDouble(-1.0 * scaling.Min, 'f'))
                 .Append(StaticClass.ErrorLineEnd);
            }

            output.Append(INDENT)
             .Append("/end COMPU_METHOD")
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT)
                .Append("/begin CHARACTERISTIC ");

            output.Append(map.Name)
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append("\"").Append(map.Format2).Append("\"")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append("MAP")
                .Append(StaticClass.ErrorLineEnd);

            // map.Length is written in hex without padding, for example 0x40 for 64. The same value
            // appears again in DP_BLOB and in the CANAPE_EXT block, and all three must agree.
            output.Append(INDENT).Append("\t")
                .Append("0x").Append(map.Length.ToString("X"))
                .Append(StaticClass.ErrorLineEnd);

            // Only Flags values 63 and 65 choose a layout name, with IsReadOnly picking the Signed
            // variant. For any other value s1 stays empty, and the layout line below carries only
            // the indent.
            if (map.Flags == 63u)
            {
                s1 = map.IsReadOnly ? "Map_SignedByte_Com_Ax" : "Map_Byte_Com_Ax";
            }
            else if (map.Flags == 65u)
            {
                s1 = map.IsReadOnly ? "Map_SignedWord_Com_Ax" : "Map_Word_Com_Ax";
            }

            output.Append(INDENT).Append("\t")
              .Append(s1)
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append("0")
                .Append(StaticClass.ErrorLineEnd);

            // This must match the COMPU_METHOD name built at the top of the method.
            output.Append(INDENT).Append("\t")
                .Append(map.Name)
                .Append(".val.CONV")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append(FormatDouble(map.Resolution, 'f'))
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append(FormatDouble(map.Factor, 'f'))
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append("EXTENDED_LIMITS")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append(FormatDouble(map.LowerLimit, 'f'))
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
               .Append(FormatDouble(map.UpperLimit, 'f'))
               .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
                .Append("FORMAT ").Append(Comment)
                .Append(StaticClass.ErrorLineEnd);

            // DISPLAY_IDENTIFIER is written only when Unit matches IdentifierPattern without
            // regard to case. Otherwise the line is left out entirely. Regex.Match throws
            // ArgumentNullException when Unit is null.
            if (Regex.Match(map.Unit, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(INDENT).Append("\t")
                .Append("DISPLAY_IDENTIFIER ").Append(map.Unit)
                .Append(StaticClass.ErrorLineEnd);
            }
            
            // loc is reused for both axes. It holds XAxisName for the first lookup and map.Tag for
            // the second, and each lookup must succeed before its AXIS_DESCR block is opened.
            AxisRecord loc = new AxisRecord();

            loc.FactoryName = map.XAxisName;

            // The first axis is found by XAxisName in the shared-axis dictionary. Both AXIS_DESCR
            // blocks use the same layout, filled from the found AxisRecord.
            if (!sharedAxes.SharedAxes.ContainsKey(loc.FactoryName))
            {
                warnings.Append("Shared Axis >").Append(map.XAxisName).Append("< not found!!!").Append(StaticClass.ErrorLineEnd);
                errorCount++;

                // The record written so far is removed, so neither axis nor the IF_DATA blocks
                // are written.
                output.Length = start;
                return;
            }

            axis = sharedAxes.SharedAxes[loc.FactoryName];

            output.Append(INDENT).Append("\t")
                .Append("/begin AXIS_DESCR /* bkp */")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
               .Append("COM_AXIS")
               .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
                 .Append("NO_INPUT_QUANTITY")
                 .Append(StaticClass.ErrorLineEnd);

            // The axis conversion is named after the axis's FactoryName plus ".bkp.CONV", and
            // AXIS_PTS_REF points at FactoryName itself. Every map sharing the axis therefore
            // refers to the same names.
            output.Append(INDENT).Append("\t").Append("\t")
             .Append(axis.FactoryName).Append(".bkp.CONV")
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append(axis.BreakPointCount)
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
              .Append(FormatDouble(axis.MinEditValue, 'f'))
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
              .Append(FormatDouble(axis.MaxEditValue, 'f'))
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("AXIS_PTS_REF ").Append(axis.FactoryName)
             .Append(StaticClass.ErrorLineEnd);

            // Monotonicity codes 1 to 4 map to MONOTONY keywords. Code 0 writes no MONOTONY line
            // and gives no warning. Any other code also writes no line, but adds a warning and an
            // error count while the axis block is still closed normally.
            switch (axis.Monotonicity)
            {
                case 1:
                    s1 = "MON_INCREASE";
                    break;

                case 2:
                    s1 = "MON_DECREASE";
                    break;

                case 3:
                    s1 = "STRICT_INCREASE";
                    break;

                case 4:
                    s1 = "STRICT_DECREASE";
                    break;

                default:
                    s1 = "";
                    break;
            }

            if (!String.IsNullOrEmpty(s1))
            {
                output.Append(INDENT).Append("\t").Append("\t")
                 .Append("MONOTONY ").Append(s1)
                 .Append(StaticClass.ErrorLineEnd);
            }
            else if (axis.Monotonicity != 0)
            {
                warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(axis.FactoryName)
                    .Append(StaticClass.ErrorLineEnd);

                errorCount++;
            }

            output.Append(INDENT).Append("\t")
               .Append("/end AXIS_DESCR")
               .Append(StaticClass.ErrorLineEnd);

            // The second axis is looked up by map.Tag rather than by a separate Y-axis name.
            loc.FactoryName = map.Tag;
            // This is the same check as for the first axis. Here, a failure also discards the
            // first AXIS_DESCR that was already written.
            if (!sharedAxes.SharedAxes.ContainsKey(loc.FactoryName))
            {
                warnings.Append("Shared Axis >").Append(map.Tag).Append("< not found!!!").Append(StaticClass.ErrorLineEnd);
                errorCount++;

                // The record written so far, the first AXIS_DESCR included, is removed.
                output.Length = start;
                return;
            }
            axis = sharedAxes.SharedAxes[loc.FactoryName];

            output.Append(INDENT).Append("\t")
              .Append("/begin AXIS_DESCR /* bkp */")
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
               .Append("COM_AXIS")
               .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
                 .Append("NO_INPUT_QUANTITY")
                 .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
                .Append(axis.FactoryName).Append(".bkp.CONV")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append(axis.BreakPointCount)
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
              .Append(FormatDouble(axis.MinEditValue, 'f'))
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
              .Append(FormatDouble(axis.MaxEditValue, 'f'))
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("AXIS_PTS_REF ").Append(axis.FactoryName)
             .Append(StaticClass.ErrorLineEnd);

            // This repeats the first axis's monotonicity rules. The warning text is the same for
            // both axes and only the axis name tells them apart.
            switch (axis.Monotonicity)
            {
                case 1:
                    s1 = "MON_INCREASE";
                    break;

                case 2:
                    s1 = "MON_DECREASE";
                    break;

                case 3:
                    s1 = "STRICT_INCREASE";
                    break;

                case 4:
                    s1 = "STRICT_DECREASE";
                    break;

                default:
                    s1 = "";
                    break;
            }

            if (!String.IsNullOrEmpty(s1))
            {
                output.Append(INDENT).Append("\t").Append("\t")
                 .Append("MONOTONY ").Append(s1)
                 .Append(StaticClass.ErrorLineEnd);
            }
            else if (axis.Monotonicity != 0)
            {
                warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(axis.FactoryName)
                    .Append(StaticClass.ErrorLineEnd);

                errorCount++;
            }

            output.Append(INDENT).Append("\t")
              .Append("/end AXIS_DESCR")
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
              .Append("/begin IF_DATA ASAP1B_CCP")
              .Append(StaticClass.ErrorLineEnd);

            // DP_BLOB repeats map.Length in unpadded hex and writes the address through
            // FormatPlain. The length must agree with the CHARACTERISTIC line and the CANAPE_EXT
            // line.
            output.Append(INDENT).Append("\t").Append("\t")
                .Append("DP_BLOB 0x0 0x").Append(map.Length.ToString("X")).Append(" ").Append(FormatPlain(map.Address))
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
            .Append("/end IF_DATA")
            .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
             .Append("/begin IF_DATA CANAPE_EXT")
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
            .Append("100")
            .Append(StaticClass.ErrorLineEnd);

            // The LINK_MAP name is map.Name with brackets replaced. For example, "gain[3]" becomes
            // "gain._3]" after the first Replace and "gain._3_" after the second.
            String SUsedIdent = map.Name;

            SUsedIdent = SUsedIdent.Replace("[", "._");
            SUsedIdent = SUsedIdent.Replace("]", "_");

            output.Append(INDENT).Append("\t").Append("\t")
                .Append("LINK_MAP ").Append(SUsedIdent)
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("0x").Append(map.Length.ToString("X"))
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("0x0")
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
                .Append("0")
                .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("0x0")
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("1")
             .Append(StaticClass.ErrorLineEnd);

            // The address is cast to Int32 and passed to HexCode together with IsReadOnly, whose
            // result fills this line.
            output.Append(INDENT).Append("\t").Append("\t")
              .Append(HexCode((Int32)map.Address, map.IsReadOnly))
              .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t").Append("\t")
             .Append("0x0")
             .Append(StaticClass.ErrorLineEnd);

            // DISPLAY repeats the Resolution and Factor already written in the CHARACTERISTIC
            // body, formatted the same way.
            output.Append(INDENT).Append("\t").Append("\t")
             .Append("DISPLAY 0 ")
             .Append(FormatDouble(map.Resolution, 'f')).Append(" ")
             .Append(FormatDouble(map.Factor, 'f'))
             .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT).Append("\t")
               .Append("/end IF_DATA")
               .Append(StaticClass.ErrorLineEnd);

            output.Append(INDENT)
               .Append("/end CHARACTERISTIC")
               .Append(StaticClass.ErrorLineEnd);
        }

        /// <summary>
        /// Writes each shared axis once, in the dictionary's enumeration order, with a blank line
        /// after each and one more at the end. An empty dictionary produces only that final line
        /// end. These are the same AxisRecord entries whose FactoryName the map records refer to.
        /// </summary>
        private void WriteSharedAxes()
        {
            foreach (KeyValuePair<string, AxisRecord> item in sharedAxes.SharedAxes)
            {
                AxisRecord axis = item.Value;
                WriteAxisPts(axis);
                output.Append(StaticClass.ErrorLineEnd);
            }

            output.Append(StaticClass.ErrorLineEnd);
        }
    }
}
