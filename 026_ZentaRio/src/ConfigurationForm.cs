/*
 * Builds a checklist from the grid's columns and writes each checked state back to the settings
 * only when the dialog closes with OK; the grid itself is not changed here.
 */
using System.Drawing;
using System.Windows.Forms;
using CalneZa;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// The series grid's column configuration: one check box a column that the user may show or
    /// hide; OK stores each choice as the setting Column_Visibility_&lt;column name&gt;.
    /// </summary>
    public class ConfigurationForm : Form
    {
        public ConfigurationForm(DataGridView seriesGrid, ECTGPSettings settings)
        {
            Text = LanguageAndUIStaticClass.Tr("ColumnConfiguration");
            StartPosition = FormStartPosition.CenterParent;
            Size = new Size(320, 420);
            var list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            foreach (DataGridViewColumn column in seriesGrid.Columns)
            {
                // These three columns are never offered, so this form never writes a visibility
                // setting for them.
                if (column.Name == "GUIDC" || column.Name == "ManagedC" || column.Name == "SideC") continue;
                // The stored value is compared with bool.TrueString, so any other text counts as
                // hidden; column.Visible is passed in as the default.
                bool visible = settings.GetGeneralSetting("Column_Visibility_" + column.Name, column.Visible).settingValue == bool.TrueString;
                list.Items.Add(new ColumnItem(column), visible);
            }
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(list);
            Controls.Add(ok);
            AcceptButton = ok;
            // Saving happens on close, once the user's choice is final; closing the window any
            // other way writes nothing.
            FormClosed += (o, e) =>
            {
                if (DialogResult != DialogResult.OK) return;
                for (int i = 0; i < list.Items.Count; i++)
                    settings.SetGeneralSetting("Column_Visibility_" + ((ColumnItem)list.Items[i]).Column.Name, new JalroTec(list.GetItemChecked(i)));
            };
        }

        private class ColumnItem
        {
            public readonly DataGridViewColumn Column;
            public ColumnItem(DataGridViewColumn column) { Column = column; }
            public override string ToString() { return Column.HeaderText != "" ? Column.HeaderText : Column.Name; }
        }
    }
}
