/*
 * Handles edits made in the channel properties panel and calls from the action bar. Each handler
 * writes the new value into the selected, visible rows of the series grid, passes it on to
 * SeriesData, and then refreshes the chart. The visibility handlers follow a fixed order: lock the
 * grid events, begin a chart update, apply the change, rebuild the series and axes, refresh the
 * cursor values, end the update, restore the sort order, resync the panel, and unlock. The text
 * and combo handlers pass the selected row indices to ApplyGridChangesToSeries. When the input is
 * cleared or out of range, they only resync the panel from the selection. The file also holds the
 * one-time splitter setup, image export and column auto-sizing.
 */
using System;
using System.Linq;
using System.Windows.Forms;

using ElneTix;

using CalneZa;

namespace ZentaRio
{
	public partial class EFIChart
	{
		#region COMBOBOX EVENTS

		/// <summary>
		/// An Indeterminate state is ignored, so only an explicit checked or unchecked choice is
		/// ever written to the rows.
		/// </summary>
		private void OnChannelVisibilityChanged(object sender, EventArgs e)
		{
			if (this.channelProperties.ChannelVisibility == CheckState.Indeterminate)
				return;

			// Grid events stay locked until the last line, so the cell writes below run while the
			// grid's own handlers are held off.
			this.LockSeriesDataGridEvents(true);
			this.BeginPrimaryChartUpdate();
			this.ResetPendingIndices();

			// Only rows that are both selected and visible get the new value; rows hidden by the
			// compacted list keep their state.
			if (this.channelProperties.ChannelVisibility == CheckState.Checked)
			{
				foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
				{
					if (row.Visible)
					{
						row.Cells["VisibleC"].Value = true;
					}
				}
			}
			else if (this.channelProperties.ChannelVisibility == CheckState.Unchecked)
			{
				foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
				{
					if (row.Visible)
					{
						row.Cells["VisibleC"].Value = false;
					}
				}
			}

			// This second pass reads the values back from the cells, so SeriesData receives
			// exactly what the grid now shows.
			foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
			{
				if (row.Visible)
				{
					string Guid = Convert.ToString(row.Cells["GUIDC"].Value);
					bool Visibility = Convert.ToBoolean(row.Cells["VisibleC"].Value);

					this.SeriesData.SetSeriesVisible(Guid, Visibility);

					if (Visibility == false)
					{
						// With the compacted channel list on, a channel that has just been hidden
						// also loses its row and its selection.
						if (this.ListaCanaliCompattata == true)
						{
							row.Visible = false;
							row.Selected = false;
						}
					}
					else
					{
						if(!this.SeriesData.GetManaged(Guid))//è la prima volta che rendo visibile questo canale => gestiscilo
						{
							this.SeriesData.SetManaged(Guid, true);
						}
					}
				}
			}

			// The rebuild and the cursor refresh run inside the Begin/End chart update bracket;
			// the sort order is restored only after EndPrimaryChartUpdate.
			this.UpdateMaxLabelLengths();
			this.RegenChartSeriesAndAxesVisibility_WithChartUpdate();
			this.SetSeriesSegment();
			this.RaiseSeriesChanged();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
			this.RestoreGridSortOrder();
			this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			this.LockSeriesDataGridEvents(false);
		}

		/// <summary>
		/// Follows the same lock, update and restore sequence as OnChannelVisibilityChanged, but on
		/// the AxisIsVisibleC column. It never hides rows, never touches the managed flag and does
		/// not recompute label lengths.
		/// </summary>
		private void OnAxisVisibilityChanged(object sender, EventArgs e)
		{
			if (this.channelProperties.AxisVisibility == CheckState.Indeterminate)
				return;

			this.LockSeriesDataGridEvents(true);
			this.BeginPrimaryChartUpdate();
			this.ResetPendingIndices();

			if (this.channelProperties.AxisVisibility == CheckState.Checked)
			{
				foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
				{
					if (row.Visible)
					{
						row.Cells["AxisIsVisibleC"].Value = true;
					}
				}
			}
			else if (this.channelProperties.AxisVisibility == CheckState.Unchecked)
			{
				foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
				{
					if (row.Visible)
					{
						row.Cells["AxisIsVisibleC"].Value = false;
					}
				}
			}

			foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
			{
				if (row.Visible)
				{
					string Guid = Convert.ToString(row.Cells["GUIDC"].Value);
					bool AxisIsVisible = Convert.ToBoolean(row.Cells["AxisIsVisibleC"].Value);
					this.SeriesData.SetAxisVisible(Guid, AxisIsVisible);
				}
			}

			this.RegenChartSeriesAndAxesVisibility_WithChartUpdate();
			this.SetSeriesSegment();
			this.RaiseSeriesChanged();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
			this.RestoreGridSortOrder();
			this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			this.LockSeriesDataGridEvents(false);
		}

