/*
 * Creates and maintains the chart's Y axes, X limits and cursors. Y axes are styled and added to
 * the chart, and their range handlers are rewired without duplicates. Per-side X limits are the
 * smallest and largest X found across all series. The cursors can be moved to the middle sample of
 * the first series that has data. Formula channels are evaluated sample by sample by putting the
 * referenced series' Y values into the expression. A timer refreshes the cursor values and starts
 * or stops the worker based on the elapsed tick count.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Arction.WinForms.Charting;
using Arction.WinForms.Charting.Axes;
using Arction.WinForms.Charting.Views.ViewXY;

using ElneTix;

using CalneZa;

using Microsoft.VisualBasic;

namespace ZentaRio
{
	public partial class EFIChart
	{

		private AxisY CreateStyledAxisY(LightningChartUltimate ch, double Ymin, double Ymax, string AxisTitle, string Unit, Color AxisColor, int Segment, bool axisVisible, bool axisZoomingEnabled)
		{
			// The axis is added to ch.ViewXY.YAxes before it is returned, so callers must not add
			// it again.
			AxisY axisY = new AxisY(ch.ViewXY);
			axisY.SetRange(Ymin, Ymax);
			axisY.Units.Text = Unit;
			axisY.Units.Visible = false;
			axisY.Title.Text = AxisTitle;
			axisY.Title.Angle = 90.0;
			axisY.Title.Font = new Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
			axisY.Title.DistanceToAxis = 0;
			axisY.Title.VerticalAlign = YAxisTitleAlignmentVertical.Top;
			axisY.Title.DistanceToAxis = 0;
			axisY.Title.Visible = false;
			axisY.AutoFormatLabels = false;
			axisY.AutoDivSeparationPercent = 5.0;
			axisY.LabelsNumberFormat = "0";
			axisY.LabelsAngle = 90.0;
			// The label font is the custom size divided by fontScale, while the hidden title uses
			// the undivided size.
			axisY.LabelsFont = new Font(Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / this.fontScale, FontStyle.Regular);
			axisY.AxisColor = this.AdjustColorForBackground(AxisColor);
			axisY.Title.Color = this.AxisTitleColor();
			axisY.LabelsColor = this.AxisTitleColor();
			axisY.Units.Color = this.AxisTitleColor();

			//***** Grid stylings *****//
			this.ApplyYAxisGridColor(axisY);
			this.ApplyYAxisGridVisibility(axisY);

			axisY.SegmentIndex = Segment;

			axisY.Visible = false;
			axisY.Visible = axisVisible;
			axisY.ZoomingEnabled = axisZoomingEnabled;
			ch.ViewXY.YAxes.Add(axisY);

			return axisY;
		}

		public void RisistemazioneAssiY()
		{
			// Axes whose title starts with "_#default@segment" are skipped. Every other axis gets
			// auto-formatted labels and exactly one RangeChanged subscription.
			foreach (AxisY YAxisOfMainChart in this.mainChart.ViewXY.YAxes)
			{
				if (YAxisOfMainChart.Title.Text.ToString().StartsWith("_#default@segment") == false)
				{
					// Removing the handler before adding it keeps a single subscription even when
					// this method runs repeatedly.
					YAxisOfMainChart.RangeChanged -= this.OnYAxisRangeChanged;
					YAxisOfMainChart.RangeChanged += this.OnYAxisRangeChanged;
					YAxisOfMainChart.AutoFormatLabels = true;
				}
			}
		}

		public void RicalcoloLimitiX(ElneTix.CommonEnums.SIDE side)
		{
			double[] tmpx = new double[0];
			// Takes the union of all X values over every series, sorts it and keeps the ends. For
			// example, series with X {0,1,2} and {1.5,4} give min 0 and max 4. With no values at
			// all, both limits become 0.
			HashSet<double> hashXValues = new HashSet<double>();
			foreach (string Guid in this.SeriesData.GetACopyOfPrivateDictionary().Keys)
			{
				double[] xval = GetXValuesFromGUID(this.mainChart, Guid);
				if (xval.Length != 0)
				{
					foreach (double x in xval)
					{
						hashXValues.Add(x);
					}
				}
			}
			tmpx = hashXValues.ToArray();
			Array.Sort(tmpx);
			if (tmpx.Length != 0)
			{
				this.XMinimums[(int)side] = tmpx[0];
				this.XMaximums[(int)side] = tmpx[tmpx.Length - 1];
			}
			else//Se non ci sono SERIE I LIMITI SONO ZERO
			{
				this.XMinimums[(int)side] = 0;
				this.XMaximums[(int)side] = 0;
			}
		}

		/// <summary>
		/// Returns the values cached by the last RicalcoloLimitiX for that side, not the axis's
		/// current range.
		/// </summary>
		public void GeSideCalculatedXLimits(ElneTix.CommonEnums.SIDE side, ref double xmin, ref double xmax)
		{
			xmin = this.XMinimums[(int)side];
			xmax = this.XMaximums[(int)side];
		}

		public void GetMainChartXAxisLimits(ref double xmin, ref double xmax)
		{
			xmin = this.mainChart.ViewXY.XAxes[0].Minimum;
			xmax = this.mainChart.ViewXY.XAxes[0].Maximum;
		}

		public void RisistemazioneCursoriAlCentroDellAsseX(ElneTix.CommonEnums.SIDE side)
		{
			// Only the TOP side moves the cursors. The first series in dictionary order that has X
			// values sets the position.
			if (side == CommonEnums.SIDE.TOP)
			{
				string ChosenGUID = "";
				double[] xvalues = null;
				foreach (string Guid in this.SeriesData.GetACopyOfPrivateDictionary().Keys)
				{
					xvalues = GetXValuesFromGUID(this.mainChart, Guid);
					if (xvalues.Length != 0)
					{
						ChosenGUID = Guid;
						break;
					}
				}
				double newCursorsXValue = 0;
				if (ChosenGUID != "")
				{
					// Integer halving picks the middle sample: 5 values give index 2, and 4 values
					// give index 2, the upper of the two middle ones. If no series has data, all
					// four cursors go to 0.
					int index = xvalues.Length / 2;
					newCursorsXValue = xvalues[index];
				}

				this.primaryCursor.ValueAtXAxis = newCursorsXValue;
				this.Cursor2.ValueAtXAxis = newCursorsXValue;
				this.secondaryCursor.ValueAtXAxis = newCursorsXValue;
				this.FourthCursor.ValueAtXAxis = newCursorsXValue;
			}
		}

		/// <summary>
		/// BaseGuid is an expression with {guid} tags. It returns false if there is no tag, if a
		/// tagged key is missing from SeriesData, or if any exception occurs; in that last case
		/// message 51 is shown. The result takes its X values from the first tagged channel.
		/// </summary>
		private bool TryEvaluateFormulaSeries(string BaseGuid, ref double[] xvalues, ref double BaseSliderMin, ref double BaseSliderMax, ref double[] newyvalues, ref double newSliderMin, ref double newSliderMax)
		{
			try
			{
				this.SeriesData.GetACopyOfPrivateDictionary();

				Evaluator ev = new Evaluator();

				string CalculatedXCHANNEL_GUID = "";

				int inizio = 0;
				int fine = 0;
				// This first pass only validates the tags and takes the first one as the X source;
				// the values are collected in a second pass.
				while (BaseGuid.IndexOf("{", inizio) >= 0 && BaseGuid.IndexOf("}", inizio) > BaseGuid.IndexOf("{", inizio))
				{
					string request = "";
					StringModule.EstrapolaStringaFraDelimitatori(inizio + 1, BaseGuid, "{", "}", ref request, ref inizio, ref fine, true);

					if (CalculatedXCHANNEL_GUID == "")
					{
						CalculatedXCHANNEL_GUID = request;
					}
					if (SeriesData.KeyExists(request) == false)
						return false;

					inizio = fine + 1;
				}

				if (CalculatedXCHANNEL_GUID == "")
					return false;

				Array.Resize(ref newyvalues, this.SeriesData.GetXValuesCount(CalculatedXCHANNEL_GUID));
				Array.Resize(ref xvalues, this.SeriesData.GetXValuesCount(CalculatedXCHANNEL_GUID));
				Array.Copy(GetXValuesFromGUID(this.mainChart, CalculatedXCHANNEL_GUID), xvalues, GetXValuesFromGUID(this.mainChart, CalculatedXCHANNEL_GUID).Length);

				this.GetSeriesXRange(CalculatedXCHANNEL_GUID, out BaseSliderMin, out BaseSliderMax);

				//CALCOLO INTERNO DEL CANALE CALCOLATO

				List<double[]> parvals_list = new List<double[]>();

				string NewDynamicExpression = BaseGuid;
				int start = 0;
				int end = 0;
				// The Y arrays are stored in the order their tags appear, so the par counter below
				// can match each tag to its array by position.
				while (BaseGuid.IndexOf("{", start) >= 0 && BaseGuid.IndexOf("}", start) > BaseGuid.IndexOf("{", start))
				{
					string GUID_variabile_in_formula = "";
					StringModule.EstrapolaStringaFraDelimitatori(start + 1, BaseGuid, "{", "}", ref GUID_variabile_in_formula, ref start, ref end, true);

					double[] yvalues = GetYValuesFromGUID(this.mainChart, GUID_variabile_in_formula);

					parvals_list.Add(yvalues);
					start = end + 1;
				}

				//Valuta la calculated channel mantenendo path espressione in BaseGuid
				//e risultati dinamici decimali estimati in newyvalues
				for (int i = 0; i < xvalues.Length; i++)
				{
					string dynamicExpressionForACalculationIteration = NewDynamicExpression;

					//Sostituisce ad ogni iterazione i tag con i rispettivi valori correnti
					int startIndex = NewDynamicExpression.IndexOf("{", 0);
					int endIndex = NewDynamicExpression.IndexOf("}", 0);
					int par = -1;
					while (startIndex >= 0 && endIndex > startIndex)
					{
						par++;
						string par_guid = NewDynamicExpression.Substring(startIndex + 1, endIndex - startIndex - 1);
						double param_value = parvals_list[par][i];

						// Each tag is replaced by its value at sample i with 6 significant
						// decimals and "." as separator. For "{a}+{b}" with a=1.5 and b=2, the
						// text evaluated is "1.5+2", giving 3.5.
						dynamicExpressionForACalculationIteration = dynamicExpressionForACalculationIteration.Replace("{" + par_guid + "}", StringModule.NUM_to_STRINGA_decimali_significativi(param_value, 6, "."));

						startIndex = NewDynamicExpression.IndexOf("{", endIndex + 1);
						endIndex = NewDynamicExpression.IndexOf("}", endIndex + 1);
					}

					List<string> errorMessagesList = new List<string>();

					object vadyn = ev.Eval(dynamicExpressionForACalculationIteration, ref errorMessagesList);

					// If evaluation reports errors or the conversion fails, newyvalues[i] keeps
					// its default 0 and the min/max are left alone. The limits only widen from the
					// values the caller passed in.
					if (errorMessagesList.Count == 0)
					{
						try
						{
							newyvalues[i] = System.Convert.ToDouble(vadyn);
						}
						catch { }

						if (newyvalues[i] < newSliderMin)
							newSliderMin = newyvalues[i];
						if (newyvalues[i] > newSliderMax)
							newSliderMax = newyvalues[i];
					}
				}

				return true;
			}
			catch
			{
				string[] arg = null;
				LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(this.ownerForm, MsgBoxStyle.OkOnly, (short)51, arg);
				return false;
			}
		}

		/// <summary>
		/// Runs every tick. For cursors 1 and 2, it refreshes the values only while that cursor is
		/// in range and no refresh is already running.
		/// </summary>
		private void OnWorkerTimerTick(object sender, EventArgs e)
		{
			if (this.Cursor1InRange && !this.IsRefreshing)
			{
				this.BeginPrimaryChartUpdate();
				this.RefreshCursorValues(0);
				this.EndPrimaryChartUpdate();
			}
			if (this.Cursor2InRange && !this.IsRefreshing)
			{
				this.BeginPrimaryChartUpdate();
				this.RefreshCursorValues(1);
				this.EndPrimaryChartUpdate();
			}

			if (this.WorkerStatus == 2)
			{
				// TickCount is in milliseconds. A worker in status 2 is stopped after 500 ms
				// unless PlayTask is set. An idle worker (status 0) is started 250 ms after the
				// last start, as long as isDirty is false.
				if (Environment.TickCount - this.lastWorkerStartTick > 500 && !this.PlayTask)
				{
					this.StopWorker("TIMEOUT");
				}
			}
			else if (this.WorkerStatus == 0 && Environment.TickCount - this.lastWorkerStartTick > 250 && !this.isDirty)
			{
				this.StartWorker("POSCHANGED");
			}
		}

		public void RigeneraCursori(int spessore)
		{
			// Applies the same width to all four cursors; any exception is swallowed.
			try
			{
				this.primaryCursor.LineStyle.Width = spessore;
				this.secondaryCursor.LineStyle.Width = spessore;

				this.Cursor2.LineStyle.Width = spessore;
				this.FourthCursor.LineStyle.Width = spessore;

			}
			catch { }
		}
	}
}
