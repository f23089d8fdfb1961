/*
 * Builds the exportable channel records from the "Channels" table of the DataSet, taking rows in
 * FactoryName order. Each row's columns are copied onto a new MapCurveRecord through a switch on
 * the column name, and the description and unit columns are chosen by the language number. GroupID
 * cells are split on ';' into the record's list and also into the shared GroupIds set. Exportable
 * rows that fail the name, size or type checks write a report block to errorsb and clear result.
 * Accepted rows are kept once per FactoryName and copied into Channels in ordinal key order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using lib_a2lgen_DN;

namespace Calibration.Channels
{
  internal class ChannelList
  {
    /// <summary>
    /// Holds every ID found in any row's GroupID cell, including rows that are not exportable or
    /// are rejected, because IDs are added while the columns are read. A cell "A;B;A" adds A and B
    /// only once.
    /// </summary>
    internal readonly HashSet<string> GroupIds;
    /// <summary>
    /// Accepted records keyed by FactoryName, added in ordinal order of the key.
    /// </summary>
    internal readonly Dictionary<string, A2LGen.MapCurveRecord> Channels;

    /// <summary>
    /// Errors do not throw: each rejected exportable row appends text to errorsb and sets result to
    /// false. A cell holding DBNull makes its cast throw InvalidCastException, which leaves the
    /// constructor.
    /// </summary>
    internal ChannelList(DataSet ds, int idLangDescr, StringBuilder errorsb, out bool result)
    {
      var dt = ds.Tables["Channels"];
      GroupIds = new HashSet<string>();
      Channels = new Dictionary<string, A2LGen.MapCurveRecord>();
      result = true;

      var tmpdict = new Dictionary<string, A2LGen.MapCurveRecord>();
      string VarNameLX;
      string DescLX;
      var strIdLangDescr = Convert.ToString(idLangDescr);

      // The language number picks the columns that are read; for 1 they are VarNameL1 and DescL1.
      VarNameLX = "VarNameL" + strIdLangDescr;
      DescLX = "DescL" + strIdLangDescr;

      // An empty filter returns all rows sorted by FactoryName, so for duplicate names the first
      // row in this order is the one kept further down.
      foreach (var item in dt.Select("", "FactoryName"))
      {
        var chIstypeOK = true;
        // The record's own coefficients (G1, O1, G2, O2) start as the identity that an unscaled channel
        // is written with (G1 1, O1 0, G2 0, O2 1, as PrepareMeasurement sets them), for a row that has none.
        var tmp = new A2LGen.MapCurveRecord
        {
          GroupIds = new List<string>(),
          IsExportable = true,
          MinValue = 1,
          MaxEditValue = 1
        };
        // Columns are handled in table order, so when a table has both Type and Signed, the later
        // column decides IsSigned.
        foreach (var column in dt.Columns.Cast<DataColumn>())
        {
          switch (column.ColumnName)
          {
            case "FactoryName":
              tmp.FactoryName = (string)item[column];
              break;

            case "Address":
              // The cell is read as hexadecimal text, so "1F" gives 31.
              tmp.SingleValueByteSize = Convert.ToUInt32(Convert.ToString(item[column]), 16);
              break;

            case var _ when column.ColumnName == VarNameLX:
              tmp.Description = (string)item[column];
              break;

            case var _ when column.ColumnName == DescLX:
              tmp.Unit = (string)item[column];
              // Embedded quotes are backslash-escaped, so 'say "hi"' becomes 'say \"hi\"'.
              if (tmp.Unit.Contains("\""))
              {
                tmp.Unit = tmp.Unit.Replace("\"", "\\\"");
              }
              break;

            case "Type":
              tmp.Address = Convert.ToUInt32(item[column]);
              // check channel type category
              switch (tmp.Address)
              {
                case 0x100:
                  tmp.IsSigned = true;
                  break;

                case 0x0000:
                case 0x0200:
                case 0x0300:
                case 0x0400:
                case 0x0500:
                  tmp.IsSigned = false;
                  break;
                default:
                  chIstypeOK = false;
                  break;
              }
              break;

            case "Unit":
              tmp.VariableName = (string)item[column];
              break;

            case "NByte":
              tmp.ByteSize = Convert.ToUInt32(item[column]);
              break;

            case "O1":
              tmp.MaxValue = (double)item[column];
              break;

            case "G1":
              tmp.MinValue = (double)item[column];
              break;

            case "O2":
              tmp.MaxEditValue = (double)item[column];
              break;

            case "G2":
              tmp.MinEditValue = (double)item[column];
              break;

            case "Channel_ScalingID":
              tmp.Format3 = (string)item[column];
              break;

            case "GroupID":
              tmp.ReferenceChannel = (string)item[column];
              // Split keeps empty pieces, so "A;;B" yields A, an empty ID and B, and an empty cell
              // yields one empty ID.
              var GroupIDlist = tmp.ReferenceChannel.Split(';').ToList();
              tmp.GroupIds.AddRange(GroupIDlist);
              foreach (var ID in GroupIDlist)
              {
                GroupIds.Add(ID);
              }
              break;

            case "Min":
              tmp.BreakPoint1Min = (double)item[column];
              // BreakPointFlag becomes true for every row whenever the table has a Min column,
              // whatever the value; IsMonotonic does the same for Max.
              tmp.BreakPointFlag = true;
              break;

            case "Max":
              tmp.BreakPoint1Max = (double)item[column];
              tmp.IsMonotonic = true;
              break;

            case "MinGraph":
              tmp.BreakPoint2Min = (double)item[column];
              break;

            case "MaxGraph":
              tmp.BreakPoint2Max = (double)item[column];
              break;

            case "Format":
              tmp.FormatString = (string)item[column];
              break;

            case "Signed":
              tmp.IsSigned = (bool)item[column];
              break;

            case "ELFVarType":
              // The flag is true only for ELFVarType 3.
              tmp.IsEquiSpaced = Convert.ToUInt32(item[column]) == 3;
              break;

            case "Exportable":
              tmp.IsExportable = (bool)item[column];
              break;

            default:
              break;
          }
        }
        // add only if ChannelExportable = true
        if (tmp.IsExportable)
        {
          // Sizes 1, 2, 4 and 8 pass for any accepted type, and other non-zero sizes pass only
          // with type 0x400. For example, size 3 with type 0x400 passes, while size 3 with type
          // 0x200 fails.
          if (!Regex.Match(tmp.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success ||
              (tmp.ByteSize == 0) ||
              ((tmp.ByteSize != 1) && (tmp.ByteSize != 2) && (tmp.ByteSize != 4) && (tmp.ByteSize != 8) && (tmp.Address != 0x400)) ||
              !chIstypeOK
             )
          {
            _ = errorsb.Append("Sw Name: ").Append(tmp.FactoryName).Append(" - Type: ").Append(tmp.Address).Append(" - Size: ").Append(tmp.ByteSize).Append(StaticClass.ErrorLineEnd);
            // Each check is evaluated again so that every failed condition gets its own reason
            // line under the shared header.
            if (!Regex.Match(tmp.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success)
            {
              _ = errorsb.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.ErrorLineEnd);
            }

            if (tmp.ByteSize == 0)
            {
              _ = errorsb.Append("   Size is 0.").Append(StaticClass.ErrorLineEnd);
            }

            if ((tmp.ByteSize != 1) && (tmp.ByteSize != 2) && (tmp.ByteSize != 4) && (tmp.ByteSize != 8) && (tmp.Address != 0x400))
            {
              _ = errorsb.Append("   Incorrect type for size > 8, should be 1024. Or incorrect size for type.").Append(StaticClass.ErrorLineEnd);
            }
            if (!chIstypeOK)
            {
              _ = errorsb.Append("   Incorrect type, should be 0, 256, 512, 768, 1024, 1280.").Append(StaticClass.ErrorLineEnd);
            }

            _ = errorsb.Append(StaticClass.ErrorLineEnd);

            result = false;
          }
          else
          {
            // Later rows with a name already stored are dropped without an error message.
            if (!tmpdict.Keys.Contains(tmp.FactoryName))
            {
              tmpdict.Add(tmp.FactoryName, tmp);
            }
          }
        }
      }

      // The keys are copied, sorted ordinally and inserted again so that Channels is filled in
      // ordinal order. For example, "B" comes before "a" because 'B' is 66 and 'a' is 97.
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
          Channels.Add(MyKeys[x], val);
        }
      }
    }
  }
}
