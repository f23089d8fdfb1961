/*
 * Loads one part of a logged session onto the chart as either the main or the compared side, and
 * moves plotted time values onto a date axis. LoadPartData records the part and its session
 * details in per-side arrays, collects the channels to plot (the user can narrow them with a
 * TimeRangeSelector dialog), and works out one time offset that shifts every band, series and
 * event line of that side. The marker channel becomes highlight bands on both the main and
 * overview charts, other selected channels go through AddSeries, and trigger times become event
 * lines and labels. All chart changes sit between SuperPreSeriesChange and SuperPostSeriesChange.
 * OffsetTimeFromSecondsToDate and OffsetTimeFromSecondsToDateForAllParts turn second-based offsets
 * into axis values taken from the main part's start date.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Annotations;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.FillPatterns;
using Arction.WinForms.Charting.SeriesXY;
using Arction.WinForms.Charting.Views.ViewXY;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Data;
using DevComponents.DotNetBar.Menus;
using ElneTix;
using ZentaRio;
using CalneZa;
using ECTSCLibrary2;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ZentaRio
{
    public partial class EFIChart : UserControl
    {
        /// <summary>
        /// Returns true only when the try block below runs to its end; it returns false on a
        /// cancelled segment prompt, a cancelled range dialog, a part with no channel rows or a
        /// caught exception. For the compare side, a main part must have been loaded first, because
        /// mainLogPart.Duration is read and the main chart's bands are searched for an alignment
        /// point.
        /// </summary>
        public bool LoadPartData(Form ownerform, SessionClass Sessione_in, int SessionIndex_in, PartClass Parte_in, int PartIndex_in, CommonEnums.SIDE side, bool selectTimeRangeAndChannels)
        {
            // requestedSegment stays 1 for the main side; only the compare side asks the user for
            // it, and each plotted channel turns it into a zero-based segment index.
            int segmentIndex = 0;
            int requestedSegment = 1;
            this.currentLayoutLabel = "";
            // result is set to true only at the end of the try block, so every early exit and the
            // catch leave it false.
            bool result = false;
            if (side == CommonEnums.SIDE.MAIN)
            {
                this.mainLogPart = new PartClass(Parte_in.DataFileType);
                // From here on mainLogPart is Parte_in. OffsetTimeFromSecondsToDate reads the
                // start date from it, so it has to be set before any offset is converted.
                this.mainLogPart = Parte_in;
                double comparedDuration = 0.0;
                // The compared duration counts only while a compared part exists and two sides are
                // shown; otherwise 0.0 is passed to DateAxisAllowed.
                if ((this.comparedLogPart != null) && (this.GetSideCount() == 2))
                {
                    comparedDuration = this.comparedLogPart.Duration;
                }
                // The setting is stored as text, so it is compared with "True". When
                // DateAxisAllowed rejects the durations while the date axis is on, the setting is
                // switched off and OffsetTimeFromDateToSecondsForAllParts runs before anything new
                // is plotted, so the new part lands on a seconds-based axis.
                if (!this.DateAxisAllowed(this.mainLogPart.Duration, comparedDuration) && SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == true.ToString())
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new JalroTec(false.ToString()));
                    this.OffsetTimeFromDateToSecondsForAllParts();
                }
            }
            else
            {
                this.comparedLogPart = new PartClass(Parte_in.DataFileType);
                this.comparedLogPart = Parte_in;
                // This is the same check as on the main side, but with both durations. It reads
                // mainLogPart, which only an earlier MAIN load sets.
                if (!this.DateAxisAllowed(this.mainLogPart.Duration, this.comparedLogPart.Duration) && SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == true.ToString())
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("DateAxis", new JalroTec(false.ToString()));
                    this.OffsetTimeFromDateToSecondsForAllParts();
                }
                string message = "12345";
                bool validInput = false;
                // Loops until the input parses as a 16-bit integer from 1 to 5. For example, "7"
                // fails the range test, and "abc" throws in Convert.ToInt16, which is swallowed;
                // either way the box is shown again. Cancel returns false before
                // SuperPreSeriesChange, so no chart state is open, though comparedLogPart and the
                // date-axis setting may already have changed.
                while (!validInput)
                {
                    bool cancelwasclicked = false;
                    string[] textbox_helpMessages = null;
                    string inputText = LanguageAndUIStaticClass.Filtered_Gestione_InputBox(ownerform, 2, textbox_helpMessages, "1", message, ref cancelwasclicked, false);
                    if (cancelwasclicked)
                    {
                        return result;
                    }
                    try
                    {
                        requestedSegment = Convert.ToInt16(inputText);
                        validInput = (requestedSegment >= 1) && (requestedSegment <= 5);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            // Opens the series change that SuperPostSeriesChange closes on every later exit: the
            // range-dialog cancel, the normal end and the error path.
            this.SuperPreSeriesChange(false);
            // Removes what this side showed before, so reloading a side replaces its content
            // instead of adding a second copy.
            this.ClearSeriesGroup(side, "");
            int channelCount = Parte_in.Channels.Rows.Count;
            // With no channel rows the whole try block is skipped, but the common ending below
            // still runs and false is returned.
            if (channelCount > 0)
            {
                try
                {
                    // timeOffset is the single shift added to every band edge, series and event
                    // time of this side. It stays 0.0 unless the user accepts marker alignment or
                    // the date axis is on.
                    double timeOffset = 0.0;
                    double mainMarkerStart = 0.0;
                    bool mainMarkerFound = false;
                    double markerStart = 0.0;
                    bool markerActive = false;
                    // Literal slot 0 holds the main side's details and slot 1 the compare side's.
                    if (side == CommonEnums.SIDE.MAIN)
                    {
                        this.ChartName[0] = Sessione_in.FileName;
                        this.SessionIndex[0] = SessionIndex_in;
                        this.SessionHeader[0] = Sessione_in.intestazione;
                        this.PartIndex[0] = PartIndex_in;
                        this.PartDescription[0] = Sessione_in.descrizione;
                        this.PartStartDate[0] = Parte_in.DataInizioParte;
                        this.PartMDFInfoParte[0] = Parte_in.MDFInfoParte;
                        this.PartMDFInfoParteIsFilled[0] = Parte_in.MDFInfoParteIsFilled;
                    }
                    else
                    {
                        this.ChartName[1] = Sessione_in.FileName;
                        this.SessionIndex[1] = SessionIndex_in;
                        this.SessionHeader[1] = Sessione_in.intestazione;
                        this.PartIndex[1] = PartIndex_in;
                        this.PartDescription[1] = Sessione_in.descrizione;
                        this.PartStartDate[1] = Parte_in.DataInizioParte;
                        this.PartMDFInfoParte[1] = Parte_in.MDFInfoParte;
                        this.PartMDFInfoParteIsFilled[1] = Parte_in.MDFInfoParteIsFilled;
                        // Finds the first band on the main chart tagged MAIN; its start is where
                        // the compared log's first marker can be aligned. The Tag is cast to SIDE,
                        // which matches the tag this method gives every band it adds.
                        int lastBandIndex = this.mainChart.ViewXY.Bands.Count - 1;
                        int index = 0;
                        while (index <= lastBandIndex)
                        {
                            if (((CommonEnums.SIDE)this.mainChart.ViewXY.Bands[index].Tag) == CommonEnums.SIDE.MAIN)
                            {
                                mainMarkerStart = this.mainChart.ViewXY.Bands[index].ValueBegin;
                                mainMarkerFound = true;
                                break;
                            }
                            index++;
                        }
                    }
                    // list collects the row indices plotted by default: Managed channels other
                    // than MARKER@EFI. The marker channel is never in it, because markers are
                    // drawn as bands rather than series.
                    List<int> list = new List<int>();
                    if (side == CommonEnums.SIDE.MAIN)
                    {
                        this.MainLogFilePartActiveChanellCount = 0;
                        int lastMainIndex = channelCount - 1;
                        for (int i = 0; i <= lastMainIndex; i++)
                        {
                            if (Conversions.ToBoolean(Parte_in.Channels.Rows[i]["Managed"]) && (Operators.CompareString(Conversions.ToString(Parte_in.Channels.Rows[i]["Name"]), "MARKER@EFI", false) != 0))
                            {
                                this.MainLogFilePartChanellCount++;
                                list.Add(i);
                            }
                        }
                    }
                    else
                    {
                        this.ComparedLogFilePartActiveChanellCount = 0;
                        int lastComparedIndex = channelCount - 1;
                        for (int j = 0; j <= lastComparedIndex; j++)
                        {
                            if (Conversions.ToBoolean(Parte_in.Channels.Rows[j]["Managed"]) && (Operators.CompareString(Conversions.ToString(Parte_in.Channels.Rows[j]["Name"]), "MARKER@EFI", false) != 0))
                            {
                                this.ComparedLogFilePartChanellCount++;
                                list.Add(j);
                            }
                        }
                    }
                    // channelVisibility[side] means here that a time range was picked. When it is
                    // true, only marker samples between cursorXValues[side] and
                    // cursorYValues[side] are used. Resetting it stops an earlier load's range
                    // from carrying over.
                    this.channelVisibility[(int)side] = false;
                    if (selectTimeRangeAndChannels)
                    {
                        // The dialog returns a time range and a set of channel indices. That set
                        // replaces the default list, so channels the user leaves out are not
                        // plotted, and the active count becomes the number selected.
                        TimeRangeSelector target = new TimeRangeSelector(Parte_in, PartIndex_in);
                        // Owned by the main window: owning it by the chart made the chart's window
                        // before the main window was shown, outside it (Mono).
                        if (target.ShowDialog(ownerform) == DialogResult.OK)
                        {
                            // cursorXValues and cursorYValues hold the lower and upper bound of
                            // the range chosen for this side.
                            this.cursorXValues[(int)side] = target.DialogSelectedRangeMin;
                            this.cursorYValues[(int)side] = target.DialogSelectedRangeMax;
                            this.channelVisibility[(int)side] = true;
                            list = target.DialogSelectedChannelIndexes;
                            if (side == CommonEnums.SIDE.MAIN)
                            {
                                this.MainLogFilePartActiveChanellCount = list.Count;
                            }
                            else
                            {
                                this.ComparedLogFilePartActiveChanellCount = list.Count;
                            }
                            target.Dispose();
                            target = null;
                            GC.Collect();
                        }
                        else
                        {
                            // Cancelling clears the side, closes the series change and returns
                            // false from inside the try. The cursor restore and
                            // UpdateChartAfterLoad at the end do not run on this path; the cursors
                            // have not been hidden yet at this point.
                            this.ClearSeriesGroup(side, "");
                            this.SuperPostSeriesChange();
                            target.Dispose();
                            target = null;
                            GC.Collect();
                            return result;
                        }
                    }
                    // Looks for the compared log's first marker start for alignment. Only the
                    // first enabled MARKER@EFI channel is examined. The search is skipped unless a
                    // MAIN band was found above, which can happen only on the compare side;
                    // markerActive is still false here, so that half of the test never stops it.
                    int lastMarkerSearchIndex = channelCount - 1;
                    for (int k = 0; k <= lastMarkerSearchIndex; k++)
                    {
                        if (Parte_in.CanaleTempi[k].GetEnabled() && (Operators.CompareString(Conversions.ToString(Parte_in.Channels.Rows[k]["Name"]), "MARKER@EFI", false) == 0))
                        {
                            if (!mainMarkerFound || markerActive)
                            {
                                break;
                            }
                            int length = Parte_in.CanaleTempi[k].GetArrayLength();
                            double[] timeValues = new double[0];
                            // A failed read shows message 51 and gives up on alignment, but the
                            // load carries on.
                            if (!Parte_in.CanaleTempi[k].GetValues(ref timeValues))
                            {
                                string[] textbox_helpMessages = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 51, textbox_helpMessages);
                                break;
                            }
                            double[] pointValues = new double[0];
                            if (!Parte_in.CoordinatePuntiCanale[k].GetValues(ref pointValues))
                            {
                                string[] textbox_helpMessages = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 51, textbox_helpMessages);
                                break;
                            }
                            int lastPointIndex = length - 1;
                            int l = 0;
                            // Takes the first sample whose value converts to 1, inside the chosen
                            // range when one was picked; its time becomes markerStart. For
                            // example, times 0, 1, 2 with values 0, 0, 1 give a markerStart of
                            // 2.0.
                            while (l <= lastPointIndex)
                            {
                                if (!this.channelVisibility[(int)side] || ((timeValues[l] >= this.cursorXValues[(int)side]) && (timeValues[l] <= this.cursorYValues[(int)side])))
                                {
                                    if (Conversions.ToInteger(pointValues[l]) == 1)
                                    {
                                        markerStart = timeValues[l];
                                        markerActive = true;
                                        break;
                                    }
                                }
                                l++;
                            }
                            break;
                        }
                    }
                    // Alignment is offered only when both a main band start and a compared marker
                    // were found, and it applies only on Yes. For example, a main band beginning
                    // at 12.5 and a compared marker at 4.0 give a timeOffset of 8.5, so every
                    // compared time moves 8.5 later and the two markers coincide.
                    if (mainMarkerFound & markerActive)
                    {
                        string[] textbox_helpMessages = null;
                        if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.ownerForm, MsgBoxStyle.YesNo, 4, textbox_helpMessages) == MsgBoxResult.Yes)
                        {
                            timeOffset = mainMarkerStart - markerStart;
                        }
                    }
                    // On a date axis, the main part's start date, converted to an axis value, is
                    // added to the offset. Both sides use the main part's date, so the compared
                    // log is plotted on the main log's calendar. Only the main side stores the
                    // result in mainTimeOffset.
                    if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == true.ToString())
                    {
                        if (side == CommonEnums.SIDE.MAIN)
                        {
                            this.OffsetTimeFromSecondsToDate(ref timeOffset);
                            this.mainTimeOffset = timeOffset;
                        }
                        else
                        {
                            this.OffsetTimeFromSecondsToDate(ref timeOffset);
                        }
                    }
                    // The four cursors stay hidden while series are added; they are shown again
                    // after the try block.
                    this.primaryCursor.Visible = false;
                    this.Cursor2.Visible = false;
                    this.secondaryCursor.Visible = false;
                    this.FourthCursor.Visible = false;
                    // The bar steps once per channel row, whether or not that row is plotted.
                    this.loadProgressBar.Maximum = channelCount;
                    this.loadProgressBar.Value = 0;
                    this.loadProgressBar.Visible = true;
                    this.loadProgressBar.Refresh();
                    int lastLoadIndex = channelCount - 1;
                    // Only Managed rows are read. The marker channel becomes bands, listed
                    // channels become series, and the remaining rows only get a GUID.
                    for (int m = 0; m <= lastLoadIndex; m++)
                    {
                        if (Conversions.ToBoolean(Parte_in.Channels.Rows[m]["Managed"]))
                        {
                            double[] timeValues = new double[0];
                            // A failed read shows message 51 and stops the loop, so later channels
                            // are not loaded, yet the method still finishes and returns true.
                            if (!Parte_in.CanaleTempi[m].GetValues(ref timeValues))
                            {
                                string[] textbox_helpMessages = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.ownerForm, MsgBoxStyle.OkOnly, 51, textbox_helpMessages);
                                break;
                            }
                            double[] pointValues = new double[0];
                            if (!Parte_in.CoordinatePuntiCanale[m].GetValues(ref pointValues))
                            {
                                string[] textbox_helpMessages = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.ownerForm, MsgBoxStyle.OkOnly, 51, textbox_helpMessages);
                                break;
                            }
                            // The marker scan below indexes pointValues up to the length of
                            // timeValues, so both arrays are expected to be the same length.
                            int pointCount = timeValues.Length;
                            if (Operators.CompareString(Conversions.ToString(Parte_in.Channels.Rows[m]["Name"]), "MARKER@EFI", false) == 0)
                            {
                                string uniqueChannelID = Conversions.ToString(Parte_in.Channels.Rows[m]["Name"]);
                                string displayName = Conversions.ToString(Parte_in.Channels.Rows[m]["DisplayName"]);
                                string deviceName = Conversions.ToString(Parte_in.Channels.Rows[m]["DeviceName"]);
                                string extraDeviceName = ProjectLibrary.FromBase64(Conversions.ToString(Parte_in.Channels.Rows[m]["IDSymbolBase64"]));
                                // markerActive now tracks whether a band is open while this
                                // channel's samples are scanned.
                                markerActive = false;
                                Band band = null;
                                int lastMarkerPointIndex = pointCount - 1;
                                int n = 0;
                                // Each run of samples equal to 1 becomes one band. It starts at
                                // the time of the run's first 1 and ends at the time of the next
                                // sample that is not 1, both plus timeOffset. For example, with no
                                // range, offset 0, times 0 to 4 and values 0, 1, 1, 0, 1, the
                                // first band spans 1 to 3 and the run starting at 4 is still open
                                // when the loop ends.
                                while (n <= lastMarkerPointIndex)
                                {
                                    // Samples outside a chosen range are skipped and neither open
                                    // nor close a band. A band opened inside the range closes only
                                    // on a later sample inside it or at the trailing step below.
                                    if (!this.channelVisibility[(int)side] || ((timeValues[n] >= this.cursorXValues[(int)side]) && (timeValues[n] <= this.cursorYValues[(int)side])))
                                    {
                                        if (MathModule.DoubleToInt32(pointValues[n]) == 1)
                                        {
                                            if (!markerActive)
                                            {
                                                // band is a template that holds the start and the
                                                // colours; it is never added to a chart itself.
                                                band = new Band();
                                                band.SetHighlight();
                                                band.MouseInteraction = false;
                                                band.Fill.GradientDirection = 1.0;
                                                // Main bands are blue fading to alice blue at alpha
                                                // 50, and compare bands are yellow fading to brown
                                                // at alpha 25.
                                                if (side == CommonEnums.SIDE.MAIN)
                                                {
                                                    band.Fill.Color = Color.FromArgb(50, Color.Blue);
                                                    band.Fill.GradientColor = Color.FromArgb(50, Color.AliceBlue);
                                                }
                                                else
                                                {
                                                    band.Fill.Color = Color.FromArgb(25, Color.Yellow);
                                                    band.Fill.GradientColor = Color.FromArgb(25, Color.Brown);
                                                }
                                                band.ValueBegin = timeValues[n] + timeOffset;
                                                markerActive = true;
                                            }
                                        }
                                        else if (markerActive)
                                        {
                                            band.ValueEnd = timeValues[n] + timeOffset;
                                            // This SIDE tag is what the alignment search near the
                                            // top reads on a later compare load.
                                            band.Tag = side;
                                            band.Visible = false;
                                            // Two separate copies with the template's range, tag
                                            // and colours are made: one is added to the overview
                                            // chart and one to the main chart.
                                            Band newMainBand = new Band
                                            {
                                                ValueBegin = band.ValueBegin,
                                                ValueEnd = band.ValueEnd
                                            };
                                            newMainBand.Tag = band.Tag;
                                            Band mainBand = newMainBand;
                                            mainBand.SetHighlight();
                                            mainBand.MouseInteraction = false;
                                            mainBand.Fill.GradientDirection = 1.0;
                                            mainBand.Fill.Color = band.Fill.Color;
                                            mainBand.Fill.GradientColor = band.Fill.GradientColor;
                                            // A band is visible straight away only while showMarkerBands
                                            // is set. Otherwise it is added hidden.
                                            mainBand.Visible = this.showMarkerBands;
                                            Band newOverviewBand = new Band
                                            {
                                                ValueBegin = band.ValueBegin,
                                                ValueEnd = band.ValueEnd
                                            };
                                            newOverviewBand.Tag = band.Tag;
                                            Band overviewBand = newOverviewBand;
                                            overviewBand.SetHighlight();
                                            overviewBand.MouseInteraction = false;
                                            overviewBand.Fill.GradientDirection = 1.0;
                                            overviewBand.Fill.Color = band.Fill.Color;
                                            overviewBand.Fill.GradientColor = band.Fill.GradientColor;
                                            overviewBand.Visible = this.showMarkerBands;
                                            this.overviewChart.ViewXY.Bands.Add(overviewBand);
                                            this.mainChart.ViewXY.Bands.Add(mainBand);
                                            markerActive = false;
                                        }
                                    }
                                    n++;
                                }
                                // A band still open after the last sample closes at the range's
                                // upper bound when a range was chosen, and otherwise at the last
                                // sample time. In the example above, the run at 4 gives a band
                                // from 4 to 4.
                                if (markerActive)
                                {
                                    if (this.channelVisibility[(int)side])
                                    {
                                        band.ValueEnd = this.cursorYValues[(int)side] + timeOffset;
                                    }
                                    else
                                    {
                                        // timeValues is read at Length - 1, so this branch
                                        // relies on at least one sample, which holds because
                                        // markerActive can only be set inside the loop.
                                        band.ValueEnd = timeValues[timeValues.Length - 1] + timeOffset;
                                    }
                                    band.Tag = side;
                                    band.Visible = false;
                                    // These are the same two copies as for a band closed inside
                                    // the loop, added to the overview chart and then to the main
                                    // chart.
                                    Band newLastMainBand = new Band
                                    {
                                        ValueBegin = band.ValueBegin,
                                        ValueEnd = band.ValueEnd
                                    };
                                    newLastMainBand.Tag = band.Tag;
                                    Band lastMainBand = newLastMainBand;
                                    lastMainBand.SetHighlight();
                                    lastMainBand.MouseInteraction = false;
                                    lastMainBand.Fill.GradientDirection = 1.0;
                                    lastMainBand.Fill.Color = band.Fill.Color;
                                    lastMainBand.Fill.GradientColor = band.Fill.GradientColor;
                                    lastMainBand.Visible = this.showMarkerBands;
                                    Band newLastOverviewBand = new Band
                                    {
                                        ValueBegin = band.ValueBegin,
                                        ValueEnd = band.ValueEnd
                                    };
                                    newLastOverviewBand.Tag = band.Tag;
                                    Band lastOverviewBand = newLastOverviewBand;
                                    lastOverviewBand.SetHighlight();
                                    lastOverviewBand.MouseInteraction = false;
                                    lastOverviewBand.Fill.GradientDirection = 1.0;
                                    lastOverviewBand.Fill.Color = band.Fill.Color;
                                    lastOverviewBand.Fill.GradientColor = band.Fill.GradientColor;
                                    lastOverviewBand.Visible = this.showMarkerBands;
                                    this.overviewChart.ViewXY.Bands.Add(lastOverviewBand);
                                    this.mainChart.ViewXY.Bands.Add(lastMainBand);
                                    markerActive = false;
                                }
                            }
                            else if (list.Contains(m))
                            {
                                string uniqueChannelID = "";
                                string displayName = "";
                                string deviceName = "";
                                string extraDeviceName = "";
                                uniqueChannelID = Conversions.ToString(Parte_in.Channels.Rows[m]["Name"]);
                                displayName = Conversions.ToString(Parte_in.Channels.Rows[m]["DisplayName"]);
                                deviceName = Conversions.ToString(Parte_in.Channels.Rows[m]["DeviceName"]);
                                extraDeviceName = ProjectLibrary.FromBase64(Conversions.ToString(Parte_in.Channels.Rows[m]["IDSymbolBase64"]));
                                // The line colour comes from the row index and the side, not from
                                // any column of the row.
                                Color colorFromIndex = ProjectLibrary.GetColorFromIndex(m, side);
                                // Maps the requested segment onto the available segments. If it is
                                // beyond SegmentCount but within defaultCursorCount, SegmentCount
                                // grows to it; if it is beyond defaultCursorCount, the series goes
                                // to the last existing segment. For example, with SegmentCount 2
                                // and defaultCursorCount 4, a request of 3 gives SegmentCount 3
                                // and index 2, while a request of 5 gives index 1.
                                segmentIndex = requestedSegment - 1;
                                if ((((segmentIndex + 1) > this.SegmentCount) && ((segmentIndex + 1) <= this.defaultCursorCount)))
                                {
                                    this.SegmentCount = segmentIndex + 1;
                                }
                                else if ((segmentIndex + 1) > this.defaultCursorCount)
                                {
                                    segmentIndex = this.SegmentCount - 1;
                                }
                                // A blank GUID is replaced by a new one and written back to the
                                // row. AcceptChanges then commits the table's pending changes, so
                                // the row is no longer marked modified. The GUID is the first
                                // argument to AddSeries.
                                string channelGuid = Conversions.ToString(Parte_in.Channels.Rows[m]["GUID"]);
                                if (Operators.CompareString(channelGuid.Trim(), "", false) == 0)
                                {
                                    channelGuid = Guid.NewGuid().ToString();
                                    Parte_in.Channels.Rows[m]["GUID"] = channelGuid;
                                    Parte_in.Channels.AcceptChanges();
                                }
                                // pValue carries timeOffset into AddSeries, so the series is
                                // shifted by the same amount as this side's bands and event lines.
                                double pValue = timeOffset;
                                int channelIndex = m;
                                CommonEnums.SIDE seriesSide = side;
                                int seriesSegment = segmentIndex;
                                string nameText = uniqueChannelID;
                                string displayNameText = displayName;
                                string deviceNameText = deviceName;
                                string extraDeviceNameText = extraDeviceName;
                                string unitText = Convert.ToString(Parte_in.Channels.Rows[m]["Unit"]);
                                string formatText = Convert.ToString(Parte_in.Channels.Rows[m]["Format"]);
                                int iDFromEFI = Convert.ToInt32(Parte_in.Channels.Rows[m]["EFIID"]);
                                int dataBlockSize = Convert.ToInt32(Parte_in.Channels.Rows[m]["Size"]);
                                double gain1 = Convert.ToDouble(Parte_in.Channels.Rows[m]["G1"]);
                                double offset1 = Convert.ToDouble(Parte_in.Channels.Rows[m]["O1"]);
                                double gain2 = Convert.ToDouble(Parte_in.Channels.Rows[m]["G2"]);
                                double offset2 = Convert.ToDouble(Parte_in.Channels.Rows[m]["O2"]);
                                double gain3 = Convert.ToDouble(Parte_in.Channels.Rows[m]["G3"]);
                                double offset3 = Convert.ToDouble(Parte_in.Channels.Rows[m]["O3"]);
                                bool plSignedInBitfield = Convert.ToBoolean(Parte_in.Channels.Rows[m]["Signed"]);
                                bool isFloat = Convert.ToBoolean(Parte_in.Channels.Rows[m]["IsFloat"]);
                                double minimum = Convert.ToDouble(Parte_in.Channels.Rows[m]["Minimum"]);
                                double maximum = Convert.ToDouble(Parte_in.Channels.Rows[m]["Maximum"]);
                                double minimumValue = Convert.ToDouble(Parte_in.Channels.Rows[m]["MinimumValue"]);
                                double maximumValue = Convert.ToDouble(Parte_in.Channels.Rows[m]["MaximumValue"]);
                                bool varying_SR = Convert.ToBoolean(Parte_in.Channels.Rows[m]["VariableSamplingRate"]);
                                double h_AVG_SR = Convert.ToDouble(Parte_in.Channels.Rows[m]["AverageSamplingRate"]);
                                double minimumSR = Convert.ToDouble(Parte_in.Channels.Rows[m]["MinimumSamplingRate"]);
                                double maximumSR = Convert.ToDouble(Parte_in.Channels.Rows[m]["MaximumSamplingRate"]);
                                int linePenWidth = Convert.ToInt32(Parte_in.Channels.Rows[m]["LinePenWidth"]);
                                int lineType = Convert.ToInt32(Parte_in.Channels.Rows[m]["LineType"]);
                                bool managed = Convert.ToBoolean(Parte_in.Channels.Rows[m]["Managed"]);
                                // Series and axis start hidden, and every calculation-point
                                // argument starts at zero.
                                bool seriesVisible = false;
                                bool axisVisible = false;
                                Color lineColor = colorFromIndex;
                                string formulaText = Convert.ToString(Parte_in.Channels.Rows[m]["Formula"]);
                                double pXoffsetTraslation = 0.0;
                                int pCalcPointStartIndex = 0;
                                double pCalcPointStartXValue = 0.0;
                                int pCalcPointEndIndex = 0;
                                double pCalcPointEndXValue = 0.0;
                                int pCalcPointDeltaIndex = 0;
                                double pCalcPointDeltaXValue = 0.0;
                                int pCalcPointSpareIndex = 0;
                                // A false return from AddSeries stops the loop; later channels are
                                // not loaded, though the method still completes and returns true.
                                if (!this.AddSeries(channelGuid, timeValues, pointValues, pValue, channelIndex, seriesSide, seriesSegment, nameText, displayNameText, deviceNameText, extraDeviceNameText, unitText, formatText, iDFromEFI, dataBlockSize, gain1, offset1, gain2, offset2, gain3, offset3, plSignedInBitfield, isFloat, minimum, maximum, minimumValue, maximumValue, varying_SR, h_AVG_SR, minimumSR, maximumSR, linePenWidth, lineType, managed, seriesVisible, axisVisible, lineColor, formulaText, pXoffsetTraslation, pCalcPointStartIndex, pCalcPointStartXValue, pCalcPointEndIndex, pCalcPointEndXValue, pCalcPointDeltaIndex, pCalcPointDeltaXValue, pCalcPointSpareIndex, 0.0, 0.0))
                                {
                                    break;
                                }
                            }
                            else
                            {
                                // Rows that are not plotted still get a GUID if they have none, so
                                // every Managed row reached by the loop leaves with one.
                                string unselectedGuid = Conversions.ToString(Parte_in.Channels.Rows[m]["GUID"]);
                                if (Operators.CompareString(unselectedGuid.Trim(), "", false) == 0)
                                {
                                    unselectedGuid = Guid.NewGuid().ToString();
                                    Parte_in.Channels.Rows[m]["GUID"] = unselectedGuid;
                                    Parte_in.Channels.AcceptChanges();
                                }
                            }
                        }
                        // The bar is set to the row index just processed.
                        this.loadProgressBar.Value = m;
                        this.loadProgressBar.Refresh();
                    }
                    // After the channel loop, the segment count, the Y axes, this side's X limits
                    // and the cursor positions are recomputed in that order, and then the full
                    // view is reset. XMinimums is read only after these calls.
                    this.SetSegmentCount_WithoutUpdate(true);
                    this.RisistemazioneAssiY();
                    this.RicalcoloLimitiX(side);
                    this.RisistemazioneCursoriAlCentroDellAsseX(side);
                    this.ResetFullView(this.ChartCount == 2);
                    // previousEventTime starts at this side's X minimum, so the first label's gap
                    // is measured from there and later ones from the previous event. For example,
                    // a minimum of 0 with triggers at 2.0 and 5.5 and offset 0 gives gaps of 2 and
                    // 3.5.
                    double previousEventTime = this.XMinimums[(int)side];
                    int lastEventIndex = Parte_in.TriggerTime.Length - 1;
                    // Each trigger time gets a vertical line and a label on the main chart and a
                    // line on the overview chart, all tagged with the side.
                    for (int eventIndex = 0; eventIndex <= lastEventIndex; eventIndex++)
                    {
                        double eventTime = Parte_in.TriggerTime[eventIndex] + timeOffset;
                        LineSeriesCursor lineSeriesCursor = new LineSeriesCursor(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0])
                        {
                            Tag = side,
                            ValueAtXAxis = eventTime
                        };
                        lineSeriesCursor.LineStyle.Color = this.GetEventLineColor();
                        lineSeriesCursor.LineStyle.Width = (float)this.eventLineWidth;
                        lineSeriesCursor.LineStyle.Pattern = this.EventLinePattern;
                        lineSeriesCursor.MouseInteraction = false;
                        lineSeriesCursor.MoveByMouse = false;
                        this.mainChart.ViewXY.LineSeriesCursors.Add(lineSeriesCursor);
                        // The label is anchored at Y value 0 at the event time and rotated 90
                        // degrees so that it runs along the line.
                        AnnotationXY annotationXY = new AnnotationXY(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0], this.mainChart.ViewXY.YAxes[0])
                        {
                            Tag = side,
                            Style = AnnotationStyle.Rectangle,
                            LocationCoordinateSystem = CoordinateSystem.RelativeCoordinatesToTarget,
                            AutoSizePadding = 2
                        };
                        annotationXY.Anchor.SetValues(0f, 0.5f);
                        annotationXY.RotateAngle = 90.0;
                        annotationXY.TargetAxisValues.X = eventTime;
                        annotationXY.TargetAxisValues.Y = 0.0;
                        annotationXY.LocationRelativeOffset.X = 0f;
                        annotationXY.LocationRelativeOffset.Y = 0f;
                        annotationXY.Sizing = AnnotationXYSizing.Automatic;
                        annotationXY.TextStyle.Font = new Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
                        annotationXY.TextStyle.Color = Color.Black;
                        if (side == CommonEnums.SIDE.MAIN)
                        {
                            annotationXY.Fill.Color = Color.White;
                            annotationXY.Fill.GradientColor = Color.White;
                        }
                        else
                        {
                            annotationXY.Fill.Color = Color.Yellow;
                            annotationXY.Fill.GradientColor = Color.Yellow;
                        }
                        annotationXY.BorderVisible = true;
                        annotationXY.TargetMoveByMouse = false;
                        annotationXY.MouseInteraction = false;
                        annotationXY.RotateByMouse = false;
                        // The label is hidden when neither the index nor the gap is chosen, in
                        // which case its text stays empty.
                        annotationXY.Visible = (this.EventOffsetOnAnnotation | this.EventIndexOnAnnotation);
                        string annotationText = "";
                        if (this.EventIndexOnAnnotation)
                        {
                            // The text reads like " 1)", " 2.5" or both together; the "0.####"
                            // format rounds the gap to at most four decimals.
                            annotationText = annotationText + " " + Conversions.ToString(eventIndex + 1) + ")";
                        }
                        if (this.EventOffsetOnAnnotation)
                        {
                            annotationText = annotationText + " " + (eventTime - previousEventTime).ToString("0.####");
                        }
                        annotationXY.Text = annotationText;
                        this.mainChart.ViewXY.Annotations.Add(annotationXY);
                        LineSeriesCursor overviewCursor = new LineSeriesCursor(this.overviewChart.ViewXY, this.overviewChart.ViewXY.XAxes[0])
                        {
                            Tag = side,
                            ValueAtXAxis = eventTime
                        };
                        overviewCursor.LineStyle.Color = this.GetEventLineColor();
                        overviewCursor.LineStyle.Width = (float)this.eventLineWidth;
                        overviewCursor.LineStyle.Pattern = this.EventLinePattern;
                        overviewCursor.MouseInteraction = false;
                        overviewCursor.MoveByMouse = false;
                        this.overviewChart.ViewXY.LineSeriesCursors.Add(overviewCursor);
                        previousEventTime = eventTime;
                    }
                    this.FixYAxesPositionMainChart_WithoutMainChartUpdate();
                    // Duration[side] is taken from the part as is, without the time offset.
                    this.Duration[(int)side] = Parte_in.Duration;
                    this.ReservedHook();
                    // The charting-tool values are cleared and result is set to true only when
                    // nothing above threw.
                    ProjectLibrary.EvmeLorObj.ClearChartingToolChannelValues(ProjectLibrary.MyRemotableInterfaceAC);
                    result = true;
                }
                catch (Exception ex)
                {
                    // Any exception during the load shows its message and clears this side's
                    // series. result stays false, but the common ending below still runs.
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    this.ClearSeriesGroup(side, "");
                }
            }
            // This runs on every path except the two early returns. The first cursor pair is
            // always shown, and the second pair only when two cursors are active.
            this.primaryCursor.Visible = true;
            this.secondaryCursor.Visible = true;
            if (this.ActiveCursorCount == 2)
            {
                this.Cursor2.Visible = true;
                this.FourthCursor.Visible = true;
            }
            // Closes the series change opened before the try, then refreshes the chart and hides
            // the progress bar.
            this.SuperPostSeriesChange();
            this.UpdateChartAfterLoad();
            this.loadProgressBar.Visible = false;
            return result;
        }

        /// <summary>
        /// Adds the overview X axis value of the main part's start date to TimeOffset, which turns
        /// a seconds offset into a date-axis position. For example, an offset of 8.5 becomes that
        /// date's axis value plus 8.5. mainLogPart must already be set.
        /// </summary>
        public void OffsetTimeFromSecondsToDate(ref double TimeOffset)
        {
            double dateOffset = this.overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(this.mainLogPart.DataInizioParte);
            TimeOffset += dateOffset;
        }

        /// <summary>
        /// Switches both charts to a date-time X axis and shifts everything already plotted by the
        /// main part's start date. The charts are hidden, the cursors hidden and both updates begun
        /// while the axis type, the data and the cursors change; the updates end and the charts
        /// reappear at the end.
        /// </summary>
        public void OffsetTimeFromSecondsToDateForAllParts()
        {
            this.Cursor = Cursors.WaitCursor;
            this.mainChart.Visible = false;
            this.overviewChart.Visible = false;
            this.BeginPrimaryChartUpdate();
            this.BeginSecondaryChartUpdate();
            this.primaryCursor.Visible = false;
            this.secondaryCursor.Visible = false;
            this.Cursor2.Visible = false;
            this.FourthCursor.Visible = false;
            // Both axis types change before OffsettaGrafico runs, and the offset is computed from
            // the overview chart's axis.
            this.mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTimeGregorian;
            this.overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTimeGregorian;
            double dateOffset = this.overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(this.mainLogPart.DataInizioParte);
            try
            {
                this.OffsettaGrafico(dateOffset, CommonEnums.SIDE.MAIN);
                // The compare side is shifted only when two charts are shown.
                if (this.ChartCount == 2)
                {
                    this.OffsettaGrafico(dateOffset, CommonEnums.SIDE.COMPARE);
                }
            }
            catch (Exception ex1)
            {
                CommonModuleAC.SuperDebugPrint(ex1.Message);
                // On failure the offset becomes 0.0, so the cursors below are not moved, while
                // both axes stay set to date-time.
                dateOffset = 0.0;
            }
            this.ResetFullView(this.ChartCount == 2);
            // Only primaryCursor and Cursor2 are shifted; secondaryCursor and FourthCursor are
            // then set to their values, so each pair ends at the same X.
            this.primaryCursor.ValueAtXAxis += dateOffset;
            this.Cursor2.ValueAtXAxis += dateOffset;
            this.secondaryCursor.ValueAtXAxis = this.primaryCursor.ValueAtXAxis;
            this.FourthCursor.ValueAtXAxis = this.Cursor2.ValueAtXAxis;
            this.primaryCursor.Visible = true;
            this.secondaryCursor.Visible = true;
            if (this.ActiveCursorCount == 2)
            {
                this.Cursor2.Visible = true;
                this.FourthCursor.Visible = true;
            }
            // The cursor readouts are refreshed with -1 before the updates end.
            this.RefreshCursorValues(-1);
            this.EndPrimaryChartUpdate();
            this.mainChart.Visible = true;
            this.EndSecondaryChartUpdate();
            this.overviewChart.Visible = true;
            this.Cursor = Cursors.Default;
            // The full view is reset again once the charts are visible, this time based on
            // GetSideCount rather than ChartCount.
            this.ResetFullView(this.GetSideCount() == 2);
        }
    }
}
