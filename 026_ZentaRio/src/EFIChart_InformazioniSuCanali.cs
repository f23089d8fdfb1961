/*
 * Saves the grid's sort column and direction in the application settings and reapplies them. It
 * also converts cell values to doubles, turns the tooltips for the chart, overview and grid on or
 * off, and sets display flags, each followed by a cursor value refresh.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Arction.WinForms.Charting;

using ElneTix;

using CalneZa;

namespace ZentaRio
{
	public partial class EFIChart
	{
		#region HEADING CLICK DA GESTIRE PER TUTTE LE COLONNE

		private void OnGridSortChanged(object sender, EventArgs e)
		{
			this.SaveGridSortSettings();
		}

		private void SaveGridSortSettings()
		{
			string GridSortedColumnName = this.seriesGrid.SortedColumn.Name;
			// The SortOrder enum is stored as an integer; RestoreGridSortOrder reads it back as 1
			// for ascending and 2 for descending.
			int GridSortOrder = (int)this.seriesGrid.SortOrder;

			SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SeriesDataGrid_SortedColumnName", new CalneZa.JalroTec(GridSortedColumnName));
			SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SeriesDataGrid_SortOrder", new CalneZa.JalroTec(GridSortOrder));

			this.BeginPrimaryChartUpdate();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
		}

		private void RestoreGridSortOrder()
		{
			string GridSortedColumnName = "";
			int GridSortOrder = 0;
			// If the settings cannot be read, the defaults stay in place: an empty name, which
			// means no sort, and order 0.
			try
			{
				GridSortedColumnName = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SeriesDataGrid_SortedColumnName", "").settingValue;
				int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SeriesDataGrid_SortOrder", 0).settingValue, out GridSortOrder);
			}
			catch
			{
			}

			if (GridSortedColumnName != "")
			{
				// Any order other than 2, including 0, sorts ascending. The header glyph is set to
				// match the direction used.
				System.ComponentModel.ListSortDirection sl = ListSortDirection.Ascending;
				if (GridSortOrder == 1)
				{
					sl = ListSortDirection.Ascending;
				}
				else if (GridSortOrder == 2)
				{
					sl = ListSortDirection.Descending;
				}

				this.seriesGrid.Sort(this.seriesGrid.Columns[GridSortedColumnName], sl);
				this.seriesGrid.Columns[GridSortedColumnName].HeaderCell.SortGlyphDirection = (sl == ListSortDirection.Ascending) ? SortOrder.Ascending : SortOrder.Descending;
			}
		}

		#endregion HEADING CLICK DA GESTIRE PER TUTTE LE COLONNE

		/// <summary>
		/// Null gives 0 and strings are parsed with ValVirgole. Any other value must be a boxed
		/// double, because the cast unboxes it.
		/// </summary>
		private double ToDoubleValue(object valore_in_cella)
		{
			double result = 0;

			if (valore_in_cella != null)
			{
				if (IsStringValue(valore_in_cella))
				{
					bool dummyvar = false;
					result = StringModule.ValVirgole((string)valore_in_cella, ref dummyvar);
				}
				else
				{
					result = (double)valore_in_cella;
				}
			}

			return result;
		}

		private bool IsStringValue(object valore_in_cella)
		{
			if (valore_in_cella is string)
			{
				return true;
			}
			return false;
		}

		public void SetToolTips(bool ChartToolTip)
		{
			this.superTooltip.DefaultFont = new Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
			// Passing false removes the tooltips by setting null on all three controls.
			if (ChartToolTip)
			{
				this.superTooltip.SetSuperTooltip(this.mainChart, new DevComponents.DotNetBar.SuperTooltipInfo("", "", ElneTix.LanguageAndUIStaticClass.Tooltip_tr("Viewer3"), null, null, DevComponents.DotNetBar.eTooltipColor.Lemon));
				this.superTooltip.SetSuperTooltip(this.overviewChart, new DevComponents.DotNetBar.SuperTooltipInfo("", "", ElneTix.LanguageAndUIStaticClass.Tooltip_tr("Navigator3"), null, null, DevComponents.DotNetBar.eTooltipColor.Lemon));
				this.superTooltip.SetSuperTooltip(this.seriesGrid, new DevComponents.DotNetBar.SuperTooltipInfo("", "", ElneTix.LanguageAndUIStaticClass.Tooltip_tr("Grid3"), null, null, DevComponents.DotNetBar.eTooltipColor.Lemon));
			}
			else
			{
				this.superTooltip.SetSuperTooltip(this.mainChart, null);
				this.superTooltip.SetSuperTooltip(this.overviewChart, null);
				this.superTooltip.SetSuperTooltip(this.seriesGrid, null);
			}
		}

		public void SetCurrentValuesOnChartBackground(bool _CurrentValuesOnChartBackground)
		{
			this.ShowChannelTitles = _CurrentValuesOnChartBackground;

			this.BeginPrimaryChartUpdate();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
		}

		public void SetCurrentValuesOnBalloon(bool _CurrentValuesOnBalloon)
		{
			this.ShowAnnotation = _CurrentValuesOnBalloon;

			this.BeginPrimaryChartUpdate();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
		}

		public void SetAutoSplitPosition(bool _AutoSplitPosition)
		{
			// The new flag is applied to the splitter at once, not just stored.
			this.ChannelGridAndChartSplitAutoPosition = _AutoSplitPosition;
			this.FitSplitterToGridColumns(this.ChannelGridAndChartSplitAutoPosition);
		}

		private void OnGridCellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			this.HandleGridCellAction(e.RowIndex, e.ColumnIndex);
		}
	}
}
