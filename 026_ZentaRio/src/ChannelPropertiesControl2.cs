/*
 * Presents one property-grid group for a chart channel (channel visibility, axis visibility,
 * Y-axis minimum and maximum, format, segment, line thickness and line type) and mirrors each
 * entry in a private field. SetTexts fills the option lists, initializes CHP, adds the items and
 * hooks the grid's change event; it is the only place items are added to CHP. Edits made in the
 * grid reach AllChest_ChangeHappenedEventHandler, which copies the new value into the matching
 * field and raises one of the Public_ events, after which subscribers read the value back through
 * the matching property. Setting a property goes the other way: it updates the field and pushes
 * the value into the grid with CHP.ChangeItem, using the item key 0 to 7 assigned in SetTexts. The
 * Clear methods store the empty string in both places.
 */
using ElneTix;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using static ValnoTix.Types;

namespace ZentaRio
{
    public partial class ChannelPropertiesControl2 : UserControl
    {
        #region VARIABLES

        /// <summary>
        /// The property grid that holds every item of this control; each setter and Clear method
        /// below addresses its items by the integer keys used in SetTexts.
        /// </summary>
        private ValnoTix.PropertyControl CHP;

        /// <summary>
        /// Last known checkbox states for item 0 (channel) and item 1 (axis). The handler never
        /// stores Indeterminate here, because it turns that state into Unchecked first.
        /// </summary>
        private CheckState gVisibility;
        private CheckState aVisibility;

        /// <summary>
        /// Last known text of items 2 to 4, 6 and 7. Each starts as null until it is set, so the
        /// IsCleared checks return false before the first assignment.
        /// </summary>
        private string gMinimum;
        private string gMaximum;
        private string gFormat;
        private string gThickness;
        private string gLineType;

        /// <summary>
        /// Segment selection kept as text. The empty string means no segment and reads back as -1
        /// through SegmentValue.
        /// </summary>
        private string gSegment;

        /// <summary>
        /// Option lists for the Segment (items0), Thickness (items1) and LineType (items2) combo
        /// boxes. SetTexts only appends to them and never clears them.
        /// </summary>
        private List<string> items0;
        private List<string> items1;
        private List<string> items2;

        #endregion VARIABLES

        #region INITS

        /// <summary>
        /// The lists are created empty here. They stay empty until SetTexts runs, so LineTypeIndex
        /// returns -1 and its setter throws for any index 0 or higher before that call.
        /// </summary>
        public ChannelPropertiesControl2()
        {
            InitializeComponent();

            items0 = new List<string>();
            items1 = new List<string>();
            items2 = new List<string>();
        }

        #endregion INITS

        #region PUBLIC_EVENTS

        /// <summary>
        /// Each event is raised with EventArgs.Empty and carries no value; a subscriber reads the
        /// new state through the matching property, such as ChannelVisibility or MinimumString.
        /// </summary>
        public event EventHandler Public_ChannelVisibilityValue_CheckedChanged;
        public event EventHandler Public_AxisVisibilityValue_CheckedChanged;

        public event EventHandler Public_MinimumValue_ValueChanged;
        public event EventHandler Public_MaximumValue_ValueChanged;

        public event EventHandler Public_FormatValue_TextChanged;

        public event EventHandler Public_SegmentValue_SelectedIndexChanged;

        public event EventHandler Public_LineThicknessValue_SelectedIndexChanged;

        public event EventHandler Public_LineTypeValue_SelectedIndexChanged;

        #endregion PUBLIC_EVENTS

        #region DISPOSE

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion DISPOSE

        #region TOOLBARS

