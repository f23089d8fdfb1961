/*
 * Wraps a read-only multiline text box and reports every text change to its host. A right-click
 * menu copies the whole text to the clipboard, and its caption is translated through the
 * dictionary passed to the constructor. A double-click opens a SimpleEditor dialog, and an
 * accepted result replaces the text. Every change to the text goes through
 * InnerTextBox_TextChanged, whether it comes from SetValue, the dialog or elsewhere. That handler
 * stores the details and raises the parameterless SomethingHasHappened event, and hosts then read
 * the details with GetLatestEventAttributes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using EditSelectContracts;

namespace ValnoTix
{
    /// <summary>
    /// UserControl that is similar to a textbox (used by the InfoPanelAdapter) but with some difference in its behaviour
    /// </summary>
    public partial class MultiLineTextBox : UserControl, IEditSelectControl
    {
        #region Public events
        /// <summary>
        /// Event triggered by the usercontrol when something has been done 
        /// </summary>
        public event EventHandler SomethingHasHappened;
        #endregion Public events

        #region ctor

        /// <summary>
        /// The dictionary is kept by reference and consulted again each time the menu opens, so the
        /// caption is rebuilt from it on every right-click. The menu is attached to the inner text
        /// box, which fills the whole control.
        /// </summary>
        public MultiLineTextBox(Dictionary<string, string>IN_translatedstring)
        {
            inactiveBackColor = SystemColors.Control;
            inactiveForeColor = SystemColors.GrayText;
            enabledForeColor = SystemColors.WindowText;
            enabledBackColor = SystemColors.Window;
            inErrorBackColor = Color.Red;
            readonlyBackColor = SystemColors.Control;

            InitializeComponent();
            toolTip = new System.Windows.Forms.ToolTip();
            // The tooltip lives outside the designer's components container, so the Disposed
            // handler releases it with the control.
            Disposed += (s, e) => toolTip.Dispose();

            translatedStrings = IN_translatedstring;
            myContextMenuStrip.Opening += ContextMenuStrip_Opening;


            copyToolStripMenuItem.Text = Menu.TranslatedString("COPY", translatedStrings);
            copyToolStripMenuItem.Visible = true;

            copyToolStripMenuItem.Click += CopyToolStripMenuItem_Click;
            InnerTextBox.ContextMenuStrip = myContextMenuStrip;


        }

        /// <summary>
        /// Cancels the menu when there is no text, so a right-click on an empty box shows nothing.
        /// Otherwise the caption echoes the full text: a translation "Copy" with text "abc" gives
        /// "Copy (abc)".
        /// </summary>
        private void ContextMenuStrip_Opening(object o, System.ComponentModel.CancelEventArgs p)
        {
            string contextualtext = InnerTextBox.Text;
            if (string.IsNullOrEmpty(contextualtext))
            {
                p.Cancel = true;
            }
            else
            {
                copyToolStripMenuItem.Text = Menu.TranslatedString("COPY", translatedStrings) + " (" + contextualtext + ")";
                copyToolStripMenuItem.Visible = true;
            }
        }


        /// <summary>
        /// Clipboard.SetText rejects null or empty strings, so empty text returns before the call.
        /// </summary>
        private void CopyToolStripMenuItem_Click(object o, EventArgs p)
        {
            if (string.IsNullOrEmpty(InnerTextBox.Text))
                return;
            string datatocopy = InnerTextBox.Text;
            if (!string.IsNullOrEmpty(datatocopy))
            {
                System.Windows.Forms.Clipboard.SetText(datatocopy);
            }
        }

        private void MultiLineTextBox_Load(object o, EventArgs p)
        {
        }
        #endregion ctor


        #region Public methods
        private string sourceObjectName;

        /// <summary>
        /// The name is only stored here; nothing else in this class reads it.
        /// </summary>
        public void SetSourceObjectName(string sourceObejctName)
        {
            sourceObjectName = sourceObejctName;
        }

        private System.Drawing.Color inactiveBackColor;
        private System.Drawing.Color inactiveForeColor;
        private System.Drawing.Color enabledForeColor;
        private System.Drawing.Color enabledBackColor;
        private System.Drawing.Color inErrorBackColor;
        private System.Drawing.Color readonlyBackColor;
        /// <summary>
        /// Enabled is set every time, while the colours are compared before they are changed. The
        /// error background only shows while enabled; disabling overrides it with the inactive
        /// system colours.
        /// </summary>
        public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
        {
            InnerTextBox.Enabled = enabled;

            if (enabled)
            {
                if (InnerTextBox.ForeColor != enabledForeColor)
                    InnerTextBox.ForeColor = enabledForeColor;
                if (isInError)
                {
                    if (InnerTextBox.BackColor != inErrorBackColor)
                        InnerTextBox.BackColor = inErrorBackColor;
                }
                else
                {
                    if (InnerTextBox.BackColor != enabledBackColor)
                        InnerTextBox.BackColor = enabledBackColor;
                }
            }
            else
            {
                if (InnerTextBox.ForeColor != inactiveForeColor)
                    InnerTextBox.ForeColor = inactiveForeColor;
                if (InnerTextBox.BackColor != inactiveBackColor)
                    InnerTextBox.BackColor = inactiveBackColor;
            }
        }


        private string latestControlName;
        private string latestEventName;
        private object latestNewValue;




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
            // The details are stored before the handlers are invoked, because handlers get only
            // EventArgs.Empty. They must call GetLatestEventAttributes to obtain the control name,
            // event name and new text.
            latestControlName = controlname;
            latestEventName = eventname;
            latestNewValue = newvalue;

            // The local copy keeps the invocation from hitting a null delegate if the last handler
            // unsubscribes concurrently.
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
        #endregion Public methods

        #region events management
        /// <summary>
        /// This also fires for changes made in code. A SetValue call with a different string raises
        /// SomethingHasHappened with "InnerTextBox", "TextChanged" and the new text.
        /// </summary>
        private void InnerTextBox_TextChanged(object o, EventArgs p)
        {
            RaiseSomethingHasHappened("InnerTextBox", "TextChanged", InnerTextBox.Text);
        }



        private void InnerTextBox_PreviewKeyDown(object o, System.Windows.Forms.PreviewKeyDownEventArgs p)
        {

        }

        private void InnerTextBox_KeyDown(object o, System.Windows.Forms.KeyEventArgs p)
        {

        }

        private void InnerTextBox_KeyPress(object o, System.Windows.Forms.KeyPressEventArgs p)
        {

        }

        /// <summary>
        /// The using block disposes the dialog after it closes. Only DialogResult.OK writes the
        /// edited text back, which then raises TextChanged and SomethingHasHappened. This is the
        /// way to change the text while the box itself stays read-only.
        /// </summary>
        private void InnerTextBox_DoubleClick(object o, EventArgs p)
        {
            using (var eBox = new SimpleEditor())
            {
                eBox.TraslateButtonText("Ok", "Cancel");
                eBox.EditorText = InnerTextBox.Text;
                if (eBox.ShowDialog() == DialogResult.OK)
                {
                    InnerTextBox.Text = eBox.EditorText;
                }
            }
        }

        #endregion events management

        #region Implement interface
        /// <summary>
        /// Set the value as per the usercontrol text. Value cannot be changed by the user.
        /// </summary>
        /// <param name="value"></param>
        public void SetValue(object value)
        {
            // Non-string values, null included, are ignored. A string that differs from the
            // current text raises SomethingHasHappened through TextChanged.
            if (value is string)
            {
                InnerTextBox.Text = (string)value;
            }
        }

        private System.Windows.Forms.ToolTip toolTip;
        /// <summary>
        /// Add a tooltip to the textbox
        /// </summary>
        /// <param name="tooltip"></param>
        public void SetTooltip(string tooltip)
        {
            // The tooltip is attached to the inner text box, which covers the control, so hovering
            // anywhere over it shows the text.
            toolTip.SetToolTip(InnerTextBox, tooltip);
        }

        private void InnerTextBox_MouseClick(object o, MouseEventArgs p)
        {

        }

        #endregion
    }
}
