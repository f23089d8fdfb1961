/*
 * A one-row user control shows a centred text label between an edit button on its left and select
 * and clear buttons on its right, and implements IEditSelectControl. The host pushes the name,
 * value, tooltip and enabled/error look in through the setters. Each button click records the
 * button's Name, "Click" and the label text, then raises SomethingHasHappened with empty args, so
 * handlers must call GetLatestEventAttributes to learn what happened. Hiding a button collapses
 * its layout column to zero width so the label takes the space.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ValnoTix;
using ValnoTix.Properties;
using EditSelectContracts;

namespace ValnoTix
{
  public partial class EditSelectRowControl : UserControl , IEditSelectControl
  {
    /// <summary>
    /// Created without a container, so it is disposed by the Disposed handler below rather than by
    /// the components field.
    /// </summary>
    private ToolTip myToolTipForVariableName;
    /// <summary>
    /// Details of the most recent click, read through GetLatestEventAttributes; they stay null
    /// until the first click, and each click overwrites them.
    /// </summary>
    private string lastControlName;
    private string lastEventName;
    private object lastNewValue;
    /// <summary>
    /// This object contains the whole name of the object implementeda in the desktop application.
    /// </summary>
    private string sourceObejctName;


    public event EventHandler SomethingHasHappened;
    /// <summary>
    /// Colours used by SetContainedControlsLookBasedOnEnableAndErrorProperties; enabledBckg is the
    /// label background applied in the disabled branch.
    /// </summary>
    private Color enabledBckg;
    private Color disabledForegroundColor;
    private Color enabledForegroundColor;
    private Color enabledValueColor;
    private Color valueInErrorColor;
    private Color defaultControlBackground;


    public EditSelectRowControl()
    {
      InitializeComponent();
      enabledBckg = SystemColors.Control;
      disabledForegroundColor = System.Drawing.SystemColors.GrayText;
      enabledForegroundColor = System.Drawing.SystemColors.WindowText;
      enabledValueColor = System.Drawing.SystemColors.Window;
      valueInErrorColor = Color.Red;
      defaultControlBackground = System.Drawing.SystemColors.Control;
      myToolTipForVariableName = new ToolTip();
      Disposed += (s, e) => myToolTipForVariableName.Dispose();
      sourceObejctName = "";
    }

    public string SourceObjectName
    {
      get { return sourceObejctName; }
    }

    public void SetSourceObjectName(string sourceObejctName)
    {
      this.sourceObejctName = sourceObejctName;
    }

    /// <summary>
    /// Every assignment is guarded by a compare, so only changed properties are set. Enabled
    /// without error gives WindowText on Window, enabled with error gives a red background, and
    /// disabled gives GrayText on the Control colour, with isInError ignored.
    /// </summary>
    public void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError)
    {
      if (Edit.Enabled != enabled)
      {
        Edit.Enabled = enabled;
      }

      if (Select.Enabled != enabled)
      {
        Select.Enabled = enabled;
      }

      if (Clear.Enabled != enabled)
      {
        Clear.Enabled = enabled;
      }

      if (enabled)
      {
        if (VariableName.ForeColor != enabledForegroundColor)
        {
          VariableName.ForeColor = enabledForegroundColor;
        }

        if (isInError == true)
        {
          if (VariableName.BackColor != valueInErrorColor)
          {
            VariableName.BackColor = valueInErrorColor;
          }
        }
        else
        {
          if (VariableName.BackColor != enabledValueColor)
          {
            VariableName.BackColor = enabledValueColor;
          }
        }
      }
      else
      {
        if (VariableName.ForeColor != disabledForegroundColor)
        {
          VariableName.ForeColor = disabledForegroundColor;
        }

        if (VariableName.BackColor != enabledBckg)
        {
          VariableName.BackColor = enabledBckg;
        }
      }
    }

    /// <summary>
    /// The control name passed on is the sender's Name, "Edit" here as set in the designer, so
    /// renaming a button changes what hosts receive.
    /// </summary>
    private void Edit_Click(object sender, EventArgs e)
    {
      Button chi = (Button)sender;
      somethingHasHappened(chi.Name, "Click", VariableName.Text);
    }
    private void Select_Click(object sender, EventArgs e)
    {
      Button chi = (Button)sender;
      somethingHasHappened(chi.Name, "Click", VariableName.Text);
    }

    private void Clear_Click(object sender, EventArgs e)
    {
      Button chi = (Button)sender;
      somethingHasHappened(chi.Name, "Click", VariableName.Text);
    }


    private void somethingHasHappened(string controlname, string eventname, object newvalue)
    {
      OnSomethingHasHappened(controlname, eventname, newvalue);
    }

    /// <summary>
    /// The values are stored before the event fires so that a handler calling
    /// GetLatestEventAttributes sees this click; copying the delegate to a local keeps the null
    /// check and the call on the same list.
    /// </summary>
    protected virtual void OnSomethingHasHappened(string controlname, string eventname, object newvalue)
    {
      lastControlName = controlname;
      lastEventName = eventname;
      lastNewValue = newvalue;
      EventHandler handler = SomethingHasHappened;
      if (handler != null)
      {
        handler(this, EventArgs.Empty);
      }
    }

    public void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue)
    {
      controlname = lastControlName;
      eventname = lastEventName;
      newvalue = lastNewValue;
    }

    /// <summary>
    /// Non-string values, including null, are ignored and leave the label text unchanged.
    /// </summary>
    public void SetValue(object value)
    {
      if (value is string)
      {
        VariableName.Text = (string)value;
      }
    }

    public void SetTooltip(string tooltip)
    {
      myToolTipForVariableName.SetToolTip(VariableName, tooltip);
    }

    /// <summary>
    /// The 35 matches the designer's absolute width. At 0, the label's percent column takes the
    /// freed space: in a 267-wide control, hiding Edit widens the label column from 162 to 197.
    /// </summary>
    private void Edit_VisibleChanged(object sender, EventArgs e)
    {
      if (Edit.Visible)
        EditSelectControlLayout.ColumnStyles[0].Width = 35.0f;
      else
        EditSelectControlLayout.ColumnStyles[0].Width = 0.0f;
    }

    private void Select_VisibleChanged(object sender, EventArgs e)
    {
      if (Select.Visible)
        EditSelectControlLayout.ColumnStyles[2].Width = 35.0f;
      else
        EditSelectControlLayout.ColumnStyles[2].Width = 0.0f;

    }

    private void Clear_VisibleChanged(object sender, EventArgs e)
    {
      if (Clear.Visible)
        EditSelectControlLayout.ColumnStyles[3].Width = 35.0f;
      else
        EditSelectControlLayout.ColumnStyles[3].Width = 0.0f;
    }
  }
}
