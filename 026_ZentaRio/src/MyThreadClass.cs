/*
 * Runs a background polling loop for an EFIChart. While the chart's updater flag is set, it
 * recomputes each grid row's cursor readings from SeriesData and writes only the changed cells
 * back through the chart's delegates on the UI thread. It also pushes the first cursor value to
 * the remote server. Separately, it advances the playback cursor from elapsed time. WorkerStatus
 * is set to RUNNING on entry and to STILL on exit, and the loop ends only when the chart's
 * DoExitWorkerNow is set.
 */
using System;
using CalneZa;
using DorroLio;
using RemotableChartValueGetSetInterface;

namespace ZentaRio;

public class MyThreadClass
{
	/// <summary>
	/// The control whose grid, SeriesData and playback fields the loop reads; every grid access
	/// goes through its Invoke.
	/// </summary>
	private EFIChart chart;

	private IRemotableChartValueGetSetInterface remoteServer;

	private EvmeLor sharedData;

	public MyThreadClass(EFIChart myControl_in, IRemotableChartValueGetSetInterface MyXGPServer_AC_in, EvmeLor EvmeLorObj_in)
	{
		chart = myControl_in;
		remoteServer = MyXGPServer_AC_in;
		sharedData = EvmeLorObj_in;
	}

	public void Run()
	{
		// Set before the loop, so code watching WorkerStatus can tell the worker has started; it
		// goes back to STILL only after the loop breaks.
		chart.WorkerStatus = (int)EFIChart.WORKERSTATUS.RUNNING;
		// flag makes the grid refresh below happen at most once per run, and tickCount marks when
		// the run began.
		bool flag = false;
		long tickCount = Environment.TickCount;
		while (true)
		{
			if (chart.backgroundValuesUpdater_is_active)
			{
				// An exception in any row ends this pass for the remaining rows and is swallowed,
				// so the loop keeps running and the next pass starts again at row 0.
				try
				{
					// The row count is fetched through Invoke on every check of the loop
					// condition, so rows added or removed during a pass are seen at once.
					for (int i = 0; i < (int)chart.Invoke(chart.myGridRowCountDelegate); i++)
					{
						object obj = chart.Invoke(chart.myGridReadDelegate, i, "GUIDC");
						// Rows without a GUID are skipped, because the GUID is the key for every
						// SeriesData lookup below.
						if (obj == null)
						{
							continue;
						}
						string text = Convert.ToString(obj);
						string channelFactoryName = chart.SeriesData.GetChannelFactoryName(text);
						string deviceName = chart.SeriesData.GetDeviceName(text);
						string iDSymbol = chart.SeriesData.GetIDSymbol(text);
						string format = chart.SeriesData.GetFormat(text);
						// Each reading is formatted with the channel's own format string, so it
						// can be compared as text with what the cell already holds.
						string textS = chart.SeriesData.GetCurrentValues1(text).ToString(format);
						string textS2 = chart.SeriesData.GetCurrentValues2(text).ToString(format);
						string textS3 = chart.SeriesData.GetDifferenceBetweenCursors(text).ToString(format);
						string textS4 = chart.SeriesData.GetAverageBetweenCursors(text).ToString(format);
						string textS5 = chart.SeriesData.GetMinimumBetweenCursors(text).ToString(format);
						string textS6 = chart.SeriesData.GetMaximumBetweenCursors(text).ToString(format);
						// A cell is written only when its text differs or it is empty, which keeps
						// UI calls down. A change in the first cursor value is also sent to the
						// remote server, as the raw double.
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "Value1C") != textS || (string)chart.Invoke(chart.myGridReadDelegate, i, "Value1C") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "Value1C", textS);
							sharedData.SetChartingToolChannelValue(remoteServer, deviceName, iDSymbol, channelFactoryName, chart.SeriesData.GetCurrentValues1(text));
						}
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "Value2C") != textS2 || (string)chart.Invoke(chart.myGridReadDelegate, i, "Value2C") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "Value2C", textS2);
						}
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "DifferenceC") != textS3 || (string)chart.Invoke(chart.myGridReadDelegate, i, "DifferenceC") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "DifferenceC", textS3);
						}
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "AverageBetweenCursorsC") != textS4 || (string)chart.Invoke(chart.myGridReadDelegate, i, "AverageBetweenCursorsC") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "AverageBetweenCursorsC", textS4);
						}
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "MinimumBetweenCursorsC") != textS5 || (string)chart.Invoke(chart.myGridReadDelegate, i, "MinimumBetweenCursorsC") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "MinimumBetweenCursorsC", textS5);
						}
						if ((string)chart.Invoke(chart.myGridReadDelegate, i, "MaximumBetweenCursorsC") != textS6 || (string)chart.Invoke(chart.myGridReadDelegate, i, "MaximumBetweenCursorsC") == "")
						{
							chart.Invoke(chart.myGridWriteDelegate, i, "MaximumBetweenCursorsC", textS6);
						}
					}
				}
				catch (Exception)
				{
				}
				try
				{
					// The grid is refreshed once, the first time the chart is visible at least 500
					// ms after the run began and no exit is pending.
					if (!flag && chart.Visible && Environment.TickCount - tickCount > 500 && !chart.DoExitWorkerNow)
					{
						chart.Invoke(chart.myGridRefreshDelegate);
						flag = true;
					}
				}
				catch
				{
				}
			}
			if (!chart.DoExitWorkerNow && chart.PlayTask)
			{
				// Playback moves the cursor by real elapsed time, one chart unit per second: with
				// PlayingStartX 10.0 and 2500 ms since PlayingStartTime, x is 12.5.
				double x = chart.PlayingStartX + (double)(Environment.TickCount - chart.PlayingStartTime) / 1000.0;
				chart.Invoke(chart.mySetCursorXDelegate, x);
			}
			// The exit flag is checked after the playback step, so a pending exit is noticed
			// within one 50 ms sleep plus one pass.
			if (chart.DoExitWorkerNow)
			{
				break;
			}
			System.Threading.Thread.Sleep(50);
		}
		chart.WorkerStatus = (int)EFIChart.WORKERSTATUS.STILL;
	}
}
