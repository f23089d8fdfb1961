/*
 * Loads the two menu data sets and the language column once, on first use, and routes every text
 * lookup, message box, input box and form translation through them. Each public accessor calls
 * Load first, so callers need no set-up call. IndividuaLingua and InizializzaDizionario change
 * that shared state afterwards. The dialogs here build on the same texts: a temporary text file
 * shown in the default program, and a chooser for one part of the loaded sessions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using CalneZa;
using Microsoft.VisualBasic;

namespace ElneTix
{
    /// <summary>
    /// The charting tool's texts (lang\WelneRex.SDBX and the common lang\MelsaVik.SDBX under the
    /// suite's data folder, column "L" + the "Default Language" setting) and the dialogs that show them.
    /// </summary>
    public static class LanguageAndUIStaticClass
    {
        private static DataSet applicationMenu;
        private static DataSet commonMenu;
        private static string linguaSel;

        private static void Load()
        {
            // The application menu doubles as the loaded flag, so the menu files and the registry
            // are read only once; InizializzaDizionario depends on this when it replaces that set.
            if (applicationMenu != null) return;
            applicationMenu = new DataSet();
            commonMenu = new DataSet();
            EvneZa.CaricaFileMenu("WelneRex", ref applicationMenu);
            EvneZa.CaricaFileMenu("MelsaVik", ref commonMenu);
            int id = 0;
            // A missing or non-numeric registry value leaves id at 0, so the column becomes "L0";
            // a value of 2 gives "L2".
            try { id = Convert.ToInt32(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Default Language", 0)); } catch { }
            linguaSel = "L" + id;
        }

        public static DataSet GetApplicationMenu() { Load(); return applicationMenu; }
        public static DataSet GetCommonMenu() { Load(); return commonMenu; }
        public static string GetLinguaSel() { Load(); return linguaSel; }
        /// <summary>
        /// Drops the leading "L" of the column name, so "L2" gives 2.
        /// </summary>
        public static int GetSelectedLanguage() { return Convert.ToInt32(GetLinguaSel().Substring(1)); }

        /// <summary>The "Interface" text of an ID; the ID itself where the file has none.</summary>
        public static string Tr(string id)
        {
            bool found = false;
            string text = EvneZa.GetMenuItem(GetApplicationMenu(), "Interface", GetLinguaSel(), id, "", null, ref found);
            // An unknown ID comes back unchanged, so a missing translation shows the key rather
            // than an empty text.
            return found ? text : id;
        }

        public static string Tooltip_tr(string id)
        {
            return FormAndControlModule.Gestione_ToolTip(GetApplicationMenu(), GetCommonMenu(), GetLinguaSel(), id);
        }

        public static string VoceDiDatabaseMenu(string table, string id, params string[] arg)
        {
            return EvneZa.VoceDiDatabaseMenu(GetApplicationMenu(), table, id, GetLinguaSel(), arg);
        }

        public static Dictionary<string, string> contextMenuTableAsDictionary
        {
            get
            {
                var dict = new Dictionary<string, string>();
                DataTable table = GetApplicationMenu().Tables["ContextMenu"];
                // Without a ContextMenu table, or without a column for the current language, the
                // dictionary stays empty; a repeated ID keeps the text of its last row.
                if (table != null && table.Columns.Contains(GetLinguaSel()))
                    foreach (DataRow row in table.Rows)
                        dict[Convert.ToString(row["ID"])] = Convert.ToString(row[GetLinguaSel()]);
                return dict;
            }
        }

        public static string Determina_titolo_filedialog(string id, string idDefault)
        {
            bool found = false;
            // The found flag is ignored here; idDefault is handed to the lookup as its fallback
            // text.
            return EvneZa.GetMenuItem(GetApplicationMenu(), "CmdOpenFile", GetLinguaSel(), id, idDefault, null, ref found);
        }

        public static MsgBoxResult Filtered_Gestione_MsgBox(Form owner, MsgBoxStyle style, int id, string[] arg)
        {
            return FormAndControlModule.Gestione_MsgBox(owner, Application.ProductName, GetApplicationMenu(), GetCommonMenu(), GetLinguaSel(), style, (short)id, arg);
        }

        public static string Filtered_Gestione_InputBox(Form owner, int id, string[] arg, string defaultValue, string goodkey, ref bool cancel, bool parolaMode)
        {
            return FormAndControlModule.Gestione_InputBox(owner, Application.ProductName, GetApplicationMenu(), GetCommonMenu(), GetLinguaSel(), (short)id, arg, defaultValue, goodkey, ref cancel, parolaMode).Trim();
        }

        /// <summary>Puts the texts of form name on the form and its controls, and scales its fonts.</summary>
        public static void MacroCaricaLinguaForm(Control form, string name, bool doNotChangeFont, float multiplier = 1f)
        {
            string title = EvneZa.Carico_lingua_form(GetApplicationMenu(), GetLinguaSel(), form, name, doNotChangeFont);
            // An empty title from the lookup leaves the form's existing caption.
            if (title != "") form.Text = title;
            // Only the form's own font is replaced, at its size times multiplier: 8.25 pt and 1.2
            // give 9.9 pt.
            if (multiplier != 1f) form.Font = new Font(form.Font.FontFamily, form.Font.Size * multiplier);
        }

        /// <summary>Writes the text to a temporary .txt file and opens it with the default text program.</summary>
        public static void MostraStringaInApplicazioneTxtDiDefault(string text)
        {
            // A new GUID in each name keeps one call from writing over an earlier file.
            string file = Path.Combine(Path.GetTempPath(), "WelneRex_" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(file, text);
            // A failure to start the viewer is only logged, and the file is not removed here.
            try { System.Diagnostics.Process.Start(file); } catch (Exception ex) { CommonModuleAC.SuperDebugPrint(ex.Message); }
        }

        /// <summary>Lets the user pick one part of the loaded sessions; false when cancelled or none is there.</summary>
        public static bool SelectSessionAndPartUI(Form owner, List<SessionClass> sessions, ref int sessionIndex, ref int partIndex)
        {
            // Each entry holds the session and part index of the list line at the same position,
            // so the selected line maps back to its pair.
            var items = new List<int[]>();
            using (var dlg = new Form { Text = Tr("SelectPart"), StartPosition = FormStartPosition.CenterParent, Size = new Size(420, 320) })
            {
                var list = new ListBox { Dock = DockStyle.Fill };
                var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
                for (int s = 0; s < sessions.Count; s++)
                    for (int p = 0; p < sessions[s].parti.Count; p++)
                    {
                        items.Add(new[] { s, p });
                        // Parts are shown after the session header, numbered from 1.
                        list.Items.Add(sessions[s].intestazione + " / " + (p + 1));
                    }
                if (items.Count == 0) return false;
                list.SelectedIndex = 0;
                // Setting DialogResult on a modal form closes it, so a double-click acts like OK.
                list.DoubleClick += (o, e) => dlg.DialogResult = DialogResult.OK;
                dlg.Controls.Add(list);
                dlg.Controls.Add(ok);
                dlg.AcceptButton = ok;
                // With a single part no dialog is shown, and that part is chosen at once.
                if (items.Count > 1 && dlg.ShowDialog(owner) != DialogResult.OK) return false;
                sessionIndex = items[list.SelectedIndex][0];
                partIndex = items[list.SelectedIndex][1];
                return true;
            }
        }
    

        // The names the oscilloscope (033) calls.
        public static string AppTitle = "";

        public static int Selected_Language
        {
            get { return GetSelectedLanguage(); }
        }

        /// <summary>A language index, or -1 for the one in the registry.</summary>
        public static void IndividuaLingua(int language)
        {
            // Load runs first so that a later lazy load cannot overwrite the chosen column; any
            // negative value keeps the registry language.
            Load();
            if (language >= 0) linguaSel = "L" + language;
        }

        /// <summary>Takes the program's own menu file (lang\name.SDBX) as the application menu.</summary>
        public static void InizializzaDizionario(string menuName)
        {
            // Load must run before the replacement: otherwise the non-null set would make every
            // later Load return early, and the common menu and language would never be read.
            Load();
            applicationMenu = new DataSet();
            EvneZa.CaricaFileMenu(menuName, ref applicationMenu);
        }

        public static string TranslationBaseOnInterfaceTable(string id)
        {
            return Tr(id);
        }

        public static string tooltip_tr(string id)
        {
            return Tooltip_tr(id);
        }

        /// <summary>The "Interface" text of an ID with its arguments filled in; the ID itself where the file has none.</summary>
        public static string TranslationBaseOnInterfaceTable(string id, string[] arg)
        {
            bool found = false;
            // The same lookup as Tr, with arg passed in to fill the text's placeholders.
            string text = EvneZa.GetMenuItem(GetApplicationMenu(), "Interface", GetLinguaSel(), id, "", arg, ref found);
            return found ? text : id;
        }
    }
}
