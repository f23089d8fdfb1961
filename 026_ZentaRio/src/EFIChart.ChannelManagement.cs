/*
 * Keeps the chart's channel set in step with its shared per-key store, SeriesData. It checks
 * whether main-side channels share time stamps and resamples slower ones onto the fastest
 * channel's grid. It applies a series-manager dialog's removals, additions and property edits,
 * switches compact views of the channel grid, and builds and merges XML channel-layout templates.
 * Methods that change chart series bracket the work with SuperPreSeriesChange and
 * SuperPostSeriesChange, then recount channels, refresh the grid and recompute axes and cursors.
 * Loops walk a copy of SeriesData's dictionary, so series can be removed or replaced while
 * iterating.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using CalneZa;
using ElneTix;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Views.ViewXY;

namespace ZentaRio
{
    public partial class EFIChart : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Returns true when every managed, visible Main channel's first and last few X values also
        /// occur, within the time tolerance, in the X values of the fastest such channel. It
        /// returns false when no channel has a positive maximum sampling rate or the reference has
        /// no points. Only the ends of each channel are probed, not every sample.
        /// </summary>
        public bool SamplignTimesAreAlignedCode()
        {
            // Iterating the copy's keys keeps the loops valid even if SeriesData changes during
            // the calls below.
            var Keys = SeriesData.GetACopyOfPrivateDictionary();
            double MaximumSamplingRate = 0;
            string RefFactoryName = "";
            foreach (var Key in Keys.Keys)
            {
                if (SeriesData.GetManaged(Key))
                {
                    if (SeriesData.GetSeriesVisible(Key))
                    {
                        if (SeriesData.GetSide(Key) == CommonEnums.SIDE.Main)
                        {
                            double mfr = SeriesData.GetMaximumSamplingRate(Key);
                            // The comparison is strict, so on equal rates the first key in
                            // dictionary order stays the reference. Channels whose rates are all
                            // zero or negative leave MaximumSamplingRate at 0 and trigger the
                            // false return below.
                            if (mfr > MaximumSamplingRate)
                            {
                                MaximumSamplingRate = mfr;
                                RefFactoryName = Key;
                            }
                        }
                    }
                }
            }
            if (MaximumSamplingRate == 0d)
            {
                return false;
            }
            double[] V_RefXValues = GetXValuesFromGUID(mainChart, RefFactoryName);
            // The emptiness test reads the count from SeriesData rather than from
            // V_RefXValues.Length.
            if (SeriesData.GetXValuesCount(RefFactoryName) == 0)
            {
                return false;
            }
            foreach (var Key in Keys.Keys)
            {
                if (SeriesData.GetManaged(Key))
                {
                    if (SeriesData.GetSeriesVisible(Key))
                    {
                        if (SeriesData.GetSide(Key) == CommonEnums.SIDE.Main)
                        {
                            // The reference channel is skipped because it trivially matches
                            // itself.
                            if (!(Key == RefFactoryName))
                            {
                                string FactoryName = SeriesData.GetChannelFactoryName(Key);
                                double[] V_XValues = GetXValuesFromGUID(mainChart, Key);
                                // Up to three values are probed from each end. A channel with
                                // fewer points probes them all, and an empty channel passes both
                                // checks without being examined.
                                int cont = 3;
                                if (cont > V_XValues.Length)
                                {
                                    cont = V_XValues.Length;
                                }
                                // I primi cont valori del canale sotto esame esistano nell'array di riferimento
                                for (int i = 0; i < cont; i++)
                                {
                                    bool Finded = false;
                                    // The forward search visits reference indices 0 through 1000.
                                    // A value with no match by then makes the whole check fail,
                                    // even if a match lies further on.
                                    for (int j = 0; j < V_RefXValues.Length; j++)
                                    {
                                        if (CalneZa.MathModule.uguaglianzaTollerante(V_XValues[i], V_RefXValues[j], TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                                        {
                                            Finded = true;
                                            break;
                                        }
                                        if (j == 1000)
                                        {
                                            // Errore nel metodo di ricerca
                                            return false;
                                        }
                                    }
                                    if (!Finded)
                                    {
                                        return false;
                                    }
                                }
                                // Gli ultimi cont valori del canale sotto esame esistano nell'array di riferimento
                                int Start = V_XValues.Length - 3;
                                // Clamping to 0 handles channels shorter than three points. For a
                                // 2-point channel the backward loop checks indices 1 and 0, the
                                // same values the forward loop checked.
                                if (Start < 0)
                                {
                                    Start = 0;
                                }
                                for (int i = V_XValues.Length - 1; i >= Start; i--)
                                {
                                    bool Finded = false;
                                    // The backward search mirrors the forward one. It starts at
                                    // the reference's last point and gives up about a thousand
                                    // points from the end, so a channel ending early in a long
                                    // reference fails here.
                                    for (int j = (V_RefXValues.Length - 1); j >= 0; j -= 1)
                                    {
                                        if (CalneZa.MathModule.uguaglianzaTollerante(V_XValues[i], V_RefXValues[j], TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                                        {
                                            Finded = true;
                                            break;
                                        }
                                        if (j == V_RefXValues.Length - 1000)
                                        {
                                            // Errore nel metodo di ricerca
                                            return false;
                                        }
                                    }
                                    if (!Finded)
                                    {
                                        return false;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // Reached only when every probed value of every other channel found a match.
            return true;
        }

        /// <summary>
        /// Resamples every managed, visible Main channel that is slower than the fastest one onto
        /// that channel's timestamps by linear interpolation. It returns false without resampling
        /// when no reference exists. SuperPreSeriesChange has already run at that point, so its
        /// matching SuperPostSeriesChange runs before returning.
        /// </summary>
        public bool ConvertToMaximumFrequency()
        {
            // Opens the series-change bracket. Every return path below calls SuperPostSeriesChange
            // to close it.
            SuperPreSeriesChange(false);

            var Keys = SeriesData.GetACopyOfPrivateDictionary();
            double MaximumSamplingRate = 0;
            string RefFactoryName = "";
            foreach (var Key in Keys.Keys)
            {
                if (SeriesData.GetManaged(Key))
                {
                    if (SeriesData.GetSeriesVisible(Key))
                    {
                        if (SeriesData.GetSide(Key) == CommonEnums.SIDE.Main)
                        {
                            double mfr = SeriesData.GetMaximumSamplingRate(Key);
                            if (mfr > MaximumSamplingRate)
                            {
                                MaximumSamplingRate = mfr;
                                RefFactoryName = Key;
                            }
                        }
                    }
                }
            }
            // Same reference choice as in SamplignTimesAreAlignedCode: the first managed, visible
            // Main channel with the highest positive maximum sampling rate.
            if (MaximumSamplingRate == 0)
            {
                SuperPostSeriesChange();
                return false;
            }
            double[] V_RefXValues = GetXValuesFromGUID(mainChart, RefFactoryName);
            int NpointsRefValues = V_RefXValues.Length;
            // With an empty reference there is no target grid, so the bracket is closed and false
            // is returned before any line type is touched.
            if (NpointsRefValues == 0)
            {
                SuperPostSeriesChange();
                return false;
            }
            foreach (var Key in Keys.Keys)
            {
                // Runs over every key, including unmanaged, hidden and Compared ones. It maps line
                // types 1–3 to 0 and 5–7 to 4 through ApplySeriesLineType. Other values are left
                // as they are.
                switch (SeriesData.GetLineType(Key))
                {
                    case 1:
                    case 2:
                    case 3:
                        int LineType1 = SeriesData.GetLineType(Key);
                        ApplySeriesLineType(Key, LineType1, 0);

                        break;
                    case 5:
                    case 6:
                    case 7:
                        int LineType2 = SeriesData.GetLineType(Key);
                        ApplySeriesLineType(Key, LineType2, 4);
                        break;
                }
            }

            // Cleared by any per-channel exception. The loop still continues with the remaining
            // channels.
            bool allResampled = true;
            foreach (var Key in Keys.Keys)
            {
                try
                {
                    if (SeriesData.GetManaged(Key))
                    {
                        if (SeriesData.GetSeriesVisible(Key))
                        {
                            if (SeriesData.GetSide(Key) == CommonEnums.SIDE.Main)
                            {
                                double CustomMaximumSamplingRate = SeriesData.GetMaximumSamplingRate(Key);
                                // Channels whose maximum rate is within the time tolerance of the
                                // reference's are left untouched. This includes any channel
                                // already resampled by an earlier call, since its rates are set to
                                // the reference rate below.
                                if (Math.Abs(MaximumSamplingRate - CustomMaximumSamplingRate) > TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                                {
                                    // The number of reference samples per channel sample, rounded
                                    // to an integer. Example: reference 100, channel 25 gives 4. A
                                    // channel at 80 against 100 rounds to 1, so no points are
                                    // interpolated and its samples are copied one per slot.
                                    int Mul_C_to_R = (int)Math.Round(MaximumSamplingRate / CustomMaximumSamplingRate);
                                    double[] V_CustomXValues = GetXValuesFromGUID(mainChart, Key);
                                    double[] V_CustomYValues = GetYValuesFromGUID(mainChart, Key);
                                    // The output has exactly as many points as the reference, so
                                    // it can be paired with V_RefXValues.
                                    double[] V_RipYValues = new double[NpointsRefValues];
                                    for (int l = 0; l < V_RipYValues.Length; l++)
                                    {
                                        V_RipYValues[l] = V_CustomXValues[0];
                                    }
                                    // d is the last written output index. Samples are placed by
                                    // position, not by matching X values: channel sample i starts
                                    // at slot i × Mul_C_to_R.
                                    int d = -1;
                                    for (int i = 0; i <= (V_CustomXValues.Length - 1) - 1; i++)
                                    {
                                        d += 1;
                                        if (d > (NpointsRefValues - 1))
                                        {
                                            break;
                                        }
                                        V_RipYValues[d] = V_CustomYValues[i];
                                        // Linear step between consecutive channel samples.
                                        // Example: Mul_C_to_R 4, values 10 and 18 give delta 2.
                                        // The slots become 10, 12, 14, 16, and the next iteration
                                        // writes 18.
                                        double delta = (V_CustomYValues[i + 1] - V_CustomYValues[i]) / Mul_C_to_R;
                                        for (int j = 1; j <= Mul_C_to_R - 1; j++)
                                        {
                                            d += 1;
                                            if (d > (NpointsRefValues - 1))
                                            {
                                                break;
                                            }
                                            // Both the outer and inner loops stop once d passes
                                            // the reference length, so a channel longer than the
                                            // reference is truncated.
                                            V_RipYValues[d] = V_CustomYValues[i] + delta * j;
                                        }
                                    }
                                    // The final channel sample was never written by the loop
                                    // above. Every remaining slot is filled with it. Example: 3
                                    // samples, Mul_C_to_R 4, 12 reference points: slots 0–7 come
                                    // from the loop, and slots 8–11 all get the third sample.
                                    d += 1;
                                    for (int i = d; i <= NpointsRefValues - 1; i++)
                                    {
                                        V_RipYValues[i] = V_CustomYValues[V_CustomYValues.Length - 1];
                                    }
                                    // The filtered copy is set first, then the series is cleared
                                    // and refilled with the reference X values and the
                                    // interpolated Y values.
                                    SetFilteredSeriesPoints(Key, V_RipYValues, V_RefXValues, 0d, SeriesData.GetSide(Key));
                                    ClearSeriesData(Key);
                                    AddSeriesPoints(Key, V_RefXValues, V_RipYValues);
                                    // Setting all three rates to the reference makes later
                                    // comparisons treat the channel as already at the maximum
                                    // frequency.
                                    SeriesData.SetAverageSamplingRate(Key, MaximumSamplingRate);
                                    SeriesData.SetMinimumSamplingRate(Key, MaximumSamplingRate);
                                    SeriesData.SetMaximumSamplingRate(Key, MaximumSamplingRate);
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // An exception, for example an index error from a channel with no points, is
                    // only logged. That channel keeps its old data and the method reports false.
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    allResampled = false;
                }
            }

            // The point counts changed, so channel counts, grid rows, Y axes, X limits, cursors
            // and Y-axis positions are recomputed before the bracket is closed and visibility is
            // regenerated.
            RecalcActiveChannelCount();
            UpdateSeriesDataGrid(true);
            RisistemazioneAssiY();
            RicalcoloLimitiX(CommonEnums.SIDE.Main);
            RisistemazioneCursoriAlCentroDellAsseX(CommonEnums.SIDE.Main);
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            SuperPostSeriesChange();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            // Empties the cached cursor readings, which referred to the old sample positions.
            System.Array.Resize<double>(ref cursorValues, 0);
            return allResampled;
        }

        /// <summary>
        /// Runs the concatenated pattern Pattern1 + Pattern2 case-insensitively over
        /// testoDaCercare. With Substitute false, each match has the Pattern2 text removed and is
        /// trimmed. With Substitute true, the trimmed whole match is kept. ValoriTrovati is
        /// replaced only when at least one match exists. With no match, or any exception such as an
        /// invalid pattern, the caller's array is left unchanged.
        /// </summary>
        private void MatchRegexValues(string Pattern1, string Pattern2, string testoDaCercare, ref string[] ValoriTrovati, bool Substitute)
        {
            try
            {
                Regex re1 = new Regex(Pattern1 + Pattern2, RegexOptions.IgnoreCase);
                List<string> ValoriTrovatiList = new List<string>();
                foreach (Match m in re1.Matches(testoDaCercare))
                {
                    if (!Substitute)
                    {
                        // Pattern2 is used again on its own as the regex to strip. Example:
                        // Pattern1 "gain", Pattern2 ":" on "Gain: 5" matches "Gain:" and yields
                        // "Gain".
                        ValoriTrovatiList.Add(ReplaceControlChars(Pattern2, "", m.Value).Trim());
                    }
                    else
                    {
                        ValoriTrovatiList.Add(m.Value.Trim());
                    }
                }
                if (ValoriTrovatiList.Count > 0)
                {
                    ValoriTrovati = ValoriTrovatiList.ToArray();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Replaces every case-insensitive match of StringaDiRicerca in StringaOriginale. An
        /// invalid pattern makes the Regex constructor throw.
        /// </summary>
        private string ReplaceControlChars(string StringaDiRicerca, string StringaSostituzione, string StringaOriginale)
        {
            Regex re1 = new Regex(StringaDiRicerca, RegexOptions.IgnoreCase);
            return re1.Replace(StringaOriginale, StringaSostituzione);
        }

        /// <summary>
        /// Any changed layout is saved before the dialog opens. The dialog gets both log parts, the
        /// shared SeriesData and the current channel counts.
        /// </summary>
        public void ManageFileChannels()
        {
            SaveAllLayoutIfChanged();
            SeriesManager oSeriesManager = new SeriesManager(mainLogPart, comparedLogPart, SeriesData, ChartCount, MainLogFilePartActiveChanellCount, MainLogFilePartChanellCount, ComparedLogFilePartActiveChanellCount, ComparedLogFilePartChanellCount, "");
            oSeriesManager.AcceptedChangesEvent += OnAcceptedChanges;
            oSeriesManager.DiscardedChangesEvent += OnDiscardedChanges;
            // ShowDialog blocks until the dialog closes. The accept and discard handlers attached
            // above are the only path by which its edits reach this chart.
            oSeriesManager.ShowDialog(this);
            oSeriesManager.Dispose();
            // Raised after every dialog session, whether changes were accepted or discarded.
            RaiseSeriesChanged();
        }

        /// <summary>
        /// Rebuilds the chart to match the dialog's edited series list. Keys missing from the list
        /// are removed, keys new to it are added from a formula or from the original log data, and
        /// shared properties of the remaining keys are copied over. It then refreshes the chart,
        /// reloads the catalogued layout files and re-enables the control.
        /// </summary>
        private void OnAcceptedChanges(object sender, EventArgs e)
        {
            SeriesManager oSeriesManager = (SeriesManager)sender;
            // Opens the series-change bracket, which SuperPostSeriesChange closes near the end.
            SuperPreSeriesChange(false);
            bool ResetCicle = false;
            // Elimino le serie eliminate
            do
            {
                // After each removal the scan restarts on a fresh copy of SeriesData. The loop
                // ends only when a full pass finds every key in the edited list, so n removals
                // cost n + 1 passes.
                ResetCicle = false;
                foreach (string Key in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (!oSeriesManager.GetModifiedSeriesDataList().Keys.Contains(Key))
                    {
                        ClearSeriesGroup(CommonEnums.SIDE.Both, Key);
                        ResetCicle = true;
                        break;
                    }
                }
            }
            while (ResetCicle);
            // Aggiungo le nuove serie
            foreach (string Key in oSeriesManager.GetModifiedSeriesDataList().Keys)
            {
                // Only keys that SeriesData does not yet hold are added. A non-empty formula marks
                // a computed series, and an empty one marks a channel from a log file.
                if (!SeriesData.KeyExists(Key))
                {
                    string Formula = oSeriesManager.GetModifiedSeriesDataList()[Key].formula;
                    if (Formula != "")
                    {
                        double[] V_CustomXValues = new double[0];
                        double[] V_CustomYValues = new double[0];
                        double FullMinimumOfview = double.MaxValue;
                        double FullMaximumOfview = double.MinValue;
                        double Min_ = double.MaxValue;
                        double Max_ = double.MinValue;
                        // The formula produces the X/Y arrays and their range. Min_ and Max_ start
                        // at the opposite extremes so the evaluation can narrow them. On success
                        // the range becomes both the axis limits and the value limits.
                        if (TryEvaluateFormulaSeries(Formula, ref V_CustomXValues, ref FullMinimumOfview, ref FullMaximumOfview, ref V_CustomYValues, ref Min_, ref Max_))
                        {
                            if (AddSeriesToCharts(oSeriesManager.GetModifiedSeriesDataList()[Key].Side, Key, V_CustomXValues, V_CustomYValues, 0.0d, oSeriesManager.GetModifiedSeriesDataList()[Key], oSeriesManager.GetModifiedSeriesDataList()[Key].ChannelFactoryName, oSeriesManager.GetModifiedSeriesDataList()[Key].Unit, Min_, Max_, oSeriesManager.GetModifiedSeriesDataList()[Key].SeriesColor, oSeriesManager.GetModifiedSeriesDataList()[Key].LinePenWidth, oSeriesManager.GetModifiedSeriesDataList()[Key].Segment))
                            {
                                SeriesData.SetMinimum(Key, Min_);
                                SeriesData.SetMaximum(Key, Max_);
                                SeriesData.SetMinimumValue(Key, Min_);
                                SeriesData.SetMaximumValue(Key, Max_);
                            }
                            else
                            {
                                // Both failure paths show the same message 51 with no channel
                                // list. Processing then continues with the next key.
                                string[] m_Channels = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, m_Channels);
                            }
                        }
                        else
                        {
                            string[] m_Channels = null;
                            LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerForm, MsgBoxStyle.OkOnly, 51, m_Channels);
                        }
                    }
                    else
                    {
                        // OriginalPartIndex selects the channel within the log part of the edited
                        // series' side. Anything not Main reads from comparedLogPart.
                        int OriginalIndex = oSeriesManager.GetModifiedSeriesDataList()[Key].OriginalPartIndex;
                        double[] V_CustomXValues = new double[0];
                        double[] V_CustomYValues = new double[0];
                        if (oSeriesManager.GetModifiedSeriesDataList()[Key].Side == CommonEnums.SIDE.Main)
                        {
                            mainLogPart.CanaleTempi[OriginalIndex].GetArrayLength();
                            mainLogPart.CanaleTempi[OriginalIndex].GetValues(ref V_CustomXValues);
                            mainLogPart.CoordinatePuntiCanale[OriginalIndex].GetValues(ref V_CustomYValues);
                        }
                        else
                        {
                            comparedLogPart.CanaleTempi[OriginalIndex].GetArrayLength();
                            comparedLogPart.CanaleTempi[OriginalIndex].GetValues(ref V_CustomXValues);
                            comparedLogPart.CoordinatePuntiCanale[OriginalIndex].GetValues(ref V_CustomYValues);
                        }

                        if (!AddSeries(Key, V_CustomXValues, V_CustomYValues, 0d, oSeriesManager.GetModifiedSeriesDataList()[Key].OriginalPartIndex, oSeriesManager.GetModifiedSeriesDataList()[Key].Side, oSeriesManager.GetModifiedSeriesDataList()[Key].Segment, oSeriesManager.GetModifiedSeriesDataList()[Key].ChannelFactoryName, oSeriesManager.GetModifiedSeriesDataList()[Key].ChannelDisplayName, oSeriesManager.GetModifiedSeriesDataList()[Key].DeviceName, oSeriesManager.GetModifiedSeriesDataList()[Key].IDSymbol, oSeriesManager.GetModifiedSeriesDataList()[Key].Unit, oSeriesManager.GetModifiedSeriesDataList()[Key].Format, oSeriesManager.GetModifiedSeriesDataList()[Key].EFIID, oSeriesManager.GetModifiedSeriesDataList()[Key].Size, oSeriesManager.GetModifiedSeriesDataList()[Key].Gain1, oSeriesManager.GetModifiedSeriesDataList()[Key].Offset1, oSeriesManager.GetModifiedSeriesDataList()[Key].Gain2, oSeriesManager.GetModifiedSeriesDataList()[Key].Offset2, oSeriesManager.GetModifiedSeriesDataList()[Key].Gain3, oSeriesManager.GetModifiedSeriesDataList()[Key].Offset3, oSeriesManager.GetModifiedSeriesDataList()[Key].Signed, oSeriesManager.GetModifiedSeriesDataList()[Key].IsFloat, oSeriesManager.GetModifiedSeriesDataList()[Key].Minimum, oSeriesManager.GetModifiedSeriesDataList()[Key].Maximum, oSeriesManager.GetModifiedSeriesDataList()[Key].MinimumValue, oSeriesManager.GetModifiedSeriesDataList()[Key].MaximumValue, oSeriesManager.GetModifiedSeriesDataList()[Key].SamplingRateIsVariable, oSeriesManager.GetModifiedSeriesDataList()[Key].AverageSamplingRate, oSeriesManager.GetModifiedSeriesDataList()[Key].MinimumSamplingRate, oSeriesManager.GetModifiedSeriesDataList()[Key].MaximumSamplingRate, oSeriesManager.GetModifiedSeriesDataList()[Key].LinePenWidth, oSeriesManager.GetModifiedSeriesDataList()[Key].LineType, true, oSeriesManager.GetModifiedSeriesDataList()[Key].SeriesVisible, oSeriesManager.GetModifiedSeriesDataList()[Key].AxisVisible, oSeriesManager.GetModifiedSeriesDataList()[Key].SeriesColor))
                        {
                            // A failed AddSeries stops adding the remaining new series. The
                            // property update pass below still runs.
                            break;
                        }
                    }
                }
            }
            // Aggiorno le proprietà in comune delle serie rimaste
            foreach (string Key in oSeriesManager.GetModifiedSeriesDataList().Keys)
            {
                // Covers both series that were kept and series just added. Visibility, axis
                // visibility, unit and format are copied unconditionally.
                if (SeriesData.KeyExists(Key))
                {
                    SeriesData.SetSeriesVisible(Key, oSeriesManager.GetModifiedSeriesDataList()[Key].SeriesVisible);
                    SeriesData.SetAxisVisible(Key, oSeriesManager.GetModifiedSeriesDataList()[Key].AxisVisible);
                    SeriesData.SetUnit(Key, oSeriesManager.GetModifiedSeriesDataList()[Key].Unit);
                    SeriesData.SetFormat(Key, oSeriesManager.GetModifiedSeriesDataList()[Key].Format);
                    double minimum = oSeriesManager.GetModifiedSeriesDataList()[Key].Minimum;
                    if (SeriesData.GetMinimum(Key) != minimum)
                    {
                        // A changed minimum is applied only when the key has a grid row. Without
                        // one, SeriesData keeps its old minimum. The grid cell shows the value in
                        // the series format with invariant culture.
                        int rowIndex = GetDataGridRowIndexFromGUID(Key);
                        if (rowIndex >= 0)
                        {
                            ((DataGridView)seriesGrid).Rows[rowIndex].Cells["MinimumC"].Value = minimum.ToString(oSeriesManager.GetModifiedSeriesDataList()[Key].Format, CultureInfo.InvariantCulture);
                            SeriesData.SetMinimum(Key, minimum);
                            // The axis index found on mainChart is also used for overviewChart,
                            // which assumes both charts assign Y axes in the same order.
                            int Axisind = GetAssignedYAxisIndex(mainChart, Key);
                            mainChart.ViewXY.YAxes[Axisind].Minimum = minimum;
                            InvalidateSeriesData(mainChart, Key);
                            overviewChart.ViewXY.YAxes[Axisind].Minimum = minimum;
                            InvalidateSeriesData(overviewChart, Key);
                            // Riallineamento tra chart e grid
                            RealignChartAndGridRow(rowIndex, Key);
                        }
                    }
                    double maximum = oSeriesManager.GetModifiedSeriesDataList()[Key].Maximum;
                    // The maximum is handled the same way as the minimum above, including the rule
                    // that it is skipped when there is no grid row.
                    if (SeriesData.GetMaximum(Key) != maximum)
                    {
                        int rowIndex = GetDataGridRowIndexFromGUID(Key);
                        if (rowIndex >= 0)
                        {
                            ((DataGridView)seriesGrid).Rows[rowIndex].Cells["MaximumC"].Value = maximum.ToString(oSeriesManager.GetModifiedSeriesDataList()[Key].Format, CultureInfo.InvariantCulture);
                            SeriesData.SetMaximum(Key, maximum);
                            int Axisind = GetAssignedYAxisIndex(mainChart, Key);
                            mainChart.ViewXY.YAxes[Axisind].Maximum = maximum;
                            InvalidateSeriesData(mainChart, Key);
                            overviewChart.ViewXY.YAxes[Axisind].Maximum = maximum;
                            InvalidateSeriesData(overviewChart, Key);
                            // Riallineamento tra chart e grid
                            RealignChartAndGridRow(rowIndex, Key);
                        }
                    }
                    SeriesData.SetSegment(Key, oSeriesManager.GetModifiedSeriesDataList()[Key].Segment);
                    int linePenWidth = oSeriesManager.GetModifiedSeriesDataList()[Key].LinePenWidth;
                    if (SeriesData.GetThickness(Key) != linePenWidth)
                    {
                        SeriesData.SetThickness(Key, linePenWidth);
                        SetSeriesLineWidth(Key, linePenWidth);
                    }
                    int lineType = oSeriesManager.GetModifiedSeriesDataList()[Key].LineType;
                    // ApplySeriesLineType receives both the old and new type, so the current type
                    // is read before SeriesData changes.
                    if (SeriesData.GetLineType(Key) != lineType)
                    {
                        int OldLineType = SeriesData.GetLineType(Key);
                        ApplySeriesLineType(Key, OldLineType, lineType);
                    }
                    Color Color = oSeriesManager.GetModifiedSeriesDataList()[Key].SeriesColor;
                    if (SeriesData.GetColor(Key) != Color)
                    {
                        SeriesData.SetColor(Key, Color);
                        SetSeriesLineColor(Key, Color);
                    }
                }
            }
            // Refresh sequence after the edits. It differs from ConvertToMaximumFrequency in that
            // RisistemazioneAssiY is not called and SetSeriesSegment runs at the end.
            RecalcActiveChannelCount();
            UpdateSeriesDataGrid(true);
            RicalcoloLimitiX(CommonEnums.SIDE.Main);
            RisistemazioneCursoriAlCentroDellAsseX(CommonEnums.SIDE.Main);
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            SuperPostSeriesChange();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            SetSeriesSegment();
            // ========================== Ricarico gli ultimi file immessi
            int ind = 0;
            // Index 0 is skipped. Each later combo entry is paired by index with dataSources,
            // whose Label holds a layout file path. Only files that still exist are reloaded.
            for (ind = 1; ind <= TemplateComboBox.Items.Count - 1; ind++)
            {
                string sLayoutFileW = ((DataSetWrappers.DataSetSnapshot)this.dataSources[ind]).Label;
                if (File.Exists(sLayoutFileW))
                {
                    int indIn = ind;
                    LoadLayoutFile(false, sLayoutFileW, ref indIn, true);
                }
            }
            // ===========================
            RefreshLayoutControls();
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
            // Re-enables the control on the accept path, as OnDiscardedChanges does on the discard
            // path.
            this.Enabled = true;
        }

        /// <summary>
        /// Counts every series without a formula by side, whether or not it is managed or visible.
        /// Any side other than Main is counted as compared.
        /// </summary>
        public void RecalcActiveChannelCount()
        {
            MainLogFilePartActiveChanellCount = 0;
            ComparedLogFilePartActiveChanellCount = 0;
            var Keys = SeriesData.GetACopyOfPrivateDictionary();
            foreach (var Key in Keys.Keys)
            {
                if (SeriesData.GetFormula(Key) == "")
                {
                    if (SeriesData.GetSide(Key) == CommonEnums.SIDE.Main)
                    {
                        MainLogFilePartActiveChanellCount += 1;
                    }
                    else
                    {
                        ComparedLogFilePartActiveChanellCount += 1;
                    }
                }
            }
        }

        /// <summary>
        /// Nothing from the dialog is applied. Only the control is re-enabled.
        /// </summary>
        private void OnDiscardedChanges(object sender, EventArgs e)
        {
            this.Enabled = true;
        }

        /// <summary>
        /// Switches the channel grid to its compact list. The button caption becomes the translated
        /// "Expand" and turns orange while compacted. The choice is stored application-wide as the
        /// text form of true.
        /// </summary>
        public void CompattaCanali()
        {
            PrintButton.Text = LanguageAndUIStaticClass.Tr("Expand");
            PrintButton.BackColor = Color.Orange;
            ListaCanaliCompattata = true;
            // Row visibility is recomputed from ListaCanaliCompattata, so the flag must be set
            // first.
            ApplySeriesRowVisibility();
            var settings = SettingsStaticClass.ApplicationLevelSettingsObj;
            settings.SetGeneralSetting("CompactChannels_Enabled", new CalneZa.JalroTec(true.ToString()));
            // Aggiornamento del QuickGrid
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }

        /// <summary>
        /// Reverses CompattaCanali and restores the default button color. Cursor values are
        /// refreshed with -1 because rows hidden by compaction become visible again.
        /// </summary>
        public void EspandiCanali()
        {
            PrintButton.Text = LanguageAndUIStaticClass.Tr("Compact");
            PrintButton.BackColor = default(Color);
            ListaCanaliCompattata = false;
            ApplySeriesRowVisibility();
            RefreshCursorValues(-1);
            var settings = SettingsStaticClass.ApplicationLevelSettingsObj;
            settings.SetGeneralSetting("CompactChannels_Enabled", new CalneZa.JalroTec(false.ToString()));
            // Aggiornamento del QuickGrid
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }

        /// <summary>
        /// Same pattern as CompattaCanali, but for the details flag, compactButton and its own
        /// setting key. The quick grid is not refreshed here.
        /// </summary>
        public void CompattaDettagli()
        {
            compactButton.Text = LanguageAndUIStaticClass.Tr("ExpandDetails");
            compactButton.BackColor = Color.Orange;

            ListaDettagliCompattata = true;
            ApplySeriesRowVisibility();
            var settings = SettingsStaticClass.ApplicationLevelSettingsObj;
            settings.SetGeneralSetting("CompactChannelDetails_Enabled", new CalneZa.JalroTec(true.ToString()));
        }

        /// <summary>
        /// Reverses CompattaDettagli, storing false under the details setting key.
        /// </summary>
        public void EspandiDettagli()
        {
            compactButton.Text = LanguageAndUIStaticClass.Tr("CompactDetails");
            compactButton.BackColor = default(Color);

            ListaDettagliCompattata = false;
            ApplySeriesRowVisibility();
            var settings = SettingsStaticClass.ApplicationLevelSettingsObj;
            settings.SetGeneralSetting("CompactChannelDetails_Enabled", new CalneZa.JalroTec(false.ToString()));
        }

        /// <summary>
        /// Merges the layout in BufferDS into the XML file at Opath and updates dataSources at
        /// m_CurrentIndex. It returns true when anything was written or renamed, and false for an
        /// empty BufferDS or a failed write.
        /// </summary>
        private bool MergeTemplateFile(DataSet BufferDS, string Opath, int m_CurrentIndex)
        {
            // Flag is the return value, set by a rename, an added column, a changed cell or a new
            // row. NotNewChannels is true only when an existing file was read.
            Boolean Flag = false;
            Boolean NotNewChannels = false;
            if (BufferDS.Tables.Count == 0)
            {
                return false;
            }
            DataSet backup = new DataSet();
            // The extension is compared in upper case. On a match, "X" is appended to the path and
            // the catalog entry is saved with the new name before anything is written.
            if (System.IO.Path.GetExtension(Opath).ToUpper() == dataFileExtension)
            {
                Opath = Opath + "X";
                DataSetWrappers.DataSetSnapshot LayoutInUsoW = (DataSetWrappers.DataSetSnapshot)(this.dataSources[m_CurrentIndex]);
                LayoutInUsoW.Label = Opath;
                this.dataSources[m_CurrentIndex] = LayoutInUsoW;
                SaveLayoutCatalog();
                Flag = true;
            }
            // An existing file that fails to parse leaves NotNewChannels false, so the else branch
            // overwrites it with BufferDS.
            if (System.IO.File.Exists(Opath))
            {
                try
                {
                    backup.ReadXml(Opath);
                    NotNewChannels = true;
                }
                catch
                {
                }
            }

            if (NotNewChannels)
            {
                // Colonne aggiunte al file esistente
                List<string> addedColumns = new List<string>();
                // Columns present only in the buffer are added to the file's table with the same
                // type and default. Their names are kept so that rows lacking them can be matched
                // below.
                foreach (DataColumn col in BufferDS.Tables[0].Columns)
                {
                    if (!backup.Tables[0].Columns.Contains(col.ColumnName))
                    {
                        DataColumn nc = new DataColumn();
                        nc.ColumnName = col.ColumnName;
                        nc.DataType = col.DataType;
                        nc.DefaultValue = col.DefaultValue;
                        backup.Tables[0].Columns.Add(nc);
                        Flag = true;
                        addedColumns.Add(nc.ColumnName);
                    }
                }
                // Rows are matched on Name, DisplayName, DeviceName and IDSymbolBase64, not on
                // UniqueID. These four columns must hold strings in BufferDS, or the casts throw.
                foreach (DataRow row in BufferDS.Tables[0].Rows)
                {
                    string name = (string)row["Name"];
                    string displayName = (string)row["DisplayName"];
                    string deviceName = (string)row["DeviceName"];
                    string idSymbol = (string)row["IDSymbolBase64"];
                    bool newChannel = true;
                    for (int i = 0; i < backup.Tables[0].Rows.Count; i++)
                    {
                        DataRow row2 = backup.Tables[0].Rows[i];
                        // For a key column just added, the file rows have no value yet, so the
                        // buffer's own value is used and the comparison on that column succeeds.
                        string name2 = addedColumns.Contains("Name") ? name : row2["Name"].ToString();
                        string displayName2 = addedColumns.Contains("DisplayName") ? displayName : row2["DisplayName"].ToString();
                        string deviceName2 = addedColumns.Contains("DeviceName") ? deviceName : row2["DeviceName"].ToString();
                        string idSymbol2 = addedColumns.Contains("IDSymbolBase64") ? idSymbol : row2["IDSymbolBase64"].ToString();
                        if (name2 == name && displayName2 == displayName && deviceName2 == deviceName && idSymbol2 == idSymbol)
                        {
                            newChannel = false;
                        }
                        // Rows with the same name, display name and device are updated even when
                        // their symbols differ, and no new row is added for them.
                        if (name2 == name && displayName2 == displayName && deviceName2 == deviceName)
                        {
                            newChannel = false;
                            foreach (DataColumn col in BufferDS.Tables[0].Columns)
                            {
                                // Cells are compared by their string forms, and only columns the
                                // file already has are copied. Every matching file row is updated,
                                // not just the first.
                                if (backup.Tables[0].Columns.Contains(col.ColumnName) && row2[col.ColumnName].ToString() != row[col.ColumnName].ToString())
                                {
                                    row2[col.ColumnName] = row[col.ColumnName];
                                    Flag = true;
                                }
                            }
                            // Changes are committed on the row. This does not affect what WriteXml
                            // writes.
                            row2.AcceptChanges();
                        }
                    }
                    // nuovo canale
                    if (newChannel)
                    {
                        Flag = true;
                        // A new row takes values for columns that both tables share. Columns only
                        // the file has keep their defaults.
                        DataRow newRow = backup.Tables[0].NewRow();
                        foreach (DataColumn col in backup.Tables[0].Columns)
                        {
                            if (BufferDS.Tables[0].Columns.Contains(col.ColumnName))
                            {
                                newRow[col.ColumnName] = row[col.ColumnName];
                            }
                        }
                        backup.Tables[0].Rows.Add(newRow);
                    }
                }
                // Without any change the file is not rewritten and the snapshot is left as it was.
                // Writing the schema lets column types load back as they were.
                if (Flag)
                {
                    try
                    {
                        backup.WriteXml(Opath, XmlWriteMode.WriteSchema);
                        DataSetWrappers.DataSetSnapshot CurrentLayoutInUse1 = (DataSetWrappers.DataSetSnapshot)this.dataSources[m_CurrentIndex];
                        CurrentLayoutInUse1.SnapshotData = backup;
                        CurrentLayoutInUse1.Label = Opath;
                        this.dataSources[m_CurrentIndex] = CurrentLayoutInUse1;
                    }
                    catch
                    {
                        Flag = false;
                    }
                }
            }
            else
            {
                // Without a readable existing file, the whole buffer becomes the file. Flag is
                // true unless the write throws.
                Flag = true;
                try
                {
                    BufferDS.WriteXml(Opath, XmlWriteMode.WriteSchema);
                    DataSetWrappers.DataSetSnapshot CurrentLayoutInUse = (DataSetWrappers.DataSetSnapshot)this.dataSources[m_CurrentIndex];
                    CurrentLayoutInUse.SnapshotData = BufferDS;
                    CurrentLayoutInUse.Label = Opath;
                    this.dataSources[m_CurrentIndex] = CurrentLayoutInUse;
                }
                catch
                {
                    Flag = false;
                }
            }

            return Flag;
        }

        /// <summary>
        /// Fills BufferDS with two tables named "Channel" and "Version". Channel is added first, so
        /// it is Tables[0], which MergeTemplateFile relies on. Its Name, DisplayName, DeviceName
        /// and IDSymbolBase64 columns are the keys that MergeTemplateFile matches on.
        /// </summary>
        private void BuildLayoutTemplateDataSet(ref DataSet BufferDS)
        {
            BufferDS.DataSetName = "CTLayoutTemplate";

            DataTable dtc = new DataTable();
            dtc.TableName = "Channel";
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("UniqueID", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Name", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("DisplayName", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("DeviceName", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("IDSymbolBase64", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Enabled", 1));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("AxisIsVisible", 1));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Minimum", 7));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Maximum", 7));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Color", 4));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Format", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Thickness", 4));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("LineType", 4));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("SegmentIndex", 4));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Formula", 10));
            dtc.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Unit", 10));

            DataTable dtv = new DataTable();
            dtv.TableName = "Version";
            // The Version table has a single row holding the four parts of appVersion.
            dtv.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Major", 4));
            dtv.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Minor", 4));
            dtv.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Build", 4));
            dtv.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Revision", 4));
            dtv.Rows.Add(this.appVersion.Major, this.appVersion.Minor, this.appVersion.Build, this.appVersion.Revision);

            // Imposto i contenuti
            foreach (var Chiave in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                // Only managed Main-side series are written, so Compared channels never enter a
                // template.
                if (SeriesData.GetManaged(Chiave))
                {
                    if (SeriesData.GetSide(Chiave) == CommonEnums.SIDE.Main)
                    {
                        Color colore = SeriesData.GetColor(Chiave);
                        // Values must follow the column order above. UniqueID gets the series key
                        // and Name gets the channel factory name. The symbol is stored as Base64
                        // text and the color as an OLE color integer from ColorTranslator.ToOle.
                        dtc.Rows.Add(Chiave, SeriesData.GetChannelFactoryName(Chiave), SeriesData.GetChannelDisplayName(Chiave), SeriesData.GetDeviceName(Chiave), ProjectLibrary.ToBase64(SeriesData.GetIDSymbol(Chiave)), SeriesData.GetSeriesVisible(Chiave), SeriesData.GetAxisVisible(Chiave), SeriesData.GetMinimum(Chiave), SeriesData.GetMaximum(Chiave), ColorTranslator.ToOle(colore), SeriesData.GetFormat(Chiave), SeriesData.GetThickness(Chiave), SeriesData.GetLineType(Chiave), SeriesData.GetSegment(Chiave), SeriesData.GetFormula(Chiave), SeriesData.GetUnit(Chiave));
                    }
                }
            }
            BufferDS.Tables.Add(dtc);
            BufferDS.Tables.Add(dtv);
        }
    }
}
