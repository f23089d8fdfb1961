using System;
using System.Windows.Forms;

namespace EvteLio
{
	public partial class MainForm : Form
	{
		/// <summary>
		/// One waveform, with parallel TimeStamps and Values arrays both Length entries long.
		/// </summary>
		private class WaveformBuffer
		{
			public double[] TimeStamps;
			public double[] Values;
			public double MaximumValue;
			public double MinimumValue;
			public int Length;

			public WaveformBuffer(int size)
			{
				Array.Resize(ref TimeStamps, size);
				Array.Resize(ref Values, size);
				Length = size;
			}
		}

		private class AcquisitionRecord
		{
			public WaveformBuffer[] Buffers;
			public int RowCount;
			public int ColumnCount;
			public double SampleRate;
			public double Duration;

			/// <summary>
			/// Allocates rowCount buffers of columnCount samples each. SampleRate and Duration are
			/// left at zero.
			/// </summary>
			public AcquisitionRecord(int rowCount, int columnCount)
			{
				Array.Resize(ref Buffers, rowCount);
				for (int i = 0; i < rowCount; i++)
				{
					Buffers[i] = new WaveformBuffer(columnCount);
				}
				RowCount = rowCount;
				ColumnCount = columnCount;
			}
		}

		private delegate void UpdateCallback();

		/// <summary>State of the acquisition loop that the acquisition timer drives.</summary>
		private enum WorkerState { Idle, Running, Stopping }
	}
}
