/*
 * Handles the chart control's toolbar, template and splitter events and exposes a few properties
 * to the owner. Export writes the layout dataset from BuildLayoutTemplateDataSet to an XML file.
 * Both export and import remember the chosen folder in the "TemplateDirectory" setting and
 * register layouts through LoadLayoutFile, then persist the list with SaveLayoutCatalog. The
 * orientation, split distances and details-splitter expanded state are kept in general settings,
 * which Apply_CurrentFormLayout and FitSplitterToGridColumns run after. The file-properties
 * handler builds a text report for the left chart and, when two charts are loaded, also the right
 * one.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using ElneTix;
using CalneZa;
using static ElneTix.CommonEnums;
using static ElneTix.CommonStructures;
using DevComponents.DotNetBar.Controls;
using DataSetWrappers;

#endregion

namespace ZentaRio
{
	/// <summary>
	/// Interface for chart control outside of owner.
	/// </summary>
	public partial class EFIChart : UserControl
	{
		/// <summary>
		/// Should bands be shown on chart.
		/// </summary>
		public bool ShowMarkerBands
		{
			// The property is write-only; its current value is read back from showMarkerBands.
			set
			{
				// The value is also kept in showMarkerBands, and then band visibility is applied from
				// it.
				showMarkerBands = value;
				SetBandsVisible(showMarkerBands);
			}
		}
        /// <summary>
        /// Filename id for chartfiles.
        /// </summary>
        public string ChannelFileId
        {
            get
            {
                // The property is read-only, so the owner can read the id but never set it.
                return channelFileId;
            }
        }
        /// <summary>
        /// On Export template.
        /// </summary>
        /// <param name="sender">sender object</param>
        /// <param name="e">eventargs</param>
		void ExportTemplate(object sender, EventArgs e)
		{
		    // BuildLayoutTemplateDataSet gets the dataset by ref, so whatever it leaves in ds is
		    // what gets written to the file below.
		    DataSet ds = new DataSet();
		    BuildLayoutTemplateDataSet(ref ds);
		    // index stays 0 unless a template with the same name is found. The search loop starts
		    // at 1, so 0 always means "add as new".
		    int index = 0;
		    // The suggested file name is the text of the current template, so the combo box must
		    // have a selected item here.
		    string filename = TemplateComboBox.SelectedItem.ToString();
            // The save dialog suggests the selected template's name and opens in the saved
            // template folder. Its filter is built as "ext (*.ext)|*.ext" from indexFileExtension.
            // filename comes back by ref with the chosen path, and nothing happens unless the
            // dialog returns true.
            if (DialogModule.SalvaFile(ownerForm, ref filename, LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_TEMPLATE_TITLE", ""), filename, indexFileExtension.Replace(".", ""),
                indexFileExtension.Replace(".", "") + " (*" + indexFileExtension + ")|*" + indexFileExtension,
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("TemplateDirectory", "").settingValue, true))
            {
                //
                //cerca se esiste un template omonimo
                //
                for (int i = 1; i < TemplateComboBox.Items.Count; i++)
                {
                    // The match is case-insensitive on the file name without folder or extension.
                    // For example, a chosen path ending in "Brakes" plus an extension matches an
                    // item "BRAKES".
                    if (Path.GetFileNameWithoutExtension(filename).ToUpper() == TemplateComboBox.Items[i].ToString().ToUpper())
                    {
                        index = i;
                        break;
                    }
                }
                // The folder of the chosen file becomes the start folder for the next template
                // dialog.
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("TemplateDirectory", new JalroTec(FileModule.GetPath(filename)));
                // The schema is written along with the data so the file carries its column
                // definitions when it is read back.
                ds.WriteXml(filename, XmlWriteMode.WriteSchema);
                ds.Dispose();
                // A same-named template replaces its entry in dataSources at the combo index, so
                // dataSources and the combo items must stay index-aligned.
                if (index > 0)
                {
                    //
                    //salva un template omonimo
                    //
                    DataSetSnapshot template;
                    // The stored entry gets the full path as its label and the new dataset, and is
                    // then written back into dataSources.
                    template = (DataSetSnapshot)dataSources[index];
                    template.Label = filename;
                    template.SnapshotData = ds;
                    dataSources[index] = template;
                    //
                    SaveLayoutCatalog();
                }
                else
                {
                    //
                    //aggiunge un nuovo template
                    //
                    int lsindex = -1;
                    // The file just written is loaded as a new layout. LoadLayoutFile sets lsindex
                    // to the new entry's position, or leaves it at -1, and the catalog is saved
                    // only when an entry was added.
                    if (LoadLayoutFile(false, filename, ref lsindex, false))
                    {
                        if (lsindex != -1)
                            SaveLayoutCatalog();
                    }
                }
            }
        }
        /// <summary>
        /// on import template.
        /// </summary>
        /// <param name="sender">sender object</param>
        /// <param name="e">eventargs</param>
		void ImportTemplate(object sender, EventArgs e)
		{
			// This one-element array holds a null first element, which seeds the dialog's default
			// name. The dialog then refills the array by ref with the chosen paths.
			string[] filesname = new string[0];
			Array.Resize(ref filesname, 1);
            // The three accepted extensions are stripped of their dot and joined into one filter
            // entry under a localized label, in the form "label|*.a;*.b;*.c".
            string[] extension = new string[] {dataFileExtension.Replace(".",""), indexFileExtension.Replace(".",""), catalogFileExtension.Replace(".","") };
            string filter = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "LayoutTemplate", null) + "|*." + extension[0] + ";*." + extension[1] + ";*." + extension[2];
            if (DialogModule.ApriFile(ownerForm, ref filesname, LanguageAndUIStaticClass.Determina_titolo_filedialog("IMPORT_TEMPLATE_TITLE", ""), filesname[0], indexFileExtension.Replace(".", ""),
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("TemplateDirectory", "").settingValue, filter, true))
            {
                // The folder of the first chosen file is saved as the template folder.
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("TemplateDirectory", new JalroTec(FileModule.GetPath(filesname[0])));
                for (int i = 0; i < filesname.Length; i++)
                {
                    string filename = filesname[i];
                    // The extension is upper-cased and compared with the stored extension strings,
                    // which include the dot. Data and index files are loaded as single layouts.
                    if (Path.GetExtension(filename).ToUpper() == dataFileExtension || Path.GetExtension(filename).ToUpper() == indexFileExtension)
                    {
                        int index = -1;
                        if (LoadLayoutFile(false, filename, ref index, false))
                        {
                            // Only the last chosen file's layout is selected, so the chart
                            // switches once after all files are added.
                            if (i == filesname.Length - 1 && index != -1)
                            {
                                SelectLayout(index, true, true, true);
                            }
                        }
                    }
                    else if (Path.GetExtension(filename).ToUpper() == catalogFileExtension)
                    {
                        // A catalog file lists one layout path per line.
                        string[] paths = new string[0];
                        try
                        {
                            // Each listed path is loaded in turn without selecting it, and a path
                            // that fails to load does not stop the rest.
                            paths = File.ReadAllLines(filename);
                        }
                        catch (Exception ex)
                        {
                            // If the catalog can't be read, the error is shown and the import
                            // goes on with the remaining files.
                            MessageBox.Show(ex.Message);
                            continue;
                        }
                        for (int ii = 0; ii < paths.Length; ii++)
                        {
                            string path = paths[ii];
                            int index = -1;
                            LoadLayoutFile(false, path, ref index, false);
                        }
                    }
                }
            }
            // The catalog is saved whether or not the dialog was confirmed.
            SaveLayoutCatalog();
        }
        /// <summary>
        /// on show doc information in a textdialog.
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">EventArgs</param>
		void ShowFileProperties(object sender, EventArgs e)
		{
            // The left-side section is built when at least one chart is loaded, and the right-side
            // section only when ChartCount is 2.
            int count = 0;
            SIDE side;
			string txt;
			txt = "";
			if (ChartCount > 0)
			{
                txt = txt + LanguageAndUIStaticClass.Tr("MainFileProperties") + "\r\n";
				txt = txt + "\r\n";
				side = SIDE.LEFT;
                txt = txt + ChartName[(int)side] + "\r\n" + LanguageAndUIStaticClass.Tr("Part") + ":" + PartIndex[(int)side].ToString().Trim() + "\r\n";
				// The left side shows a duration line only for a positive duration, while the
				// right side always shows one.
				if (Duration[(int)side] > 0)
				{
					bool maggiore = false;
					string durata = ProjectLibrary.StringTimeFromSeconds(Duration[(int)side], ref maggiore);
                    // When the formatted time equals the literal "00.", the duration is written
                    // instead in seconds. It uses significant decimals limited by
                    // tolleranzaTempiCifre, with "." as separator and an " s" suffix.
                    if (durata == "00.")
                        txt = txt + LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(Duration[(int)side], ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + " s\r\n";
                    else
                        txt = txt + LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + durata + "\r\n";
                }
                count = 0;
                // The loop counts the series that are managed and belong to this side, iterating
                // over a copy of the dictionary's keys.
                foreach (string seriesname in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {                    
                    if (SeriesData.GetManaged(seriesname) && SeriesData.GetSide(seriesname) == side)
                        count += 1;
                }
				txt = txt + LanguageAndUIStaticClass.Tr("Channel_Count") + ":   " + count.ToString() + "\r\n";
				txt = txt + "\r\n";
				// The MDF metadata block is added only when its filled flag is set for this side.
				if (PartMDFInfoParteIsFilled[(int)side])
				{
                    txt = txt + LanguageAndUIStaticClass.Tr("MDFProperties") + "\r\n";
					txt = txt + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_Author") + ":   " + PartMDFInfoParte[(int)side].author + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_DateAndTime") + ":   " + PartMDFInfoParte[(int)side].datev + " " + PartMDFInfoParte[(int)side].timev + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_mdfFileVersion") + ":   " + PartMDFInfoParte[(int)side].mdfFileVersion + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_measurementObj") + ":   " + PartMDFInfoParte[(int)side].measurementObj + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_organization") + ":   " + PartMDFInfoParte[(int)side].organization + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_programIdentifier") + ":   " + PartMDFInfoParte[(int)side].programIdentifier + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_project") + ":   " + PartMDFInfoParte[(int)side].project + "\r\n";
					txt = txt + "\r\n";
				}
				// The notes section is skipped when the description is empty.
				if (PartDescription[(int)side] != "")
				{
                    txt = txt + LanguageAndUIStaticClass.Tr("Notes") + "\r\n";
					txt = txt + "\r\n";
					txt = txt + PartDescription[(int)side] + "\r\n";
					txt = txt + "\r\n";
				}
			}
			if (ChartCount == 2)
			{
				side = SIDE.RIGHT;
				txt = txt + "\r\n";
				txt = txt + "\r\n";
                txt = txt + LanguageAndUIStaticClass.Tr("ComparedFileProperties") + "\r\n";
				txt = txt + "\r\n";
				txt = txt + ChartName[(int)side] + "\r\n" + LanguageAndUIStaticClass.Tr("Part") + ":" + PartIndex[(int)side].ToString().Trim() + "\r\n";
				bool maggiore = false;
				string durata = ProjectLibrary.StringTimeFromSeconds(Duration[(int)side], ref maggiore);
                if (durata == "00.")
                    txt = txt + LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(Duration[(int)side], ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + " s\r\n";
                else
                    txt = txt + LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + durata + "\r\n";
                count = 0;
                foreach (string seriesname in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetManaged(seriesname) && SeriesData.GetSide(seriesname) == side)
                        count += 1;
                }
                txt = txt + LanguageAndUIStaticClass.Tr("Channel_Count") + ":   " + count.ToString() + "\r\n";
				txt = txt + "\r\n";
				if (PartMDFInfoParteIsFilled[(int)side])
				{
                    txt = txt + LanguageAndUIStaticClass.Tr("MDFProperties") + "\r\n";
					txt = txt + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_Author") + ":   " + PartMDFInfoParte[(int)side].author + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_DateAndTime") + ":   " + PartMDFInfoParte[(int)side].datev + " " + PartMDFInfoParte[(int)side].timev + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_mdfFileVersion") + ":   " + PartMDFInfoParte[(int)side].mdfFileVersion + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_measurementObj") + ":   " + PartMDFInfoParte[(int)side].measurementObj + "\r\n";                    
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_organization") + ":   " + PartMDFInfoParte[(int)side].organization + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_programIdentifier") + ":   " + PartMDFInfoParte[(int)side].programIdentifier + "\r\n";
                    txt = txt + LanguageAndUIStaticClass.Tr("Part_project") + ":   " + PartMDFInfoParte[(int)side].project + "\r\n";
					txt = txt + "\r\n";
				}
				if (PartDescription[(int)side] != "")
				{
                    txt = txt + LanguageAndUIStaticClass.Tr("Notes") + "\r\n";
					txt = txt + "\r\n";
					txt = txt + PartDescription[(int)side] + "\r\n";
					txt = txt + "\r\n";
				}
			}
			// The owner form is disabled around the call that shows the text, then re-enabled.
			ownerForm.Enabled = false;
			ElneTix.LanguageAndUIStaticClass.MostraStringaInApplicazioneTxtDiDefault(txt);
			ownerForm.Enabled = true;
		}
		void OnLayoutPlaceholder(object sender, EventArgs e)
		{
		}
		void OnRedrawPlaceholder(object sender, EventArgs e)
		{

		}
		void OnChannelListToggled(object sender, EventArgs e)
		{
			// The call switches the channel list to the opposite compact state. The splitter is
			// then refitted to the grid columns, and channelLayoutChanged subscribers are notified
			// last.
			if (ListaCanaliCompattata)
				EspandiCanali();
			else
				CompattaCanali();
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
			if (channelLayoutChanged != null)
				channelLayoutChanged.Invoke(this, EventArgs.Empty);
		}
		void OnDetailsToggled(object sender, EventArgs e)
		{
			// The call switches the details list to the opposite compact state and then notifies
			// compactDetailsEventHandler subscribers.
			if (ListaDettagliCompattata)
				EspandiDettagli();
			else
				CompattaDettagli();
			if (compactDetailsEventHandler != null)
				compactDetailsEventHandler.Invoke(this, EventArgs.Empty);
        }
        void OnSplitOrientationChanged(object sender, EventArgs e)
        {
            // ApplyDetailsSplitterLimits is detached first, so setting Expanded below does not run
            // it during the layout change. The flag guards the removal, and the handler is
            // attached again at the end so only one subscription stays.
            if (detailsSplitterHandlerAttached)
                DetailsSplitter.ExpandedChanged -= ApplyDetailsSplitterLimits;
            int savedScreenOrientation;
            // A failed parse leaves 0, which is Orientation.Horizontal, so a bad value is treated
            // as horizontal and switched to vertical.
            int.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", ((int)System.Windows.Forms.Orientation.Vertical).ToString()).settingValue, out savedScreenOrientation);
            // The stored orientation is toggled. Leaving vertical saves the vertical split
            // distance, but only while the splitter is expanded; leaving horizontal always saves
            // the horizontal distance.
            if ((Orientation)savedScreenOrientation == Orientation.Vertical)
            {
                if (ChannelSplitter.Expanded)
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_VSplitterDistance", new JalroTec(ChannelSplitter.SplitPosition.ToString()));
                string currentConfiguration = ((int)Orientation.Horizontal).ToString();
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_CurrentOrientation", new JalroTec(currentConfiguration));
            }
            else
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new JalroTec(ChannelSplitter.SplitPosition.ToString()));
                string currentConfiguration = ((int)Orientation.Vertical).ToString();
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_CurrentOrientation", new JalroTec(currentConfiguration));
            }
            // The layout is applied only after the new orientation is stored.
            Apply_CurrentFormLayout();

            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
            // The expanded state is restored from its setting, which ApplyDetailsSplitterLimits
            // writes as "True" or "False".
            DetailsSplitter.Expanded = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", Boolean.FalseString).settingValue == Boolean.TrueString ? true : false;
            DetailsSplitter.ExpandedChanged += new ExpandChangeEventHandler(ApplyDetailsSplitterLimits);
            detailsSplitterHandlerAttached = true;
        }
        void OnShowFirstCursor(object sender, EventArgs e)
        {
            // The first cursor becomes the last-used one only when there is at least one series.
            if (SeriesData.Count() > 0)
            {
                SetLastUsedCursorIndex(0);
            }
        }
        void OnShowSecondCursor(object sender, EventArgs e)
        {
            // The second cursor also requires two active cursors.
            if (SeriesData.Count() > 0 && ActiveCursorCount == 2)
            {
                SetLastUsedCursorIndex(1);
            }
        }

        void OnDetailsExpandedChanged(object sender, ExpandedChangeEventArgs e)
        {
            FitSplitterToGridColumns(ChannelGridAndChartSplitAutoPosition);
        }

        void OnChannelSplitterMoved(object sender, SplitterEventArgs e)
        {
            // A left dock is the vertical arrangement, where the split distance is saved only
            // while expanded. Any other dock forces the splitter open instead.
            if (ChannelSplitter.Dock == System.Windows.Forms.DockStyle.Left)
            {
                if (ChannelSplitter.Expanded)
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_VSplitterDistance", new JalroTec(ChannelSplitter.SplitPosition.ToString()));
                ChannelSplitter.Enabled = true;
            }
            else
                ChannelSplitter.Expanded = true;
        }
        void OnRefreshLayout(object sender, EventArgs e)
        {
            RemoveSelectedChannel();
        }
        void OnSelectionIdle(object sender, EventArgs e)
        {
        }
        void OnTemplateSelectionChanged(object sender, EventArgs e)
        {
            // A cleared selection is ignored.
            if (TemplateComboBox.SelectedItem == null)
                return;
            SelectLayout(TemplateComboBox.SelectedIndex, true, false, true);
            // Item 0 can't be removed; it is also the item the export name search never matches.
            RemoveTemplateButton.Enabled = TemplateComboBox.SelectedIndex > 0;
        }
        void OnToolStripResized(object sender, EventArgs e)
        {
            // The combo gets what is left of the strip after the fixed buttons and a 10-pixel
            // margin. For example, a 400 px strip with 150 px of buttons gives 400 - 160 = 240. If
            // nothing is left, the width becomes 0.
            int usedWidth = CursorButton.Width + ExportTemplateButton.Width + RemoveTemplateButton.Width + filterButton.Width + RightSeparator.Width + 10;
            if (MainToolStrip.Width > usedWidth)
                TemplateComboBox.Size = new Size(MainToolStrip.Width - usedWidth, TemplateComboBox.Height);
            else
                TemplateComboBox.Width = 0;
            // The strip is laid out again and repainted so the new combo width shows at once.
            MainToolStrip.PerformLayout();
            MainToolStrip.Refresh();
        }
        void OnToolStripItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
        }
        void OnChannelPaint(object sender, PaintEventArgs e)
        {
        }
        void ApplyDetailsSplitterLimits(object sender, ExpandedChangeEventArgs e)
        {
            // Minimum widths are enforced only while the splitter is expanded.
            if (DetailsSplitter.Expanded)
            {
                if (DetailsSplitter.Dock == DockStyle.Bottom)
                {
                    // The minimum split position scales with the custom font size, on a base of
                    // 11. For example, a minimum of 220 with a font size of 9 gives 220 / 11 * 9 =
                    // 180. A bottom-docked splitter uses minPanelWidth, any other dock uses
                    // defaultPanelWidth.
                    if (DetailsSplitter.SplitPosition < (int)(minPanelWidth / 11 * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier)))
                        DetailsSplitter.SplitPosition = (int)(minPanelWidth / 11 * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
                }
                else if (DetailsSplitter.SplitPosition < (int)(defaultPanelWidth / 11 * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier)))
                {
                    DetailsSplitter.SplitPosition = (int)(defaultPanelWidth / 11 * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
                }
            }
            // The expanded state is stored on every change and read back when the orientation is
            // switched.
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonPropertiesSplitterIsExpanded", new JalroTec(DetailsSplitter.Expanded));
        }
        HashSet<int> GetSelectedRowIndices()
        {
            HashSet<int> indices = new HashSet<int>();
            // An empty grid gives an empty set.
            if (seriesGrid.Rows.Count == 0)
                return indices;
            // Rows selected whole and rows of selected cells are both collected. The set removes
            // duplicates, and hidden rows are left out.
            foreach (DataGridViewRow row in seriesGrid.SelectedRows)
            {
                if (row.Visible)
                    indices.Add(row.Index);
            }
            foreach (DataGridViewCell cell in seriesGrid.SelectedCells)
            {
                if (seriesGrid.Rows[cell.RowIndex].Visible)
                    indices.Add(cell.RowIndex);
            }
            // When nothing visible is selected, the first visible row is selected in the grid and
            // returned. If no row is visible, the set stays empty.
            if (indices.Count == 0)
            {
                for (int i = 0; i < seriesGrid.Rows.Count; i++)
                {
                    DataGridViewRow row = seriesGrid.Rows[i];
                    if (row.Visible)
                    {
                        indices.Add(row.Index);
                        seriesGrid.Rows[row.Index].Selected = true;
                        break;
                    }
                }
            }
            return indices;
        }
        void OnDetailsSplitterMoved(object sender, SplitterEventArgs e)
        {
        }
        protected override void Dispose(bool disposing)
        {
            // The designer components are disposed only on an explicit dispose, not from a
            // finalizer.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
    }
}
