/*
 * Reads an optional startup argument, registers the charting deployment key, sets Windows Forms
 * defaults and runs the main MDI form until it closes.
 */
using System;
using System.Windows.Forms;
using CalneZa;

namespace ChartingLauncher
{
	static class Bootstrapper
	{
		#region Entry point
		public static WelneRex.FrmMDI MainForm;
		[STAThread()]
		static void Main()
		{
			string startupArgument = "";
			// Index 0 is the program path, so only exactly one user argument is passed on;
			// otherwise it stays empty.
			if (System.Environment.GetCommandLineArgs().Length == 2)
			{
				startupArgument = System.Environment.GetCommandLineArgs()[1];
			}

			string deploymentKey = "YOUR_LIGHTNINGCHART_DEPLOYMENT_KEY";
			Arction.WinForms.Charting.LightningChartUltimate.SetDeploymentKey(deploymentKey);

			System.Windows.Forms.Application.EnableVisualStyles();
			System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
			AppInitializer.RecordStartTime();

			MainForm = new WelneRex.FrmMDI(startupArgument);
			System.Windows.Forms.Application.Run(MainForm);
		}
		#endregion
	}
}
