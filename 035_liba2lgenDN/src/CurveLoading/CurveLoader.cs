/*
 * Reads the CalibrationCurves table of a DataSet into CurveRecord values, one per row, taking the
 * name and description from the columns for the chosen language. Rows marked exportable are
 * checked against naming, size, type and scaling rules. Failures are written to the shared error
 * buffer and clear isValid, while passing rows are kept once per FactoryName. Every group ID
 * mentioned by any row is gathered in GroupNames, and the kept curves are placed in Curves in
 * ordinal order of FactoryName. All the work happens in the constructor, so both collections are
 * complete once it returns.
 */
using System;
using System.Linq;
using System.Data;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Text;
using lib_a2lgen_DN;

namespace CurveLoading
{
    internal class CurveLoader
    {
        /// <summary>
        /// Holds every ID from the GroupID column of every row, whether exportable, valid or not,
        /// split at ';'. An empty cell or a trailing ';' adds the empty string.
        /// </summary>
        internal readonly HashSet<string> GroupNames;
        /// <summary>
        /// Valid exportable curves keyed by FactoryName, filled in ordinal key order at the end of
        /// the constructor.
        /// </summary>
        internal readonly Dictionary<string, A2LGen.CurveRecord> Curves;

        /// <summary>
        /// languageIndex picks the column pair, e.g. 2 selects VarNameL2 and DescL2. errors is only
        /// appended to, and isValid ends false when at least one exportable row is rejected;
        /// loading still continues past rejected rows.
        /// </summary>
        internal CurveLoader(DataSet dataSet, int languageIndex, StringBuilder errors, out bool isValid)
        {
            GroupNames = new HashSet<string>();
            Curves = new Dictionary<string, A2LGen.CurveRecord>();
            isValid = true;
            // Staging map that catches duplicate names before the ordered copy into Curves.
            Dictionary<string, A2LGen.CurveRecord> validCurves = new Dictionary<string, A2LGen.CurveRecord>();
            string varNameColumn, descColumn;
            string languageSuffix = languageIndex.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descColumn = "DescL" + languageSuffix;
            // An empty filter with a sort on FactoryName returns all rows ordered by that column,
            // so among duplicate names the first in this order is kept. A missing table gives null
            // from Tables, and this call then throws.
            DataRow[] rows = dataSet.Tables["CalibrationCurves"].Select("", "FactoryName");
            foreach (DataRow row in rows)
            {
                // Defaults stand in for columns the table may lack: a curve is exportable and has
                // monotonicity 0 unless its row says otherwise. GroupIds must exist before the
                // GroupID branch appends to it.
                A2LGen.CurveRecord curve = new A2LGen.CurveRecord { GroupIds = new List<string>(), IsExportable = true, BreakPoint1Monotonicity = (uint)0 };
                DataColumn[] columns = dataSet.Tables["CalibrationCurves"].Columns.Cast<DataColumn>().ToArray();
                // Columns are matched by name and unmatched ones are ignored, so a curve only gets
                // the fields its table provides. The direct casts throw on DBNull or on a value of
                // another type.
                foreach (DataColumn dc in columns)
                {
                    // Address is text parsed as hexadecimal, e.g. "1A00" becomes 6656. ELFVarType
                    // only records whether its value equals 3.
                    if (dc.ColumnName == "FactoryName")
                        curve.FactoryName = (string)row[dc];
                    else if (dc.ColumnName == "Address")
                        curve.Address = Convert.ToUInt32(Convert.ToString(row[dc]), 16);
                    else if (dc.ColumnName == varNameColumn)
                        curve.VariableName = (string)row[dc];
                    else if (dc.ColumnName == descColumn)
                    {
                        curve.Description = (string)row[dc];
                        // Quotes are escaped with a backslash, e.g. He said "go" becomes He said
                        // \"go\".
                        if(curve.Description.Contains("\""))
                            curve.Description = curve.Description.Replace("\"", "\\\"");
                    }
                    else if (dc.ColumnName == "Type")
                        curve.DataType = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "Var_Unit")
                        curve.Unit = (string)row[dc];
                    else if (dc.ColumnName == "NByte")
                        curve.ByteSize = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "NByteSingleValue")
                        curve.SingleValueByteSize = Convert.ToUInt32(row[dc]);
                    else if (dc.ColumnName == "Var_Min")
                        curve.MinValue = (double)row[dc];
                    else if (dc.ColumnName == "Var_Max")
                        curve.MaxValue = (double)row[dc];
                    else if (dc.ColumnName == "Var_MinEdit")
                        curve.MinEditValue = (double)row[dc];
                    else if (dc.ColumnName == "Var_MaxEdit")
                        curve.MaxEditValue = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Min")
                        curve.BreakPoint1Min = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Max")
                        curve.BreakPoint1Max = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_MinEdit")
                        curve.BreakPoint1MinEdit = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_MaxEdit")
                        curve.BreakPoint1MaxEdit = (double)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Count")
                        curve.BreakPoint1Count = Convert.ToInt32(row[dc]);
                    else if (dc.ColumnName == "EquiSpaced")
                        curve.IsEquiSpaced = (bool)row[dc];
                    else if (dc.ColumnName == "Var_Format")
                        curve.Format4 = (string)row[dc];
                    else if (dc.ColumnName == "Signed")
                        curve.IsSigned = (bool)row[dc];
                    else if (dc.ColumnName == "ELFVarType")
                        curve.IsElfTypeThree = Convert.ToInt32(row[dc]) == 3;
                    else if (dc.ColumnName == "GroupID")
                    {
                        curve.GroupIdText = (string)row[dc];
                        // Split keeps empty parts, so "A;;B" gives A, an empty string and B, and
                        // all three are stored.
                        List<string> groupIds = curve.GroupIdText.Split(';').ToList();
                        curve.GroupIds.AddRange(groupIds);
                        // Groups are collected here, before the exportable check, so IDs of
                        // skipped or rejected rows still end up in GroupNames.
                        foreach (string groupId in groupIds)
                            GroupNames.Add(groupId);
                    }
                    else if (dc.ColumnName == "Var_ScalingID")
                        curve.ScalingId = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_ScalingID")
                        curve.BreakPoint1ScalingId = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Unit")
                        curve.BreakPoint1Unit = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Format")
                        curve.BreakPoint1Format = (string)row[dc];
                    else if (dc.ColumnName == "Var_ReferenceChannel")
                        curve.ReferenceChannel = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_ReferenceChannel")
                        curve.BreakPoint1ReferenceChannel = (string)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_FactoryName")
                        curve.BreakPoint1FactoryName = (string)row[dc];
                    else if (dc.ColumnName == "Exportable")
                        curve.IsExportable = (bool)row[dc];
                    else if (dc.ColumnName == "BreakPoint1_Monotonicity")
                        curve.BreakPoint1Monotonicity = Convert.ToUInt32(row[dc]);
                }
                // Rows with Exportable false are dropped silently: they get no check, no error
                // text and no entry in Curves.
                if (curve.IsExportable)
                {
                    // A row is rejected if its name fails the StaticClass.AnsiCrule pattern, its size is 0,
                    // its type is outside 2, 4, 62, 64, 72 and 74, Var_ScalingID is empty, or both
                    // BreakPoint1_FactoryName and BreakPoint1_ScalingID are empty.
                    if (!Regex.Match(curve.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success || (curve.ByteSize == (uint)0) || (((curve.DataType != (uint)2) && (curve.DataType != (uint)4) && (curve.DataType != (uint)62) && (curve.DataType != (uint)64) && (curve.DataType != (uint)72) && (curve.DataType != (uint)74)) || (string.IsNullOrEmpty(curve.ScalingId) || (string.IsNullOrEmpty(curve.BreakPoint1FactoryName) && string.IsNullOrEmpty(curve.BreakPoint1ScalingId)))))
                    {
                        // Each rejected row writes a header such as "Sw Name: foo - Type: 7 -
                        // Size: 4", then one indented line per failed rule, then an empty line.
                        errors.Append("Sw Name: ");
                        errors.Append(curve.FactoryName);
                        errors.Append(" - Type: ");
                        errors.Append(curve.DataType);
                        errors.Append(" - Size: ");
                        errors.Append(curve.ByteSize);
                        errors.Append(StaticClass.ErrorLineEnd);
                        if (!Regex.Match(curve.FactoryName, StaticClass.AnsiCrule, RegexOptions.IgnoreCase).Success)
                        {
                            errors.Append("   Factory name is not compliant to ANSI C rule");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (curve.ByteSize == (uint)0)
                        {
                            errors.Append("   Size is 0.");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if ((curve.DataType != (uint)2) && (curve.DataType != (uint)4) && (curve.DataType != (uint)62) && (curve.DataType != (uint)64) && (curve.DataType != (uint)72) && (curve.DataType != (uint)74))
                        {
                            errors.Append("   Incorrect type, should be 2, 4, 62, 64, 72, 74");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (string.IsNullOrEmpty(curve.ScalingId))
                        {
                            errors.Append("   Empty Var_ScalingID, should not be empty");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        if (string.IsNullOrEmpty(curve.BreakPoint1ScalingId))
                        {
                            errors.Append("   Empty BreakPoint1_ScalingID, should not be empty if BreakPoint1_FactoryName is empty");
                            errors.Append(StaticClass.ErrorLineEnd);
                        }
                        errors.Append(StaticClass.ErrorLineEnd);
                        isValid = false;
                    }
                    else if (!validCurves.ContainsKey(curve.FactoryName))
                        validCurves.Add(curve.FactoryName, curve);
                }
            }
            // validCurves holds one curve per name, because a later valid row with an existing
            // name was skipped with no message. Its keys are sorted with StringComparer.Ordinal,
            // which compares char codes, so "Zeta" sorts before "alpha" and "B_x" before "b".
            string[] sortedNames = new string[validCurves.Count];
            int index = 0;
            foreach (KeyValuePair<string, A2LGen.CurveRecord> pair in validCurves)
                sortedNames[index++] = pair.Key;
            Array.Sort(sortedNames, StringComparer.Ordinal);
            index = 0;
            while (index < sortedNames.Length)
            {
                A2LGen.CurveRecord sortedCurve;
                // Each key came from validCurves, so the lookup always succeeds, and Curves
                // receives its entries in sorted order.
                if (validCurves.TryGetValue(sortedNames[index], out sortedCurve))
                    Curves.Add(sortedNames[index], sortedCurve);
                index++;
            }
        }
    }
}
