/*
 * Keeps print settings in shared static fields, shows the print form modally over the main form
 * after storing the title and copy count, and writes text lines to an open file number.
 */
using App;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
namespace CalibrationReports
{
    [StandardModule]
    internal sealed partial class CalibrationReportWriter
    {
        private static string Separator;
        public static CalibrationReportWriter.PrintSettings PrintOptions;
        public static double LeftMargin;
        public static double TopMargin;
        public static int Copies;
        public static string[] PrinterNames;
        public static System.Drawing.Font PrintFont;
        public static bool UseColor;
        public static string DocumentTitle;
        public static double ScaleFactor;
        public static string PaperName;
        public static int LineWidth;
        public static bool PreviewEnabled;
        public static int CurrentPage;
        public static int LineCount;
        static CalibrationReportWriter()
        {
            CalibrationReportWriter.Separator = "; ";
        }
        public static void ShowPrintDialog(int copyCount, string title)
        {
            CalibrationReportWriter.DocumentTitle = title;
            AppState.DeviceRegistry.CopyCount = copyCount;
            // The earlier flag value is saved rather than assumed false, so if this dialog opens
            // inside another one, the outer dialog's flag is kept when this returns.
            bool flag = UiState.Flags.DialogOpen;
            UiState.Flags.DialogOpen = true;
            // ShowDialog blocks until the print form closes, so the flag is restored only then.
            Session.Forms2.frmPrint.ShowDialog(Session.Forms2.MainForm);
            UiState.Flags.DialogOpen = flag;
        }
        
        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
        public static void PrintText(int fileNumber, string text)
        {
            // Writes the text plus a line break to the file opened under fileNumber.
            FileSystem.PrintLine(fileNumber, new object[] { text });
        }
    }
}
