/*
 * Builds the exportable calibration value entries from the "CalibrationValues" table, reading rows
 * in FactoryName order. Each column is copied onto a field of a new AxisEntry, and the language
 * number selects the symbol and note columns. GroupID cells go both to the entry's GroupNames and
 * to the GroupIds set. Rows whose Exportable flag, held in IsDefault, is true are checked.
 * Failures are logged to errorsb and clear result, while passing entries are kept once per name
 * and placed into Values in ordinal key order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using lib_a2lgen_DN;

namespace Calibration.Values
{
  internal class AxisCollection
  {
    /// <summary>
    /// Holds IDs from all rows read, including rows that are not exportable or are rejected.
    /// </summary>
    internal readonly HashSet<string> GroupIds;
    /// <summary>
    /// Accepted entries keyed by the FactoryName value stored in ReferenceName.
    /// </summary>
    internal readonly Dictionary<string, A2LGen.AxisEntry> Values;

    internal AxisCollection(DataSet ds, int idLangDescr, StringBuilder errorsb, out bool result)
    {
      var dt = ds.Tables["CalibrationValues"];
      GroupIds = new HashSet<string>();
      Values = new Dictionary<string, A2LGen.AxisEntry>();
      result = true;

      var tmpdict = new Dictionary<string, A2LGen.AxisEntry>();
      string VarNameLX;
      string DescLX;
      var strIdLangDescr = idLangDescr.ToString();

      VarNameLX = "VarNameL" + strIdLangDescr;
      DescLX = "DescL" + strIdLangDescr;

      // The FactoryName sort decides which of several rows with the same name is kept: the first
      // one.
      foreach (var item in dt.Select("", "FactoryName"))
      {
        // IsDefault starts true, so a table without an Exportable column treats every row as
        // exportable.
        var tmp = new A2LGen.AxisEntry
        {
          GroupNames = new List<string>(),
          IsDefault = true
        };
        foreach (var column in dt.Columns.Cast<DataColumn>())
        {
          switch (column.ColumnName)
          {
            case "FactoryName":
              tmp.ReferenceName = (string)item[column];
              break;
            case "Address":
              // The Address cell is hex text; "A0" gives 160.
              tmp.Priority = Convert.ToUInt32(Convert.ToString(item[column]), 16);
              break;
            case var _ when column.ColumnName == VarNameLX:
              tmp.Symbol = (string)item[column];
              break;
            case var _ when column.ColumnName == DescLX:
              tmp.Note = (string)item[column];
              if (tmp.Note.Contains("\""))
              {
                tmp.Note = tmp.Note.Replace("\"", "\\\"");
              }
              break;
            case "Type":
              // The Type value is held in Timeout and checked below against 1, 6 and 50.
              tmp.Timeout = Convert.ToUInt32(item[column]);
              break;
            case "Var_Unit":
              tmp.Label = (string)item[column];
              break;
            case "NByte":
              tmp.Access = Convert.ToUInt32(item[column]);
              break;
            case "Var_Min":
              tmp.Minimum = (double)item[column];
              break;
            case "Var_Max":
              tmp.Maximum = (double)item[column];
              break;
            case "Var_MinEdit":
              tmp.Increment = (double)item[column];
              break;
            case "Var_MaxEdit":
              tmp.Tolerance = (double)item[column];
              break;
            case "Var_Format":
              tmp.Prefix = (string)item[column];
              break;
            case "Signed":
              tmp.IsEnabled = (bool)item[column];
              break;
            case "ELFVarType":
              // IsRequired is true only when ELFVarType equals 3.
              tmp.IsRequired = Convert.ToUInt32(item[column]) == 3;
              break;
            case "GroupID":
              tmp.Version = (string)item[column];
              // "G1;G2" adds G1 and G2, and empty pieces between separators are kept as empty IDs.
              var CalibIDlist = tmp.Version.Split(';').ToList();
              tmp.GroupNames.AddRange(CalibIDlist);
              foreach (var ID in CalibIDlist)
              {
                GroupIds.Add(ID);
              }
              break;
            case "Var_ScalingID":
              tmp.Suffix = (string)item[column];
              break;
            case "Exportable":
              tmp.IsDefault = (bool)item[column];
              break;
            default:
              break;
          }
        }
        // add only if CalibrationExportable = true
        if (tmp.IsDefault == true)
        {
          // Type 1 also needs a non-empty Var_ScalingID, which is held in Suffix. For example,
          // type 6 with size 4 and a valid name passes without a scaling ID, while type 1 without
          // one is rejected with only the header line.
          if (!Regex.Match(tmp.ReferenceName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success ||
              (tmp.Access == 0) ||
              ((tmp.Timeout != 1) && (tmp.Timeout != 6) && (tmp.Timeout != 50)) ||
              ((tmp.Timeout == 1) && string.IsNullOrEmpty(tmp.Suffix))
             )
          {
            _ = errorsb.Append("Sw Name: ").Append(tmp.ReferenceName).Append(" - Type: ").Append(tmp.Timeout).Append(" - Size: ").Append(tmp.Access).Append(StaticClass.ErrorLineEnd);
            if (!Regex.Match(tmp.ReferenceName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success)
            {
              _ = errorsb.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.ErrorLineEnd);
            }

            if (tmp.Access == 0)
            {
              _ = errorsb.Append("   Size is 0.").Append(StaticClass.ErrorLineEnd);
            }

            if ((tmp.Timeout != 1) && (tmp.Timeout != 6) && (tmp.Timeout != 50))
            {
              _ = errorsb.Append("   Incorrect type, should be 1, 6, 50.").Append(StaticClass.ErrorLineEnd);
            }

            _ = errorsb.Append(StaticClass.ErrorLineEnd);

            result = false;
          }
          else
          {
            // Repeated names after the first accepted entry are ignored without a message.
            if (!tmpdict.ContainsKey(tmp.ReferenceName))
            {
              tmpdict.Add(tmp.ReferenceName, tmp);
            }
          }
        }
      }

      // Ordinal re-sorting fixes the insertion order of Values independent of culture, so "Z1" is
      // placed before "a1".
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
          Values.Add(MyKeys[x], val);
        }
      }
    }
  }
}
