/*
 * Shows a scaling or formula name in a label that the user cannot edit. The label sits in one row
 * of a four-column table, next to an edit button and two select buttons. A button click raises the
 * parameterless SomethingHasHappened event, but first the control stores three details: the
 * button's name, "Click" and the current label text. Subscribers read those details back with
 * GetLatestEventAttributes. Hiding a button collapses its column to zero width, so the label's
 * percent-sized column takes the freed space. The host sets the label text, tooltip and colours
 * through SetValue, SetTooltip and SetContainedControlsLookBasedOnEnableAndErrorProperties.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using EditSelectContracts;

namespace ValnoTix
{
    /// <summary>
    /// Usercontrol that is a row in ScalingsAndFormulasManagementRestrictedControl
    /// </summary>
    public partial class EditSelectScalingAndFormulaRowControl : UserControl, IEditSelectControl
    {

        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// These hold the details of the most recent event and are overwritten on each raise. They
        /// stay set after the handlers return, and GetLatestEventAttributes reads them.
        /// </summary>
        string latestControlName;
        string latestEventName;
        object latestNewValue;

        /// <summary>
        /// The constructor starts this as an empty string. Only SetSourceObjectName changes it, and
        /// SourceObjectName exposes it read-only.
        /// </summary>
        string sourceObjectName;

        /// <summary>
        /// Event triggered by the usercontrol when something has been done 
        /// </summary>
        public event EventHandler SomethingHasHappened;

        public string SourceObjectName
        {
            get { return sourceObjectName; }
        }

        /// <summary>
        /// ctor
        /// </summary>
        public EditSelectScalingAndFormulaRowControl()
        {
            // SetContainedControlsLookBasedOnEnableAndErrorProperties uses these colours: system
            // colours for the normal and disabled looks, and a red background for an error.
            inactiveBackColor = SystemColors.Control;
            inactiveForeColor = SystemColors.GrayText;
            enabledForeColor = SystemColors.WindowText;
            enabledBackColor = SystemColors.Window;
            inErrorBackColor = Color.Red;
            readonlyBackColor = SystemColors.Control;

            InitializeComponent();
            // The tooltip is not placed in a components container, so the Disposed handler
            // releases it together with the control.
            toolTip = new ToolTip();
            Disposed += (s, e) => toolTip.Dispose();
            sourceObjectName = "";
        }

        private System.Drawing.Color inactiveBackColor;
        private System.Drawing.Color inactiveForeColor;
        private System.Drawing.Color enabledForeColor;
        private System.Drawing.Color enabledBackColor;
        private System.Drawing.Color inErrorBackColor;
        private System.Drawing.Color readonlyBackColor;
        /// <summary>
        /// Enables or disables all three buttons together and recolours the label. The error colour
        /// only applies while enabled, so enabled=false with isInError=true gives the grey inactive
        /// look. Each property is compared before assignment, so values that already match are not
        /// set again.
        /// </summary>
        public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
        {
            if (EditScalingOrFormula.Enabled != enabled)
                EditScalingOrFormula.Enabled = enabled;
            if (SelectScaling.Enabled != enabled)
                SelectScaling.Enabled = enabled;
            if (SelectFormula.Enabled != enabled)
                SelectFormula.Enabled = enabled;

            if (enabled)
            {
                if (ScalingFormula_Name.ForeColor != enabledForeColor)
                    ScalingFormula_Name.ForeColor = enabledForeColor;
                if (isInError)
                {
                    if (ScalingFormula_Name.BackColor != inErrorBackColor)
                        ScalingFormula_Name.BackColor = inErrorBackColor;
                }
                else
                    if (ScalingFormula_Name.BackColor != enabledBackColor)
                    ScalingFormula_Name.BackColor = enabledBackColor;
            }
            else
            {
                if (ScalingFormula_Name.ForeColor != inactiveForeColor)
                    ScalingFormula_Name.ForeColor = inactiveForeColor;
                if (ScalingFormula_Name.BackColor != inactiveBackColor)
                    ScalingFormula_Name.BackColor = inactiveBackColor;
            }
        }

        public void SetSourceObjectName(string sourceObejctName)
        {
            sourceObjectName = sourceObejctName;

        }

        /// <summary>
        /// All three click handlers pass the clicked button's Name, for example "SelectScaling".
        /// The event's sender is always this row control, so subscribers can only tell the buttons
        /// apart by this string.
        /// </summary>
        private void EditScalingOrFormula_Click(object o, EventArgs p)
        {
            RaiseSomethingHasHappened(((Control)o).Name, "Click", ScalingFormula_Name.Text);
        }

        private void SelectScaling_Click(object o, EventArgs p)
        {
            RaiseSomethingHasHappened(((Control)o).Name, "Click", ScalingFormula_Name.Text);
        }

        private void SelectFormula_Click(object o, EventArgs p)
        {
            RaiseSomethingHasHappened(((Control)o).Name, "Click", ScalingFormula_Name.Text);
        }

        /// <summary>
        /// Routes the click handlers through the overridable OnSomethingHasHappened, so a subclass
        /// can intercept every raise in one place.
        /// </summary>
        private void RaiseSomethingHasHappened(string o, string p, object q)
        {
            OnSomethingHasHappened(o, p, q);
        }

        /// <summary>
        /// Raises the 'SomethingHasHappened' event
        /// </summary>
        /// <param name="controlname"></param>
        /// <param name="eventname"></param>
        /// <param name="newvalue"></param>
        protected virtual void OnSomethingHasHappened(string controlname, string eventname, object newvalue)
        {
            // The fields are written before any handler runs, because handlers receive only
            // EventArgs.Empty and must call GetLatestEventAttributes to learn what happened.
            latestControlName = controlname;
            latestEventName = eventname;
            latestNewValue = newvalue;

            // Copying the delegate to a local means a handler unsubscribing between the null check
            // and the call cannot lead to a null invocation.
            var handler = SomethingHasHappened;
            handler?.Invoke(this, EventArgs.Empty);
        }
        /// <summary>
        /// Returns the event details as per the latest event triggered by the control
        /// </summary>
        /// <param name="controlname"></param>
        /// <param name="eventname"></param>
        /// <param name="newvalue"></param>
        public void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue)
        {
            controlname = latestControlName;
            eventname = latestEventName;
            newvalue = latestNewValue;
        }

        /// <summary>
        /// Set the value as per the usercontrol text. Value cannot be changed by the user.
        /// </summary>
        /// <param name="value"></param>
        public void SetValue(object value)
        {
            // Non-string values, null included, are ignored and leave the previous label text in
            // place.
            if (value is string)
            {
                ScalingFormula_Name.Text = (string)value;
            }
        }

        private System.Windows.Forms.ToolTip toolTip;

        /// <summary>
        /// Add a tooltip to the name label
        /// </summary>
        /// <param name="tooltip"></param>
        public void SetTooltip(string tooltip)
        {
            toolTip.SetToolTip(ScalingFormula_Name, tooltip);
        }

        /// <summary>
        /// Keeps column 0 in step with the edit button: 35 pixels when shown, 0 when hidden. Hiding
        /// the button therefore widens the label column by 35 pixels.
        /// </summary>
        private void EditScalingOrFormula_VisibleChanged(object o, EventArgs p)
        {
            if (EditScalingOrFormula.Visible)
                MainLayout.ColumnStyles[0].Width = 35;
            else
                MainLayout.ColumnStyles[0].Width = 0;
        }

        /// <summary>
        /// Column 2 follows the scaling button the same way. Hiding both select buttons gives the
        /// label the fixed width of both columns.
        /// </summary>
        private void SelectScaling_VisibleChanged(object o, EventArgs p)
        {
            if (SelectScaling.Visible)
                MainLayout.ColumnStyles[2].Width = 35;
            else
                MainLayout.ColumnStyles[2].Width = 0;
        }

        private void SelectFormula_VisibleChanged(object o, EventArgs p)
        {
            if (SelectFormula.Visible)
                MainLayout.ColumnStyles[3].Width = 35;
            else
                MainLayout.ColumnStyles[3].Width = 0;
        }
    }
}
