/*
 * A Windows Forms user control for editing one channel's display settings: two visibility check
 * boxes, minimum and maximum number inputs, a format text box, and drop-downs for segment, line
 * thickness and line type. Callers fill and read it through public properties. Each inner editor's
 * change event is passed on as a public event with this control as sender, so listeners read the
 * new value back through the matching property. SetTexts fills the three drop-downs, so the
 * index-based properties depend on it having run first. Each list ends with an empty item that the
 * clear methods and out-of-range setters select.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ECTSCLibrary2;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// Holds no settings of its own; every property reads or writes the inner editor directly.
    /// </summary>
    public class ChannelPropertiesControl : UserControl
    {
        /// <summary>
        /// InitializeComponent builds the editors and wires their events, but the drop-downs stay
        /// empty until SetTexts is called.
        /// </summary>
        public ChannelPropertiesControl()
        {
            InitializeComponent();

        }

        /// <summary>
        /// Every public event is raised with this control as sender and EventArgs.Empty, so
        /// subscribers must query the properties for the new value.
        /// </summary>
        public event EventHandler Public_ChannelVisibilityValue_CheckedChanged;
        public event EventHandler Public_AxisVisibilityValue_CheckedChanged;
        /// <summary>
        /// The minimum and maximum inputs use an immediate value-changed trigger, so these two
        /// events follow each change of value as it happens.
        /// </summary>
        public event EventHandler Public_MinimumValue_ValueChanged;
        public event EventHandler Public_MaximumValue_ValueChanged;
        /// <summary>
        /// Despite its name, this event is raised when the format box is validated or Enter is
        /// pressed in it, not on every keystroke.
        /// </summary>
        public event EventHandler Public_FormatValue_TextChanged;
        public event EventHandler Public_SegmentValue_SelectedIndexChanged;
        public event EventHandler Public_LineThicknessValue_SelectedIndexChanged;
        public event EventHandler Public_LineTypeValue_SelectedIndexChanged;

        /// <summary>
        /// Sets the translated captions and appends the drop-down items. Items are added, not
        /// replaced, so a second call appends another full set to each list.
        /// </summary>
        public void SetTexts()
        {
            screenInfo.GetScreenBasedMultiplier(this);

            this.ChannelVisibilityLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Column_Visible");
            this.AxisVisibilityLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("AxisIsVisible");
            this.MinimumLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Minimum_YAxis");
            this.MaximumLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Maximum_YAxis");
            this.FormatLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Format");
            this.SegmentLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Segment");
            this.LineThicknessLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("Thickness");
            this.LineTypeLayoutControlItem.Text = LanguageAndUIStaticClass.Tr("LineTYpe");
            // Item order fixes the numbers LineTypeNumber uses: indices 0 to 7 are the eight line
            // types and index 8 is the empty item.
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Line"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_OV"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_VO"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_Midpoint"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Area"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_OV"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_VO"));
            this.LineTypeValue.Items.Add(LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_Midpoint"));
            // This trailing empty item is the target of LineTypeClear and of a negative
            // LineTypeNumber.
            this.LineTypeValue.Items.Add("");
            // Item i shows i+1, which lets LineThickness convert between index and value by adding
            // or subtracting one; index 5 is the empty item.
            this.LineThicknessValue.Items.Add("1");
            this.LineThicknessValue.Items.Add("2");
            this.LineThicknessValue.Items.Add("3");
            this.LineThicknessValue.Items.Add("4");
            this.LineThicknessValue.Items.Add("5");
            this.LineThicknessValue.Items.Add("");
            // Same layout as the thickness list: values 1 to 5 at indices 0 to 4, then the empty
            // item at index 5.
            this.SegmentValue.Items.Add("1");
            this.SegmentValue.Items.Add("2");
            this.SegmentValue.Items.Add("3");
            this.SegmentValue.Items.Add("4");
            this.SegmentValue.Items.Add("5");
            this.SegmentValue.Items.Add("");
        }

        /// <summary>
        /// Passes the three-state check value straight through; the setter redraws the box and
        /// recalculates its layout.
        /// </summary>
        public System.Windows.Forms.CheckState ChannelVisibility
        {
            get
            {
                return this.ChannelVisibilityValue.CheckState;
            }
            set
            {
                this.ChannelVisibilityValue.CheckState = value;
                this.ChannelVisibilityValue.Refresh();
                this.ChannelVisibilityValue.RecalcLayout();
            }

        }

        public System.Windows.Forms.CheckState AxisVisibility
        {
            get
            {
                return this.AxisVisibilityValue.CheckState;
            }
            set
            {
                this.AxisVisibilityValue.CheckState = value;
                this.AxisVisibilityValue.Refresh();
                this.AxisVisibilityValue.PerformLayout();
            }

        }

        /// <summary>
        /// Reads the number input's Value; after MinimumClear only the text is emptied, so check
        /// MinimumIsCleared before relying on this value.
        /// </summary>
        public double Minimum
        {
            get
            {
                return this.MinimumValue.Value;
            }
            set
            {
                this.MinimumValue.Value = value;
                this.MinimumValue.Refresh();
                this.MinimumValue.PerformLayout();
            }
        }

        /// <summary>
        /// Blanks the displayed text without assigning Value, which is how an unset minimum is
        /// represented.
        /// </summary>
        public void MinimumClear()
        {
            this.MinimumValue.Text = "";
        }

        /// <summary>
        /// True only while the text is exactly empty, as MinimumClear leaves it.
        /// </summary>
        public bool MinimumIsCleared()
        {
            return this.MinimumValue.Text == "";
        }

        /// <summary>
        /// Same pattern as Minimum, backed by the maximum input.
        /// </summary>
        public double Maximum
        {
            get
            {
                return this.MaximumValue.Value;
            }
            set
            {
                this.MaximumValue.Value = value;
                this.MaximumValue.Refresh();
                this.MaximumValue.PerformLayout();
            }
        }

        public void MaximumClear()
        {
            this.MaximumValue.Text = "";
        }

        public bool MaximumIsCleared()
        {
            return this.MaximumValue.Text == "";
        }

        private void PropertyLayoutControl_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Plain text pass-through; setting it does not raise Public_FormatValue_TextChanged,
        /// because that event follows only validation and the Enter key.
        /// </summary>
        public string Format
        {
            get
            {
                return this.FormatValue.Text;
            }
            set
            {
                this.FormatValue.Text = value;
                this.FormatValue.Refresh();
                this.FormatValue.PerformLayout();
            }
        }

        /// <summary>
        /// Applies one display format to both number inputs. If the first assignment succeeds and
        /// the second throws, the minimum keeps the new format and the maximum the old; the error
        /// is only printed for debugging.
        /// </summary>
        public void DisplayFormat(string minmaxformat)
        {
            try
            {
                this.MinimumValue.DisplayFormat = minmaxformat;
                this.MaximumValue.DisplayFormat = minmaxformat;
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
            }
        }

        public void FormatClear()
        {
            this.FormatValue.Text = "";
        }

        /// <summary>
        /// The getter returns index plus one as text. For example, index 2 gives "3", the empty
        /// item at index 5 gives "6", and no selection (-1) gives "0".
        /// </summary>
        public string LineThickness
        {
            get
            {
                return Convert.ToString(this.LineThicknessValue.SelectedIndex + 1);
            }
            // Only the exact empty string counts as blank here, while Segment also trims. A value
            // of zero or less selects the empty item, "3" selects index 2, and "6" lands on the
            // empty item. Text that is not a number makes Convert.ToInt32 throw.
            set
            {
                if (value == "")
                {
                    this.LineThicknessValue.SelectedIndex = this.LineThicknessValue.Items.Count - 1;
                }
                else
                {
                    if (Convert.ToInt32(value) > 0)
                    {
                        this.LineThicknessValue.SelectedIndex = Convert.ToInt32(value) - 1;
                    }
                    else
                    {
                        this.LineThicknessValue.SelectedIndex = this.LineThicknessValue.Items.Count - 1;
                    }
                }
                this.LineThicknessValue.Refresh();
                this.LineThicknessValue.PerformLayout();
            }
        }

        /// <summary>
        /// Selects the last item, the empty one appended by SetTexts.
        /// </summary>
        public void LineThicknessClear()
        {
            this.LineThicknessValue.SelectedIndex = this.LineThicknessValue.Items.Count - 1;
            this.LineThicknessValue.Refresh();
            this.LineThicknessValue.PerformLayout();
        }

        /// <summary>
        /// Exposes the raw index: 0 to 7 are line types, 8 is the empty item and -1 means nothing
        /// is selected. The setter maps any negative value to the empty item.
        /// </summary>
        public int LineTypeNumber
        {
            get
            {
                return this.LineTypeValue.SelectedIndex;
            }
            set
            {
                if (value >= 0)
                {
                    this.LineTypeValue.SelectedIndex = value;
                }
                else
                {
                    this.LineTypeValue.SelectedIndex = this.LineTypeValue.Items.Count - 1;
                }
                this.LineTypeValue.Refresh();
                this.LineTypeValue.PerformLayout();
            }
        }

        /// <summary>
        /// Returns the translated caption of the selection, or "" both when nothing is selected and
        /// when the empty item is selected.
        /// </summary>
        public string LineTypeText
        {
            get
            {
                if (this.LineTypeValue.SelectedIndex < 0)
                {
                    return "";
                }
                return this.LineTypeValue.Items[this.LineTypeValue.SelectedIndex].ToString();

            }

        }

        public void LineTypeClear()
        {
            this.LineTypeValue.SelectedIndex = this.LineTypeValue.Items.Count - 1;
            this.LineTypeValue.Refresh();
            this.LineTypeValue.PerformLayout();
        }

        /// <summary>
        /// Same index-plus-one mapping as LineThickness: index 4 reads as "5" and "2" selects index
        /// 1. The setter trims first, so whitespace-only text also selects the empty item.
        /// </summary>
        public string Segment
        {
            get
            {
                return Convert.ToString(this.SegmentValue.SelectedIndex + 1);
            }
            set
            {
                if (value.Trim() == "")
                {
                    this.SegmentValue.SelectedIndex = this.SegmentValue.Items.Count - 1;
                }
                else
                {
                    if (Convert.ToInt32(value) > 0)
                    {
                        this.SegmentValue.SelectedIndex = Convert.ToInt32(value) - 1;
                    }
                    else
                    {
                        this.SegmentValue.SelectedIndex = this.SegmentValue.Items.Count - 1;
                    }
                }
                this.SegmentValue.Refresh();
                this.SegmentValue.PerformLayout();
            }
        }

        public void SegmentClear()
        {
            this.SegmentValue.SelectedIndex = this.SegmentValue.Items.Count - 1;
            this.SegmentValue.Refresh();
            this.SegmentValue.PerformLayout();
        }

        /// <summary>
        /// Each relay handler below replaces the inner control as sender with this control, and
        /// raises its event only when someone has subscribed.
        /// </summary>
        private void ChannelVisibilityValue_CheckedChanged(object sender, EventArgs e)
        {
            if (this.Public_ChannelVisibilityValue_CheckedChanged != null)
            {
                Public_ChannelVisibilityValue_CheckedChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void AxisVisibilityValue_CheckedChanged(object sender, EventArgs e)
        {
            if (this.Public_AxisVisibilityValue_CheckedChanged != null)
            {
                Public_AxisVisibilityValue_CheckedChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void SegmentValue_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.Public_SegmentValue_SelectedIndexChanged != null)
            {
                Public_SegmentValue_SelectedIndexChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void LineThicknessValue_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.Public_LineThicknessValue_SelectedIndexChanged != null)
            {
                Public_LineThicknessValue_SelectedIndexChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void LineTypeValue_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.Public_LineTypeValue_SelectedIndexChanged != null)
            {
                Public_LineTypeValue_SelectedIndexChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void MinimumValue_ValueChanged(object sender, EventArgs e)
        {
            if (this.Public_MinimumValue_ValueChanged != null)
            {
                Public_MinimumValue_ValueChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        private void MaximumValue_ValueChanged(object sender, EventArgs e)
        {
            if (this.Public_MaximumValue_ValueChanged != null)
            {
                Public_MaximumValue_ValueChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        /// <summary>
        /// Validated fires after focus leaves the box and validation succeeds.
        /// </summary>
        private void FormatValue_Validated(object sender, EventArgs e)
        {
            if (this.Public_FormatValue_TextChanged != null)
            {
                Public_FormatValue_TextChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }

        /// <summary>
        /// Enter raises the same event as Validated, so pressing Enter and then leaving the box
        /// raises it twice.
        /// </summary>
        private void FormatValue_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.KeyCode == Keys.Enter) && (this.Public_FormatValue_TextChanged != null))
            {
                Public_FormatValue_TextChanged.Invoke(this, EventArgs.Empty); //raise event, if subscribers
            }
        }


        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only on an explicit dispose, not from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Adds the layout items to the root group in display order. The English captions set here
        /// are replaced by SetTexts. Layout is suspended and the number inputs are held in
        /// BeginInit until every property is set.
        /// </summary>
        private void InitializeComponent()
        {

            this.PropertyLayoutControl = new DevComponents.DotNetBar.Layout.LayoutControl();
            this.SegmentValue = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.FormatValue = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.AxisVisibilityValue = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.ChannelVisibilityValue = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.MinimumValue = new DevComponents.Editors.DoubleInput();
            this.MaximumValue = new DevComponents.Editors.DoubleInput();
            this.LineThicknessValue = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.LineTypeValue = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.ChannelVisibilityLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.AxisVisibilityLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.MinimumLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.MaximumLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.FormatLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.SegmentLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.LineThicknessLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.LineTypeLayoutControlItem = new DevComponents.DotNetBar.Layout.LayoutControlItem();
            this.PropertyLayoutControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MinimumValue)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.MaximumValue)).BeginInit();
            this.SuspendLayout();
            // 
            // PropertyLayoutControl
            // 
            this.PropertyLayoutControl.AutoScaleLayout = false;
            this.PropertyLayoutControl.BackColor = System.Drawing.Color.Transparent;
            this.PropertyLayoutControl.Controls.Add(this.SegmentValue);
            this.PropertyLayoutControl.Controls.Add(this.FormatValue);
            this.PropertyLayoutControl.Controls.Add(this.AxisVisibilityValue);
            this.PropertyLayoutControl.Controls.Add(this.ChannelVisibilityValue);
            this.PropertyLayoutControl.Controls.Add(this.MinimumValue);
            this.PropertyLayoutControl.Controls.Add(this.MaximumValue);
            this.PropertyLayoutControl.Controls.Add(this.LineThicknessValue);
            this.PropertyLayoutControl.Controls.Add(this.LineTypeValue);
            this.PropertyLayoutControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.PropertyLayoutControl.Location = new System.Drawing.Point(0, 0);
            this.PropertyLayoutControl.Name = "PropertyLayoutControl";
            this.PropertyLayoutControl.RootGroup.Items.AddRange(new DevComponents.DotNetBar.Layout.LayoutItemBase[] {
            this.ChannelVisibilityLayoutControlItem,
            this.AxisVisibilityLayoutControlItem,
            this.MinimumLayoutControlItem,
            this.MaximumLayoutControlItem,
            this.FormatLayoutControlItem,
            this.SegmentLayoutControlItem,
            this.LineThicknessLayoutControlItem,
            this.LineTypeLayoutControlItem});
            this.PropertyLayoutControl.Size = new System.Drawing.Size(300, 229);
            this.PropertyLayoutControl.TabIndex = 0;
            this.PropertyLayoutControl.Click += new System.EventHandler(this.PropertyLayoutControl_Click);
            // 
            // SegmentValue
            // 
            this.SegmentValue.DisplayMember = "Text";
            this.SegmentValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.SegmentValue.FormattingEnabled = true;
            this.SegmentValue.ItemHeight = 14;
            this.SegmentValue.Location = new System.Drawing.Point(126, 102);
            this.SegmentValue.Margin = new System.Windows.Forms.Padding(0);
            this.SegmentValue.Name = "SegmentValue";
            this.SegmentValue.Size = new System.Drawing.Size(172, 20);
            this.SegmentValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.SegmentValue.TabIndex = 5;
            this.SegmentValue.SelectedIndexChanged += new System.EventHandler(this.SegmentValue_SelectedIndexChanged);
            // 
            // FormatValue
            // 
            this.FormatValue.Border.Class = "TextBoxBorder";
            this.FormatValue.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.FormatValue.Location = new System.Drawing.Point(126, 77);
            this.FormatValue.Margin = new System.Windows.Forms.Padding(0);
            this.FormatValue.Name = "FormatValue";
            this.FormatValue.PreventEnterBeep = true;
            this.FormatValue.Size = new System.Drawing.Size(172, 20);
            this.FormatValue.TabIndex = 4;
            this.FormatValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormatValue_KeyDown);
            this.FormatValue.Validated += new System.EventHandler(this.FormatValue_Validated);
            // 
            // AxisVisibilityValue
            // 
            this.AxisVisibilityValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.AxisVisibilityValue.Location = new System.Drawing.Point(278, 4);
            this.AxisVisibilityValue.Margin = new System.Windows.Forms.Padding(0);
            this.AxisVisibilityValue.Name = "AxisVisibilityValue";
            this.AxisVisibilityValue.Size = new System.Drawing.Size(18, 17);
            this.AxisVisibilityValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.AxisVisibilityValue.TabIndex = 1;
            this.AxisVisibilityValue.CheckedChanged += new System.EventHandler(this.AxisVisibilityValue_CheckedChanged);
            // 
            // ChannelVisibilityValue
            // 
            this.ChannelVisibilityValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ChannelVisibilityValue.Location = new System.Drawing.Point(128, 4);
            this.ChannelVisibilityValue.Margin = new System.Windows.Forms.Padding(0);
            this.ChannelVisibilityValue.Name = "ChannelVisibilityValue";
            this.ChannelVisibilityValue.Size = new System.Drawing.Size(18, 17);
            this.ChannelVisibilityValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.ChannelVisibilityValue.TabIndex = 0;
            this.ChannelVisibilityValue.CheckedChanged += new System.EventHandler(this.ChannelVisibilityValue_CheckedChanged);
            // 
            // MinimumValue
            // 
            this.MinimumValue.BackgroundStyle.Class = "DateTimeInputBackground";
            this.MinimumValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.MinimumValue.ButtonFreeText.Checked = true;
            this.MinimumValue.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2;
            this.MinimumValue.FreeTextEntryMode = true;
            this.MinimumValue.Increment = 1D;
            this.MinimumValue.Location = new System.Drawing.Point(126, 27);
            this.MinimumValue.Margin = new System.Windows.Forms.Padding(0);
            this.MinimumValue.Name = "MinimumValue";
            this.MinimumValue.Size = new System.Drawing.Size(172, 20);
            this.MinimumValue.TabIndex = 2;
            this.MinimumValue.ValueChangedTrigger = DevComponents.Editors.eTriggerType.Immediate;
            this.MinimumValue.ValueChanged += new System.EventHandler(this.MinimumValue_ValueChanged);
            // 
            // MaximumValue
            // 
            this.MaximumValue.BackgroundStyle.Class = "DateTimeInputBackground";
            this.MaximumValue.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.MaximumValue.ButtonFreeText.Checked = true;
            this.MaximumValue.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2;
            this.MaximumValue.FreeTextEntryMode = true;
            this.MaximumValue.Increment = 1D;
            this.MaximumValue.Location = new System.Drawing.Point(126, 52);
            this.MaximumValue.Margin = new System.Windows.Forms.Padding(0);
            this.MaximumValue.Name = "MaximumValue";
            this.MaximumValue.Size = new System.Drawing.Size(172, 20);
            this.MaximumValue.TabIndex = 3;
            this.MaximumValue.ValueChangedTrigger = DevComponents.Editors.eTriggerType.Immediate;
            this.MaximumValue.ValueChanged += new System.EventHandler(this.MaximumValue_ValueChanged);
            // 
            // LineThicknessValue
            // 
            this.LineThicknessValue.DisplayMember = "Text";
            this.LineThicknessValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.LineThicknessValue.FormattingEnabled = true;
            this.LineThicknessValue.ItemHeight = 14;
            this.LineThicknessValue.Location = new System.Drawing.Point(126, 127);
            this.LineThicknessValue.Margin = new System.Windows.Forms.Padding(0);
            this.LineThicknessValue.Name = "LineThicknessValue";
            this.LineThicknessValue.Size = new System.Drawing.Size(172, 20);
            this.LineThicknessValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.LineThicknessValue.TabIndex = 6;
            this.LineThicknessValue.SelectedIndexChanged += new System.EventHandler(this.LineThicknessValue_SelectedIndexChanged);
            // 
            // LineTypeValue
            // 
            this.LineTypeValue.DisplayMember = "Text";
            this.LineTypeValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.LineTypeValue.FormattingEnabled = true;
            this.LineTypeValue.ItemHeight = 14;
            this.LineTypeValue.Location = new System.Drawing.Point(126, 152);
            this.LineTypeValue.Margin = new System.Windows.Forms.Padding(0);
            this.LineTypeValue.Name = "LineTypeValue";
            this.LineTypeValue.Size = new System.Drawing.Size(172, 20);
            this.LineTypeValue.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.LineTypeValue.TabIndex = 7;
            this.LineTypeValue.SelectedIndexChanged += new System.EventHandler(this.LineTypeValue_SelectedIndexChanged);
            // 
            // ChannelVisibilityLayoutControlItem
            // 
            this.ChannelVisibilityLayoutControlItem.Control = this.ChannelVisibilityValue;
            this.ChannelVisibilityLayoutControlItem.Height = 25;
            this.ChannelVisibilityLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.ChannelVisibilityLayoutControlItem.Name = "ChannelVisibilityLayoutControlItem";
            this.ChannelVisibilityLayoutControlItem.Text = "Channel is visible:";
            this.ChannelVisibilityLayoutControlItem.Width = 50;
            this.ChannelVisibilityLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // AxisVisibilityLayoutControlItem
            // 
            this.AxisVisibilityLayoutControlItem.Control = this.AxisVisibilityValue;
            this.AxisVisibilityLayoutControlItem.Height = 25;
            this.AxisVisibilityLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.AxisVisibilityLayoutControlItem.Name = "AxisVisibilityLayoutControlItem";
            this.AxisVisibilityLayoutControlItem.Text = "Axis is visible:";
            this.AxisVisibilityLayoutControlItem.Width = 50;
            this.AxisVisibilityLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // MinimumLayoutControlItem
            // 
            this.MinimumLayoutControlItem.Control = this.MinimumValue;
            this.MinimumLayoutControlItem.Height = 25;
            this.MinimumLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.MinimumLayoutControlItem.Name = "MinimumLayoutControlItem";
            this.MinimumLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.MinimumLayoutControlItem.Text = "Minimum visible value:";
            this.MinimumLayoutControlItem.TextPadding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            this.MinimumLayoutControlItem.Width = 100;
            this.MinimumLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // MaximumLayoutControlItem
            // 
            this.MaximumLayoutControlItem.Control = this.MaximumValue;
            this.MaximumLayoutControlItem.Height = 25;
            this.MaximumLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.MaximumLayoutControlItem.Name = "MaximumLayoutControlItem";
            this.MaximumLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.MaximumLayoutControlItem.Text = "Maximum visible value:";
            this.MaximumLayoutControlItem.TextPadding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            this.MaximumLayoutControlItem.Width = 100;
            this.MaximumLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // FormatLayoutControlItem
            // 
            this.FormatLayoutControlItem.Control = this.FormatValue;
            this.FormatLayoutControlItem.Height = 25;
            this.FormatLayoutControlItem.MinSize = new System.Drawing.Size(120, 0);
            this.FormatLayoutControlItem.Name = "FormatLayoutControlItem";
            this.FormatLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.FormatLayoutControlItem.Text = "Format:";
            this.FormatLayoutControlItem.Width = 100;
            this.FormatLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // SegmentLayoutControlItem
            // 
            this.SegmentLayoutControlItem.Control = this.SegmentValue;
            this.SegmentLayoutControlItem.Height = 25;
            this.SegmentLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.SegmentLayoutControlItem.Name = "SegmentLayoutControlItem";
            this.SegmentLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.SegmentLayoutControlItem.Text = "Segment:";
            this.SegmentLayoutControlItem.TextPadding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            this.SegmentLayoutControlItem.Width = 100;
            this.SegmentLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // LineThicknessLayoutControlItem
            // 
            this.LineThicknessLayoutControlItem.Control = this.LineThicknessValue;
            this.LineThicknessLayoutControlItem.Height = 25;
            this.LineThicknessLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.LineThicknessLayoutControlItem.Name = "LineThicknessLayoutControlItem";
            this.LineThicknessLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.LineThicknessLayoutControlItem.Text = "Line thickness";
            this.LineThicknessLayoutControlItem.TextPadding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            this.LineThicknessLayoutControlItem.Width = 100;
            this.LineThicknessLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // LineTypeLayoutControlItem
            // 
            this.LineTypeLayoutControlItem.Control = this.LineTypeValue;
            this.LineTypeLayoutControlItem.Height = 25;
            this.LineTypeLayoutControlItem.MinSize = new System.Drawing.Size(64, 18);
            this.LineTypeLayoutControlItem.Name = "LineTypeLayoutControlItem";
            this.LineTypeLayoutControlItem.Padding = new System.Windows.Forms.Padding(2);
            this.LineTypeLayoutControlItem.Text = "Line type:";
            this.LineTypeLayoutControlItem.TextPadding = new System.Windows.Forms.Padding(0, 2, 0, 0);
            this.LineTypeLayoutControlItem.Width = 100;
            this.LineTypeLayoutControlItem.WidthType = DevComponents.DotNetBar.Layout.eLayoutSizeType.Percent;
            // 
            // ChannelPropertiesControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.PropertyLayoutControl);
            this.Name = "ChannelPropertiesControl";
            this.Size = new System.Drawing.Size(300, 229);
            this.PropertyLayoutControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.MinimumValue)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.MaximumValue)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Each editor field below is paired with a layout item that holds its caption and sizing.
        /// </summary>
        private DevComponents.DotNetBar.Layout.LayoutControl PropertyLayoutControl;
        private DevComponents.Editors.DoubleInput MinimumValue;
        private DevComponents.DotNetBar.Layout.LayoutControlItem ChannelVisibilityLayoutControlItem;
        private DevComponents.DotNetBar.Layout.LayoutControlItem MinimumLayoutControlItem;
        private DevComponents.Editors.DoubleInput MaximumValue;
        private DevComponents.DotNetBar.Layout.LayoutControlItem AxisVisibilityLayoutControlItem;
        private DevComponents.DotNetBar.Layout.LayoutControlItem MaximumLayoutControlItem;
        private DevComponents.DotNetBar.Controls.TextBoxX FormatValue;
        private DevComponents.DotNetBar.Layout.LayoutControlItem FormatLayoutControlItem;
        private DevComponents.DotNetBar.Controls.ComboBoxEx SegmentValue;
        private DevComponents.DotNetBar.Layout.LayoutControlItem SegmentLayoutControlItem;
        private DevComponents.DotNetBar.Controls.ComboBoxEx LineThicknessValue;
        private DevComponents.DotNetBar.Controls.ComboBoxEx LineTypeValue;
        private DevComponents.DotNetBar.Layout.LayoutControlItem LineThicknessLayoutControlItem;
        private DevComponents.DotNetBar.Layout.LayoutControlItem LineTypeLayoutControlItem;
        private DevComponents.DotNetBar.Controls.CheckBoxX AxisVisibilityValue;
        private DevComponents.DotNetBar.Controls.CheckBoxX ChannelVisibilityValue;
    }
}