		#endregion COMBOBOX EVENTS

		#region TEXTBOX EVENTS

		private void OnMinimumChanged(object sender, EventArgs e)
		{
			// The indices are captured before the check, but they are used only when a value is
			// applied.
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			// A non-empty minimum is parsed with ValVirgole and written to MinimumC for every
			// selected row. A cleared field only repopulates the panel from the current selection.
			if (this.channelProperties.MinimumIsCleared() == false)
			{
				bool ValoreAssegnato = false;
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "MinimumC", StringModule.ValVirgole(this.channelProperties.MinimumString, ref ValoreAssegnato));
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		/// <summary>
		/// Mirrors OnMinimumChanged for the MaximumC column.
		/// </summary>
		private void OnMaximumChanged(object sender, EventArgs e)
		{
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			if (this.channelProperties.MaximumIsCleared() == false)
			{
				bool ValoreAssegnato = false;
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "MaximumC", StringModule.ValVirgole(this.channelProperties.MaximumString, ref ValoreAssegnato));
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		private void OnFormatChanged(object sender, EventArgs e)
		{
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			// Whitespace-only text counts as empty, so the selection's existing format is shown
			// again instead of being overwritten.
			if (this.channelProperties.Format.Trim() != "")
			{
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "FormatC", this.channelProperties.Format);
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		private void SegmentComboBox_SelectedValueChanged(object sender, EventArgs e)
		{
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			// The value -1 and anything outside 1..5 both just resync the panel. For example,
			// SegmentValue 3 writes the string "3" to SegmentC, while 0 or 6 changes nothing.
			if (this.channelProperties.SegmentValue == -1)
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
			else if (this.channelProperties.SegmentValue >= 1 && this.channelProperties.SegmentValue <= 5)
			{
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "SegmentC", this.channelProperties.SegmentValue.ToString());
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		private void OnLineThicknessChanged(object sender, EventArgs e)
		{
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			// Uses the same 1..5 rule as the segment combo. Only a thickness in range reaches
			// ThicknessC, written as text.
			if (this.channelProperties.LineThicknessValue == -1)
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
			else if (this.channelProperties.LineThicknessValue >= 1 && this.channelProperties.LineThicknessValue <= 5)
			{
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "ThicknessC", this.channelProperties.LineThicknessValue.ToString());
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		private void OnLineTypeChanged(object sender, EventArgs e)
		{
			var SelectedRowsINDEXES = this.GetSelectedRowIndices().ToList();
			if (this.channelProperties.LineTypeText.Trim() != "")
			{
				this.ApplyGridChangesToSeries(SelectedRowsINDEXES, "LineTypeC", this.channelProperties.LineTypeText);
			}
			else
			{
				this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			}
		}

		#endregion TEXTBOX EVENTS

		#region ACTIONBAR EXTERNAL CALLS

		/// <summary>
		/// Each visible selected row is flipped on its own. With one shown and one hidden channel
		/// selected, both swap states; they are not set to a common value.
		/// </summary>
		public void ChangeVisibilityOfSelectedChannels()
		{
			this.LockSeriesDataGridEvents(true);
			this.ResetPendingIndices();

            foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
            {
                if (row.Visible)
                {
                    string Guid = Convert.ToString(row.Cells["GUIDC"].Value);

                    bool oldVisibility = Convert.ToBoolean(row.Cells["VisibleC"].Value);

                    bool newVisibility = !oldVisibility;

                    row.Cells["VisibleC"].Value = newVisibility;

                    this.SeriesData.SetSeriesVisible(Guid, newVisibility);

                    if (newVisibility == false)//nuova impostazione = non visibile
                    {
                        if (this.ListaCanaliCompattata == true)
                        {
                            row.Visible = false;
                            row.Selected = false;
                        }
                    }

					// RaiseSeriesChanged fires once per toggled row, not once for the whole
					// selection.
					this.RaiseSeriesChanged();
                }

				// This rebuild and SetSeriesSegment sit outside the row.Visible check, so they run
				// once for every selected row, visible or not.
				this.RegenChartSeriesAndAxesVisibility_WithChartUpdate();
				this.SetSeriesSegment();
			}
			this.UpdateMaxLabelLengths();
			// The chart update bracket here covers only the cursor refresh, not the visibility
			// changes above.
			this.BeginPrimaryChartUpdate();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
			this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			this.LockSeriesDataGridEvents(false);
		}

		/// <summary>
		/// The grid holds 1-based segment numbers and SeriesData holds 0-based ones.
		/// OneBasedTargetSegment 2 writes "2" to SegmentC and passes 1 to SetSegment.
		/// </summary>
		public void MoveSelectedChannelsToSegment(int OneBasedTargetSegment)
		{
			this.LockSeriesDataGridEvents(true);
			this.ResetPendingIndices();

            foreach (DataGridViewRow row in this.seriesGrid.SelectedRows)
            {
                if (row.Visible)
                {
                    int ZeroBasedTargetSegment = OneBasedTargetSegment - 1;

                    row.Cells["SegmentC"].Value = OneBasedTargetSegment.ToString();
                    string Guid = Convert.ToString(row.Cells["GUIDC"].Value);

					this.SeriesData.SetSegment(Guid, ZeroBasedTargetSegment);

					// Routes the edited SegmentC cell through the normal cell-edit path, so the
					// series sees the same change a manual grid edit would give.
					this.ApplyGridCellEdit(row.Cells["SegmentC"].RowIndex, row.Cells["SegmentC"].ColumnIndex);
                }
            }

			this.SetSeriesSegment();
			// The chart is invalidated before the cursor refresh so the moved channels are
			// repainted in their new segments.
			this.mainChart.Invalidate();
			this.BeginPrimaryChartUpdate();
			this.RefreshCursorValues(-1);
			this.EndPrimaryChartUpdate();
			this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
			this.LockSeriesDataGridEvents(false);
		}

		#endregion ACTIONBAR EXTERNAL CALLS

		/// <summary>
		/// Runs once only: channelSplitterHandlerAttached is set after the splitter handler is attached, so later calls
		/// neither re-apply the layout nor attach the handler again.
		/// </summary>
		public void SetSplitter()
		{
			if (this.channelSplitterHandlerAttached == false)
			{
				this.Apply_CurrentFormLayout();
				this.FitSplitterToGridColumns(this.ChannelGridAndChartSplitAutoPosition);
				this.ChannelSplitter.SplitterMoved += this.OnChannelSplitterMoved;
				this.channelSplitterHandlerAttached = true;
			}
		}

		/// <summary>
		/// Shows a save dialog with six image filters. The saved PictureExtension setting is placed
		/// first; an unknown setting falls back to the PNG-first order.
		/// </summary>
		public void ExportImage()
		{
			SaveFileDialog dialog_Esporta_Immagini = new SaveFileDialog();
			string defaultPictureType = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureExtension", "PNG").settingValue;
			string[] extensionList = null;
			Array.Resize(ref extensionList, 6);
			// Only the chosen default moves to slot 0; the others keep their relative order. For
			// "JPG" the list becomes JPG, PNG, BMP, TIF, EMF, SVG.
			switch (defaultPictureType)
			{
				case "PNG":
					extensionList[0] = "PNG";
					extensionList[1] = "BMP";
					extensionList[2] = "JPG";
					extensionList[3] = "TIF";
					extensionList[4] = "EMF";
					extensionList[5] = "SVG";
					break;
				case "BMP":
					extensionList[1] = "PNG";
					extensionList[0] = "BMP";
					extensionList[2] = "JPG";
					extensionList[3] = "TIF";
					extensionList[4] = "EMF";
					extensionList[5] = "SVG";
					break;
				case "JPG":
					extensionList[1] = "PNG";
					extensionList[2] = "BMP";
					extensionList[0] = "JPG";
					extensionList[3] = "TIF";
					extensionList[4] = "EMF";
					extensionList[5] = "SVG";
					break;
				case "TIF":
					extensionList[1] = "PNG";
					extensionList[2] = "BMP";
					extensionList[3] = "JPG";
					extensionList[0] = "TIF";
					extensionList[4] = "EMF";
					extensionList[5] = "SVG";
					break;
				case "EMF":
					extensionList[1] = "PNG";
					extensionList[2] = "BMP";
					extensionList[3] = "JPG";
					extensionList[4] = "TIF";
					extensionList[0] = "EMF";
					extensionList[5] = "SVG";
					break;
				case "SVG":
					extensionList[1] = "PNG";
					extensionList[2] = "BMP";
					extensionList[3] = "JPG";
					extensionList[4] = "TIF";
					extensionList[5] = "EMF";
					extensionList[0] = "SVG";
					break;
				default:
					extensionList[0] = "PNG";
					extensionList[1] = "BMP";
					extensionList[2] = "JPG";
					extensionList[3] = "TIF";
					extensionList[4] = "EMF";
					extensionList[5] = "SVG";
					break;
			}

			string customFilter = "";
			// Joins entries as "Name (*.EXT)|*.EXT" pairs separated by "|", for example "PNG File
			// PNG (*.PNG)|*.PNG|BMP File BMP (*.BMP)|*.BMP".
			for (int i = 0, loopTo = extensionList.Length - 1; i <= loopTo; i++)
			{
				if (i > 0) customFilter += "|";
				customFilter += extensionList[i] + " File " + extensionList[i] + " (*." + extensionList[i] + ")|*." + extensionList[i];
			}
			dialog_Esporta_Immagini.Filter = customFilter;
			dialog_Esporta_Immagini.RestoreDirectory = true;
			dialog_Esporta_Immagini.Title = LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_IMAGE_TITLE", "");
			dialog_Esporta_Immagini.DefaultExt = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureExtension", "PNG").settingValue;
			// The start folder is looked up from the first ChartName entry, upper-cased. If that
			// lookup gives an empty string, the stored PictureDirectory setting is used.
			string pictureDirectory = FileModule.GetPath(this.ChartName[0].ToUpper());
			if (pictureDirectory == "")
			{
				pictureDirectory = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureDirectory", "").settingValue;
			}
			dialog_Esporta_Immagini.InitialDirectory = pictureDirectory;

			if (dialog_Esporta_Immagini.ShowDialog(this) == DialogResult.OK)
			{
				string newPath = dialog_Esporta_Immagini.FileName;
				// The chosen extension, upper-cased without its dot (".jpg" becomes "JPG"), and
				// the folder are stored so the next export opens with them as defaults.
				SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("PictureExtension", new CalneZa.JalroTec(System.IO.Path.GetExtension(newPath).ToUpper().Replace(".", "")));
				SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("PictureDirectory", new CalneZa.JalroTec(System.IO.Path.GetDirectoryName(newPath)));
				this.mainChart.SaveToFile(newPath);
			}
			dialog_Esporta_Immagini.Dispose();
		}

		/// <summary>
		/// The stream is passed straight to the chart and is not replaced, so the caller's
		/// MemoryStream receives the image at the requested size.
		/// </summary>
		public void SaveImageToStream(ref System.IO.MemoryStream stream, int Width, int Height)
		{
			this.mainChart.SaveToStream(stream, Width, Height);
		}

		private void OnGridVisibleChanged(object sender, EventArgs e)
		{
			this.AutoResizeGridColumns();
		}

		private void AutoResizeGridColumns()
		{
			// Columns are auto-sized only while the grid is visible; a hidden grid keeps its
			// current widths until it is shown.
			if (this.seriesGrid.Visible)
			{
				this.seriesGrid.AutoResizeColumns();
			}
		}
	}
}
