/*
 * Runs the acquisition cycle and the history of captured records for the main form. A timer tick
 * handler drives a small state machine over captureState: in state One it starts a background
 * worker that sends the start command and polls the device's recording status. When that worker
 * finishes, FermaCaptureSingle reads the record count, raw memory and ring index.
 * RestoreFromDataBufferNew then decodes these into an AcquisitionRecord, appended to a history of
 * at most 50 entries that is mirrored row for row in the history grid. recuperaDaLista pushes a
 * record into the chart. BeginCapture and EndCapture lock and unlock the configuration controls
 * around a run, and the grid handlers ignore selection while reloadOperationTimer is enabled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using GallaNor;
using CalneZa;
using Arction.WinForms.Charting;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;

namespace EvteLio
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// The checked state of the menu item is passed straight through as the first export
        /// option.
        /// </summary>
        private void ExportCsvMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportToCSVFile(ExportToCsvFileToolStripMenuItem.Checked, "", false);
        }

        private void ExportImageMenuItem_Click(object sender, EventArgs e)
        {
            chart.ExportImage();
        }

        private void Panel_Paint(object sender, PaintEventArgs e)
        {
        }

        /// <summary>
        /// Chart shortcuts: most need Control, but F3 acts on its own, and the digit row and the
        /// numeric keypad map to the same segment numbers.
        /// </summary>
        private void Shortcut_KeyDown(object sender, KeyEventArgs e)
        {
            var key = e.KeyCode;
            switch (key)
            {
                // The argument is true only when the chart reports exactly two sides.
                case Keys.O:
                    if (e.Control)
                    {
                        chart.ResetFullView(chart.GetSideCount() == 2);
                    }

                    break;

                // Toggles between one and two cursors; any other cursor count leaves the chart
                // unchanged.
                case Keys.R:
                    if (e.Control)
                    {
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

                case Keys.V:
                    if (e.Control)
                    {
                        chart.ChangeVisibilityOfSelectedChannels();
                    }

                    break;

                // F3 calls CercaTesto with no modifier check.
                case Keys.F3:
                    chart.CercaTesto();
                    break;

                case Keys.P:
                    if (e.Control)
                        UndoLastZoom();
                    break;

                // Ctrl+1 through Ctrl+5 move the selected channels to segments 1 to 5; there is no
                // shortcut for a higher segment.
                case Keys.D1:
                case Keys.NumPad1:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(1);
                    }

                    break;

                case Keys.D2:
                case Keys.NumPad2:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(2);
                    }

                    break;

                case Keys.D3:
                case Keys.NumPad3:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(3);
                    }

                    break;

                case Keys.D4:
                case Keys.NumPad4:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(4);
                    }

                    break;

                case Keys.D5:
                case Keys.NumPad5:
                    if (e.Control)
                    {
                        chart.MoveSelectedChannelsToSegment(5);
                    }

                    break;
            }
        }

        /// <summary>
        /// Worker body: it polls the device's recording-status channel until the value exceeds 3 or
        /// cancellation is requested. captureState is left at Single on a normal exit, which is
        /// what RunWorkerCompleted checks before downloading data.
        /// </summary>
        private void CaptureWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            ProjectLibrary.MyOscilloscope.SendStartCommand();
            // The loop has no exit except the two breaks below.
            while (!false)
            {
                // Cancellation comes from the tick handler's CancelAsync. Setting
                // Single_Termination here stops RunWorkerCompleted from reading data, so the next
                // tick calls EndCapture.
                if (downloadingBackgroundWorker.CancellationPending)
                {
                    captureState = CaptureState.Single_Termination;
                    break;
                }

                var x0 = "";
                var enne1 = ProjectLibrary.MyOscilloscope.DeviceFullName;
                var enne2 = ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name;
                ProjectLibrary.ectserver.ReadChannelValue(enne1, enne2, ref x0);
                var s0 = x0;
                Int32 a = 0;
                try
                {
                    // A status that cannot be parsed leaves a at 0, so the loop simply polls
                    // again.
                    a = Convert.ToInt32(s0);
                }
                catch
                {
                }

                // Values 0 to 3 mean the recording is still running; anything above 3 ends the
                // wait.
                if (a > 3)
                    break;

                // Invoke blocks this worker until updateCallback has run on the UI thread, which
                // also paces the polling.
                Invoke(updateCallback);
            }
        }

        /// <summary>
        /// Data is downloaded only after a normal finish (state still Single); setting One
        /// afterwards lets the next tick start another recording or terminate.
        /// </summary>
        private void CaptureWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (captureState == CaptureState.Single)
            {
                FermaCaptureSingle();
                captureState = CaptureState.One;
            }
        }

        /// <summary>
        /// When a stop is requested, a busy worker is only asked to cancel, and its own loop then
        /// sets Single_Termination. With an idle or missing worker the state is set here at once,
        /// so EndCapture runs in this same tick.
        /// </summary>
        private void CaptureTimer_Tick(object sender, EventArgs e)
        {
            if (stopRequested)
            {
                if (downloadingBackgroundWorker != null)
                {
                    if (downloadingBackgroundWorker.IsBusy)
                    {
                        downloadingBackgroundWorker.CancelAsync();
                    }
                    else
                    {
                        captureState = CaptureState.Single_Termination;
                    }
                }
                else
                {
                    captureState = CaptureState.Single_Termination;
                }
            }

            switch (captureState)
            {
                case CaptureState.One:
                    // When isRepeatMode is set only the first pass (counter 0) starts a recording;
                    // later ticks terminate, so Start yields a single acquisition.
                    if (!isRepeatMode || runCount == 0)
                    {
                        runCount++;
                        captureState = CaptureState.Single;
                        downloadingBackgroundWorker.RunWorkerAsync();
                    }
                    else
                    {
                        captureState = CaptureState.Single_Termination;
                    }

                    // Each tick spent in state One redisplays the newest record, so the chart
                    // follows the latest capture.
                    if (records.Count > 0)
                    {
                        recuperaDaLista(records[records.Count - 1]);
                    }

                    break;

                // EndCapture resets captureState to One and clears stopRequested, so a tick after
                // termination does not run it twice.
                case CaptureState.Single_Termination:

                    EndCapture();
                    break;
            }
        }

        /// <summary>
        /// Prepares a new run: it discards all earlier records and grid rows, locks the
        /// configuration controls, shows the counter, period and progress indicators, and starts
        /// the period stopwatch and the timer.
        /// </summary>
        private void BeginCapture()
        {
            // records and the history rows are cleared together so that grid row i keeps matching
            // records[i].
            records = new List<AcquisitionRecord>();
            history.PrimaryGrid.Rows.Clear();
            ((BaseItem) ExportItem).Enabled = false;
            ((Control) channelEnablingGrid).Enabled = false;
            ((BaseItem) DeviceList).Enabled = false;
            ((BaseItem) RefreshButton).Enabled = false;
            ((BaseItem) BasePeriodMultiplier).Enabled = false;
            ((BaseItem) DataPercentage).Enabled = false;
            ((BaseItem) DataPercentageAfterTrigger).Enabled = false;
            ((BaseItem) TriggerType).Enabled = false;
            ((BaseItem) TriggerChannelNameList).Enabled = false;
            ((BaseItem) TriggerChannelValue).Enabled = false;

            ((BaseItem) labelCounter).Text = "0";
            ((BaseItem) labelPeriod).Text = "0s";
            recordCount = 0;

            ((BaseItem) labelCounter).Visible = true;
            ((BaseItem) labelPeriod).Visible = true;
            ((BaseItem) downloadingProgressCircle).Visible = true;

            ((BaseItem)downloadingProgressCircle).Refresh();

            activationBar.RecalcLayout();
            activationBar.Refresh();

            // elapsedTimer measures the time from here to the first record, and after that the
            // time between consecutive records; RestoreFromDataBufferNew restarts it.
            elapsedTimer = new Stopwatch();
            elapsedTimer.Start();
            // While this timer is enabled, the grid selection handlers and OpenSelectedAcquisition
            // do nothing, and Start_Click disables the Start button.
            reloadOperationTimer.Enabled = true;
        }

        /// <summary>
        /// Undoes BeginCapture, returns the state machine to One, shows the newest record, and
        /// sends the reset command to the device.
        /// </summary>
        private void EndCapture()
        {
            ((BaseItem) labelCounter).Visible = false;
            ((BaseItem) labelPeriod).Visible = false;
            recordCount = 0;
            ((BaseItem) downloadingProgressCircle).Visible = false;
            ((BaseItem)downloadingProgressCircle).Refresh();
            activationBar.RecalcLayout();
            activationBar.Refresh();

            elapsedTimer.Stop();

            reloadOperationTimer.Enabled = false;
            ((Control) channelEnablingGrid).Enabled = true;
            ((BaseItem) DeviceList).Enabled = true;
            ((BaseItem) RefreshButton).Enabled = true;
            ((BaseItem) BasePeriodMultiplier).Enabled = true;
            ((BaseItem) DataPercentage).Enabled = true;
            ((BaseItem) DataPercentageAfterTrigger).Enabled = true;
            ((BaseItem) TriggerType).Enabled = true;
            ((BaseItem) TriggerChannelNameList).Enabled = true;
            ((BaseItem) TriggerChannelValue).Enabled = true;

            StartStopButton.Symbol = "\uF04B";
            ((BaseItem) StartStopButton).Text = "Start";
            // Resetting both fields here lets a later Start begin from a clean state.
            captureState = CaptureState.One;
            stopRequested = false;

            if (records.Count > 0)
            {
                recuperaDaLista(records[records.Count - 1]);
            }

            ProjectLibrary.MyOscilloscope.SendResetCommand();

            // After this the Single and Start buttons are enabled only when between 1 and
            // MaximumChannelCount channels are selected; for example 0 selected, or more than the
            // maximum, disables both.
            UpdateChartStatusItems();

            ((BaseItem) SingleRunButton).Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
                                               &&
                                               ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <=
                                               ProjectLibrary.MyOscilloscope.MaximumChannelCount;
            ((BaseItem) StartStopButton).Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
                                               &&
                                               ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <=
                                               ProjectLibrary.MyOscilloscope.MaximumChannelCount;
        }

        /// <summary>
        /// isReadingData is true only for the length of the synchronous download and decode below.
        /// </summary>
        private void FermaCaptureSingle()
        {
            isReadingData = true;
            downloadingProgressCircle.Value = 0;
            ((BaseItem)downloadingProgressCircle).Refresh();

            CaricaDatiDaModuloHardware();

            downloadingProgressCircle.Value = 0;
            ((BaseItem)downloadingProgressCircle).Refresh();

            isReadingData = false;
        }

        /// <summary>
        /// Reads the record count, the raw memory block and the ring index from the device, then
        /// hands them to RestoreFromDataBufferNew. It returns without adding a record if a value
        /// cannot be parsed, the count is zero, the buffer comes back short or the index is out of
        /// range.
        /// </summary>
        private void CaricaDatiDaModuloHardware()
        {
            // The timestamp is taken before any device read, so the grid shows when the download
            // started.
            DateTime x = DateTime.Now;

            var value = "";
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName,
                ProjectLibrary.MyOscilloscope.XA_RecordCountAddress.name, ref value);

            int r;
            try
            {
                r = Convert.ToInt32(value);
            }
            catch
            {
                return;
            }

            if (r == 0)
                return;

            // Each record holds a 4-byte slot per selected channel; for example 1000 records with
            // 3 channels gives 1000 * 4 * 3 = 12000 bytes.
            var nBytes = (uint) (r * 4 * ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count);
            var destinationBufferOfMemoryArea = new byte[0];
            Array.Resize(ref destinationBufferOfMemoryArea, (int) nBytes);
            ProjectLibrary.ectserver.ReadMemoryArea(ProjectLibrary.MyOscilloscope.DeviceFullName,
                ProjectLibrary.MyOscilloscope.XA_DataAddress.name, nBytes, ref destinationBufferOfMemoryArea);

            // ReadMemoryArea may replace the buffer by reference, so its length is checked again
            // before any decoding.
            if (destinationBufferOfMemoryArea.Length < (long) nBytes)
                return;

            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName,
                ProjectLibrary.MyOscilloscope.XA_RecordIndexAddress.name, ref value);

            var R_Indexof = 0;
            try
            {
                R_Indexof = Convert.ToInt32(value);
            }
            catch
            {
                return;
            }

            // The ring index must point inside the r records read, or the unrolling below would
            // address past the data.
            if (R_Indexof >= r)
                return;
            RestoreFromDataBufferNew(x, r, R_Indexof, destinationBufferOfMemoryArea);
        }

        /// <summary>
        /// Decodes one raw device buffer into a new AcquisitionRecord and appends it to the
        /// history. Samples are stored in ring order, and the sample at index becomes time zero.
        /// </summary>
        private void RestoreFromDataBufferNew(DateTime dNow, int length, int index, byte[] data)
        {
            // Sample spacing is BasePeriod times the multiplier divided by 1e6; for example 100
            // and 10 give delta = 0.001 and a SampleRate of 1000.
            double delta =
                (Convert.ToDouble(BasePeriod.Text) * Convert.ToDouble(BasePeriodMultiplier.Text)) /
                1e6;

            double delta1 = 1.0 / delta;
            var temp = new AcquisitionRecord(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count, length);
            var msBlockSize = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count * 4;
            var islsbmsb = ProjectLibrary.ectserver.GetLSBMSB(ProjectLibrary.MyOscilloscope.DeviceFullName);

            // Channel order follows selectedChannelFactoryNamesList, which also fixes each
            // channel's 4-byte slot within a record.
            for (var jjj = 0; jjj < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count; jjj++)
            {
                var chf = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[jjj];
                // Single quotes are doubled so that a name containing one stays a valid
                // DataTable.Select string literal.
                var allChannelRows = ProjectLibrary.ActiveConfigurationChannelTable.Select(
                    "Name = '" + (chf ?? string.Empty).Replace("'", "''") + "'"
                );

                // A channel with no matching row, or more than one, is skipped, so its buffer
                // keeps its initial contents and min/max.
                if (allChannelRows.Length == 1)
                {
                    var g1 = Convert.ToDouble(allChannelRows[0]["G1"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var o1 = Convert.ToDouble(allChannelRows[0]["O1"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var g2 = Convert.ToDouble(allChannelRows[0]["G2"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var o2 = Convert.ToDouble(allChannelRows[0]["O2"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var g3 = Convert.ToDouble(allChannelRows[0]["G3"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var o3 = Convert.ToDouble(allChannelRows[0]["O3"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var scalaconv = new ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0);

                    var Size = Convert.ToInt32(allChannelRows[0]["Size"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var signed = Convert.ToBoolean(allChannelRows[0]["Signed"],
                        System.Globalization.CultureInfo.InvariantCulture);
                    var isfloat = Convert.ToBoolean(allChannelRows[0]["IsFloat"],
                        System.Globalization.CultureInfo.InvariantCulture);

                    // Starting from the opposite extremes means the first decoded sample sets both
                    // bounds; length is at least 1 here because a zero count returned earlier.
                    var minimo = double.MaxValue;
                    var massimo = double.MinValue;
                    var position = 0;

                    // First pass: ring slots index..length-1 fill positions 0..length-index-1;
                    // with length 5 and index 2, slots 2, 3, 4 become positions 0, 1, 2.
                    for (var k = index; k < length; k++)
                    {
                        var xbase = position * delta;
                        temp.Buffers[jjj].TimeStamps[position] = position * delta;

                        // The offset is record k's block plus this channel's slot; with 3
                        // channels, k = 2 and jjj = 1 it is 2 * 12 + 1 * 4 = 28. Size bytes are
                        // read from the start of that slot.
                        var y = CalculateData2(data, (int) Size, k * msBlockSize + jjj * 4, islsbmsb, signed, isfloat,
                            scalaconv);

                        temp.Buffers[jjj].Values[position] = y;
                        CalibraDato(xbase, y, jjj, position, ref minimo, ref massimo);
                        position++;
                    }

                    // Second pass: slots 0..index-1 continue after the first pass; in the same
                    // example slots 0 and 1 become positions 3 and 4.
                    position = length - index;
                    for (var k = 0; k < index; k++)
                    {
                        var xbase = position * delta;
                        temp.Buffers[jjj].TimeStamps[position] = position * delta;
                        var y = CalculateData2(data, (int) Size, k * msBlockSize + jjj * 4, islsbmsb, signed, isfloat,
                            scalaconv);

                        temp.Buffers[jjj].Values[position] = y;
                        CalibraDato(xbase, y, jjj, position, ref minimo, ref massimo);
                        position++;
                    }

                    temp.Buffers[jjj].MinimumValue = minimo;
                    temp.Buffers[jjj].MaximumValue = massimo;
                }
            }

            // Duration spans first to last sample, so 1000 samples at delta 0.001 give 0.999.
            var _duration = (length - 1) * delta;
            temp.SampleRate = delta1;
            temp.Duration = _duration;
            // At 50 records the oldest record and the first grid row are dropped together, keeping
            // the indices aligned; recordCount keeps growing, so the Index column continues past
            // 50.
            if (records.Count == 50)
            {
                records.RemoveAt(0);
                history.PrimaryGrid.Rows.RemoveAt(0);
            }

            records.Add(temp);
            if (((BaseItem) labelCounter).Visible == false)
                ((BaseItem) labelCounter).Visible = true;
            if (((BaseItem) labelPeriod).Visible == false)
                ((BaseItem) labelPeriod).Visible = true;
            recordCount++;
            ((BaseItem) labelCounter).Text = " | " + recordCount;

            // The row's Index is the running recordCount, not the position in records.
            var newRow = history.PrimaryGrid.NewRow();
            newRow["Index"].Value = recordCount;
            newRow["DateAndTime"].Value = dNow.ToString("yyyy/MM/dd HH:mm:ss.fff");
            history.PrimaryGrid.Rows.Add(newRow);
            ((BaseItem) ExportItem).Enabled = history.PrimaryGrid.Rows.Count > 0;

            // The period label shows the time since the previous record (or since BeginCapture),
            // and the stopwatch is restarted for the next one.
            elapsedTimer.Stop();
            var z = elapsedTimer.ElapsedMilliseconds;
            ((BaseItem) labelPeriod).Text = " | " + (z / 1000.0).ToString("0.000") + "s";
            elapsedTimer.Reset();
            elapsedTimer.Start();
        }

        /// <summary>
        /// Loads one record into the chart, channel by channel, between SuperPreSeriesChange and
        /// SuperPostSeriesChange. It keeps the current view and cursors when the X range is
        /// unchanged, and resets the view otherwise.
        /// </summary>
        private void recuperaDaLista(AcquisitionRecord source)
        {
            // The X limits and both cursor positions are captured before the series change so they
            // can be compared and restored afterwards.
            double xMinimum = 0;
            double xMaximum = 0;
            chart.GeSideCalculatedXLimits(ZentaRio.ProjectLibrary.SIDE.Sinistro, ref xMinimum, ref xMaximum);

            var cx1 = chart.GetCursorOnViewX(0);
            var cx2 = chart.GetCursorOnViewX(1);
            chart.SuperPreSeriesChange(true);
            for (var jjj = 0; jjj < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count; jjj++)
            {
                var chf = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[jjj];
                string guid;
                // If the name has no GUID entry, guid stays null and is still passed to the chart
                // calls below.
                ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary.TryGetValue(chf, out guid);

                var temp = new SeriesPoint[source.ColumnCount];
                var limits_for_memory_channel_x = new double[source.ColumnCount];
                var limits_for_memory_channel_y = new double[source.ColumnCount];
                // The same time and value arrays fill both the SeriesPoint array and the
                // memory-channel arrays.
                for (var xxx = 0; xxx < source.ColumnCount; xxx++)
                {
                    temp[xxx].X = source.Buffers[jjj].TimeStamps[xxx];
                    limits_for_memory_channel_x[xxx] = source.Buffers[jjj].TimeStamps[xxx];

                    temp[xxx].Y = source.Buffers[jjj].Values[xxx];
                    limits_for_memory_channel_y[xxx] = source.Buffers[jjj].Values[xxx];
                }

                chart.SeriesData.SetMinimumValue(guid, source.Buffers[jjj].MinimumValue);
                chart.SeriesData.SetMaximumValue(guid, source.Buffers[jjj].MaximumValue);

                chart.SeriesData.SetAverageSamplingRate(guid,
                    source.SampleRate);
                chart.SeriesData.SetMinimumSamplingRate(guid,
                    source.SampleRate);
                chart.SeriesData.SetMaximumSamplingRate(guid,
                    source.SampleRate);

                chart.SetSeriesPointToMemoryChannel(guid,
                    limits_for_memory_channel_x,
                    limits_for_memory_channel_y);
                chart.SetSeriesPoint2(guid, temp);
                bool guid_auto_min_max;
                // A channel missing from autoMinMaxByChannel reads as false, so auto min/max is
                // not applied to it.
                autoMinMaxByChannel.TryGetValue(chf, out guid_auto_min_max);
                if (guid_auto_min_max)
                {
                    chart.AutoMinMaxGuids(guid, true);
                }
            }

            chart.RicalcoloLimitiX(ZentaRio.ProjectLibrary.SIDE.Sinistro);

            // Duration[0] is set to the record's duration before the limits are queried, and the
            // queried limits overwrite both locals.
            double calculated_xMinimum = 0;
            double calculated_xMaximum = source.Duration;
            chart.Duration[0] = calculated_xMaximum;
            chart.GeSideCalculatedXLimits(ZentaRio.ProjectLibrary.SIDE.Sinistro, ref calculated_xMinimum,
                ref calculated_xMaximum);

            // Limits within 1e-6 of the previous ones count as unchanged; only a real change
            // resets the full view and centres the cursors.
            if (!(MathModule.uguaglianzaTollerante(calculated_xMinimum, xMinimum, 1.0E-6)
                  && MathModule.uguaglianzaTollerante(calculated_xMaximum, xMaximum, 1.0E-6)))
            {
                chart.ResetFullView(false);
                chart.RecalcActiveChannelCount();
                chart.UpdateSeriesDataGrid(false);
                chart.RisistemazioneAssiY();
                chart.RicalcoloLimitiX(ZentaRio.ProjectLibrary.SIDE.Sinistro);
                chart.RisistemazioneCursoriAlCentroDellAsseX(ZentaRio.ProjectLibrary.SIDE.Sinistro);
            }
            else
            {
                // Same range: the cursors are put back at the positions saved before the update.
                chart.RecalcActiveChannelCount();
                chart.UpdateSeriesDataGrid(false);
                chart.RisistemazioneAssiY();
                chart.AdjustCursorPositionOnActuallyUsedX(0, cx1, true);
                chart.AdjustCursorPositionOnActuallyUsedX(1, cx2, true);
            }

            chart.FixYAxesPositionMainChart_WithoutMainChartUpdate();

            chart.SuperPostSeriesChange();
            chart.RegenChartSeriesAndAxesVisibility_WithChartUpdate();

            UpdateChartStatusItems();
        }

        /// <summary>
        /// Turns the Size bytes at offset into an engineering value. Float data goes through the
        /// single-precision path; 1-, 2- and 4-byte integers are read unsigned and handed to
        /// ScaleConverter with the signed flag. Any other integer size returns 0.0.
        /// </summary>
        private double CalculateData2(byte[] datatoelab, int datalength, int offset, bool isMsbLsb, bool signed,
            bool isfloat, ScaleConverter scalaconv)
        {
            var res = 0.0;
            var bufferw = new byte[datalength];
            Array.Copy(datatoelab, offset, bufferw, 0, datalength);
            // The device flag decides whether the copied bytes are reversed before BitConverter
            // reads them.
            if (!isMsbLsb)
                Array.Reverse(bufferw);

            // The float path returns early, so the integer size checks below do not apply to it.
            if (isfloat == true)
            {
                res = scalaconv.IngOrigToScaledIng_X_Single(BitConverter.ToSingle(bufferw, 0));
                return res;
            }

            if (datalength == 1)
            {
                var x = bufferw[0];
                res = scalaconv.Bintoing_X(x, 1, signed);
            }
            else if (datalength == 2)
            {
                var x = BitConverter.ToUInt16(bufferw, 0);
                res = scalaconv.Bintoing_X(x, 2, signed);
            }
            else if (datalength == 4)
            {
                var x = BitConverter.ToUInt32(bufferw, 0);
                res = scalaconv.Bintoing_X(x, 4, signed);
            }

            return res;
        }

        /// <summary>
        /// Widens the running minimum and maximum with the converted value; only convertito and the
        /// two ref bounds are read.
        /// </summary>
        private void CalibraDato(double originale, double convertito, int iteration, int index,
            ref double minimo, ref double massimo)
        {
            if (convertito < minimo)
                minimo = convertito;
            if (convertito > massimo)
                massimo = convertito;
        }

        private void recuperaToolStripMenuItem_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// DeviceList is disabled during a capture (see BeginCapture), so device selection is
        /// blocked while a run is active.
        /// </summary>
        private void ChannelFilter_Click(object sender, EventArgs e)
        {
            if (DeviceList.Enabled == false)
                return;
            HandleDeviceSelection();
        }

        private void About_Click(object sender, EventArgs e)
        {
            var assembly = GetType().Assembly;
            ProjectLibrary.AboutCode(this, assembly);
        }

        /// <summary>
        /// Shows the history record for the selected row in the chart. It falls back to the active
        /// cell's row when there is no active row, and does nothing while the timer runs.
        /// </summary>
        private void AcquisitionsGrid_ActiveRowChanged(object sender, GridEventArgs e)
        {
            if (reloadOperationTimer.Enabled == true)
                return;

            int source_index = -1;
            if (history.PrimaryGrid.ActiveRow != null)
                source_index = history.PrimaryGrid.ActiveRow.Index;
            else if (history.PrimaryGrid.ActiveCell != null)
                source_index = history.PrimaryGrid.ActiveCell.RowIndex;

            // Both bounds are checked because a grid row may exist without a matching record.
            if (source_index > -1 && source_index < history.PrimaryGrid.Rows.Count)
            {
                if (source_index < records.Count)
                {
                    try
                    {
                        var source = records[source_index];
                        recuperaDaLista(source);
                    }
                    catch (Exception ex)
                    {
                        // SuperPostSeriesChange is called here so that a failure inside
                        // recuperaDaLista does not leave its pre-change bracket open.
                        chart.SuperPostSeriesChange();
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    }
                }
            }
        }

        private void ExportWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            var argument = (AcquisitionRecord) e.Argument;
        }

        private void NoOperation_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Resets the run counter and sets repeat mode before sending the configuration. The Start
        /// button stays disabled while the timer is enabled.
        /// </summary>
        private void Start_Click(object sender, EventArgs e)
        {
            runCount = 0;
            isRepeatMode = true;
            SendConfigurationToDevice();
            ((BaseItem) StartStopButton).Enabled = !reloadOperationTimer.Enabled;
        }

        /// <summary>
        /// Exports what the chart currently shows to a temporary MDF file, named from the selected
        /// row's time, and opens that file in the external charting tool.
        /// </summary>
        private void OpenSelectedAcquisition()
        {
            if (reloadOperationTimer.Enabled == true)
                return;
            int source_index = -1;
            if (history.PrimaryGrid.ActiveRow != null)
                source_index = history.PrimaryGrid.ActiveRow.Index;
            else if (history.PrimaryGrid.ActiveCell != null)
                source_index = history.PrimaryGrid.ActiveCell.RowIndex;

            if (source_index > -1 && source_index < history.PrimaryGrid.Rows.Count)
            {
                if (source_index < records.Count)
                {
                    try
                    {
                        var tempvalue =
                            (string) ((GridRow) history.PrimaryGrid.Rows[source_index]).Cells[DateAndTime].Value;

                        // The separators of the "yyyy/MM/dd HH:mm:ss.fff" text become underscores,
                        // giving a name like yyyy_MM_dd HH_mm_ss_fff.MDF; the space is kept.
                        tempvalue = tempvalue.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF";

                        var tempFilePath = Path.Combine(Path.GetTempPath(), tempvalue);
                        // The export writes the chart contents, so this matches the selected row
                        // only after ActiveRowChanged has loaded that record.
                        chart.ExportToMDFFile(tempFilePath, true);
                        apriFileConChartingTool(tempFilePath);
                    }
                    catch (Exception ex)
                    {
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                    }
                }
            }
        }

        private void AcquisitionsGrid_CellDoubleClick(object sender, GridCellDoubleClickEventArgs e)
        {
            OpenSelectedAcquisition();
        }

        private void AcquisitionsGrid_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
                OpenSelectedAcquisition();
        }

        /// <summary>
        /// Starts the charting tool from the installation's Bin directory with the file path as its
        /// argument; if the executable is absent, nothing happens.
        /// </summary>
        private void apriFileConChartingTool(string path)
        {
            var fileoscill = "WelneRex.exe";
            var fileoscillpath = Path.Combine(EvneZa.GET_Directory_Installation_ECT("Bin"), fileoscill);
            if (File.Exists(fileoscillpath) == true)
                ProcessAndWindowModule.ExecProcess(fileoscillpath, path, false);
        }
    }
}
