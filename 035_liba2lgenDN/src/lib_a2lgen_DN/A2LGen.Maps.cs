namespace lib_a2lgen_DN;

using System;

using System.Text.RegularExpressions;

public partial class A2LGen
{
  /// <summary>
  /// Writes one map: three conversion methods (values, bkpX and bkpY), then the CHARACTERISTIC with
  /// its two axis descriptions and tool data. The conversion names it writes are the ones the
  /// CHARACTERISTIC refers to, so they must stay in step.
  /// </summary>
  private void WriteCharacteristic(CalibrationMapRecord o)
  {
    string p, q = "", r;
    string s = ChangeIndent(0);
    int start = output.Length;
    output.Append(s).Append( "/begin COMPU_METHOD ");
    output.Append(o.Name).Append(".val.CONV \"Conversione valori\"").Append(StaticClass.NewLine);
    ScalingEntry u = default;
    ScalingEntry t, v, w;
    string ad, ae, af;
    // For a table-based layout the conversion is a verbal table referenced by the layout name. The
    // scaling is then given fixed limits (Min 1, Max 0, MinEdit 0, MaxEdit 1) and the value format
    // is "%3.0".
    if (tableNames.Contains(o.RecordLayout))
    {
      ad = "\"%3.0\"";
      output.Append(s).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COMPU_TAB_REF ").Append(o.RecordLayout).Append( StaticClass.NewLine);
      u.Id = o.RecordLayout;
      scalingList.ScalingsById.TryGetValue(u.Id, out t);
      t.Min = 1.0;
      t.Max = 0.0;
      t.MinEdit = 0.0;
      t.MaxEdit = 1.0;
    }
    else
    {
      ad = Format(o.Conversion);
      output.Append(s).Append("\t").Append( "RAT_FUNC ").Append(ad).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "\"").Append(o.LongIdentifier).Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      u.Id = o.RecordLayout;
      // A missing scaling stops the method here after logging a warning and counting an error; the
      // lines already written for this map are removed, and nothing further is written.
      if (!scalingList.ScalingsById.ContainsKey(u.Id)) {
        warnings.Append("Var_ScalingID >").Append(o.RecordLayout).Append( "< not found!!! Variable name : ");
        warnings.Append(o.Name).Append( StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      t = scalingList.ScalingsById[u.Id];
      // The COEFFS are emitted in the order 0, -MaxEdit, Max, 0, MinEdit, -Min. The fixed-axis
      // loops below evaluate the same arrangement, so changing one side without the other makes
      // the points and the conversion disagree.
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(s).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    output.Append(s).Append("/begin COMPU_METHOD ");
    output.Append(o.Name).Append(".bkpX.CONV \"Conversione bkpX\"").Append(StaticClass.NewLine);
    // The bkpX conversion follows the same pattern as the value conversion, driven by
    // BkpXScalingId. Its scaling is kept in v for the fixed-axis points below.
    if (tableNames.Contains(o.BkpXScalingId))
    {
      ae = "\"%3.0\"";
      output.Append(s).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COMPU_TAB_REF ").Append(o.BkpXScalingId).Append( StaticClass.NewLine);
      u.Id = o.BkpXScalingId;
      // Unlike the value case, this indexer lookup has no existence check before it.
      v = t = scalingList.ScalingsById[u.Id];
      v.Min = 1.0;
      v.Max = 0.0;
      v.MinEdit = 0.0;
      v.MaxEdit = 1.0;
    }
    else
    {
      ae = Format(o.Annotation);
      output.Append(s).Append("\t").Append( "RAT_FUNC ").Append(ae).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "\"").Append(o.Display).Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      u.Id = o.BkpXScalingId;
      if (!scalingList.ScalingsById.ContainsKey(u.Id))
      {
        warnings.Append("BreakPoint1_ScalingID >").Append(o.BkpXScalingId).Append( "< not found!!! Variable name : ");
        warnings.Append(o.Name).Append( StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      v = t = scalingList.ScalingsById[u.Id];
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(s).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    output.Append(s).Append("/begin COMPU_METHOD ");
    output.Append(o.Name).Append(".bkpY.CONV \"Conversione bkpY\"").Append(StaticClass.NewLine);
    // The bkpY conversion follows the same pattern, driven by Source. Its scaling is kept in w for
    // the bkpY fixed-axis points.
    if (tableNames.Contains(o.Source))
    {
      af = "\"%3.0\"";
      output.Append(s).Append("\t").Append( "TAB_VERB ").Append("\"").Append("%3.0").Append( "\"").Append(" ").Append("\"").Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COMPU_TAB_REF ").Append(o.Source).Append( StaticClass.NewLine);
      u.Id = o.Source;
      w = t = scalingList.ScalingsById[u.Id];
      w.Min = 1.0;
      w.Max = 0.0;
      w.MinEdit = 0.0;
      w.MaxEdit = 1.0;
    } else
    {
      af = Format(o.Comment);
      output.Append(s).Append("\t").Append( "RAT_FUNC ").Append(af).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "\"").Append(o.Category).Append( "\"").Append(StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "COEFFS").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      u.Id = o.Source;
      if (!scalingList.ScalingsById.ContainsKey(u.Id))
      {
        warnings.Append("BreakPoint2_ScalingID >").Append(o.Source).Append( "< not found!!! Variable name : ");
        warnings.Append(o.Name).Append(StaticClass.NewLine);
        errorCount++;
        output.Length = start;
        return;
      }
      w = t = scalingList.ScalingsById[u.Id];
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.MaxEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.Max, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(t.MinEdit, 'f')).Append( StaticClass.NewLine);
      output.Append(s).Append("\t").Append( FormatDouble(-1.0 * t.Min, 'f')).Append( StaticClass.NewLine);
    }
    output.Append(s).Append("/end COMPU_METHOD").Append( StaticClass.NewLine);


    output.Append(s).Append( "/begin CHARACTERISTIC ");
    output.Append(o.Name).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "\"").Append(o.Format2).Append( "\"").Append(StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "MAP").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "0x").Append(o.Length.ToString("X")).Append( StaticClass.NewLine);

    // The record layout comes from Flags and the two booleans. Flags 3 with IsCalibratable gives
    // the equidistant byte layout, other Flags 3 values give a byte layout, and Flags 5 gives a
    // word layout. In both of the last two, IsReadOnly selects the signed form. Any other Flags
    // value leaves q empty.
    if ((o.Flags == 3) && o.IsCalibratable) {
      q = "MapByteEqui";
    } else  if ((o.Flags == 3) && !o.IsCalibratable) {
      q = !o.IsReadOnly ? "MapByte" : "MapSignedByte";
    } else if (o.Flags == 5) {
      q = !o.IsReadOnly ? "MapWord" : "MapSignedWord";
    }
    output.Append(s).Append("\t").Append( q).Append( StaticClass.NewLine);

    output.Append(s).Append("\t").Append( "0").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( o.Name).Append( ".val.CONV").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( FormatDouble(o.Resolution, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( FormatDouble(o.Factor, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "EXTENDED_LIMITS").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( FormatDouble(o.LowerLimit, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( FormatDouble(o.UpperLimit, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "FORMAT ").Append(ad).Append( StaticClass.NewLine);
    // DISPLAY_IDENTIFIER is written only when Unit matches the identifier pattern, so a Unit that
    // does not match is dropped silently.
    if (Regex.Match(o.Unit, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success) {
      output.Append(s).Append("\t").Append( "DISPLAY_IDENTIFIER ").Append(o.Unit).Append( StaticClass.NewLine);
    }

    output.Append(s).Append("\t").Append( "/begin AXIS_DESCR /* bkpX */").Append( StaticClass.NewLine);
    // An empty Group becomes NO_INPUT_QUANTITY, so the axis line always has an input quantity.
    p = string.IsNullOrEmpty(o.Group) ? "NO_INPUT_QUANTITY" : o.Group;
    // Only the Flags 3 with IsCalibratable case uses a fixed axis. This matches the layout choice
    // above and the point list below.
    output.Append(s).Append("\t").Append("\t").Append((((o.Flags == 3) && o.IsCalibratable) ? "FIX_AXIS " : "STD_AXIS ")).Append(p).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(o.Name).Append( ".bkpX.CONV").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(o.Precision).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.MaxValue, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.DefaultValue, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.Bias, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.MinValue, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("FORMAT ").Append(ae).Append( StaticClass.NewLine);
    if ((o.Flags == 3) && o.IsCalibratable) {
      output.Append(s).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      StaticClass.GetValueRange((int) o.Offset, o.IsReadOnly, out double ab, out double ac);
      // The points are spread evenly from Bias to MinValue, Precision of them in all. With Bias 0,
      // MinValue 100 and Precision 5 the step is 25, giving 0, 25, 50, 75 and 100.
      double z = (o.MinValue - o.Bias) / (o.Precision - 1);
      int x = 0;
      for (; x < o.Precision; ++x) {
        var y = o.Bias + (z * x);
        // Each fixed point is the axis value y pushed through the rational function built from the
        // bkpX scaling, (Max - MaxEdit*y) / (MinEdit*y - Min), then clamped to the range
        // GetValueRange gives for Offset and IsReadOnly. With MaxEdit 0, Max 10, MinEdit 0 and Min
        // -2, every y maps to 10 / 2 = 5.
        var aa = ((-v.MaxEdit * y) + v.Max) / ((v.MinEdit * y) + (-v.Min));
        if (aa > ac) {
          aa = ac;
        } else {
          if (aa < ab) {
            aa = ab;
          }
        }
        output.Append(s).Append("\t").Append("\t").Append("\t").Append( FormatDouble(aa, 'f')).Append( StaticClass.NewLine);
      }
      output.Append(s).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);
    }
    // Index 1 to 4 selects the bkpX monotony. An Index of 0 writes no MONOTONY line and no
    // warning, while any other value is logged and counted as an error.
    switch (o.Index) {
      case 1:
        r = "MON_INCREASE";
        break;
      case 2:
        r = "MON_DECREASE";
        break;
      case 3:
        r = "STRICT_INCREASE";
        break;
      case 4:
        r = "STRICT_DECREASE";
        break;
      default:
        r = "";
        break;
    }
    if (!string.IsNullOrEmpty(r)) {
      output.Append(s).Append("\t").Append("\t").Append("MONOTONY ").Append(r).Append( StaticClass.NewLine);
    } else {
      if (o.Index != 0) {
        warnings.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(o.Name);
        warnings.Append( StaticClass.NewLine);
        errorCount++;
      }
    }
    output.Append(s).Append("\t").Append( "/end AXIS_DESCR").Append( StaticClass.NewLine);

    output.Append(s).Append("\t").Append( "/begin AXIS_DESCR /* bkpY */").Append( StaticClass.NewLine);
    // q is reused here for the bkpY input quantity, and the same empty-to-NO_INPUT_QUANTITY rule
    // applies using Owner.
    q = string.IsNullOrEmpty(o.Owner) ? "NO_INPUT_QUANTITY" : o.Owner;
    output.Append(s).Append("\t").Append("\t").Append((((o.Flags == 3) && o.IsCalibratable) ? "FIX_AXIS " : "STD_AXIS ")).Append(q).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(o.Name).Append( ".bkpY.CONV").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(o.ColumnCount).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.ScaleB, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.ScaleC, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.StepSize, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append(FormatDouble(o.ScaleA, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("FORMAT ").Append(af).Append( StaticClass.NewLine);
    if ((o.Flags == 3) && o.IsCalibratable) {
      output.Append(s).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      StaticClass.GetValueRange((int) o.Offset, o.IsReadOnly, out double ab, out double ac);
      // The bkpY points run from StepSize to ScaleA in ColumnCount even steps. With StepSize 10,
      // ScaleA 40 and ColumnCount 4 the step is 10, giving 10, 20, 30 and 40.
      double z = (o.ScaleA - o.StepSize) / (o.ColumnCount - 1);
      int x = 0;
      for (; x < o.ColumnCount; ++x) {
        var y = o.StepSize + (z * x);
        // The bkpY points use the same rational function with the bkpY scaling w, clamped to the
        // same Offset-based range as bkpX.
        var aa = ((-w.MaxEdit * y) + w.Max) / ((w.MinEdit * y) + (-w.Min));
        if (aa > ac) {
          aa = ac;
        } else {
          if (aa < ab) {
            aa = ab;
          }
        }
        output.Append(s).Append("\t").Append("\t").Append("\t").Append( FormatDouble(aa, 'f')).Append( StaticClass.NewLine);
      }
      output.Append(s).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append( StaticClass.NewLine);

      // The bkpY MONOTONY line and its range warning sit inside the fixed-axis branch, so a
      // standard bkpY axis never gets one and Order is not checked.
      switch (o.Order) {
        case 1:
          r = "MON_INCREASE";
          break;
        case 2:
          r = "MON_DECREASE";
          break;
        case 3:
          r = "STRICT_INCREASE";
          break;
        case 4:
          r = "STRICT_DECREASE";
          break;
        default:
          r = "";
          break;
      }
      if (!string.IsNullOrEmpty(r)) {
        output.Append(s).Append("\t").Append("\t").Append("MONOTONY ").Append(r).Append( StaticClass.NewLine);
      } else {
        if (o.Order != 0) {
          warnings.Append("BreakPoint2_Monotonicity out of range! Variable name : ").Append(o.Name);
          warnings.Append(StaticClass.NewLine);

          errorCount++;
        }
      }
    }
    output.Append(s).Append("\t").Append( "/end AXIS_DESCR").Append( StaticClass.NewLine);


    output.Append(s).Append("\t").Append( "/begin IF_DATA ASAP1B_CCP").Append( StaticClass.NewLine);
    // The blob covers Length bytes starting at Address, and Length is written in hexadecimal as in
    // the header.
    output.Append(s).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(o.Length.ToString("X")).Append( " ").Append(FormatPlain(o.Address)).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "/end IF_DATA").Append( StaticClass.NewLine);


    output.Append(s).Append("\t").Append( "/begin IF_DATA CANAPE_EXT").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("100").Append( StaticClass.NewLine);
    p = o.Name;
    // Square brackets in the name are rewritten for the link map symbol. For example, a[2] becomes
    // a._2_.
    p = p.Replace("[", "._");
    p = p.Replace("]", "_");
    output.Append(s).Append("\t").Append("\t").Append("LINK_MAP ").Append(p).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("0x").Append(o.Length.ToString("X")).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("0").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("1").Append( StaticClass.NewLine);
    // The address form depends on IsReadOnly as well as Address.
    output.Append(s).Append("\t").Append("\t").Append(HexCode((int) o.Address, o.IsReadOnly)).Append(StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("0x0").Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(o.Resolution, 'f')).Append( " ").Append(FormatDouble(o.Factor, 'f')).Append( StaticClass.NewLine);
    output.Append(s).Append("\t").Append( "/end IF_DATA").Append( StaticClass.NewLine);

    output.Append(s).Append("/end CHARACTERISTIC").Append( StaticClass.NewLine);
  }

  /// <summary>
  /// When o is false only Flags 3 and 5 maps go through WriteCharacteristic. When o is true only
  /// Flags 63 and 65 maps go through the extended writer. Every other map is skipped in both
  /// passes.
  /// </summary>
  private void WriteAll(bool o)
  {
    foreach (var q in calibrationMaps.Maps)
    {
      var r = q.Value;

      if (!o) {
        if (r.Flags is 3 or 5)
        {
          WriteCharacteristic(r);
          // A blank line separates each written map from the next.
          output.Append(StaticClass.NewLine);
        }

        continue;
      }

      if (r.Flags is 63 or 65)
      {
        WriteCharacteristic2(r);
        output.Append(StaticClass.NewLine);
      }
    }
    output.Append(StaticClass.NewLine);
  }
}
