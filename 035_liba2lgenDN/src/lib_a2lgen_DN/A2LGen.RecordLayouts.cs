/*
 * Appends the A2L text for measurement groups and for a fixed block of record layouts to the
 * shared output builder, and declares record structs that the writers read. WriteMeasurementGroups
 * walks calibrationGroups.Groups twice with the same five-collection membership test. The first
 * pass writes one GROUP block per referenced id, with its REF_CHARACTERISTIC list and an optional
 * REF_MEASUREMENT list. The second pass lists those same ids under the root Calibration group.
 * WriteRecordLayouts takes no input and defines layout and conversion names that the
 * characteristic writers refer to by name, such as ValueStringRecordLayout and ASCII_COMPU_METHOD.
 */
using System;
using System.Collections.Generic;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Holds a single key and value pair of strings.
        /// </summary>
        private struct ElfInfo
        {
            internal string Key;
            internal string Value;
        }

        /// <summary>
        /// Writes one GROUP block for each calibration group that at least one entry references,
        /// then a single root group named Calibration that lists those same groups as its
        /// sub-groups.
        /// </summary>
        private void WriteMeasurementGroups()
        {
            // Every line in this method is built from the same indent string, and nested lines add
            // literal tabs to it, one tab for the keyword lines and two for the listed names.
            string indent = ChangeIndent(0);

            // Group definition
            foreach (KeyValuePair<string, A2LGen.GroupEntry> item in this.calibrationGroups.Groups)
            {
                // The entry's Id names the block and is matched against every membership list
                // below. It also comes back as a sub-group name in the root group. VariableName
                // supplies only the quoted text in the header.
                A2LGen.GroupEntry groupEntry = item.Value;
                // A group block is written only when at least one of the five collections lists
                // this id, so ids that nothing references produce no block; the root group below
                // must use the same test or it would name sub-groups that were never defined.
                if (this.Groups.GroupIds.Contains(groupEntry.Id) || this.calibrationCurves.GroupNames.Contains(groupEntry.Id) || this.calibrationMaps.GroupNames.Contains(groupEntry.Id) || this.sharedAxes.GroupIds.Contains(groupEntry.Id) || this.Measurements.GroupIds.Contains(groupEntry.Id))
                {
                    // For an entry with Id Engine and VariableName Engine params, this writes
                    // /begin GROUP Engine "Engine params" at the base indent.
                    this.output.Append(indent).Append("/begin GROUP ").Append(groupEntry.Id).Append(" \"")
                        .Append(groupEntry.VariableName)
                        .Append("\"")
                        .Append(StaticClass.NewLine);
                    // REF_CHARACTERISTIC is always opened and closed, even when none of the five
                    // loops below write a name, because the group passed the membership test above
                    // only on the collections' GroupNames and not on the per-entry lists.
                    this.output.Append(indent).Append("\t").Append("/begin REF_CHARACTERISTIC")
                        .Append(StaticClass.NewLine);
                    // The five loops run in a fixed order: group entries, curves, maps, shared
                    // axes, then channels at address 1024. Names come out in the enumeration order
                    // of each dictionary, and nothing removes a name that occurs in more than one
                    // collection.
                    foreach (KeyValuePair<string, A2LGen.AxisEntry> axisEntryPair in this.Groups.Values)
                    {
                        A2LGen.AxisEntry axisEntry = axisEntryPair.Value;
                        // Each entry is tested against its own GroupNames, so an entry that
                        // belongs to several groups is listed once in each of those group blocks.
                        if (axisEntry.GroupNames.Contains(groupEntry.Id))
                        {
                            this.output.Append(indent).Append("\t").Append("\t")
                                .Append(axisEntry.ReferenceName)
                                .Append(StaticClass.NewLine);
                        }
                    }

                    // Curves keep their membership in GroupIds and are listed by FactoryName, the
                    // same name field that shared axes and channels use.
                    foreach (KeyValuePair<string, A2LGen.CurveRecord> curvePair in this.calibrationCurves.Curves)
                    {
                        A2LGen.CurveRecord curve = curvePair.Value;
                        if (curve.GroupIds.Contains(groupEntry.Id))
                        {
                            this.output.Append(indent).Append("\t").Append("\t")
                                .Append(curve.FactoryName)
                                .Append(StaticClass.NewLine);
                        }
                    }

                    foreach (KeyValuePair<string, A2LGen.CalibrationMapRecord> mapPair in this.calibrationMaps.Maps)
                    {
                        A2LGen.CalibrationMapRecord map = mapPair.Value;
                        // Maps hold their group membership in ReferencedNames, not in a GroupIds
                        // list as curves and axes do.
                        if (map.ReferencedNames.Contains(groupEntry.Id))
                        {
                            // Maps are listed by their Name field, while curves, shared axes and
                            // channels are listed by FactoryName.
                            this.output.Append(indent).Append("\t").Append("\t")
                                .Append(map.Name)
                                .Append(StaticClass.NewLine);
                        }
                    }

                    // Shared axes follow the curve pattern: membership is read from GroupIds and
                    // the listed name is FactoryName.
                    foreach (KeyValuePair<string, A2LGen.AxisRecord> sharedAxisPair in this.sharedAxes.SharedAxes)
                    {
                        A2LGen.AxisRecord sharedAxis = sharedAxisPair.Value;
                        if (sharedAxis.GroupIds.Contains(groupEntry.Id))
                        {
                            this.output.Append(indent).Append("\t").Append("\t")
                                .Append(sharedAxis.FactoryName)
                                .Append(StaticClass.NewLine);
                        }
                    }

                    // A channel with GroupIds [Engine] and Address 1024 is written here inside
                    // Engine's REF_CHARACTERISTIC. The same channel at Address 512 would be listed
                    // under REF_MEASUREMENT instead. This matches WriteMeasurements, which sends
                    // 1024 to WriteCharacteristic and the other handled codes through the
                    // measurement path.
                    foreach (KeyValuePair<string, A2LGen.MapCurveRecord> channelPair in this.Measurements.Channels)
                    {
                        A2LGen.MapCurveRecord channel = channelPair.Value;
                        // Channels whose Address is exactly 1024 are listed under
                        // REF_CHARACTERISTIC together with the calibration entries; every other
                        // address goes to REF_MEASUREMENT further down, so each channel appears in
                        // exactly one of the two lists.
                        if (channel.GroupIds.Contains(groupEntry.Id) && channel.Address == 1024)
                        {
                            this.output.Append(indent).Append("\t").Append("\t")
                                .Append(channel.FactoryName)
                                .Append(StaticClass.NewLine);
                        }
                    }

                    // The characteristic list is closed before the REF_MEASUREMENT pre-scan runs,
                    // so the two reference lists sit side by side inside the GROUP block and are
                    // never nested.
                    this.output.Append(indent).Append("\t").Append("/end REF_CHARACTERISTIC")
                        .Append(StaticClass.NewLine);
                    // This pre-scan exists so that REF_MEASUREMENT is emitted only when it has at
                    // least one entry; a group whose channels all sit at address 1024 gets no
                    // empty REF_MEASUREMENT block.
                    bool hasMeasurements = false;
                    foreach (KeyValuePair<string, A2LGen.MapCurveRecord> channelPair in this.Measurements.Channels)
                    {
                        A2LGen.MapCurveRecord channel = channelPair.Value;
                        // This test must stay identical to the one in the emitting loop below,
                        // otherwise the block could open and then stay empty, or entries could be
                        // dropped.
                        if (channel.GroupIds.Contains(groupEntry.Id) && channel.Address != 1024)
                        {
                            // Stopping at the first match is enough, because only presence matters
                            // here. The emitting loop below writes every match anyway.
                            hasMeasurements = true;
                            break;
                        }
                    }
                    
                    // When no channel matched, the block goes straight from /end
                    // REF_CHARACTERISTIC to /end GROUP.
                    if (hasMeasurements)
                    {
                        this.output.Append(indent).Append("\t").Append("/begin REF_MEASUREMENT")
                            .Append(StaticClass.NewLine);
                        foreach (KeyValuePair<string, A2LGen.MapCurveRecord> channelPair in this.Measurements.Channels)
                        {
                            A2LGen.MapCurveRecord channel = channelPair.Value;
                            if (channel.GroupIds.Contains(groupEntry.Id) && channel.Address != 1024)
                            {
                                // Only FactoryName is written. It is the same name
                                // WriteMeasurement puts after /begin MEASUREMENT, so the reference
                                // resolves to that block.
                                this.output.Append(indent).Append("\t").Append("\t")
                                    .Append(channel.FactoryName)
                                    .Append(StaticClass.NewLine);
                            }
                        }

                        this.output.Append(indent).Append("\t").Append("/end REF_MEASUREMENT")
                            .Append(StaticClass.NewLine);
                    }

                    // Every group that passed the membership test reaches this line, whether or
                    // not a REF_MEASUREMENT list was written.
                    this.output.Append(indent).Append("/end GROUP")
                        .Append(StaticClass.NewLine);
                    // A blank line separates consecutive blocks in the output.
                    this.output.Append(StaticClass.NewLine);
                }
            }

            // Root Group Definition
            this.output.Append(indent).Append("/begin GROUP Calibration \"All the calibration parameters and table\"")
                .Append(StaticClass.NewLine);
            // ROOT marks Calibration as a top-level group. The group blocks above carry no ROOT
            // keyword and appear only as its sub-groups.
            this.output.Append(indent).Append("\t").Append("ROOT")
                .Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("/begin SUB_GROUP")
                .Append(StaticClass.NewLine);
            // This walks calibrationGroups.Groups again instead of remembering which ids passed
            // the first time. Both passes therefore rely on the collections not changing between
            // them.
            foreach (KeyValuePair<string, A2LGen.GroupEntry> item in this.calibrationGroups.Groups)
            {
                A2LGen.GroupEntry groupEntry = item.Value;
                // This repeats the membership test used for the group blocks, so that every
                // sub-group listed here has a matching GROUP block above.
                if (this.Groups.GroupIds.Contains(groupEntry.Id) || this.calibrationCurves.GroupNames.Contains(groupEntry.Id) || this.calibrationMaps.GroupNames.Contains(groupEntry.Id) || this.sharedAxes.GroupIds.Contains(groupEntry.Id) || this.Measurements.GroupIds.Contains(groupEntry.Id))
                {
                    // Only the Id is listed here. The quoted VariableName appears once, in the
                    // group's own header line.
                    this.output.Append(indent).Append("\t").Append("\t")
                        .Append(groupEntry.Id)
                        .Append(StaticClass.NewLine);
                }
            }

            this.output.Append(indent).Append("\t").Append("/end SUB_GROUP")
                .Append(StaticClass.NewLine);
            this.output.Append(indent).Append("/end GROUP")
                .Append(StaticClass.NewLine);
            // Ends the groups section with one blank line, the same separator each group block
            // received.
            this.output.Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes a fixed set of record layouts and one conversion method that do not depend on any
        /// input data, so the output is the same on every call.
        /// </summary>
        private void WriteRecordLayouts()
        {
            // The indent string is taken once and used for every line below. The FNC_VALUES and
            // AXIS_PTS lines add one tab to it.
            string text = ChangeIndent(0);
            // Eight single-value layouts follow, one for each data type from UBYTE through
            // FLOAT64_IEEE. Each holds one value at position 1.
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueUnsignedByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueSignedByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueUnsignedWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueSignedWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The Long layouts use ULONG and SLONG. No curve or map layout below uses these types.
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueUnsignedLong")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 ULONG ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueSignedLong")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SLONG ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The two float layouts use the IEEE single and double types, FLOAT32_IEEE and
            // FLOAT64_IEEE.
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueFLOAT32_IEEE")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 FLOAT32_IEEE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueFLOAT64_IEEE")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 FLOAT64_IEEE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // Curve layouts place the axis points at position 1 and the function values at
            // position 2, which is the order they take in memory.
            this.output.Append(text).Append("/begin RECORD_LAYOUT CurveByte")
                .Append(StaticClass.NewLine);
            // INDEX_INCR stores the axis points with increasing index. ROW_DIR with DIRECT
            // addressing stores the values row by row at the given address.
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 2 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The signed variants differ only in using SBYTE or SWORD in place of UBYTE or UWORD.
            // The positions stay the same.
            this.output.Append(text).Append("/begin RECORD_LAYOUT CurveSignedByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 2 SBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The Equi layouts and the _Com_Ax layouts carry only function values and no axis
            // points.
            this.output.Append(text).Append("/begin RECORD_LAYOUT CurveByteEqui")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The Word layouts repeat the byte pattern with UWORD, so within each curve layout the
            // axis points and the values share one data type.
            this.output.Append(text).Append("/begin RECORD_LAYOUT CurveWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 2 UWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT CurveSignedWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 2 SWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // Map layouts use position 1 for the X axis, position 2 for the Y axis and position 3
            // for the values.
            this.output.Append(text).Append("/begin RECORD_LAYOUT MapByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            // AXIS_PTS_Y at position 2 places the Y axis points after the X axis points and before
            // the values at position 3.
            this.output.Append(text).Append("\t").Append("AXIS_PTS_Y 2 UBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 3 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT MapSignedByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_Y 2 SBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 3 SBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT MapByteEqui")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT MapWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_Y 2 UWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 3 UWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT MapSignedWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_Y 2 SWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 3 SWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // COEFFS 0 1 0 0 0 1 describes a rational function in which the physical value equals
            // the raw value, because only the linear numerator term and the constant denominator
            // term are 1. A raw value of 65, for example, gives 65.
            this.output.Append(text).Append("/begin COMPU_METHOD ASCII_COMPU_METHOD \"\"")
                .Append(StaticClass.NewLine);
            // RAT_FUNC gives the conversion type, "%6.2" the display format and the final empty
            // string the unit. The empty string on the header line is the long identifier.
            this.output.Append(text).Append("\t").Append("RAT_FUNC \"%6.2\" \"\"")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("COEFFS 0 1 0 0 0 1")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end COMPU_METHOD")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // WriteCharacteristic names this layout for its ASCII strings, so a rename must be
            // made there too. Each character is one UBYTE, and the characteristic's NUMBER line
            // sets how many there are.
            this.output.Append(text).Append("/begin RECORD_LAYOUT ValueStringRecordLayout")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // Four curve and four map _Com_Ax layouts follow with the same body for each element
            // type. Curve_Byte_Com_Ax and Map_Byte_Com_Ax, for example, both describe one UBYTE
            // value list.
            this.output.Append(text).Append("/begin RECORD_LAYOUT Curve_Byte_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Curve_Word_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Curve_SignedByte_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Curve_SignedWord_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Map_Byte_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Map_Word_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 UWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Map_SignedByte_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SBYTE ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Map_SignedWord_Com_Ax")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("FNC_VALUES 1 SWORD ROW_DIR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            // The Com_Axis layouts hold axis points alone, with no function values.
            this.output.Append(text).Append("/begin RECORD_LAYOUT Com_Axis_Byte")
                .Append(StaticClass.NewLine);
            // Each Com_Axis layout has a single AXIS_PTS_X line at position 1, in one of the four
            // integer types UBYTE, UWORD, SBYTE or SWORD.
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Com_Axis_Word")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Com_Axis_SignedByte")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SBYTE INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            this.output.Append(StaticClass.NewLine);
            this.output.Append(text).Append("/begin RECORD_LAYOUT Com_Axis_SignedWord")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("\t").Append("AXIS_PTS_X 1 SWORD INDEX_INCR DIRECT")
                .Append(StaticClass.NewLine);
            this.output.Append(text).Append("/end RECORD_LAYOUT")
                .Append(StaticClass.NewLine);
            // A blank line follows the last layout as well, as it does after every other block
            // written here.
            this.output.Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Group membership of a map is held in ReferencedNames, and WriteMeasurementGroups matches
        /// that list against group ids.
        /// </summary>
        internal struct CalibrationMapRecord
        {
            internal uint Address;
            internal uint Offset;
            internal uint Length;
            internal uint Flags;
            internal bool IsReadOnly;
            internal bool IsHidden;
            internal bool IsSigned;
            internal double LowerLimit;
            internal double UpperLimit;
            internal double Resolution;
            internal double Factor;
            internal double Bias;
            internal double MinValue;
            internal double MaxValue;
            internal double DefaultValue;
            internal int Precision;
            internal double StepSize;
            internal double ScaleA;
            internal double ScaleB;
            internal double ScaleC;
            internal int ColumnCount;
            internal bool IsCalibratable;
            internal uint Index;
            internal uint Order;
            /// <summary>
            /// Name is the text that a group block lists under REF_CHARACTERISTIC for this map.
            /// </summary>
            internal string Name;
            internal string LongIdentifier;
            internal string Unit;
            internal string Format2;
            internal string Conversion;
            internal string RecordLayout;
            internal string DataType;
            internal List<string> ReferencedNames;
            internal string BkpXScalingId;
            internal string Source;
            internal string Display;
            internal string Category;
            internal string Annotation;
            internal string Comment;
            internal string Function;
            internal string Group;
            internal string Owner;
            internal string XAxisName;
            internal string Tag;
        }

        /// <summary>
        /// GroupNames lists the ids of the groups this entry belongs to, and ReferenceName is the
        /// name written into a group's REF_CHARACTERISTIC list.
        /// </summary>
        internal struct AxisEntry
        {
            /// <summary>
            /// WriteAsGroup copies a channel's ByteSize into Access.
            /// </summary>
            internal uint Access;
            /// <summary>
            /// When the entry is built by WriteAsGroup, Priority holds the channel's
            /// SingleValueByteSize, the value WriteMeasurement prints in hex after ECU_ADDRESS.
            /// </summary>
            internal uint Priority;
            /// <summary>
            /// WriteGroups switches on this value, and WriteAsGroup fills it from the channel's
            /// Address, so this one field carries the kind code on both paths.
            /// </summary>
            internal uint Timeout;
            /// <summary>
            /// IsEnabled, IsRequired and IsDefault receive IsSigned, IsEquiSpaced and IsExportable,
            /// in that order, when WriteAsGroup builds the entry.
            /// </summary>
            internal bool IsEnabled;
            internal bool IsRequired;
            internal bool IsDefault;
            /// <summary>
            /// Minimum and Maximum take BreakPoint1Min and BreakPoint1Max, the limits that
            /// PrepareMeasurement computes from byte size and scaling.
            /// </summary>
            internal double Minimum;
            internal double Maximum;
            /// <summary>
            /// Increment and Tolerance take BreakPoint2Min and BreakPoint2Max. PrepareMeasurement
            /// copies these from the computed limits when both are 0.
            /// </summary>
            internal double Increment;
            internal double Tolerance;
            /// <summary>
            /// WriteAsGroup sets this to the channel's FactoryName, so it matches the name used in
            /// the other sections.
            /// </summary>
            internal string ReferenceName;
            /// <summary>
            /// Label, Symbol and Note hold the VariableName, Description and Unit of a copied
            /// channel.
            /// </summary>
            internal string Label;
            internal string Symbol;
            internal string Note;
            /// <summary>
            /// Prefix holds the FormatString and Suffix the scaling id Format3. A byte-size format
            /// set by PrepareMeasurement therefore travels with the entry.
            /// </summary>
            internal string Prefix;
            internal string Suffix;
            /// <summary>
            /// Version receives the channel's ReferenceChannel.
            /// </summary>
            internal string Version;
            /// <summary>
            /// WriteAsGroup does not set this list.
            /// </summary>
            internal List<string> GroupNames;
        }
    }
}