        /// <summary>
        /// Builds the grid. The item keys 0 to 7 added here are the indices that ChangeItem uses
        /// throughout this class, so adding, removing or reordering an item means changing those
        /// indices too.
        /// </summary>
        public void SetTexts()
        {
            items0.Add("1");
            items0.Add("2");
            items0.Add("3");
            items0.Add("4");
            items0.Add("5");
            items0.Add(""); // Last must be empty ! This is How clear works.

            items1.Add("1");
            items1.Add("2");
            items1.Add("3");
            items1.Add("4");
            items1.Add("5");
            items1.Add(""); // Last must be empty ! This is How clear works.

            // The line-type entries are translated strings. LineTypeIndex finds a position by
            // comparing these strings, so the order here defines the index values that callers
            // use.
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Line"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_OV"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_VO"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_Midpoint"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Area"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_OV"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_VO"));
            items2.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_Midpoint"));
            items2.Add(""); // Last must be empty ! This is How clear works.

            // CHP is initialized before any group is added; the context-menu table comes from the
            // shared language class.
            CHP.Init("", 1.0f, LanguageAndUIStaticClass.contextMenuTableAsDictionary);

            Dictionary<int, propertyGroup> propertyGroups = new Dictionary<int, propertyGroup>();
            Dictionary<int, propertyItem> propertyItems1 = new Dictionary<int, propertyItem>();

            // Items 0 and 1 are three-state checkboxes that start Unchecked. The handler still
            // refuses the Indeterminate state for them.
            propertyItems1.Add(0, new propertyItem("ChannelIsVisible", LanguageAndUIStaticClass.Tr("Column_Visible"), PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX, null,
                CheckState.Unchecked, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(1, new propertyItem("AxisIsVisible", LanguageAndUIStaticClass.Tr("AxisIsVisible"), PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX, null,
                CheckState.Unchecked, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(2, new propertyItem("Minimum_YAxis", LanguageAndUIStaticClass.Tr("Minimum_YAxis"), PROPERTYCONTROL_ITEMTYPE.TEXT, null,
                null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(3, new propertyItem("Maximum_YAxis", LanguageAndUIStaticClass.Tr("Maximum_YAxis"), PROPERTYCONTROL_ITEMTYPE.TEXT, null,
                null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(4, new propertyItem("FormatValue", LanguageAndUIStaticClass.Tr("Format"), PROPERTYCONTROL_ITEMTYPE.TEXT, null,
                null, null, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            // Items 5 to 7 take their choices from the lists filled above, each ending in the
            // empty entry.
            propertyItems1.Add(5, new propertyItem("Segment", LanguageAndUIStaticClass.Tr("Segment"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, null,
                null, items0, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(6, new propertyItem("Thickness", LanguageAndUIStaticClass.Tr("Thickness"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, null,
                null, items1, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));
            propertyItems1.Add(7, new propertyItem("LineType", LanguageAndUIStaticClass.Tr("LineType"), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, null,
                null, items2, true, true, Color.Empty, Color.Empty, -1, double.NaN, double.NaN, "", false));


            // All eight items belong to one group stored under key 0.
            propertyGroups.Add(0, new propertyGroup("", propertyItems1, true, true));

            // ------
            CHP.AddGroups(propertyGroups);

            // The handler is attached only after the groups exist, so building the grid does not
            // run the handler.
            CHP.SomethingHasHappened += AllChest_ChangeHappenedEventHandler;
        }

        #region Handlers


        /// <summary>
        /// Routes a change first by item type and then by item name. For each known name it stores
        /// parController in the matching field and raises the matching public event, but only when
        /// that event has a subscriber. With no subscriber the field keeps its old value.
        /// </summary>
        private void AllChest_ChangeHappenedEventHandler(object sender, EventArgs e)
        {
            ValnoTix.PropertyControl classIn = (ValnoTix.PropertyControl)sender;

            int parId = 0;
            propertyGroup parGroup = null;
            int parItemId = 0;
            propertyItem parItem = null;
            string parValue = "";
            string parField = "";
            object parController = null;

            // Fetches the details of the last change from the grid; parController holds the new
            // value, a string for text and combo items and a CheckState for checkboxes.
            classIn.GetLatestEventAttributes(out parId, out parGroup, out parItemId, out parItem, out parValue, out parField, out parController);

            // Items that are unnamed or disabled are ignored, and so are names that none of the
            // cases match.
            if ((parItem.Name != "") && (parItem.Enabled == true))
            {
                ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE propertyItemType = parItem.PropertyItemType;

                switch (propertyItemType)
                {
                    case PROPERTYCONTROL_ITEMTYPE.TEXT:
                        {
                            switch (parItem.Name)
                            {
                                // The minimum, maximum and format are passed on as raw text and
                                // are not parsed or checked here.
                                case "Minimum_YAxis":
                                    {
                                        if (Public_MinimumValue_ValueChanged != null)
                                        {
                                            gMinimum = (string)parController;
                                            Public_MinimumValue_ValueChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                                case "Maximum_YAxis":
                                    {
                                        if (Public_MaximumValue_ValueChanged != null)
                                        {
                                            gMaximum = (string)parController;
                                            Public_MaximumValue_ValueChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                                case "FormatValue":
                                    {
                                        if (Public_FormatValue_TextChanged != null)
                                        {
                                            gFormat = (string)parController;
                                            Public_FormatValue_TextChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                            }

                            break;
                        }
                    case PROPERTYCONTROL_ITEMTYPE.COMBOBOX:
                        {
                            switch (parItem.Name)
                            {
                                // Combo selections arrive as the text of the chosen entry, for
                                // example "3" for a thickness, and are kept as that text.
                                // LineThicknessValue and SegmentValue convert it to a number
                                // later.
                                case "Segment":
                                    {
                                        if (Public_SegmentValue_SelectedIndexChanged != null)
                                        {
                                            gSegment = (string)parController;
                                            Public_SegmentValue_SelectedIndexChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                                case "Thickness":
                                    {
                                        if (Public_LineThicknessValue_SelectedIndexChanged != null)
                                        {
                                            gThickness = (string)parController;
                                            Public_LineThicknessValue_SelectedIndexChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                                case "LineType":
                                    {
                                        if (Public_LineTypeValue_SelectedIndexChanged != null)
                                        {
                                            gLineType = (string)parController;
                                            Public_LineTypeValue_SelectedIndexChanged(this, EventArgs.Empty);
                                        }
                                        break;
                                    }
                            }

                            break;
                        }
                    case PROPERTYCONTROL_ITEMTYPE.THREESTATECHECKBOX:
                        {
                            switch (parItem.Name)
                            {
                                case "ChannelIsVisible":
                                    {
                                        // Clicking a three-state checkbox can produce
                                        // Indeterminate. Here it is replaced by Unchecked and
                                        // written back to item 0, so the grid and gVisibility
                                        // agree.
                                        if ((CheckState)parController == CheckState.Indeterminate) // Forbidden
                                        {
                                            parController = CheckState.Unchecked; // Make unchecked
 
                                            CHP.ChangeItem(0,
                                                            null,
                                                            parController, // THIS actual change
                                                            null, null, null, null, null, Double.NaN, Double.NaN, null);
                                        }

                                        // The coerced value is the one stored and reported, so
                                        // subscribers never see Indeterminate for the channel.
                                        if (Public_ChannelVisibilityValue_CheckedChanged != null)
                                        {
                                            gVisibility = (CheckState)parController;
                                            Public_ChannelVisibilityValue_CheckedChanged(this, EventArgs.Empty);
                                        }

                                        break;
                                    }
                                case "AxisIsVisible":
                                    {
                                        // Same coercion as for the channel checkbox, written back
                                        // to item 1.
                                        if ((CheckState)parController == CheckState.Indeterminate) // Forbidden
                                        {
                                            parController = CheckState.Unchecked; // Make unchecked

                                            CHP.ChangeItem(1,
                                                            null,
                                                            parController, // THIS actual change
                                                            null, null, null, null, null, Double.NaN, Double.NaN, null);
                                        }

                                        if (Public_AxisVisibilityValue_CheckedChanged != null)
                                        {
                                            aVisibility = (CheckState)parController;
                                            Public_AxisVisibilityValue_CheckedChanged(this, EventArgs.Empty);
                                        }

                                        break;
                                    }
                            }

                            break;
                        }
                }
            }
        }

        #endregion Handlers

        /////////// EXTERNS ////////////

        // CHANNEL
        public CheckState ChannelVisibility
        {
            get
            {
                return gVisibility;
            }
            // Updates the field first and then the grid, so the getter gives the new state whether
            // or not the grid raises a change event.
            set
            {
                gVisibility = value;
                CHP.ChangeItem(0, null,
                                gVisibility, // THIS actual change
                                null, null, null, null, null, Double.NaN, Double.NaN, null);
            }
        }

        // AXIS
        public CheckState AxisVisibility
        {
            get
            {
                return aVisibility;
            }
            set
            {
                aVisibility = value;
                CHP.ChangeItem(1, null,
                                aVisibility, // THIS actual change
                                null, null, null, null, null, Double.NaN, Double.NaN, null);
            }
        }

        // MINIMUM VALUE
        public string MinimumString
        {
            get
            {
                return gMinimum;
            }
            set
            {
                // The value is passed to item 2 unchanged; an empty string gives the same state as
                // MinimumClear.
                gMinimum = value;
                CHP.ChangeItem(2, null, gMinimum, null, null, null, null, null, Double.NaN, Double.NaN, null);
            }
        }

        public void MinimumClear()
        {
            gMinimum = "";
            CHP.ChangeItem(2, null, gMinimum, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        /// <summary>
        /// Compares with "" only; a null minimum, as before any assignment, does not count as
        /// cleared.
        /// </summary>
        public bool MinimumIsCleared()
        {
            return (gMinimum == "");
        }

        // MAXIMUM VALUE
        public string MaximumString
        {
            get
            {
                return gMaximum;
            }
            set
            {
                gMaximum = value;
                // Item 3 mirrors the maximum in the same way that item 2 mirrors the minimum.
                CHP.ChangeItem(3, null, gMaximum, null, null, null, null, null, Double.NaN, Double.NaN, null);
            }
        }


        public void MaximumClear()
        {
            gMaximum = "";
            CHP.ChangeItem(3, null, gMaximum, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        public bool MaximumIsCleared()
        {
            return (gMaximum == "");
        }

        // Format
        public string Format
        {
            get
            {
                return gFormat;
            }
            set
            {
                gFormat = value;
                // Item 4 holds the format text; FormatClear below sets it to the empty string.
                CHP.ChangeItem(4, null, gFormat, null, null, null, null, null, Double.NaN, Double.NaN, null);
            }
        }

        public void DisplayFormat(string minmaxformat) // 2.12.028
        { // Reserve for future format. Not used!
        }


        public void FormatClear()
        {
            gFormat = "";
            CHP.ChangeItem(4, null, gFormat, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        // LINE THICKNESS
        public int LineThicknessValue
        {
            get
            {
                // The empty string means no selection and gives -1. Otherwise the stored text such
                // as "4" is converted to 4; a null field, before any assignment, converts to 0.
                if (gThickness == "")
                    return -1;

                return System.Convert.ToInt32(gThickness);
            }
            set
            {
                // Only 1 to 5, the values offered in items1, are stored. Any other number, for
                // example 0 or 6, clears the selection and the getter then returns -1.
                if ((value >= 1) && (value <= 5))
                {
                    gThickness = value.ToString();
                    CHP.ChangeItem(6, null, gThickness, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
                else
                {
                    gThickness = "";
                    CHP.ChangeItem(6, null, gThickness, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
            }
        }

        public void LineThicknessClear()
        {
            gThickness = "";
            CHP.ChangeItem(6, null, gThickness, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        /// <summary>
        /// Maps between the selected line-type text and its position in items2. For example, the
        /// translated "LineType_Area" entry gives 4.
        /// </summary>
        public int LineTypeIndex
        {
            get
            {
                // Linear search over all entries, including the trailing empty one. After
                // LineTypeClear, gLineType is "" and matches that last entry, so the getter
                // returns 8 rather than -1.
                for (int i = 0; i < items2.Count; i++)
                {
                    if (items2[i] == gLineType)
                    {
                        return i;
                    }
                }

                return -1;
            }
            set
            {
                // Any index 0 or higher must be below items2.Count, or the list indexer throws. A
                // negative index clears the selection instead.
                if (value >= 0)
                {
                    gLineType = items2[value];
                    CHP.ChangeItem(7, null, gLineType, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
                else
                {
                    gLineType = "";
                    CHP.ChangeItem(7, null, gLineType, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
            }
        }

        /// <summary>
        /// Read-only access to the translated text of the current line type, or "" when it is
        /// cleared.
        /// </summary>
        public string LineTypeText
        {
            get
            {
                return gLineType;
            }
        }

        public void LineTypeClear()
        {
            gLineType = "";
            CHP.ChangeItem(7, null, gLineType, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        // SEGMENT
        public int SegmentValue
        {
            get
            {
                string segment = gSegment;

                // The same conversion as LineThicknessValue: "" gives -1, "2" gives 2.
                if (segment == "")
                    return -1;

                return System.Convert.ToInt32(segment);
            }
            set
            {
                // Only a lower bound is checked. A value such as 7 is stored as "7" even though
                // items0 offers only 1 to 5.
                if (value >= 1)
                {
                    gSegment = value.ToString();
                    CHP.ChangeItem(5, null, gSegment, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
                else
                {
                    gSegment = "";
                    CHP.ChangeItem(5, null, gSegment, null, null, null, null, null, Double.NaN, Double.NaN, null);
                }
            }
        }

        public void SegmentClear()
        {
            gSegment = "";
            CHP.ChangeItem(5, null, gSegment, null, null, null, null, null, Double.NaN, Double.NaN, null);
        }

        #endregion TOOLBARS

        /// <summary>
        /// Shows or hides the whole grid through CHP; the stored field values are not touched.
        /// </summary>
        internal void SetBarVisibility(bool set)
        {
            CHP.SetOverallVisibility(set);
        }

        /// <summary>
        /// Returns the height that CHP reports for its content, so a caller can size the
        /// surrounding layout.
        /// </summary>
        public int BarOverallHeight() // 2.12.101
        {
            return CHP.OverallHeight();
        }
    }
}
