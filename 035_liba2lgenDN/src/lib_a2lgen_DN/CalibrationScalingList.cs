/*
 * Loads every row of the "CalibrationScalings" table in row order into ScalingEntry objects keyed
 * by the ID column. O1, G1, O2 and G2 are copied into Max, Min, MaxEdit and MinEdit.
 * Dictionary.Add throws on a repeated ID or a null Id, so both stop the constructor.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace lib_a2lgen_DN
{
  public class CalibrationScalingList
  {

    /// <summary>
    /// Scaling entries keyed by ID, as the scaling ID columns of the other tables refer to them.
    /// </summary>
    internal readonly Dictionary<string, A2LGen.ScalingEntry> ScalingsById;

    internal CalibrationScalingList(DataSet ds, StringBuilder errorsb, out bool result)
    {
      var dt = ds.Tables["CalibrationScalings"];
      ScalingsById = new Dictionary<string, A2LGen.ScalingEntry>();
      result = true;
      // Rows are read in table order without sorting, since lookups go by key.
      foreach (var item in dt.Rows.Cast<DataRow>())
      {
        var sCalibrationScalingList = new A2LGen.ScalingEntry();
        foreach (var column in dt.Columns.Cast<DataColumn>())
        {
          switch (column.ColumnName)
          {
            case "ID":
              sCalibrationScalingList.Id = (string)item[column];
              break;

            case "O1":
              sCalibrationScalingList.Max = (double)item[column];
              break;

            case "G1":
              sCalibrationScalingList.Min = (double)item[column];
              break;

            case "O2":
              sCalibrationScalingList.MaxEdit = (double)item[column];
              break;

            case "G2":
              sCalibrationScalingList.MinEdit = (double)item[column];
              break;

            default: break;
          }
        }
        // A second row with an ID already present makes Add throw ArgumentException.
        ScalingsById.Add(sCalibrationScalingList.Id, sCalibrationScalingList);
      }
    }
  }
}
