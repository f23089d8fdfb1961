/*
 * Writes A2L text into the shared output builder for three kinds of calibration object: value
 * blocks, axis point arrays and curves. Each method first writes a COMPU_METHOD and then the
 * object block that refers to it by name. The COMPU_METHOD is a table reference when the record's
 * layout or scaling id is in tableNames. Otherwise it is a RAT_FUNC whose coefficients come from
 * the matching entry in scalingList. The methods share output, warnings, errorCount, scalingList,
 * tableNames and sharedAxes, and a failed lookup logs a warning, bumps errorCount and truncates
 * output to where the method began. A curve gets its axis from sharedAxes and uses the names
 * WriteAxisPts builds, so that AXIS_PTS block and its conversion are the ones the curve points at.
 */
using System;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Convert KTab to A2L file section
        /// </summary>
        private void WriteValueCharacteristic(CalibrationMapRecord currKnTab)
        {
            // Holds the quoted display format picked by the conversion branch. It is reused for
            // the FORMAT line of the CHARACTERISTIC, so both branches must assign it.
            string cTabConv;
            string signedPrefix = "";
            ScalingEntry currScaling = new ScalingEntry();
            string sP0 = ChangeIndent(0);
            // Records the builder length before anything is appended. The error path sets
            // output.Length back to this value, so a rejected record leaves no half-written block
            // in the output.
            int start = output.Length;
            output.Append(sP0 + "/begin COMPU_METHOD ");
            // The conversion is named after the record plus ".val.CONV". The CHARACTERISTIC below
            // refers to it by exactly this string, so the two must be changed together.
            output.Append(currKnTab.Name + ".val.CONV" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\"" + "\"" + StaticClass.strLineEnd);
            // A record layout listed in tableNames selects a verbal table referenced under that
            // same name. Any other layout selects a rational function built from the scaling
            // entry.
            if (tableNames.Contains(currKnTab.RecordLayout))
            { // fix point applied
                // The table form always uses "%3.0", and that format also becomes the
                // characteristic's FORMAT.
                cTabConv = "\"%3.0\"";
                output.Append(sP0 + "\t" + "TAB_VERB " + "\"" + "%3.0" + "\"" + " " + "\"" + "\"" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "COMPU_TAB_REF " + currKnTab.RecordLayout + StaticClass.strLineEnd);
                // edit calibrationScalingList
                currScaling.Id = currKnTab.RecordLayout;
                // In this branch the fetched entry only gets the fixed bounds Min 1, Max 0,
                // MinEdit 0 and MaxEdit 1. None of them is written out by this method.
                scalingList.ScalingsById.TryGetValue(currScaling.Id, out currScaling);
                currScaling.Min = 1;
                currScaling.Max = 0;
                currScaling.MinEdit = 0;
                currScaling.MaxEdit = 1;
            }
            else
            { // other methods
                // The string returned by Format appears twice: as the RAT_FUNC format here and as
                // FORMAT in the CHARACTERISTIC.
                cTabConv = Format(currKnTab.Conversion);
                output.Append(sP0 + "\t" + "RAT_FUNC " + cTabConv + StaticClass.strLineEnd);
                // LongIdentifier sits in the unit position after the format, because the
                // COMPU_METHOD's own long identifier was already written as an empty string.
                output.Append(sP0 + "\t" + "\"" + currKnTab.LongIdentifier + "\"" + StaticClass.strLineEnd);
                // COEFFS is followed by six values in this order: 0, -MaxEdit, Max, 0, MinEdit,
                // -Min. For example, MaxEdit 2, Max 5, MinEdit 1 and Min 3 give 0, -2, 5, 0, 1,
                // -3.
                output.Append(sP0 + "\t" + "COEFFS" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                currScaling.Id = currKnTab.RecordLayout;
                // Only the RAT_FUNC branch checks that the scaling id exists, because its
                // coefficients are read from that entry.
                if (scalingList.ScalingsById.ContainsKey(currScaling.Id))
                {   // get Scaling for current Axis
                    currScaling = scalingList.ScalingsById[currScaling.Id];
                }
                else
                {// error Scaling Id not found in calibrationScalingList
                    // The warning names the record layout id and the record name. Truncating to
                    // start removes the COMPU_METHOD lines already appended, and returning here
                    // means no CHARACTERISTIC is written for this record.
                    warnings.Append("Var_ScalingID >" + currKnTab.RecordLayout + "< not found!!! Variable name : "  + currKnTab.Name + StaticClass.strLineEnd);
                    errorCount ++;
                    output.Length = start;
                    return;
                }
                // The signs are applied only when writing: MaxEdit and Min are negated, while the
                // stored entry keeps its values.
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.MaxEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.Max, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.MinEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.Min, 'f') + StaticClass.strLineEnd);
            }
            output.Append(sP0 + "/end COMPU_METHOD" + StaticClass.strLineEnd);
            //  MAP CHARACTERISTIC
            output.Append(sP0 + "/begin CHARACTERISTIC ");
            output.Append(currKnTab.Name + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\"" + currKnTab.Format2 + "\"" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "VAL_BLK" + StaticClass.strLineEnd);
            // Length is written as upper-case hex with a 0x prefix, so 300 becomes 0x12C.
            output.Append(sP0 + "\t" + "0x" + currKnTab.Length.ToString("X") + StaticClass.strLineEnd);
            // IsReadOnly chooses between the ValueSigned and ValueUnsigned names, and Flags may
            // then add a size suffix.
            if (currKnTab.IsReadOnly == true)
            {
                signedPrefix = "ValueSigned";
            }
            else
            {
                signedPrefix = "ValueUnsigned";
            }
            // Flags 73 appends Byte and 75 appends Word, and any other value keeps the bare
            // prefix. IsReadOnly true with Flags 75 gives ValueSignedWord, and with Flags 0 gives
            // ValueSigned.
            switch (currKnTab.Flags)
            {
                case 73:
                    signedPrefix = signedPrefix + "Byte";
                    break;
                case 75:
                    signedPrefix = signedPrefix + "Word";
                    break;
            }
            output.Append(sP0 + "\t" + signedPrefix + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + currKnTab.Name + ".val.CONV" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currKnTab.Resolution, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currKnTab.Factor, 'f') + StaticClass.strLineEnd);
            // The three dimensions are Precision, then ColumnCount, then a fixed 1.
            output.Append(sP0 + "\t" + "MATRIX_DIM ");
            output.Append(FormatPlain(currKnTab.Precision) + " ");
            output.Append(FormatPlain(currKnTab.ColumnCount) + " 1 " + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "EXTENDED_LIMITS" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currKnTab.LowerLimit, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currKnTab.UpperLimit, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "FORMAT " + cTabConv + StaticClass.strLineEnd);
            // DISPLAY_IDENTIFIER is written only when Unit matches StaticClass.IdentifierPattern,
            // ignoring case. Unit must not be null, because Regex.Match throws
            // ArgumentNullException on a null input.
            if (Regex.Match(currKnTab.Unit, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(sP0 + "\t" + "DISPLAY_IDENTIFIER " + currKnTab.Unit + StaticClass.strLineEnd);
            }
            output.Append(sP0 + "\t" + "/begin IF_DATA ASAP1B_CCP" + StaticClass.strLineEnd);
            // DP_BLOB takes Length in hex followed by Address as formatted by FormatPlain.
            output.Append(sP0 + "\t" + "\t"  + "DP_BLOB 0x0 0x" + currKnTab.Length.ToString("X") + " " + FormatPlain(currKnTab.Address) + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/end IF_DATA" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/begin IF_DATA CANAPE_EXT" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "100" + StaticClass.strLineEnd);
            // The LINK_MAP symbol replaces '[' with "._" and ']' with "_", so "tab[3]" becomes
            // "tab._3_".
            string variableName = currKnTab.Name;
            variableName = variableName.Replace("[","._");
            variableName = variableName.Replace("]", "_");
            output.Append(sP0 + "\t" + "\t" + "LINK_MAP " + variableName + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x" + currKnTab.Length.ToString("X") + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "1" + StaticClass.strLineEnd);
            // HexCode receives Address cast to int, together with the IsReadOnly flag.
            output.Append(sP0 + "\t" + "\t" + HexCode((int)currKnTab.Address, currKnTab.IsReadOnly) + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            // DISPLAY repeats the Resolution and Factor values written earlier in the
            // CHARACTERISTIC.
            output.Append(sP0 + "\t" + "\t" + "DISPLAY 0 " + FormatDouble(currKnTab.Resolution, 'f') + " " + FormatDouble(currKnTab.Factor, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/end IF_DATA" + StaticClass.strLineEnd);
            output.Append(sP0 + "/end CHARACTERISTIC" + StaticClass.strLineEnd);
        }

        /// <summary>
        /// Writes the COMPU_METHOD "&lt;FactoryName&gt;.bkp.CONV" and then the AXIS_PTS block for
        /// one axis record. The table or RAT_FUNC choice, the coefficient order and the rollback on
        /// an unknown scaling id all work as in WriteValueCharacteristic. A curve's AXIS_DESCR
        /// refers to both of these names.
        /// </summary>
        private void WriteAxisPts(AxisRecord brkPoint)
        {
            string signedPrefix = "";
            string cTabConv;
            ScalingEntry currScaling = new ScalingEntry();
            string sP0 = ChangeIndent(0);
            int start = output.Length;
            output.Append(sP0 + "/begin COMPU_METHOD ");
            // The name and the quoted long identifier go on one line here. The value
            // characteristic instead writes an empty long identifier on a line of its own.
            output.Append(brkPoint.FactoryName + ".bkp.CONV" + " \"Conversione bkp\"" + StaticClass.strLineEnd);
            // ScalingId alone decides the conversion form; a listed id gets the table reference
            // with the fixed "%3.0" format.
            if (tableNames.Contains(brkPoint.ScalingId))
            {
                cTabConv = "\"%3.0\"";
                output.Append(sP0 + "\t" + "TAB_VERB " + "\"" + "%3.0" + "\"" + " " + "\"" + "\"" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "COMPU_TAB_REF " + brkPoint.ScalingId + StaticClass.strLineEnd);
                // edit calibrationScalingList
                currScaling.Id = brkPoint.ScalingId;
                scalingList.ScalingsById.TryGetValue(currScaling.Id, out currScaling);
                currScaling.Min = 1;
                currScaling.Max = 0;
                currScaling.MinEdit = 0;
                currScaling.MaxEdit = 1;
            }
            else
            {
                // The formatted BreakPointUnit becomes both the RAT_FUNC format and the FORMAT of
                // the AXIS_PTS block.
                cTabConv = Format(brkPoint.BreakPointUnit);
                output.Append(sP0 + "\t" + "RAT_FUNC " + cTabConv + StaticClass.strLineEnd);
                // ReferenceChannel fills the unit position of the rational function.
                output.Append(sP0 + "\t" + "\"" + brkPoint.ReferenceChannel + "\"" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "COEFFS" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                currScaling.Id = brkPoint.ScalingId;
                if (!scalingList.ScalingsById.ContainsKey(currScaling.Id))
                {   // error Scaling Id not found in calibrationScalingList
                    // The warning uses the axis FactoryName. Truncation drops the partial
                    // COMPU_METHOD, and no AXIS_PTS block follows.
                    warnings.Append("BreakPoint1_ScalingID >" + brkPoint.ScalingId + "< not found!!! Variable name : " + brkPoint.FactoryName + StaticClass.strLineEnd);
                    errorCount++;
                    output.Length = start;
                    return;
                }
                else
                {   // get Scaling for current Axis
                    currScaling = scalingList.ScalingsById[currScaling.Id];
                }
                // The coefficients follow the same order and sign rule: 0, -MaxEdit, Max, 0,
                // MinEdit, -Min.
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.MaxEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.Max, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.MinEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.Min, 'f') + StaticClass.strLineEnd);
            }
            output.Append(sP0 + "/end COMPU_METHOD" + StaticClass.strLineEnd);
            // map break Point
            output.Append(sP0 + "/begin AXIS_PTS" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + brkPoint.FactoryName + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\"" + brkPoint.Description + "\"" + StaticClass.strLineEnd);
            // Address is written in upper-case hex with a 0x prefix.
            output.Append(sP0 + "\t" + "0x" + brkPoint.Address.ToString("X") + StaticClass.strLineEnd);
            // A null or empty BreakPointFormat writes NO_INPUT_QUANTITY in the input quantity
            // position. Otherwise the string is written there as is.
            if (string.IsNullOrEmpty(brkPoint.BreakPointFormat))
            {
                output.Append(sP0 + "\t" + "NO_INPUT_QUANTITY" + StaticClass.strLineEnd);
            }
            else
            {
                output.Append(sP0 + "\t" + brkPoint.BreakPointFormat + StaticClass.strLineEnd);
            }
            // DataType 60 chooses a byte layout and 61 a word layout, each signed or unsigned
            // according to IsSigned. Any other DataType leaves signedPrefix empty, so an empty
            // token line is written.
            switch (brkPoint.DataType)
            {
                case 60:
                    if (!brkPoint.IsSigned)
                    {
                        signedPrefix = "Com_Axis_Byte";
                    }
                    else
                    {
                        signedPrefix = "Com_Axis_SignedByte";
                    }
                    break;
                case 61:
                    if (!brkPoint.IsSigned)
                    {
                        signedPrefix = "Com_Axis_Word";
                    }
                    else
                    {
                        signedPrefix = "Com_Axis_SignedWord";
                    }
                    break;
            }
            output.Append(sP0 + "\t" + signedPrefix + StaticClass.strLineEnd);

            // The lines that follow are a max-diff of 0, the conversion name, BreakPointCount as
            // the maximum number of axis points, and MinEditValue and MaxEditValue as the limits.
            // MinValue and MaxValue go under EXTENDED_LIMITS.
            output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + brkPoint.FactoryName + ".bkp.CONV" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + brkPoint.BreakPointCount + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(brkPoint.MinEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(brkPoint.MaxEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "EXTENDED_LIMITS" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(brkPoint.MinValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(brkPoint.MaxValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "FORMAT " + cTabConv + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "DEPOSIT ABSOLUTE" + StaticClass.strLineEnd);
            output.Append(sP0 + "/end AXIS_PTS" + StaticClass.strLineEnd);
        }

        /// <summary>
        /// Writes a COMPU_METHOD and a CURVE CHARACTERISTIC whose only axis is a COM_AXIS found by
        /// name in sharedAxes. That lookup happens after the conversion and part of the
        /// CHARACTERISTIC are already appended, so a missing axis discards all of them.
        /// </summary>
        private void WriteCurveCharacteristic(CurveRecord currCurve)
        {
            string cTabConv;
            ScalingEntry currScaling = new ScalingEntry();
            string signedPrefix = "";
            string sP0 = ChangeIndent(0);
            int start = output.Length;
            output.Append(sP0 + "/begin COMPU_METHOD ");
            // The conversion is named "<FactoryName>.val.CONV", and this same name is written
            // again in the CHARACTERISTIC.
            output.Append(currCurve.FactoryName + ".val.CONV" + " \"Conversione valori\"" + StaticClass.strLineEnd);
            if (tableNames.Contains(currCurve.ScalingId))
            {
                cTabConv = "\"%3.0\"";
                output.Append(sP0 + "\t" + "TAB_VERB " + "\"" + "%3.0" + "\"" + " " + "\"" + "\"" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "COMPU_TAB_REF " + currCurve.ScalingId + StaticClass.strLineEnd);
                // edit calibrationScalingList
                currScaling.Id = currCurve.ScalingId;
                scalingList.ScalingsById.TryGetValue(currScaling.Id, out currScaling);
                currScaling.Min = 1;
                currScaling.Max = 0;
                currScaling.MinEdit = 0;
                currScaling.MaxEdit = 1;
            }
            else
            {
                // The formatted Format4 supplies both the RAT_FUNC format and the curve's FORMAT.
                cTabConv = Format(currCurve.Format4);
                output.Append(sP0 + "\t" + "RAT_FUNC " + cTabConv + StaticClass.strLineEnd);
                // Unit fills the unit position of the rational function.
                output.Append(sP0 + "\t" + "\"" + currCurve.Unit + "\"" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "COEFFS" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                currScaling.Id = currCurve.ScalingId;
                if (!scalingList.ScalingsById.ContainsKey(currScaling.Id))
                {   // error Scaling Id not found in calibrationScalingList
                    // An unknown scaling id is reported under the Var_ScalingID label with the
                    // curve's FactoryName, and the output is rolled back to start.
                    warnings.Append("Var_ScalingID >" + currCurve.ScalingId + "< not found!!! Variable name : " + currCurve.FactoryName + StaticClass.strLineEnd);
                    errorCount++;
                    output.Length = start;
                    return;
                }
                else
                {   // get Scaling for current Axis
                    currScaling = scalingList.ScalingsById[currScaling.Id];
                }
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.MaxEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.Max, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(currScaling.MinEdit, 'f') + StaticClass.strLineEnd);
                output.Append(sP0 + "\t" + FormatDouble(-1 * currScaling.Min, 'f') + StaticClass.strLineEnd);
            }
            output.Append(sP0 + "/end COMPU_METHOD" + StaticClass.strLineEnd);
            //  MAP CHARACTERISTIC
            output.Append(sP0 + "/begin CHARACTERISTIC ");
            output.Append(currCurve.FactoryName + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\"" + currCurve.Description + "\"" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "CURVE" + StaticClass.strLineEnd);
            // Address is written in upper-case hex with a 0x prefix.
            output.Append(sP0 + "\t" + "0x" + currCurve.Address.ToString("X") + StaticClass.strLineEnd);
            // DataType 62 chooses a byte layout and 64 a word layout, signed or not by IsSigned.
            // Any other value leaves an empty layout name.
            switch (currCurve.DataType)
            {
                case 62:
                    if (currCurve.IsSigned == false)
                    {
                        signedPrefix = "Curve_Byte_Com_Ax";
                    }
                    else
                    {
                        signedPrefix = "Curve_SignedByte_Com_Ax";
                    }
                    break;
                case 64:
                    if (currCurve.IsSigned == false)
                    {
                        signedPrefix = "Curve_Word_Com_Ax";
                    }
                    else
                    {
                        signedPrefix = "Curve_SignedWord_Com_Ax";
                    }
                    break;
            }
            output.Append(sP0 + "\t" + signedPrefix + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + currCurve.FactoryName + ".val.CONV" + StaticClass.strLineEnd);
            // MinEditValue and MaxEditValue are the plain limits. MinValue and MaxValue follow
            // under EXTENDED_LIMITS.
            output.Append(sP0 + "\t" + FormatDouble(currCurve.MinEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currCurve.MaxEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "EXTENDED_LIMITS" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currCurve.MinValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + FormatDouble(currCurve.MaxValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "FORMAT " + cTabConv + StaticClass.strLineEnd);
            // DISPLAY_IDENTIFIER depends on VariableName matching the identifier pattern, and
            // VariableName must not be null for Regex.Match.
            if (Regex.Match(currCurve.VariableName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(sP0 + "\t" + "DISPLAY_IDENTIFIER " + currCurve.VariableName + StaticClass.strLineEnd);
            }
            //  X BreakPoint
            AxisRecord currBreakPoint = new AxisRecord();
            // The new AxisRecord only carries the lookup key; it is replaced by the shared entry
            // when the key exists.
            currBreakPoint.FactoryName = currCurve.BreakPoint1FactoryName;
            if (!sharedAxes.SharedAxes.ContainsKey(currBreakPoint.FactoryName))
            {
                warnings.Append("Shared Axis >" + currCurve.BreakPoint1FactoryName + "< not found!!!" + StaticClass.strLineEnd);
                errorCount++;
                // This rollback removes the COMPU_METHOD and the unfinished CHARACTERISTIC, so the
                // curve is left out entirely.
                output.Length = start;
                return;
            }
            currBreakPoint = sharedAxes.SharedAxes[currBreakPoint.FactoryName];

            output.Append(sP0 + "\t" + "/begin AXIS_DESCR" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "COM_AXIS" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "NO_INPUT_QUANTITY" + StaticClass.strLineEnd);
            // The conversion name and AXIS_PTS_REF repeat the names WriteAxisPts builds from the
            // same FactoryName. The axis point count and edit limits are copied from the shared
            // record.
            output.Append(sP0 + "\t" + "\t" + currBreakPoint.FactoryName + ".bkp.CONV" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + currBreakPoint.BreakPointCount + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + FormatDouble(currBreakPoint.MinEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + FormatDouble(currBreakPoint.MaxEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "AXIS_PTS_REF " + currBreakPoint.FactoryName + StaticClass.strLineEnd);

            string strMonotony;
            // Monotonicity values 1 to 4 select a MONOTONY keyword. A value of 0 omits the line
            // silently. Any other value logs a warning and counts an error, but keeps the output,
            // so the curve is still emitted without MONOTONY.
            switch (currBreakPoint.Monotonicity)
            {
                case 1:
                    strMonotony = "MON_INCREASE";
                    break;
                case 2:
                    strMonotony = "MON_DECREASE";
                    break;
                case 3:
                    strMonotony = "STRICT_INCREASE";
                    break;
                case 4:
                    strMonotony = "STRICT_DECREASE";
                    break;
                default:
                    strMonotony = "";
                    break;
            }
            if (!string.IsNullOrEmpty(strMonotony))
            {
                output.Append(sP0 + "\t" + "\t" + "MONOTONY " + strMonotony + StaticClass.strLineEnd);
            }
            else if (currBreakPoint.Monotonicity != 0)
            {
                warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : " + currBreakPoint.FactoryName + StaticClass.strLineEnd);
                errorCount++;
            }
            output.Append(sP0 + "\t" + "/end AXIS_DESCR" + StaticClass.strLineEnd);


            output.Append(sP0 + "\t" + "/begin IF_DATA ASAP1B_CCP" + StaticClass.strLineEnd);
            // Unlike the value characteristic, DP_BLOB here takes Address in hex and ByteSize
            // through FormatPlain.
            output.Append(sP0 + "\t" + "\t" + "DP_BLOB 0x0 0x" + currCurve.Address.ToString("X") + " " + FormatPlain(currCurve.ByteSize) + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/end IF_DATA" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/begin IF_DATA CANAPE_EXT" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "100" + StaticClass.strLineEnd);
            // The same name rewriting applies: "crv[2]" becomes "crv._2_".
            string variableName = currCurve.FactoryName;
            variableName = variableName.Replace("[", "._");
            variableName = variableName.Replace("]", "_");
            output.Append(sP0 + "\t" + "\t" + "LINK_MAP " + variableName + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x" + currCurve.Address.ToString("X") + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "1" + StaticClass.strLineEnd);
            // HexCode receives ByteSize cast to int, together with IsSigned.
            output.Append(sP0 + "\t" + "\t" + HexCode((int)currCurve.ByteSize, currCurve.IsSigned) + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "\t" + "0x0" + StaticClass.strLineEnd);
            // DISPLAY repeats the curve's edit limits, MinEditValue then MaxEditValue.
            output.Append(sP0 + "\t" + "\t" + "DISPLAY 0 " + FormatDouble(currCurve.MinEditValue, 'f') + " " + FormatDouble(currCurve.MaxEditValue, 'f') + StaticClass.strLineEnd);
            output.Append(sP0 + "\t" + "/end IF_DATA" + StaticClass.strLineEnd);
            output.Append(sP0 + "/end CHARACTERISTIC" + StaticClass.strLineEnd);
        }
    }
}
