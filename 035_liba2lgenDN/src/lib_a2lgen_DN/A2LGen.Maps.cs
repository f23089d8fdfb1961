/*
 * Writes A2L text into the shared output buffer for calibration maps, with warnings and errorCount
 * collecting problems along the way. WriteAll walks every map in calibrationMaps.Maps and picks
 * maps by their Flags value. In the non-extended pass it sends Flags 3 and 5 maps to
 * WriteCharacteristic and puts a blank line after each. WriteCharacteristic builds three
 * COMPU_METHOD blocks (values, bkpX, bkpY) from entries in scalingList or from tableNames. It then
 * writes one CHARACTERISTIC of type MAP that refers to those conversions by name, holds two
 * AXIS_DESCR blocks, and ends with two IF_DATA blocks.
 */
namespace lib_a2lgen_DN;

using System;

using System.Text.RegularExpressions;

public partial class A2LGen
{
  /// <summary>
  /// Emits everything for one map in a fixed order: val.CONV, bkpX.CONV, bkpY.CONV, then the
  /// CHARACTERISTIC. The CHARACTERISTIC and its axes name these conversions as
  /// "&lt;Name&gt;.val.CONV", "&lt;Name&gt;.bkpX.CONV" and "&lt;Name&gt;.bkpY.CONV", so renaming
  /// one side means renaming the other. If any of the three scaling ids is missing, the map is
  /// dropped whole, and a single scaling warning is logged for it.
  /// </summary>
  private void WriteCharacteristic(CalibrationMapRecord map)
  {
    string symbol, refName = "", monotony;
    string indent = ChangeIndent(0);
    // The buffer length before this map is saved, so that a failed scaling lookup can truncate
    // back to it and remove this map's earlier COMPU_METHOD blocks along with the current one.
    int start = output.Length;
    output.Append(indent).Append( "/begin COMPU_METHOD ");
    output.Append(map.Name).Append(".val.CONV \"Conversione valori\"").Append(StaticClass.NewLine);
    // One key variable is reused for all three lookups. Only its Id is set each time, from
    // RecordLayout, BkpXScalingId or Source in turn.
    ScalingEntry scalingKey = default;
    ScalingEntry scaling, bkpXScaling, bkpYScaling;
    string valueFormat, bkpXFormat, bkpYFormat;
    // When the record layout id is listed in tableNames, the value conversion is written as a
    // table reference to that id. No scaling entry is needed in that case, and the display format
    // is the fixed "%3.0".
    if (tableNames.Contains(map.RecordLayout))
    {
      valueFormat = "\"%3.0\"";
      // The format is written inside quotes, followed by an empty quoted string. valueFormat
      // already holds the quotes, so the later FORMAT line prints "%3.0" with them.
      output.Append(indent).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "COMPU_TAB_REF ").Append(map.RecordLayout).Append( StaticClass.NewLine);
      scalingKey.Id = map.RecordLayout;
      scalingList.ScalingsById.TryGetValue(scalingKey.Id, out scaling);
      // These four constants replace whatever the lookup returned, so a table-based conversion
      // works even when scalingList has no entry for the id.
      scaling.Min = 1.0;
      scaling.Max = 0.0;
      scaling.MinEdit = 0.0;
      scaling.MaxEdit = 1.0;
    }
    else
    {
      // valueFormat comes from Format(map.Conversion). It is used twice: here as the RAT_FUNC
      // format and later in the CHARACTERISTIC's FORMAT line.
      valueFormat = Format(map.Conversion);
      output.Append(indent).Append("\t").Append( "RAT_FUNC ").Append(valueFormat).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "\"").Append(map.LongIdentifier).Append( "\"").Append(StaticClass.NewLine);
      // COEFFS is followed by six values on separate lines: 0, -MaxEdit, Max, 0, MinEdit and -Min.
      // The first and fourth are always 0, which makes the function a ratio of two linear terms.
      output.Append(indent).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      scalingKey.Id = map.RecordLayout;
      // A missing scaling stops the method here after logging a warning and counting an error; the
      // lines already written for this map are removed, and nothing further is written.
      if (!scalingList.ScalingsById.ContainsKey(scalingKey.Id)) {
        warnings.Append("Var_ScalingID >").Append(map.RecordLayout).Append( "< not found!!! Variable name : ");
        warnings.Append(map.Name).Append( StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      scaling = scalingList.ScalingsById[scalingKey.Id];
      // The signs are flipped here for MaxEdit and Min only. The fixed-axis loops below repeat the
      // same signs, so both must change together.
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(indent).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    output.Append(indent).Append("/begin COMPU_METHOD ");
    output.Append(map.Name).Append(".bkpX.CONV \"Conversione bkpX\"").Append(StaticClass.NewLine);
    // The bkpX conversion follows the same pattern as the value conversion, driven by
    // BkpXScalingId. Its scaling is kept in bkpXScaling for the fixed-axis points below.
    if (tableNames.Contains(map.BkpXScalingId))
    {
      bkpXFormat = "\"%3.0\"";
      output.Append(indent).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "COMPU_TAB_REF ").Append(map.BkpXScalingId).Append( StaticClass.NewLine);
      scalingKey.Id = map.BkpXScalingId;
      // As in the value case, an id that the scaling list lacks gives an empty entry.
      scalingList.ScalingsById.TryGetValue(scalingKey.Id, out bkpXScaling);
      bkpXScaling.Min = 1.0;
      bkpXScaling.Max = 0.0;
      bkpXScaling.MinEdit = 0.0;
      bkpXScaling.MaxEdit = 1.0;
    }
    else
    {
      // On this path bkpXFormat comes from Format(map.Annotation), and the quoted text line uses
      // map.Display. The bkpX FORMAT line of the first AXIS_DESCR reuses bkpXFormat.
      bkpXFormat = Format(map.Annotation);
      output.Append(indent).Append("\t").Append( "RAT_FUNC ").Append(bkpXFormat).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "\"").Append(map.Display).Append( "\"").Append(StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      scalingKey.Id = map.BkpXScalingId;
      if (!scalingList.ScalingsById.ContainsKey(scalingKey.Id))
      {
        warnings.Append("BreakPoint1_ScalingID >").Append(map.BkpXScalingId).Append( "< not found!!! Variable name : ");
        warnings.Append(map.Name).Append( StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      // Assigning to both names keeps bkpXScaling for the fixed-axis points. scaling serves only
      // to write the coefficient lines below.
      bkpXScaling = scaling = scalingList.ScalingsById[scalingKey.Id];
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(indent).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    output.Append(indent).Append("/begin COMPU_METHOD ");
    output.Append(map.Name).Append(".bkpY.CONV \"Conversione bkpY\"").Append(StaticClass.NewLine);
    // The bkpY conversion follows the same pattern, driven by Source. Its scaling is kept in bkpYScaling for
    // the bkpY fixed-axis points.
    if (tableNames.Contains(map.Source))
    {
      bkpYFormat = "\"%3.0\"";
      output.Append(indent).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "COMPU_TAB_REF ").Append(map.Source).Append( StaticClass.NewLine);
      scalingKey.Id = map.Source;
      scalingList.ScalingsById.TryGetValue(scalingKey.Id, out bkpYScaling);
      bkpYScaling.Min = 1.0;
      bkpYScaling.Max = 0.0;
      bkpYScaling.MinEdit = 0.0;
      bkpYScaling.MaxEdit = 1.0;
    } else
    {
      // On this path bkpYFormat comes from Format(map.Comment), and the quoted text line uses
      // map.Category. bkpYFormat is reused in the bkpY FORMAT line.
      bkpYFormat = Format(map.Comment);
      output.Append(indent).Append("\t").Append( "RAT_FUNC ").Append(bkpYFormat).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "\"").Append(map.Category).Append( "\"").Append(StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      scalingKey.Id = map.Source;
      if (!scalingList.ScalingsById.ContainsKey(scalingKey.Id))
      {
        warnings.Append("BreakPoint2_ScalingID >").Append(map.Source).Append( "< not found!!! Variable name : ");
        warnings.Append(map.Name).Append(StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      bkpYScaling = scaling = scalingList.ScalingsById[scalingKey.Id];
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(scaling.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(indent).Append("\t").Append( FormatDouble(-1.0 * scaling.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(indent).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    // Every scaling lookup has succeeded once execution gets here. Nothing from this point on
    // truncates the output; later problems only add warnings.
    output.Append(indent).Append( "/begin CHARACTERISTIC ");
    output.Append(map.Name).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "\"").Append(map.Format2).Append( "\"").Append(StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "MAP").Append( StaticClass.NewLine);
    // map.Length is printed as uppercase hex with a 0x prefix, for example 4660 becomes 0x1234.
    // The same hex text appears again in DP_BLOB and LINK_MAP.
    output.Append(indent).Append("\t").Append( "0x").Append(map.Length.ToString("X")).Append( StaticClass.NewLine);

    // The record layout comes from Flags and the two booleans. Flags 3 with IsCalibratable gives
    // the equidistant byte layout, other Flags 3 values give a byte layout, and Flags 5 gives a
    // word layout. In both of the last two, IsReadOnly selects the signed form. Any other Flags
    // value leaves refName empty.
    if ((map.Flags == 3) && map.IsCalibratable) {
      refName = "MapByteEqui";
    } else  if ((map.Flags == 3) && !map.IsCalibratable) {
      refName = !map.IsReadOnly ? "MapByte" : "MapSignedByte";
    } else if (map.Flags == 5) {
      refName = !map.IsReadOnly ? "MapWord" : "MapSignedWord";
    }
    // WriteAll only passes Flags 3 or 5 maps to this method, so when called from there refName is
    // never empty.
    output.Append(indent).Append("\t").Append( refName).Append( StaticClass.NewLine);

    output.Append(indent).Append("\t").Append( "0").Append( StaticClass.NewLine);
    // This name matches the first COMPU_METHOD written above.
    output.Append(indent).Append("\t").Append( map.Name).Append( ".val.CONV").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( FormatDouble(map.Resolution, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( FormatDouble(map.Factor, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "EXTENDED_LIMITS").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( FormatDouble(map.LowerLimit, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( FormatDouble(map.UpperLimit, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "FORMAT ").Append(valueFormat).Append( StaticClass.NewLine);
    // DISPLAY_IDENTIFIER is written only when map.Unit matches StaticClass.IdentifierPattern,
    // ignoring case. For any other Unit the line is left out.
    if (Regex.Match(map.Unit, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success) {
      output.Append(indent).Append("\t").Append( "DISPLAY_IDENTIFIER ").Append(map.Unit).Append( StaticClass.NewLine);
    }

    output.Append(indent).Append("\t").Append( "/begin AXIS_DESCR /* bkpX */").Append( StaticClass.NewLine);
    // An empty or null Group becomes NO_INPUT_QUANTITY.
    symbol = string.IsNullOrEmpty(map.Group) ? "NO_INPUT_QUANTITY" : map.Group;
    // FIX_AXIS is chosen under the same test as the MapByteEqui layout, Flags 3 with
    // IsCalibratable. Only then is a FIX_AXIS_PAR_LIST written below.
    output.Append(indent).Append("\t").Append("\t").Append((((map.Flags == 3) && map.IsCalibratable) ? "FIX_AXIS " : "STD_AXIS ")).Append(symbol).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(map.Name).Append( ".bkpX.CONV").Append( StaticClass.NewLine);
    // map.Precision is written as the bkpX point count, and the fixed-axis loop runs exactly that
    // many times.
    output.Append(indent).Append("\t").Append("\t").Append(map.Precision).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.MaxValue, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.DefaultValue, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append( StaticClass.NewLine);
    // Bias and MinValue, the two values after EXTENDED_LIMITS, are also the first and last axis
    // values that the fixed-axis loop spreads points across.
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.Bias, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.MinValue, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("FORMAT ").Append(bkpXFormat).Append( StaticClass.NewLine);
    if ((map.Flags == 3) && map.IsCalibratable) {
      output.Append(indent).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      // The clamp bounds depend only on Offset (cast to int) and IsReadOnly. Both axes therefore
      // share the same bounds.
      StaticClass.GetValueRange((int) map.Offset, map.IsReadOnly, out double rangeMin, out double rangeMax);
      // Points are spaced evenly from Bias to MinValue. With Bias 0, MinValue 100 and Precision 5,
      // the step is 25 and axisValue runs through 0, 25, 50, 75 and 100.
      double step = (map.MinValue - map.Bias) / (map.Precision - 1);
      int pointIndex = 0;
      for (; pointIndex < map.Precision; ++pointIndex) {
        var axisValue = map.Bias + (step * pointIndex);
        // Each fixed point is the axis value, axisValue, pushed through the rational function built from the
        // bkpX scaling, (Max - MaxEdit*axisValue) / (MinEdit*axisValue - Min), then clamped to the range
        // GetValueRange gives for Offset and IsReadOnly. With MaxEdit 0, Max 10, MinEdit 0 and Min
        // -2, every axisValue maps to 10 / 2 = 5.
        var point = ((-bkpXScaling.MaxEdit * axisValue) + bkpXScaling.Max) / ((bkpXScaling.MinEdit * axisValue) + (-bkpXScaling.Min));
        // A value above rangeMax is cut to rangeMax. Only otherwise is it checked against
        // rangeMin.
        if (point > rangeMax) {
          point = rangeMax;
        } else {
          if (point < rangeMin) {
            point = rangeMin;
          }
        }
        // For a table-based bkpX the constants set earlier give (-axisValue + 0) / (0 - 1), which
        // is just axisValue. The points are then the raw axis values, clamped.
        output.Append(indent).Append("\t").Append("\t").Append("\t").Append( FormatDouble(point, 'f')).Append( StaticClass.NewLine);
      }
      output.Append(indent).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);
    }
    // The bkpX MONOTONY line depends on map.Index. Unlike bkpY, it is checked for both FIX_AXIS
    // and STD_AXIS.
    switch (map.Index) {
      case 1:
        monotony = "MON_INCREASE";
        break;
      case 2:
        monotony = "MON_DECREASE";
        break;
      case 3:
        monotony = "STRICT_INCREASE";
        break;
      case 4:
        monotony = "STRICT_DECREASE";
        break;
      default:
        monotony = "";
        break;
    }
    if (!string.IsNullOrEmpty(monotony)) {
      output.Append(indent).Append("\t").Append("\t").Append("MONOTONY ").Append(monotony).Append( StaticClass.NewLine);
    } else {
      // Index 0 writes no MONOTONY and no warning. An Index outside 0 to 4 logs a warning and
      // counts an error, but this map's output is kept.
      if (map.Index != 0) {
        warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(map.Name);
        warnings.Append( StaticClass.NewLine);
        errorCount++;
      }
    }
    output.Append(indent).Append("\t").Append( "/end AXIS_DESCR").Append( StaticClass.NewLine);

    output.Append(indent).Append("\t").Append( "/begin AXIS_DESCR /* bkpY */").Append( StaticClass.NewLine);
    // refName is reused here for the bkpY input quantity, and the same empty-to-NO_INPUT_QUANTITY rule
    // applies using Owner.
    refName = string.IsNullOrEmpty(map.Owner) ? "NO_INPUT_QUANTITY" : map.Owner;
    output.Append(indent).Append("\t").Append("\t").Append((((map.Flags == 3) && map.IsCalibratable) ? "FIX_AXIS " : "STD_AXIS ")).Append(refName).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(map.Name).Append( ".bkpY.CONV").Append( StaticClass.NewLine);
    // map.ColumnCount is the bkpY point count, and the bkpY fixed-axis loop runs exactly that many
    // times.
    output.Append(indent).Append("\t").Append("\t").Append(map.ColumnCount).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.ScaleB, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.ScaleC, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.StepSize, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.ScaleA, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("FORMAT ").Append(bkpYFormat).Append( StaticClass.NewLine);
    if ((map.Flags == 3) && map.IsCalibratable) {
      output.Append(indent).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      StaticClass.GetValueRange((int) map.Offset, map.IsReadOnly, out double rangeMin, out double rangeMax);
      // Points are spaced evenly from StepSize to ScaleA. With StepSize 10, ScaleA 40 and
      // ColumnCount 4, the step is 10 and axisValue runs through 10, 20, 30 and 40.
      double step = (map.ScaleA - map.StepSize) / (map.ColumnCount - 1);
      int pointIndex = 0;
      for (; pointIndex < map.ColumnCount; ++pointIndex) {
        var axisValue = map.StepSize + (step * pointIndex);
        // The bkpY points use the same rational function with bkpYScaling, clamped to the
        // same Offset-based range as bkpX.
        var point = ((-bkpYScaling.MaxEdit * axisValue) + bkpYScaling.Max) / ((bkpYScaling.MinEdit * axisValue) + (-bkpYScaling.Min));
        if (point > rangeMax) {
          point = rangeMax;
        } else {
          if (point < rangeMin) {
            point = rangeMin;
          }
        }
        output.Append(indent).Append("\t").Append("\t").Append("\t").Append( FormatDouble(point, 'f')).Append( StaticClass.NewLine);
      }
      output.Append(indent).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      // The bkpY monotony sits inside the fixed-axis branch, so a STD_AXIS bkpY gets no MONOTONY
      // line and map.Order is not checked there. Order 0 is silent, while values outside 0 to 4
      // add a warning and count an error.
      switch (map.Order) {
        case 1:
          monotony = "MON_INCREASE";
          break;
        case 2:
          monotony = "MON_DECREASE";
          break;
        case 3:
          monotony = "STRICT_INCREASE";
          break;
        case 4:
          monotony = "STRICT_DECREASE";
          break;
        default:
          monotony = "";
          break;
      }
      if (!string.IsNullOrEmpty(monotony)) {
        output.Append(indent).Append("\t").Append("\t").Append("MONOTONY ").Append(monotony).Append( StaticClass.NewLine);
      } else {
        if (map.Order != 0) {
          warnings.Append("BreakPoint2_Monotonicity out of range! Variable name : ").Append(map.Name);
          warnings.Append(StaticClass.NewLine);

          errorCount++;
        }
      }
    }
    output.Append(indent).Append("\t").Append( "/end AXIS_DESCR").Append( StaticClass.NewLine);


    output.Append(indent).Append("\t").Append( "/begin IF_DATA ASAP1B_CCP").Append( StaticClass.NewLine);
    // DP_BLOB is written as 0x0, then the hex length, then map.Address as formatted by
    // FormatPlain.
    output.Append(indent).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(map.Length.ToString("X")).Append( " ").Append(FormatPlain(map.Address)).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "/end IF_DATA").Append( StaticClass.NewLine);


    output.Append(indent).Append("\t").Append( "/begin IF_DATA CANAPE_EXT").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("100").Append( StaticClass.NewLine);
    // Brackets in the map name are rewritten for LINK_MAP, so "tab[2]" becomes "tab._2_". The
    // opening bracket becomes "._" and the closing one becomes "_".
    symbol = map.Name;
    symbol = symbol.Replace("[", "._");
    symbol = symbol.Replace("]", "_");
    output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(symbol).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("0x").Append(map.Length.ToString("X")).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("0").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("1").Append( StaticClass.NewLine);
    // map.Address is cast to int and passed with IsReadOnly to HexCode. Its result is written as
    // is.
    output.Append(indent).Append("\t").Append("\t").Append(HexCode((int) map.Address, map.IsReadOnly)).Append(StaticClass.NewLine);
    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    // DISPLAY repeats Resolution and Factor, the same pair written as the CHARACTERISTIC's first
    // limits, after a leading 0.
    output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(map.Resolution, 'f')).Append( " ").Append(FormatDouble(map.Factor, 'f')).Append( StaticClass.NewLine);
    output.Append(indent).Append("\t").Append( "/end IF_DATA").Append( StaticClass.NewLine);

    output.Append(indent).Append("/end CHARACTERISTIC").Append( StaticClass.NewLine);
  }

  /// <summary>
  /// When extended is false only Flags 3 and 5 maps go through WriteCharacteristic. When extended is true only
  /// Flags 63 and 65 maps go through the extended writer. Every other map is skipped in both
  /// passes.
  /// </summary>
  private void WriteAll(bool extended)
  {
    // Maps are written in the order calibrationMaps.Maps enumerates them. The Flags test in each
    // pass decides which maps are written.
    foreach (var entry in calibrationMaps.Maps)
    {
      var map = entry.Value;

      if (!extended) {
        if (map.Flags is 3 or 5)
        {
          WriteCharacteristic(map);
          // The blank line is appended even when WriteCharacteristic returned early and truncated
          // its own output. A map with a missing scaling therefore still leaves one empty line.
          output.Append(StaticClass.NewLine);
        }

        // This continue keeps the non-extended pass from reaching the Flags 63/65 test below.
        continue;
      }

      if (map.Flags is 63 or 65)
      {
        WriteCharacteristic2(map);
        output.Append(StaticClass.NewLine);
      }
    }
    // One more blank line closes the pass after all maps, even when no map matched.
    output.Append(StaticClass.NewLine);
  }
}
