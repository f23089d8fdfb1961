using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using static ValnoTix.Types;
using EditSelectContracts;


namespace ValnoTix
{
    /// <summary>
    /// Two-column settings panel on a DataGridView: column 0 holds descriptions, column 1 holds
    /// values. Every item row's Tag holds its PROPERTYCONTROL_ITEMTYPE, and many handlers rely on
    /// that. Rows are never removed, so row indexes handed out by the Add...Row methods stay valid
    /// for as long as the control exists.
    /// </summary>
    public class PropertyControl : UserControl
    {
        #region Private Fields

        private Dictionary<string, string> translatedString;
        private int lastSelectedRowIndex;
        private int lastSelectedColumnIndex;
        private ContextMenu DataGridViewTextBoxContextMenu;
        private int rowDefaultHeight;
        private bool eventsEnabled;
        private Dictionary<int, propertyGroup> groups;
        private Color disabledControlBackColor;
        private Color disabledControlForeColor;
        private Color enabledControlForeColor;
        private Color enabledControlBackColor;
        private float fontScale;

        private int latestGroupEnumIndex;
        private propertyGroup latestgroup;
        private int latestItemEnumIndex;
        private propertyItem latestItem;
        private string latestsubcontrolname;
        private string latesteventname;
        private object latestnewvalue;

        private Timer refreshTimer;

        private IContainer components;
        private DataGridView propertyGrid;
        private TableLayoutPanel MainLayout;
        private Label TitleLabel;
        private DataGridViewTextBoxColumn LabelColumn;
        private DataGridViewTextBoxColumn ValueColumn;
        private ContextMenuStrip MainContextMenuStrip;
        private ToolStripMenuItem cUTToolStripMenuItem;
        private ToolStripMenuItem cOPYToolStripMenuItem;
        private ToolStripMenuItem pASTEToolStripMenuItem;

        #endregion Private Fields

        #region Public Fields

        public Color enabledControlErrorBackColor;
        public Color disabledControlErrorBackColor;

        #endregion Public Fields

        #region Events and Properties

        public event EventHandler SomethingHasHappened;

        public float FontScale
        {
            get { return this.fontScale; }
        }

        public Color EnabledControlForeColor
        {
            get { return this.enabledControlForeColor; }
        }

        public Color EnabledControlBackColor
        {
            get { return this.enabledControlBackColor; }
        }

        public Color DisabledControlBackColor
        {
            get { return this.disabledControlBackColor; }
        }

        public Color DisabledControlForeColor
        {
            get { return this.disabledControlForeColor; }
        }

        #endregion Events and Properties

        #region Constructors

        public PropertyControl()
        {
            InitializeComponent();
            this.lastSelectedRowIndex = -1;
            this.lastSelectedColumnIndex = -1;
            this.disabledControlBackColor = SystemColors.Control;
            this.disabledControlForeColor = SystemColors.GrayText;
            this.enabledControlForeColor = SystemColors.WindowText;
            this.enabledControlBackColor = SystemColors.Window;
            this.enabledControlErrorBackColor = Color.Red;
            this.disabledControlErrorBackColor = SystemColors.Control;


            // Initializations need to be done here so as to be available as soon as this control is created.
            propertyGrid.DoubleBuffered(true);
            this.enabledControlForeColor = propertyGrid.DefaultCellStyle.ForeColor;
            this.enabledControlBackColor = propertyGrid.DefaultCellStyle.BackColor;

            this.rowDefaultHeight = propertyGrid.RowTemplate.Height;

            propertyGrid.Rows.Clear();

            // This timer drives ComputeHeight, which keeps floating custom editors lined up with
            // their cells. Stopping it would leave them misplaced after scrolling or resizing
            // until something else refreshes them.
            this.refreshTimer = new Timer(this.components);
            refreshTimer.Interval = 250; // every 250 ms = 4 times per second
            refreshTimer.Tick += new EventHandler(refreshTimer_Tick);
            refreshTimer.Enabled = true;

            this.translatedString = new Dictionary<string, string>();


            this.MainContextMenuStrip.Opening += new CancelEventHandler(MainContextMenuStrip_Opening);
            //
            // miCutToolStripMenuItem
            //

            cUTToolStripMenuItem.Text = Menu.TranslatedString("CUT", this.translatedString);
            this.cUTToolStripMenuItem.Visible = false;
            this.cUTToolStripMenuItem.Click += new System.EventHandler(this.miCutToolStripMenuItem_Click);

            //
            // miCopyToolStripMenuItem
            //

            cOPYToolStripMenuItem.Text = Menu.TranslatedString("COPY", this.translatedString);
            this.cOPYToolStripMenuItem.Visible = false;
            this.cOPYToolStripMenuItem.Click += new System.EventHandler(this.miCopyToolStripMenuItem_Click);

            //
            // miPasteToolStripMenuItem
            //

            pASTEToolStripMenuItem.Text = Menu.TranslatedString("PASTE", this.translatedString);
            this.pASTEToolStripMenuItem.Visible = false;
            this.pASTEToolStripMenuItem.Click += new System.EventHandler(this.miPasteToolStripMenuItem_Click);


            // The strip is never attached to the grid here. Its Opening handler only runs once
            // some other code assigns it.
            propertyGrid.ContextMenuStrip = null;


            // [8.noviembre.2021 v.3.8.1646] provisional DataGridViewTextBoxContextMenu
            this.DataGridViewTextBoxContextMenu = new ContextMenu();

            // The text-editing control gets this older-style ContextMenu, not the strip, so cut,
            // copy and paste work while a cell is being edited. Its items are used by position 0,
            // 1, 2, so the order of the adds must stay cut, copy, paste.
            MenuItem miCut = new MenuItem(Menu.TranslatedString("CUT", this.translatedString));
            miCut.Name = "miCUT";

            miCut.Click += new System.EventHandler(this.miCutToolStripMenuItem_Click);

            DataGridViewTextBoxContextMenu.MenuItems.Add(miCut);

            MenuItem miCopy = new MenuItem(Menu.TranslatedString("COPY", this.translatedString));
            miCopy.Name = "miCOPY";

            miCopy.Click += new System.EventHandler(this.miCopyToolStripMenuItem_Click);

            DataGridViewTextBoxContextMenu.MenuItems.Add(miCopy);

            MenuItem miPaste = new MenuItem(Menu.TranslatedString("PASTE", this.translatedString));
            miPaste.Name = "miPASTE";

            miPaste.Click += new System.EventHandler(this.miPasteToolStripMenuItem_Click);

            DataGridViewTextBoxContextMenu.MenuItems.Add(miPaste);
        }

        #endregion Constructors

        #region Public Methods

        public void Init(string title, float _fontscale, Dictionary<string, string> IN_translatedstring)
        {
            // Events stay off while rows are built, so filling initial values raises no
            // SomethingHasHappened. They are only turned back on after the last row is added.
            this.eventsEnabled = false;

            this.translatedString = IN_translatedstring;

            this.fontScale = _fontscale;


            // Title and cell fonts are multiplied by fontScale. Init should run only once, because
            // each call scales the current sizes again.
            float newSize = (float)(TitleLabel.Font.Size * this.fontScale);
            TitleLabel.Font = new System.Drawing.Font(TitleLabel.Font.FontFamily, newSize);
            MainLayout.RowStyles[0].Height = (MainLayout.RowStyles[0].Height * this.fontScale);


            newSize = (float)(propertyGrid.DefaultCellStyle.Font.Size * this.fontScale);
            propertyGrid.DefaultCellStyle.Font = new System.Drawing.Font(propertyGrid.DefaultCellStyle.Font.FontFamily, newSize);

            // Rows use 90% of the scaled height, with a 20-pixel floor. Example: a template height
            // of 22 at scale 1.0 gives 19.8, cast to 19, which is then raised to 20.
            int _rtheight = (int)((this.propertyGrid.RowTemplate.Height) * this.fontScale * 0.9);

            if (_rtheight < 20) _rtheight = 20; // minimum

            propertyGrid.RowTemplate.Height = _rtheight;

            this.rowDefaultHeight = propertyGrid.RowTemplate.Height;


            this.TitleLabel.Text = title;

            // An empty title gives no header strip: the label is hidden and its layout row
            // collapses to 0 height.
            if (title == "")
            {
                this.TitleLabel.Visible = false;
                MainLayout.RowStyles[0].Height = 0;
            }
        }

