using System;

namespace WelneRex
{
    public static class AppGlobals
    {
        /// <summary>The main window (the one the launcher runs).</summary>
        public static FrmMDI MainForm => ChartingLauncher.Bootstrapper.MainForm;

        /// <summary>When this run began: temporary files made since then are this run's own.</summary>
        public static DateTime ProcessStartTime;
    }
}
