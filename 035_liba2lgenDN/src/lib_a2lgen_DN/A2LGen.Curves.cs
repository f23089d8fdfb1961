/*
 * Writes A2L text for calibration curves and value blocks into the shared output builder. Each
 * problem found adds a line to warnings and raises errorCount. A record is written as its
 * conversion blocks first, then a CHARACTERISTIC that names them as FactoryName.val.CONV and
 * FactoryName.bkp.CONV, so those names must match on both sides. A scaling id listed in tableNames
 * gives a verbal-table conversion. Any other id must exist in scalingList.ScalingsById, or the
 * writer cuts output back to where the record began and returns. The two loops at the end pick
 * records by a numeric DataType or Flags code and hand each one to a value-block writer.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        #region A2L File Creation

        #region Curves

        /// <summary>
        /// Writes one curve as three consecutive blocks: the value conversion, the breakpoint
        /// conversion and the CURVE characteristic with its axis. If either scaling id is neither a
        /// table name nor a known scaling, the whole record is dropped. Only the monotonicity check
        /// can warn while still keeping the record.
        /// </summary>
        private void WriteCurveCharacteristic2(CurveRecord ObjSingleLable)
        {
            string strSymLink;
            string strVarType = "";
            string strConv;
            string strCalFormat;

            int loop;
            double inc, iCalVal, ActualVal;
            double maxRaw, minRaw;

            string s = ChangeIndent(0);

            // The position where this record's text begins. Both missing-scaling exits cut output
            // back to it, so records written earlier stay intact.
            int start = output.Length;
            output.Append(s).Append("/begin COMPU_METHOD ");
            output.Append(ObjSingleLable.FactoryName).Append(".val.CONV \"Conversione valori\"").Append(StaticClass.NewLine);

            ScalingEntry objScaling, calScaling = default, axisScaling;

            // The conversion type is chosen only by whether the id is among tableNames. A table id
            // is referenced by name through COMPU_TAB_REF and needs no numeric limits in the
            // output.
            if (tableNames.Contains(ObjSingleLable.ScalingId))
            {
                strCalFormat = "\"%3.0\"";
                output.Append(s).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("COMPU_TAB_REF ").Append(ObjSingleLable.ScalingId).Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLable.ScalingId;
                scalingList.ScalingsById.TryGetValue(calScaling.Id, out objScaling);
                objScaling.Min = 1.000;
                objScaling.Max = 0.000;
                objScaling.MinEdit = 0.000;
                objScaling.MaxEdit = 1.000;
            }
            else
            {
                // This format string is kept for the FORMAT line of the characteristic, so the
                // value conversion and the characteristic show the same format.
                strCalFormat = this.Format(ObjSingleLable.Format4);

                output.Append(s).Append("\t").Append("RAT_FUNC ").Append(strCalFormat).Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("\"").Append(ObjSingleLable.Unit).Append("\"").Append(StaticClass.NewLine);
                // The six values after COEFFS are a to f of (a x² + b x + c)/(d x² + e x + f), one
                // per line: a = 0, b = -MaxEdit, c = Max, d = 0, e = MinEdit, f = -Min. The
                // breakpoint list further down evaluates this same rational form.
                output.Append(s).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("0").Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLable.ScalingId;

                // The id is checked before the indexer below, so the indexer is reached only for
                // an id the dictionary holds.
                if (!scalingList.ScalingsById.ContainsKey(calScaling.Id))
                {
                    warnings.Append("Var_ScalingID >").Append(ObjSingleLable.ScalingId).Append("< not found!!! Variable name : ").Append(ObjSingleLable.FactoryName).Append(StaticClass.NewLine);
                    errorCount++;
                    output.Length = start;
                    // A missing scaling stops this record here, after the warning and count. The
                    // lines already written for it are removed, and nothing further is written,
                    // including the breakpoint conversion and the CHARACTERISTIC block.
                    return;
                }
                else
                {
                    objScaling = scalingList.ScalingsById[calScaling.Id];

                    // Worked case: MaxEdit -10, Max 0, MinEdit 0, Min -1 writes 10, 0, 0, 0, 1
                    // after the leading 0. The function is then (10x + 0)/(0x + 1), which is ten
                    // times the physical value.
                    output.Append(s).Append("\t").Append(FormatDouble(objScaling.MaxEdit * -1, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(objScaling.Max, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append("0").Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(objScaling.MinEdit, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(objScaling.Min * -1, 'f')).Append(StaticClass.NewLine);
                }
            }
            output.Append(s).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
            // BREAK 
            output.Append(s).Append("/begin COMPU_METHOD ");
            // The breakpoint conversion gets its own name, which the AXIS_DESCR block refers to
            // below. Renaming one side alone would leave the axis pointing at a missing
            // conversion.
            output.Append(ObjSingleLable.FactoryName).Append(".bkp.CONV \"Conversione bkp\"").Append(StaticClass.NewLine);

            string XaxisCalFormat;

            // The axis scaling goes through the same table-or-rational choice, keyed on the
            // breakpoint's own scaling id, independently of the value scaling.
            if (tableNames.Contains(ObjSingleLable.BreakPoint1ScalingId))
            {
                XaxisCalFormat = "\"%3.0\"";
                output.Append(s).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("COMPU_TAB_REF ").Append(ObjSingleLable.BreakPoint1ScalingId).Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLable.BreakPoint1ScalingId;
                // An id that the scaling list lacks gives an empty entry; its four limits are set
                // below.
                scalingList.ScalingsById.TryGetValue(calScaling.Id, out axisScaling);
                // With these four limits the breakpoint formula below becomes (-1·x + 0)/(0·x - 1)
                // = x. Table-scaled axes therefore write their breakpoints as the physical values
                // themselves.
                axisScaling.Min = 1.000;
                axisScaling.Max = 0.000;
                axisScaling.MinEdit = 0.000;
                axisScaling.MaxEdit = 1.000;

            }
            else
            {
                // Kept for the FORMAT line inside AXIS_DESCR.
                XaxisCalFormat = this.Format(ObjSingleLable.BreakPoint1Format);

                output.Append(s).Append("\t").Append("RAT_FUNC ").Append(XaxisCalFormat).Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("\"").Append(ObjSingleLable.BreakPoint1Unit).Append("\"").Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                output.Append(s).Append("\t").Append("0").Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLable.BreakPoint1ScalingId;

                if (!scalingList.ScalingsById.ContainsKey(calScaling.Id))
                {
                    warnings.Append("BreakPoint1_ScalingID >").Append(ObjSingleLable.BreakPoint1ScalingId).Append("< not found!!! Variable name : ").Append(ObjSingleLable.FactoryName).Append(StaticClass.NewLine);
                    errorCount++;
                    output.Length = start;
                    // A missing axis scaling also stops the record. The value conversion written
                    // above is removed with the rest of it.
                    return;
                }
                else
                {
                    // axisScaling keeps this entry because the FIX_AXIS_PAR_LIST loop reads its
                    // four limits to turn breakpoints into raw values.
                    axisScaling = scalingList.ScalingsById[calScaling.Id];

                    output.Append(s).Append("\t").Append(FormatDouble(axisScaling.MaxEdit * -1, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(axisScaling.Max, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append("0").Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(axisScaling.MinEdit, 'f')).Append(StaticClass.NewLine);
                    output.Append(s).Append("\t").Append(FormatDouble(axisScaling.Min * -1, 'f')).Append(StaticClass.NewLine);
                }

            }

            output.Append(s).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);

            output.Append(s).Append("/begin CHARACTERISTIC ");
            output.Append(ObjSingleLable.FactoryName).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\"").Append(ObjSingleLable.Description).Append("\"").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("CURVE").Append(StaticClass.NewLine);
            // The address is written as uppercase hex with no leading zeros, for example 4660
            // gives 0x1234.
            output.Append(s).Append("\t").Append("0x").Append(ObjSingleLable.Address.ToString("X")).Append(StaticClass.NewLine);
            // DataType 2 with equal spacing gives CurveByteEqui. DataType 2 without it gives
            // CurveByte or CurveSignedByte. DataType 4 gives CurveWord or CurveSignedWord whatever
            // its spacing.
            if ((ObjSingleLable.DataType == 2) && (ObjSingleLable.IsEquiSpaced == true))
            {
                strVarType = "CurveByteEqui";
            }
            else if ((ObjSingleLable.DataType == 2) && (ObjSingleLable.IsEquiSpaced == false))
            {
                strVarType = ((!ObjSingleLable.IsSigned) ? "CurveByte" : "CurveSignedByte");
            }
            else if (ObjSingleLable.DataType == 4)
            {
                strVarType = ((!ObjSingleLable.IsSigned) ? "CurveWord" : "CurveSignedWord");
            }
            // Any other DataType leaves strVarType empty, so this line carries only the indent.
            output.Append(s).Append("\t").Append(strVarType).Append(StaticClass.NewLine);
            // A fixed 0 fills the slot after the record layout name.
            output.Append(s).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append(ObjSingleLable.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            // Edit values are the ordinary limits; the MinValue and MaxValue pair is written after
            // EXTENDED_LIMITS.
            output.Append(s).Append("\t").Append(FormatDouble(ObjSingleLable.MinEditValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append(FormatDouble(ObjSingleLable.MaxEditValue, 'f')).Append(StaticClass.NewLine);

            output.Append(s).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append(FormatDouble(ObjSingleLable.MinValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append(FormatDouble(ObjSingleLable.MaxValue, 'f')).Append(StaticClass.NewLine);

            output.Append(s).Append("\t").Append("FORMAT ").Append(strCalFormat).Append(StaticClass.NewLine);
            
            //Add function identifier
            if (Regex.Match(ObjSingleLable.VariableName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                // Written only when VariableName matches StaticClass.IdentifierPattern, compared
                // without regard to case.
                output.Append(s).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(ObjSingleLable.VariableName).Append(StaticClass.NewLine);
            }

            output.Append(s).Append("\t").Append("/begin AXIS_DESCR").Append(StaticClass.NewLine);

            // A null or empty reference channel gives the NO_INPUT_QUANTITY placeholder, so the
            // axis always has an input entry.
            if (!string.IsNullOrEmpty(ObjSingleLable.BreakPoint1ReferenceChannel))
            {
                strSymLink = ObjSingleLable.BreakPoint1ReferenceChannel;
            }
            else
            {
                strSymLink = "NO_INPUT_QUANTITY";
            }


            // The same test that picked CurveByteEqui picks FIX_AXIS, which keeps the record
            // layout and the axis kind paired. Every other curve, including word curves, gets
            // STD_AXIS.
            if ((ObjSingleLable.DataType == 2) && (ObjSingleLable.IsEquiSpaced == true))
            {
                output.Append(s).Append("\t").Append("\t").Append("FIX_AXIS ").Append(strSymLink).Append(StaticClass.NewLine);
            }
            else
            {
                output.Append(s).Append("\t").Append("\t").Append("STD_AXIS ").Append(strSymLink).Append(StaticClass.NewLine);
            }


            output.Append(s).Append("\t").Append("\t").Append(ObjSingleLable.FactoryName).Append(".bkp.CONV").Append(StaticClass.NewLine);

            // Then come the breakpoint count, the breakpoint edit limits and, after
            // EXTENDED_LIMITS, the breakpoint min and max, in that order.
            output.Append(s).Append("\t").Append("\t").Append(ObjSingleLable.BreakPoint1Count).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append(FormatDouble(ObjSingleLable.BreakPoint1MinEdit, 'f')).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append(FormatDouble(ObjSingleLable.BreakPoint1MaxEdit, 'f')).Append(StaticClass.NewLine);

            output.Append(s).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append(FormatDouble(ObjSingleLable.BreakPoint1Min, 'f')).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append(FormatDouble(ObjSingleLable.BreakPoint1Max, 'f')).Append(StaticClass.NewLine);
            
            output.Append(s).Append("\t").Append("\t").Append("FORMAT ").Append(XaxisCalFormat).Append(StaticClass.NewLine);
           
            // Only FIX_AXIS curves get a parameter list. Standard axes end their description
            // without one.
            if ((ObjSingleLable.DataType == 2) && (ObjSingleLable.IsEquiSpaced == true))
            {
                output.Append(s).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);
                // minRaw and maxRaw bound the raw breakpoints written below, based on the single
                // value size and signedness.
                StaticClass.GetValueRange((int)ObjSingleLable.SingleValueByteSize, ObjSingleLable.IsSigned, out minRaw, out maxRaw);
                //Write the fix_axis_par_list
                inc = ((ObjSingleLable.BreakPoint1Max - ObjSingleLable.BreakPoint1Min) / (ObjSingleLable.BreakPoint1Count - 1));
                // Breakpoints are evenly spaced from BreakPoint1Min with step inc. For example,
                // Min 0, Max 100 and Count 5 give inc 25 and the values 0, 25, 50, 75 and 100. A
                // finite step needs at least two breakpoints.
                for (loop = 0; loop < ObjSingleLable.BreakPoint1Count; loop++)
                {
                    ActualVal = ObjSingleLable.BreakPoint1Min + inc * (loop);
                    // Each physical breakpoint is converted with the same coefficients as the
                    // .bkp.CONV block. With table limits it stays unchanged, so 25 stays 25 before
                    // clamping.
                    iCalVal = (-axisScaling.MaxEdit * ActualVal + axisScaling.Max) / ((axisScaling.MinEdit * ActualVal) + (-axisScaling.Min));
                    // A raw value above maxRaw is set to maxRaw, and one below minRaw is set to
                    // minRaw. The written list therefore stays inside the range of the stored
                    // type.
                    if (iCalVal > maxRaw)
                    {
                        iCalVal = maxRaw;
                    }
                    else if (iCalVal < minRaw)
                    {
                           iCalVal = minRaw;
                    }
                    output.Append(s).Append("\t").Append("\t").Append("\t").Append(FormatDouble(iCalVal,'f')).Append(StaticClass.NewLine);
                }
                output.Append(s).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);
            }

            // Check the monotony 
            switch (ObjSingleLable.BreakPoint1Monotonicity)
            {
                // Codes 1 to 4 map to the four monotony keywords; any other code leaves strConv
                // empty.
                case 1u:
                    strConv = "MON_INCREASE";
                    break;
                case 2u:
                    strConv = "MON_DECREASE";
                    break;
                case 3u:
                    strConv = "STRICT_INCREASE";
                    break;
                case 4u:
                    strConv = "STRICT_DECREASE";
                    break;
                default:
                    strConv = "";
                    break;
            }
            if (!string.IsNullOrEmpty(strConv))
            {
                output.Append(s).Append("\t").Append("\t").Append("MONOTONY ").Append(strConv).Append(StaticClass.NewLine);
            }
            else if (ObjSingleLable.BreakPoint1Monotonicity != 0)
            {
                // Code 0 writes no MONOTONY line and raises no warning. Any other unmapped code
                // warns and counts an error but keeps the record, since nothing is cut back here.
                warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(ObjSingleLable.FactoryName).Append(StaticClass.NewLine);
                errorCount++;
            }


            output.Append(s).Append("\t").Append("/end AXIS_DESCR").Append(StaticClass.NewLine);

            output.Append(s).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
            // The CCP blob gives address and total byte size. The size is taken from ByteSize, not
            // from the single value size used for the axis range.
            output.Append(s).Append("\t").Append("\t").Append("DP_BLOB 0x0 ").Append("0x").Append(ObjSingleLable.Address.ToString("X")).Append(" ").Append(FormatPlain(ObjSingleLable.ByteSize)).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);

            //Add Canape data extension

            output.Append(s).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
            // A fixed 100 opens the extension data.
            output.Append(s).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);

            string sNameWoPrefKez;
            sNameWoPrefKez = ObjSingleLable.FactoryName;
            // For example, a factory name tab[3] becomes tab._3_ in LINK_MAP.
            sNameWoPrefKez = sNameWoPrefKez.Replace("[", "._"); //For a2l they are not allowed, replace them
            sNameWoPrefKez = sNameWoPrefKez.Replace("]", "_");

            output.Append(s).Append("\t").Append("\t").Append("LINK_MAP ").Append(sNameWoPrefKez).Append(StaticClass.NewLine);


            // After the address come fixed fields around a HexCode derived from ByteSize and
            // signedness.
            output.Append(s).Append("\t").Append("\t").Append("0x").Append(ObjSingleLable.Address.ToString("X")).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append(HexCode((int)ObjSingleLable.ByteSize,ObjSingleLable.IsSigned)).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            // The DISPLAY range repeats the edit limits written in the characteristic header.
            output.Append(s).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(ObjSingleLable.MinEditValue, 'f')).Append(" ").Append(FormatDouble(ObjSingleLable.MaxEditValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);

            output.Append(s).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }
        #endregion

        #region Value blocks

        /// <summary>
        /// Scans every curve record but writes only DataType 72 or 74 ones as value blocks, each
        /// followed by a blank line. One more blank line ends the section even when nothing
        /// matched.
        /// </summary>
        private void WriteValueCharacteristics()
        {
            foreach (KeyValuePair<string, CurveRecord> C in calibrationCurves.Curves)
            {
                CurveRecord ObjSingCharac = C.Value;
                if ((ObjSingCharac.DataType == 72u) || (ObjSingCharac.DataType == 74u))
                {
                    WriteValueCharacteristic(ObjSingCharac);
                    output.Append(StaticClass.NewLine);
                }
            }
            output.Append(StaticClass.NewLine);
        }




        /// <summary>
        /// Writes a value conversion and a VAL_BLK characteristic with no axis. The long identifier
        /// is written as an empty quoted string on its own line, not on the name line as in the
        /// curve writer.
        /// </summary>
        private void WriteValueCharacteristic(CurveRecord ObjSingleLabelIETK)
        {
            string sNameWoPrefKez;
            string strCalFormat;

            string s2 = ChangeIndent(0);

            // As in the curve writer, this marks where the record starts so a missing scaling can
            // drop it whole.
            int start = output.Length;
            output.Append(s2).Append("/begin COMPU_METHOD ");
            output.Append(ObjSingleLabelIETK.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);

            ScalingEntry calScaling = default;

            // A table id gives a verbal-table conversion whose format is fixed. Only rational
            // conversions take their format from Format4.
            if (tableNames.Contains(ObjSingleLabelIETK.ScalingId))
            {
                strCalFormat = "\"%3.0\"";
                output.Append(s2).Append("\t").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(s2).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(s2).Append("\t").Append("COMPU_TAB_REF ").Append(ObjSingleLabelIETK.ScalingId).Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLabelIETK.ScalingId;
                scalingList.ScalingsById.TryGetValue(calScaling.Id, out ScalingEntry objScaling);
                objScaling.Min = 1.0;
                objScaling.Max = 0.0;
                objScaling.MinEdit = 0.0;
                objScaling.MaxEdit = 1.0;
            }
            else
            {
                strCalFormat = this.Format(ObjSingleLabelIETK.Format4);
                output.Append(s2).Append("\t").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(s2).Append("\t").Append("RAT_FUNC ").Append(strCalFormat).Append(StaticClass.NewLine);
                output.Append(s2).Append("\t").Append("\"").Append(ObjSingleLabelIETK.Unit).Append("\"").Append(StaticClass.NewLine);
                output.Append(s2).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                // The 0 is coefficient a. It is followed by -MaxEdit, Max, 0, MinEdit and -Min for
                // b to f.
                output.Append(s2).Append("\t").Append("0").Append(StaticClass.NewLine);

                calScaling.Id = ObjSingleLabelIETK.ScalingId;


                if (!scalingList.ScalingsById.ContainsKey(calScaling.Id))
                {
                    warnings.Append("Var_ScalingID >").Append(ObjSingleLabelIETK.ScalingId).Append("< not found!!! Variable name : ").Append(ObjSingleLabelIETK.FactoryName).Append(StaticClass.NewLine);
                    errorCount++;
                    // An unknown non-table id drops everything written for this record and returns
                    // before the characteristic, so no VAL_BLK refers to a conversion that is not
                    // there.
                    output.Length = start;
                    return;
                }
                else
                {
                    // ContainsKey just succeeded, so this lookup finds the entry.
                    scalingList.ScalingsById.TryGetValue(calScaling.Id, out ScalingEntry objScaling);
                    output.Append(s2).Append("\t").Append(FormatDouble(objScaling.MaxEdit * -1, 'f')).Append(StaticClass.NewLine);
                    output.Append(s2).Append("\t").Append(FormatDouble(objScaling.Max, 'f')).Append(StaticClass.NewLine);
                    output.Append(s2).Append("\t").Append("0").Append(StaticClass.NewLine);
                    output.Append(s2).Append("\t").Append(FormatDouble(objScaling.MinEdit, 'f')).Append(StaticClass.NewLine);
                    output.Append(s2).Append("\t").Append(FormatDouble(objScaling.Min * -1, 'f')).Append(StaticClass.NewLine);
                }


            }
            output.Append(s2).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);

            output.Append(s2).Append("/begin CHARACTERISTIC ");
            output.Append(ObjSingleLabelIETK.FactoryName).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\"").Append(ObjSingleLabelIETK.Description).Append("\"").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("VAL_BLK").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("0x").Append(ObjSingleLabelIETK.Address.ToString("X")).Append(StaticClass.NewLine);

            // The layout name joins the sign prefix with a size suffix. For example, a signed
            // record with DataType 74 gives ValueSignedWord. Another DataType would add no suffix,
            // but the loop above passes only 72 and 74.
            string sCharType = ObjSingleLabelIETK.IsSigned ? "ValueSigned" : "ValueUnsigned";
            switch (ObjSingleLabelIETK.DataType)
            {
                case 72u:
                    sCharType += "Byte";
                    break;
                case 74u:
                    sCharType += "Word";
                    break;
            }

            output.Append(s2).Append("\t").Append(sCharType).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append(ObjSingleLabelIETK.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append(FormatDouble(ObjSingleLabelIETK.MinEditValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append(FormatDouble(ObjSingleLabelIETK.MaxEditValue, 'f')).Append(StaticClass.NewLine);
            // The element count comes from BreakPoint1Count along the first dimension with the
            // other two fixed at 1. For example, 8 gives "MATRIX_DIM 8 1 1 ".
            output.Append(s2).Append("\t").Append("MATRIX_DIM ").Append(FormatPlain(ObjSingleLabelIETK.BreakPoint1Count)).Append(" 1 1 ").Append(StaticClass.NewLine);

            output.Append(s2).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append(FormatDouble(ObjSingleLabelIETK.MinValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append(FormatDouble(ObjSingleLabelIETK.MaxValue, 'f')).Append(StaticClass.NewLine);

            // The FORMAT is the same string written in this record's conversion.
            output.Append(s2).Append("\t").Append("FORMAT ").Append(strCalFormat).Append(StaticClass.NewLine);

            //Add function identifier
            if (Regex.Match(ObjSingleLabelIETK.VariableName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(s2).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(ObjSingleLabelIETK.VariableName).Append(StaticClass.NewLine);
            }


            output.Append(s2).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
            // As for curves, the blob carries the address and ByteSize.
            output.Append(s2).Append("\t").Append("\t").Append("DP_BLOB 0x0 ").Append("0x").Append(ObjSingleLabelIETK.Address.ToString("X")).Append(" ").Append(FormatPlain(ObjSingleLabelIETK.ByteSize)).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);

            //Add Canape data extension
            output.Append(s2).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);

            // Brackets are rewritten as in the curve writer, for example tab[3] becomes tab._3_.
            sNameWoPrefKez = ObjSingleLabelIETK.FactoryName;
            sNameWoPrefKez = sNameWoPrefKez.Replace("[", "._");
            sNameWoPrefKez = sNameWoPrefKez.Replace("]", "_");
            output.Append(s2).Append("\t").Append("\t").Append("LINK_MAP ").Append(sNameWoPrefKez).Append(StaticClass.NewLine);

            output.Append(s2).Append("\t").Append("\t").Append("0x").Append(ObjSingleLabelIETK.Address.ToString("X")).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
            // HexCode gets ByteSize and IsSigned, the same inputs as in the curve block.
            output.Append(s2).Append("\t").Append("\t").Append(HexCode((int)ObjSingleLabelIETK.ByteSize, ObjSingleLabelIETK.IsSigned)).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(ObjSingleLabelIETK.MinEditValue, 'f')).Append(" ").Append(FormatDouble(ObjSingleLabelIETK.MaxEditValue, 'f')).Append(StaticClass.NewLine);
            output.Append(s2).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);


            output.Append(s2).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }
        #endregion
        /// <summary>
        /// Walks the calibration maps and writes those whose Flags is 73 or 75 through the
        /// WriteValueCharacteristic overload that takes a map record. A blank line follows each
        /// one, plus one at the end.
        /// </summary>
        private void WriteValueBlocks()
        {
            foreach (KeyValuePair<string, CalibrationMapRecord> C in calibrationMaps.Maps)
            {
                CalibrationMapRecord objSingCharac = C.Value;
                if ((objSingCharac.Flags == 73u) || (objSingCharac.Flags == 75u))
                {
                    WriteValueCharacteristic(objSingCharac);
                    output.Append(StaticClass.NewLine);
                }
            }
            output.Append(StaticClass.NewLine);
        }


        #endregion
    }
}