        /// <summary>
        /// This must run once, after Init and on an empty grid. A second call would append
        /// duplicate rows and reassign every row index.
        /// </summary>
        public void AddGroups(Dictionary<int, propertyGroup> _groups)
        {
            this.groups = _groups;

            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                // Rows are appended in dictionary enumeration order, with each group's header row
                // first and then its items. The "until the next GROUPTITLE row" scans elsewhere
                // depend on this layout, so a group's items must always sit directly under its
                // header.
                GroupKeyValue.Value.PropertyControlAssignedIndex = AddSubTitleRow(GroupKeyValue.Value.Description);
                GroupKeyValue.Value.Uivisible = true;

                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    // The following instructions are required because groups are not visible at beginning but they could become visible if one of its items is tagged as logically visible.

                    switch (ItemKeyValue.Value.PropertyItemType)
                    {
                        case PROPERTYCONTROL_ITEMTYPE.LABEL:
                            ItemKeyValue.Value.SetAssignedIndex(AddLabelRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullString(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.TEXT:
                            ItemKeyValue.Value.SetAssignedIndex(AddTextRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullString(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                            ItemKeyValue.Value.SetAssignedIndex(AddTrueFalseCheckBoxRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullBoolean(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                            ItemKeyValue.Value.SetAssignedIndex(AddThreeStateCheckBoxRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullCheckState(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.COMBOBOX:
                            ItemKeyValue.Value.SetAssignedIndex(AddComboBoxRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullStringList(ItemKeyValue.Value.GetValues()), ObjectUtilities.NotNullString(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.CUSTOM:
                            ItemKeyValue.Value.SetAssignedIndex(AddCustomControlRow(ItemKeyValue.Value.GetDescription(), ItemKeyValue.Value.GetCustomControl(), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.CustomHeight, ItemKeyValue.Value.Tooltip));
                            break;
                        case PROPERTYCONTROL_ITEMTYPE.COMMAND:
                            ItemKeyValue.Value.SetAssignedIndex(AddCommandRow(ItemKeyValue.Value.GetDescription(), ObjectUtilities.NotNullString(ItemKeyValue.Value.GetValue()), ItemKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip));
                            break;
                    }
                }
            }

            this.eventsEnabled = true;
        }

        public void ChangeGroup(int groupIndex, object textObject = null, object visibleObject = null, object enabledObject = null)
        {
            int indexOfHeaderRow = this.groups[groupIndex].PropertyControlAssignedIndex;

            DataGridViewRow TitleRow = propertyGrid.Rows[indexOfHeaderRow];

            if (textObject != null &&
                Convert.ToString(TitleRow.Cells[0].Value) != Convert.ToString(textObject))
            {
                TitleRow.Cells[0].Value = System.Convert.ToString(textObject);
            }

            if (visibleObject != null)
            {
                this.groups[groupIndex].Logicallyisible = Convert.ToBoolean(visibleObject);
            }

            bool evaluatedTitleVisibility = (this.groups[groupIndex].Logicallyisible && this.groups[groupIndex].Uivisible);

            if (enabledObject != null)
            {
                this.groups[groupIndex].Enabled = Convert.ToBoolean(enabledObject); // [29.10.2021 (v.3.7.1632)] : Warning!: Titles can not be disabled ...
            }

            bool titleRowMustBeHidden = false;

            // Walks the rows after the header until the next group title or the end of the grid. A
            // row whose Tag is null makes the cast throw, and the catch ends the walk there too.
            for (int groupItemRowIndex = indexOfHeaderRow + 1; groupItemRowIndex < propertyGrid.Rows.Count; groupItemRowIndex++)
            {
                try
                {
                    if ((int)propertyGrid.Rows[groupItemRowIndex].Tag != (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) // Start iteration over items that belong to the Title group (stop when either a new Title group or then end of the table is found.
                    {
                        if (!evaluatedTitleVisibility) // If title row is not visible hide everything and stop iterations.
                        {
                            SetRowVisibility(propertyGrid.Rows[groupItemRowIndex], false);
                        }
                        else
                        {
                            foreach (KeyValuePair<int, propertyItem> ItemKeyValue in this.groups[groupIndex].ItemDictionary) // must check one by one
                            {
                                if (ItemKeyValue.Value.GetAssignedIndex() == groupItemRowIndex)
                                {
                                    ChangeItem(ItemKeyValue.Key, ItemKeyValue.Value.GetCustomControl(), ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.GetValues()); // Just refreshes group items previous configuration.

                                    if (ItemKeyValue.Value.Logicallyvisible)
                                    {
                                        // Despite the name, this flag is set when at least one
                                        // item of the group is logically visible. In that case the
                                        // header is shown.
                                        titleRowMustBeHidden = true; // If at least one item is visible then there is no need to hide title row since it alredy shows a group item.
                                        break;
                                    }

                                    break;
                                }
                            }
                        }
                    }
                    else
                    {
                        break;
                    }
                }
                catch (Exception)
                {
                    break;
                }
            }

            // Set Title row visibility.
            SetRowVisibility(TitleRow, this.groups[groupIndex].Logicallyisible && (!this.groups[groupIndex].Uivisible || titleRowMustBeHidden) && ((string)TitleRow.Cells[0].Value != ""));

            ComputeHeight();
        }

        public void CheckGroupVisibility(int groupIndex)
        {
            int indexOfHeaderRow = this.groups[groupIndex].PropertyControlAssignedIndex;

            DataGridViewRow TitleRow = propertyGrid.Rows[indexOfHeaderRow];

            bool evaluatedTitleVisibility = (this.groups[groupIndex].Logicallyisible && this.groups[groupIndex].Uivisible);

            bool titleRowMustBeHidden = false;

            if (evaluatedTitleVisibility)
            {
                for (int groupItemRowIndex = indexOfHeaderRow + 1; groupItemRowIndex < propertyGrid.Rows.Count; groupItemRowIndex++)
                {
                    try
                    {
                        if ((int)propertyGrid.Rows[groupItemRowIndex].Tag != (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE) // Start iteration over items that belong to the Title group (stop when either a new Title group or then end of the table is found.
                        {
                            foreach (KeyValuePair<int, propertyItem> ItemKeyValue in this.groups[groupIndex].ItemDictionary) // must check one by one
                            {
                                if (ItemKeyValue.Value.GetAssignedIndex() == groupItemRowIndex)
                                {
                                    if (ItemKeyValue.Value.Logicallyvisible)
                                    {
                                        titleRowMustBeHidden = true; // If at least one item is visible then there is no need to hide title row since it alredy shows a group item.
                                        break;
                                    }

                                    break;
                                }
                            }
                        }
                        else
                        {
                            break;
                        }
                    }
                    catch (Exception)
                    {
                        break;
                    }
                }
            }

            // Set Title row visibility.
            SetRowVisibility(TitleRow, this.groups[groupIndex].Logicallyisible && (!this.groups[groupIndex].Uivisible || titleRowMustBeHidden) && ((string)TitleRow.Cells[0].Value != ""));

            ComputeHeight();
        }

        public bool GetItemIsInError(int itemEnumIndex)
        {
            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Key == itemEnumIndex)
                    {
                        // Disabled items never report an error, even when IsInError is set.
                        return (ItemKeyValue.Value.Enabled && ItemKeyValue.Value.IsInError); // can not be true if not Enabled
                    }
                }
            }

            return false;
        }

        public void SetItemIsInError(int itemEnumIndex, bool isInError)
        {
            bool itemIndexEnumFound = false;
            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Key == itemEnumIndex)
                    {
                        itemIndexEnumFound = true;
                        ItemKeyValue.Value.IsInError = isInError;
                        // Passing null for control, value and values keeps all of them. The call
                        // only re-applies colours and the error look from the flag just set.
                        ChangeItem(itemEnumIndex, null, null, null); // do not change the value either the range, just executes required instructions to set the control in error or stop error (in inividual control implementation)
                        break;
                    }
                }

                if (itemIndexEnumFound)
                {
                    return;
                }
            }
        }

        public object GetItemvalue(int itemEnumIndex)
        {
            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Key == itemEnumIndex)
                    {
                        return ItemKeyValue.Value.GetValue();
                    }
                }
            }
            return null;
        }

        public void ChangeItem(int itemEnumIndex, object ctrl = null, object value = null, object values = null, object enabled = null, object logicallyvisible = null, object forecolor = null, object backcolor = null, double minimum = double.NaN, double maximum = double.NaN, object tooltip = null)
        {
            if (this.groups == null) { return; }

            // Events are turned off while rows are rewritten from code, so the CellValueChanged
            // handlers don't report these changes as user edits. Every path out of the loop
            // reaches the reset at the end. An exception inside would leave events off.
            this.eventsEnabled = false;

            bool itemIndexEnumFound = false;
            foreach (KeyValuePair<int, propertyGroup > GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Key == itemEnumIndex)
                    {
                        itemIndexEnumFound = true;

                        // Focus moves to the title label so that an open cell editor commits or
                        // cancels before its cell is replaced or restyled. Focus then goes back to
                        // the control that had it.
                        Control focusedControl = null;
                        if (this.ActiveControl != null)
                        {
                            try
                            {
                                focusedControl = this.ActiveControl;
                                TitleLabel.Focus();
                            }
                            catch (Exception)
                            {
                            }
                        }

                        switch (ItemKeyValue.Value.PropertyItemType)
                        {
                            case PROPERTYCONTROL_ITEMTYPE.LABEL:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                ChangeLabelRow(ItemKeyValue.Value.GetAssignedIndex(), (string)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.TEXT:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (!double.IsNaN(minimum)) { ItemKeyValue.Value.Minimum = minimum; }
                                if (!double.IsNaN(maximum)) { ItemKeyValue.Value.Maximum = maximum; }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                ChangeTextRow(ItemKeyValue.Value.GetAssignedIndex(), (string)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }


                                ChangeTrueFalseCheckBoxRow(ItemKeyValue.Value.GetAssignedIndex(), (bool)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                ChangeThreeStateCheckBoxRow(ItemKeyValue.Value.GetAssignedIndex(), (CheckState)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.COMBOBOX:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (values != null) { ItemKeyValue.Value.SetValues(values); }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                ChangeComboBoxRow(ItemKeyValue.Value.GetAssignedIndex(), (List<string>)ItemKeyValue.Value.GetValues(), (string)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                            case PROPERTYCONTROL_ITEMTYPE.CUSTOM:
                                if (value != null) { ItemKeyValue.Value.SetValue(value); }
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                // ctrl is passed by ref. When it is null, ChangeCustomControlRow
                                // fills it with the current control, so SetCustomControl below
                                // stores either the new control or the unchanged old one. It never
                                // stores null.
                                ChangeCustomControlRow(ItemKeyValue.Value.GetAssignedIndex(), ItemKeyValue.Value.GetCustomControl(), ref ctrl, ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.CustomHeight, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                ItemKeyValue.Value.SetCustomControl((Control)ctrl);
                                break;
                            // COMMAND items ignore value. The button caption stays whatever the
                            // item already holds.
                            case PROPERTYCONTROL_ITEMTYPE.COMMAND:
                                if (enabled != null) { ItemKeyValue.Value.Enabled = (bool)enabled; }
                                if (logicallyvisible != null) { ItemKeyValue.Value.Logicallyvisible = (bool)logicallyvisible; }
                                if (forecolor != null) { ItemKeyValue.Value.Foregroundcolor = (Color)forecolor; }
                                if (backcolor != null) { ItemKeyValue.Value.Backgroundcolor = (Color)backcolor; }
                                if (tooltip != null) { ItemKeyValue.Value.Tooltip = (string)tooltip; }

                                ChangeCommandRow(ItemKeyValue.Value.GetAssignedIndex(), (string)ItemKeyValue.Value.GetValue(), ItemKeyValue.Value.Enabled && GroupKeyValue.Value.Enabled, ItemKeyValue.Value.Logicallyvisible, ItemKeyValue.Value.Uivisible, GroupKeyValue.Value.Logicallyisible, ItemKeyValue.Value.Foregroundcolor, ItemKeyValue.Value.Backgroundcolor, ItemKeyValue.Value.Tooltip, ItemKeyValue.Value.IsInError);
                                break;
                        }

                        if (focusedControl != null)
                        {
                            try
                            {
                                focusedControl.Focus();
                            }
                            catch (Exception)
                            {
                            }
                        }

                        // Any item change can alter whether its group has a visible row, so the
                        // group header's visibility is worked out again here.
                        CheckGroupVisibility(GroupKeyValue.Key);
                        break;
                    }
                }

                if (itemIndexEnumFound) break;
            }

            this.eventsEnabled = true;
        }

        #endregion Public Methods

        #region AddRow

        public int AddSubTitleRow(string testo)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            // A title that is empty or only whitespace gives a hidden header row, which only
            // separates groups.
            SetRowVisibility(Rn, (testo.Trim() != "")); // If the title is an empty string then do not show this formatted row. Use it for seaparation purposes only.

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.GROUPTITLE;

            float newSize = (float)(propertyGrid.DefaultCellStyle.Font.Size * 1.2);
            System.Drawing.Font newFont = new System.Drawing.Font(propertyGrid.DefaultCellStyle.Font.FontFamily, newSize);

            Rn.Height = (int)((propertyGrid.RowTemplate.Height) * 1.2);

            Rn.Cells[0].Style.Font = newFont;
            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = testo;
            Rn.Cells[0].Style.ForeColor = Color.MidnightBlue;
            Rn.Cells[0].Style.BackColor = Color.FromArgb(219, 234, 255);

            DataGridViewButtonCell toggleArrowButton = new DataGridViewButtonCell();

            toggleArrowButton.FlatStyle = FlatStyle.Flat;
            toggleArrowButton.Style.ForeColor = Color.MidnightBlue;
            toggleArrowButton.Style.BackColor = Color.FromArgb(219, 234, 255);

            Rn.Cells[1].Style.Font = newFont;
            // The style is set before the cell is swapped, so the new button cell doesn't keep
            // that font. The alignment below is applied to the new cell.
            Rn.Cells[1] = toggleArrowButton;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleRight;

            return n;
        }

        public int AddLabelRow(string descriptiontext, string text, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.LABEL;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            Rn.Cells[1].ReadOnly = true;
            Rn.Cells[1].Value = text;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }

            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeLabelRow(int rowindex, string text, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            Rn.Cells[1].Value = text;
            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                // The fallback background when enabled is the disabled back colour, which differs
                // from the other row types.
                if (isInError) { Rn.Cells[1].Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }

            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public void SetOverallVisibility(bool v)
        {
            this.propertyGrid.Visible = v;
        }

        public int AddTextRow(string descriptiontext, string text, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.TEXT;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1].Value = text;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }

            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeTextRow(int rowindex, string text, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1].Value = text;
            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (isInError) { Rn.Cells[1].Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public int AddCommandRow(string descriptiontext, string text, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.COMMAND;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            DataGridViewDisableButtonCell Rbtn = new DataGridViewDisableButtonCell();
            Rbtn.Enabled = enabled;
            Rn.Cells[1] = Rbtn;


            Rn.Cells[1].Value = text;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;


            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }


            SetRowVisibility(Rn, visible);


            return n;
        }

        public void ChangeCommandRow(int rowindex, string text, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            ((DataGridViewDisableButtonCell)Rn.Cells[1]).Enabled = enabled;
            Rn.Cells[1].Value = text;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (isInError) { Rn.Cells[1].Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public int AddTrueFalseCheckBoxRow(string descriptiontext, bool status, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            // control size is largest row size to avoid control to be too big.
            this.propertyGrid.AutoResizeRow(n, DataGridViewAutoSizeRowMode.AllCells);


            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            DataGridViewCheckBoxCell checkCell = new DataGridViewCheckBoxCell();
            // ReadOnly is set on the text cell that is about to be replaced, so it doesn't carry
            // over to the checkbox. After creation the checkbox stays editable until
            // ChangeTrueFalseCheckBoxRow runs.
            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1] = checkCell;
            Rn.Cells[1].Value = status;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeTrueFalseCheckBoxRow(int rowindex, bool status, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1].Value = status;
            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (isInError) { Rn.Cells[1].Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public int AddThreeStateCheckBoxRow(string descriptiontext, CheckState status, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            // control size is largest row size to avoid control to be too big.
            this.propertyGrid.AutoResizeRow(n, DataGridViewAutoSizeRowMode.AllCells);

            // The Tag is TRUEFALSECHECKBOX even though the cell is three-state. Handlers keyed on
            // THREESTATECHECKBOX therefore never match this row, and the row is handled through
            // the true/false path instead.
            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            DataGridViewCheckBoxCell checkCell = new DataGridViewCheckBoxCell();
            checkCell.ThreeState = true;
            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1] = checkCell;
            Rn.Cells[1].Value = status;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeThreeStateCheckBoxRow(int rowindex, CheckState status, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            Rn.Cells[1].ReadOnly = !enabled;
            Rn.Cells[1].Value = status;
            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.enabledControlForeColor; }
                if (isInError) { Rn.Cells[1].Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public int AddComboBoxRow(string descriptiontext, List<string> combotexts, string defaulttext, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.COMBOBOX;

            Rn.Cells[0].Style.Alignment = DataGridViewContentAlignment.MiddleLeft;
            Rn.Cells[0].Value = descriptiontext;

            DataGridViewComboBoxCell comboCell = new DataGridViewComboBoxCell();
            comboCell.Items.AddRange(combotexts.ToArray());
            // A default not found in the list leaves the combo empty rather than failing.
            // combotexts must not be null.
            if (combotexts.Contains(defaulttext))
            {
                comboCell.Value = defaulttext;
            }
            comboCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            comboCell.FlatStyle = FlatStyle.Flat;

            Rn.Cells[1] = comboCell;

            comboCell.ReadOnly = !enabled;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            Rn.Cells[1].ToolTipText = tooltip;

            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { comboCell.Style.ForeColor = foregroundcolor; }
                else { comboCell.Style.ForeColor = this.enabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { comboCell.Style.BackColor = backgroundcolor; }
                else { comboCell.Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }

            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeComboBoxRow(int rowindex, List<string> combotexts, string defaulttext, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];

            // The combo cell is rebuilt on every change, so the list and the selection always
            // match the item. This drops any edit still open in that cell.
            DataGridViewComboBoxCell comboCell = new DataGridViewComboBoxCell();
            comboCell.Items.AddRange(combotexts.ToArray());
            if (defaulttext != null && combotexts.Contains(defaulttext))
            {
                comboCell.Value = defaulttext;
            }
            comboCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            comboCell.FlatStyle = FlatStyle.Flat;

            Rn.Cells[1] = comboCell;

            comboCell.ReadOnly = !enabled;
            Rn.Cells[1].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            if (enabled)
            {
                if (foregroundcolor != Color.Empty) { comboCell.Style.ForeColor = foregroundcolor; }
                else { comboCell.Style.ForeColor = this.enabledControlForeColor; }

                if (isInError) { comboCell.Style.BackColor = this.enabledControlErrorBackColor; }
                else if (backgroundcolor != Color.Empty) { comboCell.Style.BackColor = backgroundcolor; }
                else { comboCell.Style.BackColor = this.enabledControlBackColor; }
            }
            else
            {
                if (foregroundcolor != Color.Empty) { Rn.Cells[1].Style.ForeColor = foregroundcolor; }
                else { Rn.Cells[1].Style.ForeColor = this.disabledControlForeColor; }
                if (backgroundcolor != Color.Empty) { Rn.Cells[1].Style.BackColor = backgroundcolor; }
                else { Rn.Cells[1].Style.BackColor = this.disabledControlBackColor; }
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            SetRowVisibility(Rn, groupLogicallyisible && logicallyvisible && uivisible);
        }

        public int AddCustomControlRow(string descriptiontext, Control ctrl, bool enabled, bool visible, Color foregroundcolor, Color backgroundcolor, int customHeight, string tooltip)
        {
            int n = propertyGrid.Rows.Add(1);

            DataGridViewRow Rn = propertyGrid.Rows[n];

            Rn.Tag = PROPERTYCONTROL_ITEMTYPE.CUSTOM;

            Rn.Cells[0].Value = descriptiontext;

            // Custom editors are children of the grid, not hosted in cells. They must implement
            // IEditSelectControl, or the casts below throw. Tag holds the row index, which
            // ComputeHeight and the event handler use to find the row again.
            propertyGrid.Controls.Add(ctrl);

            ctrl.Tag = n;
            ctrl.Location = propertyGrid.GetCellDisplayRectangle(1, n, true).Location;
            // A customHeight of zero or less keeps the template row height. Otherwise the row takes that
            // height and the editor fills the resized cell.
            if (customHeight <= 0)
            {
                ctrl.Size = propertyGrid.GetCellDisplayRectangle(1, n, true).Size;
            }
            else
            {
                Rn.Height = customHeight;
                ctrl.Size = propertyGrid.GetCellDisplayRectangle(1, n, true).Size;
            }

            ((EditSelectContracts.IEditSelectControl)ctrl).SetTooltip(tooltip);

            ((EditSelectContracts.IEditSelectControl)ctrl).SetContainedControlsLookBasedOnEnableAndErrorProperties(enabled, false);

            ((EditSelectContracts.IEditSelectControl)ctrl).SomethingHasHappened += PropertyControlSubEvent_SomethingHasHappened;

            SetRowVisibility(Rn, visible);

            return n;
        }

        public void ChangeCustomControlRow(int rowindex, Control previousctrl, ref object ctrl, object value, bool enabled, bool logicallyvisible, bool uivisible, bool groupLogicallyisible, Color foregroundcolor, Color backgroundcolor, int customHeight, string tooltip, bool isInError)
        {
            DataGridViewRow Rn = propertyGrid.Rows[rowindex];
            if (ctrl != null) // new control object provided
            {
                if (previousctrl != null) // there was a previous control assigned to the row
                {
                    ((EditSelectContracts.IEditSelectControl)previousctrl).SomethingHasHappened -= PropertyControlSubEvent_SomethingHasHappened;

                    propertyGrid.Controls.Remove(previousctrl);
                }

                // The new control starts hidden and is shown only after it has been placed and
                // sized below. This avoids it showing at a wrong spot for a moment.
                try
                {
                    ((Control)ctrl).Visible = false; // [05.06.2021 v3.2.1561]
                }
                catch { }
                propertyGrid.Controls.Add((Control)ctrl);

                ((Control)ctrl).Tag = rowindex;
                ((Control)ctrl).Location = propertyGrid.GetCellDisplayRectangle(1, rowindex, true).Location;

                ((IEditSelectControl)ctrl).SomethingHasHappened += PropertyControlSubEvent_SomethingHasHappened;
            }
            else // if no control provided (null) assume the same control previously assigned to this row in a previous call to this function.
            {
                ctrl = previousctrl;
            }

            // Set control to Row's width and configured height (no need to do proper cell height calculations).
            if (customHeight <= 0)
            {
                // Changed height to row height (Not changeable height in practise) // [05.10.2021 (v.3.7.1620)] 
                if (((Control)ctrl).Size.Height != propertyGrid.RowTemplate.Height)
                {
                    ((Control)ctrl).Size = new Size(
                        propertyGrid.Rows[0].Cells[1].Size.Width,
                        propertyGrid.RowTemplate.Height);
                }
            }
            else
            {
                // Changed height to configured height in Add...Row() or previous call to this function: ChangeCustomControlRow().
                if (Rn.Height != customHeight)
                {
                    Rn.Height = customHeight;
                }


                if (((Control)ctrl).Size.Width != propertyGrid.Rows[0].Cells[1].Size.Width ||
                    ((Control)ctrl).Size.Height != customHeight)
                {
                    ((Control)ctrl).Size = new Size(
                        propertyGrid.Rows[0].Cells[1].Size.Width,
                        customHeight);
                }
            }

            // Set control value
            if (value != null)
            {
                ((IEditSelectControl)ctrl).SetValue(value);
            }

            ((IEditSelectControl)ctrl).SetContainedControlsLookBasedOnEnableAndErrorProperties(enabled, isInError);

            bool CheckVisible = (groupLogicallyisible && logicallyvisible && uivisible);

            if (((Control)ctrl).Visible != CheckVisible)
            {
                ((Control)ctrl).Visible = CheckVisible;
            }
            if (Rn.Cells[1].ToolTipText != tooltip)
            {
                Rn.Cells[1].ToolTipText = tooltip;
            }
            // Row visibility is changed only when it differs, because SetRowVisibility may move
            // the current cell.
            if (Rn.Visible != CheckVisible)
            {
                SetRowVisibility(Rn, CheckVisible);
            }
        }


        #endregion AddRow

        #region OnSomethingHasHappened


        /// <summary>
        /// A custom editor's Tag holds its row index. That index is used to find the owning item,
        /// so an editor whose Tag is not a row index makes the cast throw here.
        /// </summary>
        private void PropertyControlSubEvent_SomethingHasHappened(object sender, EventArgs e)
        {
            int groupEnumIndex = 0;
            propertyGroup group = null;
            int itemEnumIndex = 0;
            propertyItem item = null;

            Control customControl = (Control)sender;
            int rowIndex = (int)customControl.Tag;

            bool itemfound = false;
            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Value.GetAssignedIndex() == rowIndex)
                    {
                        groupEnumIndex = GroupKeyValue.Key;
                        group = GroupKeyValue.Value;
                        itemEnumIndex = ItemKeyValue.Key;
                        item = ItemKeyValue.Value;
                        itemfound = true;
                        break;
                    }
                }
                if (itemfound) break; ;
            }

            if (itemfound)
            {
                // get subcontrol event data from cusstom control manager
                string subcontrolname;
                string eventname;
                object newvalue;

                ((IEditSelectControl)customControl).GetLatestEventAttributes(out subcontrolname, out eventname, out newvalue);

                OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, subcontrolname, eventname, newvalue);
            }
        }

        /// <summary>
        /// SomethingHasHappened carries empty EventArgs. Subscribers must call
        /// GetLatestEventAttributes straight away to learn the group, item, sub-control, event name
        /// and new value, because the next event overwrites them.
        /// </summary>
        protected virtual void OnSomethingHasHappened(int groupEnumIndex, propertyGroup group, int itemEnumIndex, propertyItem item, string subcontrolname, string eventname, object newvalue)
        {
            // While events are off, the latest-event fields keep their old values as well.
            if (!this.eventsEnabled)
            {
                return;
            }

            // Update latest event details.
            this.latestGroupEnumIndex = groupEnumIndex;
            this.latestgroup = group;
            this.latestItemEnumIndex = itemEnumIndex;
            this.latestItem = item;
            this.latestsubcontrolname = subcontrolname;
            this.latesteventname = eventname;
            this.latestnewvalue = newvalue;

            EventHandler handler = SomethingHasHappened;

            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        #endregion OnSomethingHasHappened


        public void GetLatestEventAttributes(out int groupEnumIndex, out propertyGroup group, out int itemEnumIndex, out propertyItem item, out string subcontrolname, out string eventname, out object newvalue)
        {
            groupEnumIndex = latestGroupEnumIndex;
            group = latestgroup;
            itemEnumIndex = latestItemEnumIndex;
            item = latestItem;
            subcontrolname = latestsubcontrolname;
            eventname = latesteventname;
            newvalue = latestnewvalue;
        }

        #region Control events

        // Handle currentCellDirtyStateChanged1
        private void DataGridPropertyView_currentCellDirtyStateChanged1(object sender, EventArgs e)
        {
            // Checkbox and combo cells only raise CellValueChanged after a commit. Committing
            // while the cell is still dirty makes each click or selection report at once, instead
            // of waiting for the user to leave the cell.
            if (propertyGrid.IsCurrentCellDirty)
            {
                propertyGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        // Handle cellContentClick
        private void DataGridPropertyView_cellContentClick(object sender, DataGridViewCellEventArgs e)
        { // A cell that has been clicked its content

            propertyGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);

            int rowIndex = e.RowIndex;

            int ctrlType = -1;
            try
            {
                ctrlType = (int)propertyGrid.Rows[rowIndex].Tag;
            }
            catch (Exception)
            {
                return;
            }

            if (e.ColumnIndex == 0) { return; } // [07.08.2020 2.1829.3.7] do not process controls on first column since it displays only item description.



            if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE)
            {
                // --> Group expand/collapse process starts here ...
                // search all items related to the group and show/hide

                int TitleGroupIndex = -1;

                foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
                {
                    if (GroupKeyValue.Value.PropertyControlAssignedIndex == rowIndex)
                    {
                        TitleGroupIndex = GroupKeyValue.Key;
                        break;
                    }
                }

                // Clicking a group title toggles Uivisible. Collapsing hides every row and
                // floating control down to the next title. Expanding restores each row to its own
                // Logicallyvisible value, so items hidden on purpose stay hidden.
                if (TitleGroupIndex >= 0) // TitleGroup is Done since it is only displaying Title.
                {
                    // show/hide all rows of this group
                    // if showing also must check that both groups and items are logically visible. since it is also working as a filter.
                    // iterate starting on event and Row index + 1 until new group or end of table is found.

                    if (this.groups[TitleGroupIndex].Uivisible)
                    {
                        // hide all rows
                        for (int cntRowIndex = rowIndex + 1; cntRowIndex < propertyGrid.Rows.Count; cntRowIndex++)
                        {
                            try
                            {
                                if ((int)propertyGrid.Rows[cntRowIndex].Tag != (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE)
                                {
                                    SetRowVisibility(propertyGrid.Rows[cntRowIndex], false);

                                    int cntgroupIndex;
                                    propertyGroup cntgroup;
                                    int cntitemIndex;
                                    propertyItem cntitem;
                                    if (GetItemKeyValue(cntRowIndex, out cntgroupIndex, out cntgroup, out cntitemIndex, out cntitem))
                                    {
                                        // The entry is read back and stored again. This keeps the
                                        // update correct even if propertyItem is a value type.
                                        propertyItem newcntitem = this.groups[cntgroupIndex].ItemDictionary[cntitemIndex];
                                        newcntitem.Uivisible = false;
                                        this.groups[cntgroupIndex].ItemDictionary[cntitemIndex] = newcntitem;
                                    }

                                    foreach (Control item in propertyGrid.Controls)
                                    {
                                        try
                                        {
                                            if ((int)item.Tag == cntRowIndex)
                                            {
                                                item.Visible = false;
                                            }
                                        }
                                        catch (Exception)
                                        {

                                        }
                                    }

                                }
                                else break;
                            }
                            catch (Exception)
                            {
                                break;
                            }
                        }

                        // update equivalent element of group object managed by this control
                        this.groups[TitleGroupIndex].Uivisible = false;
                    }
                    else // here we want to show this group and titles (if Logically visible property is set to true). Also keep current visibilty of all other items.
                    {
                        // show all rows
                        for (int cntRowIndex = rowIndex + 1; cntRowIndex < propertyGrid.Rows.Count; cntRowIndex++)
                        {
                            try
                            {
                                if ((int)propertyGrid.Rows[cntRowIndex].Tag != (int)PROPERTYCONTROL_ITEMTYPE.GROUPTITLE)
                                {
                                    int cntgroupIndex;
                                    propertyGroup cntgroup;
                                    int cntitemIndex;
                                    propertyItem cntitem;
                                    if (GetItemKeyValue(cntRowIndex, out cntgroupIndex, out cntgroup, out cntitemIndex, out cntitem))
                                    {
                                        SetRowVisibility(propertyGrid.Rows[cntRowIndex], cntitem.Logicallyvisible);

                                        propertyItem newcntitem = this.groups[cntgroupIndex].ItemDictionary[cntitemIndex];
                                        newcntitem.Uivisible = true;
                                        this.groups[cntgroupIndex].ItemDictionary[cntitemIndex] = newcntitem;

                                        foreach (Control item in propertyGrid.Controls)
                                        {
                                            try
                                            {
                                                if ((int)item.Tag == cntRowIndex)
                                                {
                                                    // Location and size are set at once, because after
                                                    // the row shows again the timer would only fix them
                                                    // on its next tick.
                                                    item.Visible = cntitem.Logicallyvisible;
                                                    item.Location = propertyGrid.GetCellDisplayRectangle(1, cntRowIndex, true).Location;
                                                    item.Size = propertyGrid.GetCellDisplayRectangle(1, cntRowIndex, true).Size;
                                                }
                                            }
                                            catch (Exception)
                                            {

                                            }
                                        }
                                    }
                                }
                                else break;
                            }
                            catch (Exception)
                            {
                                break;
                            }
                        }
                        // update equivalent element of group object managed by this control
                        this.groups[TitleGroupIndex].Uivisible = true;
                    }

                    ComputeHeight();
                }
            }
            else if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.COMMAND)
            {
                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                // Clicks on a disabled command button are swallowed here. The cell keeps drawing
                // itself as disabled, but it still raises CellContentClick.
                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item) && item.Enabled)
                {
                    OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, "Button", "Click", null);
                }
            }
        }

        // Handle mouse cell click
        private void DataGridPropertyView_cellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        { // From grid view accessible to users (currentry READ ONLY)

        }

        // Handle cellValueChanged
        private void DataGridPropertyView_cellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            int rowIndex = e.RowIndex;

            int ctrlType = -1;

            if (rowIndex == -1)
            {
                return;
            }

            try
            {
                ctrlType = (int)propertyGrid.Rows[rowIndex].Tag;
            }
            catch (Exception)
            {
                return;
            }

            if (e.ColumnIndex == 0) { return; } // [07.08.2020 2.1829.3.8] do not process controls on first column since it displays only item description.


            if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX)
            {
                var chkCell = (DataGridViewCheckBoxCell)propertyGrid.Rows[rowIndex].Cells[1];

                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, "CheckBox", "ValueChanged", chkCell.Value);
                }
            }
            else if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX)
            {
                var chkCell = (DataGridViewCheckBoxCell)propertyGrid.Rows[rowIndex].Cells[1];

                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, "CheckBox", "ValueChanged", chkCell.Value);
                }
            }
            else if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.COMBOBOX)
            {
                var comboCell = (DataGridViewComboBoxCell)propertyGrid.Rows[rowIndex].Cells[1];

                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, "ComboBox", "ValueChanged", ObjectUtilities.NotNullString(comboCell.Value));
                }
            }
            else if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.TEXT)
            {
                var txtCell = (DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[1];


                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    // This handler only marks the description while text is being typed: regular
                    // style when the text matches the stored value, and bold otherwise. The change
                    // itself is reported from DataGridPropertyView_CellEdited.
                    if (Convert.ToString(item.GetValue()) == Convert.ToString(txtCell.Value))
                    {
                        ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.Font = new System.Drawing.Font(propertyGrid.DefaultCellStyle.Font, FontStyle.Regular);
                        ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.ForeColor = propertyGrid.DefaultCellStyle.ForeColor;

                        // text changed code no longer needed on underlying value did not change.
                    }
                    else
                    {
                        Color mycolor = Color.Navy;
                        // Any comparison with double.NaN using != is true, so this test always
                        // passes and the range check always runs. With NaN bounds, every
                        // comparison below is false and the colour stays Navy.
                        if (item.Minimum != double.NaN && item.Maximum != double.NaN)
                        {
                            // Text that doesn't parse counts as 0, so with a minimum above 0,
                            // unreadable input shows red.
                            double enteredvalue = FromStringToDoublePlus(Convert.ToString(txtCell.Value));
                            if (enteredvalue < item.Minimum || enteredvalue > item.Maximum)
                            {
                                mycolor = Color.Red;
                            }
                        }
                        ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.Font = new System.Drawing.Font(propertyGrid.DefaultCellStyle.Font, FontStyle.Bold);
                        ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.ForeColor = mycolor;
                    }
                }
            }
        }

        private double FromStringToDoublePlus(string textvalue)
        {
            if (textvalue == null) { return 0; }


            // Commas become dots and parsing uses the invariant culture, so "1,5" and "1.5" both
            // read as 1.5. Thousands separators are not supported: "1,000.5" becomes "1.000.5",
            // which fails to parse and gives 0.
            textvalue = textvalue.Replace(",", "."); // to avoid dependency of regionalsettings mainly developed for ocidental countries where comma stands as decimal separator.

            double returnvalue = 0.0;
            if (textvalue == "")
            {
                returnvalue = 0.0;
            }
            else
            {
                try
                {
                    returnvalue = double.Parse(textvalue, System.Globalization.NumberStyles.Float, CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    // Null, empty and unparsable text all give 0 rather than an error.
                    returnvalue = 0.0;
                }
            }

            return returnvalue;
        }

        // Handle DataGridPropertyView_cellEndEdit

        private void DataGridPropertyView_cellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            DataGridPropertyView_CellEdited(e.ColumnIndex, e.RowIndex);
        }

        /// <summary>
        /// CellLeave also routes here, so a value typed into a cell is handled even when the edit
        /// ends without CellEndEdit. Both events can fire for one edit. The compare against the
        /// stored value below stops a duplicate report only if the caller has already stored the
        /// new value.
        /// </summary>
        private void DataGridPropertyView_cellLeave(object sender, DataGridViewCellEventArgs e) // only used for manual editable text cells
        {
            DataGridPropertyView_CellEdited(e.ColumnIndex, e.RowIndex);
        }


        private void DataGridPropertyView_CellEdited(int columnIndex, int rowIndex) // [26.04.2020 v.2.1791.34]
        {
            // method executed on a text cell edit (assumed editable by user) ends

            // restore cell font dislay style.

            int ctrlType = -1;
            try
            {
                ctrlType = (int)propertyGrid.Rows[rowIndex].Tag;
            }
            catch (Exception)
            {
                return;
            }

            if (columnIndex == 0) { return; } // [07.08.2020 2.1829.3.9] do not process controls on first column since it displays only item description.


            if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.TEXT)
            {
                var txtCell = (DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[1];


                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.Font = new System.Drawing.Font(propertyGrid.DefaultCellStyle.Font, FontStyle.Regular);
                    ((DataGridViewTextBoxCell)propertyGrid.Rows[rowIndex].Cells[0]).Style.ForeColor = propertyGrid.DefaultCellStyle.ForeColor;

                    //  adjust text to allowed minimum and maximum.
                    if (item.Minimum != double.NaN && item.Maximum != double.NaN)
                    {
                        double enteredvalue = FromStringToDoublePlus(Convert.ToString(txtCell.Value));
                        // Out-of-range input is clamped to the nearest bound. "R" formatting keeps
                        // the double round-trippable, so 0.1 is written back as "0.1", not a
                        // rounded form. Text that doesn't parse reads as 0 and is clamped the same
                        // way.
                        if (enteredvalue < item.Minimum)
                        {
                            txtCell.Value = item.Minimum.ToString("R");
                        }
                        if (enteredvalue > item.Maximum)
                        {
                            txtCell.Value = item.Maximum.ToString("R");
                        }
                    }

                    // The event fires only when the cell text differs from the item's stored
                    // value. The stored value itself is not updated here; that is left to the
                    // subscriber through ChangeItem.
                    if (Convert.ToString(item.GetValue()) != Convert.ToString(txtCell.Value))
                    {
                        OnSomethingHasHappened(groupEnumIndex, group, itemEnumIndex, item, "TextBox", "ValueChanged", txtCell.Value);
                    }

                }
            }
        }

        #endregion Control events

        #region Control UI Refresh


        public void PropertyControlRefresh()
        {
            RefreshHandler(this, new EventArgs());
        }

        private void RefreshHandler(object sender, EventArgs e)
        { // refresh events handler
            ComputeHeight();
        }

        /// <summary>
        /// Hiding every child on scroll avoids editors drawn at stale positions. The next timer
        /// tick moves and reshows them. This also hides the grid's own child controls.
        /// </summary>
        private void DataGridPropertyView_scroll(object sender, ScrollEventArgs e)
        {
            HideAllCustomRowControls();
        }

        private void refreshTimer_Tick(object sender, EventArgs e)
        {
            RefreshHandler(this, new EventArgs());
        }

        /// <summary>
        /// Custom editors are child controls floating over the grid, so they don't follow scrolling
        /// or resizing by themselves. This realigns every one with its cell, and the timer calls it
        /// four times a second. Returning early while the control is hidden leaves the editors
        /// where they are until the control is shown again.
        /// </summary>
        private void ComputeHeight()
        {
            if (!this.Visible) return;

            foreach (Control item in propertyGrid.Controls)
            {
                int celltag = -1;   // means this Control is not assingned to any row (??)
                if (item.Tag != null)
                {
                    // assign control position (again ¿?) inside grid cells.

                    try
                    {
                        // Only controls whose Tag is an int row index are handled. The catch
                        // swallows the cast failure for the grid's own children, such as its
                        // scroll bars and editing controls, as well as any lookup error.
                        celltag = (int)item.Tag;

                        bool itemfound = false;
                        foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
                        {
                            foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                            {
                                if (ItemKeyValue.Value.GetAssignedIndex() == celltag)
                                {
                                    itemfound = true;

                                    if (ItemKeyValue.Value.PropertyItemType != PROPERTYCONTROL_ITEMTYPE.CUSTOM)
                                    {
                                        // Only CUSTOM items own floating controls. For any other
                                        // match the search stops with the control left untouched.
                                        break;
                                    }

                                    if (ItemKeyValue.Value.Logicallyvisible && ItemKeyValue.Value.Uivisible)
                                    {
                                        Point loc = propertyGrid.GetCellDisplayRectangle(1, celltag, true).Location; // New control old control location.
                                        if (item.Location.X != loc.X || item.Location.Y != loc.Y)
                                        {
                                            item.Location = loc;
                                        }

                                        // The size comes from the cell itself, not from the
                                        // display rectangle, so an editor on a partly visible row
                                        // keeps its full size.
                                        Size size = propertyGrid.Rows[celltag].Cells[1].Size; // New control old control Size.
                                        if (item.Width != size.Width || item.Height != size.Height)
                                        {
                                            item.Size = size;
                                        }

                                        // Cells that are scrolled out of view have an empty
                                        // display rectangle, so X is 0 there, and the editor is
                                        // hidden rather than drawn at the grid's top-left corner.
                                        // A cell that really starts at X 0 would also be hidden.
                                        // That can only happen when the description column is zero
                                        // wide.
                                        if (loc.X != 0)
                                        {
                                            if (!item.Visible)
                                            {
                                                try
                                                {
                                                    item.Visible = true;
                                                }
                                                catch { }
                                            }
                                        }
                                        else
                                        {

                                            try
                                            {
                                                item.Visible = false;
                                            }
                                            catch
                                            { }

                                        }
                                    }
                                    else
                                    {

                                        if (item.Visible)
                                        {
                                            try
                                            { item.Visible = false; }
                                            catch
                                            { }
                                        }
                                    }
                                    break;
                                }
                            }
                            if (itemfound) break; ;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        private void HideAllCustomRowControls()
        {
            foreach (Control item in propertyGrid.Controls)
            {
                try
                {
                    item.Visible = false;
                }
                catch { }

            }
        }

        #endregion Control UI Refresh

        #region Editing, painting and context menu

        private void dataGridView1_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        // Control content update/editing starting event.
        {
            // Combo editing controls are reused, so Tag marks one that is already set up. That way
            // the centred owner-draw handler is attached only once.
            if (e.Control.GetType() == typeof(DataGridViewComboBoxEditingControl))
            {
                ComboBox combo = e.Control as ComboBox;
                if (combo != null)
                {
                    if (combo.Tag == null)
                    {
                        combo.Tag = true;
                        combo.DrawMode = DrawMode.OwnerDrawFixed;
                        combo.DropDownStyle = ComboBoxStyle.DropDownList;
                        combo.DrawItem += new DrawItemEventHandler(ComboBox_DrawItem);

                    }
                }
            }
            else
            {
                // The row used for the text context menu is the one under the mouse, not the
                // current cell. Opening the editor with the keyboard therefore uses wherever the
                // cursor happens to be.
                CoordinatesFromCursorOnDataGrid();
                int cntRow = this.lastSelectedRowIndex;
                if (cntRow < 0 || cntRow >= propertyGrid.Rows.Count)
                {
                    return;
                }

                int ctrlType = -1;

                try
                {
                    ctrlType = (int)propertyGrid.Rows[cntRow].Tag;
                }
                catch (Exception)
                {
                    // An empty ContextMenu is assigned so the editor shows no menu at all, instead
                    // of the textbox's default one.
                    e.Control.ContextMenu = new ContextMenu();
                    return;
                }

                if (this.lastSelectedColumnIndex == 0)
                {
                    e.Control.ContextMenu = new ContextMenu();
                    return;
                }

                if (!PropertyCellEditingAccepted(ctrlType, cntRow))
                {
                    e.Control.ContextMenu = new ContextMenu();
                    return;
                }

                e.Control.ContextMenu = this.DataGridViewTextBoxContextMenu;
            }
        }

        private void ComboBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            ComboBox combo = sender as ComboBox;
            if (combo != null)
            {
                e.DrawBackground();
                if (e.Index >= 0)
                {
                    StringFormat sf = new StringFormat();
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Alignment = StringAlignment.Center;
                    using (Brush foreBrush = new SolidBrush(combo.ForeColor))
                    {
                        Brush brush = foreBrush;
                        if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                        {
                            brush = SystemBrushes.HighlightText;
                        }
                        // Selected items use the highlight text brush so they stay readable on the
                        // highlight background.
                        e.Graphics.DrawString(combo.Items[e.Index].ToString(), combo.Font, brush, e.Bounds, sf);
                    }
                }
            }
        }

        private void propertyGrid_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                // Enter is swallowed, so it commits without moving the current cell to the next
                // row.
                e.SuppressKeyPress = true;
            }
        }

        //
        // [29.10.2021 (v.3.7.1632)] exclusively for drawing group state icons.
        //
        private void DataGridPropertyView_cellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            int rowIndex = e.RowIndex;

            PROPERTYCONTROL_ITEMTYPE ctrlType = PROPERTYCONTROL_ITEMTYPE.LABEL; // [29.10.2021 (v.3.7.1632)] LABEL is the default when it is not correctly determined.
            try
            {
                ctrlType = (PROPERTYCONTROL_ITEMTYPE)propertyGrid.Rows[rowIndex].Tag;
            }
            catch (Exception)
            {
                return;
            }

            if (e.ColumnIndex == 0) { return; } // [07.08.2020 2.1829.3.7] do not process controls on first column since it displays only item description.


            if (ctrlType == PROPERTYCONTROL_ITEMTYPE.GROUPTITLE)
            {
                int cntgroupIndex = -1;
                foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
                {
                    if (GroupKeyValue.Value.PropertyControlAssignedIndex == rowIndex)
                    {
                        cntgroupIndex = GroupKeyValue.Key;
                        break;
                    }
                }

                if (cntgroupIndex > -1)
                {

                    // The cell is painted normally first, and then the arrow is drawn over it, 1.5
                    // icon widths in from the right edge and centred vertically.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.All);

                    // [12.11.2021 (v.3.8.1651)] Group expansion state icons come from the project resources.
                    Image iconDown = Properties.Resources.ArrowsDown; // [expanded]  
                    Image iconUp = Properties.Resources.ArrowsUp;

                    Image currentIcon;
                    // The up arrow means expanded. A group that is logically hidden shows the down
                    // arrow even while Uivisible is true.
                    if (this.groups[cntgroupIndex].Logicallyisible && this.groups[cntgroupIndex].Uivisible)
                    {
                        currentIcon = iconUp; // [expanded] state icon does not changes on enable/disable group[s]
                    }
                    else
                    {
                        currentIcon = iconDown; // [expanded] state icon does not changes on enable/disable group[s]
                    }

                    int imgWidth = currentIcon.Width; // [12.11.2021 v.3.8.1651]
                    int imgHeight = currentIcon.Height;

                    int imgLeft = e.CellBounds.Right - (int)(imgWidth * 1.5);
                    int imgTop = e.CellBounds.Top + (e.CellBounds.Height - imgHeight) / 2;

                    e.Graphics.DrawImage(currentIcon, new Rectangle(imgLeft, imgTop, imgWidth, imgHeight));
                    iconDown.Dispose();
                    iconUp.Dispose();

                    e.Handled = true;
                }
            }
        }


        // [29.10.2021 (v.3.7.1632)] Looks up the group and item assigned to a grid row.
        //
        private bool GetItemKeyValue(int rowIndex, out int groupEnumeratedIndex, out propertyGroup group, out int itemEnumeratedIndex, out propertyItem item)
        {
            bool retvalue = false;
            groupEnumeratedIndex = -1;
            group = null;
            itemEnumeratedIndex = -1;
            item = null;

            bool itemfound = false;
            foreach (KeyValuePair<int, propertyGroup> GroupKeyValue in this.groups)
            {
                foreach (KeyValuePair<int, propertyItem> ItemKeyValue in GroupKeyValue.Value.ItemDictionary)
                {
                    if (ItemKeyValue.Value.GetAssignedIndex() == rowIndex)
                    {
                        retvalue = true;
                        groupEnumeratedIndex = GroupKeyValue.Key;
                        group = GroupKeyValue.Value;
                        itemEnumeratedIndex = ItemKeyValue.Key;
                        item = ItemKeyValue.Value;
                        itemfound = true;
                        break;
                    }
                }
                if (itemfound) break; ;
            }

            return retvalue;
        }

        /// <summary>
        /// The grid won't hide the row that holds the current cell; it throws instead. So the
        /// current cell is moved to another visible row first. Every error is swallowed, so a row
        /// that can't be hidden simply stays visible.
        /// </summary>
        private void SetRowVisibility(DataGridViewRow row, bool visible)
        {
            try
            {
                if (visible)
                {
                    row.Visible = visible;
                }
                else if (row.DataGridView.CurrentCell != null)
                {
                    if (row.Index == row.DataGridView.CurrentCell.RowIndex)
                    {
                        // the current row can not be hidden: move the current cell to another visible row first.
                        foreach (DataGridViewRow otherRow in row.DataGridView.Rows)
                        {
                            // The loop doesn't stop after the first success. It may move the
                            // current cell again to later visible rows, but the row gets hidden as
                            // soon as any move lands.
                            if (otherRow.Visible && otherRow.Index != row.Index)
                            {
                                try
                                {
                                    row.DataGridView.CurrentCell = otherRow.Cells[1];
                                    if (row.Index != row.DataGridView.CurrentCell.RowIndex)
                                    {
                                        row.Visible = visible;
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                    }
                    else
                    {
                        row.Visible = visible;
                    }
                }
                else
                {
                    row.Visible = visible;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adds the title label and every visible row. Borders and margins are not counted.
        /// </summary>
        public int OverallHeight()
        {
            int height = 0;

            if (TitleLabel.Visible)
            {
                height += TitleLabel.Height;
            }

            foreach (DataGridViewRow row in propertyGrid.Rows)
            {
                if (row.Visible)
                {
                    height += row.Height;
                }
            }

            return height;
        }


        /// <summary>
        /// Cut and paste are offered only when isPastePossible is true, meaning an enabled text
        /// row. Copy needs only a non-empty cell. Menu captions show the cell or clipboard text in
        /// brackets. The designer strip and the editing-control menu are kept in step, and their
        /// items are used by position: 0 cut, 1 copy, 2 paste.
        /// </summary>
        private void AdaptContextMenuToCellContent(int rowindex, bool isPastePossible)
        {
            // The direct cast assumes column 1 holds a string, which is true for LABEL and TEXT
            // rows, the only ones that get here.
            string cellContentTextRaw = (string)propertyGrid.Rows[rowindex].Cells[1].Value;

            if (isPastePossible && !string.IsNullOrEmpty(cellContentTextRaw))
            {
                cUTToolStripMenuItem.Text = Menu.TranslatedString("CUT", this.translatedString) + " (" + cellContentTextRaw + ")";
                this.cUTToolStripMenuItem.Visible = true;

                this.DataGridViewTextBoxContextMenu.MenuItems[0].Text = Menu.TranslatedString("CUT", this.translatedString) + " (" + cellContentTextRaw + ")"; // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[0].Visible = true;
            }
            else
            {
                cUTToolStripMenuItem.Text = Menu.TranslatedString("CUT", this.translatedString);
                this.cUTToolStripMenuItem.Visible = false;

                this.DataGridViewTextBoxContextMenu.MenuItems[0].Text = Menu.TranslatedString("CUT", this.translatedString); // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[0].Visible = false;
            }

            if (!string.IsNullOrEmpty(cellContentTextRaw))
            {
                cOPYToolStripMenuItem.Text = Menu.TranslatedString("COPY", this.translatedString) + " (" + cellContentTextRaw + ")";
                this.cOPYToolStripMenuItem.Visible = true;

                this.DataGridViewTextBoxContextMenu.MenuItems[1].Text = Menu.TranslatedString("COPY", this.translatedString) + " (" + cellContentTextRaw + ")"; // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[1].Visible = true;
            }
            else
            {
                cOPYToolStripMenuItem.Text = Menu.TranslatedString("COPY", this.translatedString);
                this.cOPYToolStripMenuItem.Visible = false;

                this.DataGridViewTextBoxContextMenu.MenuItems[1].Text = Menu.TranslatedString("COPY", this.translatedString); // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[1].Visible = false;
            }

            string pastedContentTextRaw = Clipboard.GetText();
            if (isPastePossible && !string.IsNullOrEmpty(pastedContentTextRaw))
            {
                pASTEToolStripMenuItem.Text = Menu.TranslatedString("PASTE", this.translatedString) + " (" + pastedContentTextRaw + ")";
                this.pASTEToolStripMenuItem.Visible = true;

                this.DataGridViewTextBoxContextMenu.MenuItems[2].Text = Menu.TranslatedString("PASTE", this.translatedString) + " (" + pastedContentTextRaw + ")"; // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[2].Visible = true;
            }
            else
            {
                pASTEToolStripMenuItem.Text = Menu.TranslatedString("PASTE", this.translatedString);
                this.pASTEToolStripMenuItem.Visible = false;

                this.DataGridViewTextBoxContextMenu.MenuItems[2].Text = Menu.TranslatedString("PASTE", this.translatedString); // 08.noviembre.2021 v.3.8.1649
                this.DataGridViewTextBoxContextMenu.MenuItems[2].Visible = false;
            }
        }




        /// <summary>
        /// These handlers act on lastSelectedRowIndex, recorded when the menu or editor opened, not
        /// on the current cell.
        /// </summary>
        private void miCutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string cellContentTextRaw = (string)propertyGrid.Rows[this.lastSelectedRowIndex].Cells[1].Value;

            if (!string.IsNullOrEmpty(cellContentTextRaw))
            {
                Clipboard.SetText(cellContentTextRaw);
            }

            propertyGrid.Rows[this.lastSelectedRowIndex].Cells[1].Value = "";

            // Going through the edit-ended path applies clamping and raises the change event, just
            // as typing would. A cut of an empty cell still clears it and reports the change.
            DataGridPropertyView_CellEdited(1, this.lastSelectedRowIndex);
        }

        private void miCopyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string cellContentTextRaw = (string)propertyGrid.Rows[this.lastSelectedRowIndex].Cells[1].Value;

            if (!string.IsNullOrEmpty(cellContentTextRaw))
            {
                Clipboard.SetText(cellContentTextRaw);
            }
        }

        private void miPasteToolStripMenuItem_Click(object sender, EventArgs e)
        {

            string pastedContentTextRaw = Clipboard.GetText();

            propertyGrid.Rows[this.lastSelectedRowIndex].Cells[1].Value = pastedContentTextRaw;

            DataGridPropertyView_CellEdited(1, this.lastSelectedRowIndex);
        }


        private void CoordinatesFromCursorOnDataGrid() // [07.11.2021 v.3.8.1647]
        {
            Point datagridcoordinates = this.propertyGrid.PointToClient(Cursor.Position);

            DataGridView.HitTestInfo hit = this.propertyGrid.HitTest(datagridcoordinates.X, datagridcoordinates.Y);
            this.lastSelectedRowIndex = hit.RowIndex;
            this.lastSelectedColumnIndex = hit.ColumnIndex;
        }


        private void MainContextMenuStrip_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            CoordinatesFromCursorOnDataGrid();

            // [7.08.2020 2.1829.3.3 -BEGINS-] prevent context menu to be shown when no apropriate row and column are selected.
            int rowIndex = this.lastSelectedRowIndex;
            if (rowIndex < 0 || rowIndex >= propertyGrid.Rows.Count)
            {
                // With no row under the cursor the opening goes on without being cancelled, so the
                // menu shows with whatever items it last had.
                return;
            }

            int ctrlType = -1;

            try
            {
                ctrlType = (int)propertyGrid.Rows[rowIndex].Tag;
            }
            catch (Exception)
            {
                e.Cancel = true;
                return;
            }

            if (this.lastSelectedColumnIndex == 0)
            {
                e.Cancel = true;
                return;
            }

            if (!PropertyCellEditingAccepted(ctrlType, rowIndex))
            {
                e.Cancel = true;
                return;
            }

            // [7.08.2020 2.1829.3.3 -ENDS-]         
        }

        /// <summary>
        /// Only LABEL rows, and TEXT rows that belong to an item, accept the menu. LABEL rows never
        /// get cut or paste. Despite the name, this call also rewrites the menu captions, so it has
        /// side effects.
        /// </summary>
        private bool PropertyCellEditingAccepted(int ctrlType, int rowIndex)
        {
            bool datagridcellisvalidforcontextmenu = false;
            if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.LABEL)
            {
                AdaptContextMenuToCellContent(rowIndex, false);
                datagridcellisvalidforcontextmenu = true;
            }
            // [12.02.2020] v.2.1780.43
            else if (ctrlType == (int)PROPERTYCONTROL_ITEMTYPE.TEXT)
            {
                int groupEnumIndex;
                propertyGroup group;
                int itemEnumIndex;
                propertyItem item;

                if (GetItemKeyValue(rowIndex, out groupEnumIndex, out group, out itemEnumIndex, out item))
                {
                    if (item.Enabled)
                    {
                        AdaptContextMenuToCellContent(rowIndex, true);
                    }
                    else
                    {
                        AdaptContextMenuToCellContent(rowIndex, false);
                    }
                    datagridcellisvalidforcontextmenu = true;
                }
            }
            return datagridcellisvalidforcontextmenu;
        }


        #endregion

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.propertyGrid = new System.Windows.Forms.DataGridView();
            this.LabelColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ValueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.MainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.TitleLabel = new System.Windows.Forms.Label();
            this.MainContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cUTToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cOPYToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pASTEToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.propertyGrid)).BeginInit();
            this.MainLayout.SuspendLayout();
            this.MainContextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // propertyGrid
            // 
            this.propertyGrid.AllowUserToAddRows = false;
            this.propertyGrid.AllowUserToDeleteRows = false;
            this.propertyGrid.AllowUserToResizeColumns = false;
            this.propertyGrid.AllowUserToResizeRows = false;
            this.propertyGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.propertyGrid.ColumnHeadersVisible = false;
            this.propertyGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LabelColumn,
            this.ValueColumn});
            this.propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.propertyGrid.GridColor = System.Drawing.SystemColors.ControlLight;
            this.propertyGrid.Location = new System.Drawing.Point(0, 30);
            this.propertyGrid.Margin = new System.Windows.Forms.Padding(0);
            this.propertyGrid.MultiSelect = false;
            this.propertyGrid.Name = "propertyGrid";
            this.propertyGrid.RowHeadersVisible = false;
            this.propertyGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.propertyGrid.Size = new System.Drawing.Size(328, 281);
            this.propertyGrid.StandardTab = true;
            this.propertyGrid.TabIndex = 0;
            this.propertyGrid.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridPropertyView_cellContentClick);
            this.propertyGrid.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridPropertyView_cellEndEdit);
            this.propertyGrid.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridPropertyView_cellLeave);
            this.propertyGrid.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DataGridPropertyView_cellMouseClick);
            this.propertyGrid.CellPainting += new System.Windows.Forms.DataGridViewCellPaintingEventHandler(this.DataGridPropertyView_cellPainting);
            this.propertyGrid.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.DataGridPropertyView_cellValueChanged);
            this.propertyGrid.CurrentCellDirtyStateChanged += new System.EventHandler(this.DataGridPropertyView_currentCellDirtyStateChanged1);
            this.propertyGrid.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridView1_EditingControlShowing);
            this.propertyGrid.Scroll += new System.Windows.Forms.ScrollEventHandler(this.DataGridPropertyView_scroll);
            this.propertyGrid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.propertyGrid_KeyDown);
            // 
            // LabelColumn
            // 
            this.LabelColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.LabelColumn.HeaderText = "LC";
            this.LabelColumn.Name = "LabelColumn";
            this.LabelColumn.ReadOnly = true;
            this.LabelColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.LabelColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.LabelColumn.Width = 5;
            // 
            // ValueColumn
            // 
            this.ValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.ValueColumn.HeaderText = "VC";
            this.ValueColumn.Name = "VC";
            this.ValueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.ValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // MainLayout
            // 
            this.MainLayout.ColumnCount = 1;
            this.MainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Controls.Add(this.propertyGrid, 0, 1);
            this.MainLayout.Controls.Add(this.TitleLabel, 0, 0);
            this.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MainLayout.Location = new System.Drawing.Point(0, 0);
            this.MainLayout.Name = "MainLayout";
            this.MainLayout.RowCount = 2;
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.MainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.MainLayout.Size = new System.Drawing.Size(328, 311);
            this.MainLayout.TabIndex = 1;
            // 
            // TitleLabel
            // 
            this.TitleLabel.AutoSize = true;
            this.TitleLabel.BackColor = System.Drawing.Color.FromArgb(219, 234, 255);
            this.TitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TitleLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TitleLabel.ForeColor = System.Drawing.Color.MidnightBlue;
            this.TitleLabel.Location = new System.Drawing.Point(0, 0);
            this.TitleLabel.Margin = new System.Windows.Forms.Padding(0);
            this.TitleLabel.Name = "TitleLabel";
            this.TitleLabel.Size = new System.Drawing.Size(328, 30);
            this.TitleLabel.TabIndex = 1;
            this.TitleLabel.Text = "T";
            this.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // MainContextMenuStrip
            // 
            this.MainContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cUTToolStripMenuItem,
            this.cOPYToolStripMenuItem,
            this.pASTEToolStripMenuItem});
            this.MainContextMenuStrip.Name = "myContextMenuStrip";
            this.MainContextMenuStrip.Size = new System.Drawing.Size(107, 70);
            // 
            // cUTToolStripMenuItem
            // 
            this.cUTToolStripMenuItem.Name = "cUTToolStripMenuItem";
            this.cUTToolStripMenuItem.Size = new System.Drawing.Size(106, 22);
            this.cUTToolStripMenuItem.Text = "CUT";
            // 
            // cOPYToolStripMenuItem
            // 
            this.cOPYToolStripMenuItem.Name = "cOPYToolStripMenuItem";
            this.cOPYToolStripMenuItem.Size = new System.Drawing.Size(106, 22);
            this.cOPYToolStripMenuItem.Text = "COPY";
            // 
            // pASTEToolStripMenuItem
            // 
            this.pASTEToolStripMenuItem.Name = "pASTEToolStripMenuItem";
            this.pASTEToolStripMenuItem.Size = new System.Drawing.Size(106, 22);
            this.pASTEToolStripMenuItem.Text = "PASTE";
            // 
            // PropertyControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.MainLayout);
            this.DoubleBuffered = true;
            this.Name = "PropertyControl";
            this.Size = new System.Drawing.Size(328, 311);
            ((System.ComponentModel.ISupportInitialize)(this.propertyGrid)).EndInit();
            this.MainLayout.ResumeLayout(false);
            this.MainLayout.PerformLayout();
            this.MainContextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion Component Designer generated code
    }
}
