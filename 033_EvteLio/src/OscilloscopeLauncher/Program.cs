/*
 * Starts the application: it records the start time, sets up charting and DPI awareness, then runs
 * EvteLio.MainForm over the screen under the mouse.
 */
using System;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using ECTSCLibrary2;

namespace OscilloscopeLauncher
{
	static class Program
	{
		public static EvteLio.MainForm MainForm;
		public static DateTime StartTime;

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main()
		{
			StartTime = DateTime.Now;
			LightningChartUltimate.SetDeploymentKey("YOUR_LIGHTNINGCHART_DEPLOYMENT_KEY");
			if (Environment.OSVersion.Version.Major >= 6)
			{
				Dpi.SetProcessDPIAware();
			}
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			MainForm = new EvteLio.MainForm();
			// Uses Bounds rather than the working area, so the form covers the whole screen,
			// taskbar area included.
			Screen screen = Screen.FromPoint(Cursor.Position);
			MainForm.Bounds = screen.Bounds;
			Application.Run(MainForm);
		}
	}
}
