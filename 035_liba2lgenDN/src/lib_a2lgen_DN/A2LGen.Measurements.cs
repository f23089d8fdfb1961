/*
 * Emits ASAP2-style text blocks into the shared output builder for measurement channels and
 * grouped entries, logging problems to warnings and counting them in errorCount. WriteMeasurements
 * walks Measurements.Channels and dispatches each record on its Address code. Some records go
 * straight to WriteMeasurement, some first pass through PrepareMeasurement, which fills in
 * scaling, limits and a format string on the record, and some become ASCII characteristics.
 * WriteMeasurement writes a COMPU_METHOD followed by a MEASUREMENT that names it, unless the
 * address range check diverts the record to WriteAsGroup, which repackages it as an AxisEntry.
 * WriteGroups walks Groups.Values and dispatches on each entry's Timeout.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Writes one record as a COMPU_METHOD named FactoryName plus ".CONV" and then a
        /// MEASUREMENT whose conversion line repeats that same name, so the two blocks must keep
        /// matching names. The four values offset, factor, ratio and shift come from one of three
        /// sources: a table scaling forced to 1:1, a scaling entry, or the record's own Min/Max
        /// fields. They feed both the conversion text and the limit calculation, which keeps limits
        /// consistent with the conversion.
        /// </summary>
        private void WriteMeasurement(MapCurveRecord record)
        {
            // Records for which IsInAddressRange holds on SingleValueByteSize and ByteSize are not
            // written as measurements at all; they go to WriteAsGroup and nothing is appended
            // here.
            if (IsInAddressRange(record.SingleValueByteSize, record.ByteSize))
            {
                WriteAsGroup(record);
                return;
            }
            var sOffset = ChangeIndent(0);
            double offset, factor, ratio, shift;
            // Captured before the COMPU_METHOD header is written, so a rollback to this length
            // removes the header as well as the lines after it.
            var start = output.Length;
            output.Append(sOffset).Append("/begin COMPU_METHOD ");
            output.Append(record.FactoryName).Append(".CONV").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\"").Append(record.Unit).Append("\"").Append(StaticClass.LineEnding);
            var format = "";
            // A Format3 that names a known table selects a verbal table conversion: TAB_VERB with
            // format %3.0 and a COMPU_TAB_REF to that table. The FORMAT line of the MEASUREMENT
            // later reuses the same quoted %3.0.
            if (tableNames.Contains(record.Format3))
            {
                format = "\"%3.0\"";
                output.Append(sOffset).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"")
                    .Append(" ").Append("\"").Append("\"").Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("COMPU_TAB_REF ").Append(record.Format3)
                    .Append(StaticClass.LineEnding);
                var key = new ScalingEntry {Id = record.Format3};
                // The entry's four values are overwritten with the 1:1 set (Min 1, Max 0, MinEdit
                // 0, MaxEdit 1) before being read. This record's limits are therefore computed
                // with offset 0, factor 1, ratio 1 and shift 0, whatever the entry held.
                scalingList.ScalingsById.TryGetValue(key.Id, out var value);
                value.Min = 1d;
                value.Max = 0d;
                value.MinEdit = 0d;
                value.MaxEdit = 1d;
                offset = value.Max;
                factor = value.MaxEdit;
                ratio = value.Min;
                shift = value.MinEdit;
            }
            else
            {
                // Non-table conversions are rational functions. The result of
                // Format(record.FormatString) is used here on the RAT_FUNC line and again on the
                // FORMAT line of the MEASUREMENT.
                format = Format(record.FormatString);
                output.Append(sOffset).Append("\t").Append("RAT_FUNC ").Append(format).Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("\"").Append(record.VariableName).Append("\"")
                    .Append(StaticClass.LineEnding);
                // The six coefficients are written in the order 0, -factor, offset, 0, shift,
                // -ratio. With the 1:1 set (factor 1, offset 0, shift 0, ratio 1) they are 0, -1,
                // 0, 0, 0, -1. Under the ASAP2 RAT_FUNC form (a·x²+b·x+c)/(d·x²+e·x+f), that gives
                // -x/-1, the identity.
                output.Append(sOffset).Append("\t").Append("COEFFS").Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
                if (!string.IsNullOrEmpty(record.Format3))
                {
                    var key = new ScalingEntry {Id = record.Format3};
                    // An unknown scaling id counts as one error and stops this record. The lines
                    // already appended to output for it are removed.
                    if (!scalingList.ScalingsById.ContainsKey(key.Id))
                    {
                        warnings.Append("Var_ScalingID >").Append(record.Format3)
                            .Append("< not found!!! Variable name : ").Append(record.FactoryName).Append(StaticClass.LineEnding);
                        errorCount++;
                        output.Length = start;
                        return;
                    }
                    scalingList.ScalingsById.TryGetValue(key.Id, out var value);
                    offset = value.Max;
                    factor = value.MaxEdit;
                    ratio = value.Min;
                    shift = value.MinEdit;
                }
                else
                {
                    // Without a scaling id, the record's own MaxValue, MaxEditValue, MinValue and
                    // MinEditValue supply the coefficients. PrepareMeasurement sets these to the
                    // 1:1 set before calling here, while records written directly from
                    // WriteMeasurements use whatever they already hold.
                    offset = record.MaxValue;
                    factor = record.MaxEditValue;
                    ratio = record.MinValue;
                    shift = record.MinEditValue;
                }
                output.Append(sOffset).Append("\t").Append(FormatDouble(-1 * factor, 'f')).Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append(FormatDouble(offset, 'f')).Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append(FormatDouble(shift, 'f')).Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append(FormatDouble(-1 * ratio, 'f')).Append(StaticClass.LineEnding);
            }
            output.Append(sOffset).Append("/end COMPU_METHOD").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("/begin MEASUREMENT ");
            output.Append(record.FactoryName).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\"").Append(record.Unit).Append("\"").Append(StaticClass.LineEnding);
            // The data type name depends on ByteSize, IsSigned and IsEquiSpaced; the two zeros
            // that follow fill the resolution and accuracy positions of the MEASUREMENT.
            output.Append(sOffset).Append("\t").Append(GetDataTypeName((int)record.ByteSize, record.IsSigned, record.IsEquiSpaced)).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append(record.FactoryName).Append(".CONV").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
            // Lower and upper limits both come from CalculateLimit with the same byte size,
            // signedness and four scaling values as the conversion; the boolean selects the lower
            // bound (true) or the upper bound (false).
            output.Append(sOffset).Append("\t")
                .Append(FormatDouble(
                    StaticClass.CalculateLimit((int)record.ByteSize, record.IsSigned, true, ratio, offset, shift, factor),
                    'f')).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t")
                .Append(FormatDouble(
                    StaticClass.CalculateLimit((int)record.ByteSize, record.IsSigned, false, ratio, offset, shift,
                        factor), 'f')).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("FORMAT ").Append(format).Append(StaticClass.LineEnding);
            // SingleValueByteSize is written as the ECU address in upper-case hex, so 4096 becomes
            // 0x1000; the same value reappears in KP_BLOB and in the CANAPE_EXT block.
            output.Append(sOffset).Append("\t").Append("ECU_ADDRESS 0x")
                .Append(record.SingleValueByteSize.ToString("X"))
                .Append(StaticClass.LineEnding);
            // DISPLAY_IDENTIFIER is emitted only when Description matches IdentifierPattern,
            // ignoring case; otherwise the line is left out entirely.
            if (new Regex(StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Match(record.Description).Success)
            {
                output.Append(sOffset).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(record.Description)
                    .Append(StaticClass.LineEnding);
            }
            output.Append(sOffset).Append("\t").Append("READ_WRITE").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.LineEnding);
            // KP_BLOB carries address space 0x0, then the hex address, then ByteSize in plain
            // form.
            output.Append(sOffset).Append("\t").Append("\t").Append("KP_BLOB 0x0 0x").Append(record.SingleValueByteSize.ToString("X")).Append(" ").Append(FormatPlain(record.ByteSize))
                .Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/end IF_DATA").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("100").Append(StaticClass.LineEnding);
            // The LINK_MAP name rewrites array brackets: each [ becomes ._ and each ] becomes _,
            // so arr[3] is written as arr._3_.
            var text = record.FactoryName;
            text = text.Replace("[", "._");
            text = text.Replace("]", "_");
            output.Append(sOffset).Append("\t").Append("\t").Append("LINK_MAP ").Append(text).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x")
                .Append(record.SingleValueByteSize.ToString("X"))
                .Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("1").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append(HexCode((int)record.ByteSize, record.IsSigned)).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            // The DISPLAY range comes from BreakPoint2Min and BreakPoint2Max. PrepareMeasurement
            // fills these from the computed limits when both are zero, but a record written here
            // straight from WriteMeasurements keeps whatever it holds, including a zero-width
            // range.
            output.Append(sOffset).Append("\t").Append("\t").Append("DISPLAY 0 ")
                .Append(FormatDouble(record.BreakPoint2Min, 'f'))
                .Append(" ")
                .Append(FormatDouble(record.BreakPoint2Max, 'f')).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/end IF_DATA").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("/end MEASUREMENT").Append(StaticClass.LineEnding);
        }

        /// <summary>
        /// Writes a record as an ASCII CHARACTERISTIC of ByteSize characters at the record's
        /// address, with fixed limits of 0 to 255 and the shared ValueStringRecordLayout and
        /// ASCII_COMPU_METHOD names. The address range check that diverts records in
        /// WriteMeasurement here only chooses between READ_WRITE and READ_ONLY. MAX_REFRESH 6 1 is
        /// written in both cases.
        /// </summary>
        private void WriteCharacteristic(MapCurveRecord record)
        {
            var sOffset = ChangeIndent(0);
            var isWritable = IsInAddressRange(record.SingleValueByteSize, record.ByteSize);
            output.Append(sOffset).Append("/begin CHARACTERISTIC ");
            output.Append(record.FactoryName).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\"").Append(record.Unit).Append("\"").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("ASCII").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0x").Append(record.SingleValueByteSize.ToString("X")).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("ValueStringRecordLayout").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("ASCII_COMPU_METHOD").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("255").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("255").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("NUMBER ").Append(FormatPlain(record.ByteSize))
                .Append(StaticClass.LineEnding);
            if (isWritable)
            {
                output.Append(sOffset).Append("\t").Append("MAX_REFRESH 6 1").Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("READ_WRITE").Append(StaticClass.LineEnding);
            }
            else
            {
                output.Append(sOffset).Append("\t").Append("MAX_REFRESH 6 1").Append(StaticClass.LineEnding);
                output.Append(sOffset).Append("\t").Append("READ_ONLY").Append(StaticClass.LineEnding);
            }
            if (new Regex(StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Match(record.Description).Success)
            {
                output.Append(sOffset).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(record.Description)
                    .Append(StaticClass.LineEnding);
            }
            output.Append(sOffset).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.LineEnding);
            // Characteristics use DP_BLOB where measurements use KP_BLOB; the address and size
            // fields are the same.
            output.Append(sOffset).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(record.SingleValueByteSize.ToString("X")).Append(" ").Append(FormatPlain(record.ByteSize))
                .Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/end IF_DATA").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("100").Append(StaticClass.LineEnding);
            var text = record.FactoryName;
            text = text.Replace("[", "._");
            text = text.Replace("]", "_");
            output.Append(sOffset).Append("\t").Append("\t").Append("LINK_MAP ").Append(text).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x")
                .Append(record.SingleValueByteSize.ToString("X"))
                .Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("1").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append(HexCode((int)record.ByteSize, record.IsSigned)).Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.LineEnding);
            // The display range is fixed at 0 to 255 to match the limits above, unlike
            // measurements, which take it from the record.
            output.Append(sOffset).Append("\t").Append("\t")
                .Append("DISPLAY 0 0 255").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("\t").Append("/end IF_DATA").Append(StaticClass.LineEnding);
            output.Append(sOffset).Append("/end CHARACTERISTIC").Append(StaticClass.LineEnding);
        }

        /// <summary>
        /// Fills in scaling values, BreakPoint limits and FormatString on the record, then writes
        /// it through WriteMeasurement, which reads those fields back.
        /// </summary>
        private void PrepareMeasurement(MapCurveRecord record)
        {
            if (!string.IsNullOrEmpty(record.Format3))
            {
                var key = new ScalingEntry {Id = record.Format3};
                // An unknown id is counted as an error and nothing is written for this record,
                // though WriteMeasurements still appends its blank separator line.
                if (!scalingList.ScalingsById.ContainsKey(key.Id))
                {
                    warnings.Append("Var_ScalingID >").Append(record.Format3).Append("< not found!!! Variable name : ")
                        .Append(record.FactoryName)
                        .Append(StaticClass.LineEnding);
                    errorCount++;
                    return;
                }

                scalingList.ScalingsById.TryGetValue(key.Id, out var value);
                // Only the 1:1 set (Max 0, MaxEdit 1, Min 1, MinEdit 0) passes silently. Any other
                // scaling is reported and counted as an error, but it is still copied onto the
                // record and used for the limits and conversion.
                if ((value.Max != 0.0 || value.MaxEdit != 1.0 || value.Min != 1.0 ||
                     value.MinEdit != 0.0))
                {
                    warnings.Append("Wrong calibration scaling Var_ScalingID >").Append(record.Format3)
                        .Append("< for variable name : ")
                        .Append(record.FactoryName).Append(", should be 1:1").Append(StaticClass.LineEnding);
                    errorCount++;
                }

                record.MinValue = value.Min;
                record.MaxValue = value.Max;
                record.MinEditValue = value.MinEdit;
                record.MaxEditValue = value.MaxEdit;
            }
            else
            {
                // Without a scaling id, the record is given the 1:1 set directly, which
                // WriteMeasurement then turns into an identity conversion.
                record.MinValue = 1;
                record.MaxValue = 0;
                record.MinEditValue = 0;
                record.MaxEditValue = 1;
            }

            // BreakPoint1Min and BreakPoint1Max receive the lower (true) and upper (false) limits
            // for the scaling just set. WriteAsGroup copies them into Minimum and Maximum if the
            // record is diverted.
            record.BreakPoint1Min = StaticClass.CalculateLimit((int)record.ByteSize, record.IsSigned, true, record.MinValue, record.MaxValue, record.MinEditValue, record.MaxEditValue);
            record.BreakPoint1Max = StaticClass.CalculateLimit((int)record.ByteSize, record.IsSigned, false, record.MinValue, record.MaxValue, record.MinEditValue, record.MaxEditValue);
            // A display range of exactly 0 to 0 counts as unset and is replaced by the computed
            // limits; a range with only one bound nonzero is kept as given.
            if (record.BreakPoint2Min == 0.0 && record.BreakPoint2Max == 0.0)
            {
                record.BreakPoint2Min = record.BreakPoint1Min;
                record.BreakPoint2Max = record.BreakPoint1Max;
            }

            // The format string widens with the byte size; a ByteSize other than 1, 2, 4 or 8
            // leaves FormatString as it was.
            switch (record.ByteSize)
            {
                case 1:
                    record.FormatString = "00.";
                    break;
                case 2:
                    record.FormatString = "0000.";
                    break;
                case 4:
                    record.FormatString = "000000000.";
                    break;
                case 8:
                    record.FormatString = "0000000000000000000.";
                    break;
            }

            WriteMeasurement(record);
        }

        /// <summary>
        /// Each channel's Address acts as a kind code. Codes 0 and 256 are written as they are,
        /// 512, 768 and 1280 pass through PrepareMeasurement first, 1024 becomes an ASCII
        /// characteristic, and any other code writes nothing. A blank line follows every record,
        /// written or not, and one more closes the section.
        /// </summary>
        private void WriteMeasurements()
        {
            foreach (KeyValuePair<string, MapCurveRecord> keyValuePair in Measurements.Channels)
            {
                var value = keyValuePair.Value;
                switch (value.Address)
                {
                    case 0:
                    case 256:
                        WriteMeasurement(value);
                        break;
                    case 512:
                    case 768:
                    case 1280:
                        PrepareMeasurement(value);
                        break;
                    case 1024:
                        WriteCharacteristic(value);
                        break;
                }

                output.Append(StaticClass.LineEnding);
            }

            output.Append(StaticClass.LineEnding);
        }

        /// <summary>
        /// Groups are dispatched on Timeout: 1 goes to the AxisEntry overload of
        /// WriteCharacteristic with false, while 6 and 50 go to WriteAsciiCharacteristic. Other
        /// values write nothing, not even a blank separator. One blank line closes the section.
        /// </summary>
        private void WriteGroups()
        {
            foreach (KeyValuePair<string, AxisEntry> keyValuePair in Groups.Values)
            {
                var entry = keyValuePair.Value;
                switch (entry.Timeout)
                {
                    case 1:
                        WriteCharacteristic(entry, false);
                        output.Append(StaticClass.LineEnding);
                        break;
                    case 6:
                    case 50:
                        WriteAsciiCharacteristic(entry);
                        output.Append(StaticClass.LineEnding);
                        break;
                }
            }

            output.Append(StaticClass.LineEnding);
        }

        /// <summary>
        /// Copies the record's fields into an AxisEntry under different member names. For instance,
        /// ByteSize goes into Access, SingleValueByteSize into Priority, Address into Timeout, and
        /// the four BreakPoint values into Minimum, Maximum, Increment and Tolerance. The entry is
        /// then written at once through the AxisEntry overload of WriteCharacteristic with true.
        /// </summary>
        private void WriteAsGroup(MapCurveRecord record)
        {
            var entry = new AxisEntry
            {
                Access = record.ByteSize,
                Priority = record.SingleValueByteSize,
                Timeout = record.Address,
                IsEnabled = record.IsSigned,
                IsRequired = record.IsEquiSpaced,
                IsDefault = record.IsExportable,
                Minimum = record.BreakPoint1Min,
                Maximum = record.BreakPoint1Max,
                Increment = record.BreakPoint2Min,
                Tolerance = record.BreakPoint2Max,
                ReferenceName = record.FactoryName,
                Label = record.VariableName,
                Symbol = record.Description,
                Note = record.Unit,
                Prefix = record.FormatString,
                Suffix = record.Format3,
                Version = record.ReferenceChannel
            };
            WriteCharacteristic(entry, true);
        }
    }
}
