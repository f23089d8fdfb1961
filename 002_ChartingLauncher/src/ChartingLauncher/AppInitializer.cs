namespace ChartingLauncher
{
    internal static class AppInitializer
    {
        /// <summary>Notes when this run began, before the first window.</summary>
        internal static void RecordStartTime()
        {
            WelneRex.AppGlobals.ProcessStartTime = System.Diagnostics.Process.GetCurrentProcess().StartTime;
        }
    }
}
