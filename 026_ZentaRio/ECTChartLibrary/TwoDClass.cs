// The suite's chart library ECTChartLibrary (no part holds it): its 2D export, written from
// the one caller (the chart's export to 2D format). It writes the exported channels as a plain table, one row a sample:
// time, then each channel's value, under a header row of channel names and one of units.
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace ECTChartLibrary
{
    public class TwoDClass
    {
        public TwoDClass(int selectedLanguage, string linguaSel, DataSet applicationMenu, DataSet commonMenu)
        {
        }

        public bool TwoDConvertion(Form owner, string fileName, DataTable channels, double duration, DateTime start, string header,
            double[] timebase, double[,] values, bool manageMathOffline)
        {
            using (var dialog = new SaveFileDialog { FileName = fileName + ".2D.TXT", Filter = "2D (*.TXT)|*.TXT" })
            {
                if (dialog.ShowDialog(owner) != DialogResult.OK) return false;
                var text = new StringBuilder();
                text.AppendLine(header + "\t" + start.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture));
                var names = new StringBuilder("Time");
                var units = new StringBuilder("s");
                foreach (DataRow row in channels.Rows)
                {
                    names.Append('\t').Append(row["Name"]);
                    units.Append('\t').Append(row["Unit"]);
                }
                text.AppendLine(names.ToString()).AppendLine(units.ToString());
                for (int j = 0; j < timebase.Length && j < values.GetLength(1); j++)
                {
                    text.Append(timebase[j].ToString(CultureInfo.InvariantCulture));
                    for (int i = 0; i < values.GetLength(0); i++) text.Append('\t').Append(values[i, j].ToString(CultureInfo.InvariantCulture));
                    text.AppendLine();
                }
                File.WriteAllText(dialog.FileName, text.ToString());
                return true;
            }
        }
    }
}
