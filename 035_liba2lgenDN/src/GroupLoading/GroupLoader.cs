/*
 * Reads the Groups table into GroupEntry values, taking each group's ID and its name from the
 * VarNameL column for the chosen language, with double quotes backslash-escaped. Rows are read in
 * table order and the first row for each ID wins, while later duplicates are dropped silently. The
 * kept groups are then copied into Groups in ordinal order of their IDs.
 */
using System;
using System.Data;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using lib_a2lgen_DN;

namespace GroupLoading
{
    internal class GroupLoader
    {
        internal readonly Dictionary<string, A2LGen.GroupEntry> Groups;

        internal GroupLoader(DataSet dataSet, int languageIndex, StringBuilder errors, out bool isValid)
        {
            Groups = new Dictionary<string, A2LGen.GroupEntry>();
            isValid = true;
            Dictionary<string, A2LGen.GroupEntry> validGroups = new Dictionary<string, A2LGen.GroupEntry>();
            string languageSuffix = languageIndex.ToString();
            string varNameColumn = "VarNameL" + languageSuffix;
            DataRow[] rows = dataSet.Tables["Groups"].Rows.Cast<DataRow>().ToArray();
            lib_a2lgen_DN.A2LGen.GroupEntry group;
            foreach (DataRow row in rows)
            {
                // The entry is reset for each row, so a table without an ID column leaves Id null,
                // and the ContainsKey call below then throws ArgumentNullException.
                group = default(A2LGen.GroupEntry);
                DataColumn[] columns = dataSet.Tables["Groups"].Columns.Cast<DataColumn>().ToArray();
                foreach (DataColumn column in columns)
                {
                    if (column.ColumnName == "ID")
                        group.Id = (string)row[column];
                    else if (column.ColumnName == varNameColumn)
                    {
                        group.VariableName = (string)row[column];
						if(group.VariableName.Contains("\""))
							group.VariableName = group.VariableName.Replace("\"", "\\\"");
                    }
                }
                // Duplicate IDs are dropped without error text, e.g. with two rows of ID G1 the
                // first row's name is kept.
                if (!validGroups.ContainsKey(group.Id))
                    validGroups.Add(group.Id, group);
            }
            string[] sortedIds = new string[validGroups.Count];
            int index = 0;
            foreach (KeyValuePair<string, A2LGen.GroupEntry> pair in validGroups)
                sortedIds[index++] = pair.Key;
            Array.Sort(sortedIds, StringComparer.Ordinal);
            index = 0;
            while (index < sortedIds.Length)
            {
                A2LGen.GroupEntry sortedGroup;
                if (validGroups.TryGetValue(sortedIds[index], out sortedGroup))
                    Groups.Add(sortedIds[index], sortedGroup);
                index++;
            }
        }
    }
}
