using System;
using System.Drawing.Printing;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using ECTOscilloscopeLibrary;
using Microsoft.Win32;

namespace EvteLio
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region Private Data Types

		// Record of arrays of averaged ADC values for 1 transducer
		private class ADCArray
		{
			public double[] Ti;
			public double[] A;
			public double Peak;
			public double FirstPeakTime;
			public int N;

			public ADCArray(int n)
			{
				// Resizing a null field allocates a new zero-filled array of length n, so Ti and A
				// start with the same length, which is kept in N.
				System.Array.Resize(ref Ti, n);
				System.Array.Resize(ref A, n);

				N = n;
			}
		}

		// Record of arrays of averaged ADC values for all transducers
		private class ADCArrayCollection
		{
			public ADCArray[] Array;
			public int N;
			public int NTransducers;
			public double MaxPeak;
			public double MaxFirstPeakTime;

			// Constructor
			public ADCArrayCollection(int n, int m)
			{
				// Resizing the null field creates n null slots, which the loop below fills.
				System.Array.Resize(ref Array, n);

				for (int i = 0; i < n; i++)
				{
					// Each record gets m elements, so m is the per-record length; the record
					// count n is stored as NTransducers.
					Array[i] = new ADCArray(m);
				}

				N = n;
				NTransducers = n;
			}
		}
		#endregion

		#region Private Data
		#region Threading/delegate stuff
		private delegate void CrossMemorySearch();
		#endregion
		#endregion
	}
}
