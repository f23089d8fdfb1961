/*
 * Builds the exportable shared-axis records from the "CalibrationSharedAxes" table, reading rows
 * in FactoryName order. Each column is mapped onto a field of a new AxisRecord, and the language
 * number selects the description columns. GroupID cells are split on ';' into both the record and
 * the GroupIds set. Exportable rows are checked for name, size, type, scaling ID and calibration
 * type. Failures are written to errorsb and clear result, while accepted rows are stored once per
 * name and copied into SharedAxes in ordinal key order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using lib_a2lgen_DN;

namespace Calibration.SharedAxes
{
  internal class MapCollection
  {
    /// <summary>
    /// Collects group IDs from every row read, whether or not the row is later accepted.
    /// </summary>
    internal readonly HashSet<string> GroupIds;
    /// <summary>
    /// Accepted axis records keyed by FactoryName, inserted in ordinal key order.
    /// </summary>
    internal readonly Dictionary<string, A2LGen.AxisRecord> SharedAxes;

    /// <summary>
    /// result starts true and becomes false on any rejected exportable row. Reading stops with an
    /// exception only if a cast or conversion fails, for example a DBNull cell in a string column.
    /// </summary>
    internal MapCollection(DataSet ds, int idLangDescr, StringBuilder errorsb, out bool result)
    {
      var dt = ds.Tables["CalibrationSharedAxes"];
      GroupIds = new HashSet<string>();
      SharedAxes = new Dictionary<string, A2LGen.AxisRecord>();
      result = true;

      var tmpdict = new Dictionary<string, A2LGen.AxisRecord>();
      string VarNameLX;
      string DescLX;
      var strIdLangDescr = idLangDescr.ToString();

      VarNameLX = "VarNameL" + strIdLangDescr;
      DescLX = "DescL" + strIdLangDescr;

      // The rows are sorted by FactoryName, so for a repeated name the first row in this order is
      // kept.
      foreach (var item in dt.Select("", "FactoryName"))
      {
        // Monotonicity stays 0 and IsExportable stays true when the table has no column for them.
        var tmp = new A2LGen.AxisRecord
        {
          GroupIds = new List<string>(),
          IsExportable = true,
          Monotonicity = 0
        };
        foreach (var column in dt.Columns.Cast<DataColumn>())
        {
          switch (column.ColumnName)
          {
            case "FactoryName":
              tmp.FactoryName = (string)item[column];
              break;
            case "Address":
              // Address is parsed as hex text, so "100" becomes 256.
              tmp.Address = Convert.ToUInt32(Convert.ToString(item[column]), 16);
              break;
            case var _ when column.ColumnName == VarNameLX:
              tmp.VariableName = (string)item[column];
              break;
            case var _ when column.ColumnName == DescLX:
              tmp.Description = (string)item[column];
              // Quotes are escaped with a backslash so the description can sit inside a quoted
              // string.
              if (tmp.Description.Contains("\""))
              {
                tmp.Description = tmp.Description.Replace("\"", "\\\"");
              }
              break;
            case "Type":
              tmp.DataType = Convert.ToUInt32(item[column]);
              break;
            case "NByte":
              tmp.ByteSize = Convert.ToUInt32(item[column]);
              break;
            case "NByteSingleValue":
              tmp.SingleValueByteSize = Convert.ToUInt32(item[column]);
              break;
            case "BreakPoint1_Min":
              tmp.MinValue = (double)item[column];
              break;
            case "BreakPoint1_Max":
              tmp.MaxValue = (double)item[column];
              break;
            case "BreakPoint1_MinEdit":
              tmp.MinEditValue = (double)item[column];
              break;
            case "BreakPoint1_MaxEdit":
              tmp.MaxEditValue = (double)item[column];
              break;
            case "BreakPoint1_Count":
              tmp.BreakPointCount = Convert.ToInt32(item[column]);
              break;
            case "Signed":
              tmp.IsSigned = (bool)item[column];
              break;
            case "ELFVarType":
              // IsEquiSpaced is true only for ELFVarType 3.
              tmp.IsEquiSpaced = Convert.ToUInt32(item[column]) == 3;
              break;
            case "GroupID":
              tmp.Unit = (string)item[column];
              // Empty pieces are kept, so "X;" adds X and an empty ID.
              var CalibIDlist = tmp.Unit.Split(';').ToList();
              tmp.GroupIds.AddRange(CalibIDlist);
              foreach (var ID in CalibIDlist)
              {
                GroupIds.Add(ID);
              }
              break;
            case "CalibrationTypeID":
              tmp.CalibrationTypeId = (string)item[column];
              break;
            case "BreakPoint1_ScalingID":
              tmp.ScalingId = (string)item[column];
              break;
            case "BreakPoint1_Unit":
              tmp.ReferenceChannel = (string)item[column];
              break;
            case "BreakPoint1_Format":
              tmp.BreakPointUnit = (string)item[column];
              break;
            case "BreakPoint1_ReferenceChannel":
              tmp.BreakPointFormat = (string)item[column];
              break;
            case "BreakPoint1_FactoryName":
              tmp.BreakPointScalingId = (string)item[column];
              break;
            case "Exportable":
              tmp.IsExportable = (bool)item[column];
              break;
            case "BreakPoint1_Monotonicity":
              tmp.Monotonicity = Convert.ToUInt32(item[column]);
              break;
            default:
              break;
          }
        }
        // add only if CalibrationExportable = true
        if (tmp.IsExportable == true)
        {
          // An entry is rejected if its name breaks the ANSI C rule, its size is 0, its type is
          // not 60 or 61, or its scaling ID or calibration type is empty.
          if (!Regex.Match(tmp.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success ||
              (tmp.ByteSize == 0) ||
              ((tmp.DataType != 60) && (tmp.DataType != 61)) ||
              string.IsNullOrEmpty(tmp.ScalingId) ||
              string.IsNullOrEmpty(tmp.CalibrationTypeId)
             )
          {
            // The header shows DataType and ByteSize. A row rejected only for an empty scaling ID
            // or calibration type gets this header and the blank line, with no reason line.
            _ = errorsb.Append("Sw Name: ").Append(tmp.FactoryName).Append(" - Type: ").Append(tmp.DataType).Append(" - Size: ").Append(tmp.ByteSize).Append(StaticClass.ErrorLineEnd);
            if (!Regex.Match(tmp.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success)
            {
              _ = errorsb.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.ErrorLineEnd);
            }

            if (tmp.ByteSize == 0)
            {
              _ = errorsb.Append("   Size is 0.").Append(StaticClass.ErrorLineEnd);
            }

            if ((tmp.DataType != 60) && (tmp.DataType != 61))
            {
              _ = errorsb.Append("   Incorrect type, should be 60, 61").Append(StaticClass.ErrorLineEnd);
            }

            _ = errorsb.Append(StaticClass.ErrorLineEnd);

            result = false;
          }
          else
          {
            // A repeated FactoryName after the first accepted one is skipped without a message.
            if (!tmpdict.ContainsKey(tmp.FactoryName))
            {
              tmpdict.Add(tmp.FactoryName, tmp);
            }
          }
        }
      }

      // The keys are re-sorted with ordinal comparison before filling SharedAxes, because the row
      // sort above uses the DataTable's own comparison.
      var MyKeys = new string[tmpdict.Count];
      var x = 0;
      foreach (var myKey in tmpdict)
      {
        MyKeys[x++] = myKey.Key;
      }
      Array.Sort(MyKeys, StringComparer.Ordinal);
      for (x = 0; x < MyKeys.Length; x++)
      {
        if (tmpdict.TryGetValue(MyKeys[x], out var val))
        {
          SharedAxes.Add(MyKeys[x], val);
        }
      }
    }
  }
}
