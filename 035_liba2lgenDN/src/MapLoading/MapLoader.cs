/*
 * Reads the CalibrationMaps table into CalibrationMapRecord values the way curves are loaded, but
 * with two breakpoint axes, and it stores columns in record fields whose names differ from the
 * columns. Rows flagged exportable are checked for a valid name, a non-zero size, an allowed type
 * and the scaling IDs of the value and both axes. Each failure is reported in the shared error
 * buffer and clears isValid. Every GroupID entry of every row goes into GroupNames, and valid maps
 * are kept once per name and placed in Maps in ordinal name order.
 */
using System;
using System.Linq;
using System.Data;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Text;
using lib_a2lgen_DN;

namespace MapLoading
{
    internal class MapLoader
    {
        /// <summary>
        /// IDs split from the GroupID column at ';', collected from all rows, including rows that
        /// are not exportable or that fail the checks.
        /// </summary>
        internal readonly HashSet<string> GroupNames;
        /// <summary>
        /// Valid exportable maps keyed by the FactoryName value, which is held in Name, and
        /// inserted in ordinal key order.
        /// </summary>
        internal readonly Dictionary<string, A2LGen.CalibrationMapRecord> Maps;

        /// <summary>
        /// languageIndex selects the column pair, e.g. 1 gives VarNameL1 and DescL1. errors is only
        /// appended to, and isValid turns false on the first rejected exportable row and stays
        /// false.
        /// </summary>
        internal MapLoader(DataSet dataSet, int languageIndex, StringBuilder errors, out bool isValid)
        {
            GroupNames = new HashSet<string>();
            Maps = new Dictionary<string, A2LGen.CalibrationMapRecord>();
            isValid = true;
            Dictionary<string, A2LGen.CalibrationMapRecord> validMaps = new Dictionary<string, A2LGen.CalibrationMapRecord>();
            string varNameColumn, descColumn;
            string languageSuffix = languageIndex.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descColumn = "DescL" + languageSuffix;
            // All rows are sorted by FactoryName, so when a name repeats, the first row in this
            // order is kept. A missing table returns null from Tables, and this call then throws.
            DataRow[] rows = dataSet.Tables["CalibrationMaps"].Select("", "FactoryName");
            foreach (DataRow row in rows)
            {
                // IsSigned holds the Exportable column and defaults to true, so rows are checked
                // and kept when the table has no such column. Index and Order hold the two
                // monotonicity columns and default to 0.
                A2LGen.CalibrationMapRecord map = new A2LGen.CalibrationMapRecord { ReferencedNames = new List<string>(), IsSigned = true, Index = (uint)0, Order = (uint)0 };
                DataColumn[] columns = dataSet.Tables["CalibrationMaps"].Columns.Cast<DataColumn>().ToArray();
                foreach (DataColumn dc in columns)
                {
                    // Columns map to fields by name only, and the field names do not follow the
                    // columns. Address is parsed as hexadecimal into Length (e.g. "FF" gives 255),
                    // NByte (the byte size) goes to Address, Type to Flags, and Var_ScalingID to
                    // RecordLayout. The breakpoint factory names and scaling IDs go to XAxisName,
                    // BkpXScalingId, Tag and Source. EquiSpaced goes to IsCalibratable, Signed to
                    // IsReadOnly, and ELFVarType sets IsHidden only when it equals 3.
                    if (dc.ColumnName == "FactoryName")
                        map.Name = (string)row[dc];
                    else if (dc.ColumnName == "Address")
                        map.Length = Convert.ToUInt32(Convert.ToString(row[dc]), 16);
                    else if (dc.ColumnName == varNameColumn)
                        map.Unit = (string)row[dc];
                    else if (dc.ColumnName == descColumn)
                    {
						// The language description lands in Format2 with quotes escaped, e.g. a
						// "b" becomes a \"b\"; the language name went to Unit above.
						map.Format2 = (string)row[dc];;
						if(map.Format2.Contains("\""))
							map.Format2 = map.Format2.Replace("\"", "\\\"");
					}
                    else if (dc.ColumnName == "Type")
                        map.Flags = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "Var_Unit")
                        map.LongIdentifier = (string)row[dc];
                    else if (dc.ColumnName == "NByte")
                        map.Address = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "NByteSingleValue")
                        map.Offset = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "Var_Min")
                        map.LowerLimit = (double)row[dc];
                    else if (dc.ColumnName == "Var_Max")
                        map.UpperLimit = (double)row[dc];
                    else if (dc.ColumnName == "Var_MinEdit")
                        map.Resolution = (double)row[dc];
                    else if (dc.ColumnName == "Var_MaxEdit")
                        map.Factor = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Min")
                        map.Bias = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Max")
                        map.MinValue = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_MinEdit")
                        map.MaxValue = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_MaxEdit")
                        map.DefaultValue = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Count")
                        map.Precision = Convert.ToInt32(row[dc]);
                    else if (dc.ColumnName == "BreakPoint2_Min")
                        map.StepSize = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_Max")
                        map.ScaleA = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_MinEdit")
                        map.ScaleB = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_MaxEdit")
                        map.ScaleC = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_Count")
                        map.ColumnCount = Convert.ToInt32(row[dc]);
                    else if (dc.ColumnName == "EquiSpaced")
                        map.IsCalibratable = (bool)row[dc];
                    else if (dc.ColumnName == "Var_Format")
                        map.Conversion = (string)row[dc];
                    else if (dc.ColumnName == "Signed")
                        map.IsReadOnly = (bool)row[dc];
                    else if (dc.ColumnName == "ELFVarType")
                        map.IsHidden = Convert.ToUInt32(row[dc]) == 3;
                    else if (dc.ColumnName == "GroupID")
                    {
                        // The raw GroupID text is kept in DataType, and its ';'-separated parts,
                        // empty ones included, go to ReferencedNames and GroupNames, e.g. "G1;G2"
                        // adds G1 and G2.
                        map.DataType = (string)row[dc];
                        List<string> groupIds = map.DataType.Split(';').ToList();
                        map.ReferencedNames.AddRange(groupIds);
                        foreach (string groupId in groupIds)
                            GroupNames.Add(groupId);
                    }
                    else if (dc.ColumnName == "Var_ScalingID")
                        map.RecordLayout = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_ScalingID")
                        map.BkpXScalingId = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Unit")
                        map.Display = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Format")
                        map.Annotation = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_ScalingID")
                        map.Source = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_Unit")
                        map.Category = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_Format")
                        map.Comment = (string)row[dc];
                    else if (dc.ColumnName == "Var_ReferenceChannel")
                        map.Function = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_ReferenceChannel")
                        map.Group = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_ReferenceChannel")
                        map.Owner = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_FactoryName")
                        map.XAxisName = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint2_FactoryName")
                        map.Tag = (string)row[dc];
                    else if (dc.ColumnName == "Exportable")
                        map.IsSigned = (bool)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Monotonicity")
                        map.Index = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "BreakPoint2_Monotonicity")
                        map.Order = Convert.ToUInt32(row[dc]);
                }
                // Only rows whose Exportable value, held in IsSigned, is true are checked. Other
                // rows are dropped with no error and no entry in Maps.
                if (map.IsSigned)
                {
                    // A row is rejected if its name fails StaticClass.AnsiCrule, Address (NByte) is 0, Flags
                    // (Type) is outside 3, 5, 63, 65, 73 and 75, RecordLayout (Var_ScalingID) is
                    // empty, or either axis has both its factory name and its scaling ID empty.
                    if (!Regex.Match(map.Name, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success || (map.Address == (uint)0) || (((map.Flags != (uint)3) && (map.Flags != (uint)5) && (map.Flags != (uint)63) && (map.Flags != (uint)65) && (map.Flags != (uint)73) && (map.Flags != (uint)75)) || (string.IsNullOrEmpty(map.RecordLayout) || (string.IsNullOrEmpty(map.XAxisName) && string.IsNullOrEmpty(map.BkpXScalingId)) || (string.IsNullOrEmpty(map.Tag) && string.IsNullOrEmpty(map.Source)))))
                    {
                        // The report header prints Flags as the type and Address as the size, e.g.
                        // "Sw Name: m1 - Type: 5 - Size: 16". It is followed by one indented line
                        // per failed rule and a blank line.
                        errors.Append("Sw Name: ");
                        errors.Append(map.Name);
                        errors.Append(" - Type: ");
                        errors.Append(map.Flags);
                        errors.Append(" - Size: ");
                        errors.Append(map.Address);
                        errors.Append(StaticClass.ErrorLineEnd);
                        if (!Regex.Match(map.Name, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success)
                        {
                            errors.Append("   Factory name is not compliant to ANSI C rule");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (map.Address == (uint)0)
                        {
                            errors.Append("   Size is 0.");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if ((map.Flags != (uint)3) && (map.Flags != (uint)5) && (map.Flags != (uint)63) && (map.Flags != (uint)65) && (map.Flags != (uint)73) && (map.Flags != (uint)75))
                        {
                            errors.Append("   Incorrect type, should be 3, 5, 63, 65, 73, 75.");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (string.IsNullOrEmpty(map.RecordLayout))
                        {
                            errors.Append("   Empty Var_ScalingID, should not be empty");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (string.IsNullOrEmpty(map.BkpXScalingId))
                        {
                            errors.Append("   Empty BreakPoint1_ScalingID, should not be empty if BreakPoint1_FactoryName is empty");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (string.IsNullOrEmpty(map.Source))
                        {
                            errors.Append("   Empty BreakPoint2_ScalingID, should not be empty if BreakPoint2_FactoryName is empty");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        errors.Append(StaticClass.ErrorLineEnd);
                        isValid = false;
                    }
                    else if (!validMaps.ContainsKey(map.Name))
                        validMaps.Add(map.Name, map);
                }
            }
            // validMaps holds one map per name, because a later valid row with an existing name
            // was skipped without a message. The names are sorted with StringComparer.Ordinal, so
            // uppercase letters come before lowercase ones, e.g. "Map_B" sorts before "map_a".
            string[] sortedNames = new string[validMaps.Count];
            int index = 0;
            foreach (KeyValuePair<string, A2LGen.CalibrationMapRecord> pair in validMaps)
                sortedNames[index++] = pair.Key;
            Array.Sort(sortedNames, StringComparer.Ordinal);
            index = 0;
            while (index < sortedNames.Length)
            {
                A2LGen.CalibrationMapRecord sortedMap;
                // The keys come from validMaps, so the lookup cannot miss, and Maps gets its
                // entries in sorted order.
                if (validMaps.TryGetValue(sortedNames[index], out sortedMap))
                    Maps.Add(sortedNames[index], sortedMap);
                index++;
            }
        }
    }
}
