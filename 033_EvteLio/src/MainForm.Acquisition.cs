/*
 * Runs a polled acquisition cycle on a device and turns each finished capture into a chart record.
 * A background worker sends the start command and polls a recording-status channel until it
 * exceeds 3. Back on the UI thread, the completion handler reads the sample count, the raw memory
 * block and the ring-buffer index, decodes every selected channel into an AcquisitionRecord and
 * shows it. OnStartStopClick, the shared workerState together with stopRequested, isRepeatMode and
 * runCount, and EndAcquisitionUi decide whether another run starts or the UI is torn down. Up to
 * 50 records are kept in records, added and removed together with history grid rows, so a grid row
 * index picks the matching record.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using GallaNor;
using CalneZa;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using static ElneTix.CommonEnums;

namespace EvteLio
{
	public partial class MainForm : Form
	{
		//==========================================================
		#region Metodi-Public
		//==========================================================
		//==========================================================

		void OnExportMdfClick(object sender, EventArgs e)
		{
			chart.ExportToMDFFile("", false);
		}

		void OnExportCsvClick(object sender, EventArgs e)
		{
			// The checked state of the CSV menu item is forwarded as the first argument, so the
			// menu toggle controls that export option.
			chart.ExportToCSVFile(ExportToCsvFileToolStripMenuItem.Checked, "", false);

		}

		void OnExportImageClick(object sender, EventArgs e)
		{
			chart.ExportImage();
		}

		/// <summary>
		/// Most shortcuts need Ctrl: V toggles visibility of the selected channels, 1 to 5 (main
		/// row or numpad) move them to that segment, P undoes the last zoom, O resets the full view
		/// and R switches cursor mode. Other keys are ignored.
		/// </summary>
		void OnChartKeyDown(object sender, KeyEventArgs e)
		{
			Keys k = e.KeyCode;
			switch (k)
			{
				case Keys.V:
					if (e.Control)
					{
						chart.ChangeVisibilityOfSelectedChannels();
					}
					break;
				case Keys.NumPad1:
				case Keys.D1:
					if (e.Control)
					{
						chart.MoveSelectedChannelsToSegment(1);

					}
					break;
				case Keys.NumPad2:
				case Keys.D2:
					if (e.Control)
					{

						chart.MoveSelectedChannelsToSegment(2);

					}
					break;
				case Keys.NumPad3:
				case Keys.D3:
					if (e.Control)
					{

						chart.MoveSelectedChannelsToSegment(3);

					}

					break;
				case Keys.NumPad4:
				case Keys.D4:
					if (e.Control)
					{

						chart.MoveSelectedChannelsToSegment(4);

					}
					break;
				case Keys.NumPad5:
				case Keys.D5:
					if (e.Control)
					{
						chart.MoveSelectedChannelsToSegment(5);

					}
					break;
				case Keys.P:
					if (e.Control)
					{
						UndoLastZoom();
					}

					break;
				case Keys.O:
					if (e.Control)
					{
						// The flag is true only when the chart reports exactly two sides.
						chart.ResetFullView(chart.GetSideCount() == 2);
					}


					break;
				case Keys.R:
					if (e.Control)
					{
						// A cursor count of 1 switches to dual mode and 2 to single mode. Any
						// other count leaves the mode as it is.
						if (chart.GetCursorsCount() == 1)
						{
							SetDualCursorMode();
						}
						else if (chart.GetCursorsCount() == 2)
						{

							SetSingleCursorMode();
						}

					}

					break;
				case Keys.F3:

					// F3 is the only shortcut handled without Ctrl.
					chart.CercaTesto();
					break;
			}
		}

		/// <summary>
		/// Runs on the worker thread and sends the start command once. It then loops with no delay
		/// of its own, reading the status channel on each pass. Each pass ends in a blocking Invoke
		/// of updateCallback, so the UI thread paces the polling.
		/// </summary>
		private void OnAcquisitionDoWork(object sender, DoWorkEventArgs e)
		{
			ProjectLibrary.MyOscilloscope.SendStartCommand();

			while (true)
			{
				if (downloadingBackgroundWorker.CancellationPending)
				{
					// Stopping tells OnAcquisitionCompleted not to read a record from a cancelled
					// run.
					workerState = WorkerState.Stopping;
					return;
				}

				string tmpReadString = "";
				ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name, ref tmpReadString);

				int recordingStatus = 0;

				// A reply that is not a number leaves the status at 0, so the loop treats it as
				// still recording rather than failing.
				try
				{
					recordingStatus = System.Convert.ToInt32(tmpReadString);
				}
				catch
				{
				}

				// acquisizione completata
				if (recordingStatus > 3)
				{
					// Leaving through this break keeps workerState at Running, and that is the
					// condition OnAcquisitionCompleted checks before reading the record.
					break;
				}

				this.Invoke(updateCallback);
			}
		}

		/// <summary>
		/// Runs on the UI thread after the worker returns. Only a run that ended normally, with its
		/// state still Running, reads the device memory and goes back to Idle. A cancelled run
		/// stays in Stopping.
		/// </summary>
		private void OnAcquisitionCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			if (workerState == WorkerState.Running)
			{
				ReadAcquiredRecord();

				workerState = WorkerState.Idle;
			}
		}

		/// <summary>
		/// If a stop was requested, a busy worker is only asked to cancel. workerState stays
		/// Running until the worker notices, so the switch below does nothing on this call. With no
		/// busy worker, the state goes straight to Stopping and the UI is torn down below.
		/// </summary>
		void OnStartStopClick(object sender, EventArgs e)
		{
			if (stopRequested == true)
			{
				if (downloadingBackgroundWorker != null)
				{
					if (downloadingBackgroundWorker.IsBusy)
					{
						downloadingBackgroundWorker.CancelAsync();
					}
					else
					{
						workerState = WorkerState.Stopping;
					}
				}
				else
				{
					workerState = WorkerState.Stopping;
				}
			}

			// se sono qui in stop la faccio partire, se sono in start la stoppo
			switch (workerState)
			{
				case WorkerState.Idle:
					{
						// Outside repeat mode a run always starts from Idle. In repeat mode only
						// the first call after OnRunClick reset runCount to 0 starts one; later
						// calls set Stopping, and EndAcquisitionUi then runs on the next call.
						if (!isRepeatMode || runCount == 0)
						{
							runCount++;

							workerState = WorkerState.Running;

							downloadingBackgroundWorker.RunWorkerAsync();

						}
						else
						{
							workerState = WorkerState.Stopping;
						}


						// Shows the newest record, records[Count - 1]. With three records that is
						// records[2].
						if (records.Count > 0)
						{
							ShowRecord(records[records.Count - 1]);
						}

						break;
					}
				case WorkerState.Stopping:
					{
						EndAcquisitionUi();
						break;
					}
			}
		}

		private void BeginAcquisitionUi()
		{
			// A new list and a cleared grid put records and history rows back in step at zero,
			// which the index lookups in OnRecordSelected and OpenSelectedRecord rely on.
			records = new List<AcquisitionRecord>();

			// svuoto le righe
			history.PrimaryGrid.Rows.Clear();

			ExportItem.Enabled = false;
			channelEnablingGrid.Enabled = false;

			DeviceList.Enabled = false;
			RefreshButton.Enabled = false;

			BasePeriodMultiplier.Enabled = false;
			DataPercentage.Enabled = false;
			DataPercentageAfterTrigger.Enabled = false;
			TriggerType.Enabled = false;
			TriggerChannelNameList.Enabled = false;
			TriggerChannelValue.Enabled = false;

			labelCounter.Text = "0";
			labelPeriod.Text = "0s";

			recordCount = 0;

			labelCounter.Visible = true;
			labelPeriod.Visible = true;

			downloadingProgressCircle.Visible = true;
			downloadingProgressCircle.Refresh();

			activationBar.RecalcLayout();
			activationBar.Refresh();

			// EndAcquisitionUi and BuildAcquisitionRecord stop and restart this instance, so they
			// work with the stopwatch created here.
			elapsedTimer = new Stopwatch();
			elapsedTimer.Start();

			// While this timer is enabled, OnRecordSelected and OpenSelectedRecord ignore grid
			// selections, so the timer's state also marks an acquisition as active.
			reloadOperationTimer.Enabled = true;
		}

		/// <summary>
		/// Undoes BeginAcquisitionUi, sets the state back to Idle, clears stopRequested, shows the
		/// newest record and sends the reset command to the device. ExportItem is left as
		/// BuildAcquisitionRecord set it.
		/// </summary>
		private void EndAcquisitionUi()
		{
			// fermo il tickometro
			labelCounter.Visible = false;
			labelPeriod.Visible = false;
			recordCount = 0;
			downloadingProgressCircle.Visible = false;
			downloadingProgressCircle.Refresh();
			activationBar.RecalcLayout();
			activationBar.Refresh();
			elapsedTimer.Stop();
			reloadOperationTimer.Enabled = false;

			// restituisco il controllo dei parametri
			channelEnablingGrid.Enabled = true;

			DeviceList.Enabled = true;
			RefreshButton.Enabled = true;

			BasePeriodMultiplier.Enabled = true;
			DataPercentage.Enabled = true;
			DataPercentageAfterTrigger.Enabled = true;
			TriggerType.Enabled = true;
			TriggerChannelNameList.Enabled = true;
			TriggerChannelValue.Enabled = true;

			StartStopButton.Symbol = "\uF04B";
			StartStopButton.Text = "Start";

			workerState = WorkerState.Idle;

			stopRequested = false;

			// rivedo l'ultima acquisizione nel grafico
			if (records.Count > 0)
			{
				ShowRecord(records[records.Count - 1]);

			}

			ProjectLibrary.MyOscilloscope.SendResetCommand();
			UpdateChartStatusItems();

			// Both buttons are enabled only for 1 to MaximumChannelCount selected channels. With a
			// maximum of 8, selecting 0 or 9 channels disables them.
			SingleRunButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
				&& !(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount);
			StartStopButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
				&& !(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount);
		}

		private void ReadAcquiredRecord()
		{
			// isReadingData is true for exactly the span of the memory read, and the progress
			// circle is zeroed on both sides of it.
			isReadingData = true;

			downloadingProgressCircle.Value = 0;
			downloadingProgressCircle.Refresh();

			ReadRecordMemory();

			downloadingProgressCircle.Value = 0;
			downloadingProgressCircle.Refresh();

			isReadingData = false;
		}

		/// <summary>
		/// Reads the sample count, the data block and the record index in that order. It returns
		/// without building a record if the count is not numeric or is 0, the block comes back
		/// short, the index is not numeric, or the index is not below the count.
		/// </summary>
		private void ReadRecordMemory()
		{
			DateTime readingTime = DateTime.Now;

			String tmpReadString = "";

			// devo leggermi il recordCount che indica quante volte ha aquisito il sistema
			ProjectLibrary.ectserver.ReadChannelValue(
				ProjectLibrary.MyOscilloscope.DeviceFullName,
				ProjectLibrary.MyOscilloscope.XA_RecordCountAddress.name,
				ref tmpReadString);

			int a;

			try
			{
				a = System.Convert.ToInt32(tmpReadString);
			}
			catch
			{
				// se non arriva nessun numero senza errori esco
				return;
			}

			if (a == 0)
			{
				return;
			}



			// Every sample slot takes 4 bytes per selected channel whatever the channel's real
			// size. For example, 1000 samples and 3 channels give 12000 bytes.
			uint byteToBeRead = (uint)(a * (4 * ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count));

			byte[] myDataBlock = new byte[0];

			System.Array.Resize(ref myDataBlock, (int)byteToBeRead);


			ProjectLibrary.ectserver.ReadMemoryArea(
				ProjectLibrary.MyOscilloscope.DeviceFullName,
				ProjectLibrary.MyOscilloscope.XA_DataAddress.name,
				byteToBeRead, ref myDataBlock);

			if (myDataBlock.Length < byteToBeRead)
			{
				return;
			}


			// adesso mi leggo il record index
			int record_index;
			// tmpReadString is reused here. The ref call overwrites the count text read earlier.
			ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordIndexAddress.name, ref tmpReadString);

			try
			{
				record_index = System.Convert.ToInt32(tmpReadString);
			}
			catch
			{
				// se non arriva nessun numero senza errori esco
				return;
			}

			if (record_index >= a)
			{
				return;
			}

			BuildAcquisitionRecord(readingTime, a, record_index, myDataBlock);
		}

		/// <summary>
		/// samplePeriod is BasePeriod times the multiplier divided by 1,000,000. For example, 100
		/// and 10 give 0.001 and a sampleRate of 1000. Both texts are parsed with the current
		/// culture. Sample n of channel c sits at byte n*separatore + c*4. The ring buffer is
		/// unrolled so that readRecordIndex becomes position 0. With 5 samples and index 2, slots
		/// 2, 3 and 4 become positions 0, 1 and 2, and slots 0 and 1 become 3 and 4.
		/// </summary>
		private void BuildAcquisitionRecord(
			DateTime readingTime, int actualAcquisitionSize, int readRecordIndex, byte[] myDataBlock)
		{
			double samplePeriod = System.Convert.ToDouble(BasePeriod.Text) * System.Convert.ToDouble(BasePeriodMultiplier.Text) / 1000000;

			double sampleRate = 1 / samplePeriod;

			// se i dati sono big endian devo invertire i byte prima di fare i calcoli
			bool LSB_MSB = ProjectLibrary.ectserver.GetLSBMSB(ProjectLibrary.MyOscilloscope.DeviceFullName);

			int activeSerieCount = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count;
			AcquisitionRecord aD = new AcquisitionRecord(activeSerieCount, actualAcquisitionSize);
			//
			// criterio ordine lettura campioni
			int separatore = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count * 4;

			int datafieldNumber;
			for (int selectedChannelIndex = 0; selectedChannelIndex < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count; selectedChannelIndex++)
			{
				string selectedChannelFactoryName = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[selectedChannelIndex];

				// Doubling single quotes keeps a channel name containing a quote from breaking the
				// DataTable.Select filter expression.
				DataRow[] drs = ProjectLibrary.ActiveConfigurationChannelTable.Select("Name = '" + (selectedChannelFactoryName ?? string.Empty).Replace("'", "''") + "'");

				double G1;
				double O1;
				double G2;
				double O2;
				double G3;
				double O3;
				int typeSize;
				bool signed;
				bool isFloat;
				// A channel whose name matches no row, or more than one, is skipped, and its
				// buffer keeps whatever the AcquisitionRecord constructor put there.
				if (drs.Length == 1)
				{
					G1 = System.Convert.ToDouble(drs[0]["G1"], CultureInfo.InvariantCulture);
					O1 = System.Convert.ToDouble(drs[0]["O1"], CultureInfo.InvariantCulture);
					G2 = System.Convert.ToDouble(drs[0]["G2"], CultureInfo.InvariantCulture);
					O2 = System.Convert.ToDouble(drs[0]["O2"], CultureInfo.InvariantCulture);
					G3 = System.Convert.ToDouble(drs[0]["G3"], CultureInfo.InvariantCulture);
					O3 = System.Convert.ToDouble(drs[0]["O3"], CultureInfo.InvariantCulture);


					GallaNor.ScaleConverter myScaleConverter = new GallaNor.ScaleConverter(
						G1, O1,
						G2, O2,
						G3, O3,
						1, 0, 0, 0, 0);
					typeSize = System.Convert.ToInt32(drs[0]["Size"]);

					signed = System.Convert.ToBoolean(drs[0]["Signed"]);
					isFloat = System.Convert.ToBoolean(drs[0]["IsFloat"]);

					// Seeding with the extreme doubles means the first decoded value sets both the
					// minimum and the maximum.
					double newMinimumValue = double.MaxValue;
					double newMaximumValue = double.MinValue;

					datafieldNumber = 0;

					// prima la parte dal record index alla fine del buffer
					for (int acquisitionIndex = readRecordIndex; acquisitionIndex < actualAcquisitionSize; acquisitionIndex++)
					{

						aD.Buffers[selectedChannelIndex].TimeStamps[datafieldNumber] = datafieldNumber * samplePeriod;
						double value = DecodeSample(myDataBlock, typeSize,
							acquisitionIndex * separatore + selectedChannelIndex * 4,    // + offset di 4 bytes per l'el. seguente
							LSB_MSB, signed, isFloat, myScaleConverter);

						aD.Buffers[selectedChannelIndex].Values[datafieldNumber] = value;
						UpdateMinMax(value, ref newMinimumValue, ref newMaximumValue);
						datafieldNumber++;
					}

					// poi la parte dall'inizio del buffer al record index
					datafieldNumber = actualAcquisitionSize - readRecordIndex;
					for (int acquisitionIndex = 0; acquisitionIndex < readRecordIndex; acquisitionIndex++)
					{

						aD.Buffers[selectedChannelIndex].TimeStamps[datafieldNumber] = datafieldNumber * samplePeriod;
						double value = DecodeSample(myDataBlock, typeSize,
							acquisitionIndex * separatore + selectedChannelIndex * 4,
							LSB_MSB, signed, isFloat, myScaleConverter);

						aD.Buffers[selectedChannelIndex].Values[datafieldNumber] = value;
						UpdateMinMax(value, ref newMinimumValue, ref newMaximumValue);
						datafieldNumber++;
					}

					aD.Buffers[selectedChannelIndex].MinimumValue = newMinimumValue;
					aD.Buffers[selectedChannelIndex].MaximumValue = newMaximumValue;
				}
			}
			// durata di acquisizione che mi serve poi per fissare il limite delle x
			double duration = (actualAcquisitionSize - 1) * samplePeriod;

			// Duration spans first to last sample, so it is (size - 1) times the period. For
			// example, 1000 samples at 0.001 give 0.999.
			aD.SampleRate = sampleRate;
			aD.Duration = duration;

			// Removing index 0 from both the list and the grid keeps them aligned once the
			// 50-record cap is reached. The grid's Index column keeps counting from recordCount
			// regardless.
			if (records.Count == 50)
			{
				// ho raggiunto il limite di 50 elementi quindi tolgo il primo prima di fare la add
				records.RemoveAt(0);
				history.PrimaryGrid.Rows.RemoveAt(0);
			}

			records.Add(aD);

			if (labelCounter.Visible == false)
			{
				labelCounter.Visible = true;
			}


			if (labelPeriod.Visible == false)
			{
				labelPeriod.Visible = true;
			}



			recordCount++;
			labelCounter.Text = " | " + recordCount.ToString();

			// ora bisogna aggiornare anche la barra di sinistra

			GridRow dataTableNewRow = history.PrimaryGrid.NewRow();
			dataTableNewRow["Index"].Value = recordCount;
			dataTableNewRow["DateAndTime"].Value = readingTime.ToString("yyyy/MM/dd HH:mm:ss.fff");

			history.PrimaryGrid.Rows.Add(dataTableNewRow);

			ExportItem.Enabled = (history.PrimaryGrid.Rows.Count > 0);

			// aggiorno qui il tempo trascorso
			elapsedTimer.Stop();

			// The stopwatch restarts after every record, so this is the time since the previous
			// record, or since BeginAcquisitionUi for the first one.
			double elapsedTime = elapsedTimer.ElapsedMilliseconds;

			labelPeriod.Text = " | " + (elapsedTime / 1000).ToString("0.000") + "s";

			elapsedTimer.Reset();
			elapsedTimer.Start();
		}

		private void UpdateMinMax(double datum, ref double minimumValue, ref double maximumValue)
		{
			if (datum < minimumValue)
			{
				minimumValue = datum;
			}
			if (datum > maximumValue)
			{
				maximumValue = datum;
			}
		}



		// non ritorna solo il valore dei byte da convertire ma guarda anche ai float e soprattutto applica l'offset e
		// gain
		private double DecodeSample(byte[] myDataBlock, int typeSize, int firstIndex,
			bool LSB, bool signed, bool isFloat, ScaleConverter converter)
		{
			// Copies typeSize bytes starting at firstIndex and reverses them when the device is
			// not least-significant-byte first, so BitConverter reads them in host order. Floats
			// go through ToSingle, which needs 4 bytes. Integers are read unsigned and handed to
			// the converter with their size and the signed flag. A non-float size other than 1, 2
			// or 4 returns 0.
			double res = 0;
			byte[] myLocalSizedBlock = new byte[typeSize];

			System.Array.Copy(myDataBlock, firstIndex, myLocalSizedBlock, 0, typeSize);

			if (LSB == false)
			{
				System.Array.Reverse(myLocalSizedBlock);
			}

			// adesso faccio cose diverse in base alla dimensione
			if (isFloat == true)
			{
				res = converter.IngOrigToScaledIng_X_Single(System.BitConverter.ToSingle(myLocalSizedBlock, 0));
			}
			else
			{
				switch (typeSize)
				{
					case 1:
						{
							byte duo = myLocalSizedBlock[0];
							res = converter.Bintoing_X(duo, 1, signed);
							break;
						}
					case 2:
						{
							UInt16 duo = System.BitConverter.ToUInt16(myLocalSizedBlock, 0);
							res = converter.Bintoing_X(duo, 2, signed);

							break;
						}
					case 4:
						{
							UInt32 duo = System.BitConverter.ToUInt32(myLocalSizedBlock, 0);
							res = converter.Bintoing_X(duo, 4, signed);
							break;
						}
				}
			}

			return res;
		}



		/// <summary>
		/// Records the current X limits and both cursor positions, then loads every channel between
		/// SuperPreSeriesChange and SuperPostSeriesChange. If the new X limits match the old ones
		/// within 1e-6, the cursors go back to their previous X. Otherwise the view is reset and
		/// the cursors are centred.
		/// </summary>
		private void ShowRecord(AcquisitionRecord aD)
		{
			double minimumX = 0;
			double maximumX = 0;
			chart.GeSideCalculatedXLimits(SIDE.Main, ref minimumX, ref maximumX);
			// salvo il valore attuale della x del cursore
			double x_cursor_1_value = chart.GetCursorOnViewX(0);

			// trovo il valore del cursore due
			double x_cursor_2_value = chart.GetCursorOnViewX(1);

			chart.SuperPreSeriesChange(true);

			// Buffer i is matched to selected channel i, so this relies on the selection order
			// being the same one BuildAcquisitionRecord used.
			for (int i=0; i < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count;i++)
			{
				string selectedChannelFactoryName = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[i];
				string chartSeriesGuid;
				ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary.TryGetValue(selectedChannelFactoryName, out chartSeriesGuid);

				Arction.WinForms.Charting.SeriesPoint[] values = new Arction.WinForms.Charting.SeriesPoint[aD.ColumnCount];
				double[] x = new double[aD.ColumnCount];
				double[] y = new double[aD.ColumnCount];

				for (int d = 0; d < aD.ColumnCount; d++)
				{
					values[d].X = aD.Buffers[i].TimeStamps[d];
					x[d] = aD.Buffers[i].TimeStamps[d];
					values[d].Y = aD.Buffers[i].Values[d];
					y[d] = aD.Buffers[i].Values[d];
				}

				chart.SeriesData.SetMinimumValue(chartSeriesGuid, aD.Buffers[i].MinimumValue);
				chart.SeriesData.SetMaximumValue(chartSeriesGuid, aD.Buffers[i].MaximumValue);
				chart.SeriesData.SetAverageSamplingRate(chartSeriesGuid, aD.SampleRate);
				chart.SeriesData.SetMinimumSamplingRate(chartSeriesGuid, aD.SampleRate);
				chart.SeriesData.SetMaximumSamplingRate(chartSeriesGuid, aD.SampleRate);
				chart.SetSeriesPointToMemoryChannel(chartSeriesGuid, x, y);

				chart.SetSeriesPoint2(chartSeriesGuid, values);

				bool channelAutoMinMax;
				// A channel missing from autoMinMaxByChannel gets false and keeps its current Y
				// range.
				autoMinMaxByChannel.TryGetValue(selectedChannelFactoryName, out channelAutoMinMax);

				if (channelAutoMinMax == true)
				{
					chart.AutoMinMaxGuids(chartSeriesGuid, true);
				}
				chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();

			}

			chart.RicalcoloLimitiX(SIDE.Main);


			double newMin = 0;
			double newMax = aD.Duration;
			// Duration[0] is set before the limits are read back, so the comparison below sees the
			// limits for this record's length.
			chart.Duration[0] = newMax;
			chart.GeSideCalculatedXLimits(SIDE.Main, ref newMin, ref newMax);
			if (CalneZa.MathModule.uguaglianzaTollerante(newMin, minimumX, 1E-06)
				&& CalneZa.MathModule.uguaglianzaTollerante(newMax, maximumX, 1E-06))
			{
				chart.RecalcActiveChannelCount();
				chart.UpdateSeriesDataGrid(false);
				chart.RisistemazioneAssiY();
				chart.AdjustCursorPositionOnActuallyUsedX(0, x_cursor_1_value, true);
				chart.AdjustCursorPositionOnActuallyUsedX(1, x_cursor_2_value, true);
			}
			else
			{
				chart.ResetFullView(false);
				chart.RecalcActiveChannelCount();
				chart.UpdateSeriesDataGrid(false);
				chart.RisistemazioneAssiY();
				chart.RicalcoloLimitiX(SIDE.Main);
				chart.RisistemazioneCursoriAlCentroDellAsseX(SIDE.Main);
			}

			chart.FixYAxesPositionMainChart_WithoutMainChartUpdate();

			chart.SuperPostSeriesChange();

			chart.RegenChartSeriesAndAxesVisibility_WithChartUpdate();

			UpdateChartStatusItems();
		}

		private void OnEmptyHandler(object sender, EventArgs e)
		{
		}

		private void OnSaveItemClick(object sender, EventArgs e)
		{
			// DeviceList is disabled during an acquisition, so saving the device selection is
			// ignored while a run is active.
			if (!DeviceList.Enabled) return;

			HandleDeviceSelection();
		}

		private void OnAboutClick(object sender, EventArgs e)
		{
			Assembly thisExe;
			thisExe = this.GetType().Assembly;
			ProjectLibrary.AboutCode(this, thisExe);
		}


		/// <summary>
		/// The row index comes from the active row, or failing that the active cell. It must be
		/// valid in both the grid and records.
		/// </summary>
		private void OnRecordSelected(object sender, GridEventArgs e)
		{
			// quando seleziono una riga della griglia a sinistra mostro nel grafico
			// l'acquisizione corrispondente

			if (!reloadOperationTimer.Enabled)
			{
				int i = -1;
				if (history.PrimaryGrid.ActiveRow != null)
				{
					i = history.PrimaryGrid.ActiveRow.Index;
				}
				else if (history.PrimaryGrid.ActiveCell != null)
				{
					i = history.PrimaryGrid.ActiveCell.RowIndex;
				}

				if (i > -1 &&
					i < history.PrimaryGrid.Rows.Count

					&& i < records.Count)
				{
					try
					{
						AcquisitionRecord aD;

						aD = records[i];

						ShowRecord(aD);
					}
					catch (Exception ex)
					{
						// Closes the SuperPreSeriesChange bracket that ShowRecord may have left
						// open when it threw.
						chart.SuperPostSeriesChange();
						CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
					}
				}
			}
		}


		private void OnRecordLoadDoWork(object sender, DoWorkEventArgs e)
		{
			_ = (AcquisitionRecord)e.Argument;
		}

		/// <summary>
		/// Repeat mode with runCount at 0 lets the next Idle pass through OnStartStopClick start
		/// exactly one run.
		/// </summary>
		private void OnRunClick(object sender, EventArgs e)
		{
			runCount = 0;
			isRepeatMode = true;

			SendConfigurationToDevice();

			StartStopButton.Enabled = !reloadOperationTimer.Enabled;
		}

		/// <summary>
		/// The row only supplies the file name; the export writes whatever the chart currently
		/// holds. The DateAndTime text, in the format yyyy/MM/dd HH:mm:ss.fff, becomes yyyy_MM_dd
		/// HH_mm_ss_fff.MDF in the temp folder. Any failure is only printed to debug output.
		/// </summary>
		private void OpenSelectedRecord()
		{
			if (!reloadOperationTimer.Enabled)
			{
				int index = -1;
				if (history.PrimaryGrid.ActiveRow != null)
				{
					index = history.PrimaryGrid.ActiveRow.Index;
				}
				else if (history.PrimaryGrid.ActiveCell != null)
				{
					index = history.PrimaryGrid.ActiveCell.RowIndex;
				}

				if (index > -1
					&& index < history.PrimaryGrid.Rows.Count
					&& index < records.Count)
				{
					try
					{
						string mdfName;
						mdfName = (string)((GridRow)history.PrimaryGrid.Rows[index]).Cells[DateAndTime].Value;
						mdfName = mdfName.Replace("/", "_");
						mdfName = mdfName.Replace(".", "_");
						mdfName = mdfName.Replace(":", "_");
						mdfName += ".MDF";

						string filePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), mdfName);
						chart.ExportToMDFFile(filePath, true);
						LaunchChartingTool(filePath);
					}
					catch (Exception ex)
					{
						CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
					}
				}
			}
		}

		private void OnRecordDoubleClick(object sender, GridCellDoubleClickEventArgs e)
		{
			OpenSelectedRecord();
		}

		private void OnRecordKeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter)
				OpenSelectedRecord();
		}

		/// <summary>
		/// The tool runs only if its executable exists in the installation's Bin folder. The file
		/// name is wrapped in quotes so that a path containing a space, as the generated MDF names
		/// do, is passed as one argument.
		/// </summary>
		private void LaunchChartingTool(string fileName)
		{
			string rawDataRoot = CalneZa.EvneZa.GET_Directory_Installation_ECT("Bin");

			if (File.Exists(Path.Combine(rawDataRoot, "WelneRex.exe")))
			{
				CalneZa.ProcessAndWindowModule.ExecProcess(Path.Combine(rawDataRoot,
				 "WelneRex.exe"), "\"" + fileName + "\"", false);

			}
		}

		//==========================================================
		#endregion
		//==========================================================
	}
}
